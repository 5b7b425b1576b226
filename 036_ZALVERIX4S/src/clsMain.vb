' Fills the header rows of a return dataset and maps state names to numeric codes. Both header
' routines take the value of the first four characters of GlYear and choose their labels by it, so
' "2018-19" gives 2018. CreationInfo_Details also queries con for the verification date of the
' current Glcode and ends the program when no row is found. Each routine adds one row to a table
' that must already exist in the passed DataSet with the columns it writes.
Imports ZALVERIX_4S.mdMain
Imports SHDocVw
Imports System.Data
Imports System.Xml
Imports System.Xml.XPath
Partial Public Class clsMain

    ''' <summary>
    ''' The name is trimmed and upper-cased before matching, so " assam " becomes "ASSAM" and
    ''' returns "04". After that the match is exact, so a spelling variant falls through to Case
    ''' Else. Two names share "34".
    ''' </summary>
    Private Function GetStateCode(ByVal stName As String) As String
        GetStateCode = ""
        Select Case Trim(UCase(stName))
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
            Case "WESTBENGAL"
                Return "32"
            Case "CHATTISGARH"
                Return "33"
            Case "UTTARANCHAL", "UTTARAKHAND"
                Return "34"
            Case "JHARKHAND"
                Return "35"
            Case "TELANGANA"
                Return "36"
            Case "FOREIGN"
                Return "99"
            ' An unmatched name, including an empty string, yields the one-character "0" rather
            ' than a two-digit code.
            Case Else
                GetStateCode = "0"
        End Select
    End Function

    Sub CreationInfo_Details(ByRef das As DataSet)
        Dim tbl As New DataTable
        Dim rr As DataRow
        Dim rs As ADODB.Recordset

        ' The DataTable created above is replaced here. If the DataSet has no "CreationInfo"
        ' table, this returns Nothing and NewRow throws.
        tbl = das.Tables("CreationInfo")
        rr = tbl.NewRow
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            rr.Item("SWVersionNo") = "R1"
        Else
            rr.Item("SWVersionNo") = "1.0"

        End If
        ' This check runs after the range check so that 2018 overrides "R1" with "1.1". Swapping
        ' the two checks would lose that.
        If Val(Mid(GlYear, 1, 4)) = 2018 Then
            rr.Item("SWVersionNo") = "1.1"
        End If

        If Val(Mid(GlYear, 1, 4)) = 2015 Then
            rr.Item("SWCreatedBy") = "SW_ID_PLACEHOLDER_2015"
            rr.Item("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2015"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
            rr.Item("SWCreatedBy") = "SW_ID_PLACEHOLDER_2016"
            rr.Item("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2016"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
            rr.Item("SWCreatedBy") = "SW_ID_PLACEHOLDER_2017"
            rr.Item("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2017"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
            rr.Item("SWCreatedBy") = "SW_ID_PLACEHOLDER_2018"
            rr.Item("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2018"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then
            rr.Item("SWCreatedBy") = "SW_ID_PLACEHOLDER_2019"
            rr.Item("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2019"
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then
            rr.Item("SWCreatedBy") = "SW_ID_PLACEHOLDER_2020"
            rr.Item("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2020"
        Else
            rr.Item("SWCreatedBy") = "AA"
            rr.Item("XMLCreatedBy") = "AA"
        End If
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled before it goes into the SQL literal. The
        ' client-side static cursor makes RecordCount report the real row count.
        rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Appending "" turns a Null date into an empty string before MdaDate formats it.
            rr.Item("XMLCreationDate") = MdaDate(rs.Fields("ver_date").Value & "")
        Else
            ' With no matching row, the message is shown and End stops the whole application, so
            ' no partial row is ever added.
            MsgBox("Please Fill verification Date." & vbCrLf & "e-Return can not be generated.", MsgBoxStyle.Information, "XML Generator :- ZALVERIX-1")
            End
        End If
        rs.Close()
        rs = Nothing
        rr.Item("IntermediaryCity") = "NEW DELHI"
        ' Digest is set only from 2015 on; rows for earlier years leave it unassigned.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            rr.Item("Digest") = "-"
        End If
        rr.Item("ZALVERIX4S_Id") = Val("1")
        tbl.Rows.Add(rr)
    End Sub

    Sub Form_ZALVERIX1_Details(ByRef das As DataSet)
        Dim tbl As New DataTable
        Dim rr As DataRow
        tbl = das.Tables("Form_ZALVERIX4S")
        rr = tbl.NewRow
        ' From 2017 the form name drops the trailing S.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            rr.Item("FormName") = "ZALVERIX-4"
        Else
            rr.Item("FormName") = "ZALVERIX-4S"
        End If
        rr.Item("Description") = "For Indl having Income From Presemptive Business"
        ' The description set above is overwritten from 2018 on.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            rr.Item("Description") = "For Individuals having Income From Presemptive Business"
        End If
        Dim YY() As String
        ' The year is split on the hyphen, so "2017-18" gives "2017" for AssessmentYear. A year
        ' with no hyphen is used whole.
        YY = Split(GlYear, "-")
        rr.Item("AssessmentYear") = YY(0)
        rr.Item("SchemaVer") = "Ver1.0"
        ' Only the exact string "2007-08" gets the bare "1.0"; every other year gets "Ver1.0".
        rr.Item("FormVer") = IIf(GlYear = "2007-08", "1.0", "Ver1.0")
        ' The default "Ver1.0" is replaced only for 2018, 2019 and 2020; all other years keep it.
        If Val(Mid(GlYear, 1, 4)) = 2018 Then
            rr.Item("SchemaVer") = "Ver1.2"
        End If

        If Val(Mid(GlYear, 1, 4)) = 2019 Then
            rr.Item("SchemaVer") = "Ver1.1"
        End If

        If Val(Mid(GlYear, 1, 4)) = 2020 Then
            rr.Item("SchemaVer") = "Ver1.1"
        End If

        ' Both header rows carry the same ZALVERIX4S_Id of 1.
        rr.Item("ZALVERIX4S_Id") = Val("1")
        tbl.Rows.Add(rr)
    End Sub

End Class
