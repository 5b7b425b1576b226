' Fills the ScheduleCYLA part of a DataSet for the return identified by Glcode, using the first
' record of ret_curloss read through Connection2 and, for years from 2014, some rows of the efile
' table. A root ScheduleCYLA row with key 28 is added first. For each income head a parent row is
' added that points back to that key, followed by one IncCYLA row that carries the figures and
' points to its parent through a head-specific id column. Which parent tables are used, and which
' figure columns are filled, depends on the numeric value of the first four characters of Glyear.
' Total, total set-off and remaining-loss rows are added at the end.
Imports Microsoft.VisualBasic
Imports ZALVERIX_3JSON.mdMain

Partial Public Class clsMain

    ''' <summary>
    ''' Works on the tables already present in das and writes rows straight into them, so the caller
    ''' sees the results through the same DataSet. Every table name used below must exist: a missing
    ''' name makes das.Tables return Nothing, and the first NewRow on it fails. The method also
    ''' depends on Glcode, Glyear, ITRNO and an open Connection2 that are set elsewhere.
    ''' </summary>
    Public Sub ScheduleCYLA_Details(ByRef das As DataSet)
        ' Each Dim/assign pair below binds a local to an existing table in das, so rows added
        ' through these locals land in das itself.
        Dim DTColSTCG15PerCurYrA As New DataTable
        DTColSTCG15PerCurYrA = das.Tables("STCG15Per")
        Dim DRowSTCG15PerCurYrA As DataRow
        Dim DTColSTCG30PerCurYrA As New DataTable
        DTColSTCG30PerCurYrA = das.Tables("STCG30Per")
        Dim DRowSTCG30PerCurYrA As DataRow
        Dim DTColSTCGAppRateCurYrA As New DataTable
        DTColSTCGAppRateCurYrA = das.Tables("STCGAppRate")
        Dim DRowSTCGAppRateCurYrA As DataRow
        Dim DTColLTCG10PerCurYrA As New DataTable
        DTColLTCG10PerCurYrA = das.Tables("LTCG10Per")
        Dim DRowLTCG10PerCurYrA As DataRow
        Dim DTColLTCG20PerCurYrA As New DataTable
        DTColLTCG20PerCurYrA = das.Tables("LTCG20Per")
        Dim DRowLTCG20PerCurYrA As DataRow
        Dim DTColSccheduleCYLA As New DataTable
        DTColSccheduleCYLA = das.Tables("ScheduleCYLA")
        Dim DRowScccheduleCYLA As DataRow
        Dim DTColSalary As New DataTable
        DTColSalary = das.Tables("Salary")
        Dim DRowSalary As DataRow
        Dim DTColIncCYLA As New DataTable
        DTColIncCYLA = das.Tables("IncCYLA")
        Dim DRowIncCYLA As DataRow
        Dim DTColHP As New DataTable
        DTColHP = das.Tables("HP")
        Dim DRowHP As DataRow
        Dim DTColBusProfInclSpecProf As New DataTable
        DTColBusProfInclSpecProf = das.Tables("BusProfInclSpecProf")
        Dim DRowBusProfInclSpecProd As DataRow
        Dim DTColBusProfExclSpecProf As New DataTable
        DTColBusProfExclSpecProf = das.Tables("BusProfExclSpecProf")
        Dim DRowBusProfExclSpecProd As DataRow
        Dim DTColSTCG As New DataTable
        DTColSTCG = das.Tables("STCG")
        Dim DRowSTCG As DataRow
        Dim DTColLTCG As New DataTable
        DTColLTCG = das.Tables("LTCG")
        Dim DRowLTCG As DataRow
        Dim DTColOthSrcInclRace As New DataTable
        DTColOthSrcInclRace = das.Tables("OthSrcInclRaceHorse")
        Dim DRowOthSrcInclRace As DataRow
        Dim DTColOthSrcExclRace As New DataTable
        DTColOthSrcExclRace = das.Tables("OthSrcExclRaceHorse")
        Dim DRowOthSrcExclRace As DataRow
        Dim DTColOthSrcRace As New DataTable
        DTColOthSrcRace = das.Tables("OthSrcRaceHorse")
        Dim DRowOthSrcRace As DataRow
        Dim DTColTotalCurYr As New DataTable
        DTColTotalCurYr = das.Tables("TotalCurYr")
        Dim DRowTotalCurYr As DataRow
        Dim DTcolTotalLossSetOff As New DataTable
        DTcolTotalLossSetOff = das.Tables("TotalLossSetOff")
        Dim DRowTotalLossSetOff As DataRow
        Dim DTColLossRemAftSetOff As New DataTable
        DTColLossRemAftSetOff = das.Tables("LossRemAftSetOff")
        ' The root row is added before the query, so it exists even when ret_curloss has no record
        ' for the code and nothing else gets added.
        DRowScccheduleCYLA = DTColSccheduleCYLA.NewRow
        ' 28 is the key that every head row below stores in its ScheduleCYLA_Id column. The second
        ' column name is built from ITRNO, so it links the root row to whatever table carries that
        ' name.
        DRowScccheduleCYLA("ScheduleCYLA_Id") = Val("28")
        DRowScccheduleCYLA(ITRNO & "_Id") = Val("1")
        DTColSccheduleCYLA.Rows.Add(DRowScccheduleCYLA)
        Dim DRowLossRemAftSetOff As DataRow
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Doubling each single quote keeps the trimmed code inside the SQL string literal. The
        ' client-side static cursor is what lets RecordCount on the next line report the real
        ' number of rows.
        rs.Open("select * from ret_curloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' Only the first matching record is used; any further records for the same code are
            ' ignored.
            rs.MoveFirst()
            ' The numbers 281 to 287 link each head parent row to its IncCYLA child. The same
            ' number goes in the parent's own _Id column and in the child's matching column.
            DRowSalary = DTColSalary.NewRow
            DRowSalary("Salary_Id") = Val("281")
            DRowSalary("ScheduleCYLA_Id") = Val("28")
            DTColSalary.Rows.Add(DRowSalary)

            ' The salary figures come from the Fig_sal_ fields at positions 1, 2, 4 and 5;
            ' position 3 is not read for this head.
            DRowIncCYLA = DTColIncCYLA.NewRow
            DRowIncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_sal_1").Value)
            DRowIncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_sal_2").Value)
            DRowIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_sal_4").Value)
            DRowIncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_sal_5").Value)
            DRowIncCYLA("Salary_Id") = Val("281")
            DTColIncCYLA.Rows.Add(DRowIncCYLA)

            DRowHP = DTColHP.NewRow
            DRowHP("HP_Id") = Val("282")
            DRowHP("ScheduleCYLA_Id") = Val("28")
            DTColHP.Rows.Add(DRowHP)

            ' The house-property row fills BusLossSetoff where the other heads fill
            ' HPlossCurYrSetoff.
            DRowIncCYLA = DTColIncCYLA.NewRow
            DRowIncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_1_1").Value)
            ' Glyear "2017-18" gives Val("2017") = 2017, so the column is filled; "2018-19" leaves
            ' it unset. A prefix with no leading digits gives 0, which selects the oldest layout
            ' in every year test in this method.
            If Val(Mid(Glyear, 1, 4)) < 2018 Then
                DRowIncCYLA("BusLossSetoff") = Val(rs.Fields("Fig_1_3").Value)
            End If
            DRowIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_1_4").Value)
            DRowIncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_1_5").Value)
            DRowIncCYLA("HP_Id") = Val("282")
            DTColIncCYLA.Rows.Add(DRowIncCYLA)

            ' The business parent table is chosen by year. Before 2012 it is BusProfInclSpecProf;
            ' from 2012 to 2017 it is BusProfExclSpecProf. From 2018 no business parent row is
            ' added.
            If Val(Mid(Glyear, 1, 4)) < 2018 Then
                If Val(Mid(Glyear, 1, 4)) < 2012 Then
                    DRowBusProfInclSpecProd = DTColBusProfInclSpecProf.NewRow
                    DRowBusProfInclSpecProd("BusProfInclSpecProf_Id") = Val("283")
                    DRowBusProfInclSpecProd("ScheduleCYLA_Id") = Val("28")
                    DTColBusProfInclSpecProf.Rows.Add(DRowBusProfInclSpecProd)
                Else
                    DRowBusProfExclSpecProd = DTColBusProfExclSpecProf.NewRow
                    DRowBusProfExclSpecProd("BusProfExclSpecProf_Id") = Val("283")
                    DRowBusProfExclSpecProd("ScheduleCYLA_Id") = Val("28")
                    DTColBusProfExclSpecProf.Rows.Add(DRowBusProfExclSpecProd)
                End If
            End If
            ' This business row is always added. For 2018 or later neither parent id column is
            ' set, so the row carries only its figures.
            DRowIncCYLA = DTColIncCYLA.NewRow
            DRowIncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_2_1").Value)
            DRowIncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_2_2").Value)
            DRowIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_2_4").Value)
            DRowIncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_2_5").Value)
            If Val(Mid(Glyear, 1, 4)) < 2018 Then
                If Val(Mid(Glyear, 1, 4)) < 2012 Then
                    DRowIncCYLA("BusProfInclSpecProf_Id") = Val("283")
                Else
                    DRowIncCYLA("BusProfExclSpecProf_ID") = Val("283")
                End If
            End If
            DTColIncCYLA.Rows.Add(DRowIncCYLA)

            ' The single STCG and LTCG parent rows exist only before 2014. From 2014 the
            ' capital-gain figures go into the rate-split rows further down instead.
            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                DRowSTCG = DTColSTCG.NewRow
                DRowSTCG("STCG_Id") = Val("283")
                DRowSTCG("ScheduleCYLA_Id") = Val("28")
                DTColSTCG.Rows.Add(DRowSTCG)
            End If
            ' The short-term capital gain figures come from the Fig_3_ fields. For 2014 and later
            ' the row is still added but gets no STCG_Id.
            DRowIncCYLA = DTColIncCYLA.NewRow
            DRowIncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_3_1").Value)
            DRowIncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_3_2").Value)
            DRowIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_3_4").Value)
            DRowIncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_3_5").Value)
            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                DRowIncCYLA("STCG_Id") = Val("283")
            End If
            DTColIncCYLA.Rows.Add(DRowIncCYLA)

            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                DRowLTCG = DTColLTCG.NewRow
                DRowLTCG("LTCG_Id") = Val("285")
                DRowLTCG("ScheduleCYLA_Id") = Val("28")
                DTColLTCG.Rows.Add(DRowLTCG)
            End If
            ' The long-term capital gain figures come from the Fig_4_ fields. They are linked
            ' through LTCG_Id 285 only before 2014.
            DRowIncCYLA = DTColIncCYLA.NewRow
            DRowIncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_4_1").Value)
            DRowIncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_4_2").Value)
            DRowIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_4_4").Value)
            DRowIncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_4_5").Value)
            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                DRowIncCYLA("LTCG_Id") = Val("285")
            End If
            DTColIncCYLA.Rows.Add(DRowIncCYLA)

            ' Other-source income has a single parent table per year: InclRaceHorse before 2012
            ' and ExclRaceHorse from 2012. Both use id 286.
            If Val(Mid(Glyear, 1, 4)) < 2012 Then
                DRowOthSrcInclRace = DTColOthSrcInclRace.NewRow
                DRowOthSrcInclRace("OthSrcInclRaceHorse_Id") = Val("286")
                DRowOthSrcInclRace("ScheduleCYLA_Id") = Val("28")
                DTColOthSrcInclRace.Rows.Add(DRowOthSrcInclRace)
            Else
                DRowOthSrcExclRace = DTColOthSrcExclRace.NewRow
                DRowOthSrcExclRace("OthSrcExclRaceHorse_Id") = Val("286")
                DRowOthSrcExclRace("ScheduleCYLA_Id") = Val("28")
                DTColOthSrcExclRace.Rows.Add(DRowOthSrcExclRace)
            End If

            ' The other-source row reads Fig_5_ fields 1, 2 and 5. It never sets
            ' OthSrcLossNoRaceHorseSetoff, since that is the loss this head supplies.
            DRowIncCYLA = DTColIncCYLA.NewRow
            DRowIncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_5_1").Value)
            DRowIncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_5_2").Value)
            ' Fig_5_3 is used only when the year is between 2014 and 2017 inclusive. For example,
            ' 2013 and 2018 both leave BusLossSetoff unset.
            If Val(Mid(Glyear, 1, 4)) >= 2014 And Val(Mid(Glyear, 1, 4)) < 2018 Then
                DRowIncCYLA("BusLossSetoff") = Val(rs.Fields("Fig_5_3").Value)
            End If
            DRowIncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_5_5").Value)
            If Val(Mid(Glyear, 1, 4)) < 2012 Then
                DRowIncCYLA("OthSrcInclRaceHorse_Id") = Val("286")
            Else
                DRowIncCYLA("OthSrcExclRaceHorse_Id") = Val("286")
            End If
            DTColIncCYLA.Rows.Add(DRowIncCYLA)

            ' From 2012 a separate race-horse head is added. Its IncCYLA row has three columns
            ' fixed at zero and takes nothing from the recordset.
            If Val(Mid(Glyear, 1, 4)) >= 2012 Then
                DRowOthSrcRace = DTColOthSrcRace.NewRow
                DRowOthSrcRace("OthSrcRaceHorse_Id") = Val("287")
                DRowOthSrcRace("ScheduleCYLA_Id") = Val("28")
                DTColOthSrcRace.Rows.Add(DRowOthSrcRace)

                DRowIncCYLA = DTColIncCYLA.NewRow
                DRowIncCYLA("IncOfCurYrUnderThatHead") = 0
                DRowIncCYLA("HPlossCurYrSetoff") = 0
                DRowIncCYLA("IncOfCurYrAfterSetOff") = 0
                DRowIncCYLA("OthSrcRaceHorse_Id") = Val("287")
                DTColIncCYLA.Rows.Add(DRowIncCYLA)
            End If

            ' From 2014, capital gains are reported as four rate-split heads, ids 387 to 391 (388
            ' is the 30% row). The figures for three of them come from efile rows of type CYLA_1,
            ' picked by the num6 letter.
            If Val(Mid(Glyear, 1, 4)) >= 2014 Then

                DRowSTCG15PerCurYrA = DTColSTCG15PerCurYrA.NewRow
                DRowSTCG15PerCurYrA("STCG15Per_Id") = Val("387")
                DRowSTCG15PerCurYrA("ScheduleCYLA_Id") = Val("28")
                DTColSTCG15PerCurYrA.Rows.Add(DRowSTCG15PerCurYrA)

                ' The num6 = 'A' row feeds the 15% short-term head.
                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'A'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                DRowIncCYLA = DTColIncCYLA.NewRow
                ' When no efile row matches, the IncCYLA row is still added, carrying only
                ' STCG15Per_Id. Its figure columns keep their defaults.
                If Not rs1.EOF Then
                    ' Appending "" turns the field value into a string before Val parses it. Text
                    ' without leading digits yields 0.
                    DRowIncCYLA("IncOfCurYrUnderThatHead") = Val(rs1.Fields("num1").Value & "")
                    DRowIncCYLA("HPlossCurYrSetoff") = Val(rs1.Fields("num2").Value & "")
                    If Val(Mid(Glyear, 1, 4)) < 2018 Then DRowIncCYLA("BusLossSetoff") = Val(rs1.Fields("num3").Value & "")
                    DRowIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs1.Fields("num4").Value & "")
                    DRowIncCYLA("IncOfCurYrAfterSetOff") = Val(rs1.Fields("num5").Value & "")
                End If
                DRowIncCYLA("STCG15Per_Id") = Val("387")
                DTColIncCYLA.Rows.Add(DRowIncCYLA)
                ' rs1 is reused for every efile lookup, so it has to be closed before the next
                ' Open; ADO raises an error when Open is called on an already open recordset.
                rs1.Close()

                DRowSTCG30PerCurYrA = DTColSTCG30PerCurYrA.NewRow
                DRowSTCG30PerCurYrA("STCG30Per_Id") = Val("388")
                DRowSTCG30PerCurYrA("ScheduleCYLA_Id") = Val("28")
                DTColSTCG30PerCurYrA.Rows.Add(DRowSTCG30PerCurYrA)

                ' The 30% short-term head reads no efile row. All four of its figure columns are
                ' written as zero.
                DRowIncCYLA = DTColIncCYLA.NewRow
                DRowIncCYLA("IncOfCurYrUnderThatHead") = 0
                DRowIncCYLA("HPlossCurYrSetoff") = 0
                DRowIncCYLA("OthSrcLossNoRaceHorseSetoff") = 0
                DRowIncCYLA("IncOfCurYrAfterSetOff") = 0
                DRowIncCYLA("STCG30Per_Id") = Val("388")
                DTColIncCYLA.Rows.Add(DRowIncCYLA)

                DRowSTCGAppRateCurYrA = DTColSTCGAppRateCurYrA.NewRow
                DRowSTCGAppRateCurYrA("STCGAppRate_Id") = Val("389")
                DRowSTCGAppRateCurYrA("ScheduleCYLA_Id") = Val("28")
                DTColSTCGAppRateCurYrA.Rows.Add(DRowSTCGAppRateCurYrA)

                ' The num6 = 'C' row feeds the short-term head at applicable rates (id 389).
                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'C'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                DRowIncCYLA = DTColIncCYLA.NewRow
                If Not rs1.EOF Then
                    DRowIncCYLA("IncOfCurYrUnderThatHead") = Val(rs1.Fields("num1").Value & "")
                    DRowIncCYLA("HPlossCurYrSetoff") = Val(rs1.Fields("num2").Value & "")
                    If Val(Mid(Glyear, 1, 4)) < 2018 Then DRowIncCYLA("BusLossSetoff") = Val(rs1.Fields("num3").Value & "")
                    DRowIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs1.Fields("num4").Value & "")
                    DRowIncCYLA("IncOfCurYrAfterSetOff") = Val(rs1.Fields("num5").Value & "")
                End If
                DRowIncCYLA("STCGAppRate_Id") = Val("389")
                DTColIncCYLA.Rows.Add(DRowIncCYLA)
                rs1.Close()

                DRowLTCG10PerCurYrA = DTColLTCG10PerCurYrA.NewRow
                DRowLTCG10PerCurYrA("LTCG10Per_Id") = Val("390")
                DRowLTCG10PerCurYrA("ScheduleCYLA_Id") = Val("28")
                DTColLTCG10PerCurYrA.Rows.Add(DRowLTCG10PerCurYrA)

                ' The num6 = 'D' row feeds the 10% long-term head (id 390).
                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'D'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                DRowIncCYLA = DTColIncCYLA.NewRow
                If Not rs1.EOF Then
                    DRowIncCYLA("IncOfCurYrUnderThatHead") = Val(rs1.Fields("num1").Value & "")
                    DRowIncCYLA("HPlossCurYrSetoff") = Val(rs1.Fields("num2").Value & "")
                    If Val(Mid(Glyear, 1, 4)) < 2018 Then DRowIncCYLA("BusLossSetoff") = Val(rs1.Fields("num3").Value & "")
                    DRowIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs1.Fields("num4").Value & "")
                    DRowIncCYLA("IncOfCurYrAfterSetOff") = Val(rs1.Fields("num5").Value & "")
                End If
                DRowIncCYLA("LTCG10Per_Id") = Val("390")
                DTColIncCYLA.Rows.Add(DRowIncCYLA)
                rs1.Close()

                DRowLTCG20PerCurYrA = DTColLTCG20PerCurYrA.NewRow
                DRowLTCG20PerCurYrA("LTCG20Per_Id") = Val("391")
                DRowLTCG20PerCurYrA("ScheduleCYLA_Id") = Val("28")
                DTColLTCG20PerCurYrA.Rows.Add(DRowLTCG20PerCurYrA)

                ' The num6 = 'E' row feeds the 20% long-term head (id 391). The structure is the
                ' same as the three lookups above.
                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'E'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                DRowIncCYLA = DTColIncCYLA.NewRow
                If Not rs1.EOF Then
                    DRowIncCYLA("IncOfCurYrUnderThatHead") = Val(rs1.Fields("num1").Value & "")
                    DRowIncCYLA("HPlossCurYrSetoff") = Val(rs1.Fields("num2").Value & "")
                    If Val(Mid(Glyear, 1, 4)) < 2018 Then DRowIncCYLA("BusLossSetoff") = Val(rs1.Fields("num3").Value & "")
                    DRowIncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs1.Fields("num4").Value & "")
                    DRowIncCYLA("IncOfCurYrAfterSetOff") = Val(rs1.Fields("num5").Value & "")
                End If
                DRowIncCYLA("LTCG20Per_Id") = Val("391")
                DTColIncCYLA.Rows.Add(DRowIncCYLA)
                rs1.Close()
            End If

            ' In the totals row, a figure is written only when its field parses to a non-zero
            ' value. A zero leaves the column at whatever default it has, rather than storing 0.
            DRowTotalCurYr = DTColTotalCurYr.NewRow
            If Val(rs.Fields("Fig_8700").Value) = 0 Then
            Else
                DRowTotalCurYr("TotHPlossCurYr") = Val(rs.Fields("Fig_8700").Value)
            End If
            If Val(rs.Fields("Fig_8705").Value) = 0 Then
            Else
                DRowTotalCurYr("TotBusLoss") = Val(rs.Fields("Fig_8705").Value)
            End If
            If Val(rs.Fields("Fig_8710").Value) = 0 Then
            Else
                DRowTotalCurYr("TotOthSrcLossNoRaceHorse") = Val(rs.Fields("Fig_8710").Value)
            End If
            DRowTotalCurYr("ScheduleCYLA_Id") = Val("28")
            DTColTotalCurYr.Rows.Add(DRowTotalCurYr)

            ' Unlike the totals row, the set-off totals are written even when zero. The business
            ' column is skipped from 2018, matching the per-head BusLossSetoff rule.
            DRowTotalLossSetOff = DTcolTotalLossSetOff.NewRow
            DRowTotalLossSetOff("TotHPlossCurYrSetoff") = Val(rs.Fields("Fig_totalloss_2").Value)
            If Val(Mid(Glyear, 1, 4)) < 2018 Then DRowTotalLossSetOff("TotBusLossSetoff") = Val(rs.Fields("Fig_totalloss_3").Value)
            DRowTotalLossSetOff("TotOthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_totalloss_4").Value)
            DRowTotalLossSetOff("ScheduleCYLA_Id") = Val("28")
            DTcolTotalLossSetOff.Rows.Add(DRowTotalLossSetOff)

            ' The remaining-loss row follows the same pattern, from the Fig_loss_ fields 2, 3 and
            ' 4, with the business balance dropped from 2018.
            DRowLossRemAftSetOff = DTColLossRemAftSetOff.NewRow
            DRowLossRemAftSetOff("BalHPlossCurYrAftSetoff") = Val(rs.Fields("Fig_loss_2").Value)
            If Val(Mid(Glyear, 1, 4)) < 2018 Then DRowLossRemAftSetOff("BalBusLossAftSetoff") = Val(rs.Fields("Fig_loss_3").Value)
            DRowLossRemAftSetOff("BalOthSrcLossNoRaceHorseAftSetoff") = Val(rs.Fields("Fig_loss_4").Value)
            DRowLossRemAftSetOff("ScheduleCYLA_Id") = Val("28")
            DTColLossRemAftSetOff.Rows.Add(DRowLossRemAftSetOff)

        End If
        ' This is reached on both paths: with no record only the root row was added, but the
        ' recordset was opened in either case and is closed here.
        rs.Close()
        rs = Nothing
    End Sub

End Class
