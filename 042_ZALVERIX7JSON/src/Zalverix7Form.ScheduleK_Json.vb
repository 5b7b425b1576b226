' Builds the Schedule K part of a JSON return from efile rows whose code matches Glcode. It passes
' each fragment through WriteJSON in order and never builds a document object. Rows are grouped by
' type SchK_1JSON to SchK_4JSON, and each group becomes a named array with one object per row,
' where txt1, txt2 and txt3 hold name, address and PAN. SchKJSON2022 writes the arrays as bare
' members of an object the caller already has open, while SchKJSON wraps them in an object of its
' own. Both write nothing at all when no row of the four types exists, and FindCate turns a
' relation label into the numeric code used by the 2023-and-later layout.
Imports System.Data.OleDb
Imports ADODB
Imports System.Security.Cryptography
Partial Public Class Zalverix7Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every key written here starts with a comma and the last array ends without one, so the
    ''' caller must already have written a member of the enclosing object and must add its own
    ''' separator afterwards.
    ''' </summary>
    Public Sub SchKJSON2022()
        Dim RsTemp As New ADODB.Recordset, i As Integer, SchReq As String
        ' A client-side cursor makes RecordCount give the real number of rows, which every zero
        ' and non-zero test below relies on; a server-side cursor may report -1.
        RsTemp.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the value stays one SQL string literal. This
        ' first query only checks that some Schedule K row exists, so a return without any writes
        ' no key at all.
        RsTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (type = 'SchK_1JSON' or type = 'SchK_2JSON' or type = 'SchK_3JSON' or type = 'SchK_4JSON') ", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If RsTemp.RecordCount = 0 Then
            RsTemp.Close()
            Exit Sub
        End If
        RsTemp.Close()
        SchReq = ","
        ' Types 1 and 2 are read together into one array here, whereas SchKJSON gives each type
        ' its own array.
        RsTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (type = 'SchK_1JSON' or type = 'SchK_2JSON')", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If RsTemp.RecordCount > 0 Then
            RsTemp.MoveFirst()
            WriteJSON(",""AuthorFounderDtls5percent"":")
            WriteJSON("[")
            Do While Not RsTemp.EOF
                WriteJSON("{")
                WriteJSON("""Name"":""" & JsonText(RsTemp!txt1.Value & "") & """" & ",")
                ' The first four characters of GlYear pick the layout: "2022-23" gives 2022 and
                ' writes the stored label, "2023-24" gives 2023 and writes the FindCate code, and
                ' text Val cannot read gives 0 and takes the older branch.
                If Val(Mid(GlYear, 1, 4)) < 2023 Then
                    WriteJSON("""Relation"":""" & RsTemp!txt4.Value & """" & ",")
                Else
                    WriteJSON("""Relation"":""" & FindCate(RsTemp!txt4.Value & "") & """" & ",")
                End If
                ' Shareholding and residency are fixed values written for every row, not read from
                ' the record.
                WriteJSON("""ShareHoldingPercentage"":0" & ",")
                WriteJSON("""ResidentOfIndia"":""Y"",")
                ' A row with an empty txt3 gets neither UniqueIdentNumber nor IDCode, so the keys
                ' in these objects vary from row to row.
                If RsTemp!txt3.Value & "" <> "" Then
                    WriteJSON("""UniqueIdentNumber"":""PAN"",")
                    WriteJSON("""IDCode"":""" & RsTemp!txt3.Value & """" & ",")
                End If
                WriteJSON("""Address"":""" & JsonText(RsTemp!txt2.Value & "") & """" & ",")
                ' EmailAddress is written only in the 2023-and-later layout, using the same year
                ' test as Relation.
                If Val(Mid(GlYear, 1, 4)) >= 2023 Then
                    WriteJSON("""EmailAddress"":""" & JsonText(RsTemp!txt6.Value & "") & """" & ",")
                End If
                ' MobileNo is written unquoted as a number; Val skips spaces and reads the digits
                ' of txt5, so "98765 43210" gives 9876543210 and an empty txt5 gives 0. As the
                ' last member it has no trailing comma.
                WriteJSON("""MobileNo"":" & Val(RsTemp!txt5.Value & "") & "")
                RsTemp.MoveNext()
                ' The cursor moves before the brace is closed so that EOF shows whether another
                ' object follows; three rows give "},", "}," and "}", leaving no comma before "]".
                If RsTemp.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            ' Each array follows a member already written, by the caller or by an earlier array,
            ' so SchReq is the comma before every array key.
            SchReq = ","
        End If
        RsTemp.Close()
        RsTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SchK_3JSON'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If RsTemp.RecordCount > 0 Then
            RsTemp.MoveFirst()
            WriteJSON(SchReq & """ContributionUs13_3bDtls"":")
            WriteJSON("[")
            Do While Not RsTemp.EOF
                WriteJSON("{")
                WriteJSON("""Name"":""" & JsonText(RsTemp!txt1.Value & "") & """" & ",")
                WriteJSON("""Address"":""" & JsonText(RsTemp!txt2.Value & "") & """" & ",")
                ' PAN is the last member of these objects, so it ends without a comma and the loop
                ' then closes the object with the same EOF test as above.
                WriteJSON("""PAN"":""" & RsTemp!txt3.Value & """" & "")
                RsTemp.MoveNext()
                If RsTemp.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            SchReq = ","
        End If
        RsTemp.Close()
        RsTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SchK_4JSON'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If RsTemp.RecordCount > 0 Then
            RsTemp.MoveFirst()
            WriteJSON(SchReq & """ContributionHUFDtls"":")
            WriteJSON("[")
            Do While Not RsTemp.EOF
                WriteJSON("{")
                WriteJSON("""Name"":""" & JsonText(RsTemp!txt1.Value & "") & """" & ",")
                WriteJSON("""Address"":""" & JsonText(RsTemp!txt2.Value & "") & """" & ",")
                WriteJSON("""PAN"":""" & RsTemp!txt3.Value & """" & "")
                RsTemp.MoveNext()
                If RsTemp.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            SchReq = ","
        End If
        RsTemp.Close()
    End Sub
    ''' <summary>
    ''' Returns the code as text, which the caller writes inside quotes. The result starts as "1",
    ''' so any label not listed, including empty text, gets the same code as "Author"; for example
    ''' "Director" gives "7".
    ''' </summary>
    Public Function FindCate(ByVal TempCate As String) As String
        FindCate = "1"
        Select Case TempCate
            Case "Author"
                FindCate = "1"
            Case "Founder"
                FindCate = "2"
            Case "Settlor"
                FindCate = "3"
            Case "Trustee"
                FindCate = "4"
            Case "Members of society"
                FindCate = "5"
            Case "Members of the Governing Council"
                FindCate = "6"
            Case "Director"
                FindCate = "7"
            Case "Shareholders holding 5 per cent. or more of shareholding"
                FindCate = "8"
            Case "Office Bearer"
                FindCate = "9"
            Case "Principal Officer"
                FindCate = "10"
            Case "Person Competent to verify"
                FindCate = "11"
            Case "Principal Secretary"
                FindCate = "12"
            Case "Secretary"
                FindCate = "13"
            Case "Chief Executive Officer"
                FindCate = "14"
            Case "Chief Financial Officer"
                FindCate = "15"
            Case "Manager"
                FindCate = "16"
            Case "Representative Assessee"
                FindCate = "17"
            Case "Any other Principal Officer"
                FindCate = "18"
            Case "Managing director"
                FindCate = "19"
            Case "Authorised signatory"
                FindCate = "20"
        End Select
    End Function
    ''' <summary>
    ''' Each of the four row types gets its own array, written in the fixed order 1 to 4, and an
    ''' array is left out when its type has no rows.
    ''' </summary>
    Public Sub SchKJSON()
        Dim i As Integer, RsTemp As New ADODB.Recordset, SchReq As String
        RsTemp.CursorLocation = CursorLocationEnum.adUseClient
        RsTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (type = 'SchK_1JSON' or type = 'SchK_2JSON' or type = 'SchK_3JSON' or type = 'SchK_4JSON') ", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' Because this check passes only when some row of the four types exists, at least one
        ' array is always written inside the wrapper object.
        If RsTemp.RecordCount = 0 Then
            RsTemp.Close()
            Exit Sub
        End If
        RsTemp.Close()
        ' Unlike SchKJSON2022, this version wraps all arrays in an ZALVERIXScheduleK object and writes
        ' no leading comma.
        WriteJSON("""ZALVERIXScheduleK"":")
        WriteJSON("{")
        ' SchReq starts empty and becomes a comma once any array is written, so exactly one comma
        ' sits between the arrays present; with only types 3 and 4, ContributionUs13_3bDtls gets
        ' no comma and ContributionHUFDtls gets one.
        SchReq = ""
        RsTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SchK_1JSON'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If RsTemp.RecordCount > 0 Then
            RsTemp.MoveFirst()
            WriteJSON("""AuthorFounderDtlsIfAlive"":")
            WriteJSON("[")
            Do While Not RsTemp.EOF
                WriteJSON("{")
                WriteJSON("""Name"":""" & JsonText(RsTemp!txt1.Value & "") & """" & ",")
                WriteJSON("""Address"":""" & JsonText(RsTemp!txt2.Value & "") & """" & ",")
                ' Objects in this layout hold only name, address and PAN and have no
                ' year-dependent fields, unlike AuthorFounderDtls5percent in SchKJSON2022.
                WriteJSON("""PAN"":""" & RsTemp!txt3.Value & """" & "")
                RsTemp.MoveNext()
                If RsTemp.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            SchReq = ","
        End If
        RsTemp.Close()
        RsTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SchK_2JSON'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If RsTemp.RecordCount > 0 Then
            RsTemp.MoveFirst()
            WriteJSON(SchReq & """TrusteeManagerDuringPY"":")
            WriteJSON("[")
            Do While Not RsTemp.EOF
                WriteJSON("{")
                WriteJSON("""Name"":""" & JsonText(RsTemp!txt1.Value & "") & """" & ",")
                WriteJSON("""Address"":""" & JsonText(RsTemp!txt2.Value & "") & """" & ",")
                WriteJSON("""PAN"":""" & RsTemp!txt3.Value & """" & "")
                RsTemp.MoveNext()
                If RsTemp.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            SchReq = ","
        End If
        RsTemp.Close()
        RsTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SchK_3JSON'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If RsTemp.RecordCount > 0 Then
            RsTemp.MoveFirst()
            WriteJSON(SchReq & """ContributionUs13_3bDtls"":")
            WriteJSON("[")
            Do While Not RsTemp.EOF
                WriteJSON("{")
                WriteJSON("""Name"":""" & JsonText(RsTemp!txt1.Value & "") & """" & ",")
                WriteJSON("""Address"":""" & JsonText(RsTemp!txt2.Value & "") & """" & ",")
                WriteJSON("""PAN"":""" & RsTemp!txt3.Value & """" & "")
                RsTemp.MoveNext()
                If RsTemp.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            SchReq = ","
        End If
        RsTemp.Close()
        RsTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SchK_4JSON'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If RsTemp.RecordCount > 0 Then
            RsTemp.MoveFirst()
            WriteJSON(SchReq & """ContributionHUFDtls"":")
            WriteJSON("[")
            Do While Not RsTemp.EOF
                WriteJSON("{")
                WriteJSON("""Name"":""" & JsonText(RsTemp!txt1.Value & "") & """" & ",")
                WriteJSON("""Address"":""" & JsonText(RsTemp!txt2.Value & "") & """" & ",")
                WriteJSON("""PAN"":""" & RsTemp!txt3.Value & """" & "")
                RsTemp.MoveNext()
                If RsTemp.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            SchReq = ","
        End If
        RsTemp.Close()
        ' The wrapper closes with a trailing comma, so the caller must write another member after
        ' this object.
        WriteJSON("},")
    End Sub
End Class
