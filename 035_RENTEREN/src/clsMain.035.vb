Imports ADODB
Imports VB = Microsoft.VisualBasic

' clsMain members that ZalverixJsonForm calls and this part lacks, ported from the sibling programs'
' namesakes (033_ZALVERIX3JSON: CreationInfo, PartA_GEN1, PartB_TTI, Verification, TRP,
' Schedule80G, ScheduleSI, ScheduleTDS2, ScheduleTCS, ChkSecCode (Public),
' GetStateCode; 038_ZALVERIX5: ScheduleCFL_Details_2019, ScheduleUD, Schedule80_IA/IB/IC), with this
' program's connection `con` and root `ITRNO`; Form_ZALVERIX4_Details written from its callers.
' ScheduleS_Details and ScheduleCFL_Details_2008 come from 033's clsMain.031.vb, linked.
Partial Public Class clsMain

    ''' <summary>Form_ZALVERIX4 (ITR-4) or Form_ZALVERIX3 (ITR-3): form name, year and versions.</summary>
    Public Sub Form_ZALVERIX4_Details(ByRef das As DataSet)
        Dim dr As DataRow = das.Tables("Form_" & ITRNO).NewRow
        dr("FormName") = TempZALVERIX
        dr("Description") = "For individuals and HUFs having income from a proprietary business or profession"
        dr("AssessmentYear") = Mid(GlYear, 1, 4)
        dr("SchemaVer") = "Ver1.0"
        dr("FormVer") = "Ver1.0"
        dr(ITRNO & "_Id") = Val("1")
        das.Tables("Form_" & ITRNO).Rows.Add(dr)
    End Sub

    Public Sub CreationInfo_Details(ByRef das As DataSet)
        Dim dt As New DataTable
        dt = das.Tables("CreationInfo")

        Dim dr As DataRow
        dr = dt.NewRow
        dr("SWVersionNo") = "1.0"
        dr("SWCreatedBy") = "AA"
        dr("XMLCreatedBy") = "AA"
        Dim rs As New ADODB.Recordset
        ' A client-side cursor gives a real RecordCount; the check below relies on it being
        ' accurate.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_1 where code = ?"
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(mdMain.Glcode)))
        rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Appending "" turns a Null ver_date into an empty string before it reaches MdaDate.
            dr("XMLCreationDate") = mdMain.MdaDate(rs.Fields("ver_date").Value & "")
        Else
            ' End terminates the whole application here, so the row is never added and no later
            ' header is filled; the verification date must exist in ret_1 first.
            MsgBox("Please Fill verification Date." & vbCrLf & "e-Return can not be generated.", vbInformation, "XML Generator :- " & mdMain.TempZALVERIX)
            End
        End If
        rs.Close()
        rs = Nothing
        dr("IntermediaryCity") = "NEW DELHI"
        dr(ITRNO & "_Id") = Val("1")

        ' The year is the first four characters of Glyear, so "2016-17" gives 2016. A non-numeric
        ' prefix gives 0 and matches no branch, which keeps the "AA" defaults and leaves Digest
        ' unset.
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

        ' Years 2019 and later get Digest only here; years before 2015 never get it.
        If Val(Mid(mdMain.Glyear, 1, 4)) >= 2019 Then
            dr("Digest") = "-"
        End If

        dt.Rows.Add(dr)


    End Sub

  ''' <summary>
  ''' Builds one return's general-information rows in the dataset. Rows are linked by fixed ids:
  ''' PartA_GEN1 is 2, PersonalInfo is 3, Address is 4 and FilingStatus is 5. A child row's
  ''' parent-id column must carry the same number, so any id change has to be made in every table.
  ''' </summary>
  Sub PartA_GEN1_Details(ByRef das As DataSet)
    Dim TABLE_PartA_GEN1 As New DataTable
    TABLE_PartA_GEN1 = das.Tables("PartA_GEN1")
    Dim INSERTRow_PartA_GEN1 As DataRow


    Dim TABLE_PersonalInfo As New DataTable
    TABLE_PersonalInfo = das.Tables("PersonalInfo")
    Dim INSERTRow_PersonalInfo As DataRow

    Dim TABLE_AssesseeName As New DataTable
    TABLE_AssesseeName = das.Tables("AssesseeName")
    Dim INSERTRow_AssesseeName As DataRow

    Dim TABLE_Address As New DataTable
    TABLE_Address = das.Tables("Address")
    Dim INSERTRow_Address As DataRow

    Dim TABLE_Phone As New DataTable
    TABLE_Phone = das.Tables("Phone")
    Dim INSERTRow_Phone As DataRow

    Dim TABLE_FilingStatus As New DataTable
    TABLE_FilingStatus = das.Tables("FilingStatus")
    Dim INSERTRow_FilingStatus As DataRow

    Dim TABLE_AssesseeRep As New DataTable
    TABLE_AssesseeRep = das.Tables("AssesseeRep")
    Dim INSERTRow_AssesseeRep As DataRow


    ' This row is added even when the client has no ret_1 record. In that case it is the only row
    ' this method writes.
    INSERTRow_PartA_GEN1 = TABLE_PartA_GEN1.NewRow
    INSERTRow_PartA_GEN1.Item("PartA_GEN1_Id") = Val("2")
    INSERTRow_PartA_GEN1.Item(ITRNO & "_Id") = Val("1")
    TABLE_PartA_GEN1.Rows.Add(INSERTRow_PartA_GEN1)

    Dim rs As New ADODB.Recordset
    rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
    Dim rs19 As New ADODB.Recordset
    rs19.CursorLocation = ADODB.CursorLocationEnum.adUseClient

    ' A client-side cursor keeps RecordCount accurate for the checks below. Single quotes in the
    ' code are doubled so the literal stays closed.
    rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
    Dim rs_lineno As New ADODB.Recordset
    rs_lineno.CursorLocation = ADODB.CursorLocationEnum.adUseClient

    If rs.RecordCount > 0 Then
      rs.MoveFirst()
      INSERTRow_PersonalInfo = TABLE_PersonalInfo.NewRow
      INSERTRow_PersonalInfo.Item("PAN") = rs("pan").Value
      INSERTRow_PersonalInfo.Item("DOB") = MdaDate(rs("dob").Value & "")
      TempDOB = rs("dob").Value & ""
      ' The year is the first four characters of Glyear as a number, so "2019-20" gives 2019.
      ' Before 2019 the category defaults to "NA", and individuals then overwrite it from
      ' emp_cate.
      If Val(Mid(Glyear, 1, 4)) < 2019 Then
        INSERTRow_PersonalInfo.Item("EmployerCategory") = "NA"
      End If


      'emp_cate

      If (rs("status").Value & "") = "01" Then
        If Val(Mid(Glyear, 1, 4)) < 2018 Then
          INSERTRow_PersonalInfo.Item("Gender") = IIf(Val(rs("gender").Value) = 1, "M", "F")
        End If
        INSERTRow_PersonalInfo.Item("Status") = "I"
        ' rs19 is closed again only when a row comes back, so it can still be open when the
        ' country lookup runs.
        rs19.Open("select emp_cate from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If rs19.RecordCount > 0 Then
          rs19.MoveFirst()

          If Val(Mid(Glyear, 1, 4)) < 2019 Then
            ' Only the codes 1, 2 and 3 are mapped. Any other value keeps the "NA" set earlier.
            If (rs19.Fields("emp_cate").Value & "") = "1" Then
              INSERTRow_PersonalInfo.Item("EmployerCategory") = "GOV"
            ElseIf (rs19.Fields("emp_cate").Value & "") = "3" Then
              INSERTRow_PersonalInfo.Item("EmployerCategory") = "OTH"
            ElseIf (rs19.Fields("emp_cate").Value & "") = "2" Then
              INSERTRow_PersonalInfo.Item("EmployerCategory") = "PSU"

            End If
          End If

          rs19.Close()
        End If




      Else
        If Val(Mid(Glyear, 1, 4)) < 2018 Then
          INSERTRow_PersonalInfo.Item("Gender") = "X"
        End If
        INSERTRow_PersonalInfo.Item("Status") = "H"
        If Val(Mid(Glyear, 1, 4)) < 2019 Then
          INSERTRow_PersonalInfo.Item("EmployerCategory") = "NA"

        End If

      End If


      INSERTRow_PersonalInfo.Item("PersonalInfo_Id") = Val("3")
      INSERTRow_PersonalInfo.Item("PartA_GEN1_Id") = Val("2")
      TABLE_PersonalInfo.Rows.Add(INSERTRow_PersonalInfo)


      INSERTRow_AssesseeName = TABLE_AssesseeName.NewRow
      ' GLStatus is kept for the residential-conditions lookup further down.
      GLStatus = rs("status").Value & ""
      If (rs("status").Value & "") = "01" Then
        INSERTRow_AssesseeName.Item("FirstName") = rs("f_name1").Value
        INSERTRow_AssesseeName.Item("MiddleName") = rs("f_name2").Value
        INSERTRow_AssesseeName.Item("SurNameOrOrgName") = rs("f_name3").Value

        ' Trimming after each join keeps a blank middle name from leaving two spaces. For example,
        ' "A", "" and "B" become "A B".
        GLName = Trim(Trim(Trim(rs("f_name1").Value & "") & " " & rs("f_name2").Value & "") & " " & rs("f_name3").Value & "")
      Else
        INSERTRow_AssesseeName.Item("SurNameOrOrgName") = rs("ass_name").Value
        GLName = rs("ass_name").Value & ""
      End If

      INSERTRow_AssesseeName.Item("PersonalInfo_Id") = Val("3")
      TABLE_AssesseeName.Rows.Add(INSERTRow_AssesseeName)


      INSERTRow_Address = TABLE_Address.NewRow
      INSERTRow_Address.Item("ResidenceNo") = rs("add1").Value
      INSERTRow_Address.Item("ResidenceName") = rs("add2").Value
      INSERTRow_Address.Item("RoadOrStreet") = rs("add3").Value
      INSERTRow_Address.Item("LocalityOrArea") = rs("add4").Value
      INSERTRow_Address.Item("CityOrTownOrDistrict") = rs("add5").Value
      ' A state that maps to code 0 is treated as unrecognised. End then stops the whole program
      ' after the message, and nothing further is written.
      If Val(GetStateCode(rs("add6").Value)) <> 0 Then
        INSERTRow_Address.Item("StateCode") = GetStateCode(rs("add6").Value)
      Else
        MsgBox("Please fill the State in Assessee Address correctly...", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "XML Generator Error :- ZALVERIX-1")
        End
      End If


      If Val(Mid(Glyear, 1, 4)) >= 2013 Then
        ' A value of 1 means open. Opening a recordset that is already open raises an error.
        If rs19.State = 1 Then
          rs19.Close()
        End If
        rs19.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='COUN'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If rs19.RecordCount > 0 Then
          ' The country is left empty when there is no COUN row.
          INSERTRow_Address.Item("CountryCode") = rs19.Fields("txt3").Value
        End If
        rs19.Close()

      End If

      ' A pincode that is not numeric becomes 0.
      INSERTRow_Address.Item("PinCode") = Val(rs("pincode").Value)
      If Val(Mid(Glyear, 1, 4)) >= 2011 Then
        INSERTRow_Address.Item("MobileNo") = rs("mobile").Value
      End If

      If Val(Mid(Glyear, 1, 4)) >= 2018 Then

        INSERTRow_Address.Item("CountryCodeMobile") = "91"
      End If

      INSERTRow_Address.Item("EmailAddress") = rs("email").Value
      INSERTRow_Address.Item("Address_Id") = Val("4")
      INSERTRow_Address.Item("PersonalInfo_Id") = Val("3")
      TABLE_Address.Rows.Add(INSERTRow_Address)


      ' The phone row is written only when there is an STD code or a number.
      If Len(rs("tel_std").Value & "") > 0 Or Len(rs("tel_no").Value & "") > 0 Then
        INSERTRow_Phone = TABLE_Phone.NewRow
        INSERTRow_Phone.Item("STDcode") = rs("tel_std").Value & ""
        INSERTRow_Phone.Item("PhoneNo") = rs("tel_no").Value & ""
        INSERTRow_Phone.Item("Address_Id") = Val("4")
        TABLE_Phone.Rows.Add(INSERTRow_Phone)
      End If

      INSERTRow_FilingStatus = TABLE_FilingStatus.NewRow

      If Val(Mid(Glyear, 1, 4)) < 2019 Then
        INSERTRow_FilingStatus.Item("DesigOfficerWardorCircle") = rs("ward").Value
      End If
      ' Before 2011 the section is copied as stored. From 2011 an original return maps "C" to "16"
      ' and keeps any other section. A revised return gets "17" from 2012 and "16" in 2011.
      If Val(Mid(Glyear, 1, 4)) < 2011 Then
        INSERTRow_FilingStatus.Item("ReturnFileSec") = rs("r_sec").Value
      Else
        If rs("ori_rev").Value = "1" Then
          If rs("r_sec").Value = "C" Then
            INSERTRow_FilingStatus.Item("ReturnFileSec") = "16"

          Else
            INSERTRow_FilingStatus.Item("ReturnFileSec") = rs("r_sec").Value
          End If

        Else
          If Val(Mid(Glyear, 1, 4)) >= 2012 Then

            INSERTRow_FilingStatus.Item("ReturnFileSec") = "17"

          Else
            INSERTRow_FilingStatus.Item("ReturnFileSec") = "16"
          End If

        End If

      End If


      ' TempReturnType is not cleared here for other sections.
      If rs("r_sec").Value = "18" Then
        TempReturnType = "18"
      End If
      If Val(Mid(Glyear, 1, 4)) < 2019 Then

        INSERTRow_FilingStatus.Item("ReturnType") = IIf(rs("ori_rev").Value = "1", "O", "R")

        ' For 2018 a NewRetSec row replaces the O/R return type. A type of "T" also needs the
        ' receipt and the original filing date.
        If Val(Mid(Glyear, 1, 4)) = 2018 Then
          Dim rsG As New ADODB.Recordset
          rsG.CursorLocation = ADODB.CursorLocationEnum.adUseClient
          rsG.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='NewRetSec'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
          If rsG.RecordCount > 0 Then
            INSERTRow_FilingStatus.Item("ReturnType") = rsG.Fields("txt1").Value & ""
            If (rsG.Fields("txt1").Value & "") = "T" Then
              INSERTRow_FilingStatus.Item("ReceiptNo") = rs("rev_rect").Value
              INSERTRow_FilingStatus.Item("OrigRetFiledDate") = MdaDate(rs("rev_date").Value & "")

            End If
          End If
          rsG.Close()

        End If


        ' This picks up the 2018 override when there is one.
        GlRetType = INSERTRow_FilingStatus.Item("ReturnType")


      Else
        GlRetType = IIf(rs("ori_rev").Value = "1", "O", "R")

      End If
      ' Any return that is not original carries the receipt and date in every year, which may
      ' rewrite the values set for 2018.
      If rs("ori_rev").Value <> "1" Then
        INSERTRow_FilingStatus.Item("ReceiptNo") = rs("rev_rect").Value
        INSERTRow_FilingStatus.Item("OrigRetFiledDate") = MdaDate(rs("rev_date").Value & "")
      End If

      ' GLR_STATUS is set only for NRI and NOR. A resident leaves it as it was.
      If (rs("Q_ResidenT").Value) = "1" Then
        INSERTRow_FilingStatus.Item("ResidentialStatus") = "RES"
        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
          INSERTRow_FilingStatus.Item("ConditionsResStatus") = "1"
        End If

      ElseIf (rs("Q_ResidenT").Value) = "2" Then
        INSERTRow_FilingStatus.Item("ResidentialStatus") = "NRI"
        GLR_STATUS = "02"
        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
          INSERTRow_FilingStatus.Item("ConditionsResStatus") = "5"
        End If
      ElseIf (rs("Q_ResidenT").Value) = "3" Then
        INSERTRow_FilingStatus.Item("ResidentialStatus") = "NOR"
        GLR_STATUS = "03"
        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
          INSERTRow_FilingStatus.Item("ConditionsResStatus") = "4"

        End If
      End If
      ' For 2012 to 2018 the tax status comes from the first TAXS row.
      If Val(Mid(Glyear, 1, 4)) >= 2012 And Val(Mid(Glyear, 1, 4)) < 2019 Then
        rs_lineno.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='TAXS'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        INSERTRow_FilingStatus.Item("TaxStatus") = rs_lineno.Fields("txt1").Value
        rs_lineno.Close()
      End If

      ' From 2019 a non-individual's New_Resi row replaces the condition set just above.
      If Val(Mid(Glyear, 1, 4)) >= 2019 And GLStatus <> "01" Then
        rs_lineno.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='New_Resi'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If rs_lineno.RecordCount > 0 Then
          rs_lineno.MoveFirst()
          INSERTRow_FilingStatus.Item("ConditionsResStatus") = rs_lineno.Fields("txt1").Value
        End If
        rs_lineno.Close()
      End If

      INSERTRow_FilingStatus.Item("AsseseeRepFlg") = IIf(rs("q_rep").Value = "1", "Y", "N")
      INSERTRow_FilingStatus.Item("FilingStatus_Id") = Val("5")
      INSERTRow_FilingStatus.Item("PartA_GEN1_Id") = Val("2")
      If Val(Mid(Glyear, 1, 4)) >= 2013 Then
        INSERTRow_FilingStatus.Item("PortugeseCC5A") = "N"

      End If

      If Val(Mid(Glyear, 1, 4)) >= 2018 Then
        INSERTRow_FilingStatus.Item("BenefitUs115HFlg") = "N"
      End If

      ' The default is written first so that a 94A row can turn it to "Y". The "Y" applies to
      ' every year from 2014.
      If Val(Mid(Glyear, 1, 4)) >= 2014 And Val(Mid(Glyear, 1, 4)) < 2019 Then
        INSERTRow_FilingStatus.Item("NotifiedUs94AFlg") = "N"
      End If
      rs19.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '94A'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
      If rs19.RecordCount > 0 Then
        If Val(Mid(Glyear, 1, 4)) >= 2014 Then
          INSERTRow_FilingStatus.Item("NotifiedUs94AFlg") = "Y"
        End If

      End If
      rs19.Close()
      If Val(Mid(Glyear, 1, 4)) >= 2019 Then
        INSERTRow_FilingStatus.Item("HeldUnlistedEqShrPrYrFlg") = "N"
      End If
      'R139_2020

      Dim rs_other136 As New ADODB.Recordset
      rs_other136.CursorLocation = ADODB.CursorLocationEnum.adUseClient
      ' The flag defaults to "N" until an R139_2020 row says otherwise. Each amount is filled only
      ' when its own sub-flag is "Y", and the sub-flags only when txt1 is "Y".
      If Val(Mid(Glyear, 1, 4)) >= 2020 Then

        INSERTRow_FilingStatus.Item("SeventhProvisio139") = "N"

        rs_other136.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type = 'R139_2020'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If rs_other136.RecordCount > 0 Then
          INSERTRow_FilingStatus.Item("SeventhProvisio139") = (rs_other136.Fields("txt1").Value).ToString & ""

          If (rs_other136.Fields("txt1").Value).ToString = "Y" Then

            INSERTRow_FilingStatus.Item("DepAmtAggAmtExcd1CrPrYrFlg") = (rs_other136.Fields("txt2").Value).ToString & ""

            If ((rs_other136.Fields("txt2").Value).ToString & "") = "Y" Then
              INSERTRow_FilingStatus.Item("AmtSeventhProvisio139i") = (rs_other136.Fields("num2").Value).ToString & ""
            End If


            INSERTRow_FilingStatus.Item("IncrExpAggAmt2LkTrvFrgnCntryFlg") = (rs_other136.Fields("txt3").Value).ToString & ""
            If ((rs_other136.Fields("txt3").Value).ToString & "") = "Y" Then
              INSERTRow_FilingStatus.Item("AmtSeventhProvisio139ii") = (rs_other136.Fields("num3").Value).ToString & ""
            End If


            INSERTRow_FilingStatus.Item("IncrExpAggAmt1LkElctrctyPrYrFlg") = (rs_other136.Fields("txt4").Value).ToString & ""
            If ((rs_other136.Fields("txt4").Value).ToString & "") = "Y" Then
              INSERTRow_FilingStatus.Item("AmtSeventhProvisio139iii") = (rs_other136.Fields("num4").Value).ToString & ""
            End If


          End If
        End If



      End If


      ' The row is added only after every year-dependent field has been set.
      TABLE_FilingStatus.Rows.Add(INSERTRow_FilingStatus)

      ' The representative row appears only when AsseseeRepFlg is "Y", and it links to
      ' FilingStatus id 5.
      If (rs("q_rep").Value) = "1" Then
        INSERTRow_AssesseeRep = TABLE_AssesseeRep.NewRow
        INSERTRow_AssesseeRep.Item("RepName") = rs("q_rep_capa").Value
        INSERTRow_AssesseeRep.Item("RepAddress") = rs("q_rep_add1").Value
        INSERTRow_AssesseeRep.Item("RepPAN") = rs("q_rep_pan").Value

        INSERTRow_AssesseeRep.Item("FilingStatus_Id") = Val("5")
        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
          INSERTRow_AssesseeRep.Item("RepCapacity") = "O"
          '"O" for Other
        End If


        TABLE_AssesseeRep.Rows.Add(INSERTRow_AssesseeRep)
      End If
    End If
    rs.Close()
    rs = Nothing
  End Sub

    ''' <summary>
    ''' Adds one PartB_TTI row (id 8) under the root row (id 1). Child rows link through fixed ids:
    ''' 9 for ComputationOfTaxLiability, 11 for TaxPaid and 12 for Refund. If zalverix_1 has no row for
    ''' the client, only the PartB_TTI row is added.
    ''' </summary>
    Public Sub PartB_TTI_Details(ByRef das As DataSet)
        Dim dt As New DataTable
        dt = das.Tables("PartB_TTI")
        Dim drow As DataRow
        Dim dt_ComputationOfTaxLiability As New DataTable
        dt_ComputationOfTaxLiability = das.Tables("ComputationOfTaxLiability")
        Dim drow_ComputationOfTaxLiability As DataRow
        Dim dt_TaxPayableOnTI As New DataTable
        dt_TaxPayableOnTI = das.Tables("TaxPayableOnTI")
        Dim drow_TaxPayableOnTI As DataRow
        Dim dt_TaxPayableOnDeemedTI As New DataTable
        dt_TaxPayableOnDeemedTI = das.Tables("TaxPayableOnDeemedTI")
        Dim drow_TaxPayableOnDeemedTI As DataRow
        Dim dt_TaxRelief As New DataTable
        dt_TaxRelief = das.Tables("TaxRelief")
        Dim drow_TaxRelief As DataRow
        Dim dt_IntrstPay As New DataTable
        dt_IntrstPay = das.Tables("IntrstPay")
        Dim drow_IntrstPay As DataRow
        Dim dt_TaxPaid As New DataTable
        dt_TaxPaid = das.Tables("TaxPaid")
        Dim drow_TaxPaid As DataRow
        Dim dt_TaxesPaid As New DataTable
        dt_TaxesPaid = das.Tables("TaxesPaid")
        Dim drow_TaxesPaid As DataRow
        Dim dt_Refund As New DataTable
        dt_Refund = das.Tables("Refund")
        Dim drow_Refund As DataRow
        Dim dt_DepositToBankAccount As New DataTable
        dt_DepositToBankAccount = das.Tables("DepositToBankAccount")
        Dim drow_DepositToBankAccount As DataRow
        Dim rs_zalverix_1 As New ADODB.Recordset
        rs_zalverix_1.CursorLocation = CursorLocationEnum.adUseClient
        Dim rs_ef As New ADODB.Recordset
        rs_ef.CursorLocation = CursorLocationEnum.adUseClient

        drow = dt.NewRow
        ' The year test uses the first four characters of Glyear. If they are not numeric, Val
        ' gives 0, so every ">=" year test in these methods is false.
        If Val(Mid(Glyear, 1, 4)) >= 2012 Then
            ' Doubling apostrophes keeps the client code inside one SQL string literal. Any FA1 to
            ' FA8 row sets the flag to YES, except from 2019 when GLR_STATUS is "02".
            rs_zalverix_1.Open("Select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='FA1' or d_type='FA2' or d_type='FA3' or d_type='FA4' or d_type='FA5' or d_type='FA6' or d_type='FA7' or d_type='FA8')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs_zalverix_1.RecordCount > 0 Then
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    If GLR_STATUS <> "02" Then
                        drow("AssetOutIndiaFlag") = "YES"
                    Else
                        drow("AssetOutIndiaFlag") = "NO"
                    End If
                Else
                    drow("AssetOutIndiaFlag") = "YES"
                End If
            Else
                drow("AssetOutIndiaFlag") = "NO"
            End If
            ' The same recordset is opened again below, and ADODB raises an error on Open of a
            ' recordset that is already open.
            rs_zalverix_1.Close()
        End If

        drow("PartB_TTI_Id") = Val("8")
        drow(ITRNO & "_Id") = Val("1")
        dt.Rows.Add(drow)

        ' Only the first zalverix_1 row for the client is read.
        rs_zalverix_1.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs_zalverix_1.RecordCount > 0 Then
            rs_zalverix_1.MoveFirst()
            drow_ComputationOfTaxLiability = dt_ComputationOfTaxLiability.NewRow
            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                drow_ComputationOfTaxLiability("RebateUs88E") = Val(rs_zalverix_1.Fields("fig_88e").Value & "")
                drow_ComputationOfTaxLiability("BalTaxPayable") = Val(rs_zalverix_1.Fields("fig_after88e").Value & "")
                drow_ComputationOfTaxLiability("SurchargeOnTaxPayable") = Val(rs_zalverix_1.Fields("fig_sur").Value & "")
            End If
            drow_ComputationOfTaxLiability("EducationCess") = Val(rs_zalverix_1.Fields("fig_cess").Value & "")
            drow_ComputationOfTaxLiability("GrossTaxLiability") = Val(rs_zalverix_1.Fields("fig_totaltax").Value & "")
            If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                ' These fields are written only for 2013 and for 2019 onward, and left unset for
                ' 2014 to 2018. The 115JD credit is always 0, so TaxPayAfterCreditUs115JD equals
                ' fig_totaltax.
                If Val(Mid(Glyear, 1, 4)) < 2014 Or Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    drow_ComputationOfTaxLiability("GrossTaxPayable") = Val(rs_zalverix_1.Fields("fig_totaltax").Value & "")
                    drow_ComputationOfTaxLiability("CreditUS115JD") = 0
                    drow_ComputationOfTaxLiability("TaxPayAfterCreditUs115JD") = Val(rs_zalverix_1.Fields("fig_totaltax").Value & "")
                End If
            End If
            If Val(Mid(Glyear, 1, 4)) >= 2014 Then
                drow_ComputationOfTaxLiability("Rebate87A") = 0
                drow_ComputationOfTaxLiability("TaxPayableOnRebate") = Val(rs_zalverix_1.Fields("fig_tax3").Value & "")
                ' A GL87A row replaces the defaults set just above. Format "###0" rounds to a
                ' whole number without grouping, so 2500.6 gives "2501". Without such a row,
                ' Rebate87A stays 0 and TaxPayableOnRebate stays fig_tax3.
                rs_ef.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='GL87A'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs_ef.RecordCount > 0 Then
                    drow_ComputationOfTaxLiability("Rebate87A") = Format(Val(rs_ef.Fields("txt1").Value & ""), "###0")
                    drow_ComputationOfTaxLiability("TaxPayableOnRebate") = Format(Val(rs_ef.Fields("txt2").Value & ""), "###0")
                End If
                rs_ef.Close()
                ' fig_sur feeds both this field and TotalSurcharge, while Surcharge25ofSI is
                ' always 0.
                drow_ComputationOfTaxLiability("SurchargeOnAboveCrore") = Val(rs_zalverix_1.Fields("fig_sur").Value & "")
                If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                    drow_ComputationOfTaxLiability("Surcharge25ofSI") = 0
                    drow_ComputationOfTaxLiability("TotalSurcharge") = Val(rs_zalverix_1.Fields("fig_sur").Value & "")
                End If
            End If
            drow_ComputationOfTaxLiability("NetTaxLiability") = Val(rs_zalverix_1.Fields("fig_bal_tax").Value & "")
            drow_ComputationOfTaxLiability("AggregateTaxInterestLiability") = Val(rs_zalverix_1.Fields("fig_totaltax_intt").Value & "")
            drow_ComputationOfTaxLiability("ComputationOfTaxLiability_Id") = Val("9")
            drow_ComputationOfTaxLiability("PartB_TTI_Id") = Val("8")
            dt_ComputationOfTaxLiability.Rows.Add(drow_ComputationOfTaxLiability)

            ' Deemed-income tax is written only for 2013, and always as zeros.
            If Val(Mid(Glyear, 1, 4)) >= 2013 And Val(Mid(Glyear, 1, 4)) < 2014 Then
                drow_TaxPayableOnDeemedTI = dt_TaxPayableOnDeemedTI.NewRow
                drow_TaxPayableOnDeemedTI("TaxDeemedTISec115JC") = 0
                drow_TaxPayableOnDeemedTI("EducationCess") = 0
                drow_TaxPayableOnDeemedTI("TotalTax") = 0
                drow_TaxPayableOnDeemedTI("ComputationOfTaxLiability_Id") = Val("9")
                dt_TaxPayableOnDeemedTI.Rows.Add(drow_TaxPayableOnDeemedTI)
            End If
            drow_TaxPayableOnTI = dt_TaxPayableOnTI.NewRow
            ' fig_tax2 is added here and also reported as RebateOnAgriInc. For example, fig_nortax
            ' 50000 and fig_tax2 3000 give 53000 here and 3000 as the rebate.
            drow_TaxPayableOnTI("TaxAtNormalRatesOnAggrInc") = Val(rs_zalverix_1.Fields("fig_nortax").Value & "") + Val(rs_zalverix_1.Fields("fig_tax2").Value & "")
            drow_TaxPayableOnTI("TaxAtSpecialRates") = Val(rs_zalverix_1.Fields("fig_sptax").Value & "")
            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                drow_TaxPayableOnTI("TaxOnAggregateInc") = Val(rs_zalverix_1.Fields("fig_tax1").Value & "")
            End If
            drow_TaxPayableOnTI("RebateOnAgriInc") = Val(rs_zalverix_1.Fields("fig_tax2").Value & "")
            drow_TaxPayableOnTI("TaxPayableOnTotInc") = Val(rs_zalverix_1.Fields("fig_tax3").Value & "")
            drow_TaxPayableOnTI("ComputationOfTaxLiability_Id") = Val("9")
            dt_TaxPayableOnTI.Rows.Add(drow_TaxPayableOnTI)

            drow_TaxRelief = dt_TaxRelief.NewRow
            drow_TaxRelief("Section89") = Val(rs_zalverix_1.Fields("fig_89").Value & "")
            drow_TaxRelief("Section90") = Val(rs_zalverix_1.Fields("fig_90").Value & "")
            drow_TaxRelief("Section91") = Val("0")
            drow_TaxRelief("TotTaxRelief") = Val(rs_zalverix_1.Fields("fig_tot_relief").Value & "")
            drow_TaxRelief("ComputationOfTaxLiability_Id") = Val("9")
            dt_TaxRelief.Rows.Add(drow_TaxRelief)

            drow_IntrstPay = dt_IntrstPay.NewRow
            drow_IntrstPay("IntrstPayUs234A") = Val(rs_zalverix_1.Fields("fig_234a").Value & "")
            drow_IntrstPay("IntrstPayUs234B") = Val(rs_zalverix_1.Fields("fig_234b").Value & "")
            drow_IntrstPay("IntrstPayUs234C") = Val(rs_zalverix_1.Fields("fig_234c").Value & "")
            If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                Dim rs_feya As New Recordset
                rs_feya.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' Without an L_FEE row the fee field stays unset. TotalIntrstPay comes from
                ' fig_234intt and is not summed from the fields above.
                rs_feya.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_FEE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs_feya.RecordCount > 0 Then
                    drow_IntrstPay("LateFilingFee234F") = Val(rs_feya.Fields("txt1").Value & "")
                End If
                rs_feya.Close()
                rs_feya = Nothing
            End If
            drow_IntrstPay("TotalIntrstPay") = Val(rs_zalverix_1.Fields("fig_234intt").Value & "")
            drow_IntrstPay("ComputationOfTaxLiability_Id") = Val("9")
            dt_IntrstPay.Rows.Add(drow_IntrstPay)

            drow_TaxPaid = dt_TaxPaid.NewRow
            drow_TaxPaid("BalTaxPayable") = Val(rs_zalverix_1.Fields("fig_TAXPAYABLE").Value & "")

            drow_TaxPaid("TaxPaid_Id") = Val("11")
            drow_TaxPaid("PartB_TTI_Id") = Val("8")
            dt_TaxPaid.Rows.Add(drow_TaxPaid)

            drow_TaxesPaid = dt_TaxesPaid.NewRow
            drow_TaxesPaid("AdvanceTax") = Val(rs_zalverix_1.Fields("fig_adv").Value & "")
            drow_TaxesPaid("TDS") = Val(rs_zalverix_1.Fields("fig_tds").Value & "")
            drow_TaxesPaid("TCS") = Val(rs_zalverix_1.Fields("fig_tcs").Value & "")
            drow_TaxesPaid("SelfAssessmentTax") = Val(rs_zalverix_1.Fields("fig_self").Value & "")
            drow_TaxesPaid("TotalTaxesPaid") = Val(rs_zalverix_1.Fields("fig_taxpaid").Value & "")
            drow_TaxesPaid("TaxPaid_Id") = Val("11")
            dt_TaxesPaid.Rows.Add(drow_TaxesPaid)

            ' From 2011 a Refund row is always written, even when the refund is zero. Before 2011
            ' it is written only for a nonzero refund.
            If Val(rs_zalverix_1.Fields("fig_refund").Value & "") <> 0 Or Val(Mid(Glyear, 1, 4)) >= 2011 Then
                drow_Refund = dt_Refund.NewRow
                ' The stored text is passed through without Val, so an empty value stays an empty
                ' string.
                drow_Refund("RefundDue") = rs_zalverix_1.Fields("fig_refund").Value & ""
                If Val(Mid(Glyear, 1, 4)) < 2015 Then
                    drow_Refund("BankAccountNumber") = rs_zalverix_1.Fields("bank_acc_no").Value & ""
                    If Val(Mid(Glyear, 1, 4)) < 2014 Then
                        ' Only a Ch_Direct value of 2 gives "Y".
                        If Val(rs_zalverix_1.Fields("Ch_Direct").Value & "") = 2 Then
                            drow_Refund("EcsRequired") = "Y"
                        Else
                            drow_Refund("EcsRequired") = "N"
                        End If
                    End If
                End If
                drow_Refund("Refund_Id") = Val("12")
                ' The Refund row links to PartB_TTI only before 2012. From 2012 it carries only
                ' its own id.
                If Val(Mid(Glyear, 1, 4)) < 2012 Then
                    drow_Refund("PartB_TTI_Id") = Val("8")
                End If
                dt_Refund.Rows.Add(drow_Refund)
                ' Bank details are written only before 2015. The bank_micr column fills IFSCCode
                ' from 2013 and MICRCode before that.
                If Val(Mid(Glyear, 1, 4)) < 2015 Then
                    drow_DepositToBankAccount = dt_DepositToBankAccount.NewRow
                    If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                        drow_DepositToBankAccount("IFSCCode") = rs_zalverix_1.Fields("bank_micr").Value & ""
                    Else
                        drow_DepositToBankAccount("MICRCode") = rs_zalverix_1.Fields("bank_micr").Value & ""
                    End If
                    ' Only 1 maps to "SAV". Any other value, including empty, gives "CUR".
                    drow_DepositToBankAccount("BankAccountType") = IIf(Val(rs_zalverix_1.Fields("bank_acc_type").Value & "") = 1, "SAV", "CUR")
                    drow_DepositToBankAccount("Refund_Id") = Val("12")
                    dt_DepositToBankAccount.Rows.Add(drow_DepositToBankAccount)
                End If
            End If
        End If
        rs_zalverix_1.Close()
        rs_zalverix_1 = Nothing

    End Sub

    ''' <summary>
    ''' Builds one Verification row (id 13) and its Declaration row from the first ret_1 row for the
    ''' client. If there is no ret_1 row, nothing is added.
    ''' </summary>
    Public Sub Verification_Details(ByRef das As DataSet)
        Dim dt_Verification As New DataTable
        dt_Verification = das.Tables("Verification")
        Dim drow_Verification As DataRow
        Dim dt_Declaration As New DataTable
        dt_Declaration = das.Tables("Declaration")
        Dim drow_Declaration As DataRow
        Dim rs_ret1 As New ADODB.Recordset
        rs_ret1.CursorLocation = CursorLocationEnum.adUseClient

        rs_ret1.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs_ret1.RecordCount > 0 Then
            rs_ret1.MoveFirst()
            drow_Verification = dt_Verification.NewRow
            ' Place and date are written only before 2019.
            If Val(Mid(Glyear, 1, 4)) < 2019 Then
                drow_Verification("Place") = rs_ret1.Fields("ver_place").Value & ""
                drow_Verification("Date") = MdaDate(rs_ret1.Fields("ver_date").Value & "")
            End If
            drow_Verification("Verification_Id") = Val("13")
            drow_Verification(ITRNO & "_Id") = Val("1")
            If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                drow_Verification("Capacity") = rs_ret1.Fields("ver_capa").Value & ""
                ' Appending "" turns a null capacity into an empty string for the comparison.
                ' Empty, "Individual" and "Self" all map to "S". Any other text maps to "K" when
                ' GLStatus is "02" or "03", and to "R" otherwise.
                If drow_Verification("Capacity") & "" = "" Or drow_Verification("Capacity") & "" = "Individual" Or drow_Verification("Capacity") & "" = "Self" Then
                    drow_Verification("Capacity") = "S"
                ElseIf GLStatus = "02" Or GLStatus = "03" Then
                    drow_Verification("Capacity") = "K"
                Else
                    drow_Verification("Capacity") = "R"
                End If
            End If
            dt_Verification.Rows.Add(drow_Verification)
            drow_Declaration = dt_Declaration.NewRow
            drow_Declaration("AssesseeVerName") = rs_ret1.Fields("ver_name").Value & ""
            ' The father's name is cut to its first 25 characters.
            drow_Declaration("FatherName") = Microsoft.VisualBasic.Left((rs_ret1.Fields("ver_fname").Value & ""), 25)
            ' The PAN is written only from 2009 and only when it is not blank. It is also cut to
            ' 25 characters.
            If Val(Mid(Glyear, 1, 4)) >= 2009 And Trim((rs_ret1.Fields("ver_pan").Value & "")) <> "" Then
                drow_Declaration("AssesseeVerPan") = Microsoft.VisualBasic.Left((rs_ret1.Fields("ver_pan").Value & ""), 25)
            End If
            drow_Declaration("Verification_Id") = Val("13")
            dt_Declaration.Rows.Add(drow_Declaration)
        End If
        rs_ret1.Close()
        rs_ret1 = Nothing
    End Sub

    ''' <summary>
    ''' Adds a TaxReturnPreparer row only when a TRP row exists in ret_taxes, and reads only the
    ''' first such row.
    ''' </summary>
    Public Sub TRP_Details(ByRef das As DataSet)
        Dim rs_ret As Recordset
        rs_ret = New Recordset
        rs_ret.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs_ret.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'TRP'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs_ret.RecordCount > 0 Then
            Dim dt_TaxReturnPreparer As New DataTable
            dt_TaxReturnPreparer = das.Tables("TaxReturnPreparer")
            Dim drow_TaxReturnPreparer As DataRow
            drow_TaxReturnPreparer = dt_TaxReturnPreparer.NewRow

            ' The name_bank, add_bank1 and add_bank2 columns hold the preparer's identification
            ' number, name and reimbursement amount.
            drow_TaxReturnPreparer("IdentificationNoOfTRP") = rs_ret.Fields("name_bank").Value & ""
            drow_TaxReturnPreparer("NameOfTRP") = rs_ret.Fields("add_bank1").Value & ""
            drow_TaxReturnPreparer("ReImbFrmGov") = Val(rs_ret.Fields("add_bank2").Value & "")
            drow_TaxReturnPreparer(ITRNO & "_Id") = Val("1")
            dt_TaxReturnPreparer.Rows.Add(drow_TaxReturnPreparer)

        End If
        rs_ret.Close()
        rs_ret = Nothing
    End Sub

    ''' <summary>
    ''' Fills the carried-forward loss schedule for the assessee in Glcode from the single
    ''' ret_cfloss record. The fixed Id numbers (33 to 46) are the keys that tie each child row to
    ''' its parent table in the dataset, so each one must match between the rows that share it. When
    ''' no record exists, nothing is added to any table.
    ''' </summary>
    Sub ScheduleCFL_Details_2019(ByRef das As DataSet)
        ' Only the first four characters of GlYear are read as the year, for example 2019 from
        ' "2019-20". If they are not numeric, Val gives 0 and every year test below takes its
        ' "earlier year" branch.
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            ' These columns are added only from 2019. Columns.Add throws if a column of that name
            ' already exists, so the dataset must not already hold them. Being UInt64, they accept
            ' only values of zero or more.
            das.Tables("CarryFwdLossDetail").Columns.Add("HPLossCF", System.Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("BusLossOthThanSpecLossCF", System.Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("STCGLossCF", System.Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("LTCGLossCF", System.Type.GetType("System.UInt64"))
        End If
        Dim TableCfl As New DataTable
        Dim RowCfl As DataRow
        TableCfl = das.Tables("CarryFwdLossDetail")
        Dim rs1 As New ADODB.Recordset
        ' A client-side static cursor is needed so that RecordCount below gives the real row
        ' count.
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes are doubled so that the code stays inside the SQL string literal.
        rs1.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs1.RecordCount > 0 Then
            ' Only the first record is read. Any further records for the same code are ignored.
            rs1.MoveFirst()

            Dim TableScheduleCFL As New DataTable
            Dim RowScheduleCFL As DataRow
            TableScheduleCFL = das.Tables("ScheduleCFL")
            RowScheduleCFL = TableScheduleCFL.NewRow
            ' 33 is the ScheduleCFL_Id that every year and summary row below points back to.
            RowScheduleCFL("ScheduleCFL_Id") = Val("33")
            RowScheduleCFL(ITRNO & "_Id") = Val("1")
            TableScheduleCFL.Rows.Add(RowScheduleCFL)

            ' Each earlier-year block runs only when at least one of its figures is non-zero. The
            ' field suffix picks the year: _0 is the 7th earlier year, _7 the 6th, _6 the 5th, _5
            ' the 4th, _4 the 3rd, _3 the 2nd, _2 the previous year and _1 the current year.
            If Val(rs1.Fields("fig_7_0").Value) <> 0 Or Val(rs1.Fields("fig_3_0").Value) <> 0 Or Val(rs1.Fields("fig_b_0").Value) <> 0 Or Val(rs1.Fields("fig_4_0").Value) <> 0 Or Val(rs1.Fields("fig_t_0").Value) <> 0 Or Val(rs1.Fields("fig_c_0").Value) <> 0 Or Val(rs1.Fields("fig_9_0").Value) <> 0 Then
                Dim TableLossCFFromPrev7thYearFromAY As New DataTable
                Dim RowLossCFFromPrev7thYearFromAY As DataRow
                TableLossCFFromPrev7thYearFromAY = das.Tables("LossCFFromPrev7thYearFromAY")
                RowLossCFFromPrev7thYearFromAY = TableLossCFFromPrev7thYearFromAY.NewRow
                ' The year row and its CarryFwdLossDetail row share this Id. The same number is
                ' set again on the detail row further down.
                RowLossCFFromPrev7thYearFromAY("LossCFFromPrev7thYearFromAY_Id") = Val("34")
                RowLossCFFromPrev7thYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev7thYearFromAY.Rows.Add(RowLossCFFromPrev7thYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_0").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_0").Value)
                ' For this oldest year, the business loss is taken straight from fig_5_0 rather
                ' than derived.
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_5_0").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_0").Value)
                End If
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_0").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_0").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_0").Value)
                End If
                RowCfl("LossCFFromPrev7thYearFromAY_Id") = Val("34")
                TableCfl.Rows.Add(RowCfl)
            End If
            If Val(rs1.Fields("fig_7_7").Value) Or Val(rs1.Fields("fig_3_7").Value) <> 0 Or Val(rs1.Fields("fig_b_7").Value) <> 0 Or Val(rs1.Fields("fig_4_7").Value) <> 0 Or Val(rs1.Fields("fig_t_7").Value) <> 0 Or Val(rs1.Fields("fig_c_7").Value) <> 0 Or Val(rs1.Fields("fig_9_7").Value) <> 0 Then
                Dim TableLossCFFromPrev6thYearFromAY As New DataTable
                Dim RowLossCFFromPrev6thYearFromAY As DataRow
                TableLossCFFromPrev6thYearFromAY = das.Tables("LossCFFromPrev6thYearFromAY")
                RowLossCFFromPrev6thYearFromAY = TableLossCFFromPrev6thYearFromAY.NewRow
                RowLossCFFromPrev6thYearFromAY("LossCFFromPrev6thYearFromAY_Id") = Val("35")
                RowLossCFFromPrev6thYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev6thYearFromAY.Rows.Add(RowLossCFFromPrev6thYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_7").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_7").Value)
                ' The business loss other than speculation is the total business figure minus the
                ' speculative and specified parts. For example, 100000 - 20000 - 30000 gives
                ' 50000.
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_7").Value) - Val(rs1.Fields("fig_4_7").Value) - Val(rs1.Fields("fig_7_7").Value)
                ' Before 2018 the speculative loss goes into the row, and in those years the
                ' race-horse loss does too. From 2018 neither is written for this year.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_7").Value)
                End If
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_7").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_7").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_7").Value)
                End If
                RowCfl("LossCFFromPrev6thYearFromAY_Id") = Val("35")
                TableCfl.Rows.Add(RowCfl)
            End If

            If Val(rs1.Fields("fig_7_6").Value) <> 0 Or Val(rs1.Fields("fig_3_6").Value) <> 0 Or Val(rs1.Fields("fig_b_6").Value) <> 0 Or Val(rs1.Fields("fig_4_6").Value) <> 0 Or Val(rs1.Fields("fig_t_6").Value) <> 0 Or Val(rs1.Fields("fig_c_6").Value) <> 0 Or Val(rs1.Fields("fig_9_6").Value) <> 0 Then
                Dim TableLossCFFromPrev5thYearFromAY As New DataTable
                Dim RowLossCFFromPrev5thYearFromAY As DataRow
                TableLossCFFromPrev5thYearFromAY = das.Tables("LossCFFromPrev5thYearFromAY")
                RowLossCFFromPrev5thYearFromAY = TableLossCFFromPrev5thYearFromAY.NewRow
                RowLossCFFromPrev5thYearFromAY("LossCFFromPrev5thYearFromAY_Id") = Val("36")
                RowLossCFFromPrev5thYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev5thYearFromAY.Rows.Add(RowLossCFFromPrev5thYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_6").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_6").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_6").Value) - Val(rs1.Fields("fig_4_6").Value) - Val(rs1.Fields("fig_7_6").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_6").Value)
                End If
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_6").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_6").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_6").Value)
                End If
                RowCfl("LossCFFromPrev5thYearFromAY_Id") = Val("36")
                TableCfl.Rows.Add(RowCfl)

            End If

            If Val(rs1.Fields("fig_7_5").Value) <> 0 Or Val(rs1.Fields("fig_3_5").Value) <> 0 Or Val(rs1.Fields("fig_b_5").Value) <> 0 Or Val(rs1.Fields("fig_4_5").Value) <> 0 Or Val(rs1.Fields("fig_t_5").Value) <> 0 Or Val(rs1.Fields("fig_c_5").Value) <> 0 Or Val(rs1.Fields("fig_9_5").Value) <> 0 Then
                Dim TableLossCFFromPrev4thYearFromAY As New DataTable
                Dim RowLossCFFromPrev4thYearFromAY As DataRow
                TableLossCFFromPrev4thYearFromAY = das.Tables("LossCFFromPrev4thYearFromAY")
                RowLossCFFromPrev4thYearFromAY = TableLossCFFromPrev4thYearFromAY.NewRow
                RowLossCFFromPrev4thYearFromAY("LossCFFromPrev4thYearFromAY_Id") = Val("37")
                RowLossCFFromPrev4thYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev4thYearFromAY.Rows.Add(RowLossCFFromPrev4thYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_5").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_5").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_5").Value) - Val(rs1.Fields("fig_4_5").Value) - Val(rs1.Fields("fig_7_5").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_5").Value)
                End If
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_5").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_5").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_5").Value)
                End If
                RowCfl("LossCFFromPrev4thYearFromAY_Id") = Val("37")
                TableCfl.Rows.Add(RowCfl)

            End If

            If Val(rs1.Fields("fig_7_4").Value) <> 0 Or Val(rs1.Fields("fig_3_4").Value) <> 0 Or Val(rs1.Fields("fig_b_4").Value) <> 0 Or Val(rs1.Fields("fig_4_4").Value) <> 0 Or Val(rs1.Fields("fig_t_4").Value) <> 0 Or Val(rs1.Fields("fig_c_4").Value) <> 0 Or Val(rs1.Fields("fig_9_4").Value) <> 0 Then
                Dim TableLossCFFromPrev3rdYearFromAY As New DataTable
                Dim RowLossCFFromPrev3rdYearFromAY As DataRow
                TableLossCFFromPrev3rdYearFromAY = das.Tables("LossCFFromPrev3rdYearFromAY")
                RowLossCFFromPrev3rdYearFromAY = TableLossCFFromPrev3rdYearFromAY.NewRow
                RowLossCFFromPrev3rdYearFromAY("LossCFFromPrev3rdYearFromAY_Id") = Val("38")
                RowLossCFFromPrev3rdYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev3rdYearFromAY.Rows.Add(RowLossCFFromPrev3rdYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_4").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_4").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_4").Value) - Val(rs1.Fields("fig_4_4").Value) - Val(rs1.Fields("fig_7_4").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_4").Value)
                Else
                    ' From 2018 the speculative loss is kept as a ready XML element instead of a
                    ' column. For example, 5000 gives "<LossFrmSpecBusCF>5000</LossFrmSpecBusCF>".
                    ' Loss4 is set only when this block runs, so otherwise it keeps whatever value
                    ' it held before.
                    Loss4 = "<LossFrmSpecBusCF>" & Val(rs1.Fields("fig_4_4").Value) & "</LossFrmSpecBusCF>"
                End If
                ' The specified business loss is written only for the 3rd, 2nd, previous and
                ' current years, and only from 2014.
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    RowCfl("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_4").Value)
                End If
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_4").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_4").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_4").Value)
                End If
                RowCfl("LossCFFromPrev3rdYearFromAY_Id") = Val("38")
                TableCfl.Rows.Add(RowCfl)
            End If

            If Val(rs1.Fields("fig_7_3").Value) <> 0 Or Val(rs1.Fields("fig_3_3").Value) <> 0 Or Val(rs1.Fields("fig_b_3").Value) <> 0 Or Val(rs1.Fields("fig_4_3").Value) <> 0 Or Val(rs1.Fields("fig_t_3").Value) <> 0 Or Val(rs1.Fields("fig_c_3").Value) <> 0 Or Val(rs1.Fields("fig_9_3").Value) <> 0 Then
                Dim TableLossCFFromPrev2ndYearFromAY As New DataTable
                Dim RowLossCFFromPrev2ndYearFromAY As DataRow
                TableLossCFFromPrev2ndYearFromAY = das.Tables("LossCFFromPrev2ndYearFromAY")
                RowLossCFFromPrev2ndYearFromAY = TableLossCFFromPrev2ndYearFromAY.NewRow
                RowLossCFFromPrev2ndYearFromAY("LossCFFromPrev2ndYearFromAY_Id") = Val("39")
                RowLossCFFromPrev2ndYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev2ndYearFromAY.Rows.Add(RowLossCFFromPrev2ndYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_3").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_3").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_3").Value) - Val(rs1.Fields("fig_4_3").Value) - Val(rs1.Fields("fig_7_3").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_3").Value)
                Else
                    ' This works like Loss4, but for the 2nd earlier year. Loss3 is left unchanged
                    ' when this year has no figures.
                    Loss3 = "<LossFrmSpecBusCF>" & Val(rs1.Fields("fig_4_3").Value) & "</LossFrmSpecBusCF>"
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    RowCfl("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_3").Value)
                End If

                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_3").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_3").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_3").Value)
                End If
                RowCfl("LossCFFromPrev2ndYearFromAY_Id") = Val("39")
                TableCfl.Rows.Add(RowCfl)
            End If

            If Val(rs1.Fields("fig_7_2").Value) <> 0 Or Val(rs1.Fields("fig_3_2").Value) <> 0 Or Val(rs1.Fields("fig_b_2").Value) <> 0 Or Val(rs1.Fields("fig_4_2").Value) <> 0 Or Val(rs1.Fields("fig_t_2").Value) <> 0 Or Val(rs1.Fields("fig_c_2").Value) <> 0 Or Val(rs1.Fields("fig_9_2").Value) <> 0 Then
                Dim TableLossCFFromPrevYrToAY As New DataTable
                Dim RowLossCFFromPrevYrToAY As DataRow
                TableLossCFFromPrevYrToAY = das.Tables("LossCFFromPrevYrToAY")
                RowLossCFFromPrevYrToAY = TableLossCFFromPrevYrToAY.NewRow
                RowLossCFFromPrevYrToAY("LossCFFromPrevYrToAY_Id") = Val("40")
                RowLossCFFromPrevYrToAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrevYrToAY.Rows.Add(RowLossCFFromPrevYrToAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_2").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_2").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_2").Value) - Val(rs1.Fields("fig_4_2").Value) - Val(rs1.Fields("fig_7_2").Value)

                If Val(Mid(GlYear, 1, 4)) < 2018 Then

                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_2").Value)
                Else
                    ' This works like Loss4, but for the previous year. Loss2 is left unchanged
                    ' when this year has no figures.
                    Loss2 = "<LossFrmSpecBusCF>" & Val(rs1.Fields("fig_4_2").Value) & "</LossFrmSpecBusCF>"
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    RowCfl("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_2").Value)
                End If

                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_2").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_2").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then

                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_2").Value)
                End If
                RowCfl("LossCFFromPrevYrToAY_Id") = Val("40")
                TableCfl.Rows.Add(RowCfl)
            End If

            If Val(rs1.Fields("fig_7_1").Value) <> 0 Or Val(rs1.Fields("fig_3_1").Value) <> 0 Or Val(rs1.Fields("fig_b_1").Value) <> 0 Or Val(rs1.Fields("fig_4_1").Value) <> 0 Or Val(rs1.Fields("fig_t_1").Value) <> 0 Or Val(rs1.Fields("fig_c_1").Value) <> 0 Or Val(rs1.Fields("fig_9_1").Value) <> 0 Then
                Dim TableLossCFCurrentAssmntYear As New DataTable
                Dim RowLossCFCurrentAssmntYear As DataRow
                TableLossCFCurrentAssmntYear = das.Tables("LossCFCurrentAssmntYear")
                RowLossCFCurrentAssmntYear = TableLossCFCurrentAssmntYear.NewRow
                RowLossCFCurrentAssmntYear("LossCFCurrentAssmntYear_Id") = Val("41")
                RowLossCFCurrentAssmntYear("ScheduleCFL_Id") = Val("33")
                TableLossCFCurrentAssmntYear.Rows.Add(RowLossCFCurrentAssmntYear)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_1").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_1").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_1").Value) - Val(rs1.Fields("fig_4_1").Value) - Val(rs1.Fields("fig_7_1").Value)
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_1").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_1").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_1").Value)
                Else
                    ' This works like Loss4, but for the current year. Loss1 is left unchanged
                    ' when this year has no figures.
                    Loss1 = "<LossFrmSpecBusCF>" & Val(rs1.Fields("fig_4_1").Value) & "</LossFrmSpecBusCF>"
                End If

                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    RowCfl("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_1").Value)
                End If

                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_1").Value)
                End If
                RowCfl("LossCFCurrentAssmntYear_Id") = Val("41")
                TableCfl.Rows.Add(RowCfl)
            End If

            ' The four summary blocks that follow always add their rows when a record exists, even
            ' if every figure is zero. Each LossSummaryDetail row links to its parent by the Id
            ' set on it: 43 for totals, 45 for set-offs, 42 for the current year and 46 for the
            ' amount carried forward.
            Dim TableTotalOfBFLossesEarlierYrs As New DataTable
            Dim RowTotalOfBFLossesEarlierYrs As DataRow
            TableTotalOfBFLossesEarlierYrs = das.Tables("TotalOfBFLossesEarlierYrs")
            Dim TableLossDetail As New DataTable
            Dim RowLossDetail As DataRow
            TableLossDetail = das.Tables("LossSummaryDetail")
            RowTotalOfBFLossesEarlierYrs = TableTotalOfBFLossesEarlierYrs.NewRow
            RowTotalOfBFLossesEarlierYrs("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            RowTotalOfBFLossesEarlierYrs("ScheduleCFL_Id") = Val("33")
            TableTotalOfBFLossesEarlierYrs.Rows.Add(RowTotalOfBFLossesEarlierYrs)

            RowLossDetail = TableLossDetail.NewRow()

            ' From 2020 the house-property loss is left out of the total row. STCG and LTCG are
            ' left out as well.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_tot").Value)
            End If

            RowLossDetail("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_tot").Value) - Val(rs1.Fields("fig_4_tot").Value) - Val(rs1.Fields("fig_7_tot").Value)
            ' Unlike the year rows, the summary rows always carry the speculative loss as a
            ' column, whatever the year.
            RowLossDetail("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_tot").Value)

            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_tot").Value)
            End If
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_tot").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_tot").Value)
            End If
            RowLossDetail("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_tot").Value)
            RowLossDetail("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            TableLossDetail.Rows.Add(RowLossDetail)

            Dim TableAdjTotBFLossInBFLA As New DataTable
            Dim RowAdjTotBFLossInBFLA As DataRow
            TableAdjTotBFLossInBFLA = das.Tables("AdjTotBFLossInBFLA")
            RowAdjTotBFLossInBFLA = TableAdjTotBFLossInBFLA.NewRow
            RowAdjTotBFLossInBFLA("AdjTotBFLossInBFLA_Id") = Val("45")
            RowAdjTotBFLossInBFLA("ScheduleCFL_Id") = Val("33")
            TableAdjTotBFLossInBFLA.Rows.Add(RowAdjTotBFLossInBFLA)

            RowLossDetail = TableLossDetail.NewRow()
            ' From 2020 the house-property, STCG and LTCG set-offs are not filled.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_SET").Value)
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_SET").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_SET").Value)
            End If

            ' This is the same subtraction as in the year rows, applied to the set-off figures.
            RowLossDetail("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_SET").Value) - Val(rs1.Fields("fig_4_SET").Value) - Val(rs1.Fields("fig_7_SET").Value)
            RowLossDetail("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_SET").Value)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_set").Value)
            End If

            RowLossDetail("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_set").Value)
            RowLossDetail("AdjTotBFLossInBFLA_Id") = Val("45")
            TableLossDetail.Rows.Add(RowLossDetail)

            Dim TableCurrentAYloss As New DataTable
            Dim RowCurrentAYloss As DataRow
            TableCurrentAYloss = das.Tables("CurrentAYloss")
            RowCurrentAYloss = TableCurrentAYloss.NewRow
            RowCurrentAYloss("CurrentAYloss_Id") = Val("42")
            RowCurrentAYloss("ScheduleCFL_Id") = Val("33")
            TableCurrentAYloss.Rows.Add(RowCurrentAYloss)

            RowLossDetail = TableLossDetail.NewRow()
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_8").Value)
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_8").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_8").Value)
            End If

            RowLossDetail("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_8").Value) - Val(rs1.Fields("fig_4_8").Value) - Val(rs1.Fields("fig_7_8").Value)

            RowLossDetail("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_8").Value)
            ' From 2012 the specified business loss first comes from fig_sp35_8. From 2014 the
            ' next test overwrites it with fig_7_8, so fig_sp35_8 is the one kept only for 2012
            ' and 2013. This relies on the 2012 test running before the 2014 test.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_sp35_8").Value)
            End If
            ' This overrides the value written just above for years from 2014. It matches fig_7_8,
            ' which is the figure subtracted in the business loss.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_8").Value)
            End If
            RowLossDetail("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_8").Value)
            RowLossDetail("CurrentAYloss_Id") = Val("42")
            TableLossDetail.Rows.Add(RowLossDetail)

            Dim TableTotalLossCFSummary As New DataTable
            Dim RowTotalLossCFSummary As DataRow
            TableTotalLossCFSummary = das.Tables("TotalLossCFSummary")
            RowTotalLossCFSummary = TableTotalLossCFSummary.NewRow
            RowTotalLossCFSummary("TotalLossCFSummary_Id") = Val("46")
            RowTotalLossCFSummary("ScheduleCFL_Id") = Val("33")
            TableTotalLossCFSummary.Rows.Add(RowTotalLossCFSummary)

            RowLossDetail = TableLossDetail.NewRow()
            ' From 2020 the house-property, STCG and LTCG amounts carried forward are not filled.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_cf").Value)
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_cf").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_cf").Value)
            End If

            RowLossDetail("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_cf").Value) - Val(rs1.Fields("fig_4_cf").Value) - Val(rs1.Fields("fig_7_cf").Value)

            RowLossDetail("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_cf").Value)
            ' The same rule applies as for the current-year row: fig_sp35_cf is kept for 2012 and
            ' 2013, and from 2014 fig_7_cf replaces it.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_sp35_cf").Value)
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_cf").Value)
            End If

            RowLossDetail("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_cf").Value)
            RowLossDetail("TotalLossCFSummary_Id") = Val("46")

            TableLossDetail.Rows.Add(RowLossDetail)
        End If
        ' The recordset is closed whether or not a record was found.
        rs1.Close()
        rs1 = Nothing
    End Sub

    ''' <summary>
    ''' Reads SCHUD records that have a nonzero amt_recd or fig_tot1. It writes one total row to
    ''' ZALVERIXScheduleUD and one ScheduleUD row per listed assessment year.
    ''' </summary>
    Sub ScheduleUD(ByRef Das As DataSet)
        Dim dttZALVERIXScheduleUD As New DataTable
        dttZALVERIXScheduleUD = Das.Tables(ITRNO & "ScheduleUD")
        Dim drZALVERIXScheduleUD As DataRow
        Dim dblAmt As Double

        Dim db_rst As New Recordset
        db_rst.CursorLocation = CursorLocationEnum.adUseClient

        Dim dttScheduleUD As New DataTable
        dttScheduleUD = Das.Tables("ScheduleUD")
        Dim dtrScheduleUD As DataRow
        Dim Totbalcfny, totdepritamt, totcuryrdepritsetoffinc As Double
        Totbalcfny = 0
        totdepritamt = 0
        totcuryrdepritsetoffinc = 0
        dblAmt = 0
        db_rst.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'SCHUD' and (amt_recd <> '0' or fig_tot1 <> '0')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If db_rst.RecordCount > 0 Then
            db_rst.MoveFirst()
            Do While Not db_rst.EOF
                ' This total includes the current-year record as well as earlier years.
                Totbalcfny += Val(db_rst.Fields("last_amt").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    totdepritamt += Val(db_rst.Fields("amt_recd").Value & "")
                    totcuryrdepritsetoffinc += Val(db_rst.Fields("rate_intt").Value & "")
                    ' name_bank holds the assessment year. The record matching GlYear supplies
                    ' curbalcfny; if several match, the last one wins, and if none match it stays
                    ' 0.
                    If (db_rst.Fields("name_bank").Value & "") = GlYear Then
                        dblAmt = Val(db_rst.Fields("last_amt").Value & "")
                    End If
                End If
                db_rst.MoveNext()
            Loop
            drZALVERIXScheduleUD = dttZALVERIXScheduleUD.NewRow()
            drZALVERIXScheduleUD(ITRNO & "_Id") = Val("1")
            drZALVERIXScheduleUD(ITRNO & "ScheduleUD_Id") = Val("1")
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drZALVERIXScheduleUD("currassyr") = GlYear
                drZALVERIXScheduleUD("curbalcfny") = dblAmt
                drZALVERIXScheduleUD("curallowbalcfny") = 0
                drZALVERIXScheduleUD("totbfudepritamt") = totdepritamt
                drZALVERIXScheduleUD("totcuryrdepritsetoffinc") = totcuryrdepritsetoffinc
                ' "###0" rounds to a whole number with no grouping, so 1234.6 becomes "1235".
                drZALVERIXScheduleUD("totdepritbalcfny") = Format(Val(Totbalcfny), "###0")
            Else
                drZALVERIXScheduleUD("TotalBalCFNY") = Format(Val(Totbalcfny), "###0")
            End If
            dttZALVERIXScheduleUD.Rows.Add(drZALVERIXScheduleUD)

            db_rst.MoveFirst()
            Do While Not db_rst.EOF
                ' From 2014 the current-year record is reported through the cur fields above, so
                ' it is skipped here. Earlier years list every record.
                If (db_rst.Fields("name_bank").Value & "") = GlYear And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Else
                    dtrScheduleUD = dttScheduleUD.NewRow()
                    dtrScheduleUD("AssYr") = db_rst.Fields("name_bank").Value & ""
                    dtrScheduleUD("AmtBFUD") = Val(db_rst.Fields("amt_recd").Value & "")
                    ' The current-year depreciation column is filled only before 2013.
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        dtrScheduleUD("AmtDepCurYr") = Val(db_rst.Fields("fig_tot1").Value & "")
                    End If
                    dtrScheduleUD("AmtDeprSOCY") = Val(db_rst.Fields("Rate_intt").Value & "")
                    dtrScheduleUD("BalCFNY") = Val(db_rst.Fields("Last_amt").Value & "")
                    dtrScheduleUD(ITRNO & "ScheduleUD_Id") = Val("1")
                    dttScheduleUD.Rows.Add(dtrScheduleUD)
                End If
                db_rst.MoveNext()
            Loop
        End If
        db_rst.Close()
        db_rst = Nothing
    End Sub

    Public Sub Schedule80G_Details(ByRef das As DataSet)

        ' Each category numbers its donees from its own base (948, 1950, 2951, 3952), so
        ' DoneewithPAN_Id stays unique across all four categories. The bases are about a thousand
        ' apart, so a category with more donees than that would reach the next category's ids.
        Dim DoneeSrno As Double = 948
        Dim DoneeSrnoOtherMode As Double = 1950
        Dim DoneeSrnoOtherModeNew As Double = 2951
        Dim DoneeSrnoOtherModeNew1 As Double = 3952

        Dim dt80G As New DataTable
        dt80G = das.Tables("Schedule80G")
        Dim dr80G As DataRow
        Dim Don100Percent As New DataTable
        Don100Percent = das.Tables("Don100Percent")
        Dim Don100PercentRow As DataRow
        Dim Don50PercentNoApprReqd As New DataTable
        Don50PercentNoApprReqd = das.Tables("Don50PercentNoApprReqd")
        Dim Don50PercentNoApprReqdRow As DataRow
        Dim Don100PercentApprReqd As New DataTable
        Don100PercentApprReqd = das.Tables("Don100PercentApprReqd")
        Dim Don100PercentApprReqdRow As DataRow
        Dim Don50PercentApprReqd As New DataTable
        Don50PercentApprReqd = das.Tables("Don50PercentApprReqd")
        Dim Don50PercentApprReqdRow As DataRow
        Dim DoneeWithPan As New DataTable
        DoneeWithPan = das.Tables("DoneeWithPan")
        Dim DoneeWithPanRow As DataRow
        Dim AddressDetail As New DataTable
        AddressDetail = das.Tables("AddressDetail")
        Dim AddressDetailRow As DataRow
        Dim Totdedoth As Double
        Dim TotEligible80G As Double
        Dim funcval As Double
        Dim flagval As Double

        Totdedoth = 0
        TotEligible80G = 0
        flagval = 0
        funcval = 0

        Dim SafeCode As String = Replace(Trim(Glcode), "'", "''")

        Dim recset1 As New ADODB.Recordset
        Dim recset2 As New ADODB.Recordset
        recset1.CursorLocation = CursorLocationEnum.adUseClient
        recset2.CursorLocation = CursorLocationEnum.adUseClient
        ' The fig_1 filter compares text, so values such as '0.00' or blank still come back. Their
        ' amounts are zero in the totals and are dropped again before any donee row is built.
        recset1.Open("select * from ret_dep1 where code = '" & SafeCode & "' and (d_type='80GA' OR d_type='80GB' OR d_type='80GC' OR d_type='80GD') and fig_1 <>'0'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' All schedule and category rows depend on this block. If the client has no nonzero 80G
        ' rows, no table gets a row and recset2 is never opened.
        If recset1.RecordCount > 0 Then
            recset1.MoveFirst()
            Do While Not recset1.EOF
                ' Appending "" turns a DBNull field into an empty string, so Val returns 0 instead
                ' of failing on a null.
                Totdedoth = Totdedoth + Val(recset1("fig_1").Value & "")
                TotEligible80G = TotEligible80G + Val(recset1("fig_2").Value & "")
                ' A Fig_3 of zero, or a blank or non-numeric Fig_3 (Val gives 0), counts as other
                ' mode in funcval; anything else counts as cash in flagval. For example, 500 with
                ' Fig_3 0 and 2000 with Fig_3 1 give other mode 500, cash 2000 and total 2500.
                If Val(recset1("Fig_3").Value & "") = 0 Then
                    funcval = funcval + Val(recset1("fig_1").Value & "")
                Else
                    flagval = flagval + Val(recset1("fig_1").Value & "")
                End If
                recset1.MoveNext()
            Loop
            dr80G = dt80G.NewRow
            dr80G("TotalEligibleDonationsUs80G") = Val(TotEligible80G)
            ' The year is read from the first four characters of Glyear. From 2019 on, cash and
            ' other-mode totals are filled in; for earlier years those columns are left unset. A
            ' non-numeric prefix reads as 0 and also gets no split.
            If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                dr80G("TotalDonationsUs80GCash") = Val(flagval)
                dr80G("TotalDonationsUs80GOtherMode") = Val(funcval)
            End If
            dr80G("TotalDonationsUs80G") = Val(Totdedoth)
            ' The fixed id 946 is the parent key. Each category row below points back to it
            ' through its Schedule80G_Id.
            dr80G("Schedule80G_Id") = Val("946")
            ' The column name is built from ITRNO, so it must match a column that exists in the
            ' Schedule80G table.
            dr80G(ITRNO & "_Id") = Val("1")
            dt80G.Rows.Add(dr80G)
            ' recset2 is reused for each category in turn. It must be closed before each reopen,
            ' because an open ADO recordset cannot be opened again.
            recset2.Open("select * from ret_dep1 where code = '" & SafeCode & "' and (d_type='80GA') and fig_1 <> '0'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If recset2.RecordCount > 0 Then
                ' The totals still hold the all-category sums written to dr80G, so they must be
                ' reset before this category is summed.
                Totdedoth = 0
                TotEligible80G = 0
                funcval = 0
                flagval = 0
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    Totdedoth = Totdedoth + Val(recset2("fig_1").Value & "")
                    TotEligible80G = TotEligible80G + Val(recset2("fig_2").Value & "")
                    If Val(recset2("Fig_3").Value & "") = 0 Then
                        funcval = funcval + Val(recset2("fig_1").Value & "")
                    Else
                        flagval = flagval + Val(recset2("fig_1").Value & "")
                    End If

                    recset2.MoveNext()
                Loop
                Don100PercentRow = Don100Percent.NewRow
                Don100PercentRow("TotEligibleDon100Percent") = Val(TotEligible80G)
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    Don100PercentRow("TotDon100PercentCash") = Val(flagval)
                    Don100PercentRow("TotDon100PercentOtherMode") = Val(funcval)
                End If
                Don100PercentRow("TotDon100Percent") = Val(Totdedoth)
                ' Categories use fixed ids 947 to 950, one per category table. The donee rows of
                ' each category carry the same id to link back to it.
                Don100PercentRow("Don100Percent_Id") = Val("947")
                Don100PercentRow("Schedule80G_Id") = Val("946")
                Don100Percent.Rows.Add(Don100PercentRow)
                ' The second pass rewinds the recordset, which the static client-side cursor
                ' allows. Totals are computed first so the category row exists before its donees
                ' are added.
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    ' This skips rows whose amount reads as zero after Val but got past the text
                    ' filter, such as '0.00' or an empty fig_1. No donee id is used up for them.
                    If Val((recset2("fig_1").Value & "")) = 0 Then
                    Else
                        DoneeWithPanRow = DoneeWithPan.NewRow
                        DoneeWithPanRow("DoneeWithPanName") = Trim((recset2("name").Value & ""))
                        DoneeWithPanRow("DoneePAN") = Trim((recset2("fig_12").Value & ""))
                        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            ' Each donee's amount goes wholly to cash or wholly to other mode by
                            ' the same Fig_3 rule as the totals. The two columns always add up to
                            ' DonationAmt.
                            If Val((recset2("fig_3").Value & "")) = 0 Then
                                DoneeWithPanRow("DonationAmtCash") = 0
                                DoneeWithPanRow("DonationAmtOtherMode") = Val((recset2("fig_1").Value & ""))
                            Else
                                DoneeWithPanRow("DonationAmtOtherMode") = 0
                                DoneeWithPanRow("DonationAmtCash") = Val((recset2("fig_1").Value & ""))
                            End If
                        End If
                        DoneeWithPanRow("DonationAmt") = Val(recset2("fig_1").Value & "")
                        DoneeWithPanRow("EligibleDonationAmt") = Val(recset2("fig_2").Value & "")
                        DoneeWithPanRow("DoneewithPAN_Id") = Val(DoneeSrno)
                        DoneeWithPanRow("Don100Percent_Id") = Val("947")
                        DoneeWithPan.Rows.Add(DoneeWithPanRow)
                        AddressDetailRow = AddressDetail.NewRow
                        AddressDetailRow("AddrDetail") = recset2("add").Value & ""
                        AddressDetailRow("CityOrTownOrDistrict") = recset2("city").Value & ""
                        AddressDetailRow("StateCode") = GetStateCode(recset2("state").Value & "")
                        ' Val reads the leading digits and ignores spaces, so "400 001" gives
                        ' 400001, but "400-001" gives 400.
                        AddressDetailRow("PinCode") = Val(recset2("pin").Value & "" & "")
                        ' The address row shares the donee row's DoneewithPAN_Id. That is the only
                        ' link between them, so the counter must not advance until both rows are
                        ' added.
                        AddressDetailRow("DoneewithPAN_Id") = Val(DoneeSrno)
                        AddressDetail.Rows.Add(AddressDetailRow)
                        ' The counter advances only for rows actually written, so ids within a
                        ' category are consecutive with no gaps.
                        DoneeSrno = DoneeSrno + 1
                    End If
                    recset2.MoveNext()
                Loop
            End If
            ' This closes the 80GA set whether or not it had rows, so the next Open starts from a
            ' closed recordset.
            recset2.Close()
            recset2.Open("select * from ret_dep1 where code = '" & SafeCode & "' and (d_type='80GB') and fig_1 <> '0'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If recset2.RecordCount > 0 Then
                Totdedoth = 0
                TotEligible80G = 0
                funcval = 0
                flagval = 0
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    Totdedoth = Totdedoth + Val(recset2("fig_1").Value & "")
                    TotEligible80G = TotEligible80G + Val(recset2("fig_2").Value & "")
                    If Val(recset2("Fig_3").Value & "") = 0 Then
                        funcval = funcval + Val(recset2("fig_1").Value & "")
                    Else
                        flagval = flagval + Val(recset2("fig_1").Value & "")
                    End If
                    recset2.MoveNext()
                Loop
                Don50PercentNoApprReqdRow = Don50PercentNoApprReqd.NewRow
                Don50PercentNoApprReqdRow("TotEligibleDon50Percent") = Val(TotEligible80G)
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    Don50PercentNoApprReqdRow("TotDon50PercentNoApprReqdCash") = Val(flagval)
                    Don50PercentNoApprReqdRow("TotDon50PercentNoApprReqdOtherMode") = Val(funcval)
                End If
                Don50PercentNoApprReqdRow("TotDon50PercentNoApprReqd") = Val(Totdedoth)
                Don50PercentNoApprReqdRow("Don50PercentNoApprReqd_Id") = Val("948")
                Don50PercentNoApprReqdRow("Schedule80G_Id") = Val("946")
                Don50PercentNoApprReqd.Rows.Add(Don50PercentNoApprReqdRow)
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    If Val((recset2("fig_1").Value & "")) = 0 Then
                    Else
                        DoneeWithPanRow = DoneeWithPan.NewRow
                        DoneeWithPanRow("DoneeWithPanName") = Trim((recset2("name").Value & ""))
                        DoneeWithPanRow("DoneePAN") = Trim((recset2("fig_12").Value & ""))
                        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            If Val((recset2("fig_3").Value & "")) = 0 Then
                                DoneeWithPanRow("DonationAmtCash") = 0
                                DoneeWithPanRow("DonationAmtOtherMode") = Val((recset2("fig_1").Value & ""))
                            Else
                                DoneeWithPanRow("DonationAmtOtherMode") = 0
                                DoneeWithPanRow("DonationAmtCash") = Val((recset2("fig_1").Value & ""))
                            End If
                        End If
                        DoneeWithPanRow("DonationAmt") = Val(recset2("fig_1").Value & "")
                        DoneeWithPanRow("EligibleDonationAmt") = Val(recset2("fig_2").Value & "")
                        ' This category draws its donee ids from the second base, not the first.
                        DoneeWithPanRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherMode)
                        DoneeWithPanRow("Don50PercentNoApprReqd_Id") = Val("948")
                        DoneeWithPan.Rows.Add(DoneeWithPanRow)
                        AddressDetailRow = AddressDetail.NewRow
                        AddressDetailRow("AddrDetail") = recset2("add").Value & ""
                        AddressDetailRow("CityOrTownOrDistrict") = recset2("city").Value & ""
                        AddressDetailRow("StateCode") = GetStateCode(recset2("state").Value & "")
                        AddressDetailRow("PinCode") = Val(recset2("pin").Value & "" & "")
                        AddressDetailRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherMode)
                        AddressDetail.Rows.Add(AddressDetailRow)
                        DoneeSrnoOtherMode = DoneeSrnoOtherMode + 1
                    End If
                    recset2.MoveNext()
                Loop
            End If
            recset2.Close()
            recset2.Open("select * from ret_dep1 where code = '" & SafeCode & "' and (d_type='80GC') and fig_1 <> '0'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If recset2.RecordCount > 0 Then
                Totdedoth = 0
                TotEligible80G = 0
                funcval = 0
                flagval = 0
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    Totdedoth = Totdedoth + Val(recset2("fig_1").Value & "")
                    TotEligible80G = TotEligible80G + Val(recset2("fig_2").Value & "")
                    If Val(recset2("Fig_3").Value & "") = 0 Then
                        funcval = funcval + Val(recset2("fig_1").Value & "")
                    Else
                        flagval = flagval + Val(recset2("fig_1").Value & "")
                    End If
                    recset2.MoveNext()
                Loop
                Don100PercentApprReqdRow = Don100PercentApprReqd.NewRow
                Don100PercentApprReqdRow("TotEligibleDon100PercentApprReqd") = Val(TotEligible80G)
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    Don100PercentApprReqdRow("TotDon100PercentApprReqdCash") = Val(flagval)
                    Don100PercentApprReqdRow("TotDon100PercentApprReqdOtherMode") = Val(funcval)
                End If
                Don100PercentApprReqdRow("TotDon100PercentApprReqd") = Val(Totdedoth)
                Don100PercentApprReqdRow("Don100PercentApprReqd_Id") = Val("949")
                Don100PercentApprReqdRow("Schedule80G_Id") = Val("946")
                Don100PercentApprReqd.Rows.Add(Don100PercentApprReqdRow)
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    If Val((recset2("fig_1").Value & "")) = 0 Then
                    Else
                        DoneeWithPanRow = DoneeWithPan.NewRow
                        DoneeWithPanRow("DoneeWithPanName") = Trim((recset2("name").Value & ""))
                        DoneeWithPanRow("DoneePAN") = Trim((recset2("fig_12").Value & ""))
                        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            If Val((recset2("fig_3").Value & "")) = 0 Then
                                DoneeWithPanRow("DonationAmtCash") = 0
                                DoneeWithPanRow("DonationAmtOtherMode") = Val((recset2("fig_1").Value & ""))
                            Else
                                DoneeWithPanRow("DonationAmtOtherMode") = 0
                                DoneeWithPanRow("DonationAmtCash") = Val((recset2("fig_1").Value & ""))
                            End If
                        End If
                        DoneeWithPanRow("DonationAmt") = Val(recset2("fig_1").Value & "")
                        DoneeWithPanRow("EligibleDonationAmt") = Val(recset2("fig_2").Value & "")
                        ' This category draws its donee ids from the third base.
                        DoneeWithPanRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherModeNew)
                        DoneeWithPanRow("Don100PercentApprReqd_Id") = Val("949")
                        DoneeWithPan.Rows.Add(DoneeWithPanRow)
                        AddressDetailRow = AddressDetail.NewRow
                        AddressDetailRow("AddrDetail") = recset2("add").Value & ""
                        AddressDetailRow("CityOrTownOrDistrict") = recset2("city").Value & ""
                        AddressDetailRow("StateCode") = GetStateCode(recset2("state").Value & "")
                        AddressDetailRow("PinCode") = Val(recset2("pin").Value & "" & "")
                        AddressDetailRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherModeNew)
                        AddressDetail.Rows.Add(AddressDetailRow)
                        DoneeSrnoOtherModeNew = DoneeSrnoOtherModeNew + 1
                    End If
                    recset2.MoveNext()
                Loop
            End If
            recset2.Close()
            recset2.Open("select * from ret_dep1 where code = '" & SafeCode & "' and (d_type='80GD') and fig_1 <> '0'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If recset2.RecordCount > 0 Then
                Totdedoth = 0
                TotEligible80G = 0
                funcval = 0
                flagval = 0
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    Totdedoth = Totdedoth + Val(recset2("fig_1").Value & "")
                    TotEligible80G = TotEligible80G + Val(recset2("fig_2").Value & "")
                    If Val(recset2("Fig_3").Value & "") = 0 Then
                        funcval = funcval + Val(recset2("fig_1").Value & "")
                    Else
                        flagval = flagval + Val(recset2("fig_1").Value & "")
                    End If
                    recset2.MoveNext()
                Loop
                Don50PercentApprReqdRow = Don50PercentApprReqd.NewRow
                Don50PercentApprReqdRow("TotEligibleDon50PercentApprReqd") = Val(TotEligible80G)
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    Don50PercentApprReqdRow("TotDon50PercentApprReqdCash") = Val(flagval)
                    Don50PercentApprReqdRow("TotDon50PercentApprReqdOtherMode") = Val(funcval)
                End If
                Don50PercentApprReqdRow("TotDon50PercentApprReqd") = Val(Totdedoth)
                Don50PercentApprReqdRow("Don50PercentApprReqd_Id") = Val("950")
                Don50PercentApprReqdRow("Schedule80G_Id") = Val("946")
                Don50PercentApprReqd.Rows.Add(Don50PercentApprReqdRow)
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    If Val((recset2("fig_1").Value & "")) = 0 Then
                    Else
                        DoneeWithPanRow = DoneeWithPan.NewRow
                        DoneeWithPanRow("DoneeWithPanName") = Trim((recset2("name").Value & ""))
                        DoneeWithPanRow("DoneePAN") = Trim((recset2("fig_12").Value & ""))
                        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            If Val((recset2("fig_3").Value & "")) = 0 Then
                                DoneeWithPanRow("DonationAmtCash") = 0
                                DoneeWithPanRow("DonationAmtOtherMode") = Val((recset2("fig_1").Value & ""))
                            Else
                                DoneeWithPanRow("DonationAmtOtherMode") = 0
                                DoneeWithPanRow("DonationAmtCash") = Val((recset2("fig_1").Value & ""))
                            End If
                        End If
                        DoneeWithPanRow("DonationAmt") = Val(recset2("fig_1").Value & "")
                        DoneeWithPanRow("EligibleDonationAmt") = Val(recset2("fig_2").Value & "")
                        ' This category draws its donee ids from the fourth base.
                        DoneeWithPanRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherModeNew1)
                        DoneeWithPanRow("Don50PercentApprReqd_Id") = Val("950")
                        DoneeWithPan.Rows.Add(DoneeWithPanRow)
                        AddressDetailRow = AddressDetail.NewRow
                        AddressDetailRow("AddrDetail") = recset2("add").Value & ""
                        AddressDetailRow("CityOrTownOrDistrict") = recset2("city").Value & ""
                        AddressDetailRow("StateCode") = GetStateCode(recset2("state").Value & "")
                        AddressDetailRow("PinCode") = Val(recset2("pin").Value & "" & "")
                        AddressDetailRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherModeNew1)
                        AddressDetail.Rows.Add(AddressDetailRow)
                        DoneeSrnoOtherModeNew1 = DoneeSrnoOtherModeNew1 + 1
                    End If
                    recset2.MoveNext()
                Loop

            End If
            recset2.Close()
        End If
        recset1.Close()
        recset1 = Nothing
    End Sub

    Public Sub Schedule80_IA_Details(ByRef das As DataSet)
        Dim mDataRow As DataRow

        ' The first four characters of GlYear are read as the year, so "2013-14" gives 2013. From
        ' 2014 on, this schedule is not filled.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Exit Sub
        End If

        Dim DataTableSchedule80_IA As DataTable
        DataTableSchedule80_IA = New DataTable
        DataTableSchedule80_IA = das.Tables("Schedule80_IA")

        Dim RsDep As ADODB.Recordset
        RsDep = New ADODB.Recordset
        RsDep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Unlike the donation query, this one has no fig_1 filter, so a row is written even when
        ' every figure is zero.
        RsDep.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IA'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsDep.RecordCount > 0 Then
            RsDep.MoveFirst()
            ' Only the first matching record is used, and any further 80IA records are ignored.
            mDataRow = DataTableSchedule80_IA.NewRow()

            ' After the early exit above this condition always holds. fig_1 to fig_5 map in order
            ' to sub-items i to v.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                mDataRow("DeductProfUs80_IA_4_i") = Val(RsDep.Fields("fig_1").Value & "")
                mDataRow("DeductProfUs80_IA_4_ii") = Val(RsDep.Fields("fig_2").Value & "")
                mDataRow("DeductProfUs80_IA_4_iii") = Val(RsDep.Fields("fig_3").Value & "")
                mDataRow("DeductProfUs80_IA_4_iv") = Val(RsDep.Fields("fig_4").Value & "")
                mDataRow("DeductProfUs80_IA_4_v") = Val(RsDep.Fields("fig_5").Value & "")


            End If
            ' The total is taken from fig_6 as stored and is not summed from the five items.
            mDataRow("TotSchedule80_IA") = Val(RsDep.Fields("fig_6").Value & "")
            mDataRow(ITRNO & "_Id") = Val("1")
            DataTableSchedule80_IA.Rows.Add(mDataRow)
        End If
        RsDep.Close()
        RsDep = Nothing

    End Sub

    Public Sub Schedule80_IB_Details(ByRef das As DataSet)
        Dim mDataRow As DataRow

        ' The same GlYear rule applies: from 2014 on, this schedule is not filled.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Exit Sub
        End If

        Dim DataTableSchedule80_IB As DataTable
        DataTableSchedule80_IB = New DataTable
        DataTableSchedule80_IB = das.Tables("Schedule80_IB")

        Dim RsDep As ADODB.Recordset
        RsDep = New ADODB.Recordset
        RsDep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsDep.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IB'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first 80IB record is read. Each output column takes a fixed source column by
        ' position.
        If RsDep.RecordCount > 0 Then
            RsDep.MoveFirst()
            mDataRow = DataTableSchedule80_IB.NewRow()
            mDataRow("DeductSSIUs80_IB_3") = Val(RsDep.Fields("Fig_1").Value & "")
            mDataRow("DeductJKLocUs80_IB_4") = Val(RsDep.Fields("Fig_2").Value & "")
            mDataRow("DeductBackStatesUs80_IB_4") = Val(RsDep.Fields("Fig_3").Value & "")
            mDataRow("DeductBackDisttUs80_IB_5") = Val(RsDep.Fields("Fig_4").Value & "")
            mDataRow("DeductMultiplexUs80_IB_7A") = Val(RsDep.Fields("Fig_5").Value & "")
            mDataRow("DeductConvCentUs80_IB_7B") = Val(RsDep.Fields("Fig_6").Value & "")
            mDataRow("DeductScientificResUs80_IB_8A") = Val(RsDep.Fields("Fig_7").Value & "")
            mDataRow("DeductMinOilUs80_IB_9") = Val(RsDep.Fields("Fig_8").Value & "")
            mDataRow("DeductHousUs80_IB_10") = Val(RsDep.Fields("Fig_9").Value & "")
            mDataRow("DeductColdChainUs80_IB_11") = Val(RsDep.Fields("Fig_10").Value & "")
            mDataRow("DeductFruitVegUs80_IB_11A") = Val(RsDep.Fields("Fig_11").Value & "")
            mDataRow("DeductFoodGrainUs80_IB_11A") = Val(RsDep.Fields("Fig_12").Value & "")
            mDataRow("DeductRurHospUs80_IB_11B") = Val(RsDep.Fields("add").Value & "")
            mDataRow("TotSchedule80_IB") = Val(RsDep.Fields("city").Value & "")
            mDataRow(ITRNO & "_Id") = Val("1")
            DataTableSchedule80_IB.Rows.Add(mDataRow)
        End If
        RsDep.Close()
        RsDep = Nothing
    End Sub

    Public Sub Schedule80_IC_Details(ByRef das As DataSet)
        Dim DataTableDeductInNorthEast As DataTable
        Dim mDataRowDeductInNorthEast As DataRow
        Dim mDataRow As DataRow
        ' The same GlYear rule applies: from 2014 on, this schedule is not filled.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Exit Sub
        End If

        Dim DataTableSchedule80_IC As DataTable
        DataTableSchedule80_IC = New DataTable
        DataTableSchedule80_IC = das.Tables("Schedule80_IC")

        DataTableDeductInNorthEast = New DataTable
        DataTableDeductInNorthEast = das.Tables("DeductInNorthEast")

        Dim RsDep As ADODB.Recordset
        RsDep = New ADODB.Recordset
        RsDep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsDep.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IC'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' One 80IC record feeds two rows. fig_1 to fig_3 and the fig_12 total go to Schedule80_IC,
        ' and fig_4 to fig_10 and the fig_11 total go to the north-east row.
        If RsDep.RecordCount > 0 Then
            RsDep.MoveFirst()
            mDataRow = DataTableSchedule80_IC.NewRow()
            mDataRow("DeductInSikkim") = Val(RsDep.Fields("Fig_1").Value & "")
            mDataRow("DeductInHimachalP") = Val(RsDep.Fields("Fig_2").Value & "")
            mDataRow("DeductInUttaranchal") = Val(RsDep.Fields("Fig_3").Value & "")
            mDataRow("TotSchedule80_IC") = Val(RsDep.Fields("Fig_12").Value & "")
            ' The north-east row carries the same id 952 as its Schedule80_IC_Id, which links the
            ' two rows.
            mDataRow("Schedule80_IC_Id") = Val("952")
            mDataRow(ITRNO & "_Id") = Val("1")
            DataTableSchedule80_IC.Rows.Add(mDataRow)

            mDataRowDeductInNorthEast = DataTableDeductInNorthEast.NewRow()
            mDataRowDeductInNorthEast("Assam") = Val(RsDep.Fields("Fig_4").Value & "")
            mDataRowDeductInNorthEast("ArunachalPradesh") = Val(RsDep.Fields("Fig_5").Value & "")
            mDataRowDeductInNorthEast("Manipur") = Val(RsDep.Fields("Fig_6").Value & "")
            mDataRowDeductInNorthEast("Mizoram") = Val(RsDep.Fields("Fig_7").Value & "")
            mDataRowDeductInNorthEast("Meghalaya") = Val(RsDep.Fields("Fig_8").Value & "")
            mDataRowDeductInNorthEast("Nagaland") = Val(RsDep.Fields("Fig_9").Value & "")
            mDataRowDeductInNorthEast("Tripura") = Val(RsDep.Fields("Fig_10").Value & "")
            ' The north-east total is copied from fig_11 and is not recomputed from the seven
            ' state figures.
            mDataRowDeductInNorthEast("TotDeductInNorthEast") = Val(RsDep.Fields("Fig_11").Value & "")
            mDataRowDeductInNorthEast("Schedule80_IC_Id") = Val("952")
            DataTableDeductInNorthEast.Rows.Add(mDataRowDeductInNorthEast)
        End If
        RsDep.Close()
        RsDep = Nothing
    End Sub

    ''' <summary>
    ''' Fills the single ScheduleSI row and its SplCodeRateTax rows for the current client (Glcode)
    ''' and year (Glyear). Every child row carries ScheduleSI_Id 49, the same key as the parent row,
    ''' which is what links them.
    ''' </summary>
    Sub ScheduleSI_Details(ByRef das As DataSet)

        Dim tblSchSI As New DataTable

        tblSchSI = das.Tables("ScheduleSI")
        Dim dtrSI As DataRow

        Dim tblSplRate As New DataTable
        tblSplRate = das.Tables("SplCodeRateTax")
        Dim dtrSplRate As DataRow

        Dim rs As New ADODB.Recordset
        ' A client-side static cursor makes RecordCount the real row count, so the "> 0" checks
        ' below are reliable.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim DI17INC As Double = 0
        Dim DI17TAX As Double = 0

        ' Quotes in Glcode are doubled so they cannot end the SQL string literal. Only the first
        ' DIV17 row is read, and a missing row leaves income and tax at 0.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'DIV17'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Appending "" turns a DBNull field into "", and Val("") is 0, so empty fields count
            ' as zero throughout.
            DI17INC = Val(rs("txt1").Value & "")
            DI17TAX = Val(rs("txt2").Value & "")

        End If
        rs.Close()

        Dim ltcgs112a111 As Double = 0
        Dim ltcgs112a111tax As Double = 0
        ' The PF111 amounts feed the SecCode "1" row and both schedule totals.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'PF111'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ltcgs112a111 = Val(rs("num1").Value & "")
            ltcgs112a111tax = Val(rs("num2").Value & "")
        End If
        rs.Close()

        Dim ltcg20In As Double = 0, ltcg15In As Double = 0, ltcg20inTax As Double = 0, ltcg15inTax As Double = 0, ltcg20PropertyInc As Double = 0
        ' Of these, only ltcg15In (num2) and ltcg20PropertyInc (num5) are used below, to move
        ' pass-through gains out of the "1A" and "21" rows into rows of their own.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PTIINC'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ltcg20In = Val(rs("num1").Value & "")
            ltcg15In = Val(rs("num2").Value & "")
            ltcg20inTax = Val(rs("num3").Value & "")
            ltcg15inTax = Val(rs("num4").Value & "")
            ltcg20PropertyInc = Val(rs("num5").Value & "")
        End If
        rs.Close()

        Dim str1 As String = ""
        Dim str2 As String = ""

        rs.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' And binds tighter than Or, so this reads (any tax <> 0) Or (year >= 2019 And income
            ' > 0). DI17INC is not in the income test, so DIV17 income with zero tax does not open
            ' the schedule on its own. A non-numeric Glyear gives Val 0 and fails every year test.
            If Val(rs("amttax_1").Value & "") + Val(rs("amttax_2").Value & "") + Val(rs("amttax_3").Value & "") + Val(rs("amttax_4").Value & "") + DI17TAX + ltcgs112a111tax <> 0 Or Val(Mid(Glyear, 1, 4)) >= 2019 And Val(rs("amtin_1").Value & "") + Val(rs("amtin_2").Value & "") + Val(rs("amtin_3").Value & "") + Val(rs("amtin_4").Value & "") + ltcgs112a111 > 0 Then
                dtrSI = tblSchSI.NewRow
                ' The income total is written only from 2020; earlier years carry only the tax
                ' total.
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    dtrSI("TotSplRateInc") = Val(rs("amtin_1").Value & "") + Val(rs("amtin_2").Value & "") + Val(rs("amtin_3").Value & "") + Val(rs("amtin_4").Value & "") + DI17INC + ltcgs112a111
                End If
                dtrSI("TotSplRateIncTax") = Val(rs("amttax_1").Value & "") + Val(rs("amttax_2").Value & "") + Val(rs("amttax_3").Value & "") + Val(rs("amttax_4").Value & "") + DI17TAX + ltcgs112a111tax
                dtrSI("ScheduleSI_Id") = Val("49")
                ' The foreign-key column name depends on ITRNO, for example "ZALVERIX3_Id" when ITRNO
                ' is "ZALVERIX3".
                dtrSI(ITRNO & "_Id") = Val("1")
                tblSchSI.Rows.Add(dtrSI)



                ' The "1" row is always the first child row on this path, even when both PF111
                ' amounts are 0.
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = "1"
                dtrSplRate("SplRatePercent") = "1"
                dtrSplRate("SplRateInc") = ltcgs112a111
                dtrSplRate("SplRateIncTax") = ltcgs112a111tax
                dtrSplRate("ScheduleSI_Id") = Val("49")
                tblSplRate.Rows.Add(dtrSplRate)

                ' i records which step jumped to an addrowN block, and exitrow uses it to resume
                ' at the next label. It is a Double because of the 4.5 step. A new step needs its
                ' own i value and a matching Case, or the code falls through to endrow.
                Dim i As Double
                i = 1
                ' Before 2019 the DTAA/DTAAOS check runs first; from 2019 it runs at step 14
                ' instead. In every step only the first matching slot (sec_1 to sec_4) produces a
                ' row, and later duplicates are ignored.
                If Val(Mid(Glyear, 1, 4)) < 2019 Then
                    If rs("sec_1").Value & "" = "DTAA" Or rs("sec_1").Value & "" = "DTAAOS" Then GoTo addrow1
                    If rs("sec_2").Value & "" = "DTAA" Or rs("sec_2").Value & "" = "DTAAOS" Then GoTo addrow2
                    If rs("sec_3").Value & "" = "DTAA" Or rs("sec_3").Value & "" = "DTAAOS" Then GoTo addrow3
                    If rs("sec_4").Value & "" = "DTAA" Or rs("sec_4").Value & "" = "DTAAOS" Then GoTo addrow4

                    ' A matched DTAA slot jumps past this, so the zero DTAAOS default is added
                    ' only when no slot matched.
                    If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                        dtrSplRate = tblSplRate.NewRow
                        dtrSplRate("SecCode") = "DTAAOS"
                        dtrSplRate("SplRatePercent") = "1"
                        dtrSplRate("SplRateInc") = 0
                        dtrSplRate("SplRateIncTax") = 0
                        dtrSplRate("ScheduleSI_Id") = Val("49")
                        tblSplRate.Rows.Add(dtrSplRate)
                    End If
                End If
nextrow0:
                i = 2
                If rs("sec_1").Value & "" = "111A" Then GoTo addrow1
                If rs("sec_2").Value & "" = "111A" Then GoTo addrow2
                If rs("sec_3").Value & "" = "111A" Then GoTo addrow3
                If rs("sec_4").Value & "" = "111A" Then GoTo addrow4

                ' Each zero default row stands in for its section only when no slot matched. A
                ' match adds the real row instead.
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = "1A"
                dtrSplRate("SplRatePercent") = "15"
                dtrSplRate("SplRateInc") = 0
                dtrSplRate("SplRateIncTax") = 0
                dtrSplRate("ScheduleSI_Id") = Val("49")
                tblSplRate.Rows.Add(dtrSplRate)
nextrow1:
                i = 3
                If rs("sec_1").Value & "" = "112" And Val(rs("rate_1").Value & "") = 20 Then GoTo addrow1
                If rs("sec_2").Value & "" = "112" And Val(rs("rate_2").Value & "") = 20 Then GoTo addrow2
                If rs("sec_3").Value & "" = "112" And Val(rs("rate_3").Value & "") = 20 Then GoTo addrow3
                If rs("sec_4").Value & "" = "112" And Val(rs("rate_4").Value & "") = 20 Then GoTo addrow4

                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = "21"
                dtrSplRate("SplRatePercent") = "20"
                dtrSplRate("SplRateInc") = 0
                dtrSplRate("SplRateIncTax") = 0
                dtrSplRate("ScheduleSI_Id") = Val("49")
                tblSplRate.Rows.Add(dtrSplRate)
nextrow2:
                i = 4
                If rs("sec_1").Value & "" = "112" And Val(rs("rate_1").Value & "") = 10 Then GoTo addrow1
                If rs("sec_2").Value & "" = "112" And Val(rs("rate_2").Value & "") = 10 Then GoTo addrow2
                If rs("sec_3").Value & "" = "112" And Val(rs("rate_3").Value & "") = 10 Then GoTo addrow3
                If rs("sec_4").Value & "" = "112" And Val(rs("rate_4").Value & "") = 10 Then GoTo addrow4

                ' A match at this step resumes at nextrow3, so the 21ciii row below is also added
                ' only when no 112-at-10% slot exists.
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = "22"
                dtrSplRate("SplRatePercent") = "10"
                dtrSplRate("SplRateInc") = 0
                dtrSplRate("SplRateIncTax") = 0
                dtrSplRate("ScheduleSI_Id") = Val("49")
                tblSplRate.Rows.Add(dtrSplRate)

                If Val(Mid(Glyear, 1, 4)) >= 2014 Then
                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "21ciii"
                    dtrSplRate("SplRatePercent") = "10"
                    dtrSplRate("SplRateInc") = "0"
                    dtrSplRate("SplRateIncTax") = "0"
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)
                End If
nextrow3:
                i = 4.5
                ' Before 2019 no 112A slot is looked for, and i = 4.5 simply passes through.
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    If rs("sec_1").Value & "" = "112A" And Val(rs("rate_1").Value & "") = 10 Then GoTo addrow1
                    If rs("sec_2").Value & "" = "112A" And Val(rs("rate_2").Value & "") = 10 Then GoTo addrow2
                    If rs("sec_3").Value & "" = "112A" And Val(rs("rate_3").Value & "") = 10 Then GoTo addrow3
                    If rs("sec_4").Value & "" = "112A" And Val(rs("rate_4").Value & "") = 10 Then GoTo addrow4

                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "2A"
                    dtrSplRate("SplRatePercent") = "10"
                    dtrSplRate("SplRateInc") = 0
                    dtrSplRate("SplRateIncTax") = 0
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)
                End If
nextrow4:
                i = 5
                If rs("sec_1").Value & "" = "115BB" And Val(rs("rate_1").Value & "") = 30 Then GoTo addrow1
                If rs("sec_2").Value & "" = "115BB" And Val(rs("rate_2").Value & "") = 30 Then GoTo addrow2
                If rs("sec_3").Value & "" = "115BB" And Val(rs("rate_3").Value & "") = 30 Then GoTo addrow3
                If rs("sec_4").Value & "" = "115BB" And Val(rs("rate_4").Value & "") = 30 Then GoTo addrow4

                ' A 115BB-at-30% match resumes at nextrow5, skipping the 5ADii and 5ADiiiP
                ' defaults along with this one.
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = "5BB"
                dtrSplRate("SplRatePercent") = "30"
                dtrSplRate("SplRateInc") = 0
                dtrSplRate("SplRateIncTax") = 0
                dtrSplRate("ScheduleSI_Id") = Val("49")
                tblSplRate.Rows.Add(dtrSplRate)

                If Val(Mid(Glyear, 1, 4)) >= 2014 Then
                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "5ADii"
                    dtrSplRate("SplRatePercent") = "30"
                    dtrSplRate("SplRateInc") = "0"
                    dtrSplRate("SplRateIncTax") = "0"
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)
                End If

                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "5ADiiiP"
                    dtrSplRate("SplRatePercent") = "10"
                    dtrSplRate("SplRateInc") = "0"
                    dtrSplRate("SplRateIncTax") = "0"
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)
                End If
nextrow5:


                ' For 2017 to 2019 the 5BBDA row sits here in the row order. From 2020 it is added
                ' after the DTAA rows instead.
                If Val(Mid(Glyear, 1, 4)) >= 2017 And Val(Mid(Glyear, 1, 4)) < 2020 Then
                    i = 6
                    If DI17INC <> 0 Then
                        dtrSplRate = tblSplRate.NewRow
                        dtrSplRate("SecCode") = "5BBDA"
                        dtrSplRate("SplRatePercent") = "10"
                        dtrSplRate("SplRateInc") = DI17INC
                        dtrSplRate("SplRateIncTax") = DI17TAX
                        dtrSplRate("ScheduleSI_Id") = Val("49")
                        tblSplRate.Rows.Add(dtrSplRate)
                    Else
                        dtrSplRate = tblSplRate.NewRow
                        dtrSplRate("SecCode") = "5BBDA"
                        dtrSplRate("SplRatePercent") = "10"
                        dtrSplRate("SplRateInc") = 0
                        dtrSplRate("SplRateIncTax") = 0
                        dtrSplRate("ScheduleSI_Id") = Val("49")
                        tblSplRate.Rows.Add(dtrSplRate)
                    End If
                End If
' Steps 7 to 13 have no default rows, so a section appears only when a slot matches it.
nextrow6:
                i = 7
                If rs("sec_1").Value & "" = "5BBD" And Val(rs("rate_1").Value & "") = 15 Then GoTo addrow1
                If rs("sec_2").Value & "" = "5BBD" And Val(rs("rate_2").Value & "") = 15 Then GoTo addrow2
                If rs("sec_3").Value & "" = "5BBD" And Val(rs("rate_3").Value & "") = 15 Then GoTo addrow3
                If rs("sec_4").Value & "" = "5BBD" And Val(rs("rate_4").Value & "") = 15 Then GoTo addrow4
nextrow7:
                i = 8
                If rs("sec_1").Value & "" = "115BBE" And Val(rs("rate_1").Value & "") = 30 Then GoTo addrow1
                If rs("sec_2").Value & "" = "115BBE" And Val(rs("rate_2").Value & "") = 30 Then GoTo addrow2
                If rs("sec_3").Value & "" = "115BBE" And Val(rs("rate_3").Value & "") = 30 Then GoTo addrow3
                If rs("sec_4").Value & "" = "115BBE" And Val(rs("rate_4").Value & "") = 30 Then GoTo addrow4
nextrow8:
                i = 9
                If rs("sec_1").Value & "" = "4A1" Then GoTo addrow1
                If rs("sec_2").Value & "" = "4A1" Then GoTo addrow2
                If rs("sec_3").Value & "" = "4A1" Then GoTo addrow3
                If rs("sec_4").Value & "" = "4A1" Then GoTo addrow4
nextrow9:
                i = 10
                If rs("sec_1").Value & "" = "5A1b2" Then GoTo addrow1
                If rs("sec_2").Value & "" = "5A1b2" Then GoTo addrow2
                If rs("sec_3").Value & "" = "5A1b2" Then GoTo addrow3
                If rs("sec_4").Value & "" = "5A1b2" Then GoTo addrow4
nextrow10:
                i = 11
                If rs("sec_1").Value & "" = "7A" Then GoTo addrow1
                If rs("sec_2").Value & "" = "7A" Then GoTo addrow2
                If rs("sec_3").Value & "" = "7A" Then GoTo addrow3
                If rs("sec_4").Value & "" = "7A" Then GoTo addrow4
nextrow11:
                i = 12
                If rs("sec_1").Value & "" = "5A1b1" Then GoTo addrow1
                If rs("sec_2").Value & "" = "5A1b1" Then GoTo addrow2
                If rs("sec_3").Value & "" = "5A1b1" Then GoTo addrow3
                If rs("sec_4").Value & "" = "5A1b1" Then GoTo addrow4
nextrow12:
                i = 13
                If rs("sec_1").Value & "" = "5A1a" Then GoTo addrow1
                If rs("sec_2").Value & "" = "5A1a" Then GoTo addrow2
                If rs("sec_3").Value & "" = "5A1a" Then GoTo addrow3
                If rs("sec_4").Value & "" = "5A1a" Then GoTo addrow4
nextrow13:
                ' i = 14 has no Case in exitrow. A DTAA/DTAAOS match here adds its row and then
                ' falls through to endrow, so the 2020+ 5BBDA row below is not added in that case.
                i = 14

                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "DTAASTCG"
                    dtrSplRate("SplRatePercent") = "1"
                    dtrSplRate("SplRateInc") = 0
                    dtrSplRate("SplRateIncTax") = 0
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)

                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "DTAALTCG"
                    dtrSplRate("SplRatePercent") = "1"
                    dtrSplRate("SplRateInc") = 0
                    dtrSplRate("SplRateIncTax") = 0
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)

                    If rs("sec_1").Value & "" = "DTAA" Or rs("sec_1").Value & "" = "DTAAOS" Then GoTo addrow1
                    If rs("sec_2").Value & "" = "DTAA" Or rs("sec_2").Value & "" = "DTAAOS" Then GoTo addrow2
                    If rs("sec_3").Value & "" = "DTAA" Or rs("sec_3").Value & "" = "DTAAOS" Then GoTo addrow3
                    If rs("sec_4").Value & "" = "DTAA" Or rs("sec_4").Value & "" = "DTAAOS" Then GoTo addrow4
                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "DTAAOS"
                    dtrSplRate("SplRatePercent") = "1"
                    dtrSplRate("SplRateInc") = 0
                    dtrSplRate("SplRateIncTax") = 0
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)
                End If


                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    If DI17INC <> 0 Then
                        dtrSplRate = tblSplRate.NewRow
                        dtrSplRate("SecCode") = "5BBDA"
                        dtrSplRate("SplRatePercent") = "10"
                        dtrSplRate("SplRateInc") = DI17INC
                        dtrSplRate("SplRateIncTax") = DI17TAX
                        dtrSplRate("ScheduleSI_Id") = Val("49")
                        tblSplRate.Rows.Add(dtrSplRate)
                    Else
                        dtrSplRate = tblSplRate.NewRow
                        dtrSplRate("SecCode") = "5BBDA"
                        dtrSplRate("SplRatePercent") = "10"
                        dtrSplRate("SplRateInc") = 0
                        dtrSplRate("SplRateIncTax") = 0
                        dtrSplRate("ScheduleSI_Id") = Val("49")
                        tblSplRate.Rows.Add(dtrSplRate)
                    End If
                End If
                ' Reached only when no step jumped out, so the addrow blocks run only through a
                ' GoTo.
                GoTo endrow
' The four addrow blocks are identical apart from the slot number; a change to one must be made in
' all four.
addrow1:
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = ChkSecCode(rs("sec_1").Value, Val(rs("rate_1").Value & ""))
                dtrSplRate("SplRatePercent") = Val(rs("rate_1").Value & "")
                dtrSplRate("SplRateInc") = Val(rs("amtin_1").Value & "")
                dtrSplRate("SplRateIncTax") = Val(rs("amttax_1").Value & "")
                dtrSplRate("ScheduleSI_Id") = Val("49")

                ' The test uses the code returned by ChkSecCode, not the raw sec value. A
                ' pass-through amount is taken out only when the row income is positive, and a
                ' separate PTI row adds it back at the end.
                If (dtrSplRate("SecCode") = "21" And dtrSplRate("SplRatePercent") = 20 And ltcg20PropertyInc > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    ' The tax removed is rounded to a whole number by Format "###0". For example,
                    ' 12,347 × 20% = 2,469.4, so 2,469 comes off the tax and 12,347 comes off the
                    ' income.
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg20PropertyInc * 20 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg20PropertyInc

                ElseIf (dtrSplRate("SecCode") = "1A" And dtrSplRate("SplRatePercent") = 15 And ltcg15In > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    ' Example: ltcg15In of 1,000 removes 150 of tax and 1,000 of income from this
                    ' row.
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg15In * 15 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg15In
                End If
                tblSplRate.Rows.Add(dtrSplRate)
                GoTo exitrow
addrow2:
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = ChkSecCode(rs("sec_2").Value, Val(rs("rate_2").Value & ""))
                dtrSplRate("SplRatePercent") = Val(rs("rate_2").Value & "")
                dtrSplRate("SplRateInc") = Val(rs("amtin_2").Value & "")
                dtrSplRate("SplRateIncTax") = Val(rs("amttax_2").Value & "")
                dtrSplRate("ScheduleSI_Id") = Val("49")
                If (dtrSplRate("SecCode") = "21" And dtrSplRate("SplRatePercent") = 20 And ltcg20PropertyInc > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg20PropertyInc * 20 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg20PropertyInc

                ElseIf (dtrSplRate("SecCode") = "1A" And dtrSplRate("SplRatePercent") = 15 And ltcg15In > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg15In * 15 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg15In
                End If
                tblSplRate.Rows.Add(dtrSplRate)
                GoTo exitrow
addrow3:
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = ChkSecCode(rs("sec_3").Value, Val(rs("rate_3").Value & ""))
                dtrSplRate("SplRatePercent") = Val(rs("rate_3").Value & "")
                dtrSplRate("SplRateInc") = Val(rs("amtin_3").Value & "")
                dtrSplRate("SplRateIncTax") = Val(rs("amttax_3").Value & "")
                dtrSplRate("ScheduleSI_Id") = Val("49")
                If (dtrSplRate("SecCode") = "21" And dtrSplRate("SplRatePercent") = 20 And ltcg20PropertyInc > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg20PropertyInc * 20 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg20PropertyInc

                ElseIf (dtrSplRate("SecCode") = "1A" And dtrSplRate("SplRatePercent") = 15 And ltcg15In > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg15In * 15 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg15In
                End If
                tblSplRate.Rows.Add(dtrSplRate)
                GoTo exitrow
addrow4:
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = ChkSecCode(rs("sec_4").Value, Val(rs("rate_4").Value & ""))
                dtrSplRate("SplRatePercent") = Val(rs("rate_4").Value & "")
                dtrSplRate("SplRateInc") = Val(rs("amtin_4").Value & "")
                dtrSplRate("SplRateIncTax") = Val(rs("amttax_4").Value & "")
                dtrSplRate("ScheduleSI_Id") = Val("49")
                If (dtrSplRate("SecCode") = "21" And dtrSplRate("SplRatePercent") = 20 And ltcg20PropertyInc > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg20PropertyInc * 20 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg20PropertyInc

                ElseIf (dtrSplRate("SecCode") = "1A" And dtrSplRate("SplRatePercent") = 15 And ltcg15In > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg15In * 15 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg15In
                End If
                tblSplRate.Rows.Add(dtrSplRate)
exitrow:
                ' Case 4.5 matches exactly because 4.5 is exact in binary floating point.
                Select Case i
                    Case 1
                        GoTo nextrow0
                    Case 2
                        GoTo nextrow1
                    Case 3
                        GoTo nextrow2
                    Case 4
                        GoTo nextrow3
                    Case 4.5
                        GoTo nextrow4
                    Case 5
                        GoTo nextrow5
                    Case 6
                        GoTo nextrow6
                    Case 7
                        GoTo nextrow7
                    Case 8
                        GoTo nextrow8
                    Case 9
                        GoTo nextrow9
                    Case 10
                        GoTo nextrow10
                    Case 11
                        GoTo nextrow11
                    Case 12
                        GoTo nextrow12
                    Case 13
                        GoTo nextrow13

                End Select
endrow:
            ElseIf Val(Mid(Glyear, 1, 4)) >= 2016 Then
                GoTo nextrowA1
            End If
        Else

            ' No ret_misc row: same rule as above, defaults from 2016 and nothing before.
            If Val(Mid(Glyear, 1, 4)) >= 2016 Then
                GoTo nextrowA1
            End If
        End If


        ' The default block is skipped once the filled schedule has been built.
        GoTo nextrow19
nextrowA1:
        ' TotSplRateInc is not set on this path, for any year.
        dtrSI = tblSchSI.NewRow
        dtrSI("TotSplRateIncTax") = 0
        dtrSI("ScheduleSI_Id") = Val("49")
        dtrSI(ITRNO & "_Id") = Val("1")
        tblSchSI.Rows.Add(dtrSI)

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "1"
        dtrSplRate("SplRatePercent") = "1"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        ' On this path DTAAOS is added only before 2019, and 2A only from 2019. This mirrors the
        ' year rules in the filled path without the DTAASTCG/DTAALTCG rows.
        If Val(Mid(Glyear, 1, 4)) < 2019 Then
            dtrSplRate = tblSplRate.NewRow
            dtrSplRate("SecCode") = "DTAAOS"
            dtrSplRate("SplRatePercent") = "1"
            dtrSplRate("SplRateInc") = 0
            dtrSplRate("SplRateIncTax") = 0
            dtrSplRate("ScheduleSI_Id") = Val("49")
            tblSplRate.Rows.Add(dtrSplRate)
        End If

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "1A"
        dtrSplRate("SplRatePercent") = "15"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "21"
        dtrSplRate("SplRatePercent") = "20"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "22"
        dtrSplRate("SplRatePercent") = "10"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        ' This path is reached only from 2016, so the ">= 2014" conditions of the filled path
        ' always hold here and 21ciii and 5ADii are unconditional.
        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "21ciii"
        dtrSplRate("SplRatePercent") = "10"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
            dtrSplRate = tblSplRate.NewRow
            dtrSplRate("SecCode") = "2A"
            dtrSplRate("SplRatePercent") = "10"
            dtrSplRate("SplRateInc") = 0
            dtrSplRate("SplRateIncTax") = 0
            dtrSplRate("ScheduleSI_Id") = Val("49")
            tblSplRate.Rows.Add(dtrSplRate)
        End If

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "5BB"
        dtrSplRate("SplRatePercent") = "30"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "5ADii"
        dtrSplRate("SplRatePercent") = "30"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        If Val(Mid(Glyear, 1, 4)) >= 2020 Then
            dtrSplRate = tblSplRate.NewRow
            dtrSplRate("SecCode") = "5ADiiiP"
            dtrSplRate("SplRatePercent") = "10"
            dtrSplRate("SplRateInc") = "0"
            dtrSplRate("SplRateIncTax") = "0"
            dtrSplRate("ScheduleSI_Id") = Val("49")
            tblSplRate.Rows.Add(dtrSplRate)
        End If
nextrow19:
        ' The ret_misc recordset is still open on every path that reaches here, so it is closed
        ' once at this point.
        rs.Close()
        rs = Nothing
        ' These rows are added on every path, including before 2016 when no ScheduleSI row was
        ' added.
        If ltcg20PropertyInc > 0 Then
            dtrSplRate = tblSplRate.NewRow
            dtrSplRate("SecCode") = "PTI_LTCG20P"
            dtrSplRate("SplRatePercent") = "20"
            dtrSplRate("SplRateInc") = ltcg20PropertyInc
            ' Uses the same rounding as the deduction in the addrow blocks, so the amount taken
            ' from "21" equals the tax shown here (12,347 gives "2469").
            dtrSplRate("SplRateIncTax") = Format(ltcg20PropertyInc * 20 / 100, "###0")
            dtrSplRate("ScheduleSI_Id") = Val("49")
            tblSplRate.Rows.Add(dtrSplRate)
        End If

        ' Pairs with the deduction from the "1A" row. For example, 1,000 gives an income of 1,000
        ' and a tax of "150".
        If ltcg15In > 0 Then
            dtrSplRate = tblSplRate.NewRow
            dtrSplRate("SecCode") = "PTI_STCG15P"
            dtrSplRate("SplRatePercent") = "15"
            dtrSplRate("SplRateInc") = ltcg15In
            dtrSplRate("SplRateIncTax") = Format(ltcg15In * 15 / 100, "###0")
            dtrSplRate("ScheduleSI_Id") = Val("49")
            tblSplRate.Rows.Add(dtrSplRate)
        End If

    End Sub

    Sub ScheduleTDS2_Details(ByRef das As DataSet)

        ' The claimed total is reset so that a repeated call does not add to an earlier run.
        TDSOTHSAL_2015 = 0
        Dim Idcn As Double = 58
        Dim Idcn1 As Double = 159


        Dim dtTDS2 As New DataTable
        dtTDS2 = das.Tables("ScheduleTDS2")
        Dim drwTDS2 As DataRow


        Dim dtCYTDS2 As New DataTable

        If Val(Microsoft.VisualBasic.Mid(Glyear, 1, 4)) < 2019 Then
            dtCYTDS2 = das.Tables("TDSonOthThanSal")
        Else
            dtCYTDS2 = das.Tables("TDSonOthThanSal")
        End If
        Dim drwCYTDS2 As DataRow

        Dim dtemp As New DataTable
        dtemp = das.Tables("EmployerOrDeductorOrCollectDetl")
        Dim drwtemp As DataRow

        Dim dtAddr As New DataTable
        dtAddr = das.Tables("AddressDetail")
        Dim drwAddr As DataRow


        Dim dtTaxDeductCreditDtls As New DataTable
        dtTaxDeductCreditDtls = das.Tables("TaxDeductCreditDtls")
        Dim drwTaxDeductCreditDtls As DataRow

        Dim rsRecordSet As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count instead of -1.
        rsRecordSet.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        If Val(Microsoft.VisualBasic.Mid(Glyear, 1, 4)) >= 2014 Then
            ' Quotes in the code are doubled to keep the SQL literal intact. Appending '' turns
            ' Null fields into empty text before Val.
            rsRecordSet.Open("select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Else
            rsRecordSet.Open("select * from ret_taxes where bank_amt<>'0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        End If

        If rsRecordSet.RecordCount > 0 Then
            rsRecordSet.MoveFirst()


            ' The parent ScheduleTDS2 row is added once, and only when the first record carries a
            ' nonzero amount.
            If Val(rsRecordSet.Fields("bank_amt").Value & "") <> 0 Or Val(rsRecordSet.Fields("circle").Value & "") <> 0 Then

                drwTDS2 = dtTDS2.NewRow()
                drwTDS2("ScheduleTDS2_Id") = Val("57")
                drwTDS2(ITRNO & "_Id") = Val("1")
                dtTDS2.Rows.Add(drwTDS2)

                Do While Not (rsRecordSet.EOF)
                    ' Rows whose deducted and brought-forward amounts are both zero are skipped
                    ' and use up no ids.
                    If Val(rsRecordSet.Fields("bank_amt").Value & "") <> 0 Or Val(rsRecordSet.Fields("circle").Value & "") <> 0 Then

                        drwCYTDS2 = dtCYTDS2.NewRow

                        If Val(Mid((Glyear), 1, 4)) < 2011 Then
                            drwCYTDS2("AmtPaid") = Val(rsRecordSet.Fields("amt_recd").Value & "")
                            If Trim((rsRecordSet.Fields("date_dep").Value & "")) <> "" Then
                                drwCYTDS2("DatePayCred") = MdaDate(rsRecordSet.Fields("date_dep").Value & "")
                            Else
                                ' A blank deposit date falls back to a fixed date so the field is
                                ' never empty.
                                drwCYTDS2("DatePayCred") = "2007-01-01"
                            End If
                        End If


                        If Val(Mid((Glyear), 1, 4)) >= 2012 Then
                            drwCYTDS2("UniqueTDSCerNo") = (rsRecordSet.Fields("UTN").Value & "")
                            drwCYTDS2("DeductedYr") = (rsRecordSet.Fields("year").Value & "")

                            If Val(Mid((Glyear), 1, 4)) >= 2014 Then
                                drwCYTDS2("BroughtFwdTDSAmt") = Val(rsRecordSet.Fields("circle").Value & "")
                            End If

                        End If

                        If Val(Mid((Glyear), 1, 4)) < 2014 Then
                            drwCYTDS2("TotTDSOnAmtPaid") = Val(rsRecordSet.Fields("bank_amt").Value & "")
                            drwCYTDS2("ClaimOutOfTotTDSOnAmtPaid") = Val(rsRecordSet.Fields("last_amt").Value & "")
                        Else
                            If Val(Mid((Glyear), 1, 4)) < 2018 Then
                                drwCYTDS2("TotTDSOnAmtPaidCY") = Val(rsRecordSet.Fields("bank_amt").Value & "")
                                drwCYTDS2("AmtClaimedOnOwnHands") = Val(rsRecordSet.Fields("last_amt").Value & "")
                            End If
                            ' Carried-forward credit is brought forward plus deducted this year
                            ' minus claimed, e.g. 500 + 2000 − 1500 = 1000.
                            drwCYTDS2("AmtCarriedFwd") = (Val(rsRecordSet.Fields("circle").Value & "") + Val(rsRecordSet.Fields("bank_amt").Value & "")) - Val(rsRecordSet.Fields("last_amt").Value & "")
                        End If

                        TDSOTHSAL_2015 = TDSOTHSAL_2015 + Val(rsRecordSet.Fields("last_amt").Value & "")

                        ' Idcn ties this row to its TaxDeductCreditDtls row and its deductor row,
                        ' so all three must get the same value before it is incremented.
                        drwCYTDS2("TDSonOthThanSal_Id") = Val(Idcn)
                        ' This must match the ScheduleTDS2_Id given to the parent row.
                        drwCYTDS2("ScheduleTDS2_Id") = Val("57")

                        If Val(Mid((Glyear), 1, 4)) >= 2018 Then
                            drwCYTDS2("TDSCreditName") = "S"
                        End If

                        dtCYTDS2.Rows.Add(drwCYTDS2)


                        If Val(Mid((Glyear), 1, 4)) >= 2018 Then
                            drwTaxDeductCreditDtls = dtTaxDeductCreditDtls.NewRow
                            drwTaxDeductCreditDtls("TDSonOthThanSal_Id") = Val(Idcn)
                            drwTaxDeductCreditDtls("TaxDeductedOwnHands") = Val(rsRecordSet.Fields("bank_amt").Value & "")
                            drwTaxDeductCreditDtls("TaxClaimedOwnHands") = Val(rsRecordSet.Fields("last_amt").Value & "")

                            dtTaxDeductCreditDtls.Rows.Add(drwTaxDeductCreditDtls)
                        End If

                        drwtemp = dtemp.NewRow

                        drwtemp("TAN") = rsRecordSet.Fields("tan").Value
                        ' UTN is written only for 2009 and only when it is not blank.
                        If Val(Mid((Glyear), 1, 4)) = 2009 Then
                            If Trim(rsRecordSet.Fields("utn").Value) <> "" Then
                                drwtemp("UTN") = rsRecordSet.Fields("utn").Value
                            End If
                        End If
                        drwtemp("EmployerOrDeductorOrCollecterName") = rsRecordSet.Fields("name_bank").Value & ""

                        If Val(Mid((Glyear), 1, 4)) < 2011 Then
                            drwtemp("EmployerOrDeductorOrCollectDetl_Id") = Val(Idcn1)
                        End If
                        drwtemp("TDSonOthThanSal_Id") = Val(Idcn)
                        dtemp.Rows.Add(drwtemp)


                        If Val(Mid((Glyear), 1, 4)) < 2011 Then
                            drwAddr = dtAddr.NewRow
                            drwAddr("AddrDetail") = rsRecordSet.Fields("add_bank1").Value & ""
                            drwAddr("CityOrTownOrDistrict") = rsRecordSet.Fields("add_bank2").Value & ""
                            ' A state code of zero means the state was not recognised. End then
                            ' terminates the whole application.
                            If Val(GetStateCode(rsRecordSet.Fields("state").Value & "")) Then
                                drwAddr("StateCode") = GetStateCode(rsRecordSet.Fields("state").Value & "")
                            Else
                                MsgBox("Please fill the State of deductor in Form 16A TDS Details Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                                End
                            End If
                            drwAddr("PinCode") = Val(rsRecordSet.Fields("pin").Value & "")
                            ' Idcn1 links the address to the deductor row given the same id above.
                            drwAddr("EmployerOrDeductorOrCollectDetl_Id") = Val(Idcn1)
                            dtAddr.Rows.Add(drwAddr)
                        End If

                        ' The ids advance only for rows actually written, so they stay consecutive
                        ' from 58 and 159. Each one links the rows added in this pass.
                        Idcn = Idcn + 1
                        Idcn1 = Idcn1 + 1
                    End If
                    rsRecordSet.MoveNext()
                Loop
            End If
        End If

        rsRecordSet.Close()
        rsRecordSet = Nothing

    End Sub

    ''' <summary>
    ''' Adds one ScheduleTCS header row (id 955) under return row 1, then one TCS row and one
    ''' collector row per nonzero TCS record.
    ''' </summary>
    Public Sub ScheduleTCS_Details(ByRef das As DataSet)
        TCS_2015 = 0


        ' Both ids start here and rise together once per written record, so each TCS row, its
        ' collector row and any address row share a step.
        Dim TCS_Id As Double = 359
        Dim EmployerOrDeductorOrCollectDetl_Id As Double = 358
        Dim dt As New DataTable
        dt = das.Tables("ScheduleTCS")

        Dim dr As DataRow
        Dim dt1 As New DataTable
        dt1 = das.Tables("TCS")

        Dim dr1 As DataRow
        Dim dt2 As New DataTable
        dt2 = das.Tables("EmployerOrDeductorOrCollectDetl")

        Dim dr2 As DataRow
        Dim dt3 As New DataTable
        dt3 = das.Tables("AddressDetail")

        Dim dr3 As DataRow
        'tcs
        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' bank_amt is compared as text here, so a value like '0.00' still comes back; the Val
        ' checks below drop such records.
        rs.Open("select * from ret_taxes where bank_amt <> '0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TCS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            If Val(rs.Fields("bank_amt").Value & "") = 0 Then

            Else


                dr = dt.NewRow
                dr("ScheduleTCS_Id") = Val(955)
                dr(ITRNO & "_Id") = Val(1)
                dt.Rows.Add(dr)

                Do While Not rs.EOF
                    If Val(rs.Fields("bank_amt").Value & "") = 0 Then

                    Else
                        dr1 = dt1.NewRow
                        dr1("TotalTCS") = Val(rs.Fields("bank_amt").Value & "")
                        dr1("AmtTCSClaimedThisYear") = Val(rs.Fields("last_amt").Value & "")
                        ' Running total of the amounts claimed this year across every written
                        ' record; it is reset to 0 at the start of this method.
                        TCS_2015 = TCS_2015 + Val(rs.Fields("last_amt").Value & "")
                        dr1("TCS_Id") = Val(TCS_Id)
                        dr1("ScheduleTCS_Id") = Val(955)
                        dt1.Rows.Add(dr1)


                        dr2 = dt2.NewRow

                        dr2("TAN") = rs.Fields("tan").Value
                        dr2("EmployerOrDeductorOrCollecterName") = rs.Fields("name_bank").Value & ""
                        ' Glyear's first four characters give the assessment year, e.g. "2010-11"
                        ' gives 2010. Val of a non-numeric start gives 0, which counts as before
                        ' 2011. Only then does the detail row get its own id, so that an address
                        ' row can point to it.
                        If Val(Mid(Glyear, 1, 4)) < 2011 Then dr2("EmployerOrDeductorOrCollectDetl_Id") = Val(EmployerOrDeductorOrCollectDetl_Id)
                        dr2("TCS_Id") = Val(TCS_Id)
                        dt2.Rows.Add(dr2)

                        If Val(Mid(Glyear, 1, 4)) < 2011 Then
                            dr3 = dt3.NewRow
                            dr3("AddrDetail") = rs.Fields("add_bank1").Value & ""
                            dr3("CityOrTownOrDistrict") = rs.Fields("add_bank2").Value & ""
                            dr3("StateCode") = GetStateCode(rs.Fields("state").Value & "")
                            dr3("PinCode") = Val(rs.Fields("pin").Value & "")
                            dr3("EmployerOrDeductorOrCollectDetl_Id") = Val(EmployerOrDeductorOrCollectDetl_Id)
                            dt3.Rows.Add(dr3)
                        End If
                        ' Ids advance only for records actually written, so they stay consecutive
                        ' when zero amounts are skipped.
                        EmployerOrDeductorOrCollectDetl_Id = EmployerOrDeductorOrCollectDetl_Id + 1
                        TCS_Id = TCS_Id + 1
                    End If
                    rs.MoveNext()
                Loop
            End If
        End If
        rs.Close()
        rs = Nothing


    End Sub

    Public Function ChkSecCode(ByVal TempSec As String, ByVal TempRate As Double) As String

        ' Any section and rate pair not matched below, including an empty section, returns this
        ' default.
        ChkSecCode = "1A"

        If TempSec = "111A" Then
            ChkSecCode = "1A"
        ElseIf TempSec = "112" And TempRate = 20 Then
            ChkSecCode = "21"
        ElseIf TempSec = "112" And TempRate = 10 Then
            ChkSecCode = "22"
        ElseIf TempSec = "115BB" And TempRate = 30 Then
            ChkSecCode = "5BB"
        ElseIf TempSec = "115BBJ" And TempRate = 30 Then
            ChkSecCode = "5BBJ"
        ElseIf TempSec = "5BBD" And TempRate = 15 Then
            ChkSecCode = "5BBD"
        ElseIf TempSec = "115BBE" And TempRate = 30 Then
            ChkSecCode = "5BBE"
        ElseIf TempSec = "112A" And TempRate = 10 Then
            ChkSecCode = "2A"
        ElseIf TempSec = "DTAAOS" Or TempSec = "DTAA" Or TempSec = "DTAAOS" Or TempSec = "4A1" Or TempSec = "5A1b2" Or TempSec = "7A" Or TempSec = "5A1b1" Or TempSec = "5A1a" Then
            ChkSecCode = TempSec
            ' Only Glyear's first four characters are read, so "2019-20" gives 2019; a non-numeric
            ' start gives 0 and keeps the older spelling.
            If ChkSecCode = "DTAA" And Val(Mid(Glyear, 1, 4)) >= 2019 Then
                ChkSecCode = "DTAAOS"
            End If

            If ChkSecCode = "5A1a" And Val(Mid(Glyear, 1, 4)) >= 2019 Then
                ChkSecCode = "5A1ai"
            End If
        Else

        End If
    End Function

    Public Function GetStateCode(ByVal stName As String) As String

        ' Matching ignores case and surrounding spaces.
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
            ' Both spellings map to the same code.
            Case "UTTARAKHAND"
                GetStateCode = "34"
            Case "JHARKHAND"
                GetStateCode = "35"
            Case "TELANGANA"
                GetStateCode = "36"
            Case "FOREIGN"
                GetStateCode = "99"

            Case Else
                ' Unmatched names return "0", not a two-digit code. Spelling must match exactly,
                ' for example "&" rather than "AND".
                GetStateCode = "0"
        End Select

    End Function

End Class
