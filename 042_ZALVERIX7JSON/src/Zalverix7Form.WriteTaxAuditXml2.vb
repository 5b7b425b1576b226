' Appends one section of a tax-audit XML document to the file named by ClientPath plus "_Dup". The
' elements come from rows of ret_taxauditnew, picked by the TempType section code ("BAL", "PL" or
' "OI") and the current Glcode, and read in pslno order. Each row gives a tag, an indent depth
' taken from which of descr1 to descr4 is filled, and either a value, which makes a one-line leaf,
' or none, which makes an opening tag whose closing tag is remembered for its level. A later row's
' headbreak flag writes that remembered tag, while fixed tag names open and close extra wrapper
' elements around runs of rows. Flags and the vInd_Head prefix carry this state from row to row,
' and the first four characters of GlYear, read as a number, switch between the layouts before and
' from 2013.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Partial Public Class Zalverix7Form
    Inherits Form

    ''' <summary>
    ''' A TempType other than "BAL", "PL" or "OI" opens no query. Because the file is opened for
    ''' append, sections land in the file in the order this method is called.
    ''' </summary>
    Public Sub WriteTaxAuditXml2(ByVal TempType As String)
        ' These cut the value out of a leaf line: vStartPos is the length of the opening tag and
        ' vEndPos is where the closing tag starts, both 1-based positions in the trimmed line.
        Dim vStartPos As Integer = 0
        Dim vEndPos As Integer = 0

        ' FileMode.Append creates the file when it is absent and writes at its end, so repeated
        ' calls accumulate output; closing the StreamWriter at the end also closes this
        ' FileStream.
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs)

        ' These are closing tags remembered per nesting level (11, 13, 15 and 17 spaces). Each is
        ' overwritten by the next container row at that level and is written when a row one level
        ' deeper carries headbreak.
        Dim vNew_Head1 As String = ""
        Dim vNew_Head2 As String = ""
        Dim vNew_Head3 As String = ""
        Dim vNew_Head4 As String = ""
        ' vInd_Head is either empty or two spaces. It is prefixed to ordinary lines while a
        ' wrapper such as DutyTaxPay, ExciseCustomsVAT or AmtUs43B is open, so those children sit
        ' two columns deeper.
        Dim vInd_Head As String = ""

        ' Each flag marks one wrapper as open: vAmt90 for AmtDisallUs40, vAmt91 for AmtUs43B,
        ' vAmt89_90 for the OI ExciseCustomsVAT, vDutyTaxPay for DutyTaxPay and vExciseCustVAT for
        ' the PL ExciseCustomsVAT. Together they decide what a headbreak at 13 spaces writes.
        Dim vAmt90 As Boolean = False
        Dim vAmt91 As Boolean = False
        Dim vAmt89_90 As Boolean = False
        Dim vDutyTaxPay As Boolean = False
        Dim vExciseCustVAT As Boolean = False
        Dim vLine As String = ""
        Dim vSpaces As Double

        ' A client-side cursor makes RecordCount hold the real row count for the check below.
        Dim rsPl As New ADODB.Recordset
        rsPl.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        With rsPl
            If TempType = "BAL" Then
                ' Single quotes in Glcode are doubled before it is spliced into the SQL literal,
                ' and the pslno ordering fixes the element order in the output.
                .Open("select * from ret_taxauditnew where (d_type = " & "'" & "BS_6" & "'" & " and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "PL" Then
                .Open("select * from ret_taxauditnew where (d_type = " & "'" & "PL_6" & "'" & " and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "OI" Then
                ' OI rows with an empty xmlhead are left out here, so every OI row yields a named
                ' tag.
                .Open("select * from ret_taxauditnew where (d_type = " & "'" & "OI_6" & "'" & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            End If

            If .RecordCount > 0 Then
                .MoveFirst()

                Do While Not .EOF
                    vLine = ""
                    vSpaces = 0

                    ' The indent comes from the first non-empty description column: descr1 gives
                    ' 11 spaces, descr2 13, descr3 15 and descr4 17. A row with all four empty
                    ' stays at 0 and gets no remembered closing tag.
                    If rsPl.Fields("descr1").Value & "" <> "" Then
                        vSpaces = 11
                    ElseIf rsPl.Fields("descr2").Value & "" <> "" Then
                        vSpaces = 13
                    ElseIf rsPl.Fields("descr3").Value & "" <> "" Then
                        vSpaces = 15
                    ElseIf rsPl.Fields("descr4").Value & "" <> "" Then
                        vSpaces = 17
                    End If

                    ' vLine starts as the indented opening tag; the branches below either complete
                    ' it into a leaf element or leave it open as a container.
                    vLine = Space(vSpaces) & "<" & Trim(rsPl.Fields("xmlhead").Value & "") & ">"

                    ' A row becomes a leaf when its fig field compares equal to False or its tag
                    ' is one of the listed totals and headings. Tags are matched by exact name, or
                    ' by prefix for the longer names and TOT.
                    If rsPl.Fields("fig").Value & "" = False Or UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = UCase("InterestExpdr") Or _
                    UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = UCase("BadDebt") Or UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = UCase("OpeningStock") Or _
                    UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = UCase("OtherExpenses") Or UCase(VB.Left(Trim(rsPl.Fields("xmlhead").Value & ""), 22)) = UCase("OperatingRevenueTotAmt") Or _
                    UCase(VB.Left(Trim(rsPl.Fields("xmlhead").Value & ""), 16)) = UCase("BusinessReceipts") Or UCase(VB.Left(Trim(rsPl.Fields("xmlhead").Value & ""), 13)) = UCase("MiscOthIncome") Or _
                    UCase(VB.Left(Trim(rsPl.Fields("xmlhead").Value & ""), 3)) = "TOT" Or UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = "NETBLOCK" Or UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = "PBT" Or _
                    UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = "PBIDTA" Or UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX" Or UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = "AMTAVLAPPR" Or UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") Or _
                    UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = UCase("NetProfit") Or UCase(Trim(rsPl.Fields("xmlhead").Value & "")) = UCase("ClosingStock") Then
                        ' AnyCompPaidToNonRes keeps the figure text as stored. Every other leaf
                        ' goes through Val, so a blank figure is written as 0 and "12.50abc"
                        ' becomes 12.5.
                        If Trim(vLine) = "<AnyCompPaidToNonRes>" Then
                            vLine = vLine & rsPl.Fields("figure").Value & "" & "</" & Trim(rsPl.Fields("xmlhead").Value & "") & ">"
                        Else
                            vLine = vLine & Val(rsPl.Fields("figure").Value & "") & "</" & Trim(rsPl.Fields("xmlhead").Value & "") & ">"
                        End If
                    Else
                        ' For a container row, the opening tag is written below. Its closing tag,
                        ' indented to the same depth, is parked in the slot for its level until a
                        ' headbreak one level deeper writes it.
                        If Trim(rsPl.Fields("descr1").Value & "") <> "" Then
                            vNew_Head1 = "           </" & Trim(rsPl.Fields("xmlhead").Value & "") & ">"

                        ElseIf Trim(rsPl.Fields("descr2").Value & "") <> "" Then
                            vNew_Head2 = "             </" & Trim(rsPl.Fields("xmlhead").Value & "") & ">"

                        ElseIf Trim(rsPl.Fields("descr3").Value & "") <> "" Then
                            vNew_Head3 = "               </" & Trim(rsPl.Fields("xmlhead").Value & "") & ">"

                        ElseIf Trim(rsPl.Fields("descr4").Value & "") <> "" Then
                            vNew_Head4 = "                 </" & Trim(rsPl.Fields("xmlhead").Value & "") & ">"
                        End If
                    End If

                    ' Before 2013 the balance sheet opens MiscAdjust just ahead of the MiscExpndr
                    ' line, and closes it after TotMiscAdjust further down.
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        If (InStr(1, vLine, "<MiscExpndr>", vbTextCompare) > 0) And TempType = "BAL" Then
                            sw.WriteLine("           <MiscAdjust>")
                        End If
                    End If
                    ' Freight ends the DutyTaxPay group opened after Purchases. The closing tag is
                    ' therefore written before the Freight line itself, and the extra indent is
                    ' dropped.
                    If (InStr(1, vLine, "<Freight>", vbTextCompare) > 0) And TempType = "PL" Then
                        sw.WriteLine("           </DutyTaxPay>")
                        vDutyTaxPay = False
                        vInd_Head = ""
                    End If

                    ' From AmtDisallUs40 on, OI lines lose their first two characters until a
                    ' headbreak at 13 spaces closes AmtDisallUs40. The flag is set before writing,
                    ' so the AmtDisallUs40 line is shifted left as well.
                    If (InStr(1, vLine, "<AmtDisallUs40>", vbTextCompare) > 0) And TempType = "OI" Then
                        vAmt90 = True
                    End If

                    If vAmt90 = True Then
                        ' AmtDisallUs40PyNowAll is the only line in this run written at full
                        ' indentation.
                        If (InStr(1, vLine, "<AmtDisallUs40PyNowAll>", vbTextCompare) > 0) And TempType = "OI" Then
                            sw.WriteLine(vLine)
                        Else
                            sw.WriteLine(Mid(vLine, 3))

                        End If
                    Else
                        ' MethodOfAcct is not copied from this row. Its value is rebuilt from the
                        ' first two OI_5 rows (slno below 3) for the same Glcode.
                        If (InStr(1, vLine, "<MethodOfAcct>", vbTextCompare) > 0) And TempType = "OI" Then
                            Dim rs1 As New ADODB.Recordset
                            rs1.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_5' and slno < 3 order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                            If rs1.RecordCount > 0 Then
                                rs1.MoveFirst()
                                If Not IsDBNull(rs1.Fields("Figure").Value) Then
                                    ' A first OI_5 figure of "Cash System" maps to CASH; any other
                                    ' text, a null, or no rows at all maps to MERC.
                                    If rs1.Fields("Figure").Value = "Cash System" Then
                                        sw.WriteLine("           <MethodOfAcct>" & "CASH" & "</MethodOfAcct>")
                                    Else
                                        sw.WriteLine("           <MethodOfAcct>" & "MERC" & "</MethodOfAcct>")
                                    End If
                                Else
                                    sw.WriteLine("           <MethodOfAcct>" & "MERC" & "</MethodOfAcct>")
                                End If
                                rs1.MoveNext()
                                ' On the second OI_5 row, "Yes" gives Y; anything else, a null or
                                ' a missing row gives N.
                                If Not rs1.EOF AndAlso Not IsDBNull(rs1.Fields("Figure").Value) Then
                                    If rs1.Fields("Figure").Value = "Yes" Then
                                        sw.WriteLine("           <ChangeInAcctMethFlg>" & "Y" & "</ChangeInAcctMethFlg>")
                                    Else
                                        sw.WriteLine("           <ChangeInAcctMethFlg>" & "N" & "</ChangeInAcctMethFlg>")
                                    End If
                                Else
                                    sw.WriteLine("           <ChangeInAcctMethFlg>" & "N" & "</ChangeInAcctMethFlg>")
                                End If
                            Else
                                sw.WriteLine("           <MethodOfAcct>" & "MERC" & "</MethodOfAcct>")
                                sw.WriteLine("           <ChangeInAcctMethFlg>" & "N" & "</ChangeInAcctMethFlg>")
                            End If
                            rs1.Close()
                            rs1 = Nothing
                            ' This extra MoveNext consumes the row after MethodOfAcct without
                            ' writing it. With the MoveNext at the loop end, the loop advances two
                            ' rows, and the headbreak check later in this pass reads the skipped
                            ' row.
                            rsPl.MoveNext()
                        Else
                            ' From 2013, an OperatingRevenueAmt leaf is wrapped in its own
                            ' OtherOperatingRevenueDtls with a name, but only when its value is
                            ' non-zero.
                            If Mid(Trim(vLine), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                ' 21 is the length of "<OperatingRevenueAmt>", so the value starts
                                ' at position 22. For
                                ' "<OperatingRevenueAmt>500</OperatingRevenueAmt>", the closing
                                ' tag starts at 25 and Mid takes 25-21-1 = 3 characters, giving
                                ' "500".
                                vStartPos = 21
                                vEndPos = InStr(Trim(vLine), "</OperatingRevenueAmt>", vbTextCompare)

                                ' A container line has no closing tag, so vEndPos is 0 and nothing
                                ' is written. A zero or blank value also writes nothing, which
                                ' drops the row from the output.
                                If vEndPos > vStartPos Then
                                    If Val(Mid(Trim(vLine), (vStartPos + 1), vEndPos - vStartPos - 1)) <> 0 Then
                                        sw.WriteLine(vInd_Head & "<OtherOperatingRevenueDtls>")
                                        If Trim(rsPl.Fields("descr3").Value & "") <> "" And Trim(rsPl.Fields("descr3").Value & "") <> "__" Then
                                            ' This name is passed through SecurityElement.Escape
                                            ' for XML. A descr3 of "__" counts as empty, so the
                                            ' name falls back to Others.
                                            sw.WriteLine(vInd_Head & "<OperatingRevenueName>" & System.Security.SecurityElement.Escape(Trim(rsPl.Fields("descr3").Value & "")) & "</OperatingRevenueName>")
                                        Else
                                            sw.WriteLine(vInd_Head & "<OperatingRevenueName>Others</OperatingRevenueName>")
                                        End If
                                        sw.WriteLine(vInd_Head & vLine)
                                        sw.WriteLine(vInd_Head & "</OtherOperatingRevenueDtls>")
                                    End If

                                End If
                            ElseIf Mid(Trim(vLine), 1, Len("<Amount1>")) = "<Amount1>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                ' 9 is the length of "<Amount1>". For "<Amount1>1200</Amount1>",
                                ' the closing tag starts at 14, so Mid takes 4 characters from
                                ' position 10, giving "1200".
                                vStartPos = 9
                                vEndPos = InStr(Trim(vLine), "</Amount1>", vbTextCompare)

                                If vEndPos > vStartPos Then
                                    If Val(Mid(Trim(vLine), (vStartPos + 1), vEndPos - vStartPos - 1)) <> 0 Then
                                        sw.WriteLine(vInd_Head & "<OtherIncDtls>")
                                        If Trim(rsPl.Fields("descr3").Value & "") <> "" And Trim(rsPl.Fields("descr3").Value & "") <> "__" Then
                                            sw.WriteLine(vInd_Head & "<NatureOfIncome>" & Trim(rsPl.Fields("descr3").Value & "") & "</NatureOfIncome>")
                                        Else
                                            sw.WriteLine(vInd_Head & "<NatureOfIncome>Others</NatureOfIncome>")
                                        End If

                                        ' Replace renames both the opening and the closing tag,
                                        ' turning Amount1 into Amount inside the OtherIncDtls
                                        ' wrapper.
                                        sw.WriteLine(vInd_Head & Replace(vLine, "Amount1", "Amount"))
                                        sw.WriteLine(vInd_Head & "</OtherIncDtls>")
                                    End If
                                End If
                            ElseIf Mid(Trim(vLine), 1, Len("<Amount2>")) = "<Amount2>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                ' The value is cut the same way as for Amount1; descr2 supplies
                                ' the ExpenseNature, defaulting to Other Expenses.
                                vStartPos = 9
                                vEndPos = InStr(Trim(vLine), "</Amount2>", vbTextCompare)

                                If vEndPos > vStartPos Then
                                    If Val(Mid(Trim(vLine), (vStartPos + 1), vEndPos - vStartPos - 1)) <> 0 Then
                                        sw.WriteLine(vInd_Head & "<OtherExpensesDtls>")
                                        If Trim(rsPl.Fields("descr2").Value & "") <> "" And Trim(rsPl.Fields("descr2").Value & "") <> "__" Then
                                            sw.WriteLine(vInd_Head & "<ExpenseNature>" & Trim(rsPl.Fields("descr2").Value & "") & "</ExpenseNature>")
                                        Else
                                            sw.WriteLine(vInd_Head & "<ExpenseNature>Other Expenses</ExpenseNature>")
                                        End If
                                        sw.WriteLine(vInd_Head & Replace(vLine, "Amount2", "Amount"))
                                        sw.WriteLine(vInd_Head & "</OtherExpensesDtls>")
                                    End If
                                End If
                            ElseIf Mid(Trim(vLine), 1, Len("<Amount3>")) = "<Amount3>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                ' Amount3 rows become BadDebtAmtDtls entries. descr2 holds the
                                ' PAN, and an empty or "__" value writes PANNOTAVBL.
                                vStartPos = 9
                                vEndPos = InStr(Trim(vLine), "</Amount3>", vbTextCompare)

                                If vEndPos > vStartPos Then
                                    If Val(Mid(Trim(vLine), (vStartPos + 1), vEndPos - vStartPos - 1)) <> 0 Then
                                        sw.WriteLine(vInd_Head & "<BadDebtAmtDtls>")
                                        If Trim(rsPl.Fields("descr2").Value & "") <> "" And Trim(rsPl.Fields("descr2").Value & "") <> "__" Then
                                            sw.WriteLine(vInd_Head & "<PAN>" & Trim(rsPl.Fields("descr2").Value & "") & "</PAN>")
                                        Else
                                            sw.WriteLine(vInd_Head & "<PAN>" & "PANNOTAVBL" & "</PAN>")
                                        End If
                                        sw.WriteLine(vInd_Head & Replace(vLine, "Amount3", "Amount"))
                                        sw.WriteLine(vInd_Head & "</BadDebtAmtDtls>")
                                    End If
                                End If
                            ElseIf Mid(Trim(vLine), 1, Len("<Reserve1>")) = "<Reserve1>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                ' 10 is the length of "<Reserve1>"; descr4 names the reserve,
                                ' defaulting to Other Reserve.
                                vStartPos = 10
                                vEndPos = InStr(Trim(vLine), "</Reserve1>", vbTextCompare)

                                If vEndPos > vStartPos Then
                                    If Val(Mid(Trim(vLine), (vStartPos + 1), vEndPos - vStartPos - 1)) <> 0 Then
                                        sw.WriteLine(vInd_Head & "<OtherResrvDtls>")
                                        If Trim(rsPl.Fields("descr4").Value & "") <> "" And Trim(rsPl.Fields("descr4").Value & "") <> "__" Then
                                            sw.WriteLine(vInd_Head & "<Nature>" & Trim(rsPl.Fields("descr4").Value & "") & "</Nature>")
                                        Else
                                            sw.WriteLine(vInd_Head & "<Nature>Other Reserve</Nature>")
                                        End If
                                        sw.WriteLine(vInd_Head & Replace(vLine, "Reserve1", "Amount"))
                                        sw.WriteLine(vInd_Head & "</OtherResrvDtls>")
                                    End If
                                End If
                            Else
                                ' The container tags for these lists are suppressed because each
                                ' item above writes its own wrapper. Any other line, including
                                ' Amount rows before 2013, is written with the current extra
                                ' indent.
                                If Trim(vLine) <> "<OtherExpensesDtls>" And Trim(vLine) <> "<OtherOperatingRevenueDtls>" And Trim(vLine) <> "<OtherIncDtls>" Then
                                    sw.WriteLine(vInd_Head & vLine)
                                End If
                            End If
                        End If
                    End If

                    ' Both tags open an AmtUs43B wrapper two columns deeper than the current row,
                    ' after that row has been written. A headbreak at 13 spaces closes it through
                    ' vAmt91.
                    If (InStr(1, vLine, "<AmtDisallUs43BPyNowAll>", vbTextCompare) > 0) And TempType = "OI" Then
                        sw.WriteLine(Space(vSpaces) & "  " & "<AmtUs43B>")
                        vAmt91 = True
                        vInd_Head = "  "
                    End If

                    If (InStr(1, vLine, "<AmtDisall43B>", vbTextCompare) > 0) And TempType = "OI" Then
                        sw.WriteLine(Space(vSpaces) & "  " & "<AmtUs43B>")
                        vAmt91 = True
                        vInd_Head = "  "
                    End If

                    ' This opens the OI ExciseCustomsVAT wrapper, which a headbreak at 13 spaces
                    ' closes through vAmt89_90.
                    If (InStr(1, vLine, "<AmtExciseCustomsVATOutstanding>", vbTextCompare) > 0) And TempType = "OI" Then
                        sw.WriteLine(Space(vSpaces) & "  " & "<ExciseCustomsVAT>")
                        vAmt89_90 = True
                        vInd_Head = "  "
                    End If
                    ' The PL ExciseCustomsVAT wrapper, opened after RatesTaxesPays, is closed
                    ' after TotExciseCustomsVAT, but only when it was actually opened.
                    If (InStr(1, vLine, "<TotExciseCustomsVAT>", vbTextCompare) > 0) And TempType = "PL" And vExciseCustVAT = True Then
                        sw.WriteLine("             </ExciseCustomsVAT>")
                        vExciseCustVAT = False
                        vInd_Head = ""

                    End If

                    ' Balance-sheet sections are switched by their total lines: TotFundSrc ends
                    ' the sources and starts the applications.
                    If (InStr(1, vLine, "<TotFundSrc>", vbTextCompare) > 0) And TempType = "BAL" Then
                        sw.WriteLine("       </FundSrc>")
                        sw.WriteLine("       <FundApply>")
                    End If

                    If (InStr(1, vLine, "<TotFundApply>", vbTextCompare) > 0) And TempType = "BAL" Then
                        sw.WriteLine("       </FundApply>")
                        sw.WriteLine("       <NoBooksOfAccBS>")
                        ' As with MethodOfAcct, the row after TotFundApply is skipped without
                        ' output.
                        rsPl.MoveNext()
                    End If

                    If (InStr(1, vLine, "<TotMiscAdjust>", vbTextCompare) > 0) And TempType = "BAL" And Val(Mid(GlYear, 1, 4)) < 2013 Then
                        sw.WriteLine("           </MiscAdjust>")
                    End If
                    ' TotCreditsToPL ends the credit side and opens the two debit containers,
                    ' which PBT and PartnerAccBalTrf close in turn.
                    If (InStr(1, vLine, "<TotCreditsToPL>", vbTextCompare) > 0) And TempType = "PL" Then
                        sw.WriteLine("       </CreditsToPL>")

                        sw.WriteLine("       <DebitsToPL>")
                        sw.WriteLine("       <DebitPlAcnt>")
                    End If
                    ' These wrappers open after the triggering line has been written, so Purchases
                    ' and RatesTaxesPays themselves sit outside their wrappers.
                    If (InStr(1, vLine, "<Purchases>", vbTextCompare) > 0) And TempType = "PL" Then
                        sw.WriteLine("           <DutyTaxPay>")
                        vDutyTaxPay = True
                        vInd_Head = "  "
                    End If
                    If (InStr(1, vLine, "<RatesTaxesPays>", vbTextCompare) > 0) And TempType = "PL" Then
                        sw.WriteLine("             <ExciseCustomsVAT>")
                        vExciseCustVAT = True
                        vInd_Head = "  "
                    End If

                    If (InStr(1, vLine, "<PBT>", vbTextCompare) > 0) And TempType = "PL" Then
                        sw.WriteLine("       </DebitPlAcnt>")
                        sw.WriteLine("       <TaxProvAppr>")
                    End If

                    ' PartnerAccBalTrf closes TaxProvAppr and DebitsToPL, opens NoBooksOfAccPL and
                    ' skips the following row. NetProfit then closes NoBooksOfAccPL.
                    If (InStr(1, vLine, "<PartnerAccBalTrf>", vbTextCompare) > 0) And TempType = "PL" Then
                        sw.WriteLine("       </TaxProvAppr>")
                        sw.WriteLine("       </DebitsToPL>")
                        sw.WriteLine("       <NoBooksOfAccPL>")
                        rsPl.MoveNext()
                    End If
                    If (InStr(1, vLine, "<NetProfit>", vbTextCompare) > 0) And TempType = "PL" Then
                        sw.WriteLine("       </NoBooksOfAccPL>")
                    End If

                    ' A headbreak row closes the container one level above it: a row at 13 spaces
                    ' writes the level-11 tag, 15 writes the level-13 tag, and 17 writes the
                    ' level-15 tag. At 13 spaces, any open wrapper is handled first.
                    If .Fields("headbreak").Value & "" = True Then
                        If vSpaces = 13 Then
                            ' When AmtDisallUs40 is open, its closing tag replaces the remembered
                            ' level-11 tag rather than coming before it.
                            If vAmt90 = True Then
                                vAmt90 = False
                                sw.WriteLine("           " & "</AmtDisallUs40>")
                            ElseIf vAmt91 = True Then
                                vAmt91 = False
                                sw.WriteLine(Space(vSpaces) & "  " & "</AmtUs43B>")
                                sw.WriteLine(vNew_Head1)
                                vInd_Head = ""

                            ElseIf vAmt89_90 = True Then
                                vAmt89_90 = False
                                sw.WriteLine(Space(vSpaces) & "  " & "</ExciseCustomsVAT>")
                                sw.WriteLine(vNew_Head1)
                                vInd_Head = ""

                            ElseIf vDutyTaxPay = True Or vExciseCustVAT = True Then
                                sw.WriteLine("  " & vNew_Head1)
                            Else
                                ' From 2013, a BadDebt row closes BadDebtDtls in place of the
                                ' remembered tag.
                                If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(vLine), 1, Len("<BadDebt>")) = "<BadDebt>" Then
                                    sw.WriteLine("             </BadDebtDtls>")
                                Else
                                    sw.WriteLine(vNew_Head1)
                                End If
                            End If
                        ElseIf vSpaces = 15 Then

                            ' Closing tags for OtherIncDtls and OtherOperatingRevenueDtls are
                            ' skipped because their opening tags were suppressed when the lines
                            ' were written.
                            If Trim(vNew_Head2) <> "</OtherIncDtls>" And Trim(vNew_Head2) <> "</OtherOperatingRevenueDtls>" Then
                                sw.WriteLine(vNew_Head2)
                                ' From 2013, closing NoOfEmployeesEmployed also closes
                                ' AmtDisallUs36.
                                If Trim(vNew_Head2) = "</NoOfEmployeesEmployed>" And (Val(Mid(GlYear, 1, 4)) >= 2013) Then
                                    sw.WriteLine("           </AmtDisallUs36>")
                                End If
                            End If

                        ElseIf vSpaces = 17 Then
                            ' From 2013, TotalSundryCreditors closes SundryCreditorDtls in place
                            ' of the level-15 tag, and NotForPurposeOFBusOrProf adds a LoanAdv
                            ' closing after that tag.
                            If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(vLine), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                                sw.WriteLine("                 </SundryCreditorDtls>")
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(vLine), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                                sw.WriteLine(vNew_Head3)
                                sw.WriteLine("             </LoanAdv>")
                            Else
                                sw.WriteLine(vNew_Head3)
                            End If
                        End If
                    Else
                        ' Without a headbreak, from 2013, the ClosingStock and OpeningStock lines
                        ' close their Dtls wrappers, written with no indentation.
                        If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(vLine), 1, Len("<ClosingStock>")) = "<ClosingStock>" Then
                            sw.WriteLine("</ClosingStockDtls>")
                        ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(vLine), 1, Len("<OpeningStock>")) = "<OpeningStock>" Then
                            sw.WriteLine("</OpeningStockDtls>")
                        End If
                    End If

                    ' Rows that already hit one of the extra MoveNext calls above advance a second
                    ' time here.
                    .MoveNext()
                Loop
            End If
            .Close()
        End With

        ' Closing the writer flushes the buffered lines to the file; the recordset was closed just
        ' above.
        sw.Close()

    End Sub


End Class
