' Copies one client's current-year loss set-off figures into the ScheduleCYLA family of tables in
' a caller-supplied DataSet. The client is picked by the class-level Glcode. Figures come from the
' ret_curloss table and, for years from 2014, from CYLA_1 rows of the efile table.
' ScheduleCYLA_Details adds one root ScheduleCYLA row. For each income head it then adds a head
' row and an IncCYLA row that carries the same Id, which links the two, and it ends with the
' totals and remaining-loss rows. Which head tables get rows depends on the first four characters
' of GlYear, compared against 2012 and 2014, and the method needs con, Glcode and GlYear set
' before it is called.
Option Strict Off
Option Explicit On

Partial Public Class clsMain
    ''' <summary>
    ''' Every table named below must already exist in das with the columns written here. A missing
    ''' name gives Nothing, and the first NewRow call on it then throws.
    ''' </summary>
    Public Sub ScheduleCYLA_Details(ByRef das As DataSet)
        Dim DTScheduleCYLA As New DataTable
        ' Rows go into the DataSet's own table object, so the caller sees them through das once
        ' the method returns.
        DTScheduleCYLA = das.Tables("ScheduleCYLA")
        Dim DTIncCYLA, DTHP, DTBusProfInclSpecProf, DTBusProfExclSpecProf, DTSalary As New DataTable
        Dim DTSTCG, DTLTCG, DTOthSrcInclRaceHorse, DTOthSrcExclRaceHorse, DTOthSrcRaceHorse As New DataTable
        Dim DTTotalCurYr, DTTotalLossSetOff, DTLossRemAftSetOff, DTSTCG15Per, DTSTCG30Per, DTSTCGAppRate, DTLTCG10Per, DTLTCG20Per As New DataTable

        DTSalary = das.Tables("Salary")
        DTIncCYLA = das.Tables("IncCYLA")
        DTHP = das.Tables("HP")
        DTBusProfInclSpecProf = das.Tables("BusProfInclSpecProf")
        DTBusProfExclSpecProf = das.Tables("BusProfExclSpecProf")
        DTSTCG = das.Tables("STCG")
        DTLTCG = das.Tables("LTCG")
        DTOthSrcInclRaceHorse = das.Tables("OthSrcInclRaceHorse")
        DTOthSrcExclRaceHorse = das.Tables("OthSrcExclRaceHorse")
        DTOthSrcRaceHorse = das.Tables("OthSrcRaceHorse")
        DTTotalCurYr = das.Tables("TotalCurYr")
        DTTotalLossSetOff = das.Tables("TotalLossSetOff")
        DTLossRemAftSetOff = das.Tables("LossRemAftSetOff")
        DTSTCG15Per = das.Tables("STCG15Per")
        DTSTCG30Per = das.Tables("STCG30Per")
        DTSTCGAppRate = das.Tables("STCGAppRate")
        DTLTCG10Per = das.Tables("LTCG10Per")
        DTLTCG20Per = das.Tables("LTCG20Per")

        Dim drScheduleCYLA, drSal, drIncCYLA, drHP, drBusProfInclSpecProf, drBusProfExclSpecProf As DataRow
        Dim drSTCG, drLTCG, drOthSrcInclRaceHorse, drOthSrcExclRaceHorse, drOthSrcRaceHorse, drTotalCurYr As DataRow
        Dim drTotalLossSetOff, drLossRemAftSetOff, drSTCG15Per, drSTCG30Per, drSTCGAppRate, drLTCG10Per, drLTCG20Per As DataRow

        '-------------------------------INITIAL DATA-------------------------------------------------------
        drScheduleCYLA = DTScheduleCYLA.NewRow
        ' 28 is the root Id. Every head and total row below stores ScheduleCYLA_Id = 28, which
        ' ties it back to this row. Val returns a Double that is converted to the column type on
        ' assignment.
        drScheduleCYLA("ScheduleCYLA_Id") = Val("28")
        drScheduleCYLA("ZALVERIX2_Id") = Val("1")
        ' The root row is added before any query runs, so it is present even when the client has
        ' no loss data.
        DTScheduleCYLA.Rows.Add(drScheduleCYLA)

        Dim rsselect As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count instead of -1, which
        ' the test further down depends on.
        rsselect.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim RsLoss As New ADODB.Recordset
        RsLoss.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Apostrophes in the code are doubled so that the whole value stays one SQL string
        ' literal. Trim drops surrounding spaces before the match.
        RsLoss.Open("select * from ret_curloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Try
        ' With no matching row, the root row is the only thing added, and the Finally block still
        ' closes both recordsets.
        If RsLoss.RecordCount > 0 Then
            ' Only the first matching record is read. Any further rows with the same code are
            ' ignored.
            RsLoss.MoveFirst()
            '--------------------------------------IncomeSal---------------------------------------------------------
            drSal = DTSalary.NewRow
            ' Each head row gets a fixed Id, here 281 for salary. The IncCYLA row that follows
            ' stores the same value in its own head column, and that shared value is the only link
            ' between the two rows.
            drSal("Salary_Id") = Val("281")
            drSal("ScheduleCYLA_Id") = Val("28")
            DTSalary.Rows.Add(drSal)

            drIncCYLA = DTIncCYLA.NewRow
            ' Source columns follow the pattern Fig_<head>_<position>. Position 1 is the year's
            ' income, 2 the house-property loss set off, 4 the other-source loss set off and 5 the
            ' income after set-off. Position 3 is never read for any head.
            drIncCYLA("IncOfCurYrUnderThatHead") = Val(RsLoss.Fields("Fig_sal_1").Value)
            drIncCYLA("HPlossCurYrSetoff") = Val(RsLoss.Fields("Fig_sal_2").Value)
            drIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(RsLoss.Fields("Fig_sal_4").Value)
            drIncCYLA("IncOfCurYrAfterSetOff") = Val(RsLoss.Fields("Fig_sal_5").Value)
            drIncCYLA("Salary_Id") = Val("281")
            DTIncCYLA.Rows.Add(drIncCYLA)

            '-----------------------------------------------------------------------------------------------

            drHP = DTHP.NewRow
            drHP("HP_Id") = Val("282")
            drHP("ScheduleCYLA_Id") = Val("28")
            DTHP.Rows.Add(drHP)

            ' No Fig_1_2 is read for this head, so HPlossCurYrSetoff stays unset on this row.
            drIncCYLA = DTIncCYLA.NewRow
            drIncCYLA("IncOfCurYrUnderThatHead") = Val(RsLoss.Fields("Fig_1_1").Value)
            drIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(RsLoss.Fields("Fig_1_4").Value)
            drIncCYLA("IncOfCurYrAfterSetOff") = Val(RsLoss.Fields("Fig_1_5").Value)
            drIncCYLA("HP_Id") = Val("282")
            DTIncCYLA.Rows.Add(drIncCYLA)

            '-----------------------------------------------------------------------------------------------

            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                drBusProfInclSpecProf = DTBusProfInclSpecProf.NewRow
                drBusProfInclSpecProf("BusProfInclSpecProf_Id") = Val("283")
                drBusProfInclSpecProf("ScheduleCYLA_Id") = Val("28")
                DTBusProfInclSpecProf.Rows.Add(drBusProfInclSpecProf)
            ElseIf Val(Mid(GlYear, 1, 4)) < 2014 Then
                drBusProfExclSpecProf = DTBusProfExclSpecProf.NewRow
                drBusProfExclSpecProf("BusProfExclSpecProf_Id") = Val("283")
                drBusProfExclSpecProf("ScheduleCYLA_Id") = Val("28")
                DTBusProfExclSpecProf.Rows.Add(drBusProfExclSpecProf)
            End If

            ' The business row reads only positions 1 and 5. It is added for every year, even when
            ' no business head row exists to link it to.
            drIncCYLA = DTIncCYLA.NewRow
            drIncCYLA("IncOfCurYrUnderThatHead") = Val(RsLoss.Fields("Fig_2_1").Value)
            drIncCYLA("IncOfCurYrAfterSetOff") = Val(RsLoss.Fields("Fig_2_5").Value)
            ' This repeats the year test above so that the Id lands in the column of the head
            ' table that actually received a row.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                drIncCYLA("BusProfInclSpecProf_Id") = Val("283")

            ElseIf Val(Mid(GlYear, 1, 4)) < 2014 Then
                drIncCYLA("BusProfExclSpecProf_ID") = Val("283")

            End If
            DTIncCYLA.Rows.Add(drIncCYLA)
            '-----------------------------------------------------------------------------------------------

            If Val(Mid(GlYear, 1, 4)) < 2014 Then


                drSTCG = DTSTCG.NewRow
                drSTCG("STCG_Id") = Val("283")
                drSTCG("ScheduleCYLA_Id") = Val("28")
                DTSTCG.Rows.Add(drSTCG)
            End If

            drIncCYLA = DTIncCYLA.NewRow
            drIncCYLA("IncOfCurYrUnderThatHead") = Val(RsLoss.Fields("Fig_3_1").Value)
            drIncCYLA("HPlossCurYrSetoff") = Val(RsLoss.Fields("Fig_3_2").Value)
            drIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(RsLoss.Fields("Fig_3_4").Value)
            drIncCYLA("IncOfCurYrAfterSetOff") = Val(RsLoss.Fields("Fig_3_5").Value)
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                drIncCYLA("STCG_Id") = Val("283")
            End If
            DTIncCYLA.Rows.Add(drIncCYLA)
            '-----------------------------------------------------------------------------------------------

            If Val(Mid(GlYear, 1, 4)) < 2014 Then


                drLTCG = DTLTCG.NewRow
                drLTCG("LTCG_Id") = Val("285")
                drLTCG("ScheduleCYLA_Id") = Val("28")
                DTLTCG.Rows.Add(drLTCG)
            End If
            drIncCYLA = DTIncCYLA.NewRow
            drIncCYLA("IncOfCurYrUnderThatHead") = Val(RsLoss.Fields("Fig_4_1").Value)
            drIncCYLA("HPlossCurYrSetoff") = Val(RsLoss.Fields("Fig_4_2").Value)
            drIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(RsLoss.Fields("Fig_4_4").Value)
            drIncCYLA("IncOfCurYrAfterSetOff") = Val(RsLoss.Fields("Fig_4_5").Value)
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                drIncCYLA("LTCG_Id") = Val("285")
            End If
            DTIncCYLA.Rows.Add(drIncCYLA)
            '-----------------------------------------------------------------------------------------------

            If Val(Mid(GlYear, 1, 4)) < 2012 Then


                drOthSrcInclRaceHorse = DTOthSrcInclRaceHorse.NewRow
                drOthSrcInclRaceHorse("OthSrcInclRaceHorse_Id") = Val("286")
                drOthSrcInclRaceHorse("ScheduleCYLA_Id") = Val("28")
                DTOthSrcInclRaceHorse.Rows.Add(drOthSrcInclRaceHorse)
            Else

                drOthSrcExclRaceHorse = DTOthSrcExclRaceHorse.NewRow
                drOthSrcExclRaceHorse("OthSrcExclRaceHorse_Id") = Val("286")
                drOthSrcExclRaceHorse("ScheduleCYLA_Id") = Val("28")
                DTOthSrcExclRaceHorse.Rows.Add(drOthSrcExclRaceHorse)

            End If
            drIncCYLA = DTIncCYLA.NewRow
            drIncCYLA("IncOfCurYrUnderThatHead") = Val(RsLoss.Fields("Fig_5_1").Value)
            drIncCYLA("HPlossCurYrSetoff") = Val(RsLoss.Fields("Fig_5_2").Value)
            drIncCYLA("IncOfCurYrAfterSetOff") = Val(RsLoss.Fields("Fig_5_5").Value)
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                drIncCYLA("OthSrcInclRaceHorse_Id") = Val("286")

            Else

                drIncCYLA("OthSrcExclRaceHorse_Id") = Val("286")

            End If
            DTIncCYLA.Rows.Add(drIncCYLA)
            '-----------------------------------------------------------------------------------------------

            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                drOthSrcRaceHorse = DTOthSrcRaceHorse.NewRow
                drOthSrcRaceHorse("OthSrcRaceHorse_Id") = Val("287")
                drOthSrcRaceHorse("ScheduleCYLA_Id") = Val("28")
                DTOthSrcRaceHorse.Rows.Add(drOthSrcRaceHorse)


                drIncCYLA = DTIncCYLA.NewRow
                drIncCYLA("IncOfCurYrUnderThatHead") = 0
                drIncCYLA("HPlossCurYrSetoff") = 0
                drIncCYLA("IncOfCurYrAfterSetOff") = 0
                drIncCYLA("OthSrcRaceHorse_Id") = Val("287")

                DTIncCYLA.Rows.Add(drIncCYLA)

            End If
            '-----------------------------------------------------------------------------------------------

            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drSTCG15Per = DTSTCG15Per.NewRow
                drSTCG15Per("STCG15Per_Id") = Val("387")
                drSTCG15Per("ScheduleCYLA_Id") = Val("28")
                DTSTCG15Per.Rows.Add(drSTCG15Per)
                ' The same recordset is reused for each lookup. Every Open here is paired with a
                ' Close before the next Open, because ADO refuses to open a recordset that is
                ' already open.
                rsselect.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'A'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                drIncCYLA = DTIncCYLA.NewRow
                ' Only the first matching efile row is used. When none exists, all four figures
                ' are set to 0 so the row is still added complete.
                If Not rsselect.EOF Then
                ' Appending "" turns a Null field into an empty string, which Val reads as 0. The
                ' num3 column is not read.
                drIncCYLA("IncOfCurYrUnderThatHead") = Val(rsselect.Fields("num1").Value & "")
                drIncCYLA("HPlossCurYrSetoff") = Val(rsselect.Fields("num2").Value & "")
                drIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rsselect.Fields("num4").Value & "")
                drIncCYLA("IncOfCurYrAfterSetOff") = Val(rsselect.Fields("num5").Value & "")
                Else
                drIncCYLA("IncOfCurYrUnderThatHead") = 0 : drIncCYLA("HPlossCurYrSetoff") = 0 : drIncCYLA("OthSrcLossNoRaceHorseSetoff") = 0 : drIncCYLA("IncOfCurYrAfterSetOff") = 0
                End If
                drIncCYLA("STCG15Per_Id") = Val("387")
                DTIncCYLA.Rows.Add(drIncCYLA)
                ' The recordset must be closed here so the next lookup can open it again.
                rsselect.Close()

                ' Head 388 always gets an all-zero IncCYLA row and is never backed by an efile
                ' lookup.
                drSTCG30Per = DTSTCG30Per.NewRow
                drSTCG30Per("STCG30Per_Id") = Val("388")
                drSTCG30Per("ScheduleCYLA_Id") = Val("28")
                DTSTCG30Per.Rows.Add(drSTCG30Per)
                drIncCYLA = DTIncCYLA.NewRow
                drIncCYLA("IncOfCurYrUnderThatHead") = 0
                drIncCYLA("HPlossCurYrSetoff") = 0
                drIncCYLA("OthSrcLossNoRaceHorseSetoff") = 0
                drIncCYLA("IncOfCurYrAfterSetOff") = 0
                drIncCYLA("STCG30Per_Id") = Val("388")
                DTIncCYLA.Rows.Add(drIncCYLA)

                drSTCGAppRate = DTSTCGAppRate.NewRow
                drSTCGAppRate("STCGAppRate_Id") = Val("389")
                drSTCGAppRate("ScheduleCYLA_Id") = Val("28")
                DTSTCGAppRate.Rows.Add(drSTCGAppRate)
                ' Letter C feeds the applicable-rate short-term head. Its structure matches the A
                ' lookup above.
                rsselect.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'C'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                drIncCYLA = DTIncCYLA.NewRow
                If Not rsselect.EOF Then
                drIncCYLA("IncOfCurYrUnderThatHead") = Val(rsselect.Fields("num1").Value & "")
                drIncCYLA("HPlossCurYrSetoff") = Val(rsselect.Fields("num2").Value & "")
                drIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rsselect.Fields("num4").Value & "")
                drIncCYLA("IncOfCurYrAfterSetOff") = Val(rsselect.Fields("num5").Value & "")
                Else
                drIncCYLA("IncOfCurYrUnderThatHead") = 0 : drIncCYLA("HPlossCurYrSetoff") = 0 : drIncCYLA("OthSrcLossNoRaceHorseSetoff") = 0 : drIncCYLA("IncOfCurYrAfterSetOff") = 0
                End If
                drIncCYLA("STCGAppRate_Id") = Val("389")
                DTIncCYLA.Rows.Add(drIncCYLA)
                rsselect.Close()

                drLTCG10Per = DTLTCG10Per.NewRow
                drLTCG10Per("LTCG10Per_Id") = Val("390")
                drLTCG10Per("ScheduleCYLA_Id") = Val("28")
                DTLTCG10Per.Rows.Add(drLTCG10Per)
                ' Letter D feeds the 10 percent long-term head.
                rsselect.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'D'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                drIncCYLA = DTIncCYLA.NewRow
                If Not rsselect.EOF Then
                drIncCYLA("IncOfCurYrUnderThatHead") = Val(rsselect.Fields("num1").Value & "")
                drIncCYLA("HPlossCurYrSetoff") = Val(rsselect.Fields("num2").Value & "")
                drIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rsselect.Fields("num4").Value & "")
                drIncCYLA("IncOfCurYrAfterSetOff") = Val(rsselect.Fields("num5").Value & "")
                Else
                drIncCYLA("IncOfCurYrUnderThatHead") = 0 : drIncCYLA("HPlossCurYrSetoff") = 0 : drIncCYLA("OthSrcLossNoRaceHorseSetoff") = 0 : drIncCYLA("IncOfCurYrAfterSetOff") = 0
                End If
                drIncCYLA("LTCG10Per_Id") = Val("390")
                DTIncCYLA.Rows.Add(drIncCYLA)
                rsselect.Close()


                drLTCG20Per = DTLTCG20Per.NewRow
                drLTCG20Per("LTCG20Per_Id") = Val("391")
                drLTCG20Per("ScheduleCYLA_Id") = Val("28")
                DTLTCG20Per.Rows.Add(drLTCG20Per)
                ' Letter E feeds the 20 percent long-term head, and it is the last query before
                ' rsselect is left closed.
                rsselect.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'E'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                drIncCYLA = DTIncCYLA.NewRow
                If Not rsselect.EOF Then
                drIncCYLA("IncOfCurYrUnderThatHead") = Val(rsselect.Fields("num1").Value & "")
                drIncCYLA("HPlossCurYrSetoff") = Val(rsselect.Fields("num2").Value & "")
                drIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rsselect.Fields("num4").Value & "")
                drIncCYLA("IncOfCurYrAfterSetOff") = Val(rsselect.Fields("num5").Value & "")
                Else
                drIncCYLA("IncOfCurYrUnderThatHead") = 0 : drIncCYLA("HPlossCurYrSetoff") = 0 : drIncCYLA("OthSrcLossNoRaceHorseSetoff") = 0 : drIncCYLA("IncOfCurYrAfterSetOff") = 0
                End If
                drIncCYLA("LTCG20Per_Id") = Val("391")
                DTIncCYLA.Rows.Add(drIncCYLA)
                rsselect.Close()

            End If

            drTotalCurYr = DTTotalCurYr.NewRow
            ' Each total is written only when it is nonzero, so a zero figure leaves the column
            ' unset rather than storing 0. For example, Fig_8705 of "0" leaves TotBusLoss unset,
            ' while "1500" stores 1500.
            If Val(RsLoss.Fields("Fig_8700").Value) <> 0 Then drTotalCurYr("TotHPlossCurYr") = Val(RsLoss.Fields("Fig_8700").Value)
            If Val(RsLoss.Fields("Fig_8705").Value) <> 0 Then drTotalCurYr("TotBusLoss") = Val(RsLoss.Fields("Fig_8705").Value)
            If Val(RsLoss.Fields("Fig_8710").Value) <> 0 Then drTotalCurYr("TotOthSrcLossNoRaceHorse") = Val(RsLoss.Fields("Fig_8710").Value)

            drTotalCurYr("ScheduleCYLA_Id") = Val("28")
            DTTotalCurYr.Rows.Add(drTotalCurYr)

            drTotalLossSetOff = DTTotalLossSetOff.NewRow
            ' The set-off totals read only positions 2 and 4, matching the two loss columns used
            ' in the IncCYLA rows.
            drTotalLossSetOff("TotHPlossCurYrSetoff") = Val(RsLoss.Fields("Fig_totalloss_2").Value)
            drTotalLossSetOff("TotOthSrcLossNoRaceHorseSetoff") = Val(RsLoss.Fields("Fig_totalloss_4").Value)
            drTotalLossSetOff("ScheduleCYLA_Id") = Val("28")
            DTTotalLossSetOff.Rows.Add(drTotalLossSetOff)

            drLossRemAftSetOff = DTLossRemAftSetOff.NewRow
            ' The losses remaining after set-off use the same two positions, taken from the
            ' Fig_loss_ columns.
            drLossRemAftSetOff("BalHPlossCurYrAftSetoff") = Val(RsLoss.Fields("Fig_loss_2").Value)
            drLossRemAftSetOff("BalOthSrcLossNoRaceHorseAftSetoff") = Val(RsLoss.Fields("Fig_loss_4").Value)
            drLossRemAftSetOff("ScheduleCYLA_Id") = Val("28")
            DTLossRemAftSetOff.Rows.Add(drLossRemAftSetOff)

        End If

        Finally
            ' rsselect is still open here only if an error broke in between one of its Open calls
            ' and the matching Close. RsLoss was opened before the Try, so it is always open at
            ' this point and is closed unconditionally.
            If rsselect.State = ADODB.ObjectStateEnum.adStateOpen Then rsselect.Close()
            RsLoss.Close()
            RsLoss = Nothing
        End Try

    End Sub

End Class
