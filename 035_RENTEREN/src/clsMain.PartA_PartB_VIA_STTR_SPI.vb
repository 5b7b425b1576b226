Imports ADODB

' VB rendering of five clsMain members that exist only in the C# copy 034_ZALVERIX4 (which stays out of
' the build), statement for statement: PartA_GEN2_Details (034 clsMain.cs), PartB_TI_Details
' (clsMain.PartB_TI.cs), ScheduleVIA_Details (clsMain.ScheduleVIA.cs), ScheduleSTTR_Details and ScheduleSPI_Details
' (clsMain.ScheduleSTTR_SPI.cs). The other three (ScheduleS_DetailsMulti, ScheduleHP_Details(_2017)) are clsMain.ScheduleS_HP.vb.
Partial Public Class clsMain

    ''' <summary>
    ''' General-information rows of the client: main row 3, nature-of-business row 902, activity rows
    ''' from 903; audit flags and the other audits (92E, 115JC, D_M6) from ret_1 and efile.
    ''' </summary>
    Public Sub PartA_GEN2_Details(ByRef das As DataSet)
        Dim TdtMain, TdtAudit, TdtDetails, TdtNatOfBussiness, TdtTradeMaster, TdtTrade As DataTable
        Dim TdrMain, TdrTrade, TdrTradeMaster, TdrNatOfBus, TdrAudit, TdrDetails As DataRow
        Dim GlCodeSql As String = Trim(Glcode).Replace("'", "''")
        TdtMain = das.Tables("PartA_GEN2")
        TdtAudit = das.Tables("AuditInfo")
        TdtDetails = das.Tables("AuditDetails")
        TdtNatOfBussiness = das.Tables("NatOfBus")
        ' schema change: 2016 on NatureOfBusiness (code and name per row), before Business with Trade
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            TdtTradeMaster = das.Tables("NatureOfBusiness")
        Else
            TdtTradeMaster = das.Tables("Business")
        End If
        TdtTrade = das.Tables("Trade")

        TdrMain = TdtMain.NewRow()
        TdrMain("PartA_GEN2_Id") = Val("3")
        TdrMain(ITRNO & "_Id") = Val("1")
        TdtMain.Rows.Add(TdrMain)

        Dim ORsRead As New ADODB.Recordset
        ORsRead.CursorLocation = CursorLocationEnum.adUseClient
        Dim ORsRead2 As New ADODB.Recordset
        ORsRead2.CursorLocation = CursorLocationEnum.adUseClient
        ORsRead2.Open("select * from ret_1 where code = '" & GlCodeSql & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
        Dim ORsRead3 As New ADODB.Recordset
        ORsRead3.CursorLocation = CursorLocationEnum.adUseClient
        ' From 2019 the 44AD, 44ADA and 44AE activities are left out.
        If Val(Mid(GlYear, 1, 4)) < 2019 Then
            ORsRead.Open("select * from ret_DEP1 where code = '" & GlCodeSql & "' AND D_TYPE='NAT' ORDER BY SLNO", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
        Else
            ORsRead.Open("select * from ret_DEP1 where code = '" & GlCodeSql & "' AND D_TYPE='NAT' and (fig_2<>'44AD' and fig_2<>'44ADA' and fig_2<>'44AE') ORDER BY SLNO", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
        End If
        Dim GNatOfBus_Id As Double = 903
        If ORsRead2.RecordCount > 0 Then
            ORsRead2.MoveFirst()
            TdrAudit = TdtAudit.NewRow()
            TdrAudit("LiableSec44AAflg") = IIf(Val("" & ORsRead2.Fields("Q_44AA").Value) = 1, "Y", "N")
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                TdrAudit("IncDclrdUs") = "N"
                TdrAudit("TotalSalesExcOneCr") = "N"
                ORsRead3.Open("select * from ret_PGBP where code = '" & GlCodeSql & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
                If ORsRead3.RecordCount > 0 Then
                    If Val("" & ORsRead3.Fields("FIG_2535").Value) + Val("" & ORsRead3.Fields("FIG_2536").Value) + Val("" & ORsRead3.Fields("FIG_2537").Value) <> Val("" & ORsRead3.Fields("FIG_A37").Value) Then
                        TdrAudit("IncDclrdUs") = "N"
                        ORsRead3.Close()
                        ORsRead3.Open("select * from efile where code = '" & GlCodeSql & "' and  type = 'R44AB_2020'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
                        If ORsRead3.RecordCount > 0 Then
                            TdrAudit("TotalSalesExcOneCr") = "" & ORsRead3.Fields("txt1").Value
                            If "" & ORsRead3.Fields("txt1").Value = "Y" Then
                                TdrAudit("AgrOFAllAmtsRcvd") = "N"
                                TdrAudit("AgrOFAllPayMade") = "N"
                                If "" & ORsRead3.Fields("txt2").Value <> "" Then TdrAudit("AgrOFAllAmtsRcvd") = "" & ORsRead3.Fields("txt2").Value
                                If "" & ORsRead3.Fields("txt3").Value <> "" Then TdrAudit("AgrOFAllPayMade") = "" & ORsRead3.Fields("txt3").Value
                            End If
                        End If
                    Else
                        TdrAudit("IncDclrdUs") = "Y"
                    End If
                End If
                ORsRead3.Close()
            End If
            TdrAudit("LiableSec44ABflg") = IIf(Val("" & ORsRead2.Fields("Q_44AB_A").Value) = 1, "Y", "N")
            If (Val(Mid(GlYear, 1, 4)) >= 2013) And (Val(Mid(GlYear, 1, 4)) < 2014) Then
                TdrAudit("RepSec92EFlag") = Mid("" & IIf(Val("" & ORsRead2.Fields("Q_92E").Value) = 1, "YES", "NO"), 1, 1)
            End If
            If Val("" & ORsRead2.Fields("Q_44AB_A").Value) = 1 Then
                If ("" & ORsRead2.Fields("A_NAME").Value) <> "" Then
                    Temp44AB = "Y"
                    TdrAudit("AuditorName") = "" & ORsRead2.Fields("A_NAME").Value
                    TdrAudit("AuditorMemNo") = "" & ORsRead2.Fields("A_MEMNO").Value
                    TdrAudit("AudFrmName") = "" & ORsRead2.Fields("A_FIRM").Value
                    TdrAudit("AudFrmPAN") = "" & ORsRead2.Fields("A_PAN").Value
                    TdrAudit("AuditDate") = MdaDate("" & ORsRead2.Fields("Q_44AB_A_DATE").Value)
                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        Dim ORsRead4 As New ADODB.Recordset
                        ORsRead4.CursorLocation = CursorLocationEnum.adUseClient
                        ORsRead4.Open("select * from efile where code = '" & GlCodeSql & "' and type = 'D_Furn'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
                        If ORsRead4.RecordCount > 0 Then TdrAudit("AuditReportFurnishDate") = "" & ORsRead4.Fields("txt1").Value
                        ORsRead4.Close()
                    End If
                End If
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                    If Val("" & ORsRead2.Fields("Q_44AB_A").Value) = 1 Then TdrAudit("AuditAccountantFlg") = "N"
                Else
                    TdrAudit("AuditAccountantFlg") = "N"
                End If
                If (Val(Mid(GlYear, 1, 4)) >= 2014) And ((Val("" & ORsRead2.Fields("Q_44AB_A").Value) = 1) Or (Temp44AB = "Y")) And ("" & ORsRead2.Fields("A_NAME").Value) <> "" Then TdrAudit("AuditAccountantFlg") = "Y"
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                TdrAudit("LiableSec92Eflg") = "N"
                Dim ORsRead4 As New ADODB.Recordset
                ORsRead4.CursorLocation = CursorLocationEnum.adUseClient
                ORsRead4.Open("select * from efile where code = '" & GlCodeSql & "' and type = 'D_92E'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
                If ORsRead4.RecordCount > 0 Then
                    TdrAudit("LiableSec92Eflg") = "Y"
                    Temp92e = "Y"
                End If
                ORsRead4.Close()
                ORsRead4 = Nothing
            End If
            TdrAudit("PartA_GEN2_Id") = Val("3")
            TdtAudit.Rows.Add(TdrAudit)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Dim ORsRead5 As New ADODB.Recordset
                ORsRead5.CursorLocation = CursorLocationEnum.adUseClient
                ORsRead5.Open("select * from efile where code = '" & GlCodeSql & "' and type = 'D_92E'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
                If ORsRead5.RecordCount > 0 Then
                    ORsRead5.MoveFirst()
                    TdrDetails = TdtDetails.NewRow()
                    TdrDetails("AuditedSection") = "92E"
                    TdrDetails("DateOfAudit") = Mid(CStr(ORsRead5.Fields("txt1").Value), 7, 4) & "-" & Mid(CStr(ORsRead5.Fields("txt1").Value), 4, 2) & "-" & Mid(CStr(ORsRead5.Fields("txt1").Value), 1, 2)
                    If Val(Mid(GlYear, 1, 4)) >= 2020 Then TdrDetails("AuditFlag") = "Y"
                    TdrDetails("AuditInfo_ID") = Val("0")
                    TdtDetails.Rows.Add(TdrDetails)
                End If
                ORsRead5.Close()
                ORsRead5.Open("select * from efile where code = '" & GlCodeSql & "' and type = 'D_MAT'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
                If ORsRead5.RecordCount > 0 Then
                    ORsRead5.MoveFirst()
                    TdrDetails = TdtDetails.NewRow()
                    TdrDetails("AuditedSection") = "115JC"
                    TdrDetails("DateOfAudit") = Mid(CStr(ORsRead5.Fields("txt1").Value), 7, 4) & "-" & Mid(CStr(ORsRead5.Fields("txt1").Value), 4, 2) & "-" & Mid(CStr(ORsRead5.Fields("txt1").Value), 1, 2)
                    If Val(Mid(GlYear, 1, 4)) >= 2020 Then TdrDetails("AuditFlag") = "Y"
                    TdrDetails("AuditInfo_ID") = Val("0")
                    TdtDetails.Rows.Add(TdrDetails)
                End If
                ORsRead5.Close()
                ORsRead5.Open("select * from efile where code = '" & GlCodeSql & "' and type = 'D_M6'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
                If ORsRead5.RecordCount > 0 Then
                    ORsRead5.MoveFirst()
                    Do
                        TdrDetails = TdtDetails.NewRow()
                        TdrDetails("AuditedSection") = ORsRead5.Fields("txt1").Value
                        TdrDetails("DateOfAudit") = Mid(CStr(ORsRead5.Fields("txt2").Value), 7, 4) & "-" & Mid(CStr(ORsRead5.Fields("txt2").Value), 4, 2) & "-" & Mid(CStr(ORsRead5.Fields("txt2").Value), 1, 2)
                        If Val(Mid(GlYear, 1, 4)) >= 2020 Then TdrDetails("AuditFlag") = "Y"
                        TdrDetails("AuditInfo_ID") = Val("0")
                        TdtDetails.Rows.Add(TdrDetails)
                        ORsRead5.MoveNext()
                    Loop While Not (ORsRead5.EOF = True)
                End If
                ORsRead5.Close()
            End If
            If ORsRead.RecordCount > 0 Then
                ORsRead.MoveFirst()
                TdrNatOfBus = TdtNatOfBussiness.NewRow()
                TdrNatOfBus("NatOfBus_Id") = Val("902")
                TdrNatOfBus("PartA_GEN2_Id") = Val("3")
                TdtNatOfBussiness.Rows.Add(TdrNatOfBus)
                Do
                    If Trim("" & ORsRead.Fields("FIG_1").Value) <> "" Then
                        TdrTrade = TdtTradeMaster.NewRow()
                        TdrTrade("Code") = "" & ORsRead.Fields("FIG_1").Value
                        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                            TdrTrade("TradeName1") = "" & ORsRead.Fields("DESCR").Value
                        Else
                            TdrTrade("Business_Id") = Val(GNatOfBus_Id)
                        End If
                        TdrTrade("NatOfBus_Id") = Val("902")
                        TdtTradeMaster.Rows.Add(TdrTrade)
                        If Val(Mid(GlYear, 1, 4)) < 2016 Then
                            If ("" & ORsRead.Fields("DESCR").Value) <> "" Then
                                TdrTradeMaster = TdtTrade.NewRow()
                                TdrTradeMaster("TradeName") = "" & ORsRead.Fields("DESCR").Value
                                TdrTradeMaster("Business_Id") = Val(GNatOfBus_Id)
                                TdtTrade.Rows.Add(TdrTradeMaster)
                            End If
                        End If
                        GNatOfBus_Id = GNatOfBus_Id + 1
                    End If
                    ORsRead.MoveNext()
                Loop While Not (ORsRead.EOF = True)
            End If
        End If
        ORsRead2.Close()
        ORsRead2 = Nothing
        ORsRead.Close()
        ORsRead = Nothing
    End Sub

    ''' <summary>
    ''' PartB-TI (id 6) with ProfBusGain, CapGain (7) with ShortTerm/LongTerm, IncFromOS and, from 2014,
    ''' DeductionsUndSchVIADtl, from zalverix_1. Ends the program when fig_pgbp differs from
    ''' fig_3i + fig_3ii + the LTCG row's num3.
    ''' </summary>
    Public Sub PartB_TI_Details(ByRef das As DataSet)
        Dim Par As DataTable = das.Tables("PartB-TI")
        Dim PartRow As DataRow
        Dim DedVIA As DataTable = das.Tables("ProfBusGain")
        Dim CapGainTable As DataTable = das.Tables("CapGain")
        Dim CapGainRow As DataRow
        Dim rs As ADODB.Recordset
        Dim ShortsRow As DataTable = das.Tables("ShortTerm")
        Dim rowsterm As DataRow
        Dim LongsRow As DataTable = das.Tables("LongTerm")
        Dim lrowterm As DataRow
        Dim OisRow As DataTable = das.Tables("IncFromOS")
        Dim rowOis As DataRow
        Dim DISRow As DataTable = das.Tables("DeductionsUndSchVIADtl")
        Dim rowDis As DataRow
        Dim rsec As New Recordset
        rsec.CursorLocation = CursorLocationEnum.adUseClient
        rs = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open("select * from zalverix_1 where code = '" & Trim(Glcode).Replace("'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            PartRow = Par.NewRow()
            PartRow("Salaries") = Val(rs.Fields("fig_sal").Value & "")
            PartRow("IncomeFromHP") = Val(rs.Fields("fig_hp").Value & "")
            PartRow("TotalTI") = Val(rs.Fields("fig_tot_heads").Value & "")
            PartRow("CurrentYearLoss") = Val(rs.Fields("fig_loss_set").Value & "")
            PartRow("BalanceAfterSetoffLosses") = Val(rs.Fields("fig_bal_loss").Value & "")
            PartRow("BroughtFwdLossesSetoff") = Val(rs.Fields("fig_bf_loss_set").Value & "")
            PartRow("GrossTotalIncome") = Val(rs.Fields("fig_gti").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                PartRow("IncChargeableTaxSplRates") = Val(rs.Fields("fig_fbt_payable").Value & "")
                PartRow("IncChargeTaxSplRate111A112") = Val(rs.Fields("fig_fbt_payable").Value & "")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                rsec.Open("Select txt1 from efile where code = '" & Trim(Glcode).Replace("'", "''") & "' and type='SITOT'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsec.RecordCount > 0 Then
                    rsec.MoveFirst()
                    PartRow("IncChargeTaxSplRate111A112") = Val(rsec.Fields("txt1").Value & "")
                End If
                rsec.Close()
            End If
            If Val(Mid(GlYear, 1, 4)) < 2014 Then PartRow("DeductionsUnderScheduleVIA") = Val(rs.Fields("fig_ded").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                rowDis = DISRow.NewRow()
                rowDis("PartBchapterVIA") = (DedTot1 + DedTot3)
                rowDis("PartCchapterVIA") = DedTot2
                rowDis("TotDeductUndSchVIA") = Val(rs.Fields("fig_ded").Value & "")
                If Val(rowDis("TotDeductUndSchVIA") & "") < Val(rowDis("PartBchapterVIA") & "") + Val(rowDis("PartCchapterVIA") & "") Then
                    If Val(rowDis("TotDeductUndSchVIA") & "") < Val(rowDis("PartBchapterVIA") & "") Then
                        rowDis("PartCchapterVIA") = 0
                        rowDis("PartBchapterVIA") = Val(rs.Fields("fig_ded").Value & "")
                    Else
                        rowDis("PartCchapterVIA") = (Val(rs.Fields("fig_ded").Value & "") - Val(rowDis("PartBchapterVIA") & ""))
                    End If
                End If
                DISRow.Rows.Add(rowDis)
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then PartRow("DeductionsUnder10Aor10AA") = 0
            PartRow("TotalIncome") = Val(rs.Fields("fig_ti").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then PartRow("DeemedIncomeUs115JC") = Val(rs.Fields("fig_fbt_tax_paid").Value & "")
            PartRow("NetAgricultureIncomeOrOtherIncomeForRate") = Val(rs.Fields("fig_agri").Value & "")
            PartRow("AggregateIncome") = Val(rs.Fields("fig_total").Value & "")
            PartRow("LossesOfCurrentYearCarriedFwd") = Val(rs.Fields("fig_cf_loss").Value & "")
            PartRow("PartB-TI_Id") = Val("6")
            PartRow(ITRNO & "_Id") = Val("1")
            Par.Rows.Add(PartRow)
            Dim ltcg112, amt_to_add As Double
            ltcg112 = 0
            rsec.Open("Select num3 from efile where code = '" & Trim(Glcode).Replace("'", "''") & "' and type='LTCG'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsec.RecordCount > 0 Then
                rsec.MoveFirst()
                ltcg112 = Val(rsec.Fields("num3").Value & "")
            End If
            rsec.Close()
            amt_to_add = 0
            amt_to_add = Val(rs.Fields("fig_3i").Value & "") + Val(rs.Fields("fig_3ii").Value & "") + ltcg112
            If amt_to_add < 0 Then amt_to_add = 0
            If CDec(Val(rs.Fields("fig_pgbp").Value & "")) <> CDec(amt_to_add) Then
                MsgBox("There is some problem in eReturn Generation..." & vbCrLf & "Please restart your software and generate again...", MsgBoxStyle.Information)
                End
            End If
            Dim drdv As DataRow = DedVIA.NewRow()
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then drdv("ProfIncome115BBF") = 0
            drdv("ProfGainNoSpecBus") = Val(rs.Fields("fig_3i").Value & "")
            drdv("ProfGainSpecBus") = Val(rs.Fields("fig_3ii").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then drdv("ProfGainSpecifiedBus") = Format(ltcg112, "###0")
            drdv("TotProfBusGain") = Val(rs.Fields("fig_pgbp").Value & "")
            drdv("PartB-TI_Id") = Val("6")
            If Val(Mid(GlYear, 1, 4)) = 2018 Then drdv("ProfIncome115BBG") = Val("0")
            DedVIA.Rows.Add(drdv)
            CapGainRow = CapGainTable.NewRow()
            If Val(Mid(GlYear, 1, 4)) < 2012 Then CapGainRow("LongTerm") = Val(rs.Fields("fig_l_cap1").Value & "")
            CapGainRow("TotalCapGains") = Val(rs.Fields("fig_total_cap").Value & "")
            CapGainRow("CapGain_Id") = Val("7")
            CapGainRow("PartB-TI_Id") = Val("6")
            CapGainTable.Rows.Add(CapGainRow)
            rowsterm = ShortsRow.NewRow()
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                rowsterm("ShortTermUs111A") = Val(rs.Fields("fig_s_cap1").Value & "")
                rowsterm("ShortTermOther") = Val(rs.Fields("fig_s_cap2").Value & "")
            Else
                rowsterm("ShortTerm15Per") = Val(rs.Fields("fig_s_cap1").Value & "")
                rowsterm("ShortTerm30Per") = 0
                rowsterm("ShortTermAppRate") = Val(rs.Fields("fig_s_cap2").Value & "")
            End If
            rowsterm("TotalShortTerm") = Val(rs.Fields("fig_s_cap3").Value & "")
            rowsterm("CapGain_Id") = Val("7")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then rowsterm("ShortTermSplRateDTAA") = 0
            ShortsRow.Rows.Add(rowsterm)
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                lrowterm = LongsRow.NewRow()
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    lrowterm("LongTermIndexation") = 0
                    lrowterm("LongTermWOIndexation") = 0
                Else
                    lrowterm("LongTerm10Per") = 0
                    lrowterm("LongTerm20Per") = 0
                End If
                lrowterm("TotalLongTerm") = Val(rs.Fields("fig_l_cap1").Value & "")
                rsec.Open("Select * from efile where code = '" & Trim(Glcode).Replace("'", "''") & "' and type='LTCG'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsec.RecordCount > 0 Then
                    If Val(Mid(GlYear, 1, 4)) < 2014 Then
                        lrowterm("LongTermIndexation") = Val(rsec.Fields("num1").Value & "")
                        lrowterm("LongTermWOIndexation") = Val(rsec.Fields("num2").Value & "")
                    Else
                        lrowterm("LongTerm10Per") = Val(rsec.Fields("num2").Value & "")
                        lrowterm("LongTerm20Per") = Val(rsec.Fields("num1").Value & "")
                    End If
                End If
                rsec.Close()
                lrowterm("CapGain_Id") = Val("7")
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then lrowterm("LongTermSplRateDTAA") = 0
                LongsRow.Rows.Add(lrowterm)
            End If
            rowOis = OisRow.NewRow()
            rowOis("OtherSrcThanOwnRaceHorse") = Val(rs.Fields("fig_Other_other").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    rowOis("WinLotteriesRacesGambling") = Val(rs.Fields("fig_fbt_refund").Value & "")
                Else
                    rowOis("IncChargblSplRate") = Val(rs.Fields("fig_fbt_refund").Value & "")
                End If
            End If
            rowOis("FromOwnRaceHorse") = Val(rs.Fields("fig_other_race").Value & "")
            rowOis("TotIncFromOS") = Val(rs.Fields("fig_other").Value & "")
            rowOis("PartB-TI_Id") = Val("6")
            OisRow.Rows.Add(rowOis)
        End If
        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' ScheduleVIA (id 953) with one DeductUndChapVIA row from ret_misc and the efile deduction rows;
    ''' adds to GLTOT6A and sets the GL80* globals and DedTot1-3 read by PartB_TI_Details.
    ''' </summary>
    Public Sub ScheduleVIA_Details(ByRef das As DataSet)
        Dim dtable As DataTable
        Dim drow As DataRow
        Dim rs, rst As Recordset
        Dim dtable2 As DataTable
        Dim drow2 As DataRow
        Dim Totpartb As Double = 0, Totpartc As Double = 0, Totpartcande As Double = 0
        Dim glcode As String = Trim(mdMain.Glcode).Replace("'", "''")
        dtable2 = das.Tables("ScheduleVIA")
        dtable = das.Tables("DeductUndChapVIA")
        rs = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rst = New Recordset
        rst.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open("select * from ret_misc where code = '" & glcode & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            drow2 = dtable2.NewRow()
            drow2("ScheduleVIA_Id") = Val("953")
            drow2(ITRNO & "_Id") = Val("1")
            dtable2.Rows.Add(drow2)
            drow = dtable.NewRow()
            drow("Section80C") = Val(rs.Fields("fig_262").Value & "")
            GL80COld = Val(rs.Fields("fig_262").Value & "")
            GLTOT6A = GLTOT6A + Val(rs.Fields("fig_262").Value & "")
            drow("Section80CCC") = Val(rs.Fields("fig_235").Value & "")
            GLTOT6A = GLTOT6A + Val(rs.Fields("fig_235").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                drow("Section80CCD") = Val(rs.Fields("num_933").Value & "")
                GLTOT6A = GLTOT6A + Val(rs.Fields("num_933").Value & "")
            Else
                rst.Open("Select * from efile where code = '" & glcode & "' and type='80CCD'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rst.RecordCount > 0 Then
                    drow("Section80CCDEmployeeOrSE") = Val(rst.Fields("num2").Value & "")
                    drow("Section80CCDEmployer") = Val(rst.Fields("num1").Value & "")
                    GLTOT6A = GLTOT6A + Val(rst.Fields("num1").Value & "") + Val(rst.Fields("num2").Value & "")
                Else
                    drow("Section80CCDEmployeeOrSE") = 0
                    drow("Section80CCDEmployer") = 0
                End If
                rst.Close()
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                drow("Section80CCD1B") = 0
                rst.Open("Select * from efile where code = '" & glcode & "' and type='80CCD1B'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rst.RecordCount > 0 Then
                    drow("Section80CCD1B") = Format(Val(rst.Fields("txt1").Value & ""), "###0")
                    GLTOT6A = GLTOT6A + Val(rst.Fields("txt1").Value & "")
                End If
                rst.Close()
                drow("Section80JJAA") = Val(rs.Fields("fig_257").Value & "")
                GLTOT6A = GLTOT6A + Val(rs.Fields("fig_257").Value & "")
            End If
            GL80D_CAT = ""
            If Val(Mid(GlYear, 1, 4)) >= 2011 And Val(Mid(GlYear, 1, 4)) < 2013 Then drow("Section80CCF") = Val(rs.Fields("fig_80CCF").Value & "")
            drow("Section80D") = Val(rs.Fields("fig_236").Value & "")
            GL80D = Val(rs.Fields("fig_236").Value & "")
            GLTOT6A = GLTOT6A + Val(rs.Fields("fig_236").Value & "")
            If Val(rs.Fields("fig_236").Value & "") > 0 And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                rst.Open("select txt1 from efile where code  = '" & glcode & "' and type = '80D_CAT'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rst.RecordCount > 0 Then
                    If Val(rst.Fields("txt1").Value & "") <> 0 Then GL80D_CAT = rst.Fields("txt1").Value & ""
                End If
                rst.Close()
            End If
            drow("Section80DD") = Val(rs.Fields("fig_237").Value & "")
            drow("Section80DDB") = Val(rs.Fields("fig_240").Value & "")
            GLTOT6A = GLTOT6A + Val(rs.Fields("fig_237").Value & "") + Val(rs.Fields("fig_240").Value & "")
            If Val(rs.Fields("fig_237").Value & "") > 0 Then
                If Val(rs.Fields("fig_237").Value & "") < 100000 Then
                    GL80DD = "1"
                Else
                    GL80DD = "2"
                End If
            End If
            If Val(rs.Fields("fig_240").Value & "") > 0 Then
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    If Val(rs.Fields("fig_240").Value & "") <= 40000 Then
                        GL80DDB = "1"
                    ElseIf Val(rs.Fields("fig_240").Value & "") <= 60000 Then
                        GL80DDB = "2"
                    Else
                        GL80DDB = "3"
                    End If
                Else
                    If Val(rs.Fields("fig_240").Value & "") <= 40000 Then
                        GL80DDB = "1"
                    Else
                        GL80DDB = "2"
                    End If
                End If
            End If
            drow("Section80E") = Val(rs.Fields("fig_239").Value & "")
            GLTOT6A = GLTOT6A + Val(rs.Fields("fig_239").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2016 Or Val(Mid(GlYear, 1, 4)) >= 2017 Then
                drow("Section80EE") = 0
                rst.Open("Select * from efile where code = '" & glcode & "' and type='80EE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rst.RecordCount > 0 Then
                    drow("Section80EE") = Format(Val(rst.Fields("txt1").Value & ""), "###0")
                    GLTOT6A = GLTOT6A + Val(rst.Fields("txt1").Value & "")
                End If
                rst.Close()
            End If
            drow("Section80G") = Val(rs.Fields("fig_242").Value & "")
            drow("Section80GG") = Val(rs.Fields("fig_243").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2014 Then drow("Section80GGA") = Val(rs.Fields("fig_248").Value & "")
            drow("Section80GGC") = Val(rs.Fields("fig_264").Value & "")
            GLTOT6A = GLTOT6A + Val(rs.Fields("fig_242").Value & "") + Val(rs.Fields("fig_243").Value & "") + Val(rs.Fields("fig_248").Value & "") + Val(rs.Fields("fig_264").Value & "")
            drow("Section80IA") = Val(rs.Fields("fig_292").Value & "")
            drow("Section80IB") = Val(rs.Fields("fig_295").Value & "")
            drow("Section80IC") = Val(rs.Fields("fig_252").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                If Val(Mid(GlYear, 1, 4)) < 2018 Then drow("Section80ID") = Val(rs.Fields("fig_256").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2020 Then drow("Section80CCG") = Val(rs.Fields("fig_8810").Value & "")
                drow("Section80TTA") = Val(rs.Fields("fig_8815").Value & "")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                drow("Section80TTB") = 0
                rst.Open("Select * from efile where code = '" & glcode & "' and type='80TTB'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rst.RecordCount > 0 Then
                    drow("Section80TTB") = Format(Val(rst.Fields("txt1").Value & ""), "###0")
                    GLTOT6A = GLTOT6A + Val(rst.Fields("txt1").Value & "")
                End If
                rst.Close()
            End If
            Dim TotalHomeLoanInterest As Double = 0
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                drow("Section80EEA") = 0
                rst.Open("Select * from efile where code = '" & glcode & "' and type='80EEA'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rst.RecordCount > 0 Then
                    drow("Section80EEA") = Format(Val(rst.Fields("txt1").Value & ""), "###0")
                    GLTOT6A = GLTOT6A + Val(rst.Fields("txt1").Value & "")
                    TotalHomeLoanInterest += Val(rst.Fields("txt1").Value & "")
                End If
                rst.Close()
                drow("Section80EEB") = 0
                rst.Open("Select * from efile where code = '" & glcode & "' and type='80EEB'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rst.RecordCount > 0 Then
                    drow("Section80EEB") = Format(Val(rst.Fields("txt1").Value & ""), "###0")
                    GLTOT6A = GLTOT6A + Val(rst.Fields("txt1").Value & "")
                    TotalHomeLoanInterest += Val(rst.Fields("txt1").Value & "")
                End If
                rst.Close()
            End If
            GLTOT6A = GLTOT6A + Val(rs.Fields("fig_292").Value & "") + Val(rs.Fields("fig_295").Value & "") + Val(rs.Fields("fig_252").Value & "") + Val(rs.Fields("fig_256").Value & "") + Val(rs.Fields("fig_8810").Value & "") + Val(rs.Fields("fig_8815").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                drow("Section80JJA") = Val(rs.Fields("fig_256").Value & "")
            Else
                drow("Section80JJA") = Val("0")
                rst.Open("select * from efile where code = '" & glcode & "' and type = '80JJA'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rst.RecordCount > 0 Then
                    rst.MoveFirst()
                    drow("Section80JJA") = Val(rst.Fields("num1").Value & "")
                    GLTOT6A = GLTOT6A + Val(rst.Fields("num1").Value & "")
                End If
                rst.Close()
            End If
            drow("Section80U") = Val(rs.Fields("fig_283").Value & "")
            GLTOT6A = GLTOT6A + Val(rs.Fields("fig_283").Value & "")
            If Val(drow("Section80U") & "") > 0 Then
                If Val(drow("Section80U") & "") = 75000 Then
                    GL80U = "1"
                Else
                    GL80U = "2"
                End If
            End If
            drow("Section80RRB") = Val(rs.Fields("fig_282").Value & "")
            drow("Section80QQB") = Val(rs.Fields("fig_275").Value & "")
            GLTOT6A = GLTOT6A + Val(rs.Fields("fig_282").Value & "") + Val(rs.Fields("fig_275").Value & "")
            Dim tota As Double = 0
            Dim totb As Double = 0
            Dim totc As Double = 0
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                tota = Val(rs.Fields("fig_264").Value & "") + Val(rs.Fields("fig_248").Value & "") + Val(rs.Fields("fig_243").Value & "") + Val(rs.Fields("fig_242").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2016 Then tota += Val(drow("Section80EE") & "")
                If Val(Mid(GlYear, 1, 4)) >= 2017 Then tota += Val(drow("Section80EE") & "")
                If Val(Mid(GlYear, 1, 4)) >= 2016 Then tota += Val(drow("Section80CCD1B") & "")
                tota = TotalHomeLoanInterest + tota + Val(rs.Fields("fig_239").Value & "") + Val(rs.Fields("fig_240").Value & "") + Val(rs.Fields("fig_237").Value & "") + Val(rs.Fields("fig_236").Value & "") + Val(rs.Fields("fig_80CCF").Value & "") + Val(rs.Fields("fig_235").Value & "") + Val(rs.Fields("fig_262").Value & "")
                tota = tota + Val(drow("Section80CCDEmployeeOrSE") & "") + Val(drow("Section80CCDEmployer") & "") + Val(rs.Fields("num_933").Value & "") + Val(rs.Fields("fig_8810").Value & "")
                totb = Val(rs.Fields("fig_292").Value & "") + Val(rs.Fields("fig_295").Value & "") + Val(rs.Fields("fig_252").Value & "") + Val(rs.Fields("fig_256").Value & "") + Val(drow("Section80JJA") & "") + Val(rs.Fields("fig_282").Value & "") + Val(rs.Fields("fig_275").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2016 Then totb += Val(drow("Section80JJAA") & "")
                totc = Val(rs.Fields("fig_8815").Value & "") + Val(rs.Fields("fig_283").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then totc += Val(drow("Section80TTB") & "")
                drow("totpartbchaptervia") = tota
                GlDEDTot1 = tota
                drow("totpartcchaptervia") = totb
                drow("totpartcaanddchaptervia") = totc
                Totpartb = tota
                Totpartc = totb
                Totpartcande = totc
            End If
            drow("TotalChapVIADeductions") = Val(rs.Fields("fig_747").Value & "")
            drow("ScheduleVIA_Id") = Val("953")
            rs.Close()
            rs.Open("select * from ret_eret where code = '" & glcode & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                drow("Section80IAB") = Val(rs.Fields("f_80iab").Value & "")
                GLTOT6A = GLTOT6A + Val(rs.Fields("f_80iab").Value & "")
            Else
                drow("Section80IAB") = Val("0")
            End If
            dtable.Rows.Add(drow)
        End If
        rs.Close()
        rs = Nothing
        DedTot1 = Totpartb
        DedTot2 = Totpartc
        DedTot3 = Totpartcande
    End Sub

    ''' <summary>ScheduleSTTR (id 954) with IncChrgSTT from ret_misc; before 2014 only.</summary>
    Public Sub ScheduleSTTR_Details(ByRef das As DataSet)
        Dim dtbl As DataTable
        Dim drow As DataRow
        Dim rsdb As Recordset
        Dim currentTable As DataTable = das.Tables("ScheduleSTTR")
        dtbl = das.Tables("IncChrgSTT")
        rsdb = New Recordset
        rsdb.CursorLocation = CursorLocationEnum.adUseClient
        rsdb.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
        If rsdb.RecordCount > 0 Then
            rsdb.MoveFirst()
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                drow = currentTable.NewRow()
                drow("TaxPaySTTAvgRate") = Val(rsdb.Fields("fig_8915").Value & "")
                drow("STTPaid") = Val(rsdb.Fields("fig_8920").Value & "")
                drow("RebateUs88E") = Val(rsdb.Fields("fig_8930").Value & "")
                drow("ScheduleSTTR_Id") = Val("954")
                drow(ITRNO & "_Id") = Val("1")
                currentTable.Rows.Add(drow)
                drow = dtbl.NewRow()
                drow("STTNonSpecBus") = Val(rsdb.Fields("fig_8900").Value & "")
                drow("STTSpecBus") = Val(rsdb.Fields("fig_8905").Value & "")
                drow("TotChrgAmtSTT") = Val(rsdb.Fields("fig_8910").Value & "")
                drow("ScheduleSTTR_Id") = Val("954")
                dtbl.Rows.Add(drow)
            End If
        End If
        rsdb.Close()
        rsdb = Nothing
    End Sub

    ''' <summary>ScheduleSPI (id 48) with one SpecifiedPerson per named ret_taxes CLUB row.</summary>
    Public Sub ScheduleSPI_Details(ByRef das As DataSet)
        Dim dtbl As DataTable
        Dim drow As DataRow
        Dim rsdb As Recordset
        Dim currentTable As DataTable = das.Tables("ScheduleSPI")
        dtbl = das.Tables("SpecifiedPerson")
        rsdb = New Recordset
        rsdb.CursorLocation = CursorLocationEnum.adUseClient
        rsdb.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'CLUB'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)
        If rsdb.RecordCount > 0 Then
            rsdb.MoveFirst()
            If Trim(rsdb.Fields("name_bank").Value & "") <> "" Then
                drow = currentTable.NewRow()
                drow("ScheduleSPI_Id") = Val("48")
                drow(ITRNO & "_Id") = Val("1")
                currentTable.Rows.Add(drow)
                While Not rsdb.EOF
                    If Trim(rsdb.Fields("name_bank").Value & "") <> "" Then
                        drow = dtbl.NewRow()
                        drow("SpecifiedPersonName") = rsdb.Fields("name_bank").Value & ""
                        If rsdb.Fields("TAN").Value & "" <> "" Then drow("PANofSpecPerson") = rsdb.Fields("TAN").Value & ""
                        drow("ReltnShip") = rsdb.Fields("add_bank1").Value & ""
                        If Val(Mid(GlYear, 1, 4)) < 2019 Then drow("NatureOfInc") = rsdb.Fields("add_bank2").Value & ""
                        drow("AmtIncluded") = Val(rsdb.Fields("bank_amt").Value & "")
                        drow("ScheduleSPI_Id") = Val("48")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            Dim heads As Object = rsdb.Fields("add_bank2").Value
                            If heads = "Other Sources" Then
                                drow("HeadIncIncluded") = "OS"
                            ElseIf heads = "House Property Income" Then
                                drow("HeadIncIncluded") = "HP"
                            ElseIf heads = "Business Income" Then
                                drow("HeadIncIncluded") = "BP"
                            ElseIf heads = "Capital Gain" Then
                                drow("HeadIncIncluded") = "CG"
                            Else
                                drow("HeadIncIncluded") = "OS"
                            End If
                        End If
                        dtbl.Rows.Add(drow)
                    End If
                    rsdb.MoveNext()
                End While
            End If
        End If
        rsdb.Close()
        rsdb = Nothing
    End Sub
End Class
