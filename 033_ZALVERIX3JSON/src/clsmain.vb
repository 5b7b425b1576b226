' Turns a state name into a two-digit code and adds one row each to the "CreationInfo" and "Form_"
' & mdMain.ITRNO tables of a caller-supplied DataSet. Most row values depend on the assessment
' year, read as the first four characters of mdMain.Glyear, so "2019-20" gives 2019.
' CreationInfo_Details also queries ret_1 through mdMain.Connection2 for the verification date of
' mdMain.Glcode. Both fill methods expect the DataSet to already hold those tables with the named
' columns.
Imports System.Data.OleDb
Partial Public Class clsMain


    ''' <summary>
    ''' The name is trimmed and upper-cased first, so " kerala " matches "KERALA" and returns "16".
    ''' Matching is otherwise exact: "TAMIL NADU" with a space falls to Case Else. Both UTTARANCHAL
    ''' and UTTARAKHAND give "34".
    ''' </summary>
    Public Function GetStateCode(ByVal stName As String) As String

        Select Case Trim(UCase(stName))
            Case "ANDAMAN AND NICOBAR ISLANDS"
                GetStateCode = "01"
            Case "ANDHRA PRADESH"
                GetStateCode = "02"
            Case "ARUNACHAL PRADESH"
                GetStateCode = "03"
            Case "ASSAM"
                GetStateCode = "04"
            Case "BIHAR"
                GetStateCode = "05"
            Case "CHANDIGARH"
                GetStateCode = "06"
            Case "DADRA & NAGAR HAVELI"
                GetStateCode = "07"
            Case "DAMAN & DIU"
                GetStateCode = "08"
            Case "DELHI"
                GetStateCode = "09"
            Case "GOA"
                GetStateCode = "10"
            Case "GUJARAT"
                GetStateCode = "11"
            Case "HARYANA"
                GetStateCode = "12"
            Case "HIMACHAL PRADESH"
                GetStateCode = "13"
            Case "JAMMU & KASHMIR"
                GetStateCode = "14"
            Case "KARNATAKA"
                GetStateCode = "15"
            Case "KERALA"
                GetStateCode = "16"
            Case "LAKSHADWEEP"
                GetStateCode = "17"
            Case "MADHYA PRADESH"
                GetStateCode = "18"
            Case "MAHARASHTRA"
                GetStateCode = "19"
            Case "MANIPUR"
                GetStateCode = "20"
            Case "MEGHALAYA"
                GetStateCode = "21"
            Case "MIZORAM"
                GetStateCode = "22"
            Case "NAGALAND"
                GetStateCode = "23"
            Case "ORISSA"
                GetStateCode = "24"
            Case "PONDICHERRY"
                GetStateCode = "25"
            Case "PUNJAB"
                GetStateCode = "26"
            Case "RAJASTHAN"
                GetStateCode = "27"
            Case "SIKKIM"
                GetStateCode = "28"
            Case "TAMILNADU"
                GetStateCode = "29"
            Case "TRIPURA"
                GetStateCode = "30"
            Case "UTTAR PRADESH"
                GetStateCode = "31"
            Case "WESTBENGAL"
                GetStateCode = "32"
            Case "CHATTISGARH"
                GetStateCode = "33"
            Case "UTTARANCHAL"
                GetStateCode = "34"
            Case "UTTARAKHAND"
                GetStateCode = "34"
            Case "JHARKHAND"
                GetStateCode = "35"
            Case "TELANGANA"
                GetStateCode = "36"
            Case "FOREIGN"
                GetStateCode = "99"

            ' An unmatched name returns the single character "0", not a two-digit code.
            Case Else
                GetStateCode = "0"
        End Select

    End Function


    Public Sub CreationInfo_Details(ByRef das As DataSet)
        Dim dt As New DataTable
        dt = das.Tables("CreationInfo")

        Dim dr As DataRow
        ' The row is built detached and only joins the table at dt.Rows.Add, so an early exit
        ' leaves no partial row.
        dr = dt.NewRow
        dr("SWVersionNo") = "1.0"
        dr("SWCreatedBy") = "AA"
        dr("XMLCreatedBy") = "AA"
        Dim rs As New ADODB.Recordset
        ' A client-side static cursor makes RecordCount return the real row count rather than -1,
        ' which the check below relies on.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = mdMain.Connection2
        cmd.CommandText = "select * from ret_1 where code = ?"
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(mdMain.Glcode)))
        rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Appending "" turns a database Null into an empty string before MdaDate converts the
            ' date.
            dr("XMLCreationDate") = mdMain.MdaDate(rs.Fields("ver_date").Value & "")
        Else
            ' With no ret_1 row for this code, End stops the whole application after the message,
            ' not just this method.
            MsgBox("Please Fill verification Date." & vbCrLf & "e-Return can not be generated.", vbInformation, "XML Generator :- " & mdMain.TempZALVERIX)
            End
        End If
        rs.Close()
        rs = Nothing
        dr("IntermediaryCity") = "NEW DELHI"
        dr(ITRNO & "_Id") = Val("1")

        ' Val reads the leading digits of Glyear, so "2016-17" selects 2016. Years before 2015
        ' keep "AA" in both creator fields and never set Digest.
        If Val(Mid(mdMain.Glyear, 1, 4)) = 2015 Then
            dr("SWCreatedBy") = "SW_ID_2015_PLACEHOLDER"
            dr("XMLCreatedBy") = "SW_ID_2015_PLACEHOLDER"
            dr("Digest") = "-"
        ElseIf Val(Mid(mdMain.Glyear, 1, 4)) = 2016 Then
            dr("SWCreatedBy") = "SW_ID_2016_PLACEHOLDER"
            dr("XMLCreatedBy") = "SW_ID_2016_PLACEHOLDER"
            dr("Digest") = "-"
        ElseIf Val(Mid(mdMain.Glyear, 1, 4)) = 2017 Then
            dr("SWCreatedBy") = "SW_ID_2017_PLACEHOLDER"
            dr("XMLCreatedBy") = "SW_ID_2017_PLACEHOLDER"
            dr("Digest") = "-"
        ElseIf Val(Mid(mdMain.Glyear, 1, 4)) = 2018 Then
            dr("SWCreatedBy") = "SW_ID_2018_PLACEHOLDER"
            dr("XMLCreatedBy") = "SW_ID_2018_PLACEHOLDER"
            dr("Digest") = "-"
        ElseIf Val(Mid(mdMain.Glyear, 1, 4)) = 2019 Then
            dr("SWCreatedBy") = "SW_ID_2019_PLACEHOLDER"
            dr("XMLCreatedBy") = "SW_ID_2019_PLACEHOLDER"
        ElseIf Val(Mid(mdMain.Glyear, 1, 4)) >= 2020 Then
            dr("SWCreatedBy") = "SW_ID_2020_PLACEHOLDER"
            dr("XMLCreatedBy") = "SW_ID_2020_PLACEHOLDER"
        End If

        ' From 2019 on, this is the only place Digest is set. For 2015 to 2018 it was already set
        ' above.
        If Val(Mid(mdMain.Glyear, 1, 4)) >= 2019 Then
            dr("Digest") = "-"
        End If

        dt.Rows.Add(dr)


    End Sub
    Public Sub Form_ZALVERIX3_Details(ByRef das As DataSet)
        Dim dt As New DataTable
        dt = das.Tables("Form_" & mdMain.ITRNO)

        Dim dr As DataRow
        dr = dt.NewRow
        dr("FormName") = mdMain.TempZALVERIX
        ' Only the exact string "2007-08" gets the first description. Other years are split at
        ' 2018 by their first four digits.
        If mdMain.Glyear = "2007-08" Then
            dr("Description") = "INDIAN INCOME TAX RETURN"
        ElseIf Val(Mid(mdMain.Glyear, 1, 4)) >= 2018 Then
            dr("Description") = "For Individuals and HUFs not having income from profits and gains of business or profession"
        Else
            dr("Description") = "For Indls and HUFs partners in firms and not having any proprietorship"
        End If

        ' Splitting "2019-20" on "-" gives "2019". A Glyear without a hyphen is used whole.
        Dim AssYearCF As String() = Split(mdMain.Glyear, "-")
        Dim AssYear As String = AssYearCF(0)

        dr("AssessmentYear") = AssYear
        dr("SchemaVer") = "Ver1.0"
        dr("FormVer") = "Ver1.0"

        ' Both versions start at Ver1.0. 2018 only raises SchemaVer to Ver1.2. 2013 through 2017
        ' raise FormVer to Ver1.1. Every other year keeps Ver1.0 in both fields until the checks
        ' below.
        If Val(Mid(mdMain.Glyear, 1, 4)) = 2018 Then
            dr("SchemaVer") = "Ver1.2"
        ElseIf Val(Mid(mdMain.Glyear, 1, 4)) >= 2013 And Val(Mid(mdMain.Glyear, 1, 4)) < 2018 Then
            dr("FormVer") = "Ver1.1"
        Else
            dr("FormVer") = "Ver1.0"
        End If
        ' 2019 and 2020 set SchemaVer to Ver1.1. 2021 and later keep Ver1.0.
        If Val(Mid(mdMain.Glyear, 1, 4)) = 2019 Then
            dr("SchemaVer") = "Ver1.1"

        End If
        If Val(Mid(mdMain.Glyear, 1, 4)) = 2020 Then
            dr("SchemaVer") = "Ver1.1"

        End If
        ' The id column gets the same value, 1, as CreationInfo_Details writes.
        dr(ITRNO & "_Id") = Val("1")
        dt.Rows.Add(dr)


    End Sub


End Class
