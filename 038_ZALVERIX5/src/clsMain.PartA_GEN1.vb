' Copies one assessee's record from the ret_1 table, matched on Glcode, into the PartA_GEN1 group
' of tables in a dataset. Most of the output depends on the year range parsed from GlYear. A
' PartA_GEN1 parent row is always added. When a ret_1 row exists, child rows are added to
' OrgFirmInfo, AssesseeName, Address, FilingStatus and ReturnFileSec, and optionally to Phone,
' DesigTaxOfficeInfo and AssesseeRep; they are linked through the fixed ids 2, 3, 4 and 5.
' Optional fields come from efile rows keyed by code and type, all read through one recordset,
' db12, which is closed after each use so it can be opened again. The method also sets MainFlag,
' TempDOB, GLSTATUS, GLRetType, TempRetFileSec and TempReturnType, which are not declared here.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports ADODB
Partial Public Class clsMain
    ''' <summary>
    ''' das must already hold every table named below with the listed columns. Tables(name) returns
    ''' Nothing for a missing name, so the first NewRow on such a table throws.
    ''' </summary>
    Sub PartA_GEN1_Details(ByRef das As DataSet)

        Dim rowC As DataRow
        Dim tblC As DataTable

        Dim rowA As DataRow
        Dim tblA As DataTable

        Dim rowP As DataRow
        Dim tblP As DataTable

        Dim rowF As DataRow
        Dim tblF As DataTable

        Dim rowRS As DataRow
        Dim tblRS As DataTable

        Dim rowWC As DataRow
        Dim tblWC As DataTable

        Dim rowR As DataRow
        Dim tblR As DataTable

        Dim tblPartAGen1 As DataTable
        Dim rowPartAGen1 As DataRow
        tblPartAGen1 = New DataTable
        ' The table is the one inside das, so rows added through this variable land in the
        ' caller's dataset.
        tblPartAGen1 = das.Tables("PartA_GEN1")

        Dim tblOrgFirmInfo As DataTable
        Dim rowOrgFirmInfo As DataRow
        tblOrgFirmInfo = New DataTable
        tblOrgFirmInfo = das.Tables("OrgFirmInfo")

        tblC = New DataTable
        tblC = das.Tables("AssesseeName")

        tblA = New DataTable
        tblA = das.Tables("Address")

        tblP = New DataTable
        tblP = das.Tables("Phone")

        tblF = New DataTable
        tblF = das.Tables("FilingStatus")

        tblRS = New DataTable
        tblRS = das.Tables("ReturnFileSec")

        tblWC = New DataTable
        tblWC = das.Tables("DesigTaxOfficeInfo")

        tblR = New DataTable
        tblR = das.Tables("AssesseeRep")


        ' This parent row is added even when ret_1 has no match, so the dataset always gets a
        ' PartA_GEN1 row.
        rowPartAGen1 = tblPartAGen1.NewRow

        ' These ids are fixed keys. Child rows point at PartA_GEN1 2, OrgFirmInfo 3, Address 4 and
        ' FilingStatus 5, so these numbers must stay in step across all the tables.
        rowPartAGen1("PartA_GEN1_Id") = Val("2")
        rowPartAGen1("ZALVERIX5_Id") = Val("1")

        tblPartAGen1.Rows.Add(rowPartAGen1)




        Dim db11 As New ADODB.Recordset, db12 As ADODB.Recordset
        Dim ssql As String
        ' A client-side cursor makes RecordCount return the real row count, and every later branch
        ' tests it against zero.
        db11.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in the trimmed code are doubled so the literal stays intact; a code of A'1
        ' becomes 'A''1'. The efile queries below escape the code the same way.
        ssql = "select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'"
        db11.Open(ssql, con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        db12 = New ADODB.Recordset
        db12.CursorLocation = CursorLocationEnum.adUseClient
        If db11.RecordCount > 0 Then
            MainFlag = True
            ' Only the first matching ret_1 row is used.
            db11.MoveFirst()
            rowOrgFirmInfo = tblOrgFirmInfo.NewRow
            rowOrgFirmInfo("PAN") = db11.Fields("pan").Value

            ' The year is the first four characters of GlYear, so "2016-17" gives 2016. A
            ' non-numeric prefix gives 0, and every "from year" test then fails.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                db12.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LLPIN'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If db12.RecordCount > 0 Then
                    rowOrgFirmInfo("LLPINissuedByMCA") = db12.Fields("txt1").Value
                End If
                db12.Close()

            End If

            ' Appending "" turns a DBNull dob into an empty string before MdaDate and TempDOB get
            ' it.
            rowOrgFirmInfo("DateOFFormOrIncorp") = MdaDate(db11.Fields("dob").Value & "")

            TempDOB = db11.Fields("dob").Value & ""

            rowOrgFirmInfo("StatusOrCompanyType") = Val(db11.Fields("status").Value & "")
            ' From 2014, a status of 6 or more is shifted up by one; for example, status 7 in 2015
            ' is written as 8.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                If Val(db11.Fields("status").Value & "") >= 6 Then
                    rowOrgFirmInfo("StatusOrCompanyType") = Val(db11.Fields("status").Value & "") + 1
                End If
            End If
            ' From 2016, these statuses override the shifted value with a type and SubStatus pair.
            ' Status 6 in 2016 becomes 7 and then "14"/"7", and from 2019 it becomes "14"/"8".
            ' Statuses 2 and 3 keep the value from above and get no SubStatus.
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                Dim olGStatus As Double
                olGStatus = Val(db11.Fields("status").Value & "")
                If olGStatus = 4 Then
                    rowOrgFirmInfo("StatusOrCompanyType") = "14"
                    rowOrgFirmInfo("SubStatus") = "4"
                ElseIf olGStatus = 7 OrElse olGStatus = 8 Then
                    rowOrgFirmInfo("StatusOrCompanyType") = "14"
                    rowOrgFirmInfo("SubStatus") = "8"
                ElseIf olGStatus = 6 Then
                    rowOrgFirmInfo("StatusOrCompanyType") = "14"
                    rowOrgFirmInfo("SubStatus") = "7"
                    If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                        rowOrgFirmInfo("SubStatus") = "8"
                    End If
                ElseIf olGStatus = 1 Then
                    rowOrgFirmInfo("StatusOrCompanyType") = "1"
                    rowOrgFirmInfo("SubStatus") = "10"
                ElseIf olGStatus = 5 Then
                    rowOrgFirmInfo("StatusOrCompanyType") = "1"
                    rowOrgFirmInfo("SubStatus") = "5"
                End If
            End If
            ' GLSTATUS holds the raw ret_1 status, not the remapped value.
            GLSTATUS = Val(db11.Fields("status").Value & "")
            rowOrgFirmInfo("OrgFirmInfo_Id") = Val("3")
            rowOrgFirmInfo("PartA_GEN1_Id") = Val("2")
            tblOrgFirmInfo.Rows.Add(rowOrgFirmInfo)


            rowC = tblC.NewRow
            rowC("SurNameOrOrgName") = db11.Fields("ass_name").Value & ""
            ' OrgOldName is written only when the old name is non-blank after trimming.
            If Not Trim(db11.Fields("old_ass_name").Value & "") = "" Then
                rowC("OrgOldName") = Trim(db11.Fields("old_ass_name").Value & "")
            End If
            rowC("OrgFirmInfo_Id") = Val("3")
            tblC.Rows.Add(rowC)

            rowA = tblA.NewRow
            ' The address parts are copied as raw field values, so a null in ret_1 stays null in
            ' the row.
            rowA("ResidenceNo") = db11.Fields("add1").Value
            rowA("ResidenceName") = db11.Fields("add2").Value
            rowA("RoadOrStreet") = db11.Fields("add3").Value
            rowA("LocalityOrArea") = db11.Fields("add4").Value
            rowA("CityOrTownOrDistrict") = db11.Fields("add5").Value
            rowA("StateCode") = GetStateCode(db11.Fields("add6").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                ' Opening a recordset that is already open raises an error, hence the state check
                ' before reuse.
                If db12.State = ADODB.ObjectStateEnum.adStateOpen Then db12.Close()
                db12.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='COUN'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If db12.RecordCount > 0 Then
                    rowA("CountryCode") = db12.Fields("txt3").Value
                End If
                db12.Close()
            End If
            ' Val turns a blank or non-numeric pincode into 0.
            rowA("PinCode") = Val(db11.Fields("pincode").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2011 Then
                rowA("MobileNo") = db11.Fields("mobile").Value
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                rowA("CountryCodeMobile") = "91"
            End If
            rowA("EmailAddress") = db11.Fields("email").Value
            rowA("Address_Id") = Val("4")
            rowA("OrgFirmInfo_Id") = Val("3")
            tblA.Rows.Add(rowA)


            ' A Phone row is created only when the STD code or the number is non-empty; it hangs
            ' off Address 4.
            If Len(db11.Fields("tel_std").Value & "") > 0 Or Len(db11.Fields("tel_no").Value & "") > 0 Then
                rowP = tblP.NewRow
                rowP("STDcode") = db11.Fields("tel_std").Value & ""
                rowP("PhoneNo") = Val(db11.Fields("tel_no").Value & "")
                rowP("Address_Id") = Val("4")
                tblP.Rows.Add(rowP)
            End If

            rowF = tblF.NewRow

            ' Before 2019, an ori_rev of "1" gives O, and any other value gives R.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                rowF("ReturnType") = IIf(db11.Fields("ori_rev").Value = "1", "O", "R")
            End If

            ' Only for 2018, a NewRetSec efile entry replaces the O/R value with its txt1 text.
            If Val(Mid(GlYear, 1, 4)) = 2018 Then
                Dim dbefile_info As ADODB.Recordset
                dbefile_info = New ADODB.Recordset
                dbefile_info.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ssql = "Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='NewRetSec'"
                dbefile_info.Open(ssql, con, ADODB.CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If dbefile_info.RecordCount > 0 Then
                    rowF("ReturnType") = dbefile_info.Fields("txt1").Value & ""
                End If
                dbefile_info.Close()
            End If

            ' Before 2019, GLRetType reads the value back from the row, so the 2018 override
            ' carries through. From 2019 no ReturnType is written, but GLRetType is still derived
            ' from ori_rev.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                GLRetType = rowF("ReturnType") & ""
            Else
                GLRetType = IIf(db11.Fields("ori_rev").Value = "1", "O", "R")
            End If
            TempRetFileSec = db11.Fields("r_sec").Value

            ' For a revised return, the receipt number and date of the original filing are
            ' recorded.
            If db11.Fields("ori_rev").Value <> "1" Then
                rowF("ReceiptNo") = db11.Fields("rev_rect").Value
                rowF("OrigRetFiledDate") = MdaDate(db11.Fields("rev_date").Value & "")
            End If

            ' Codes 1, 2 and 3 map to RES, NRI and NOR; any other value leaves ResidentialStatus
            ' unset.
            If db11.Fields("Q_ResidenT").Value = "1" Then
                rowF("ResidentialStatus") = "RES"
            ElseIf db11.Fields("Q_ResidenT").Value = "2" Then
                rowF("ResidentialStatus") = "NRI"
            ElseIf db11.Fields("Q_ResidenT").Value = "3" Then
                rowF("ResidentialStatus") = "NOR"
            End If

            ' For section 21, a DATE21 efile entry overwrites any receipt number and date set just
            ' above.
            If TempRetFileSec = "21" Then
                db12.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE21'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If db12.RecordCount > 0 Then
                    rowF("ReceiptNo") = db12.Fields("txt1").Value & ""
                    rowF("OrigRetFiledDate") = MdaDate(db12.Fields("date3").Value & "")
                End If
                db12.Close()
            End If
            ' Only for 2012 and 2013, ClaimUS9090A91Flg is YES when a REB91 efile entry exists and
            ' NO otherwise.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2014 Then
                db12.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'REB91'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If db12.RecordCount > 0 Then
                    rowF("ClaimUS9090A91Flg") = "YES"
                Else
                    rowF("ClaimUS9090A91Flg") = "NO"
                End If
                db12.Close()
            End If
            rowF("NRI_PE") = "N"
            rowF("AsseseeRepFlg") = IIf(db11.Fields("q_rep").Value = "1", "Y", "N")
            rowF("FilingStatus_Id") = Val("5")
            rowF("PartA_GEN1_Id") = Val("2")

            ' For 2014 to 2018 the flag defaults to N. A 94A efile entry makes it Y from 2014 on,
            ' so from 2019 it is set only when that entry exists. The query runs for every year.
            If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2019 Then rowF("NotifiedUs94AFlg") = "N"
            db12.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '94A'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If db12.RecordCount > 0 Then
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    rowF("NotifiedUs94AFlg") = "Y"
                End If
            End If
            db12.Close()
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then rowF("FiiFpiFlag") = "N"
            ' From 2019 these declaration flags are all defaulted to N.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                rowF("BusinessTrustFlag") = "N"
                rowF("InvstmntFundRefrdSec115UB") = "N"
                rowF("ForeignExchangeFlag") = "N"
                rowF("StartUpDPIITFlag") = "N"
                rowF("InterMinisterialCertFlag") = "N"
                rowF("PartnerInFirmFlg") = "N"
                rowF("HeldUnlistedEqShrPrYrFlg") = "N"
            End If
            tblF.Rows.Add(rowF)


            rowRS = tblRS.NewRow

            ' Before 2011, the section is copied as is. Later, an original return keeps r_sec,
            ' except that "C" in 2016-17 or 2017-18 becomes "16". A revised return becomes 18 or
            ' 17 from 2012 on, and 16 in 2011.
            If Val(Mid(GlYear, 1, 4)) < 2011 Then
                rowRS("IncomeTaxSec") = db11.Fields("r_sec").Value & ""
            Else
                If db11.Fields("ori_rev").Value = "1" Then
                    If (db11.Fields("r_sec").Value & "") = "C" And (GlYear = "2016-17" Or GlYear = "2017-18") Then
                        ' In this branch TempReturnType is not assigned, so it keeps whatever
                        ' value it already had.
                        rowRS("IncomeTaxSec") = "16"
                    Else
                        rowRS("IncomeTaxSec") = db11.Fields("r_sec").Value & ""
                        TempReturnType = db11.Fields("r_sec").Value & ""
                    End If


                    ' Section 18 also picks up a notice number from the DATE9 efile entry, but
                    ' only before 2019 and only when txt2 is non-blank.
                    If db11.Fields("r_sec").Value = "18" Then
                        TempReturnType = "18"
                        If Val(Mid(GlYear, 1, 4)) < 2019 Then
                            db12.Open("select txt2 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                            If db12.RecordCount > 0 Then
                                If db12.Fields("txt2").Value & "" <> "" Then
                                    rowRS("NoticeNo") = db12.Fields("txt2").Value & ""
                                End If
                            End If
                            db12.Close()
                        End If
                    End If
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    ' A revised return under section 18 keeps 18 and looks up the notice number in
                    ' every year from 2012 on.
                    If db11.Fields("r_sec").Value = "18" Then
                        rowRS("IncomeTaxSec") = "18"
                        TempReturnType = "18"
                        db12.Open("select txt2 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If db12.RecordCount > 0 Then
                            If db12.Fields("txt2").Value & "" <> "" Then
                                rowRS("NoticeNo") = db12.Fields("txt2").Value & ""
                            End If
                        End If
                        db12.Close()
                    Else
                        rowRS("IncomeTaxSec") = "17"
                    End If
                Else
                    rowRS("IncomeTaxSec") = "16"
                End If
            End If


            If Val(Mid(GlYear, 1, 4)) < 2011 Then
                rowRS("FBTSec") = db11.Fields("r_secfbt").Value & ""
            End If

            rowRS("FilingStatus_Id") = Val("5")
            tblRS.Rows.Add(rowRS)

            ' Ward details are produced only before 2019. Before 2013 the area codes are also
            ' zero-padded, so area3 "7" becomes "007" and area4 "3" becomes "03".
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                rowWC = tblWC.NewRow
                rowWC("DesigOfficerWardorCircle") = db11.Fields("ward").Value & ""
                If Val(Mid(GlYear, 1, 4)) < 2013 Then
                    rowWC("AreaCode") = db11.Fields("area1").Value & ""
                    rowWC("AOType") = db11.Fields("area2").Value & ""
                    rowWC("RangeCode") = Format(Val(db11.Fields("area3").Value & ""), "000")
                    rowWC("AONo") = Format(Val(db11.Fields("area4").Value & ""), "00")
                End If
                rowWC("FilingStatus_Id") = Val("5")
                tblWC.Rows.Add(rowWC)
            End If

            ' The representative row is added under the same q_rep = "1" test that sets
            ' AsseseeRepFlg to Y.
            If db11.Fields("q_rep").Value = "1" Then
                rowR = tblR.NewRow
                rowR("RepName") = db11.Fields("q_rep_capa").Value
                rowR("RepAddress") = db11.Fields("q_rep_add1").Value
                rowR("RepPAN") = db11.Fields("q_rep_pan").Value
                rowR("FilingStatus_Id") = Val("5")
                tblR.Rows.Add(rowR)
            End If


        End If
        ' db11 is closed whether or not a row was found. When none was found, MainFlag and the
        ' other values are left untouched by this method.
        db11.Close()
        db11 = Nothing

    End Sub

End Class
