' Builds the two fixed header rows of the return's DataSet and maps Indian state names to
' two-digit codes. CreationInfo_Details and Form_ZALVERIX6_Details each add one row to a named
' table of the DataSet they are given. Both read the shared GlYear string, whose first four
' characters select the version and creator values. CreationInfo_Details also reads ret_1 through
' con for the row matching Glcode. Both rows get ZALVERIX7_Id of 1, and the DataSet must already
' hold the CreationInfo and Form_ZALVERIX7 tables with the columns set here.
Partial Public Class clsMain
    ''' <summary>
    ''' Input is trimmed and upper-cased before matching, so " delhi " returns "09". Two states
    ''' accept either of two spellings, so "WESTBENGAL" and "WEST BENGAL" both give "32".
    ''' </summary>
    Public Function GetStateCode(ByVal stName As String) As String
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
        End Select
        ' Any unlisted name, including an empty one, gets the one-character "0" rather than a
        ' two-digit code.
        Return "0"
    End Function

    Public Sub CreationInfo_Details(ByRef das As DataSet)
        Dim Dtmain As New DataTable
        ' The New DataTable is discarded here; Dtmain now refers to the DataSet's own table, so
        ' adding the row changes das itself.
        Dtmain = das.Tables("CreationInfo")
        With Dtmain
            Dim row As DataRow = Dtmain.NewRow
            ' SWCreatedBy and XMLCreatedBy keep "AA" only for years before 2015; the year checks
            ' below overwrite them otherwise.
            row("SWVersionNo") = "1.0"
            row("SWCreatedBy") = "AA"
            row("XMLCreatedBy") = "AA"
            Dim rsTemp As New ADODB.Recordset
            ' A client-side cursor makes RecordCount report the real number of rows, which the
            ' check below relies on.
            rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim cmdTemp As New ADODB.Command
            cmdTemp.ActiveConnection = con
            cmdTemp.CommandText = "select * from ret_1 where code = ?"
            cmdTemp.Parameters.Append(cmdTemp.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
            rsTemp.Open(cmdTemp, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                rsTemp.MoveFirst()
                ' Appending "" turns a null ver_date into an empty string before it is passed to
                ' MdaDate.
                row("XMLCreationDate") = MdaDate(rsTemp.Fields("ver_date").Value & "")
            Else
                ' With no ret_1 row for Glcode, the user is told and End stops the whole program,
                ' so no CreationInfo row is ever added.
                MsgBox("Please Fill verification Date." & vbNewLine & "e-Return can not be generated.", MsgBoxStyle.Information, "XML Generator :- ZALVERIX-6")
                End
            End If
            rsTemp.Close()
            rsTemp = Nothing
            row("IntermediaryCity") = "NEW DELHI"

            ' GlYear "2018-19" gives 2018 and so SW_ID_2018; every year from 2020 onward shares
            ' SW_ID_2020.
            If Val(Mid(GlYear, 1, 4)) = 2015 Then
                row("SWCreatedBy") = "SW_ID_2015"
                row("XMLCreatedBy") = "SW_ID_2015"
            ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                row("SWCreatedBy") = "SW_ID_2016"
                row("XMLCreatedBy") = "SW_ID_2016"
            ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                row("SWCreatedBy") = "SW_ID_2017"
                row("XMLCreatedBy") = "SW_ID_2017"
            ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                row("SWCreatedBy") = "SW_ID_2018"
                row("XMLCreatedBy") = "SW_ID_2018"
            ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then
                row("SWCreatedBy") = "SW_ID_2019"
                row("XMLCreatedBy") = "SW_ID_2019"
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then
                row("SWCreatedBy") = "SW_ID_2020"
                row("XMLCreatedBy") = "SW_ID_2020"
            End If

            ' Digest is filled only after 2014; for earlier years it stays unset in the row.
            If Val(Mid(GlYear, 1, 4)) > 2014 Then row("Digest") = "-"

            ' Val("1") yields the Double 1, which both header rows use as their id.
            row("ZALVERIX7_Id") = Val("1")

            .Rows.Add(row)

        End With
    End Sub

    ''' <summary>
    ''' Despite its name, this fills the Form_ZALVERIX7 table and names the form "ZALVERIX-7".
    ''' </summary>
    Public Sub Form_ZALVERIX6_Details(ByRef das As DataSet)
        Dim Dtmain As New DataTable
        Dtmain = das.Tables("Form_ZALVERIX7")
        With Dtmain
            Dim row As DataRow = Dtmain.NewRow

            row("FormName") = "ZALVERIX-7"
            row("Description") = "For persons including companies required to furnish return under section 139(4A) or section 139(4B) or section 139(4C) or section 139(4D)"

            ' AssessmentYear is the text before the first hyphen, so "2018-19" gives "2018"; a
            ' GlYear with no hyphen is used whole.
            Dim r4c() As String = Split(GlYear, "-")
            row("AssessmentYear") = r4c(0)

            ' Schema version defaults to Ver1.0; only exact years change it, 2018 to Ver1.4 and
            ' 2019 or 2020 to Ver1.1, so 2021 stays Ver1.0.
            row("SchemaVer") = "Ver1.0"
            If Val(Mid(GlYear, 1, 4)) = 2018 Then row("SchemaVer") = "Ver1.4"
            If Val(Mid(GlYear, 1, 4)) = 2019 Then row("SchemaVer") = "Ver1.1"
            If Val(Mid(GlYear, 1, 4)) = 2020 Then row("SchemaVer") = "Ver1.1"

            ' FormVer is Ver1.1 for 2016 alone and Ver1.0 for every other year.
            If Val(Mid(GlYear, 1, 4)) = 2016 Then
                row("FormVer") = "Ver1.1"
            Else
                row("FormVer") = "Ver1.0"
            End If

            row("ZALVERIX7_Id") = Val("1")

            .Rows.Add(row)

        End With
    End Sub

End Class
