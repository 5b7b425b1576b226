' Fills a DataSet for an XML e-return and maps state names to two-digit codes.
' CreationInfo_Details and Form_ZALVERIX6_Details each add one row, to the "CreationInfo" and
' "Form_ZALVERIX7" tables, and both tables must already exist in the DataSet with the named
' columns. Software IDs and schema and form versions are chosen from the first four characters of
' mdMain.GlYear. Both rows get ZALVERIX7_Id 1, which links them. CreationInfo_Details also reads
' ret_1 through mdMain.con, so that connection must be open first.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class clsMain

    ''' <summary>
    ''' The name is trimmed and upper-cased before matching, so " goa " returns "10". West Bengal
    ''' and the Uttaranchal/Uttarakhand entry each accept two spellings. Any name not listed,
    ''' including an empty one, returns "0".
    ''' </summary>
    Public Function GetStateCode(ByVal stName As String) As String
        Select Case VB.Trim(UCase(stName))
            Case "ANDAMAN AND NICOBAR ISLANDS"
                Return "01"
            Case "ANDHRA PRADESH"
                Return "02"
            Case "ARUNACHAL PRADESH"
                Return "03"
            Case "ASSAM"
                Return "04"
            Case "BIHAR"
                Return "05"
            Case "CHANDIGARH"
                Return "06"
            Case "DADRA & NAGAR HAVELI"
                Return "07"
            Case "DAMAN & DIU"
                Return "08"
            Case "DELHI"
                Return "09"
            Case "GOA"
                Return "10"
            Case "GUJARAT"
                Return "11"
            Case "HARYANA"
                Return "12"
            Case "HIMACHAL PRADESH"
                Return "13"
            Case "JAMMU & KASHMIR"
                Return "14"
            Case "KARNATAKA"
                Return "15"
            Case "KERALA"
                Return "16"
            Case "LAKSHADWEEP"
                Return "17"
            Case "MADHYA PRADESH"
                Return "18"
            Case "MAHARASHTRA"
                Return "19"
            Case "MANIPUR"
                Return "20"
            Case "MEGHALAYA"
                Return "21"
            Case "MIZORAM"
                Return "22"
            Case "NAGALAND"
                Return "23"
            Case "ORISSA"
                Return "24"
            Case "PONDICHERRY"
                Return "25"
            Case "PUNJAB"
                Return "26"
            Case "RAJASTHAN"
                Return "27"
            Case "SIKKIM"
                Return "28"
            Case "TAMILNADU"
                Return "29"
            Case "TRIPURA"
                Return "30"
            Case "UTTAR PRADESH"
                Return "31"
            Case "WESTBENGAL", "WEST BENGAL"
                Return "32"
            Case "CHATTISGARH"
                Return "33"
            Case "UTTARANCHAL", "UTTARAKHAND"
                Return "34"
            Case "JHARKHAND"
                Return "35"
            Case "FOREIGN"
                Return "99"
            Case Else
                Return "0"
        End Select
    End Function
    Public Sub CreationInfo_Details(ByRef das As DataSet)
        Dim RecTbl As New DataTable
        Dim RecRow As DataRow

        RecTbl = das.Tables("CreationInfo")
        RecRow = RecTbl.NewRow

        ' These placeholders are kept only for years before 2015; the year block below overwrites
        ' both for 2015 and later.
        RecRow.Item("SWVersionNo") = "1.0"
        RecRow.Item("SWCreatedBy") = "AA"
        RecRow.Item("XMLCreatedBy") = "AA"

        Dim rscheck As New ADODB.Recordset
        ' A client-side static cursor makes RecordCount a real count, so the check below can rely
        ' on it; quotes in the code are doubled before going into the SQL text.
        rscheck.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rscheck.Open("select * from ret_1 where code = '" & Replace(VB.Trim(mdMain.Glcode), "'", "''") & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rscheck.RecordCount > 0 Then
            rscheck.MoveFirst()
            ' Only the first matching row is read; appending "" turns a Null ver_date into an
            ' empty string before MdaDate gets it.
            RecRow.Item("XMLCreationDate") = mdMain.MdaDate(rscheck.Fields("ver_date").Value & "")
        Else
            ' After this message, End stops the whole application at once, so no row is added and
            ' no caller code runs.
            MsgBox("Please Fill verification Date." & vbCrLf & "e-Return can not be generated.", MsgBoxStyle.Information, "XML Generator :- ZALVERIX-6")
            End
        End If
        rscheck.Close()
        rscheck = Nothing
        RecRow.Item("IntermediaryCity") = "NEW DELHI"

        ' The year is Val of the first four characters; "2017-18" gives 2017 and so SW_ID_AY2017.
        ' Every year from 2020 on shares SW_ID_AY2020, and a non-numeric start gives 0 and keeps
        ' the placeholders.
        If Val(Mid(mdMain.GlYear, 1, 4)) = 2015 Then
            RecRow.Item("SWCreatedBy") = "SW_ID_AY2015"
            RecRow.Item("XMLCreatedBy") = "SW_ID_AY2015"
        ElseIf Val(Mid(mdMain.GlYear, 1, 4)) = 2016 Then
            RecRow.Item("SWCreatedBy") = "SW_ID_AY2016"
            RecRow.Item("XMLCreatedBy") = "SW_ID_AY2016"
        ElseIf Val(Mid(mdMain.GlYear, 1, 4)) = 2017 Then
            RecRow.Item("SWCreatedBy") = "SW_ID_AY2017"
            RecRow.Item("XMLCreatedBy") = "SW_ID_AY2017"
        ElseIf Val(Mid(mdMain.GlYear, 1, 4)) = 2018 Then
            RecRow.Item("SWCreatedBy") = "SW_ID_AY2018"
            RecRow.Item("XMLCreatedBy") = "SW_ID_AY2018"
        ElseIf Val(Mid(mdMain.GlYear, 1, 4)) = 2019 Then
            RecRow.Item("SWCreatedBy") = "SW_ID_AY2019"
            RecRow.Item("XMLCreatedBy") = "SW_ID_AY2019"
        ElseIf Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
            RecRow.Item("SWCreatedBy") = "SW_ID_AY2020"
            RecRow.Item("XMLCreatedBy") = "SW_ID_AY2020"
        End If

        ' For 2014 and earlier Digest is not assigned here.
        If Val(Mid(mdMain.GlYear, 1, 4)) > 2014 Then
            RecRow.Item("Digest") = "-"
        End If

        ' The value 1 matches the ZALVERIX7_Id set in Form_ZALVERIX6_Details.
        RecRow.Item("ZALVERIX7_Id") = VB.Val("1")
        RecTbl.Rows.Add(RecRow)
    End Sub
    Public Sub Form_ZALVERIX6_Details(ByRef das As DataSet)
        Dim RecTbl As New DataTable
        Dim RecRow As DataRow
        Dim ayear() As String
        RecTbl = das.Tables("Form_ZALVERIX7")
        RecRow = RecTbl.NewRow
        RecRow.Item("FormName") = "ZALVERIX-7"
        RecRow.Item("Description") = "For persons including companies required to furnish return under section 139(4A) or section 139(4B) or section 139(4C) or section 139(4D)"
        ' AssessmentYear is the text before the first hyphen, so "2019-20" gives "2019"; a string
        ' with no hyphen is used whole.
        ayear = Split(mdMain.GlYear, "-")
        RecRow.Item("AssessmentYear") = ayear(0)
        ' The Else sets Ver1.0 for every year but 2018, and the two checks below then override it,
        ' so 2019 and 2020 end with Ver1.1. Moving those checks above this one would leave them at
        ' Ver1.0.
        If Val(Mid(mdMain.GlYear, 1, 4)) = 2018 Then
            RecRow.Item("SchemaVer") = "Ver1.4"
        Else
            RecRow.Item("SchemaVer") = "Ver1.0"
        End If
        If Val(Mid(mdMain.GlYear, 1, 4)) = 2019 Then
            RecRow.Item("SchemaVer") = "Ver1.1"
        End If
        If Val(Mid(mdMain.GlYear, 1, 4)) = 2020 Then
            RecRow.Item("SchemaVer") = "Ver1.1"
        End If
        ' FormVer differs only for 2016; every other year, including 0 from an unreadable year,
        ' gets Ver1.0.
        If Val(Mid(mdMain.GlYear, 1, 4)) = 2016 Then
            RecRow.Item("FormVer") = "Ver1.1"
        Else
            RecRow.Item("FormVer") = "Ver1.0"
        End If

        ' Same id as the CreationInfo row.
        RecRow.Item("ZALVERIX7_Id") = VB.Val("1")
        RecTbl.Rows.Add(RecRow)
    End Sub

End Class
