' Builds the current-year loss set-off schedule inside the DataSet from one saved ret_curloss
' record, looked up by Glcode, and from efile rows that hold figures for each capital gain band. A
' ScheduleCYLA parent row with id 28 is added first. Each income head then gets a row in its own
' table carrying ScheduleCYLA_Id 28, followed by one IncCYLA row with that head's five figures
' and, where the year allows, the head's id as its link. The year comes from the first four
' characters of GlYear. Cut-offs at 2012, 2014 and 2018 decide which head tables get rows, which
' link ids are set and whether business figures are netted. Rows for totals, set-off totals and
' remaining losses close the schedule.
Option Strict Off
Option Explicit On

Partial Public Class clsMain
    Public Sub ScheduleCYLA_Details(ByRef das As DataSet)
        ' Val reads only the leading digits, so a GlYear of "2018-19" gives 2018, and a value with
        ' no leading digits gives 0, which falls into every before-2012 branch. Adding a column
        ' whose name already exists throws, so for 2018 onward this method can run only once on a
        ' given DataSet.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            das.Tables("IncCYLA").Columns.Add("BusLossSetoff", Type.GetType("System.UInt64"))
        End If

        ' Each local is pointed at the DataSet's own table, so every row added below lands in das.
        ' Every named table must already exist: a missing name yields Nothing, and the first
        ' NewRow on it fails.
        Dim dt_STCG15Per As New DataTable
        dt_STCG15Per = das.Tables("STCG15Per")
        Dim dr_STCG15Per As DataRow

        Dim dt_STCG30Per As New DataTable
        dt_STCG30Per = das.Tables("STCG30Per")
        Dim dr_STCG30Per As DataRow

        Dim dt_STCGAppRate As New DataTable
        dt_STCGAppRate = das.Tables("STCGAppRate")
        Dim dr_STCGAppRate As DataRow

        Dim dt_LTCG10Per As New DataTable
        dt_LTCG10Per = das.Tables("LTCG10Per")
        Dim dr_LTCG10Per As DataRow

        Dim dt_LTCG20Per As New DataTable
        dt_LTCG20Per = das.Tables("LTCG20Per")
        Dim dr_LTCG20Per As DataRow

        Dim dt_ScheduleCYLA As New DataTable
        dt_ScheduleCYLA = das.Tables("ScheduleCYLA")
        Dim dr_ScheduleCYLA As DataRow

        Dim dt_Salary As New DataTable
        dt_Salary = das.Tables("Salary")
        Dim dr_Salary As DataRow

        Dim dt_IncCYLA As New DataTable
        dt_IncCYLA = das.Tables("IncCYLA")
        Dim dr_IncCYLA As DataRow

        Dim dt_HP As New DataTable
        dt_HP = das.Tables("HP")
        Dim dr_HP As DataRow

        Dim dt_BusProfInclSpecProf As New DataTable
        dt_BusProfInclSpecProf = das.Tables("BusProfInclSpecProf")
        Dim dr_BusProfInclSpecProf As DataRow

        Dim dt_BusProfExclSpecProf As New DataTable
        dt_BusProfExclSpecProf = das.Tables("BusProfExclSpecProf")
        Dim dr_BusProfExclSpecProf As DataRow

        Dim dt_SpeculativeInc As New DataTable
        dt_SpeculativeInc = das.Tables("SpeculativeInc")
        Dim dr_SpeculativeInc As DataRow

        Dim dt_SpecifiedInc As New DataTable
        dt_SpecifiedInc = das.Tables("SpecifiedInc")
        Dim dr_SpecifiedInc As DataRow

        Dim dt_STCG As New DataTable
        dt_STCG = das.Tables("STCG")
        Dim dr_STCG As DataRow

        Dim dt_LTCG As New DataTable
        dt_LTCG = das.Tables("LTCG")
        Dim dr_LTCG As DataRow

        Dim dt_OthSrcInclRaceHorse As New DataTable
        dt_OthSrcInclRaceHorse = das.Tables("OthSrcInclRaceHorse")
        Dim dr_OthSrcInclRaceHorse As DataRow

        Dim dt_OthSrcExclRaceHorse As New DataTable
        dt_OthSrcExclRaceHorse = das.Tables("OthSrcExclRaceHorse")
        Dim dr_OthSrcExclRaceHorse As DataRow

        Dim dt_OthSrcRaceHorse As New DataTable
        dt_OthSrcRaceHorse = das.Tables("OthSrcRaceHorse")
        Dim dr_OthSrcRaceHorse As DataRow

        Dim dt_TotalCurYr As New DataTable
        dt_TotalCurYr = das.Tables("TotalCurYr")
        Dim dr_TotalCurYr As DataRow
        Dim dt_TotalLossSetOff As New DataTable
        dt_TotalLossSetOff = das.Tables("TotalLossSetOff")
        Dim dr_TotalLossSetOff As DataRow
        Dim dt_LossRemAftSetOff As New DataTable
        dt_LossRemAftSetOff = das.Tables("LossRemAftSetOff")
        Dim dr_LossRemAftSetOff As DataRow

        ' The parent row is added whether or not a ret_curloss record exists. Its second column
        ' name is built from ITRNO, so the table must have a column named ITRNO followed by _Id.
        dr_ScheduleCYLA = dt_ScheduleCYLA.NewRow
        dr_ScheduleCYLA("ScheduleCYLA_Id") = Val("28")
        dr_ScheduleCYLA(ITRNO & "_Id") = Val("1")
        dt_ScheduleCYLA.Rows.Add(dr_ScheduleCYLA)

        ' Client-side cursors make RecordCount return the real row count, which the test below
        ' relies on. rs holds the summary record, and rs1 is reused for each efile lookup.
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The code is trimmed and each quote in it is doubled so it stays inside the SQL literal;
        ' for example AB'C becomes 'AB''C'.
        rs.Open("select * from ret_curloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no record, only the parent row is added and control goes straight to closing rs.
        ' When several records match, only the first is ever read.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            'SALARY
            dr_Salary = dt_Salary.NewRow
            ' The head row and its IncCYLA figures share id 281. The same pairing, head row first
            ' and its figures row second, repeats for the other heads below.
            dr_Salary("Salary_Id") = Val("281")
            dr_Salary("ScheduleCYLA_Id") = Val("28")
            dt_Salary.Rows.Add(dr_Salary)

            dr_IncCYLA = dt_IncCYLA.NewRow
            ' Field suffixes follow one pattern for every head: _1 goes to
            ' IncOfCurYrUnderThatHead, _2 to HPlossCurYrSetoff, _3 to BusLossSetoff, _4 to
            ' OthSrcLossNoRaceHorseSetoff and _5 to IncOfCurYrAfterSetOff. Salary reads no _3
            ' field, so its BusLossSetoff stays unset.
            dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_sal_1").Value)
            dr_IncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_sal_2").Value)
            dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_sal_4").Value)
            dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_sal_5").Value)
            dr_IncCYLA("Salary_Id") = Val("281")
            dt_IncCYLA.Rows.Add(dr_IncCYLA)


            'INCOME FROM HOUSE PROPERTY
            dr_HP = dt_HP.NewRow
            dr_HP("HP_Id") = Val("282")
            dr_HP("ScheduleCYLA_Id") = Val("28")
            dt_HP.Rows.Add(dr_HP)

            ' This head reads _3 into BusLossSetoff but reads no _2 field, so HPlossCurYrSetoff is
            ' left unset here.
            dr_IncCYLA = dt_IncCYLA.NewRow
            dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_1_1").Value)
            dr_IncCYLA("BusLossSetoff") = Val(rs.Fields("Fig_1_3").Value)
            dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_1_4").Value)
            dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_1_5").Value)
            dr_IncCYLA("HP_Id") = Val("282")
            dt_IncCYLA.Rows.Add(dr_IncCYLA)

            'INCOME FROM BUSINESS AND PROFESSION

            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                ' Before 2012 the business head goes to BusProfInclSpecProf. From 2012 it goes to
                ' BusProfExclSpecProf, and SpeculativeInc and SpecifiedInc rows are added beside
                ' it; the main business head uses id 283 on both paths.
                dr_BusProfInclSpecProf = dt_BusProfInclSpecProf.NewRow
                dr_BusProfInclSpecProf("BusProfInclSpecProf_Id") = Val("283")
                dr_BusProfInclSpecProf("ScheduleCYLA_Id") = Val("28")
                dt_BusProfInclSpecProf.Rows.Add(dr_BusProfInclSpecProf)
            Else
                dr_BusProfExclSpecProf = dt_BusProfExclSpecProf.NewRow
                dr_BusProfExclSpecProf("BusProfExclSpecProf_ID") = Val("283")
                dr_BusProfExclSpecProf("ScheduleCYLA_Id") = Val("28")
                dt_BusProfExclSpecProf.Rows.Add(dr_BusProfExclSpecProf)

                dr_SpeculativeInc = dt_SpeculativeInc.NewRow
                ' The SpeculativeInc and SpecifiedInc rows always get ScheduleCYLA_Id 28, but
                ' their own ids 293 and 294 are set only for 2012 and 2013. From 2014 these rows
                ' and their IncCYLA rows carry no head id.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    dr_SpeculativeInc("SpeculativeInc_ID") = Val("293")
                End If
                dr_SpeculativeInc("ScheduleCYLA_Id") = Val("28")
                dt_SpeculativeInc.Rows.Add(dr_SpeculativeInc)

                dr_SpecifiedInc = dt_SpecifiedInc.NewRow
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    dr_SpecifiedInc("SpecifiedInc_ID") = Val("294")
                End If
                dr_SpecifiedInc("ScheduleCYLA_Id") = Val("28")
                dt_SpecifiedInc.Rows.Add(dr_SpecifiedInc)

                dr_IncCYLA = dt_IncCYLA.NewRow
                ' From 2014 the _3 figure is subtracted from the head income and BusLossSetoff is
                ' forced to 0. With Fig_sp_1 at 50000 and Fig_sp_3 at 12000, the row shows 38000
                ' and 0; for 2012 or 2013 it keeps 50000 and 12000 in separate columns.
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_sp_1").Value) - Val(rs.Fields("Fig_sp_3").Value)
                    dr_IncCYLA("BusLossSetoff") = 0
                Else
                    dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_sp_1").Value)
                    dr_IncCYLA("BusLossSetoff") = Val(rs.Fields("Fig_sp_3").Value)
                End If
                dr_IncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_sp_2").Value)
                dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_sp_4").Value)
                dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_sp_5").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    dr_IncCYLA("SpeculativeInc_ID") = Val("293")
                End If
                dt_IncCYLA.Rows.Add(dr_IncCYLA)

                dr_IncCYLA = dt_IncCYLA.NewRow
                ' The same netting rule as the row above is applied here to the sp35 figures, with
                ' the link id 294 set only before 2014.
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_sp35_1").Value) - Val(rs.Fields("Fig_sp35_3").Value)
                    dr_IncCYLA("BusLossSetoff") = 0
                Else
                    dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_sp35_1").Value)
                    dr_IncCYLA("BusLossSetoff") = Val(rs.Fields("Fig_sp35_3").Value)
                End If
                dr_IncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_sp35_2").Value)
                dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_sp35_4").Value)
                dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_sp35_5").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    dr_IncCYLA("SpecifiedInc_ID") = Val("294")
                End If
                dt_IncCYLA.Rows.Add(dr_IncCYLA)

            End If


            ' This IncCYLA row belongs to the main business head with id 283. From 2014 it
            ' subtracts Fig_2_3 from Fig_2_1, so 90000 and 15000 give 75000. Before 2014 Fig_2_1
            ' is kept as is. This row never writes BusLossSetoff.
            dr_IncCYLA = dt_IncCYLA.NewRow
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_2_1").Value) - Val(rs.Fields("Fig_2_3").Value)
            Else
                dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_2_1").Value)
            End If
            dr_IncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_2_2").Value)
            dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_2_4").Value)
            dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_2_5").Value)
            ' The link column name follows the same 2012 split as the head row, so the id points
            ' at the table that actually received the head row.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                dr_IncCYLA("BusProfInclSpecProf_Id") = Val("283")
            Else
                dr_IncCYLA("BusProfExclSpecProf_ID") = Val("283")
            End If

            dt_IncCYLA.Rows.Add(dr_IncCYLA)

            'INCOME FROM STCG
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                ' Before 2014 STCG and LTCG each get a single head row. From 2014 only the
                ' rate-band rows further down are added, yet the IncCYLA rows for the Fig_3 and
                ' Fig_4 figures are still written, just without a head id.
                dr_STCG = dt_STCG.NewRow
                dr_STCG("STCG_Id") = Val("283")
                dr_STCG("ScheduleCYLA_Id") = Val("28")
                dt_STCG.Rows.Add(dr_STCG)
            End If


            dr_IncCYLA = dt_IncCYLA.NewRow
            dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_3_1").Value)
            dr_IncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_3_2").Value)
            dr_IncCYLA("BusLossSetoff") = Val(rs.Fields("Fig_3_3").Value)
            dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_3_4").Value)
            dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_3_5").Value)
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dr_IncCYLA("STCG_Id") = Val("283")
            End If
            dt_IncCYLA.Rows.Add(dr_IncCYLA)

            'INCOME FROM LTCG
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dr_LTCG = dt_LTCG.NewRow
                dr_LTCG("LTCG_Id") = Val("285")
                dr_LTCG("ScheduleCYLA_Id") = Val("28")
                dt_LTCG.Rows.Add(dr_LTCG)
            End If

            ' All five Fig_4 fields are read for every year; the LTCG_Id link is set only before
            ' 2014.
            dr_IncCYLA = dt_IncCYLA.NewRow
            dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_4_1").Value)
            dr_IncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_4_2").Value)
            dr_IncCYLA("BusLossSetoff") = Val(rs.Fields("Fig_4_3").Value)
            dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_4_4").Value)
            dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_4_5").Value)
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dr_IncCYLA("LTCG_Id") = Val("285")
            End If
            dt_IncCYLA.Rows.Add(dr_IncCYLA)

            'INCOME FROM OTHER SOURCES
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                ' The OthSrc head splits at 2012 in the same way as the business head, and both
                ' paths use id 286.
                dr_OthSrcInclRaceHorse = dt_OthSrcInclRaceHorse.NewRow
                dr_OthSrcInclRaceHorse("OthSrcInclRaceHorse_Id") = Val("286")
                dr_OthSrcInclRaceHorse("ScheduleCYLA_Id") = Val("28")
                dt_OthSrcInclRaceHorse.Rows.Add(dr_OthSrcInclRaceHorse)
            Else
                dr_OthSrcExclRaceHorse = dt_OthSrcExclRaceHorse.NewRow
                dr_OthSrcExclRaceHorse("OthSrcExclRaceHorse_Id") = Val("286")
                dr_OthSrcExclRaceHorse("ScheduleCYLA_Id") = Val("28")
                dt_OthSrcExclRaceHorse.Rows.Add(dr_OthSrcExclRaceHorse)
            End If

            ' Fig_5_4 is not read, so OthSrcLossNoRaceHorseSetoff stays unset for this head.
            ' Fig_5_3 goes into BusLossSetoff only from 2014, so that column is unset for earlier
            ' years.
            dr_IncCYLA = dt_IncCYLA.NewRow
            dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs.Fields("Fig_5_1").Value)
            dr_IncCYLA("HPlossCurYrSetoff") = Val(rs.Fields("Fig_5_2").Value)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                dr_IncCYLA("BusLossSetoff") = Val(rs.Fields("Fig_5_3").Value)
            End If
            dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs.Fields("Fig_5_5").Value)
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                dr_IncCYLA("OthSrcInclRaceHorse_Id") = Val("286")
            Else
                dr_IncCYLA("OthSrcExclRaceHorse_Id") = Val("286")
            End If
            dt_IncCYLA.Rows.Add(dr_IncCYLA)



            ' From 2012 a separate OthSrcRaceHorse head with id 287 is added. Its IncCYLA row is
            ' filled with zeros rather than with record data, and BusLossSetoff is written only
            ' from 2018, the year from which the column is added at the top of this method.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                dr_OthSrcRaceHorse = dt_OthSrcRaceHorse.NewRow
                dr_OthSrcRaceHorse("OthSrcRaceHorse_Id") = Val("287")
                dr_OthSrcRaceHorse("ScheduleCYLA_Id") = Val("28")
                dt_OthSrcRaceHorse.Rows.Add(dr_OthSrcRaceHorse)

                dr_IncCYLA = dt_IncCYLA.NewRow
                dr_IncCYLA("IncOfCurYrUnderThatHead") = 0
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    dr_IncCYLA("BusLossSetoff") = 0
                End If
                dr_IncCYLA("HPlossCurYrSetoff") = 0
                dr_IncCYLA("IncOfCurYrAfterSetOff") = 0
                dr_IncCYLA("OthSrcRaceHorse_Id") = Val("287")
                dt_IncCYLA.Rows.Add(dr_IncCYLA)
            End If

            'Capital Gain
            'A. Short Term Capital Gain Attributable to 15%
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                ' From 2014 five rate-band heads with ids 387 to 391 follow, each with its own
                ' table row and one IncCYLA row. Bands A, C, D and E take their figures from efile
                ' rows chosen by the letter in num6, while band B always gets zeros.
                dr_STCG15Per = dt_STCG15Per.NewRow()
                dr_STCG15Per("STCG15Per_Id") = Val("387")
                dr_STCG15Per("ScheduleCYLA_Id") = Val("28")
                dt_STCG15Per.Rows.Add(dr_STCG15Per)

                ' Without a matching efile row the band's figures are zero.
                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'A'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


                ' Only the first matching efile row is read, and num1 to num5 map to the same five
                ' columns as the Fig suffixes _1 to _5. Appending an empty string turns a null
                ' field into an empty string, which Val turns into 0.
                dr_IncCYLA = dt_IncCYLA.NewRow
                If Not rs1.EOF Then
                dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs1.Fields("num1").Value & "")
                dr_IncCYLA("HPlossCurYrSetoff") = Val(rs1.Fields("num2").Value & "")
                dr_IncCYLA("BusLossSetoff") = Val(rs1.Fields("num3").Value & "")
                dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs1.Fields("num4").Value & "")
                dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs1.Fields("num5").Value & "")
                Else
                dr_IncCYLA("IncOfCurYrUnderThatHead") = 0 : dr_IncCYLA("HPlossCurYrSetoff") = 0 : dr_IncCYLA("BusLossSetoff") = 0 : dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = 0 : dr_IncCYLA("IncOfCurYrAfterSetOff") = 0
                End If
                dr_IncCYLA("STCG15Per_Id") = Val("387")
                dt_IncCYLA.Rows.Add(dr_IncCYLA)
                ' rs1 must be closed before it is opened again for the next band, because an ADO
                ' recordset cannot be opened while it is already open.
                rs1.Close()

                'B.Short Term Capital Gain Attributable to 30%
                dr_STCG30Per = dt_STCG30Per.NewRow()
                dr_STCG30Per("STCG30Per_Id") = Val("388")
                dr_STCG30Per("ScheduleCYLA_Id") = Val("28")
                dt_STCG30Per.Rows.Add(dr_STCG30Per)


                ' Band B runs no query, so its five figures are zero for every code.
                dr_IncCYLA = dt_IncCYLA.NewRow
                dr_IncCYLA("IncOfCurYrUnderThatHead") = 0
                dr_IncCYLA("HPlossCurYrSetoff") = 0
                dr_IncCYLA("BusLossSetoff") = 0
                dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = 0
                dr_IncCYLA("IncOfCurYrAfterSetOff") = 0
                dr_IncCYLA("STCG30Per_Id") = Val("388")
                dt_IncCYLA.Rows.Add(dr_IncCYLA)

                'C.Short Term Capital Gain Attributable to Applicable Rate 
                dr_STCGAppRate = dt_STCGAppRate.NewRow()
                dr_STCGAppRate("STCGAppRate_Id") = Val("389")
                dr_STCGAppRate("ScheduleCYLA_Id") = Val("28")
                dt_STCGAppRate.Rows.Add(dr_STCGAppRate)

                ' This query differs from band A only in the num6 letter; the band's id 389 is
                ' written after the figures.
                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'C'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                dr_IncCYLA = dt_IncCYLA.NewRow
                If Not rs1.EOF Then
                dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs1.Fields("num1").Value & "")
                dr_IncCYLA("HPlossCurYrSetoff") = Val(rs1.Fields("num2").Value & "")
                dr_IncCYLA("BusLossSetoff") = Val(rs1.Fields("num3").Value & "")
                dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs1.Fields("num4").Value & "")
                dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs1.Fields("num5").Value & "")
                Else
                dr_IncCYLA("IncOfCurYrUnderThatHead") = 0 : dr_IncCYLA("HPlossCurYrSetoff") = 0 : dr_IncCYLA("BusLossSetoff") = 0 : dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = 0 : dr_IncCYLA("IncOfCurYrAfterSetOff") = 0
                End If
                dr_IncCYLA("STCGAppRate_Id") = Val("389")
                dt_IncCYLA.Rows.Add(dr_IncCYLA)
                rs1.Close()
                'A. Long Term Capital Gain Attributable to 10%
                dr_LTCG10Per = dt_LTCG10Per.NewRow()
                dr_LTCG10Per("LTCG10Per_Id") = Val("390")
                dr_LTCG10Per("ScheduleCYLA_Id") = Val("28")
                dt_LTCG10Per.Rows.Add(dr_LTCG10Per)

                ' Bands D and E repeat the band A pattern with the letters D and E, for ids 390
                ' and 391, each closing rs1 before the next open.
                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'D'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


                dr_IncCYLA = dt_IncCYLA.NewRow
                If Not rs1.EOF Then
                dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs1.Fields("num1").Value & "")
                dr_IncCYLA("HPlossCurYrSetoff") = Val(rs1.Fields("num2").Value & "")
                dr_IncCYLA("BusLossSetoff") = Val(rs1.Fields("num3").Value & "")
                dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs1.Fields("num4").Value & "")
                dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs1.Fields("num5").Value & "")
                Else
                dr_IncCYLA("IncOfCurYrUnderThatHead") = 0 : dr_IncCYLA("HPlossCurYrSetoff") = 0 : dr_IncCYLA("BusLossSetoff") = 0 : dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = 0 : dr_IncCYLA("IncOfCurYrAfterSetOff") = 0
                End If
                dr_IncCYLA("LTCG10Per_Id") = Val("390")
                dt_IncCYLA.Rows.Add(dr_IncCYLA)
                rs1.Close()
                'B. Long Term Capital Gain Attributable to 20%
                dr_LTCG20Per = dt_LTCG20Per.NewRow()
                dr_LTCG20Per("LTCG20Per_Id") = Val("391")
                dr_LTCG20Per("ScheduleCYLA_Id") = Val("28")
                dt_LTCG20Per.Rows.Add(dr_LTCG20Per)

                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'E'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


                dr_IncCYLA = dt_IncCYLA.NewRow
                If Not rs1.EOF Then
                dr_IncCYLA("IncOfCurYrUnderThatHead") = Val(rs1.Fields("num1").Value & "")
                dr_IncCYLA("HPlossCurYrSetoff") = Val(rs1.Fields("num2").Value & "")
                dr_IncCYLA("BusLossSetoff") = Val(rs1.Fields("num3").Value & "")
                dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = Val(rs1.Fields("num4").Value & "")
                dr_IncCYLA("IncOfCurYrAfterSetOff") = Val(rs1.Fields("num5").Value & "")
                Else
                dr_IncCYLA("IncOfCurYrUnderThatHead") = 0 : dr_IncCYLA("HPlossCurYrSetoff") = 0 : dr_IncCYLA("BusLossSetoff") = 0 : dr_IncCYLA("OthSrcLossNoRaceHorseSetoff") = 0 : dr_IncCYLA("IncOfCurYrAfterSetOff") = 0
                End If
                dr_IncCYLA("LTCG20Per_Id") = Val("391")
                dt_IncCYLA.Rows.Add(dr_IncCYLA)
                rs1.Close()
            End If

            'TOTAL OF CURRENT YRS INCOME

            dr_TotalCurYr = dt_TotalCurYr.NewRow
            ' Each total is written only when it is non-zero, so a zero figure leaves the column
            ' at its default, which is null unless the schema sets one, rather than 0. For
            ' example, a Fig_8705 of 0 leaves TotBusLoss unset, while 4500 stores 4500.
            If Val(rs.Fields("Fig_8700").Value) <> 0 Then dr_TotalCurYr("TotHPlossCurYr") = Val(rs.Fields("Fig_8700").Value)
            If Val(rs.Fields("Fig_8705").Value) <> 0 Then dr_TotalCurYr("TotBusLoss") = Val(rs.Fields("Fig_8705").Value)
            If Val(rs.Fields("Fig_8710").Value) <> 0 Then dr_TotalCurYr("TotOthSrcLossNoRaceHorse") = Val(rs.Fields("Fig_8710").Value)
            dr_TotalCurYr("ScheduleCYLA_Id") = Val("28")
            dt_TotalCurYr.Rows.Add(dr_TotalCurYr)

            'TOTAL LOSS BEING SET OFF

            dr_TotalLossSetOff = dt_TotalLossSetOff.NewRow
            ' Unlike the totals above, these set-off totals are always written, zero included.
            dr_TotalLossSetOff("TotHPlossCurYrSetoff") = Val(rs.Fields("Fig_totalloss_2").Value)
            dr_TotalLossSetOff("TotBusLossSetoff") = Val(rs.Fields("Fig_totalloss_3").Value)
            dr_TotalLossSetOff("TotOthSrcLossNoRaceHorseSetoff") = Val(rs.Fields("Fig_totalloss_4").Value)
            dr_TotalLossSetOff("ScheduleCYLA_Id") = Val("28")
            dt_TotalLossSetOff.Rows.Add(dr_TotalLossSetOff)

            'LOSS REMAINING AFTER SETOFF

            dr_LossRemAftSetOff = dt_LossRemAftSetOff.NewRow
            ' Remaining-loss balances are also written unconditionally, from the Fig_loss fields
            ' _2 to _4, in the same column order as the set-off totals.
            dr_LossRemAftSetOff("BalHPlossCurYrAftSetoff") = Val(rs.Fields("Fig_loss_2").Value)
            dr_LossRemAftSetOff("BalBusLossAftSetoff") = Val(rs.Fields("Fig_loss_3").Value)
            dr_LossRemAftSetOff("BalOthSrcLossNoRaceHorseAftSetoff") = Val(rs.Fields("Fig_loss_4").Value)
            dr_LossRemAftSetOff("ScheduleCYLA_Id") = Val("28")
            dt_LossRemAftSetOff.Rows.Add(dr_LossRemAftSetOff)
        End If
        ' Close sits outside the If, so rs is closed and released whether or not a record was
        ' found; rs1 is closed inside each band block instead.
        rs.Close()
        rs = Nothing

    End Sub
End Class
