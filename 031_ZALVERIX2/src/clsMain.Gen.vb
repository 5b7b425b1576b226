' The clsMain members this ITR-2 program calls that no ITR-2 file in the repo holds, taken from
' their nearest versions (table root key ZALVERIX2_Id, connection con): GetStateCode, CreationInfo_Details
' and Form_ZALVERIX2_Details from 030_ZALVERIX1JSON/src/clsMain.vb; PartB_TI_Details from
' 033_ZALVERIX3JSON/src/clsMain.ScheduleTCS_PartB_TI.vb; ScheduleHP_Details from 038_ZALVERIX5/src/clsMain.ScheduleHP.vb.
' PartA_GEN1_Details is built from 033_ZALVERIX3JSON/src/clsMain.PartA_GEN1.vb itself (linked).
Imports ADODB
Partial Public Class clsMain
    ''' <summary>
    ''' Maps a state name to its two-digit code. The match ignores case and outer spaces but needs
    ''' the exact spelling, such as "TAMILNADU" or "WESTBENGAL" with no space.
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
            ' Both names for this state give the same code.
            Case "UTTARAKHAND"
                Return "34"
            Case "JHARKHAND"
                Return "35"
            Case "TELANGANA"
                Return "36"
            Case "FOREIGN"
                Return "99"
            ' Callers treat "0" as "state not recognised", usually by testing Val of the result
            ' against 0.
            Case Else
                Return "0"
        End Select
    End Function
    ''' <summary>
    ''' Adds the single CreationInfo row. Every year test takes the first four characters of GlYear,
    ''' so "2019-20" is read as 2019.
    ''' </summary>
    Sub CreationInfo_Details(ByRef das As DataSet)
        Dim tb As New DataTable
        tb = das.Tables("CreationInfo")

        Dim NRow As DataRow

        NRow = tb.NewRow
        ' Before 2018 the version is "1.0", for 2018 it is "1.1", and after that it is "R1".
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            NRow("SWVersionNo") = "1.0"
        ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
            NRow("SWVersionNo") = "1.1"
        Else
            NRow("SWVersionNo") = "R1"
        End If
        ' Years before 2015 fall through to "AA".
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
        ' Single quotes in the client code are doubled so the code stays inside the SQL string
        ' literal.
        rsTemp.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Without a ret_1 row there is no verification date. The program shows a message and ends
        ' at once, and no CreationInfo row is added.
        If rsTemp.RecordCount > 0 Then
            rsTemp.MoveFirst()
            ' Appending "" turns a null date into an empty string before MdaDate sees it.
            NRow("XMLCreationDate") = MdaDate(rsTemp.Fields("ver_date").Value & "")
        Else
            MsgBox("Please Fill verification Date." & vbNewLine & "e-Return can not be generated.", MsgBoxStyle.Information, "XML Generator :- ZALVERIX-2")
            End
        End If
        rsTemp.Close()
        rsTemp = Nothing

        NRow("IntermediaryCity") = "NEW DELHI"
        ' Digest is written only from 2015 onward.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then NRow("Digest") = "-"
        ' ZALVERIX2_Id 1 is the key every other top-level row in this class uses to attach to the
        ' return.
        NRow("ZALVERIX2_Id") = Val("1")

        tb.Rows.Add(NRow)

    End Sub

    Sub Form_ZALVERIX2_Details(ByRef das As DataSet)
        Dim tb As New DataTable
        tb = das.Tables("Form_ZALVERIX2")
        Dim NRow As DataRow
        NRow = tb.NewRow
        NRow("FormName") = "ZALVERIX-2"
        If GlYear = "2007-08" Then
            NRow("Description") = "INDIAN INCOME TAX RETURN"
        Else
            NRow("Description") = "For Individuals and HUFs not having income from profits and gains of business or profession"
        End If
        Dim s As String()
        ' AssessmentYear is the part before the hyphen, so "2019-20" gives "2019". A year with no
        ' hyphen is written whole.
        s = Split(GlYear, "-")
        NRow("AssessmentYear") = s(0)
        NRow("SchemaVer") = "Ver1.0"
        NRow("FormVer") = IIf(GlYear = "2007-08", "1.0", "Ver1.0")

        ' These overrides must come after the default SchemaVer above. Only 2018 and 2019 get
        ' "Ver1.1".
        If Val(Mid(GlYear, 1, 4)) = 2018 Then NRow("SchemaVer") = "Ver1.1"
        If Val(Mid(GlYear, 1, 4)) = 2019 Then NRow("SchemaVer") = "Ver1.1"

        NRow("ZALVERIX2_Id") = Val("1")

        tb.Rows.Add(NRow)

    End Sub
    Public Sub PartB_TI_Details(ByRef das As DataSet)
        Dim rs1 As New Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient

        Dim dt As New DataTable
        dt = das.Tables("PartB-TI")
        Dim dr As DataRow

        Dim dt1 As New DataTable
        dt1 = das.Tables("ProfBusGain")
        Dim dr1 As DataRow

        Dim dt2 As New DataTable
        dt2 = das.Tables("CapGain")
        Dim dr2 As DataRow

        Dim dt3 As New DataTable
        dt3 = das.Tables("ShortTerm")
        Dim dr3 As DataRow

        Dim dt4 As New DataTable
        dt4 = das.Tables("LongTerm")
        Dim dr4 As DataRow

        Dim dt5 As New DataTable
        dt5 = das.Tables("IncFromOS")
        Dim dr5 As DataRow

        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            dr = dt.NewRow
            dr("Salaries") = Val(rs.Fields("fig_sal").Value & "")
            dr("IncomeFromHP") = Val(rs.Fields("fig_hp").Value & "")
            dr("TotalTI") = Val(rs.Fields("fig_tot_heads").Value & "")
            dr("CurrentYearLoss") = Val(rs.Fields("fig_loss_set").Value & "")
            dr("BalanceAfterSetoffLosses") = Val(rs.Fields("fig_bal_loss").Value & "")
            dr("BroughtFwdLossesSetoff") = Val(rs.Fields("fig_bf_loss_set").Value & "")
            dr("GrossTotalIncome") = Val(rs.Fields("fig_gti").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                dr("IncChargeableTaxSplRates") = Val(rs.Fields("fig_fbt_payable").Value & "")
                dr("IncChargeTaxSplRate111A112") = Val(rs.Fields("fig_fbt_payable").Value & "")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' rs1 must be closed before the LTCG query reopens it, because ADODB cannot open a
                ' recordset that is already open.
                rs1.Open("Select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='SITOT'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    rs1.MoveFirst()
                    ' This runs after the 2013 assignment, so from 2018 a SITOT entry overrides
                    ' fig_fbt_payable; without one the fig_fbt_payable value stays.
                    dr("IncChargeTaxSplRate111A112") = Val(rs1.Fields("txt1").Value & "")
                End If
                rs1.Close()
            End If
            dr("DeductionsUnderScheduleVIA") = Val(rs.Fields("fig_ded").Value & "")
            dr("TotalIncome") = Val(rs.Fields("fig_ti").Value & "")

            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                dr("DeemedIncomeUs115JC") = Val(rs.Fields("fig_fbt_tax_paid").Value & "")
            End If

            dr("NetAgricultureIncomeOrOtherIncomeForRate") = Val(rs.Fields("fig_agri").Value & "")
            dr("AggregateIncome") = Val(rs.Fields("fig_total").Value & "")
            dr("LossesOfCurrentYearCarriedFwd") = Val(rs.Fields("fig_cf_loss").Value & "")
            ' The PartB-TI id 6 links the ProfBusGain, CapGain and IncFromOS rows. CapGain_Id 7
            ' links the ShortTerm and LongTerm rows.
            dr("PartB-TI_Id") = Val(6)
            dr("ZALVERIX2_Id") = Val(1)
            dt.Rows.Add(dr)


            ' ProfBusGain is filled only before 2018.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then

            dr1 = dt1.NewRow
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dr1("ProfGainNoSpecBus") = Val(rs.Fields("fig_3i").Value & "")
                dr1("ProfGainSpecBus") = Val(rs.Fields("fig_3ii").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then dr1("ProfGainSpecifiedBus") = 0
            End If
            dr1("TotProfBusGain") = Val(rs.Fields("fig_pgbp").Value & "")
            dr1("PartB-TI_Id") = Val(6)
            dt1.Rows.Add(dr1)

            End If


            dr2 = dt2.NewRow
            ' Before 2012 the long-term total sits on CapGain. From 2012 it moves to its own
            ' LongTerm row.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then dr2("LongTerm") = Val(rs.Fields("fig_l_cap1").Value & "")
            dr2("TotalCapGains") = Val(rs.Fields("fig_total_cap").Value & "")
            dr2("CapGain_Id") = Val(7)
            dr2("PartB-TI_Id") = Val(6)
            dt2.Rows.Add(dr2)

            dr3 = dt3.NewRow
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dr3("ShortTermUs111A") = Val(rs.Fields("fig_s_cap1").Value & "")
                dr3("ShortTermOther") = Val(rs.Fields("fig_s_cap2").Value & "")
            Else
                dr3("ShortTerm15Per") = Val(rs.Fields("fig_s_cap1").Value & "")
                dr3("ShortTerm30Per") = 0
                dr3("ShortTermAppRate") = Val(rs.Fields("fig_s_cap2").Value & "")
            End If
            dr3("TotalShortTerm") = Val(rs.Fields("fig_s_cap3").Value & "")
            dr3("CapGain_Id") = Val(7)
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                dr3("ShortTermSplRateDTAA") = 0
            End If
            dt3.Rows.Add(dr3)


            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                dr4 = dt4.NewRow
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    ' Zeros go in first so these fields are filled even when no LTCG efile row
                    ' exists.
                    dr4("LongTermIndexation") = 0
                    dr4("LongTermWOIndexation") = 0
                Else
                    dr4("LongTerm10Per") = 0
                    dr4("LongTerm20Per") = 0
                End If
                dr4("TotalLongTerm") = Val(rs.Fields("fig_l_cap1").Value & "")
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    If Val(Mid(GlYear, 1, 4)) < 2014 Then
                        dr4("LongTermIndexation") = Val(rs1.Fields("num1").Value & "")
                        dr4("LongTermWOIndexation") = Val(rs1.Fields("num2").Value & "")
                    Else
                        ' The efile columns swap meaning by year: before 2014 num1 is with
                        ' indexation and num2 without; from 2014 num2 is the 10% figure and num1
                        ' the 20% figure.
                        dr4("LongTerm10Per") = Val(rs1.Fields("num2").Value & "")
                        dr4("LongTerm20Per") = Val(rs1.Fields("num1").Value & "")
                    End If
                End If
                rs1.Close()
                dr4("CapGain_Id") = Val(7)
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    dr4("LongTermSplRateDTAA") = 0
                End If
                dt4.Rows.Add(dr4)
            End If

            dr5 = dt5.NewRow
            dr5("OtherSrcThanOwnRaceHorse") = Val(rs.Fields("fig_Other_other").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                ' fig_fbt_refund feeds the lottery field in 2013 only and the special-rate field
                ' from 2014 on.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    dr5("WinLotteriesRacesGambling") = Val(rs.Fields("fig_fbt_refund").Value & "")
                Else
                    dr5("IncChargblSplRate") = Val(rs.Fields("fig_fbt_refund").Value & "")
                End If
            End If
            dr5("FromOwnRaceHorse") = Val(rs.Fields("fig_other_race").Value & "")
            dr5("TotIncFromOS") = Val(rs.Fields("fig_other").Value & "")
            dr5("PartB-TI_Id") = Val(6)
            dt5.Rows.Add(dr5)
        End If
        rs.Close()
        rs = Nothing

    End Sub

    Public Sub ScheduleHP_Details(ByRef das As DataSet)

        Dim dt11 As DataTable
        Dim dt2 As DataTable
        Dim dt1a As DataTable
        Dim rstGen As New Recordset
        Dim rstGen1 As New Recordset
        Dim drHP As DataRow
        Dim drproA As DataRow
        Dim drproperty As DataRow
        Dim RentdetailTable As DataTable
        Dim CoOwnerTable As DataTable
        Dim Rentdetailrow As DataRow
        Dim CoOwnerRow As DataRow
        Dim TenantTable As DataTable
        Dim drTenant As DataRow

        ' A client-side static cursor gives RecordCount an actual count, which the early exit
        ' below depends on.
        rstGen.CursorLocation = CursorLocationEnum.adUseClient
        rstGen1.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so the value stays inside the SQL literal.
        rstGen.Open("select * from ret_house where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' With no saved records, the dataset is left untouched.
        If rstGen.RecordCount = 0 Then
            rstGen.Close()
            Exit Sub
        End If
        Dim serialNo As Double

        ' Property ids start at 17 so that HPSNO = serialNo - 16 numbers the properties 1, 2, 3.
        ' The ScheduleHP row uses id 16.
        serialNo = 17
        dt11 = New DataTable
        dt11 = das.Tables("ScheduleHP")
        dt2 = New DataTable
        dt2 = das.Tables("PropertyDetails")
        RentdetailTable = New DataTable
        RentdetailTable = das.Tables("Rentdetails")
        dt1a = New DataTable
        dt1a = das.Tables("AddressDetail")
        CoOwnerTable = New DataTable
        CoOwnerTable = das.Tables("CoOwners")

        TenantTable = New DataTable
        TenantTable = das.Tables("TenantDetails")

        ' The totals are read from the last record. When fig_347 is zero, no summary row and no
        ' property rows are written at all.
        rstGen.MoveLast()
        If Val(rstGen.Fields("fig_347").Value & "") <> 0 Then
            drHP = dt11.NewRow()
            drHP("RentOfEarlierYrSec25AandAA") = Val(rstGen.Fields("fig_335").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2017 Then drHP("RentArearsSec25BAfter30pcDeduct") = Val(rstGen.Fields("fig_338").Value & "")
            drHP("TotalIncomeChargeableUnHP") = Val(rstGen.Fields("fig_347").Value & "")
            drHP("ScheduleHP_Id") = Val("16")
            drHP("ZALVERIX2_Id") = Val("1")
            dt11.Rows.Add(drHP)

            ' The cursor must go back to the start after MoveLast, or the loop would see only the
            ' last record.
            rstGen.MoveFirst()
            Do While Not rstGen.EOF
                ' Records with both fig_11_h1 and fig_7_h1 at zero are skipped without using a
                ' serial number, so the ids stay consecutive.
                If Val(rstGen.Fields("fig_11_h1").Value & "") <> 0 Or Val(rstGen.Fields("fig_7_h1").Value & "") <> 0 Then
                    drproperty = dt2.NewRow
                    If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                        drproperty("HPSNO") = serialNo - 16
                        If Val(rstGen.Fields("Co_Owner_Share").Value & "") <> 0 Then
                            drproperty("PropCoOwnedFlg") = "YES"
                            drproperty("AssessePercentShareProp") = Val(rstGen.Fields("Co_Owner_Share").Value & "")
                        Else
                            drproperty("PropCoOwnedFlg") = "NO"
                            ' With no co-owner share recorded, the assessee is reported as owning
                            ' the whole property.
                            drproperty("AssessePercentShareProp") = "100"
                        End If
                    End If

                    If Trim((rstGen.Fields("ten_name").Value & "")) <> "" Then
                        drproperty("ifLetOut") = "Y"
                    Else
                        drproperty("ifLetOut") = "N"
                    End If

                    ' Before 2015 the tenant goes on the property row. From 2015 it goes in
                    ' TenantDetails instead, always as tenant number 1.
                    If Val(Mid(GlYear, 1, 4)) < 2015 Then
                        drproperty("NameofTenant") = rstGen.Fields("ten_name").Value & ""
                        If Trim((rstGen.Fields("ten_pan").Value & "")) <> "" Then drproperty("PANofTenant") = rstGen.Fields("ten_pan").Value & ""
                    End If
                    drproperty("PropertyDetails_Id") = Val(serialNo)
                    drproperty("ScheduleHP_Id") = Val("16")
                    ' From 2018, an empty tenant name replaces the "N" set above with "D". This
                    ' check does not trim, unlike the one above.
                    If (rstGen.Fields("ten_name").Value & "" = "") And Val(Mid(GlYear, 1, 4)) >= 2018 Then drproperty("ifLetOut") = "D"
                    dt2.Rows.Add(drproperty)

                    If (rstGen.Fields("ten_name").Value & "" <> "") And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        drTenant = TenantTable.NewRow
                        drTenant("TenantSNo") = "1"
                        drTenant("NameofTenant") = rstGen.Fields("ten_name").Value & ""
                        If Trim((rstGen.Fields("ten_pan").Value & "")) <> "" Then drTenant("PANofTenant") = rstGen.Fields("ten_pan").Value & ""
                        drTenant("PropertyDetails_Id") = Val(serialNo)
                        TenantTable.Rows.Add(drTenant)
                    End If


                    Rentdetailrow = RentdetailTable.NewRow
                    Rentdetailrow("AnnualLetableValue") = Val(rstGen.Fields("fig_3_h1").Value & "")
                    Rentdetailrow("RentNotRealized") = Val(rstGen.Fields("fig_4_h1").Value & "")
                    Rentdetailrow("LocalTaxes") = Val(rstGen.Fields("fig_5_h1").Value & "")
                    Rentdetailrow("TotalUnrealizedAndTax") = Val(rstGen.Fields("fig_6_h1").Value & "")
                    Rentdetailrow("BalanceALV") = Val(rstGen.Fields("fig_7_h1").Value & "")
                    ' In 2014 the owned-property value reuses fig_7_h1, and from 2015 it comes
                    ' from fig_3_h2. Before 2014 the column is left unset.
                    If Val(Mid(GlYear, 1, 4)) = 2014 Then
                        Rentdetailrow("AnnualOfPropOwned") = Val(rstGen.Fields("fig_7_h1").Value & "")
                    ElseIf Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        Rentdetailrow("AnnualOfPropOwned") = Val(rstGen.Fields("fig_3_h2").Value & "")
                    End If
                    Rentdetailrow("ThirtyPercentOfBalance") = Val(rstGen.Fields("fig_8_h1").Value & "")
                    Rentdetailrow("IntOnBorwCap") = Val(rstGen.Fields("fig_9_h1").Value & "")
                    Rentdetailrow("TotalDeduct") = Val(rstGen.Fields("fig_10_h1").Value & "")
                    Rentdetailrow("IncomeOfHP") = Val(rstGen.Fields("fig_11_h1").Value & "")
                    Rentdetailrow("PropertyDetails_Id") = Val(serialNo)
                    RentdetailTable.Rows.Add(Rentdetailrow)

                    drproA = dt1a.NewRow()
                    drproA("AddrDetail") = rstGen.Fields("add_H1").Value & ""
                    drproA("CityOrTownOrDistrict") = rstGen.Fields("City").Value & ""
                    drproA("StateCode") = GetStateCode((rstGen.Fields("state").Value & ""))
                    ' A blank pin leaves PinCode unset rather than writing an empty string.
                    If Trim((rstGen.Fields("pin").Value & "")) <> "" Then drproA("PinCode") = Trim((rstGen.Fields("pin").Value & ""))
                    drproA("PropertyDetails_Id") = Val(serialNo)
                    dt1a.Rows.Add(drproA)

                    If Val(Mid(GlYear, 1, 4)) >= 2012 Then

                        ' Co-owners 1 to 4 are written only when the name is non-empty. PAN and
                        ' share are copied as text without checks.
                        If (rstGen.Fields("Co1_1").Value & "") <> "" Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "1"
                            CoOwnerRow("NameCoOwner") = rstGen.Fields("Co1_1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen.Fields("Co1_2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen.Fields("Co1_3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If

                        If (rstGen.Fields("Co2_1").Value & "") <> "" Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "2"
                            CoOwnerRow("NameCoOwner") = rstGen.Fields("Co2_1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen.Fields("Co2_2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen.Fields("Co2_3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If

                        If (rstGen.Fields("Co3_1").Value & "") <> "" Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "3"
                            CoOwnerRow("NameCoOwner") = rstGen.Fields("Co3_1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen.Fields("Co3_2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen.Fields("Co3_3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If

                        If (rstGen.Fields("Co4_1").Value & "") <> "" Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "4"
                            CoOwnerRow("NameCoOwner") = rstGen.Fields("Co4_1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen.Fields("Co4_2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen.Fields("Co4_3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If

                        'CO5
                        rstGen1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CO5'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        ' The CO5 and CO6 queries filter only on code and type, so the same fifth
                        ' and sixth co-owners are attached to every included property.
                        If rstGen1.RecordCount > 0 Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "5"
                            CoOwnerRow("NameCoOwner") = rstGen1.Fields("txt1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen1.Fields("txt2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen1.Fields("txt3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If
                        ' The recordset must be closed before it is reopened for CO6 and on the
                        ' next property, because Open on an already open recordset raises an
                        ' error.
                        rstGen1.Close()

                        'CO6
                        rstGen1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CO6'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        If rstGen1.RecordCount > 0 Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "6"
                            CoOwnerRow("NameCoOwner") = rstGen1.Fields("txt1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen1.Fields("txt2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen1.Fields("txt3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If
                        rstGen1.Close()

                    End If
                    serialNo += 1
                End If
                rstGen.MoveNext()
            Loop
        End If

        rstGen.Close()
        rstGen = Nothing
    End Sub

End Class
