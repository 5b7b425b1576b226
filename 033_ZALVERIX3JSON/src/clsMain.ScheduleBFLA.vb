' Fills the brought-forward-loss schedule of the return DataSet from the single ret_prevloss row
' whose code matches Glcode. It adds five unsigned 64-bit columns to IncCYLA and reads the stored
' figures. When a row is found, it writes a ScheduleBFLA row keyed 32 and then, for each income
' head, a head row (keys 301 to 307) pointing back to 32 plus an IncCYLA row that points at that
' head's key. Glyear decides which heads and which table variants appear, and the method also
' relies on the shared Glcode, Connection2 and ITRNO values.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.io
Imports System.DateTime
Imports System.Data.OleDb
Imports System.Object
Partial Public Class clsMain
    ''' <summary>
    ''' The method expects every named table to already exist in das. A second call on the same
    ''' DataSet fails at the first Columns.Add, because IncCYLA would already have a column of that
    ''' name.
    ''' </summary>
    Public Sub ScheduleBFLA_Details(ByRef das As System.Data.DataSet)
        ' These columns are UInt64, so every figure stored in them must fit an unsigned 64-bit
        ' whole number.
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrUndHeadFromCYLA", GetType(System.UInt64))
        das.Tables("IncCYLA").Columns.Add("BFlossPrevYrUndSameHeadSetoff", GetType(System.UInt64))
        das.Tables("IncCYLA").Columns.Add("BFUnabsorbedDeprSetoff", GetType(System.UInt64))
        das.Tables("IncCYLA").Columns.Add("BFAllUs35Cl4Setoff", GetType(System.UInt64))
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrAfterSetOffBFLosses", GetType(System.UInt64))

        Dim dtScheduleBFLA As New DataTable
        dtScheduleBFLA = das.Tables("ScheduleBFLA")
        Dim drScheduleBFLA As DataRow

        Dim dtSalary As New DataTable
        If Glyear = "2007-08" Or Val(Mid(Glyear, 1, 4)) >= 2015 Then
            dtSalary = das.Tables("Salary")
        End If
        Dim drSalary As DataRow

        Dim dtHP As New DataTable
        dtHP = das.Tables("HP")
        Dim drHP As DataRow

        Dim dtBusProfInclSpecProf As New DataTable
        dtBusProfInclSpecProf = das.Tables("BusProfInclSpecProf")
        Dim drBusProfInclSpecProf As DataRow

        Dim dtBusProfExclSpecProf As New DataTable
        dtBusProfExclSpecProf = das.Tables("BusProfExclSpecProf")
        Dim drBusProfExclSpecProf As DataRow

        Dim dtSTCG As New DataTable
        dtSTCG = das.Tables("STCG")
        Dim drSTCG As DataRow

        Dim dtLTCG As New DataTable
        dtLTCG = das.Tables("LTCG")
        Dim drLTCG As DataRow

        Dim dtOthSrcInclRaceHorse As New DataTable
        dtOthSrcInclRaceHorse = das.Tables("OthSrcInclRaceHorse")
        Dim drOthSrcInclRaceHorse As DataRow

        Dim dtOthSrcExclRaceHorse As New DataTable
        dtOthSrcExclRaceHorse = das.Tables("OthSrcExclRaceHorse")
        Dim drOthSrcExclRaceHorse As DataRow

        Dim dtOthSrcRaceHorse As New DataTable
        dtOthSrcRaceHorse = das.Tables("OthSrcRaceHorse")
        Dim drOthSrcRaceHorse As DataRow

        Dim dtTotalBFLossSetOff As New DataTable
        dtTotalBFLossSetOff = das.Tables("TotalBFLossSetOff")
        Dim drTotalBFLossSetOff As DataRow

        Dim dtIncCYLA As New DataTable
        dtIncCYLA = das.Tables("IncCYLA")
        Dim drIncCYLA As DataRow

        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' A client-side static cursor is used so that RecordCount gives a real count. Single
        ' quotes in the code are doubled so the value stays inside the SQL string literal.
        rs.Open("select * from ret_prevloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' When no row matches, no rows are added to any table, but the five columns added above
        ' remain.
        If rs.RecordCount > 0 Then
            ' Only the first matching row is read; any further rows are ignored.
            rs.MoveFirst()

            drScheduleBFLA = dtScheduleBFLA.NewRow
            drScheduleBFLA!IncomeOfCurrYrAftCYLABFLA = Val(rs.Fields("Fig_8730").Value)
            ' The key 32 is the parent key that every head row and the total row below store in
            ' their ScheduleBFLA_Id column.
            drScheduleBFLA!ScheduleBFLA_Id = Val("32")
            ' The link column's name depends on ITRNO, for example "ZALVERIX3_Id" when ITRNO is "ZALVERIX3".
            ' The value 1 ties this schedule to the return's root row.
            drScheduleBFLA(ITRNO & "_Id") = Val("1")
            dtScheduleBFLA.Rows.Add(drScheduleBFLA)

            If Glyear = "2007-08" Or Val(Mid(Glyear, 1, 4)) >= 2015 Then
                drSalary = dtSalary.NewRow
                drSalary!Salary_Id = Val("301")
                drSalary!ScheduleBFLA_Id = Val("32")
                dtSalary.Rows.Add(drSalary)

                drIncCYLA = dtIncCYLA.NewRow
                ' The salary IncCYLA row never sets BFlossPrevYrUndSameHeadSetoff, so that column
                ' stays unset for this head.
                drIncCYLA!IncOfCurYrUndHeadFromCYLA = Val(rs.Fields("Fig_sal_1").Value)
                ' Within this block, "2007-08" gives 2007 and leaves the two depreciation columns
                ' unset, while years from 2015 set them to 0.
                If Val(Mid(Glyear, 1, 4)) >= 2012 Then
                    drIncCYLA!BFUnabsorbedDeprSetoff = Val("0")
                    drIncCYLA!BFAllUs35Cl4Setoff = Val("0")
                End If
                drIncCYLA!IncOfCurYrAfterSetOffBFLosses = Val(rs.Fields("Fig_sal_5").Value)
                drIncCYLA!Salary_Id = Val("301")
                dtIncCYLA.Rows.Add(drIncCYLA)
            End If

            drHP = dtHP.NewRow
            drHP!HP_Id = Val("302")
            drHP!ScheduleBFLA_Id = Val("32")
            dtHP.Rows.Add(drHP)

            ' Each IncCYLA row is tied to exactly one head by filling that head's _Id column with
            ' the same key used for the head row just added, here 302.
            drIncCYLA = dtIncCYLA.NewRow
            drIncCYLA!IncOfCurYrUndHeadFromCYLA = Val(rs.Fields("Fig_1_1").Value)
            drIncCYLA!BFlossPrevYrUndSameHeadSetoff = Val(rs.Fields("Fig_tot_1").Value)
            If Val(Mid(Glyear, 1, 4)) >= 2012 Then
                drIncCYLA!BFUnabsorbedDeprSetoff = Val("0")
                drIncCYLA!BFAllUs35Cl4Setoff = Val("0")
            End If
            drIncCYLA!IncOfCurYrAfterSetOffBFLosses = Val(rs.Fields("Fig_1_5").Value)
            drIncCYLA!HP_Id = Val("302")
            dtIncCYLA.Rows.Add(drIncCYLA)

            If Val(Mid(Glyear, 1, 4)) < 2012 Then
                drBusProfInclSpecProf = dtBusProfInclSpecProf.NewRow
                drBusProfInclSpecProf!BusProfInclSpecProf_Id = Val("303")
                drBusProfInclSpecProf!ScheduleBFLA_Id = Val("32")
                dtBusProfInclSpecProf.Rows.Add(drBusProfInclSpecProf)
            Else
                drBusProfExclSpecProf = dtBusProfExclSpecProf.NewRow
                drBusProfExclSpecProf!BusProfExclSpecProf_Id = Val("303")
                drBusProfExclSpecProf!ScheduleBFLA_Id = Val("32")
                dtBusProfExclSpecProf.Rows.Add(drBusProfExclSpecProf)
            End If

            drIncCYLA = dtIncCYLA.NewRow
            drIncCYLA!IncOfCurYrUndHeadFromCYLA = Val(rs.Fields("Fig_2_1").Value)
            ' For years before 2012 the business row carries no brought-forward loss figure and no
            ' depreciation columns, only the current-year income figures.
            If Val(Mid(Glyear, 1, 4)) >= 2012 Then
                drIncCYLA!BFlossPrevYrUndSameHeadSetoff = Val(rs.Fields("Fig_tot_2").Value)
                drIncCYLA!BFUnabsorbedDeprSetoff = Val("0")
                drIncCYLA!BFAllUs35Cl4Setoff = Val("0")
            End If
            drIncCYLA!IncOfCurYrAfterSetOffBFLosses = Val(rs.Fields("Fig_2_5").Value)
            If Val(Mid(Glyear, 1, 4)) < 2012 Then
                drIncCYLA!BusProfInclSpecProf_Id = Val("303")
            Else
                drIncCYLA!BusProfExclSpecProf_Id = Val("303")
            End If
            dtIncCYLA.Rows.Add(drIncCYLA)

            drSTCG = dtSTCG.NewRow
            drSTCG!STCG_Id = Val("304")
            drSTCG!ScheduleBFLA_Id = Val("32")
            dtSTCG.Rows.Add(drSTCG)

            ' The short-term head follows the same pattern under key 304, taking the "_3" figures
            ' from the recordset.
            drIncCYLA = dtIncCYLA.NewRow
            drIncCYLA!IncOfCurYrUndHeadFromCYLA = Val(rs.Fields("Fig_3_1").Value)
            drIncCYLA!BFlossPrevYrUndSameHeadSetoff = Val(rs.Fields("Fig_tot_3").Value)
            If Val(Mid(Glyear, 1, 4)) >= 2012 Then
                drIncCYLA!BFUnabsorbedDeprSetoff = Val("0")
                drIncCYLA!BFAllUs35Cl4Setoff = Val("0")
            End If
            drIncCYLA!IncOfCurYrAfterSetOffBFLosses = Val(rs.Fields("Fig_3_5").Value)
            drIncCYLA!STCG_Id = Val("304")
            dtIncCYLA.Rows.Add(drIncCYLA)

            drLTCG = dtLTCG.NewRow
            drLTCG!LTCG_Id = Val("305")
            drLTCG!ScheduleBFLA_Id = Val("32")
            dtLTCG.Rows.Add(drLTCG)

            ' The long-term head uses key 305 and the "_4" figures.
            drIncCYLA = dtIncCYLA.NewRow
            drIncCYLA!IncOfCurYrUndHeadFromCYLA = Val(rs.Fields("Fig_4_1").Value)
            drIncCYLA!BFlossPrevYrUndSameHeadSetoff = Val(rs.Fields("Fig_tot_4").Value)
            If Val(Mid(Glyear, 1, 4)) >= 2012 Then
                drIncCYLA!BFUnabsorbedDeprSetoff = Val("0")
                drIncCYLA!BFAllUs35Cl4Setoff = Val("0")
            End If
            drIncCYLA!IncOfCurYrAfterSetOffBFLosses = Val(rs.Fields("Fig_4_5").Value)
            drIncCYLA!LTCG_Id = Val("305")
            dtIncCYLA.Rows.Add(drIncCYLA)

            If Val(Mid(Glyear, 1, 4)) < 2012 Then
                drOthSrcInclRaceHorse = dtOthSrcInclRaceHorse.NewRow
                drOthSrcInclRaceHorse!OthSrcInclRaceHorse_Id = Val("306")
                drOthSrcInclRaceHorse!ScheduleBFLA_Id = Val("32")
                dtOthSrcInclRaceHorse.Rows.Add(drOthSrcInclRaceHorse)
            Else
                drOthSrcExclRaceHorse = dtOthSrcExclRaceHorse.NewRow
                drOthSrcExclRaceHorse!OthSrcExclRaceHorse_Id = Val("306")
                drOthSrcExclRaceHorse!ScheduleBFLA_Id = Val("32")
                dtOthSrcExclRaceHorse.Rows.Add(drOthSrcExclRaceHorse)
            End If

            drIncCYLA = dtIncCYLA.NewRow
            drIncCYLA!IncOfCurYrUndHeadFromCYLA = Val(rs.Fields("Fig_5_1").Value)
            drIncCYLA!BFlossPrevYrUndSameHeadSetoff = Val(rs.Fields("Fig_tot_5").Value)
            If Val(Mid(Glyear, 1, 4)) >= 2012 Then
                drIncCYLA!BFUnabsorbedDeprSetoff = Val("0")
                drIncCYLA!BFAllUs35Cl4Setoff = Val("0")
            End If
            drIncCYLA!IncOfCurYrAfterSetOffBFLosses = Val(rs.Fields("Fig_5_5").Value)
            If Val(Mid(Glyear, 1, 4)) < 2012 Then
                drIncCYLA!OthSrcInclRaceHorse_Id = Val("306")
            Else
                drIncCYLA!OthSrcExclRaceHorse_Id = Val("306")
            End If
            dtIncCYLA.Rows.Add(drIncCYLA)
            ' From 2012 a separate race-horse head (key 307) is added. Its IncCYLA row is filled
            ' entirely with zeros, since no recordset figure is read for it.
            If Val(Mid(Glyear, 1, 4)) >= 2012 Then
                drOthSrcRaceHorse = dtOthSrcRaceHorse.NewRow
                drOthSrcRaceHorse!OthSrcRaceHorse_Id = Val("307")
                drOthSrcRaceHorse!ScheduleBFLA_Id = Val("32")
                dtOthSrcRaceHorse.Rows.Add(drOthSrcRaceHorse)

                drIncCYLA = dtIncCYLA.NewRow
                drIncCYLA!IncOfCurYrUndHeadFromCYLA = 0
                drIncCYLA!BFlossPrevYrUndSameHeadSetoff = 0
                drIncCYLA!BFUnabsorbedDeprSetoff = Val("0")
                drIncCYLA!BFAllUs35Cl4Setoff = Val("0")
                drIncCYLA!IncOfCurYrAfterSetOffBFLosses = 0
                drIncCYLA!OthSrcRaceHorse_Id = Val("307")
                dtIncCYLA.Rows.Add(drIncCYLA)
            End If

            ' The total row takes its loss figure from Fig_tot_tot and fixes both depreciation
            ' totals at 0. It links to the schedule through key 32.
            drTotalBFLossSetOff = dtTotalBFLossSetOff.NewRow
            drTotalBFLossSetOff!TotBFLossSetoff = Val(rs.Fields("Fig_tot_tot").Value)
            drTotalBFLossSetOff!TotUnabsorbedDeprSetoff = Val("0")
            drTotalBFLossSetOff!TotAllUs35cl4Setoff = Val("0")
            drTotalBFLossSetOff!ScheduleBFLA_Id = Val("32")
            dtTotalBFLossSetOff.Rows.Add(drTotalBFLossSetOff)
        End If
        ' The recordset is closed whether or not a row was found.
        rs.Close()
        rs = Nothing
    End Sub
End Class
