' Fills the income-tax return DataSet's tables for the ScheduleIF, ScheduleEI, ScheduleAIR,
' ScheduleIT and ScheduleTDS1 schedules from ADODB recordsets on the shared connection con. Each
' recordset is filtered by the current client code Glcode. Each method adds a parent row carrying
' a fixed schedule Id and an ITRNO & "_Id" of 1, then child rows that point back to it through the
' same Id or through running counters. The first four characters of GlYear are read as a year, and
' that year decides which columns are filled. Some methods also reset and set shared totals or
' flags (TAXPay_2015, TDSONSAL_2015, TDSONSAL_2015_count, GLExOth) for use by other methods.
Imports ADODB
Imports System.Security.Cryptography


Partial Public Class clsMain


#Region "ZALVERIX-4S DATA COLLECTION"

#Region "ScheduleIF"


    ''' <summary>
    ''' Adds nothing unless the client has at least one firm row with a non-empty name_f. It then
    ''' reads the recordset twice: the first pass sums amt_pro and amt_cap into the single
    ''' ScheduleIF row, and the second adds one PartnerFirmDetails row per firm, each linked by
    ''' ScheduleIF_Id 416. Example: firms with profit shares 5000 and 3000 give TotalProfitShareAmt
    ''' 8000.
    ''' </summary>
    Public Sub ScheduleIF_Details(ByRef das As DataSet)
        Dim rs_d As New ADODB.Recordset
        rs_d.CursorLocation = CursorLocationEnum.adUseClient
        ' Doubling single quotes keeps a code that contains an apostrophe inside the SQL literal.
        ' A client-side static cursor is what makes RecordCount and the second MoveFirst usable.
        rs_d.Open("select * from zalverix_firm where code = '" & Replace(Trim(Glcode), "'", "''") & "' and name_f <> '' order by srno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs_d.RecordCount = 0 Then
            rs_d.Close()
            Exit Sub
        End If
        Dim pMidCnt As Double = 17
        Dim dt As New DataTable
        dt = das.Tables("ScheduleIF")
        Dim dr As DataRow
        Dim dtp As New DataTable
        dtp = das.Tables("PartnerFirmDetails")
        Dim drP As DataRow
        dr = dt.NewRow()
        Dim dtotprofshareamt, dtotprofcap, drotcap As Double
        dtotprofshareamt = 0
        drotcap = 0
        rs_d.MoveFirst()
        Do While rs_d.EOF = False
            ' Appending "" turns a Null field into an empty string, which Val reads as 0, so a
            ' missing amount adds nothing instead of raising an error.
            dtotprofshareamt = dtotprofshareamt + Val(rs_d.Fields("amt_pro").Value & "")
            drotcap = drotcap + Val(rs_d.Fields("amt_cap").Value & "")
            rs_d.MoveNext()
        Loop
        dr("TotalProfitShareAmt") = Val(dtotprofshareamt & "")
        dr("TotalFirmCapBalOn31Mar") = Val(drotcap & "")
        dr("ScheduleIF_Id") = Val("416")
        dr(ITRNO & "_Id") = Val("1")
        dt.Rows.Add(dr)
        ' Rewinds for the second pass, because the totals loop left the cursor at EOF.
        rs_d.MoveFirst()
        Do While rs_d.EOF = False
            If rs_d.Fields("name_f").Value & "" <> "" Then
                drP = dtp.NewRow()
                drP("FirmName") = rs_d.Fields("name_f").Value & ""
                drP("FirmPAN") = rs_d.Fields("pan").Value & ""
                drP("ProfitSharePercent") = Val(rs_d.Fields("per_share").Value & "")
                drP("ProfitShareAmt") = Val(rs_d.Fields("amt_pro").Value & "")
                drP("FirmCapBalOn31Mar") = Val(Val(rs_d.Fields("amt_cap").Value & ""))
                ' Mid(GlYear, 1, 4) takes the leading year. For a GlYear starting "2016", both the
                ' audit flag and the Sec92EFirmFlag column are filled, while for "2012" neither
                ' is.
                If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    drP("IsLiabletoAudit") = rs_d.Fields("audit").Value & ""
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                    drP("Sec92EFirmFlag") = "N"
                End If
                drP("ScheduleIF_Id") = Val("416")
                dtp.Rows.Add(drP)
            End If
            rs_d.MoveNext()
        Loop
        rs_d.Close()
        rs_d = Nothing
    End Sub
#End Region

#Region "ScheduleEI"
    ''' <summary>
    ''' Reads only the first ret_misc record for the client and adds a ScheduleEI row only when
    ''' Fig_5520, the value written to TotalExemptInc, is non-zero. Otherwise the table gets no row
    ''' at all.
    ''' </summary>
    Public Sub ScheduleEI_Details(ByRef das As DataSet)
        Dim dt As New DataTable
        dt = das.Tables("ScheduleEI")
        Dim dr As DataRow
        Dim rs_d As New ADODB.Recordset
        rs_d.CursorLocation = CursorLocationEnum.adUseClient
        rs_d.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs_d.RecordCount > 0 Then
            rs_d.MoveFirst()
            If Val(rs_d.Fields("Fig_5520").Value & "") <> 0 Then
                dr = dt.NewRow()
                dr("InterestInc") = Val(rs_d.Fields("Fig_5501").Value & "")
                dr("DividendInc") = Val(rs_d.Fields("Fig_5502").Value & "")
                ' Year gates: the LTCG column is filled only before 2019, the agricultural receipt
                ' and expense columns from 2015, and the firm/AOP profit share only before 2016.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    dr("LTCGWhereSTTPaid") = Val(rs_d.Fields("Fig_5503").Value & "")
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                    dr("GrossAgriRecpt") = Val(rs_d.Fields("num_10b_8").Value & "")
                    dr("ExpIncAgri") = Val(rs_d.Fields("num_10ba_8").Value & "")
                End If
                dr("NetAgriIncOrOthrIncRule7") = Val(rs_d.Fields("Fig_5505").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2016 Then
                    dr("ShareOfProfitFirmAOP") = Val(rs_d.Fields("Fig_aop").Value & "")
                End If
                ' Sets the shared GLExOth only for a positive Fig_5504 in years from 2018. It is
                ' not reset here, so in any other case it keeps whatever value it held before this
                ' call.
                If Val(Val(rs_d.Fields("Fig_5504").Value & "")) > 0 And Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    GLExOth = Val(rs_d.Fields("Fig_5504").Value & "")
                End If
                dr("Others") = Val(rs_d.Fields("Fig_5504").Value & "")
                dr("TotalExemptInc") = Val(rs_d.Fields("Fig_5520").Value & "")
                dr(ITRNO & "_Id") = Val("1")
                dt.Rows.Add(dr)
            End If
        End If
        rs_d.Close()
        rs_d = Nothing
    End Sub
#End Region

#Region "ScheduleAIR"

    ''' <summary>
    ''' Always adds exactly one ScheduleAIR row (Id 51) and one AIRInfo row linked to it. The eight
    ''' codes default to 0 and are overwritten from the first ret_air record only when the client
    ''' has one.
    ''' </summary>
    Public Sub ScheduleAIR_Details(ByRef das As DataSet)
        Dim dt As New DataTable
        dt = das.Tables("ScheduleAIR")
        Dim dr As DataRow

        Dim dtAIR As New DataTable
        dtAIR = das.Tables("AIRInfo")
        Dim drAIR As DataRow


        dr = dt.NewRow()
        dr("ScheduleAIR_Id") = Val("51")
        dr(ITRNO & "_Id") = Val("1")
        dt.Rows.Add(dr)

        drAIR = dtAIR.NewRow()
        ' These zero defaults are what the AIRInfo row keeps when the query finds no record.
        drAIR("Code001") = Val("0")
        drAIR("Code002") = Val("0")
        drAIR("Code003") = Val("0")
        drAIR("Code004") = Val("0")
        drAIR("Code005") = Val("0")
        drAIR("Code006") = Val("0")
        drAIR("Code007") = Val("0")
        drAIR("Code008") = Val("0")

        Dim rs_d As New ADODB.Recordset
        rs_d.CursorLocation = CursorLocationEnum.adUseClient
        rs_d.Open("select * from ret_air where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs_d.RecordCount > 0 Then
            rs_d.MoveFirst()
            drAIR("Code001") = Val(rs_d.Fields("fig_001").Value & "")
            drAIR("Code002") = Val(rs_d.Fields("fig_002").Value & "")
            drAIR("Code003") = Val(rs_d.Fields("fig_003").Value & "")
            drAIR("Code004") = Val(rs_d.Fields("fig_004").Value & "")
            drAIR("Code005") = Val(rs_d.Fields("fig_005").Value & "")
            drAIR("Code006") = Val(rs_d.Fields("fig_006").Value & "")
            drAIR("Code007") = Val(rs_d.Fields("fig_007").Value & "")
            drAIR("Code008") = Val(rs_d.Fields("fig_008").Value & "")
        End If
        rs_d.Close()
        rs_d = Nothing

        drAIR("ScheduleAIR_Id") = Val("51")
        dtAIR.Rows.Add(drAIR)
    End Sub
#End Region

#Region "ScheduleIT"
    ''' <summary>
    ''' Resets TAXPay_2015 and then rebuilds it as the sum of bank_amt over every advance or
    ''' self-assessment tax row that has a BSR code. The ScheduleIT parent row and all TaxPayment
    ''' rows are created only if the first row, in srno order, has a non-empty BSR_bank. If that
    ''' first row lacks a BSR code, no rows are added and TAXPay_2015 stays 0, even if later rows
    ''' have one.
    ''' </summary>
    Public Sub ScheduleIT_Details1(ByRef das As DataSet)
        TAXPay_2015 = 0
        Dim dt As New DataTable
        dt = das.Tables("ScheduleIT")
        Dim dr As DataRow

        Dim dts As New DataTable
        dts = das.Tables("TaxPayment")
        Dim drTaxPay As DataRow


        Dim rs_d As New ADODB.Recordset
        rs_d.CursorLocation = CursorLocationEnum.adUseClient
        Dim pTaxPayIdCnt As Double = 53
        rs_d.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs_d.RecordCount > 0 Then
            rs_d.MoveFirst()

            If rs_d.Fields("BSR_bank").Value & "" <> "" Then
                dr = dt.NewRow()
                dr("ScheduleIT_Id") = Val("52")
                dr(ITRNO & "_Id") = Val("1")
                dt.Rows.Add(dr)

                Do While rs_d.EOF = False
                    ' Rows without a BSR code are skipped inside the loop, so they add neither a
                    ' TaxPayment row nor anything to TAXPay_2015.
                    If rs_d.Fields("BSR_bank").Value & "" <> "" Then
                        drTaxPay = dts.NewRow()
                        drTaxPay("BSRCode") = rs_d.Fields("BSR_bank").Value & ""
                        ' MdaDate converts the stored deposit date text before it is placed in the
                        ' DateDep column.
                        drTaxPay("DateDep") = MdaDate(rs_d.Fields("date_dep").Value & "")
                        drTaxPay("SrlNoOfChaln") = rs_d.Fields("sno_chal").Value & ""
                        drTaxPay("Amt") = Val(rs_d.Fields("bank_amt").Value & "")
                        TAXPay_2015 = TAXPay_2015 + Val(rs_d.Fields("bank_amt").Value & "")
                        drTaxPay("ScheduleIT_Id") = Val("52")
                        dts.Rows.Add(drTaxPay)
                        pTaxPayIdCnt = pTaxPayIdCnt + 1
                    End If
                    rs_d.MoveNext()
                Loop
            End If
        End If
        rs_d.Close()
        rs_d = Nothing
    End Sub

    ''' <summary>
    ''' Years from 2011 go to ScheduleIT_Details1. Earlier years use the layout below, where each
    ''' TaxPayment row gets an explicit TaxPayment_Id and a matching NameOfBankAndBranch row. This
    ''' branch does not touch TAXPay_2015.
    ''' </summary>
    Public Sub ScheduleIT_Details(ByRef das As DataSet)
        If Val(Mid(GlYear, 1, 4)) >= 2011 Then
            ScheduleIT_Details1(das)
        Else
            Dim dt As New DataTable
            dt = das.Tables("ScheduleIT")
            Dim dr As DataRow

            Dim dts As New DataTable
            dts = das.Tables("TaxPayment")
            Dim drTaxPay As DataRow

            Dim dtn As New DataTable
            dtn = das.Tables("NameOfBankAndBranch")
            Dim drBank As DataRow

            Dim rs_d As New ADODB.Recordset
            rs_d.CursorLocation = CursorLocationEnum.adUseClient
            Dim pTaxPayIdCnt As Double = 53
            rs_d.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs_d.RecordCount > 0 Then
                rs_d.MoveFirst()

                If rs_d.Fields("BSR_bank").Value & "" <> "" Then
                    dr = dt.NewRow()
                    dr("ScheduleIT_Id") = Val("52")
                    dr(ITRNO & "_Id") = Val("1")
                    dt.Rows.Add(dr)

                    Do While rs_d.EOF = False
                        If rs_d.Fields("BSR_bank").Value & "" <> "" Then
                            drTaxPay = dts.NewRow()
                            drTaxPay("BSRCode") = rs_d.Fields("BSR_bank").Value & ""
                            drTaxPay("DateDep") = MdaDate(rs_d.Fields("date_dep").Value & "")
                            drTaxPay("SrlNoOfChaln") = rs_d.Fields("sno_chal").Value & ""
                            drTaxPay("Amt") = Val(rs_d.Fields("bank_amt").Value & "")
                            ' The counter starts at 53 and rises only for rows that are kept.
                            ' Three deposits with BSR codes get Ids 53, 54 and 55, and each bank
                            ' row repeats its payment's Id so the two tables stay paired.
                            drTaxPay("TaxPayment_Id") = Val(pTaxPayIdCnt)
                            drTaxPay("ScheduleIT_Id") = Val("52")
                            dts.Rows.Add(drTaxPay)

                            drBank = dtn.NewRow()
                            ' The bank name is cut to its first 25 characters.
                            drBank("NameOfBank") = Mid(rs_d.Fields("name_bank").Value & "", 1, 25)
                            drBank("TaxPayment_Id") = Val(pTaxPayIdCnt)
                            dtn.Rows.Add(drBank)

                            pTaxPayIdCnt = pTaxPayIdCnt + 1
                        End If
                        rs_d.MoveNext()
                    Loop
                End If
            End If
            rs_d.Close()
            rs_d = Nothing
        End If
    End Sub
#End Region


#Region "ScheduleTDS1"

    ''' <summary>
    ''' Resets the shared TDS totals, then looks for ret_taxded rows with a fig_11 value. If there
    ''' are none, the first recordset stays open with no records, the next RecordCount test fails,
    ''' and nothing is added. If there are some, the recordset is reopened as a one-row sum so the
    ''' schedule can be skipped when all TDS sums to zero. From 2015 on, the schedule is built even
    ''' when the sum is zero.
    ''' </summary>
    Public Sub ScheduleTDS1_Details(ByRef das As DataSet)
        TDSONSAL_2015 = 0
        TDSONSAL_2015_count = 0

        Dim dt As New DataTable
        dt = das.Tables("ScheduleTDS1")
        Dim dr As DataRow

        Dim dts As New DataTable
        dts = das.Tables("TDSonSalary")
        Dim drTDS As DataRow

        Dim dtE As New DataTable
        dtE = das.Tables("EmployerOrDeductorOrCollectDetl")
        Dim drEmp As DataRow

        Dim dta As New DataTable
        dta = das.Tables("AddressDetail")
        Dim drAdd As DataRow

        Dim rs_d As New ADODB.Recordset
        rs_d.CursorLocation = CursorLocationEnum.adUseClient
        Dim pTDSSalCnt As Double = 55
        Dim pEmpCnt As Double = 56
        rs_d.Open("select * from ret_taxded where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (fig_11 is not null)", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs_d.RecordCount > 0 Then
            rs_d.Close()
            ' TOT is the aggregate column tested just below.
            rs_d.Open("select sum(val(fig_11)) as [TOT] from ret_taxded where (fig_11 is not null) and code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        End If
        If rs_d.RecordCount > 0 Then
            If Val(rs_d.Fields("tot").Value & "") <> 0 Or Val(Mid(GlYear, 1, 4)) >= 2015 Then
                rs_d.Close()
                ' Detail rows are chosen by fig_5 (the salary income) being present, not by
                ' fig_11. If no such row exists, the method closes the recordset and leaves before
                ' adding the ScheduleTDS1 row.
                rs_d.Open("select * from ret_taxded where code = '" & Replace(Trim(Glcode), "'", "''") & "' and fig_5 is not null", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs_d.RecordCount = 0 Then
                    rs_d.Close()
                    Exit Sub
                End If
                dr = dt.NewRow()
                dr("ScheduleTDS1_Id") = Val("54")
                dr(ITRNO & "_Id") = Val("1")
                dt.Rows.Add(dr)

                rs_d.MoveFirst()
                Do While rs_d.EOF = False
                    ' Before 2015 only rows with non-zero TDS are output, while from 2015 every
                    ' row with salary income is output.
                    If Val(rs_d.Fields("fig_11").Value & "") <> 0 Or Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        drTDS = dts.NewRow()
                        drTDS("IncChrgSal") = Val(rs_d.Fields("fig_5").Value & "")
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            drTDS("DeductUnderChapVIA") = Val(rs_d.Fields("fig_7").Value & "")
                            drTDS("TaxPayIncluSurchEdnCes") = Val(rs_d.Fields("fig_9").Value & "")
                            drTDS("TaxPayRefund") = Val(rs_d.Fields("fig_12").Value & "")
                        End If
                        drTDS("TotalTDSSal") = Val(rs_d.Fields("fig_11").Value & "")
                        ' TDSONSAL_2015 accumulates the TDS of output rows. TDSONSAL_2015_count is
                        ' set to 1 rather than incremented, so it only flags that at least one row
                        ' was produced.
                        TDSONSAL_2015 = TDSONSAL_2015 + Val(rs_d.Fields("fig_11").Value & "")
                        TDSONSAL_2015_count = 1

                        ' The two counters rise together, so the first employee gets
                        ' TDSonSalary_Id 55 and employer Id 56, and the second gets 56 and 57. The
                        ' employer row is tied to its salary row through TDSonSalary_Id.
                        drTDS("TDSonSalary_Id") = Val(pTDSSalCnt)
                        drTDS("ScheduleTDS1_Id") = Val("54")
                        dts.Rows.Add(drTDS)

                        drEmp = dtE.NewRow()
                        drEmp("TAN") = Trim(rs_d.Fields("fig_4").Value & "")
                        ' The UTN is filled only for 2009, and only when it is not blank.
                        If Val(Mid(GlYear, 1, 4)) = 2009 Then
                            If Trim(rs_d.Fields("utn").Value & "") <> "" Then
                                drEmp("UTN") = Trim(rs_d.Fields("UTN").Value & "")
                            End If
                        End If
                        drEmp("EmployerOrDeductorOrCollecterName") = rs_d.Fields("add1").Value & ""
                        ' Before 2011 the employer row carries its own Id, and an AddressDetail
                        ' row is linked to it through that Id. From 2011 neither the Id nor the
                        ' address row is written.
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            drEmp("EmployerOrDeductorOrCollectDetl_Id") = Val(pEmpCnt)
                        End If
                        drEmp("TDSonSalary_Id") = Val(pTDSSalCnt)

                        dtE.Rows.Add(drEmp)

                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            drAdd = dta.NewRow()
                            drAdd("AddrDetail") = rs_d.Fields("add2").Value & ""
                            drAdd("CityOrTownOrDistrict") = rs_d.Fields("add3").Value & ""
                            ' GetStateCode maps the add4 text to the state code stored in the
                            ' address row.
                            drAdd("StateCode") = GetStateCode(rs_d.Fields("add4").Value & "")
                            drAdd("PinCode") = Val(rs_d.Fields("fig_8870").Value & "")
                            drAdd("EmployerOrDeductorOrCollectDetl_Id") = Val(pEmpCnt)
                            dta.Rows.Add(drAdd)
                        End If

                        pTDSSalCnt = pTDSSalCnt + 1
                        pEmpCnt = pEmpCnt + 1

                    End If
                    rs_d.MoveNext()
                Loop
            End If
        End If
        ' Closes whichever of the three recordsets is open at this point, including the case where
        ' the first query found nothing.
        rs_d.Close()
    End Sub
#End Region

#End Region


End Class
