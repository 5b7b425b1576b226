' Builds the "PartA_GEN2" member of a JSON return from the current assessee's rows in efile,
' ret_1, ret_PGBP and ret_DEP1, read through the ADODB connection con, and passes text fragments
' to WriteJSON in output order. Every query is filtered on Glcode. Several branches depend on the
' first four characters of GlYear read as a year. Commas and braces are written by hand, so the
' order of WriteJSON calls is the JSON structure. The method ends by writing "},", so the caller
' must write another member after it; it also sets the shared Temp92e to "Y" when a D_92E row
' exists.
Imports ADODB

Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    Private Sub FillGen2()
        Dim Temp, TotalSales, Ack, Udin As String
        ' Rs runs the main queries one after another, Rs1 holds the efile lookups made while Rs
        ' still has ret_1 open, and Rs2 reads the nature-of-business list. Client-side cursors
        ' opened static give the RecordCount values that the checks below rely on.
        Dim Rs, Rs1, Rs2 As New Recordset
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        Rs1.CursorLocation = CursorLocationEnum.adUseClient
        Rs2.CursorLocation = CursorLocationEnum.adUseClient
        WriteJSON("""PartA_GEN2"":")
        WriteJSON("{")
        WriteJSON("""AuditInfo"":")
        WriteJSON("{")

        ' Doubling each single quote in the trimmed code keeps it inside the SQL string literal,
        ' e.g. O'Neil becomes O''Neil; every query below uses the same pattern.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (type = 'D_MAT' or type = 'D_M6')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()
            WriteJSON("""AuditDetails"":")
            WriteJSON("[")
            Do While Not Rs.EOF
                WriteJSON("{")

                ' This query returns only D_MAT and D_M6 rows; for D_M6 the section text is
                ' written from txt1 as stored.
                Select Case Rs.Fields("Type").Value
                    Case "D_92E"
                        WriteJSON("""AuditedSection"":""92E"",")
                    Case "D_MAT"
                        WriteJSON("""AuditedSection"":""115JC"",")
                    Case "D_M6"
                        WriteJSON("""AuditedSection"":""" & Rs.Fields("txt1").Value & Chr(34) & ",")
                End Select
                WriteJSON("""AuditFlag"":""Y"",")
                WriteJSON("""OthAuditDtls"":""N"",")

                Select Case Rs.Fields("Type").Value
                    Case "D_92E", "D_MAT"
                        ' Reorders a dd?mm?yyyy text into yyyy-mm-dd by position, ignoring the
                        ' separators: "31/03/2024" gives "2024-03-31". D_M6 rows keep the section
                        ' in txt1, so their date is read from txt2.
                        WriteJSON("""DateOfAudit"":""" & Mid(Rs.Fields("txt1").Value, 7, 4) & "-" & Mid(Rs.Fields("txt1").Value, 4, 2) & "-" & Mid(Rs.Fields("txt1").Value, 1, 2) & """" & "")
                    Case Else
                        WriteJSON("""DateOfAudit"":""" & Mid(Rs.Fields("txt2").Value, 7, 4) & "-" & Mid(Rs.Fields("txt2").Value, 4, 2) & "-" & Mid(Rs.Fields("txt2").Value, 1, 2) & """" & "")
                End Select

                ' Moving to the next row before writing the closing brace lets EOF decide whether
                ' a separating comma is needed, so the last array element gets "}" alone.
                Rs.MoveNext()
                If Rs.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop
            WriteJSON("],")
        Else
            ' With no audit rows, years from 2024 on still get a one-element AuditDetails array
            ' carrying only OthAuditDtls, while earlier years omit the key entirely; a GlYear
            ' starting "2024" gives Val 2024 and qualifies.
            If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                WriteJSON("""AuditDetails"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""OthAuditDtls"":""N""")
                WriteJSON("}")
                WriteJSON("],")
            End If
        End If
        Rs.Close()
        Rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            ' Appending "" turns a Null field into an empty string, and Val of that is 0, so a
            ' missing or Null Q_44AA gives "N".
            WriteJSON("""LiableSec44AAflg"":""" & IIf(Val(Rs.Fields("Q_44AA").Value & "") = 1, "Y", "N") & """,")
        Else
            WriteJSON("""LiableSec44AAflg"":""" & "N" & """,")
        End If

        Rs.Close()
        ' The four flags default to "N" and change only when a ret_PGBP row exists.
        Dim IncDclrdUs, TotalSalesExcOneCr, AgrOFAllAmtsRcvd, AgrOFAllPayMade As String
        IncDclrdUs = "N"
        TotalSalesExcOneCr = "N"
        AgrOFAllAmtsRcvd = "N"
        AgrOFAllPayMade = "N"
        Rs.Open("select * from ret_PGBP where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            ' When FIG_2535, FIG_2536 and FIG_2537 add up to FIG_A37, IncDclrdUs becomes "Y" and
            ' the R44AB_2020 lookup is skipped, leaving the other three flags "N". Otherwise
            ' IncDclrdUs stays "N" and the R44AB_2020 row supplies the rest. Example: 100+50+0
            ' against 150 gives "Y".
            If Not (Val(Rs.Fields("FIG_2535").Value & "") + Val(Rs.Fields("FIG_2536").Value & "") + Val(Rs.Fields("FIG_2537").Value & "") = Val(Rs.Fields("FIG_A37").Value & "")) Then
                IncDclrdUs = "N"
                ' Rs is closed and reopened on a different query here; the Close after the If
                ' closes whichever of the two queries is open at that point.
                Rs.Close()
                Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type = 'R44AB_2020'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If Rs.RecordCount > 0 Then
                    TotalSalesExcOneCr = Rs.Fields("txt1").Value & ""
                    ' When txt1 is "Y", both aggregate flags start as "Y" and are overridden only
                    ' by a non-empty txt2 or txt3.
                    If Rs.Fields("txt1").Value & "" = "Y" Then
                        AgrOFAllAmtsRcvd = "Y"
                        AgrOFAllPayMade = "Y"

                        If Rs.Fields("txt2").Value & "" <> "" Then
                            AgrOFAllAmtsRcvd = Rs.Fields("txt2").Value & ""
                        End If
                        If Rs.Fields("txt3").Value & "" <> "" Then
                            AgrOFAllPayMade = Rs.Fields("txt3").Value & ""
                        End If
                    End If
                End If
            Else
                IncDclrdUs = "Y"
            End If
        End If
        Rs.Close()
        WriteJSON("""IncDclrdUs"":""" & IncDclrdUs & """,")
        WriteJSON("""TotalSalesExcOneCr"":""" & TotalSalesExcOneCr & """,")
        ' The two aggregate flags are written only when TotalSalesExcOneCr is exactly "Y".
        If TotalSalesExcOneCr = "Y" Then
            WriteJSON("""AgrOFAllAmtsRcvd"":""" & AgrOFAllAmtsRcvd & """,")
            WriteJSON("""AgrOFAllPayMade"":""" & AgrOFAllPayMade & """,")
        End If
        ' This ret_1 query stays open in Rs until after the auditor details, because the 44AB
        ' checks and the A_ fields below all read from it.
        Rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        WriteJSON("""LiableSec44ABflg"":""" & IIf(Rs.RecordCount > 0 AndAlso Val(Rs.Fields("Q_44AB_A").Value & "") = 1, "Y", "N") & """,")
        If (Val(Mid(GlYear, 1, 4)) >= 2024 AndAlso Rs.RecordCount > 0 AndAlso Val(Rs.Fields("Q_44AB_A").Value & "") = 1) Then
            Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'R_TA'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Rs1.RecordCount > 0 Then
                ' The Num fields are compared through ToString with "True", which matches a
                ' Boolean true value. Each true field writes its own Cndnfor44AB key, so the
                ' output holds one such key per true flag.
                If Rs1.Fields("Num1").Value.ToString = "True" Then
                    WriteJSON("""Cndnfor44AB"":""" & "bi" & """,")
                End If
                If Rs1.Fields("Num2").Value.ToString = "True" Then
                    WriteJSON("""Cndnfor44AB"":""" & "bii" & """,")
                    WriteJSON("""BiiDetails""" & ":")
                    WriteJSON("{")
                    ' TempComa records whether a member has already been written inside
                    ' BiiDetails, so each later member gets a leading comma and the object never
                    ' starts or ends with one; Num7 comes last, so it does not set the flag.
                    Dim TempComa As Boolean = False
                    If Rs1.Fields("Num4").Value.ToString = "1" Then
                        WriteJSON("""44AD""" & ":" & """" & "Y" & """")
                        TempComa = True
                    End If
                    If Rs1.Fields("Num5").Value.ToString = "1" Then
                        WriteJSON(IIf(TempComa = True, ",", "") & """" & "44ADA" & """" & ":" & """" & "Y" & """")
                        TempComa = True
                    End If
                    If Rs1.Fields("Num6").Value.ToString = "1" Then
                        WriteJSON(IIf(TempComa = True, ",", "") & """" & "44AE" & """" & ":" & """" & "Y" & """")
                        TempComa = True
                    End If
                    If Rs1.Fields("Num7").Value.ToString = "1" Then
                        WriteJSON(IIf(TempComa = True, ",", "") & """" & "44BB" & """" & ":" & """" & "Y" & """")
                    End If
                    WriteJSON("},")
                End If
                If Rs1.Fields("Num3").Value.ToString = "True" Then
                    WriteJSON("""Cndnfor44AB"":""" & "biii" & """,")
                End If
            End If
            Rs1.Close()
        End If
        ' IncDclrdUs is reused here as a scratch flag: AuditAccountantFlg is "Y" only when
        ' Q_44AB_A is 1 and A_NAME is not empty.
        IncDclrdUs = "N"
        TotalSalesExcOneCr = "N"
        AgrOFAllAmtsRcvd = "N"
        AgrOFAllPayMade = "N"

        If Rs.RecordCount > 0 AndAlso Val(Rs.Fields("Q_44AB_A").Value & "") = 1 Then
            IncDclrdUs = "N"
        End If

        If Rs.RecordCount > 0 AndAlso Val(Rs.Fields("Q_44AB_A").Value & "") = 1 AndAlso
                    Rs.Fields("A_NAME").Value & "" <> "" Then
            IncDclrdUs = "Y"
        End If
        WriteJSON("""AuditAccountantFlg"":""" & IncDclrdUs & """,")
        IncDclrdUs = "N"
        ' The auditor details are written under the same condition that makes AuditAccountantFlg
        ' "Y", so the flag and the details appear together.
        If Rs.RecordCount > 0 AndAlso Val(Rs.Fields("Q_44AB_A").Value & "") = 1 AndAlso
                   Rs.Fields("A_NAME").Value & "" <> "" Then
            Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_Furn'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Rs1.RecordCount > 0 Then
                ' The furnish date is written as stored in txt1, without the reordering applied to
                ' audit dates.
                WriteJSON("""AuditReportFurnishDate"":""" & Rs1.Fields("txt1").Value & "" & Chr(34) & ",")
            End If
            Rs1.Close()
            If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'TA_ACK'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If Rs1.RecordCount > 0 Then
                    If Rs1.Fields("num1").Value & "" <> "" Then
                        ' AckNum44AB is written without quotes, as a JSON number, while UDIN is
                        ' quoted; each is skipped when its field is empty or Null.
                        WriteJSON("""AckNum44AB"":" & Rs1.Fields("num1").Value & "" & ",")
                    End If
                    If Rs1.Fields("num2").Value & "" <> "" Then
                        WriteJSON("""UDIN"":""" & Rs1.Fields("num2").Value & "" & Chr(34) & ",")
                    End If
                End If
                Rs1.Close()
            End If
            WriteJSON("""AuditorName"":""" & JsonText(Rs.Fields("A_NAME").Value & "") & Chr(34) & ",")
            WriteJSON("""AuditorMemNo"":""" & Rs.Fields("A_MEMNO").Value & "" & Chr(34) & ",")
            WriteJSON("""AudFrmName"":""" & Rs.Fields("A_FIRM").Value & "" & Chr(34) & ",")
            If Rs.Fields("nat_oth").Value & "" <> "" Then
                ' A seven-character registration number gets a leading zero to make eight
                ' characters, e.g. "1234567" becomes "01234567"; other lengths are written
                ' unchanged.
                WriteJSON("""AudFrmRegNo"":""" & IIf(Len(Rs.Fields("nat_oth").Value & "") = 7, "0", "") & Rs.Fields("nat_oth").Value & Chr(34) & ",")
            End If
            WriteJSON("""AudFrmPAN"":""" & Rs.Fields("A_PAN").Value & "" & Chr(34) & ",")
            WriteJSON("""AuditDate"":""" & MdaDate(Rs.Fields("Q_44AB_A_DATE").Value & "") & """,")
        End If
        Rs.Close()
        ' IncDclrdUs was reset to "N" above, so LiableSec92Eflg is "Y" only when a D_92E row
        ' exists. This method only ever sets Temp92e to "Y" and never clears it.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_92E'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            IncDclrdUs = "Y"
            Temp92e = "Y"
        End If
        Rs.Close()

        WriteJSON("""LiableSec92Eflg"":" & """" & IncDclrdUs & Chr(34) & ",")

        ' The same D_92E query runs again to write its audit date, and only the first row is used.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (type = 'D_92E')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()

            WriteJSON("""AuditDetails92E"":")
            WriteJSON("{")
            WriteJSON("""DateOfAudit"":""" & Mid(Rs.Fields("txt1").Value, 7, 4) & "-" & Mid(Rs.Fields("txt1").Value, 4, 2) & "-" & Mid(Rs.Fields("txt1").Value, 1, 2) & """" & "")
            WriteJSON("},")
            ' AccountAuditFlag has no trailing comma because it is the last member of AuditInfo,
            ' which is closed just below.
            WriteJSON("""AccountAuditFlag"":" & """" & "Y" & """")
        Else
            WriteJSON("""AccountAuditFlag"":" & """" & "N" & """")
        End If
        Rs.Close()

        IncDclrdUs = "N"

        WriteJSON("}")

        ' Nature-of-business rows are taken in SLNO order, leaving out those whose fig_2 is 44AD,
        ' 44ADA or 44AE. The key carries a leading comma because AuditInfo was closed without one,
        ' and when there are no rows the NatOfBus key is left out.
        Rs2.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and (fig_2<>'44AD' and fig_2<>'44ADA' and fig_2<>'44AE') ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs2.RecordCount > 0 Then
            WriteJSON(",""NatOfBus"":")
            WriteJSON("{")
            WriteJSON("""NatureOfBusiness"":")
            WriteJSON("[")
            Do While Not Rs2.EOF
                WriteJSON("{")
                WriteJSON("""Code"":""" & Rs2.Fields("FIG_1").Value & "" & Chr(34) & "")
                ' TradeName1 is added only when DESCR is non-empty, with its own leading comma
                ' after Code.
                If Not Rs2.Fields("DESCR").Value & "" = "" Then
                    WriteJSON(",""TradeName1"":""" & JsonText(Rs2.Fields("Descr").Value & "") & Chr(34) & "")
                End If
                Rs2.MoveNext()
                If Rs2.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            WriteJSON("}")
        End If
        Rs2.Close()
        WriteJSON("},")
        ' All three recordsets are already closed at this point, so only the references are
        ' released.
        Rs = Nothing
        Rs2 = Nothing
        Rs1 = Nothing
    End Sub
End Class
