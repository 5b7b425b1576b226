' Copies a client's donation entries and tax-return-preparer details into tables of a
' caller-supplied DataSet. It reads them through ADODB from the ret_dep1 and ret_taxes tables on
' the shared connection con, for the code held in Glcode. Schedule80G_DetailsOld writes one
' summary row for all four donation types. For each type that has entries it then adds a category
' row with its own totals, plus one donee row and one address row per nonzero entry. These rows
' are linked only by numeric ids: fixed ids for the summary and category rows, and a donee counter
' that carries over from one category to the next, so donee ids only increase within a call.
' TRP_Details is independent and adds a single preparer row; both expect the DataSet to already
' hold the named tables and columns.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data.OleDb

Partial Public Class clsMain

    ''' <summary>
    ''' Rows are only appended and never cleared, so calling this twice on the same DataSet
    ''' duplicates every summary, category, donee and address row.
    ''' </summary>
    Public Sub Schedule80G_DetailsOld(ByRef das As DataSet)
        ' Val stops at the first non-digit, so a year such as "2012-13" gives 2012, while an empty
        ' or non-numeric GlYear gives 0 and skips the whole method.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            Dim row As DataRow
            Dim row1 As DataRow
            Dim row2 As DataRow
            Dim row3 As DataRow
            Dim row4 As DataRow
            Dim row11 As DataRow
            Dim row14 As DataRow
            ' These seeds are only lower bounds: each category actually starts at the larger of
            ' its seed and the value where the previous category's counter stopped (see the Max
            ' calls).
            Dim TxnDoneeWithPAN_Id As Double = 948
            Dim TxnDonDon50PercentNoApprReqd_Id As Double = 950
            Dim TxnDonDon100PercentApprReqd_Id As Double = 951
            Dim TxnDonDon50PercentApprReqd_Id As Double = 952

            Dim dt As New DataTable
            dt = das.Tables("Schedule80G")

            Dim dt1 As New DataTable
            dt1 = das.Tables("Don100Percent")

            Dim dt2 As New DataTable
            dt2 = das.Tables("Don50PercentNoApprReqd")

            Dim dt3 As New DataTable
            dt3 = das.Tables("Don100PercentApprReqd")

            Dim dt4 As New DataTable
            dt4 = das.Tables("Don50PercentApprReqd")

            Dim dt5 As New DataTable
            dt5 = das.Tables("DoneeWithPan")

            Dim dt6 As New DataTable
            dt6 = das.Tables("AddressDetail")

            Dim totdon As Double = 0
            Dim toteligible As Double = 0

            ' A client-side cursor opened as static makes RecordCount a real count and lets
            ' MoveFirst rewind, which the summing pass and the second, per-donee pass of each
            ' category rely on.
            Dim rs As New ADODB.Recordset
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim rs1 As New ADODB.Recordset
            rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            ' Single quotes in Glcode are doubled so the code stays one SQL string literal; the
            ' filter drops only entries whose fig_1 equals '0'.
            rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA' OR d_type='80GB' OR d_type='80GC' OR d_type='80GD') and fig_1 <>'0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' With no entries of any type nothing is added to any table, but rs is still closed
            ' below.
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                While Not rs.EOF
                    ' Appending an empty string turns a null field into text that Val reads as 0,
                    ' so a missing amount adds nothing instead of failing.
                    totdon = totdon + Val(rs.Fields("fig_1").Value & "")
                    toteligible = toteligible + Val(rs.Fields("fig_2").Value & "")
                    rs.MoveNext()
                End While
                ' Exactly one summary row per call, holding the sums across all four types.
                row = dt.NewRow()
                row("TotalEligibleDonationsUs80G") = Val(toteligible)
                row("TotalDonationsUs80G") = Val(totdon)
                row("Schedule80G_Id") = Val("946")
                ' ZALVERIX4S_Id 1 ties this row to the return's single parent row. Schedule80G_Id 946
                ' on the category rows ties them back to this one.
                row("ZALVERIX4S_Id") = Val("1")
                dt.Rows.Add(row)

                ' 80GA entries feed the Don100Percent table under category id 947.
                rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    ' Reset because the totals still hold the grand sums from the summary pass.
                    totdon = 0
                    toteligible = 0
                    rs1.MoveFirst()
                    While Not rs1.EOF
                        totdon = totdon + Val(rs1.Fields("fig_1").Value & "")
                        toteligible = toteligible + Val(rs1.Fields("fig_2").Value & "")
                        rs1.MoveNext()
                    End While
                    row11 = dt1.NewRow()
                    row11("TotEligibleDon100Percent") = Val(toteligible)
                    row11("TotDon100Percent") = Val(totdon)
                    row11("Don100Percent_Id") = Val("947")
                    row11("Schedule80G_Id") = Val("946")
                    dt1.Rows.Add(row11)

                    ' Second pass over the same records: the category row needs the finished
                    ' totals first, so donee rows are written only after rewinding.
                    rs1.MoveFirst()
                    While Not rs1.EOF
                        ' Rechecked with Val because the SQL filter only removes the exact text
                        ' '0'; an entry that Val reads as zero, such as "0.00", still adds 0 to
                        ' the totals but gets no donee or address row.
                        If Val(rs1.Fields("fig_1").Value & "") <> 0 Then
                            ' The donee's PAN comes from fig_12, and the row points back to its
                            ' category through Don100Percent_Id 947.
                            row4 = dt5.NewRow()
                            row4("DoneeWithPanName") = Trim(rs1.Fields("name").Value & "")
                            row4("DoneePAN") = Trim(rs1.Fields("fig_12").Value & "")
                            row4("DonationAmt") = Val(rs1.Fields("fig_1").Value & "")
                            row4("EligibleDonationAmt") = Val(rs1.Fields("fig_2").Value & "")
                            row4("DoneewithPAN_Id") = Val(TxnDoneeWithPAN_Id)
                            row4("Don100Percent_Id") = Val("947")
                            dt5.Rows.Add(row4)

                            ' Each donee gets one address row carrying the same DoneewithPAN_Id,
                            ' the only link between the two tables; the counter advances after
                            ' both rows are written.
                            row2 = dt6.NewRow()
                            row2("AddrDetail") = rs1.Fields("add").Value & ""
                            row2("CityOrTownOrDistrict") = rs1.Fields("city").Value & ""
                            ' StateCode is whatever GetStateCode returns for the stored state
                            ' text, not the raw field.
                            row2("StateCode") = GetStateCode(rs1.Fields("state").Value & "")
                            ' A null pin becomes an empty string and therefore 0.
                            row2("PinCode") = Val(rs1.Fields("pin").Value & "" & "")
                            row2("DoneewithPAN_Id") = Val(TxnDoneeWithPAN_Id)
                            dt6.Rows.Add(row2)
                            TxnDoneeWithPAN_Id = TxnDoneeWithPAN_Id + 1
                        End If
                        rs1.MoveNext()
                    End While
                End If
                ' rs1 is reused for every type, so it has to be closed before the next Open.
                rs1.Close()

                ' Example: if 80GA produced donees 948, 949 and 950, the counter stands at 951 and
                ' 80GB starts at Max(950, 951) = 951; with no 80GA donees it is still 948, so 80GB
                ' starts at its own seed 950.
                TxnDonDon50PercentNoApprReqd_Id = Max(TxnDonDon50PercentNoApprReqd_Id, TxnDoneeWithPAN_Id)
                ' 80GB entries feed Don50PercentNoApprReqd under category id 948, with the same
                ' two-pass pattern.
                rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GB') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    totdon = 0
                    toteligible = 0
                    rs1.MoveFirst()
                    While Not rs1.EOF
                        totdon = totdon + Val(rs1.Fields("fig_1").Value & "")
                        toteligible = toteligible + Val(rs1.Fields("fig_2").Value & "")
                        rs1.MoveNext()
                    End While
                    row1 = dt2.NewRow()
                    row1("TotEligibleDon50Percent") = Val(toteligible)
                    row1("TotDon50PercentNoApprReqd") = Val(totdon)
                    row1("Don50PercentNoApprReqd_Id") = Val("948")
                    row1("Schedule80G_Id") = Val("946")
                    dt2.Rows.Add(row1)

                    rs1.MoveFirst()
                    While Not rs1.EOF
                        If Val(rs1.Fields("fig_1").Value & "") <> 0 Then
                            row4 = dt5.NewRow()
                            row4("DoneeWithPanName") = Trim(rs1.Fields("name").Value & "")
                            row4("DoneePAN") = Trim(rs1.Fields("fig_12").Value & "")
                            row4("DonationAmt") = Val(rs1.Fields("fig_1").Value & "")
                            row4("EligibleDonationAmt") = Val(rs1.Fields("fig_2").Value & "")
                            row4("DoneewithPAN_Id") = Val(TxnDonDon50PercentNoApprReqd_Id)
                            row4("Don50PercentNoApprReqd_Id") = Val("948")
                            dt5.Rows.Add(row4)

                            row2 = dt6.NewRow()
                            row2("AddrDetail") = rs1.Fields("add").Value & ""
                            row2("CityOrTownOrDistrict") = rs1.Fields("city").Value & ""
                            row2("StateCode") = GetStateCode(rs1.Fields("state").Value & "")
                            row2("PinCode") = Val(rs1.Fields("pin").Value & "" & "")
                            row2("DoneewithPAN_Id") = Val(TxnDonDon50PercentNoApprReqd_Id)
                            dt6.Rows.Add(row2)
                            TxnDonDon50PercentNoApprReqd_Id = TxnDonDon50PercentNoApprReqd_Id + 1
                        End If
                        rs1.MoveNext()
                    End While
                End If
                rs1.Close()

                ' The same chaining carries the counter into 80GC, so its donee ids continue after
                ' the last 80GB donee.
                TxnDonDon100PercentApprReqd_Id = Max(TxnDonDon100PercentApprReqd_Id, TxnDonDon50PercentNoApprReqd_Id)
                ' 80GC entries feed Don100PercentApprReqd under category id 949.
                rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GC') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    totdon = 0
                    toteligible = 0
                    rs1.MoveFirst()
                    While Not rs1.EOF
                        totdon = totdon + Val(rs1.Fields("fig_1").Value & "")
                        toteligible = toteligible + Val(rs1.Fields("fig_2").Value & "")
                        rs1.MoveNext()
                    End While
                    row3 = dt3.NewRow()
                    row3("TotEligibleDon100PercentApprReqd") = Val(toteligible)
                    row3("TotDon100PercentApprReqd") = Val(totdon)
                    row3("Don100PercentApprReqd_Id") = Val("949")
                    row3("Schedule80G_Id") = Val("946")
                    dt3.Rows.Add(row3)

                    rs1.MoveFirst()
                    While Not rs1.EOF
                        If Val(rs1.Fields("fig_1").Value & "") <> 0 Then
                            row4 = dt5.NewRow()
                            row4("DoneeWithPanName") = Trim(rs1.Fields("name").Value & "")
                            row4("DoneePAN") = Trim(rs1.Fields("fig_12").Value & "")
                            row4("DonationAmt") = Val(rs1.Fields("fig_1").Value & "")
                            row4("EligibleDonationAmt") = Val(rs1.Fields("fig_2").Value & "")
                            row4("DoneewithPAN_Id") = Val(TxnDonDon100PercentApprReqd_Id)
                            row4("Don100PercentApprReqd_Id") = Val("949")
                            dt5.Rows.Add(row4)

                            row2 = dt6.NewRow()
                            row2("AddrDetail") = rs1.Fields("add").Value & ""
                            row2("CityOrTownOrDistrict") = rs1.Fields("city").Value & ""
                            row2("StateCode") = GetStateCode(rs1.Fields("state").Value & "")
                            row2("PinCode") = Val(rs1.Fields("pin").Value & "" & "")
                            row2("DoneewithPAN_Id") = Val(TxnDonDon100PercentApprReqd_Id)
                            dt6.Rows.Add(row2)
                            TxnDonDon100PercentApprReqd_Id = TxnDonDon100PercentApprReqd_Id + 1
                        End If
                        rs1.MoveNext()
                    End While
                End If
                rs1.Close()

                ' The last link in the chain: 80GD donee ids continue after the highest id used by
                ' any earlier category.
                TxnDonDon50PercentApprReqd_Id = Max(TxnDonDon50PercentApprReqd_Id, TxnDonDon100PercentApprReqd_Id)
                ' 80GD entries feed Don50PercentApprReqd under category id 950.
                rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GD') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    totdon = 0
                    toteligible = 0
                    rs1.MoveFirst()
                    While Not rs1.EOF
                        totdon = totdon + Val(rs1.Fields("fig_1").Value & "")
                        toteligible = toteligible + Val(rs1.Fields("fig_2").Value & "")
                        rs1.MoveNext()
                    End While
                    row14 = dt4.NewRow()
                    row14("TotEligibleDon50PercentApprReqd") = Val(toteligible)
                    row14("TotDon50PercentApprReqd") = Val(totdon)
                    row14("Don50PercentApprReqd_Id") = Val("950")
                    row14("Schedule80G_Id") = Val("946")
                    dt4.Rows.Add(row14)

                    rs1.MoveFirst()
                    While Not rs1.EOF
                        If Val(rs1.Fields("fig_1").Value & "") <> 0 Then
                            row4 = dt5.NewRow()
                            row4("DoneeWithPanName") = Trim(rs1.Fields("name").Value & "")
                            row4("DoneePAN") = Trim(rs1.Fields("fig_12").Value & "")
                            row4("DonationAmt") = Val(rs1.Fields("fig_1").Value & "")
                            row4("EligibleDonationAmt") = Val(rs1.Fields("fig_2").Value & "")
                            row4("DoneewithPAN_Id") = Val(TxnDonDon50PercentApprReqd_Id)
                            row4("Don50PercentApprReqd_Id") = Val("950")
                            dt5.Rows.Add(row4)

                            row2 = dt6.NewRow()
                            row2("AddrDetail") = rs1.Fields("add").Value & ""
                            row2("CityOrTownOrDistrict") = rs1.Fields("city").Value & ""
                            row2("StateCode") = GetStateCode(rs1.Fields("state").Value & "")
                            row2("PinCode") = Val(rs1.Fields("pin").Value & "" & "")
                            row2("DoneewithPAN_Id") = Val(TxnDonDon50PercentApprReqd_Id)
                            dt6.Rows.Add(row2)
                            TxnDonDon50PercentApprReqd_Id = TxnDonDon50PercentApprReqd_Id + 1
                        End If
                        rs1.MoveNext()
                    End While
                End If
                rs1.Close()
            End If
            ' Closed whether or not any donation was found; rs is only opened inside the year
            ' check, so it is closed there too.
            rs.Close()
            rs = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds at most one TaxReturnPreparer row, taken from the first TRP record in ret_taxes for
    ''' Glcode, so any further TRP records are ignored. Unlike the 80G method, it runs for every
    ''' year.
    ''' </summary>
    Public Sub TRP_Details(ByRef das As DataSet)
        Dim sv As New ADODB.Recordset
        sv.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        sv.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'TRP'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If sv.RecordCount > 0 Then
            Dim dt As New DataTable
            dt = das.Tables("TaxReturnPreparer")

            Dim row As DataRow

            row = dt.NewRow()
            ' The preparer's identification number and name are read from the name_bank and
            ' add_bank1 columns and copied without trimming.
            row("IdentificationNoOfTRP") = (sv.Fields("name_bank").Value & "")
            row("NameOfTRP") = sv.Fields("add_bank1").Value & ""
            ' Passed through Val, so a null or non-numeric value is stored as 0.
            row("ReImbFrmGov") = Val(sv.Fields("add_bank2").Value & "")
            ' Ties the preparer row to the same single parent row as the 80G summary.
            row("ZALVERIX4S_Id") = Val("1")
            dt.Rows.Add(row)
        End If
        sv.Close()
        sv = Nothing
    End Sub

End Class
