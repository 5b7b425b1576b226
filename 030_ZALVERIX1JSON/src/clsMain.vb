''' <summary>
''' Each method adds rows to one part of the ZALVERIX-1 DataSet for the client in Glcode and the year in
''' GlYear. The fixed numeric _Id values link child tables to their parent rows, with ZALVERIX1_Id 1 as
''' the root.
''' </summary>
Public Class clsMain
    ''' <summary>
    ''' Maps a state name to its two-digit code string after trimming and upper-casing it, so "
    ''' kerala " matches KERALA. Inner spacing must match the table exactly. Both UTTARANCHAL and
    ''' UTTARAKHAND give "34", and FOREIGN gives "99". PartA_GEN1_Details and ScheduleTDS2_Details
    ''' test the result with Val and stop the run on zero. ScheduleTDS1_Details compares it with 0
    ''' directly, and Schedule80G_Details writes whatever comes back.
    ''' </summary>
    Function GetStateCode(stName As String) As String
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
            Case "UTTARANCHAL"
                Return "34"
            Case "UTTARAKHAND"
                Return "34"
            Case "JHARKHAND"
                Return "35"
            Case "TELANGANA"
                Return "36"
            Case "FOREIGN"
                Return "99"
            ' Any name not listed, including an empty string, returns "0" instead of raising an
            ' error. Val("0") is 0, and that zero is the value the calling checks look for.
            Case Else
                Return "0"
        End Select
    End Function
    ''' <summary>
    ''' Adds the single CreationInfo row. The version and creator strings depend only on the year in
    ''' GlYear, the creation date comes from the client's ret_1 verification date, and the city and
    ''' digest are fixed values. If ret_1 has no row for Glcode, the user is told and the
    ''' application ends, so no CreationInfo row is ever added without a date.
    ''' </summary>
    Sub CreationInfo_Details(ByRef das As DataSet)
        Dim tb As New DataTable
        ' tb refers to the DataSet's own CreationInfo table, so rows added through it land in das.
        ' The table must already exist in the DataSet, or tb is Nothing and NewRow fails.
        tb = das.Tables("CreationInfo")

        Dim NRow As DataRow

        NRow = tb.NewRow
        ' Val(Mid(GlYear, 1, 4)) reads the leading four-digit year, and every year test in this
        ' class uses it. For example, "2018-19" gives 2018 and so "1.1", "2017-18" gives "1.0",
        ' and "2019-20" gives "R1". A GlYear that does not start with digits gives 0, which takes
        ' the "1.0" path.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            NRow("SWVersionNo") = "1.0"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
            NRow("SWVersionNo") = "1.1"
        Else
            NRow("SWVersionNo") = "R1"
        End If
        ' Each year from 2015 through 2019 has its own creator string, 2020 and later share the
        ' 2020 one, and earlier years fall to "AA". SWCreatedBy and XMLCreatedBy always receive
        ' the same value.
        If Val(Mid(GlYear, 1, 4)) = 2015 Then
            NRow("SWCreatedBy") = "YOUR_SW_ID_2015"
            NRow("XMLCreatedBy") = "YOUR_SW_ID_2015"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
            NRow("SWCreatedBy") = "YOUR_SW_ID_2016"
            NRow("XMLCreatedBy") = "YOUR_SW_ID_2016"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
            NRow("SWCreatedBy") = "YOUR_SW_ID_2017"
            NRow("XMLCreatedBy") = "YOUR_SW_ID_2017"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
            NRow("SWCreatedBy") = "YOUR_SW_ID_2018"
            NRow("XMLCreatedBy") = "YOUR_SW_ID_2018"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then
            NRow("SWCreatedBy") = "YOUR_SW_ID_2019"
            NRow("XMLCreatedBy") = "YOUR_SW_ID_2019"
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then
            NRow("SWCreatedBy") = "YOUR_SW_ID_2020"
            NRow("XMLCreatedBy") = "YOUR_SW_ID_2020"
        Else
            NRow("SWCreatedBy") = "AA"
            NRow("XMLCreatedBy") = "AA"
        End If
        Dim rsTemp As New ADODB.Recordset
        rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and each single quote is doubled before it goes into the SQL literal,
        ' so a code such as AB'C becomes AB''C and stays inside the quotes. Every query in this
        ' class quotes the code the same way.
        rsTemp.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' RecordCount gives a real count here because the cursor location is set to client-side
        ' before Open. If there are no matching rows, there is no verification date and the method
        ' cannot continue.
        If rsTemp.RecordCount > 0 Then
            rsTemp.MoveFirst()
            ' Only the first matching ret_1 row is read. Appending "" turns a Null ver_date into
            ' an empty string before MdaDate receives it.
            NRow("XMLCreationDate") = MdaDate(rsTemp.Fields("ver_date").Value & "")
        Else
            ' After the message, End terminates the whole application at once. Nothing after it in
            ' this run executes, so no return is produced.
            MsgBox("Please Fill verification Date." & vbNewLine & "e-Return can not be generated.", MsgBoxStyle.Information, "XML Generator :- ZALVERIX-1")
            End
        End If
        rsTemp.Close()
        rsTemp = Nothing

        NRow("IntermediaryCity") = "NEW DELHI"
        ' Digest is set to "-" only from 2015 onward. For earlier years the column keeps whatever
        ' default the table gives it.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then NRow("Digest") = "-"
        ' ZALVERIX1_Id 1 is the key every other top-level row in this class uses to attach to the
        ' return.
        NRow("ZALVERIX1_Id") = Val("1")

        ' One CreationInfo row is added per call, so calling this twice would leave two rows
        ' attached to the same ZALVERIX1_Id.
        tb.Rows.Add(NRow)

    End Sub

    ''' <summary>
    ''' Adds the one Form_ZALVERIX1 row: form name, description, assessment year and the schema and
    ''' form version strings. All of them are derived from GlYear alone, with no database read.
    ''' </summary>
    Sub Form_ZALVERIX1_Details(ByRef das As DataSet)
        Dim tb As New DataTable
        tb = das.Tables("Form_ZALVERIX1")
        Dim NRow As DataRow
        NRow = tb.NewRow
        NRow("FormName") = "ZALVERIX-1"
        ' Only a GlYear exactly equal to this string gets the older description. Any other value,
        ' including the same year written differently, gets the later salary and pension text.
        If GlYear = "2007-08" Then
            NRow("Description") = "INDIAN INCOME TAX RETURN"
        Else
            NRow("Description") = "For Indls having Income from Salary, Pension, family pension and Interest"
        End If
        Dim s As String()
        ' Split on "-" keeps the part before the first dash, so "2019-20" gives AssessmentYear
        ' "2019". A GlYear with no dash puts the whole string into s(0).
        s = Split(GlYear, "-")
        NRow("AssessmentYear") = s(0)
        NRow("SchemaVer") = "Ver1.0"
        ' IIf evaluates both branches and returns an Object. FormVer becomes "1.0" only for the
        ' same exact year string tested above, and "Ver1.0" otherwise.
        NRow("FormVer") = IIf(GlYear = "2007-08", "1.0", "Ver1.0")

        ' SchemaVer starts at "Ver1.0" and is raised to "Ver1.1" only for 2018 and 2019. 2020 and
        ' later years therefore go back to "Ver1.0".
        If Val(Mid(GlYear, 1, 4)) = 2018 Then NRow("SchemaVer") = "Ver1.1"
        If Val(Mid(GlYear, 1, 4)) = 2019 Then NRow("SchemaVer") = "Ver1.1"

        NRow("ZALVERIX1_Id") = Val("1")

        tb.Rows.Add(NRow)

    End Sub
    ''' <summary>
    ''' Fills PersonalInfo, AssesseeName, Address, an optional Phone row and FilingStatus from the
    ''' client's ret_1 row, with efile lookups for the country code and, in 2018, the return type.
    ''' Fixed ids tie the rows together: PersonalInfo_Id 3 links name and address to personal info,
    ''' Address_Id 4 links the phone to the address, and personal info and filing status hang off
    ''' ZALVERIX1_Id 1. It also sets MainFlag, TempDOB and GLName. If ret_1 has no row for Glcode,
    ''' nothing is added.
    ''' </summary>
    Sub PartA_GEN1_Details(ByRef das As DataSet)
        Dim tb As New DataTable
        tb = das.Tables("PersonalInfo")

        Dim NRow As DataRow
        Dim tbAssesseeName As New DataTable
        tbAssesseeName = das.Tables("AssesseeName")
        Dim NRowAss As DataRow

        Dim tbAddress As New DataTable
        tbAddress = das.Tables("Address")
        Dim NRowAddr As DataRow

        Dim tbPhone As New DataTable
        tbPhone = das.Tables("Phone")
        Dim NRowPhone As DataRow

        Dim tbFiling As New DataTable
        tbFiling = das.Tables("FilingStatus")

        Dim NRowFiling As DataRow
        Dim rsTemp1 As New ADODB.Recordset

        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsTemp1.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' rsTemp2 is shared by the emp_cate query and the later COUN lookup. Whether it is still
        ' open when the second query starts depends on which branch ran, which is why its State is
        ' checked there.
        Dim rsTemp2 As New ADODB.Recordset
        rsTemp2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsTemp1.RecordCount > 0 Then
            ' MainFlag is set as soon as a ret_1 row exists, before any field in it is validated.
            ' The row can still be rejected later by the state check.
            MainFlag = True
            rsTemp1.MoveFirst()
            NRow = tb.NewRow
            NRow("PAN") = rsTemp1.Fields("pan").Value
            ' DOB is written in the form MdaDate produces, while TempDOB keeps the raw stored text
            ' for use outside this method.
            NRow("DOB") = MdaDate(rsTemp1.Fields("dob").Value & "")
            TempDOB = rsTemp1.Fields("dob").Value & ""
            ' EmployerCategory defaults to "NA". Only the status "01" branch below can overwrite
            ' it.
            NRow("EmployerCategory") = "NA"
            ' Status "01" takes the "I" path: before 2017 it writes Gender and Status "I", and in
            ' every year it looks up the employer category. Any other status writes Gender "X" and
            ' Status "H" before 2017 and keeps the category at "NA". From 2017 Gender and Status
            ' are not written on either path.
            If (rsTemp1.Fields("status").Value & "") = "01" Then
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    ' A gender value of 1 gives "M", and any other numeric value gives "F".
                    NRow("Gender") = IIf(Val(rsTemp1.Fields("gender").Value) = 1, "M", "F")
                    NRow("Status") = "I"
                End If
                rsTemp2.Open("select emp_cate from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTemp2.RecordCount > 0 Then
                    rsTemp2.MoveFirst()
                    ' From 2020, codes 1 to 5 map to CGOV, SGOV, PSU, PE and OTH, and anything
                    ' else resets to NA. Before 2020, 1 gives GOV, 2 gives PSU, 3 gives OTH and 4
                    ' gives PE, an ordering that differs from the 2020 list. An unknown code
                    ' leaves the default NA.
                    If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                        If rsTemp2.Fields("emp_cate").Value & "" = "1" Then
                            NRow("EmployerCategory") = "CGOV"
                        ElseIf rsTemp2.Fields("emp_cate").Value & "" = "2" Then
                            NRow("EmployerCategory") = "SGOV"
                        ElseIf rsTemp2.Fields("emp_cate").Value & "" = "3" Then
                            NRow("EmployerCategory") = "PSU"
                        ElseIf rsTemp2.Fields("emp_cate").Value & "" = "4" Then
                            NRow("EmployerCategory") = "PE"
                        ElseIf rsTemp2.Fields("emp_cate").Value & "" = "5" Then
                            NRow("EmployerCategory") = "OTH"
                        Else
                            NRow("EmployerCategory") = "NA"
                        End If
                    Else
                        If rsTemp2.Fields("emp_cate").Value & "" = "1" Then
                            NRow("EmployerCategory") = "GOV"
                        ElseIf rsTemp2.Fields("emp_cate").Value & "" = "3" Then
                            NRow("EmployerCategory") = "OTH"
                        ElseIf rsTemp2.Fields("emp_cate").Value & "" = "2" Then
                            NRow("EmployerCategory") = "PSU"
                        ElseIf rsTemp2.Fields("emp_cate").Value & "" = "4" Then
                            NRow("EmployerCategory") = "PE"
                        End If
                    End If
                    ' The recordset is closed only inside the branch that found a row. If emp_cate
                    ' returned nothing, rsTemp2 stays open until the State check before the
                    ' country query.
                    rsTemp2.Close()
                End If
            Else
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    NRow("Gender") = "X"
                    NRow("Status") = "H"
                End If
                NRow("EmployerCategory") = "NA"
            End If

            ' PersonalInfo_Id 3 is the key that the AssesseeName and Address rows below reuse to
            ' attach to this row.
            NRow("PersonalInfo_Id") = Val("3")
            NRow("ZALVERIX1_Id") = Val("1")

            tb.Rows.Add(NRow)

            NRowAss = tbAssesseeName.NewRow
            ' For status "01" the three name parts go into first, middle and surname. Otherwise
            ' the whole ass_name goes into SurNameOrOrgName and the other two stay unset.
            If (rsTemp1.Fields("status").Value & "") = "01" Then
                NRowAss("FirstName") = rsTemp1.Fields("f_name1").Value
                NRowAss("MiddleName") = rsTemp1.Fields("f_name2").Value
                NRowAss("SurNameOrOrgName") = rsTemp1.Fields("f_name3").Value
                ' Each join is trimmed before the next part is added, so empty parts leave no
                ' extra spaces. With f_name1 "A", an empty f_name2 and f_name3 "B", GLName is "A
                ' B" rather than "A  B"; with only f_name3 "B" it is "B".
                GLName = Trim(Trim(Trim(rsTemp1.Fields("f_name1").Value & "") & " " & rsTemp1.Fields("f_name2").Value & "") & " " & rsTemp1.Fields("f_name3").Value & "")

            Else
                NRowAss("SurNameOrOrgName") = rsTemp1.Fields("ass_name").Value
                GLName = rsTemp1.Fields("ass_name").Value & ""
            End If

            NRowAss("PersonalInfo_Id") = Val("3")

            tbAssesseeName.Rows.Add(NRowAss)

            NRowAddr = tbAddress.NewRow
            NRowAddr("ResidenceNo") = rsTemp1.Fields("add1").Value
            NRowAddr("ResidenceName") = rsTemp1.Fields("add2").Value
            NRowAddr("RoadOrStreet") = rsTemp1.Fields("add3").Value
            NRowAddr("LocalityOrArea") = rsTemp1.Fields("add4").Value
            NRowAddr("CityOrTownOrDistrict") = rsTemp1.Fields("add5").Value
            ' The state in add6 must map to a non-zero code. A name missing from the GetStateCode
            ' table stops the run with a message and End, before any Address row is added.
            If Val(GetStateCode(rsTemp1.Fields("add6").Value & "")) <> 0 Then
                NRowAddr("StateCode") = GetStateCode(rsTemp1.Fields("add6").Value)
            Else
                MsgBox("Please fill the State of Assessee Address correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                End
            End If
            ' CountryCode is filled for 2013 and later except 2018, from txt3 of the client's
            ' efile row of type COUN. If that row is missing, CountryCode stays unset.
            If Val(Mid(GlYear, 1, 4)) >= 2013 And Val(Mid(GlYear, 1, 4)) <> 2018 Then
                ' rsTemp2 may still be open from the emp_cate query. ADO will not open a recordset
                ' that is already open, so it is closed first when needed.
                If rsTemp2.State = ADODB.ObjectStateEnum.adStateOpen Then rsTemp2.Close()
                rsTemp2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='COUN'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTemp2.RecordCount > 0 Then
                    NRowAddr("CountryCode") = rsTemp2.Fields("txt3").Value
                End If
                rsTemp2.Close()
            End If
            ' Val ignores embedded spaces, so a pincode stored as "123 456" becomes 123456. An
            ' empty or Null pincode gives 0.
            NRowAddr("PinCode") = Val(rsTemp1.Fields("pincode").Value)
            ' From 2018 the mobile country code is fixed at "91". The mobile number itself is
            ' written from 2011 onward.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then NRowAddr("CountryCodeMobile") = "91"
            If Val(Mid(GlYear, 1, 4)) >= 2011 Then NRowAddr("MobileNo") = rsTemp1.Fields("Mobile").Value
            NRowAddr("EmailAddress") = rsTemp1.Fields("email").Value
            NRowAddr("Address_Id") = Val("4")
            NRowAddr("PersonalInfo_Id") = Val("3")
            tbAddress.Rows.Add(NRowAddr)

            ' A Phone row is added only if the STD code or the number is non-empty. It links to
            ' the address through Address_Id 4.
            If Len(rsTemp1.Fields("tel_std").Value & "") > 0 Or Len(rsTemp1.Fields("tel_no").Value & "") > 0 Then
                NRowPhone = tbPhone.NewRow
                NRowPhone("STDcode") = rsTemp1.Fields("tel_std").Value & ""
                NRowPhone("PhoneNo") = rsTemp1.Fields("tel_no").Value & ""
                NRowPhone("Address_Id") = Val("4")
                tbPhone.Rows.Add(NRowPhone)
            End If

            NRowFiling = tbFiling.NewRow
            ' The ward or circle is written only before 2017.
            If Val(Mid(GlYear, 1, 4)) < 2017 Then NRowFiling("DesigOfficerWardorCircle") = rsTemp1.Fields("ward").Value

            ' Before 2011, ReturnFileSec is r_sec as stored. From 2011, an original return
            ' (ori_rev "1") keeps r_sec except that "C" becomes "16". Any other ori_rev gives "17"
            ' from 2012 and "16" in 2011.
            If Val(Mid(GlYear, 1, 4)) < 2011 Then
                NRowFiling("ReturnFileSec") = rsTemp1.Fields("r_sec").Value
            Else
                If rsTemp1.Fields("ori_rev").Value = "1" Then
                    If rsTemp1.Fields("r_sec").Value = "C" Then
                        NRowFiling("ReturnFileSec") = "16"
                    Else
                        NRowFiling("ReturnFileSec") = rsTemp1.Fields("r_sec").Value
                    End If

                Else
                    If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                        NRowFiling("ReturnFileSec") = "17"
                    Else
                        NRowFiling("ReturnFileSec") = "16"
                    End If
                End If
            End If

            ' Before 2019, ReturnType is "O" for ori_rev "1" and "R" otherwise. In 2018 an efile
            ' NewRetSec row replaces it with its txt1, and a txt1 of "T" also writes the earlier
            ' receipt number and filing date. From 2019 ReturnType is not written here.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                NRowFiling("ReturnType") = IIf(rsTemp1.Fields("ori_rev").Value = "1", "O", "R")

                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    Dim rs4 As New ADODB.Recordset
                    rs4.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    rs4.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='NewRetSec'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs4.RecordCount > 0 Then
                        NRowFiling("ReturnType") = rs4.Fields("txt1").Value & ""
                        If (rs4.Fields("txt1").Value & "") = "T" Then
                            NRowFiling("ReceiptNo") = rsTemp1.Fields("rev_rect").Value
                            NRowFiling("OrigRetFiledDate") = MdaDate(rsTemp1.Fields("rev_date").Value & "")
                        End If
                    End If
                    rs4.Close()
                End If
            End If

            ' PortugeseCC5A is set to "N" only for 2018.
            If Val(Mid(GlYear, 1, 4)) = 2018 Then
                NRowFiling("PortugeseCC5A") = "N"
            End If


            ' Every non-original return carries the earlier receipt number and filing date. For an
            ' original return these stay unset unless the 2018 "T" case above already wrote them.
            If rsTemp1.Fields("ori_rev").Value <> "1" Then
                NRowFiling("ReceiptNo") = rsTemp1.Fields("rev_rect").Value
                NRowFiling("OrigRetFiledDate") = MdaDate(rsTemp1.Fields("rev_date").Value & "")
            Else

            End If
            ' Before 2018, Q_ResidenT 1, 2 and 3 give RES, NRI and NOR. Any other value leaves
            ' ResidentialStatus unset, and from 2018 it is never written here.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                If rsTemp1.Fields("Q_ResidenT").Value = "1" Then
                    NRowFiling("ResidentialStatus") = "RES"
                ElseIf rsTemp1.Fields("Q_ResidenT").Value = "2" Then
                    NRowFiling("ResidentialStatus") = "NRI"
                ElseIf rsTemp1.Fields("Q_ResidenT").Value = "3" Then
                    NRowFiling("ResidentialStatus") = "NOR"
                End If
            End If
            ' FilingStatus attaches straight to the root id, not to PersonalInfo.
            NRowFiling("ZALVERIX1_Id") = Val("1")

            tbFiling.Rows.Add(NRowFiling)

        End If
        rsTemp1.Close()
        rsTemp1 = Nothing

    End Sub
    ''' <summary>
    ''' Reads the computed figures from ZALVERIX_1, not ret_1. Apart from the rows, it sets several
    ''' deduction globals used elsewhere.
    ''' </summary>
    Sub IncomeDeductions_Details(ByRef das As DataSet)
        ' Each deduction global set here (GL80COld, GL80D, GL80D_CAT, GL80DD, GL80DDB, GL80U,
        ' Gl80CCD1, Gl80CCD2, GLTOT6A, GLVIATOT) keeps its previous value when zalverix_1 has no
        ' row for Glcode.
        Dim tb As New DataTable
        tb = das.Tables("IncomeDeductions")

        Dim NRow As DataRow

        Dim tbIncOth As New DataTable
        tbIncOth = das.Tables("IncomeOthSrc")
        Dim NRowIncOth As DataRow

        Dim tbDeductVIA As New DataTable
        tbDeductVIA = das.Tables("DeductUndChapVIA")
        Dim NRowDeductVIA As DataRow
        Dim rsTemp1 As New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsTemp2 As New ADODB.Recordset
        rsTemp2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsTemp3 As New ADODB.Recordset
        rsTemp3.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Every figure comes from the first zalverix_1 row for Glcode. The other tables here
        ' (ret_sal, ret_house, efile) only add detail fields.
        rsTemp1.Open("select * from ZALVERIX_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            rsTemp1.MoveFirst()
            NRow = tb.NewRow
            ' IncomeFromSal is written for every year from fig_sal. The breakdown below only adds
            ' detail around it.
            NRow("IncomeFromSal") = Val(rsTemp1.Fields("fig_sal").Value & "")

            ' From 2019 the salary breakdown fields start at 0, so they are present even when
            ' ret_sal has no row. The ret_sal block below overwrites them when a row exists.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                NRow("Salary") = 0
                NRow("grossSalary") = 0
                NRow("NetSalary") = 0
                NRow("DeductionUs16ia") = 0
                NRow("EntertainmentAlw16ii") = 0
                NRow("ProfessionalTaxUs16iii") = 0
                NRow("PerquisitesValue") = 0
                NRow("ProfitsInSalary") = 0
                NRow("DeductionUs16") = 0
            End If
            ' From 2018 the salary detail comes from ret_sal. In 2018 only Salary and
            ' AlwnsNotExempt come from it, while 2019 and later get the full gross and net
            ' breakdown plus the section 16 deductions.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                rsTemp2.Open("Select * from ret_sal where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTemp2.RecordCount > 0 Then
                    If Val(Mid(GlYear, 1, 4)) = 2018 Then
                        NRow("Salary") = Val(rsTemp2.Fields("fig_201").Value & "")
                        NRow("AlwnsNotExempt") = Val(rsTemp2.Fields("fig_208").Value & "")
                    Else

                        Dim Tot_sec10 As Double = 0
                        ' Tot_sec10 sums txt3 over the client's SCHS_2018 efile rows for the
                        ' listed section 10 clauses whose txt4 is not 'Exempt'. It is then added
                        ' to Salary and grossSalary and taken back out of NetSalary.
                        rsTemp3.Open("select txt3 from efile where txt4<>'Exempt' and (txt1='10(10)' or txt1='10(10A)' or  txt1='10(10C)' or  txt1='10(10AA)' or  txt1='10(10B)' ) and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHS_2018'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsTemp3.RecordCount > 0 Then
                            Do While rsTemp3.EOF = False
                                Tot_sec10 = Tot_sec10 + Val(rsTemp3.Fields("txt3").Value & "")
                                rsTemp3.MoveNext()
                            Loop
                        End If
                        rsTemp3.Close()

                        ' Example: fig_201 500000, fig_202 20000, fig_208 10000, fig_204 5000,
                        ' profi 0 and Tot_sec10 15000 give Salary 545000, grossSalary 550000 and
                        ' NetSalary 550000 - 20000 - 15000 = 515000.
                        NRow("Salary") = Val(rsTemp2.Fields("fig_201").Value & "") + Val(rsTemp2.Fields("fig_202").Value & "") + Val(rsTemp2.Fields("fig_208").Value & "") + Tot_sec10
                        NRow("grossSalary") = Val(rsTemp2.Fields("fig_201").Value & "") + Val(rsTemp2.Fields("fig_202").Value & "") + Val(rsTemp2.Fields("fig_208").Value & "") + Val(rsTemp2.Fields("fig_204").Value & "") + Val(rsTemp2.Fields("profi").Value & "") + Tot_sec10
                        ' NetSalary reads grossSalary back from the row, so it must be computed
                        ' after grossSalary is set.
                        NRow("NetSalary") = Val(NRow("grossSalary") & "") - Val(rsTemp2.Fields("fig_202").Value & "") - Tot_sec10
                        NRow("DeductionUs16ia") = Val(rsTemp2.Fields("ded1").Value & "")
                        NRow("EntertainmentAlw16ii") = Val(rsTemp2.Fields("ded2").Value & "")
                        NRow("ProfessionalTaxUs16iii") = Val(rsTemp2.Fields("ded3").Value & "")
                    End If
                    ' From 2018, perquisites, profits in lieu of salary and the section 16 total
                    ' come straight from ret_sal. 2018 also gets these even though it skips the
                    ' gross and net lines above.
                    NRow("PerquisitesValue") = Val(rsTemp2.Fields("fig_204").Value & "")
                    NRow("ProfitsInSalary") = Val(rsTemp2.Fields("profi").Value & "")
                    NRow("DeductionUs16") = Val(rsTemp2.Fields("sal4").Value & "")
                End If
                ' rsTemp2 is closed whether or not ret_sal had a row, so the house-property
                ' queries can reopen it.
                rsTemp2.Close()

            End If


            ' House-property and other-source figures are written only from 2010. From 2013 the
            ' property type and detail are looked up, except that from 2015 a zero fig_hp skips
            ' the lookup entirely.
            If Val(Mid(GlYear, 1, 4)) >= 2010 Then
                If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    If Val(rsTemp1.Fields("fig_hp").Value & "") = 0 And Val(Mid(GlYear, 1, 4)) >= 2015 Then

                    Else
                        rsTemp2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='COUN'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsTemp2.RecordCount > 0 Then
                            ' A COUN txt2 of 1 gives "S", and 2 or any other value gives "L". With
                            ' no COUN row, TypeofHP stays unset.
                            If Val(rsTemp2.Fields("txt2").Value & "") = 2 Then
                                NRow("TypeofHP") = "L"
                            ElseIf Val(rsTemp2.Fields("txt2").Value & "") = 1 Then
                                NRow("TypeofHP") = "S"
                            Else
                                NRow("TypeofHP") = "L"
                            End If
                        End If
                        rsTemp2.Close()

                        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                            rsTemp2.Open("Select * from ret_house where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                            If rsTemp2.RecordCount > 0 Then
                                ' Rent received and local tax are written whenever TypeofHP is not
                                ' "S". An unset TypeofHP reads as "" through the & "" and so also
                                ' gets them.
                                If NRow("TypeofHP") & "" <> "S" Then
                                    NRow("GrossRentReceived") = Val(rsTemp2.Fields("fig_3_h1").Value & "")
                                End If
                                If NRow("TypeofHP") & "" <> "S" Then
                                    NRow("TaxPaidlocalAuth") = Val(rsTemp2.Fields("fig_5_h1").Value & "")
                                End If
                                NRow("AnnualValue") = Val(rsTemp2.Fields("fig_7_h1").Value & "")
                                NRow("StandardDeduction") = Val(rsTemp2.Fields("fig_8_h1").Value & "")
                                NRow("InterestPayable") = Val(rsTemp2.Fields("fig_9_h1").Value & "")

                                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                                    ' From 2019, arrears and unrealised rent are the sum of v25a
                                    ' and v25b.
                                    NRow("ArrearsUnrealizedRentRcvd") = Val(rsTemp2.Fields("v25a").Value & "") + Val(rsTemp2.Fields("v25b").Value & "")
                                End If
                            End If
                            rsTemp2.Close()
                        End If

                    End If
                End If

                ' From 2019 a zero fig_hp forces these four fields to "0" so they are still
                ' present. The lookup above was skipped in exactly this case, so no value read
                ' from ret_house is overwritten.
                If Val(rsTemp1.Fields("fig_hp").Value & "") = 0 And Val(Mid(GlYear, 1, 4)) >= 2019 Then

                    NRow("AnnualValue") = "0"
                    NRow("StandardDeduction") = "0"
                    NRow("InterestPayable") = "0"
                    NRow("ArrearsUnrealizedRentRcvd") = "0"

                End If

                NRow("TotalIncomeOfHP") = Val(rsTemp1.Fields("fig_hp").Value & "")
                NRow("IncomeOthSrc") = Val(rsTemp1.Fields("fig_other").Value & "")
            End If

            NRow("GrossTotIncome") = Val(rsTemp1.Fields("fig_gti").Value & "")

            ' TotalIncome copies fig_ti for every year before 2020. From 2020 a zero or negative
            ' fig_ti is written as 0, so -5000 stays -5000 in 2019 but becomes 0 in 2020.
            If Val(rsTemp1.Fields("fig_ti").Value & "") > 0 Or Val(Mid(GlYear, 1, 4)) < 2020 Then
                NRow("TotalIncome") = Val(rsTemp1.Fields("fig_ti").Value & "")
            Else
                NRow("TotalIncome") = 0
            End If
            ' Agricultural and aggregate income exist only before 2010.
            If Val(Mid(GlYear, 1, 4)) < 2010 Then
                NRow("NetAgriculturalIncome") = Val(rsTemp1.Fields("fig_agri").Value & "")
                NRow("AggregateIncome") = Val(rsTemp1.Fields("fig_total").Value & "")
            End If
            ' IncomeDeductions_Id 47 is the key that the IncomeOthSrc and DeductUndChapVIA rows
            ' below use to attach to this row.
            NRow("IncomeDeductions_Id") = Val("47")
            NRow("ZALVERIX1_Id") = Val("1")
            tb.Rows.Add(NRow)

            ' Before 2010, other-source income is split into family pension, interest and the rest
            ' in its own IncomeOthSrc row, also keyed 47.
            If Val(Mid(GlYear, 1, 4)) < 2010 Then
                NRowIncOth = tbIncOth.NewRow
                NRowIncOth("FamPension") = Val(rsTemp1.Fields("fig_fp").Value & "")
                NRowIncOth("IndInterest") = Val(rsTemp1.Fields("fig_int").Value & "")
                NRowIncOth("IncomeFromOS") = Val(rsTemp1.Fields("fig_other").Value & "")
                NRowIncOth("IncomeDeductions_Id") = Val(47)
                tbIncOth.Rows.Add(NRowIncOth)
            End If

            NRowDeductVIA = tbDeductVIA.NewRow
            NRowDeductVIA("Section80C") = Val(rsTemp1.Fields("fig_ded_80c").Value & "")
            ' GL80COld holds the raw zalverix_1 80C figure for use outside this method.
            GL80COld = Val(rsTemp1.Fields("fig_ded_80c").Value & "")
            ' GLTOT6A is only ever added to here, apart from the 80CCD swap below, and it starts
            ' from whatever value it had before the call. Running this method twice therefore
            ' counts the deductions twice.
            GLTOT6A = GLTOT6A + Val(rsTemp1.Fields("fig_ded_80c").Value & "")
            NRowDeductVIA("Section80CCC") = Val(rsTemp1.Fields("fig_ded_80ccc").Value & "")
            GLTOT6A = GLTOT6A + Val(rsTemp1.Fields("fig_ded_80ccc").Value & "")
            ' 80CCD is written to the row only before 2013, and 80CCF only for 2011 and 2012.
            If Val(Mid(GlYear, 1, 4)) < 2013 Then NRowDeductVIA("Section80CCD") = Val(rsTemp1.Fields("fig_ded_80ccd").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2011 And Val(Mid(GlYear, 1, 4)) < 2013 Then NRowDeductVIA("Section80CCF") = Val(rsTemp1.Fields("fig_ded_80ccf").Value & "")

            NRowDeductVIA("Section80D") = Val(rsTemp1.Fields("fig_ded_80d").Value & "")
            GL80D = Val(rsTemp1.Fields("fig_ded_80d").Value & "")
            ' fig_ded_80ccd is added to GLTOT6A for every year before 2019, and fig_ded_80ccf for
            ' every year. This is independent of the narrower years in which they are written to
            ' the row.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then GLTOT6A = GLTOT6A + Val(rsTemp1.Fields("fig_ded_80ccd").Value & "")
            GLTOT6A = GLTOT6A + Val(rsTemp1.Fields("fig_ded_80ccf").Value & "")
            GLTOT6A = GLTOT6A + Val(rsTemp1.Fields("fig_ded_80d").Value & "")
            ' GL80D_CAT is reset on every call. It is filled from the efile 80D_CAT txt1 only when
            ' 80D is positive, the year is 2017 or later, and txt1 is a non-zero number.
            GL80D_CAT = ""
            If Val(rsTemp1.Fields("fig_ded_80d").Value & "") > 0 And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                rsTemp2.Open("select txt1 from efile where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '80D_CAT'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTemp2.RecordCount > 0 Then
                    If Val(rsTemp2.Fields("txt1").Value & "") <> 0 Then
                        GL80D_CAT = rsTemp2.Fields("txt1").Value & ""
                    End If
                End If
                rsTemp2.Close()
            End If
            NRowDeductVIA("Section80DD") = Val(rsTemp1.Fields("fig_ded_80dd").Value & "")
            NRowDeductVIA("Section80DDB") = Val(rsTemp1.Fields("fig_ded_80ddb").Value & "")
            GLTOT6A = GLTOT6A + Val(rsTemp1.Fields("fig_ded_80dd").Value & "") + Val(rsTemp1.Fields("fig_ded_80ddb").Value & "")

            ' GL80DD is "1" for an 80DD amount below 100000 and "2" from 100000 up, so 75000 gives
            ' "1" and 125000 gives "2". It is left unchanged when the amount is zero.
            If Val(rsTemp1.Fields("fig_ded_80dd").Value & "") > 0 Then
                If Val(rsTemp1.Fields("fig_ded_80dd").Value & "") < 100000 Then
                    GL80DD = "1"
                Else
                    GL80DD = "2"
                End If
            End If

            ' Before 2019, up to 40000 gives "1", up to 60000 gives "2" and more gives "3". From
            ' 2019, up to 40000 gives "1" and more gives "2". So 50000 gives "2" in both periods,
            ' while 80000 gives "3" before 2019 and "2" after. A zero amount leaves GL80DDB
            ' unchanged.
            If Val(rsTemp1.Fields("fig_ded_80ddb").Value & "") > 0 Then
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    If Val(rsTemp1.Fields("fig_ded_80ddb").Value & "") <= 40000 Then
                        GL80DDB = "1"
                    ElseIf Val(rsTemp1.Fields("fig_ded_80ddb").Value & "") <= 60000 Then
                        GL80DDB = "2"
                    ElseIf Val(rsTemp1.Fields("fig_ded_80ddb").Value & "") > 0 Then
                        GL80DDB = "3"
                    End If
                Else
                    If Val(rsTemp1.Fields("fig_ded_80ddb").Value & "") <= 40000 Then
                        GL80DDB = "1"
                    Else
                        GL80DDB = "2"
                    End If
                End If
            End If
            NRowDeductVIA("Section80E") = Val(rsTemp1.Fields("fig_ded_80e").Value & "")
            ' 80EE is written for 2014, 2015 and 2017 onward, skipping 2016. It starts at 0 and
            ' takes the efile 80EE txt1 rounded by "###0", so 1234.6 becomes 1235. GLTOT6A then
            ' adds that rounded value read back from the row.
            If (Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2016) Or Val(Mid(GlYear, 1, 4)) >= 2017 Then
                NRowDeductVIA("Section80EE") = 0
                rsTemp2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80EE'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTemp2.RecordCount > 0 Then NRowDeductVIA("Section80EE") = Format(Val(rsTemp2.Fields("txt1").Value & ""), "###0")
                rsTemp2.Close()
                GLTOT6A = GLTOT6A + Val(NRowDeductVIA("Section80EE") & "")
            End If
            NRowDeductVIA("Section80G") = Val(rsTemp1.Fields("fig_ded_80g").Value & "")
            NRowDeductVIA("Section80GG") = Val(rsTemp1.Fields("fig_ded_80gg").Value & "")
            NRowDeductVIA("Section80GGA") = Val(rsTemp1.Fields("fig_ded_80gga").Value & "")
            NRowDeductVIA("Section80GGC") = Val(rsTemp1.Fields("fig_ded_80ggc").Value & "")
            NRowDeductVIA("Section80U") = Val(rsTemp1.Fields("fig_ded_80u").Value & "")
            GLTOT6A = GLTOT6A + Val(rsTemp1.Fields("fig_ded_80g").Value & "") + Val(rsTemp1.Fields("fig_ded_80gg").Value & "") + Val(rsTemp1.Fields("fig_ded_80gga").Value & "") + Val(rsTemp1.Fields("fig_ded_80ggc").Value & "") + Val(rsTemp1.Fields("fig_ded_80u").Value & "")

            ' GL80U is "1" only for exactly 75000 and "2" for any other positive amount. A zero
            ' amount leaves it unchanged.
            If Val(rsTemp1.Fields("fig_ded_80u").Value & "") > 0 Then
                If Val(rsTemp1.Fields("fig_ded_80u").Value & "") = 75000 Then
                    GL80U = "1"
                Else
                    GL80U = "2"
                End If
            End If

            ' From 2013 the employee and employer 80CCD figures come from fig_fbtvalue and
            ' fig_fbt. Both are added to GLTOT6A, as are the optional 80CCD(1B), 80TTB, 80EEA and
            ' 80EEB efile amounts.
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                NRowDeductVIA("Section80CCDEmployeeOrSE") = Val(rsTemp1.Fields("fig_fbtvalue").Value & "")
                GLTOT6A = GLTOT6A + Val(rsTemp1.Fields("fig_fbtvalue").Value & "")
                ' From 2016, 80CCD(1B) starts at 0 and takes the rounded efile txt1. GLTOT6A adds
                ' the unrounded txt1.
                If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                    NRowDeductVIA("Section80CCD1B") = 0
                    rsTemp2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80CCD1B'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsTemp2.RecordCount > 0 Then
                        NRowDeductVIA("Section80CCD1B") = Format(Val(rsTemp2.Fields("txt1").Value & ""), "###0")
                        GLTOT6A = GLTOT6A + Val(rsTemp2.Fields("txt1").Value & "")
                    End If
                    rsTemp2.Close()
                End If

                NRowDeductVIA("Section80CCDEmployer") = Val(rsTemp1.Fields("fig_fbt").Value & "")
                GLTOT6A = GLTOT6A + Val(rsTemp1.Fields("fig_fbt").Value & "")

                ' From 2019 an efile '80CCD' row replaces the zalverix_1 employee and employer figures
                ' in Gl80CCD1, Gl80CCD2 and GLTOT6A. The row fields written above keep the zalverix_1
                ' values. With fig_fbtvalue 10000, fig_fbt 5000, num4 12000 and num3 6000, GLTOT6A
                ' ends up 18000 higher, not 15000.
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' Both globals default to the zalverix_1 figures. They are replaced only when
                    ' an 80CCD efile row exists.
                    Gl80CCD1 = Val(rsTemp1.Fields("fig_fbtvalue").Value & "")
                    Gl80CCD2 = Val(rsTemp1.Fields("fig_fbt").Value & "")

                    rsTemp2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80CCD'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsTemp2.RecordCount > 0 Then
                        ' The zalverix_1 employee and employer amounts added just above are taken
                        ' back out before the efile amounts go in, so they are not counted twice.
                        GLTOT6A = GLTOT6A - Val(rsTemp1.Fields("fig_fbtvalue").Value & "")
                        GLTOT6A = GLTOT6A - Val(rsTemp1.Fields("fig_fbt").Value & "")

                        Gl80CCD1 = Val(rsTemp2.Fields("num4").Value & "")

                        Gl80CCD2 = Val(rsTemp2.Fields("num3").Value & "")

                        GLTOT6A = GLTOT6A + Val(rsTemp2.Fields("num4").Value & "") + Val(rsTemp2.Fields("num3").Value & "")
                    End If
                    rsTemp2.Close()
                End If

                ' 80RRB and 80QQB are written only before 2019, and 80CCG only before 2020. 80TTA
                ' is written for every year from 2013.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    NRowDeductVIA("Section80RRB") = Val(rsTemp1.Fields("fig_ded_80rrb").Value & "")
                    NRowDeductVIA("Section80QQB") = Val(rsTemp1.Fields("fig_fbt_adv").Value & "")

                End If

                If Val(Mid(GlYear, 1, 4)) < 2020 Then
                    NRowDeductVIA("Section80CCG") = Val(rsTemp1.Fields("fig_fbt_intt").Value & "")
                End If
                NRowDeductVIA("Section80TTA") = Val(rsTemp1.Fields("fig_fbt_self").Value & "")

                ' From 2019, 80TTB defaults to 0 and takes the rounded efile 80TTB txt1 when
                ' present. GLTOT6A adds the unrounded txt1.
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    NRowDeductVIA("Section80TTB") = 0
                    rsTemp2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80TTB'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsTemp2.RecordCount > 0 Then
                        NRowDeductVIA("Section80TTB") = Format(Val(rsTemp2.Fields("txt1").Value & ""), "###0")
                        GLTOT6A = GLTOT6A + Val(rsTemp2.Fields("txt1").Value & "")
                    End If
                    rsTemp2.Close()
                End If

                ' From 2020, 80EEA and 80EEB each default to 0 and are read from their own efile
                ' rows in the same way.
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    NRowDeductVIA("Section80EEA") = 0
                    rsTemp2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80EEA'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsTemp2.RecordCount > 0 Then
                        NRowDeductVIA("Section80EEA") = Format(Val(rsTemp2.Fields("txt1").Value & ""), "###0")
                        GLTOT6A = GLTOT6A + Val(rsTemp2.Fields("txt1").Value & "")
                    End If
                    rsTemp2.Close()

                    NRowDeductVIA("Section80EEB") = 0
                    rsTemp2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80EEB'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsTemp2.RecordCount > 0 Then
                        NRowDeductVIA("Section80EEB") = Format(Val(rsTemp2.Fields("txt1").Value & ""), "###0")
                        GLTOT6A = GLTOT6A + Val(rsTemp2.Fields("txt1").Value & "")
                    End If
                    rsTemp2.Close()
                End If

                ' For 2013 onward these four zalverix_1 figures are always added to GLTOT6A, whatever
                ' the year gates above decided to write to the row.
                GLTOT6A = GLTOT6A + Val(rsTemp1.Fields("fig_ded_80rrb").Value & "") + Val(rsTemp1.Fields("fig_fbt_adv").Value & "") + Val(rsTemp1.Fields("fig_fbt_intt").Value & "") + Val(rsTemp1.Fields("fig_fbt_self").Value & "")
            End If

            ' The chapter VI-A total is copied from fig_ded, not summed from the fields above, so
            ' it need not equal GLTOT6A.
            NRowDeductVIA("TotalChapVIADeductions") = Val(rsTemp1.Fields("fig_ded").Value & "")
            GLVIATOT = Val(rsTemp1.Fields("fig_ded").Value & "")
            NRowDeductVIA("IncomeDeductions_Id") = Val("47")
            tbDeductVIA.Rows.Add(NRowDeductVIA)
        End If
        rsTemp1.Close()
        rsTemp1 = Nothing

    End Sub
    ''' <summary>
    ''' Writes the tax computation and interest rows from zalverix_1.
    ''' </summary>
    Sub TaxComputation_Details(ByRef das As DataSet)
        Dim tb As New DataTable
        tb = das.Tables("TaxComputation")

        Dim NRow As DataRow
        Dim tbIntrst As New DataTable
        tbIntrst = das.Tables("IntrstPay")
        Dim NRowIntrst As DataRow

        Dim rsTemp1 As New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsTemp2 As New ADODB.Recordset
        rsTemp2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Only the first zalverix_1 row is used. With no row, neither the TaxComputation row nor
        ' the IntrstPay row is added.
        rsTemp1.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            rsTemp1.MoveFirst()
            NRow = tb.NewRow
            ' Tax on aggregate income and the agricultural rebate exist only before 2010.
            If Val(Mid(GlYear, 1, 4)) < 2010 Then
                NRow("TaxOnAggregateInc") = Val(rsTemp1.Fields("fig_tax1").Value & "")
                NRow("RebateOnAgriInc") = Val(rsTemp1.Fields("fig_tax2").Value & "")
            End If
            NRow("TotalTaxPayable") = Val(rsTemp1.Fields("fig_tax3").Value & "")

            ' From 2014, Rebate87A defaults to 0 and TaxPayableOnRebate to fig_tax3. A GL87A efile
            ' row replaces both with its txt1 and txt2, rounded by "###0". With no GL87A row and
            ' fig_tax3 12500, the rebate is 0 and the payable amount is 12500.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                NRow("Rebate87A") = 0
                NRow("TaxPayableOnRebate") = Val(rsTemp1.Fields("fig_tax3").Value & "")
                rsTemp2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='GL87A'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTemp2.RecordCount > 0 Then
                    NRow("Rebate87A") = Format(Val(rsTemp2.Fields("txt1").Value & ""), "###0")
                    NRow("TaxPayableOnRebate") = Format(Val(rsTemp2.Fields("txt2").Value & ""), "###0")
                End If
                rsTemp2.Close()
                ' fig_sur is written as SurchargeOnAboveCrore for 2014 to 2016 and as
                ' SurchargeOnTaxPayable before 2014. From 2017 it is not written anywhere.
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    NRow("SurchargeOnAboveCrore") = Val(rsTemp1.Fields("fig_sur").Value & "")
                End If

            End If
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                NRow("SurchargeOnTaxPayable") = Val(rsTemp1.Fields("fig_sur").Value & "")
            End If
            NRow("EducationCess") = Val(rsTemp1.Fields("fig_cess").Value & "")
            NRow("GrossTaxLiability") = Val(rsTemp1.Fields("fig_totaltax").Value & "")
            NRow("Section89") = Val(rsTemp1.Fields("fig_89").Value & "")
            ' Relief under sections 90 and 91 is written only before 2013.
            If Val(Mid(GlYear, 1, 4)) < 2013 Then NRow("Section90and91") = Val(rsTemp1.Fields("fig_90").Value & "")
            NRow("NetTaxLiability") = Val(rsTemp1.Fields("fig_bal_tax").Value & "")
            ' From 2010, total interest also sits on the computation row itself.
            If Val(Mid(GlYear, 1, 4)) >= 2010 Then NRow("TotalIntrstPay") = Val(rsTemp1.Fields("fig_234intt").Value & "")
            ' TaxComputation_Id 9 is set before 2010 and from 2013. For 2010 to 2012 it stays
            ' unset, and the block below uses the same test, so no IntrstPay child row is written
            ' in those years.
            If Val(Mid(GlYear, 1, 4)) < 2010 Or Val(Mid(GlYear, 1, 4)) >= 2013 Then NRow("TaxComputation_Id") = Val("9")
            NRow("TotTaxPlusIntrstPay") = Val(rsTemp1.Fields("fig_totaltax_intt").Value & "")
            NRow("ZALVERIX1_Id") = Val("1")
            tb.Rows.Add(NRow)

            If Val(Mid(GlYear, 1, 4)) < 2010 Or Val(Mid(GlYear, 1, 4)) >= 2013 Then
                NRowIntrst = tbIntrst.NewRow
                NRowIntrst("IntrstPayUs234A") = Val(rsTemp1.Fields("fig_234a").Value & "")
                NRowIntrst("IntrstPayUs234B") = Val(rsTemp1.Fields("fig_234b").Value & "")
                NRowIntrst("IntrstPayUs234C") = Val(rsTemp1.Fields("fig_234c").Value & "")

                ' From 2018 the late filing fee defaults to "0" and takes the txt1 of an efile
                ' L_FEE row when one exists.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then

                    NRowIntrst("LateFilingFee234F") = "0"
                    Dim rs5 As New ADODB.Recordset
                    rs5.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    rs5.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_FEE'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs5.RecordCount > 0 Then NRowIntrst("LateFilingFee234F") = Val(rs5.Fields("txt1").Value & "")
                    rs5.Close()
                    rs5 = Nothing
                End If
                ' On the interest row, TotalIntrstPay is written only before 2014. Given the outer
                ' test, that means before 2010 or in 2013.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then NRowIntrst("TotalIntrstPay") = Val(rsTemp1.Fields("fig_234intt").Value & "")
                NRowIntrst("TaxComputation_Id") = Val("9")
                tbIntrst.Rows.Add(NRowIntrst)
            End If
        End If
        rsTemp1.Close()
        rsTemp1 = Nothing

    End Sub
    ''' <summary>
    ''' Writes the TaxPaid, TaxesPaid, Refund and DepositToBankAccount rows from the client's
    ''' zalverix_1 row. TaxPaid_Id 11 links the taxes-paid row to the tax-paid row, Refund_Id 12
    ''' links the bank row to the refund, and both parents sit on ZALVERIX1_Id 1. Nothing is written
    ''' when zalverix_1 has no row.
    ''' </summary>
    Sub PartB_TTI_Details(ByRef das As DataSet)
        Dim tb As New DataTable
        tb = das.Tables("TaxPaid")
        Dim NRow As DataRow
        Dim tbTaxesPaid As New DataTable
        tbTaxesPaid = das.Tables("TaxesPaid")
        Dim NRowTaxesPaid As DataRow
        Dim tbRefund As New DataTable
        tbRefund = das.Tables("Refund")
        Dim NRowRefund As DataRow
        Dim tbDepBank As New DataTable
        tbDepBank = das.Tables("DepositToBankAccount")
        Dim NRowDepBank As DataRow

        Dim rsTemp1 As New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsTemp1.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            rsTemp1.MoveFirst()
            NRow = tb.NewRow
            ' BalTaxPayable is written when it is positive, and from 2015 always, so from 2015 a
            ' zero or negative balance is written too.
            If Val(rsTemp1.Fields("fig_taxpayable").Value & "") > 0 Or Val(Mid(GlYear, 1, 4)) >= 2015 Then NRow("BalTaxPayable") = Val(rsTemp1.Fields("fig_taxpayable").Value & "")
            NRow("TaxPaid_Id") = Val("11")
            NRow("ZALVERIX1_Id") = Val("1")

            tb.Rows.Add(NRow)
            NRowTaxesPaid = tbTaxesPaid.NewRow
            NRowTaxesPaid("AdvanceTax") = Val(rsTemp1.Fields("fig_adv").Value & "")
            NRowTaxesPaid("TDS") = Val(rsTemp1.Fields("fig_tds").Value & "")
            ' TCS is written from 2016.
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then NRowTaxesPaid("TCS") = Val(rsTemp1.Fields("fig_tcs").Value & "")
            NRowTaxesPaid("SelfAssessmentTax") = Val(rsTemp1.Fields("fig_self").Value & "")
            NRowTaxesPaid("TotalTaxesPaid") = Val(rsTemp1.Fields("fig_taxpaid").Value & "")
            NRowTaxesPaid("TaxPaid_Id") = Val("11")

            tbTaxesPaid.Rows.Add(NRowTaxesPaid)

            ' From 2011 the refund and bank rows are always written. Before 2011 they appear only
            ' when fig_refund is non-zero.
            If Val(rsTemp1.Fields("fig_refund").Value & "") <> 0 Or Val(Mid(GlYear, 1, 4)) >= 2011 Then

                NRowRefund = tbRefund.NewRow
                ' RefundDue is copied as text rather than through Val, so a Null refund becomes an
                ' empty string.
                NRowRefund("RefundDue") = rsTemp1.Fields("fig_refund").Value & ""
                NRowRefund("BankAccountNumber") = rsTemp1.Fields("bank_acc_no").Value & ""

                ' Before 2014, ECS is "Y" only when Ch_Direct is 2. Any other value, or Null,
                ' gives "N".
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    If Not IsDBNull(rsTemp1.Fields("Ch_Direct").Value) Then
                        If (rsTemp1.Fields("Ch_Direct").Value & "") = 2 Then NRowRefund("EcsRequired") = "Y" Else NRowRefund("EcsRequired") = "N"
                    Else
                        NRowRefund("EcsRequired") = "N"
                    End If
                End If


                NRowRefund("Refund_Id") = Val("12")
                NRowRefund("ZALVERIX1_Id") = Val("1")
                tbRefund.Rows.Add(NRowRefund)

                NRowDepBank = tbDepBank.NewRow
                ' The same bank_micr column is written as a trimmed IFSCCode from 2013 and as
                ' MICRCode before that.
                If Val(Mid(GlYear, 1, 4)) >= 2013 Then NRowDepBank("IFSCCode") = Trim(rsTemp1.Fields("bank_micr").Value & "") Else NRowDepBank("MICRCode") = rsTemp1.Fields("bank_micr").Value & ""
                ' An account type of 1 gives "SAV". Anything else, including an empty value, gives
                ' "CUR".
                NRowDepBank("BankAccountType") = IIf(Val(rsTemp1.Fields("bank_acc_type").Value & "") = 1, "SAV", "CUR")
                NRowDepBank("Refund_Id") = Val("12")

                tbDepBank.Rows.Add(NRowDepBank)
            End If
        End If
        rsTemp1.Close()
        rsTemp1 = Nothing

    End Sub
    ''' <summary>
    ''' Adds the Verification row and its Declaration child, linked by Verification_Id 13, from the
    ''' verification fields of the client's ret_1 row. Nothing is added when ret_1 has no row.
    ''' </summary>
    Sub Verification_Details(ByRef das As DataSet)
        Dim tb As New DataTable
        tb = das.Tables("Verification")
        Dim NRow As DataRow
        Dim tbDecl As New DataTable
        tbDecl = das.Tables("Declaration")
        Dim NRowDecl As DataRow

        Dim rsTemp1 As New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsTemp1.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            rsTemp1.MoveFirst()
            NRow = tb.NewRow

            ' Capacity "S" is written from 2018, and the verification date only before 2019.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then NRow("Capacity") = "S"
            NRow("Place") = rsTemp1.Fields("ver_place").Value & ""
            If Val(Mid(GlYear, 1, 4)) < 2019 Then NRow("Date") = MdaDate(rsTemp1.Fields("ver_date").Value & "")
            NRow("Verification_Id") = Val("13")
            NRow("ZALVERIX1_Id") = Val("1")
            tb.Rows.Add(NRow)
            NRowDecl = tbDecl.NewRow
            NRowDecl("AssesseeVerName") = rsTemp1.Fields("ver_name").Value & ""
            ' The father's name is cut to its first 25 characters.
            NRowDecl("FatherName") = Left(rsTemp1.Fields("ver_fname").Value & "", 25)

            ' The verifier's PAN is written from 2009, and only when it is not blank.
            If Val(Mid(GlYear, 1, 4)) >= 2009 And Trim(rsTemp1.Fields("ver_pan").Value & "") <> "" Then NRowDecl("AssesseeVerPAN") = rsTemp1.Fields("ver_pan").Value
            NRowDecl("Verification_Id") = Val("13")

            tbDecl.Rows.Add(NRowDecl)

        End If
        rsTemp1.Close()
        rsTemp1 = Nothing

    End Sub
    ''' <summary>
    ''' Adds one TaxReturnPreparer row from 2012 onward, and only when ret_taxes has a TRP row for
    ''' Glcode. The preparer's id, name and reimbursement are read from name_bank, add_bank1 and
    ''' add_bank2 of the first such row.
    ''' </summary>
    Sub TRP_Details(ByRef das As DataSet)
        ' Earlier years return before any recordset is opened, so there is nothing to close.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then Exit Sub
        Dim rsTemp1 As New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsTemp1.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'TRP'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            Dim tb As New DataTable
            tb = das.Tables("TaxReturnPreparer")
            Dim NRow As DataRow
            NRow = tb.NewRow
            NRow("IdentificationNoOfTRP") = rsTemp1.Fields("name_bank").Value & ""
            NRow("NameOfTRP") = rsTemp1.Fields("add_bank1").Value & ""
            NRow("ReImbFrmGov") = Val(rsTemp1.Fields("add_bank2").Value & "")
            NRow("ZALVERIX1_Id") = Val("1")
            tb.Rows.Add(NRow)
        End If
        rsTemp1.Close()
        rsTemp1 = Nothing

    End Sub
    ''' <summary>
    ''' Always adds one AIRInfo row. The eight codes start at 0 and are replaced from the first
    ''' ret_air row when one exists, so the schedule is present even with no data.
    ''' </summary>
    Sub ScheduleAIR_Details(ByRef das As DataSet)
        Dim tb As New DataTable
        tb = das.Tables("AIRInfo")
        Dim NRow As DataRow
        NRow = tb.NewRow
        NRow("Code001") = Val("0")
        NRow("Code002") = Val("0")
        NRow("Code003") = Val("0")
        NRow("Code004") = Val("0")
        NRow("Code005") = Val("0")
        NRow("Code006") = Val("0")
        NRow("Code007") = Val("0")
        NRow("Code008") = Val("0")


        Dim rsTemp1 As New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsTemp1.Open("select * from ret_air where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            rsTemp1.MoveFirst()
            NRow("Code001") = Val(rsTemp1.Fields("fig_001").Value & "")
            NRow("Code002") = Val(rsTemp1.Fields("fig_002").Value & "")
            NRow("Code003") = Val(rsTemp1.Fields("fig_003").Value & "")
            NRow("Code004") = Val(rsTemp1.Fields("fig_004").Value & "")
            NRow("Code005") = Val(rsTemp1.Fields("fig_005").Value & "")
            NRow("Code006") = Val(rsTemp1.Fields("fig_006").Value & "")
            NRow("Code007") = Val(rsTemp1.Fields("fig_007").Value & "")
            NRow("Code008") = Val(rsTemp1.Fields("fig_008").Value & "")
        End If
        rsTemp1.Close()
        rsTemp1 = Nothing
        ' The root id is set after the recordset is closed, on both the found and not-found paths.
        NRow("ZALVERIX1_Id") = Val("1")

        tb.Rows.Add(NRow)

    End Sub
    ''' <summary>
    ''' Writes the advance-tax and self-assessment-tax challans from ret_taxes, ordered by srno,
    ''' into one TaxPayments parent (id 52) and one TaxPayment row per challan with a BSR code.
    ''' TAXPay_2015 totals their amounts. Before 2011 each payment also gets a NameOfBankAndBranch
    ''' row.
    ''' </summary>
    Sub ScheduleIT_Details(ByRef das As DataSet)

        ' TAXPay_2015 is reset on every call, so it reflects only the rows written now.
        TAXPay_2015 = 0
        Dim tb As New DataTable
        tb = das.Tables("TaxPayments")
        Dim NRow As DataRow

        Dim tbTaxPayment As New DataTable
        tbTaxPayment = das.Tables("TaxPayment")
        Dim NRowTaxPayment As DataRow

        Dim tbName As New DataTable
        tbName = das.Tables("NameOfBankAndBranch")
        Dim NRowName As DataRow
        Dim rsTemp1 As New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' L1 numbers the TaxPayment rows from 53. The id is written only before 2011, when it
        ' links each payment to its NameOfBankAndBranch row.
        Dim L1 As Double = 53

        rsTemp1.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            rsTemp1.MoveFirst()
            ' Whether the parent row and any children are added depends only on the first row's
            ' BSR code. If the first row's BSR is empty, nothing is written even when later rows
            ' have one.
            If (rsTemp1.Fields("BSR_bank").Value & "") <> "" Then
                NRow = tb.NewRow
                NRow("TaxPayments_Id") = Val("52")
                NRow("ZALVERIX1_Id") = Val("1")

                tb.Rows.Add(NRow)
                Do While rsTemp1.EOF = False
                    ' Rows with an empty BSR are skipped inside the loop and do not use up an id.
                    If (rsTemp1.Fields("BSR_bank").Value & "") <> "" Then
                        NRowTaxPayment = tbTaxPayment.NewRow
                        NRowTaxPayment("BSRCode") = rsTemp1.Fields("BSR_bank").Value & ""
                        NRowTaxPayment("DateDep") = MdaDate(rsTemp1.Fields("date_dep").Value & "")
                        NRowTaxPayment("SrlNoOfChaln") = rsTemp1.Fields("sno_chal").Value & ""
                        NRowTaxPayment("Amt") = Val(rsTemp1.Fields("bank_amt").Value & "")
                        TAXPay_2015 = TAXPay_2015 + Val(rsTemp1.Fields("bank_amt").Value & "")
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then NRowTaxPayment("TaxPayment_Id") = Val(L1)
                        NRowTaxPayment("TaxPayments_Id") = Val("52")
                        tbTaxPayment.Rows.Add(NRowTaxPayment)
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            NRowName = tbName.NewRow
                            ' The bank name is cut to its first 25 characters.
                            NRowName("NameOfBank") = Mid(rsTemp1.Fields("name_bank").Value & "", 1, 25)
                            NRowName("TaxPayment_Id") = Val(L1)

                            tbName.Rows.Add(NRowName)
                        End If
                        L1 = L1 + 1
                    End If
                    rsTemp1.MoveNext()
                Loop

            End If
        End If
        rsTemp1.Close()
        rsTemp1 = Nothing
    End Sub
    ''' <summary>
    ''' Writes TDS-on-salary details from ret_taxded: one TDSonSalaries parent (id 54) and, for each
    ''' qualifying row, a TDSonSalary row and an employer row linked by TDSonSalary_Id. Before 2011
    ''' each employer also gets an AddressDetail row. TDSONSAL_2015 totals fig_11, and
    ''' TDSONSAL_2015_Count marks that a row was written.
    ''' </summary>
    Sub ScheduleTDS1_Details(ByRef das As DataSet)
        TDSONSAL_2015 = 0
        TDSONSAL_2015_Count = 0
        Dim tb As New DataTable
        tb = das.Tables("TDSonSalaries")
        Dim NRow As DataRow
        Dim TBTDSSAL As New DataTable
        TBTDSSAL = das.Tables("TDSonSalary")
        Dim NRowTDSSAL As DataRow

        Dim TBEMP As New DataTable
        TBEMP = das.Tables("EmployerOrDeductorOrCollectDetl")
        Dim NRowEMP As DataRow

        Dim TBADD As New DataTable
        TBADD = das.Tables("AddressDetail")
        Dim NRowADD As DataRow

        Dim rsTemp1 As New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' L1 numbers the salary rows from 55 and L2 the employer rows from 56. Both advance
        ' together for each row written. ScheduleTDS2_Details reads the employer ids written here
        ' to pick its own starting id.
        Dim L1 As Double = 55
        Dim L2 As Double = 56

        ' The first query only checks whether any row has fig_11. If one does, rsTemp1 is reopened
        ' as a one-row sum, so rows with fig_11 "5000" and "7000" give TOT 12000. With no such
        ' rows, the empty check result falls through and nothing is written.
        rsTemp1.Open("select * from ret_taxded where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (fig_11 is not null)", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            rsTemp1.Close()
            rsTemp1.Open("select sum(val(fig_11)) as [TOT] from ret_taxded where (fig_11 is not null) and code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        End If

        If rsTemp1.RecordCount > 0 Then
            ' The schedule is built when the sum is non-zero, or from 2015 even when it is zero.
            If (Val(rsTemp1.Fields("tot").Value & "") <> 0 Or Val(Mid(GlYear, 1, 4)) >= 2015) Then
                rsTemp1.Close()
                ' The detail pass lists the rows with fig_5, which is a different filter from the
                ' fig_11 filter used for the sum.
                rsTemp1.Open("select * from ret_taxded where code = '" & Replace(Trim(Glcode), "'", "''") & "' and fig_5 is not null", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                ' With no fig_5 rows, the method returns before the parent row is added, closing
                ' the recordset first.
                If rsTemp1.RecordCount = 0 Then
                    rsTemp1.Close()
                    Exit Sub
                End If

                NRow = tb.NewRow
                NRow("TDSonSalaries_Id") = Val("54")
                NRow("ZALVERIX1_Id") = Val("1")
                tb.Rows.Add(NRow)

                rsTemp1.MoveFirst()
                Do While rsTemp1.EOF = False
                    ' The per-row rule repeats the sum rule: before 2015 only rows with a non-zero
                    ' fig_11 are written, and from 2015 every fig_5 row is.
                    If (Val(rsTemp1.Fields("fig_11").Value & "") <> 0) Or Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        NRowTDSSAL = TBTDSSAL.NewRow
                        NRowTDSSAL("IncChrgSal") = Val(rsTemp1.Fields("fig_5").Value & "")

                        ' Chapter VI-A deductions, tax payable and refund figures are written only
                        ' before 2011.
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            NRowTDSSAL("DeductUnderChapVIA") = Val(rsTemp1.Fields("fig_7").Value & "")
                            NRowTDSSAL("TaxPayIncluSurchEdnCes") = Val(rsTemp1.Fields("fig_9").Value & "")
                            NRowTDSSAL("TaxPayRefund") = Val(rsTemp1.Fields("fig_12").Value & "")
                        End If

                        NRowTDSSAL("TotalTDSSal") = Val(rsTemp1.Fields("fig_11").Value & "")
                        TDSONSAL_2015 = TDSONSAL_2015 + Val(rsTemp1.Fields("fig_11").Value & "")
                        ' TDSONSAL_2015_Count is set to 1, not incremented, so it only marks that
                        ' at least one row was written.
                        TDSONSAL_2015_Count = 1
                        NRowTDSSAL("TDSonSalary_Id") = Val(L1)
                        NRowTDSSAL("TDSonSalaries_Id") = Val("54")
                        TBTDSSAL.Rows.Add(NRowTDSSAL)

                        NRowEMP = TBEMP.NewRow
                        NRowEMP("TAN") = Trim(rsTemp1.Fields("fig_4").Value & "")
                        ' The UTN is written only in 2009, and only when it is not blank.
                        If Val(Mid(GlYear, 1, 4)) = 2009 Then
                            If Trim(rsTemp1.Fields("utn").Value & "") <> "" Then NRowEMP("UTN") = Trim(rsTemp1.Fields("UTN").Value & "")
                        End If
                        NRowEMP("EmployerOrDeductorOrCollecterName") = rsTemp1.Fields("add1").Value & ""

                        ' The employer id is written only before 2011, when it is also the link to
                        ' the address row below.
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then NRowEMP("EmployerOrDeductorOrCollectDetl_Id") = Val(L2)
                        NRowEMP("TDSonSalary_Id") = Val(L1)
                        TBEMP.Rows.Add(NRowEMP)

                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            NRowADD = TBADD.NewRow
                            NRowADD("AddrDetail") = rsTemp1.Fields("add2").Value & ""
                            NRowADD("CityOrTownOrDistrict") = rsTemp1.Fields("add3").Value & ""
                            ' GetStateCode returns a string that is compared here with the number
                            ' 0. A returned "0" therefore counts as equal to zero and ends the
                            ' application with a message.
                            If GetStateCode(rsTemp1.Fields("add4").Value & "") <> 0 Then
                                NRowADD("StateCode") = GetStateCode(rsTemp1.Fields("add4").Value & "")
                            Else
                                MsgBox("Please fill the State of Employer in Form 16 Details Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                                End
                            End If

                            NRowADD("PinCode") = Val(rsTemp1.Fields("fig_8870").Value & "")
                            NRowADD("EmployerOrDeductorOrCollectDetl_Id") = Val(L2)
                            TBADD.Rows.Add(NRowADD)
                        End If
                        ' The ids advance only for rows actually written, so they stay
                        ' consecutive.
                        L1 = L1 + 1
                        L2 = L2 + 1
                    End If
                    rsTemp1.MoveNext()
                Loop
            End If
        End If
        rsTemp1.Close()
    End Sub
    ''' <summary>
    ''' Writes TDS-other-than-salary details from ret_taxes rows of type TDS: one TDSonOthThanSals
    ''' parent (id 57) and, for each row with a non-zero amount, a TDSonOthThanSal row and an
    ''' employer row linked by TDSonOthThanSal_Id. Before 2011 an AddressDetail row is added as
    ''' well. TDSTOT is set, and TDSOTHSAL_2015 grows by each claimed amount.
    ''' </summary>
    Sub ScheduleTDS2_Details(ByRef das As DataSet)
        Dim L1 As Double = 58
        Dim L2 As Double = 59
        ' Before 2011 the salary employer rows share these ids, so they continue above those.
        If Val(Mid(GlYear, 1, 4)) < 2011 Then
            For Each DetlRw As DataRow In das.Tables("EmployerOrDeductorOrCollectDetl").Rows
                ' If the salary employer ids were 56 through 60, L2 becomes 61. If they were only
                ' 56 and 57, Max keeps the default 59.
                L2 = Math.Max(L2, Val(DetlRw("EmployerOrDeductorOrCollectDetl_Id") & "") + 1)
            Next
        End If
        Dim tb As New DataTable
        tb = das.Tables("TDSonOthThanSals")
        Dim NRow As DataRow
        Dim TBTDSONOTH As New DataTable
        TBTDSONOTH = das.Tables("TDSonOthThanSal")
        Dim NRowTDSONOTH As DataRow
        Dim TBEMP As New DataTable
        TBEMP = das.Tables("EmployerOrDeductorOrCollectDetl")
        Dim NRowEMP As DataRow
        Dim TBADD As New DataTable
        TBADD = das.Tables("AddressDetail")
        Dim NRowADD As DataRow

        Dim rsTemp1 As New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The SQL filter drops only amounts stored as the exact text '0'. Values such as "0.00"
        ' pass the query and are removed by the Val tests below.
        rsTemp1.Open("select * from ret_taxes where bank_amt<>'0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            rsTemp1.MoveFirst()
            ' Leading rows with a zero Val amount are passed over; the schedule is added only if
            ' some row remains.
            While rsTemp1.EOF = False AndAlso Val(rsTemp1.Fields("bank_amt").Value & "") = 0
                rsTemp1.MoveNext()
            End While
            ' If every row had a zero amount, the recordset is at EOF here, and no parent or child
            ' row is added.
            If rsTemp1.EOF = False Then
                NRow = tb.NewRow
                NRow("TDSonOthThanSals_Id") = Val("57")
                NRow("ZALVERIX1_Id") = Val("1")

                tb.Rows.Add(NRow)
                Do While rsTemp1.EOF = False
                    If Val(rsTemp1.Fields("bank_amt").Value & "") <> 0 Then
                        ' TDSTOT is set to True whenever a row is written. This method never sets
                        ' it back to False.
                        TDSTOT = True
                        NRowTDSONOTH = TBTDSONOTH.NewRow
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            NRowTDSONOTH("AmtPaid") = Val(rsTemp1.Fields("amt_recd").Value & "")
                            ' Before 2011 the amount paid comes from amt_recd. A blank date_dep is
                            ' replaced by a fixed default date, so the field is never empty.
                            If Trim(rsTemp1.Fields("date_dep").Value & "") <> "" Then NRowTDSONOTH("DatePayCred") = MdaDate(rsTemp1.Fields("date_dep").Value & "") Else NRowTDSONOTH("DatePayCred") = "2007-01-01"
                        End If
                        ' From 2012 the certificate number (when not empty) and the deduction year
                        ' are written. From 2017 amt_recd is also written as AmtForTaxDeduct.
                        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                            If (rsTemp1.Fields("UTN").Value & "") <> "" Then NRowTDSONOTH("UniqueTDSCerNo") = rsTemp1.Fields("UTN").Value & ""
                            If Val(Mid(GlYear, 1, 4)) >= 2017 Then NRowTDSONOTH("AmtForTaxDeduct") = Val(rsTemp1.Fields("amt_recd").Value & "")
                            NRowTDSONOTH("DeductedYr") = rsTemp1.Fields("year").Value & ""
                        End If
                        NRowTDSONOTH("TotTDSOnAmtPaid") = Val(rsTemp1.Fields("bank_amt").Value & "")

                        NRowTDSONOTH("ClaimOutOfTotTDSOnAmtPaid") = Val(rsTemp1.Fields("last_amt").Value & "")


                        ' Unlike TDSONSAL_2015 in ScheduleTDS1_Details, TDSOTHSAL_2015 is not
                        ' reset in this method. It keeps adding to whatever value it held before
                        ' the call.
                        TDSOTHSAL_2015 = TDSOTHSAL_2015 + Val(rsTemp1.Fields("last_amt").Value & "")


                        ' These ids start at 58 and 59 (before 2011 the employer id above the salary ones),
                        ' as in ScheduleTCS. TDS and TCS rows in the shared employer table are told apart
                        ' by TDSonOthThanSal_Id versus TCS_Id.
                        NRowTDSONOTH("TDSonOthThanSal_Id") = Val(L1)
                        NRowTDSONOTH("TDSonOthThanSals_Id") = Val("57")
                        TBTDSONOTH.Rows.Add(NRowTDSONOTH)

                        NRowEMP = TBEMP.NewRow
                        ' TAN and, in 2009, the UTN are written as raw field values without
                        ' trimming.
                        NRowEMP("TAN") = rsTemp1.Fields("tan").Value
                        If Val(Mid(GlYear, 1, 4)) = 2009 Then
                            If Trim(rsTemp1.Fields("utn").Value & "") <> "" Then NRowEMP("UTN") = rsTemp1.Fields("utn").Value
                        End If

                        NRowEMP("EmployerOrDeductorOrCollecterName") = rsTemp1.Fields("name_bank").Value & ""

                        If Val(Mid(GlYear, 1, 4)) < 2011 Then NRowEMP("EmployerOrDeductorOrCollectDetl_Id") = Val(L2)
                        NRowEMP("TDSonOthThanSal_Id") = Val(L1)
                        TBEMP.Rows.Add(NRowEMP)
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            NRowADD = TBADD.NewRow
                            NRowADD("AddrDetail") = rsTemp1.Fields("add_bank1").Value & ""
                            NRowADD("CityOrTownOrDistrict") = rsTemp1.Fields("add_bank2").Value & ""

                            ' A deductor state missing from the GetStateCode table stops the run
                            ' with a message and End, leaving the rows already added for earlier
                            ' deductors in place.
                            If Val(GetStateCode(rsTemp1.Fields("state").Value & "")) <> 0 Then
                                NRowADD("StateCode") = GetStateCode(rsTemp1.Fields("state").Value & "")
                            Else
                                MsgBox("Please fill the State of deductor in Form 16A TDS Details Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                                End
                            End If

                            NRowADD("PinCode") = Val(rsTemp1.Fields("pin").Value & "")
                            NRowADD("EmployerOrDeductorOrCollectDetl_Id") = Val(L2)
                            TBADD.Rows.Add(NRowADD)
                        End If
                        L1 = L1 + 1
                        L2 = L2 + 1
                    End If
                    rsTemp1.MoveNext()
                Loop
            End If
        End If
        rsTemp1.Close()
        rsTemp1 = Nothing

    End Sub

    ''' <summary>
    ''' Writes TCS details the same way as ScheduleTDS2_Details, from ret_taxes rows of type TCS:
    ''' one ScheduleTCS parent with id 57 and, for each non-zero row, a TCS row plus a collector row
    ''' in the shared employer table, linked by TCS_Id. TCS_2016 accumulates last_amt and is not
    ''' reset here.
    ''' </summary>
    Sub ScheduleTCS_Details(ByRef das As DataSet)
        ' L1 starts at 58 like the TDS ids. Collector rows are told apart from deductor rows in
        ' the shared table because they fill TCS_Id rather than TDSonOthThanSal_Id.
        Dim L1 As Double = 58
        Dim L2 As Double = 59
        Dim tb As New DataTable
        tb = das.Tables("ScheduleTCS")
        Dim NRow As DataRow
        Dim TBTDSONOTH As New DataTable
        TBTDSONOTH = das.Tables("TCS")
        Dim NRowTDSONOTH As DataRow
        Dim TBEMP As New DataTable
        TBEMP = das.Tables("EmployerOrDeductorOrCollectDetl")
        Dim NRowEMP As DataRow

        Dim rsTemp1 As New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsTemp1.Open("select * from ret_taxes where bank_amt<>'0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TCS'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            rsTemp1.MoveFirst()
            ' Leading rows with a zero Val amount are skipped, and the schedule is added only if a
            ' non-zero row remains.
            While rsTemp1.EOF = False AndAlso Val(rsTemp1.Fields("bank_amt").Value & "") = 0
                rsTemp1.MoveNext()
            End While
            If rsTemp1.EOF = False Then
                NRow = tb.NewRow
                NRow("ScheduleTCS_Id") = Val("57")
                NRow("ZALVERIX1_Id") = Val("1")

                tb.Rows.Add(NRow)
                Do While rsTemp1.EOF = False
                    If Val(rsTemp1.Fields("bank_amt").Value & "") <> 0 Then
                        NRowTDSONOTH = TBTDSONOTH.NewRow
                        ' From 2017 the collected amount and year are written. The year is the raw
                        ' field value.
                        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                            NRowTDSONOTH("AmtTaxCollected") = Val(rsTemp1.Fields("amt_recd").Value & "")
                            NRowTDSONOTH("CollectedYr") = rsTemp1.Fields("year").Value
                        End If

                        NRowTDSONOTH("TotalTCS") = Val(rsTemp1.Fields("bank_amt").Value & "")

                        ' The claimed amount last_amt is written on the row and added to TCS_2016.
                        NRowTDSONOTH("AmtTCSClaimedThisYear") = Val(rsTemp1.Fields("last_amt").Value & "")


                        TCS_2016 = TCS_2016 + Val(rsTemp1.Fields("last_amt").Value & "")


                        NRowTDSONOTH("TCS_Id") = Val(L1)
                        NRowTDSONOTH("ScheduleTCS_Id") = Val("57")
                        TBTDSONOTH.Rows.Add(NRowTDSONOTH)

                        NRowEMP = TBEMP.NewRow
                        NRowEMP("TAN") = rsTemp1.Fields("tan").Value
                        NRowEMP("EmployerOrDeductorOrCollecterName") = rsTemp1.Fields("name_bank").Value & ""
                        NRowEMP("TCS_Id") = Val(L1)

                        TBEMP.Rows.Add(NRowEMP)
                        L1 = L1 + 1
                        L2 = L2 + 1
                    End If
                    rsTemp1.MoveNext()
                Loop
            End If
        End If
        rsTemp1.Close()
        rsTemp1 = Nothing

    End Sub
    ''' <summary>
    ''' Builds Schedule 80G from ret_dep1 donation rows of types 80GA, 80GB, 80GC and 80GD whose
    ''' fig_1 is not '0'. A first pass totals all four types into the Schedule80G row (id 946). Each
    ''' type is then read again for its own total row (ids 947 to 950) and one DoneeWithPan plus
    ''' AddressDetail row per donee. GL80G is reset to False and becomes True only when some
    ''' donation row exists.
    ''' </summary>
    Sub Schedule80G_Details(ByRef das As DataSet)

        GL80G = False
        ' Each type numbers its donees from its own starting value: 80GA from 948, 80GB from 960,
        ' 80GC from 981 and 80GD from 992. Each AddressDetail row reuses the id of its donee row.
        Dim L1 As Double = 948
        Dim L2 As Double = 960
        Dim L3 As Double = 981
        Dim L4 As Double = 992
        Dim tb As New DataTable
        tb = das.Tables("Schedule80G")
        Dim NRow As DataRow

        Dim tbDon100 As New DataTable
        tbDon100 = das.Tables("Don100Percent")
        Dim NRowDon100 As DataRow

        Dim tbDon50NoAppr As New DataTable
        tbDon50NoAppr = das.Tables("Don50PercentNoApprReqd")
        Dim NRowDon50NoAppr As DataRow

        Dim tbDon100Appr As New DataTable
        tbDon100Appr = das.Tables("Don100PercentApprReqd")
        Dim NRowDon100Appr As DataRow

        Dim tbDon50Appr As New DataTable
        tbDon50Appr = das.Tables("Don50PercentApprReqd")
        Dim NRowDon50Appr As DataRow

        Dim tbDonPan As New DataTable
        tbDonPan = das.Tables("DoneeWithPan")
        Dim NRowDonPan As DataRow

        Dim tbAddr As New DataTable
        tbAddr = das.Tables("AddressDetail")
        Dim NRowAddr As DataRow

        ' These four running totals serve the combined pass first and are then reset before each
        ' type's pass.
        Dim Gl80G_Tot100 As Double = 0
        Dim Gl80G_TotEligible100 As Double = 0
        Dim Gl80G_TotDon100Cash As Double = 0
        Dim Gl80G_TotDon100Other As Double = 0

        Dim rsTemp1 As New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rsTemp2 As New ADODB.Recordset
        rsTemp2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsTemp1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA' OR d_type='80GB' OR d_type='80GC' OR d_type='80GD') and fig_1 <>'0'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            GL80G = True
            rsTemp1.MoveFirst()
            Do While rsTemp1.EOF = False
                Gl80G_Tot100 = Gl80G_Tot100 + Val(rsTemp1.Fields("fig_1").Value & "")
                Gl80G_TotEligible100 = Gl80G_TotEligible100 + Val(rsTemp1.Fields("fig_2").Value & "")
                ' A zero fig_3 counts the donation as other mode and a non-zero fig_3 as cash.
                ' Rows of 1000 with fig_3 0 and 500 with fig_3 1 give cash 500, other 1000 and
                ' total 1500.
                If Val(rsTemp1.Fields("Fig_3").Value & "") = 0 Then
                    Gl80G_TotDon100Other = Gl80G_TotDon100Other + Val(rsTemp1.Fields("fig_1").Value & "")
                Else
                    Gl80G_TotDon100Cash = Gl80G_TotDon100Cash + Val(rsTemp1.Fields("fig_1").Value & "")
                End If
                rsTemp1.MoveNext()
            Loop
            NRow = tb.NewRow
            NRow("TotalEligibleDonationsUs80G") = Val(Gl80G_TotEligible100)
            ' The cash and other-mode split is written only from 2019. The total and eligible
            ' amounts are written in every year.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                NRow("TotalDonationsUs80GCash") = Val(Gl80G_TotDon100Cash)
                NRow("TotalDonationsUs80GOtherMode") = Val(Gl80G_TotDon100Other)
            End If
            NRow("TotalDonationsUs80G") = Val(Gl80G_Tot100)
            NRow("Schedule80G_Id") = Val("946")
            NRow("ZALVERIX1_Id") = Val("1")
            tb.Rows.Add(NRow)


            ' 80GA rows become the Don100Percent group with id 947.
            rsTemp2.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsTemp2.RecordCount > 0 Then
                ' The totals still hold all four types from the first pass, so they are cleared
                ' before summing 80GA alone.
                Gl80G_Tot100 = 0
                Gl80G_TotEligible100 = 0
                Gl80G_TotDon100Cash = 0
                Gl80G_TotDon100Other = 0
                rsTemp2.MoveFirst()
                Do While rsTemp2.EOF = False
                    Gl80G_Tot100 = Gl80G_Tot100 + Val(rsTemp2.Fields("fig_1").Value & "")
                    Gl80G_TotEligible100 = Gl80G_TotEligible100 + Val(rsTemp2.Fields("fig_2").Value & "")
                    If Val(rsTemp2.Fields("Fig_3").Value & "") = 0 Then
                        Gl80G_TotDon100Other = Gl80G_TotDon100Other + Val(rsTemp2.Fields("fig_1").Value & "")
                    Else
                        Gl80G_TotDon100Cash = Gl80G_TotDon100Cash + Val(rsTemp2.Fields("fig_1").Value & "")
                    End If
                    rsTemp2.MoveNext()
                Loop
                NRowDon100 = tbDon100.NewRow
                NRowDon100("TotEligibleDon100Percent") = Val(Gl80G_TotEligible100)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    NRowDon100("TotDon100PercentCash") = Val(Gl80G_TotDon100Cash)
                    NRowDon100("TotDon100PercentOtherMode") = Val(Gl80G_TotDon100Other)
                End If
                NRowDon100("TotDon100Percent") = Val(Gl80G_Tot100)
                NRowDon100("Don100Percent_Id") = Val("947")
                NRowDon100("Schedule80G_Id") = Val("946")
                tbDon100.Rows.Add(NRowDon100)

                ' MoveFirst rewinds the same recordset for a second pass that writes one row per
                ' donee. The fig_1 check repeats the SQL filter for amounts such as "0.00" that
                ' are not the literal '0'.
                rsTemp2.MoveFirst()
                Do While rsTemp2.EOF = False
                    If Val(rsTemp2.Fields("fig_1").Value & "") <> 0 Then
                        NRowDonPan = tbDonPan.NewRow
                        NRowDonPan("DoneeWithPanName") = Trim(rsTemp2.Fields("name").Value & "")
                        NRowDonPan("DoneePAN") = Trim(rsTemp2.Fields("fig_12").Value & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then

                            ' From 2019 each donee's amount goes entirely to cash or entirely to
                            ' other mode according to fig_3, and the other field is set to 0.
                            If Val(rsTemp2.Fields("fig_3").Value & "") = 0 Then
                                NRowDonPan("DonationAmtCash") = 0
                                NRowDonPan("DonationAmtOtherMode") = Val(rsTemp2.Fields("fig_1").Value & "")
                            Else
                                NRowDonPan("DonationAmtOtherMode") = 0
                                NRowDonPan("DonationAmtCash") = Val(rsTemp2.Fields("fig_1").Value & "")
                            End If
                        End If

                        NRowDonPan("DonationAmt") = Val(rsTemp2.Fields("fig_1").Value & "")
                        NRowDonPan("EligibleDonationAmt") = Val(rsTemp2.Fields("fig_2").Value & "")
                        NRowDonPan("DoneewithPAN_Id") = Val(L1)
                        NRowDonPan("Don100Percent_Id") = Val("947")
                        tbDonPan.Rows.Add(NRowDonPan)

                        NRowAddr = tbAddr.NewRow
                        NRowAddr("AddrDetail") = rsTemp2.Fields("add").Value & ""
                        NRowAddr("CityOrTownOrDistrict") = rsTemp2.Fields("city").Value & ""
                        ' The state code is written exactly as GetStateCode returns it, so an
                        ' unknown name is stored as "0" and the run continues.
                        NRowAddr("StateCode") = GetStateCode(rsTemp2.Fields("state").Value & "")
                        NRowAddr("PinCode") = Val(rsTemp2.Fields("pin").Value & "" & "")
                        NRowAddr("DoneewithPAN_Id") = Val(L1)
                        tbAddr.Rows.Add(NRowAddr)
                        L1 = L1 + 1
                    End If
                    rsTemp2.MoveNext()
                Loop
            End If
            ' rsTemp2 is closed after each type's pass, whether or not it found rows, so the next
            ' type can reopen it.
            rsTemp2.Close()


            ' 80GB rows become the Don50PercentNoApprReqd group with id 948, with donee ids
            ' counted by L2.
            rsTemp2.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GB') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsTemp2.RecordCount > 0 Then
                Gl80G_Tot100 = 0
                Gl80G_TotEligible100 = 0
                Gl80G_TotDon100Cash = 0
                Gl80G_TotDon100Other = 0
                rsTemp2.MoveFirst()
                Do While rsTemp2.EOF = False
                    Gl80G_Tot100 = Gl80G_Tot100 + Val(rsTemp2.Fields("fig_1").Value & "")
                    Gl80G_TotEligible100 = Gl80G_TotEligible100 + Val(rsTemp2.Fields("fig_2").Value & "")
                    If Val(rsTemp2.Fields("Fig_3").Value & "") = 0 Then
                        Gl80G_TotDon100Other = Gl80G_TotDon100Other + Val(rsTemp2.Fields("fig_1").Value & "")
                    Else
                        Gl80G_TotDon100Cash = Gl80G_TotDon100Cash + Val(rsTemp2.Fields("fig_1").Value & "")
                    End If
                    rsTemp2.MoveNext()
                Loop
                NRowDon50NoAppr = tbDon50NoAppr.NewRow
                NRowDon50NoAppr("TotEligibleDon50Percent") = Val(Gl80G_TotEligible100)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then

                    NRowDon50NoAppr("TotDon50PercentNoApprReqdCash") = Val(Gl80G_TotDon100Cash)
                    NRowDon50NoAppr("TotDon50PercentNoApprReqdOtherMode") = Val(Gl80G_TotDon100Other)
                End If
                NRowDon50NoAppr("TotDon50PercentNoApprReqd") = Val(Gl80G_Tot100)
                NRowDon50NoAppr("Don50PercentNoApprReqd_Id") = Val("948")
                NRowDon50NoAppr("Schedule80G_Id") = Val("946")
                tbDon50NoAppr.Rows.Add(NRowDon50NoAppr)

                rsTemp2.MoveFirst()
                Do While rsTemp2.EOF = False
                    If Val(rsTemp2.Fields("fig_1").Value & "") <> 0 Then
                        NRowDonPan = tbDonPan.NewRow
                        NRowDonPan("DoneeWithPanName") = Trim(rsTemp2.Fields("name").Value & "")
                        NRowDonPan("DoneePAN") = Trim(rsTemp2.Fields("fig_12").Value & "")

                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then

                            If Val(rsTemp2.Fields("fig_3").Value & "") = 0 Then
                                NRowDonPan("DonationAmtCash") = 0
                                NRowDonPan("DonationAmtOtherMode") = Val(rsTemp2.Fields("fig_1").Value & "")
                            Else
                                NRowDonPan("DonationAmtOtherMode") = 0
                                NRowDonPan("DonationAmtCash") = Val(rsTemp2.Fields("fig_1").Value & "")
                            End If
                        End If

                        NRowDonPan("DonationAmt") = Val(rsTemp2.Fields("fig_1").Value & "")
                        NRowDonPan("EligibleDonationAmt") = Val(rsTemp2.Fields("fig_2").Value & "")
                        NRowDonPan("DoneewithPAN_Id") = Val(L2)
                        NRowDonPan("Don50PercentNoApprReqd_Id") = Val("948")
                        tbDonPan.Rows.Add(NRowDonPan)

                        NRowAddr = tbAddr.NewRow
                        NRowAddr("AddrDetail") = rsTemp2.Fields("add").Value & ""
                        NRowAddr("CityOrTownOrDistrict") = rsTemp2.Fields("city").Value & ""
                        NRowAddr("StateCode") = GetStateCode(rsTemp2.Fields("state").Value & "")
                        NRowAddr("PinCode") = Val(rsTemp2.Fields("pin").Value & "" & "")
                        NRowAddr("DoneewithPAN_Id") = Val(L2)
                        tbAddr.Rows.Add(NRowAddr)
                        L2 = L2 + 1
                    End If
                    rsTemp2.MoveNext()
                Loop
            End If
            rsTemp2.Close()

            ' 80GC rows become the Don100PercentApprReqd group with id 949, with donee ids counted
            ' by L3.
            rsTemp2.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GC') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsTemp2.RecordCount > 0 Then
                Gl80G_Tot100 = 0
                Gl80G_TotEligible100 = 0
                Gl80G_TotDon100Cash = 0
                Gl80G_TotDon100Other = 0
                rsTemp2.MoveFirst()
                Do While rsTemp2.EOF = False
                    Gl80G_Tot100 = Gl80G_Tot100 + Val(rsTemp2.Fields("fig_1").Value & "")
                    Gl80G_TotEligible100 = Gl80G_TotEligible100 + Val(rsTemp2.Fields("fig_2").Value & "")
                    If Val(rsTemp2.Fields("Fig_3").Value & "") = 0 Then
                        Gl80G_TotDon100Other = Gl80G_TotDon100Other + Val(rsTemp2.Fields("fig_1").Value & "")
                    Else
                        Gl80G_TotDon100Cash = Gl80G_TotDon100Cash + Val(rsTemp2.Fields("fig_1").Value & "")
                    End If
                    rsTemp2.MoveNext()
                Loop
                NRowDon100Appr = tbDon100Appr.NewRow
                NRowDon100Appr("TotEligibleDon100PercentApprReqd") = Val(Gl80G_TotEligible100)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then

                    NRowDon100Appr("TotDon100PercentApprReqdCash") = Val(Gl80G_TotDon100Cash)
                    NRowDon100Appr("TotDon100PercentApprReqdOtherMode") = Val(Gl80G_TotDon100Other)
                End If
                NRowDon100Appr("TotDon100PercentApprReqd") = Val(Gl80G_Tot100)
                NRowDon100Appr("Don100PercentApprReqd_Id") = Val("949")
                NRowDon100Appr("Schedule80G_Id") = Val("946")
                tbDon100Appr.Rows.Add(NRowDon100Appr)

                rsTemp2.MoveFirst()
                Do While rsTemp2.EOF = False

                    If Val(rsTemp2.Fields("fig_1").Value & "") <> 0 Then
                        NRowDonPan = tbDonPan.NewRow
                        NRowDonPan("DoneeWithPanName") = Trim(rsTemp2.Fields("name").Value & "")
                        NRowDonPan("DoneePAN") = Trim(rsTemp2.Fields("fig_12").Value & "")

                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then

                            If Val(rsTemp2.Fields("fig_3").Value & "") = 0 Then
                                NRowDonPan("DonationAmtCash") = 0
                                NRowDonPan("DonationAmtOtherMode") = Val(rsTemp2.Fields("fig_1").Value & "")
                            Else
                                NRowDonPan("DonationAmtOtherMode") = 0
                                NRowDonPan("DonationAmtCash") = Val(rsTemp2.Fields("fig_1").Value & "")
                            End If
                        End If

                        NRowDonPan("DonationAmt") = Val(rsTemp2.Fields("fig_1").Value & "")
                        NRowDonPan("EligibleDonationAmt") = Val(rsTemp2.Fields("fig_2").Value & "")
                        NRowDonPan("DoneewithPAN_Id") = Val(L3)
                        NRowDonPan("Don100PercentApprReqd_Id") = Val("949")
                        tbDonPan.Rows.Add(NRowDonPan)

                        NRowAddr = tbAddr.NewRow
                        NRowAddr("AddrDetail") = rsTemp2.Fields("add").Value & ""
                        NRowAddr("CityOrTownOrDistrict") = rsTemp2.Fields("city").Value & ""
                        NRowAddr("StateCode") = GetStateCode(rsTemp2.Fields("state").Value & "")
                        NRowAddr("PinCode") = Val(rsTemp2.Fields("pin").Value & "" & "")
                        NRowAddr("DoneewithPAN_Id") = Val(L3)
                        tbAddr.Rows.Add(NRowAddr)
                        L3 = L3 + 1

                    End If
                    rsTemp2.MoveNext()
                Loop

            End If
            rsTemp2.Close()

            ' 80GD rows become the Don50PercentApprReqd group with id 950, with donee ids counted
            ' by L4.
            rsTemp2.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GD') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsTemp2.RecordCount > 0 Then
                Gl80G_Tot100 = 0
                Gl80G_TotEligible100 = 0
                Gl80G_TotDon100Cash = 0
                Gl80G_TotDon100Other = 0

                rsTemp2.MoveFirst()
                Do While rsTemp2.EOF = False
                    Gl80G_Tot100 = Gl80G_Tot100 + Val(rsTemp2.Fields("fig_1").Value & "")
                    Gl80G_TotEligible100 = Gl80G_TotEligible100 + Val(rsTemp2.Fields("fig_2").Value & "")
                    If Val(rsTemp2.Fields("Fig_3").Value & "") = 0 Then
                        Gl80G_TotDon100Other = Gl80G_TotDon100Other + Val(rsTemp2.Fields("fig_1").Value & "")
                    Else
                        Gl80G_TotDon100Cash = Gl80G_TotDon100Cash + Val(rsTemp2.Fields("fig_1").Value & "")
                    End If
                    rsTemp2.MoveNext()
                Loop
                NRowDon50Appr = tbDon50Appr.NewRow
                NRowDon50Appr("TotEligibleDon50PercentApprReqd") = Val(Gl80G_TotEligible100)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then

                    NRowDon50Appr("TotDon50PercentApprReqdCash") = Val(Gl80G_TotDon100Cash)
                    NRowDon50Appr("TotDon50PercentApprReqdOtherMode") = Val(Gl80G_TotDon100Other)
                End If
                NRowDon50Appr("TotDon50PercentApprReqd") = Val(Gl80G_Tot100)
                NRowDon50Appr("Don50PercentApprReqd_Id") = Val("950")
                NRowDon50Appr("Schedule80G_Id") = Val("946")

                tbDon50Appr.Rows.Add(NRowDon50Appr)

                rsTemp2.MoveFirst()
                Do While rsTemp2.EOF = False
                    If Val(rsTemp2.Fields("fig_1").Value & "") <> 0 Then
                        NRowDonPan = tbDonPan.NewRow
                        NRowDonPan("DoneeWithPanName") = Trim(rsTemp2.Fields("name").Value & "")
                        NRowDonPan("DoneePAN") = Trim(rsTemp2.Fields("fig_12").Value & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then

                            If Val(rsTemp2.Fields("fig_3").Value & "") = 0 Then
                                NRowDonPan("DonationAmtCash") = 0
                                NRowDonPan("DonationAmtOtherMode") = Val(rsTemp2.Fields("fig_1").Value & "")
                            Else
                                NRowDonPan("DonationAmtOtherMode") = 0
                                NRowDonPan("DonationAmtCash") = Val(rsTemp2.Fields("fig_1").Value & "")
                            End If
                        End If

                        NRowDonPan("DonationAmt") = Val(rsTemp2.Fields("fig_1").Value & "")
                        NRowDonPan("EligibleDonationAmt") = Val(rsTemp2.Fields("fig_2").Value & "")
                        NRowDonPan("DoneewithPAN_Id") = Val(L4)
                        NRowDonPan("Don50PercentApprReqd_Id") = Val("950")
                        tbDonPan.Rows.Add(NRowDonPan)

                        NRowAddr = tbAddr.NewRow
                        NRowAddr("AddrDetail") = rsTemp2.Fields("add").Value & ""
                        NRowAddr("CityOrTownOrDistrict") = rsTemp2.Fields("city").Value & ""
                        NRowAddr("StateCode") = GetStateCode(rsTemp2.Fields("state").Value & "")
                        NRowAddr("PinCode") = Val(rsTemp2.Fields("pin").Value & "" & "")
                        NRowAddr("DoneewithPAN_Id") = Val(L4)
                        tbAddr.Rows.Add(NRowAddr)
                        L4 = L4 + 1
                    End If
                    rsTemp2.MoveNext()
                Loop

            End If
            rsTemp2.Close()

        End If
        ' rsTemp1 is closed on both paths. When no donation row exists, only GL80G has changed.
        rsTemp1.Close()
        rsTemp1 = Nothing
    End Sub
End Class
