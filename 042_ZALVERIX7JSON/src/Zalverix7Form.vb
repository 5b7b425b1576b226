' Builds the ZALVERIX-7 upload document as JSON text for the taxpayer whose key is in Glcode,
' reading ADODB recordsets over the shared connection con. Fragments go out in strict order
' through WriteJSON: first the CreationInfo and form headers, then PartA_GEN1 from ret_1 and efile
' rows, then a fixed run of schedule writer calls, ScheduleHP from ret_house, and PartB_TTI from
' zalverix_1. After that come the tax payment, TDS and TCS schedules from ret_taxes, and finally
' verification and preparer data. The text is a single stream, so each called schedule writer's
' output lands exactly where the call sits between these fragments. GlYear, Glcode, con and the
' running totals TAXPay_2015 and TDSOTHSAL_2015 are globals shared with the rest of the program.
Imports ADODB

Partial Public Class Zalverix7Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the whole ZALVERIX-7 upload document as text through WriteJSON, one fragment at a time.
    ''' Every brace, bracket and comma is placed by hand, so each branch must leave the separators
    ''' balanced. The assessment year is the first four characters of GlYear, and that number
    ''' decides which keys appear and where they go. The method also fills the globals MainFlag,
    ''' GLName, TempDOB, GLStatus, GLRetType and GLSEC.
    ''' </summary>
    Public Sub ReadDataFromTableForJSON()
        ' Starts as Nothing and collects the claimed TCS amount of each qualifying row in the TCS
        ' loop; Val turns the sum into the number written as TotalSchTCS.
        Dim Amt_Coll_This_Year As Object = Nothing
        Dim clsMain As New clsMain

        WriteJSON("{")
        WriteJSON("""ZALVERIX"":")
        WriteJSON("{")

        WriteJSON("""ZALVERIX7"":")
        WriteJSON("{")

        ' CreationInfo holds fixed text apart from JSONCreationDate, which is today's date as
        ' yyyy-MM-dd; IntermediaryCity is its last key, so that write has no trailing comma.
        WriteJSON("""CreationInfo"":")
        WriteJSON("{")
        WriteJSON("""SWVersionNo"":""1.0"",")
        WriteJSON("""SWCreatedBy"":""YOUR_SW_ID"",")
        WriteJSON("""JSONCreatedBy"":""YOUR_SW_ID"",")
        WriteJSON("""JSONCreationDate"":""" & Format(Date.Today, "yyyy-MM-dd") & """,")
        WriteJSON("""Digest"":""-"",")
        WriteJSON("""IntermediaryCity"":""New Delhi""")

        WriteJSON("},")

        WriteJSON("""Form_ZALVERIX7"":")
        WriteJSON("{")
        WriteJSON("""FormName"":""ZALVERIX-7"",")
        WriteJSON("""Description"":""For persons furnishing return u/s 139(4A) or 139(4B) or 139(4C) or 139(4D) or Other only"",")
        ' AssessmentYear is the first four characters of GlYear, so a GlYear of "2024-25" gives
        ' "2024"; the same Val(Mid(...)) test picks every year-dependent branch below.
        WriteJSON("""AssessmentYear"":""" & Mid(GlYear, 1, 4) & """,")
        ' Years before 2022 declare schema Ver1.1 and later years Ver1.0; FormVer is the last key
        ' of Form_ZALVERIX7, so it carries no comma.
        If Val(Mid(GlYear, 1, 4)) < 2022 Then
            WriteJSON("""SchemaVer"":""Ver1.1"",")
        Else
            WriteJSON("""SchemaVer"":""Ver1.0"",")
        End If
        WriteJSON("""FormVer"":""Ver1.0""")

        WriteJSON("},")

        WriteJSON("""PartA_GEN1"":")

        WriteJSON("{")
        WriteJSON("""OrgFirmInfo"":")
        WriteJSON("{")

        ' RSa is opened and closed in turn for ret_1, ret_house, zalverix_1 and ret_taxes; each
        ' query must be closed before the next Open on the same object.
        Dim RSa As New Recordset
        ' A client-side static cursor gives an accurate RecordCount, which every RecordCount > 0
        ' test below relies on.
        RSa.CursorLocation = CursorLocationEnum.adUseClient

        ' Single quotes in the code are doubled so an apostrophe stays inside the SQL string
        ' literal.
        RSa.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim RS1 As New Recordset
        RS1.CursorLocation = CursorLocationEnum.adUseClient
        Dim RS2 As New Recordset
        RS2.CursorLocation = CursorLocationEnum.adUseClient
        ' MainFlag is set to -1 only when the ret_1 row exists; the name block and GLName are also
        ' filled only in that case.
        If RSa.RecordCount > 0 Then
            MainFlag = -1
            RSa.MoveFirst()

            WriteJSON("""AssesseeName"":")
            WriteJSON("{")
            ' SurNameOrOrgName is the only key of AssesseeName, so it has no comma and the brace
            ' written next closes the object.
            WriteJSON("""SurNameOrOrgName"":""" & JsonText(RSa.Fields("ass_name").Value & "") & Chr(34) & "")
            GLName = RSa.Fields("ass_name").Value & ""
        End If
        WriteJSON("},")
        ' PAN goes out as stored, without JsonText escaping, unlike the name and address text.
        WriteJSON("""PAN"":""" & RSa.Fields("pan").Value & Chr(34) & ",")

        WriteJSON("""Address"":")
        WriteJSON("{")

        ' Backslash is the JSON escape character; add1 and add2 swap it for a forward slash, the
        ' other lines keep it, escaped by JsonText.
        If RSa.Fields("add1").Value & "" <> "" Then
            WriteJSON("""ResidenceNo"":""" & JsonText(Replace(RSa.Fields("add1").Value, "\", "/")) & """,")
        End If

        If RSa.Fields("add2").Value & "" <> "" Then
            WriteJSON("""ResidenceName"":""" & JsonText(Replace(RSa.Fields("add2").Value, "\", "/")) & """,")
        End If

        If RSa.Fields("add3").Value & "" <> "" Then
            WriteJSON("""RoadOrStreet"":""" & JsonText(RSa.Fields("add3").Value & "") & Chr(34) & ",")
        End If

        If RSa.Fields("add4").Value & "" <> "" Then
            WriteJSON("""LocalityOrArea"":""" & JsonText(RSa.Fields("add4").Value & "") & Chr(34) & ",")
        End If

        ' Each optional address key ends with a comma because StateCode is always written after
        ' them, or the process ends first.
        If RSa.Fields("add5").Value & "" <> "" Then
            WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(RSa.Fields("add5").Value & "") & Chr(34) & ",")
        End If

        ' GetStateCode is passed through Val, so a blank, non-numeric or zero code counts as
        ' missing and is rejected.
        If Val(clsMain.GetStateCode(RSa.Fields("add6").Value & "")) <> 0 Then
            WriteJSON("""StateCode"":""" & clsMain.GetStateCode(RSa.Fields("add6").Value) & """,")
        Else
            ' MsgBox stops here until the user answers, then End terminates the whole application,
            ' so nothing after the state check runs.
            MsgBox("Please fill the State of Assessee Address correctly...", MsgBoxStyle.Information, "JSON Generator Error :- ZALVERIX-1")
            End
        End If

        ' RS1 holds one efile lookup at a time; the state test lets Open run even if an earlier
        ' use left it open.
        If RS1.State = ADODB.ObjectStateEnum.adStateOpen Then RS1.Close()
        ' CountryCode comes from txt3 of the efile row of type COUN and is omitted when there is
        ' no such row.
        RS1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='COUN'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RS1.RecordCount > 0 Then
            WriteJSON("""CountryCode"":""" & RS1.Fields("txt3").Value & Chr(34) & ",")
        End If
        RS1.Close()

        ' PinCode is written unquoted as a JSON number, straight from the field.
        WriteJSON("""PinCode"":" & RSa.Fields("pincode").Value & ",")

        ' The Phone block is written when either the STD code or the number has text; Val turns an
        ' empty part into 0.
        If Len(RSa.Fields("tel_std").Value & "") > 0 Or Len(RSa.Fields("tel_no").Value & "") > 0 Then
            WriteJSON("""Phone"":")
            WriteJSON("{")
            WriteJSON("""STDcode"":" & Val(RSa.Fields("tel_std").Value & "") & ",")
            WriteJSON("""PhoneNo"":" & Val(RSa.Fields("tel_no").Value & ""))
            WriteJSON("},")
        End If

        ' The mobile country code is fixed at 91; EmailAddress is the last key of Address, so it
        ' has no trailing comma.
        WriteJSON("""CountryCodeMobile"":91,")
        WriteJSON("""MobileNo"":" & RSa.Fields("Mobile").Value & ",")
        WriteJSON("""EmailAddress"":""" & JsonText(RSa.Fields("email").Value & "") & Chr(34) & "")
        WriteJSON("},")

        WriteJSON("""DateOFFormOrIncorp"":""" & MdaDate(RSa.Fields("dob").Value & "") & """,")

        ' The raw dob and status text are kept in TempDOB and GLStatus before the status is
        ' mapped.
        TempDOB = RSa.Fields("dob").Value & ""
        GLStatus = RSa.Fields("status").Value & ""

        ' Statuses 3 and 4 both give type 7 and differ only by SubStatus before 2022; status 6
        ' gives 5vi before 2022 and 5v afterwards; status 8 gives 5vii before 2023 and 5v
        ' afterwards. Any status outside 1 to 10 writes nothing.
        Select Case Val(RSa.Fields("status").Value & "")
            Case 1 : WriteJSON("""StatusOrCompanyType"":""1""")            'AO
            Case 2 : WriteJSON("""StatusOrCompanyType"":""2""")            'FC
            Case 3 : WriteJSON("""StatusOrCompanyType"":""7""") : If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON(",""SubStatus"":""7i""")      'Company non profit
            Case 4 : WriteJSON("""StatusOrCompanyType"":""7""") : If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON(",""SubStatus"":""7ii""")    'Company non profit
            Case 5 : WriteJSON("""StatusOrCompanyType"":""3""")            'Company
            Case 6 : WriteJSON("""StatusOrCompanyType"":""5""") : If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON(",""SubStatus"":""5vi""") Else WriteJSON(",""SubStatus"":""5v""")    'Body of Individual
            ' Status 7 writes its comma at the end of the first key, while the other SubStatus
            ' writes carry a leading comma; both leave exactly one comma between the two keys.
            Case 7 : WriteJSON("""StatusOrCompanyType"":""5"",") : WriteJSON("""SubStatus"":""5v""")    'Body of Individual
            Case 8 : WriteJSON("""StatusOrCompanyType"":""5""") : If Val(Mid(GlYear, 1, 4)) < 2023 Then WriteJSON(",""SubStatus"":""5vii""") Else WriteJSON(",""SubStatus"":""5v""")   'BOI
            Case 9 : WriteJSON("""StatusOrCompanyType"":""4""")            'AOP
            Case 10 : WriteJSON("""StatusOrCompanyType"":""6""")           'Society
        End Select

        ' From 2022, ReturnFurnishedSec and SecExemptionClaimed sit inside OrgFirmInfo, each with
        ' a leading comma because StatusOrCompanyType has none; before 2022 the same lookups are
        ' written into FilingStatus further down.
        If Val(Mid(GlYear, 1, 4)) >= 2022 Then
            RS1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='D_SECN'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RS1.RecordCount > 0 Then
                ' Stored labels such as "139 (4A)" become "139-4A"; any other text is passed
                ' through unchanged.
                Select Case (RS1.Fields("txt1").Value)
                    Case "139 (4A)" : WriteJSON(",""ReturnFurnishedSec"":""139-4A""")
                    Case "139 (4B)" : WriteJSON(",""ReturnFurnishedSec"":""139-4B""")
                    Case "139 (4C)" : WriteJSON(",""ReturnFurnishedSec"":""139-4C""")
                    Case "139 (4D)" : WriteJSON(",""ReturnFurnishedSec"":""139-4D""")
                    Case Else : WriteJSON(",""ReturnFurnishedSec"":""" & RS1.Fields("txt1").Value & Chr(34) & "")
                End Select
            End If
            RS1.Close()

            RS1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='I7_E_SEC'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RS1.RecordCount > 0 Then
                WriteJSON(",""SecExemptionClaimed"":""" & RS1.Fields("txt1").Value & "" & Chr(34))
                ' GLSEC is filled only in this 2022-and-later branch; the later "23CIIIAD" tests
                ' also require 2025 or later, so they cannot match in earlier years.
                GLSEC = RS1.Fields("txt1").Value & ""
            End If
            RS1.Close()
        End If
        ' Closes OrgFirmInfo; the comma lets ProjJSON's output, and then FilingStatus, follow
        ' inside PartA_GEN1.
        WriteJSON("},")
        Call ProjJSON()

        WriteJSON("""FilingStatus"":")
        WriteJSON("{")

        WriteJSON("""ReturnFileSec"":")
        WriteJSON("{")

        Dim Itax As String
        ' For an original return (ori_rev "1") the section is r_sec, with "C" mapped to 16. For
        ' any other value it is 17 from 2012 on and 16 before, so a revised 2024 return gives 17.
        Itax = "11"
        If RSa.Fields("ori_rev").Value = "1" Then
            If RSa.Fields("r_sec").Value = "C" Then Itax = "16" Else Itax = RSa.Fields("r_sec").Value
        Else
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                Itax = "17"
            Else
                Itax = "16"
            End If
        End If

        ' Original returns record "O_" plus the section, for example "O_11"; all others record
        ' just "R".
        GLRetType = IIf(RSa.Fields("ori_rev").Value = "1", "O", "R")
        If GLRetType = "O" Then GLRetType = "O_" & Itax

        ' IncomeTaxSec is written as a bare number and has no comma, because the optional
        ' ReturnFurnishedSec adds its own leading comma.
        WriteJSON("""IncomeTaxSec"":" & Itax & "")

        If Val(Mid(GlYear, 1, 4)) < 2022 Then
            RS1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='D_SECN'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RS1.RecordCount > 0 Then
                Select Case (RS1.Fields("txt1").Value)
                    Case "139 (4A)" : WriteJSON(",""ReturnFurnishedSec"":""139-4A""")
                    Case "139 (4B)" : WriteJSON(",""ReturnFurnishedSec"":""139-4B""")
                    Case "139 (4C)" : WriteJSON(",""ReturnFurnishedSec"":""139-4C""")
                    Case "139 (4D)" : WriteJSON(",""ReturnFurnishedSec"":""139-4D""")
                    Case Else : WriteJSON(",""ReturnFurnishedSec"":""" & RS1.Fields("txt1").Value & Chr(34) & "")
                End Select
            End If
            RS1.Close()
        End If
        ' Closes ReturnFileSec; the keys after it belong to FilingStatus.
        WriteJSON("},")

        If Val(Mid(GlYear, 1, 4)) < 2022 Then
            RS1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='I7_E_SEC'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RS1.RecordCount > 0 Then
                ' Before 2022 SecExemptionClaimed is a FilingStatus key ending in a comma, since
                ' ResidentialStatus or a later key always follows.
                WriteJSON("""SecExemptionClaimed"":""" & RS1.Fields("txt1").Value & "" & Chr(34) & ",")
            End If
            RS1.Close()
        End If

        ' A section 17 return takes its earlier receipt number and filing date from the rev_rect
        ' and rev_date fields of ret_1.
        If Itax = "17" Then
            WriteJSON("""ReceiptNo"":" & RSa.Fields("rev_rect").Value & ",")
            WriteJSON("""OrigRetFiledDate"":""" & MdaDate(RSa.Fields("rev_date").Value & "") & """,")
        End If

        ' Sections 18 and 19 can only come from r_sec on an original return. Their receipt number
        ' and date come from the efile DATE9 row, and from 2021 the notice number (with slashes
        ' removed) and notice date are added first when present.
        If Itax = "18" Or Itax = "19" Then
            RS1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RS1.RecordCount > 0 Then
                If Val(Mid(GlYear, 1, 4)) >= 2021 Then
                    If Not RS1.Fields("txt2").Value & "" = "" Then WriteJSON("""UniqueNumNoticeUs"":""" & Replace(RS1.Fields("txt2").Value & "", "/", "") & """,")
                    If Not RS1.Fields("date1").Value & "" = "" Then WriteJSON("""NoticeDateUnderSec"":""" & MdaDate(RS1.Fields("date1").Value & "") & """,")
                End If
                WriteJSON("""ReceiptNo"":" & RS1.Fields("txt1").Value & "" & ",")
                WriteJSON("""OrigRetFiledDate"":""" & MdaDate(RS1.Fields("date3").Value & "") & """,")
            End If
            RS1.Close()
        End If

        ' Codes 1, 2 and 3 map to RES, NRI and NOR; any other value leaves ResidentialStatus out.
        If RSa.Fields("Q_ResidenT").Value = "1" Then
            WriteJSON("""ResidentialStatus"":""RES"",")
        ElseIf RSa.Fields("Q_ResidenT").Value = "2" Then
            WriteJSON("""ResidentialStatus"":""NRI"",")
        ElseIf RSa.Fields("Q_ResidenT").Value = "3" Then
            WriteJSON("""ResidentialStatus"":""NOR"",")
        End If

        WriteJSON("""ClaimUS9090A91Flg"":""NO"",")
        ' q_rep "1" sets the flag to Y and adds the AssesseeRep object; its RepCapacity is always
        ' "O".
        WriteJSON("""AsseseeRepFlg"":""" & IIf(RSa.Fields("q_rep").Value = "1", "Y", "N") & Chr(34) & ",")

        If RSa.Fields("q_rep").Value = "1" Then
            WriteJSON("""AssesseeRep"":")
            WriteJSON("{")

            WriteJSON("""RepName"":""" & JsonText(RSa.Fields("q_rep_capa").Value & "") & Chr(34) & ",")
            WriteJSON("""RepCapacity"":""O"",")
            WriteJSON("""RepAddress"":""" & JsonText(RSa.Fields("q_rep_add1").Value & "") & Chr(34) & ",")
            ' RepPAN is the last key, so AssesseeRep closes right after it with "},".
            WriteJSON("""RepPAN"":""" & RSa.Fields("q_rep_pan").Value & Chr(34) & "")
            WriteJSON("},")
        End If

        WriteJSON("""PartnerInFirmFlg"":""N"",")

        ' Each efile row of type UnLstEShPY becomes one element of HeldUnlistedEqShrPrYrDtls;
        ' CompanyType is the first character of txt14 and the numeric fields go through Val, so
        ' blanks become 0.
        RS1.Open("select * from efile where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "' and type = 'UnLstEShPY'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RS1.RecordCount > 0 Then
            WriteJSON("""HeldUnlistedEqShrPrYrFlg"":""Y"",")
            WriteJSON("""HeldUnlistedEqShrPrYr"":")
            WriteJSON("{")
            WriteJSON("""HeldUnlistedEqShrPrYrDtls"":")
            WriteJSON("[")
            While Not RS1.EOF
                WriteJSON("{")
                WriteJSON("""NameOfCompany"":""" & JsonText(RS1.Fields("txt1").Value & "") & Chr(34) & ",")
                WriteJSON("""CompanyType"":""" & Mid(RS1.Fields("txt14").Value, 1, 1) & """,")
                WriteJSON("""PAN"":""" & RS1.Fields("txt2").Value & Chr(34) & ",")
                WriteJSON("""OpngBalNumberOfShares"":" & Val(RS1.Fields("txt3").Value & "") & ",")
                WriteJSON("""OpngBalCostOfAcquisition"":" & Val(RS1.Fields("txt4").Value & "") & ",")
                WriteJSON("""ClsngBalNumberOfShares"":" & Val(RS1.Fields("txt12").Value & "") & ",")
                WriteJSON("""ClsngBalCostOfAcquisition"":" & Val(RS1.Fields("txt13").Value & "") & "")

                ' The cursor moves before the closing brace is written, so EOF tells whether this
                ' element is the last and must go without a comma.
                RS1.MoveNext()
                If RS1.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            WriteJSON("}")
        Else
            ' With no rows only the N flag is written, with no comma, because it is the last key
            ' of FilingStatus.
            WriteJSON("""HeldUnlistedEqShrPrYrFlg"":""N""")
        End If
        RS1.Close()

        ' The first brace closes FilingStatus and the second, with its comma, closes PartA_GEN1.
        WriteJSON("}")

        WriteJSON("},")

        ' RSa is closed before the schedule calls and reopened below for ret_house.
        RSa.Close()
        Call FillGen2()

        ' The schedule calls run in this fixed order: SchKJSON only before 2022, SchBS only from
        ' 2022, and SchAIJSON for every case except GLSEC "23CIIIAD" from 2025 on.
        Call SchDJSON()
        Call SchIJSON()
        Call SchJJSON()
        If Val(Mid(GlYear, 1, 4)) < 2022 Then Call SchKJSON()
        If Val(Mid(GlYear, 1, 4)) >= 2022 Then Call SchBS()
        Call SchVCJSON()
        ' The empty Then branch is how the code skips a call: only when both conditions hold is
        ' SchAIJSON left out.
        If GLSEC = "23CIIIAD" And Val(Mid(GlYear, 1, 4)) >= 2025 Then
        Else
            Call SchAIJSON()
        End If

        ' Before 2023, SchERJSON and SchECJSON are written. From 2023, SchAJSON is written under
        ' the same 23CIIIAD skip, and from 2024 Schedule115BBI is added.
        If Val(Mid(GlYear, 1, 4)) < 2023 Then
            Call SchERJSON()
            Call SchECJSON()
        Else
            If GLSEC = "23CIIIAD" And Val(Mid(GlYear, 1, 4)) >= 2025 Then
            Else
                Call SchAJSON()
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                ' Sums txt6 over all efile SCH-D rows; for rows holding 1000, 2500 and blank the
                ' total is 3500, which fills DeemedIncSec111B, IncNotExemptSec131d and Total.
                Dim SCH_115BBI_1 As Double = 0

                RS1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCH-D'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If RS1.RecordCount > 0 Then
                    RS1.MoveFirst()
                    While Not RS1.EOF
                        SCH_115BBI_1 += Val(RS1.Fields("txt6").Value & "")
                        RS1.MoveNext()
                    End While
                End If
                RS1.Close()

                WriteJSON("""Schedule115BBI"":")
                WriteJSON("{")
                WriteJSON("""DeemedIncSec1023C_113"":0,")
                WriteJSON("""DeemedIncSec111B"":" & SCH_115BBI_1 & ",")
                WriteJSON("""IncAccInExcess"":0,")
                WriteJSON("""IncDeemedSec131c"":0,")
                WriteJSON("""IncNotExcludedSec111c"":0,")
                WriteJSON("""IncNotExemptSec131d"":" & SCH_115BBI_1 & ",")
                WriteJSON("""Total"":" & SCH_115BBI_1 & "")
                WriteJSON("},")
            End If
        End If
        ' SchJSON_EI is called in every year, after the year-specific schedules.
        Call SchJSON_EI()

        ' ----------------- Start Schedule HP

        RSa.Open("select * from ret_house where code = '" & Replace(Trim(Glcode), "'", "''") & "' and add_H1 <>''", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' Only ret_house rows with a non-empty add_H1 are selected, so ScheduleHP is left out
        ' entirely when none exist.
        If RSa.RecordCount > 0 Then

            WriteJSON("""ScheduleHP"":")
            WriteJSON("{")
            WriteJSON("""PropertyDetails"":")
            WriteJSON("[")

            ' Each property row becomes one PropertyDetails element; the cursor moves before the
            ' closing brace is chosen, so the last element gets no comma.
            While Not RSa.EOF
                WriteJSON("{")

                WriteJSON("""AddressDetailWithZipCode"":")
                WriteJSON("{")
                WriteJSON("""AddrDetail"":""" & JsonText(RSa.Fields("add_H1").Value & "") & Chr(34) & ",")
                WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(RSa.Fields("City").Value & "") & Chr(34) & ",")
                WriteJSON("""StateCode"":""" & clsMain.GetStateCode(RSa.Fields("state").Value & "") & """,")

                ' State code 99 marks a foreign address, which takes its country and ZipCode from
                ' the row; every other state code takes country 91 and PinCode.
                If clsMain.GetStateCode(RSa.Fields("state").Value & "") = "99" Then
                    WriteJSON("""CountryCode"":""" & RSa.Fields("country").Value & "" & Chr(34) & ",")
                    WriteJSON("""ZipCode"":" & Val(RSa.Fields("zipcode").Value & "") & "")
                Else
                    WriteJSON("""CountryCode"":""91"",")
                    WriteJSON("""PinCode"":" & Val(RSa.Fields("pin").Value & "") & "")
                End If

                WriteJSON("},")

                ' Tenant details are written only when ten_name has text; the single tenant is
                ' always numbered 1 and the PAN key is left out when blank.
                If RSa.Fields("ten_name").Value & "" <> "" Then
                    WriteJSON("""TenantDetails"":")
                    WriteJSON("[")
                    WriteJSON("{")
                    WriteJSON("""TenantSNo"":1,")
                    If Trim(RSa.Fields("ten_pan").Value & "") <> "" Then WriteJSON("""PANofTenant"":""" & RSa.Fields("ten_pan").Value & "" & Chr(34) & ",")
                    WriteJSON("""NameofTenant"":""" & JsonText(RSa.Fields("ten_name").Value & "") & Chr(34) & "")
                    WriteJSON("}")
                    WriteJSON("],")
                End If

                ' A non-zero Co_Owner_Share opens the CoOwners array. mxp_coon is empty until the
                ' first co-owner is written and "," after that, so only later entries get a
                ' leading comma.
                If Val(RSa.Fields("Co_Owner_Share").Value & "") <> 0 Then
                    Dim mxp_coon As String = ""
                    'Co-owners
                    WriteJSON("""CoOwners"":")
                    WriteJSON("[")

                    If RSa.Fields("Co1_1").Value & "" <> "" Then
                        WriteJSON(mxp_coon & "{")
                        ' Serial numbers follow the slot and not the count. If slot 1 is blank and
                        ' slots 2 and 5 are filled, the array holds numbers 2 and 5, and the entry
                        ' for 2 has no leading comma.
                        WriteJSON("""CoOwnersSNo"":1,")
                        WriteJSON("""NameCoOwner"":""" & JsonText(RSa.Fields("Co1_1").Value & "") & Chr(34) & ",")
                        WriteJSON("""PAN_CoOwner"":""" & RSa.Fields("Co1_2").Value & "" & Chr(34) & ",")
                        WriteJSON("""PercentShareProperty"":" & Val(RSa.Fields("Co1_3").Value & "") & "")
                        WriteJSON("}")
                        mxp_coon = ","
                    End If
                    If RSa.Fields("Co2_1").Value & "" <> "" Then
                        WriteJSON(mxp_coon & "{")
                        WriteJSON("""CoOwnersSNo"":2,")
                        WriteJSON("""NameCoOwner"":""" & JsonText(RSa.Fields("Co2_1").Value & "") & Chr(34) & ",")
                        WriteJSON("""PAN_CoOwner"":""" & RSa.Fields("Co2_2").Value & "" & Chr(34) & ",")
                        WriteJSON("""PercentShareProperty"":" & Val(RSa.Fields("Co2_3").Value & "") & "")
                        WriteJSON("}")
                        mxp_coon = ","
                    End If
                    If RSa.Fields("Co3_1").Value & "" <> "" Then
                        WriteJSON(mxp_coon & "{")
                        WriteJSON("""CoOwnersSNo"":3,")
                        WriteJSON("""NameCoOwner"":""" & JsonText(RSa.Fields("Co3_1").Value & "") & Chr(34) & ",")
                        WriteJSON("""PAN_CoOwner"":""" & RSa.Fields("Co3_2").Value & "" & Chr(34) & ",")
                        WriteJSON("""PercentShareProperty"":" & Val(RSa.Fields("Co3_3").Value & "") & "")
                        WriteJSON("}")
                        mxp_coon = ","
                    End If
                    If RSa.Fields("Co4_1").Value & "" <> "" Then
                        WriteJSON(mxp_coon & "{")
                        WriteJSON("""CoOwnersSNo"":4,")
                        WriteJSON("""NameCoOwner"":""" & JsonText(RSa.Fields("Co4_1").Value & "") & Chr(34) & ",")
                        WriteJSON("""PAN_CoOwner"":""" & RSa.Fields("Co4_2").Value & "" & Chr(34) & ",")
                        WriteJSON("""PercentShareProperty"":" & Val(RSa.Fields("Co4_3").Value & "") & "")
                        WriteJSON("}")
                        mxp_coon = ","
                    End If
                    ' The fifth and sixth co-owners come from efile rows of types CO5 and CO6
                    ' whose txt22 equals this property's add_H1 text, with quotes doubled for the
                    ' SQL literal.
                    RS1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CO5' and txt22 = '" & Replace(RSa.Fields("add_H1").Value & "", "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If RS1.RecordCount > 0 Then
                        WriteJSON(mxp_coon & "{")
                        WriteJSON("""CoOwnersSNo"":5,")
                        WriteJSON("""NameCoOwner"":""" & JsonText(RS1.Fields("txt1").Value & "") & Chr(34) & ",")
                        WriteJSON("""PAN_CoOwner"":""" & RS1.Fields("txt2").Value & "" & Chr(34) & ",")
                        WriteJSON("""PercentShareProperty"":" & Val(RS1.Fields("txt3").Value & "") & "")
                        WriteJSON("}")
                        mxp_coon = ","
                    End If
                    RS1.Close()

                    RS1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CO6' and txt22 = '" & Replace(RSa.Fields("add_H1").Value & "", "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If RS1.RecordCount > 0 Then
                        WriteJSON(mxp_coon & "{")
                        WriteJSON("""CoOwnersSNo"":6,")
                        WriteJSON("""NameCoOwner"":""" & JsonText(RS1.Fields("txt1").Value & "") & Chr(34) & ",")
                        WriteJSON("""PAN_CoOwner"":""" & RS1.Fields("txt2").Value & "" & Chr(34) & ",")
                        WriteJSON("""PercentShareProperty"":" & Val(RS1.Fields("txt3").Value & "") & "")
                        WriteJSON("}")
                        mxp_coon = ","
                    End If
                    RS1.Close()

                    WriteJSON("],")
                    ' Clears the separator so the next property's co-owner list starts again
                    ' without a leading comma.
                    mxp_coon = ""
                End If

                WriteJSON("""Rentdetails"":")
                WriteJSON("{")
                WriteJSON("""AnnualLetableValue"":" & Val(RSa.Fields("fig_3_h1").Value & "") & ",")
                WriteJSON("""RentNotRealized"":" & Val(RSa.Fields("fig_4_h1").Value & "") & ",")
                WriteJSON("""LocalTaxes"":" & Val(RSa.Fields("fig_5_h1").Value & "") & ",")
                WriteJSON("""TotalUnrealizedAndTax"":" & Val(RSa.Fields("fig_6_h1").Value & "") & ",")
                WriteJSON("""BalanceALV"":" & Val(RSa.Fields("fig_7_h1").Value & "") & ",")
                WriteJSON("""AnnualOfPropOwned"":" & Val(RSa.Fields("fig_3_h2").Value & "") & ",")
                WriteJSON("""ThirtyPercentOfBalance"":" & Val(RSa.Fields("fig_8_h1").Value & "") & ",")
                WriteJSON("""IntOnBorwCap"":" & Val(RSa.Fields("fig_9_h1").Value & "") & ",")
                WriteJSON("""TotalDeduct"":" & Val(RSa.Fields("fig_10_h1").Value & "") & ",")
                ' Because + binds tighter than & in Visual Basic, v25a and v25b are added before
                ' the text is joined: 12000 and 3000 write 15000.
                WriteJSON("""ArrearsUnrealizedRentRcvd"":" & Val(RSa.Fields("v25a").Value & "") + Val(RSa.Fields("v25b").Value & "") & ",")
                WriteJSON("""IncomeOfHP"":" & Val(RSa.Fields("fig_11_h1").Value & "") & "")

                WriteJSON("},")
                ' HPSNo is always 0 and PropertyOwner always "SE".
                WriteJSON("""HPSNo"":0,")
                WriteJSON("""PropertyOwner"":""SE"",")

                ' A co-owned property reports the assessee's own share from Co_Owner_Share;
                ' otherwise the share is written as 100 with the NO flag.
                If Val(RSa.Fields("Co_Owner_Share").Value & "") <> 0 Then
                    WriteJSON("""PropCoOwnedFlg"":""YES"",")
                    WriteJSON("""AssessePercentShareProp"":" & Val(RSa.Fields("Co_Owner_Share").Value & "") & ",")
                Else
                    WriteJSON("""PropCoOwnedFlg"":""NO"",")
                    WriteJSON("""AssessePercentShareProp"":100,")
                End If

                ' add_h2 "1" gives ifLetOut N. Otherwise an empty tenant name gives D and a filled
                ' one gives Y. This is the last key of the property object, so it has no comma.
                If Trim(RSa.Fields("add_h2").Value & "") <> "1" Then
                    If RSa.Fields("ten_name").Value & "" = "" Then
                        WriteJSON("""ifLetOut"":""D""")
                    Else
                        WriteJSON("""ifLetOut"":""Y""")
                    End If
                Else
                    WriteJSON("""ifLetOut"":""N""")
                End If

                RSa.MoveNext()

                If RSa.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            End While

            WriteJSON("],")

            WriteJSON("""PassThroghIncome"":0,")
            ' After the loop the cursor is at EOF, so it moves to the last row to read the HP
            ' total from fig_347 of that row.
            RSa.MoveLast()
            WriteJSON("""TotalIncomeChargeableUnHP"":" & Val(RSa.Fields("fig_347").Value & "") & "")
            WriteJSON("},")
        End If
        RSa.Close()

        ' Before 2022 only SchTIJSON is called. From 2022 SchTIJSON2022 is called except under the
        ' 23CIIIAD from 2025 case, and SchTI2JSON2022 is always called.
        If Val(Mid(GlYear, 1, 4)) < 2022 Then
            Call SchTIJSON()
        Else
            If GLSEC = "23CIIIAD" And Val(Mid(GlYear, 1, 4)) >= 2025 Then
            Else
                Call SchTIJSON2022()
            End If
            Call SchTI2JSON2022()
        End If

        WriteJSON("""PartB_TTI"":")
        WriteJSON("{")

        ' The zalverix_1 row supplies all PartB_TTI figures; its fields are read without a
        ' RecordCount check.
        RSa.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        WriteJSON("""ComputationOfTaxLiability"":")
        WriteJSON("{")
        ' Before 2022 the surcharge, cess and gross liability keys sit inside TaxPayableOnTI. From
        ' 2022 they follow after it closes, directly in ComputationOfTaxLiability.
        If Val(Mid(GlYear, 1, 4)) < 2022 Then
            WriteJSON("""TaxPayableOnTI"":")
            WriteJSON("{")
            ' TaxAtNormalRates is fig_nortax plus fig_tax2, the same figure also written as the
            ' agricultural rebate; for example 50000 and 2000 give 52000.
            WriteJSON("""TaxAtNormalRates"":" & Val(RSa.Fields("fig_nortax").Value & "") + Val(RSa.Fields("fig_tax2").Value & "") & ",")
            WriteJSON("""TaxAtSpecialRates"":" & Val(RSa.Fields("fig_sptax").Value & "") & ",")
            WriteJSON("""RebateOnAgriInc"":" & Val(RSa.Fields("fig_tax2").Value & "") & ",")
            WriteJSON("""TaxPayableOnTotInc"":" & Val(RSa.Fields("fig_tax3").Value & "") & ",")
            Dim EDU_CESS As Double = 0
            Dim GRS_TAX_LIAB As Double = 0
            ' When an efile GL87A row exists, its txt2 is the base for cess and gross liability;
            ' otherwise fig_tax3 is used.
            RS1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='GL87A'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RS1.RecordCount > 0 Then
                EDU_CESS = Val(RS1.Fields("txt2").Value & "")
                GRS_TAX_LIAB = Val(RS1.Fields("txt2").Value & "")
            Else
                EDU_CESS = Val(RSa.Fields("fig_tax3").Value & "")
                GRS_TAX_LIAB = Val(RSa.Fields("fig_tax3").Value & "")
            End If
            RS1.Close()

            WriteJSON("""Surcharge25ofSI"":0,")
            WriteJSON("""SurchargeOnTaxPayable"":" & Val(RSa.Fields("fig_sur").Value & "") & ",")
            WriteJSON("""Surcharge25ofSIBeforeMarginal"":0,")
            WriteJSON("""SurchargeOnTaxPayableBeforeMarginal"":" & Val(RSa.Fields("fig_sur").Value & "") & ",")
            WriteJSON("""TotalSurcharge"":" & Val(RSa.Fields("fig_sur").Value & "") & ",")
            ' Cess is 4 percent of base plus surcharge, rounded by Format to a whole number. A
            ' base of 10000 with surcharge 500 gives 420, and 10013 with no surcharge gives
            ' 400.52, which becomes 401.
            EDU_CESS = Format((EDU_CESS + Val(RSa.Fields("fig_sur").Value & "")) * 4 / 100, "###0")

            WriteJSON("""EducationCess"":" & EDU_CESS & ",")
            ' Gross liability adds base, surcharge and cess as numbers before joining the text:
            ' 10000 + 500 + 420 writes 10920.
            WriteJSON("""GrossTaxLiability"":" & GRS_TAX_LIAB + Val(RSa.Fields("fig_sur").Value & "") + EDU_CESS & "")
            WriteJSON("},")
        Else
            WriteJSON("""TaxPayableOnTI"":")
            WriteJSON("{")
            If Val(Mid(GlYear, 1, 4)) < 2023 Then
                WriteJSON("""TaxAtNormalRates"":" & Val(RSa.Fields("fig_nortax").Value & "") + Val(RSa.Fields("fig_tax2").Value & "") & ",")
                WriteJSON("""TaxAtSpecialRates"":" & Val(RSa.Fields("fig_sptax").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2023 Then WriteJSON("""TaxIncChargUs115BBI"":0,")
            Else
                ' From 2023, a positive num3 in the efile T_F_3 row moves the normal-rate tax into
                ' TaxIncChargUs115BBI and reports TaxAtNormalRates as 0. A zero num3 or a missing
                ' row reports it normally with 115BBI at 0.
                RS1.Open("Select num3 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If RS1.RecordCount > 0 Then
                    RS1.MoveFirst()
                    If Val(RS1.Fields("num3").Value & "") > 0 Then
                        WriteJSON("""TaxAtNormalRates"":0,")
                        WriteJSON("""TaxAtSpecialRates"":" & Val(RSa.Fields("fig_sptax").Value & "") & ",")
                        WriteJSON("""TaxIncChargUs115BBI"":" & Val(RSa.Fields("fig_nortax").Value & "") + Val(RSa.Fields("fig_tax2").Value & "") & ",")
                    Else
                        WriteJSON("""TaxAtNormalRates"":" & Val(RSa.Fields("fig_nortax").Value & "") + Val(RSa.Fields("fig_tax2").Value & "") & ",")
                        WriteJSON("""TaxAtSpecialRates"":" & Val(RSa.Fields("fig_sptax").Value & "") & ",")
                        WriteJSON("""TaxIncChargUs115BBI"":0,")
                    End If
                Else
                    WriteJSON("""TaxAtNormalRates"":" & Val(RSa.Fields("fig_nortax").Value & "") + Val(RSa.Fields("fig_tax2").Value & "") & ",")
                    WriteJSON("""TaxAtSpecialRates"":" & Val(RSa.Fields("fig_sptax").Value & "") & ",")
                    WriteJSON("""TaxIncChargUs115BBI"":0,")
                End If
                RS1.Close()
            End If

            WriteJSON("""DonationUs115BC"":0,")
            WriteJSON("""TaxAtMarginalRate"":0,")
            WriteJSON("""RebateOnAgricultureInc"":" & Val(RSa.Fields("fig_tax2").Value & "") & ",")
            ' TaxPayableOnTotInc is the last key here, so TaxPayableOnTI closes right after it.
            WriteJSON("""TaxPayableOnTotInc"":" & Val(RSa.Fields("fig_tax3").Value & "") & "")
            WriteJSON("},")

            Dim EDU_CESS As Double = 0
            Dim GRS_TAX_LIAB As Double = 0
            RS1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='GL87A'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RS1.RecordCount > 0 Then
                EDU_CESS = Val(RS1.Fields("txt2").Value & "")
                GRS_TAX_LIAB = Val(RS1.Fields("txt2").Value & "")
            Else
                EDU_CESS = Val(RSa.Fields("fig_tax3").Value & "")
                GRS_TAX_LIAB = Val(RSa.Fields("fig_tax3").Value & "")
            End If
            RS1.Close()

            WriteJSON("""Surcharge25ofSI"":0,")
            WriteJSON("""SurchargeOnTaxPayable"":" & Val(RSa.Fields("fig_sur").Value & "") & ",")
            WriteJSON("""TotalSurcharge"":" & Val(RSa.Fields("fig_sur").Value & "") & ",")
            EDU_CESS = Format((EDU_CESS + Val(RSa.Fields("fig_sur").Value & "")) * 4 / 100, "###0")

            WriteJSON("""EducationCess"":" & EDU_CESS & ",")
            ' Unlike the pre-2022 branch, GrossTaxLiability ends with a comma because TaxRelief
            ' follows in the same object.
            WriteJSON("""GrossTaxLiability"":" & GRS_TAX_LIAB + Val(RSa.Fields("fig_sur").Value & "") + EDU_CESS & ",")
        End If

        ' Section91 is fixed at 0; the Section90 and total relief figures come directly from
        ' zalverix_1.
        WriteJSON("""TaxRelief"":")
        WriteJSON("{")
        WriteJSON("""Section90"":" & Val(RSa.Fields("fig_90").Value & "") & ",")
        WriteJSON("""Section91"":0,")
        WriteJSON("""TotTaxRelief"":" & Val(RSa.Fields("fig_tot_relief").Value & "") & "")
        WriteJSON("},")
        WriteJSON("""NetTaxLiability"":" & Val(RSa.Fields("fig_bal_tax").Value & "") & ",")

        WriteJSON("""IntrstPay"":")
        WriteJSON("{")
        WriteJSON("""IntrstPayUs234A"":" & Val(RSa.Fields("fig_234a").Value & "") & ",")
        WriteJSON("""IntrstPayUs234B"":" & Val(RSa.Fields("fig_234b").Value & "") & ",")
        WriteJSON("""IntrstPayUs234C"":" & Val(RSa.Fields("fig_234c").Value & "") & ",")

        Dim RSx As New Recordset
        RSx.CursorLocation = CursorLocationEnum.adUseClient
        ' RSx is a separate recordset so the L_FEE lookup does not disturb RSa, which still holds
        ' the zalverix_1 row; with no L_FEE row the fee is 0.
        RSx.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_FEE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RSx.RecordCount > 0 Then
            WriteJSON("""LateFilingFee234F"":" & Val(RSx.Fields("txt1").Value & "") & ",")
        Else
            WriteJSON("""LateFilingFee234F"":0,")
        End If
        RSx.Close()

        RSx = Nothing

        WriteJSON("""TotalIntrstPay"":" & Val(RSa.Fields("fig_234intt").Value & "") & "")
        WriteJSON("},")

        ' AggregateTaxInterestLiability is the last key, and the following brace closes
        ' ComputationOfTaxLiability.
        WriteJSON("""AggregateTaxInterestLiability"":" & Val(RSa.Fields("fig_totaltax_intt").Value & "") & "")
        WriteJSON("},")

        WriteJSON("""TaxPaid"":")
        WriteJSON("{")

        WriteJSON("""TaxesPaid"":")
        WriteJSON("{")
        ' TaxesPaid copies the stored figures one by one; TotalTaxesPaid is read from fig_taxpaid
        ' and is not summed here.
        WriteJSON("""AdvanceTax"":" & Val(RSa.Fields("fig_adv").Value & "") & ",")
        WriteJSON("""TDS"":" & Val(RSa.Fields("fig_tds").Value & "") & ",")
        WriteJSON("""TCS"":" & Val(RSa.Fields("fig_tcs").Value & "") & ",")
        WriteJSON("""SelfAssessmentTax"":" & Val(RSa.Fields("fig_self").Value & "") & ",")
        WriteJSON("""TotalTaxesPaid"":" & Val(RSa.Fields("fig_taxpaid").Value & "") & "")
        WriteJSON("},")

        WriteJSON("""BalTaxPayable"":" & Val(RSa.Fields("fig_taxpayable").Value & "") & "")
        WriteJSON("},")

        WriteJSON("""Refund"":")
        WriteJSON("{")
        WriteJSON("""BankAccountDtls"":")
        WriteJSON("{")
        WriteJSON("""AddtnlBankDetails"":")
        WriteJSON("[")
        ' Each ret_Dep1 row of type NEWBA becomes one AddtnlBankDetails element. With no rows the
        ' array is written empty, and BankDtlsFlag is Y either way.
        RS1.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RS1.RecordCount > 0 Then
            While Not RS1.EOF
                WriteJSON("{")
                WriteJSON("""IFSCCode"":""" & RS1.Fields("Fig_1").Value & "" & Chr(34) & ",")
                WriteJSON("""BankName"":""" & JsonText(RS1.Fields("Fig_2").Value & "") & Chr(34) & ",")
                WriteJSON("""BankAccountNo"":""" & RS1.Fields("Fig_3").Value & "" & Chr(34) & ",")
                ' For 2024 each bank element carries only UseForRefund. Other years add
                ' AccountType, where saving or SB maps to OTH, cash credit to CC, current to CA,
                ' and anything else is passed through uppercased.
                If Val(Mid(GlYear, 1, 4)) = 2024 Then
                    If RS1.Fields("descr").Value & "" = "YES" Then
                        WriteJSON("""UseForRefund"":""true""")
                    Else
                        WriteJSON("""UseForRefund"":""false""")
                    End If
                Else
                    ' UseForRefund is the text "true" only when descr is exactly "YES"; it is
                    ' written as a quoted string, not a JSON boolean.
                    If RS1.Fields("descr").Value & "" = "YES" Then
                        WriteJSON("""UseForRefund"":""true""")
                    Else
                        WriteJSON("""UseForRefund"":""false""")
                    End If

                    Select Case UCase(RS1.Fields("Fig_4").Value & "")
                        Case "SAVING", "SAVINGS", "SB" : WriteJSON(",""AccountType"":""OTH""")
                        Case "CASH CREDIT", "CC" : WriteJSON(",""AccountType"":""CC""")
                        Case "CURRENT" : WriteJSON(",""AccountType"":""CA""")
                        Case Else : WriteJSON(",""AccountType"":""" & UCase(RS1.Fields("Fig_4").Value & "") & Chr(34) & "")
                    End Select
                End If
                RS1.MoveNext()

                If RS1.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
        End If
        RS1.Close()
        WriteJSON("],")
        WriteJSON("""BankDtlsFlag"":""Y""")
        WriteJSON("},")

        WriteJSON("""RefundDue"":" & Val(RSa.Fields("fig_refund").Value & "") & ",")
        WriteJSON("""NetTaxPyblOn115TDInc"":0")
        WriteJSON("},")

        ' zalverix_1 is no longer needed; AssetOutsideIndiaFlg is the last key of PartB_TTI and
        ' the following brace closes it.
        RSa.Close()

        WriteJSON("""AssetOutsideIndiaFlg"":""NO""")
        WriteJSON("},")

        WriteJSON("""ScheduleIT"":")
        WriteJSON("{")
        If RSa.State = ADODB.ObjectStateEnum.adStateOpen Then RSa.Close()
        ' Only advance and self-assessment tax rows with a BSR code are selected, ordered by srno,
        ' so each TaxPayment element has a BSR code.
        RSa.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') and bsr_bank <>'' and (bsr_bank is not null) order by srno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RSa.RecordCount > 0 Then
            RSa.MoveFirst()
            If RSa.Fields("BSR_bank").Value & "" <> "" Then
                WriteJSON("""TaxPayment"":")
                WriteJSON("[")
                While Not RSa.EOF
                    If RSa.Fields("BSR_bank").Value & "" <> "" Then
                        WriteJSON("{")
                        WriteJSON("""BSRCode"":""" & RSa.Fields("BSR_bank").Value & "" & Chr(34) & ",")
                        WriteJSON("""DateDep"":""" & MdaDate(RSa.Fields("date_dep").Value & "") & """,")
                        WriteJSON("""SrlNoOfChaln"":" & Val(RSa.Fields("sno_chal").Value & "") & ",")
                        WriteJSON("""Amt"":" & Val(RSa.Fields("bank_amt").Value & "") & "")
                        ' Each payment adds to the global TAXPay_2015; it is not zeroed in this
                        ' method, so the total includes whatever the global held before the call.
                        TAXPay_2015 = TAXPay_2015 + Val(RSa.Fields("bank_amt").Value & "")
                    End If
                    RSa.MoveNext()
                    If RSa.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                End While
                WriteJSON("],")
                WriteJSON("""TotalTaxPayments"":" & Val(TAXPay_2015) & "")
                WriteJSON("},")
            Else
                WriteJSON("""TotalTaxPayments"":" & Val(TAXPay_2015) & "")
                WriteJSON("},")
            End If
        Else
            WriteJSON("""TotalTaxPayments"":" & Val(TAXPay_2015) & "")
            WriteJSON("},")
        End If
        RSa.Close()

        ' Unlike TAXPay_2015, the TDS total is zeroed before ScheduleTDS2 and again before
        ' ScheduleTDS3, so each schedule totals only its own rows.
        TDSOTHSAL_2015 = 0
        WriteJSON("""ScheduleTDS2"":")
        WriteJSON("{")

        ' Covers TDS rows other than property sales that have a non-zero deducted or
        ' brought-forward amount; the val(... & '') expressions run inside the database query.
        RSa.Open("select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RSa.RecordCount > 0 Then
            RSa.MoveFirst()

            If Val(RSa.Fields("bank_amt").Value & "") <> 0 Or Val(RSa.Fields("circle").Value & "") <> 0 Then
                WriteJSON("""TDSOthThanSalaryDtls"":")
                WriteJSON("[")

                While Not RSa.EOF

                    If Val(RSa.Fields("bank_amt").Value & "") <> 0 Or Val(RSa.Fields("circle").Value & "") <> 0 Then
                        WriteJSON("{")

                        WriteJSON("""TaxDeductCreditDtls"":")
                        WriteJSON("{")
                        WriteJSON("""TaxDeductedOwnHands"":" & Val(RSa.Fields("bank_amt").Value & "") & ",")
                        WriteJSON("""TaxClaimedOwnHands"":" & Val(RSa.Fields("last_amt").Value & "") & "")
                        WriteJSON("},")

                        WriteJSON("""TDSCreditName"":""S"",")
                        WriteJSON("""TANOfDeductor"":""" & RSa.Fields("tan").Value & Chr(34) & ",")
                        ' DeductedYr is written only for rows with a positive brought-forward
                        ' amount in Circle.
                        If Val(RSa.Fields("Circle").Value & "") > 0 Then WriteJSON("""DeductedYr"":" & RSa.Fields("year").Value & "" & ",")
                        WriteJSON("""BroughtFwdTDSAmt"":" & Val(RSa.Fields("Circle").Value & "") & ",")
                        WriteJSON("""GrossAmount"":" & Val(RSa.Fields("amt_recd").Value & "") & ",")
                        ' HeadOfIncome is left out when s_wift is EI or empty; TDSSection, from
                        ' 2025, is the trimmed notes text.
                        If RSa.Fields("s_wift").Value & "" <> "EI" And RSa.Fields("s_wift").Value & "" <> "" Then WriteJSON("""HeadOfIncome"":""" & RSa.Fields("s_wift").Value & "" & Chr(34) & ",")
                        If Val(Mid(GlYear, 1, 4)) >= 2025 Then WriteJSON("""TDSSection"":""" & Trim(RSa.Fields("notes").Value & "") & """,")
                        ' Carried forward is brought forward plus deducted minus claimed: 2000 +
                        ' 5000 - 6000 gives 1000.
                        WriteJSON("""AmtCarriedFwd"":" & Val(RSa.Fields("Circle").Value & "") + Val(RSa.Fields("bank_amt").Value & "") - Val(RSa.Fields("last_amt").Value & "") & "")
                        ' Only the claimed amount, last_amt, counts toward TotalTDSonOthThanSals.
                        TDSOTHSAL_2015 = TDSOTHSAL_2015 + Val(RSa.Fields("last_amt").Value & "")
                    End If

                    RSa.MoveNext()
                    If RSa.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                End While

                WriteJSON("],")
                WriteJSON("""TotalTDSonOthThanSals"":" & Val(TDSOTHSAL_2015) & "")
                WriteJSON("},")
            End If
        Else
            WriteJSON("""TotalTDSonOthThanSals"":" & Val(TDSOTHSAL_2015) & "")
            WriteJSON("},")
        End If
        RSa.Close()

        TDSOTHSAL_2015 = 0
        WriteJSON("""ScheduleTDS3"":")
        WriteJSON("{")

        ' ScheduleTDS3 uses the same layout for property-sale rows, with the buyer's PAN read from
        ' the tan column.
        RSa.Open("select * from ret_taxes where nat_payment='Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RSa.RecordCount > 0 Then
            RSa.MoveFirst()
            ' Leading rows with both amounts zero are skipped, so the array is opened only if at
            ' least one qualifying row remains.
            While RSa.EOF = False AndAlso Val(RSa.Fields("bank_amt").Value & "") = 0 AndAlso Val(RSa.Fields("circle").Value & "") = 0
                RSa.MoveNext()
            End While

            If RSa.EOF = False Then
                WriteJSON("""TDS3onOthThanSalDtls"":")
                WriteJSON("[")

                While Not RSa.EOF

                    If Val(RSa.Fields("bank_amt").Value & "") <> 0 Or Val(RSa.Fields("circle").Value & "") <> 0 Then
                        WriteJSON("{")

                        WriteJSON("""TaxDeductCreditDtls"":")
                        WriteJSON("{")
                        WriteJSON("""TaxDeductedOwnHands"":" & Val(RSa.Fields("bank_amt").Value & "") & ",")
                        WriteJSON("""TaxClaimedOwnHands"":" & Val(RSa.Fields("last_amt").Value & "") & "")
                        WriteJSON("},")

                        WriteJSON("""TDSCreditName"":""S"",")
                        WriteJSON("""PANOfBuyerTenant"":""" & RSa.Fields("tan").Value & Chr(34) & ",")
                        WriteJSON("""BroughtFwdTDSAmt"":" & Val(RSa.Fields("Circle").Value & "") & ",")
                        WriteJSON("""GrossAmount"":" & Val(RSa.Fields("amt_recd").Value & "") & ",")
                        If RSa.Fields("s_wift").Value & "" <> "EI" And RSa.Fields("s_wift").Value & "" <> "" Then WriteJSON("""HeadOfIncome"":""" & RSa.Fields("s_wift").Value & "" & Chr(34) & ",")
                        If Val(Mid(GlYear, 1, 4)) >= 2025 Then WriteJSON("""TDSSection"":""" & Trim(RSa.Fields("notes").Value & "") & """,")
                        WriteJSON("""AmtCarriedFwd"":" & Val(RSa.Fields("Circle").Value & "") + Val(RSa.Fields("bank_amt").Value & "") - Val(RSa.Fields("last_amt").Value & "") & "")
                        TDSOTHSAL_2015 = TDSOTHSAL_2015 + Val(RSa.Fields("last_amt").Value & "")
                    End If

                    RSa.MoveNext()
                    If RSa.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                End While

                WriteJSON("],")
                WriteJSON("""TotalTDS3OnOthThanSal"":" & Val(TDSOTHSAL_2015) & "")
                WriteJSON("},")
            End If
        Else
            WriteJSON("""TotalTDS3OnOthThanSal"":" & Val(TDSOTHSAL_2015) & "")
            WriteJSON("},")
        End If
        RSa.Close()

        If RSa.State = ADODB.ObjectStateEnum.adStateOpen Then RSa.Close()

        WriteJSON("""ScheduleTCS"":")
        WriteJSON("{")

        ' The TCS filter compares the stored text with '0', not the numeric value; the Val tests
        ' below check the amounts again.
        RSa.Open("select * from ret_taxes where (bank_amt<>'0' or circle<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TCS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RSa.RecordCount > 0 Then
            RSa.MoveFirst()
            While RSa.EOF = False AndAlso Val(RSa.Fields("bank_amt").Value & "") = 0 AndAlso Val(RSa.Fields("circle").Value & "") = 0
                RSa.MoveNext()
            End While

            If RSa.EOF = False Then
                WriteJSON("""TCSDetails"":")
                WriteJSON("[")

                While Not RSa.EOF

                    If Val(RSa.Fields("bank_amt").Value & "") <> 0 Or Val(RSa.Fields("Circle").Value & "") <> 0 Then

                        ' Before 2023 each TCS element names the collector and reports total and
                        ' claimed amounts, and from 2021 also adds AmtCarriedFwd 0. From 2023 it
                        ' has credit name S, the TAN, brought-forward, claimed, carried-forward
                        ' and current-year amounts.
                        If Val(Mid(GlYear, 1, 4)) < 2023 Then
                            WriteJSON("{")

                            WriteJSON("""EmployerOrDeductorOrCollectDetl"":")
                            WriteJSON("{")
                            WriteJSON("""TAN"":""" & RSa.Fields("tan").Value & Chr(34) & ",")
                            WriteJSON("""EmployerOrDeductorOrCollecterName"":""" & JsonText(RSa.Fields("name_bank").Value & "") & Chr(34) & "")
                            WriteJSON("},")

                            ' CollectedYr is written only before 2021; from 2021
                            ' AmtTCSClaimedThisYear takes a comma because AmtCarriedFwd follows.
                            If Val(Mid(GlYear, 1, 4)) < 2021 Then WriteJSON("""CollectedYr"":" & RSa.Fields("year").Value & ",")

                            WriteJSON("""TotalTCS"":" & Val(RSa.Fields("bank_amt").Value & "") & ",")

                            If Val(Mid(GlYear, 1, 4)) < 2021 Then
                                WriteJSON("""AmtTCSClaimedThisYear"":" & Val(RSa.Fields("last_amt").Value & "") & "")
                            Else
                                WriteJSON("""AmtTCSClaimedThisYear"":" & Val(RSa.Fields("last_amt").Value & "") & ",")
                                WriteJSON("""AmtCarriedFwd"":0")
                            End If
                        Else
                            WriteJSON("{")

                            WriteJSON("""EmployerOrDeductorOrCollectDetl"":")
                            WriteJSON("{")
                            WriteJSON("""TCSCreditName"":""S"",")
                            WriteJSON("""TAN"":""" & RSa.Fields("tan").Value & Chr(34) & "")
                            WriteJSON("},")

                            ' BroughtFwdTCSAmt appears only when circle is non-zero and always
                            ' ends in a comma, because TCSClaimedThisYearDtls follows.
                            If Val(RSa.Fields("circle").Value & "") <> 0 Then WriteJSON("""BroughtFwdTCSAmt"":" & Val(RSa.Fields("circle").Value & "") & ",")

                            WriteJSON("""TCSClaimedThisYearDtls"":")
                            WriteJSON("{")
                            WriteJSON("""TCSAmtCollOwnHands"":" & Val(RSa.Fields("last_amt").Value & "") & "")
                            WriteJSON("},")
                            ' Carried forward uses the same rule as TDS: brought forward 1500 plus
                            ' collected 4000 minus claimed 3000 gives 2500.
                            WriteJSON("""AmtCarriedFwd"":" & Val(RSa.Fields("circle").Value & "") + Val(RSa.Fields("bank_amt").Value & "") - Val(RSa.Fields("last_amt").Value & "") & ",")
                            WriteJSON("""TCSCurrFYDtls"":")
                            WriteJSON("{")
                            WriteJSON("""TCSAmtCollOwnHands"":" & Val(RSa.Fields("bank_amt").Value & "") & "")
                            WriteJSON("}")
                        End If
                        ' Each qualifying row adds its claimed amount; TotalSchTCS reports the
                        ' sum, so two rows claiming 3000 and 1200 give 4200.
                        Amt_Coll_This_Year = Amt_Coll_This_Year + Val(RSa.Fields("last_amt").Value & "")
                    End If

                    RSa.MoveNext()
                    If RSa.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                End While

                WriteJSON("],")
                WriteJSON("""TotalSchTCS"":" & Val(Amt_Coll_This_Year) & "")
                WriteJSON("},")

            End If
        Else
            WriteJSON("""TotalSchTCS"":" & Val(Amt_Coll_This_Year) & "")
            WriteJSON("},")

        End If

        WriteJSON("""Verification"":")
        WriteJSON("{")

        ' RSa is still open from the TCS query at this point, so it is closed before ret_1 is read
        ' again.
        If RSa.State = ADODB.ObjectStateEnum.adStateOpen Then RSa.Close()
        RSa.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RSa.RecordCount > 0 Then
            RSa.MoveFirst()
            WriteJSON("""Declaration"":")
            WriteJSON("{")

            WriteJSON("""AssesseeVerName"":""" & JsonText(RSa.Fields("ver_name").Value & "") & Chr(34) & ",")
            ' The father's name is cut to its first 25 characters before escaping.
            WriteJSON("""FatherName"":""" & JsonText(Mid(RSa.Fields("ver_fname").Value & "", 1, 25)) & """,")
            WriteJSON("""AssesseeVerPAN"":""" & RSa.Fields("ver_pan").Value & "" & Chr(34) & ",")

            ' The capacity text is uppercased and cut to 25 characters, so each label is compared
            ' in uppercase; before 2022 the listed roles map to two-letter codes and anything else
            ' to PA.
            If Val(Mid(GlYear, 1, 4)) < 2022 Then
                Dim ASSEC As String = UCase(Mid(RSa.Fields("ver_capa").Value & "", 1, 25))
                Select Case ASSEC
                    Case UCase("Authorised Signatory") : WriteJSON("""Capacity"":""AS""")
                    Case UCase("Representative assessee") : WriteJSON("""Capacity"":""RA""")
                    Case UCase("Executor") : WriteJSON("""Capacity"":""EX""")
                    Case UCase("Liquidator") : WriteJSON("""Capacity"":""LQ""")
                    Case UCase("Principal Officer") : WriteJSON("""Capacity"":""PO""")
                    Case UCase("Designated partner") : WriteJSON("""Capacity"":""DP""")
                    Case UCase("Managing Partner") : WriteJSON("""Capacity"":""MP""")
                    Case "MEMBER" : WriteJSON("""Capacity"":""ME""")
                    Case "TRUSTEE" : WriteJSON("""Capacity"":""TR""")
                    Case Else : WriteJSON("""Capacity"":""PA""")
                End Select
            Else
                Dim ASSEC As String = UCase(Mid(RSa.Fields("ver_capa").Value & "", 1, 25))
                ' From 2022 only Principal Officer keeps its own code, PO; every other capacity
                ' becomes OT.
                If ASSEC = UCase("Principal Officer") Then WriteJSON("""Capacity"":""PO""") Else WriteJSON("""Capacity"":""OT""")
            End If
            ' Closes Declaration; from 2022 Date and Place follow with a leading comma, and Place
            ' is the last key of Verification.
            WriteJSON("}")

            If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                WriteJSON(",""Date"":""" & MdaDate(RSa.Fields("ver_date").Value & "") & """,")
                WriteJSON("""Place"":""" & JsonText(RSa.Fields("ver_place").Value & "") & Chr(34) & "")
            End If
            WriteJSON("}")

        Else
            ' With no ret_1 row, Verification is closed as an empty object.
            WriteJSON("}")
        End If
        RSa.Close()

        ' A TRP row adds TaxReturnPreparer with a leading comma, because Verification closed
        ' without one; the TRP identifier and name come from the name_bank and add_bank1 columns.
        RSa.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'TRP'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RSa.RecordCount > 0 Then
            WriteJSON(",")
            WriteJSON("""TaxReturnPreparer"":")
            WriteJSON("{")

            WriteJSON("""IdentificationNoOfTRP"":""" & RSa.Fields("name_bank").Value & "" & Chr(34) & ",")
            WriteJSON("""NameOfTRP"":""" & JsonText(RSa.Fields("add_bank1").Value & "") & Chr(34) & ",")
            WriteJSON("""ReImbFrmGov"":" & Val(RSa.Fields("add_bank2").Value & "") & "")
            WriteJSON("}")
        End If
        RSa.Close()
        ' These three braces close ZALVERIX7, then ZALVERIX, then the root object.
        WriteJSON("}")

        WriteJSON("}")
        WriteJSON("}")

    End Sub
End Class
