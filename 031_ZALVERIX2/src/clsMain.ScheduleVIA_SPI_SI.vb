' Fills three schedule sections of a caller-supplied DataSet with Chapter VI-A deductions,
' specified-person income and special-rate income, read through ADODB from the ret_misc, ret_taxes
' and efile rows for the current Glcode. Each public Sub adds one parent row to its schedule
' table, tagged with a fixed id (47, 48 or 49) and ZALVERIX2_Id 1. It then adds child rows
' carrying the same id so they link back to that parent. The first four characters of GlYear
' decide which fields and rows apply to a given year. ChkSecCode is shared by ScheduleSI_Details
' to turn a stored section and rate into the code written out. All three Subs need the shared
' connection con open and the DataSet already holding the named tables with matching columns.
Partial Public Class clsMain


    Public Sub ScheduleVIA_Details(ByRef das As System.Data.DataSet)
        Dim dtbMain As New System.Data.DataTable
        dtbMain = das.Tables("ScheduleVIA")
        Dim dtbDeductUndChapVIA As New System.Data.DataTable
        dtbDeductUndChapVIA = das.Tables("DeductUndChapVIA")
        Dim dtrChapVIADeductions As System.Data.DataRow
        Dim rs As ADODB.Recordset
        Dim rs1 As ADODB.Recordset
        rs = New ADODB.Recordset
        ' A client-side cursor gives RecordCount as a real row count, which the RecordCount checks
        ' below depend on.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1 = New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so a code containing an apostrophe still forms a
        ' valid SQL literal.
        rs.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim myRow As System.Data.DataRow
        If rs.RecordCount > 0 Then
            ' Only the first ret_misc row for the code is read; any further rows are ignored.
            rs.MoveFirst()
            myRow = dtbMain.NewRow()
            ' The fixed id 47 is repeated on the child row so the deductions row links to this
            ' parent row.
            myRow("ScheduleVIA_Id") = Val("47")
            myRow("ZALVERIX2_Id") = Val("1")
            dtbMain.Rows.Add(myRow)

            dtrChapVIADeductions = dtbDeductUndChapVIA.NewRow()
            ' Appending an empty string turns a DBNull field into an empty string, so Val returns
            ' 0 instead of failing. Val also reads only the leading number, so "1500.50" gives
            ' 1500.5.
            dtrChapVIADeductions("Section80C") = Val(rs.Fields("fig_262").Value & "")
            dtrChapVIADeductions("Section80CCC") = Val(rs.Fields("fig_235").Value & "")
            ' Mid takes the first four characters as the year, so "2011-12" gives 2011 and takes
            ' the older single-field branch.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                dtrChapVIADeductions("Section80CCD") = Val(rs.Fields("num_933").Value & "")
            Else
                ' From 2012 the 80CCD amounts come from an efile row instead: num2 is the employee
                ' or self-employed share and num1 the employer share. Both become 0 when no such
                ' row exists.
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80CCD'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    dtrChapVIADeductions("Section80CCDEmployeeOrSE") = Val(rs1.Fields("num2").Value & "")
                    dtrChapVIADeductions("Section80CCDEmployer") = Val(rs1.Fields("num1").Value & "")
                Else
                    dtrChapVIADeductions("Section80CCDEmployeeOrSE") = 0
                    dtrChapVIADeductions("Section80CCDEmployer") = 0
                End If
                ' rs1 is reused by the later lookups, so it has to be closed before the next Open.
                rs1.Close()
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                ' Setting the default first keeps the column filled when no efile row of this type
                ' exists.
                dtrChapVIADeductions("Section80CCD1B") = 0
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80CCD1B'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    ' txt1 is stored as text. It is parsed and then formatted with no grouping or
                    ' decimals, so 1234.4 becomes "1234".
                    dtrChapVIADeductions("Section80CCD1B") = Format(Val(rs1.Fields("txt1").Value & ""), "###0")
                End If
                rs1.Close()
            End If
            ' Applies only to the years 2011 and 2012.
            If Val(Mid(GlYear, 1, 4)) >= 2011 And Val(Mid(GlYear, 1, 4)) < 2013 Then
                dtrChapVIADeductions("Section80CCF") = Val(rs.Fields("fig_80CCF").Value & "")
            End If
            dtrChapVIADeductions("Section80D") = Val(rs.Fields("fig_236").Value & "")
            dtrChapVIADeductions("Section80DD") = Val(rs.Fields("fig_237").Value & "")
            dtrChapVIADeductions("Section80DDB") = Val(rs.Fields("fig_240").Value & "")
            dtrChapVIADeductions("Section80E") = Val(rs.Fields("fig_239").Value & "")
            ' Applies only to 2014 and 2015, with the same default-then-lookup pattern as 80CCD1B.
            If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2016 Then
                dtrChapVIADeductions("Section80EE") = 0
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80EE'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    dtrChapVIADeductions("Section80EE") = Format(Val(rs1.Fields("txt1").Value & ""), "###0")
                End If
                rs1.Close()
            End If
            dtrChapVIADeductions("Section80G") = Val(rs.Fields("fig_242").Value & "")
            dtrChapVIADeductions("Section80GG") = Val(rs.Fields("fig_243").Value & "")
            dtrChapVIADeductions("Section80GGA") = Val(rs.Fields("fig_248").Value & "")
            dtrChapVIADeductions("Section80GGC") = Val(rs.Fields("fig_264").Value & "")
            dtrChapVIADeductions("Section80U") = Val(rs.Fields("fig_283").Value & "")
            dtrChapVIADeductions("Section80RRB") = Val(rs.Fields("fig_282").Value & "")
            dtrChapVIADeductions("Section80QQB") = Val(rs.Fields("fig_275").Value & "")
            ' These two fields are read only from 2013 onward and otherwise stay at the column
            ' default.
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                dtrChapVIADeductions("Section80CCG") = Val(rs.Fields("fig_8810").Value & "")
                dtrChapVIADeductions("Section80TTA") = Val(rs.Fields("fig_8815").Value & "")
            End If
            ' The total is copied from a stored figure, not summed from the sections above.
            dtrChapVIADeductions("TotalChapVIADeductions") = Val(rs.Fields("fig_747").Value & "")
            dtrChapVIADeductions("ScheduleVIA_Id") = Val("47")
            dtbDeductUndChapVIA.Rows.Add(dtrChapVIADeductions)
        End If
        ' Runs whether or not a row was found, so the recordset is always closed.
        rs.Close()
        rs = Nothing
    End Sub

    Public Sub ScheduleSPI_Details(ByRef das As System.Data.DataSet)
        Dim dtbMain As New System.Data.DataTable
        dtbMain = das.Tables("ScheduleSPI")
        Dim dtbSpecifiedPerson As New System.Data.DataTable
        dtbSpecifiedPerson = das.Tables("SpecifiedPerson")
        Dim dtrSpecifiedPerson As System.Data.DataRow
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only ret_taxes rows of type CLUB for this code are read, and each one becomes a
        ' candidate specified person.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'CLUB'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim myRow As System.Data.DataRow
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' The first row's name decides whether the schedule is written at all. If that name is
            ' blank, no rows are added even when later rows have names.
            If Trim(rs.Fields("name_bank").Value & "") <> "" Then
                myRow = dtbMain.NewRow()
                myRow("ScheduleSPI_Id") = Val("48")
                myRow("ZALVERIX2_Id") = Val("1")
                dtbMain.Rows.Add(myRow)
                While Not rs.EOF
                    ' Rows with a blank name are skipped, but the loop still advances past them.
                    If Trim(rs.Fields("name_bank").Value & "") <> "" Then
                        dtrSpecifiedPerson = dtbSpecifiedPerson.NewRow()
                        dtrSpecifiedPerson("SpecifiedPersonName") = rs.Fields("name_bank").Value & ""
                        ' When tan is empty the PAN column is left at its default rather than set
                        ' to an empty string.
                        If rs.Fields("tan").Value & "" <> "" Then
                            dtrSpecifiedPerson("PANofSpecPerson") = rs.Fields("tan").Value & ""
                        End If
                        dtrSpecifiedPerson("ReltnShip") = rs.Fields("add_bank1").Value & ""
                        ' The nature of income is cut to its first 20 characters.
                        dtrSpecifiedPerson("NatureOfInc") = Mid(rs.Fields("add_bank2").Value & "", 1, 20)
                        dtrSpecifiedPerson("AmtIncluded") = Val(rs.Fields("bank_amt").Value & "")
                        dtrSpecifiedPerson("ScheduleSPI_Id") = Val("48")
                        dtbSpecifiedPerson.Rows.Add(dtrSpecifiedPerson)
                    End If
                    rs.MoveNext()
                End While
            End If

        End If
        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Maps a stored section and rate to the output section code, testing both for most sections.
    ''' For example, "112" at rate 20 gives "21" and "112" at 10 gives "22".
    ''' </summary>
    Private Function ChkSecCode(ByVal TempSec As String, ByVal TempRate As Double) As String
        ' This default is also the result for any unlisted pair, so "112" at rate 15 returns "1A".
        Dim SecCode As String = "1A"
        If TempSec = "111A" Then
            SecCode = "1A"
        ElseIf TempSec = "112" And TempRate = 20 Then
            SecCode = "21"
        ElseIf TempSec = "112" And TempRate = 10 Then
            SecCode = "22"
        ElseIf TempSec = "115BB" And TempRate = 30 Then
            SecCode = "5BB"
        ElseIf TempSec = "5BBD" And TempRate = 15 Then
            SecCode = "5BBD"
        ElseIf TempSec = "115BBE" And TempRate = 30 Then
            SecCode = "5BBE"
        ElseIf TempSec = "DTAA" Or TempSec = "4A1" Or TempSec = "5A1b2" Or TempSec = "7A" Or TempSec = "5A1b1" Or TempSec = "5A1a" Then
            ' From 2015, DTAA is written as DTAAOS. The other listed sections pass through
            ' unchanged.
            If Val(Mid(GlYear, 1, 4)) >= 2015 And TempSec = "DTAA" Then
                SecCode = "DTAAOS"
            Else
                SecCode = TempSec
            End If
        Else

        End If
        Return SecCode
    End Function

    Public Sub ScheduleSI_Details(ByRef das As System.Data.DataSet)
        Dim dtbMain As New System.Data.DataTable
        dtbMain = das.Tables("ScheduleSI")
        Dim dtbSplCodeRateTax As New System.Data.DataTable
        dtbSplCodeRateTax = das.Tables("SplCodeRateTax")
        Dim dtrSplCodeRateTax As System.Data.DataRow
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Uses the same ret_misc row as ScheduleVIA_Details, and again only its first row.
        rs.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim myRow As System.Data.DataRow
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' The record holds four numbered slots of section, rate, income and tax. The parent
            ' row is written only when the tax total is non-zero; for example 100+0+50+0 gives a
            ' TotSplRateIncTax of 150.
            If (Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "")) <> 0 Then
                myRow = dtbMain.NewRow()
                myRow("TotSplRateIncTax") = Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "")

                myRow("ScheduleSI_Id") = Val("49")
                myRow("ZALVERIX2_Id") = Val("1")
                dtbMain.Rows.Add(myRow)
                ' A slot's child row is written only when its income is non-zero, whatever its tax
                ' amount.
                If Val(rs.Fields("amtin_1").Value & "") <> 0 Then
                    ' From 2015, when slot 1 maps to "1A", a zero-amount row with SecCode "1" is
                    ' added ahead of slot 1's own row.
                    If ChkSecCode(rs.Fields("sec_1").Value, Val(rs.Fields("rate_1").Value & "")) = "1A" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        dtrSplCodeRateTax = dtbSplCodeRateTax.NewRow()
                        dtrSplCodeRateTax("SecCode") = "1"
                        dtrSplCodeRateTax("SplRatePercent") = "1"
                        dtrSplCodeRateTax("SplRateInc") = "0"
                        dtrSplCodeRateTax("SplRateIncTax") = "0"

                        dtrSplCodeRateTax("ScheduleSI_Id") = Val("49")
                        dtbSplCodeRateTax.Rows.Add(dtrSplCodeRateTax)
                        ' A zero-amount DTAAOS row is added only when no other slot stores DTAA. A
                        ' slot that does store DTAA already yields DTAAOS through ChkSecCode, so
                        ' this avoids a duplicate.
                        If rs.Fields("sec_2").Value & "" <> "DTAA" And rs.Fields("sec_3").Value & "" <> "DTAA" And rs.Fields("sec_4").Value & "" <> "DTAA" Then
                            dtrSplCodeRateTax = dtbSplCodeRateTax.NewRow()
                            dtrSplCodeRateTax("SecCode") = "DTAAOS"
                            dtrSplCodeRateTax("SplRatePercent") = "1"
                            dtrSplCodeRateTax("SplRateInc") = "0"
                            dtrSplCodeRateTax("SplRateIncTax") = "0"

                            dtrSplCodeRateTax("ScheduleSI_Id") = Val("49")
                            dtbSplCodeRateTax.Rows.Add(dtrSplCodeRateTax)
                        End If
                    End If
                    ' Slot 1's own row follows, whether or not the placeholder rows were added.
                    dtrSplCodeRateTax = dtbSplCodeRateTax.NewRow()
                    dtrSplCodeRateTax("SecCode") = ChkSecCode(rs.Fields("sec_1").Value, Val(rs.Fields("rate_1").Value & ""))
                    dtrSplCodeRateTax("SplRatePercent") = Val(rs.Fields("rate_1").Value & "")
                    dtrSplCodeRateTax("SplRateInc") = Val(rs.Fields("amtin_1").Value & "")
                    dtrSplCodeRateTax("SplRateIncTax") = Val(rs.Fields("amttax_1").Value & "")

                    dtrSplCodeRateTax("ScheduleSI_Id") = Val("49")
                    dtbSplCodeRateTax.Rows.Add(dtrSplCodeRateTax)
                End If
                ' Slots 2 to 4 follow the same pattern as slot 1 but never add placeholder rows.
                If Val(rs.Fields("amtin_2").Value & "") <> 0 Then
                    dtrSplCodeRateTax = dtbSplCodeRateTax.NewRow()
                    dtrSplCodeRateTax("SecCode") = ChkSecCode(rs.Fields("sec_2").Value, Val(rs.Fields("rate_2").Value & ""))
                    dtrSplCodeRateTax("SplRatePercent") = Val(rs.Fields("rate_2").Value & "")
                    dtrSplCodeRateTax("SplRateInc") = Val(rs.Fields("amtin_2").Value & "")
                    dtrSplCodeRateTax("SplRateIncTax") = Val(rs.Fields("amttax_2").Value & "")

                    dtrSplCodeRateTax("ScheduleSI_Id") = Val("49")
                    dtbSplCodeRateTax.Rows.Add(dtrSplCodeRateTax)
                End If
                If Val(rs.Fields("amtin_3").Value & "") <> 0 Then
                    dtrSplCodeRateTax = dtbSplCodeRateTax.NewRow()
                    dtrSplCodeRateTax("SecCode") = ChkSecCode(rs.Fields("sec_3").Value, Val(rs.Fields("rate_3").Value & ""))
                    dtrSplCodeRateTax("SplRatePercent") = Val(rs.Fields("rate_3").Value & "")
                    dtrSplCodeRateTax("SplRateInc") = Val(rs.Fields("amtin_3").Value & "")
                    dtrSplCodeRateTax("SplRateIncTax") = Val(rs.Fields("amttax_3").Value & "")

                    dtrSplCodeRateTax("ScheduleSI_Id") = Val("49")
                    dtbSplCodeRateTax.Rows.Add(dtrSplCodeRateTax)
                End If
                If Val(rs.Fields("amtin_4").Value & "") <> 0 Then
                    dtrSplCodeRateTax = dtbSplCodeRateTax.NewRow()
                    dtrSplCodeRateTax("SecCode") = ChkSecCode(rs.Fields("sec_4").Value, Val(rs.Fields("rate_4").Value & ""))
                    dtrSplCodeRateTax("SplRatePercent") = Val(rs.Fields("rate_4").Value & "")
                    dtrSplCodeRateTax("SplRateInc") = Val(rs.Fields("amtin_4").Value & "")
                    dtrSplCodeRateTax("SplRateIncTax") = Val(rs.Fields("amttax_4").Value & "")

                    dtrSplCodeRateTax("ScheduleSI_Id") = Val("49")
                    dtbSplCodeRateTax.Rows.Add(dtrSplCodeRateTax)
                End If
            End If
        End If
        ' Closing runs even when no row or no tax was found.
        rs.Close()
        rs = Nothing
    End Sub

End Class
