' Fills the dataset's brought-forward loss set-off schedule for the current Glcode from the stored
' previous-loss record and from per-band efile rows. It first adds three UInt64 columns to
' IncCYLA. Only when ret_prevloss has a row does it write anything else: one ScheduleBFLA row with
' id 32, then for each income head a head row pointing back to id 32, followed by one IncCYLA
' detail row linked to that head's id. House property and other sources take their figures from
' ret_prevloss, three capital-gains bands read efile, two heads are written as zeros, and a totals
' row ends the schedule.
Option Strict Off
Option Explicit On

Partial Public Class clsMain
    ''' <summary>
    ''' das is changed in place; because the three columns are added unconditionally, a second call
    ''' on the same dataset would fail with a duplicate column name.
    ''' </summary>
    Public Sub ScheduleBFLA_Details_2014(ByRef das As DataSet)
        ' UInt64 columns accept only non-negative whole values, so any figure written to them must
        ' fit that range when the row value is converted.
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrUndHeadFromCYLA", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("BFlossPrevYrUndSameHeadSetoff", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrAfterSetOffBFLosses", Type.GetType("System.UInt64"))

        ' Each dt variable ends up referencing the dataset's own table, so rows added through it
        ' land directly in das.
        Dim dtScheduleBFLA As New DataTable
        dtScheduleBFLA = das.Tables("ScheduleBFLA")
        Dim dr1 As DataRow

        Dim dtSALARY As New DataTable
        dtSALARY = das.Tables("Salary")
        Dim drSALARY As DataRow
        Dim dtHP As New DataTable
        dtHP = das.Tables("HP")
        Dim drHP As DataRow
        Dim dtOTHERS As New DataTable
        dtOTHERS = das.Tables("OthSrcInclRaceHorse")
        Dim drOTHERS As DataRow
        Dim dtOTHERSEX As New DataTable
        dtOTHERSEX = das.Tables("OthSrcExclRaceHorse")
        Dim drOTHERSEX As DataRow
        Dim dtOTHERSRH As New DataTable
        dtOTHERSRH = das.Tables("OthSrcRaceHorse")
        Dim drOTHERSRH As DataRow
        Dim dtTotBFSF As New DataTable
        dtTotBFSF = das.Tables("TotalBFLossSetOff")
        Dim drTotBFSF As DataRow

        Dim dtSTCG15 As New DataTable
        dtSTCG15 = das.Tables("STCG15Per")
        Dim drSTCG15 As DataRow

        Dim dtSTCG30 As New DataTable
        dtSTCG30 = das.Tables("STCG30Per")
        Dim drSTCG30 As DataRow

        Dim dtSTCGAppRate As New DataTable
        dtSTCGAppRate = das.Tables("STCGAppRate")
        Dim drSTCGAppRate As DataRow
        Dim dtLTCG10 As New DataTable
        dtLTCG10 = das.Tables("LTCG10Per")
        Dim drLTCG10 As DataRow
        Dim dtLTCG20 As New DataTable
        dtLTCG20 = das.Tables("LTCG20Per")
        Dim drLTCG20 As DataRow

        Dim dtIncCYLA As New DataTable
        dtIncCYLA = das.Tables("IncCYLA")
        Dim drDtl As DataRow

        Dim rsPrevLoss As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the test below
        ' depends on.
        rsPrevLoss.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the code can be embedded in the SQL literal.
        rsPrevLoss.Open("select * from ret_prevloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' With no previous-loss record, only the new columns are added; otherwise only the first
        ' matching row is read.
        If rsPrevLoss.RecordCount > 0 Then
            rsPrevLoss.MoveFirst()
            dr1 = dtScheduleBFLA.NewRow

            dr1("IncomeOfCurrYrAftCYLABFLA") = Val(rsPrevLoss.Fields("Fig_8730").Value)

            ' ScheduleBFLA_Id 32 is the parent key that every head row below repeats.
            dr1("ScheduleBFLA_Id") = Val("32")
            ' The column name is built at run time from ITRNO followed by _Id.
            dr1(ITRNO & "_Id") = Val("1")
            dtScheduleBFLA.Rows.Add(dr1)

            drHP = dtHP.NewRow
            ' Each head row gets a fixed id, and the IncCYLA detail row added after it carries the
            ' same id in that head's column, which is what ties the two together.
            drHP("HP_Id") = Val("302")
            drHP("ScheduleBFLA_Id") = Val("32")
            dtHP.Rows.Add(drHP)

            drDtl = dtIncCYLA.NewRow

            ' House property figures come from the _1 family of ret_prevloss fields.
            drDtl("IncOfCurYrUndHeadFromCYLA") = Val(rsPrevLoss.Fields("Fig_1_1").Value)
            drDtl("BFlossPrevYrUndSameHeadSetoff") = Val(rsPrevLoss.Fields("Fig_tot_1").Value)
            drDtl("IncOfCurYrAfterSetOffBFLosses") = Val(rsPrevLoss.Fields("Fig_1_5").Value)

            ' The string "0" is converted to the column's type when the row value is set.
            drDtl("IncOfCurYrUnderThatHead") = "0"
            drDtl("HP_Id") = Val("302")

            dtIncCYLA.Rows.Add(drDtl)

            drOTHERSEX = dtOTHERSEX.NewRow
            ' Other sources excluding race horses uses id 306 and the _5 family of fields.
            drOTHERSEX("OthSrcExclRaceHorse_Id") = Val("306")
            drOTHERSEX("ScheduleBFLA_Id") = Val("32")
            dtOTHERSEX.Rows.Add(drOTHERSEX)

            drDtl = dtIncCYLA.NewRow

            drDtl("IncOfCurYrUndHeadFromCYLA") = Val(rsPrevLoss.Fields("Fig_5_1").Value)
            drDtl("BFlossPrevYrUndSameHeadSetoff") = Val(rsPrevLoss.Fields("Fig_tot_5").Value)
            drDtl("IncOfCurYrAfterSetOffBFLosses") = Val(rsPrevLoss.Fields("Fig_5_5").Value)

            drDtl("OthSrcExclRaceHorse_ID") = Val("306")
            drDtl("IncOfCurYrUnderThatHead") = "0"

            dtIncCYLA.Rows.Add(drDtl)

            drOTHERSRH = dtOTHERSRH.NewRow
            drOTHERSRH("OthSrcRaceHorse_Id") = Val("307")
            drOTHERSRH("ScheduleBFLA_Id") = Val("32")
            dtOTHERSRH.Rows.Add(drOTHERSRH)

            ' The race-horse head is still linked with id 307 but every amount on it is zero.
            drDtl = dtIncCYLA.NewRow

            '**@ Blank Row of Race Horse as We ar Entering 0 in BFLA schedule In Salary & Other Source as per CA 
            drDtl("IncOfCurYrUndHeadFromCYLA") = 0
            drDtl("BFlossPrevYrUndSameHeadSetoff") = 0
            drDtl("IncOfCurYrAfterSetOffBFLosses") = 0

            drDtl("OthSrcRaceHorse_Id") = Val("307")
            drDtl("IncOfCurYrUnderThatHead") = "0"

            dtIncCYLA.Rows.Add(drDtl)

            drSTCG15 = dtSTCG15.NewRow
            drSTCG15("STCG15Per_Id") = Val("310")
            drSTCG15("ScheduleBFLA_Id") = Val("32")
            dtSTCG15.Rows.Add(drSTCG15)

            ' Without an efile row of type BFLA_1 for A, C, D or E that band's figures are zero.
            Dim rsSTCG15EFILE As New ADODB.Recordset
            rsSTCG15EFILE.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rsSTCG15EFILE.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'A'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            drDtl = dtIncCYLA.NewRow

            ' Only the first matching efile row for the band is read.
            If Not rsSTCG15EFILE.EOF Then
            ' Appending "" turns a Null field into an empty string, and Val of that gives 0, so
            ' missing values become zero rather than raising an error.
            drDtl("IncOfCurYrUndHeadFromCYLA") = Val(rsSTCG15EFILE.Fields("num1").Value & "")
            drDtl("BFlossPrevYrUndSameHeadSetoff") = Val(rsSTCG15EFILE.Fields("num2").Value & "")
            drDtl("IncOfCurYrAfterSetOffBFLosses") = Val(rsSTCG15EFILE.Fields("num5").Value & "")
            Else
            drDtl("IncOfCurYrUndHeadFromCYLA") = 0 : drDtl("BFlossPrevYrUndSameHeadSetoff") = 0 : drDtl("IncOfCurYrAfterSetOffBFLosses") = 0
            End If

            drDtl("STCG15Per_Id") = Val("310")
            drDtl("IncOfCurYrUnderThatHead") = "0"

            dtIncCYLA.Rows.Add(drDtl)
            rsSTCG15EFILE.Close()

            drSTCG30 = dtSTCG30.NewRow
            drSTCG30("STCG30Per_Id") = Val("311")
            drSTCG30("ScheduleBFLA_Id") = Val("32")
            dtSTCG30.Rows.Add(drSTCG30)
            ' Id 311 gets no efile lookup and is always written as zeros.
            drDtl = dtIncCYLA.NewRow

            '**@ Blank Row as We ar Entering 0 in BFLA schedule as per CA 
            drDtl("IncOfCurYrUndHeadFromCYLA") = 0
            drDtl("BFlossPrevYrUndSameHeadSetoff") = 0
            drDtl("IncOfCurYrAfterSetOffBFLosses") = 0

            drDtl("STCG30Per_Id") = Val("311")
            drDtl("IncOfCurYrUnderThatHead") = "0"

            dtIncCYLA.Rows.Add(drDtl)

            drSTCGAppRate = dtSTCGAppRate.NewRow
            drSTCGAppRate("STCGAppRate_Id") = Val("312")
            drSTCGAppRate("ScheduleBFLA_Id") = Val("32")
            dtSTCGAppRate.Rows.Add(drSTCGAppRate)

            ' Band C feeds the head with id 312.
            rsSTCG15EFILE.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'C'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            drDtl = dtIncCYLA.NewRow

            If Not rsSTCG15EFILE.EOF Then
            drDtl("IncOfCurYrUndHeadFromCYLA") = Val(rsSTCG15EFILE.Fields("num1").Value & "")
            drDtl("BFlossPrevYrUndSameHeadSetoff") = Val(rsSTCG15EFILE.Fields("num2").Value & "")
            drDtl("IncOfCurYrAfterSetOffBFLosses") = Val(rsSTCG15EFILE.Fields("num5").Value & "")
            Else
            drDtl("IncOfCurYrUndHeadFromCYLA") = 0 : drDtl("BFlossPrevYrUndSameHeadSetoff") = 0 : drDtl("IncOfCurYrAfterSetOffBFLosses") = 0
            End If

            drDtl("STCGAppRate_Id") = Val("312")
            drDtl("IncOfCurYrUnderThatHead") = "0"
            dtIncCYLA.Rows.Add(drDtl)
            rsSTCG15EFILE.Close()

            drLTCG10 = dtLTCG10.NewRow
            drLTCG10("LTCG10Per_Id") = Val("313")
            drLTCG10("ScheduleBFLA_Id") = Val("32")
            dtLTCG10.Rows.Add(drLTCG10)
            ' Band D feeds the head with id 313.
            rsSTCG15EFILE.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'D'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            drDtl = dtIncCYLA.NewRow

            If Not rsSTCG15EFILE.EOF Then
            drDtl("IncOfCurYrUndHeadFromCYLA") = Val(rsSTCG15EFILE.Fields("num1").Value & "")
            drDtl("BFlossPrevYrUndSameHeadSetoff") = Val(rsSTCG15EFILE.Fields("num2").Value & "")
            drDtl("IncOfCurYrAfterSetOffBFLosses") = Val(rsSTCG15EFILE.Fields("num5").Value & "")
            Else
            drDtl("IncOfCurYrUndHeadFromCYLA") = 0 : drDtl("BFlossPrevYrUndSameHeadSetoff") = 0 : drDtl("IncOfCurYrAfterSetOffBFLosses") = 0
            End If

            drDtl("LTCG10Per_Id") = Val("313")
            drDtl("IncOfCurYrUnderThatHead") = "0"

            dtIncCYLA.Rows.Add(drDtl)

            rsSTCG15EFILE.Close()


            drLTCG20 = dtLTCG20.NewRow
            drLTCG20("LTCG20Per_Id") = Val("314")
            drLTCG20("ScheduleBFLA_Id") = Val("32")
            dtLTCG20.Rows.Add(drLTCG20)
            ' Band E feeds the head with id 314.
            rsSTCG15EFILE.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'E'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            drDtl = dtIncCYLA.NewRow

            If Not rsSTCG15EFILE.EOF Then
            drDtl("IncOfCurYrUndHeadFromCYLA") = Val(rsSTCG15EFILE.Fields("num1").Value & "")
            drDtl("BFlossPrevYrUndSameHeadSetoff") = Val(rsSTCG15EFILE.Fields("num2").Value & "")
            drDtl("IncOfCurYrAfterSetOffBFLosses") = Val(rsSTCG15EFILE.Fields("num5").Value & "")
            Else
            drDtl("IncOfCurYrUndHeadFromCYLA") = 0 : drDtl("BFlossPrevYrUndSameHeadSetoff") = 0 : drDtl("IncOfCurYrAfterSetOffBFLosses") = 0
            End If

            drDtl("LTCG20Per_Id") = Val("314")
            drDtl("IncOfCurYrUnderThatHead") = "0"

            dtIncCYLA.Rows.Add(drDtl)

            rsSTCG15EFILE.Close()

            drTotBFSF = dtTotBFSF.NewRow

            ' The total set-off comes straight from ret_prevloss rather than being summed from the
            ' detail rows above.
            drTotBFSF("TotBFLossSetoff") = Val(rsPrevLoss.Fields("Fig_tot_tot").Value)
            ' Only the first four characters of GlYear are compared; if GlYear began with 2013 the
            ' two columns are set to 0, while from 2014 on they are left unset (DBNull).
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                drTotBFSF("TotUnabsorbedDeprSetoff") = Val("0")
                drTotBFSF("TotAllUs35cl4Setoff") = Val("0")
            End If
            drTotBFSF("ScheduleBFLA_Id") = Val("32")
            dtTotBFSF.Rows.Add(drTotBFSF)
        End If
        ' Runs whether or not a previous-loss row was found, so the recordset is closed in both
        ' cases.
        rsPrevLoss.Close()
        rsPrevLoss = Nothing
    End Sub
End Class
