' Builds the Schedule CFL part of a caller-supplied DataSet from the single ret_cfloss database
' row whose code matches Glcode. The method opens an ADO recordset on the shared connection con
' and reads the first row. It adds one ScheduleCFL row, then for each of eight earlier years with
' any non-zero amount a parent row plus a CarryFwdLossDetail child row, and then four summary
' parent rows, each with a LossSummaryDetail child row. Every row uses a fixed numeric id, and
' children point to their parent through that id. The first four characters of GlYear decide which
' columns are added and filled.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.io
Imports System.Security.Cryptography



Partial Public Class clsMain


    ''' <summary>
    ''' Fills das in place; the tables named below, such as ScheduleCFL, CarryFwdLossDetail and
    ''' LossSummaryDetail, must already exist in it, or the lookup by name returns Nothing and the
    ''' NewRow call fails. Glcode, GlYear, con, MdaDate and Loss1 to Loss4 are members of clsMain,
    ''' and Loss1 to Loss4 are the only state this method writes outside das. The fig_ field names
    ''' follow one pattern, a figure letter or number and then a period suffix: 0 and 7 down to 1
    ''' for the year rows, and tot, SET, 8 and cf for the four summary rows.
    ''' </summary>
    Public Sub ScheduleCFL_Details_2008(ByRef das As DataSet)

        '' SCHEDULE CFL
        Dim dtCFLossDetail As DataTable
        Dim drCFLossDetail As DataRow
        ' Client-side static recordset that holds the matching ret_cfloss row; it is closed in the
        ' Finally block at the end of the method.
        Dim rsCFLossDetail As ADODB.Recordset
        Dim dtLossSummaryDetail As DataTable
        Dim drLossSummaryDetail As DataRow
        Dim dtTotalOfBFLossesEarlierYrs As DataTable
        Dim drTotalOfBFLossesEarlierYrs As DataRow
        Dim dtAdjTotBFLossInBFLA As DataTable
        Dim drAdjTotBFLossInBFLA As DataRow
        Dim dtCurrentAYloss As DataTable
        Dim drCurrentAYloss As DataRow
        Dim dtTotalLossCFSummary As DataTable
        Dim drTotalLossCFSummary As DataRow
        Dim dtScheduleCFL As DataTable
        Dim drScheduleCFL As DataRow
        Dim dtLossCFFromPrev8thYearFromAY As DataTable
        Dim drLossCFFromPrev8thYearFromAY As DataRow
        Dim dtLossCFFromPrev7thYearFromAY As DataTable
        Dim drLossCFFromPrev7thYearFromAY As DataRow
        Dim dtLossCFFromPrev6thYearFromAY As DataTable
        Dim drLossCFFromPrev6thYearFromAY As DataRow
        Dim dtLossCFFromPrev5thYearFromAY As DataTable
        Dim drLossCFFromPrev5thYearFromAY As DataRow
        Dim dtLossCFFromPrev4thYearFromAY As DataTable
        Dim drLossCFFromPrev4thYearFromAY As DataRow
        Dim dtLossCFFromPrev3rdYearFromAY As DataTable
        Dim drLossCFFromPrev3rdYearFromAY As DataRow
        Dim dtLossCFFromPrev2ndYearFromAY As DataTable
        Dim drLossCFFromPrev2ndYearFromAY As DataRow
        Dim dtLossCFFromPrevYrToAY As DataTable
        Dim drLossCFFromPrevYrToAY As DataRow

        ' Val(Mid(GlYear, 1, 4)) reads the leading year number, e.g. "2019-20" gives 2019.
        ' Columns.Add throws if a column of that name is already there, so for 2019 and later this
        ' method can run only once against a given DataSet. The new columns are unsigned, so every
        ' value later written to them must be zero or positive.
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            das.Tables("CarryFwdLossDetail").Columns.Add("HPLossCF", Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("BusLossOthThanSpecLossCF", Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("STCGLossCF", Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("LTCGLossCF", Type.GetType("System.UInt64"))
        End If
        'The columns(Table) in the CarryFwdLossDetail DataSet, corresponding to the criteria
        dtCFLossDetail = New DataTable
        ' Every year block below adds its detail row to this one table and tells the rows apart
        ' only by which parent id column is set.
        dtCFLossDetail = das.Tables("CarryFwdLossDetail")



        rsCFLossDetail = New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real number of rows, which the If
        ' below depends on; a server-side forward-only cursor can report -1 instead.
        rsCFLossDetail.CursorLocation = CursorLocationEnum.adUseClient
        ' Quotes in the code are doubled so the value stays inside the SQL literal, e.g. a code
        ' A'B is sent as 'A''B'. Open sits before Try, so if Open fails the error goes to the
        ' caller and the Finally block does not run.
        rsCFLossDetail.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' The Finally block closes the recordset however this block ends, whether a field name is
        ' missing, a conversion fails or no row matched.
        Try
        ' With no matching row nothing is added to any table, not even ScheduleCFL. With more than
        ' one match only the first row is read.
        If rsCFLossDetail.RecordCount > 0 Then

            rsCFLossDetail.MoveFirst()
            ' Reused for every detail row; each assignment from NewRow gives it a fresh row of the
            ' table named at that point.
            Dim drData As DataRow

            dtScheduleCFL = New DataTable
            dtScheduleCFL = das.Tables("ScheduleCFL")
            drScheduleCFL = dtScheduleCFL.NewRow
            ' Id 33 is the parent key that every other Schedule CFL parent row below refers to.
            ' Val("33") returns a Double, and the DataColumn converts it to the column's own type
            ' on assignment.
            drScheduleCFL("ScheduleCFL_Id") = Val("33") 'PK
            drScheduleCFL("ZALVERIX5_Id") = Val("1")
            dtScheduleCFL.Rows.Add(drScheduleCFL)

            ' The year row is written only when at least one of the seven amounts is non-zero. The
            ' filing date fig_2_0 is not part of the test, so a year with only a date and no
            ' amounts produces no row.
            If Val(rsCFLossDetail.Fields("fig_7_0").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_3_0").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_b_0").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_4_0").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_t_0").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_c_0").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_9_0").Value) <> 0 Then
                dtLossCFFromPrev8thYearFromAY = New DataTable
                dtLossCFFromPrev8thYearFromAY = das.Tables("LossCFFromPrev8thYearFromAY")
                ' The parent row is added before its detail row so that the id 34 the child points
                ' to already exists in the parent table.
                drLossCFFromPrev8thYearFromAY = dtLossCFFromPrev8thYearFromAY.NewRow
                drLossCFFromPrev8thYearFromAY("LossCFFromPrev8thYearFromAY_Id") = Val("34") 'PK
                drLossCFFromPrev8thYearFromAY("ScheduleCFL_Id") = Val("33") 'FK1
                dtLossCFFromPrev8thYearFromAY.Rows.Add(drLossCFFromPrev8thYearFromAY)

                drData = dtCFLossDetail.NewRow
                ' Appending an empty string turns the field value into a string before MdaDate
                ' converts it for DateOfFiling.
                drData("DateOfFiling") = MdaDate(rsCFLossDetail.Fields("fig_2_0").Value & "")
                drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_0").Value)
                ' The remaining business loss is the b figure less the 4 and 7 figures. For
                ' example 100000, 20000 and 5000 give 75000. Val returns 0 for text that does not
                ' start with a number, so a blank figure counts as zero here.
                drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_0").Value) - Val(rsCFLossDetail.Fields("fig_4_0").Value) - Val(rsCFLossDetail.Fields("fig_7_0").Value)
                ' Before 2018 the speculative figure gets its own column. From 2018 this oldest
                ' year block and the next three drop it, while the blocks from the 4th year down
                ' keep it in Loss4 to Loss1 instead.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_0").Value)
                End If
                drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_0").Value)
                drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_0").Value)
                ' The race-horse figure is written only for years before 2018; from 2018 on it is
                ' read in the test above but stored nowhere.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_0").Value)
                End If
                drData("LossCFFromPrev8thYearFromAY_Id") = Val("34") 'FK1
                dtCFLossDetail.Rows.Add(drData)
            End If

            ' Same pattern as the block above, for suffix 7, parent id 35 and column
            ' LossCFFromPrev7thYearFromAY_Id.
            If Val(rsCFLossDetail.Fields("fig_7_7").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_3_7").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_b_7").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_4_7").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_t_7").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_c_7").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_9_7").Value) <> 0 Then
                dtLossCFFromPrev7thYearFromAY = New DataTable
                dtLossCFFromPrev7thYearFromAY = das.Tables("LossCFFromPrev7thYearFromAY")
                drLossCFFromPrev7thYearFromAY = dtLossCFFromPrev7thYearFromAY.NewRow
                drLossCFFromPrev7thYearFromAY("LossCFFromPrev7thYearFromAY_Id") = Val("35") 'PK
                drLossCFFromPrev7thYearFromAY("ScheduleCFL_Id") = Val("33") 'FK1
                dtLossCFFromPrev7thYearFromAY.Rows.Add(drLossCFFromPrev7thYearFromAY)

                drData = dtCFLossDetail.NewRow
                drData("DateOfFiling") = MdaDate(rsCFLossDetail.Fields("fig_2_7").Value & "")
                drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_7").Value)
                drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_7").Value) - Val(rsCFLossDetail.Fields("fig_4_7").Value) - Val(rsCFLossDetail.Fields("fig_7_7").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_7").Value)
                End If
                drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_7").Value)
                drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_7").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_7").Value)
                End If
                drData("LossCFFromPrev7thYearFromAY_Id") = Val("35") 'FK1
                dtCFLossDetail.Rows.Add(drData)
            End If

            ' Same pattern for suffix 6 and parent id 36.
            If Val(rsCFLossDetail.Fields("fig_7_6").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_3_6").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_b_6").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_4_6").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_t_6").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_c_6").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_9_6").Value) <> 0 Then
                dtLossCFFromPrev6thYearFromAY = New DataTable
                dtLossCFFromPrev6thYearFromAY = das.Tables("LossCFFromPrev6thYearFromAY")
                drLossCFFromPrev6thYearFromAY = dtLossCFFromPrev6thYearFromAY.NewRow
                drLossCFFromPrev6thYearFromAY("LossCFFromPrev6thYearFromAY_Id") = Val("36") 'PK
                drLossCFFromPrev6thYearFromAY("ScheduleCFL_Id") = Val("33") 'FK1
                dtLossCFFromPrev6thYearFromAY.Rows.Add(drLossCFFromPrev6thYearFromAY)

                drData = dtCFLossDetail.NewRow
                drData("DateOfFiling") = MdaDate(rsCFLossDetail.Fields("fig_2_6").Value & "")
                drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_6").Value)
                drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_6").Value) - Val(rsCFLossDetail.Fields("fig_4_6").Value) - Val(rsCFLossDetail.Fields("fig_7_6").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_6").Value)
                End If
                drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_6").Value)
                drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_6").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_6").Value)
                End If
                drData("LossCFFromPrev6thYearFromAY_Id") = Val("36") 'FK1
                dtCFLossDetail.Rows.Add(drData)
            End If

            ' Same pattern for suffix 5 and parent id 37; this is the last block without the 2014
            ' and 2018 branches that follow.
            If Val(rsCFLossDetail.Fields("fig_7_5").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_3_5").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_b_5").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_4_5").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_t_5").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_c_5").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_9_5").Value) <> 0 Then
                dtLossCFFromPrev5thYearFromAY = New DataTable
                dtLossCFFromPrev5thYearFromAY = das.Tables("LossCFFromPrev5thYearFromAY")
                drLossCFFromPrev5thYearFromAY = dtLossCFFromPrev5thYearFromAY.NewRow
                drLossCFFromPrev5thYearFromAY("LossCFFromPrev5thYearFromAY_Id") = Val("37") 'PK
                drLossCFFromPrev5thYearFromAY("ScheduleCFL_Id") = Val("33") 'FK1
                dtLossCFFromPrev5thYearFromAY.Rows.Add(drLossCFFromPrev5thYearFromAY)

                drData = dtCFLossDetail.NewRow
                drData("DateOfFiling") = MdaDate(rsCFLossDetail.Fields("fig_2_5").Value & "")
                drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_5").Value)
                drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_5").Value) - Val(rsCFLossDetail.Fields("fig_4_5").Value) - Val(rsCFLossDetail.Fields("fig_7_5").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_5").Value)
                End If
                drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_5").Value)
                drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_5").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_5").Value)
                End If
                drData("LossCFFromPrev5thYearFromAY_Id") = Val("37") 'FK1
                dtCFLossDetail.Rows.Add(drData)
            End If

            ' From this block down, each year also keeps the speculative figure from 2018 on and
            ' writes the 7 figure to its own column from 2014 on.
            If Val(rsCFLossDetail.Fields("fig_7_4").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_3_4").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_b_4").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_4_4").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_t_4").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_c_4").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_9_4").Value) <> 0 Then
                dtLossCFFromPrev4thYearFromAY = New DataTable
                dtLossCFFromPrev4thYearFromAY = das.Tables("LossCFFromPrev4thYearFromAY")
                drLossCFFromPrev4thYearFromAY = dtLossCFFromPrev4thYearFromAY.NewRow
                drLossCFFromPrev4thYearFromAY("LossCFFromPrev4thYearFromAY_Id") = Val("38") 'PK
                drLossCFFromPrev4thYearFromAY("ScheduleCFL_Id") = Val("33") 'FK1
                dtLossCFFromPrev4thYearFromAY.Rows.Add(drLossCFFromPrev4thYearFromAY)

                drData = dtCFLossDetail.NewRow
                drData("DateOfFiling") = MdaDate(rsCFLossDetail.Fields("fig_2_4").Value & "")
                drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_4").Value)
                drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_4").Value) - Val(rsCFLossDetail.Fields("fig_4_4").Value) - Val(rsCFLossDetail.Fields("fig_7_4").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_4").Value)
                Else
                    ' From 2018 the speculative figure leaves the table and goes into an XML
                    ' element string; for example fig_4_4 = 2500 gives
                    ' "<LossFrmSpecBusCF>2500</LossFrmSpecBusCF>". Loss4 is set only when this
                    ' year row is written, so otherwise it keeps whatever value it held before the
                    ' call.
                    Loss4 = "<LossFrmSpecBusCF>" & Val(rsCFLossDetail.Fields("fig_4_4").Value) & "</LossFrmSpecBusCF>"
                End If
                ' From 2014 the 7 figure, already taken out of the business loss above, is also
                ' written on its own as LossFrmSpecifiedBusCF.
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    drData("LossFrmSpecifiedBusCF") = Val(rsCFLossDetail.Fields("fig_7_4").Value)
                End If
                drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_4").Value)
                drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_4").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_4").Value)
                End If
                drData("LossCFFromPrev4thYearFromAY_Id") = Val("38") 'FK1
                dtCFLossDetail.Rows.Add(drData)
            End If


            ' Same as the 4th-year block for suffix 3 and parent id 39, with the 2018 speculative
            ' value going to Loss3.
            If Val(rsCFLossDetail.Fields("fig_7_3").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_3_3").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_b_3").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_4_3").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_t_3").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_c_3").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_9_3").Value) <> 0 Then
                dtLossCFFromPrev3rdYearFromAY = New DataTable
                dtLossCFFromPrev3rdYearFromAY = das.Tables("LossCFFromPrev3rdYearFromAY")
                drLossCFFromPrev3rdYearFromAY = dtLossCFFromPrev3rdYearFromAY.NewRow
                drLossCFFromPrev3rdYearFromAY("LossCFFromPrev3rdYearFromAY_Id") = Val("39") 'PK
                drLossCFFromPrev3rdYearFromAY("ScheduleCFL_Id") = Val("33") 'FK1
                dtLossCFFromPrev3rdYearFromAY.Rows.Add(drLossCFFromPrev3rdYearFromAY)

                drData = dtCFLossDetail.NewRow
                drData("DateOfFiling") = MdaDate(rsCFLossDetail.Fields("fig_2_3").Value & "")
                drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_3").Value)
                drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_3").Value) - Val(rsCFLossDetail.Fields("fig_4_3").Value) - Val(rsCFLossDetail.Fields("fig_7_3").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_3").Value)
                Else
                    Loss3 = "<LossFrmSpecBusCF>" & Val(rsCFLossDetail.Fields("fig_4_3").Value) & "</LossFrmSpecBusCF>"
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    drData("LossFrmSpecifiedBusCF") = Val(rsCFLossDetail.Fields("fig_7_3").Value)
                End If
                drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_3").Value)
                drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_3").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_3").Value)
                End If
                drData("LossCFFromPrev3rdYearFromAY_Id") = Val("39") 'FK1
                dtCFLossDetail.Rows.Add(drData)
            End If


            ' Same as the 4th-year block for suffix 2 and parent id 40, with the 2018 speculative
            ' value going to Loss2.
            If Val(rsCFLossDetail.Fields("fig_7_2").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_3_2").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_b_2").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_4_2").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_t_2").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_c_2").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_9_2").Value) <> 0 Then
                dtLossCFFromPrev2ndYearFromAY = New DataTable
                dtLossCFFromPrev2ndYearFromAY = das.Tables("LossCFFromPrev2ndYearFromAY")
                drLossCFFromPrev2ndYearFromAY = dtLossCFFromPrev2ndYearFromAY.NewRow
                drLossCFFromPrev2ndYearFromAY("LossCFFromPrev2ndYearFromAY_Id") = Val("40") 'PK
                drLossCFFromPrev2ndYearFromAY("ScheduleCFL_Id") = Val("33") 'FK1
                dtLossCFFromPrev2ndYearFromAY.Rows.Add(drLossCFFromPrev2ndYearFromAY)


                drData = dtCFLossDetail.NewRow
                drData("DateOfFiling") = MdaDate(rsCFLossDetail.Fields("fig_2_2").Value & "")
                drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_2").Value)
                drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_2").Value) - Val(rsCFLossDetail.Fields("fig_4_2").Value) - Val(rsCFLossDetail.Fields("fig_7_2").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_2").Value)
                Else
                    Loss2 = "<LossFrmSpecBusCF>" & Val(rsCFLossDetail.Fields("fig_4_2").Value) & "</LossFrmSpecBusCF>"
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    drData("LossFrmSpecifiedBusCF") = Val(rsCFLossDetail.Fields("fig_7_2").Value)
                End If
                drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_2").Value)
                drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_2").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_2").Value)
                End If
                drData("LossCFFromPrev2ndYearFromAY_Id") = Val("40") 'FK1
                dtCFLossDetail.Rows.Add(drData)
            End If


            ' Most recent year, suffix 1 and parent id 41. The fields are set in a different order
            ' here, but each field is written once, so the result is the same as in the other
            ' blocks.
            If Val(rsCFLossDetail.Fields("fig_7_1").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_3_1").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_b_1").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_4_1").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_t_1").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_c_1").Value) <> 0 Or Val(rsCFLossDetail.Fields("fig_9_1").Value) <> 0 Then
                dtLossCFFromPrevYrToAY = New DataTable
                dtLossCFFromPrevYrToAY = das.Tables("LossCFFromPrevYrToAY")
                drLossCFFromPrevYrToAY = dtLossCFFromPrevYrToAY.NewRow
                drLossCFFromPrevYrToAY("LossCFFromPrevYrToAY_Id") = Val("41") 'PK
                drLossCFFromPrevYrToAY("ScheduleCFL_Id") = Val("33") 'FK1
                dtLossCFFromPrevYrToAY.Rows.Add(drLossCFFromPrevYrToAY)

                drData = dtCFLossDetail.NewRow
                drData("DateOfFiling") = MdaDate(rsCFLossDetail.Fields("fig_2_1").Value & "")
                drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_1").Value)
                drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_1").Value) - Val(rsCFLossDetail.Fields("fig_4_1").Value) - Val(rsCFLossDetail.Fields("fig_7_1").Value)
                drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_1").Value)
                drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_1").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_1").Value)
                Else
                    ' Loss1 follows the same rule as Loss2 to Loss4: it is set only when this row
                    ' is written, and only for 2018 and later.
                    Loss1 = "<LossFrmSpecBusCF>" & Val(rsCFLossDetail.Fields("fig_4_1").Value) & "</LossFrmSpecBusCF>"
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    drData("LossFrmSpecifiedBusCF") = Val(rsCFLossDetail.Fields("fig_7_1").Value)
                End If
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_1").Value)
                End If
                drData("LossCFFromPrevYrToAY_Id") = Val("41") 'FK1
                dtCFLossDetail.Rows.Add(drData)
            End If

            ' The four summary sections follow. Each is added whenever the recordset had a row,
            ' even if every figure is zero, and each gets one LossSummaryDetail child.
            dtTotalOfBFLossesEarlierYrs = New DataTable
            dtTotalOfBFLossesEarlierYrs = das.Tables("TotalOfBFLossesEarlierYrs")

            dtLossSummaryDetail = New DataTable
            dtLossSummaryDetail = das.Tables("LossSummaryDetail")
            drTotalOfBFLossesEarlierYrs = dtTotalOfBFLossesEarlierYrs.NewRow
            drTotalOfBFLossesEarlierYrs("TotalOfBFLossesEarlierYrs_Id") = Val("43") 'PK
            drTotalOfBFLossesEarlierYrs("ScheduleCFL_Id") = Val("33") 'FK1
            dtTotalOfBFLossesEarlierYrs.Rows.Add(drTotalOfBFLossesEarlierYrs)

            ' The totals row uses the tot suffix. Unlike the year rows, LossFrmSpecBusCF and
            ' OthSrcLossRaceHorseCF are written here for every year.
            drData = dtLossSummaryDetail.NewRow
            drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_tot").Value)
            ' Same rule as the year rows: the b total less the 4 and 7 totals.
            drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_tot").Value) - Val(rsCFLossDetail.Fields("fig_4_tot").Value) - Val(rsCFLossDetail.Fields("fig_7_tot").Value)
            drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_tot").Value)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drData("LossFrmSpecifiedBusCF") = Val(rsCFLossDetail.Fields("fig_7_tot").Value)
            End If
            drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_tot").Value)
            drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_tot").Value)
            drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_tot").Value)
            drData("TotalOfBFLossesEarlierYrs_Id") = Val("43") 'FK1
            dtLossSummaryDetail.Rows.Add(drData)
            ' Parent id 45 for the SET figures; its detail row is filled the same way as the
            ' totals row.
            dtAdjTotBFLossInBFLA = New DataTable
            dtAdjTotBFLossInBFLA = das.Tables("AdjTotBFLossInBFLA")
            drAdjTotBFLossInBFLA = dtAdjTotBFLossInBFLA.NewRow
            drAdjTotBFLossInBFLA("AdjTotBFLossInBFLA_Id") = Val("45") 'PK
            drAdjTotBFLossInBFLA("ScheduleCFL_Id") = Val("33") 'FK1
            dtAdjTotBFLossInBFLA.Rows.Add(drAdjTotBFLossInBFLA)

            ' SET figures; the same formula and year rule as the totals row apply.
            drData = dtLossSummaryDetail.NewRow
            drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_SET").Value)
            drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_SET").Value) - Val(rsCFLossDetail.Fields("fig_4_SET").Value) - Val(rsCFLossDetail.Fields("fig_7_SET").Value)
            drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_SET").Value)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drData("LossFrmSpecifiedBusCF") = Val(rsCFLossDetail.Fields("fig_7_set").Value)
            End If
            drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_SET").Value)
            drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_SET").Value)
            drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_set").Value)
            drData("AdjTotBFLossInBFLA_Id") = Val("45") 'FK1
            dtLossSummaryDetail.Rows.Add(drData)

            ' The current-year row uses suffix 8 and parent id 42. Ids are not in row order, so
            ' the parent is identified by the id column, not by position.
            dtCurrentAYloss = New DataTable
            dtCurrentAYloss = das.Tables("CurrentAYloss")
            drCurrentAYloss = dtCurrentAYloss.NewRow
            drCurrentAYloss("CurrentAYloss_Id") = Val("42") 'PK
            drCurrentAYloss("ScheduleCFL_Id") = Val("33") 'FK1
            dtCurrentAYloss.Rows.Add(drCurrentAYloss)

            drData = dtLossSummaryDetail.NewRow
            drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_8").Value)
            drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_8").Value) - Val(rsCFLossDetail.Fields("fig_4_8").Value) - Val(rsCFLossDetail.Fields("fig_7_8").Value)
            drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_8").Value)
            ' Years 2012 and 2013 take the specified-business figure from fig_sp35_8. The 2014
            ' check below overwrites it with fig_7_8, so for 2016 only fig_7_8 is kept, and before
            ' 2012 the column is left unset.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                drData("LossFrmSpecifiedBusCF") = Val(rsCFLossDetail.Fields("fig_sp35_8").Value)
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drData("LossFrmSpecifiedBusCF") = Val(rsCFLossDetail.Fields("fig_7_8").Value)

            End If
            drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_8").Value)
            drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_8").Value)
            drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_8").Value)
            drData("CurrentAYloss_Id") = Val("42") 'FK1
            dtLossSummaryDetail.Rows.Add(drData)

            ' Parent id 46 for the carry-forward totals, using the cf suffix.
            dtTotalLossCFSummary = New DataTable
            dtTotalLossCFSummary = das.Tables("TotalLossCFSummary")
            drTotalLossCFSummary = dtTotalLossCFSummary.NewRow
            drTotalLossCFSummary("TotalLossCFSummary_Id") = Val("46") 'PK
            drTotalLossCFSummary("ScheduleCFL_Id") = Val("33") 'FK1
            dtTotalLossCFSummary.Rows.Add(drTotalLossCFSummary)


            drData = dtLossSummaryDetail.NewRow
            drData("HPLossCF") = Val(rsCFLossDetail.Fields("fig_3_cf").Value)
            drData("BusLossOthThanSpecLossCF") = Val(rsCFLossDetail.Fields("fig_b_cf").Value) - Val(rsCFLossDetail.Fields("fig_4_cf").Value) - Val(rsCFLossDetail.Fields("fig_7_cf").Value)
            drData("LossFrmSpecBusCF") = Val(rsCFLossDetail.Fields("fig_4_cf").Value)
            ' Same two-step choice as the current-year row: fig_sp35_cf for 2012 and 2013, then
            ' fig_7_cf from 2014 on.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                drData("LossFrmSpecifiedBusCF") = Val(rsCFLossDetail.Fields("fig_sp35_cf").Value)
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drData("LossFrmSpecifiedBusCF") = Val(rsCFLossDetail.Fields("fig_7_cf").Value)
            End If
            drData("STCGLossCF") = Val(rsCFLossDetail.Fields("fig_t_cf").Value)
            drData("LTCGLossCF") = Val(rsCFLossDetail.Fields("fig_c_cf").Value)
            drData("OthSrcLossRaceHorseCF") = Val(rsCFLossDetail.Fields("fig_9_cf").Value)
            drData("TotalLossCFSummary_Id") = Val("46") 'FK1
            dtLossSummaryDetail.Rows.Add(drData)
        End If
        Finally
        ' Runs even when no row matched or a field access above threw, so the recordset is closed
        ' before the method leaves.
        rsCFLossDetail.Close()
        rsCFLossDetail = Nothing
        End Try

    End Sub


End Class
