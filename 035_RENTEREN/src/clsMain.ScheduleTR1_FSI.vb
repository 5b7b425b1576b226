' Reads the REB90 rows of ret_taxes for the current mdMain.Glcode from mdMain.con and copies them
' into tables of the passed DataSet for foreign tax relief and foreign income. Each method writes
' one summary row with Id 1 to a parent table, then one child row per record with nonzero
' last_amt, linked back by that Id. The first four characters of mdMain.GlYear pick the query and
' which columns are filled. Each recordset is walked twice, first to total and then, after
' MoveFirst, to emit child rows, and the named tables must already exist in das.
Option Strict Off
Option Explicit On

Partial Public Class clsMain

    ''' <summary>
    ''' Sums tax paid and relief into one ScheduleTR1 row, and writes one ScheduleTR row per
    ''' country; in 2013 it also writes matching TotTaxreliefClaimed rows.
    ''' </summary>
    Sub ScheduleTR1_Details(ByRef das As DataSet)
        Dim dt As New DataTable
        dt = das.Tables("ScheduleTR1")
        Dim drow As DataRow

        Dim dt1 As New DataTable
        dt1 = das.Tables("ScheduleTR")
        Dim drow1 As DataRow

        Dim dt2 As New DataTable
        dt2 = das.Tables("TotTaxreliefClaimed")
        Dim drow2 As DataRow

        ' rno numbers emitted child rows 1, 2, 3 and is the key shared by ScheduleTR and
        ' TotTaxreliefClaimed rows in 2013.
        Dim rno As Double = 1
        Dim rsJ As New ADODB.Recordset
        Dim tottax As Double = 0
        Dim tottax1 As Double = 0
        ' A client-side cursor makes RecordCount return the real row count, which the check below
        ' relies on.
        rsJ.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Val of the first four characters gives the year, so "2014-15" yields 2014; a non-numeric
        ' year yields 0 and takes the older branch. From 2013 on, rows whose rate_intt equals the
        ' string '0' are left out.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
            ' Glcode is trimmed and its single quotes doubled so it stays inside the SQL literal.
            rsJ.Open("select * from ret_taxes where rate_intt <> '0' and code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type = '" & "REB90" & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            rsJ.Open("select * from ret_taxes where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type = '" & "REB90" & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        End If
        ' With no matching rows nothing is added to any table; the recordset is just closed.
        If rsJ.RecordCount > 0 Then
            rsJ.MoveFirst()
            drow = dt.NewRow
            drow("ScheduleTR1_Id") = Val("1")
            drow(mdMain.ITRNO & "_Id") = Val("1")

            ' Before 2013 the summary row carries only its two Id columns.
            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                If Val(Mid(mdMain.GlYear, 1, 4)) < 2015 Then
                    ' For 2013 and 2014, tottax sums rate_intt over all rows and tottax1 only over
                    ' PIN "1"; rates 100 (PIN 1) and 40 give a total of 140, DTAA 100 and non-DTAA
                    ' 40.
                    Do While rsJ.EOF = False

                        tottax = tottax + Val(rsJ.Fields("rate_intt").Value & "")
                        If rsJ.Fields("PIN").Value & "" = "1" Then
                            tottax1 = tottax1 + Val(rsJ.Fields("rate_intt").Value & "")
                        End If

                        rsJ.MoveNext()
                    Loop
                    drow("TotalTaxPaidOutsideIndia") = tottax
                    ' 2013 fills the TaxPaid columns, while 2014 fills the TaxRelief columns and
                    ' sets the flag to "NO".
                    If Val(Mid(mdMain.GlYear, 1, 4)) < 2014 Then
                        drow("TaxPaidOutsideIndiaDTAA") = tottax1
                        drow("TaxPaidOutsideIndiaNotDTAA") = tottax - tottax1
                    Else
                        drow("TaxReliefOutsideIndiaDTAA") = tottax1
                        drow("TaxReliefOutsideIndiaNotDTAA") = tottax - tottax1
                        drow("TaxPaidOutsideIndFlg") = "NO"

                    End If

                Else
                    ' From 2015 the relief is the sum of last_amt with no PIN split, so the
                    ' non-DTAA relief is always written as 0.
                    Do While rsJ.EOF = False
                        tottax = tottax + Val(rsJ.Fields("rate_intt").Value & "")
                        tottax1 = tottax1 + Val(rsJ.Fields("last_amt").Value & "")

                        rsJ.MoveNext()
                    Loop
                    drow("TotalTaxPaidOutsideIndia") = tottax
                    drow("TaxReliefOutsideIndiaDTAA") = tottax1
                    If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
                        drow("TotalTaxReliefOutsideIndia") = tottax1
                    End If
                    drow("TaxReliefOutsideIndiaNotDTAA") = 0
                    drow("TaxPaidOutsideIndFlg") = "NO"

                End If
            End If
            dt.Rows.Add(drow)

            ' The first pass left the cursor at EOF, so it must be rewound before the child rows
            ' are built.
            rsJ.MoveFirst()
            Do While rsJ.EOF = False
                ' Records with zero or non-numeric last_amt get no child row and do not advance
                ' rno, so numbering stays contiguous.
                If Val(rsJ.Fields("last_amt").Value & "") <> 0 Then

                    drow1 = dt1.NewRow
                    drow1("CountryName") = rsJ.Fields("name_bank").Value & ""

                    drow1("CountryCode") = rsJ.Fields("add_bank1").Value & ""

                    drow1("TaxIdentificationNo") = rsJ.Fields("add_bank2").Value & ""


                    If Val(Mid(mdMain.GlYear, 1, 4)) < 2013 Then

                        drow1("Income") = Val(rsJ.Fields("amt_recd").Value & "")
                        drow1("Taxpaid") = Val(rsJ.Fields("rate_intt").Value & "")
                        drow1("TotTaxreliefClaimed") = Val(rsJ.Fields("last_amt").Value & "")

                    Else
                        ' TAN is copied as the DTAA article only for 2013, when it is not blank.
                        If rsJ.Fields("TAN").Value & "" <> "" Then


                            If Val(Mid(mdMain.GlYear, 1, 4)) < 2014 Then
                                drow1("RelavantArticleDTAA") = rsJ.Fields("TAN").Value & ""
                            End If
                        End If
                        If Val(Mid(mdMain.GlYear, 1, 4)) < 2014 Then
                            drow1("TotalTaxpaid") = Val(rsJ.Fields("rate_intt").Value & "")
                            ' Before 2014 the row keeps rno as ScheduleTR_Id, which the 2013
                            ' relief row below reuses as its link.
                            drow1("ScheduleTR_Id") = rno
                        Else
                            drow1("TaxPaidOutsideIndia") = Val(rsJ.Fields("rate_intt").Value & "")
                            drow1("TaxReliefOutsideIndia") = Val(rsJ.Fields("last_amt").Value & "")
                            ' From 2014 every country row claims relief under section 90.
                            drow1("ReliefClaimedUsSection") = 90
                        End If

                    End If

                    ' Each child row points at the single summary row created above.
                    drow1("ScheduleTR1_Id") = Val("1")

                    dt1.Rows.Add(drow1)
                    ' Only for exactly 2013 a relief row is added, carrying last_amt under section
                    ' 90 or 90A and 0 under 91.
                    If Val(Mid(mdMain.GlYear, 1, 4)) = 2013 Then

                        drow2 = dt2.NewRow

                        drow2("ScheduleTR_Id") = rno

                        drow2("ReliefClaimed90Or90A") = Val(rsJ.Fields("last_amt").Value & "")

                        drow2("ReliefClaimedUs91") = 0

                        dt2.Rows.Add(drow2)
                    End If

                    rno = rno + 1
                End If

                rsJ.MoveNext()
            Loop

        End If
        ' Releases the recordset on both the empty and the filled path.
        rsJ.Close()
        rsJ = Nothing

    End Sub

    ''' <summary>
    ''' The tables ZALVERIXScheduleFSI and ScheduleFSI must exist in the data set. The query and year
    ''' rules are the same as in ScheduleTR1_Details.
    ''' </summary>
    Sub ScheduleFSI_Details(ByRef das As DataSet)
        ' Builds one summary row of foreign income totals and one ScheduleFSI row per country,
        ' reading the same recordset as the relief method.
        Dim dt As New DataTable
        dt = das.Tables("ZALVERIXScheduleFSI")
        Dim drow As DataRow

        Dim dt1 As New DataTable
        dt1 = das.Tables("ScheduleFSI")
        Dim drow1 As DataRow

        Dim rno As Double = 1
        Dim rsJ As New ADODB.Recordset
        Dim tottax As Double = 0
        Dim tottax1 As Double = 0
        rsJ.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
            rsJ.Open("select * from ret_taxes where rate_intt <> '0' and code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type = '" & "REB90" & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            rsJ.Open("select * from ret_taxes where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type = '" & "REB90" & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        End If
        If rsJ.RecordCount > 0 Then
            rsJ.MoveFirst()
            drow = dt.NewRow
            drow("ZALVERIXScheduleFSI_Id") = Val("1")
            drow(mdMain.ITRNO & "_Id") = Val("1")
            ' amt_recd is totalled over all rows and split by PIN "1", so rows with zero last_amt
            ' still count toward these totals though they get no child row below.
            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                Do While rsJ.EOF = False
                    'amt_Recd is total income outof India
                    tottax = tottax + Val(rsJ.Fields("amt_recd").Value & "")
                    If rsJ.Fields("PIN").Value & "" = "1" Then
                        tottax1 = tottax1 + Val(rsJ.Fields("amt_recd").Value & "")
                    End If
                    rsJ.MoveNext()
                Loop
                drow("TotalIncomeOutIndia") = tottax

                drow("TotalIncomeOutIndiaDTAA") = tottax1
                drow("TotalIncomeOutIndiaWoDTAA") = tottax - tottax1

            End If

            dt.Rows.Add(drow)
            rsJ.MoveFirst()
            Do While rsJ.EOF = False
                ' The child-row filter uses last_amt, the relief amount, even though this schedule
                ' reports income.
                If Val(rsJ.Fields("last_amt").Value & "") <> 0 Then

                    drow1 = dt1.NewRow
                    drow1("CountryName") = rsJ.Fields("name_bank").Value & ""


                    drow1("CountryCode") = rsJ.Fields("add_bank1").Value & ""

                    drow1("TaxIdentificationNo") = rsJ.Fields("add_bank2").Value & ""


                    If Val(Mid(mdMain.GlYear, 1, 4)) < 2013 Then

                        drow1("Income") = Val(rsJ.Fields("amt_recd").Value & "")
                        drow1("Taxpaid") = Val(rsJ.Fields("rate_intt").Value & "")
                        drow1("TotTaxreliefClaimed") = Val(rsJ.Fields("last_amt").Value & "")
                    Else
                        ' From 2013 each income head comes from a reused ret_taxes column (year,
                        ' nat_payment, fig_tot1, fig_tot2, circle), and TotalCountryWise is the
                        ' same amt_recd summed above.
                        drow1("IncFromSal") = Val(rsJ.Fields("year").Value & "")
                        drow1("IncFromHP") = Val(rsJ.Fields("nat_payment").Value & "")
                        drow1("IncFromBusiness") = Val(rsJ.Fields("fig_tot1").Value & "")
                        drow1("IncCapGain") = Val(rsJ.Fields("fig_tot2").Value & "")
                        drow1("IncOthSrc") = Val(rsJ.Fields("circle").Value & "")
                        drow1("TotalCountryWise") = Val(rsJ.Fields("amt_recd").Value & "")

                    End If

                    ' Links each country row to the single summary row with Id 1.
                    drow1("ZALVERIXScheduleFSI_Id") = Val("1")

                    dt1.Rows.Add(drow1)

                    rno = rno + 1
                End If

                rsJ.MoveNext()
            Loop

        End If
        ' Closed whether or not any rows were read.
        rsJ.Close()
        rsJ = Nothing

    End Sub

End Class
