' Reads the donation entries stored in ret_dep1 for the current Glcode and writes them into the
' Schedule80G tables of the passed DataSet. A first query over all four d_type values sums fig_1
' and fig_2 into one Schedule80G row. Then one query per d_type (80GA, 80GB, 80GC, 80GD) fills
' that category's total row. It also adds, for each entry, a DoneeWithPan row and a matching
' AddressDetail row. Child rows reach their parent through fixed Id values, and each donee is tied
' to its address by a per-category DoneewithPAN_Id counter. Nothing is written when the first
' query finds no rows, and the shared rs1 recordset is closed before it is reopened for each
' category.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports ADODB

Partial Public Class clsMain

    ''' <summary>
    ''' The DataSet must already hold the seven tables named below with the columns written here. A
    ''' missing table leaves its variable Nothing, and the first NewRow on it throws. Rows are only
    ''' appended, so calling this twice for the same code adds a second set.
    ''' </summary>
    Public Sub Schedule80G_Details_2012(ByRef das As DataSet)

        'Schedule80G
        'Don100Percent
        'Don50PercentNoApprReqd
        'Don100PercentApprReqd
        'Don50PercentApprReqd
        'DoneeWithPan
        'AddressDetail
        Dim dt80G As New DataTable
        dt80G = das.Tables("Schedule80G")
        Dim dr80G As DataRow
        Dim dttotdon100per As New DataTable
        dttotdon100per = das.Tables("Don100Percent")
        Dim drtotdon100per As DataRow
        Dim dttotdon50per As New DataTable
        dttotdon50per = das.Tables("Don50PercentNoApprReqd")
        Dim drtotdon50per As DataRow

        Dim dttotdon100perreq As New DataTable
        dttotdon100perreq = das.Tables("Don100PercentApprReqd")
        Dim drtotdon100perreq As DataRow
        Dim dttotdon50perreq As New DataTable
        dttotdon50perreq = das.Tables("Don50PercentApprReqd")
        Dim drtotdon50perreq As DataRow

        Dim dtdonee As New DataTable
        dtdonee = das.Tables("DoneeWithPan")
        Dim drdonee As DataRow
        Dim dtadd As New DataTable
        dtadd = das.Tables("AddressDetail")
        Dim dradd As DataRow

        ' totcrdamt sums fig_1 and totmisamt sums fig_2. They are written to the "TotalDonations"
        ' and "TotalEligible" columns respectively, whatever the variable names suggest.
        Dim mamt, crdamt, totcrdamt, totmisamt As Double
        totcrdamt = 0
        totmisamt = 0
        Dim rs As New ADODB.Recordset
        ' A client-side static cursor makes RecordCount report the real row count, so the
        ' RecordCount > 0 tests below work.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim don100perid As Double
        Dim don50perid As Double
        Dim don100perappid As Double
        Dim don50perappid As Double

        ' Starting DoneewithPAN_Id for each category. Each counter rises by one per donee written,
        ' so in-category ids stay unique and donee and address rows share the same value.
        don100perid = 948
        don50perid = 1950
        don100perappid = 2951
        don50perappid = 3952

        ' Doubling single quotes keeps a quote inside Glcode from ending the SQL string literal in
        ' the queries below.
        Dim codeSql As String = Replace(Trim(Glcode), "'", "''")

        ' fig_1 is compared as text to '0', so a stored value such as "0.00" still passes this
        ' filter. Such a value only adds zero to the sums.
        rs.Open("select * from ret_dep1 where code = '" & codeSql & "' and (d_type='80GA' OR d_type='80GB' OR d_type='80GC' OR d_type='80GD') and fig_1 <>'0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then

            rs.MoveFirst()
            Do While rs.EOF <> True

                ' Concatenating with "" turns a Null field into an empty string, which Val reads
                ' as 0. Text that is not numeric also yields 0, or just its leading digits.
                mamt = Val("" & rs.Fields("fig_1").Value & "")
                crdamt = Val("" & rs.Fields("fig_2").Value & "")

                ' Example: 80GA rows with fig_1 5000 and 3000 and fig_2 5000 and 1500 give
                ' totcrdamt 8000 and totmisamt 6500.
                totcrdamt = totcrdamt + mamt
                totmisamt = totmisamt + crdamt

                rs.MoveNext()
            Loop

            ' The grand-total row is added only here, inside the RecordCount check. A code with no
            ' qualifying entries therefore leaves every table untouched.
            dr80G = dt80G.NewRow
            dr80G("TotalEligibleDonationsUs80G") = Val(totmisamt)
            dr80G("TotalDonationsUs80G") = Val(totcrdamt)
            dr80G("Schedule80G_Id") = Val("946")
            ' The column name is built from the value of ITRNO plus "_Id", so that column must
            ' exist in Schedule80G.
            dr80G(ITRNO & "_Id") = Val("1")
            dt80G.Rows.Add(dr80G)

            ' Each category query repeats the base filter with a single d_type, so the four
            ' category sums together match the grand total above.
            rs1.Open("select * from ret_dep1 where code = '" & codeSql & "' and (d_type='80GA') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                ' The totals are reset so the category sums exclude the amounts already added to
                ' the grand total.
                totcrdamt = 0
                totmisamt = 0
                rs1.MoveFirst()
                Do While rs1.EOF <> True

                    mamt = Val("" & rs1.Fields("fig_1").Value & "")
                    crdamt = Val("" & rs1.Fields("fig_2").Value & "")

                    totcrdamt = totcrdamt + mamt
                    totmisamt = totmisamt + crdamt

                    rs1.MoveNext()
                Loop

                ' The 80GA total row links to the Schedule80G row through Schedule80G_Id 946, the
                ' same value set on that row.
                drtotdon100per = dttotdon100per.NewRow
                drtotdon100per("TotEligibleDon100Percent") = Val(totmisamt)
                drtotdon100per("TotDon100Percent") = Val(totcrdamt)
                drtotdon100per("Don100Percent_Id") = Val("947")
                drtotdon100per("Schedule80G_Id") = Val("946")
                dttotdon100per.Rows.Add(drtotdon100per)

                ' A second pass over the same static recordset writes one donee per entry. This
                ' needs the cursor to be scrollable back to the first record.
                rs1.MoveFirst()
                Do While rs1.EOF <> True
                    ' This numeric check skips entries whose fig_1 is non-zero text but evaluates
                    ' to 0 (for example "0.00"). Such entries still counted toward the total row.
                    If Val("" & rs1.Fields("fig_1").Value & "") <> 0 Then

                        drdonee = dtdonee.NewRow
                        drdonee("DoneeWithPanName") = Trim("" & rs1.Fields("name").Value & "")
                        drdonee("DoneePAN") = Trim("" & rs1.Fields("fig_12").Value & "")
                        drdonee("DonationAmt") = Val("" & rs1.Fields("fig_1").Value & "")
                        drdonee("EligibleDonationAmt") = Val("" & rs1.Fields("fig_2").Value & "")
                        drdonee("DoneewithPAN_Id") = Val(don100perid)
                        drdonee("Don100Percent_Id") = Val("947")
                        dtdonee.Rows.Add(drdonee)

                        ' Each address row carries the same DoneewithPAN_Id as the donee row just
                        ' added, which is what pairs them.
                        dradd = dtadd.NewRow
                        dradd("AddrDetail") = "" & rs1.Fields("add").Value & ""
                        dradd("CityOrTownOrDistrict") = "" & rs1.Fields("city").Value & ""
                        ' The raw state text from the record is passed through GetStateCode before
                        ' being stored.
                        dradd("StateCode") = GetStateCode("" & rs1.Fields("state").Value & "")
                        ' A pin that is empty or not numeric is stored as 0.
                        dradd("PinCode") = Val("" & rs1.Fields("pin").Value & "" & "")
                        dradd("DoneewithPAN_Id") = Val(don100perid)
                        dtadd.Rows.Add(dradd)

                        ' The counter only advances when a donee is written, so skipped entries
                        ' leave no gaps in the ids.
                        don100perid = don100perid + 1

                    End If
                    rs1.MoveNext()
                Loop

            End If
            ' rs1 is closed even when its query returned no rows, because reopening an ADO
            ' Recordset that is still open raises an error.
            rs1.Close()

            rs1.Open("select * from ret_dep1 where code = '" & codeSql & "' and (d_type='80GB') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then

                totcrdamt = 0
                totmisamt = 0

                rs1.MoveFirst()
                Do While rs1.EOF <> True

                    mamt = Val("" & rs1.Fields("fig_1").Value & "")
                    crdamt = Val("" & rs1.Fields("fig_2").Value & "")

                    totcrdamt = totcrdamt + mamt
                    totmisamt = totmisamt + crdamt

                    rs1.MoveNext()
                Loop

                ' The 80GB total row uses Don50PercentNoApprReqd_Id 948. Its donees below point
                ' back to it with that same value.
                drtotdon50per = dttotdon50per.NewRow
                drtotdon50per("TotEligibleDon50Percent") = Val(totmisamt)
                drtotdon50per("TotDon50PercentNoApprReqd") = Val(totcrdamt)
                drtotdon50per("Don50PercentNoApprReqd_Id") = Val("948")
                drtotdon50per("Schedule80G_Id") = Val("946")
                dttotdon50per.Rows.Add(drtotdon50per)


                rs1.MoveFirst()
                Do While rs1.EOF <> True
                    If Val("" & rs1.Fields("fig_1").Value & "") <> 0 Then

                        drdonee = dtdonee.NewRow
                        drdonee("DoneeWithPanName") = Trim("" & rs1.Fields("name").Value & "")
                        drdonee("DoneePAN") = Trim("" & rs1.Fields("fig_12").Value & "")
                        drdonee("DonationAmt") = Val("" & rs1.Fields("fig_1").Value & "")
                        drdonee("EligibleDonationAmt") = Val("" & rs1.Fields("fig_2").Value & "")
                        ' 80GB donees take their ids from don50perid, which started at 1950,
                        ' separate from the 80GA counter.
                        drdonee("DoneewithPAN_Id") = Val(don50perid)
                        drdonee("Don50PercentNoApprReqd_Id") = Val("948")
                        dtdonee.Rows.Add(drdonee)

                        dradd = dtadd.NewRow
                        dradd("AddrDetail") = "" & rs1.Fields("add").Value & ""
                        dradd("CityOrTownOrDistrict") = "" & rs1.Fields("city").Value & ""
                        dradd("StateCode") = GetStateCode("" & rs1.Fields("state").Value & "")
                        dradd("PinCode") = Val("" & rs1.Fields("pin").Value & "" & "")
                        dradd("DoneewithPAN_Id") = Val(don50perid)
                        dtadd.Rows.Add(dradd)

                        don50perid = don50perid + 1

                    End If
                    rs1.MoveNext()
                Loop

            End If
            rs1.Close()

            ' The 80GC block follows the 80GA pattern, with parent id 949 and ids from
            ' don100perappid.
            rs1.Open("select * from ret_dep1 where code = '" & codeSql & "' and (d_type='80GC') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then

                totcrdamt = 0
                totmisamt = 0

                rs1.MoveFirst()
                Do While rs1.EOF <> True

                    mamt = Val("" & rs1.Fields("fig_1").Value & "")
                    crdamt = Val("" & rs1.Fields("fig_2").Value & "")

                    totcrdamt = totcrdamt + mamt
                    totmisamt = totmisamt + crdamt

                    rs1.MoveNext()
                Loop

                ' The totals here hold only 80GC sums, since they were reset just above.
                drtotdon100perreq = dttotdon100perreq.NewRow
                drtotdon100perreq("TotEligibleDon100PercentApprReqd") = Val(totmisamt)
                drtotdon100perreq("TotDon100PercentApprReqd") = Val(totcrdamt)
                drtotdon100perreq("Don100PercentApprReqd_Id") = Val("949")
                drtotdon100perreq("Schedule80G_Id") = Val("946")
                dttotdon100perreq.Rows.Add(drtotdon100perreq)

                rs1.MoveFirst()
                Do While rs1.EOF <> True
                    If Val("" & rs1.Fields("fig_1").Value & "") <> 0 Then

                        drdonee = dtdonee.NewRow
                        drdonee("DoneeWithPanName") = Trim("" & rs1.Fields("name").Value & "")
                        drdonee("DoneePAN") = Trim("" & rs1.Fields("fig_12").Value & "")
                        drdonee("DonationAmt") = Val("" & rs1.Fields("fig_1").Value & "")
                        drdonee("EligibleDonationAmt") = Val("" & rs1.Fields("fig_2").Value & "")
                        ' Each donee row links to its category row through the category's own Id
                        ' column. Only that one parent column is set on each donee row.
                        drdonee("DoneewithPAN_Id") = Val(don100perappid)
                        drdonee("Don100PercentApprReqd_Id") = Val("949")
                        dtdonee.Rows.Add(drdonee)

                        dradd = dtadd.NewRow
                        dradd("AddrDetail") = "" & rs1.Fields("add").Value & ""
                        dradd("CityOrTownOrDistrict") = "" & rs1.Fields("city").Value & ""
                        dradd("StateCode") = GetStateCode("" & rs1.Fields("state").Value & "")
                        dradd("PinCode") = Val("" & rs1.Fields("pin").Value & "" & "")
                        dradd("DoneewithPAN_Id") = Val(don100perappid)
                        dtadd.Rows.Add(dradd)

                        don100perappid = don100perappid + 1

                    End If
                    rs1.MoveNext()
                Loop

            End If

            rs1.Close()

            ' The 80GD block repeats the pattern with parent id 950 and ids from don50perappid.
            rs1.Open("select * from ret_dep1 where code = '" & codeSql & "' and (d_type='80GD') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then

                totcrdamt = 0
                totmisamt = 0

                rs1.MoveFirst()
                Do While rs1.EOF <> True

                    mamt = Val("" & rs1.Fields("fig_1").Value & "")
                    crdamt = Val("" & rs1.Fields("fig_2").Value & "")

                    totcrdamt = totcrdamt + mamt
                    totmisamt = totmisamt + crdamt

                    rs1.MoveNext()
                Loop

                ' The eligible total comes from fig_2 and the donation total from fig_1, as in
                ' every other category.
                drtotdon50perreq = dttotdon50perreq.NewRow
                drtotdon50perreq("TotEligibleDon50PercentApprReqd") = Val(totmisamt)
                drtotdon50perreq("TotDon50PercentApprReqd") = Val(totcrdamt)
                drtotdon50perreq("Don50PercentApprReqd_Id") = Val("950")
                drtotdon50perreq("Schedule80G_Id") = Val("946")
                dttotdon50perreq.Rows.Add(drtotdon50perreq)

                rs1.MoveFirst()
                Do While rs1.EOF <> True
                    If Val("" & rs1.Fields("fig_1").Value & "") <> 0 Then

                        drdonee = dtdonee.NewRow
                        drdonee("DoneeWithPanName") = Trim("" & rs1.Fields("name").Value & "")
                        drdonee("DoneePAN") = Trim("" & rs1.Fields("fig_12").Value & "")
                        drdonee("DonationAmt") = Val("" & rs1.Fields("fig_1").Value & "")
                        drdonee("EligibleDonationAmt") = Val("" & rs1.Fields("fig_2").Value & "")
                        ' Ids continue from don50perappid, which started at 3952 and rises once
                        ' per donee written.
                        drdonee("DoneewithPAN_Id") = Val(don50perappid)
                        drdonee("Don50PercentApprReqd_Id") = Val("950")
                        dtdonee.Rows.Add(drdonee)

                        dradd = dtadd.NewRow
                        dradd("AddrDetail") = "" & rs1.Fields("add").Value & ""
                        dradd("CityOrTownOrDistrict") = "" & rs1.Fields("city").Value & ""
                        dradd("StateCode") = GetStateCode("" & rs1.Fields("state").Value & "")
                        dradd("PinCode") = Val("" & rs1.Fields("pin").Value & "" & "")
                        dradd("DoneewithPAN_Id") = Val(don50perappid)
                        dtadd.Rows.Add(dradd)

                        don50perappid = don50perappid + 1

                    End If
                    rs1.MoveNext()
                Loop

            End If
            ' Closing here leaves rs1 closed whether or not the 80GD query found rows. This
            ' matters because rs1 is only opened inside the outer If.
            rs1.Close()

        End If
        ' rs is closed on both paths, since it was opened before the RecordCount check.
        rs.Close()
        rs = Nothing

    End Sub

End Class
