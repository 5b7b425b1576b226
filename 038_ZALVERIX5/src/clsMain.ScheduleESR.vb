' Turns the ret_DEP1 rows of type ESR for the current code into a fixed tree of linked rows in the
' caller's DataSet. The tree has one ScheduleESR row, one DeductionUs35 row under it, and beneath
' that a TotUs35 row plus one section row per recognised DESCR heading, each paired with a
' DeductUs35 amount row. Rows are tied together by hard-coded Id values, so every call writes the
' same Ids. The recordset is read twice: first to sum FIG_1 to FIG_3 for the totals, then to emit
' per-heading rows. The class-level glcode, con and GlYear must be set before the call, and the
' DataSet must already hold every named table.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data.OleDb

Imports System.Security.Cryptography
Imports System.Math

Partial Public Class clsMain


    ''' <summary>
    ''' Only adds rows and never clears the target tables, so two calls on one DataSet repeat every
    ''' row with the same Ids. When no matching record exists it returns without touching das.
    ''' </summary>
    Public Sub ScheduleESR_Details(ByRef das As DataSet)

        Dim rs As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real number of rows, which the zero
        ' check below relies on.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in glcode are doubled so a code such as AB'C stays inside the string
        ' literal; ORDER BY SLNO fixes the order in which section rows are appended.
        rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(glcode), "'", "''") & "' AND D_TYPE='ESR' ORDER BY SLNO", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)


        If rs.RecordCount = 0 Then
            rs.Close()
            rs = Nothing
            Exit Sub
        Else

            Dim slno As Double = 17

            Dim row As DataRow

            Dim DtableScheduleESR As DataTable
            Dim rowScheduleESR As DataRow
            DtableScheduleESR = New DataTable
            ' das.Tables gives Nothing for a name it does not hold, so each of these tables must
            ' already exist or the first NewRow on it fails.
            DtableScheduleESR = das.Tables("ScheduleESR")


            Dim DtableDeductionUs35 As DataTable
            Dim rowDeductionUs35 As DataRow
            DtableDeductionUs35 = New DataTable
            DtableDeductionUs35 = das.Tables("DeductionUs35")

            Dim DtableSection35_1_i As DataTable
            Dim rowSection35_1_i As DataRow
            DtableSection35_1_i = New DataTable
            DtableSection35_1_i = das.Tables("Section35_1_i")

            Dim DtableDeductUs35 As DataTable
            DtableDeductUs35 = New DataTable
            DtableDeductUs35 = das.Tables("DeductUs35")

            Dim DtableSection35_1_ii As DataTable
            Dim rowSection35_1_ii As DataRow
            DtableSection35_1_ii = New DataTable
            DtableSection35_1_ii = das.Tables("Section35_1_ii")

            Dim DtableSection35_1_iii As DataTable
            Dim rowSection35_1_iii As DataRow
            DtableSection35_1_iii = New DataTable
            DtableSection35_1_iii = das.Tables("Section35_1_iii")

            Dim DtableSection35_1_iv As DataTable
            Dim rowSection35_1_iv As DataRow
            DtableSection35_1_iv = New DataTable
            DtableSection35_1_iv = das.Tables("Section35_1_iv")

            Dim DtableSection35_1_iia As DataTable
            Dim rowSection35_1_iia As DataRow
            DtableSection35_1_iia = New DataTable
            DtableSection35_1_iia = das.Tables("Section35_1_iia")

            Dim DtableSection35_CCC As DataTable
            Dim rowSection35_CCC As DataRow
            DtableSection35_CCC = New DataTable
            DtableSection35_CCC = das.Tables("Section35_CCC")

            Dim DtableSection35_CCD As DataTable
            Dim rowSection35_CCD As DataRow
            DtableSection35_CCD = New DataTable
            DtableSection35_CCD = das.Tables("Section35_CCD")

            Dim DtableSection35_2AA As DataTable
            Dim rowSection35_2AA As DataRow
            DtableSection35_2AA = New DataTable
            DtableSection35_2AA = das.Tables("Section35_2AA")

            Dim DtableSection35_2AB As DataTable
            Dim rowSection35_2AB As DataRow
            DtableSection35_2AB = New DataTable
            DtableSection35_2AB = das.Tables("Section35_2AB")

            Dim DTableTotUs35 As DataTable
            Dim rowTotUs35 As DataRow
            DTableTotUs35 = New DataTable
            DTableTotUs35 = das.Tables("TotUs35")

            'ScheduleESR
            Dim totFig1 As Double = 0
            Dim totFig2 As Double = 0
            Dim totFig3 As Double = 0

            ' 926 is the root Id; DeductionUs35 row 927 points back to it, and every section and
            ' TotUs35 row below points to 927.
            rowScheduleESR = DtableScheduleESR.NewRow
            rowScheduleESR("ScheduleESR_Id") = Val("926")
            rowScheduleESR("ZALVERIX5_Id") = Val("1")
            DtableScheduleESR.Rows.Add(rowScheduleESR)

            'DeductionUs35
            rowDeductionUs35 = DtableDeductionUs35.NewRow
            rowDeductionUs35("DeductionUs35_Id") = Val("927")
            rowDeductionUs35("ScheduleESR_Id") = Val("926")
            DtableDeductionUs35.Rows.Add(rowDeductionUs35)

            ' First pass builds the totals only. Appending "" turns a DBNull field into an empty
            ' string, which Val reads as 0; e.g. FIG_1 values "1500", null and "250.5" sum to
            ' 1750.5. Val stops at the first character it cannot parse, so "1,200" adds 1.
            rs.MoveFirst()
            While rs.EOF = False

                totFig1 = totFig1 + Val(rs.Fields("FIG_1").Value & "")
                totFig2 = totFig2 + Val(rs.Fields("FIG_2").Value & "")
                totFig3 = totFig3 + Val(rs.Fields("FIG_3").Value & "")

                rs.MoveNext()
            End While


            'TotUs35
            rowTotUs35 = DTableTotUs35.NewRow
            ' The totals pair is written before any section pair, so the first DeductUs35 row from
            ' this call holds the sums and carries TotUs35_Id 934 instead of a section Id.
            rowTotUs35("TotUs35_Id") = Val("934")
            rowTotUs35("DeductionUs35_Id") = Val("927")
            DTableTotUs35.Rows.Add(rowTotUs35)
            'DeductUs35
            row = DtableDeductUs35.NewRow
            row("AmtDebPL") = Val(totFig1)
            row("AmtUs35Allowable") = Val(totFig2)
            row("ExcessAmtOverDebPL") = Val(totFig3)
            row("TotUs35_Id") = Val("934")
            DtableDeductUs35.Rows.Add(row)

            ' Second pass rewinds the static cursor; every record already went into the totals,
            ' but only those whose DESCR matches one of the six headings below also get rows of
            ' their own.
            rs.MoveFirst()

            While rs.EOF = False
                Dim mainhead As String
                ' Trim and UCase make the match ignore case and surrounding spaces, so " 35(1)(i)
                ' " selects the 35(1)(I) branch; any other text adds nothing here.
                mainhead = UCase(Trim(rs.Fields("DESCR").Value & ""))

                ' Each branch adds a section row with its fixed Id (928 to 933) under 927, plus a
                ' DeductUs35 row with that record's own three figures linked by the same Id. A
                ' heading that appears twice yields two section rows sharing one Id.
                If mainhead = "35(1)(I)" Then

                    rowSection35_1_i = DtableSection35_1_i.NewRow
                    rowSection35_1_i("Section35_1_i_Id") = Val("928")
                    rowSection35_1_i("DeductionUs35_Id") = Val("927")
                    DtableSection35_1_i.Rows.Add(rowSection35_1_i)
                    'DeductUs35

                    row = DtableDeductUs35.NewRow
                    ' Figures are parsed exactly as in the totals pass, so each section row
                    ' matches its share of the totals.
                    row("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    row("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    row("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    row("Section35_1_i_Id") = Val("928")
                    DtableDeductUs35.Rows.Add(row)


                ElseIf mainhead = "35(1)(II)" Then

                    rowSection35_1_ii = DtableSection35_1_ii.NewRow
                    rowSection35_1_ii("Section35_1_ii_Id") = Val("929")
                    rowSection35_1_ii("DeductionUs35_Id") = Val("927")
                    DtableSection35_1_ii.Rows.Add(rowSection35_1_ii)

                    row = DtableDeductUs35.NewRow
                    row("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    row("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    row("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    row("Section35_1_ii_Id") = Val("929")

                    DtableDeductUs35.Rows.Add(row)

                ElseIf mainhead = "35(1)(III)" Then

                    rowSection35_1_iii = DtableSection35_1_iii.NewRow
                    rowSection35_1_iii("Section35_1_iii_Id") = Val("930")
                    rowSection35_1_iii("DeductionUs35_Id") = Val("927")
                    DtableSection35_1_iii.Rows.Add(rowSection35_1_iii)


                    row = DtableDeductUs35.NewRow
                    row("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    row("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    row("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    row("Section35_1_iii_Id") = Val("930")

                    DtableDeductUs35.Rows.Add(row)


                ElseIf mainhead = "35(1)(IV)" Then

                    rowSection35_1_iv = DtableSection35_1_iv.NewRow
                    rowSection35_1_iv("Section35_1_iv_Id") = Val("931")

                    rowSection35_1_iv("DeductionUs35_Id") = Val("927")
                    DtableSection35_1_iv.Rows.Add(rowSection35_1_iv)


                    row = DtableDeductUs35.NewRow
                    row("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    row("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    row("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    row("Section35_1_iv_Id") = Val("931")

                    DtableDeductUs35.Rows.Add(row)


                ElseIf mainhead = "35(2AA)" Then

                    rowSection35_2AA = DtableSection35_2AA.NewRow
                    rowSection35_2AA("Section35_2AA_Id") = Val("932")
                    rowSection35_2AA("DeductionUs35_Id") = Val("927")
                    DtableSection35_2AA.Rows.Add(rowSection35_2AA)

                    row = DtableDeductUs35.NewRow
                    row("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    row("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    row("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    row("Section35_2AA_Id") = Val("932")
                    DtableDeductUs35.Rows.Add(row)


                ElseIf mainhead = "35(2AB)" Then

                    rowSection35_2AB = DtableSection35_2AB.NewRow
                    rowSection35_2AB("Section35_2AB_Id") = Val("933")
                    rowSection35_2AB("DeductionUs35_Id") = Val("927")
                    DtableSection35_2AB.Rows.Add(rowSection35_2AB)


                    row = DtableDeductUs35.NewRow
                    row("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    row("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    row("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    row("Section35_2AB_Id") = Val("933")

                    DtableDeductUs35.Rows.Add(row)


                End If


                rs.MoveNext()
                slno = slno + 1
            End While

            ' The recordset is released here because the remaining rows depend on the year alone.
            rs.Close()
            rs = Nothing

            ' Only the first four characters of GlYear are read: "2015-16" gives 2015 and adds the
            ' three blocks below, "2013-14" gives 2013 and skips them, and an empty GlYear gives
            ' 0.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then

                ' For such years the sections with Ids 950, 951 and 952 are added with zero
                ' amounts whether or not any ESR record names them, and they take no part in the
                ' totals row.
                rowSection35_1_iia = DtableSection35_1_iia.NewRow
                rowSection35_1_iia("Section35_1_iia_Id") = Val("950")
                rowSection35_1_iia("DeductionUs35_Id") = Val("927")
                DtableSection35_1_iia.Rows.Add(rowSection35_1_iia)


                row = DtableDeductUs35.NewRow
                row("AmtDebPL") = 0
                row("AmtUs35Allowable") = 0
                row("ExcessAmtOverDebPL") = 0
                row("Section35_1_iia_Id") = Val("950")
                DtableDeductUs35.Rows.Add(row)

                'Section35_CCC
                rowSection35_CCC = DtableSection35_CCC.NewRow
                rowSection35_CCC("Section35_ccc_Id") = Val("951")
                rowSection35_CCC("DeductionUs35_Id") = Val("927")
                DtableSection35_CCC.Rows.Add(rowSection35_CCC)

                row = DtableDeductUs35.NewRow
                row("AmtDebPL") = 0
                row("AmtUs35Allowable") = 0
                row("ExcessAmtOverDebPL") = 0
                row("Section35_ccc_Id") = Val("951")
                DtableDeductUs35.Rows.Add(row)

                'Section35_CCD
                rowSection35_CCD = DtableSection35_CCD.NewRow
                rowSection35_CCD("Section35_ccd_Id") = Val("952")
                rowSection35_CCD("DeductionUs35_Id") = Val("927")
                DtableSection35_CCD.Rows.Add(rowSection35_CCD)


                row = DtableDeductUs35.NewRow
                row("AmtDebPL") = 0
                row("AmtUs35Allowable") = 0
                row("ExcessAmtOverDebPL") = 0
                row("Section35_ccd_Id") = Val("952")
                DtableDeductUs35.Rows.Add(row)

            End If
        End If

    End Sub


End Class
