' Copies TDS records for the current Glcode from the ADODB connection con into tables of the
' DataSet it is given. ScheduleTDS1_Details builds the salary schedule from ret_taxded.
' ScheduleTDS2_Details, or the reduced ScheduleTDS2_DetailsOld, builds the other-than-salary
' schedule from ret_taxes. Each schedule adds one parent row with a fixed id (54 or 57), then one
' detail row and one EmployerOrDeductorOrCollectDetl row per qualifying record, linked by running
' child ids. The first four characters of GlYear decide which columns are filled; before 2011
' employer rows also get explicit ids and AddressDetail rows, and ScheduleTDS2_Details continues
' those ids from rows already in the table, so the salary schedule should run first. The class
' fields TDSONSAL_2015, TDSONSAL_2015_Count and TDSOTHSAL_2015 collect totals, and a state that
' GetStateCode maps to 0 shows a message and ends the program.
Partial Public Class clsMain

    ''' <summary>
    ''' Builds the salary schedule: one TDSonSalaries row with id 54, then for each qualifying
    ''' ret_taxded record a TDSonSalary row tied to an employer row through TDSonSalary_Id. The
    ''' DataSet is only read for its tables, and rows are added to those tables in place.
    ''' </summary>
    Public Sub ScheduleTDS1_Details( _
     ByRef das As System.Data.DataSet)

        Dim CompDest As System.Data.DataTable
        Dim Address As System.Data.DataTable

        Dim CompDestRw As System.Data.DataRow
        Dim AddressRw As System.Data.DataRow
        Dim rst_TdsSal As ADODB.Recordset

        Dim TDSonSalary_Row As System.Data.DataRow

        ' Reset on every call, so both fields reflect only the records written by this call.
        TDSONSAL_2015 = 0
        TDSONSAL_2015_Count = 0

        Dim TDSonSalaries As New System.Data.DataTable
        TDSonSalaries = das.Tables("TDSonSalaries")

        Dim TDSonSalary_id As Double
        Dim EmployerOrDeductorOrCollectDetl_Id As Double

        Dim TDSonSalaryTable As New System.Data.DataTable
        TDSonSalaryTable = das.Tables("TDSonSalary")

        CompDest = New System.Data.DataTable
        CompDest = das.Tables("EmployerOrDeductorOrCollectDetl")

        Address = New System.Data.DataTable
        Address = das.Tables("AddressDetail")

        rst_TdsSal = New ADODB.Recordset
        rst_TdsSal.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Child ids start just above the parent id 54, and both counters advance together once per
        ' written record, so the nth written record gets 54+n and 55+n (the first gets 55 and 56).
        TDSonSalary_id = 55
        EmployerOrDeductorOrCollectDetl_Id = 56

        ' Single quotes in Glcode are doubled so it stays one SQL string literal; records with a
        ' null fig_5 are excluded by the query itself.
        rst_TdsSal.Open("select * from ret_taxded where code = '" & Replace(Trim(Glcode), "'", "''") & "' and fig_5 is not null", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rst_TdsSal.RecordCount > 0 Then
            ' Or evaluates both sides, so AnyTdsSalNonZero always runs and moves the cursor; from
            ' 2015 on, the schedule is written even when every fig_11 is zero.
            If AnyTdsSalNonZero(rst_TdsSal) Or Val(Mid(GlYear, 1, 4)) >= 2015 Then
                Dim TDSonSalariesRow As System.Data.DataRow
           
                ' The parent row is added once, before the loop, and every detail row points back
                ' to it through TDSonSalaries_Id 54.
                TDSonSalariesRow = TDSonSalaries.NewRow

                TDSonSalariesRow("TDSonSalaries_Id") = Val("54")
                TDSonSalariesRow("ZALVERIX4s_Id") = Val("1")
                TDSonSalaries.Rows.Add(TDSonSalariesRow)
                ' Required because AnyTdsSalNonZero leaves the cursor on the first nonzero record
                ' or at EOF.
                rst_TdsSal.MoveFirst()
                Do While Not rst_TdsSal.EOF
                    ' The same rule applies per record: before 2015, a record with zero fig_11
                    ' writes nothing and uses no id.
                    If Val(rst_TdsSal.Fields("fig_11").Value & "") <> 0 Or Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        TDSonSalary_Row = TDSonSalaryTable.NewRow

                        TDSonSalary_Row("IncChrgSal") = Val(rst_TdsSal.Fields("fig_5").Value & "")
                        ' For example, a GlYear starting "2010" gives 2010, so these three columns
                        ' are filled; from 2011 they stay unset.
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            TDSonSalary_Row("DeductUnderChapVIA") = Val(rst_TdsSal.Fields("fig_7").Value & "")
                            TDSonSalary_Row("TaxPayIncluSurchEdnCes") = Val(rst_TdsSal.Fields("fig_9").Value & "")
                            TDSonSalary_Row("TaxPayRefund") = Val(rst_TdsSal.Fields("fig_12").Value & "")
                        End If

                        TDSonSalary_Row("TotalTDSSal") = Val(rst_TdsSal.Fields("fig_11").Value & "")
                        ' Amounts accumulate, but the count is only set to 1, marking that at
                        ' least one salary record was written rather than counting them.
                        TDSONSAL_2015 = TDSONSAL_2015 + Val(rst_TdsSal.Fields("fig_11").Value & "")
                        TDSONSAL_2015_Count = 1

                        TDSonSalary_Row("TDSonSalary_Id") = Val(TDSonSalary_id)
                        TDSonSalary_Row("TDSonSalaries_Id") = Val("54")
                        TDSonSalaryTable.Rows.Add(TDSonSalary_Row)

                        CompDestRw = CompDest.NewRow

                        CompDestRw("TAN") = Trim(rst_TdsSal.Fields("fig_4").Value & "")
                        ' UTN is copied only for year 2009, and only when it is not blank after
                        ' trimming.
                        If Val(Mid(GlYear, 1, 4)) = 2009 Then
                            If Trim(rst_TdsSal.Fields("utn").Value & "") <> "" Then
                                CompDestRw("UTN") = Trim(rst_TdsSal.Fields("UTN").Value & "")
                            End If
                        End If
                        CompDestRw("EmployerOrDeductorOrCollecterName") = rst_TdsSal.Fields("add1").Value & ""
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            ' From 2011 the employer row gets no id of its own and is linked only
                            ' by TDSonSalary_Id; the AddressDetail rows that would use that id are
                            ' not built then either.
                            CompDestRw("EmployerOrDeductorOrCollectDetl_Id") = Val(EmployerOrDeductorOrCollectDetl_Id)
                        End If
                        CompDestRw("TDSonSalary_Id") = Val(TDSonSalary_id)
                        CompDest.Rows.Add(CompDestRw)

                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            AddressRw = Address.NewRow

                            AddressRw("AddrDetail") = rst_TdsSal.Fields("add2").Value & ""
                            AddressRw("CityOrTownOrDistrict") = rst_TdsSal.Fields("add3").Value & ""
                            ' A result of 0 means GetStateCode did not recognise the state text.
                            ' End stops the whole program at once, leaving the recordset open and
                            ' the DataSet unfinished.
                            If GetStateCode(rst_TdsSal.Fields("add4").Value & "") <> 0 Then
                                AddressRw("StateCode") = GetStateCode(rst_TdsSal.Fields("add4").Value & "")
                            Else
                                MsgBox("Please fill the State of Employer in Form 16 Details Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                                End
                            End If
                            AddressRw("PinCode") = Val(rst_TdsSal.Fields("fig_8870").Value & "")
                            AddressRw("EmployerOrDeductorOrCollectDetl_Id") = Val(EmployerOrDeductorOrCollectDetl_Id)
                            Address.Rows.Add(AddressRw)
                        End If

                       
                        ' Incremented only inside the If, so skipped records leave no gaps in the
                        ' ids.
                        TDSonSalary_id = TDSonSalary_id + 1
                        EmployerOrDeductorOrCollectDetl_Id = EmployerOrDeductorOrCollectDetl_Id + 1
                    End If

                    rst_TdsSal.MoveNext()
                Loop
            End If
        End If
        ' Reached on every path except the End above.
        rst_TdsSal.Close()
    End Sub

    ''' <summary>
    ''' Builds the other-than-salary schedule from ret_taxes TDS records: one TDSonOthThanSals row
    ''' with id 57, then for each record with a nonzero bank_amt a TDSonOthThanSal row linked to an
    ''' employer row by TDSonOthThanSal_Id.
    ''' </summary>
    Public Sub ScheduleTDS2_Details( _
       ByRef das As System.Data.DataSet)

        Dim CompDest As System.Data.DataTable
        Dim Address As System.Data.DataTable

        Dim CompDestRw As System.Data.DataRow
        Dim AddressRw As System.Data.DataRow
        Dim rst_TdsSal As ADODB.Recordset

        Dim TDSonOthThanSal_Id As Double = 58
        Dim EmployerOrDeductorOrCollectDetl_Id As Double = 59
        ' Before 2011 the salary employer rows share these ids, so they continue above those.
        If Val(Mid(GlYear, 1, 4)) < 2011 Then
            ' For example, if salary rows hold ids 56 and 57, Max(59, 58) keeps 59; with ids 56 to
            ' 60 the start becomes 61. A blank id becomes "" when concatenated, and Val gives 0,
            ' so it contributes 1 and never beats the floor of 59.
            For Each DetlRw As System.Data.DataRow In das.Tables("EmployerOrDeductorOrCollectDetl").Rows
                EmployerOrDeductorOrCollectDetl_Id = Math.Max(EmployerOrDeductorOrCollectDetl_Id, Val(DetlRw("EmployerOrDeductorOrCollectDetl_Id") & "") + 1)
            Next
        End If


        Dim TDSonOthThanSals As New System.Data.DataTable
        TDSonOthThanSals = das.Tables("TDSonOthThanSals")

        Dim TDSonOthThanSalary_Row As System.Data.DataRow

        Dim TDSonOthThanSalTab As New System.Data.DataTable
        TDSonOthThanSalTab = das.Tables("TDSonOthThanSal")

        CompDest = New System.Data.DataTable
        CompDest = das.Tables("EmployerOrDeductorOrCollectDetl")

        Address = New System.Data.DataTable
        Address = das.Tables("AddressDetail")

        rst_TdsSal = New ADODB.Recordset
        rst_TdsSal.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The query is limited to D_type 'TDS' for this Glcode; the Val checks below still decide
        ' which records count as zero.
        rst_TdsSal.Open("select * from ret_taxes where bank_amt <> '0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rst_TdsSal.RecordCount > 0 Then

            rst_TdsSal.MoveFirst()
            ' Leading records with zero amounts are passed over first; the schedule row is added
            ' only if some record remains.
            While rst_TdsSal.EOF = False AndAlso Val(rst_TdsSal.Fields("bank_amt").Value & "") = 0
                rst_TdsSal.MoveNext()
            End While
            ' If every amount is zero, EOF is reached and no parent row is written, so the
            ' schedule is left out rather than written empty.
            If rst_TdsSal.EOF = False Then


                Dim TDSonOthThanSalsRow As System.Data.DataRow

                TDSonOthThanSalsRow = TDSonOthThanSals.NewRow

                TDSonOthThanSalsRow("TDSonOthThanSals_Id") = Val("57")
                TDSonOthThanSalsRow("ZALVERIX4S_Id") = Val("1")
                TDSonOthThanSals.Rows.Add(TDSonOthThanSalsRow)

                Do While Not rst_TdsSal.EOF
                    ' Zero amounts can still appear after the first nonzero record, so the check
                    ' repeats for each record.
                    If Val(rst_TdsSal.Fields("bank_amt").Value & "") <> 0 Then

                        TDSonOthThanSalary_Row = TDSonOthThanSalTab.NewRow

                        ' For example, a GlYear starting "2018" fills RcptDtls26AS and, because
                        ' 2018 is at least 2012, also UniqueTDSCerNo and DeductedYr, but not
                        ' AmtPaid or DatePayCred.
                        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                            TDSonOthThanSalary_Row("RcptDtls26AS") = Val((rst_TdsSal.Fields("amt_recd").Value & ""))
                        End If

                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            TDSonOthThanSalary_Row("AmtPaid") = Val(rst_TdsSal.Fields("amt_recd").Value & "")
                            If Trim(rst_TdsSal.Fields("date_dep").Value & "") <> "" Then
                                TDSonOthThanSalary_Row("DatePayCred") = MdaDate(rst_TdsSal.Fields("date_dep").Value & "")
                            Else
                                ' A fixed date is written when date_dep is blank, so DatePayCred
                                ' is never left unset before 2011.
                                TDSonOthThanSalary_Row("DatePayCred") = "2007-01-01"
                            End If

                        End If

                        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                            ' Unlike the 2009 UTN test below, this test does not trim, so a UTN
                            ' made only of spaces is still copied.
                            If (rst_TdsSal.Fields("UTN").Value & "") <> "" Then
                                TDSonOthThanSalary_Row("UniqueTDSCerNo") = rst_TdsSal.Fields("UTN").Value & ""
                            End If
                            TDSonOthThanSalary_Row("DeductedYr") = rst_TdsSal.Fields("year").Value & ""

                        End If

                        TDSonOthThanSalary_Row("TotTDSOnAmtPaid") = Val(rst_TdsSal.Fields("bank_amt").Value & "")
                        TDSonOthThanSalary_Row("ClaimOutOfTotTDSOnAmtPaid") = Val(rst_TdsSal.Fields("last_amt").Value & "")

                        ' This method never resets the field, unlike TDSONSAL_2015 in
                        ' ScheduleTDS1_Details, so it adds to whatever value it held before the
                        ' call; it sums last_amt, the claimed amount, not bank_amt.
                        TDSOTHSAL_2015 = TDSOTHSAL_2015 + Val(rst_TdsSal.Fields("last_amt").Value & "")
                        TDSonOthThanSalary_Row("TDSonOthThanSal_Id") = Val(TDSonOthThanSal_Id)
                        TDSonOthThanSalary_Row("TDSonOthThanSals_Id") = Val("57")
                        TDSonOthThanSalTab.Rows.Add(TDSonOthThanSalary_Row)

                        CompDestRw = CompDest.NewRow

                        ' Assigned without & "", so a null tan goes into the row as DBNull rather
                        ' than as an empty string.
                        CompDestRw("TAN") = rst_TdsSal.Fields("tan").Value
                        If Val(Mid(GlYear, 1, 4)) = 2009 Then
                            If Trim(rst_TdsSal.Fields("utn").Value & "") <> "" Then
                                CompDestRw("UTN") = rst_TdsSal.Fields("utn").Value
                            End If
                        End If

                        CompDestRw("EmployerOrDeductorOrCollecterName") = rst_TdsSal.Fields("name_bank").Value & ""

                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            CompDestRw("EmployerOrDeductorOrCollectDetl_Id") = Val(EmployerOrDeductorOrCollectDetl_Id)
                        End If

                        CompDestRw("TDSonOthThanSal_Id") = Val(TDSonOthThanSal_Id)
                        CompDest.Rows.Add(CompDestRw)

                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            AddressRw = Address.NewRow

                            AddressRw("AddrDetail") = rst_TdsSal.Fields("add_bank1").Value & ""
                            AddressRw("CityOrTownOrDistrict") = rst_TdsSal.Fields("add_bank2").Value & ""
                            ' Same rule as in the salary schedule: 0 means the state was not
                            ' recognised, and End ends the program.
                            If Val(GetStateCode(rst_TdsSal.Fields("state").Value & "")) <> 0 Then
                                AddressRw("StateCode") = GetStateCode(rst_TdsSal.Fields("state").Value & "")
                            Else
                                MsgBox("Please fill the State of deductor in Form 16A TDS Details Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                                End
                            End If
                            AddressRw("PinCode") = Val(rst_TdsSal.Fields("pin").Value & "")
                            AddressRw("EmployerOrDeductorOrCollectDetl_Id") = Val(EmployerOrDeductorOrCollectDetl_Id)
                            Address.Rows.Add(AddressRw)
                        End If

                        ' Both ids advance only for written records, keeping the detail, employer
                        ' and address rows in step.
                        TDSonOthThanSal_Id = TDSonOthThanSal_Id + 1
                        EmployerOrDeductorOrCollectDetl_Id = EmployerOrDeductorOrCollectDetl_Id + 1
                    End If
                    rst_TdsSal.MoveNext()
                Loop

            End If
        End If
        rst_TdsSal.Close()
        rst_TdsSal = Nothing
    End Sub

    ''' <summary>
    ''' A reduced form of ScheduleTDS2_Details: it writes the same parent and child rows with ids
    ''' from 58, but has no year-dependent columns, no address rows, no employer ids and no bank_amt
    ''' filter in the query.
    ''' </summary>
    Public Sub ScheduleTDS2_DetailsOld( _
      ByRef das As System.Data.DataSet)

        Dim CompDest As System.Data.DataTable

        Dim CompDestRw As System.Data.DataRow
        Dim rst_TdsSal As ADODB.Recordset

        Dim TDSonOthThanSal_Id As Double = 58
        Dim EmployerOrDeductorOrCollectDetl_Id As Double = 159


        Dim TDSonOthThanSals As New System.Data.DataTable
        TDSonOthThanSals = das.Tables("TDSonOthThanSals")

        Dim TDSonOthThanSalary_Row As System.Data.DataRow

        Dim TDSonOthThanSalTab As New System.Data.DataTable
        TDSonOthThanSalTab = das.Tables("TDSonOthThanSal")

        CompDest = New System.Data.DataTable
        CompDest = das.Tables("EmployerOrDeductorOrCollectDetl")

        rst_TdsSal = New ADODB.Recordset
        rst_TdsSal.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rst_TdsSal.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rst_TdsSal.RecordCount > 0 Then

            rst_TdsSal.MoveFirst()
            ' A zero first amount means nothing is written for any
            ' record.
            If (Val(rst_TdsSal.Fields("bank_amt").Value & "") <> 0) Then


                Dim TDSonOthThanSalsRow As System.Data.DataRow

                TDSonOthThanSalsRow = TDSonOthThanSals.NewRow

                TDSonOthThanSalsRow("TDSonOthThanSals_Id") = Val("57")
                TDSonOthThanSalsRow("ZALVERIX4S_Id") = Val("1")
                TDSonOthThanSals.Rows.Add(TDSonOthThanSalsRow)

                Do While Not rst_TdsSal.EOF
                    ' Later zero-amount records are skipped here without using an id.
                    If Val(rst_TdsSal.Fields("bank_amt").Value & "") <> 0 Then
                        TDSonOthThanSalary_Row = TDSonOthThanSalTab.NewRow

                        TDSonOthThanSalary_Row("TotTDSOnAmtPaid") = Val(rst_TdsSal.Fields("bank_amt").Value & "")
                        TDSonOthThanSalary_Row("ClaimOutOfTotTDSOnAmtPaid") = Val(rst_TdsSal.Fields("last_amt").Value & "")
                        TDSonOthThanSalary_Row("TDSonOthThanSal_Id") = Val(TDSonOthThanSal_Id)
                        TDSonOthThanSalary_Row("TDSonOthThanSals_Id") = Val("57")
                        TDSonOthThanSalTab.Rows.Add(TDSonOthThanSalary_Row)

                        CompDestRw = CompDest.NewRow

                        ' Copied raw, so a null tan becomes DBNull in the row.
                        CompDestRw("TAN") = rst_TdsSal.Fields("tan").Value
                        CompDestRw("EmployerOrDeductorOrCollecterName") = rst_TdsSal.Fields("name_bank").Value & ""
                        CompDestRw("TDSonOthThanSal_Id") = Val(TDSonOthThanSal_Id)
                        CompDest.Rows.Add(CompDestRw)

                        TDSonOthThanSal_Id = TDSonOthThanSal_Id + 1
                        ' The value is advanced but never written to any row in this method.
                        EmployerOrDeductorOrCollectDetl_Id = EmployerOrDeductorOrCollectDetl_Id + 1
                    End If
                    rst_TdsSal.MoveNext()
                Loop

            End If
        End If
        rst_TdsSal.Close()
        rst_TdsSal = Nothing
    End Sub

    ''' <summary>
    ''' Scans from the first record and returns True at the first nonzero fig_11, leaving the cursor
    ''' on that record; otherwise it stops at EOF and returns False. Its only caller runs it after
    ''' RecordCount &gt; 0. Either way the cursor has moved, so the caller must call MoveFirst
    ''' again.
    ''' </summary>
    Private Function AnyTdsSalNonZero(ByVal rst As ADODB.Recordset) As Boolean
        rst.MoveFirst()
        Do While Not rst.EOF
            If Val(rst.Fields("fig_11").Value & "") <> 0 Then Return True
            rst.MoveNext()
        Loop
        Return False
    End Function

End Class
