' Builds the loss set-off schedule inside a DataSet from the one stored row of the ret_prevloss
' table that matches the current code. The procedure adds five UInt64 figure columns to IncCYLA.
' It then writes one parent ScheduleBFLA row and, for each income head, a head row in that head's
' own table plus an IncCYLA row holding the figures. Head rows and the parent row share
' ScheduleBFLA_Id 32, and each IncCYLA row carries its head's id. Which tables and columns get
' filled depends on the year parsed from GlYear.
Imports System.Data.OleDb
Imports ZALVERIX_2.mdmain
Imports ZALVERIX_2.clsValidate

Partial Public Class clsMain
    ''' <summary>
    ''' Every change lands in the tables already held by das. The procedure must run only once per
    ''' DataSet, because adding a column name that already exists in IncCYLA raises an exception.
    ''' </summary>
    Public Sub ScheduleBFLA_Details(ByRef das As DataSet)


        'Schedule BFLA Details of Current setoff by head wise
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrUndHeadFromCYLA", System.Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("BFlossPrevYrUndSameHeadSetoff", System.Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("BFUnabsorbedDeprSetoff", System.Type.GetType("System.UInt64"))  'Added For Budget 2012
        das.Tables("IncCYLA").Columns.Add("BFAllUs35Cl4Setoff", System.Type.GetType("System.UInt64"))  'Added For Budget 2012
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrAfterSetOffBFLosses", System.Type.GetType("System.UInt64"))

        Dim drSalary As DataRow
        Dim dtHP As DataTable
        Dim drHP As DataRow
        Dim dtBusProfInclSpecProf As DataTable
        Dim drBusProfInclSpecProf As DataRow
        Dim dtBusProfExclSpecProf As DataTable
        Dim drBusProfExclSpecProf As DataRow
        Dim dtSTCG As DataTable
        Dim drSTCG As DataRow
        Dim dtLTCG As DataTable
        Dim drLTCG As DataRow
        Dim dtOthSrcInclRaceHorse As DataTable
        Dim drOthSrcInclRaceHorse As DataRow
        Dim dtOthSrcExclRaceHorse As DataTable
        Dim drOthSrcExclRaceHorse As DataRow
        Dim dtOthSrcRaceHorse As DataTable
        Dim drOthSrcRaceHorse As DataRow
        Dim dtTotalBFLossSetOff As DataTable
        Dim drTotalBFLossSetOff As DataRow
        Dim dtIncCYLA As DataTable
        Dim drIncCYLA As DataRow
        'BF Loss Set off in Current year
        Dim rset As ADODB.Recordset
        Dim dtScheduleBFLA As New DataTable
        Dim drScheduleBFLA As DataRow

        ' ScheduleBFLA must already exist in das; the New DataTable is replaced at once by that
        ' reference.
        dtScheduleBFLA = das.Tables("ScheduleBFLA")

        Dim dtSalFrmEmp As New DataTable
        ' The salary head appears only for the exact year string "2007-08" or from 2014 on. The
        ' same test is repeated at the point where the salary rows are written, so dtSalFrmEmp is
        ' used only when it was set here.
        If GlYear = "2007-08" Or Val(Mid(GlYear, 1, 4)) >= 2014 Then
            dtSalFrmEmp = das.Tables("Salary")
        End If
        ' Each New DataTable is discarded by the next line. The variables end up pointing at the
        ' DataSet's own tables, so rows added through them land in das.
        dtHP = New DataTable
        dtHP = das.Tables("HP")
        dtBusProfInclSpecProf = New DataTable
        dtBusProfInclSpecProf = das.Tables("BusProfInclSpecProf")
        dtBusProfExclSpecProf = New DataTable
        dtBusProfExclSpecProf = das.Tables("BusProfExclSpecProf")

        dtSTCG = New DataTable
        dtSTCG = das.Tables("STCG")
        dtLTCG = New DataTable
        dtLTCG = das.Tables("LTCG")
        dtOthSrcInclRaceHorse = New DataTable
        dtOthSrcInclRaceHorse = das.Tables("OthSrcInclRaceHorse")
        dtOthSrcExclRaceHorse = New DataTable
        dtOthSrcExclRaceHorse = das.Tables("OthSrcExclRaceHorse")
        dtOthSrcRaceHorse = New DataTable
        dtOthSrcRaceHorse = das.Tables("OthSrcRaceHorse")
        dtTotalBFLossSetOff = New DataTable
        dtTotalBFLossSetOff = das.Tables("TotalBFLossSetOff")
        dtIncCYLA = New DataTable


        dtIncCYLA = das.Tables("IncCYLA")


        rset = New ADODB.Recordset
        rset.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Apostrophes in the code are doubled so the value stays inside the quoted SQL literal.
        ' The client-side cursor makes RecordCount return a real count instead of -1.
        rset.Open("select * from ret_prevloss where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        ' With no matching record, nothing is added to any table. The recordset is still closed
        ' below.
        If rset.RecordCount > 0 Then
            rset.MoveFirst()
            With dtScheduleBFLA
                'Schedule BFLA Income of current year after set off
                drScheduleBFLA = dtScheduleBFLA.NewRow
                ' Only the first record is read; any further records for the same code are
                ' ignored.
                drScheduleBFLA.Item("IncomeOfCurrYrAftCYLABFLA") = Val(rset.Fields("Fig_8730").Value)
                drScheduleBFLA.Item("ScheduleBFLA_Id") = Val("32")
                drScheduleBFLA.Item("ZALVERIX2_Id") = Val("1")
                dtScheduleBFLA.Rows.Add(drScheduleBFLA)

                ' Salary rows pair a Salary row with id 301 and an IncCYLA row carrying the same
                ' id. IncCYLA rows carry no ScheduleBFLA_Id; they reach the schedule only through
                ' the head row's id.
                If GlYear = "2007-08" Or Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    'Schedule BFLA Income from salary Set off in Current year
                    drSalary = dtSalFrmEmp.NewRow
                    drSalary.Item("Salary_Id") = Val("301")
                    drSalary.Item("ScheduleBFLA_Id") = Val("32")
                    dtSalFrmEmp.Rows.Add(drSalary)

                    ' Only the first and last figures are filled for salary. The brought-forward
                    ' set-off columns stay null in this row.
                    drIncCYLA = dtIncCYLA.NewRow
                    drIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rset.Fields("Fig_sal_1").Value)
                    drIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rset.Fields("Fig_sal_5").Value)
                    drIncCYLA.Item("Salary_Id") = Val("301")
                    dtIncCYLA.Rows.Add(drIncCYLA)
                End If


                'Schedule HP Income from house Property  Setoff in Current year
                drHP = dtHP.NewRow
                drHP.Item("HP_Id") = Val("302")
                drHP.Item("ScheduleBFLA_Id") = Val("32")
                dtHP.Rows.Add(drHP)

                ' Field names follow a pattern: _1 holds the current-year income for the head,
                ' tot_ holds the brought-forward loss set off, and _5 holds the income remaining
                ' after set-off.
                drIncCYLA = dtIncCYLA.NewRow
                drIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rset.Fields("Fig_1_1").Value)
                drIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rset.Fields("Fig_tot_1").Value)

                ' Val(Mid(GlYear, 1, 4)) parses the first four characters as a year. For example,
                ' "2012-13" gives 2012, so this branch runs and the two extra columns are written
                ' as zero.
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    drIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val("0") 'Added for budget 2012
                    drIncCYLA.Item("BFAllUs35Cl4Setoff") = Val("0") 'Added for budget 2012
                End If

                drIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rset.Fields("Fig_1_5").Value)
                drIncCYLA.Item("HP_Id") = Val("302")

                ' IncOfCurYrUnderThatHead is not added by this procedure, so IncCYLA must already
                ' define it for years from 2014 on. For house property it repeats the
                ' after-set-off figure.
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    drIncCYLA.Item("IncOfCurYrUnderThatHead") = Val(rset.Fields("Fig_1_5").Value)
                End If

                dtIncCYLA.Rows.Add(drIncCYLA)

                ' There are three year bands: before 2012 the business head uses
                ' BusProfInclSpecProf, 2012 and 2013 use BusProfExclSpecProf, and from 2014 no
                ' business head row is written.
                If Val(Mid(GlYear, 1, 4)) < 2012 Then
                    'Schedule BFLA Profit and gains of Business/Profession Setoff in Current year
                    drBusProfInclSpecProf = dtBusProfInclSpecProf.NewRow
                    drBusProfInclSpecProf.Item("BusProfInclSpecProf_Id") = Val("303")
                    drBusProfInclSpecProf.Item("ScheduleBFLA_Id") = Val("32")
                    dtBusProfInclSpecProf.Rows.Add(drBusProfInclSpecProf)
                ElseIf Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drBusProfExclSpecProf = dtBusProfExclSpecProf.NewRow
                    drBusProfExclSpecProf.Item("BusProfExclSpecProf_Id") = Val("303")
                    drBusProfExclSpecProf.Item("ScheduleBFLA_Id") = Val("32")
                    dtBusProfExclSpecProf.Rows.Add(drBusProfExclSpecProf)
                End If

                ' The business IncCYLA row is always all zeros; no recordset field feeds it. From
                ' 2014 on it is still added, but with no head id set.
                drIncCYLA = dtIncCYLA.NewRow
                drIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val("0")

                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    drIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val("0")
                    drIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val("0") 'Added for budget 2012
                    drIncCYLA.Item("BFAllUs35Cl4Setoff") = Val("0") 'Added for budget 2012
                End If


                drIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val("0")
                ' This repeats the year bands of the head-table choice above, so the id here
                ' matches the table that received the 303 row.
                If Val(Mid(GlYear, 1, 4)) < 2012 Then
                    drIncCYLA.Item("BusProfInclSpecProf_Id") = Val("303")
                ElseIf Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drIncCYLA.Item("BusProfExclSpecProf_Id") = Val("303")
                End If

                drIncCYLA.Item("IncOfCurYrUnderThatHead") = Val("0")
                dtIncCYLA.Rows.Add(drIncCYLA)

                ' Before 2014 each capital gains head gets its own table row (304 for short term,
                ' 305 for long term). From 2014 on only the IncCYLA row is written, without a head
                ' id.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    'Schedule BFLA Short Term Capital gain from any asset Setoff in Current year
                    drSTCG = dtSTCG.NewRow
                    drSTCG.Item("STCG_Id") = Val("304")
                    drSTCG.Item("ScheduleBFLA_Id") = Val("32")
                    dtSTCG.Rows.Add(drSTCG)
                End If


                ' The short-term figures come from the Fig_3_* fields and the long-term ones from
                ' Fig_4_*, following the same _1, tot_ and _5 pattern as house property.
                drIncCYLA = dtIncCYLA.NewRow
                drIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rset.Fields("Fig_3_1").Value)
                drIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rset.Fields("Fig_tot_3").Value)
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    drIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val("0") 'Added for budget 2012
                    drIncCYLA.Item("BFAllUs35Cl4Setoff") = Val("0") 'Added for budget 2012
                End If
                drIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rset.Fields("Fig_3_5").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drIncCYLA.Item("STCG_Id") = Val("304")
                Else
                    ' The string "0" is converted to the column's type on assignment, the same as
                    ' Val("0") elsewhere.
                    drIncCYLA.Item("IncOfCurYrUnderThatHead") = "0"
                End If
                dtIncCYLA.Rows.Add(drIncCYLA)

                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    'Schedule BFLA Long Term Capital gain from any asset Setoff in Current year
                    drLTCG = dtLTCG.NewRow
                    drLTCG.Item("LTCG_Id") = Val("305")
                    drLTCG.Item("ScheduleBFLA_Id") = Val("32")
                    dtLTCG.Rows.Add(drLTCG)
                End If

                drIncCYLA = dtIncCYLA.NewRow
                drIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rset.Fields("Fig_4_1").Value)
                drIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rset.Fields("Fig_tot_4").Value)
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    drIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val("0") 'Added for budget 2012
                    drIncCYLA.Item("BFAllUs35Cl4Setoff") = Val("0") 'Added for budget 2012
                End If
                drIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rset.Fields("Fig_4_5").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drIncCYLA.Item("LTCG_Id") = Val("305")
                Else
                    drIncCYLA.Item("IncOfCurYrUnderThatHead") = Val("0")
                End If
                dtIncCYLA.Rows.Add(drIncCYLA)

                ' Other sources split by year. Before 2012 a single head includes race horse
                ' income; from 2012 on the head excludes it, and race horses get their own row
                ' further down.
                If Val(Mid(GlYear, 1, 4)) < 2012 Then
                    'Schedule BFLA Incom from other Sources(including income from owning race horse) Setoff in Current year
                    drOthSrcInclRaceHorse = dtOthSrcInclRaceHorse.NewRow
                    drOthSrcInclRaceHorse.Item("OthSrcInclRaceHorse_Id") = Val("306")
                    drOthSrcInclRaceHorse.Item("ScheduleBFLA_Id") = Val("32")
                    dtOthSrcInclRaceHorse.Rows.Add(drOthSrcInclRaceHorse)
                Else
                    drOthSrcExclRaceHorse = dtOthSrcExclRaceHorse.NewRow
                    drOthSrcExclRaceHorse.Item("OthSrcExclRaceHorse_Id") = Val("306")
                    drOthSrcExclRaceHorse.Item("ScheduleBFLA_Id") = Val("32")
                    dtOthSrcExclRaceHorse.Rows.Add(drOthSrcExclRaceHorse)
                End If


                drIncCYLA = dtIncCYLA.NewRow
                drIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rset.Fields("Fig_5_1").Value)
                drIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rset.Fields("Fig_tot_5").Value)
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    drIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val("0") 'Added for budget 2012
                    drIncCYLA.Item("BFAllUs35Cl4Setoff") = Val("0") 'Added for budget 2012
                End If
                drIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rset.Fields("Fig_5_5").Value)
                ' The id column chosen here must agree with the table picked in the branch above,
                ' so both use the same 2012 cut-off.
                If Val(Mid(GlYear, 1, 4)) < 2012 Then
                    drIncCYLA.Item("OthSrcInclRaceHorse_Id") = Val("306")
                Else
                    drIncCYLA.Item("OthSrcExclRaceHorse_Id") = Val("306")
                End If

                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    drIncCYLA.Item("IncOfCurYrUnderThatHead") = Val("0")
                End If
                dtIncCYLA.Rows.Add(drIncCYLA)

                ' The race horse head exists only from 2012 on. For example, with "2011-12" the
                ' year is 2011, so this block is skipped entirely.
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    'Schedule BFLA Incom from owning race horse Setoff in Current year for latest year
                    drOthSrcRaceHorse = dtOthSrcRaceHorse.NewRow
                    drOthSrcRaceHorse.Item("OthSrcRaceHorse_Id") = Val("307")
                    drOthSrcRaceHorse.Item("ScheduleBFLA_Id") = Val("32")
                    dtOthSrcRaceHorse.Rows.Add(drOthSrcRaceHorse)

                    ' The race horse IncCYLA row is all zeros. It sets the two 2012 columns
                    ' without a year check, because this block already runs only from 2012 on.
                    drIncCYLA = dtIncCYLA.NewRow
                    drIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = 0
                    drIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = 0

                    drIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val("0") 'Added for budget 2012
                    drIncCYLA.Item("BFAllUs35Cl4Setoff") = Val("0") 'Added for budget 2012

                    drIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = 0
                    drIncCYLA.Item("OthSrcRaceHorse_Id") = Val("307")
                    If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                        drIncCYLA.Item("IncOfCurYrUnderThatHead") = 0
                    End If

                    dtIncCYLA.Rows.Add(drIncCYLA)

                End If

                'Schedule BFLA Total BF Loss set off in Current year
                drTotalBFLossSetOff = dtTotalBFLossSetOff.NewRow
                ' The total row links to the schedule through ScheduleBFLA_Id 32, like the head
                ' rows.
                drTotalBFLossSetOff.Item("TotBFLossSetoff") = Val(rset.Fields("Fig_tot_tot").Value)
                ' Before 2014 the two total columns are written as zero; from 2014 on they are
                ' left null.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drTotalBFLossSetOff.Item("TotUnabsorbedDeprSetoff") = Val("0") 'Added for budget 2012
                    drTotalBFLossSetOff.Item("TotAllUs35cl4Setoff") = Val("0") 'Added for budget 2012
                End If

                drTotalBFLossSetOff.Item("ScheduleBFLA_Id") = Val("32")
                dtTotalBFLossSetOff.Rows.Add(drTotalBFLossSetOff)

            End With
        End If
        ' Close runs on both paths, whether or not a record matched.
        rset.Close()
        rset = Nothing

    End Sub
End Class
