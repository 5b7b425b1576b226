' Builds the current-year loss set-off schedule inside a caller's DataSet from one database
' record. ScheduleCYLA_Details reads the ret_curloss row whose code matches Glcode. It adds a
' parent ScheduleCYLA row with id 28, then a header row for each income head, each pointing back
' to id 28. Next to each header it adds an IncCYLA figure row linked through that head's id,
' followed by total and remaining-loss rows. ChkSecCode is a separate lookup that turns a section
' code and rate into a short code. The schedule method relies on Option Strict Off so that Double
' results of Val can be stored in typed DataTable columns without explicit casts.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class clsMain

    ''' <summary>
    ''' Fills the DataSet passed in; nothing is returned. Con, Glcode and GlYear must already be set
    ''' before the call, and the named tables must already exist in das, since each lookup below
    ''' reads them by name.
    ''' </summary>
    Public Sub ScheduleCYLA_Details(ByRef das As DataSet)
        ' Uses the first four characters of GlYear as a year. For example, "2019-20" gives 2019,
        ' so the column is added, while "2017-18" gives 2017, so it is not. A value that does not
        ' start with digits gives 0 from Val and skips the add.
        If (Val(Mid(GlYear, 1, 4)) >= 2018) Then
            ' DataColumnCollection.Add throws if a column with this name already exists. For years
            ' from 2018 on, this method can therefore run only once on a given DataSet. The rows
            ' below write HPlossCurYrSetoff whatever the year, so for earlier years IncCYLA must
            ' already contain that column.
            das.Tables("IncCYLA").Columns.Add("HPlossCurYrSetoff", System.Type.GetType("System.UInt64"))
        End If

        ' After the assignment on the next line, this variable refers to the table held by das,
        ' not to the new one. Rows added through it therefore land in the caller's DataSet, and
        ' the same holds for every table variable that follows.
        Dim dtt_Node As New DataTable
        dtt_Node = das.Tables("ScheduleCYLA")
        Dim dttr_Node As DataRow

        Dim dttIncOfCurYrAfterSetOffCY_Node As New DataTable
        dttIncOfCurYrAfterSetOffCY_Node = das.Tables("IncCYLA")
        Dim dttrIncOfCurYrAfterSetOffCY_Node As DataRow

        Dim dttHP_Node As New DataTable
        dttHP_Node = das.Tables("HP")
        Dim dttrHP_Node As DataRow

        Dim dttBusProfInclSpecProf_Node As New DataTable
        dttBusProfInclSpecProf_Node = das.Tables("BusProfInclSpecProf")
        Dim dttrBusProfInclSpecProf_Node As DataRow

        Dim dttBusProfExclSpecProf_Node As New DataTable
        dttBusProfExclSpecProf_Node = das.Tables("BusProfExclSpecProf")
        Dim dttrBusProfExclSpecProf_Node As DataRow

        Dim dttSpeculationIncome_Node As New DataTable
        dttSpeculationIncome_Node = das.Tables("SpeculationIncome")
        Dim dttrSpeculationIncome_Node As DataRow

        Dim dttSpecifiedBusIncome_Node As New DataTable
        dttSpecifiedBusIncome_Node = das.Tables("SpecifiedBusIncome")
        Dim dttrSpecifiedBusIncome_Node As DataRow

        Dim dttSTCG_Node As New DataTable
        dttSTCG_Node = das.Tables("STCG")
        Dim dttrSTCG_Node As DataRow

        Dim dttLTCG_Node As New DataTable
        dttLTCG_Node = das.Tables("LTCG")
        Dim dttrLTCG_Node As DataRow

        Dim dttOthSrcInclRaceHorse_Node As New DataTable
        dttOthSrcInclRaceHorse_Node = das.Tables("OthSrcInclRaceHorse")
        Dim dttrOthSrcInclRaceHorse_Node As DataRow

        Dim dttOthSrcExclRaceHorseLottery_Node As New DataTable
        dttOthSrcExclRaceHorseLottery_Node = das.Tables("OthSrcExclRaceHorseLottery")
        Dim dttrOthSrcExclRaceHorseLottery_Node As DataRow

        Dim dttProfitFrmRaceHorse_Node As New DataTable
        dttProfitFrmRaceHorse_Node = das.Tables("ProfitFrmRaceHorse")
        Dim dttrProfitFrmRaceHorse_Node As DataRow

        Dim dttTotalCurYr_Node As New DataTable
        dttTotalCurYr_Node = das.Tables("TotalCurYr")
        Dim dttrTotalCurYr_Node As DataRow

        Dim dttTotalLossSetOff_Node As New DataTable
        dttTotalLossSetOff_Node = das.Tables("TotalLossSetOff")
        Dim dttrTotalLossSetOff_Node As DataRow

        Dim dttLossRemAftSetOff_Node As New DataTable
        dttLossRemAftSetOff_Node = das.Tables("LossRemAftSetOff")
        Dim dttrLossRemAftSetOff_Node As DataRow

        ' The parent row is added before the query runs, so it exists even when no record matches
        ' Glcode. Every child row below uses this id, 28, as its link.
        dttr_Node = dtt_Node.NewRow
        dttr_Node("ScheduleCYLA_Id") = Val("28")
        dttr_Node("ZALVERIX7_Id") = Val("1")
        dtt_Node.Rows.Add(dttr_Node)

        Dim rs As Recordset
        rs = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim cmd As New Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_curloss where code = ?"
        ' The parameter size is the trimmed length plus one. For example, a trimmed code "ABC"
        ' gives size 4.
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Len(Trim(Glcode)) + 1, Trim(Glcode)))
        ' A client-side static cursor is opened so that RecordCount holds the real row count used
        ' in the test below.
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' The Try block starts after Open, so the Finally runs whether or not the mapping below
        ' throws, for example on a missing field name. A failure in Open itself is not covered.
        Try
        ' Only the first matching record is read. With no match, the schedule holds just the
        ' parent row.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            dttrHP_Node = dttHP_Node.NewRow
            dttrHP_Node("HP_Id") = Val("282")
            dttrHP_Node("ScheduleCYLA_Id") = Val("28")
            dttHP_Node.Rows.Add(dttrHP_Node)

            ' The house-property figure row reads Fig_1_1 and Fig_1_3 to Fig_1_5 but sets no
            ' HPlossCurYrSetoff. It links to its header only through HP_Id 282.
            dttrIncOfCurYrAfterSetOffCY_Node = dttIncOfCurYrAfterSetOffCY_Node.NewRow
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_1_1").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("BusLossSetoff") = Val(rs.Fields("Fig_1_3").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_1_4").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_1_5").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("HP_Id") = Val("282")
            dttIncOfCurYrAfterSetOffCY_Node.Rows.Add(dttrIncOfCurYrAfterSetOffCY_Node)

            dttrBusProfExclSpecProf_Node = dttBusProfExclSpecProf_Node.NewRow
            dttrBusProfExclSpecProf_Node("BusProfExclSpecProf_ID") = Val("283")
            dttrBusProfExclSpecProf_Node("ScheduleCYLA_Id") = Val("28")
            dttBusProfExclSpecProf_Node.Rows.Add(dttrBusProfExclSpecProf_Node)

            dttrSpeculationIncome_Node = dttSpeculationIncome_Node.NewRow
            dttrSpeculationIncome_Node("SpeculationIncome_ID") = Val("293")
            dttrSpeculationIncome_Node("ScheduleCYLA_Id") = Val("28")
            dttSpeculationIncome_Node.Rows.Add(dttrSpeculationIncome_Node)

            dttrSpecifiedBusIncome_Node = dttSpecifiedBusIncome_Node.NewRow
            dttrSpecifiedBusIncome_Node("SpecifiedBusIncome_ID") = Val("294")
            dttrSpecifiedBusIncome_Node("ScheduleCYLA_Id") = Val("28")
            dttSpecifiedBusIncome_Node.Rows.Add(dttrSpecifiedBusIncome_Node)

            ' Each IncCYLA row fills exactly one of the head id columns, and that column alone
            ' decides which header row it belongs to. The set-off figures for each head come from
            ' field groups named after that head (Fig_sp_, Fig_sp35_, Fig_2_, Fig_3_, Fig_4_,
            ' Fig_5_), in columns _1 to _5.
            dttrIncOfCurYrAfterSetOffCY_Node = dttIncOfCurYrAfterSetOffCY_Node.NewRow
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_sp_1").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("HPlossCurYrSetoff") = Val(rs.Fields("Fig_sp_2").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("BusLossSetoff") = Val(rs.Fields("Fig_sp_3").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_sp_4").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_sp_5").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("SpeculationIncome_ID") = Val("293")
            dttIncOfCurYrAfterSetOffCY_Node.Rows.Add(dttrIncOfCurYrAfterSetOffCY_Node)

            dttrIncOfCurYrAfterSetOffCY_Node = dttIncOfCurYrAfterSetOffCY_Node.NewRow
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_sp35_1").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("HPlossCurYrSetoff") = Val(rs.Fields("Fig_sp35_2").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("BusLossSetoff") = Val(rs.Fields("Fig_sp35_3").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_sp35_4").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_sp35_5").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("SpecifiedBusIncome_ID") = Val("294")
            dttIncOfCurYrAfterSetOffCY_Node.Rows.Add(dttrIncOfCurYrAfterSetOffCY_Node)

            dttrIncOfCurYrAfterSetOffCY_Node = dttIncOfCurYrAfterSetOffCY_Node.NewRow
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_2_1").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("HPlossCurYrSetoff") = Val(rs.Fields("Fig_2_2").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("BusLossSetoff") = Val(rs.Fields("Fig_2_3").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_2_4").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_2_5").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("BusProfExclSpecProf_ID") = Val("283")
            dttIncOfCurYrAfterSetOffCY_Node.Rows.Add(dttrIncOfCurYrAfterSetOffCY_Node)

            ' The STCG header uses id 283, and the STCG figure row below links through STCG_Id
            ' with that same value.
            dttrSTCG_Node = dttSTCG_Node.NewRow
            dttrSTCG_Node("STCG_Id") = Val("283")
            dttrSTCG_Node("ScheduleCYLA_Id") = Val("28")
            dttSTCG_Node.Rows.Add(dttrSTCG_Node)

            dttrIncOfCurYrAfterSetOffCY_Node = dttIncOfCurYrAfterSetOffCY_Node.NewRow
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_3_1").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("HPlossCurYrSetoff") = Val(rs.Fields("Fig_3_2").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("BusLossSetoff") = Val(rs.Fields("Fig_3_3").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_3_4").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_3_5").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("STCG_Id") = Val("283")
            dttIncOfCurYrAfterSetOffCY_Node.Rows.Add(dttrIncOfCurYrAfterSetOffCY_Node)

            dttrLTCG_Node = dttLTCG_Node.NewRow
            dttrLTCG_Node("LTCG_Id") = Val("285")
            dttrLTCG_Node("ScheduleCYLA_Id") = Val("28")
            dttLTCG_Node.Rows.Add(dttrLTCG_Node)

            dttrIncOfCurYrAfterSetOffCY_Node = dttIncOfCurYrAfterSetOffCY_Node.NewRow
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_4_1").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("HPlossCurYrSetoff") = Val(rs.Fields("Fig_4_2").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("BusLossSetoff") = Val(rs.Fields("Fig_4_3").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_4_4").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_4_5").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("LTCG_Id") = Val("285")
            dttIncOfCurYrAfterSetOffCY_Node.Rows.Add(dttrIncOfCurYrAfterSetOffCY_Node)

            ' The other-sources head reads only columns _1, _2 and _5 of its group. Its
            ' BusLossSetoff and OthSrcLossNoRaceHorseSetoff stay unset.
            dttrOthSrcExclRaceHorseLottery_Node = dttOthSrcExclRaceHorseLottery_Node.NewRow
            dttrOthSrcExclRaceHorseLottery_Node("OthSrcExclRaceHorseLottery_Id") = Val("286")
            dttrOthSrcExclRaceHorseLottery_Node("ScheduleCYLA_Id") = Val("28")
            dttOthSrcExclRaceHorseLottery_Node.Rows.Add(dttrOthSrcExclRaceHorseLottery_Node)

            dttrIncOfCurYrAfterSetOffCY_Node = dttIncOfCurYrAfterSetOffCY_Node.NewRow
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_5_1").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("HPlossCurYrSetoff") = Val(rs.Fields("Fig_5_2").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_5_5").Value)
            dttrIncOfCurYrAfterSetOffCY_Node("OthSrcExclRaceHorseLottery_Id") = Val("286")
            dttIncOfCurYrAfterSetOffCY_Node.Rows.Add(dttrIncOfCurYrAfterSetOffCY_Node)

            dttrProfitFrmRaceHorse_Node = dttProfitFrmRaceHorse_Node.NewRow
            dttrProfitFrmRaceHorse_Node("ProfitFrmRaceHorse_Id") = Val("287")
            dttrProfitFrmRaceHorse_Node("ScheduleCYLA_Id") = Val("28")
            dttProfitFrmRaceHorse_Node.Rows.Add(dttrProfitFrmRaceHorse_Node)

            ' The race-horse row is filled with fixed zeros rather than record values.
            dttrIncOfCurYrAfterSetOffCY_Node = dttIncOfCurYrAfterSetOffCY_Node.NewRow
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrUnderThatHead") = 0
            dttrIncOfCurYrAfterSetOffCY_Node("HPlossCurYrSetoff") = 0
            dttrIncOfCurYrAfterSetOffCY_Node("IncOfCurYrAfterSetOff") = 0
            dttrIncOfCurYrAfterSetOffCY_Node("ProfitFrmRaceHorse_Id") = Val("287")
            dttIncOfCurYrAfterSetOffCY_Node.Rows.Add(dttrIncOfCurYrAfterSetOffCY_Node)

            ' A total is written only when its figure is non-zero. For example, if Fig_8700 is
            ' "0", TotHPlossCurYr is left at the column's default.
            dttrTotalCurYr_Node = dttTotalCurYr_Node.NewRow
            If Val(rs.Fields("Fig_8700").Value) <> 0 Then dttrTotalCurYr_Node("TotHPlossCurYr") = Val(rs.Fields("Fig_8700").Value)
            If Val(rs.Fields("Fig_8705").Value) <> 0 Then dttrTotalCurYr_Node("TotBusLoss") = Val(rs.Fields("Fig_8705").Value)
            If Val(rs.Fields("Fig_8710").Value) <> 0 Then dttrTotalCurYr_Node("TotOthSrcLossNoRaceHorse") = Val(rs.Fields("Fig_8710").Value)
            dttrTotalCurYr_Node("ScheduleCYLA_Id") = Val("28")
            dttTotalCurYr_Node.Rows.Add(dttrTotalCurYr_Node)

            ' Unlike the totals above, the set-off totals are written even when they are zero.
            dttrTotalLossSetOff_Node = dttTotalLossSetOff_Node.NewRow
            dttrTotalLossSetOff_Node("TotHPlossCurYrSetoff") = Val(rs.Fields("Fig_totalloss_2").Value)
            dttrTotalLossSetOff_Node("TotBusLossSetoff") = Val(rs.Fields("Fig_totalloss_3").Value)
            dttrTotalLossSetOff_Node("TotOthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_totalloss_4").Value)
            dttrTotalLossSetOff_Node("ScheduleCYLA_Id") = Val("28")
            dttTotalLossSetOff_Node.Rows.Add(dttrTotalLossSetOff_Node)

            ' Only the house-property and other-sources balances are carried over; no
            ' business-loss balance is written.
            dttrLossRemAftSetOff_Node = dttLossRemAftSetOff_Node.NewRow
            dttrLossRemAftSetOff_Node("BalHPlossCurYrAftSetoff") = Val(rs.Fields("Fig_loss_2").Value)
            dttrLossRemAftSetOff_Node("BalOthSrcLossNoRaceHorseAftSetoff") = Val(rs.Fields("Fig_loss_4").Value)
            dttrLossRemAftSetOff_Node("ScheduleCYLA_Id") = Val("28")
            dttLossRemAftSetOff_Node.Rows.Add(dttrLossRemAftSetOff_Node)

        End If
        Finally
        ' The recordset is closed in the Finally block, so it is released both after normal
        ' mapping and after an exception.
        rs.Close()
        rs = Nothing
        End Try
        Exit Sub

    End Sub
    ''' <summary>
    ''' Returns "1A" unless a rule below matches, and the first matching rule wins. Rates are
    ''' compared by exact Double equality. For example, ("112", 20) gives "21", ("112", 10) gives
    ''' "22", ("112", 15) falls through to "1A", and ("115BB", 20) also gives "1A".
    ''' </summary>
    Private Function ChkSecCode(ByVal TempSec As String, ByVal TempRate As Double) As String
        ChkSecCode = "1A"
        If TempSec = "111A" Then
            ChkSecCode = "1A"
            Exit Function
        End If
        If TempSec = "112" And TempRate = 20 Then
            ChkSecCode = "21"
            Exit Function
        End If
        If TempSec = "112" And TempRate = 10 Then
            ChkSecCode = "22"
            Exit Function
        End If
        If TempSec = "115BB" And TempRate = 30 Then
            ChkSecCode = "5BB"
            Exit Function
        End If
        If TempSec = "5BBD" And TempRate = 15 Then
            ChkSecCode = "5BBD"
            Exit Function
        End If
        ' These codes are returned unchanged whatever the rate, so ("7A", 0) gives "7A". Any other
        ' code keeps the default "1A".
        If TempSec = "DTAA" Or TempSec = "4A1" Or TempSec = "5A1b2" Or TempSec = "7A" Or TempSec = "5A1b1" Then
            ChkSecCode = TempSec
        Else
        End If
    End Function

End Class
