' Appends an XML fragment for one statement section to the file at ClientPath plus "_Dup": the
' balance sheet, profit and loss, or other information, chosen by TempType. The fragment is built
' from this client's ret_taxauditnew rows, read in pslno order. Each row becomes either a complete
' element carrying its figure or an open header tag; the header's closing tag is saved by
' indentation level and written later, when a row with headbreak set is reached. Fixed tag names
' in the row stream also open and close extra wrapper elements, rename tags, or skip following
' rows. The flags BusinessHead, UnScheduleHead, ScheduleHead, ScheduleNoHead and TEMPHEAD,
' together with the indentation prefix tempm, carry the open-wrapper state from the row that opens
' a wrapper to the row that closes it. The file is opened for appending, so successive calls add
' their sections one after another.
Imports System.IO

Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Whether tags balance in the output rests on the table's row order and its descr, fig and
    ''' headbreak columns; lines are written as they are built and never read back.
    ''' </summary>
    Public Sub ExportZalverix4Xml(ByVal TempType As String)
        ' FIG_SPACE holds the length of an opening tag and N_SPACE the position of its closing
        ' tag; together they cut out the figure between them.
        Dim FIG_SPACE As Integer = 0
        Dim N_SPACE As Integer = 0
        ' FileMode.Append creates the file if it is absent and starts writing at its end, so
        ' sections from earlier calls are kept.
        Dim FS1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim SW1 As New StreamWriter(FS1)
        ' These hold the closing tags saved from header rows, one per level: EmptyScheduleHead
        ' from descr1 (indent 11), EmptyUnScheduleHead from descr2 (13), EmptySubCatScheduleHead
        ' from descr3 (15) and TempNULL from descr4 (17). Each keeps only the most recent header
        ' of its level.
        Dim EmptyUnScheduleHead As String = ""
        Dim EmptyScheduleHead As String = ""
        Dim EmptySubCatScheduleHead As String = ""
        Dim TempNULL As String = ""
        ' tempm is the extra indentation prefixed to lines while a generated wrapper such as
        ' DutyTaxPay, ExciseCustomsVAT or AmtUs43B is open; it is "  " then and "" otherwise.
        Dim tempm As String = ""
        ' Each flag is set by the row that opens its wrapper and cleared by the row that closes
        ' it.
        Dim BusinessHead As Boolean = False
        Dim UnScheduleHead As Boolean = False
        Dim ScheduleHead As Boolean = False
        Dim ScheduleNoHead As Boolean = False
        Dim TEMPHEAD As Boolean = False
        Dim tempn As String = ""
        Dim SPACE_CNT As Double

        ' A client-side cursor opened as static makes RecordCount give the real row count before
        ' the loop starts.
        Dim rs_head As New ADODB.Recordset
        rs_head.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' rs and rs_head are the same recordset: rs is used to move and rs_head to read the
        ' current row, so any MoveNext also changes what rs_head returns.
        Dim rs As ADODB.Recordset = rs_head

        ' Moves pslno 228 of this client's PL_4 rows before 227, once.
        con.Execute("update ret_taxauditnew set pslno=226.5 where pslno = 228 and d_type = 'PL_4' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")

        ' Quotes in Glcode are doubled so the value stays inside the SQL string literal. Ordering
        ' by pslno fixes the order of the tags, and the nesting depends on that order.
        If TempType = "BAL" Then
            rs.Open("select * from ret_taxauditnew where (d_type = 'BS_4' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "PL" Then
            rs.Open("select * from ret_taxauditnew where (d_type = 'PL_4' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "OI" Then
            rs.Open("select * from ret_taxauditnew where (d_type = 'OI_4' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End If
        ' An empty row set writes nothing, but the file is still opened and closed.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            While rs.EOF = False
                tempn = ""
                ' Indentation follows the first non-empty descr column: descr1 gives 11 spaces,
                ' descr2 13, descr3 15 and descr4 17. A row with all four empty gets no
                ' indentation.
                SPACE_CNT = 0
                If (rs_head("descr1").Value & "") <> "" Then
                    SPACE_CNT = 11
                ElseIf (rs_head("descr2").Value & "") <> "" Then
                    SPACE_CNT = 13
                ElseIf (rs_head("descr3").Value & "") <> "" Then
                    SPACE_CNT = 15
                ElseIf (rs_head("descr4").Value & "") <> "" Then
                    SPACE_CNT = 17
                End If
                tempn = Space(SPACE_CNT) & "<" & Trim(rs_head("xmlhead").Value & "") & ">"

                ' The fig text is converted to Boolean for this test. A row becomes a complete
                ' element when fig is False or its xmlhead matches a listed name or prefix,
                ' compared without regard to case; the "TOT" prefix catches every total tag. Any
                ' other row stays an open header tag.
                If (rs_head("fig").Value & "" = False) Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("InterestExpdr") Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("BadDebt") _
                    Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("OpeningStock") Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("OtherExpenses") _
                    Or UCase(Strings.Left(Trim(rs_head("xmlhead").Value & ""), 22)) = UCase("OperatingRevenueTotAmt") _
                    Or UCase(Strings.Left(Trim(rs_head("xmlhead").Value & ""), 16)) = UCase("BusinessReceipts") Or UCase(Strings.Left(Trim(rs_head("xmlhead").Value & ""), 13)) = UCase("MiscOthIncome") _
                    Or UCase(Strings.Left(Trim(rs_head("xmlhead").Value & ""), 3)) = UCase("TOT") Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("NETBLOCK") _
                    Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("PBT") Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("PBIDTA") _
                    Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("PROFITAFTERTAX") Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("AMTAVLAPPR") Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") _
                    Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim(rs_head("xmlhead").Value & "")) = UCase("NetProfit") Then

                    ' AnyCompPaidToNonRes takes the figure text as stored rather than through Val,
                    ' so a non-numeric answer is kept.
                    If Trim(tempn) = "<AnyCompPaidToNonRes>" Then
                        tempn = tempn & rs_head("figure").Value & "" & "</" & Trim(rs_head("xmlhead").Value & "") & ">"
                    Else
                        ' Elsewhere Val keeps only the leading number of the figure, so an empty
                        ' or non-numeric figure writes 0.
                        If TempType = "OI" Then
                            ' In the OI section a zero ValRawMaterial or ValFinishedGoods figure
                            ' writes 2. ChngStockValMetFlg maps 0 to N and 1 to Y, and any other
                            ' value is written as its number.
                            If (Trim(tempn) = "<ValRawMaterial>" Or Trim(tempn) = "<ValFinishedGoods>") And Val(rs_head("figure").Value & "") = 0 Then
                                tempn = tempn & "2" & "</" & Trim(rs_head("xmlhead").Value & "") & ">"
                            ElseIf TempType = "OI" And Trim(tempn) = "<ChngStockValMetFlg>" And Val(rs_head("figure").Value & "") = 0 Then
                                tempn = tempn & "N" & "</" & Trim(rs_head("xmlhead").Value & "") & ">"
                            ElseIf TempType = "OI" And Trim(tempn) = "<ChngStockValMetFlg>" And Val(rs_head("figure").Value & "") = 1 Then
                                tempn = tempn & "Y" & "</" & Trim(rs_head("xmlhead").Value & "") & ">"
                            Else
                                tempn = tempn & Val(rs_head("figure").Value & "") & "</" & Trim(rs_head("xmlhead").Value & "") & ">"
                            End If
                        Else
                            tempn = tempn & Val(rs_head("figure").Value & "") & "</" & Trim(rs_head("xmlhead").Value & "") & ">"
                        End If
                    End If
                Else
                    ' For header rows the opening tag stays open, and its closing tag, indented to
                    ' the row's level, is saved for the headbreak handling below.
                    If Trim(rs_head("descr1").Value & "") <> "" Then
                        EmptyScheduleHead = "           " & "</" & Trim(rs_head("xmlhead").Value & "") & ">"
                    ElseIf Trim(rs_head("descr2").Value & "") <> "" Then
                        EmptyUnScheduleHead = "             " & "</" & Trim(rs_head("xmlhead").Value & "") & ">"
                    ElseIf Trim(rs_head("descr3").Value & "") <> "" Then
                        EmptySubCatScheduleHead = "               " & "</" & Trim(rs_head("xmlhead").Value & "") & ">"
                    ElseIf Trim(rs_head("descr4").Value & "") <> "" Then
                        TempNULL = "                 " & "</" & Trim(rs_head("xmlhead").Value & "") & ">"
                    End If
                End If
                ' The year is the first four characters of GlYear read as a number. Before 2013, a
                ' balance-sheet MiscExpndr row opens MiscAdjust ahead of its own line, and
                ' TotMiscAdjust closes it further down.
                If Val(Mid(GlYear, 1, 4)) < 2013 Then
                    If InStr(1, tempn, "<MiscExpndr>", vbTextCompare) And (TempType = "BAL") Then
                        SW1.WriteLine("           <MiscAdjust>")
                    End If
                End If
                ' Freight closes the DutyTaxPay wrapper that Purchases opened, before the Freight
                ' line itself is written, and drops the extra indentation.
                If InStr(1, tempn, "<Freight>", vbTextCompare) And (TempType = "PL") Then
                    SW1.WriteLine("           </DutyTaxPay>")
                    ScheduleNoHead = False
                    tempm = ""
                End If
                ' From AmtDisallUs40 on, OI rows bypass the MethodOfAcct and Amount cases. They
                ' are written with their first two characters removed, except
                ' AmtDisallUs40PyNowAll, which keeps its indentation. This lasts until a level-13
                ' headbreak closes AmtDisallUs40.
                If InStr(1, tempn, "<AmtDisallUs40>", vbTextCompare) And (TempType = "OI") Then
                    BusinessHead = True
                End If
                If BusinessHead = True Then
                    If InStr(1, tempn, "<AmtDisallUs40PyNowAll>", vbTextCompare) And (TempType = "OI") Then
                        SW1.WriteLine(tempn)
                    Else
                        SW1.WriteLine(Mid(tempn, 3))
                    End If

                ElseIf InStr(1, tempn, "<MethodOfAcct>", vbTextCompare) And (TempType = "OI") Then
                    ' MethodOfAcct is built from the first two OI_5 rows (slno below 3). "Cash
                    ' System" in the first row gives CASH, and anything else, or null, gives MERC.
                    ' "Yes" in the second row gives Y, and anything else, or a missing row, gives
                    ' N. With no OI_5 rows at all, MERC and N are written.
                    Dim rs_form As New ADODB.Recordset
                    rs_form.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_5' and slno < 3 order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs_form.RecordCount > 0 Then
                        rs_form.MoveFirst()
                        If Not IsDBNull(rs_form("Figure").Value) = True Then
                            If rs_form("Figure").Value = "Cash System" Then
                                SW1.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                            Else
                                SW1.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            End If
                        Else
                            SW1.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                        End If
                        rs_form.MoveNext()
                        If Not rs_form.EOF AndAlso Not IsDBNull(rs_form("Figure").Value) = True Then
                            If rs_form("Figure").Value = "Yes" Then
                                SW1.WriteLine("           <ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                            Else
                                SW1.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                        Else
                            SW1.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                        End If
                    Else
                        SW1.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                        SW1.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                    End If
                    rs_form.Close()
                    rs_form = Nothing
                    ' This MoveNext plus the one at the loop end drops the row after MethodOfAcct
                    ' from the output, and the headbreak test below then reads that dropped row's
                    ' fields.
                    rs.MoveNext()
                ElseIf (Mid(Trim(tempn), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>") And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    FIG_SPACE = 21
                    N_SPACE = InStr(Trim(tempn), "</OperatingRevenueAmt>", vbTextCompare)
                    If N_SPACE > FIG_SPACE Then
                        If Val(Mid(Trim(tempn), FIG_SPACE + 1, N_SPACE - FIG_SPACE - 1)) <> 0 Then
                            SW1.WriteLine(tempm & "<OtherOperatingRevenueDtls>")
                            ' An empty or "__" descr3 falls back to "Others"; any other text is
                            ' XML-escaped.
                            If Trim(rs_head("descr3").Value & "") <> "" And Trim(rs_head("descr3").Value & "") <> "__" Then
                                SW1.WriteLine(tempm & "<OperatingRevenueName>" & System.Security.SecurityElement.Escape(Trim(rs_head("descr3").Value & "")) & "</OperatingRevenueName>")
                            Else
                                SW1.WriteLine(tempm & "<OperatingRevenueName>Others</OperatingRevenueName>")
                            End If
                            SW1.WriteLine(tempm & tempn)
                            SW1.WriteLine(tempm & "</OtherOperatingRevenueDtls>")
                        End If
                    End If

                ElseIf (Mid(Trim(tempn), 1, Len("<Amount1>")) = "<Amount1>") And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    FIG_SPACE = 9
                    N_SPACE = InStr(Trim(tempn), "</Amount1>", vbTextCompare)
                    If N_SPACE > FIG_SPACE Then
                        If Val(Mid(Trim(tempn), FIG_SPACE + 1, N_SPACE - FIG_SPACE - 1)) <> 0 Then
                            SW1.WriteLine(tempm & "<OtherIncDtls>")
                            If Trim(rs_head("descr3").Value & "") <> "" And Trim(rs_head("descr3").Value & "") <> "__" Then
                                SW1.WriteLine(tempm & "<NatureOfIncome>" & System.Security.SecurityElement.Escape(Trim(rs_head("descr3").Value & "")) & "</NatureOfIncome>")
                            Else
                                SW1.WriteLine(tempm & "<NatureOfIncome>Others</NatureOfIncome>")
                            End If
                            SW1.WriteLine(tempm & Replace(tempn, "Amount1", "Amount"))
                            SW1.WriteLine(tempm & "</OtherIncDtls>")
                        End If
                    End If
                ElseIf (Mid(Trim(tempn), 1, Len("<Amount2>")) = "<Amount2>") And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    FIG_SPACE = 9
                    N_SPACE = InStr(Trim(tempn), "</Amount2>", vbTextCompare)
                    If N_SPACE > FIG_SPACE Then
                        If Val(Mid(Trim(tempn), FIG_SPACE + 1, N_SPACE - FIG_SPACE - 1)) <> 0 Then
                            SW1.WriteLine(tempm & "<OtherExpensesDtls>")
                            If Trim(rs_head("descr2").Value & "") <> "" And Trim(rs_head("descr2").Value & "") <> "__" Then
                                SW1.WriteLine(tempm & "<ExpenseNature>" & System.Security.SecurityElement.Escape(Trim(rs_head("descr2").Value & "")) & "</ExpenseNature>")
                            Else
                                SW1.WriteLine(tempm & "<ExpenseNature>Other Expenses</ExpenseNature>")
                            End If
                            SW1.WriteLine(tempm & Replace(tempn, "Amount2", "Amount"))
                            SW1.WriteLine(tempm & "</OtherExpensesDtls>")
                        End If
                    End If
                ElseIf (Mid(Trim(tempn), 1, Len("<Amount3>")) = "<Amount3>") And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    FIG_SPACE = 9
                    N_SPACE = InStr(Trim(tempn), "</Amount3>", vbTextCompare)
                    If N_SPACE > FIG_SPACE Then
                        If Val(Mid(Trim(tempn), FIG_SPACE + 1, N_SPACE - FIG_SPACE - 1)) <> 0 Then
                            SW1.WriteLine(tempm & "<BadDebtAmtDtls>")
                            If Trim(rs_head("descr2").Value & "") <> "" And Trim(rs_head("descr2").Value & "") <> "__" Then
                                SW1.WriteLine(tempm & "<PAN>" & Trim(rs_head("descr2").Value & "") & "</PAN>")
                            Else
                                SW1.WriteLine(tempm & "<PAN>PANNOTAVBL</PAN>")
                            End If

                            SW1.WriteLine(tempm & Replace(tempn, "Amount3", "Amount"))
                            SW1.WriteLine(tempm & "</BadDebtAmtDtls>")
                        End If
                    End If
                Else
                    ' Bare OtherExpensesDtls, OtherOperatingRevenueDtls and OtherIncDtls open tags
                    ' are dropped, because the Amount cases above write one such wrapper per
                    ' figure. PartnerAccBalTrf is written under the name ProprietorAccBalTrf.
                    ' Before 2013, Amount rows also land here and keep their numbered tag names.
                    If (Trim(tempn) <> "<OtherExpensesDtls>") And (Trim(tempn) <> "<OtherOperatingRevenueDtls>") And (Trim(tempn) <> "<OtherIncDtls>") Then
                        SW1.WriteLine(tempm & Replace(tempn, "PartnerAccBalTrf", "ProprietorAccBalTrf"))
                    End If
                End If
                ' These wrappers open after the triggering row's own line, two spaces deeper than
                ' that row, and are closed by a later level-13 headbreak.
                If InStr(1, tempn, "<AmtDisallUs43BPyNowAll>", vbTextCompare) And (TempType = "OI") Then
                    SW1.WriteLine(Space(SPACE_CNT) & "  " & "<AmtUs43B>")
                    UnScheduleHead = True
                    tempm = "  "
                End If
                If InStr(1, tempn, "<AmtDisall43B>", vbTextCompare) And (TempType = "OI") Then
                    SW1.WriteLine(Space(SPACE_CNT) & "  " & "<AmtUs43B>")
                    UnScheduleHead = True
                    tempm = "  "
                End If
                If InStr(1, tempn, "<AmtExciseCustomsVATOutstanding>", vbTextCompare) And (TempType = "OI") Then
                    SW1.WriteLine(Space(SPACE_CNT) & "  " & "<ExciseCustomsVAT>")
                    ScheduleHead = True
                    tempm = "  "
                End If

                ' In the PL section, ExciseCustomsVAT is closed at TotExciseCustomsVAT only if
                ' RatesTaxesPays opened it.
                If InStr(1, tempn, "<TotExciseCustomsVAT>", vbTextCompare) And (TempType = "PL") And TEMPHEAD = True Then
                    SW1.WriteLine("             </ExciseCustomsVAT>")
                    TEMPHEAD = False
                    tempm = ""
                End If
                If InStr(1, tempn, "<TotFundSrc>", vbTextCompare) And (TempType = "BAL") Then
                    SW1.WriteLine("       </FundSrc>")
                    SW1.WriteLine("       <FundApply>")
                End If

                ' After FundApply closes, NoBooksOfAccBS opens and the next row is skipped without
                ' being written, as at MethodOfAcct.
                If InStr(1, tempn, "<TotFundApply>", vbTextCompare) And (TempType = "BAL") Then
                    SW1.WriteLine("       </FundApply>")
                    SW1.WriteLine("       <NoBooksOfAccBS>")
                    rs.MoveNext()
                End If

                If InStr(1, tempn, "<TotMiscAdjust>", vbTextCompare) And (TempType = "BAL") And Val(Mid(GlYear, 1, 4)) < 2013 Then
                    SW1.WriteLine("           </MiscAdjust>")
                End If

                ' TotCreditsToPL marks the switch from CreditsToPL to DebitsToPL.
                If InStr(1, tempn, "<TotCreditsToPL>", vbTextCompare) And (TempType = "PL") Then
                    SW1.WriteLine("       </CreditsToPL>")
                    SW1.WriteLine("       <DebitsToPL>")
                End If
                ' DutyTaxPay opens after the Purchases line and stays open until Freight; rows in
                ' between get the two-space prefix.
                If InStr(1, tempn, "<Purchases>", vbTextCompare) And (TempType = "PL") Then
                    SW1.WriteLine("           <DutyTaxPay>")
                    ScheduleNoHead = True
                    tempm = "  "
                End If

                If InStr(1, tempn, "<RatesTaxesPays>", vbTextCompare) And (TempType = "PL") Then
                    SW1.WriteLine("             <ExciseCustomsVAT>")
                    TEMPHEAD = True
                    tempm = "  "
                End If

                ' PBT is in the complete-element list, so its line always carries "</PBT>".
                If InStr(1, tempn, "</PBT>", vbTextCompare) And (TempType = "PL") Then
                    SW1.WriteLine("       </DebitsToPL>")
                    SW1.WriteLine("       <TaxProvAppr>")
                End If
                ' PartnerAccBalTrf ends TaxProvAppr and opens NoBooksOfAccPL, and the row after it
                ' is skipped without being written.
                If InStr(1, tempn, "<PartnerAccBalTrf>", vbTextCompare) And (TempType = "PL") Then
                    tempn = Replace(tempn, "PartnerAccBalTrf", "ProprietorAccBalTrf")
                    SW1.WriteLine("       </TaxProvAppr>")
                    SW1.WriteLine("       <NoBooksOfAccPL>")
                    rs.MoveNext()
                End If

                ' NoBooksOfAccPL closes at NetProfit before 2017 and at TotBusinessProfession from
                ' 2017.
                If InStr(1, tempn, "<NetProfit>", vbTextCompare) And (TempType = "PL") And Val(Mid(GlYear, 1, 4)) < 2017 Then
                    SW1.WriteLine("       </NoBooksOfAccPL>")
                End If
                If InStr(1, tempn, "<TotBusinessProfession>", vbTextCompare) And (TempType = "PL") And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                    SW1.WriteLine("       </NoBooksOfAccPL>")
                End If

                ' The headbreak text is converted to Boolean. A headbreak row closes the most
                ' recent header one level above its own. A level-13 row writes the saved level-11
                ' closing tag, a level-15 row the level-13 one and a level-17 row the level-15
                ' one. Level-11 and unindented rows close only the stock detail tags.
                If (rs_head("headbreak").Value & "") = True Then
                    If SPACE_CNT = 13 Then
                        ' The generated wrappers are checked in this order, and at most one is
                        ' closed. Only AmtDisallUs40 replaces the saved closing tag; AmtUs43B and
                        ' ExciseCustomsVAT are followed by it.
                        If BusinessHead = True Then
                            BusinessHead = False
                            SW1.WriteLine("           " & "</AmtDisallUs40>")

                        ElseIf UnScheduleHead = True Then
                            UnScheduleHead = False
                            SW1.WriteLine(Space(SPACE_CNT) & "  " & "</AmtUs43B>")
                            SW1.WriteLine(EmptyScheduleHead)
                            tempm = ""
                        ElseIf ScheduleHead = True Then
                            ScheduleHead = False
                            SW1.WriteLine(Space(SPACE_CNT) & "  " & "</ExciseCustomsVAT>")
                            SW1.WriteLine(EmptyScheduleHead)
                            tempm = ""
                        Else
                            ' While DutyTaxPay or the PL ExciseCustomsVAT wrapper is open, the
                            ' saved closing tag is shifted two spaces to match.
                            If ScheduleNoHead = True Or TEMPHEAD = True Then
                                SW1.WriteLine("  " & EmptyScheduleHead)
                            Else
                                ' From 2013, a BadDebt headbreak closes BadDebtDtls in place of
                                ' the saved tag.
                                If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(tempn), 1, Len("<BadDebt>")) = "<BadDebt>" Then
                                    SW1.WriteLine("             " & "</BadDebtDtls>")
                                Else
                                    SW1.WriteLine(EmptyScheduleHead)
                                End If
                            End If

                        End If
                    ElseIf SPACE_CNT = 15 Then
                        ' The saved tag is skipped when it would close OtherIncDtls or
                        ' OtherOperatingRevenueDtls, because those open tags were never written.
                        ' From 2013, closing NoOfEmployeesEmployed also closes AmtDisallUs36.
                        If Trim(EmptyUnScheduleHead) <> "</OtherIncDtls>" And Trim(EmptyUnScheduleHead) <> "</OtherOperatingRevenueDtls>" Then
                            SW1.WriteLine(EmptyUnScheduleHead)
                            If Trim(EmptyUnScheduleHead) = "</NoOfEmployeesEmployed>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                SW1.WriteLine("           " & "</AmtDisallUs36>")
                            End If
                        End If

                    ElseIf SPACE_CNT = 17 Then
                        ' From 2013, TotalSundryCreditors closes SundryCreditorDtls in place of
                        ' the saved tag. NotForPurposeOFBusOrProf writes the saved tag and then
                        ' closes LoanAdv.
                        If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(tempn), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                            SW1.WriteLine("                 " & "</SundryCreditorDtls>")
                        ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(tempn), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                            SW1.WriteLine(EmptySubCatScheduleHead)
                            SW1.WriteLine("             " & "</LoanAdv>")
                        Else
                            SW1.WriteLine(EmptySubCatScheduleHead)
                        End If
                    Else
                        ' These two stock closing tags are written with no indentation.
                        If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(tempn), 1, Len("<ClosingStock>")) = "<ClosingStock>" Then
                            SW1.WriteLine("</ClosingStockDtls>")
                        ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(tempn), 1, Len("<OpeningStock>")) = "<OpeningStock>" Then
                            SW1.WriteLine("</OpeningStockDtls>")
                        End If
                    End If
                End If
                ' From 2019, once the CreditsToPL open tag is written, rows are skipped without
                ' being written up to TotRevenueFrmOperations, matched case-sensitively. The
                ' loop-end MoveNext then skips TotRevenueFrmOperations too, and a fixed zero
                ' GrossProfitTrnsfFrmTrdAcc is written in their place.
                If TempType = "PL" And Val(Mid(GlYear, 1, 4)) >= 2019 And Trim(tempn) = "<CreditsToPL>" Then
                    While rs.EOF = False
                        If Trim(rs_head("xmlhead").Value & "") = "TotRevenueFrmOperations" Then
                            Exit While
                        End If
                        rs.MoveNext()
                    End While
                    SW1.WriteLine("<GrossProfitTrnsfFrmTrdAcc>0</GrossProfitTrnsfFrmTrdAcc>")
                End If
                rs.MoveNext()
            End While
        End If
        ' Closing the StreamWriter flushes it and closes the FileStream beneath it.
        rs.Close()
        rs = Nothing
        SW1.Close()
    End Sub
End Class
