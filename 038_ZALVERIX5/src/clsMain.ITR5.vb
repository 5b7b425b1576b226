Imports ADODB

' clsMain members that FillMainForm/FillMainForm2019 call and 038 lacks, taken from the suite's models with
' the return's id column ZALVERIX5_Id: ScheduleHP_Details_2017 from the VB translation of 034's C#
' (035_RENTEREN/src/clsMain.ScheduleS_HP.vb, which also holds a ScheduleHP_Details this class already has),
' ScheduleIT_Details and ScheduleTDS3_Details from 041's clsMain. ScheduleTDS2_Details is 033's clsMain.ScheduleTDS2.vb,
' built here (its rows carry UniqueTDSCerNo and DeductedYr, the six lines edfunGeneral_TDS2_2014 moves).
Partial Public Class clsMain

    Public Sub ScheduleHP_Details_2017(ByRef das As DataSet)
        Dim TblScheduleHP, TblTenantDetails As DataTable
        Dim TblAddressDetailWithZipCode, TblRentdetails, TblCoOwners As DataTable
        Dim TblPropertyDetails As DataTable
        Dim dr, dr_171, dr_Co As DataRow
        Dim rsh As ADODB.Recordset = New ADODB.RecordsetClass()
        rsh.CursorLocation = ADODB.CursorLocationEnum.adUseServer
        Dim rsh1 As ADODB.Recordset = New ADODB.RecordsetClass()
        rsh1.CursorLocation = ADODB.CursorLocationEnum.adUseServer

        ' Apostrophes in the client code are doubled so the value stays inside the SQL literal.
        rsh.Open("select * from ret_house where code = '" & Trim(Glcode).Replace("'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsh.RecordCount = 0 Then
        Else
            ' DHPS links each property's child rows; HPSNO is DHPS - 16 (first property 101, key 117).
            Dim DHPS As Double = 117
            TblScheduleHP = New DataTable
            TblScheduleHP = das.Tables("ScheduleHP")
            TblPropertyDetails = New DataTable
            TblPropertyDetails = das.Tables("PropertyDetails")
            TblRentdetails = New DataTable
            TblRentdetails = das.Tables("Rentdetails") : TblAddressDetailWithZipCode = New DataTable
            TblAddressDetailWithZipCode = das.Tables("AddressDetailWithZipCode")
            TblCoOwners = New DataTable
            TblCoOwners = das.Tables("CoOwners")
            TblTenantDetails = New DataTable
            TblTenantDetails = das.Tables("TenantDetails")

            ' The schedule-level figures are read from the last record.
            rsh.MoveLast()
            Dim hasHouseProperty As Boolean = Val(Convert.ToString(rsh.Fields("fig_347").Value) & "") <> 0
            ' From 2012, a property counts as present if any record has an address.
            If Not hasHouseProperty AndAlso Val(Mid(GlYear, 1, 4)) >= 2012 Then
                rsh.MoveFirst()
                While Not (rsh.EOF)
                    If Convert.ToString(rsh.Fields("add_H1").Value) & "" <> "" Then
                        hasHouseProperty = True
                        Exit While
                    End If
                    rsh.MoveNext()
                End While
            End If
            If hasHouseProperty Then
                rsh.MoveLast()
                ' Only one schedule row is ever created.
                dr_171 = TblScheduleHP.NewRow()
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    dr_171("RentOfEarlierYrSec25AandAA") = Val(Convert.ToString(rsh.Fields("fig_335").Value) & "")
                End If
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    dr_171("RentArearsSec25BAfter30pcDeduct") = Val(Convert.ToString(rsh.Fields("fig_338").Value) & "")
                End If
                dr_171("TotalIncomeChargeableUnHP") = Val(Convert.ToString(rsh.Fields("fig_347").Value) & "")
                dr_171("ScheduleHP_Id") = Val("16")
                dr_171("ZALVERIX5_Id") = Val("1")
                TblScheduleHP.Rows.Add(dr_171)
                rsh.MoveFirst()

                While Not (rsh.EOF)
                    ' A record is written only if it has income, a balance value, an address, or,
                    ' from 2019, arrears or unrealised rent received.
                    If Val(Convert.ToString(rsh.Fields("fig_11_h1").Value) & "") <> 0 OrElse
                        Val(Convert.ToString(rsh.Fields("fig_7_h1").Value) & "") <> 0 OrElse
                        Convert.ToString(rsh.Fields("add_H1").Value) & "" <> "" OrElse
                        (Val(Convert.ToString(rsh.Fields("v25a").Value) & "") +
                         Val(Convert.ToString(rsh.Fields("v25b").Value) & "") <> 0 AndAlso
                         Val(Mid(GlYear, 1, 4)) >= 2019) Then
                        dr = TblPropertyDetails.NewRow()
                        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                            dr("HPSNO") = DHPS - 16
                            ' A zero or blank co-owner share means sole ownership (100).
                            If Val(Convert.ToString(rsh.Fields("Co_Owner_Share").Value) & "") <> 0 Then
                                dr("PropCoOwnedFlg") = "YES"
                                dr("AsseseeShareProperty") = Val(Convert.ToString(rsh.Fields("Co_Owner_Share").Value) & "")
                            Else
                                dr("PropCoOwnedFlg") = "NO"
                                dr("AsseseeShareProperty") = "100"
                            End If
                        End If
                        ' Only the exact value "1" marks the property as not let out.
                        If Trim(Convert.ToString(rsh.Fields("add_h2").Value) & "") <> "1" Then
                            dr("ifLetOut") = "Y"
                        Else
                            dr("ifLetOut") = "N"
                        End If
                        If Val(Mid(GlYear, 1, 4)) < 2015 Then
                            dr("NameofTenant") = rsh.Fields("ten_name").Value & ""
                            If Trim(Convert.ToString(rsh.Fields("ten_pan").Value) & "") <> "" Then
                                dr("PANofTenant") = rsh.Fields("ten_pan").Value & ""
                            End If
                        End If
                        dr("PropertyDetails_Id") = Val(DHPS)
                        dr("ScheduleHP_Id") = Val("16")
                        ' The last matching rule wins: from 2018 no tenant gives "D"; from 2019
                        ' with no balance value either, "N".
                        If rsh.Fields("ten_name").Value & "" = "" AndAlso Val(Mid(GlYear, 1, 4)) >= 2018 Then
                            dr("ifLetOut") = "D"
                        End If
                        If rsh.Fields("ten_name").Value & "" = "" AndAlso Val(rsh.Fields("fig_7_h1").Value & "") = 0 AndAlso Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            dr("ifLetOut") = "N"
                        End If
                        ' From 2019 every property is reported with owner type "SE".
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            dr("PropertyOwner") = "SE"
                        End If

                        TblPropertyDetails.Rows.Add(dr)
                        ' From 2015 the tenant goes in its own table (one tenant, serial 1).
                        If rsh.Fields("ten_name").Value & "" <> "" AndAlso Val(Mid(GlYear, 1, 4)) >= 2015 Then
                            Dim drTen As DataRow = TblTenantDetails.NewRow()
                            drTen("TenantSNo") = "1"
                            drTen("NameofTenant") = rsh.Fields("ten_name").Value & ""
                            If Trim(Convert.ToString(rsh.Fields("ten_pan").Value) & "") <> "" Then
                                drTen("PANofTenant") = rsh.Fields("ten_pan").Value & ""
                            End If
                            drTen("PropertyDetails_Id") = Val(DHPS)
                            TblTenantDetails.Rows.Add(drTen)
                        End If
                        dr = TblRentdetails.NewRow()
                        dr("AnnualLetableValue") = Val(Convert.ToString(rsh.Fields("fig_3_h1").Value) & "")
                        dr("RentNotRealized") = Val(Convert.ToString(rsh.Fields("fig_4_h1").Value) & "")
                        dr("LocalTaxes") = Val(Convert.ToString(rsh.Fields("fig_5_h1").Value) & "")
                        dr("TotalUnrealizedAndTax") = Val(Convert.ToString(rsh.Fields("fig_6_h1").Value) & "")
                        dr("BalanceALV") = Val(Convert.ToString(rsh.Fields("fig_7_h1").Value) & "")
                        ' AnnualOfPropOwned: 2014 the balance value; from 2015 fig_3_h2.
                        If Val(Mid(GlYear, 1, 4)) = 2014 Then
                            dr("AnnualOfPropOwned") = Val(Convert.ToString(rsh.Fields("fig_7_h1").Value) & "")
                        ElseIf Val(Mid(GlYear, 1, 4)) >= 2015 Then
                            dr("AnnualOfPropOwned") = Val(Convert.ToString(rsh.Fields("fig_3_h2").Value) & "")
                        End If
                        dr("ThirtyPercentOfBalance") = Val(Convert.ToString(rsh.Fields("fig_8_h1").Value) & "")
                        dr("IntOnBorwCap") = Val(Convert.ToString(rsh.Fields("fig_9_h1").Value) & "")
                        dr("TotalDeduct") = Val(Convert.ToString(rsh.Fields("fig_10_h1").Value) & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            ' From 2019, arrears and unrealised rent received are added to income.
                            dr("ArrearsUnrealizedRentRcvd") = Val(Convert.ToString(rsh.Fields("v25a").Value) & "") + Val(Convert.ToString(rsh.Fields("v25b").Value) & "")
                            dr("IncomeOfHP") = Val(Convert.ToString(rsh.Fields("fig_11_h1").Value) & "") + Val(Convert.ToString(rsh.Fields("v25a").Value) & "") + Val(Convert.ToString(rsh.Fields("v25b").Value) & "")
                        Else
                            dr("IncomeOfHP") = Val(Convert.ToString(rsh.Fields("fig_11_h1").Value) & "")
                        End If
                        dr("PropertyDetails_Id") = Val(DHPS)
                        TblRentdetails.Rows.Add(dr)
                        dr = TblAddressDetailWithZipCode.NewRow()
                        dr("AddrDetail") = Convert.ToString(rsh.Fields("add_H1").Value) & ""
                        dr("CityOrTownOrDistrict") = Convert.ToString(rsh.Fields("City").Value) & ""
                        dr("StateCode") = GetStateCode(Convert.ToString(rsh.Fields("state").Value) & "")
                        ' State code "99": an address outside the country (country and zip code).
                        If Convert.ToString(dr("StateCode")) = "99" Then
                            dr("CountryCode") = Convert.ToString(rsh.Fields("country").Value) & ""
                            dr("zipcode") = Convert.ToString(rsh.Fields("zipcode").Value) & ""
                        Else
                            ' A blank PIN is sent as "0".
                            dr("PinCode") = If(Trim(Convert.ToString(rsh.Fields("pin").Value) & "") <> "", Trim(Convert.ToString(rsh.Fields("pin").Value) & ""), "0")

                            dr("CountryCode") = "91"
                        End If
                        dr("PropertyDetails_Id") = Val(DHPS)
                        TblAddressDetailWithZipCode.Rows.Add(dr)
                        ' Co-owners 1 to 4 keep their fixed serial numbers.
                        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                            If Convert.ToString(rsh.Fields("Co1_1").Value) & "" <> "" Then
                                dr_Co = TblCoOwners.NewRow()
                                dr_Co("CoOwnersSNo") = "1"
                                dr_Co("NameCoOwner") = Convert.ToString(rsh.Fields("Co1_1").Value) & ""
                                dr_Co("PAN_CoOwner") = Convert.ToString(rsh.Fields("Co1_2").Value) & ""
                                dr_Co("PercentShareProperty") = Convert.ToString(rsh.Fields("Co1_3").Value) & ""
                                dr_Co("PropertyDetails_Id") = Val(DHPS)
                                TblCoOwners.Rows.Add(dr_Co)
                            End If

                            If Convert.ToString(rsh.Fields("Co2_1").Value) & "" <> "" Then
                                dr_Co = TblCoOwners.NewRow()
                                dr_Co("CoOwnersSNo") = "2"
                                dr_Co("NameCoOwner") = Convert.ToString(rsh.Fields("Co2_1").Value) & ""
                                dr_Co("PAN_CoOwner") = Convert.ToString(rsh.Fields("Co2_2").Value) & ""
                                dr_Co("PercentShareProperty") = Convert.ToString(rsh.Fields("Co2_3").Value) & ""
                                dr_Co("PropertyDetails_Id") = Val(DHPS)
                                TblCoOwners.Rows.Add(dr_Co)
                            End If

                            If Convert.ToString(rsh.Fields("Co3_1").Value) & "" <> "" Then
                                dr_Co = TblCoOwners.NewRow()
                                dr_Co("CoOwnersSNo") = "3"
                                dr_Co("NameCoOwner") = Convert.ToString(rsh.Fields("Co3_1").Value) & ""
                                dr_Co("PAN_CoOwner") = Convert.ToString(rsh.Fields("Co3_2").Value) & ""
                                dr_Co("PercentShareProperty") = Convert.ToString(rsh.Fields("Co3_3").Value) & ""
                                dr_Co("PropertyDetails_Id") = Val(DHPS)
                                TblCoOwners.Rows.Add(dr_Co)
                            End If

                            If Convert.ToString(rsh.Fields("Co4_1").Value) & "" <> "" Then
                                dr_Co = TblCoOwners.NewRow()
                                dr_Co("CoOwnersSNo") = "4"
                                dr_Co("NameCoOwner") = Convert.ToString(rsh.Fields("Co4_1").Value) & ""
                                dr_Co("PAN_CoOwner") = Convert.ToString(rsh.Fields("Co4_2").Value) & ""
                                dr_Co("PercentShareProperty") = Convert.ToString(rsh.Fields("Co4_3").Value) & ""
                                dr_Co("PropertyDetails_Id") = Val(DHPS)
                                TblCoOwners.Rows.Add(dr_Co)
                            End If
                        End If
                        ' Co-owners 5 and 6 are matched to the property by its exact address text.
                        rsh1.Open("select * from efile where code = '" & Trim(Glcode).Replace("'", "''") & "' and type = 'CO5' and txt22 = '" & (Convert.ToString(rsh.Fields("add_H1").Value) & "").Replace("'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsh1.RecordCount > 0 Then
                            dr_Co = TblCoOwners.NewRow()
                            dr_Co("CoOwnersSNo") = "5"
                            dr_Co("NameCoOwner") = Convert.ToString(rsh1.Fields("txt1").Value) & ""
                            dr_Co("PAN_CoOwner") = Convert.ToString(rsh1.Fields("txt2").Value) & ""
                            dr_Co("PercentShareProperty") = Convert.ToString(rsh1.Fields("txt3").Value) & ""
                            dr_Co("PropertyDetails_Id") = Val(DHPS)
                            TblCoOwners.Rows.Add(dr_Co)
                        End If
                        rsh1.Close()
                        rsh1.Open("select * from efile where code = '" & Trim(Glcode).Replace("'", "''") & "' and type = 'CO6' and txt22 = '" & (Convert.ToString(rsh.Fields("add_H1").Value) & "").Replace("'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsh1.RecordCount > 0 Then
                            dr_Co = TblCoOwners.NewRow()
                            dr_Co("CoOwnersSNo") = "6"
                            dr_Co("NameCoOwner") = Convert.ToString(rsh1.Fields("txt1").Value) & ""
                            dr_Co("PAN_CoOwner") = Convert.ToString(rsh1.Fields("txt2").Value) & ""
                            dr_Co("PercentShareProperty") = Convert.ToString(rsh1.Fields("txt3").Value) & ""
                            dr_Co("PropertyDetails_Id") = Val(DHPS)
                            TblCoOwners.Rows.Add(dr_Co)
                        End If
                        rsh1.Close()
                        ' Only properties written out advance the counter.
                        DHPS += 1
                    End If
                    rsh.MoveNext()
                End While
            End If
            rsh.Close()
            rsh = Nothing
        End If

    End Sub

    Public Sub ScheduleIT_Details(ByRef das As DataSet)
        ' The total is reset on every call and sums bank_amt only for rows that have a BSR code.
        TAXPay_2015 = 0
        Dim dtScheduleIT As New DataTable
        dtScheduleIT = das.Tables("ScheduleIT")
        Dim newRow As DataRow
        Dim dtTaxPayment As New DataTable
        dtTaxPayment = das.Tables("TaxPayment")
        Dim newRow2 As DataRow
        Dim dtNameOfBank As New DataTable
        dtNameOfBank = das.Tables("NameOfBankAndBranch")
        Dim newRow3 As DataRow
        Dim rsQ As ADODB.Recordset
        rsQ = New ADODB.Recordset
        rsQ.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim I As Double = 53
        rsQ.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ.RecordCount > 0 Then
            rsQ.MoveFirst()
            ' The ScheduleIT header is added only if the first row has a BSR code. If it has none,
            ' no payment rows are written, even when later rows have codes.
            If (rsQ.Fields("BSR_bank").Value & "") <> "" Then
                newRow = dtScheduleIT.NewRow
                ' ID 52 ties the TaxPayment rows below to this header row.
                newRow("ScheduleIT_Id") = Val("52")
                newRow("ZALVERIX5_Id") = Val("1")
                dtScheduleIT.Rows.Add(newRow)
                Do While rsQ.EOF = False
                    If (rsQ.Fields("BSR_bank").Value & "") <> "" Then
                        newRow2 = dtTaxPayment.NewRow
                        newRow2("BSRCode") = (rsQ.Fields("BSR_bank").Value & "")
                        newRow2("DateDep") = MdaDate(rsQ.Fields("date_dep").Value & "")
                        newRow2("SrlNoOfChaln") = (rsQ.Fields("sno_chal").Value & "")
                        newRow2("Amt") = Val(rsQ.Fields("bank_amt").Value & "")
                        '2017-18
                        TAXPay_2015 = TAXPay_2015 + Val(rsQ.Fields("bank_amt").Value & "")
                        '2017-18
                        newRow2("ScheduleIT_Id") = Val("52")
                        dtTaxPayment.Rows.Add(newRow2)
                        I = I + 1
                    End If
                    rsQ.MoveNext()
                Loop
            End If
        End If
        rsQ.Close()
        rsQ = Nothing

    End Sub

    Public Sub ScheduleTDS3_Details(ByRef das As DataSet)

        TDS3OTHSAL_2015 = 0

        Dim dt_ScheduleTDS3, dt_TDS3onOthThanSal, dt_EmployerOrDeductorOrCollectDetlTds3, dt_AddressDetail As DataTable
        Dim dr_ScheduleTDS3, dr_AddressDetail, dr_EmployerOrDeductorOrCollectDetlTds3 As DataRow
        Dim rs As ADODB.Recordset
        Dim dt_TaxDeductCreditDtls As DataTable
        Dim dr_TaxDeductCreditDtls As DataRow
        Dim Add_Count1, Add_Count2 As Double
        Add_Count1 = 5800
        Add_Count2 = 7900

        dt_ScheduleTDS3 = New DataTable
        dt_ScheduleTDS3 = das.Tables("ScheduleTDS3")

        dt_TDS3onOthThanSal = New DataTable
        dt_TDS3onOthThanSal = das.Tables("TDS3onOthThanSal")

        dt_EmployerOrDeductorOrCollectDetlTds3 = New DataTable
        dt_EmployerOrDeductorOrCollectDetlTds3 = das.Tables("EmployerOrDeductorOrCollectDetlTds3")

        dt_AddressDetail = New DataTable
        dt_AddressDetail = das.Tables("AddressDetail")

        dt_TaxDeductCreditDtls = New DataTable
        dt_TaxDeductCreditDtls = das.Tables("TaxDeductCreditDtls")

        rs = New ADODB.RecordsetClass
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_taxes where nat_payment='Sale of Property' and bank_amt<>'0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            While rs.EOF = False AndAlso Val(rs.Fields("bank_amt").Value & "") = 0
                rs.MoveNext()
            End While
            If rs.EOF = False Then
                dr_ScheduleTDS3 = dt_ScheduleTDS3.NewRow
                dr_ScheduleTDS3.Item("ScheduleTDS3_Id") = Val("5700")
                dr_ScheduleTDS3.Item("ZALVERIX5_Id") = Val("1")
                dt_ScheduleTDS3.Rows.Add(dr_ScheduleTDS3)

                Do Until rs.EOF
                    If Val(rs.Fields("bank_amt").Value & "") <> 0 Then
                        Dim dr_TDS3onOthThanSal As DataRow
                        dr_TDS3onOthThanSal = dt_TDS3onOthThanSal.NewRow
                        dr_TDS3onOthThanSal.Item("UniqueTDSCerNo") = rs.Fields("UTN").Value & ""
                        dr_TDS3onOthThanSal.Item("DeductedYr") = rs.Fields("year").Value & ""
                        dr_TDS3onOthThanSal.Item("BroughtFwdTDSAmt") = Val(rs.Fields("circle").Value & "")
                        If Val(Mid(GlYear, 1, 4)) < 2018 Then
                            dr_TDS3onOthThanSal.Item("TotTDSOnAmtPaidCY") = Val(rs.Fields("bank_amt").Value & "")
                            dr_TDS3onOthThanSal.Item("AmtClaimedOnOwnHands") = Val(rs.Fields("last_amt").Value & "")
                        End If
                        TDS3OTHSAL_2015 += Val(rs.Fields("last_amt").Value & "")
                        dr_TDS3onOthThanSal.Item("AmtCarriedFwd") = Val(rs.Fields("bank_amt").Value & "") - Val(rs.Fields("last_amt").Value & "")
                        dr_TDS3onOthThanSal.Item("TDS3onOthThanSal_Id") = Val(Add_Count1)
                        dr_TDS3onOthThanSal.Item("ScheduleTDS3_Id") = Val("5700")
                        If Val(Mid(GlYear, 1, 4)) >= 2018 Then dr_TDS3onOthThanSal.Item("TDSCreditName") = "S"
                        dt_TDS3onOthThanSal.Rows.Add(dr_TDS3onOthThanSal)

                        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                            dr_TaxDeductCreditDtls = dt_TaxDeductCreditDtls.NewRow
                            dr_TaxDeductCreditDtls.Item("TDS3onOthThanSal_Id") = Val(Add_Count1)
                            dr_TaxDeductCreditDtls.Item("TaxDeductedOwnHands") = Val(rs.Fields("bank_amt").Value & "")
                            dr_TaxDeductCreditDtls.Item("TaxClaimedOwnHands") = Val(rs.Fields("last_amt").Value & "")
                            dt_TaxDeductCreditDtls.Rows.Add(dr_TaxDeductCreditDtls)
                        End If

                        dr_EmployerOrDeductorOrCollectDetlTds3 = dt_EmployerOrDeductorOrCollectDetlTds3.NewRow
                        dr_EmployerOrDeductorOrCollectDetlTds3.Item("PAN") = rs.Fields("tan").Value
                        dr_EmployerOrDeductorOrCollectDetlTds3.Item("EmployerOrDeductorOrCollecterName") = rs.Fields("name_bank").Value & ""
                        dr_EmployerOrDeductorOrCollectDetlTds3.Item("TDS3onOthThanSal_Id") = Val(Add_Count1)
                        dt_EmployerOrDeductorOrCollectDetlTds3.Rows.Add(dr_EmployerOrDeductorOrCollectDetlTds3)
                        Add_Count1 += 1
                        Add_Count2 += 1
                    End If
                    rs.MoveNext()
                Loop
            End If
        End If
        rs.Close()
        rs = Nothing

    End Sub

End Class

' 033's clsMain.ScheduleTDS2.vb names the connection Connection2 and the return ITRNO.
Partial Module mdMain
    Public ReadOnly Property Connection2 As ADODB.Connection
        Get
            Return con
        End Get
    End Property
    Public Const ITRNO As String = "ZALVERIX5"
End Module
