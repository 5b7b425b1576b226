' Builds the header rows of a ZALVERIX-5 return in a caller-supplied DataSet, and maps state names
' to two-digit codes. Each detail method adds one row to an existing table whose columns must
' already match the names written. Most values depend on the number in the first four characters
' of GlYear. CreationInfo_Details also needs the connection con to be usable and reads the
' verification date from ret_1 for the current Glcode. Both rows carry ZALVERIX5_Id 1.
Partial Public Class clsMain

#Region "Common Function"
    ''' <summary>
    ''' Matching ignores case and outer spaces, so " goa " becomes "GOA" and yields "10". Two
    ''' spellings are accepted for West Bengal and for the state coded 34.
    ''' </summary>
    Public Function GetStateCode(ByVal stName As String) As String
        Select Case Trim(UCase(stName))
            Case "ANDAMAN AND NICOBAR ISLANDS" : Return "01"
            Case "ANDHRA PRADESH" : Return "02"
            Case "ARUNACHAL PRADESH" : Return "03"
            Case "ASSAM" : Return "04"
            Case "BIHAR" : Return "05"
            Case "CHANDIGARH" : Return "06"
            Case "DADRA & NAGAR HAVELI" : Return "07"
            Case "DAMAN & DIU" : Return "08"
            Case "DELHI" : Return "09"
            Case "GOA" : Return "10"
            Case "GUJARAT" : Return "11"
            Case "HARYANA" : Return "12"
            Case "HIMACHAL PRADESH" : Return "13"
            Case "JAMMU & KASHMIR" : Return "14"
            Case "KARNATAKA" : Return "15"
            Case "KERALA" : Return "16"
            Case "LAKSHADWEEP" : Return "17"
            Case "MADHYA PRADESH" : Return "18"
            Case "MAHARASHTRA" : Return "19"
            Case "MANIPUR" : Return "20"
            Case "MEGHALAYA" : Return "21"
            Case "MIZORAM" : Return "22"
            Case "NAGALAND" : Return "23"
            Case "ORISSA" : Return "24"
            Case "PONDICHERRY" : Return "25"
            Case "PUNJAB" : Return "26"
            Case "RAJASTHAN" : Return "27"
            Case "SIKKIM" : Return "28"
            Case "TAMILNADU" : Return "29"
            Case "TRIPURA" : Return "30"
            Case "UTTAR PRADESH" : Return "31"
            Case "WESTBENGAL", "WEST BENGAL" : Return "32"
            Case "CHATTISGARH" : Return "33"
            Case "UTTARANCHAL", "UTTARAKHAND" : Return "34"
            Case "JHARKHAND" : Return "35"
            Case "TELANGANA" : Return "36"
            Case "FOREIGN" : Return "99"

        End Select
        ' Any unknown, empty or misspelled name falls through to a one-character "0", not a
        ' two-digit code.
        Return "0"
    End Function

#End Region

#Region "Form_ZALVERIX5_CreationInfo"
    Public Sub CreationInfo_Details(ByRef das As System.Data.DataSet)
        Dim tabl As New System.Data.DataTable
        tabl = das.Tables("CreationInfo")
        Dim rowNew As System.Data.DataRow
        ' The "AA" defaults below survive only for years before 2011 or from 2012 to 2014, where
        ' no year branch overwrites them and no Digest is set.
        rowNew = tabl.NewRow
        rowNew("SWVersionNo") = "1.0"
        rowNew("SWCreatedBy") = "AA"
        rowNew("XMLCreatedBy") = "AA"

        Dim rs As New ADODB.Recordset
        ' A client-side cursor gives an accurate RecordCount, which the check below relies on.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_1 where code = ?"
        ' The code is passed as a parameter, not concatenated into the SQL text, and is trimmed
        ' first.
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Appending "" turns a database Null into an empty string before MdaDate receives it.
            rowNew("XMLCreationDate") = MdaDate(rs.Fields("ver_date").Value & "")
        Else
            ' With no ret_1 row for the code, End terminates the whole application, so no
            ' CreationInfo row is ever added.
            MsgBox("Please Fill verification Date." & vbCrLf & "e-Return can not be generated.", vbInformation + vbOKOnly, "XML Generator :- ZALVERIX-5")
            End
        End If
        rs.Close()
        rs = Nothing
        rowNew("IntermediaryCity") = "NEW DELHI"
        ' Val of the first four characters compares the year numerically, e.g. "2017-18" gives
        ' 2017.
        If Val(Mid(GlYear, 1, 4)) = 2011 Then
            rowNew("SWCreatedBy") = "DIT"
            rowNew("XMLCreatedBy") = "DITExcel"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2015 Then
            rowNew("SWCreatedBy") = "SW_ID_PLACEHOLDER_2015"
            rowNew("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2015"
            rowNew("Digest") = "-"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
            rowNew("SWCreatedBy") = "SW_ID_PLACEHOLDER_2016"
            rowNew("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2016"
            rowNew("Digest") = "-"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
            rowNew("SWCreatedBy") = "SW_ID_PLACEHOLDER_2017"
            rowNew("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2017"
            rowNew("Digest") = "-"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
            rowNew("SWCreatedBy") = "SW_ID_PLACEHOLDER_2018"
            rowNew("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2018"
            rowNew("Digest") = "-"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then
            rowNew("SWCreatedBy") = "SW_ID_PLACEHOLDER_2019"
            rowNew("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2019"
            rowNew("Digest") = "-"
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then
            rowNew("SWCreatedBy") = "SW_ID_PLACEHOLDER_2020"
            rowNew("XMLCreatedBy") = "SW_ID_PLACEHOLDER_2020"
            rowNew("Digest") = "-"
        End If
        ' Both detail methods use the same Id 1.
        rowNew("ZALVERIX5_Id") = Val("1")
        tabl.Rows.Add(rowNew)
    End Sub
#End Region

#Region "Form_ZALVERIX5"
    Public Sub Form_ZALVERIX5_Details(ByRef das As System.Data.DataSet)
        Dim GlYR() As String
        Dim tabl As New System.Data.DataTable
        tabl = das.Tables("Form_ZALVERIX5")
        Dim rowNew As System.Data.DataRow
        rowNew = tabl.NewRow
        rowNew("FormName") = "ZALVERIX-5"
        rowNew("Description") = "For firms, AOPs and BOIs"
        ' For "2018-19" the split yields "2018", which becomes the assessment year.
        GlYR = Split(GlYear, "-", , vbBinaryCompare)
        rowNew("AssessmentYear") = GlYR(0)
        ' Only 2018 gets Ver1.2. For example, 2017 and 2021 fall into the first branch and get
        ' Ver1.0.
        If (Val(Mid(GlYear, 1, 4)) < 2018) Or (Val(Mid(GlYear, 1, 4)) >= 2019) Then
            rowNew("SchemaVer") = "Ver1.0"
        Else
            rowNew("SchemaVer") = "Ver1.2"
        End If
        ' These checks run after the branch above, so 2019 and 2020 end as Ver1.1, replacing the
        ' Ver1.0 set there.
        If Val(Mid(GlYear, 1, 4)) = 2019 Then
            rowNew("SchemaVer") = "Ver1.1"
        End If
        If Val(Mid(GlYear, 1, 4)) = 2020 Then
            rowNew("SchemaVer") = "Ver1.1"
        End If

        rowNew("FormVer") = "Ver1.0"
        rowNew("ZALVERIX5_Id") = Val("1")
        tabl.Rows.Add(rowNew)
    End Sub
#End Region

End Class
