' Fills the ScheduleCYLA part of the passed DataSet from the single ret_curloss record whose code
' matches the class-level Glcode, read over the class-level con connection. Each income head gets
' a parent row with a fixed ID pointing at the ScheduleCYLA row, followed by an IncCYLA row
' carrying that head's figures and the same ID, so the rows can be joined back together. Totals
' and remaining-loss rows close the schedule. ChkSecCode is a separate lookup that turns a section
' code and rate into a short code string.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Public Class clsMain

    ''' <summary>
    ''' Works by mutating the tables already present in das, so the caller must supply a DataSet
    ''' holding every table named below with the listed columns. Exactly one ScheduleCYLA row is
    ''' always added. The per-head, total and balance rows are added only when the query returns a
    ''' record.
    ''' </summary>
    Public Sub ScheduleCYLA_Details(ByRef das As DataSet)

        Dim dtScheduleCYLA As DataTable
        Dim drScheduleCYLA As DataRow

        Dim dtIncCYLA As DataTable
        Dim drIncCYLA As DataRow

        Dim dtHP As DataTable
        Dim drHP As DataRow

        Dim dtBusProfInclSpecProf As DataTable
        Dim dtBpisp As DataRow
        Dim dtBusProfExclSpecProf As DataTable
        Dim dtBpesp As DataRow

        Dim dtSpeculationIncome As DataTable
        Dim drSpeculationIncome As DataRow
        Dim dtSpecifiedBusIncome As DataTable
        Dim drSpecifiedBusIncome As DataRow

        Dim dtSTCG As DataTable
        Dim dtLTCG As DataTable
        Dim drLTCG As DataRow
        Dim drSTCG As DataRow

        Dim dtOthSrcInclRaceHorse As DataTable
        Dim dtOthSrcExclRaceHorseLottery As DataTable
        Dim drOthSrcExclRaceHorseLottery As DataRow

        Dim dtProfitFrmRaceHorse As DataTable
        Dim drProfitFrmRaceHorse As DataRow

        Dim dtTotalCurYr As DataTable
        Dim dtTotalLossSetOff As DataTable
        Dim dtLossRemAftSetOff As DataTable
        Dim drLossRemAftSetOff As DataRow

        Dim drTotalCurYr As DataRow
        Dim drTotalLossSetOff As DataRow

        Dim rsConst As ADODB.Recordset
        Dim cmdConst As ADODB.Command

        ' Mid takes the first four characters of GlYear and Val reads their leading number, so
        ' "2019-20" gives 2019 and adds the HPlossCurYrSetoff column. Because the column is
        ' UInt64, values stored in it must be whole and non-negative.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            das.Tables("IncCYLA").Columns.Add("HPlossCurYrSetoff", GetType(System.UInt64))
        End If

        ' Each New DataTable is replaced on the next line by the DataSet's own table, so every row
        ' added below lands in das itself.
        dtScheduleCYLA = New DataTable
        dtScheduleCYLA = das.Tables("ScheduleCYLA")

        dtIncCYLA = New DataTable
        dtIncCYLA = das.Tables("IncCYLA")

        dtHP = New DataTable
        dtHP = das.Tables("HP")

        dtBusProfInclSpecProf = New DataTable
        dtBusProfInclSpecProf = das.Tables("BusProfInclSpecProf")
        dtBusProfExclSpecProf = New DataTable
        dtBusProfExclSpecProf = das.Tables("BusProfExclSpecProf")

        dtSpeculationIncome = New DataTable
        dtSpeculationIncome = das.Tables("SpeculationIncome")
        dtSpecifiedBusIncome = New DataTable
        dtSpecifiedBusIncome = das.Tables("SpecifiedBusIncome")

        dtSTCG = New DataTable
        dtSTCG = das.Tables("STCG")
        dtLTCG = New DataTable
        dtLTCG = das.Tables("LTCG")

        dtOthSrcInclRaceHorse = New DataTable
        dtOthSrcInclRaceHorse = das.Tables("OthSrcInclRaceHorse")
        dtOthSrcExclRaceHorseLottery = New DataTable
        dtOthSrcExclRaceHorseLottery = das.Tables("OthSrcExclRaceHorseLottery")
        dtProfitFrmRaceHorse = New DataTable
        dtProfitFrmRaceHorse = das.Tables("ProfitFrmRaceHorse")

        dtTotalCurYr = New DataTable
        dtTotalCurYr = das.Tables("TotalCurYr")
        dtTotalLossSetOff = New DataTable
        dtTotalLossSetOff = das.Tables("TotalLossSetOff")
        dtLossRemAftSetOff = New DataTable
        dtLossRemAftSetOff = das.Tables("LossRemAftSetOff")

        ' Val("28") yields the Double 28; every child row below repeats this value in
        ' ScheduleCYLA_Id to tie itself to this parent.
        drScheduleCYLA = dtScheduleCYLA.NewRow
        drScheduleCYLA.Item("ScheduleCYLA_Id") = Val("28")
        drScheduleCYLA.Item("ZALVERIX7_Id") = Val("1")
        dtScheduleCYLA.Rows.Add(drScheduleCYLA)

        ' A client-side cursor opened as static makes RecordCount return the real row count, which
        ' the check below depends on.
        rsConst = New ADODB.Recordset
        rsConst.CursorLocation = CursorLocationEnum.adUseClient
        cmdConst = New ADODB.Command
        cmdConst.ActiveConnection = con
        cmdConst.CommandText = "select * from ret_curloss where code = ?"
        ' Glcode is trimmed and passed as a parameter rather than joined into the SQL text. A
        ' blank code simply matches whatever rows have that value.
        cmdConst.Parameters.Append(cmdConst.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        ' Open sits outside the Try, so if it fails, Finally never runs and no Close is attempted
        ' on a recordset that never opened.
        rsConst.Open(cmdConst, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Try
        ' With no matching record, nothing below runs and only the ScheduleCYLA row exists. With
        ' several records, only the first one is read.
        If rsConst.RecordCount > 0 Then
            rsConst.MoveFirst()

            ' Order here is parent first, then its IncCYLA child with the same ID value. Later
            ' sections follow the same pattern.
            drHP = dtHP.NewRow
            drHP.Item("HP_Id") = Val("282")
            drHP.Item("ScheduleCYLA_Id") = Val("28")

            dtHP.Rows.Add(drHP)
            '---------------------------------------------

            drIncCYLA = dtIncCYLA.NewRow
            ' Val turns the field into a Double and stops at the first non-numeric character, so
            ' "12abc" becomes 12 and text such as "abc" becomes 0. This row leaves
            ' HPlossCurYrSetoff unset.
            drIncCYLA.Item("IncOfCurYrUnderThatHead") = Val(rsConst.Fields("Fig_1_1").Value)
            drIncCYLA.Item("BusLossSetoff") = Val(rsConst.Fields("Fig_1_3").Value)
            drIncCYLA.Item("OthSrcLossNoRaceHorseSetoff") = Val(rsConst.Fields("Fig_1_4").Value)
            drIncCYLA.Item("IncOfCurYrAfterSetOff") = Val(rsConst.Fields("Fig_1_5").Value)
            drIncCYLA.Item("HP_Id") = Val("282")
            dtIncCYLA.Rows.Add(drIncCYLA)


            ' These three parent rows are added up front. The IncCYLA rows for speculation and
            ' specified business come first, and the BusProfExclSpecProf child comes after them.
            dtBpesp = dtBusProfExclSpecProf.NewRow
            dtBpesp.Item("BusProfExclSpecProf_ID") = Val("283")
            dtBpesp.Item("ScheduleCYLA_Id") = Val("28")
            dtBusProfExclSpecProf.Rows.Add(dtBpesp)

            drSpeculationIncome = dtSpeculationIncome.NewRow
            drSpeculationIncome.Item("SpeculationIncome_ID") = Val("293")
            drSpeculationIncome.Item("ScheduleCYLA_Id") = Val("28")
            dtSpeculationIncome.Rows.Add(drSpeculationIncome)

            drSpecifiedBusIncome = dtSpecifiedBusIncome.NewRow
            drSpecifiedBusIncome.Item("SpecifiedBusIncome_ID") = Val("294")
            drSpecifiedBusIncome.Item("ScheduleCYLA_Id") = Val("28")
            dtSpecifiedBusIncome.Rows.Add(drSpecifiedBusIncome)

            ' The Fig_sp_1 through Fig_sp_5 fields fill the five amount columns in order. The
            ' Fig_sp35_* and Fig_2_* rows below use the same column layout.
            drIncCYLA = dtIncCYLA.NewRow
            drIncCYLA.Item("IncOfCurYrUnderThatHead") = Val(rsConst.Fields("Fig_sp_1").Value)
            drIncCYLA.Item("HPlossCurYrSetoff") = Val(rsConst.Fields("Fig_sp_2").Value)
            drIncCYLA.Item("BusLossSetoff") = Val(rsConst.Fields("Fig_sp_3").Value)
            drIncCYLA.Item("OthSrcLossNoRaceHorseSetoff") = Val(rsConst.Fields("Fig_sp_4").Value)
            drIncCYLA.Item("IncOfCurYrAfterSetOff") = Val(rsConst.Fields("Fig_sp_5").Value)
            drIncCYLA.Item("SpeculationIncome_ID") = Val("293")
            dtIncCYLA.Rows.Add(drIncCYLA)

            drIncCYLA = dtIncCYLA.NewRow
            drIncCYLA.Item("IncOfCurYrUnderThatHead") = Val(rsConst.Fields("Fig_sp35_1").Value)
            drIncCYLA.Item("HPlossCurYrSetoff") = Val(rsConst.Fields("Fig_sp35_2").Value)
            drIncCYLA.Item("BusLossSetoff") = Val(rsConst.Fields("Fig_sp35_3").Value)
            drIncCYLA.Item("OthSrcLossNoRaceHorseSetoff") = Val(rsConst.Fields("Fig_sp35_4").Value)
            drIncCYLA.Item("IncOfCurYrAfterSetOff") = Val(rsConst.Fields("Fig_sp35_5").Value)
            drIncCYLA.Item("SpecifiedBusIncome_ID") = Val("294")
            dtIncCYLA.Rows.Add(drIncCYLA)

            ' This row's BusProfExclSpecProf_ID equals 283, matching the parent added earlier.
            drIncCYLA = dtIncCYLA.NewRow
            drIncCYLA.Item("IncOfCurYrUnderThatHead") = Val(rsConst.Fields("Fig_2_1").Value)
            drIncCYLA.Item("HPlossCurYrSetoff") = Val(rsConst.Fields("Fig_2_2").Value)
            drIncCYLA.Item("BusLossSetoff") = Val(rsConst.Fields("Fig_2_3").Value)
            drIncCYLA.Item("OthSrcLossNoRaceHorseSetoff") = Val(rsConst.Fields("Fig_2_4").Value)
            drIncCYLA.Item("IncOfCurYrAfterSetOff") = Val(rsConst.Fields("Fig_2_5").Value)
            drIncCYLA.Item("BusProfExclSpecProf_ID") = Val("283")
            dtIncCYLA.Rows.Add(drIncCYLA)
            '---------------------------------------------

            drSTCG = dtSTCG.NewRow
            ' The STCG parent takes ID 283, and its child row below links through STCG_Id with
            ' that same value.
            drSTCG.Item("STCG_Id") = Val("283")
            drSTCG.Item("ScheduleCYLA_Id") = Val("28")
            dtSTCG.Rows.Add(drSTCG)

            drIncCYLA = dtIncCYLA.NewRow
            drIncCYLA.Item("IncOfCurYrUnderThatHead") = Val(rsConst.Fields("Fig_3_1").Value)
            drIncCYLA.Item("HPlossCurYrSetoff") = Val(rsConst.Fields("Fig_3_2").Value)
            drIncCYLA.Item("BusLossSetoff") = Val(rsConst.Fields("Fig_3_3").Value)
            drIncCYLA.Item("OthSrcLossNoRaceHorseSetoff") = Val(rsConst.Fields("Fig_3_4").Value)
            drIncCYLA.Item("IncOfCurYrAfterSetOff") = Val(rsConst.Fields("Fig_3_5").Value)
            drIncCYLA.Item("STCG_Id") = Val("283")
            dtIncCYLA.Rows.Add(drIncCYLA)
            '---------------------------------------------

            drLTCG = dtLTCG.NewRow
            ' The LTCG parent and its child share ID 285. The child reads the Fig_4_* fields in
            ' the same five-column layout.
            drLTCG.Item("LTCG_Id") = Val("285")
            drLTCG.Item("ScheduleCYLA_Id") = Val("28")
            dtLTCG.Rows.Add(drLTCG)

            drIncCYLA = dtIncCYLA.NewRow
            drIncCYLA.Item("IncOfCurYrUnderThatHead") = Val(rsConst.Fields("Fig_4_1").Value)
            drIncCYLA.Item("HPlossCurYrSetoff") = Val(rsConst.Fields("Fig_4_2").Value)
            drIncCYLA.Item("BusLossSetoff") = Val(rsConst.Fields("Fig_4_3").Value)
            drIncCYLA.Item("OthSrcLossNoRaceHorseSetoff") = Val(rsConst.Fields("Fig_4_4").Value)
            drIncCYLA.Item("IncOfCurYrAfterSetOff") = Val(rsConst.Fields("Fig_4_5").Value)
            drIncCYLA.Item("LTCG_Id") = Val("285")
            dtIncCYLA.Rows.Add(drIncCYLA)
            '---------------------------------------------

            drOthSrcExclRaceHorseLottery = dtOthSrcExclRaceHorseLottery.NewRow
            drOthSrcExclRaceHorseLottery.Item("OthSrcExclRaceHorseLottery_Id") = Val("286")
            drOthSrcExclRaceHorseLottery.Item("ScheduleCYLA_Id") = Val("28")
            dtOthSrcExclRaceHorseLottery.Rows.Add(drOthSrcExclRaceHorseLottery)

            drIncCYLA = dtIncCYLA.NewRow
            ' This head fills only three amount columns from Fig_5_1, Fig_5_2 and Fig_5_5.
            ' BusLossSetoff and OthSrcLossNoRaceHorseSetoff keep the column defaults.
            drIncCYLA.Item("IncOfCurYrUnderThatHead") = Val(rsConst.Fields("Fig_5_1").Value)
            drIncCYLA.Item("HPlossCurYrSetoff") = Val(rsConst.Fields("Fig_5_2").Value)
            drIncCYLA.Item("IncOfCurYrAfterSetOff") = Val(rsConst.Fields("Fig_5_5").Value)
            drIncCYLA.Item("OthSrcExclRaceHorseLottery_Id") = Val("286")
            dtIncCYLA.Rows.Add(drIncCYLA)

            '---------------------------------------------

            drProfitFrmRaceHorse = dtProfitFrmRaceHorse.NewRow
            drProfitFrmRaceHorse.Item("ProfitFrmRaceHorse_Id") = Val("287")
            drProfitFrmRaceHorse.Item("ScheduleCYLA_Id") = Val("28")
            dtProfitFrmRaceHorse.Rows.Add(drProfitFrmRaceHorse)

            drIncCYLA = dtIncCYLA.NewRow
            ' This row reads nothing from the record; its three amounts are written as fixed
            ' zeros.
            drIncCYLA.Item("IncOfCurYrUnderThatHead") = 0
            drIncCYLA.Item("HPlossCurYrSetoff") = 0
            drIncCYLA.Item("IncOfCurYrAfterSetOff") = 0
            drIncCYLA.Item("ProfitFrmRaceHorse_Id") = Val("287")
            dtIncCYLA.Rows.Add(drIncCYLA)
            '---------------------------------------------

            drTotalCurYr = dtTotalCurYr.NewRow
            ' Each total is assigned only when nonzero. A zero figure leaves the column at its
            ' default instead of storing 0, so a reader of TotalCurYr cannot assume 0 is present.
            If (Val(rsConst.Fields("Fig_8700").Value) <> 0) Then
                drTotalCurYr.Item("TotHPlossCurYr") = Val(rsConst.Fields("Fig_8700").Value)
            End If
            If Val(rsConst.Fields("Fig_8705").Value) <> 0 Then
                drTotalCurYr.Item("TotBusLoss") = Val(rsConst.Fields("Fig_8705").Value)
            End If
            If Val(rsConst.Fields("Fig_8710").Value) <> 0 Then
                drTotalCurYr.Item("TotOthSrcLossNoRaceHorse") = Val(rsConst.Fields("Fig_8710").Value)
            End If
            drTotalCurYr.Item("ScheduleCYLA_Id") = Val("28")
            dtTotalCurYr.Rows.Add(drTotalCurYr)

            drTotalLossSetOff = dtTotalLossSetOff.NewRow
            ' Unlike the totals above, these three set-off totals are written even when they are
            ' zero.
            drTotalLossSetOff.Item("TotHPlossCurYrSetoff") = Val(rsConst.Fields("Fig_totalloss_2").Value)
            drTotalLossSetOff.Item("TotBusLossSetoff") = Val(rsConst.Fields("Fig_totalloss_3").Value)
            drTotalLossSetOff.Item("TotOthSrcLossNoRaceHorseSetoff") = Val(rsConst.Fields("Fig_totalloss_4").Value)
            drTotalLossSetOff.Item("ScheduleCYLA_Id") = Val("28")
            dtTotalLossSetOff.Rows.Add(drTotalLossSetOff)
            '---------------------------------------------

            drLossRemAftSetOff = dtLossRemAftSetOff.NewRow
            ' Only the house-property and other-source balances come from the record. Any other
            ' balance columns on this row keep their defaults.
            drLossRemAftSetOff.Item("BalHPlossCurYrAftSetoff") = Val(rsConst.Fields("Fig_loss_2").Value)
            drLossRemAftSetOff.Item("BalOthSrcLossNoRaceHorseAftSetoff") = Val(rsConst.Fields("Fig_loss_4").Value)
            drLossRemAftSetOff.Item("ScheduleCYLA_Id") = Val("28")

            dtLossRemAftSetOff.Rows.Add(drLossRemAftSetOff)
            '--------------------------------------------
        End If
        Finally
        ' Runs whether the row-building above succeeds or throws, so the recordset is closed once
        ' Open has succeeded.
        rsConst.Close()
        rsConst = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Maps a section code and rate to a short code string. Any combination not listed below
    ''' returns "1A". For example, "112" with rate 10 gives "22", while "112" with rate 15 falls
    ''' through to "1A". Rates are compared as exact Double equality, so 20.0001 does not match 20.
    ''' </summary>
    Private Function ChkSecCode(ByVal TempSec As String, ByVal TempRate As Double) As String
        Dim s As String

        s = "1A"

        ' Returns the same value as the default, so "111A" maps to "1A" at any rate.
        If TempSec = "111A" Then
            s = "1A"
        ElseIf (TempSec = "112" And TempRate = 20) Then
            s = "21"
        ElseIf (TempSec = "112" And TempRate = 10) Then
            s = "22"
        ElseIf (TempSec = "115BB" And TempRate = 30) Then 'winning lotery
            s = "5BB"
        ElseIf (TempSec = "5BBD" And TempRate = 15) Then
            s = "5BBD"
        ElseIf (TempSec = "DTAA" Or TempSec = "4A1" Or TempSec = "5A1b2" Or TempSec = "7A" Or TempSec = "5A1b1") Then
            s = TempSec
        End If

        ' Always returns a non-empty string, because s starts as "1A" before any test.
        Return s
    End Function

End Class
