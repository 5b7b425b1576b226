' Builds the Schedule TCS and Part B-TI tables of the passed DataSet from ADODB recordsets on
' Connection2, filtered by the client code in Glcode and shaped by the year that Val reads from
' the first four characters of Glyear. ScheduleTCS_Details reads TCS rows from ret_taxes. It adds
' one parent ScheduleTCS row, then for each record with a nonzero bank_amt it adds linked TCS and
' collector rows, plus address rows before 2011, and totals last_amt into TCS_2015.
' PartB_TI_Details maps the first zalverix_1 record onto PartB-TI and its child tables, overriding
' some values from efile rows. Glcode, Glyear, ITRNO and Connection2 must already be set, and
' every named table must exist in the DataSet.
Imports ADODB
Partial Public Class clsMain

    Public Sub ScheduleTCS_Details(ByRef das As DataSet)
        ' Reset so the total holds only this call's rows; it stays 0 when nothing qualifies.
        TCS_2015 = 0


        ' Starting ids. Each included record uses the current pair and then advances both, so the
        ' first gets TCS_Id 359 with detail id 358, and the second gets 360 with 359.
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
        ' The SQL filter compares bank_amt as text, so a value such as '0.00' passes it; the Val
        ' checks below drop such rows. Quotes in Glcode are doubled.
        rs.Open("select * from ret_taxes where bank_amt <> '0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TCS'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            ' The parent row is written only if at least one record has a nonzero Val(bank_amt).
            ' The helper rewinds the recordset, so the loop below still starts at the first
            ' record.
            If Not HasNonzeroBankAmt(rs) Then

            Else


                dr = dt.NewRow
                ' Every TCS row added below carries this same ScheduleTCS_Id, which links it to
                ' this parent.
                dr("ScheduleTCS_Id") = Val(955)
                dr(ITRNO & "_Id") = Val(1)
                dt.Rows.Add(dr)

                Do While Not rs.EOF
                    ' Skipped records leave both counters unchanged, so the ids of included rows
                    ' stay consecutive.
                    If Val(rs.Fields("bank_amt").Value & "") = 0 Then

                    Else
                        dr1 = dt1.NewRow
                        dr1("TotalTCS") = Val(rs.Fields("bank_amt").Value & "")
                        dr1("AmtTCSClaimedThisYear") = Val(rs.Fields("last_amt").Value & "")
                        ' Sums last_amt over included rows only: records with 1200 and 800 make
                        ' TCS_2015 2000.
                        TCS_2015 = TCS_2015 + Val(rs.Fields("last_amt").Value & "")
                        dr1("TCS_Id") = Val(TCS_Id)
                        dr1("ScheduleTCS_Id") = Val(955)
                        dt1.Rows.Add(dr1)


                        dr2 = dt2.NewRow

                        ' Unlike the name on the next line, tan is assigned without appending "",
                        ' so a database Null is stored as it is.
                        dr2("TAN") = rs.Fields("tan").Value
                        dr2("EmployerOrDeductorOrCollecterName") = rs.Fields("name_bank").Value & ""
                        ' For Glyear "2010-11", Val("2010") is below 2011, so the collector row
                        ' gets the detail id and an address row is written under it. From 2011 on,
                        ' neither happens.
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
                        ' Both counters advance even in years when no address row used the detail
                        ' id.
                        EmployerOrDeductorOrCollectDetl_Id = EmployerOrDeductorOrCollectDetl_Id + 1
                        TCS_Id = TCS_Id + 1
                    End If
                    rs.MoveNext()
                Loop
            End If
        End If
        ' Reached whether or not any record matched, so the recordset is closed in both cases.
        rs.Close()
        rs = Nothing


    End Sub

    ''' <summary>
    ''' Scans from the current position for a record whose bank_amt is nonzero under Val, where
    ''' blank or non-numeric text counts as 0. On both outcomes it calls MoveFirst before returning,
    ''' so the caller's position is back at the start.
    ''' </summary>
    Private Function HasNonzeroBankAmt(ByVal rs As Recordset) As Boolean
        Do While Not rs.EOF
            If Val(rs.Fields("bank_amt").Value & "") <> 0 Then
                rs.MoveFirst()
                Return True
            End If
            rs.MoveNext()
        Loop
        rs.MoveFirst()
        Return False
    End Function

    ''' <summary>
    ''' Uses only the first zalverix_1 record for this client; with none, no table gets a row.
    ''' </summary>
    Public Sub PartB_TI_Details(ByRef das As DataSet)
        ' This recordset serves two separate efile queries. Each query closes it before the next
        ' Open, since an open Recordset cannot be opened again.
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
        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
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
            ' From 2013 both special-rate fields take fig_fbt_payable. From 2018 the second one is
            ' replaced by the SITOT txt1 value when an efile row exists, and otherwise keeps
            ' fig_fbt_payable.
            If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                dr("IncChargeableTaxSplRates") = Val(rs.Fields("fig_fbt_payable").Value & "")
                dr("IncChargeTaxSplRate111A112") = Val(rs.Fields("fig_fbt_payable").Value & "")
            End If
            If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                rs1.Open("Select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='SITOT'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    rs1.MoveFirst()
                    dr("IncChargeTaxSplRate111A112") = Val(rs1.Fields("txt1").Value & "")
                End If
                rs1.Close()
            End If
            dr("DeductionsUnderScheduleVIA") = Val(rs.Fields("fig_ded").Value & "")
            dr("TotalIncome") = Val(rs.Fields("fig_ti").Value & "")

            If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                dr("DeemedIncomeUs115JC") = Val(rs.Fields("fig_fbt_tax_paid").Value & "")
            End If

            dr("NetAgricultureIncomeOrOtherIncomeForRate") = Val(rs.Fields("fig_agri").Value & "")
            dr("AggregateIncome") = Val(rs.Fields("fig_total").Value & "")
            dr("LossesOfCurrentYearCarriedFwd") = Val(rs.Fields("fig_cf_loss").Value & "")
            ' ProfBusGain, CapGain and IncFromOS rows link to this row through PartB-TI_Id 6.
            ' ShortTerm and LongTerm rows link through CapGain_Id 7 instead.
            dr("PartB-TI_Id") = Val(6)
            dr(ITRNO & "_Id") = Val(1)
            dt.Rows.Add(dr)


            ' ProfBusGain gets a row only before 2018. The split into specified and non-specified
            ' business applies only before 2014, and for 2012 and 2013 ProfGainSpecifiedBus is
            ' also set to zero.
            If Val(Mid(Glyear, 1, 4)) < 2018 Then

            dr1 = dt1.NewRow
            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                dr1("ProfGainNoSpecBus") = Val(rs.Fields("fig_3i").Value & "")
                dr1("ProfGainSpecBus") = Val(rs.Fields("fig_3ii").Value & "")
                If Val(Mid(Glyear, 1, 4)) >= 2012 Then dr1("ProfGainSpecifiedBus") = 0
            End If
            dr1("TotProfBusGain") = Val(rs.Fields("fig_pgbp").Value & "")
            dr1("PartB-TI_Id") = Val(6)
            dt1.Rows.Add(dr1)

            End If


            dr2 = dt2.NewRow
            ' fig_l_cap1 goes into CapGain.LongTerm before 2012. From 2012 it becomes
            ' TotalLongTerm in a separate LongTerm row.
            If Val(Mid(Glyear, 1, 4)) < 2012 Then dr2("LongTerm") = Val(rs.Fields("fig_l_cap1").Value & "")
            dr2("TotalCapGains") = Val(rs.Fields("fig_total_cap").Value & "")
            dr2("CapGain_Id") = Val(7)
            dr2("PartB-TI_Id") = Val(6)
            dt2.Rows.Add(dr2)

            dr3 = dt3.NewRow
            ' The same two source fields feed different columns by year. Before 2014 they go to
            ' the 111A and other columns; from 2014 they go to the 15 percent and applicable-rate
            ' columns, and the 30 percent column is set to zero.
            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                dr3("ShortTermUs111A") = Val(rs.Fields("fig_s_cap1").Value & "")
                dr3("ShortTermOther") = Val(rs.Fields("fig_s_cap2").Value & "")
            Else
                dr3("ShortTerm15Per") = Val(rs.Fields("fig_s_cap1").Value & "")
                dr3("ShortTerm30Per") = 0
                dr3("ShortTermAppRate") = Val(rs.Fields("fig_s_cap2").Value & "")
            End If
            dr3("TotalShortTerm") = Val(rs.Fields("fig_s_cap3").Value & "")
            dr3("CapGain_Id") = Val(7)
            If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                dr3("ShortTermSplRateDTAA") = 0
            End If
            dt3.Rows.Add(dr3)


            If Val(Mid(Glyear, 1, 4)) >= 2012 Then
                dr4 = dt4.NewRow
                If Val(Mid(Glyear, 1, 4)) < 2014 Then
                    dr4("LongTermIndexation") = 0
                    dr4("LongTermWOIndexation") = 0
                Else
                    dr4("LongTerm10Per") = 0
                    dr4("LongTerm20Per") = 0
                End If
                dr4("TotalLongTerm") = Val(rs.Fields("fig_l_cap1").Value & "")
                ' The zeros set above stay when no LTCG efile row exists. When one does, only its
                ' first record is read, and num1 and num2 swap roles: before 2014 num1 is
                ' indexation and num2 is without indexation; from 2014 num2 is 10 percent and num1
                ' is 20 percent.
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    If Val(Mid(Glyear, 1, 4)) < 2014 Then
                        dr4("LongTermIndexation") = Val(rs1.Fields("num1").Value & "")
                        dr4("LongTermWOIndexation") = Val(rs1.Fields("num2").Value & "")
                    Else
                        dr4("LongTerm10Per") = Val(rs1.Fields("num2").Value & "")
                        dr4("LongTerm20Per") = Val(rs1.Fields("num1").Value & "")
                    End If
                End If
                rs1.Close()
                dr4("CapGain_Id") = Val(7)
                If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                    dr4("LongTermSplRateDTAA") = 0
                End If
                dt4.Rows.Add(dr4)
            End If

            dr5 = dt5.NewRow
            dr5("OtherSrcThanOwnRaceHorse") = Val(rs.Fields("fig_Other_other").Value & "")
            ' fig_fbt_refund goes to WinLotteriesRacesGambling only for 2013 and to
            ' IncChargblSplRate from 2014. Before 2013 neither column is set.
            If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                If Val(Mid(Glyear, 1, 4)) < 2014 Then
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
        ' Closed whether or not a zalverix_1 record was found.
        rs.Close()
        rs = Nothing

    End Sub

End Class
