' Fills schedule tables of a return DataSet from the database rows stored for the current Glcode,
' reading through the shared connection con. Each method opens its own client-side ADODB recordset
' and uses only the first matching row. Fields are converted with Val so that Null or blank
' becomes 0, and new DataRows are appended to tables that must already exist in the passed DataSet
' with the column names used here. ScheduleEI and ScheduleFBI also branch on the year read from
' the first four characters of GlYear, and child rows are tied to their parent by repeating the
' same fixed ScheduleSI_Id or ScheduleFBI_Id value.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data
Imports System.Data.OleDb

Partial Public Class clsMain

    ''' <summary>
    ''' Builds one ScheduleSI total row plus SplCodeRateTax detail rows; nothing is added unless a
    ''' ret_misc row exists, even when the DIV17 efile row carries values.
    ''' </summary>
    Public Sub ScheduleSI_Details(ByRef das As DataSet)
        Dim rs As ADODB.Recordset
        Dim tbScheduleSI As DataTable
        Dim tbSplCodeRateTax As DataTable
        Dim tbRowsplcoderatetax As DataRow
        Dim tbRowScheduleSI As DataRow
        Dim TotSplRateInc As Double
        Dim DividendTaxPayDFMT As Double

        tbScheduleSI = New DataTable
        tbScheduleSI = das.Tables("ScheduleSI")
        tbSplCodeRateTax = New DataTable
        tbSplCodeRateTax = das.Tables("SplCodeRateTax")
        rs = New ADODB.Recordset
        ' A client-side cursor makes RecordCount a real count rather than -1, so the > 0 tests
        ' below work; the same holds in each method.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Both stay 0 when no DIV17 row exists, so the DIV17 share of the sum and the extra detail
        ' row below drop out.
        TotSplRateInc = 0
        DividendTaxPayDFMT = 0
        ' Quotes in Glcode are doubled so the code literal stays one SQL string; every query here
        ' uses the same pattern.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'DIV17'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Appending "" turns a Null field into an empty string, which Val reads as 0; Val also
            ' stops at the first non-numeric character, so "12abc" gives 12.
            TotSplRateInc = Val(rs.Fields("txt1").Value & "")
            DividendTaxPayDFMT = Val(rs.Fields("txt2").Value & "")
        End If
        ' The recordset is closed and reused for the second query; the Close at the end of the
        ' method closes the ret_misc one.
        rs.Close()
        rs.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            ' The parent row is written only when the four slot taxes plus the DIV17 tax are
            ' nonzero; e.g. amttax_1 = 100, the others 0 and DIV17 tax 50 give TotSplRateIncTax
            ' 150.
            If Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + _
                          Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "") + DividendTaxPayDFMT <> 0 Then

                tbRowScheduleSI = tbScheduleSI.NewRow
                tbRowScheduleSI("TotSplRateIncTax") = Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + _
                         Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "") + DividendTaxPayDFMT
                tbRowScheduleSI("ScheduleSI_Id") = Val("49")
                tbRowScheduleSI("ZALVERIX5_Id") = Val("1")
                tbScheduleSI.Rows.Add(tbRowScheduleSI)
                ' Each slot's detail row is gated on its income amtin_n, not its tax, so a slot
                ' with tax but zero income still counts in the parent total yet gets no detail
                ' row.
                If Val(rs.Fields("amtin_1").Value & "") <> 0 Then
                    tbRowsplcoderatetax = tbSplCodeRateTax.NewRow
                    tbRowsplcoderatetax("SecCode") = ChkSecCode(rs.Fields("sec_1").Value, Val(rs.Fields("rate_1").Value & ""))
                    tbRowsplcoderatetax("SplRatePercent") = Val(rs.Fields("rate_1").Value & "")
                    tbRowsplcoderatetax("SplRateInc") = Val(rs.Fields("amtin_1").Value & "")
                    tbRowsplcoderatetax("SplRateIncTax") = Val(rs.Fields("amttax_1").Value & "")
                    tbRowsplcoderatetax("ScheduleSI_Id") = Val("49")
                    tbSplCodeRateTax.Rows.Add(tbRowsplcoderatetax)
                End If
                If Val(rs.Fields("amtin_2").Value & "") <> 0 Then
                    tbRowsplcoderatetax = tbSplCodeRateTax.NewRow
                    tbRowsplcoderatetax("SecCode") = ChkSecCode(rs.Fields("sec_2").Value, Val(rs.Fields("rate_2").Value & ""))
                    tbRowsplcoderatetax("SplRatePercent") = Val(rs.Fields("rate_2").Value & "")
                    tbRowsplcoderatetax("SplRateInc") = Val(rs.Fields("amtin_2").Value & "")
                    tbRowsplcoderatetax("SplRateIncTax") = Val(rs.Fields("amttax_2").Value & "")
                    tbRowsplcoderatetax("ScheduleSI_Id") = Val("49")
                    tbSplCodeRateTax.Rows.Add(tbRowsplcoderatetax)
                End If
                If Val(rs.Fields("amtin_3").Value & "") <> 0 Then
                    tbRowsplcoderatetax = tbSplCodeRateTax.NewRow
                    tbRowsplcoderatetax("SecCode") = ChkSecCode(rs.Fields("sec_3").Value, Val(rs.Fields("rate_3").Value & ""))
                    tbRowsplcoderatetax("SplRatePercent") = Val(rs.Fields("rate_3").Value & "")
                    tbRowsplcoderatetax("SplRateInc") = Val(rs.Fields("amtin_3").Value & "")
                    tbRowsplcoderatetax("SplRateIncTax") = Val(rs.Fields("amttax_3").Value & "")
                    tbRowsplcoderatetax("ScheduleSI_Id") = Val("49")
                    tbSplCodeRateTax.Rows.Add(tbRowsplcoderatetax)
                End If
                If Val(rs.Fields("amtin_4").Value & "") <> 0 Then
                    tbRowsplcoderatetax = tbSplCodeRateTax.NewRow
                    tbRowsplcoderatetax("SecCode") = ChkSecCode(rs.Fields("sec_4").Value, Val(rs.Fields("rate_4").Value & ""))
                    tbRowsplcoderatetax("SplRatePercent") = Val(rs.Fields("rate_4").Value & "")
                    tbRowsplcoderatetax("SplRateInc") = Val(rs.Fields("amtin_4").Value & "")
                    tbRowsplcoderatetax("SplRateIncTax") = Val(rs.Fields("amttax_4").Value & "")
                    tbRowsplcoderatetax("ScheduleSI_Id") = Val("49")
                    tbSplCodeRateTax.Rows.Add(tbRowsplcoderatetax)
                End If
                ' The DIV17 figures get their own detail row with a fixed section code and rate,
                ' gated on TotSplRateInc rather than on the tax that was added to the parent
                ' total.
                If TotSplRateInc <> 0 Then
                    tbRowsplcoderatetax = tbSplCodeRateTax.NewRow
                    tbRowsplcoderatetax("SecCode") = "5BBDA"
                    tbRowsplcoderatetax("SplRatePercent") = "10"
                    tbRowsplcoderatetax("SplRateInc") = TotSplRateInc
                    tbRowsplcoderatetax("SplRateIncTax") = DividendTaxPayDFMT
                    tbRowsplcoderatetax("ScheduleSI_Id") = Val("49")
                    tbSplCodeRateTax.Rows.Add(tbRowsplcoderatetax)
                End If
            End If
        End If
        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Adds at most one ScheduleEI row, and only when the ret_misc total Fig_5520 is nonzero.
    ''' </summary>
    Public Sub ScheduleEI_Details(ByRef das As DataSet)
        Dim rs As ADODB.Recordset
        Dim tbScheduleEI As DataTable
        Dim tbrowScheduleEI As DataRow

        tbScheduleEI = New DataTable
        tbScheduleEI = das.Tables("ScheduleEI")

        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            If Val(rs.Fields("Fig_5520").Value & "") <> 0 Then
                tbrowScheduleEI = tbScheduleEI.NewRow
                tbrowScheduleEI("InterestInc") = Val(rs.Fields("Fig_5501").Value & "")
                tbrowScheduleEI("DividendInc") = Val(rs.Fields("Fig_5502").Value & "")
                ' The year is Val of the first four characters of GlYear, e.g. "2014-15" gives
                ' 2014; columns are filled only for the years the code expects them.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then tbrowScheduleEI("LTCGWhereSTTPaid") = Val(rs.Fields("Fig_5503").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                    tbrowScheduleEI("GrossAgriRecpt") = Val(rs.Fields("num_10b_8").Value & "")
                    tbrowScheduleEI("ExpIncAgri") = Val(rs.Fields("num_10ba_8").Value & "")
                End If
                tbrowScheduleEI("NetAgriIncOrOthrIncRule7") = Val(rs.Fields("Fig_5505").Value & "")

                ' Before 2013 the AOP share goes to ShareOfProfitFirmAOP; from 2013 to 2015 a
                ' nonzero value needs the user's confirmation and lands in TotalShareIncAOP; from
                ' 2016 on it is not written.
                If Val(Mid(GlYear, 1, 4)) < 2016 Then
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        tbrowScheduleEI("ShareOfProfitFirmAOP") = Val(rs.Fields("Fig_aop").Value & "")
                    ElseIf Val(rs.Fields("Fig_aop").Value & "") <> 0 Then
                        ' Answering No runs End, which stops the whole application at once, so no
                        ' later step of return generation runs.
                        If MsgBox("Please call JALRIVIA for this return generation as this return has exempt share from AOP in case of ZALVERIX-5" & vbCrLf & _
                        "Do you still want to create return ?", MsgBoxStyle.YesNo, "iTAX - Confirmation") = MsgBoxResult.Yes Then
                            tbrowScheduleEI("TotalShareIncAOP") = Val(rs.Fields("Fig_aop").Value & "")
                        Else
                            End
                        End If

                    End If
                End If

                tbrowScheduleEI("Others") = Val(rs.Fields("Fig_5504").Value & "")
                ' TotalExemptInc is copied from Fig_5520 as stored, not summed from the columns
                ' filled above.
                tbrowScheduleEI("TotalExemptInc") = Val(rs.Fields("Fig_5520").Value & "")

                tbrowScheduleEI("ZALVERIX5_Id") = Val("1")
                tbScheduleEI.Rows.Add(tbrowScheduleEI)
            End If
        End If
        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Builds the ScheduleFBI row and its TotEmpDetails row from the first ret_fbt row; runs only
    ''' for years up to 2009.
    ''' </summary>
    Public Sub ScheduleFBI_Details(ByRef das As DataSet)
        Dim rs As ADODB.Recordset
        Dim tbrowScheduleFBI As DataRow
        Dim tbScheduleFBI As DataTable
        Dim tbTotEmpDetails As DataTable
        Dim tbrowTotEmpDetails As DataRow

        ' A GlYear starting with 2010 or later returns before any table or recordset is touched,
        ' so the trailing Close is never reached.
        If Val(Mid(GlYear, 1, 4)) > 2009 Then Exit Sub
        tbScheduleFBI = New DataTable
        tbScheduleFBI = das.Tables("ScheduleFBI")
        tbTotEmpDetails = New DataTable
        tbTotEmpDetails = das.Tables("TotEmpDetails")

        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_fbt where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            tbrowScheduleFBI = tbScheduleFBI.NewRow
            ' The flag is kept as trimmed text rather than passed through Val, so the test below
            ' compares against the string "1".
            tbrowScheduleFBI("EmployeesInOutIndiaFlg") = Trim(rs.Fields("num_8574").Value & "")
            ' The separate-account flag is written only when the employees flag is "1"; otherwise
            ' that column is left unset.
            If Trim(rs.Fields("num_8574").Value & "") = "1" Then
                tbrowScheduleFBI("SeparateAcntMaintainForIndiaForeignFlg") = Trim(rs.Fields("num_8575").Value & "")
            End If
            tbrowScheduleFBI("ScheduleFBI_Id") = Val("803")
            tbrowScheduleFBI("ZALVERIX5_Id") = Val("1")
            tbScheduleFBI.Rows.Add(tbrowScheduleFBI)

            tbrowTotEmpDetails = tbTotEmpDetails.NewRow
            tbrowTotEmpDetails("NoOfIndianEmps") = Val(rs.Fields("num_8576").Value & "")
            ' The outside count is derived rather than stored: a total of 120 and 100 Indian
            ' employees give 20.
            tbrowTotEmpDetails("NoOfOutsideIndiaEmps") = Val(rs.Fields("num_8577").Value & "") - Val(rs.Fields("num_8576").Value & "")
            tbrowTotEmpDetails("TotNoOfEmps") = Val(rs.Fields("num_8577").Value & "")
            tbrowTotEmpDetails("ScheduleFBI_Id") = Val("803")
            tbTotEmpDetails.Rows.Add(tbrowTotEmpDetails)
        End If
        ' rs.Close runs whether or not a row was found, since the recordset was opened either way.
        rs.Close()
        rs = Nothing
    End Sub

End Class
