' Fills the ScheduleCYLA part of a typed DataSet for the code in Glcode. The first four characters
' of GlYear, read as a year, decide which head rows are written. A root ScheduleCYLA row is added
' first. Each head then gets a parent row in its own table, linked to the root by ScheduleCYLA_Id,
' and an IncCYLA row that carries the same head id, so the two ids must match. Most figures come
' from the first ret_curloss row for the code; in later years the rate-wise capital gains heads
' come from efile rows of type CYLA_1, and totals and balances close the schedule.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Math
Imports System.Security.Cryptography
Imports ADODB

Public Partial Class clsMain

    ''' <summary>
    ''' Only adds rows to das; it reads the connection con, Glcode and GlYear. Tables are looked up
    ''' by name, so every table and column named here must already exist in das. A missing table
    ''' yields Nothing, and the first NewRow on it throws.
    ''' </summary>
    Public Sub ScheduleCYLA_Details(ByRef das As DataSet)
        ' Mid takes the first four characters, so GlYear "2018-19" gives Val("2018") = 2018. From
        ' that year IncCYLA gets an extra HPlossCurYrSetoff column typed UInt64, added before any
        ' IncCYLA row is created.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            das.Tables("IncCYLA").Columns.Add("HPlossCurYrSetoff", GetType(System.UInt64))
        End If
        Dim r6 As DataRow
        ' Each New DataTable is at once replaced by the DataSet's own table of that name, so every
        ' row added below lands in das and not in a detached empty table.
        Dim dtsptatachange As New DataTable
        dtsptatachange = das.Tables("STCG15Per")
        Dim dtsptatachange30 As New DataTable
        dtsptatachange30 = das.Tables("STCG30Per")
        Dim dtsptatachangerate As New DataTable
        dtsptatachangerate = das.Tables("STCGAppRate")
        Dim dtsptatach10 As New DataTable
        dtsptatach10 = das.Tables("LTCG10Per")
        Dim dtsptatach20 As New DataTable
        dtsptatach20 = das.Tables("LTCG20Per")

        Dim r0 As DataRow
        Dim dtincp As New DataTable
        dtincp = das.Tables("ScheduleCYLA")

        Dim dtIncCYLA As New DataTable
        Dim r1 As DataRow
        dtIncCYLA = das.Tables("IncCYLA")
        Dim dtint16dtl As New DataTable
        dtint16dtl = das.Tables("HP")

        Dim dt215b1 As New DataTable
        dt215b1 = das.Tables("BusProfInclSpecProf")

        Dim dt215b2 As New DataTable
        dt215b2 = das.Tables("BusProfExclSpecProf")
        Dim r19_800_1 As DataRow

        Dim dt2330 As New DataTable
        dt2330 = das.Tables("SpeculationIncome")
        Dim r30 As DataRow

        Dim dt2331 As New DataTable
        dt2331 = das.Tables("SpecifiedBusIncome")
        Dim r31 As DataRow

        Dim dtsptcg As New DataTable
        Dim r15 As DataRow
        dtsptcg = das.Tables("STCG")

        Dim dtltcg As New DataTable
        Dim r17 As DataRow
        dtltcg = das.Tables("LTCG")

        Dim dt215d As New DataTable
        Dim r31_team_incl As DataRow
        dt215d = das.Tables("OthSrcInclRaceHorse")

        Dim dt215d_2 As New DataTable
        Dim r31_team_excl As DataRow
        dt215d_2 = das.Tables("OthSrcExclRaceHorseLottery")

        Dim dt215disp As New DataTable
        Dim r320_5 As DataRow
        dt215disp = das.Tables("ProfitFrmRaceHorse")

        Dim dt2332 As New DataTable
        Dim r32 As DataRow
        dt2332 = das.Tables("TotalCurYr")

        Dim dt2333 As New DataTable
        Dim r33 As DataRow
        dt2333 = das.Tables("TotalLossSetOff")

        Dim dt2334 As New DataTable
        Dim r34 As DataRow
        dt2334 = das.Tables("LossRemAftSetOff")

        ' The root row uses id 28, and every parent row below repeats that value in
        ' ScheduleCYLA_Id, so the two must change together. This row is added even when the code
        ' has no ret_curloss row.
        r0 = dtincp.NewRow
        r0.Item("ScheduleCYLA_Id") = Val("28")
        r0.Item("ZALVERIX5_Id") = Val("1")
        dtincp.Rows.Add(r0)

        ' RsCYLA is reused for up to four separate efile lookups, each opened and closed in turn.
        ' Rs1 stays open for the whole method and supplies every other figure.
        Dim RsCYLA As New ADODB.Recordset
        RsCYLA.CursorLocation = CursorLocationEnum.adUseClientBatch
        Dim Rs1 As New ADODB.Recordset
        Rs1.CursorLocation = CursorLocationEnum.adUseClientBatch

        ' Single quotes in the code are doubled so the value stays inside the SQL literal,
        ' e.g. AB'C becomes AB''C. The recordset is a static cursor with optimistic
        ' locking. With client-side cursors this gives a usable RecordCount.
        Rs1.Open("select * from ret_curloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' The Finally block closes the recordsets whether filling completes or throws part way;
        ' rows already added to das before an error remain there.
        Try
        ' Without a matching ret_curloss row the schedule ends with just the root row. Only the
        ' first row is read, so further rows for the same code are ignored.
        If Rs1.RecordCount > 0 Then
            Rs1.MoveFirst()

            ' The HP head pairs a parent row with id 282 with an IncCYLA row carrying HP_Id 282,
            ' filled from the Fig_1 columns. HPlossCurYrSetoff is not set on this row.
            r19_800_1 = dtint16dtl.NewRow
            r19_800_1.Item("HP_Id") = Val("282")
            r19_800_1.Item("ScheduleCYLA_Id") = Val("28")
            dtint16dtl.Rows.Add(r19_800_1)

            r1 = dtIncCYLA.NewRow
            r1.Item("IncOfCurYrUnderThatHead") = Val(Rs1.Fields("Fig_1_1").Value)
            r1.Item("BusLossSetoff") = Val(Rs1.Fields("Fig_1_3").Value)
            r1.Item("OthSrcLossNoRaceHorseSetoff") = Val(Rs1.Fields("Fig_1_4").Value)
            r1.Item("IncOfCurYrAfterSetOff") = Val(Rs1.Fields("Fig_1_5").Value)
            r1.Item("HP_Id") = Val("282")
            dtIncCYLA.Rows.Add(r1)
            ' Before 2012 the business head goes to BusProfInclSpecProf alone. From 2012 it goes
            ' to BusProfExclSpecProf, and two more heads, SpeculationIncome (293) and
            ' SpecifiedBusIncome (294), are written, each with its own IncCYLA row.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                r6 = dt215b1.NewRow
                r6.Item("BusProfInclSpecProf_Id") = Val("283")
                r6.Item("ScheduleCYLA_Id") = Val("28")
                dt215b1.Rows.Add(r6)
            Else
                r6 = dt215b2.NewRow
                r6.Item("BusProfExclSpecProf_ID") = Val("283")
                r6.Item("ScheduleCYLA_Id") = Val("28")
                dt215b2.Rows.Add(r6)

                r30 = dt2330.NewRow
                r30.Item("SpeculationIncome_ID") = Val("293")
                r30.Item("ScheduleCYLA_Id") = Val("28")
                dt2330.Rows.Add(r30)

                r31 = dt2331.NewRow
                r31.Item("SpecifiedBusIncome_ID") = Val("294")
                r31.Item("ScheduleCYLA_Id") = Val("28")
                dt2331.Rows.Add(r31)


                ' From 2014 the Fig_sp_3 amount is netted into the head's income and BusLossSetoff
                ' is written as 0. For example, Fig_sp_1 = 50000 and Fig_sp_3 = 20000 give 30000
                ' and 0; before 2014 the same inputs give 50000 and 20000.
                r1 = dtIncCYLA.NewRow
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    r1.Item("IncOfCurYrUnderThatHead") = Val(Rs1.Fields("Fig_sp_1").Value) - Val(Rs1.Fields("Fig_sp_3").Value)
                    r1.Item("BusLossSetoff") = 0
                Else
                    r1.Item("IncOfCurYrUnderThatHead") = Val(Rs1.Fields("Fig_sp_1").Value)
                    r1.Item("BusLossSetoff") = Val(Rs1.Fields("Fig_sp_3").Value)
                End If
                r1.Item("HPlossCurYrSetoff") = Val(Rs1.Fields("Fig_sp_2").Value)
                r1.Item("OthSrcLossNoRaceHorseSetoff") = Val(Rs1.Fields("Fig_sp_4").Value)
                r1.Item("IncOfCurYrAfterSetOff") = Val(Rs1.Fields("Fig_sp_5").Value)
                r1.Item("SpeculationIncome_ID") = Val("293")
                dtIncCYLA.Rows.Add(r1)

                ' The same netting rule applies to the Fig_sp35 columns, and this row links to
                ' SpecifiedBusIncome_ID 294.
                r1 = dtIncCYLA.NewRow
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    r1.Item("IncOfCurYrUnderThatHead") = Val(Rs1.Fields("Fig_sp35_1").Value) - Val(Rs1.Fields("Fig_sp35_3").Value)
                    r1.Item("BusLossSetoff") = 0
                Else
                    r1.Item("IncOfCurYrUnderThatHead") = Val(Rs1.Fields("Fig_sp35_1").Value)
                    r1.Item("BusLossSetoff") = Val(Rs1.Fields("Fig_sp35_3").Value)
                End If
                r1.Item("HPlossCurYrSetoff") = Val(Rs1.Fields("Fig_sp35_2").Value)
                r1.Item("OthSrcLossNoRaceHorseSetoff") = Val(Rs1.Fields("Fig_sp35_4").Value)
                r1.Item("IncOfCurYrAfterSetOff") = Val(Rs1.Fields("Fig_sp35_5").Value)
                r1.Item("SpecifiedBusIncome_ID") = Val("294")
                dtIncCYLA.Rows.Add(r1)
            End If
            ' The business head's IncCYLA row is written for every year, using the same 2014
            ' netting rule on the Fig_2 columns. It links to id 283 through whichever business
            ' column matches the 2012 split above, so both year tests must agree.
            r1 = dtIncCYLA.NewRow
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                r1.Item("IncOfCurYrUnderThatHead") = Val(Rs1.Fields("Fig_2_1").Value) - Val(Rs1.Fields("Fig_2_3").Value)
                r1.Item("BusLossSetoff") = 0
            Else
                r1.Item("IncOfCurYrUnderThatHead") = Val(Rs1.Fields("Fig_2_1").Value)
                r1.Item("BusLossSetoff") = Val(Rs1.Fields("Fig_2_3").Value)
            End If
            r1.Item("HPlossCurYrSetoff") = Val(Rs1.Fields("Fig_2_2").Value)
            r1.Item("OthSrcLossNoRaceHorseSetoff") = Val(Rs1.Fields("Fig_2_4").Value)
            r1.Item("IncOfCurYrAfterSetOff") = Val(Rs1.Fields("Fig_2_5").Value)
            ' This test must stay identical to the earlier one that chose the parent table;
            ' otherwise the IncCYLA row would point at an id in a table with no matching parent
            ' row.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                r1.Item("BusProfInclSpecProf_Id") = Val("283")
            Else
                r1.Item("BusProfExclSpecProf_ID") = Val("283")
            End If


            dtIncCYLA.Rows.Add(r1)


            ' Before 2014 capital gains are two heads, STCG (283) and LTCG (285), filled directly
            ' from the Fig_3 and Fig_4 columns with no netting. From 2014 these two are replaced
            ' by the rate-wise heads further down.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                r15 = dtsptcg.NewRow
                r15.Item("STCG_Id") = Val("283")
                r15.Item("ScheduleCYLA_Id") = Val("28")
                dtsptcg.Rows.Add(r15)

                r1 = dtIncCYLA.NewRow
                r1.Item("IncOfCurYrUnderThatHead") = Val(Rs1.Fields("Fig_3_1").Value)
                r1.Item("HPlossCurYrSetoff") = Val(Rs1.Fields("Fig_3_2").Value)
                r1.Item("BusLossSetoff") = Val(Rs1.Fields("Fig_3_3").Value)
                r1.Item("OthSrcLossNoRaceHorseSetoff") = Val(Rs1.Fields("Fig_3_4").Value)
                r1.Item("IncOfCurYrAfterSetOff") = Val(Rs1.Fields("Fig_3_5").Value)
                r1.Item("STCG_Id") = Val("283")
                dtIncCYLA.Rows.Add(r1)

                ' STCG reuses id 283, which the business head also uses. They live in different
                ' tables, so each IncCYLA row is told apart by which id column it sets.
                r17 = dtltcg.NewRow
                r17.Item("LTCG_Id") = Val("285")
                r17.Item("ScheduleCYLA_Id") = Val("28")
                dtltcg.Rows.Add(r17)

                r1 = dtIncCYLA.NewRow
                r1.Item("IncOfCurYrUnderThatHead") = Val(Rs1.Fields("Fig_4_1").Value)
                r1.Item("HPlossCurYrSetoff") = Val(Rs1.Fields("Fig_4_2").Value)
                r1.Item("BusLossSetoff") = Val(Rs1.Fields("Fig_4_3").Value)
                r1.Item("OthSrcLossNoRaceHorseSetoff") = Val(Rs1.Fields("Fig_4_4").Value)
                r1.Item("IncOfCurYrAfterSetOff") = Val(Rs1.Fields("Fig_4_5").Value)
                r1.Item("LTCG_Id") = Val("285")
                dtIncCYLA.Rows.Add(r1)
            End If
            ' The other-sources head follows the same 2012 split as the business head, and uses id
            ' 286 in whichever table applies.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                r31_team_incl = dt215d.NewRow
                r31_team_incl.Item("OthSrcInclRaceHorse_Id") = Val("286")
                r31_team_incl.Item("ScheduleCYLA_Id") = Val("28")
                dt215d.Rows.Add(r31_team_incl)
            Else
                r31_team_excl = dt215d_2.NewRow
                r31_team_excl.Item("OthSrcExclRaceHorseLottery_Id") = Val("286")
                r31_team_excl.Item("ScheduleCYLA_Id") = Val("28")
                dt215d_2.Rows.Add(r31_team_excl)
            End If

            ' On this row BusLossSetoff is filled from Fig_5_3 only from 2019 and left unset for
            ' earlier years. OthSrcLossNoRaceHorseSetoff is not set for this head in any year.
            r1 = dtIncCYLA.NewRow
            r1.Item("IncOfCurYrUnderThatHead") = Val(Rs1.Fields("Fig_5_1").Value)
            r1.Item("HPlossCurYrSetoff") = Val(Rs1.Fields("Fig_5_2").Value)
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                r1.Item("BusLossSetoff") = Val(Rs1.Fields("Fig_5_3").Value)
            End If
            r1.Item("IncOfCurYrAfterSetOff") = Val(Rs1.Fields("Fig_5_5").Value)
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                r1.Item("OthSrcInclRaceHorse_Id") = Val("286")
            Else
                r1.Item("OthSrcExclRaceHorseLottery_Id") = Val("286")
            End If

            dtIncCYLA.Rows.Add(r1)


            ' From 2012 a ProfitFrmRaceHorse head (287) is added. All its figures are written as
            ' literal zeros rather than read from Rs1.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                r320_5 = dt215disp.NewRow
                r320_5.Item("ProfitFrmRaceHorse_Id") = Val("287")
                r320_5.Item("ScheduleCYLA_Id") = Val("28")
                dt215disp.Rows.Add(r320_5)

                r1 = dtIncCYLA.NewRow
                r1.Item("IncOfCurYrUnderThatHead") = 0
                r1.Item("HPlossCurYrSetoff") = 0
                r1.Item("IncOfCurYrAfterSetOff") = 0
                r1.Item("ProfitFrmRaceHorse_Id") = Val("287")
                dtIncCYLA.Rows.Add(r1)
            End If

            ' From 2014 five rate-wise capital gains heads are added with ids 387 to 391. Heads
            ' 387, 389, 390 and 391 are read from efile; head 388 is a row of zeros.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                r15 = dtsptatachange.NewRow
                r15.Item("STCG15Per_Id") = Val("387")
                r15.Item("ScheduleCYLA_Id") = Val("28")
                dtsptatachange.Rows.Add(r15)

                ' Each rate-wise capital gains row comes from the first efile row of type
                ' CYLA_1 whose num6 letter picks the head: A for 15%, C for the applicable
                ' rate, D for LTCG at 10% and E for LTCG at 20%; without such a row the head
                ' is zero. Appending "" turns a Null field into an empty string, so Val yields 0.
                RsCYLA.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'A'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                r1 = dtIncCYLA.NewRow
                ' EOF right after Open means no matching efile row. The Else branch then writes
                ' explicit zeros into all five figure columns, so the row is never left partly
                ' filled.
                If Not RsCYLA.EOF Then
                r1.Item("IncOfCurYrUnderThatHead") = Val(RsCYLA.Fields("num1").Value & "")
                r1.Item("HPlossCurYrSetoff") = Val(RsCYLA.Fields("num2").Value & "")
                r1.Item("BusLossSetoff") = Val(RsCYLA.Fields("num3").Value & "")
                r1.Item("OthSrcLossNoRaceHorseSetoff") = Val(RsCYLA.Fields("num4").Value & "")
                r1.Item("IncOfCurYrAfterSetOff") = Val(RsCYLA.Fields("num5").Value & "")
                Else
                r1.Item("IncOfCurYrUnderThatHead") = 0 : r1.Item("HPlossCurYrSetoff") = 0 : r1.Item("BusLossSetoff") = 0 : r1.Item("OthSrcLossNoRaceHorseSetoff") = 0 : r1.Item("IncOfCurYrAfterSetOff") = 0
                End If
                r1.Item("STCG15Per_Id") = Val("387")

                dtIncCYLA.Rows.Add(r1)
                ' The recordset must be closed before the next Open on the same object, because
                ' ADO refuses to open a recordset that is already open.
                RsCYLA.Close()

                r15 = dtsptatachange30.NewRow
                r15.Item("STCG30Per_Id") = Val("388")
                r15.Item("ScheduleCYLA_Id") = Val("28")
                dtsptatachange30.Rows.Add(r15)

                ' The STCG30Per head is not looked up in efile. Four of its columns are written as
                ' zero and BusLossSetoff is left unset.
                r1 = dtIncCYLA.NewRow
                r1.Item("IncOfCurYrUnderThatHead") = 0
                r1.Item("HPlossCurYrSetoff") = 0
                r1.Item("OthSrcLossNoRaceHorseSetoff") = 0
                r1.Item("IncOfCurYrAfterSetOff") = 0
                r1.Item("STCG30Per_Id") = Val("388")
                dtIncCYLA.Rows.Add(r1)

                r15 = dtsptatachangerate.NewRow
                r15.Item("STCGAppRate_Id") = Val("389")
                r15.Item("ScheduleCYLA_Id") = Val("28")
                dtsptatachangerate.Rows.Add(r15)


                ' This is the same lookup as the 'A' query, feeding head 389. It has the same zero
                ' fallback and the same close afterwards.
                RsCYLA.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'C'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

                r1 = dtIncCYLA.NewRow
                If Not RsCYLA.EOF Then
                r1.Item("IncOfCurYrUnderThatHead") = Val(RsCYLA.Fields("num1").Value & "")
                r1.Item("HPlossCurYrSetoff") = Val(RsCYLA.Fields("num2").Value & "")
                r1.Item("BusLossSetoff") = Val(RsCYLA.Fields("num3").Value & "")
                r1.Item("OthSrcLossNoRaceHorseSetoff") = Val(RsCYLA.Fields("num4").Value & "")
                r1.Item("IncOfCurYrAfterSetOff") = Val(RsCYLA.Fields("num5").Value & "")
                Else
                r1.Item("IncOfCurYrUnderThatHead") = 0 : r1.Item("HPlossCurYrSetoff") = 0 : r1.Item("BusLossSetoff") = 0 : r1.Item("OthSrcLossNoRaceHorseSetoff") = 0 : r1.Item("IncOfCurYrAfterSetOff") = 0
                End If
                r1.Item("STCGAppRate_Id") = Val("389")
                dtIncCYLA.Rows.Add(r1)
                RsCYLA.Close()


                r15 = dtsptatach10.NewRow
                r15.Item("LTCG10Per_Id") = Val("390")
                r15.Item("ScheduleCYLA_Id") = Val("28")
                dtsptatach10.Rows.Add(r15)

                ' This is the same lookup again, tied to id 390. Closing right after lets the 'E'
                ' query reuse the object.
                RsCYLA.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'D'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

                r1 = dtIncCYLA.NewRow
                If Not RsCYLA.EOF Then
                r1.Item("IncOfCurYrUnderThatHead") = Val(RsCYLA.Fields("num1").Value & "")
                r1.Item("HPlossCurYrSetoff") = Val(RsCYLA.Fields("num2").Value & "")
                r1.Item("BusLossSetoff") = Val(RsCYLA.Fields("num3").Value & "")
                r1.Item("OthSrcLossNoRaceHorseSetoff") = Val(RsCYLA.Fields("num4").Value & "")
                r1.Item("IncOfCurYrAfterSetOff") = Val(RsCYLA.Fields("num5").Value & "")
                Else
                r1.Item("IncOfCurYrUnderThatHead") = 0 : r1.Item("HPlossCurYrSetoff") = 0 : r1.Item("BusLossSetoff") = 0 : r1.Item("OthSrcLossNoRaceHorseSetoff") = 0 : r1.Item("IncOfCurYrAfterSetOff") = 0
                End If
                r1.Item("LTCG10Per_Id") = Val("390")
                dtIncCYLA.Rows.Add(r1)
                RsCYLA.Close()

                r15 = dtsptatach20.NewRow
                r15.Item("LTCG20Per_Id") = Val("391")
                r15.Item("ScheduleCYLA_Id") = Val("28")
                dtsptatach20.Rows.Add(r15)

                ' This is the last reuse of RsCYLA; after this close the Finally check finds it
                ' closed.
                RsCYLA.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'E'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                r1 = dtIncCYLA.NewRow
                If Not RsCYLA.EOF Then
                r1.Item("IncOfCurYrUnderThatHead") = Val(RsCYLA.Fields("num1").Value & "")
                r1.Item("HPlossCurYrSetoff") = Val(RsCYLA.Fields("num2").Value & "")
                r1.Item("BusLossSetoff") = Val(RsCYLA.Fields("num3").Value & "")
                r1.Item("OthSrcLossNoRaceHorseSetoff") = Val(RsCYLA.Fields("num4").Value & "")
                r1.Item("IncOfCurYrAfterSetOff") = Val(RsCYLA.Fields("num5").Value & "")
                Else
                r1.Item("IncOfCurYrUnderThatHead") = 0 : r1.Item("HPlossCurYrSetoff") = 0 : r1.Item("BusLossSetoff") = 0 : r1.Item("OthSrcLossNoRaceHorseSetoff") = 0 : r1.Item("IncOfCurYrAfterSetOff") = 0
                End If
                r1.Item("LTCG20Per_Id") = Val("391")
                dtIncCYLA.Rows.Add(r1)
                RsCYLA.Close()

            End If

            ' TotalCurYr stores each total only when it is nonzero. A zero total leaves that
            ' column unset in the new row, unlike the set-off and balance rows below, which write
            ' their values including zeros.
            r34 = dt2332.NewRow
            If Not Val(Rs1.Fields("Fig_8700").Value) = 0 Then r34.Item("TotHPlossCurYr") = Val(Rs1.Fields("Fig_8700").Value)
            If Not Val(Rs1.Fields("Fig_8705").Value) = 0 Then r34.Item("TotBusLoss") = Val(Rs1.Fields("Fig_8705").Value)
            If Not Val(Rs1.Fields("Fig_8710").Value) = 0 Then r34.Item("TotOthSrcLossNoRaceHorse") = Val(Rs1.Fields("Fig_8710").Value)
            r34.Item("ScheduleCYLA_Id") = Val("28")
            dt2332.Rows.Add(r34)

            ' The total set-off is taken as stored in Fig_totalloss_2 to _4, not summed from the
            ' IncCYLA rows written above.
            r33 = dt2333.NewRow
            r33.Item("TotHPlossCurYrSetoff") = Val(Rs1.Fields("Fig_totalloss_2").Value)
            r33.Item("TotBusLossSetoff") = Val(Rs1.Fields("Fig_totalloss_3").Value)
            r33.Item("TotOthSrcLossNoRaceHorseSetoff") = Val(Rs1.Fields("Fig_totalloss_4").Value)
            r33.Item("ScheduleCYLA_Id") = Val("28")
            dt2333.Rows.Add(r33)

            ' The loss left after set-off is read as stored from Fig_loss_2 to _4; this method
            ' does not check it against the totals less the set-off.
            r32 = dt2334.NewRow
            r32.Item("BalHPlossCurYrAftSetoff") = Val(Rs1.Fields("Fig_loss_2").Value)
            r32.Item("BalBusLossAftSetoff") = Val(Rs1.Fields("Fig_loss_3").Value)
            r32.Item("BalOthSrcLossNoRaceHorseAftSetoff") = Val(Rs1.Fields("Fig_loss_4").Value)
            r32.Item("ScheduleCYLA_Id") = Val("28")
            dt2334.Rows.Add(r32)

        End If
        Finally
        ' RsCYLA is still open here only if an exception occurred between one of its Open calls
        ' and the matching Close. Checking State avoids calling Close on a closed recordset, which
        ' ADO rejects.
        If RsCYLA.State = ObjectStateEnum.adStateOpen Then RsCYLA.Close()
        ' Rs1 was opened before the Try, so by the time Finally runs it is open and can be closed
        ' without a State check.
        Rs1.Close()
        Rs1 = Nothing
        End Try
    End Sub

End Class
