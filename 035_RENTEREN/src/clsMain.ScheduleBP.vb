' Copies business-income figures from the database into the ScheduleBP tables of a caller-supplied
' DataSet, choosing tables, columns and sections by the four-digit year at the start of GlYear.
' One header row is written first, taken from the last ret_PGBP record for Glcode. Each ret_PGBP
' record then produces a parent row in BusinessIncOthThanSpec and child rows linked to it by a
' running id. Extra detail comes from efile rows for the same code, picked by their type value.
' All queries go through the shared connection con, and the DataSet must already hold every table
' the code looks up by name.
Partial Public Class clsMain
    ''' <summary>
    ''' Works only by adding rows to existing tables of das. The reference is never reassigned, so
    ''' ByRef changes nothing for the caller. Each Val(x &amp; "") in this method turns a null field
    ''' into an empty string, so a missing value becomes 0 instead of raising an error.
    ''' </summary>
    Public Sub ZALVERIX4ScheduleBP_Details(ByRef das As DataSet)

        Dim res As ADODB.Recordset
        res = New ADODB.Recordset
        res.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The SP35 record stays open here because the loop reads num3 from it before it is closed
        ' and reopened further down. A client-side cursor makes RecordCount usable for the
        ' emptiness checks. Doubling single quotes keeps Glcode inside the quoted SQL literal.
        res.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim rs_PGBP As ADODB.Recordset
        rs_PGBP = New ADODB.Recordset
        rs_PGBP.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Every ret_PGBP record for the code is one business row. Duplicate records are not
        ' merged; each one gets its own set of rows.
        rs_PGBP.Open("select * from ret_PGBP where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no ret_PGBP data the method closes what it opened and returns before touching das,
        ' so no header or detail rows are added.
        If rs_PGBP.RecordCount = 0 Then
            rs_PGBP.Close()
            res.Close()
            Exit Sub
        End If
        ' This recordset is reused for the PGBP_FI, BP_2014_1 and BP_2014_2 lookups. Each use
        ' opens and closes it inside the same iteration, so it is closed again before the next
        ' Open.
        Dim rs_rdPGBP As ADODB.Recordset
        rs_rdPGBP = New ADODB.Recordset
        rs_rdPGBP.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Cnt becomes BusinessIncOthThanSpec_Id for each ret_PGBP record and links the parent row
        ' to its child rows. The first record gets 17, the second 18, and so on.
        Dim Cnt As Double
        Cnt = 17

        Dim dtble As New System.Data.DataTable
        ' The year is Val of the first four characters of GlYear, for example 2016 from a value
        ' beginning "2016". Below 2017 the schedule table and its id column use the ZALVERIX4
        ' name, and from 2017 the ZALVERIX3 name. The same test is repeated wherever a row carries
        ' the schedule id.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            dtble = das.Tables("ZALVERIX4ScheduleBP")
        Else
            dtble = das.Tables("ZALVERIX3ScheduleBP")
        End If
        Dim daRow As System.Data.DataRow

        Dim dtbl_PGBP As New System.Data.DataTable
        ' DataTableCollection returns Nothing for a table name it does not hold, so every name
        ' looked up here must exist in das, or the later NewRow call fails.
        dtbl_PGBP = das.Tables("BusinessIncOthThanSpec")
        Dim dRow_PGBP As System.Data.DataRow

        Dim dtbl_IncCredPL As New System.Data.DataTable
        dtbl_IncCredPL = das.Tables("IncCredPL")
        Dim dRow_IncCredPL As System.Data.DataRow

        Dim dtbl_DepreciationAllowITAct32 As New System.Data.DataTable
        dtbl_DepreciationAllowITAct32 = das.Tables("DepreciationAllowITAct32")
        Dim dRow_DepreciationAllowITAct32 As System.Data.DataRow

        Dim dtbl_DeductUs35AC As New System.Data.DataTable
        dtbl_DeductUs35AC = das.Tables("DeductUs35AC")
        Dim dRow_DeductUs35AC As System.Data.DataRow

        Dim dtbl_DeemedProfitBusUs As New System.Data.DataTable
        dtbl_DeemedProfitBusUs = das.Tables("DeemedProfitBusUs")
        Dim dRow_DeemedProfitBusUs As System.Data.DataRow

        Dim dtbl_DeductionUs10s As New System.Data.DataTable
        dtbl_DeductionUs10s = das.Tables("DeductionUs10s")
        Dim dRow_DeductionUs10s As System.Data.DataRow

        Dim dtbl_SpecBusinessInc As New System.Data.DataTable
        dtbl_SpecBusinessInc = das.Tables("SpecBusinessInc")
        Dim dRow_SpecBusinessInc As System.Data.DataRow

        Dim dtbl_SpecifiedBusinessInc As New System.Data.DataTable
        dtbl_SpecifiedBusinessInc = das.Tables("SpecifiedBusinessInc")
        Dim dRow_SpecifiedBusinessInc As System.Data.DataRow

        Dim dtbl_IncRecCredPLOthHeadDtls As New System.Data.DataTable
        dtbl_IncRecCredPLOthHeadDtls = das.Tables("IncRecCredPLOthHeadDtls")
        Dim dRow_IncRecCredPLOthHeadDtls As System.Data.DataRow

        Dim dtbl_ExpDebToPLOthHeadDtls As New System.Data.DataTable
        dtbl_ExpDebToPLOthHeadDtls = das.Tables("ExpDebToPLOthHeadDtls")
        Dim dRow_ExpDebToPLOthHeadDtls As System.Data.DataRow

        Dim dtbl_OtherExmptIncDtls As New System.Data.DataTable
        dtbl_OtherExmptIncDtls = das.Tables("OtherExmptIncDtls")
        Dim dRow_OtherExmptIncDtls As System.Data.DataRow

        ' The header row takes fig_599 from the last ret_PGBP record only. The cursor is rewound
        ' before the loop below.
        rs_PGBP.MoveLast()

        daRow = dtble.NewRow
        daRow("IncChrgUnHdProftGain") = Val(rs_PGBP.Fields("fig_599").Value & "")
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            ' The schedule id is always 904. Every row below that carries a schedule id column
            ' uses the same value, which ties those rows to this header.
            daRow("ZALVERIX4ScheduleBP_Id") = Val("904")
        Else
            daRow("ZALVERIX3ScheduleBP_Id") = Val("904")
        End If
        ' The id column name is built from ITRNO, so the header table must have a column named
        ' ITRNO followed by "_Id".
        daRow(ITRNO & "_Id") = Val("1")
        dtble.Rows.Add(daRow)

        rs_PGBP.MoveFirst()
        While Not rs_PGBP.EOF
            dRow_PGBP = dtbl_PGBP.NewRow
            dRow_PGBP("ProfBfrTaxPL") = Val(rs_PGBP.Fields("FIG_2500").Value & "")
            dRow_PGBP("NetPLFromSpecBus") = Val(rs_PGBP.Fields("FIG_2505").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                dRow_PGBP("NetPLFromSpecifiedBus") = Val("0")
                ' From 2012 the value defaults to 0. It is replaced by num3 from the current SP35
                ' record when one exists, which is the first record after each Open.
                If res.RecordCount > 0 Then
                    dRow_PGBP("NetPLFromSpecifiedBus") = Val(res.Fields("num3").Value & "")
                End If
            End If
            ' The other-heads totals and the pre-10s profit figure are copied only up to 2013.
            ' From 2014 the breakdown goes to the separate detail tables filled further down.
            If Val(Mid(GlYear, 1, 4)) <= 2013 Then
                dRow_PGBP("IncRecCredPLOthHeads") = Val(rs_PGBP.Fields("FIG_2515").Value & "")
                dRow_PGBP("ExpDebToPLOthHeads") = Val(rs_PGBP.Fields("FIG_2520").Value & "")
                dRow_PGBP("ProfitLossBfrDeductUs10s") = Val(rs_PGBP.Fields("FIG_34").Value & "")
            End If
            dRow_PGBP("PLUs44sChapXIIG") = Val(rs_PGBP.Fields("FIG_2558").Value & "")

            dRow_PGBP("BalancePLOthThanSpecBus") = Val(rs_PGBP.Fields("FIG_6").Value & "")
            dRow_PGBP("ExpDebToPLExemptInc") = Val(rs_PGBP.Fields("FIG_8").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then dRow_PGBP("ExpDebToPLExemptIncDisAllwUs14A") = Val(rs_PGBP.Fields("FIG_8b").Value & "")
            dRow_PGBP("TotExpDebPL") = Val(rs_PGBP.Fields("FIG_9").Value & "")
            dRow_PGBP("AdjustedPLOthThanSpecBus") = Val(rs_PGBP.Fields("FIG_10").Value & "")
            dRow_PGBP("DepreciationDebPLCosAct") = Val(rs_PGBP.Fields("FIG_2565").Value & "")
            dRow_PGBP("AdjustPLAfterDeprOthSpecInc") = Val(rs_PGBP.Fields("FIG_13").Value & "")

            dRow_PGBP("AmtDebPLDisallowUs36") = Val(rs_PGBP.Fields("FIG_14").Value & "")
            dRow_PGBP("AmtDebPLDisallowUs37") = Val(rs_PGBP.Fields("FIG_15").Value & "")
            dRow_PGBP("AmtDebPLDisallowUs40") = Val(rs_PGBP.Fields("FIG_16").Value & "")
            dRow_PGBP("AmtDebPLDisallowUs40A") = Val(rs_PGBP.Fields("FIG_17").Value & "")
            dRow_PGBP("AmtDebPLDisallowUs43B") = Val(rs_PGBP.Fields("FIG_18").Value & "")
            dRow_PGBP("InterestDisAllowUs23SMEAct") = Val(rs_PGBP.Fields("FIG_19").Value & "")
            dRow_PGBP("DeemIncUs41") = Val(rs_PGBP.Fields("FIG_20").Value & "")
            dRow_PGBP("DeemIncUs3380HHD80IA") = Val(rs_PGBP.Fields("FIG_21").Value & "")
            ' DeemIncUs43CA exists only from 2014, so earlier years leave the column unset.
            If (Val(Mid(GlYear, 1, 4)) >= 2014) Then
                dRow_PGBP("DeemIncUs43CA") = Val(rs_PGBP.Fields("FIG_2555").Value & "")
            End If
            dRow_PGBP("OthItemDisallowUs28To44DA") = Val(rs_PGBP.Fields("FIG_22").Value & "")
            ' From 2018 FIG_23 is split across three columns. Salary and interest come from txt1
            ' and txt2 of the PGBP_FI record, and Others receives the remainder. For example,
            ' FIG_23 1000 with txt1 300 and txt2 200 gives Others 500. If there is no PGBP_FI
            ' record, both parts stay unset, read as 0, and Others equals FIG_23.
            If (Val(Mid(GlYear, 1, 4)) >= 2018) Then
                rs_rdPGBP.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PGBP_FI'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_rdPGBP.RecordCount > 0 Then
                    dRow_PGBP("AnyOthIncNotInclInSalary") = Val(rs_rdPGBP.Fields("txt1").Value & "")
                    dRow_PGBP("AnyOthIncNotInclInInterest") = Val(rs_rdPGBP.Fields("txt2").Value & "")
                End If
                rs_rdPGBP.Close()
                dRow_PGBP("AnyOthIncNotInclInOthers") = Val(rs_PGBP.Fields("FIG_23").Value & "") - Val(dRow_PGBP("AnyOthIncNotInclInSalary") & "") - Val(dRow_PGBP("AnyOthIncNotInclInInterest") & "")
            End If
            ' This column always receives the whole FIG_23, in every year, whether or not it was
            ' split above.
            dRow_PGBP("AnyOthIncNotInclInExpDisallowPL") = Val(rs_PGBP.Fields("FIG_23").Value & "")
            ' From 2018 the sign of FIG_icds decides where it goes. Zero or positive values go to
            ' the increase column here. Negative values are handled after the deduction totals are
            ' read.
            If Val(Mid(GlYear, 1, 4)) >= 2018 And Val(rs_PGBP.Fields("FIG_icds").Value & "") >= 0 Then
                dRow_PGBP("IncProfDecLossAccICDSAdj") = Val(rs_PGBP.Fields("FIG_icds").Value & "")
            End If

            dRow_PGBP("TotAfterAddToPLDeprOthSpecInc") = Val(rs_PGBP.Fields("FIG_24").Value & "")
            dRow_PGBP("DeductUs32_1_iii") = Val(rs_PGBP.Fields("FIG_25").Value & "")

            ' From 2016 the 32AD deduction is always written as 0 and is not read from the source.
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                dRow_PGBP("DeductUs32_AD") = 0
            End If

            dRow_PGBP("DebPLUs35ExcessAmt") = Val(rs_PGBP.Fields("FIG_26").Value & "")
            dRow_PGBP("AmtDisallUs40NowAllow") = Val(rs_PGBP.Fields("FIG_27").Value & "")
            dRow_PGBP("AmtDisallUs43BNowAllow") = Val(rs_PGBP.Fields("FIG_28").Value & "")
            dRow_PGBP("AnyOthAmtAllDeduct") = Val(rs_PGBP.Fields("FIG_30").Value & "")
            dRow_PGBP("TotDeductionAmts") = Val(rs_PGBP.Fields("FIG_31").Value & "")
            ' A negative FIG_icds is stored as a positive decrease. It also raises both the total
            ' after additions and the total deductions by the same amount. For example, FIG_icds
            ' -250 with totals 10000 and 3000 gives 10250 and 3250. This step must stay after the
            ' plain assignments of both totals, or they would overwrite the adjustment.
            If Val(Mid(GlYear, 1, 4)) >= 2018 And Val(rs_PGBP.Fields("FIG_icds").Value & "") < 0 Then
                dRow_PGBP("DecProfIncLossAccICDSAdj") = Val(rs_PGBP.Fields("FIG_icds").Value & "") * -1
                dRow_PGBP("TotAfterAddToPLDeprOthSpecInc") = Val(dRow_PGBP("TotAfterAddToPLDeprOthSpecInc") & "") - Val(rs_PGBP.Fields("FIG_icds").Value & "")
                dRow_PGBP("TotDeductionAmts") = Val(dRow_PGBP("TotDeductionAmts") & "") + (Val(rs_PGBP.Fields("FIG_icds").Value & "") * -1)
            End If
            dRow_PGBP("PLAftAdjDedBusOthThanSpec") = Val(rs_PGBP.Fields("FIG_32").Value & "")
            dRow_PGBP("NetPLAftAdjBusOthThanSpec") = Val(rs_PGBP.Fields("FIG_36").Value & "")
            dRow_PGBP("NetPLBusOthThanSpec7A7B7C") = Val(rs_PGBP.Fields("FIG_A37").Value & "")
            ' From 2019 the rule 7, 7A, 7B and 8 columns are forced to 0. IncomeOtherThanRule
            ' repeats FIG_A37, which is the same value stored in NetPLBusOthThanSpec7A7B7C.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                dRow_PGBP("ChrgblIncUndrRule7") = 0
                dRow_PGBP("DeemedChrgblIncUndrRule7A") = 0
                dRow_PGBP("DeemedChrgblIncUndrRule7B1") = 0
                dRow_PGBP("DeemedChrgblIncUndrRule7B1A") = 0
                dRow_PGBP("DeemedChrgblIncUndrRule8") = 0
                dRow_PGBP("IncomeOtherThanRule") = Val(rs_PGBP.Fields("FIG_A37").Value & "")
                dRow_PGBP("BalIncDeemedFrmAgri") = 0
            End If
            dRow_PGBP("BusinessIncOthThanSpec_Id") = Val(Cnt)
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                dRow_PGBP("ZALVERIX4ScheduleBP_Id") = Val("904")
            Else
                dRow_PGBP("ZALVERIX3ScheduleBP_Id") = Val("904")
            End If
            ' The parent row is added before its children. All of them share the same Cnt, and the
            ' children below use it as their link.
            dtbl_PGBP.Rows.Add(dRow_PGBP)

            ' From 2014 only the first BP_2014_1 record is read. num1 to num4 fill the income
            ' detail and num5 to num8 fill the expense detail. With no such record, both rows are
            ' written with zeros, so each parent still gets one row in each table.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                dRow_ExpDebToPLOthHeadDtls = dtbl_ExpDebToPLOthHeadDtls.NewRow
                dRow_IncRecCredPLOthHeadDtls = dtbl_IncRecCredPLOthHeadDtls.NewRow
                rs_rdPGBP.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BP_2014_1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_rdPGBP.RecordCount > 0 Then
                    dRow_IncRecCredPLOthHeadDtls("Salary") = Val(rs_rdPGBP.Fields("num1").Value & "")
                    dRow_IncRecCredPLOthHeadDtls("HouseProperty") = Val(rs_rdPGBP.Fields("num2").Value & "")
                    dRow_IncRecCredPLOthHeadDtls("CapitalGains") = Val(rs_rdPGBP.Fields("num3").Value & "")
                    dRow_IncRecCredPLOthHeadDtls("OtherSources") = Val(rs_rdPGBP.Fields("num4").Value & "")
                    dRow_ExpDebToPLOthHeadDtls("Salary") = Val(rs_rdPGBP.Fields("num5").Value & "")
                    dRow_ExpDebToPLOthHeadDtls("HouseProperty") = Val(rs_rdPGBP.Fields("num6").Value & "")
                    dRow_ExpDebToPLOthHeadDtls("CapitalGains") = Val(rs_rdPGBP.Fields("num7").Value & "")
                    dRow_ExpDebToPLOthHeadDtls("OtherSources") = Val(rs_rdPGBP.Fields("num8").Value & "")
                Else
                    dRow_IncRecCredPLOthHeadDtls("Salary") = 0
                    dRow_IncRecCredPLOthHeadDtls("HouseProperty") = 0
                    dRow_IncRecCredPLOthHeadDtls("CapitalGains") = 0
                    dRow_IncRecCredPLOthHeadDtls("OtherSources") = 0
                    dRow_ExpDebToPLOthHeadDtls("Salary") = 0
                    dRow_ExpDebToPLOthHeadDtls("HouseProperty") = 0
                    dRow_ExpDebToPLOthHeadDtls("CapitalGains") = 0
                    dRow_ExpDebToPLOthHeadDtls("OtherSources") = 0
                End If
                rs_rdPGBP.Close()
                dRow_IncRecCredPLOthHeadDtls("BusinessIncOthThanSpec_Id") = Val(Cnt)
                dRow_ExpDebToPLOthHeadDtls("BusinessIncOthThanSpec_Id") = Val(Cnt)

                dtbl_IncRecCredPLOthHeadDtls.Rows.Add(dRow_IncRecCredPLOthHeadDtls)
                dtbl_ExpDebToPLOthHeadDtls.Rows.Add(dRow_ExpDebToPLOthHeadDtls)
            End If
            ' One IncCredPL row is added per parent. From 2014 its IncCredPL_ID is fixed at 1,
            ' which is the value the exempt-income detail rows below point to.
            dRow_IncCredPL = dtbl_IncCredPL.NewRow
            dRow_IncCredPL("FirmShareInc") = Val(rs_PGBP.Fields("fig_2556").Value & "")
            dRow_IncCredPL("AOPBOISharInc") = Val(rs_PGBP.Fields("fig_2557").Value & "")
            dRow_IncCredPL("OthExempInc") = Val(rs_PGBP.Fields("fig_5C").Value & "")
            dRow_IncCredPL("TotExempIncPL") = Val(rs_PGBP.Fields("fig_5D").Value & "")
            dRow_IncCredPL("BusinessIncOthThanSpec_Id") = Val(Cnt)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                dRow_IncCredPL("IncCredPL_ID") = 1
            End If
            dtbl_IncCredPL.Rows.Add(dRow_IncCredPL)
            ' Every BP_2014_2 record becomes an exempt-income detail row with IncCredPL_ID 1. The
            ' name is kept as text and the amount goes through Val. These rows are added again on
            ' every pass of the outer loop, so three ret_PGBP records add each efile row three
            ' times.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                rs_rdPGBP.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BP_2014_2'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_rdPGBP.RecordCount > 0 Then
                    rs_rdPGBP.MoveFirst()
                    While Not rs_rdPGBP.EOF
                        dRow_OtherExmptIncDtls = dtbl_OtherExmptIncDtls.NewRow
                        dRow_OtherExmptIncDtls("IncCredPL_ID") = 1
                        dRow_OtherExmptIncDtls("OperatingRevenueName") = rs_rdPGBP.Fields("txt1").Value & ""
                        dRow_OtherExmptIncDtls("OperatingRevenueAmt") = Val(rs_rdPGBP.Fields("num1").Value & "")
                        dtbl_OtherExmptIncDtls.Rows.Add(dRow_OtherExmptIncDtls)
                        rs_rdPGBP.MoveNext()
                    End While
                End If
                rs_rdPGBP.Close()
            End If
            ' Depreciation is added for every parent in every year, linked by Cnt.
            dRow_DepreciationAllowITAct32 = dtbl_DepreciationAllowITAct32.NewRow
            dRow_DepreciationAllowITAct32("DepreciationAllowUs32_1_ii") = Val(rs_PGBP.Fields("FIG_2570").Value & "")
            dRow_DepreciationAllowITAct32("DepreciationAllowUs32_1_i") = Val(rs_PGBP.Fields("FIG_12II").Value & "")
            dRow_DepreciationAllowITAct32("TotDeprAllowITAct") = Val(rs_PGBP.Fields("FIG_12III").Value & "")
            dRow_DepreciationAllowITAct32("BusinessIncOthThanSpec_Id") = Val(Cnt)
            dtbl_DepreciationAllowITAct32.Rows.Add(dRow_DepreciationAllowITAct32)

            ' The 35AC section is written only for years before 2018. From 2018 that table gets no
            ' rows.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                dRow_DeductUs35AC = dtbl_DeductUs35AC.NewRow
                dRow_DeductUs35AC("DebPL35ACAmt") = Val(rs_PGBP.Fields("FIG_29A").Value & "")
                dRow_DeductUs35AC("AmtAllowUs35ACt") = Val(rs_PGBP.Fields("FIG_29B").Value & "")
                dRow_DeductUs35AC("ExcessAmtDeduct35AC") = Val(rs_PGBP.Fields("FIG_29C").Value & "")

                dRow_DeductUs35AC("BusinessIncOthThanSpec_Id") = Val(Cnt)
                dtbl_DeductUs35AC.Rows.Add(dRow_DeductUs35AC)
            End If

            dRow_DeemedProfitBusUs = dtbl_DeemedProfitBusUs.NewRow
            dRow_DeemedProfitBusUs("Section44AD") = Val(rs_PGBP.Fields("FIG_2535").Value & "")
            dRow_DeemedProfitBusUs("Section44AE") = Val(rs_PGBP.Fields("FIG_2536").Value & "")
            ' FIG_2537 is read into Section44AF up to 2013 and into Section44ADA from 2017. For
            ' 2014 to 2016 it is not copied anywhere, and ChapterXIIG is copied only up to 2013.
            If Val(Mid(GlYear, 1, 4)) <= 2013 Then
                dRow_DeemedProfitBusUs("Section44AF") = Val(rs_PGBP.Fields("FIG_2537").Value & "")
                dRow_DeemedProfitBusUs("ChapterXIIG") = Val(rs_PGBP.Fields("FIG_33X").Value & "")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                dRow_DeemedProfitBusUs("Section44ADA") = Val(rs_PGBP.Fields("FIG_2537").Value & "")
            End If
            dRow_DeemedProfitBusUs("Section44B") = Val(rs_PGBP.Fields("FIG_33IV").Value & "")
            dRow_DeemedProfitBusUs("Section44BB") = Val(rs_PGBP.Fields("FIG_2538").Value & "")
            dRow_DeemedProfitBusUs("Section44BBA") = Val(rs_PGBP.Fields("FIG_2539").Value & "")

            ' The 44BBB, 44D and first-schedule columns are filled only before 2019 and are left
            ' unset afterwards.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                dRow_DeemedProfitBusUs("Section44BBB") = Val(rs_PGBP.Fields("FIG_2540").Value & "")
                dRow_DeemedProfitBusUs("Section44D") = Val(rs_PGBP.Fields("FIG_33VIII").Value & "")
                dRow_DeemedProfitBusUs("FirstSchTAct") = Val(rs_PGBP.Fields("FIG_33XI").Value & "")
            End If
            dRow_DeemedProfitBusUs("Section44DA") = Val(rs_PGBP.Fields("FIG_33IX").Value & "")
            dRow_DeemedProfitBusUs("TotDeemedProfitBusUs") = Val(rs_PGBP.Fields("FIG_2590").Value & "")
            dRow_DeemedProfitBusUs("BusinessIncOthThanSpec_Id") = Val(Cnt)
            dtbl_DeemedProfitBusUs.Rows.Add(dRow_DeemedProfitBusUs)

            'Prevoius AY
            If Val(Mid(GlYear, 1, 4)) <= 2013 Then
                dRow_DeductionUs10s = dtbl_DeductionUs10s.NewRow
                dRow_DeductionUs10s("Section10A") = Val(rs_PGBP.Fields("FIG_35I").Value & "")
                dRow_DeductionUs10s("Section10AA") = Val(rs_PGBP.Fields("FIG_35II").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2013 Then
                    dRow_DeductionUs10s("Section10B") = Val(rs_PGBP.Fields("FIG_35III").Value & "")
                    dRow_DeductionUs10s("Section10BA") = Val(rs_PGBP.Fields("FIG_35IV").Value & "")

                End If
                dRow_DeductionUs10s("TotDeductionUs10s") = Val(rs_PGBP.Fields("FIG_35V").Value & "")
                dRow_DeductionUs10s("BusinessIncOthThanSpec_Id") = Val(Cnt)
                dtbl_DeductionUs10s.Rows.Add(dRow_DeductionUs10s)
            End If
            ' The speculative-business row links to the schedule id 904, not to Cnt. Its table
            ' therefore gains one row per ret_PGBP record, and none of those rows is tied to a
            ' specific parent.
            dRow_SpecBusinessInc = dtbl_SpecBusinessInc.NewRow
            dRow_SpecBusinessInc("NetPLFrmSpecBus") = Val(rs_PGBP.Fields("FIG_2605").Value & "")
            dRow_SpecBusinessInc("AdditionUs28to44DA") = Val(rs_PGBP.Fields("FIG_39").Value & "")
            dRow_SpecBusinessInc("DeductUs28to44DA") = Val(rs_PGBP.Fields("FIG_40").Value & "")
            dRow_SpecBusinessInc("AdjustedPLFrmSpecuBus") = Val(rs_PGBP.Fields("FIG_2615").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                dRow_SpecBusinessInc("ZALVERIX4ScheduleBP_Id") = Val("904")
            Else
                dRow_SpecBusinessInc("ZALVERIX3ScheduleBP_Id") = Val("904")
            End If
            dtbl_SpecBusinessInc.Rows.Add(dRow_SpecBusinessInc)
            ' The three specified-business values default to the string "0", which the column type
            ' must accept. They are replaced from the first SP35 record if one exists.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                dRow_SpecifiedBusinessInc = dtbl_SpecifiedBusinessInc.NewRow
                dRow_SpecifiedBusinessInc("NetPLFrmSpecifiedBus") = "0"
                dRow_SpecifiedBusinessInc("DeductionUs35AD") = "0"
                dRow_SpecifiedBusinessInc("PLFrmSpecifiedBus") = "0"

                ' Reopening SP35 positions res on its first record again. That position is what
                ' the next pass reads at the NetPLFromSpecifiedBus step. For years before 2012
                ' this never runs, and res keeps its original position.
                res.Close()
                res.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If res.RecordCount > 0 Then
                    res.MoveFirst()
                    ' Txt1 is a text field passed through Val, so any non-numeric text after the
                    ' leading digits is dropped. For example, "1200 Rs" becomes 1200.
                    dRow_SpecifiedBusinessInc("NetPLFrmSpecifiedBus") = Val(res.Fields("Txt1").Value & "")
                    dRow_SpecifiedBusinessInc("DeductionUs35AD") = Val(res.Fields("num2").Value & "")
                    dRow_SpecifiedBusinessInc("PLFrmSpecifiedBus") = Val(res.Fields("num3").Value & "")
                End If
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    dRow_SpecifiedBusinessInc("ZALVERIX4ScheduleBP_Id") = Val("904")
                Else
                    dRow_SpecifiedBusinessInc("ZALVERIX3ScheduleBP_Id") = Val("904")
                End If
                dtbl_SpecifiedBusinessInc.Rows.Add(dRow_SpecifiedBusinessInc)
            End If

            ' Cnt advances together with the cursor, so every ret_PGBP record gets a distinct id
            ' for its child rows.
            rs_PGBP.MoveNext()
            Cnt = Cnt + 1
        End While
        ' Only the two recordsets opened at the top are closed here. rs_rdPGBP was already closed
        ' after each of its uses inside the loop.
        rs_PGBP.Close()
        rs_PGBP = Nothing
        res.Close()
        res = Nothing
    End Sub
End Class
