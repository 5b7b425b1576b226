' Builds a schedule's carry-forward loss figures in the DataSet from two ADO queries: one
' ret_prevloss row for Glcode, and efile rows of type BFLA_1 picked by the letter in num6. After
' adding three UInt64 columns to IncCYLA, the method writes one ScheduleBFLA row with Id 32. For
' each head it then writes a row in that head's own table and a matching IncCYLA row that carries
' the same head Id and the three figures. A TotalBFLossSetOff row follows, and every head row and
' the total row point back to ScheduleBFLA_Id 32. If ret_prevloss has no row for the code, only
' the columns are added.
Partial Public Class clsMain

    Public Sub ScheduleBFLA_Details_2014(ByRef das As DataSet)
        ' Columns.Add throws if a column of that name already exists, so this must run once per
        ' DataSet. UInt64 columns cannot hold a negative figure.
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrUndHeadFromCYLA", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("BFlossPrevYrUndSameHeadSetoff", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrAfterSetOffBFLosses", Type.GetType("System.UInt64"))
        ' The New DataTable on each Dim is replaced at once by a reference to the DataSet's own
        ' table, so every Rows.Add below lands in das.
        Dim dt_scheduleBFLA As New DataTable
        Dim dr_sch_bf_2 As DataRow
        dt_scheduleBFLA = das.Tables("ScheduleBFLA")

        Dim dt_salary As New DataTable
        dt_salary = das.Tables("Salary")
        Dim dr_sal As DataRow

        Dim dt_hp As New DataTable
        dt_hp = das.Tables("HP")
        Dim dr_hp As DataRow

        Dim dt_othsrc As New DataTable
        dt_othsrc = das.Tables("OthSrcInclRaceHorse")
        Dim dr_othsrc As DataRow

        Dim dt_othsrc_NoRFY As New DataTable
        dt_othsrc_NoRFY = das.Tables("OthSrcExclRaceHorse")
        Dim dr_othsrc_NoRFY As DataRow
        Dim dt_othsrc_rfy As New DataTable
        dt_othsrc_rfy = das.Tables("OthSrcRaceHorse")
        Dim dr_othsrc_rfy As DataRow

        Dim dr_tot As DataRow
        Dim dt_tot As New DataTable
        dt_tot = das.Tables("TotalBFLossSetOff")

        Dim dt_stcg_15per As New DataTable
        dt_stcg_15per = das.Tables("STCG15Per")
        Dim dr_stcg_15per As DataRow
        Dim dt_stcg_30per As New DataTable
        dt_stcg_30per = das.Tables("STCG30Per")
        Dim dr_stcg_30per As DataRow
        Dim dt_stcg_appli As New DataTable
        dt_stcg_appli = das.Tables("STCGAppRate")
        Dim dr_stcg_appli As DataRow
        Dim dt_ltcg_10per As New DataTable
        dt_ltcg_10per = das.Tables("LTCG10Per")
        Dim dr_ltcg_10per As DataRow
        Dim dt_ltcg_20per As New DataTable
        dt_ltcg_20per = das.Tables("LTCG20Per")
        Dim dr_ltcg_20per As DataRow

        Dim dt As New DataTable
        Dim dr As DataRow
        dt = das.Tables("IncCYLA")
        ' The client-side static cursor makes RecordCount a real count, so the test below can rely
        ' on it.
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and each apostrophe doubled, so the value stays inside the quoted SQL
        ' literal.
        rs1.Open("select * from ret_prevloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, _
            ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            ' Only the first ret_prevloss row is read, even if the code matches several.
            rs1.MoveFirst()
            dr_sch_bf_2 = dt_scheduleBFLA.NewRow()
            dr_sch_bf_2("IncomeOfCurrYrAftCYLABFLA") = Val(rs1.Fields("Fig_8730").Value)
            ' 32 is the key that ties every head row and the total row added below to this
            ' ScheduleBFLA row.
            dr_sch_bf_2("ScheduleBFLA_Id") = Val("32") 'For ScheduleBFLA table
            dr_sch_bf_2("ZALVERIX2_Id") = Val("1")
            dt_scheduleBFLA.Rows.Add(dr_sch_bf_2)

            ' Salary follows the per-head pattern: a row in its own table, then an IncCYLA row
            ' with the same Id 301. BFlossPrevYrUndSameHeadSetoff is never set here, so it stays
            ' DBNull.
            dr_sal = dt_salary.NewRow()
            dr_sal("Salary_Id") = Val("301")
            dr_sal("ScheduleBFLA_Id") = Val("32")
            dt_salary.Rows.Add(dr_sal)
            dr = dt.NewRow()
            dr("IncOfCurYrUndHeadFromCYLA") = Val(rs1.Fields("Fig_sal_1").Value)
            dr("IncOfCurYrAfterSetOffBFLosses") = Val(rs1.Fields("Fig_sal_5").Value)
            dr("IncOfCurYrUnderThatHead") = "0"
            dr("Salary_Id") = Val("301")
            dt.Rows.Add(dr)

            dr_hp = dt_hp.NewRow()
            dr_hp("HP_Id") = Val("302")
            dr_hp("ScheduleBFLA_Id") = Val("32")
            dt_hp.Rows.Add(dr_hp)
            dr = dt.NewRow()
            ' HP is the first head that fills all three figures, each from a separate ret_prevloss
            ' field.
            dr("IncOfCurYrUndHeadFromCYLA") = Val(rs1.Fields("Fig_1_1").Value)
            dr("BFlossPrevYrUndSameHeadSetoff") = Val(rs1.Fields("Fig_tot_1").Value)
            dr("IncOfCurYrAfterSetOffBFLosses") = Val(rs1.Fields("Fig_1_5").Value)
            dr("IncOfCurYrUnderThatHead") = "0"
            dr("HP_Id") = Val("302")
            dt.Rows.Add(dr)

            dr_othsrc_NoRFY = dt_othsrc_NoRFY.NewRow()
            dr_othsrc_NoRFY("OthSrcExclRaceHorse_Id") = Val("306") 'Excluding Race Horse
            dr_othsrc_NoRFY("ScheduleBFLA_Id") = Val("32")
            dt_othsrc_NoRFY.Rows.Add(dr_othsrc_NoRFY)
            dr = dt.NewRow()
            dr("IncOfCurYrUndHeadFromCYLA") = Val(rs1.Fields("Fig_5_1").Value)
            dr("BFlossPrevYrUndSameHeadSetoff") = Val(rs1.Fields("Fig_tot_5").Value)
            dr("IncOfCurYrAfterSetOffBFLosses") = Val(rs1.Fields("Fig_5_5").Value)
            ' DataRow looks up column names case-insensitively when only one column matches, so
            ' "_ID" finds OthSrcExclRaceHorse_Id.
            dr("OthSrcExclRaceHorse_ID") = Val("306")
            dr("IncOfCurYrUnderThatHead") = "0"
            dt.Rows.Add(dr)

            dr_othsrc_rfy = dt_othsrc_rfy.NewRow()
            dr_othsrc_rfy("OthSrcRaceHorse_Id") = Val("307")
            dr_othsrc_rfy("ScheduleBFLA_Id") = Val("32")
            dt_othsrc_rfy.Rows.Add(dr_othsrc_rfy)
            ' The race-horse head reads nothing from the database, and all three of its figures
            ' are fixed at zero.
            dr = dt.NewRow()
            dr("IncOfCurYrUndHeadFromCYLA") = 0
            dr("BFlossPrevYrUndSameHeadSetoff") = 0
            dr("IncOfCurYrAfterSetOffBFLosses") = 0
            dr("OthSrcRaceHorse_Id") = Val("307")
            dr("IncOfCurYrUnderThatHead") = "0"
            dt.Rows.Add(dr)

            dr_stcg_15per = dt_stcg_15per.NewRow()
            dr_stcg_15per("STCG15Per_Id") = Val("310") 'For STCG15%App Table
            dr_stcg_15per("ScheduleBFLA_Id") = Val("32")
            dt_stcg_15per.Rows.Add(dr_stcg_15per)

            ' rs3 is reused for categories A, C, D and E. Each Open needs the Close before it,
            ' because opening a Recordset that is already open raises an error.
            Dim rs3 As New ADODB.Recordset
            rs3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rs3.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'A'", con, _
                 ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Without an efile row of type BFLA_1 with num6 'A' the figures are zero. Appending
            ' "" turns a Null field into an empty string, which Val reads as 0.
            dr = dt.NewRow()
            If rs3.EOF Then dr("IncOfCurYrUndHeadFromCYLA") = 0 : dr("BFlossPrevYrUndSameHeadSetoff") = 0 : dr("IncOfCurYrAfterSetOffBFLosses") = 0 Else dr("IncOfCurYrUndHeadFromCYLA") = Val(rs3.Fields("num1").Value & "") : dr("BFlossPrevYrUndSameHeadSetoff") = Val(rs3.Fields("num2").Value & "") : dr("IncOfCurYrAfterSetOffBFLosses") = Val(rs3.Fields("num5").Value & "")
            ' This runs whether or not the efile row was found. The single-line If ends at the end
            ' of the line above, so the Id is set and the row is added in both cases.
            dr("STCG15Per_Id") = Val("310") : dr("IncOfCurYrUnderThatHead") = "0" : dt.Rows.Add(dr)
            rs3.Close()

            dr_stcg_30per = dt_stcg_30per.NewRow()
            dr_stcg_30per("STCG30Per_Id") = Val("311") 'For STCG30% Table
            dr_stcg_30per("ScheduleBFLA_Id") = Val("32")
            dt_stcg_30per.Rows.Add(dr_stcg_30per)
            ' No efile category is read for STCG30Per, so its figures are fixed at zero. The
            ' queries skip from 'A' straight to 'C'.
            dr = dt.NewRow()
            dr("IncOfCurYrUndHeadFromCYLA") = 0
            dr("BFlossPrevYrUndSameHeadSetoff") = 0
            dr("IncOfCurYrAfterSetOffBFLosses") = 0
            dr("STCG30Per_Id") = Val("311")
            dr("IncOfCurYrUnderThatHead") = "0"
            dt.Rows.Add(dr)

            dr_stcg_appli = dt_stcg_appli.NewRow()
            dr_stcg_appli("STCGAppRate_Id") = Val("312") 'For STCGAppliRate Table
            dr_stcg_appli("ScheduleBFLA_Id") = Val("32")
            dt_stcg_appli.Rows.Add(dr_stcg_appli)

            ' Category 'C' fills the applicable-rate row, as 'D' and 'E' do below.
            rs3.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'C'", con, _
                 ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            dr = dt.NewRow()
            ' Same pattern as category A. If several efile rows match, only the first one's num1,
            ' num2 and num5 are used.
            If rs3.EOF Then dr("IncOfCurYrUndHeadFromCYLA") = 0 : dr("BFlossPrevYrUndSameHeadSetoff") = 0 : dr("IncOfCurYrAfterSetOffBFLosses") = 0 Else dr("IncOfCurYrUndHeadFromCYLA") = Val(rs3.Fields("num1").Value & "") : dr("BFlossPrevYrUndSameHeadSetoff") = Val(rs3.Fields("num2").Value & "") : dr("IncOfCurYrAfterSetOffBFLosses") = Val(rs3.Fields("num5").Value & "")
            dr("STCGAppRate_Id") = Val("312") : dr("IncOfCurYrUnderThatHead") = "0" : dt.Rows.Add(dr)
            rs3.Close()

            dr_ltcg_10per = dt_ltcg_10per.NewRow()
            dr_ltcg_10per("LTCG10Per_Id") = Val("313") 'For LTCG10% Table
            dr_ltcg_10per("ScheduleBFLA_Id") = Val("32")
            dt_ltcg_10per.Rows.Add(dr_ltcg_10per)

            rs3.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'D'", con, _
                 ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            dr = dt.NewRow()
            ' Category 'D' feeds the LTCG10Per row with Id 313.
            If rs3.EOF Then dr("IncOfCurYrUndHeadFromCYLA") = 0 : dr("BFlossPrevYrUndSameHeadSetoff") = 0 : dr("IncOfCurYrAfterSetOffBFLosses") = 0 Else dr("IncOfCurYrUndHeadFromCYLA") = Val(rs3.Fields("num1").Value & "") : dr("BFlossPrevYrUndSameHeadSetoff") = Val(rs3.Fields("num2").Value & "") : dr("IncOfCurYrAfterSetOffBFLosses") = Val(rs3.Fields("num5").Value & "")
            dr("LTCG10Per_Id") = Val("313") : dr("IncOfCurYrUnderThatHead") = "0" : dt.Rows.Add(dr)
            rs3.Close()

            dr_ltcg_20per = dt_ltcg_20per.NewRow()
            dr_ltcg_20per("LTCG20Per_Id") = Val("314") 'For LTCG20% Table
            dr_ltcg_20per("ScheduleBFLA_Id") = Val("32")
            dt_ltcg_20per.Rows.Add(dr_ltcg_20per)

            rs3.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'E'", con, _
                 ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            dr = dt.NewRow()
            ' Category 'E' feeds the LTCG20Per row with Id 314, the last head row.
            If rs3.EOF Then dr("IncOfCurYrUndHeadFromCYLA") = 0 : dr("BFlossPrevYrUndSameHeadSetoff") = 0 : dr("IncOfCurYrAfterSetOffBFLosses") = 0 Else dr("IncOfCurYrUndHeadFromCYLA") = Val(rs3.Fields("num1").Value & "") : dr("BFlossPrevYrUndSameHeadSetoff") = Val(rs3.Fields("num2").Value & "") : dr("IncOfCurYrAfterSetOffBFLosses") = Val(rs3.Fields("num5").Value & "")
            dr("LTCG20Per_Id") = Val("314") : dr("IncOfCurYrUnderThatHead") = "0" : dt.Rows.Add(dr)
            rs3.Close()

            dr_tot = dt_tot.NewRow()
            ' The total comes straight from ret_prevloss. It is not summed from the head rows
            ' above, so the two can disagree.
            dr_tot("TotBFLossSetoff") = Val(rs1.Fields("Fig_tot_tot").Value)
            ' Only the first four characters of GlYear are compared. If GlYear begins "2013", Val
            ' gives 2013 and both totals are set to 0. If it begins "2014", both fields stay
            ' DBNull. A non-numeric start makes Val return 0, which also takes the zero branch.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dr_tot("TotUnabsorbedDeprSetoff") = Val("0")
                dr_tot("TotAllUs35cl4Setoff") = Val("0")

            End If

            dr_tot("ScheduleBFLA_Id") = Val("32")
            dt_tot.Rows.Add(dr_tot)
        End If
        ' rs1 is closed whether or not a row was found. rs3 was already closed after each of its
        ' queries.
        rs1.Close()
        rs1 = Nothing
    End Sub

End Class
