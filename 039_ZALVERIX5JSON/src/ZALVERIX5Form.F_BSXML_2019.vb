' Writes one section of balance-sheet, profit-and-loss or other-information XML, chosen by
' TempType, by appending lines to the file at ClientPath plus "_Dup". Rows whose code matches
' Glcode are read from ret_taxauditnew in pslno order. Each row's xmlhead becomes an element
' indented by the depth of its first non-empty descr column, and holds the figure when the row is
' a value row. Closing tags for group headers are kept per depth and written when a later row
' carries headbreak, while certain tag names in the output trigger extra wrapper tags, so the
' nesting that comes out depends on the order of rows in the table. The year from the first four
' characters of GlYear switches several tag layouts at 2013, 2017 and 2019.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form
#Region "Form Code"
#End Region
#Region "Implementing InterFace(s)"
#End Region


    ''' <summary>
    ''' Only "BAL", "PL" and "OI" open a query (d_type BS_5, PL_5 or OI_5). For OI, only rows with a
    ''' non-empty xmlhead are fetched.
    ''' </summary>
    Public Sub F_BSXML_2019(ByVal TempType As String)
        ' The section flags follow the last ManufacturingAccount, TradingAccount or
        ' GrossProfitFrmBusProf row seen. Of them, only Trad_Head changes the output, where it
        ' turns OtherIncDtlsAmt rows into direct-expense entries.
        Dim Manfct_Head As Boolean = False, Trad_Head As Boolean = False, PL_Head As Boolean = False, FrstOI_Head As Boolean = False
        Dim OIStartPoint As Integer = 0, OIEndPoint As Integer = 0
        ' Append mode keeps whatever earlier calls wrote to the file. The writer is closed in the
        ' Finally block, and closing a StreamWriter also closes this stream, so the file is
        ' released even when a row throws.
        Dim fs As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs)
        Try

        ' strXMLLine1 to strXMLLine4 hold the pending closing tag of the latest group header at
        ' each descr depth (indent 11, 13, 15, 17), and a headbreak on a row one level deeper
        ' writes it. Spacess adds two spaces of indent while an AmtUs43B or ExciseCustomsVAT
        ' wrapper is open.
        Dim strXMLLine1 As String = "", strXMLLine2 As String = "", strXMLLine3 As String = "", strXMLLine4 As String = "", Spacess As String = ""
        ' PDedUS43BA and PDedUS36 record which wrapper is open, so the next depth-13 headbreak
        ' closes it before the depth-11 group. PTempDisInOI is set by the row with slno 241 and
        ' cleared when TotExciseCustomsVAT closes that ExciseCustomsVAT.
        Dim vDisInOI As Boolean = False, PTempDisInOI As Boolean = False, PDedUS36 As Boolean = False, PDedUS43BA As Boolean = False

        Dim VAtOthLoaded As Boolean = False
        ' strFig is both the indent width of the current row and the depth code tested at the
        ' headbreak step: 11, 13, 15 or 17 by the first filled descr column, or 0 when all four
        ' are empty.
        Dim strHead1 As String = "", strFig As Double
        Dim rs As New ADODB.Recordset, rs1 As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient : rs1.CursorLocation = CursorLocationEnum.adUseClient

        With rs
            If TempType = "BAL" Then
                .Open("select * from ret_taxauditnew where (d_type = 'BS_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "PL" Then
                .Open("select * from ret_taxauditnew where (d_type = 'PL_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "OI" Then
                .Open("select * from ret_taxauditnew where (d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            End If
            ' With a client-side static cursor RecordCount is the real row count, so an empty
            ' result writes nothing and just closes the recordset.
            If .RecordCount > 0 Then
                .MoveFirst()
                Do While Not .EOF
                    ' Rows without an xmlhead produce no output and change no state.
                    If Trim(rs!xmlhead & "") = "" Then
                    Else
                        If Trim(rs!xmlhead & "") = "ManufacturingAccount" Then
                            Manfct_Head = True : Trad_Head = False : PL_Head = False
                        ElseIf Trim(rs!xmlhead & "") = "TradingAccount" Then
                            Manfct_Head = False : Trad_Head = True : PL_Head = False
                        ElseIf Trim(rs!xmlhead & "") = "GrossProfitFrmBusProf" Then
                            Manfct_Head = False : Trad_Head = False : PL_Head = True
                        End If
                        ' These slno values write bare DutyTaxPay and ExciseCustomsVAT tags,
                        ' independent of the row's own element.
                        Select Case Val(rs!slno & "")
                            Case 190 : sw.WriteLine("<DutyTaxPay>")
                            Case 8028 : sw.WriteLine("</DutyTaxPay>")
                            Case 241 : sw.WriteLine("<ExciseCustomsVAT>") : PTempDisInOI = True
                        End Select
                        ' Reset per row, so a row with no descr text is written with no indent and
                        ' closes nothing at headbreak.
                        strHead1 = "" : strFig = 0
                        If rs!descr1 & "" <> "" Then
                            strFig = 11
                        ElseIf rs!descr2 & "" <> "" Then
                            strFig = 13
                        ElseIf rs!descr3 & "" <> "" Then
                            strFig = 15
                        ElseIf rs!descr4 & "" <> "" Then
                            strFig = 17
                        End If
                        ' Example: xmlhead TotFundSrc with only descr2 filled gives thirteen
                        ' spaces followed by <TotFundSrc>.
                        strHead1 = Space(strFig) & "<" & Trim(rs!xmlhead & "") & ">"
                        ' OthersWherePANNotAvlble is never written as an element. A zero figure
                        ' drops it. Otherwise the stored lines of efile type BD1 for the same code
                        ' are copied verbatim in numeric txt1 order. In both cases strHead1 is
                        ' cleared, so the later steps add no element for it.
                        If Trim(strHead1) = "<OthersWherePANNotAvlble>" Then
                            If Val(rs!figure & "") = 0 Then
                                strHead1 = ""
                            Else
                                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BD1' order  by val(txt1)", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                                If rs1.RecordCount > 0 Then
                                    rs1.MoveFirst()
                                    Do While Not rs1.EOF
                                        sw.WriteLine(rs1!txtmem)
                                        rs1.MoveNext()
                                    Loop
                                End If
                                rs1.Close() : strHead1 = ""
                            End If
                        End If
                        ' A row is a value row when its fig flag reads false, or when its xmlhead
                        ' is one of these totals, one of the prefixes BusinessReceipts,
                        ' MiscOthIncome or TOT, or a profit line. Its figure then goes inside the
                        ' element, which is closed on the same line. Any other row is a group
                        ' header: its opening tag is written now and its closing tag waits for a
                        ' headbreak.
                        If rs!fig & "" = False Or UCase(Trim(rs!xmlhead & "")) = UCase("OperatingRevenueTotal") Or UCase(Trim(rs!xmlhead & "")) = UCase("GrossProfitTrnsfFrmTrdAcc") Or UCase(Trim(rs!xmlhead & "")) = UCase("GrossProfitFrmBusProf") _
                            Or UCase(Trim(rs!xmlhead & "")) = UCase("GoodsCostPrdcdFrmMA") Or UCase(Trim(rs!xmlhead & "")) = UCase("TardingAccTotCred") Or UCase(Trim(rs!xmlhead & "")) = UCase("SalesGrossReceiptsTotal") Or UCase(Trim(rs!xmlhead & "")) = UCase("CostOfGoodsPrdcd") _
                            Or UCase(Trim(rs!xmlhead & "")) = UCase("ClsngStckTotal") Or UCase(Trim(rs!xmlhead & "")) = UCase("DirectExpenses") Or UCase(Trim(rs!xmlhead & "")) = UCase("OpngInvntryTotal") Or UCase(Trim(rs!xmlhead & "")) = UCase("InterestExpdr") _
                            Or UCase(Trim(rs!xmlhead & "")) = UCase("BadDebt") Or UCase(Trim(rs!xmlhead & "")) = UCase("OtherExpenses") Or UCase(Microsoft.VisualBasic.Left(Trim(rs!xmlhead & ""), 16)) = UCase("BusinessReceipts") Or UCase(Microsoft.VisualBasic.Left(Trim(rs!xmlhead & ""), 13)) = UCase("MiscOthIncome") _
                            Or UCase(Microsoft.VisualBasic.Left(Trim(rs!xmlhead & ""), 3)) = "TOT" Or UCase(Trim(rs!xmlhead & "")) = "NETBLOCK" Or UCase(Trim(rs!xmlhead & "")) = "PBT" Or UCase(Trim(rs!xmlhead & "")) = "PBIDTA" Or UCase(Trim(rs!xmlhead & "")) = "PROFITAFTERTAX" Or UCase(Trim(rs!xmlhead & "")) = "AMTAVLAPPR" _
                            Or UCase(Trim(rs!xmlhead & "")) = UCase("ProprietorAccBalTrf") Or UCase(Trim(rs!xmlhead & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim(rs!xmlhead & "")) = UCase("NetProfit") Then
                            ' AnyCompPaidToNonRes keeps the stored figure text as it is. Other
                            ' values pass through Val, so "1,200" becomes 1 and a blank figure
                            ' becomes 0.
                            If Trim(strHead1) = "<AnyCompPaidToNonRes>" Then
                                strHead1 = strHead1 & rs!figure & "" & "</" & Trim(rs!xmlhead & "") & ">"
                            Else
                                If strHead1 <> "" Then
                                    strHead1 = strHead1 & Val(rs!figure & "") & "</" & Trim(rs!xmlhead & "") & ">"
                                End If
                            End If
                        Else
                            ' Only the closer for this header's depth is stored, with an indent
                            ' equal to strFig so the pair lines up. A later header at the same
                            ' depth overwrites it.
                            If Trim(rs!descr1 & "") <> "" And Trim(rs!xmlhead & "") <> "" Then
                                strXMLLine1 = "           </" & Trim(rs!xmlhead & "") & ">"
                            ElseIf Trim(rs!descr2 & "") <> "" Then
                                strXMLLine2 = "             </" & Trim(rs!xmlhead & "") & ">"
                            ElseIf Trim(rs!descr3 & "") <> "" Then
                                strXMLLine3 = "               </" & Trim(rs!xmlhead & "") & ">"
                            ElseIf Trim(rs!descr4 & "") <> "" Then
                                strXMLLine4 = "                 </" & Trim(rs!xmlhead & "") & ">"
                            End If
                        End If
                        ' Before 2013 the balance sheet wraps MiscExpndr and the rows after it in
                        ' MiscAdjust, which the TotMiscAdjust step below closes. GlYear "2012-13"
                        ' gives 2012 here.
                        If Val(VB.Mid(GlYear, 1, 4)) < 2013 Then
                            If InStr(1, strHead1, "<MiscExpndr>", vbTextCompare) > 0 And TempType = "BAL" Then
                                sw.WriteLine("           <MiscAdjust>")
                            End If
                        End If

                        ' While vDisInOI is set, lines are written with their first two indent
                        ' characters removed, except AmtDisallUs40PyNowAll in OI, which keeps its
                        ' full indent.
                        If vDisInOI = True Then
                            If InStr(1, strHead1, "<AmtDisallUs40PyNowAll>", vbTextCompare) > 0 And TempType = "OI" Then
                                sw.WriteLine(strHead1)
                            Else
                                sw.WriteLine(Mid(strHead1, 3))
                            End If
                        Else
                            ' In OI, MethodOfAcct is built from the first two OI_5 rows with slno
                            ' below 3 rather than from this row's figure. "Cash System" gives
                            ' CASH, and anything else or null gives MERC. Then "Yes" gives Y, and
                            ' anything else gives N. With no such rows, both defaults are written.
                            If InStr(1, strHead1, "<MethodOfAcct>", vbTextCompare) > 0 And TempType = "OI" Then
                                Dim rs3 As New ADODB.Recordset
                                rs3.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_5' and slno < 3 order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                                If rs3.RecordCount > 0 Then
                                    rs3.MoveFirst()
                                    If Not IsDBNull(rs3!Figure) Then
                                        If rs3!Figure = "Cash System" Then
                                            sw.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                                        Else
                                            sw.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                        End If
                                    Else
                                        sw.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                    End If
                                    ' The second row, when present, holds the change-of-method
                                    ' answer; a missing row counts as N.
                                    rs3.MoveNext()
                                    If Not rs3.EOF AndAlso Not IsDBNull(rs3!Figure) Then
                                        If rs3!Figure = "Yes" Then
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
                                rs3.Close() : rs3 = Nothing
                                ' This MoveNext, together with the loop's own, skips the row after
                                ' MethodOfAcct, so that row is never written.
                                rs.MoveNext()
                            ElseIf Mid(Trim(strHead1), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>" And Val(VB.Mid(GlYear, 1, 4)) >= 2013 Then
                                ' 21 is the length of <OperatingRevenueAmt>, so the value is the
                                ' text between it and the closing tag. For
                                ' <OperatingRevenueAmt>500</OperatingRevenueAmt> the closing tag
                                ' starts at 25 and Mid takes 3 characters, "500". A header without
                                ' a value has no closing tag, so OIEndPoint is 0 and the block is
                                ' skipped.
                                OIStartPoint = 21
                                OIEndPoint = InStr(Trim(strHead1), "</OperatingRevenueAmt>", vbTextCompare)
                                If OIEndPoint > OIStartPoint Then
                                    If Val(Mid(Trim(strHead1), OIStartPoint + 1, OIEndPoint - OIStartPoint - 1)) <> 0 Then
                                        sw.WriteLine(Spacess & "<OtherOperatingRevenueDtls>")
                                        If Trim(rs!descr3 & "") <> "" And Trim(rs!descr3 & "") <> "__" Then
                                            sw.WriteLine(Spacess & "<OperatingRevenueName>" & System.Security.SecurityElement.Escape(Trim(rs!descr3 & "")) & "</OperatingRevenueName>")
                                        Else
                                            sw.WriteLine(Spacess & "<OperatingRevenueName>Others</OperatingRevenueName>")
                                        End If
                                        sw.WriteLine(Spacess & strHead1)
                                        sw.WriteLine(Spacess & "</OtherOperatingRevenueDtls>")
                                    End If
                                End If
                            ElseIf Mid(Trim(strHead1), 1, Len("<OtherIncDtlsAmt>")) = "<OtherIncDtlsAmt>" Then
                                ' 17 is the length of <OtherIncDtlsAmt>, and the value is taken
                                ' out the same way as for OperatingRevenueAmt.
                                OIStartPoint = 17
                                ' Inside the trading section the amount is reported as an
                                ' OtherDirectExpenses entry, and elsewhere as an OtherIncDtls
                                ' entry, both with the tag renamed to Amount.
                                If Trad_Head = True Then
                                    OIEndPoint = InStr(Trim(strHead1), "</OtherIncDtlsAmt>", vbTextCompare)
                                    If OIEndPoint > OIStartPoint Then
                                        If Val(Mid(Trim(strHead1), OIStartPoint + 1, OIEndPoint - OIStartPoint - 1)) <> 0 Then
                                            sw.WriteLine(Spacess & "<OtherDirectExpenses>")
                                            sw.WriteLine(Spacess & "<NatureOfDirectExpense>Others</NatureOfDirectExpense>")
                                            sw.WriteLine(Spacess & Replace(strHead1, "OtherIncDtlsAmt", "Amount"))
                                            sw.WriteLine(Spacess & "</OtherDirectExpenses>")
                                            ' TotDirectExps2020 keeps the last non-zero amount
                                            ' written here. Stripping the tag name, angle brackets
                                            ' and slashes from
                                            ' <OtherIncDtlsAmt>75</OtherIncDtlsAmt> leaves 75.
                                            TotDirectExps2020 = Val(Trim(Replace(Replace(Replace(Replace(strHead1, "OtherIncDtlsAmt", ""), "<", ""), ">", ""), "/", "")))
                                        End If
                                    Else
                                        ' Without a value the header is cleared, so none of the
                                        ' tag-triggered steps below match it.
                                        strHead1 = ""
                                    End If
                                Else
                                    OIEndPoint = InStr(Trim(strHead1), "</OtherIncDtlsAmt>", vbTextCompare)
                                    If OIEndPoint > OIStartPoint Then
                                        If Val(Mid(Trim(strHead1), OIStartPoint + 1, OIEndPoint - OIStartPoint - 1)) <> 0 Then
                                            sw.WriteLine(Spacess & "<OtherIncDtls>")
                                            sw.WriteLine(Spacess & "<NatureOfIncome>Others</NatureOfIncome>")
                                            sw.WriteLine(Spacess & Replace(strHead1, "OtherIncDtlsAmt", "Amount"))
                                            sw.WriteLine(Spacess & "</OtherIncDtls>")
                                        End If
                                    Else
                                        strHead1 = ""
                                    End If
                                End If
                            ElseIf Mid(Trim(strHead1), 1, Len("<Amount1>")) = "<Amount1>" And Val(VB.Mid(GlYear, 1, 4)) >= 2013 Then
                                OIStartPoint = 9
                                OIEndPoint = InStr(Trim(strHead1), "</Amount1>", vbTextCompare)
                                If OIEndPoint > OIStartPoint Then
                                    If Val(Mid(Trim(strHead1), OIStartPoint + 1, OIEndPoint - OIStartPoint - 1)) <> 0 Then
                                        sw.WriteLine(Spacess & "<OtherIncDtls>")
                                        If Trim(rs!descr3 & "") <> "" And Trim(rs!descr3 & "") <> "__" Then
                                            sw.WriteLine(Spacess & "<NatureOfIncome>" & System.Security.SecurityElement.Escape(Trim(rs!descr3 & "")) & "</NatureOfIncome>")
                                        Else
                                            sw.WriteLine(Spacess & "<NatureOfIncome>Others</NatureOfIncome>")
                                        End If
                                        sw.WriteLine(Spacess & Replace(strHead1, "Amount1", "Amount"))
                                        sw.WriteLine(Spacess & "</OtherIncDtls>")
                                    End If
                                End If
                            ElseIf Mid(Trim(strHead1), 1, Len("<Amount2>")) = "<Amount2>" And Val(VB.Mid(GlYear, 1, 4)) >= 2013 Then
                                OIStartPoint = 9
                                OIEndPoint = InStr(Trim(strHead1), "</Amount2>", vbTextCompare)
                                If OIEndPoint > OIStartPoint Then
                                    If Val(Mid(Trim(strHead1), OIStartPoint + 1, OIEndPoint - OIStartPoint - 1)) <> 0 Then
                                        sw.WriteLine(Spacess & "<OtherExpensesDtls>")
                                        If Trim(rs!descr2 & "") <> "" And Trim(rs!descr2 & "") <> "__" Then
                                            sw.WriteLine(Spacess & "<ExpenseNature>" & System.Security.SecurityElement.Escape(Trim(rs!descr2 & "")) & "</ExpenseNature>")
                                        Else
                                            sw.WriteLine(Spacess & "<ExpenseNature>Other Expenses</ExpenseNature>")
                                        End If
                                        sw.WriteLine(Spacess & Replace(strHead1, "Amount2", "Amount"))
                                        sw.WriteLine(Spacess & "</OtherExpensesDtls>")
                                    End If
                                End If
                            ElseIf Mid(Trim(strHead1), 1, Len("<Amount3>")) = "<Amount3>" And Val(VB.Mid(GlYear, 1, 4)) >= 2013 Then
                                OIStartPoint = 9
                                OIEndPoint = InStr(Trim(strHead1), "</Amount3>", vbTextCompare)
                                If OIEndPoint > OIStartPoint Then
                                    If Val(Mid(Trim(strHead1), OIStartPoint + 1, OIEndPoint - OIStartPoint - 1)) <> 0 Then
                                        sw.WriteLine(Spacess & "<BadDebtAmtDtls>")
                                        If Trim(rs!descr2 & "") <> "" And Trim(rs!descr2 & "") <> "__" Then
                                            ' The PAN text is escaped for XML like the other
                                            ' names, and PANNOTAVBL is written when none is
                                            ' stored.
                                            sw.WriteLine(Spacess & "<PAN>" & System.Security.SecurityElement.Escape(Trim(rs!descr2 & "")) & "</PAN>")
                                        Else
                                            sw.WriteLine(Spacess & "<PAN>PANNOTAVBL</PAN>")
                                        End If
                                        sw.WriteLine(Spacess & Replace(strHead1, "Amount3", "Amount"))
                                        sw.WriteLine(Spacess & "</BadDebtAmtDtls>")
                                    End If
                                End If
                            Else
                                ' The three detail-wrapper headers are not written here, because
                                ' each amount above writes its own wrapper. A cleared strHead1
                                ' still writes a line that holds only Spacess.
                                If Trim(strHead1) <> "<OtherExpensesDtls>" And Trim(strHead1) <> "<OtherOperatingRevenueDtls>" And Trim(strHead1) <> "<OtherIncDtls>" Then sw.WriteLine(Spacess & strHead1)
                            End If
                        End If

                        ' Both 43B disallowance headers open AmtUs43B two spaces deeper than the
                        ' header and indent the following lines by two more, until a depth-13
                        ' headbreak closes it.
                        If InStr(1, strHead1, "<AmtDisallUs43BPyNowAll>", vbTextCompare) > 0 And TempType = "OI" Then
                            sw.WriteLine(Space(strFig) & "  <AmtUs43B>")
                            PDedUS43BA = True : Spacess = "  "
                        End If
                        If InStr(1, strHead1, "<AmtDisall43B>", vbTextCompare) > 0 And TempType = "OI" Then
                            sw.WriteLine(Space(strFig) & "  <AmtUs43B>")
                            PDedUS43BA = True : Spacess = "  "
                        End If
                        ' The outstanding excise, customs and VAT header opens ExciseCustomsVAT
                        ' the same way, tracked by PDedUS36.
                        If InStr(1, strHead1, "<AmtExciseCustomsVATOutstanding>", vbTextCompare) > 0 And TempType = "OI" Then
                            sw.WriteLine(Space(strFig) & "  <ExciseCustomsVAT>") : PDedUS36 = True : Spacess = "  "
                        End If
                        If InStr(1, strHead1, "<TotExciseCustomsVAT>", vbTextCompare) > 0 And TempType = "PL" And VAtOthLoaded = True Then
                            sw.WriteLine("             </ExciseCustomsVAT>") : VAtOthLoaded = False : Spacess = ""
                        End If
                        ' Balance-sheet totals switch the wrapper: the FundSrc total closes the
                        ' sources and opens the applications, and the FundApply total opens
                        ' NoBooksOfAccBS.
                        If InStr(1, strHead1, "<TotFundSrc>", vbTextCompare) > 0 And TempType = "BAL" Then
                            sw.WriteLine("       </FundSrc>")
                            sw.WriteLine("       <FundApply>")
                        End If
                        If InStr(1, strHead1, "<TotFundApply>", vbTextCompare) > 0 And TempType = "BAL" Then
                            sw.WriteLine("       </FundApply>")
                            sw.WriteLine("       <NoBooksOfAccBS>")
                            ' The extra MoveNext skips the row after TotFundApply, so it is not
                            ' written.
                            rs.MoveNext()
                        End If
                        ' Closes the MiscAdjust that was opened before MiscExpndr in years before
                        ' 2013.
                        If InStr(1, strHead1, "<TotMiscAdjust>", vbTextCompare) > 0 And TempType = "BAL" And Val(VB.Mid(GlYear, 1, 4)) < 2013 Then
                            sw.WriteLine("           </MiscAdjust>")
                        End If
                        ' The profit-and-loss wrappers follow a chain keyed on tags.
                        ' TotCreditsToPL opens the debit side, PBT ends DebitPlAcnt and opens
                        ' TaxProvAppr, AmtAvlAppr to TrfToReserves forms Appropriations, and
                        ' PartnerAccBalTrf closes the chain and opens NoBooksOfAccPL.
                        If InStr(1, strHead1, "<TotCreditsToPL>", vbTextCompare) > 0 And TempType = "PL" Then
                            sw.WriteLine("       </CreditsToPL>")
                            sw.WriteLine("       <DebitsToPL>")
                            sw.WriteLine("       <DebitPlAcnt>")
                        End If
                        ' The closing </PBT> is matched, so the switch happens only once PBT has
                        ' been written with its value.
                        If InStr(1, strHead1, "</PBT>", vbTextCompare) > 0 And TempType = "PL" Then
                            sw.WriteLine("       </DebitPlAcnt>")
                            sw.WriteLine("       <TaxProvAppr>")
                        End If
                        If InStr(1, strHead1, "<AmtAvlAppr>", vbTextCompare) > 0 And TempType = "PL" Then
                            sw.WriteLine("       <Appropriations>")
                        End If
                        If InStr(1, strHead1, "<TrfToReserves>", vbTextCompare) > 0 And TempType = "PL" Then
                            sw.WriteLine("       </Appropriations>")
                        End If
                        If InStr(1, strHead1, "<PartnerAccBalTrf>", vbTextCompare) > 0 And TempType = "PL" Then
                            sw.WriteLine("       </TaxProvAppr>")
                            sw.WriteLine("       </DebitsToPL>")
                            sw.WriteLine("       <NoBooksOfAccPL>")
                            ' As with TotFundApply, the row after PartnerAccBalTrf is skipped.
                            rs.MoveNext()
                        End If
                        ' NoBooksOfAccPL ends at NetProfit before 2017 and at
                        ' TotBusinessProfession from 2017 on, so GlYear "2017-18" takes the second
                        ' path.
                        If InStr(1, strHead1, "<NetProfit>", vbTextCompare) > 0 And TempType = "PL" And Val(VB.Mid(GlYear, 1, 4)) < 2017 Then
                            sw.WriteLine("       </NoBooksOfAccPL>")
                        End If
                        If InStr(1, strHead1, "<TotBusinessProfession>", vbTextCompare) > 0 And TempType = "PL" And Val(VB.Mid(GlYear, 1, 4)) >= 2017 Then
                            sw.WriteLine("       </NoBooksOfAccPL>")
                        End If

                        ' A headbreak closes the group opened one depth shallower: depth 13 writes
                        ' the depth-11 closer, 15 writes the depth-13 one, and 17 writes the
                        ' depth-15 one, unless a wrapper has to be closed first. Rows at depth 11
                        ' or 0 close nothing here.
                        If rs!headbreak & "" = True Then
                            If strFig = 13 Then
                                If vDisInOI = True Then
                                    vDisInOI = False : sw.WriteLine("           </AmtDisallUs40>")
                                ElseIf PDedUS43BA = True Then
                                    ' Closing AmtUs43B before the stored closer keeps the wrapper
                                    ' inside the depth-11 group, and Spacess returns to no extra
                                    ' indent.
                                    PDedUS43BA = False : sw.WriteLine(Space(strFig) & "  </AmtUs43B>") : sw.WriteLine(strXMLLine1) : Spacess = ""
                                ElseIf PDedUS36 = True Then
                                    PDedUS36 = False : sw.WriteLine(Space(strFig) & "  </ExciseCustomsVAT>") : sw.WriteLine(strXMLLine1) : Spacess = ""
                                ElseIf VAtOthLoaded = True Or vDisInOI = True Then
                                    sw.WriteLine("  " & strXMLLine1)
                                Else
                                    ' From 2013 a BadDebt value row closes BadDebtDtls in place of
                                    ' the stored depth-11 closer.
                                    If Val(VB.Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(strHead1), 1, Len("<BadDebt>")) = "<BadDebt>" Then
                                        sw.WriteLine("             </BadDebtDtls>")
                                    Else
                                        ' When the row with slno 241 opened ExciseCustomsVAT, its
                                        ' total closes that tag before the group closer is
                                        ' written.
                                        If InStr(strHead1, "TotExciseCustomsVAT", vbTextCompare) > 0 And PTempDisInOI Then
                                            sw.WriteLine("</ExciseCustomsVAT>") : PTempDisInOI = False
                                        End If
                                        sw.WriteLine(strXMLLine1)
                                    End If
                                End If
                            ElseIf strFig = 15 Then
                                ' Closers of the detail wrappers are dropped, because each amount
                                ' block already closed its own wrapper.
                                If Trim(strXMLLine2) <> "</OtherIncDtls>" And Trim(strXMLLine2) <> "</OtherOperatingRevenueDtls>" Then
                                    sw.WriteLine(strXMLLine2)
                                    ' From 2013 the employee-count group is followed by the
                                    ' closing tag of AmtDisallUs36.
                                    If Trim(strXMLLine2) = "</NoOfEmployeesEmployed>" And Val(VB.Mid(GlYear, 1, 4)) >= 2013 Then
                                        sw.WriteLine("           </AmtDisallUs36>")
                                    End If
                                End If
                            ElseIf strFig = 17 Then
                                ' From 2013 the sundry-creditor total closes SundryCreditorDtls in
                                ' place of the stored closer. The NotForPurposeOFBusOrProf row
                                ' writes the stored closer and then also closes LoanAdv.
                                If Val(VB.Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(strHead1), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                                    sw.WriteLine("                 </SundryCreditorDtls>")
                                ElseIf Val(VB.Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(strHead1), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                                    sw.WriteLine(strXMLLine3)
                                    sw.WriteLine("             </LoanAdv>")
                                Else
                                    sw.WriteLine(strXMLLine3)
                                End If
                            End If
                        End If
                        ' From 2019 the rows after the CreditsToPL header, up to and including
                        ' TotRevenueFrmOperations, are skipped: the inner loop stops on that row
                        ' and the outer MoveNext passes it. A zero GrossProfitTrnsfFrmTrdAcc is
                        ' written in their place.
                        If TempType = "PL" And Val(VB.Mid(GlYear, 1, 4)) >= 2019 And Trim(strHead1) = "<CreditsToPL>" Then
                            Do While Not rs.EOF
                                If Trim(rs!xmlhead & "") = "TotRevenueFrmOperations" Then
                                    Exit Do
                                End If
                                rs.MoveNext()
                            Loop
                            sw.WriteLine("<GrossProfitTrnsfFrmTrdAcc>0</GrossProfitTrnsfFrmTrdAcc>")
                        End If
                        ' Closing tags for the manufacturing and trading blocks follow the row
                        ' that ends each block. These are substring matches, so a tag that
                        ' contains the name anywhere also triggers them.
                        If InStr(strHead1, "TotalDebtsManfctrngAcc", vbTextCompare) > 0 Then
                            sw.WriteLine("</OpeningInventory>")
                        ElseIf InStr(strHead1, "ClsngStckTotal", vbTextCompare) > 0 Then
                            sw.WriteLine("</ClosingStock>")
                        ElseIf InStr(strHead1, "CostOfGoodsPrdcd", vbTextCompare) > 0 Then
                            sw.WriteLine("</ManufacturingAccount>")
                        ElseIf InStr(strHead1, "GrossProfitFrmBusProf", vbTextCompare) > 0 Then
                            sw.WriteLine("</TradingAccount>")
                            sw.WriteLine("<PARTA_PL>")
                            sw.WriteLine("<CreditsToPL>")
                        End If
                    End If
                    .MoveNext()
                Loop
            End If
            ' The recordset is closed here on the normal path; the Finally block closes only the
            ' writer.
            .Close()
        End With
        Finally
        ' Closing the writer flushes its buffered lines to the appended file.
        sw.Close()
        End Try
    End Sub
End Class
