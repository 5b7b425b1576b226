' Fills the general-information part of a return into the caller's DataSet from one assessee
' record in the ret_1 table and several typed rows of the efile table, all selected by the global
' Glcode over Connection2. Rows are linked by fixed literal ids: the PartA_GEN1 row is 2,
' PersonalInfo is 3, Address is 4 and FilingStatus is 5, and each child row stores its parent's
' id. Most fields are switched on the assessment year, taken as the numeric value of the first
' four characters of Glyear. The method also leaves values in shared fields (TempDOB, GLStatus,
' GLName, GlRetType, GLR_STATUS, TempReturnType).
Partial Public Class clsMain

  ''' <summary>
  ''' The DataSet must already hold tables with every name used here, because das.Tables returns
  ''' Nothing for an unknown name and the later NewRow call on it would fail.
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


    ' The root row is added before any query runs, so it exists even when no ret_1 record matches;
    ' its parent link column name is ITRNO followed by "_Id", set to 1.
    INSERTRow_PartA_GEN1 = TABLE_PartA_GEN1.NewRow
    INSERTRow_PartA_GEN1.Item("PartA_GEN1_Id") = Val("2")
    INSERTRow_PartA_GEN1.Item(ITRNO & "_Id") = Val("1")
    TABLE_PartA_GEN1.Rows.Add(INSERTRow_PartA_GEN1)

    Dim rs As New ADODB.Recordset
    rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
    Dim rs19 As New ADODB.Recordset
    rs19.CursorLocation = ADODB.CursorLocationEnum.adUseClient

    ' Single quotes in Glcode are doubled so the code stays inside the SQL string literal;
    ' client-side cursors are used throughout so RecordCount gives a real count for the checks
    ' that follow.
    rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
    Dim rs_lineno As New ADODB.Recordset
    rs_lineno.CursorLocation = ADODB.CursorLocationEnum.adUseClient

    ' With no matching record only the root row is written; with several, only the first is used.
    If rs.RecordCount > 0 Then
      rs.MoveFirst()
      INSERTRow_PersonalInfo = TABLE_PersonalInfo.NewRow
      INSERTRow_PersonalInfo.Item("PAN") = rs("pan").Value
      INSERTRow_PersonalInfo.Item("DOB") = MdaDate(rs("dob").Value & "")
      TempDOB = rs("dob").Value & ""
      ' Before 2019 EmployerCategory starts as NA; for individuals the emp_cate lookup below may
      ' replace it.
      If Val(Mid(Glyear, 1, 4)) < 2019 Then
        INSERTRow_PersonalInfo.Item("EmployerCategory") = "NA"
      End If


      'emp_cate

      If (rs("status").Value & "") = "01" Then
        ' Status "01" is treated as an individual (I); before 2018 gender code 1 gives M and any
        ' other value gives F.
        If Val(Mid(Glyear, 1, 4)) < 2018 Then
          INSERTRow_PersonalInfo.Item("Gender") = IIf(Val(rs("gender").Value) = 1, "M", "F")
        End If
        INSERTRow_PersonalInfo.Item("Status") = "I"
        ' emp_cate 1 maps to GOV, 2 to PSU and 3 to OTH; any other value keeps the NA default.
        rs19.Open("select emp_cate from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If rs19.RecordCount > 0 Then
          rs19.MoveFirst()

          If Val(Mid(Glyear, 1, 4)) < 2019 Then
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
        ' Any other status is written as H, with gender X before 2018 and EmployerCategory NA
        ' before 2019.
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
      ' The raw status code is kept in GLStatus, which the 2019 residential-condition lookup below
      ' tests.
      GLStatus = rs("status").Value & ""
      If (rs("status").Value & "") = "01" Then
        INSERTRow_AssesseeName.Item("FirstName") = rs("f_name1").Value
        INSERTRow_AssesseeName.Item("MiddleName") = rs("f_name2").Value
        INSERTRow_AssesseeName.Item("SurNameOrOrgName") = rs("f_name3").Value

        ' Each join is trimmed so an empty part leaves no double space: first "A", middle empty,
        ' last "B" gives "A " trimmed to "A", then "A B".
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
      ' A state whose code has a numeric value of 0 (blank or unmapped) shows a message and End
      ' stops the whole application at once, so no later table is filled.
      If Val(GetStateCode(rs("add6").Value & "")) <> 0 Then
        INSERTRow_Address.Item("StateCode") = GetStateCode(rs("add6").Value)
      Else
        MsgBox("Please fill the State in Assessee Address correctly...", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "XML Generator Error :- ZALVERIX-1")
        End
      End If


      If Val(Mid(Glyear, 1, 4)) >= 2013 Then
        ' rs19 can still be open from the emp_cate query when that query found no rows, so it is
        ' closed before reuse.
        If rs19.State = ADODB.ObjectStateEnum.adStateOpen Then
          rs19.Close()
        End If
        ' From 2013 the country code is the txt3 of the efile COUN row; with no row the column
        ' stays unset.
        rs19.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='COUN'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If rs19.RecordCount > 0 Then
          INSERTRow_Address.Item("CountryCode") = rs19.Fields("txt3").Value
        End If
        rs19.Close()

      End If

      ' Val keeps only the leading numeric part of the pincode, giving 0 when it starts with a
      ' non-digit.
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


      ' A Phone row is written only when the STD code or the number is non-empty, and it hangs off
      ' address id 4.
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
      ' Before 2011 r_sec is copied as is; later, an original return maps r_sec "C" to "16" and
      ' keeps other values, while a revised return gets "17" from 2012 and "16" in 2011.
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


      ' TempReturnType is set only for section 18 and otherwise keeps whatever value it already
      ' had.
      If rs("r_sec").Value = "18" Then
        TempReturnType = "18"
      End If
      If Val(Mid(Glyear, 1, 4)) < 2019 Then

        ' Before 2019 ReturnType is O for ori_rev "1" and R otherwise; in 2018 alone an efile
        ' NewRetSec row replaces it with its txt1, and txt1 "T" also copies the original receipt
        ' number and date.
        INSERTRow_FilingStatus.Item("ReturnType") = IIf(rs("ori_rev").Value = "1", "O", "R")

        If Val(Mid(Glyear, 1, 4)) = 2018 Then
          Dim rsG As New ADODB.Recordset
          rsG.CursorLocation = ADODB.CursorLocationEnum.adUseClient
          rsG.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='NewRetSec'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
          If rsG.RecordCount > 0 Then
            INSERTRow_FilingStatus.Item("ReturnType") = rsG.Fields("txt1").Value & ""
            If (rsG.Fields("txt1").Value & "") = "T" Then
              INSERTRow_FilingStatus.Item("ReceiptNo") = rs("rev_rect").Value
              INSERTRow_FilingStatus.Item("OrigRetFiledDate") = MdaDate(rs("rev_date").Value & "")

            End If
          End If
          rsG.Close()

        End If


        ' GlRetType takes the final ReturnType, including the 2018 override; from 2019 the column
        ' is not written and GlRetType is derived straight from ori_rev.
        GlRetType = INSERTRow_FilingStatus.Item("ReturnType")


      Else
        GlRetType = IIf(rs("ori_rev").Value = "1", "O", "R")

      End If
      ' For every non-original return the receipt number and original filing date are set in any
      ' year, overwriting the same values possibly copied in the 2018 branch.
      If rs("ori_rev").Value <> "1" Then
        INSERTRow_FilingStatus.Item("ReceiptNo") = rs("rev_rect").Value
        INSERTRow_FilingStatus.Item("OrigRetFiledDate") = MdaDate(rs("rev_date").Value & "")
      End If

      ' Q_ResidenT 1, 2 and 3 map to RES, NRI and NOR, with ConditionsResStatus 1, 5 and 4 from
      ' 2019; GLR_STATUS is set only for 2 and 3, so a resident leaves it unchanged.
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
      ' TaxStatus is taken from the efile TAXS row only for years 2012 to 2018.
      If Val(Mid(Glyear, 1, 4)) >= 2012 And Val(Mid(Glyear, 1, 4)) < 2019 Then
        rs_lineno.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='TAXS'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If rs_lineno.RecordCount > 0 Then INSERTRow_FilingStatus.Item("TaxStatus") = rs_lineno.Fields("txt1").Value
        rs_lineno.Close()
      End If

      ' From 2019, for non-individuals, an efile New_Resi row's txt1 replaces the
      ' ConditionsResStatus chosen above.
      If Val(Mid(Glyear, 1, 4)) >= 2019 And GLStatus <> "01" Then
        rs_lineno.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='New_Resi'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If rs_lineno.RecordCount > 0 Then
          rs_lineno.MoveFirst()
          INSERTRow_FilingStatus.Item("ConditionsResStatus") = rs_lineno.Fields("txt1").Value
        End If
        rs_lineno.Close()
      End If

      ' The flag is Y only for q_rep "1", the same test that decides below whether an AssesseeRep
      ' row is written.
      INSERTRow_FilingStatus.Item("AsseseeRepFlg") = IIf(rs("q_rep").Value = "1", "Y", "N")
      INSERTRow_FilingStatus.Item("FilingStatus_Id") = Val("5")
      INSERTRow_FilingStatus.Item("PartA_GEN1_Id") = Val("2")
      If Val(Mid(Glyear, 1, 4)) >= 2013 Then
        INSERTRow_FilingStatus.Item("PortugeseCC5A") = "N"

      End If

      If Val(Mid(Glyear, 1, 4)) >= 2018 Then
        INSERTRow_FilingStatus.Item("BenefitUs115HFlg") = "N"
      End If

      ' Any efile 94A row for the code turns this default N into Y, but only from 2014.
      If Val(Mid(Glyear, 1, 4)) >= 2014 And Val(Mid(Glyear, 1, 4)) < 2019 Then
        INSERTRow_FilingStatus.Item("NotifiedUs94AFlg") = "N"
      End If
      rs19.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '94A'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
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
      ' From 2020 SeventhProvisio139 defaults to N; an R139_2020 row sets it from txt1, and when
      ' that is "Y" the three sub-flags come from txt2 to txt4, each with its amount from num2 to
      ' num4 written only when that flag is "Y".
      If Val(Mid(Glyear, 1, 4)) >= 2020 Then

        INSERTRow_FilingStatus.Item("SeventhProvisio139") = "N"

        rs_other136.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type = 'R139_2020'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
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



        rs_other136.Close()
      End If


      TABLE_FilingStatus.Rows.Add(INSERTRow_FilingStatus)

      ' The representative row is a child of FilingStatus id 5; from 2019 its capacity is fixed at
      ' O.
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
    ' rs is closed whether or not a record was found.
    rs.Close()
    rs = Nothing
  End Sub
End Class
