' Builds one row each in the PartB_TI, ProfBusGain, CapGain, ShortTerm, LongTerm, IncFromOS,
' TIDeductions and TIAdditions tables of the given DataSet from the zalverix_1 row for Glcode,
' plus several efile rows picked by code and type; many columns are written only within certain
' GlYear ranges. Child rows are tied to the parent by the fixed PartB_TI_Id 6, and ShortTerm and
' LongTerm are tied to CapGain by CapGain_Id 7. As it runs, the method raises GLTI2018 by
' IncChargeableUs11_4 and TotalAdditions and lowers it by TotalDeductions, and it may set
' RefuseXML to True. If fig_pgbp does not agree with its parts, it ends the whole program partway
' through.
Partial Public Class clsMain

    ''' <summary>
    ''' Fills PartB_TI and its child tables with one row each, taken from the zalverix_1 row of Glcode.
    ''' If zalverix_1 has no row for the code, no rows are added. The year is Val of the first four
    ''' characters of GlYear, so text that does not start with digits counts as 0 and follows the
    ''' pre-2014 branches.
    ''' </summary>
    Public Sub PartB_TI_Details(ByRef das As DataSet)
        ' Receives T_F_1 num2 only when the year is before 2014, and is written later to
        ' ExemptionUs11_1D; from 2014 the same value goes to VcCorpusSec11 instead.
        Dim GLVCc = 0.0
        Dim RS = New DataTable
        RS = das.Tables("PartB_TI")
        Dim RS1 As DataRow

        Dim RS1a = New DataTable
        RS1a = das.Tables("ProfBusGain")
        Dim RS1a1 As DataRow

        Dim RS2A = New DataTable
        RS2A = das.Tables("CapGain")
        Dim RS2A1 As DataRow
        Dim RS2B = New DataTable
        RS2B = das.Tables("ShortTerm")
        Dim RS2B1 As DataRow
        Dim RS2C = New DataTable
        RS2C = das.Tables("LongTerm")
        Dim RS2C1 As DataRow

        Dim RS3 = New DataTable
        RS3 = das.Tables("IncFromOS")
        Dim RS31 As DataRow


        Dim RS4A = New DataTable
        RS4A = das.Tables("TIDeductions")
        Dim RS4A1 As DataRow
        Dim RS4B = New DataTable
        RS4B = das.Tables("TIAdditions")
        Dim RS4B1 As DataRow
        Dim GLC24A1 = 0.0
        Dim rsitr1 As New ADODB.Recordset
        ' Client-side cursors let RecordCount report the real row count, which every "> 0"
        ' test here relies on.
        rsitr1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsitr1a As New ADODB.Recordset
        rsitr1a.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsitr2 As New ADODB.Recordset
        rsitr2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs2014 As New ADODB.Recordset
        rs2014.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Sum of T_F_2014 txt1 to txt4, or 0 when that row is absent; it is added to the first
        ' TotalTI value.
        Dim GLIncRebate111 As Double = 0
        ' T_F_2014 is read before zalverix_1 because its four amounts feed TotalTI. Its row stays open
        ' for the exemption columns below.
        rs2014.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'T_F_2014'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' No MoveFirst is needed because a recordset that has just been opened is positioned on
        ' its first record.
        If rs2014.RecordCount > 0 Then
            GLIncRebate111 = Val(rs2014.Fields("txt1").Value & "") + Val(rs2014.Fields("txt2").Value & "") + Val(rs2014.Fields("txt3").Value & "") + Val(rs2014.Fields("txt4").Value & "")
        End If

        ' Only the first zalverix_1 row for the code is used.
        rsitr1.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsitr1.RecordCount > 0 Then
            rsitr1.MoveFirst()

            RS1 = RS.NewRow
            RS1("IncomeFromHP") = Val(rsitr1.Fields("fig_hp").Value & "")
            RS1("GrossIncome") = Val(rsitr1.Fields("fig_tot_heads").Value & "")
            ' Before 2015 AggregateIncomeUs1112 is never assigned, so the column keeps its
            ' default.
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then RS1("AggregateIncomeUs1112") = Val(rsitr1.Fields("fig_tot_heads").Value & "")
            ' Stays 0 when there is no SEC(11)4 row, even if fig_3i is non-zero.
            RS1("IncChargeableUs11_4") = 0
            ' rsitr1a is reused for each efile lookup that follows, so every Open is paired with a
            ' Close, because an ADO recordset cannot be opened again while it is open. Doubling
            ' single quotes in Glcode keeps a code that contains an apostrophe inside the SQL
            ' literal.
            rsitr1a.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SEC(11)4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsitr1a.RecordCount > 0 Then
                ' A negative or zero txt1 subtracts nothing. For example, fig_3i 50000 and txt1
                ' 12000 give 38000, while txt1 -200 gives 50000.
                RS1("IncChargeableUs11_4") = Val(rsitr1.Fields("fig_3i").Value & "") - IIf(Val(rsitr1a.Fields("txt1").Value & "") > 0, Val(rsitr1a.Fields("txt1").Value & ""), 0)
                GLC24A1 = Val(rsitr1.Fields("fig_3i").Value & "") - IIf(Val(rsitr1a.Fields("txt1").Value & "") > 0, Val(rsitr1a.Fields("txt1").Value & ""), 0)
            End If
            rsitr1a.Close()
            ' Gross total income is clamped at 0 only when the year parses as a positive number,
            ' so a year that reads as 0 keeps a negative value.
            Dim dbltemp = Val(rsitr1.Fields("fig_gti").Value & "")
            If Val(Mid(GlYear, 1, 4)) > 0 And dbltemp < 0 Then dbltemp = 0
            ' For years from 2017 this value is replaced further down by the ComputeEfileTotal1
            ' result.
            RS1("TotalTI") = dbltemp + Val(rsitr1.Fields("fig_loss_set").Value & "") + GLIncRebate111
            ' The running total is raised here, before any of the child tables are built.
            GLTI2018 = GLTI2018 + Val(RS1("IncChargeableUs11_4") & "")
            ' From 2014, ExemptionOtherthenUs10 is always txt4, but the combined Sec 10 total is
            ' written only for 2014 to 2016, and the 10(21) and 10(23C) splits only for 2014 to
            ' 2017.
            If rs2014.RecordCount > 0 And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                If Val(Mid(GlYear, 1, 4)) < 2017 Then RS1("IncExemptUnderSec10") = Val(rs2014.Fields("txt2").Value & "") + Val(rs2014.Fields("txt3").Value & "") + Val(rs2014.Fields("txt4").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RS1("ExemptionUs10_21") = Val(rs2014.Fields("txt2").Value & "")
                    RS1("ExemptionUs10_23C") = Val(rs2014.Fields("txt3").Value & "")
                End If
                RS1("ExemptionOtherthenUs10") = Val(rs2014.Fields("txt4").Value & "")
            End If
            If rs2014.RecordCount > 0 And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                ' txt7 decides which exemption column gets txt2, and txt8 decides which gets txt3.
                ' The match is on the exact text, and a code that is not listed writes nothing.
                If rs2014.Fields("txt7").Value & "" <> "" Then
                    Select Case rs2014.Fields("txt7").Value & ""
                        Case "10(21)" : RS1("ExemptionUs1021") = Val(rs2014.Fields("txt2").Value & "")
                        Case "10(22B)" : RS1("ExemptionUs10_22B") = Val(rs2014.Fields("txt2").Value & "")
                        Case "10(23A)" : RS1("ExemptionUs10_23A") = Val(rs2014.Fields("txt2").Value & "")
                        Case "10(23B)" : RS1("ExemptionUs10_23B") = Val(rs2014.Fields("txt2").Value & "")
                        ' From 2018, the three 10(23C) sub-clauses are added onto the txt4 already
                        ' stored in ExemptionOtherthenUs10 rather than kept separate. For example,
                        ' txt4 1000 and txt2 500 give 1500.
                        Case "10(23C)(iv)" : If Val(Mid(GlYear, 1, 4)) >= 2018 Then RS1("ExemptionOtherthenUs10") = Val(RS1("ExemptionOtherthenUs10") & "") + Val(rs2014.Fields("txt2").Value & "") Else RS1("ExemptionUs10_23Civ") = Val(rs2014.Fields("txt2").Value & "")
                        Case "10(23C)(v)" : If Val(Mid(GlYear, 1, 4)) >= 2018 Then RS1("ExemptionOtherthenUs10") = Val(RS1("ExemptionOtherthenUs10") & "") + Val(rs2014.Fields("txt2").Value & "") Else RS1("ExemptionUs10_23Cv") = Val(rs2014.Fields("txt2").Value & "")
                        Case "10(23C)(vi)" : If Val(Mid(GlYear, 1, 4)) >= 2018 Then RS1("ExemptionOtherthenUs10") = Val(RS1("ExemptionOtherthenUs10") & "") + Val(rs2014.Fields("txt2").Value & "") Else RS1("ExemptionUs10_23Cvi") = Val(rs2014.Fields("txt2").Value & "")
                        Case "10(23C(iva))" : RS1("ExemptionUs10_23Cvia") = Val(rs2014.Fields("txt2").Value & "")
                    End Select
                End If
                If rs2014.Fields("txt8").Value & "" <> "" Then
                    Select Case rs2014.Fields("txt8").Value & ""
                        Case "10(23C)(iiiab)" : RS1("ExemptionUs10_23Ciiiab") = Val(rs2014.Fields("txt3").Value & "")
                        Case "10(23C)(iiiac)" : RS1("ExemptionUs10_23Ciiiac") = Val(rs2014.Fields("txt3").Value & "")
                        Case "10(23C)(iiiad)" : RS1("ExemptionUs10_23Ciiiad") = Val(rs2014.Fields("txt3").Value & "")
                        Case "10(23C)(iiiae)" : RS1("ExemptionUs10_23Ciiiae") = Val(rs2014.Fields("txt3").Value & "")
                        Case "10(23D)" : RS1("ExemptionUs10_23CD") = Val(rs2014.Fields("txt3").Value & "")
                        Case "10(23DA)" : RS1("ExemptionUs10_23CDA") = Val(rs2014.Fields("txt3").Value & "")
                        Case "10(23FB)" : RS1("ExemptionUs10_23CFB") = Val(rs2014.Fields("txt3").Value & "")
                        Case "10(24)" : RS1("ExemptionUs10_24") = Val(rs2014.Fields("txt3").Value & "")
                        Case "10(46)" : RS1("ExemptionUs10_46") = Val(rs2014.Fields("txt3").Value & "")
                        Case "10(47)" : RS1("ExemptionUs10_47") = Val(rs2014.Fields("txt3").Value & "")
                    End Select
                End If
            End If
            If rs2014.RecordCount > 0 And Val(Mid(GlYear, 1, 4)) >= 2018 Then RS1("TotExemptionUs10_23Cto10_47") = Val(rs2014.Fields("txt3").Value & "")
            ' TotalIncomeChargeable exists only for 2014 to 2016. It is the clamped gross total
            ' income plus the loss set-off, without the T_F_2014 amounts that TotalTI includes.
            If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2017 Then RS1("TotalIncomeChargeable") = dbltemp + Val(rsitr1.Fields("fig_loss_set").Value & "")
            RS1("CurrentYearLoss") = Val(rsitr1.Fields("fig_loss_set").Value & "")
            ' For 2017 and later this is replaced by GrossIncome minus fig_loss_set.
            RS1("GrossTotalIncome") = dbltemp
            RS1("IncChargeTaxSplRate111A112") = Val(rsitr1.Fields("fig_fbt_payable").Value & "")

            If Val(Mid(GlYear, 1, 4)) < 2019 Then RS1("DeductionsUnderScheduleVIA") = Val(rsitr1.Fields("fig_ded").Value & "")

            ' From 2014 a negative total income is reported as 0, while earlier years pass it
            ' through as it is. AggregateIncome below follows the same rule.
            If Val(rsitr1.Fields("fig_ti").Value & "") < 0 And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RS1("TotalIncome") = 0
            Else
                RS1("TotalIncome") = Val(rsitr1.Fields("fig_ti").Value & "")
            End If
            RS1("IncChargeableTaxSplRates") = Val(rsitr1.Fields("fig_fbt_payable").Value & "")
            RS1("NetAgricultureIncomeOrOtherIncomeForRate") = Val(rsitr1.Fields("fig_agri").Value & "")
            If Val(rsitr1.Fields("fig_total").Value & "") < 0 And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RS1("AggregateIncome") = 0
            Else
                RS1("AggregateIncome") = Val(rsitr1.Fields("fig_total").Value & "")
            End If

            RS1("DonationsUs115BBC") = 0
            rsitr1a.Open("Select num1,num2,num3 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='ANNDON'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsitr1a.RecordCount > 0 Then
                ' The result can be negative when num2 is larger than num1, for example 3000 -
                ' 5000 = -2000.
                RS1("DonationsUs115BBC") = Val(rsitr1a.Fields("num1").Value & "") - Val(rsitr1a.Fields("num2").Value & "")
            End If
            rsitr1a.Close()
            RS1("IncChrgbleMaxMarginalRates") = 0
            rsitr1a.Open("Select num3 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsitr1a.RecordCount > 0 Then
                RS1("IncChrgbleMaxMarginalRates") = Val(rsitr1a.Fields("num3").Value & "")
            End If
            rsitr1a.Close()

            ' These fixed ids are the keys that the child rows below repeat in order to link to
            ' this row.
            RS1("PartB_TI_Id") = Val("6")
            RS1("ZALVERIX7_Id") = Val("1")

            ' T_F_1 num2 is stored directly from 2014 and held in GLVCc for earlier years. When no
            ' T_F_1 row exists, VcCorpusSec11 is left unassigned.
            rsitr1a.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsitr1a.RecordCount > 0 Then
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    RS1("VcCorpusSec11") = Val(rsitr1a.Fields("num2").Value & "")
                Else
                    GLVCc = Val(rsitr1a.Fields("num2").Value & "")
                End If

            End If
            rsitr1a.Close()
            Dim GLED1 As Double = 0
            ' From 2018, a D_CONTR row replaces the T_F_1 figure with its txt1. Without that row
            ' the T_F_1 value stays.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                rsitr1a.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsitr1a.RecordCount > 0 Then
                    RS1("VcCorpusSec11") = Val(rsitr1a.Fields("txt1").Value & "")
                End If
                rsitr1a.Close()
            End If
            ' GLED1 is taken before the 2019 replacement below, so from 2019 it holds D_CONTR txt1
            ' (or the T_F_1 figure), while the column ends up holding txt2. Moving this line after
            ' that block would change GrossIncome. An unassigned column reads as 0 through Val of
            ' the DBNull concatenated with "".
            If Val(Mid(GlYear, 1, 4)) > 2013 Then GLED1 = Val(RS1("VcCorpusSec11") & "")
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                rsitr1a.Open("select txt2 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsitr1a.RecordCount > 0 Then
                    RS1("VcCorpusSec11") = Val(rsitr1a.Fields("txt2").Value & "")
                End If
                rsitr1a.Close()
            End If


            ' From 2017 the row's total, gross income and gross total income are recomputed
            ' through ComputeEfileTotal1 and ComputeEfileTotal2, and they override the values set
            ' earlier.
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                ' A negative ComputeEfileTotal1 result is reported as 0.
                If ComputeEfileTotal1(Val(rsitr1.Fields("fig_3i").Value & "")) >= 0 Then RS1("TotalTI") = ComputeEfileTotal1(Val(rsitr1.Fields("fig_3i").Value & "")) Else RS1("TotalTI") = 0
                RS1("TotIncNotPart7And11Abv") = Val(rsitr1.Fields("fig_3i").Value & "") + Val(rsitr1.Fields("fig_total_cap").Value & "") + Val(rsitr1.Fields("fig_s_cap3").Value & "") + Val(rsitr1.Fields("fig_other").Value & "")
                Dim GLExempt2014 As Double = 0
                ' This is the same T_F_2014 sum as GLIncRebate111 without txt1.
                If rs2014.RecordCount > 0 Then GLExempt2014 = Val(rs2014.Fields("txt2").Value & "") + Val(rs2014.Fields("txt3").Value & "") + Val(rs2014.Fields("txt4").Value & "")
                ' A result of exactly 0 or below gives 0. For example, heads 100000 - GLED1 20000
                ' + 5000 - exempt 15000 = 70000.
                If Val(rsitr1.Fields("fig_tot_heads").Value & "") - GLED1 + ComputeEfileTotal2(Val(rsitr1.Fields("fig_3i").Value & "")) - GLExempt2014 > 0 Then RS1("GrossIncome") = Val(rsitr1.Fields("fig_tot_heads").Value & "") - GLED1 + ComputeEfileTotal2(Val(rsitr1.Fields("fig_3i").Value & "")) - GLExempt2014 Else RS1("GrossIncome") = 0
                ' Unlike GrossIncome, this is not clamped, so a loss set-off larger than
                ' GrossIncome gives a negative value.
                RS1("GrossTotalIncome") = Val(RS1("GrossIncome") & "") - Val(rsitr1.Fields("fig_loss_set").Value & "")
            End If
            ' The row is added only after every field above is set. A later change to RS1 would go
            ' to the row already in the table.
            RS.Rows.Add(RS1)

            RS1a1 = RS1a.NewRow
            RS1a1("ProfGainNoSpecBus") = Val(rsitr1.Fields("fig_3i").Value & "")
            RS1a1("PartB_TI_Id") = Val("6")
            RS1a.Rows.Add(RS1a1)

            ' The CapGain row carries CapGain_Id 7, which the ShortTerm and LongTerm rows repeat.
            RS2A1 = RS2A.NewRow
            RS2A1("TotalCapGains") = Val(rsitr1.Fields("fig_total_cap").Value & "")
            RS2A1("CapGain_Id") = Val("7")
            RS2A1("PartB_TI_Id") = Val("6")
            RS2A.Rows.Add(RS2A1)

            RS2B1 = RS2B.NewRow
            ' The split between section 111A and other short-term gains is sent only before 2014.
            ' Later years carry only the total.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                RS2B1("ShortTermUs111A") = Val(rsitr1.Fields("fig_s_cap1").Value & "")
                RS2B1("ShortTermOther") = Val(rsitr1.Fields("fig_s_cap2").Value & "")
            End If
            RS2B1("TotalShortTerm") = Val(rsitr1.Fields("fig_s_cap3").Value & "")
            RS2B1("CapGain_Id") = Val("7")
            RS2B.Rows.Add(RS2B1)

            RS2C1 = RS2C.NewRow
            ' Before 2014 the two long-term figures default to 0 and are filled from the LTCG row
            ' when one exists.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                RS2C1("LongTermIndexation") = 0
                RS2C1("LongTermWOIndexation") = 0
                rsitr1a.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsitr1a.RecordCount > 0 Then
                    RS2C1("LongTermIndexation") = Val(rsitr1a.Fields("num1").Value & "")
                    RS2C1("LongTermWOIndexation") = Val(rsitr1a.Fields("num2").Value & "")
                End If
                rsitr1a.Close()
            End If
            RS2C1("TotalLongTerm") = Val(rsitr1.Fields("fig_l_cap1").Value & "")
            RS2C1("CapGain_Id") = Val("7")
            RS2C.Rows.Add(RS2C1)

            RS31 = RS3.NewRow
            RS31("TotIncFromOS") = Val(rsitr1.Fields("fig_other").Value & "")
            RS31("PartB_TI_Id") = Val("6")
            RS3.Rows.Add(RS31)

            Dim GLLtcgNum3 As Double = 0
            rsitr1a.Open("Select num3 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsitr1a.RecordCount > 0 Then
                rsitr1a.MoveFirst()
                GLLtcgNum3 = Val(rsitr1a.Fields("num3").Value & "")
            End If
            rsitr1a.Close()
            ' Consistency check: fig_pgbp must equal fig_3i + fig_3ii + LTCG num3 exactly, as
            ' Doubles. For example, 80000 = 60000 + 15000 + 5000 passes. On a mismatch, End stops
            ' the application at once, so no later table gets its row and no recordset here is
            ' closed.
            If Not (Val(rsitr1.Fields("fig_pgbp").Value & "") = Val(rsitr1.Fields("fig_3i").Value & "") + Val(rsitr1.Fields("fig_3ii").Value & "") + GLLtcgNum3) Then
                MsgBox("There is some problem in eReturn Generation..." & vbCrLf & "Please restart your software and generate again...", MsgBoxStyle.Information)
                End
            End If

            ' Every deduction amount starts at 0, so the row is still complete when the T_F_1 or
            ' T_F_2 row is absent. ExercisedBfDueDateFlag defaults to "N" only from 2017.
            RS4A1 = RS4A.NewRow
            RS4A1("AmtAppliedtForCharitablePurpose") = 0
            If Val(Mid(GlYear, 1, 4)) < 2014 Then RS4A1("AmtAppliedtForRelegiousPurpose") = 0
            RS4A1("AmtDeemedForCharitable") = 0
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then RS4A1("ExercisedBfDueDateFlag") = "N"
            RS4A1("AmtAccumulatedForCharitable") = 0
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                RS4A1("ExemptionUs11_1C") = 0
                RS4A1("ExemptionUs11_1D") = GLVCc
                RS4A1("ExemptionUs10") = 0
                RS4A1("ExemptionUs13A") = 0
            End If
            RS4A1("AmtFulfilledUs11_2") = 0
            RS4A1("TotalDeductions") = 0
            ' T_F_1 is read again here, this time for its deduction fields.
            rsitr1a.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsitr1a.RecordCount > 0 Then
                RS4A1("AmtAppliedtForCharitablePurpose") = Val(rsitr1a.Fields("txt1").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    rsitr2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsitr2.RecordCount > 0 Then
                        rsitr2.MoveFirst()
                        ' From 2014 a T_F_2014_1 row replaces the T_F_1 txt1 figure for
                        ' AmtAppliedtForCharitablePurpose, but TotalDeductions below still sums
                        ' T_F_1 txt1.
                        RS4A1("AmtAppliedtForCharitablePurpose") = Val(rsitr2.Fields("txt1").Value & "")
                        RS4A1("AmtAppliedForRelegiousPurposeUs111A") = Val(rsitr2.Fields("txt2").Value & "")
                        RS4A1("AmtAppForCharitablePurposeRepayment") = Val(rsitr2.Fields("txt4").Value & "")
                        ' The flag is set only when T_F_1 txt2, the deemed amount, is positive. It
                        ' becomes "Y" when T_F_2014_1 txt3 is non-zero. This branch also writes
                        ' the flag for 2014 to 2016, which have no default.
                        If Val(rsitr1a.Fields("txt2").Value & "") > 0 Then
                            RS4A1("ExercisedBfDueDateFlag") = IIf(Val(rsitr2.Fields("txt3").Value & "") = 0, "N", "Y")
                            ' The date of furnishing is sent only from 2018, only with flag "Y"
                            ' and only when txt5 is not blank.
                            If Val(Mid(GlYear, 1, 4)) >= 2018 And RS4A1("ExercisedBfDueDateFlag") = "Y" And rsitr2.Fields("txt5").Value & "" <> "" Then RS4A1("DateOfFurnishing") = MdaDate(rsitr2.Fields("txt5").Value & "")
                        End If
                    End If
                    rsitr2.Close()
                End If
                RS4A1("AmtDeemedForCharitable") = Val(rsitr1a.Fields("txt2").Value & "")
                RS4A1("AmtAccumulatedForCharitable") = Val(rsitr1a.Fields("txt3").Value & "")
                ' Before 2014, TotalDeductions stays 0 here and is set from T_F_2 txt3 further
                ' down.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    RS4A1("ExemptionUs11_1C") = Val(rsitr1a.Fields("num1").Value & "")
                Else
                    RS4A1("AmtForCharitableUs111") = Val(rsitr1a.Fields("num1").Value & "")
                    ' For example, txt1 10000 + txt2 2000 + txt3 3000 + num1 4000 + num3 1000
                    ' gives 20000.
                    RS4A1("TotalDeductions") = Val(rsitr1a.Fields("txt1").Value & "") + Val(rsitr1a.Fields("txt2").Value & "") + Val(rsitr1a.Fields("txt3").Value & "") + Val(rsitr1a.Fields("num1").Value & "") + Val(rsitr1a.Fields("num3").Value & "")
                End If
                RS4A1("AmtFulfilledUs11_2") = Val(rsitr1a.Fields("num3").Value & "")
            End If
            rsitr1a.Close()
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                rsitr1a.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsitr1a.RecordCount > 0 Then
                    RS4A1("ExemptionUs10") = Val(rsitr1a.Fields("txt1").Value & "")
                    RS4A1("ExemptionUs13A") = Val(rsitr1a.Fields("txt2").Value & "")
                    RS4A1("TotalDeductions") = Val(rsitr1a.Fields("txt3").Value & "")
                End If
                rsitr1a.Close()
            End If
            RS4A1("PartB_TI_Id") = Val("6")
            ' Only the year 2018 exactly gets this field: the sum of P_N12_R A6 and P_N12_C txt8,
            ' each counted only when its row exists.
            If Val(Mid(GlYear, 1, 4)) = 2018 Then
                RS4A1("AmtAppDeemedIncOfSchERSchEC") = 0
                rsitr1a.Open("Select A6 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='P_N12_R'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsitr1a.RecordCount > 0 Then RS4A1("AmtAppDeemedIncOfSchERSchEC") = Val(RS4A1("AmtAppDeemedIncOfSchERSchEC") & "") + Val(rsitr1a.Fields("a6").Value & "")
                rsitr1a.Close()
                rsitr1a.Open("Select txt8 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='P_N12_C'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsitr1a.RecordCount > 0 Then RS4A1("AmtAppDeemedIncOfSchERSchEC") = Val(RS4A1("AmtAppDeemedIncOfSchERSchEC") & "") + Val(rsitr1a.Fields("txt8").Value & "")
                rsitr1a.Close()
            End If
            ' Deductions are taken off the running total before the additions are added back.
            GLTI2018 = GLTI2018 - Val(RS4A1("TotalDeductions") & "")
            RS4A.Rows.Add(RS4A1)

            Dim GLAddTotal As Double = 0
            RS4B1 = RS4B.NewRow
            ' COR12 txt1 counts toward GLAddTotal in every year from 2018, but it is stored in its
            ' own column only for 2018 and 2019.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                If Val(Mid(GlYear, 1, 4)) < 2020 Then RS4B1("IncChargeableUs11_1") = 0
                rsitr1a.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='COR12'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsitr1a.RecordCount > 0 Then
                    If Val(Mid(GlYear, 1, 4)) < 2020 Then RS4B1("IncChargeableUs11_1") = Val(rsitr1a.Fields("txt1").Value & "")
                    GLAddTotal = GLAddTotal + Val(rsitr1a.Fields("txt1").Value & "")
                    ' Any positive COR12 amount sets RefuseXML to True, and nothing here sets it
                    ' back to False.
                    If Val(rsitr1a.Fields("txt1").Value & "") > 0 Then RefuseXML = True
                End If
                rsitr1a.Close()
            End If
            RS4B1("IncChargeableUs11_1B") = 0
            RS4B1("IncChargeableUs11_3") = 0
            If Val(Mid(GlYear, 1, 4)) < 2014 Then RS4B1("ExemptionUs11_13") = 0
            RS4B1("IncChargeableUs12_2") = 0
            RS4B1("TotalAdditions") = 0
            rsitr1a.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsitr1a.RecordCount > 0 Then
                RS4B1("IncChargeableUs11_1B") = Val(rsitr1a.Fields("num1").Value & "")
                RS4B1("IncChargeableUs11_3") = Val(rsitr1a.Fields("num2").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2014 Then RS4B1("ExemptionUs11_13") = Val(rsitr1a.Fields("num3").Value & "")
                ' All three T_F_2 amounts are summed, including num3 from 2014 onward, when
                ' ExemptionUs11_13 is no longer written.
                GLAddTotal = GLAddTotal + Val(rsitr1a.Fields("num1").Value & "") + Val(rsitr1a.Fields("num2").Value & "") + Val(rsitr1a.Fields("num3").Value & "")
            End If
            rsitr1a.Close()
            rsitr1a.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' TotalAdditions is filled only when a T_F_3 row exists. Without one it stays 0, even
            ' when COR12 or T_F_2 added to GLAddTotal. For example, COR12 5000, T_F_2 1000 + 2000
            ' + 0 and T_F_3 txt1 3000 give 11000 from 2014.
            If rsitr1a.RecordCount > 0 Then
                RS4B1("IncChargeableUs12_2") = Val(rsitr1a.Fields("txt1").Value & "")
                GLAddTotal = GLAddTotal + Val(rsitr1a.Fields("txt1").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    RS4B1("TotalAdditions") = Val(rsitr1a.Fields("txt2").Value & "")
                Else
                    RS4B1("TotalAdditions") = GLAddTotal
                End If
            End If
            rsitr1a.Close()
            ' The running total is raised by whatever TotalAdditions ended as, which is 0 when
            ' there is no T_F_3 row.
            GLTI2018 = GLTI2018 + Val(RS4B1("TotalAdditions") & "")
            RS4B1("PartB_TI_Id") = Val("6")
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                RS4B1("AmtDsllwblUs111RWS40AIA") = 0
                RS4B1("AmtDsllwblUs111RWS40A3") = 0
            End If
            RS4B.Rows.Add(RS4B1)
        End If
        ' rsitr1 and rs2014 are closed whether or not a zalverix_1 row was found. The recordsets
        ' reused inside the block have each been closed already.
        rsitr1.Close()
        rsitr1 = Nothing
        rs2014.Close()
    End Sub


End Class
