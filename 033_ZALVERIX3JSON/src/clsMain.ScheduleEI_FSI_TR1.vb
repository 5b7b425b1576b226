' Fills rows of the exempt-income, foreign-source-income and tax-relief schedule tables in a
' DataSet, using recordsets opened through OpenWithCode. OpenWithCode binds the trimmed Glcode to
' the single ? of each query and runs it on Connection2. Each Schedule method looks up its target
' tables by name, so the DataSet must already hold them with the columns written here. The first
' four characters of Glyear, parsed with Val, decide which query runs and which columns are
' filled. ScheduleFSI_Details and ScheduleTR1_Details walk the same ret_taxes rows twice: first to
' sum totals into one header row, then, after MoveFirst, to add a child row for each record whose
' last_amt is nonzero, linked to the header by an Id of 1.
Imports VB = Microsoft.VisualBasic
Imports System.Security.Cryptography
Imports ADODB

Partial Public Class clsMain

    ''' <summary>
    ''' Adds at most one ScheduleEI row, built from the first ret_misc record for the current code,
    ''' and only when that record's Fig_5520 total is nonzero. If there is no record or the total is
    ''' zero, the table is left untouched.
    ''' </summary>
    Public Sub ScheduleEI_Details(ByRef das As DataSet)


        Dim dt1 As New DataTable
        dt1 = das.Tables("ScheduleEI")
        Dim dr1 As DataRow

        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient

        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        ' The client-side static cursor gives a real RecordCount, not -1, so the count test below
        ' is meaningful and MoveFirst is allowed.
        OpenWithCode(rs1, "select * from ret_misc where code = ?")
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            ' Concatenating the field with an empty string before Val turns a Null into 0 instead
            ' of raising an error, so a missing total counts as zero and no row is written.
            If Val(rs1.Fields("Fig_5520").Value & "") = 0 Then
            Else
                dr1 = dt1.NewRow
                dr1("InterestInc") = Val(rs1.Fields("Fig_5501").Value & "")
                dr1("DividendInc") = Val(rs1.Fields("Fig_5502").Value & "")
                ' Only the leading four characters of Glyear are compared. For example, 2018-19
                ' gives 2018, so LTCGWhereSTTPaid is written, while 2019-20 gives 2019 and the
                ' column stays unset.
                If Val(Mid(Glyear, 1, 4)) < 2019 Then
                    dr1("LTCGWhereSTTPaid") = Val(rs1.Fields("Fig_5503").Value & "")
                End If
                If Val(Mid(Glyear, 1, 4)) >= 2015 Then
                    dr1("GrossAgriRecpt") = Val(rs1.Fields("num_10b_8").Value & "")
                    dr1("ExpIncAgri") = Val(rs1.Fields("num_10ba_8").Value & "")
                End If
                dr1("NetAgriIncOrOthrIncRule7") = Val(rs1.Fields("Fig_5505").Value & "")
                ' ShareOfProfitFirmAOP is filled only before 2016, while the agricultural columns
                ' above start at 2015, so 2015 is the only year where both appear.
                If Val(Mid(Glyear, 1, 4)) < 2016 Then
                    dr1("ShareOfProfitFirmAOP") = Val(rs1.Fields("Fig_aop").Value & "")
                End If
                dr1("Others") = Val(rs1.Fields("Fig_5504").Value & "")
                dr1("TotalExemptInc") = Val(rs1.Fields("Fig_5520").Value & "")

                ' From 2019, a positive Fig_5504 is also copied into the shared GLExOth. When this
                ' test fails, GLExOth keeps whatever value it already had, because it is not reset
                ' here.
                If Val(Val(rs1.Fields("Fig_5504").Value & "")) > 0 And Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    GLExOth = Val(rs1.Fields("Fig_5504").Value & "")
                End If
                ' The parent key column's name is built from ITRNO plus _Id, and it is set to 1,
                ' the same link value the other schedule methods use.
                dr1(ITRNO & "_Id") = Val("1")
                dt1.Rows.Add(dr1)
            End If
        End If
        rs1.Close()
        rs1 = Nothing

    End Sub
    ''' <summary>
    ''' Writes one ZALVERIXScheduleFSI header row and one ScheduleFSI row per country, all linked through
    ''' ZALVERIXScheduleFSI_Id 1.
    ''' </summary>
    Public Sub ScheduleFSI_Details(ByRef das As DataSet)

        Dim dt1 As New DataTable
        dt1 = das.Tables("ZALVERIXScheduleFSI")
        Dim dr1 As DataRow
        Dim dt2 As New DataTable
        dt2 = das.Tables("ScheduleFSI")
        Dim dr2 As DataRow
        Dim Cnt1 As Double = 1
        Dim rs As New ADODB.Recordset
        Dim TotalIncOutIndia As Double = 0
        Dim TotalIncOutIndiadtta As Double = 0
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' From 2013, records whose rate_intt is the text 0 are excluded, so they feed neither the
        ' header totals nor the country rows.
        If Val(Mid(Glyear, 1, 4)) >= 2013 Then
            OpenWithCode(rs, "select * from ret_taxes where rate_intt <> '0' and code = ? and d_type = 'REB90'")
        Else
            OpenWithCode(rs, "select * from ret_taxes where code = ? and d_type = 'REB90'")
        End If
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            dr1 = dt1.NewRow
            dr1("ZALVERIXScheduleFSI_Id") = Val("1")
            dr1(ITRNO & "_Id") = Val("1")
            ' For years before 2013, the header row carries only its two Id columns.
            If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                Do Until rs.EOF = True
                    TotalIncOutIndia = TotalIncOutIndia + Val(rs.Fields("amt_recd").Value & "")
                    ' A PIN of exactly the text 1 puts the amount in the DTAA sum. For example,
                    ' amt_recd 100 with PIN 1 and 40 with a blank PIN give a total of 140, DTAA
                    ' 100 and WoDTAA 40.
                    If rs.Fields("PIN").Value & "" = "1" Then
                        TotalIncOutIndiadtta = TotalIncOutIndiadtta + Val(rs.Fields("amt_recd").Value & "")
                    End If
                    rs.MoveNext()
                Loop
                dr1("TotalIncomeOutIndia") = TotalIncOutIndia
                dr1("TotalIncomeOutIndiaDTAA") = TotalIncOutIndiadtta
                dr1("TotalIncomeOutIndiaWoDTAA") = TotalIncOutIndia - TotalIncOutIndiadtta
            Else
            End If
            dt1.Rows.Add(dr1)

            ' The totals loop leaves the cursor at EOF, so it must be rewound before the country
            ' pass. The static cursor makes this rewind possible.
            rs.MoveFirst()
            Do Until rs.EOF = True
                ' Records with a zero or empty last_amt get no country row, even though their
                ' amt_recd has already been added to the header totals.
                If Val(rs.Fields("last_amt").Value & "") = 0 Then
                Else
                    dr2 = dt2.NewRow
                    dr2("CountryName") = rs.Fields("name_bank").Value & ""
                    dr2("CountryCode") = rs.Fields("add_bank1").Value & ""
                    dr2("TaxIdentificationNo") = rs.Fields("add_bank2").Value & ""
                    ' Before 2013, each country row holds income, tax paid and relief. From 2013,
                    ' it holds per-head income read from the year, nat_payment, fig_tot1, fig_tot2
                    ' and circle fields, with amt_recd as the country total.
                    If Val(Mid(Glyear, 1, 4)) < 2013 Then
                        dr2("Income") = Val(rs.Fields("amt_recd").Value & "")
                        dr2("Taxpaid") = Val(rs.Fields("rate_intt").Value & "")
                        dr2("TotTaxreliefClaimed") = Val(rs.Fields("last_amt").Value & "")
                    Else
                        dr2("IncFromSal") = Val(rs.Fields("year").Value & "")
                        dr2("IncFromHP") = Val(rs.Fields("nat_payment").Value & "")
                        dr2("IncFromBusiness") = Val(rs.Fields("fig_tot1").Value & "")
                        dr2("IncCapGain") = Val(rs.Fields("fig_tot2").Value & "")
                        dr2("IncOthSrc") = Val(rs.Fields("circle").Value & "")
                        dr2("TotalCountryWise") = Val(rs.Fields("amt_recd").Value & "")
                    End If
                    dr2("ZALVERIXScheduleFSI_Id") = Val("1")
                    dt2.Rows.Add(dr2)
                    Cnt1 = Cnt1 + 1
                End If
                rs.MoveNext()
            Loop
        End If

        rs.Close()
        rs = Nothing
    End Sub
    ''' <summary>
    ''' Builds the ScheduleTR1 header and the ScheduleTR country rows from the same ret_taxes query
    ''' as ScheduleFSI_Details. For 2013 only, it also adds one TotTaxreliefClaimed row per country,
    ''' keyed by a running counter.
    ''' </summary>
    Public Sub ScheduleTR1_Details(ByRef das As DataSet)
        Dim FgnTotTaxReliefClaimed As Double = 0
        Dim dt1 As New DataTable
        dt1 = das.Tables("ScheduleTR1")
        Dim dr1 As DataRow
        Dim dt2 As New DataTable
        dt2 = das.Tables("ScheduleTR")
        Dim dr2 As DataRow
        Dim dt3 As New DataTable
        dt3 = das.Tables("TotTaxreliefClaimed")
        Dim dr3 As DataRow

        Dim Cnt1 As Double = 1
        Dim rs As New ADODB.Recordset
        Dim TotalTaxpaidoutindia As Double = 0
        Dim TotalTaxpaidoutindiadtta As Double = 0
        rs.CursorLocation = CursorLocationEnum.adUseClient
        If Val(Mid(Glyear, 1, 4)) >= 2013 Then
            OpenWithCode(rs, "select * from ret_taxes where rate_intt <> '0' and code = ? and d_type = 'REB90'")
        Else
            OpenWithCode(rs, "select * from ret_taxes where code = ? and d_type = 'REB90'")
        End If
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            dr1 = dt1.NewRow
            dr1("ScheduleTR1_Id") = Val("1")
            dr1(ITRNO & "_Id") = Val("1")
            If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                ' For 2013 and 2014, rate_intt is split by PIN as in the FSI totals. 2013 writes
                ' the TaxPaid columns, while 2014 writes the same sums into the TaxRelief columns
                ' and sets the flag to NO.
                If Val(Mid(Glyear, 1, 4)) < 2015 Then
                    Do Until rs.EOF = True
                        TotalTaxpaidoutindia = TotalTaxpaidoutindia + Val(rs.Fields("rate_intt").Value & "")
                        If rs.Fields("PIN").Value & "" = "1" Then
                            TotalTaxpaidoutindiadtta = TotalTaxpaidoutindiadtta + Val(rs.Fields("rate_intt").Value & "")
                        End If
                        rs.MoveNext()
                    Loop
                    If Val(Mid(Glyear, 1, 4)) < 2014 Then
                        dr1("TaxPaidOutsideIndiaDTAA") = TotalTaxpaidoutindiadtta
                        dr1("TaxPaidOutsideIndiaNotDTAA") = TotalTaxpaidoutindia - TotalTaxpaidoutindiadtta
                    Else
                        dr1("TaxReliefOutsideIndiaDTAA") = TotalTaxpaidoutindiadtta
                        dr1("TaxReliefOutsideIndiaNotDTAA") = TotalTaxpaidoutindia - TotalTaxpaidoutindiadtta
                        dr1("TaxPaidOutsideIndFlg") = "NO"
                    End If
                    dr1("TotalTaxPaidOutsideIndia") = TotalTaxpaidoutindia
                Else
                    ' From 2015, PIN is ignored and every last_amt goes into both relief sums, so
                    ' they always match and the non-DTAA relief is 0. For example, rate_intt 50
                    ' and 30 with last_amt 45 and 30 give 80 paid and 75 relief.
                    Do Until rs.EOF = True
                        TotalTaxpaidoutindia = TotalTaxpaidoutindia + Val(rs.Fields("rate_intt").Value & "")
                        FgnTotTaxReliefClaimed = FgnTotTaxReliefClaimed + Val(rs.Fields("last_amt").Value & "")
                        TotalTaxpaidoutindiadtta = TotalTaxpaidoutindiadtta + Val(rs.Fields("last_amt").Value & "")
                        rs.MoveNext()
                    Loop
                    dr1("TotalTaxPaidOutsideIndia") = TotalTaxpaidoutindia
                    dr1("TaxReliefOutsideIndiaDTAA") = TotalTaxpaidoutindiadtta
                    dr1("TaxReliefOutsideIndiaNotDTAA") = 0
                    ' TotalTaxReliefOutsideIndia is written only from 2018, and it takes the same
                    ' sum as TaxReliefOutsideIndiaDTAA.
                    If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                        dr1("TotalTaxReliefOutsideIndia") = FgnTotTaxReliefClaimed
                    End If
                    dr1("TaxPaidOutsideIndFlg") = "NO"
                End If
            Else
            End If
            dt1.Rows.Add(dr1)

            ' This rewind is needed after the totals loop. Before 2013 no loop ran, so it simply
            ' repositions at the first record.
            rs.MoveFirst()
            Do Until rs.EOF = True
                If Val(rs.Fields("last_amt").Value & "") = 0 Then
                Else
                    dr2 = dt2.NewRow
                    dr2("CountryName") = rs.Fields("name_bank").Value & ""
                    dr2("CountryCode") = rs.Fields("add_bank1").Value & ""
                    dr2("TaxIdentificationNo") = rs.Fields("add_bank2").Value & ""
                    If Val(Mid(Glyear, 1, 4)) < 2013 Then
                        dr2("Income") = Val(rs.Fields("amt_recd").Value & "")
                        dr2("Taxpaid") = Val(rs.Fields("rate_intt").Value & "")
                        dr2("TotTaxreliefClaimed") = Val(rs.Fields("last_amt").Value & "")
                    Else
                        ' TAN is copied into RelavantArticleDTAA only in 2013, and only when it is
                        ' not empty.
                        If rs.Fields("TAN").Value & "" <> "" Then
                            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                                dr2("RelavantArticleDTAA") = rs.Fields("TAN").Value & ""
                            End If
                        End If
                        If Val(Mid(Glyear, 1, 4)) < 2014 Then
                            dr2("TotalTaxpaid") = Val(rs.Fields("rate_intt").Value & "")
                            ' In 2013, Cnt1 numbers the written country rows 1, 2, 3 and so on,
                            ' and the TotTaxreliefClaimed row below reuses the same value to pair
                            ' with its country. Skipped zero-relief records do not advance the
                            ' counter.
                            dr2("ScheduleTR_Id") = Cnt1
                        Else
                            dr2("TaxPaidOutsideIndia") = Val(rs.Fields("rate_intt").Value & "")
                            dr2("TaxReliefOutsideIndia") = Val(rs.Fields("last_amt").Value & "")
                            ' From 2014, every country row is tagged with section 90 and carries
                            ' both the tax paid and the relief amount.
                            dr2("ReliefClaimedUsSection") = 90
                        End If
                    End If
                    dr2("ScheduleTR1_Id") = Val("1")
                    dt2.Rows.Add(dr2)
                    ' Only a Glyear starting with exactly 2013 adds the relief row. Section 91
                    ' relief is always written as 0.
                    If Val(Mid(Glyear, 1, 4)) = 2013 Then
                        dr3 = dt3.NewRow
                        dr3("ScheduleTR_Id") = Cnt1
                        dr3("ReliefClaimed90Or90A") = Val(rs.Fields("last_amt").Value & "")
                        dr3("ReliefClaimedUs91") = 0
                        dt3.Rows.Add(dr3)
                    End If
                    Cnt1 = Cnt1 + 1
                End If
                rs.MoveNext()
            Loop
        End If

        rs.Close()
        rs = Nothing
    End Sub
    ''' <summary>
    ''' Fills ScheduleTR1 and ScheduleTR like ScheduleTR1_Details, but without PIN splitting or
    ''' year-specific country columns. From 2013, the whole rate_intt sum counts as DTAA and the
    ''' non-DTAA part is 0, and every country row gets Income, Taxpaid and TotTaxreliefClaimed.
    ''' </summary>
    Public Sub ScheduleTR1_DetailsOld(ByRef das As DataSet)

        Dim dt1 As New DataTable
        dt1 = das.Tables("ScheduleTR1")
        Dim dr1 As DataRow
        Dim dt2 As New DataTable
        dt2 = das.Tables("ScheduleTR")
        Dim dr2 As DataRow
        Dim Cnt1 As Double = 1
        Dim TotalTaxpaidoutindia As Double = 0
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        If Val(Mid(Glyear, 1, 4)) >= 2013 Then
            OpenWithCode(rs, "select * from ret_taxes where rate_intt <> 0 and code = ? and d_type = 'REB90'")
        Else
            OpenWithCode(rs, "select * from ret_taxes where code = ? and d_type = 'REB90'")
        End If
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            dr1 = dt1.NewRow
            dr1("ScheduleTR1_Id") = Val("1")
            dr1(ITRNO & "_Id") = Val("1")
            If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                Do Until rs.EOF = True
                    TotalTaxpaidoutindia = TotalTaxpaidoutindia + Val(rs.Fields("rate_intt").Value & "")
                    rs.MoveNext()
                Loop
                dr1("TotalTaxPaidOutsideIndia") = TotalTaxpaidoutindia
                dr1("TaxPaidOutsideIndiaDTAA") = TotalTaxpaidoutindia
                dr1("TaxPaidOutsideIndiaNotDTAA") = 0
            Else
            End If
            dt1.Rows.Add(dr1)

            rs.MoveFirst()
            Do Until rs.EOF = True
                ' As in the other methods, a zero or empty last_amt means no ScheduleTR row for
                ' that record, but its rate_intt is still part of the header total.
                If Val(rs.Fields("last_amt").Value & "") = 0 Then
                Else
                    dr2 = dt2.NewRow
                    dr2("CountryName") = rs.Fields("name_bank").Value & ""
                    dr2("CountryCode") = rs.Fields("add_bank1").Value & ""
                    dr2("TaxIdentificationNo") = rs.Fields("add_bank2").Value & ""
                    dr2("Income") = Val(rs.Fields("amt_recd").Value & "")
                    dr2("Taxpaid") = Val(rs.Fields("rate_intt").Value & "")
                    dr2("TotTaxreliefClaimed") = Val(rs.Fields("last_amt").Value & "")
                    dr2("ScheduleTR1_Id") = Val("1")
                    Cnt1 = Cnt1 + 1
                    dt2.Rows.Add(dr2)
                End If
                rs.MoveNext()
            Loop
        End If

        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Binds the trimmed Glcode as one adVarWChar input to the single ? in sql and opens rs on
    ''' Connection2 with a static, optimistic cursor. Callers set the cursor location before
    ''' calling. ByVal still opens the caller's recordset, because only the object reference is
    ''' copied.
    ''' </summary>
    Private Sub OpenWithCode(ByVal rs As ADODB.Recordset, ByVal sql As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = Connection2
        cmd.CommandText = sql
        ' The size is clamped to at least 1, so an empty Glcode still produces a parameter with a
        ' valid length, and the query then simply matches no rows.
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(Trim(Glcode))), Trim(Glcode)))
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
    End Sub


End Class
