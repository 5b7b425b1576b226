' Turns the rows of ret_taxauditnew for the current Glcode into indented XML lines and appends
' them to the file at ClientPath & "_Dup". TempType selects which set of rows is read: "BAL", "PL"
' or "OI". The rows are read in pslno order. Each row becomes an opening tag, and rows that carry
' a figure also get their value and closing tag. Other rows store their closing tag in sp1 to sp4,
' and that tag is written later when a row with headbreak set is reached. Local flags and the
' Indent prefix track wrapper elements that certain tags open and that later tags or head breaks
' close. The GlYear value splits the output into layouts for years before 2013 and from 2013 on.
Option Strict Off
Option Explicit On
Imports System.IO
Imports ADODB

Partial Public Class frmZALVERIX7
    Inherits Form
#Region "Form 6/7 - P & L A/C"

    Public Sub F_PLXML_13(ByVal TempType As String)

        ' i and SrcCol are shared scratch values for the branches that pull the number out of an
        ' amount line: SrcCol is the length of the opening tag, and i is where the closing tag
        ' starts.
        Dim i As Integer = 0
        Dim SrcCol As Integer = 0
        Dim fs As FileStream
        ' FileMode.Append creates the file if it is missing and writes at its end, so each call
        ' adds to what earlier calls wrote, and the caller's order of calls decides the order of
        ' sections in the file.
        fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs)

        ' sp1 to sp4 keep closing tags across loop passes, so a head break can close a group
        ' opened several rows earlier.
        Dim sp1 As String = ""
        Dim sp2 As String = ""
        Dim sp3 As String = ""
        Dim sp4 As String = ""
        ' sp7 is the count of leading spaces for the current row's tag: 11, 13, 15 or 17 for
        ' descr1 to descr4, or 0 when none of them is filled.
        Dim sp7 As Double
        Dim ProductInfo As String
        Dim flagitemovalrises40 As Boolean = False
        Dim flagitemovalrises43B As Boolean = False
        Dim flagitemDnCSrises43B As Boolean = False
        Dim flagitemDnCSrises36 As Boolean = False
        Dim flagitemOVCPLrises43B As Boolean = False
        Dim Indent As String = ""
        flagitemovalrises40 = False
        flagitemovalrises43B = False
        flagitemDnCSrises43B = False
        flagitemDnCSrises36 = False
        flagitemOVCPLrises43B = False
        ProductInfo = ""
        Dim rs_39 As Recordset
        rs_39 = New Recordset
        ' A client-side cursor gives a usable RecordCount, which the row-count test below relies
        ' on.
        rs_39.CursorLocation = CursorLocationEnum.adUseClient
        ' rsJV starts as Nothing so the Finally block can tell whether the method-of-accounting
        ' query was ever opened.
        Dim rsJV As Recordset = Nothing
        Try
        With rs_39
            If TempType = "BAL" Then
                ' Single quotes in Glcode are doubled so the value stays inside the SQL string
                ' literal. Only the three TempType values open a query.
                .Open("select * from ret_taxauditnew where (d_type = 'BS_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "PL" Then
                .Open("select * from ret_taxauditnew where (d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "OI" Then
                ' For "OI", rows with an empty xmlhead are excluded in the query itself.
                .Open("select * from ret_taxauditnew where (d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            End If
            If rs_39.RecordCount > 0 Then
                .MoveFirst()
                Do While Not .EOF
                    ProductInfo = ""
                    sp7 = 0
                    ' The first filled descr column fixes the nesting depth. For example, if
                    ' descr1 is empty and descr2 holds text, sp7 is 13.
                    If .Fields("descr1").Value & "" <> "" Then
                        sp7 = 11
                    ElseIf .Fields("descr2").Value & "" <> "" Then
                        sp7 = 13
                    ElseIf .Fields("descr3").Value & "" <> "" Then
                        sp7 = 15
                    ElseIf .Fields("descr4").Value & "" <> "" Then
                        sp7 = 17
                    End If

                    ' For example, with sp7 = 13 and xmlhead "Rent", ProductInfo becomes 13 spaces
                    ' followed by "<Rent>".
                    ProductInfo = Space(sp7) & "<" & Trim(.Fields("xmlhead").Value & "") & ">"

                    ' A row gets its figure and closing tag on the same line when fig compares
                    ' equal to False, or when its xmlhead matches one of these names or prefixes
                    ' (case-insensitive, so any head starting with "Tot" matches). Every other row
                    ' is treated as a group header that is closed later.
                    If .Fields("fig").Value & "" = False _
                        Or UCase(Trim(.Fields("xmlhead").Value & "")) = UCase("InterestExpdr") _
                        Or UCase(Trim(.Fields("xmlhead").Value & "")) = UCase("BadDebt") _
                        Or UCase(Trim(.Fields("xmlhead").Value & "")) = UCase("OpeningStock") _
                        Or UCase(Trim(.Fields("xmlhead").Value & "")) = UCase("OtherExpenses") _
                        Or UCase(Strings.Left(Trim(.Fields("xmlhead").Value & ""), 22)) = UCase("OperatingRevenueTotAmt") _
                        Or UCase(Strings.Left(Trim(.Fields("xmlhead").Value & ""), 16)) = UCase("BusinessReceipts") _
                        Or UCase(Strings.Left(Trim(.Fields("xmlhead").Value & ""), 13)) = UCase("MiscOthIncome") _
                        Or UCase(Strings.Left(Trim(.Fields("xmlhead").Value & ""), 3)) = "TOT" _
                        Or (UCase(Trim(.Fields("xmlhead").Value & "")) = "NETBLOCK") _
                        Or (UCase(Trim(.Fields("xmlhead").Value & "")) = "PBT") _
                        Or (UCase(Trim(.Fields("xmlhead").Value & "")) = "PBIDTA") _
                        Or (UCase(Trim(.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX") _
                        Or (UCase(Trim(.Fields("xmlhead").Value & "")) = "AMTAVLAPPR") _
                        Or UCase(Trim(.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") _
                        Or UCase(Trim(.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") _
                        Or UCase(Trim(.Fields("xmlhead").Value & "")) = UCase("NetProfit") _
                        Or UCase(Trim(.Fields("xmlhead").Value & "")) = UCase("ClosingStock") Then

                        ' Only the AnyCompPaidToNonRes head keeps its figure text unchanged.
                        If Trim(ProductInfo) = "<AnyCompPaidToNonRes>" Then
                            ProductInfo = ProductInfo & .Fields("figure").Value & "" & "</" & Trim(.Fields("xmlhead").Value & "") & ">"
                        Else
                            ' Val reads leading digits only: "1500" gives 1500, an empty figure
                            ' gives 0, and "1,500" gives 1.
                            ProductInfo = ProductInfo & Val(.Fields("figure").Value & "") & "</" & Trim(.Fields("xmlhead").Value & "") & ">"
                        End If

                    ElseIf Trim(.Fields("descr1").Value & "") <> "" Then
                        ' Each stored closing tag has the same indent as its opening tag, so sp1
                        ' matches a level-11 header.
                        sp1 = "           </" & Trim(.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(.Fields("descr2").Value & "") <> "" Then
                        sp2 = "             </" & Trim(.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(.Fields("descr3").Value & "") <> "" Then
                        sp3 = "               </" & Trim(.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(.Fields("descr4").Value & "") <> "" Then
                        sp4 = "                 </" & Trim(.Fields("xmlhead").Value & "") & ">"

                    End If

                    ' GlYear's first four characters are parsed as a number and compared with 2013
                    ' to choose the layout.
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        If ((InStr(1, ProductInfo, "<MiscExpndr>", vbTextCompare)) And TempType = "BAL") Then
                            sw.WriteLine("           <MiscAdjust>")
                        End If
                    End If

                    ' A Freight row closes the DutyTaxPay wrapper that a Purchases row opened. The
                    ' closing tag is written before Freight's own line, and the flag and indent
                    ' are reset.
                    If (InStr(1, ProductInfo, "<Freight>", vbTextCompare)) And TempType = "PL" Then
                        sw.WriteLine("           </DutyTaxPay>")
                        flagitemDnCSrises36 = False
                        Indent = ""
                    End If

                    ' Once set, this flag stays on until a level-13 head break, and that head
                    ' break writes the matching closing tag.
                    If InStr(1, ProductInfo, "<AmtDisallUs40>", vbTextCompare) And TempType = "OI" Then
                        flagitemovalrises40 = True
                    End If

                    ' While the flag is on, lines lose their first two characters, which moves
                    ' them two spaces to the left. The AmtDisallUs40 row itself is already
                    ' affected, because the flag is set just above. AmtDisallUs40PyNowAll keeps
                    ' its full indent.
                    If flagitemovalrises40 Then
                        If InStr(1, ProductInfo, "<AmtDisallUs40PyNowAll>", vbTextCompare) And TempType = "OI" Then
                            sw.WriteLine(ProductInfo)
                        Else
                            sw.WriteLine(Mid(ProductInfo, 3))
                        End If
                    ElseIf (InStr(1, ProductInfo, "<MethodOfAcct>", vbTextCompare)) And TempType = "OI" Then

                        rsJV = New Recordset
                        ' The first OI_5 row gives the accounting method and the second gives the
                        ' change flag. Sorting by slno keeps that order.
                        rsJV.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_5' and slno < 3 order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        If rsJV.RecordCount > 0 Then
                            rsJV.MoveFirst()

                            If Not IsDBNull(rsJV.Fields("Figure").Value) Then
                                ' Only the exact text "Cash System" maps to CASH. Any other text
                                ' or a null value maps to MERC.
                                If rsJV.Fields("Figure").Value = "Cash System" Then
                                    sw.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                                Else
                                    sw.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                            Else
                                sw.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            End If

                            rsJV.MoveNext()

                            ' Only "Yes" gives Y. A missing second row or a null value gives N.
                            If Not rsJV.EOF AndAlso Not IsDBNull(rsJV.Fields("Figure").Value) Then
                                If rsJV.Fields("Figure").Value = "Yes" Then
                                    sw.WriteLine("           <ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                Else
                                    sw.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                sw.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If

                        Else
                            sw.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            sw.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                        End If

                        rsJV.Close()
                        rsJV = Nothing
                        ' This extra MoveNext, together with the one at the end of the loop, means
                        ' the row after MethodOfAcct is never turned into output. The head-break
                        ' test below reads the row that follows MethodOfAcct, not the MethodOfAcct
                        ' row itself.
                        rs_39.MoveNext()

                    ElseIf Mid(Trim(ProductInfo), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then

                        ' SrcCol is the length of "<OperatingRevenueAmt>" (21), so the value
                        ' starts at column 22.
                        SrcCol = 21
                        i = InStr(Trim(ProductInfo), "</OperatingRevenueAmt>", vbTextCompare)
                        If i > SrcCol Then
                            ' Rows whose value parses to zero write nothing at all, not even their
                            ' own tag.
                            If Val(Mid(Trim(ProductInfo), SrcCol + 1, i - SrcCol - 1)) <> 0 Then
                                sw.WriteLine(Indent & "<OtherOperatingRevenueDtls>")
                                ' A descr value of "__" is treated like an empty one and replaced
                                ' by the default name. SecurityElement.Escape turns XML special
                                ' characters into entities.
                                If Trim(.Fields("descr3").Value & "") <> "" And Trim(.Fields("descr3").Value & "") <> "__" Then
                                    sw.WriteLine(Indent & "<OperatingRevenueName>" & System.Security.SecurityElement.Escape(Trim(.Fields("descr3").Value & "")) & "</OperatingRevenueName>")
                                Else
                                    sw.WriteLine(Indent & "<OperatingRevenueName>Others</OperatingRevenueName>")
                                End If
                                sw.WriteLine(Indent & ProductInfo)
                                sw.WriteLine(Indent & "</OtherOperatingRevenueDtls>")
                            End If
                        End If

                    ElseIf Mid(Trim(ProductInfo), 1, Len("<Amount1>")) = "<Amount1>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then

                        ' Worked example: Trim gives "<Amount1>1500</Amount1>", so i = 14 and
                        ' Mid(…, 10, 4) = "1500". That is not zero, so the detail block is
                        ' written.
                        SrcCol = 9
                        i = InStr(Trim(ProductInfo), "</Amount1>", vbTextCompare)
                        If i > SrcCol Then
                            If Val(Mid(Trim(ProductInfo), SrcCol + 1, i - SrcCol - 1)) <> 0 Then
                                sw.WriteLine(Indent & "<OtherIncDtls>")
                                If Trim(.Fields("descr3").Value & "") <> "" And Trim(.Fields("descr3").Value & "") <> "__" Then
                                    sw.WriteLine(Indent & "<NatureOfIncome>" & System.Security.SecurityElement.Escape(Trim(.Fields("descr3").Value & "")) & "</NatureOfIncome>")
                                Else
                                    sw.WriteLine(Indent & "<NatureOfIncome>Others</NatureOfIncome>")
                                End If
                                ' Replace renames both the opening and closing tags to Amount.
                                sw.WriteLine(Indent & Replace(ProductInfo, "Amount1", "Amount"))
                                sw.WriteLine(Indent & "</OtherIncDtls>")
                            End If
                        End If

                    ElseIf Mid(Trim(ProductInfo), 1, Len("<Amount2>")) = "<Amount2>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then

                        SrcCol = 9
                        i = InStr(Trim(ProductInfo), "</Amount2>", vbTextCompare)
                        If i > SrcCol Then
                            If Val(Mid(Trim(ProductInfo), SrcCol + 1, i - SrcCol - 1)) <> 0 Then
                                sw.WriteLine(Indent & "<OtherExpensesDtls>")
                                ' Expense details take their name from descr2, while the income
                                ' and revenue details above take theirs from descr3.
                                If Trim(.Fields("descr2").Value & "") <> "" And Trim(.Fields("descr2").Value & "") <> "__" Then
                                    sw.WriteLine(Indent & "<ExpenseNature>" & System.Security.SecurityElement.Escape(Trim(.Fields("descr2").Value & "")) & "</ExpenseNature>")
                                Else
                                    sw.WriteLine(Indent & "<ExpenseNature>Other Expenses</ExpenseNature>")
                                End If
                                sw.WriteLine(Indent & Replace(ProductInfo, "Amount2", "Amount"))
                                sw.WriteLine(Indent & "</OtherExpensesDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(ProductInfo), 1, Len("<Amount3>")) = "<Amount3>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then

                        SrcCol = 9
                        i = InStr(Trim(ProductInfo), "</Amount3>", vbTextCompare)
                        If i > SrcCol Then
                            If Val(Mid(Trim(ProductInfo), SrcCol + 1, i - SrcCol - 1)) <> 0 Then
                                sw.WriteLine(Indent & "<BadDebtAmtDtls>")
                                If Trim(.Fields("descr2").Value & "") <> "" And Trim(.Fields("descr2").Value & "") <> "__" Then
                                    ' The PAN value is written trimmed but not escaped. Without a
                                    ' value the literal PANNOTAVBL is used.
                                    sw.WriteLine(Indent & "<PAN>" & Trim(.Fields("descr2").Value & "") & "</PAN>")
                                Else
                                    sw.WriteLine(Indent & "<PAN>PANNOTAVBL</PAN>")
                                End If
                                sw.WriteLine(Indent & Replace(ProductInfo, "Amount3", "Amount"))
                                sw.WriteLine(Indent & "</BadDebtAmtDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(ProductInfo), 1, Len("<Reserve1>")) = "<Reserve1>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        ' SrcCol is 10, the length of "<Reserve1>".
                        SrcCol = 10
                        i = InStr(Trim(ProductInfo), "</Reserve1>", vbTextCompare)
                        If i > SrcCol Then
                            If Val(Mid(Trim(ProductInfo), SrcCol + 1, i - SrcCol - 1)) <> 0 Then
                                sw.WriteLine(Indent & "<OtherResrvDtls>")
                                If Trim(.Fields("descr4").Value & "") <> "" And Trim(.Fields("descr4").Value & "") <> "__" Then
                                    sw.WriteLine(Indent & "<Nature>" & System.Security.SecurityElement.Escape(Trim(.Fields("descr4").Value & "")) & "</Nature>")
                                Else
                                    sw.WriteLine(Indent & "<Nature>Other Reserve</Nature>")
                                End If
                                sw.WriteLine(Indent & Replace(ProductInfo, "Reserve1", "Amount"))
                                sw.WriteLine(Indent & "</OtherResrvDtls>")
                            End If
                        End If
                    ElseIf (Trim(ProductInfo) <> "<OtherExpensesDtls>") And (Trim(ProductInfo) <> "<OtherOperatingRevenueDtls>") And (Trim(ProductInfo) <> "<OtherIncDtls>") Then
                        sw.WriteLine(Indent & ProductInfo)
                    End If

                    If InStr(1, ProductInfo, "<AmtDisallUs43BPyNowAll>", vbTextCompare) And TempType = "OI" Then
                        ' The OI wrappers open after the row's own line is written and indent
                        ' later rows by two spaces. They are closed only at a level-13 head break.
                        sw.WriteLine(Space(sp7) & "  <AmtUs43B>")
                        flagitemovalrises43B = True
                        Indent = "  "
                    End If

                    If InStr(1, ProductInfo, "<AmtDisall43B>", vbTextCompare) And TempType = "OI" Then
                        sw.WriteLine(Space(sp7) & "  <AmtUs43B>")
                        flagitemovalrises43B = True
                        Indent = "  "
                    End If

                    If InStr(1, ProductInfo, "<AmtExciseCustomsVATOutstanding>", vbTextCompare) And TempType = "OI" Then
                        sw.WriteLine(Space(sp7) & "  <ExciseCustomsVAT>")
                        flagitemDnCSrises43B = True
                        Indent = "  "
                    End If

                    ' The PL ExciseCustomsVAT wrapper closes only if RatesTaxesPays opened it
                    ' earlier.
                    If InStr(1, ProductInfo, "<TotExciseCustomsVAT>", vbTextCompare) And TempType = "PL" And flagitemOVCPLrises43B Then
                        sw.WriteLine("             </ExciseCustomsVAT>")
                        flagitemOVCPLrises43B = False
                        Indent = ""
                    End If

                    ' In the balance layout, total rows close one section and open the next, so
                    ' rows must arrive in pslno order for the tags to nest.
                    If InStr(1, ProductInfo, "<TotFundSrc>", vbTextCompare) And TempType = "BAL" Then
                        sw.WriteLine("       </FundSrc>")
                        sw.WriteLine("       <FundApply>")
                    End If
                    If InStr(1, ProductInfo, "<TotFundApply>", vbTextCompare) And TempType = "BAL" Then
                        sw.WriteLine("       </FundApply>")
                        sw.WriteLine("       <NoBooksOfAccBS>")
                        ' This row skip works the same way as the one after MethodOfAcct: the next
                        ' row produces no output.
                        rs_39.MoveNext()
                    End If
                    If InStr(1, ProductInfo, "<TotMiscAdjust>", vbTextCompare) And TempType = "BAL" And Val(Mid(GlYear, 1, 4)) < 2013 Then
                        sw.WriteLine("           </MiscAdjust>")
                    End If
                    ' TotCreditsToPL starts the debit side, PBT moves into TaxProvAppr,
                    ' PartnerAccBalTrf closes both wrappers and opens NoBooksOfAccPL, and
                    ' NetProfit closes NoBooksOfAccPL.
                    If InStr(1, ProductInfo, "<TotCreditsToPL>", vbTextCompare) And TempType = "PL" Then
                        sw.WriteLine("       </CreditsToPL>")
                        sw.WriteLine("       <DebitsToPL>")
                        sw.WriteLine("       <DebitPlAcnt>")
                    End If
                    If InStr(1, ProductInfo, "<Purchases>", vbTextCompare) And TempType = "PL" Then
                        sw.WriteLine("           <DutyTaxPay>")
                        flagitemDnCSrises36 = True
                        Indent = "  "
                    End If
                    If InStr(1, ProductInfo, "<RatesTaxesPays>", vbTextCompare) And TempType = "PL" Then
                        sw.WriteLine("             <ExciseCustomsVAT>")
                        flagitemOVCPLrises43B = True
                        Indent = "  "
                    End If

                    If InStr(1, ProductInfo, "<PBT>", vbTextCompare) And TempType = "PL" Then
                        sw.WriteLine("       </DebitPlAcnt>")
                        sw.WriteLine("       <TaxProvAppr>")
                    End If
                    If InStr(1, ProductInfo, "<PartnerAccBalTrf>", vbTextCompare) And TempType = "PL" Then
                        sw.WriteLine("       </TaxProvAppr>")
                        sw.WriteLine("       </DebitsToPL>")
                        sw.WriteLine("       <NoBooksOfAccPL>")
                        ' This skip can reach EOF, and that is why the head-break test and the
                        ' final MoveNext check EOF first.
                        rs_39.MoveNext()
                    End If
                    If InStr(1, ProductInfo, "<NetProfit>", vbTextCompare) And TempType = "PL" Then
                        sw.WriteLine("       </NoBooksOfAccPL>")
                    End If

                    ' The EOF guard avoids reading fields past the last row.
                    If Not .EOF AndAlso .Fields("headbreak").Value & "" = True Then

                        '13 is the xml tag level
                        If sp7 = 13 Then
                            ' Open wrappers are checked in a fixed order, and only the first one
                            ' found is closed. The 43B and VAT branches also write the level-11
                            ' closing tag stored in sp1.
                            If flagitemovalrises40 Then
                                flagitemovalrises40 = False
                                sw.WriteLine("           </AmtDisallUs40>")
                            ElseIf flagitemovalrises43B Then
                                flagitemovalrises43B = False
                                sw.WriteLine(Space(sp7) & "  </AmtUs43B>")
                                sw.WriteLine(sp1)
                                Indent = ""
                            ElseIf flagitemDnCSrises43B Then
                                flagitemDnCSrises43B = False
                                sw.WriteLine(Space(sp7) & "  </ExciseCustomsVAT>")
                                sw.WriteLine(sp1)
                                Indent = ""
                            ElseIf flagitemDnCSrises36 Or flagitemOVCPLrises43B Then
                                ' While DutyTaxPay or the PL ExciseCustomsVAT wrapper is open, the
                                ' group closer is shifted two spaces to match, and those flags
                                ' stay set.
                                sw.WriteLine("  " & sp1)

                            ElseIf (Val(Mid(GlYear, 1, 4)) >= 2013) And Mid(Trim(ProductInfo), 1, Len("<BadDebt>")) = "<BadDebt>" Then
                                sw.WriteLine("             </BadDebtDtls>")
                            Else
                                sw.WriteLine(sp1)
                            End If
                        ElseIf sp7 = 15 Then
                            ' These detail wrappers are written inline by the amount branches, so
                            ' their stored closers are skipped here.
                            If (Trim(sp2) <> "</OtherIncDtls>" And Trim(sp2) <> "</OtherOperatingRevenueDtls>") Then
                                sw.WriteLine(sp2)
                                ' From 2013 on, closing NoOfEmployeesEmployed also closes
                                ' AmtDisallUs36.
                                If Trim(sp2) = "</NoOfEmployeesEmployed>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                    sw.WriteLine("           </AmtDisallUs36>")
                                End If
                            End If
                        ElseIf sp7 = 17 Then
                            ' At level 17, the sundry-creditor and loan-advance groups close with
                            ' fixed tags. Everything else uses the stored sp3.
                            If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(ProductInfo), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                                sw.WriteLine("                 </SundryCreditorDtls>")
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(ProductInfo), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                                sw.WriteLine(sp3)
                                sw.WriteLine("             </LoanAdv>")
                            Else
                                sw.WriteLine(sp3)

                            End If
                        Else

                            ' For rows with no descr column filled or with descr1 filled, only the
                            ' stock detail wrappers are closed, with no indent. Any other head
                            ' break here writes nothing.
                            If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(ProductInfo), 1, Len("<ClosingStock>")) = "<ClosingStock>" Then
                                sw.WriteLine("</ClosingStockDtls>")
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(ProductInfo), 1, Len("<OpeningStock>")) = "<OpeningStock>" Then
                                sw.WriteLine("</OpeningStockDtls>")
                            End If

                        End If

                    End If
                    ' This single advance per pass is skipped only when an earlier skip has
                    ' already reached EOF.
                    If Not .EOF Then rs_39.MoveNext()
                Loop
            End If
            .Close()
        End With
        Finally
            ' The Finally block closes only recordsets that are still open, so normal closing
            ' above and cleanup after an error do not collide.
            If rsJV IsNot Nothing AndAlso rsJV.State = ObjectStateEnum.adStateOpen Then rsJV.Close()
            If rs_39.State = ObjectStateEnum.adStateOpen Then rs_39.Close()
            ' Closing the StreamWriter flushes buffered lines and also closes the FileStream
            ' beneath it.
            sw.Close()
        End Try
    End Sub

#End Region
End Class
