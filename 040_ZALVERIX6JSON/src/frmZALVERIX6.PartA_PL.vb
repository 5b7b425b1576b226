' Builds one section of a JSON document by walking the ret_taxauditnew rows for the current Glcode
' whose d_type is PL_6, in pslno order, and passing text fragments to WriteJSON in sequence. For
' each row, the J_Field, J_Brac, J_val_Text and J_comma columns drive a generic key/value write.
' Certain J_Field values also open wrapper objects or insert arrays built from further queries on
' ret_taxauditnew, efile and ret_DEP1. PresJSON is called partway through the walk, and the flags
' in FillPLJSON carry state from one row to the next. Apart from the single "}," written at the
' end, any closing braces for the objects opened here must come from the J_Brac and J_comma text
' of later rows, so the output depends on the row data and its pslno order.
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    Private Sub FillPLJSON()
        ' Records whether any row had a non-blank J_Field, so the final "}," is written only when
        ' something was emitted. With no PL_6 rows, or only blank J_Field rows, nothing at all is
        ' written.
        Dim e As Boolean = False
        ' Set when the NoBooksOfAccPL row is seen and never cleared, so the GrossReceiptPrf and
        ' GrossReceipt jumps apply only to rows that come after it.
        Dim CompNonRes As Boolean = False
        ' Armed by TradingAccount and cleared once DutyTaxPay is opened, so the PowerAndFuel
        ' look-ahead runs at most once for each TradingAccount row.
        Dim fill As Boolean = False

        ' Client-side cursors make RecordCount a real count, which every RecordCount > 0 test
        ' below relies on.
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' rs1 is reused by each sub-query and closed after each one, so the same object can be
        ' opened again for the next matching row.
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the value stays inside one SQL string literal.
        rs.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_6' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF = False
                ' A row with a blank J_Field writes nothing and goes straight to the MoveNext at
                ' nextstep.
                If rs.Fields("J_Field").Value.ToString & "" <> "" Then

                    e = True
                    ' TradingAccount only arms fill; its own key is still written by the generic
                    ' step at MiscOthIncm.
                    If rs.Fields("J_Field").Value.ToString & "" = "TradingAccount" Then
                        fill = True
                    ElseIf rs.Fields("J_Field").Value.ToString & "" = "AnyCompPaidToNonRes" Then

                        ' Val turns empty or non-numeric text into 0, so only a positive figure
                        ' gives "Y". For example, "2500" writes "AnyCompPaidToNonRes":"Y", while
                        ' "0" or "" writes "N".
                        If Val(rs.Fields("figure").Value.ToString & "") > 0 Then
                            Call WriteJSON("""" & rs.Fields("J_Field").Value.ToString & """" & ":""Y" & """" & ",")
                        Else
                            Call WriteJSON("""" & rs.Fields("J_Field").Value.ToString & """" & ":""N" & """" & ",")
                        End If
                        ' Skips the generic write so this key is not written a second time.
                        GoTo nextstep

                    ElseIf rs.Fields("J_Field").Value.ToString & "" = "GrossProfitTrnsfFrmTrdAcc" Then
                        ' The wrappers are written before the row's own key, so
                        ' GrossProfitTrnsfFrmTrdAcc becomes the first member of CreditsToPL inside
                        ' PARTA_PL.
                        Call WriteJSON("""" & "PARTA_PL" & """" & ":")
                        Call WriteJSON("{")
                        Call WriteJSON("""" & "CreditsToPL" & """" & ":")
                        Call WriteJSON("{")
                    ElseIf rs.Fields("J_Field").Value.ToString & "" = "Freight" Then
                        ' Same pattern: Freight becomes the first member of DebitPlAcnt inside
                        ' DebitsToPL.
                        Call WriteJSON("""" & "DebitsToPL" & """" & ":")
                        Call WriteJSON("{")
                        Call WriteJSON("""" & "DebitPlAcnt" & """" & ":")
                        Call WriteJSON("{")
                    ElseIf rs.Fields("J_Field").Value.ToString & "" = "ProvForCurrTax" Then
                        Call WriteJSON("""" & "TaxProvAppr" & """" & ":")
                        Call WriteJSON("{")
                    ElseIf rs.Fields("J_Field").Value.ToString & "" = "TrfToReserves" Then
                        Call WriteJSON("""" & "Appropriations" & """" & ":")
                        Call WriteJSON("{")
                    ElseIf rs.Fields("J_Field").Value.ToString & "" = "NoBooksOfAccPL" Then
                        CompNonRes = True
                        ' PresJSON's arrays and totals are written ahead of the NoBooksOfAccPL
                        ' key, which the generic step writes afterwards.
                        Call PresJSON()
                    ElseIf CompNonRes And rs.Fields("J_Field").Value.ToString & "" = "GrossReceiptPrf" Then
                        ' The jump lands on the generic write, which is where the chain ends
                        ' anyway, so these rows get only their own key.
                        GoTo MiscOthIncm

                    ElseIf CompNonRes And rs.Fields("J_Field").Value.ToString & "" = "GrossReceipt" Then
                        GoTo MiscOthIncm

                    ElseIf rs.Fields("J_Field").Value.ToString & "" = "OperatingRevenueTotal" And Not Val(rs.Fields("figure").Value.ToString & "") = 0 Then

                        ' Runs only when the total is nonzero. Rows 504 and 505 with non-empty
                        ' figures become an array written just before the OperatingRevenueTotal
                        ' key itself.
                        rs1.Open("select * from ret_taxauditnew where (slno =504 or slno=505 ) and figure<>'' and   code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_6' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rs1.RecordCount > 0 Then
                            Call WriteJSON("""" & "OtherOperatingRevenueDtls" & """" & ":")
                            Call WriteJSON("[")

                            rs1.MoveFirst()
                            Do While rs1.EOF = False
                                Call WriteJSON("{")
                                ' A descr3 of "__" is written as the fixed name "Others".
                                If rs1.Fields("descr3").Value.ToString & "" <> "__" Then
                                    Call WriteJSON("""" & "OperatingRevenueName" & """" & ":" & """" & JsonText(rs1.Fields("descr3").Value) & """" & ",")
                                Else
                                    Call WriteJSON("""" & "OperatingRevenueName" & """" & ":" & """" & "Others" & """" & ",")
                                End If

                                Call WriteJSON("""" & "OperatingRevenueAmt" & """" & ":" & Val(rs1.Fields("figure").Value.ToString & ""))
                                ' Moving before the EOF test shows whether the element just
                                ' written was the last one. Two rows give {...},{...} with no
                                ' trailing comma.
                                rs1.MoveNext()
                                If rs1.EOF = True Then
                                    Call WriteJSON("}")
                                Else
                                    Call WriteJSON("},")
                                End If

                            Loop
                            ' The array ends with "]," because the row's own key follows at the
                            ' generic write.
                            Call WriteJSON("],")
                        End If
                        ' Closed whether or not rows were found, so rs1 can be opened again later.
                        rs1.Close()

                    ElseIf rs.Fields("J_Field").Value.ToString & "" = "MiscOthIncome" And Not Val(rs.Fields("figure").Value.ToString & "") = 0 Then

                        ' Same array pattern as the operating revenue details, using rows 509 and
                        ' 510.
                        rs1.Open("select * from ret_taxauditnew where (slno =509 or slno=510 ) and figure<>'' and   code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_6' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rs1.RecordCount > 0 Then
                            Call WriteJSON("""" & "OtherIncDtls" & """" & ":")
                            Call WriteJSON("[")
                            rs1.MoveFirst()
                            Do While rs1.EOF = False
                                Call WriteJSON("{")
                                If rs1.Fields("descr3").Value.ToString & "" <> "__" Then
                                    Call WriteJSON("""" & "NatureOfIncome" & """" & ":" & """" & JsonText(rs1.Fields("descr3").Value) & """" & ",")
                                Else
                                    Call WriteJSON("""" & "NatureOfIncome" & """" & ":" & """" & "Others" & """" & ",")
                                End If
                                Call WriteJSON("""" & "Amount" & """" & ":" & Val(rs1.Fields("figure").Value.ToString & ""))
                                rs1.MoveNext()
                                If rs1.EOF = True Then
                                    Call WriteJSON("}")
                                Else
                                    Call WriteJSON("},")
                                End If
                            Loop
                            Call WriteJSON("],")
                        End If
                        rs1.Close()

                    ElseIf rs.Fields("J_Field").Value.ToString & "" = "OthersPANNotAvlblDtlTotal" Then
                        ' Sums only the bad-debt amounts written below and feeds
                        ' BadDebtAmtDtlsTotal.
                        Dim Amounttot As Double = 0
                        ' The OthersPANNotAvlblDtl list depends on this row's figure being
                        ' positive, but the bad-debt list further down is built every time.
                        If Val(rs.Fields("figure").Value.ToString & "") > 0 Then
                            rs1.Open("select * from efile where code =  '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BD1JSON'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                            If rs1.RecordCount > 0 Then
                                rs1.MoveFirst()
                                Call WriteJSON("""" & "OthersPANNotAvlblDtl" & """" & ":")
                                Call WriteJSON("[")
                                Do While rs1.EOF = False
                                    Call WriteJSON("{")

                                    ' Name is always written; each address part below is left out
                                    ' when its column is empty.
                                    Call WriteJSON("""" & "Name" & """" & ":" & """" & JsonText(rs1.Fields("txt1").Value.ToString) & """" & ",")

                                    If rs1.Fields("txt2").Value.ToString & "" <> "" Then
                                        Call WriteJSON("""" & "FlatDoorBlockNumber" & """" & ":" & """" & JsonText(rs1.Fields("txt2").Value.ToString) & """" & ",")
                                    End If

                                    If rs1.Fields("txt3").Value.ToString & "" <> "" Then
                                        Call WriteJSON("""" & "PremisesBuildingName" & """" & ":" & """" & JsonText(rs1.Fields("txt3").Value.ToString) & """" & ",")
                                    End If

                                    If rs1.Fields("txt4").Value.ToString & "" <> "" Then
                                        Call WriteJSON("""" & "RoadStreetPostOffice" & """" & ":" & """" & JsonText(rs1.Fields("txt4").Value.ToString) & """" & ",")
                                    End If

                                    If rs1.Fields("txt5").Value.ToString & "" <> "" Then
                                        Call WriteJSON("""" & "AreaLocality" & """" & ":" & """" & JsonText(rs1.Fields("txt5").Value.ToString) & """" & ",")
                                    End If

                                    If rs1.Fields("txt6").Value.ToString & "" <> "" Then
                                        Call WriteJSON("""" & "TownCityDistrict" & """" & ":" & """" & JsonText(rs1.Fields("txt6").Value.ToString) & """" & ",")
                                    End If
                                    ' StateCode and CountryCode are always written, and their text
                                    ' is not passed through JsonText.
                                    Call WriteJSON("""" & "StateCode" & """" & ":" & """" & rs1.Fields("txt7").Value.ToString & """" & ",")

                                    Call WriteJSON("""" & "CountryCode" & """" & ":" & """" & rs1.Fields("txt8").Value.ToString & """" & ",")

                                    ' A txt7 of "99" selects the text ZipCode from txt10; any
                                    ' other value selects a numeric PinCode from txt9, left out
                                    ' when Val gives 0. For example, txt7 "27" and txt9 "400001"
                                    ' write "PinCode":400001,.
                                    If rs1.Fields("txt7").Value.ToString & "" <> "99" Then
                                        If Val(rs1.Fields("txt9").Value.ToString & "") <> 0 Then
                                            Call WriteJSON("""" & "PinCode" & """" & ":" & Val(rs1.Fields("txt9").Value.ToString & "") & ",")
                                        End If
                                    Else
                                        If rs1.Fields("txt10").Value.ToString & "" <> "" Then
                                            Call WriteJSON("""" & "ZipCode" & """" & ":" & """" & JsonText(rs1.Fields("txt10").Value.ToString) & """" & ",")
                                        End If
                                    End If

                                    ' Amount is the last member, so it carries no comma.
                                    Call WriteJSON("""" & "Amount" & """" & ":" & Val(rs1.Fields("txt11").Value.ToString & "") & "")
                                    rs1.MoveNext()
                                    If rs1.EOF = True Then
                                        Call WriteJSON("}")
                                    Else
                                        Call WriteJSON("},")
                                    End If
                                Loop
                                Call WriteJSON("],")
                            End If
                            rs1.Close()
                        End If
                        ' Rows 537, 538 and 539 are included only when figure is neither empty nor
                        ' the exact text '0'.
                        rs1.Open("select * from ret_taxauditnew where (slno =537 or slno=538 or slno=539) and figure<>'' and figure <>'0' and   code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_6' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rs1.RecordCount > 0 Then
                            Call WriteJSON("""" & "BadDebtAmtDtls" & """" & ":")
                            Call WriteJSON("[")
                            rs1.MoveFirst()
                            Do While rs1.EOF = False
                                Call WriteJSON("{")
                                ' A descr2 of "__" is written as PANNOTAVBL.
                                If rs1.Fields("descr2").Value.ToString & "" <> "__" Then
                                    Call WriteJSON("""" & "PAN" & """" & ":" & """" & rs1.Fields("descr2").Value.ToString & """" & ",")
                                Else
                                    Call WriteJSON("""" & "PAN" & """" & ":" & """" & "PANNOTAVBL" & """" & ",")
                                End If

                                Call WriteJSON("""" & "Amount" & """" & ":" & Val(rs1.Fields("figure").Value.ToString & ""))
                                ' For figures "1000" and "250.5", the total becomes 1250.5 and is
                                ' written as BadDebtAmtDtlsTotal.
                                Amounttot = Amounttot + Val(rs1.Fields("figure").Value.ToString & "")
                                rs1.MoveNext()
                                If rs1.EOF = True Then
                                    Call WriteJSON("}")
                                Else
                                    Call WriteJSON("},")
                                End If
                            Loop
                            Call WriteJSON("],")
                            Call WriteJSON("""" & "BadDebtAmtDtlsTotal" & """" & ":" & Amounttot & ",")
                        Else
                            ' With no qualifying rows, the total is written as 0 and no array is
                            ' written.
                            Call WriteJSON("""" & "BadDebtAmtDtlsTotal" & """" & ":0,")
                        End If
                        rs1.Close()

                    End If
' Every row that was not skipped reaches this point after its special handling. The row's own key
' is then written from its J_ columns.
MiscOthIncm:
                    Dim NodeVal As String = ""
                    If rs.Fields("J_val_Text").Value.ToString & "" <> "" Then
                        ' A J_val_Text of "V" writes the figure as a bare number through Val, so
                        ' "1500.50" becomes 1500.5 and "" becomes 0. Any other non-empty flag
                        ' writes the figure text, escaped. An empty flag writes no value, leaving
                        ' only J_Brac and J_comma.
                        NodeVal = IIf(rs.Fields("J_val_Text").Value.ToString & "" = "V", Val(rs.Fields("figure").Value.ToString & ""), JsonText(rs.Fields("figure").Value))
                    End If

                    ' For example, J_Field "OtherExpenses", J_Brac "", J_val_Text "V", figure
                    ' "1200" and J_comma "," write "OtherExpenses":1200,. With J_val_Text "T", the
                    ' value is wrapped in quotes. A J_Brac such as "{" lets a row open an object
                    ' instead of holding a value.
                    Call WriteJSON((("""" & rs.Fields("J_Field").Value.ToString & """" & ":" & rs.Fields("J_Brac").Value.ToString & "") & IIf(rs.Fields("J_val_Text").Value.ToString & "" = "T", """", "") & NodeVal & "" & (IIf(rs.Fields("J_val_Text").Value.ToString & "" = "T", """", "")) & rs.Fields("J_comma").Value.ToString & ""))
                    ' Look-ahead: it runs only while fill is armed and right after the
                    ' PowerAndFuel key has been written.
                    If rs.Fields("J_Field").Value.ToString & "" = "PowerAndFuel" And fill = True Then
                        ' The peeked row is consumed here. The MoveNext at nextstep then passes
                        ' it, so the generic step never writes the OtherIncDtlsAmt key; its figure
                        ' is used only for the direct-expense output.
                        rs.MoveNext()
                        If rs.Fields("J_Field").Value.ToString & "" = "OtherIncDtlsAmt" Then

                            If Not Val(rs.Fields("figure").Value.ToString & "") = 0 Then

                                Call WriteJSON("""" & "OtherDirectExpenses" & """" & ":")
                                Call WriteJSON("[")

                                Dim rs2 As New ADODB.Recordset
                                rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                                ' efile PLSUB rows with txt1 '8031' supply the line items. When
                                ' there are none, a single "Others" item carries the row's own
                                ' figure.
                                rs2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PLSUB' and txt1='8031'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                                If rs2.RecordCount > 0 Then

                                    rs2.MoveFirst()
                                    Do While rs2.EOF = False
                                        Call WriteJSON("{")

                                        Call WriteJSON("""" & "NatureOfDirectExpense" & """" & ":" & """" & JsonText(rs2.Fields("txt2").Value) & """" & ",")
                                        Call WriteJSON("""" & "Amount" & """" & ":" & Val(rs2.Fields("txt3").Value & "") & "")
                                        rs2.MoveNext()
                                        If rs2.EOF = True Then
                                            Call WriteJSON("}")
                                        Else
                                            Call WriteJSON("},")
                                        End If
                                    Loop

                                Else
                                    Call WriteJSON("{")
                                    Call WriteJSON("""" & "NatureOfDirectExpense" & """" & ":" & """" & "Others" & """" & ",")
                                    Call WriteJSON("""" & "Amount" & """" & ":" & Val(rs.Fields("figure").Value.ToString & "") & "")
                                    Call WriteJSON("}")
                                End If
                                rs2.Close()

                                Call WriteJSON("],")
                                ' The total comes from the OtherIncDtlsAmt figure, not from adding
                                ' up the line items.
                                Call WriteJSON("""" & "TotOthDirectExpenses" & """" & ":" & Val(rs.Fields("figure").Value.ToString & "") & ",")

                            Else
                                Call WriteJSON("""" & "TotOthDirectExpenses" & """" & ":0,")
                            End If
                        End If
                        ' DutyTaxPay is opened whether or not the peeked row was OtherIncDtlsAmt.
                        Call WriteJSON("""" & "DutyTaxPay" & """" & ":")
                        Call WriteJSON("{")
                        fill = False

                    ElseIf rs.Fields("J_Field").Value.ToString & "" = "RatesTaxesPays" Then
                        ' Opened after the RatesTaxesPays key has been written, so the next rows
                        ' fill ExciseCustomsVAT.
                        Call WriteJSON("""" & "ExciseCustomsVAT" & """" & ":")
                        Call WriteJSON("{")

                    ElseIf rs.Fields("J_Field").Value.ToString & "" = "OtherExpenses" And Val(rs.Fields("figure").Value.ToString & "") > 0 Then
                        ' Runs only for a positive OtherExpenses figure and is written after that
                        ' key. It uses PLSUB rows with txt1 '534', or a single "Others" item
                        ' carrying the figure when there are none.
                        Call WriteJSON("""" & "OtherExpensesDtls" & """" & ":")
                        Call WriteJSON("[")

                        Dim rs2 As New ADODB.Recordset
                        rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        rs2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PLSUB' and txt1='534'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rs2.RecordCount > 0 Then

                            rs2.MoveFirst()
                            Do While rs2.EOF = False
                                Call WriteJSON("{")

                                Call WriteJSON("""" & "ExpenseNature" & """" & ":" & """" & JsonText(rs2.Fields("txt2").Value) & """" & ",")
                                Call WriteJSON("""" & "Amount" & """" & ":" & Val(rs2.Fields("txt3").Value & "") & "")
                                rs2.MoveNext()
                                If rs2.EOF = True Then
                                    Call WriteJSON("}")
                                Else
                                    Call WriteJSON("},")
                                End If
                            Loop

                        Else
                            Call WriteJSON("{")
                            Call WriteJSON("""" & "ExpenseNature" & """" & ":" & """" & "Others" & """" & ",")
                            Call WriteJSON("""" & "Amount" & """" & ":" & Val(rs.Fields("figure").Value.ToString & "") & "")
                            Call WriteJSON("}")
                        End If
                        rs2.Close()
                        rs2 = Nothing

                        Call WriteJSON("],")

                    End If
                End If

nextstep:
                ' Reached by every row, including the blank and AnyCompPaidToNonRes rows that
                ' skipped the generic write.
                rs.MoveNext()
            Loop
            If e = True Then
                ' Closes one level only; every other closing has to come from the row data.
                Call WriteJSON("},")
            End If
        End If
        rs.Close()
        rs = Nothing

    End Sub


    ''' <summary>
    ''' Writes the NatOfBus44AE and GoodsDtlsUs44AE arrays when their rows exist, then three totals
    ''' that are always written, even as 0 when there are no vehicle rows. It is called from
    ''' FillPLJSON when the NoBooksOfAccPL row is reached.
    ''' </summary>
    Private Sub PresJSON()
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only ret_DEP1 rows with D_TYPE 'NAT' and fig_2 '44AE' are listed, in SLNO order.
        rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and fig_2='44AE' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Call WriteJSON("""" & "NatOfBus44AE" & """" & ":")
            Call WriteJSON("[")
            Do While rs.EOF = False
                Call WriteJSON("{")

                Call WriteJSON("""" & "NameOfBusiness" & """" & ":" & """" & JsonText(rs.Fields("descr").Value) & """" & ",")
                ' CodeAE is the last member, so it has no comma, and fig_1 is written as-is.
                Call WriteJSON("""" & "CodeAE" & """" & ":" & """" & rs.Fields("fig_1").Value & """")

                rs.MoveNext()
                If rs.EOF = True Then
                    Call WriteJSON("}")
                Else
                    Call WriteJSON("},")
                End If
            Loop
            Call WriteJSON("],")
        End If
        ' The same Recordset object is closed here and reopened for the efile query.
        rs.Close()

        Dim TotNumMonth As Double = 0
        Dim PresumIncUs44E As Double = 0
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND TYPE='VEHTN'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Call WriteJSON("""" & "GoodsDtlsUs44AE" & """" & ":")
            Call WriteJSON("[")
            Do While rs.EOF = False
                Call WriteJSON("{")

                Call WriteJSON("""" & "RegNumberGoodsCarriage" & """" & ":" & """" & rs.Fields("txt1").Value & """" & ",")

                ' The flag is upper-cased, so "o" and "O" write the same value.
                Call WriteJSON("""" & "OwnedLeasedHiredFlag" & """" & ":" & """" & UCase(rs.Fields("txt2").Value & "") & """" & ",")

                Call WriteJSON("""" & "TonnageCapacity" & """" & ":" & Val(rs.Fields("txt3").Value & "") & ",")

                Call WriteJSON("""" & "HoldingPeriod" & """" & ":" & Val(rs.Fields("txt4").Value & "") & ",")

                Call WriteJSON("""" & "PresumptiveIncome" & """" & ":" & Val(rs.Fields("txt5").Value & "") & "")
                ' The holding periods and incomes are added up while writing, so each total covers
                ' exactly the rows listed.
                TotNumMonth = TotNumMonth + Val(rs.Fields("txt4").Value & "")
                PresumIncUs44E = PresumIncUs44E + Val(rs.Fields("txt5").Value & "")

                rs.MoveNext()
                If rs.EOF = True Then
                    Call WriteJSON("}")
                Else
                    Call WriteJSON("},")
                End If
            Loop
            Call WriteJSON("],")
        End If

        ' For two vehicles held 12 and 6 months with incomes 90000 and 45000, the totals are
        ' TotalNumOfMonths 18, and 135000 for each income total.
        Call WriteJSON("""" & "TotalNumOfMonths" & """" & ":" & TotNumMonth & ",")
        Call WriteJSON("""" & "TotalPrsumptvIncUs44EGoods" & """" & ":" & PresumIncUs44E & ",")

        ' The same sum is written under both income-total keys.
        Call WriteJSON("""" & "TotalPrsumptvIncUs44E" & """" & ":" & PresumIncUs44E & ",")
        rs.Close()
        rs = Nothing

    End Sub

End Class
