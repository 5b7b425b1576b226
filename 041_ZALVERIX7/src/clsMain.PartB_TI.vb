' Fills the income computation part of the dataset for one code by reading the zalverix_1 summary
' row and several efile rows, each picked by code and a type tag, and writing one row each into
' PartB_TI and its child tables ProfBusGain, CapGain, ShortTerm, LongTerm, IncFromOS, TIDeductions
' and TIAdditions. The first four characters of GlYear, read as a number, decide which columns are
' written and from which source, so one efile field can land in different columns in different
' years. The parent row carries the fixed key 6, which the child rows reuse, and CapGain carries
' the key 7, which the short-term and long-term rows reuse. Along the way it adjusts the shared
' GLTI2018 running total, can set RefuseXML, and ends the whole application if the business income
' figures do not reconcile.
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports vb = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.OleDb
Partial Public Class clsMain

    ''' <summary>
    ''' Builds one PartB_TI row and one row in each child table from the zalverix_1 row and the efile
    ''' rows typed by section. If zalverix_1 has no row for the code, no table gets a row. Year checks on
    ''' GlYear decide which columns are written.
    ''' </summary>
    Public Sub PartB_TI_Details(ByRef das As DataSet)
        Dim dtableParentPartB_TI, dtableChildProfBusGain, dtableChildCapGain, dtablesubCapGainShortTerm, dtablesubCapGainLongTerm, dtableChildIncomeFromOS, dtableChildTIDeduction, dtablechildTIAddition As DataTable
        Dim drowParentPartB_TI, drowChildProfBusGain, drowChildCapGain, drowsubCapGainShortTerm, drowsubCapGainLongTerm, drowChildIncomeFromOS, drowChildTIDeduction, drowChildTIAddition As DataRow
        ' rsCount1 is reused for nearly every efile query and rsCount2 for one, so each Open is
        ' paired with a Close before the next Open, since ADO refuses to open a recordset that is
        ' already open. rsCount3 stays open to the end because its T_F_2014 fields are read again
        ' in several places.
        Dim rs6debo, rsCount1, rsCount2, rsCount3 As Recordset
        ' DeemedCRes is filled only before 2014, from T_F_1 num2, and is later written to
        ' ExemptionUs11_1D.
        Dim DeemedCRes As Double = 0
        Dim tmptax As Double
        dtableParentPartB_TI = New DataTable
        ' Each lookup by name replaces the new empty table, so every named table must already
        ' exist in das with the columns written below; a missing name gives Nothing and the first
        ' NewRow on it throws.
        dtableParentPartB_TI = das.Tables("PartB_TI")

        dtableChildProfBusGain = New DataTable
        dtableChildProfBusGain = das.Tables("ProfBusGain")

        dtableChildCapGain = New DataTable
        dtableChildCapGain = das.Tables("CapGain")

        dtablesubCapGainShortTerm = New DataTable
        dtablesubCapGainShortTerm = das.Tables("ShortTerm")

        dtablesubCapGainLongTerm = New DataTable
        dtablesubCapGainLongTerm = das.Tables("LongTerm")

        dtableChildIncomeFromOS = New DataTable
        dtableChildIncomeFromOS = das.Tables("IncFromOS")

        dtableChildTIDeduction = New DataTable
        dtableChildTIDeduction = das.Tables("TIDeductions")

        dtablechildTIAddition = New DataTable
        dtablechildTIAddition = das.Tables("TIAdditions")

        ' ExemptNri and ExemptNRI are one variable, because Visual Basic names ignore case.
        Dim n, ExemptNri, lossfrwd, GrossTI As Double
        n = 0
        rs6debo = New Recordset
        ' A client-side cursor makes RecordCount return the real row count, which every If
        ' RecordCount > 0 test below relies on.
        rs6debo.CursorLocation = CursorLocationEnum.adUseClient
        rsCount1 = New Recordset
        rsCount1.CursorLocation = CursorLocationEnum.adUseClient
        rsCount2 = New Recordset
        rsCount2.CursorLocation = CursorLocationEnum.adUseClient
        rsCount3 = New Recordset
        rsCount3.CursorLocation = CursorLocationEnum.adUseClient
        ExemptNRI = 0

        ' Doubling single quotes keeps a quote inside the code from ending the SQL string literal
        ' in the queries built below.
        Dim sqlCode As String = Replace(Trim(Glcode), "'", "''")

        rsCount3.Open("select * from efile where code = '" & sqlCode & "' and type = 'T_F_2014'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCount3.RecordCount > 0 Then
            ' Only the current, first T_F_2014 row is read. Appending an empty string turns a null
            ' field into text that Val reads as 0, so a missing field counts as zero in this sum
            ' and in every later Val read.
            ExemptNRI = Val(rsCount3.Fields("txt1").Value & "") + Val(rsCount3.Fields("txt2").Value & "") + Val(rsCount3.Fields("txt3").Value & "") + Val(rsCount3.Fields("txt4").Value & "")
        End If
        rs6debo.Open("select * from zalverix_1 where code = '" & sqlCode & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs6debo.RecordCount > 0 Then
            rs6debo.MoveFirst()
            drowParentPartB_TI = dtableParentPartB_TI.NewRow
            drowParentPartB_TI.Item("IncomeFromHP") = Val(rs6debo.Fields("fig_hp").Value & "")
            drowParentPartB_TI.Item("GrossIncome") = Val(rs6debo.Fields("fig_tot_heads").Value & "")
            ' Val reads the leading digits of GlYear, so a GlYear such as 2016-17 gives 2016. A
            ' value that does not start with digits gives 0, which fails every >= year test and
            ' passes every < year test.
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                drowParentPartB_TI.Item("AggregateIncomeUs1112") = Val(rs6debo.Fields("fig_tot_heads").Value & "")
            End If
            drowParentPartB_TI.Item("IncChargeableUs11_4") = 0
            rsCount1.Open("select txt1 from efile where code = '" & sqlCode & "' and type = 'SEC(11)4'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsCount1.RecordCount > 0 Then
                ' Only a positive SEC(11)4 txt1 is subtracted. For example, fig_3i 10000 with txt1
                ' 2500 gives 7500, while txt1 -100 leaves 10000.
                drowParentPartB_TI.Item("IncChargeableUs11_4") = Val(rs6debo.Fields("fig_3i").Value & "") - IIf(Val(rsCount1.Fields("txt1").Value & "") > 0, Val(rsCount1.Fields("txt1").Value & ""), 0)
                n = Val(rs6debo.Fields("fig_3i").Value & "") - IIf(Val(rsCount1.Fields("txt1").Value & "") > 0, Val(rsCount1.Fields("txt1").Value & ""), 0)
            End If
            rsCount1.Close()

            GrossTI = Val(rs6debo.Fields("fig_gti").Value & "")
            ' A negative fig_gti is floored at 0. For example, fig_gti -500, fig_loss_set 200 and
            ' ExemptNRI 300 give a TotalTI of 500; from 2017 TotalTI is overwritten further down.
            If Val(Mid(GlYear, 1, 4)) > 0 And GrossTI < 0 Then
                GrossTI = 0
            End If
            drowParentPartB_TI.Item("TotalTI") = GrossTI + Val(rs6debo.Fields("fig_loss_set").Value & "") + ExemptNRI
            ' GLTI2018 is not reset here. This call adds IncChargeableUs11_4 and TotalAdditions to
            ' it and subtracts TotalDeductions, so its final value depends on what it held before.
            GLTI2018 = GLTI2018 + Val(drowParentPartB_TI.Item("IncChargeableUs11_4") & "")
            ' The T_F_2014 split: txt2, txt3 and txt4 together go to IncExemptUnderSec10 for 2014
            ' to 2016, txt2 and txt3 go to their own columns before 2018, and txt4 goes to
            ' ExemptionOtherthenUs10 in every year from 2014.
            If rsCount3.RecordCount > 0 And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    drowParentPartB_TI.Item("IncExemptUnderSec10") = Val(rsCount3.Fields("txt2").Value & "") + Val(rsCount3.Fields("txt3").Value & "") + Val(rsCount3.Fields("txt4").Value & "")
                End If
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drowParentPartB_TI.Item("ExemptionUs10_21") = Val(rsCount3.Fields("txt2").Value & "")
                    drowParentPartB_TI.Item("ExemptionUs10_23C") = Val(rsCount3.Fields("txt3").Value & "")
                End If
                drowParentPartB_TI.Item("ExemptionOtherthenUs10") = Val(rsCount3.Fields("txt4").Value & "")
            End If
            ' From 2017, the section text in txt7 picks the column that receives txt2, and the
            ' text in txt8 picks the column that receives txt3. Text matching no Case writes
            ' nothing.
            If rsCount3.RecordCount > 0 And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                If rsCount3.Fields("txt7").Value & "" <> "" Then
                    Select Case rsCount3.Fields("txt7").Value & ""
                        Case "10(21)"
                            drowParentPartB_TI.Item("ExemptionUs1021") = Val(rsCount3.Fields("txt2").Value & "")
                        Case "10(22B)"
                            drowParentPartB_TI.Item("ExemptionUs10_22B") = Val(rsCount3.Fields("txt2").Value & "")
                        Case "10(23A)"
                            drowParentPartB_TI.Item("ExemptionUs10_23A") = Val(rsCount3.Fields("txt2").Value & "")
                        Case "10(23B)"
                            drowParentPartB_TI.Item("ExemptionUs10_23B") = Val(rsCount3.Fields("txt2").Value & "")
                        Case "10(23C)(iv)"
                            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                                ' From 2018 these three sections add to ExemptionOtherthenUs10,
                                ' which the block above already set to txt4. For example, txt4 400
                                ' and txt2 1000 give 1400, so this block must stay after that one.
                                drowParentPartB_TI.Item("ExemptionOtherthenUs10") = Val(drowParentPartB_TI.Item("ExemptionOtherthenUs10") & "") + Val(rsCount3.Fields("txt2").Value & "")
                            Else
                                drowParentPartB_TI.Item("ExemptionUs10_23Civ") = Val(rsCount3.Fields("txt2").Value & "")
                            End If

                        Case "10(23C)(v)"
                            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                                drowParentPartB_TI.Item("ExemptionOtherthenUs10") = Val(drowParentPartB_TI.Item("ExemptionOtherthenUs10") & "") + Val(rsCount3.Fields("txt2").Value & "")
                            Else
                                drowParentPartB_TI.Item("ExemptionUs10_23Cv") = Val(rsCount3.Fields("txt2").Value & "")
                            End If

                        Case "10(23C)(vi)"
                            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                                drowParentPartB_TI.Item("ExemptionOtherthenUs10") = Val(drowParentPartB_TI.Item("ExemptionOtherthenUs10") & "") + Val(rsCount3.Fields("txt2").Value & "")
                            Else
                                drowParentPartB_TI.Item("ExemptionUs10_23Cvi") = Val(rsCount3.Fields("txt2").Value & "")
                            End If
                        Case "10(23C(iva))"
                            drowParentPartB_TI.Item("ExemptionUs10_23Cvia") = Val(rsCount3.Fields("txt2").Value & "")
                    End Select
                End If
                If rsCount3.Fields("txt8").Value & "" <> "" Then
                    Select Case rsCount3.Fields("txt8").Value & ""
                        Case "10(23C)(iiiab)"
                            drowParentPartB_TI.Item("ExemptionUs10_23Ciiiab") = Val(rsCount3.Fields("txt3").Value & "")
                        Case "10(23C)(iiiac)"
                            drowParentPartB_TI.Item("ExemptionUs10_23Ciiiac") = Val(rsCount3.Fields("txt3").Value & "")
                        Case "10(23C)(iiiad)"
                            drowParentPartB_TI.Item("ExemptionUs10_23Ciiiad") = Val(rsCount3.Fields("txt3").Value & "")
                        Case "10(23C)(iiiae)"
                            drowParentPartB_TI.Item("ExemptionUs10_23Ciiiae") = Val(rsCount3.Fields("txt3").Value & "")
                        Case "10(23D)"
                            drowParentPartB_TI.Item("ExemptionUs10_23CD") = Val(rsCount3.Fields("txt3").Value & "")
                        Case "10(23DA)"
                            drowParentPartB_TI.Item("ExemptionUs10_23CDA") = Val(rsCount3.Fields("txt3").Value & "")
                        Case "10(23FB)"
                            drowParentPartB_TI.Item("ExemptionUs10_23CFB") = Val(rsCount3.Fields("txt3").Value & "")
                        Case "10(24)"
                            drowParentPartB_TI.Item("ExemptionUs10_24") = Val(rsCount3.Fields("txt3").Value & "")
                        Case "10(46)"
                            drowParentPartB_TI.Item("ExemptionUs10_46") = Val(rsCount3.Fields("txt3").Value & "")
                        Case "10(47)"
                            drowParentPartB_TI.Item("ExemptionUs10_47") = Val(rsCount3.Fields("txt3").Value & "")
                    End Select
                End If
            End If
            If rsCount3.RecordCount > 0 And Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' From 2018, txt3 is also written to TotExemptionUs10_23Cto10_47 for every txt8
                ' value, including values matched by no Case.
                drowParentPartB_TI.Item("TotExemptionUs10_23Cto10_47") = Val(rsCount3.Fields("txt3").Value & "")
            End If


            If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2017 Then
                ' This column is written only for 2014 to 2016; it uses the floored GrossTI plus
                ' the loss set-off.
                drowParentPartB_TI.Item("TotalIncomeChargeable") = GrossTI + Val(rs6debo.Fields("fig_loss_set").Value & "")
            End If
            drowParentPartB_TI.Item("CurrentYearLoss") = Val(rs6debo.Fields("fig_loss_set").Value & "")
            drowParentPartB_TI.Item("GrossTotalIncome") = GrossTI
            drowParentPartB_TI.Item("IncChargeTaxSplRate111A112") = Val(rs6debo.Fields("fig_fbt_payable").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                drowParentPartB_TI.Item("DeductionsUnderScheduleVIA") = Val(rs6debo.Fields("fig_ded").Value & "")
            End If
            ' From 2014 a negative fig_ti is written as 0, while earlier years keep the negative
            ' value; AggregateIncome below follows the same rule with fig_total.
            If Val(rs6debo.Fields("fig_ti").Value & "") < 0 And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drowParentPartB_TI.Item("TotalIncome") = 0
            Else
                drowParentPartB_TI.Item("TotalIncome") = Val(rs6debo.Fields("fig_ti").Value & "")
            End If
            drowParentPartB_TI.Item("IncChargeableTaxSplRates") = Val(rs6debo.Fields("fig_fbt_payable").Value & "")
            drowParentPartB_TI.Item("NetAgricultureIncomeOrOtherIncomeForRate") = Val(rs6debo.Fields("fig_agri").Value & "")
            If Val(rs6debo.Fields("fig_total").Value & "") < 0 And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drowParentPartB_TI.Item("AggregateIncome") = 0
            Else
                drowParentPartB_TI.Item("AggregateIncome") = Val(rs6debo.Fields("fig_total").Value & "")
            End If
            drowParentPartB_TI.Item("DonationsUs115BBC") = 0
            rsCount1.Open("Select num1,num2,num3 from efile where code = '" & sqlCode & "' and type='ANNDON'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsCount1.RecordCount > 0 Then
                ' Only the first ANNDON row counts: num1 minus num2, which can be negative. With
                ' no ANNDON row the column keeps 0.
                drowParentPartB_TI.Item("DonationsUs115BBC") = Val(rsCount1.Fields("num1").Value & "") - Val(rsCount1.Fields("num2").Value & "")
            End If
            rsCount1.Close()
            drowParentPartB_TI.Item("IncChrgbleMaxMarginalRates") = 0
            rsCount1.Open("Select num3 from efile where code = '" & sqlCode & "' and type='T_F_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsCount1.RecordCount > 0 Then
                drowParentPartB_TI.Item("IncChrgbleMaxMarginalRates") = Val(rsCount1.Fields("num3").Value & "")
            End If
            rsCount1.Close()

            ' These fixed ids link the tables. Every child row written below carries PartB_TI_Id
            ' 6, and the ShortTerm and LongTerm rows carry CapGain_Id 7 to match the CapGain row.
            drowParentPartB_TI.Item("PartB_TI_Id") = Val("6")
            drowParentPartB_TI.Item("ZALVERIX7_Id") = Val("1")

            ' The T_F_1 num2 value goes to VcCorpusSec11 from 2014 and to DeemedCRes before 2014.
            rsCount1.Open("Select * from efile where code = '" & sqlCode & "' and type='T_F_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsCount1.RecordCount > 0 Then
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    drowParentPartB_TI.Item("VcCorpusSec11") = Val(rsCount1.Fields("num2").Value & "")
                Else
                    DeemedCRes = Val(rsCount1.Fields("num2").Value & "")
                End If
            End If
            rsCount1.Close()

            Dim adjust2018 As Double = 0
            ' From 2018 a D_CONTR row replaces VcCorpusSec11 with its txt1. Without that row, the
            ' T_F_1 value stays.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                rsCount1.Open("select txt1 from efile where code = '" & sqlCode & "' and type = 'D_CONTR'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsCount1.RecordCount > 0 Then
                    drowParentPartB_TI.Item("VcCorpusSec11") = Val(rsCount1.Fields("txt1").Value & "")
                End If
                rsCount1.Close()
            End If

            ' adjust2018 is captured before the 2019 step below, so it keeps the txt1 value or the
            ' T_F_1 value. For example, in 2019 with T_F_1 num2 500, D_CONTR txt1 800 and txt2
            ' 300, adjust2018 is 800 while the column ends as 300. A column never set reads as 0.
            If Val(Mid(GlYear, 1, 4)) > 2013 Then
                adjust2018 = Val(drowParentPartB_TI.Item("VcCorpusSec11") & "")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                rsCount1.Open("select txt2 from efile where code = '" & sqlCode & "' and type = 'D_CONTR'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsCount1.RecordCount > 0 Then
                    drowParentPartB_TI.Item("VcCorpusSec11") = Val(rsCount1.Fields("txt2").Value & "")
                End If
                rsCount1.Close()
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                ' From 2017, TotalTI is replaced by the result of Y_2017_Tot1 on fig_3i, floored
                ' at 0, and the earlier TotalTI value is discarded.
                If Y_2017_Tot1(Val(rs6debo.Fields("fig_3i").Value & "")) >= 0 Then
                    drowParentPartB_TI.Item("TotalTI") = Y_2017_Tot1(Val(rs6debo.Fields("fig_3i").Value & ""))
                Else
                    drowParentPartB_TI.Item("TotalTI") = 0
                End If
                drowParentPartB_TI.Item("TotIncNotPart7And11Abv") = Val(rs6debo.Fields("fig_3i").Value & "") + Val(rs6debo.Fields("fig_total_cap").Value & "") + Val(rs6debo.Fields("fig_s_cap3").Value & "") + Val(rs6debo.Fields("fig_other").Value & "")
                ' These stay 0 when there is no T_F_2014 row, so the subtraction below then
                ' removes nothing.
                Dim exTxt2, exTxt3, exTxt4 As Double
                If rsCount3.RecordCount > 0 Then
                    exTxt2 = Val(rsCount3.Fields("txt2").Value & "")
                    exTxt3 = Val(rsCount3.Fields("txt3").Value & "")
                    exTxt4 = Val(rsCount3.Fields("txt4").Value & "")
                End If
                ' GrossIncome is floored at 0. For example, fig_tot_heads 10000, adjust2018 800, a
                ' Y_2017_Tot2 result of 200 and exemptions of 1000, 500 and 400 give 7500.
                If Val(rs6debo.Fields("fig_tot_heads").Value & "") - adjust2018 + Y_2017_Tot2(Val(rs6debo.Fields("fig_3i").Value & "")) - exTxt2 - exTxt3 - exTxt4 > 0 Then
                    drowParentPartB_TI.Item("GrossIncome") = Val(rs6debo.Fields("fig_tot_heads").Value & "") - adjust2018 + Y_2017_Tot2(Val(rs6debo.Fields("fig_3i").Value & "")) - exTxt2 - exTxt3 - exTxt4
                Else
                    drowParentPartB_TI.Item("GrossIncome") = 0
                End If
                ' GrossTotalIncome is not floored, so a loss set-off larger than GrossIncome
                ' leaves it negative. For example, 7500 less fig_loss_set 300 gives 7200.
                drowParentPartB_TI.Item("GrossTotalIncome") = Val(drowParentPartB_TI.Item("GrossIncome") & "") - Val(rs6debo.Fields("fig_loss_set").Value & "")
            End If

            ' The parent row is added before its children, which then refer to it only through the
            ' fixed id 6.
            dtableParentPartB_TI.Rows.Add(drowParentPartB_TI)
            'drowChildProfBusGain
            drowChildProfBusGain = dtableChildProfBusGain.NewRow
            drowChildProfBusGain.Item("ProfGainNoSpecBus") = Val(rs6debo.Fields("fig_3i").Value & "")
            drowChildProfBusGain.Item("PartB_TI_Id") = Val("6")
            dtableChildProfBusGain.Rows.Add(drowChildProfBusGain)
            'drowChildProfBusGain

            'drowChildCapGain
            drowChildCapGain = dtableChildCapGain.NewRow
            drowChildCapGain.Item("TotalCapGains") = Val(rs6debo.Fields("fig_total_cap").Value & "")
            drowChildCapGain.Item("CapGain_Id") = Val("7")
            drowChildCapGain.Item("PartB_TI_Id") = Val("6")
            dtableChildCapGain.Rows.Add(drowChildCapGain)
            'drowChildCapGain

            drowsubCapGainShortTerm = dtablesubCapGainShortTerm.NewRow
            ' Before 2014 the short-term split is written as well; the total comes from fig_s_cap3
            ' in every year.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                drowsubCapGainShortTerm.Item("ShortTermUs111A") = Val(rs6debo.Fields("fig_s_cap1").Value & "")
                drowsubCapGainShortTerm.Item("ShortTermOther") = Val(rs6debo.Fields("fig_s_cap2").Value & "")
            End If
            drowsubCapGainShortTerm.Item("TotalShortTerm") = Val(rs6debo.Fields("fig_s_cap3").Value & "")
            drowsubCapGainShortTerm.Item("CapGain_Id") = Val("7")
            dtablesubCapGainShortTerm.Rows.Add(drowsubCapGainShortTerm)

            drowsubCapGainLongTerm = dtablesubCapGainLongTerm.NewRow
            ' Before 2014, LTCG num1 and num2 fill the two indexation columns, which default to 0
            ' when no LTCG row exists. TotalLongTerm always comes from fig_l_cap1.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                drowsubCapGainLongTerm.Item("LongTermIndexation") = 0
                drowsubCapGainLongTerm.Item("LongTermWOIndexation") = 0
                rsCount1.Open("Select * from efile where code = '" & sqlCode & "' and type='LTCG'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsCount1.RecordCount > 0 Then
                    drowsubCapGainLongTerm.Item("LongTermIndexation") = Val(rsCount1.Fields("num1").Value & "")
                    drowsubCapGainLongTerm.Item("LongTermWOIndexation") = Val(rsCount1.Fields("num2").Value & "")
                End If
                rsCount1.Close()
            End If
            drowsubCapGainLongTerm.Item("TotalLongTerm") = Val(rs6debo.Fields("fig_l_cap1").Value & "")
            drowsubCapGainLongTerm.Item("CapGain_Id") = Val("7")
            dtablesubCapGainLongTerm.Rows.Add(drowsubCapGainLongTerm)

            'drowChildIncomeFromOS
            drowChildIncomeFromOS = dtableChildIncomeFromOS.NewRow
            drowChildIncomeFromOS.Item("TotIncFromOS") = Val(rs6debo.Fields("fig_other").Value & "")
            drowChildIncomeFromOS.Item("PartB_TI_Id") = Val("6")
            dtableChildIncomeFromOS.Rows.Add(drowChildIncomeFromOS)
            'drowChildIncomeFromOS

            lossfrwd = 0
            ' lossfrwd is read in every year and is used only in the reconciliation check below.
            rsCount1.Open("Select num3 from efile where code = '" & sqlCode & "' and type='LTCG'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsCount1.RecordCount > 0 Then
                rsCount1.MoveFirst()
                lossfrwd = Val(rsCount1.Fields("num3").Value & "")
            End If
            rsCount1.Close()

            ' The check requires fig_pgbp to equal fig_3i plus fig_3ii plus lossfrwd, and the sum
            ' is done in Decimal. For example, 1000 equals 600 plus 300 plus 100 and passes. On
            ' any mismatch the message is shown and End stops the application at once, so no
            ' TIDeductions or TIAdditions row is written and nothing after the check runs.
            If ((CDec(Val(rs6debo.Fields("fig_pgbp").Value & ""))) <> (CDec(Val(rs6debo.Fields("fig_3i").Value & "")) + CDec(Val(rs6debo.Fields("fig_3ii").Value & "")) + CDec(lossfrwd))) Then
                MsgBox("There is some problem in eReturn Generation..." & vbCrLf & "Please restart your software and generate again...", MsgBoxStyle.Information)
                End
            End If

            'drowChildTIDeduction
            drowChildTIDeduction = dtableChildTIDeduction.NewRow
            ' These defaults give the deduction columns a 0 when no T_F_1 row exists; the columns
            ' that exist only in some years are written only in those years.
            drowChildTIDeduction.Item("AmtAppliedtForCharitablePurpose") = 0
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                drowChildTIDeduction.Item("AmtAppliedtForRelegiousPurpose") = 0
            End If
            drowChildTIDeduction.Item("AmtDeemedForCharitable") = 0
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                drowChildTIDeduction.Item("ExercisedBfDueDateFlag") = "N"
            End If
            drowChildTIDeduction.Item("AmtAccumulatedForCharitable") = 0
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                drowChildTIDeduction.Item("ExemptionUs11_1C") = 0
                drowChildTIDeduction.Item("ExemptionUs11_1D") = DeemedCRes
                drowChildTIDeduction.Item("ExemptionUs10") = 0
                drowChildTIDeduction.Item("ExemptionUs13A") = 0
            End If
            drowChildTIDeduction.Item("AmtFulfilledUs11_2") = 0
            drowChildTIDeduction.Item("TotalDeductions") = 0
            ' The T_F_1 row is read again here because the earlier read was closed.
            rsCount1.Open("Select * from efile where code = '" & sqlCode & "' and type='T_F_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsCount1.RecordCount > 0 Then
                drowChildTIDeduction.Item("AmtAppliedtForCharitablePurpose") = Val(rsCount1.Fields("txt1").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    ' From 2014 a T_F_2014_1 row, if present, overrides the charitable amount and
                    ' supplies the religious and repayment amounts.
                    rsCount2.Open("Select * from efile where code = '" & sqlCode & "' and type='T_F_2014_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rsCount2.RecordCount > 0 Then
                        rsCount2.MoveFirst()
                        drowChildTIDeduction.Item("AmtAppliedtForCharitablePurpose") = Val(rsCount2.Fields("txt1").Value & "")
                        drowChildTIDeduction.Item("AmtAppliedForRelegiousPurposeUs111A") = Val(rsCount2.Fields("txt2").Value & "")
                        drowChildTIDeduction.Item("AmtAppForCharitablePurposeRepayment") = Val(rsCount2.Fields("txt4").Value & "")
                        ' The flag is taken from T_F_2014_1 only when T_F_1 txt2 is positive: a
                        ' txt3 of 0 gives N and any other number gives Y. Otherwise the flag keeps
                        ' its 2017 default of N, or stays unset before 2017.
                        If Val(rsCount1.Fields("txt2").Value & "") > 0 Then
                            drowChildTIDeduction.Item("ExercisedBfDueDateFlag") = IIf(Val(rsCount2.Fields("txt3").Value & "") = 0, "N", "Y")
                            ' The furnishing date is written only from 2018, only when the flag is
                            ' Y, and only when txt5 has text to pass to MdaDate.
                            If Val(Mid(GlYear, 1, 4)) >= 2018 And drowChildTIDeduction.Item("ExercisedBfDueDateFlag") = "Y" And (rsCount2.Fields("txt5").Value & "") <> "" Then
                                drowChildTIDeduction.Item("DateOfFurnishing") = MdaDate(rsCount2.Fields("txt5").Value & "")
                            End If

                        End If
                    End If
                    rsCount2.Close()
                End If

                drowChildTIDeduction.Item("AmtDeemedForCharitable") = Val(rsCount1.Fields("txt2").Value & "")
                drowChildTIDeduction.Item("AmtAccumulatedForCharitable") = Val(rsCount1.Fields("txt3").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drowChildTIDeduction.Item("ExemptionUs11_1C") = Val(rsCount1.Fields("num1").Value & "")
                Else
                    drowChildTIDeduction.Item("AmtForCharitableUs111") = Val(rsCount1.Fields("num1").Value & "")
                    ' From 2014 the total sums the T_F_1 values txt1, txt2, txt3, num1 and num3,
                    ' so it uses T_F_1 txt1 even when the charitable column above took txt1 from
                    ' T_F_2014_1. For example, 1000, 200, 300, 400 and 100 give 2000.
                    drowChildTIDeduction.Item("TotalDeductions") = Val(rsCount1.Fields("txt1").Value & "") + Val(rsCount1.Fields("txt2").Value & "") + Val(rsCount1.Fields("txt3").Value & "") + Val(rsCount1.Fields("num1").Value & "") + Val(rsCount1.Fields("num3").Value & "")
                End If
                drowChildTIDeduction.Item("AmtFulfilledUs11_2") = Val(rsCount1.Fields("num3").Value & "")
            End If
            rsCount1.Close()
            ' Before 2014, a T_F_2 row replaces TotalDeductions with its txt3 instead of the T_F_1
            ' sum.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                rsCount1.Open("Select * from efile where code = '" & sqlCode & "' and type='T_F_2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsCount1.RecordCount > 0 Then
                    drowChildTIDeduction.Item("ExemptionUs10") = Val(rsCount1.Fields("txt1").Value & "")
                    drowChildTIDeduction.Item("ExemptionUs13A") = Val(rsCount1.Fields("txt2").Value & "")
                    drowChildTIDeduction.Item("TotalDeductions") = Val(rsCount1.Fields("txt3").Value & "")
                End If
                rsCount1.Close()
            End If
            drowChildTIDeduction.Item("PartB_TI_Id") = Val("6")
            ' Only for the year 2018 exactly, this column starts at 0 and adds P_N12_R A6 and
            ' P_N12_C txt8, each from the first row found.
            If Val(Mid(GlYear, 1, 4)) = 2018 Then
                drowChildTIDeduction.Item("AmtAppDeemedIncOfSchERSchEC") = 0
                rsCount1.Open("Select A6 from efile where code = '" & sqlCode & "' and type='P_N12_R'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsCount1.RecordCount > 0 Then
                    drowChildTIDeduction.Item("AmtAppDeemedIncOfSchERSchEC") = Val(drowChildTIDeduction.Item("AmtAppDeemedIncOfSchERSchEC") & "") + Val(rsCount1.Fields("a6").Value & "")
                End If
                rsCount1.Close()
                rsCount1.Open("Select txt8 from efile where code = '" & sqlCode & "' and type='P_N12_C'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsCount1.RecordCount > 0 Then
                    drowChildTIDeduction.Item("AmtAppDeemedIncOfSchERSchEC") = Val(drowChildTIDeduction.Item("AmtAppDeemedIncOfSchERSchEC") & "") + Val(rsCount1.Fields("txt8").Value & "")
                End If
                rsCount1.Close()
            End If

            ' The deduction total, after all the year rules above, is taken out of GLTI2018.
            GLTI2018 = GLTI2018 - Val(drowChildTIDeduction.Item("TotalDeductions") & "")

            dtableChildTIDeduction.Rows.Add(drowChildTIDeduction)

            'drowChildTIDeduction

            'drowChildTIAddition
            tmptax = 0
            drowChildTIAddition = dtablechildTIAddition.NewRow
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' From 2018, COR12 txt1 always counts toward tmptax, but it is written to
                ' IncChargeableUs11_1 only before 2020.
                If Val(Mid(GlYear, 1, 4)) < 2020 Then
                    drowChildTIAddition.Item("IncChargeableUs11_1") = 0
                End If

                rsCount1.Open("Select * from efile where code = '" & sqlCode & "' and type='COR12'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsCount1.RecordCount > 0 Then
                    If Val(Mid(GlYear, 1, 4)) < 2020 Then
                        drowChildTIAddition.Item("IncChargeableUs11_1") = Val(rsCount1.Fields("txt1").Value & "")
                    End If
                    tmptax = tmptax + Val(rsCount1.Fields("txt1").Value & "")
                    If Val(rsCount1.Fields("txt1").Value & "") > 0 Then
                        ' RefuseXML is only ever set to True here, never back to False, so it
                        ' keeps any True it held before.
                        RefuseXML = True
                    End If
                End If
                rsCount1.Close()

            End If
            drowChildTIAddition.Item("IncChargeableUs11_1B") = 0
            drowChildTIAddition.Item("IncChargeableUs11_3") = 0
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                drowChildTIAddition.Item("ExemptionUs11_13") = 0
            End If
            drowChildTIAddition.Item("IncChargeableUs12_2") = 0
            drowChildTIAddition.Item("TotalAdditions") = 0
            rsCount1.Open("Select * from efile where code = '" & sqlCode & "' and type='T_F_2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsCount1.RecordCount > 0 Then
                drowChildTIAddition.Item("IncChargeableUs11_1B") = Val(rsCount1.Fields("num1").Value & "")
                drowChildTIAddition.Item("IncChargeableUs11_3") = Val(rsCount1.Fields("num2").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drowChildTIAddition.Item("ExemptionUs11_13") = Val(rsCount1.Fields("num3").Value & "")
                End If
                ' T_F_2 num3 is added to tmptax in every year, though it is written to
                ' ExemptionUs11_13 only before 2014.
                tmptax = tmptax + Val(rsCount1.Fields("num1").Value & "") + Val(rsCount1.Fields("num2").Value & "") + Val(rsCount1.Fields("num3").Value & "")

            End If
            rsCount1.Close()

            rsCount1.Open("Select * from efile where code = '" & sqlCode & "' and type='T_F_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsCount1.RecordCount > 0 Then
                drowChildTIAddition.Item("IncChargeableUs12_2") = Val(rsCount1.Fields("txt1").Value & "")
                tmptax = tmptax + Val(rsCount1.Fields("txt1").Value & "")

                ' TotalAdditions is written only when a T_F_3 row exists; otherwise it stays 0
                ' even if COR12 or T_F_2 added to tmptax. For example, COR12 500, T_F_2 values
                ' 100, 200 and 50, and T_F_3 txt1 150 give 1000 from 2014, while before 2014 it is
                ' T_F_3 txt2.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drowChildTIAddition.Item("TotalAdditions") = Val(rsCount1.Fields("txt2").Value & "")
                Else
                    drowChildTIAddition.Item("TotalAdditions") = tmptax
                End If
            End If
            rsCount1.Close()
            GLTI2018 = GLTI2018 + Val(drowChildTIAddition.Item("TotalAdditions") & "")
            drowChildTIAddition.Item("PartB_TI_Id") = Val("6")
            ' From 2019 these two columns are always written as 0.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                drowChildTIAddition.Item("AmtDsllwblUs111RWS40AIA") = 0
                drowChildTIAddition.Item("AmtDsllwblUs111RWS40A3") = 0
            End If
            dtablechildTIAddition.Rows.Add(drowChildTIAddition)
        End If
        ' The recordsets are closed whether or not a zalverix_1 row was found; rsCount3 was opened
        ' before that test and is closed here as well.
        rs6debo.Close()
        rs6debo = Nothing
        rsCount3.Close()

    End Sub

End Class
