' Fills foreign tax relief and foreign income schedule tables in a DataSet from the ret_taxes rows
' of type 'REB90' for the current code, and chooses columns by the year at the start of GlYear.
' Each method opens a client-side static ADODB recordset on con and adds one summary row with id
' 1, linked to parent id 1. It then rewinds the recordset and adds a detail row for every record
' whose last_amt is nonzero. GlYear, Glcode and con are not declared here and must be set before
' either method is called. The DataSet must already hold the named tables with every column
' written.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports ADODB
Imports System.Xml.XPath
Imports System.Xml.Xsl


Partial Public Class clsMain

    ''' <summary>
    ''' Writes the tax relief summary to ScheduleTR1 and per-country rows to ScheduleTR, and for
    ''' year 2013 only also writes matching rows to TotTaxreliefClaimed.
    ''' </summary>
    Public Sub ScheduleTR1_Details(ByRef das As DataSet)
        Dim rs As Recordset
        Dim dtblScheduleTR1 As New DataTable
        ' The new DataTable is replaced by the DataSet's own table, so added rows land in das. If
        ' the name is absent the indexer gives Nothing and NewRow fails.
        dtblScheduleTR1 = das.Tables("ScheduleTR1")

        Dim dtblScheduleTR As New DataTable
        dtblScheduleTR = das.Tables("ScheduleTR")

        Dim dtblTotTaxreliefClaimed As New DataTable
        dtblTotTaxreliefClaimed = das.Tables("TotTaxreliefClaimed")

        Dim dr1 As DataRow
        Dim dr As DataRow
        Dim drTotTaxreliefClaimed As DataRow
        Dim TotalTaxPaidOutsideIndia As Double
        Dim TaxPaidOutsideIndiaDTAA As Double
        ' Numbers the detail rows from 1 and advances only when a detail row is added, so
        ' ScheduleTR and TotTaxreliefClaimed rows share the same id.
        Dim ccnt As Double = 1

        rs = New ADODB.Recordset
        TotalTaxPaidOutsideIndia = 0
        TaxPaidOutsideIndiaDTAA = 0

        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' The year is the numeric value of the first four characters, for example "2014-15" gives
        ' 2014. From 2013 on, rows whose rate_intt is '0' are left out. Apostrophes in Glcode are
        ' doubled so the code stays inside the SQL literal.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            rs.Open("select * from ret_taxes where rate_intt <> '0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Else
            rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        End If
        ' A client cursor gives a true RecordCount. With no rows, no table gets a row, and the
        ' recordset is still closed below.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            dr1 = dtblScheduleTR1.NewRow
            dr1("ScheduleTR1_Id") = Val("1")
            dr1("ZALVERIX2_Id") = Val("1")
            ' Before 2013 the summary row carries only its ids and no totals.
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    ' For 2013 and 2014 the total sums rate_intt over all rows, and the DTAA part
                    ' sums only rows whose PIN is "1". For example, 100 with PIN 1 and 40 with PIN
                    ' 0 give a total of 140, DTAA 100 and not-DTAA 40.
                    While Not rs.EOF
                        TotalTaxPaidOutsideIndia = TotalTaxPaidOutsideIndia + Val(rs.Fields("rate_intt").Value & "")
                        If (rs.Fields("PIN").Value & "") = "1" Then
                            TaxPaidOutsideIndiaDTAA = TaxPaidOutsideIndiaDTAA + Val(rs.Fields("rate_intt").Value & "")
                        End If
                        rs.MoveNext()
                    End While
                    dr1("TotalTaxPaidOutsideIndia") = TotalTaxPaidOutsideIndia
                    ' 2013 fills the TaxPaid columns, while 2014 fills the TaxRelief columns and
                    ' sets the flag to "NO".
                    If Val(Mid(GlYear, 1, 4)) < 2014 Then
                        dr1("TaxPaidOutsideIndiaDTAA") = TaxPaidOutsideIndiaDTAA
                        dr1("TaxPaidOutsideIndiaNotDTAA") = TotalTaxPaidOutsideIndia - TaxPaidOutsideIndiaDTAA
                    Else
                        dr1("TaxReliefOutsideIndiaDTAA") = TaxPaidOutsideIndiaDTAA
                        dr1("TaxReliefOutsideIndiaNotDTAA") = TotalTaxPaidOutsideIndia - TaxPaidOutsideIndiaDTAA
                        dr1("TaxPaidOutsideIndFlg") = "NO"
                    End If
                Else
                    ' From 2015 the DTAA relief sums last_amt over every row whatever the PIN, and
                    ' the not-DTAA relief is fixed at 0.
                    While Not rs.EOF
                        TotalTaxPaidOutsideIndia = TotalTaxPaidOutsideIndia + Val(rs.Fields("rate_intt").Value & "")
                        TaxPaidOutsideIndiaDTAA = TaxPaidOutsideIndiaDTAA + Val(rs.Fields("last_amt").Value & "")
                        rs.MoveNext()
                    End While
                    dr1("TotalTaxPaidOutsideIndia") = TotalTaxPaidOutsideIndia
                    dr1("TaxReliefOutsideIndiaDTAA") = TaxPaidOutsideIndiaDTAA
                    dr1("TaxReliefOutsideIndiaNotDTAA") = 0
                    dr1("TaxPaidOutsideIndFlg") = "NO"
                End If
            End If
            dtblScheduleTR1.Rows.Add(dr1)
            ' The summing loop leaves the cursor at EOF, so the detail pass must rewind to see all
            ' rows again.
            rs.MoveFirst()
            While Not rs.EOF
                ' Rows whose last_amt is zero or not numeric get no detail row and do not advance
                ' ccnt.
                If Val(rs.Fields("last_amt").Value & "") <> 0 Then
                    dr = dtblScheduleTR.NewRow
                    dr("CountryName") = rs.Fields("name_bank").Value & ""
                    dr("CountryCode") = rs.Fields("add_bank1").Value & ""
                    dr("TaxIdentificationNo") = rs.Fields("add_bank2").Value & ""
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        dr("Income") = Val(rs.Fields("amt_recd").Value & "")
                        dr("Taxpaid") = Val(rs.Fields("rate_intt").Value & "")
                        dr("TotTaxreliefClaimed") = Val(rs.Fields("last_amt").Value & "")
                    Else
                        ' TAN is copied as the DTAA article only for 2013 and only when it is not
                        ' empty.
                        If (rs.Fields("TAN").Value & "") <> "" Then
                            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                                dr("RelavantArticleDTAA") = rs.Fields("TAN").Value & ""
                            End If
                        End If
                        ' ScheduleTR_Id is written only for 2013, where TotTaxreliefClaimed joins
                        ' on it. From 2014 on, the row carries paid and relief amounts with
                        ' section 90.
                        If Val(Mid(GlYear, 1, 4)) < 2014 Then
                            dr("TotalTaxpaid") = Val(rs.Fields("rate_intt").Value & "")
                            dr("ScheduleTR_Id") = ccnt
                        Else
                            dr("TaxPaidOutsideIndia") = Val(rs.Fields("rate_intt").Value & "")
                            dr("TaxReliefOutsideIndia") = Val(rs.Fields("last_amt").Value & "")
                            dr("ReliefClaimedUsSection") = 90
                        End If
                    End If
                    dr("ScheduleTR1_Id") = Val("1")
                    dtblScheduleTR.Rows.Add(dr)
                    ' Only in exactly 2013 is a relief row added with the same ccnt as its
                    ' ScheduleTR row. The section 91 relief is always 0.
                    If Val(Mid(GlYear, 1, 4)) = 2013 Then
                        drTotTaxreliefClaimed = dtblTotTaxreliefClaimed.NewRow
                        drTotTaxreliefClaimed("ScheduleTR_Id") = ccnt
                        drTotTaxreliefClaimed("ReliefClaimed90Or90A") = Val(rs.Fields("last_amt").Value & "")
                        drTotTaxreliefClaimed("ReliefClaimedUs91") = 0
                        dtblTotTaxreliefClaimed.Rows.Add(drTotTaxreliefClaimed)
                    End If
                    ccnt = ccnt + 1
                End If
                rs.MoveNext()

            End While
        End If
        ' Closing runs whether or not rows were found, but it is not reached if Open or a row
        ' write throws.
        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Uses the same query and year split as ScheduleTR1_Details, but sums income (amt_recd) into
    ''' ZALVERIXScheduleFSI and writes per-country income heads to ScheduleFSI.
    ''' </summary>
    Public Sub ScheduleFSI_Details(ByRef das As DataSet)
        Dim rs As Recordset
        Dim dtblScheduleFSIDTL As New DataTable
        dtblScheduleFSIDTL = das.Tables("ZALVERIXScheduleFSI")

        Dim dtblScheduleFSI As New DataTable
        dtblScheduleFSI = das.Tables("ScheduleFSI")

        Dim dr1 As DataRow
        Dim dr As DataRow
        Dim TotalTaxPaidOutsideIndia As Double
        Dim TaxPaidOutsideIndiaDTAA As Double
        Dim ccnt As Double = 1

        rs = New ADODB.Recordset

        TotalTaxPaidOutsideIndia = 0
        TaxPaidOutsideIndiaDTAA = 0

        rs.CursorLocation = CursorLocationEnum.adUseClient
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            rs.Open("select * from ret_taxes where rate_intt <> '0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Else
            rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        End If
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            dr1 = dtblScheduleFSIDTL.NewRow
            dr1("ZALVERIXScheduleFSI_Id") = Val("1")
            dr1("ZALVERIX2_Id") = Val("1")
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                ' Despite the variable names, these totals are income: amt_recd summed over all
                ' rows, with the DTAA part taken from rows whose PIN is "1". For example, 500 with
                ' PIN 1 and 300 with PIN 2 give 800, 500 and 300.
                While Not rs.EOF
                    TotalTaxPaidOutsideIndia = TotalTaxPaidOutsideIndia + Val(rs.Fields("amt_recd").Value & "")
                    If (rs.Fields("PIN").Value & "") = "1" Then
                        TaxPaidOutsideIndiaDTAA = TaxPaidOutsideIndiaDTAA + Val(rs.Fields("amt_recd").Value & "")
                    End If
                    rs.MoveNext()
                End While
                dr1("TotalIncomeOutIndia") = TotalTaxPaidOutsideIndia
                dr1("TotalIncomeOutIndiaDTAA") = TaxPaidOutsideIndiaDTAA
                dr1("TotalIncomeOutIndiaWoDTAA") = TotalTaxPaidOutsideIndia - TaxPaidOutsideIndiaDTAA
            End If
            dtblScheduleFSIDTL.Rows.Add(dr1)
            rs.MoveFirst()
            While Not rs.EOF
                ' Detail rows are filtered on last_amt, not amt_recd. A country with income but
                ' zero relief still counts in the totals above but gets no FSI row.
                If Val(rs.Fields("last_amt").Value & "") <> 0 Then
                    dr = dtblScheduleFSI.NewRow
                    dr("CountryName") = rs.Fields("name_bank").Value & ""
                    dr("CountryCode") = rs.Fields("add_bank1").Value & ""
                    dr("TaxIdentificationNo") = rs.Fields("add_bank2").Value & ""
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        dr("Income") = Val(rs.Fields("amt_recd").Value & "")
                        dr("Taxpaid") = Val(rs.Fields("rate_intt").Value & "")
                        dr("TotTaxreliefClaimed") = Val(rs.Fields("last_amt").Value & "")
                    Else
                        ' From 2013 the income heads come from the columns year, nat_payment,
                        ' fig_tot1, fig_tot2 and circle. TotalCountryWise is amt_recd, the same
                        ' field the summary sums.
                        dr("IncFromSal") = Val(rs.Fields("year").Value & "")
                        dr("IncFromHP") = Val(rs.Fields("nat_payment").Value & "")
                        dr("IncFromBusiness") = Val(rs.Fields("fig_tot1").Value & "")
                        dr("IncCapGain") = Val(rs.Fields("fig_tot2").Value & "")
                        dr("IncOthSrc") = Val(rs.Fields("circle").Value & "")
                        dr("TotalCountryWise") = Val(rs.Fields("amt_recd").Value & "")
                    End If
                    dr("ZALVERIXScheduleFSI_Id") = Val("1")
                    dtblScheduleFSI.Rows.Add(dr)
                    ccnt = ccnt + 1
                End If
                rs.MoveNext()
            End While
        End If
        ' The recordset is released on both the found and not-found paths.
        rs.Close()
        rs = Nothing
    End Sub

End Class
