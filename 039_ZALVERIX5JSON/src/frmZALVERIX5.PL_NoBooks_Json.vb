' Builds the profit and loss part of a JSON document by walking the PL_5 rows of ret_taxauditnew
' for the current Glcode in pslno order and appending text fragments through WriteJSON. Each row
' with a J_Field writes its value. Certain J_Field names also open wrapper objects, add detail
' arrays taken from other slno rows or from the efile table, or call NoBooksJSON, NoBooksProfJSON
' and PresJSON. State carried across rows lives in two flags: bExp runs from TradingAccount to
' PowerAndFuel, and appro is set by NoBooksOfAccPL and enables the gross receipt helpers. Output
' is appended strictly in call order, so the JSON nesting depends on the pslno ordering of the
' rows.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one fragment per PL_5 row with a non-empty J_Field, plus the extra wrappers and
    ''' arrays tied to particular field names. Glcode and con must already be set, because every
    ''' query filters on Glcode and runs on con.
    ''' </summary>
    Private Sub FillPLJSON()
        ' Set once any tagged row is written, so the closing "}," after the loop only appears when
        ' this method has emitted something.
        Dim block As Boolean = False
        ' Stays False until the NoBooksOfAccPL row is met. GrossReceipt or GrossReceiptPrf rows
        ' before that point skip the helper calls and only write their own value.
        Dim appro As Boolean = False
        ' Set by TradingAccount and cleared once the PowerAndFuel handling runs, so the direct
        ' expense block is added only for the first PowerAndFuel after a TradingAccount.
        Dim bExp As Boolean = False
        Dim amtx As String
        Dim rs_pl As New ADODB.Recordset
        ' A client-side cursor fills RecordCount before iteration, and every RecordCount > 0 test
        ' below relies on that.
        rs_pl.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs_pl1 As New ADODB.Recordset
        ' rs_pl1 is shared by several branches. Each branch closes it before the outer loop moves
        ' on, so the next Open on it can succeed.
        rs_pl1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Single quotes in Glcode are doubled so the code stays inside the SQL string literal.
        ' Ordering by pslno fixes the order in which fragments are written.
        rs_pl.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_5' order by pslno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If rs_pl.RecordCount > 0 Then

            rs_pl.MoveFirst()
            Do While rs_pl.EOF = False


                ' Rows with a blank J_Field produce no output at all, but the loop still advances
                ' past them.
                If rs_pl.Fields("J_Field").Value.ToString & "" <> "" Then

                    block = True
                    Dim skipValue As Boolean = False
                    ' TradingAccount only raises the flag. Its own value is still written by the
                    ' general path further down.
                    If rs_pl.Fields("J_Field").Value.ToString & "" = "TradingAccount" Then
                        bExp = True
                    ElseIf rs_pl.Fields("J_Field").Value.ToString & "" = "TrfToReserves" Then
                        ' TrfToReserves is wrapped in its own Appropriations object and closed
                        ' with "},". Its J_comma is not appended, and skipValue stops a second
                        ' write below.
                        WriteJSON("""Appropriations"":")
                        WriteJSON("{")
                        amtx = IIf(rs_pl.Fields("J_val_Text").Value.ToString & "" = "V", Val(rs_pl.Fields("figure").Value.ToString & ""), (rs_pl.Fields("figure").Value.ToString & ""))
                        WriteJSON("""" & rs_pl.Fields("J_Field").Value.ToString & """" & ":" & rs_pl.Fields("J_Brac").Value.ToString & "" & IIf(rs_pl.Fields("J_val_Text").Value.ToString & "" = "T", Chr(34), "") & amtx & "" & "" & IIf(rs_pl.Fields("J_val_Text").Value.ToString & "" = "T", Chr(34), "") & "")

                        WriteJSON("},")
                        skipValue = True
                    ElseIf rs_pl.Fields("J_Field").Value.ToString & "" = "AnyCompPaidToNonRes" Then

                        ' Val gives 0 for a blank or non-numeric figure, so those cases write "N".
                        ' A figure of "2500" writes "AnyCompPaidToNonRes":"Y",.
                        If Val(rs_pl.Fields("figure").Value.ToString & "") > 0 Then
                            WriteJSON("""" & rs_pl.Fields("J_Field").Value.ToString & """" & ":" & """" & "Y" & """" & ",")
                        Else
                            WriteJSON("""" & rs_pl.Fields("J_Field").Value.ToString & """" & ":" & """" & "N" & """" & ",")
                        End If
                        skipValue = True
                    ElseIf rs_pl.Fields("J_Field").Value.ToString & "" = "GrossProfitTrnsfFrmTrdAcc" Then
                        ' Opens PARTA_PL and its CreditsToPL object ahead of this row's own value.
                        ' This branch writes no matching closing braces.
                        WriteJSON("""PARTA_PL"":")
                        WriteJSON("{")
                        WriteJSON("""CreditsToPL"":")
                        WriteJSON("{")
                    ElseIf rs_pl.Fields("J_Field").Value.ToString & "" = "Freight" Then
                        ' Opens DebitsToPL and DebitPlAcnt before the Freight value, the same way
                        ' the credits side is opened above.
                        WriteJSON("""DebitsToPL"":")
                        WriteJSON("{")
                        WriteJSON("""DebitPlAcnt"":")
                        WriteJSON("{")

                    ElseIf rs_pl.Fields("J_Field").Value.ToString & "" = "ProvForCurrTax" Then
                        WriteJSON("""TaxProvAppr"":")
                        WriteJSON("{")


                    ElseIf rs_pl.Fields("J_Field").Value.ToString & "" = "NoBooksOfAccPL" Then
                        ' Once appro is set, PresJSON writes its output before the NoBooksOfAccPL
                        ' row's own value.
                        appro = True
                        PresJSON()
                    ElseIf appro And rs_pl.Fields("J_Field").Value.ToString & "" = "GrossReceiptPrf" Then
                        ' The two Prf fields are written first, and then the row falls through to
                        ' the general path, which writes its own value too.
                        NoBooksProfJSON()
                    ElseIf appro And rs_pl.Fields("J_Field").Value.ToString & "" = "GrossReceipt" Then
                        NoBooksJSON()
                    ElseIf rs_pl.Fields("J_Field").Value.ToString & "" = "OperatingRevenueTotal" And Val(rs_pl.Fields("figure").Value.ToString & "") <> 0 Then
                        rs_pl1.Open("select * from ret_taxauditnew where (slno =504 or slno=505 ) and figure<>'' and   code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_5' order by pslno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                        If rs_pl1.RecordCount > 0 Then
                            WriteJSON("""OtherOperatingRevenueDtls"":")
                            WriteJSON("[")
                            rs_pl1.MoveFirst()
                            Do While rs_pl1.EOF = False
                                WriteJSON("{")
                                ' A description of "__" is written as "Others" and is not passed
                                ' through JsonText.
                                If rs_pl1.Fields("descr3").Value.ToString & "" <> "__" Then
                                    WriteJSON("""OperatingRevenueName"":""" & JsonText(rs_pl1.Fields("descr3").Value.ToString) & """,")
                                Else
                                    WriteJSON("""OperatingRevenueName"":""Others"",")
                                End If

                                ' The last field in each element has no trailing comma. After
                                ' MoveNext, the EOF test picks "}" or "},", so two rows give
                                ' {...},{...} followed by "],".
                                WriteJSON("""OperatingRevenueAmt"":" & (Val(rs_pl1.Fields("figure").Value.ToString & "")))

                                rs_pl1.MoveNext()
                                If rs_pl1.EOF = True Then
                                    WriteJSON("}")
                                Else
                                    WriteJSON("},")
                                End If
                            Loop
                            WriteJSON("],")
                        End If
                        rs_pl1.Close()
                    ElseIf rs_pl.Fields("J_Field").Value.ToString & "" = "MiscOthIncome" And Val(rs_pl.Fields("figure").Value.ToString & "") <> 0 Then
                        rs_pl1.Open("select * from ret_taxauditnew where (slno =509 or slno=510 ) and figure<>'' and   code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_5' order by pslno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                        If rs_pl1.RecordCount > 0 Then
                            WriteJSON("""OtherIncDtls"":")
                            WriteJSON("[")
                            rs_pl1.MoveFirst()
                            Do While rs_pl1.EOF = False
                                WriteJSON("{")

                                If rs_pl1.Fields("descr3").Value.ToString & "" <> "__" Then
                                    WriteJSON("""NatureOfIncome"":""" & JsonText(rs_pl1.Fields("descr3").Value.ToString) & """,")
                                Else
                                    WriteJSON("""NatureOfIncome"":""Others"",")
                                End If
                                WriteJSON("""Amount"":" & (Val(rs_pl1.Fields("figure").Value.ToString & "")))

                                rs_pl1.MoveNext()
                                If rs_pl1.EOF = True Then
                                    WriteJSON("}")
                                Else
                                    WriteJSON("},")
                                End If
                            Loop
                            WriteJSON("],")
                        End If
                        rs_pl1.Close()
                    ElseIf rs_pl.Fields("J_Field").Value.ToString & "" = "OthersPANNotAvlblDtlTotal" Then
                        ' Running sum of the bad debt amounts written below. It is reported as
                        ' BadDebtAmtDtlsTotal.
                        Dim badebtamt As Double = 0
                        ' Name and address details come from the efile BD1JSON rows, and only when
                        ' this row's figure is above zero.
                        If Val(rs_pl.Fields("figure").Value.ToString & "") > 0 Then
                            rs_pl1.Open("select * from efile where code =  '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BD1JSON'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                            If rs_pl1.RecordCount > 0 Then
                                rs_pl1.MoveFirst()
                                WriteJSON("""OthersPANNotAvlblDtl"":")
                                WriteJSON("[")
                                Do While rs_pl1.EOF = False
                                    WriteJSON("{")
                                    WriteJSON("""Name"":""" & JsonText(rs_pl1.Fields("txt1").Value.ToString) & """,")
                                    ' Each optional address line is left out when its column is
                                    ' blank. StateCode and CountryCode are always written.
                                    If rs_pl1.Fields("txt2").Value.ToString & "" <> "" Then
                                        WriteJSON("""FlatDoorBlockNumber"":""" & JsonText(rs_pl1.Fields("txt2").Value.ToString) & """,")
                                    End If
                                    If rs_pl1.Fields("txt3").Value.ToString & "" <> "" Then
                                        WriteJSON("""PremisesBuildingName"":""" & JsonText(rs_pl1.Fields("txt3").Value.ToString) & """,")
                                    End If
                                    If rs_pl1.Fields("txt4").Value.ToString & "" <> "" Then
                                        WriteJSON("""RoadStreetPostOffice"":""" & JsonText(rs_pl1.Fields("txt4").Value.ToString) & """,")
                                    End If
                                    If rs_pl1.Fields("txt5").Value.ToString & "" <> "" Then
                                        WriteJSON("""AreaLocality"":""" & JsonText(rs_pl1.Fields("txt5").Value.ToString) & """,")
                                    End If
                                    If rs_pl1.Fields("txt6").Value.ToString & "" <> "" Then
                                        WriteJSON("""TownCityDistrict"":""" & JsonText(rs_pl1.Fields("txt6").Value.ToString) & """,")
                                    End If
                                    WriteJSON("""StateCode"":""" & rs_pl1.Fields("txt7").Value.ToString & """,")
                                    WriteJSON("""CountryCode"":""" & rs_pl1.Fields("txt8").Value.ToString & """,")
                                    ' When txt7 is "99", ZipCode is written as text from txt10.
                                    ' Otherwise PinCode is written as a number, and only when it
                                    ' is non-zero: txt9 "560001" writes "PinCode":560001,.
                                    If rs_pl1.Fields("txt7").Value.ToString & "" <> "99" Then
                                        If Val(rs_pl1.Fields("txt9").Value.ToString & "") <> 0 Then
                                            WriteJSON("""PinCode"":" & Val(rs_pl1.Fields("txt9").Value.ToString & "") & ",")
                                        End If
                                    Else
                                        If rs_pl1.Fields("txt10").Value.ToString & "" <> "" Then
                                            WriteJSON("""ZipCode"":""" & rs_pl1.Fields("txt10").Value.ToString & """,")
                                        End If
                                    End If

                                    ' Amount comes from txt11 and closes the element without a
                                    ' comma.
                                    WriteJSON("""Amount"":" & (Val(rs_pl1.Fields("txt11").Value.ToString & "")) & "")

                                    rs_pl1.MoveNext()
                                    If rs_pl1.EOF = True Then
                                        WriteJSON("}")
                                    Else
                                        WriteJSON("},")
                                    End If
                                Loop
                                WriteJSON("],")
                            End If
                            rs_pl1.Close()
                        End If
                        ' The bad debt query runs whatever this row's figure is. It takes the slno
                        ' 537 to 539 rows with a non-empty figure.
                        rs_pl1.Open("select * from ret_taxauditnew where (slno =537 or slno=538 or slno=539) and figure<>'' and   code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_5' order by pslno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                        If rs_pl1.RecordCount > 0 Then
                            WriteJSON("""BadDebtAmtDtls"":")
                            WriteJSON("[")
                            rs_pl1.MoveFirst()
                            Do While rs_pl1.EOF = False
                                WriteJSON("{")
                                ' A descr2 of "__" is written as the PAN value "PANNOTAVBL".
                                If rs_pl1.Fields("descr2").Value.ToString & "" <> "__" Then
                                    WriteJSON("""PAN"":""" & rs_pl1.Fields("descr2").Value.ToString & """,")
                                Else
                                    WriteJSON("""PAN"":""PANNOTAVBL"",")
                                End If
                                WriteJSON("""Amount"":" & (Val(rs_pl1.Fields("figure").Value.ToString & "")))
                                ' Example: two rows with figures 1000 and 2500 write
                                ' BadDebtAmtDtlsTotal 3500.
                                badebtamt = badebtamt + Val(rs_pl1.Fields("figure").Value.ToString & "")
                                rs_pl1.MoveNext()
                                If rs_pl1.EOF = True Then
                                    WriteJSON("}")
                                Else
                                    WriteJSON("},")
                                End If
                            Loop
                            WriteJSON("],")
                            WriteJSON("""BadDebtAmtDtlsTotal"":" & (badebtamt) & ",")
                        Else
                            ' With no matching rows, a zero total is still written, so the field
                            ' is always present in this branch.
                            WriteJSON("""BadDebtAmtDtlsTotal"":0,")
                        End If
                        rs_pl1.Close()

                    End If

                    ' Every row not already written by a special branch reaches this general path,
                    ' including rows whose branch only opened wrappers or arrays.
                    If Not skipValue Then
                        ' When J_val_Text is "V", the figure goes through Val and prints as a bare
                        ' number. Any other value keeps the raw text.
                        amtx = IIf(rs_pl.Fields("J_val_Text").Value.ToString & "" = "V", Val(rs_pl.Fields("figure").Value.ToString & ""), (rs_pl.Fields("figure").Value.ToString & ""))
                        ' J_Brac and J_comma are copied verbatim around the value, and quotes are
                        ' added only for "T". J_Field "Rent", "V", figure "1200.50", empty J_Brac
                        ' and J_comma "," gives "Rent":1200.5,.
                        WriteJSON("""" & rs_pl.Fields("J_Field").Value.ToString & """" & ":" & rs_pl.Fields("J_Brac").Value.ToString & "" & IIf(rs_pl.Fields("J_val_Text").Value.ToString & "" = "T", Chr(34), "") & amtx & "" & "" & IIf(rs_pl.Fields("J_val_Text").Value.ToString & "" = "T", Chr(34), "") & "" & "" & rs_pl.Fields("J_comma").Value.ToString & "")

                        ' The cursor is moved forward by hand to look at the next row. The loop's
                        ' own MoveNext at the bottom then passes over that row, so it never goes
                        ' through the general value path.
                        If rs_pl.Fields("J_Field").Value.ToString & "" = "PowerAndFuel" And bExp = True Then
                            rs_pl.MoveNext()
                            If rs_pl.Fields("J_Field").Value.ToString & "" = "OtherIncDtlsAmt" Then
                                ' A non-zero OtherIncDtlsAmt produces the OtherDirectExpenses
                                ' array and its total. A zero figure writes only
                                ' DirectExpensesTotal as 0.
                                If Val(rs_pl.Fields("figure").Value.ToString & "") <> 0 Then
                                    WriteJSON("""OtherDirectExpenses"":")
                                    WriteJSON("[")
                                    Dim rs_bop As New ADODB.Recordset
                                    rs_bop.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                                    ' Elements come from the efile PLSUB rows with txt1 '8031'.
                                    ' When there are none, one "Others" element carries the row's
                                    ' figure, so the array is never empty.
                                    rs_bop.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PLSUB' and txt1='8031'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                                    If rs_bop.RecordCount > 0 Then
                                        rs_bop.MoveFirst()
                                        Do While rs_bop.EOF = False
                                            WriteJSON("{")
                                            WriteJSON("""NatureOfDirectExpense"":""" & JsonText(rs_bop.Fields("txt2").Value & "") & """,")
                                            WriteJSON("""Amount"":" & (Val(rs_bop.Fields("txt3").Value & "")) & "")
                                            rs_bop.MoveNext()
                                            If rs_bop.EOF = True Then
                                                WriteJSON("}")
                                            Else
                                                WriteJSON("},")
                                            End If
                                        Loop
                                    Else
                                        WriteJSON("{")
                                        WriteJSON("""NatureOfDirectExpense"":""" & "Others" & """,")
                                        WriteJSON("""Amount"":" & (Val(rs_pl.Fields("figure").Value.ToString & "")) & "")
                                        WriteJSON("}")
                                    End If
                                    rs_bop.Close()
                                    WriteJSON("],")
                                    ' The total is the OtherIncDtlsAmt figure itself, not a sum of
                                    ' the elements written above.
                                    WriteJSON("""DirectExpensesTotal"":" & (Val(rs_pl.Fields("figure").Value.ToString & "")) & ",")
                                Else
                                    WriteJSON("""DirectExpensesTotal"":0,")
                                End If
                            End If

                            ' DutyTaxPay is opened whether or not the next row was
                            ' OtherIncDtlsAmt. Clearing bExp stops the block from repeating.
                            WriteJSON("""DutyTaxPay"":")
                            WriteJSON("{")
                            bExp = False
                        ElseIf rs_pl.Fields("J_Field").Value.ToString & "" = "RatesTaxesPays" Then
                            ' Opens ExciseCustomsVAT right after the RatesTaxesPays value has been
                            ' written.
                            WriteJSON("""ExciseCustomsVAT"":")
                            WriteJSON("{")
                        ElseIf rs_pl.Fields("J_Field").Value.ToString & "" = "OtherExpenses" And Val(rs_pl.Fields("figure").Value.ToString & "") > 0 Then
                            WriteJSON("""OtherExpensesDtls"":")
                            WriteJSON("[")
                            Dim ot As New ADODB.Recordset
                            ot.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                            ot.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PLSUB' and txt1='534'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                            If ot.RecordCount > 0 Then
                                ot.MoveFirst()
                                Do While ot.EOF = False
                                    WriteJSON("{")
                                    WriteJSON("""ExpenseNature"":""" & JsonText(ot.Fields("txt2").Value & "") & """,")
                                    WriteJSON("""Amount"":" & (Val(ot.Fields("txt3").Value & "")) & "")
                                    ot.MoveNext()
                                    If ot.EOF = True Then
                                        WriteJSON("}")
                                    Else
                                        WriteJSON("},")
                                    End If
                                Loop
                            Else
                                WriteJSON("{")
                                WriteJSON("""ExpenseNature"":""" & "Others" & """,")
                                WriteJSON("""Amount"":" & (Val(rs_pl.Fields("figure").Value.ToString & "")) & "")
                                WriteJSON("}")
                            End If
                            ot.Close()
                            ot = Nothing
                            WriteJSON("],")

                        End If
                    End If

                End If

                rs_pl.MoveNext()
            Loop
            If block = True Then
                ' Closes one object after the loop, and only when block shows that at least one
                ' tagged row was written.
                WriteJSON("},")
            End If

        End If

        ' The outer recordset is closed only after the whole loop, including the manual MoveNext
        ' inside it.
        rs_pl.Close()
        rs_pl = Nothing

    End Sub
    ''' <summary>
    ''' Splits the gross receipts total into a bank or account-payee amount and an other-mode
    ''' amount, and writes both fields with trailing commas.
    ''' </summary>
    Private Sub NoBooksJSON()
        Dim e1, e2, e3 As Double
        e1 = 0
        e2 = 0
        e3 = 0

        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The slno 269 figure is the gross receipts total. If the row is missing, the total stays
        ' 0.
        rs1.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_5' and slno = 269", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If rs1.RecordCount > 0 Then
            e3 = Val(rs1.Fields("figure").Value & "")
        End If
        rs1.Close()

        ' Only the first NO_2018 row is read. Its txt2 value is overwritten below, so only txt1
        ' affects the output.
        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NO_2018'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If rs1.RecordCount = 0 Then
        Else
            e1 = Val(rs1.Fields("txt1").Value & "")
            e2 = Val(rs1.Fields("txt2").Value & "")
        End If
        rs1.Close()

        ' The other-mode amount is the remainder after the bank amount. A total of 500000 with
        ' txt1 350000 writes 150000. With no efile row, the whole total goes to other mode.
        e2 = e3 - e1

        WriteJSON("""" & "GrsRcptAccPayeeOrBankMode" & """" & ":" & (e1) & ",")
        WriteJSON("""" & "GrsRcptOtherMode" & """" & ":" & (e2) & ",")
    End Sub
    ''' <summary>
    ''' Same split as NoBooksJSON, writing the Prf fields from the slno 1163 total and the NO_2019
    ''' efile row.
    ''' </summary>
    Private Sub NoBooksProfJSON()
        Dim e1, e2, e3 As Double
        e1 = 0
        e2 = 0
        e3 = 0

        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rs1.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_5' and slno = 1163", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If rs1.RecordCount > 0 Then
            e3 = Val(rs1.Fields("figure").Value & "")
        End If
        rs1.Close()

        ' As above, only the first row's txt1 survives. Its txt2 is replaced by the remainder
        ' computed next.
        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NO_2019'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If rs1.RecordCount = 0 Then
        Else
            e1 = Val(rs1.Fields("txt1").Value & "")
            e2 = Val(rs1.Fields("txt2").Value & "")
        End If
        rs1.Close()

        ' Example: a total of 80000 and txt1 of 80000 gives GrsRcptOtherModePrf 0. A txt1 above
        ' the total writes a negative amount.
        e2 = e3 - e1

        WriteJSON("""" & "GrsRcptAccPayeeOrBankModePrf" & """" & ":" & (e1) & ",")
        WriteJSON("""" & "GrsRcptOtherModePrf" & """" & ":" & (e2) & ",")
    End Sub

End Class
