' Writes one section of a tax-audit XML document by appending lines to the text file at ClientPath
' & "_Dup". F_BSXML reads ret_taxauditnew rows for the current Glcode, with BAL, PL and OI
' selecting the row group and the year in GlYear choosing the query and many of the tags. Each
' row's xmlhead becomes either a leaf element holding the row's figure or the opening tag of a
' group. The group's closing tag is stored per indent level and written later when a row has
' headbreak set. Flags and the parind prefix carry nesting state from row to row, so the output
' depends on rows arriving in pslno order. TaxAuditCommand binds the trimmed Glcode to the single
' "?" in every query.
Imports ADODB
Imports System.IO

Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' TempType selects the row group: "BAL" gives BS_5, "PL" gives PL_5 and "OI" gives OI_5.
    ''' Output is appended rather than overwritten, so successive calls add their sections one after
    ''' another to the same file.
    ''' </summary>
    Sub F_BSXML(ByVal TempType As String)
        ' These hold the length of an opening tag and the position of its closing tag, used to cut
        ' the number out of a built leaf line.
        Dim TempCnt As Integer = 0, TagCnt As Integer = 0
        ' FileMode.Append creates the file if it does not exist and positions writes at its end.
        ' Closing the StreamWriter in the Finally block also releases this stream.
        Dim WrtAFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim StrmWriterV As New StreamWriter(WrtAFS)
        ' These hold the last closing tag seen at indent levels 11, 13, 15 and 17, padded to
        ' match. A later headbreak row writes the tag held for the level just above its own.
        Dim strIndent As String = ""
        Dim strIndentt As String = ""
        Dim strIndentttt As String = ""
        Dim strIndenttttt As String = ""
        ' This is either empty or two spaces, prefixed to lines written inside an extra wrapper
        ' such as AmtUs43B, ExciseCustomsVAT or DutyTaxPay. It is cleared when that wrapper
        ' closes.
        Dim parind As String = ""

        ' These flags stay True from the row that opens a wrapper until the row that closes it.
        ' They decide how lines are indented and which closing tag a headbreak writes.
        Dim IntAmFlag As Boolean = False
        Dim Flag43BAM As Boolean = False
        Dim FlagExciseAM As Boolean = False
        Dim FlagRawM As Boolean = False
        Dim FlagRawF As Boolean = False

        Dim TempStr As String = ""
        ' This is the indent width for the current row, taken from the first non-blank descr1 to
        ' descr4 column. It gives 11, 13, 15 or 17 spaces, or 0 when all four are blank.
        Dim HeadSp As Double
        Dim TempRec As New Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the check after
        ' the query relies on.
        TempRec.CursorLocation = CursorLocationEnum.adUseClient
        Try
        With TempRec
            ' Val reads the leading number of the first four characters of GlYear, so a value
            ' beginning "2012" takes this branch. Before 2013, BAL rows stop below pslno 173 and
            ' PL rows below 273.
            If Val(Mid(GlYear, 1, 4)) < 2013 Then
                If TempType = "BAL" Then
                    .Open(TaxAuditCommand("select * from ret_taxauditnew where (d_type = 'BS_5' and code = ? and pslno <173) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ElseIf TempType = "PL" Then
                    .Open(TaxAuditCommand("select * from ret_taxauditnew where (d_type = 'PL_5' and code = ? and pslno <273) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ElseIf TempType = "OI" Then
                    ' OI rows are limited to those with a non-empty xmlhead in both year branches,
                    ' so every OI row yields a tag name.
                    .Open(TaxAuditCommand("select * from ret_taxauditnew where (d_type = 'OI_5' and code = ? and (xmlhead <>'')) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                End If
            Else
                If TempType = "BAL" Then
                    .Open(TaxAuditCommand("select * from ret_taxauditnew where (d_type = 'BS_5' and code = ?) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ElseIf TempType = "PL" Then
                    .Open(TaxAuditCommand("select * from ret_taxauditnew where (d_type = 'PL_5' and code = ?) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ElseIf TempType = "OI" Then
                    .Open(TaxAuditCommand("select * from ret_taxauditnew where (d_type = 'OI_5' and code = ? and (xmlhead <>'')) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                End If
            End If
            ' If none of the three TempType values matched, no query was opened here.
            If .RecordCount > 0 Then
                .MoveFirst()
                Do While .EOF = False
                    TempStr = ""
                    HeadSp = 0
                    ' Only the first non-blank description column counts. A row with both descr1
                    ' and descr2 filled gets indent 11.
                    If TempRec("descr1").Value & "" <> "" Then
                        HeadSp = 11
                    ElseIf TempRec("descr2").Value & "" <> "" Then
                        HeadSp = 13
                    ElseIf TempRec("descr3").Value & "" <> "" Then
                        HeadSp = 15
                    ElseIf TempRec("descr4").Value & "" <> "" Then
                        HeadSp = 17
                    End If
                    ' OI14A is only ever set to True here, never reset, so it keeps that value
                    ' after this call returns.
                    If TempRec("xmlhead").Value & "" = "AmountOfExpDisAllwUs14A" Then OI14A = True
                    ' From 2017 on, fixed zero-valued elements are written immediately before the
                    ' rows they must precede, without indentation or parind.
                    If Val(Mid(GlYear, 1, 4)) >= 2017 And TempType = "OI" Then
                        If TempRec("xmlhead").Value & "" = "NonComp40aiiiChapXVIIBAmt" Then
                            StrmWriterV.WriteLine("<NonComp40aibChapXVIIBAmt>0</NonComp40aibChapXVIIBAmt>")
                        End If
                        If TempRec("xmlhead").Value & "" = "ProfTaxAmtUs41" Then
                            StrmWriterV.WriteLine("<DeemedProfUs33AB>0</DeemedProfUs33AB>")
                            StrmWriterV.WriteLine("<DeemedProfUs33ABA>0</DeemedProfUs33ABA>")
                            StrmWriterV.WriteLine("<DeemedProfUs33AC>0</DeemedProfUs33AC>")
                        End If
                    End If
                    ' At this point TempStr is only the indented opening tag. The branches below
                    ' either complete it with a value and closing tag, or leave it open as a group
                    ' start.
                    TempStr = Space(HeadSp) & "<" & Trim(TempRec("xmlhead").Value & "") & ">"
                    ' A row is a leaf when its fig column reads as False, or when its xmlhead
                    ' matches one of the listed names or prefixes. Prefix tests such as the first
                    ' 3 characters equal to "TOT" make every total tag a leaf, whatever the fig
                    ' column holds.
                    If (TempRec("fig").Value & "" = False) Or UCase(Trim(TempRec("xmlhead").Value & "")) = UCase("InterestExpdr") Or UCase(Trim(TempRec("xmlhead").Value & "")) = UCase("BadDebt") Or UCase(Trim(TempRec("xmlhead").Value & "")) = UCase("OpeningStock") Or UCase(Trim(TempRec("xmlhead").Value & "")) = UCase("OtherExpenses") Or UCase(Strings.Left(Trim(TempRec("xmlhead").Value & ""), 22)) = UCase("OperatingRevenueTotAmt") Or UCase(Strings.Left(Trim(TempRec("xmlhead").Value & ""), 16)) = UCase("BusinessReceipts") Or UCase(Strings.Left(Trim(TempRec("xmlhead").Value & ""), 13)) = UCase("MiscOthIncome") Or UCase(Strings.Left(Trim(TempRec("xmlhead").Value & ""), 3)) = "TOT" Or UCase(Trim(TempRec("xmlhead").Value & "")) = "NETBLOCK" Or UCase(Trim(TempRec("xmlhead").Value & "")) = "PBT" Or UCase(Trim(TempRec("xmlhead").Value & "")) = "PBIDTA" Or UCase(Trim(TempRec("xmlhead").Value & "")) = "PROFITAFTERTAX" Or UCase(Trim(TempRec("xmlhead").Value & "")) = "AMTAVLAPPR" Or UCase(Trim(TempRec("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") Or UCase(Trim(TempRec("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim(TempRec("xmlhead").Value & "")) = UCase("NetProfit") Then
                        ' This tag keeps the raw figure text instead of Val, so a non-numeric
                        ' answer survives into the output.
                        If Trim(TempStr) = "<AnyCompPaidToNonRes>" Then
                            TempStr = TempStr & TempRec("figure").Value & "" & "</" & Trim(TempRec("xmlhead").Value & "") & ">"
                        Else
                            If TempType = "OI" Then
                                ' For OI, a zero stock valuation is written as 2, and
                                ' ChngStockValMetFlg maps 0 to N and 1 to Y. Any other value falls
                                ' through to the numeric figure.
                                If (Trim(TempStr) = "<ValRawMaterial>" Or Trim(TempStr) = "<ValFinishedGoods>") And Val(TempRec("figure").Value & "") = 0 Then
                                    TempStr = TempStr & "2" + "</" + Trim(TempRec("xmlhead").Value & "") + ">"
                                ElseIf TempType = "OI" And Trim(TempStr) = "<ChngStockValMetFlg>" And Val(TempRec("figure").Value & "") = 0 Then
                                    TempStr = TempStr & "N" + "</" + Trim(TempRec("xmlhead").Value & "") + ">"
                                ElseIf TempType = "OI" And Trim(TempStr) = "<ChngStockValMetFlg>" And Val(TempRec("figure").Value & "") = 1 Then
                                    TempStr = TempStr & "Y" + "</" + Trim(TempRec("xmlhead").Value & "") + ">"
                                Else
                                    TempStr = TempStr & Val(TempRec("figure").Value & "") & "</" + Trim(TempRec("xmlhead").Value & "") + ">"
                                End If
                            Else
                                ' Val turns a blank or non-numeric figure into 0, so such rows
                                ' print 0.
                                TempStr = TempStr & Val(TempRec("figure").Value & "") & "</" + Trim(TempRec("xmlhead").Value & "") + ">"
                            End If
                        End If
                    Else
                        ' A non-leaf row writes nothing closing now. Its closing tag waits in the
                        ' slot for its level until a headbreak row at the next deeper level writes
                        ' it.
                        If Trim(TempRec("descr1").Value & "") <> "" Then
                            strIndent = "           </" + Trim(TempRec("xmlhead").Value & "") + ">"
                        ElseIf Trim(TempRec("descr2").Value & "") <> "" Then
                            strIndentt = "             </" + Trim(TempRec("xmlhead").Value & "") + ">"
                        ElseIf Trim(TempRec("descr3").Value & "") <> "" Then
                            strIndentttt = "               </" + Trim(TempRec("xmlhead").Value & "") + ">"
                        ElseIf Trim(TempRec("descr4").Value & "") <> "" Then
                            strIndenttttt = "                 </" + Trim(TempRec("xmlhead").Value & "") + ">"
                        End If
                    End If
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        ' InStr returns a position and a True comparison is -1, so position And -1
                        ' keeps the position. A False comparison gives 0. For example, position 12
                        ' And True is 12, which is non-zero; any position And False is 0. The same
                        ' test recurs below.
                        If (InStr(1, TempStr, "<MiscExpndr>", vbTextCompare) And TempType = "BAL") <> 0 Then
                            StrmWriterV.WriteLine("           <MiscAdjust>")
                        End If
                    End If
                    ' This closes the DutyTaxPay wrapper opened after the Purchases row, before
                    ' the Freight row is written, and drops the two-space prefix.
                    If (InStr(1, TempStr, "<Freight>", vbTextCompare) And TempType = "PL") <> 0 Then
                        StrmWriterV.WriteLine("           </DutyTaxPay>")
                        FlagRawM = False
                        parind = ""
                    End If
                    ' From the AmtDisallUs40 row on, lines are written with their first two
                    ' characters removed, shifting them left by two. This lasts until a level-13
                    ' headbreak writes the closing AmtDisallUs40 tag.
                    If (InStr(1, TempStr, "<AmtDisallUs40>", vbTextCompare) And TempType = "OI") <> 0 Then
                        IntAmFlag = True
                    End If
                    If IntAmFlag = True Then
                        ' Only AmtDisallUs40PyNowAll keeps its full indentation while the flag is
                        ' set.
                        If (InStr(1, TempStr, "<AmtDisallUs40PyNowAll>", vbTextCompare) And TempType = "OI") <> 0 Then
                            StrmWriterV.WriteLine(TempStr)
                        Else
                            StrmWriterV.WriteLine(Mid(TempStr, 3))
                        End If
                    ElseIf (InStr(1, TempStr, "<MethodOfAcct>", vbTextCompare) And TempType = "OI") <> 0 Then
                        ' The MethodOfAcct row is not written itself. Instead, the first two OI_5
                        ' rows by slno supply the method and the change flag.
                        Dim TempRec1 As New ADODB.Recordset
                        TempRec1.Open(TaxAuditCommand("select * from ret_taxauditnew where code = ? and d_type = 'OI_5' and slno < 3 order by slno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        Try
                        With TempRec1
                            If .RecordCount > 0 Then
                                .MoveFirst()
                                ' A null or any value other than "Cash System" is written as MERC,
                                ' and anything other than "Yes" as N. With no rows at all, both
                                ' defaults are written.
                                If Not IsDBNull(TempRec1.Fields("Figure").Value) Then
                                    If TempRec1.Fields("Figure").Value = "Cash System" Then
                                        StrmWriterV.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                                    Else
                                        StrmWriterV.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                    End If
                                Else
                                    StrmWriterV.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                                .MoveNext()
                                ' AndAlso stops the Figure read when the first row was the only
                                ' one.
                                If Not .EOF AndAlso Not IsDBNull(TempRec1.Fields("Figure").Value) Then
                                    If TempRec1.Fields("Figure").Value = "Yes" Then
                                        StrmWriterV.WriteLine("           <ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                    Else
                                        StrmWriterV.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                    End If
                                Else
                                    StrmWriterV.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                StrmWriterV.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                StrmWriterV.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                            .Close()
                        End With
                        Finally
                            If TempRec1.State = ObjectStateEnum.adStateOpen Then TempRec1.Close()
                        End Try
                        ' This MoveNext acts on the outer recordset, so the row after MethodOfAcct
                        ' is skipped. Together with the loop's own MoveNext, two rows are
                        ' consumed. The checks further down then read the advanced row.
                        TempRec1 = Nothing
                        .MoveNext()
                    ElseIf Mid(Trim(TempStr), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        ' The amount is cut from between the tags of the trimmed line. For
                        ' "<Amount1>500</Amount1>", TempCnt is 9 and TagCnt is 13, so Mid takes
                        ' 13-9-1=3 characters from position 10, giving "500".
                        TempCnt = Len("<OperatingRevenueAmt>")
                        TagCnt = InStr(Trim(TempStr), "</OperatingRevenueAmt>", vbTextCompare)
                        ' A group row has no closing tag, so InStr returns 0 and the row is
                        ' dropped here. A zero amount is also dropped, so only non-zero items get
                        ' a detail block.
                        If TagCnt > TempCnt Then
                            If Val(Mid(Trim(TempStr), TempCnt + 1, TagCnt - TempCnt - 1)) <> 0 Then
                                StrmWriterV.WriteLine(parind & "<OtherOperatingRevenueDtls>")
                                ' "__" counts as blank, so the generic name is used. Names go
                                ' through SecurityElement.Escape so that characters such as & and
                                ' < stay valid XML.
                                If Trim(TempRec("descr3").Value & "") <> "" And Trim(TempRec("descr3").Value & "") <> "__" Then
                                    StrmWriterV.WriteLine(parind & "<OperatingRevenueName>" + System.Security.SecurityElement.Escape(Trim(TempRec("descr3").Value & "")) & "</OperatingRevenueName>")
                                Else
                                    StrmWriterV.WriteLine(parind & "<OperatingRevenueName>Others</OperatingRevenueName>")
                                End If
                                StrmWriterV.WriteLine(parind & TempStr)
                                StrmWriterV.WriteLine(parind & "</OtherOperatingRevenueDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(TempStr), 1, Len("<Amount1>")) = "<Amount1>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        TempCnt = Len("<Amount1>")
                        TagCnt = InStr(Trim(TempStr), "</Amount1>", vbTextCompare)
                        If TagCnt > TempCnt Then
                            If Val(Mid(Trim(TempStr), TempCnt + 1, TagCnt - TempCnt - 1)) <> 0 Then
                                StrmWriterV.WriteLine(parind & "<OtherIncDtls>")
                                If Trim(TempRec("descr3").Value & "") <> "" And Trim(TempRec("descr3").Value & "") <> "__" Then
                                    StrmWriterV.WriteLine(parind & "<NatureOfIncome>" + System.Security.SecurityElement.Escape(Trim(TempRec("descr3").Value & "")) & "</NatureOfIncome>")
                                Else
                                    StrmWriterV.WriteLine(parind & "<NatureOfIncome>Others</NatureOfIncome>")
                                End If
                                ' The numbered tag is renamed to plain Amount inside its own
                                ' OtherIncDtls wrapper. Amount2 and Amount3 below follow the same
                                ' pattern with their own wrappers and name columns.
                                StrmWriterV.WriteLine(parind & Replace(TempStr, "Amount1", "Amount", , , CompareMethod.Binary))
                                StrmWriterV.WriteLine(parind & "</OtherIncDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(TempStr), 1, Len("<Amount2>")) = "<Amount2>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        TempCnt = Len("<Amount2>")
                        TagCnt = InStr(Trim(TempStr), "</Amount2>", vbTextCompare)
                        If TagCnt > TempCnt Then
                            If Val(Mid(Trim(TempStr), TempCnt + 1, TagCnt - TempCnt - 1)) <> 0 Then
                                StrmWriterV.WriteLine(parind & "<OtherExpensesDtls>")

                                If Trim(TempRec("descr2").Value & "") <> "" And Trim(TempRec("descr2").Value & "") <> "__" Then
                                    StrmWriterV.WriteLine(parind & "<ExpenseNature>" + System.Security.SecurityElement.Escape(Trim(TempRec("descr2").Value & "")) & "</ExpenseNature>")
                                Else
                                    StrmWriterV.WriteLine(parind & "<ExpenseNature>Other Expenses</ExpenseNature>")
                                End If

                                StrmWriterV.WriteLine(parind & Replace(TempStr, "Amount2", "Amount", , , CompareMethod.Binary))
                                StrmWriterV.WriteLine(parind & "</OtherExpensesDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(TempStr), 1, Len("<Amount3>")) = "<Amount3>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        TempCnt = Len("<Amount3>")
                        TagCnt = InStr(Trim(TempStr), "</Amount3>", vbTextCompare)
                        If TagCnt > TempCnt Then
                            If Val(Mid(Trim(TempStr), TempCnt + 1, TagCnt - TempCnt - 1)) <> 0 Then
                                StrmWriterV.WriteLine(parind & "<BadDebtAmtDtls>")

                                ' For bad-debt items, descr2 supplies the PAN, with a fixed
                                ' placeholder when it is blank or "__".
                                If Trim(TempRec("descr2").Value & "") <> "" And Trim(TempRec("descr2").Value & "") <> "__" Then
                                    StrmWriterV.WriteLine(parind & "<PAN>" + System.Security.SecurityElement.Escape(Trim(TempRec("descr2").Value & "")) & "</PAN>")
                                Else
                                    StrmWriterV.WriteLine(parind & "<PAN>PANNOTAVBL</PAN>")
                                End If

                                StrmWriterV.WriteLine(parind & Replace(TempStr, "Amount3", "Amount", , , CompareMethod.Binary))
                                StrmWriterV.WriteLine(parind & "</BadDebtAmtDtls>")
                            End If
                        End If
                    Else
                        ' The group tags for these three detail lists are suppressed because each
                        ' non-zero item above writes its own wrapper. Their closing tags are also
                        ' skipped at level 15.
                        If Trim(TempStr) <> "<OtherExpensesDtls>" And Trim(TempStr) <> "<OtherOperatingRevenueDtls>" And Trim(TempStr) <> "<OtherIncDtls>" Then
                            ' The rename is case-sensitive because it uses a binary comparison.
                            TempStr = Replace(TempStr, "GrossFromProfession", "PLGrossReceipts", , , CompareMethod.Binary)
                            StrmWriterV.WriteLine(parind & TempStr)
                        End If
                    End If

                    ' These wrappers open after the triggering row has been written, and later
                    ' lines get the two-space parind. The matching close comes from a level-13
                    ' headbreak while the flag is set.
                    If (InStr(1, TempStr, "<AmtDisallUs43BPyNowAll>", vbTextCompare) And TempType = "OI") <> 0 Then
                        StrmWriterV.WriteLine(Space(HeadSp) & "  <AmtUs43B>")
                        Flag43BAM = True
                        parind = "  "
                    End If

                    If (InStr(1, TempStr, "<AmtDisall43B>", vbTextCompare) And TempType = "OI") <> 0 Then
                        StrmWriterV.WriteLine(Space(HeadSp) & "  <AmtUs43B>")
                        Flag43BAM = True
                        parind = "  "
                    End If

                    If (InStr(1, TempStr, "<AmtExciseCustomsVATOutstanding>", vbTextCompare) And TempType = "OI") <> 0 Then
                        StrmWriterV.WriteLine(Space(HeadSp) & "  <ExciseCustomsVAT>")
                        FlagExciseAM = True
                        parind = "  "
                    End If

                    ' ExciseCustomsVAT opened by RatesTaxesPays is closed before the next row only
                    ' when FlagRawF is still set, so the close is written at most once.
                    If (InStr(1, TempStr, "<TotExciseCustomsVAT>", vbTextCompare) And TempType = "PL") And FlagRawF = True Then
                        StrmWriterV.WriteLine("             </ExciseCustomsVAT>")
                        FlagRawF = False
                        parind = ""
                    End If

                    ' The FundSrc and FundApply boundaries are hard-wired to the total rows, so
                    ' the group rows for these sections are not taken from the table.
                    If (InStr(1, TempStr, "<TotFundSrc>", vbTextCompare) And TempType = "BAL") <> 0 Then
                        StrmWriterV.WriteLine("       </FundSrc>")
                        StrmWriterV.WriteLine("       <FundApply>")
                    End If
                    If (InStr(1, TempStr, "<TotFundApply>", vbTextCompare) And TempType = "BAL") <> 0 Then
                        StrmWriterV.WriteLine("       </FundApply>")
                        StrmWriterV.WriteLine("       <NoBooksOfAccBS>")
                        ' The row after TotFundApply is consumed without being written.
                        .MoveNext()
                    End If
                    If (InStr(1, TempStr, "<TotMiscAdjust>", vbTextCompare) And TempType = "BAL") And Val(Mid(GlYear, 1, 4)) < 2013 <> 0 Then
                        StrmWriterV.WriteLine("           </MiscAdjust>")
                    End If
                    If (InStr(1, TempStr, "<TotCreditsToPL>", vbTextCompare) And TempType = "PL") <> 0 Then
                        StrmWriterV.WriteLine("       </CreditsToPL>")
                        StrmWriterV.WriteLine("       <DebitsToPL>")
                        StrmWriterV.WriteLine("       <DebitPlAcnt>")
                    End If
                    ' DutyTaxPay opens after the Purchases row and closes when the Freight row
                    ' arrives, as handled above.
                    If (InStr(1, TempStr, "<Purchases>", vbTextCompare) And TempType = "PL") <> 0 Then
                        StrmWriterV.WriteLine("           <DutyTaxPay>")
                        FlagRawM = True
                        parind = "  "
                    End If
                    If (InStr(1, TempStr, "<RatesTaxesPays>", vbTextCompare) And TempType = "PL") <> 0 Then
                        StrmWriterV.WriteLine("             <ExciseCustomsVAT>")
                        FlagRawF = True
                        parind = "  "
                    End If
                    ' PBT ends the debit block and opens TaxProvAppr. PartnerAccBalTrf later
                    ' closes it along with DebitsToPL.
                    If (InStr(1, TempStr, "<PBT>", vbTextCompare) And TempType = "PL") <> 0 Then
                        StrmWriterV.WriteLine("       </DebitPlAcnt>")
                        StrmWriterV.WriteLine("       <TaxProvAppr>")
                    End If
                    If (InStr(1, TempStr, "<AmtAvlAppr>", vbTextCompare) And TempType = "PL") And Val(Mid(GlYear, 1, 4)) >= 2013 <> 0 Then
                        StrmWriterV.WriteLine("       <Appropriations>")
                    End If
                    If (InStr(1, TempStr, "<TrfToReserves>", vbTextCompare) And TempType = "PL") And Val(Mid(GlYear, 1, 4)) >= 2013 <> 0 Then
                        StrmWriterV.WriteLine("       </Appropriations>")
                    End If
                    If (InStr(1, TempStr, "<PartnerAccBalTrf>", vbTextCompare) And TempType = "PL") <> 0 Then
                        StrmWriterV.WriteLine("       </TaxProvAppr>")
                        StrmWriterV.WriteLine("       </DebitsToPL>")
                        StrmWriterV.WriteLine("       <NoBooksOfAccPL>")
                        ' As with TotFundApply, the next row is skipped.
                        .MoveNext()
                    End If
                    ' The close of NoBooksOfAccPL moves from NetProfit to TotBusinessProfession
                    ' from 2017, which matches the extra rows present in later years.
                    If (InStr(1, TempStr, "<NetProfit>", vbTextCompare) And TempType = "PL") And Val(Mid(GlYear, 1, 4)) < 2017 <> 0 Then
                        StrmWriterV.WriteLine("       </NoBooksOfAccPL>")
                    End If
                    If (InStr(1, TempStr, "<TotBusinessProfession>", vbTextCompare) And TempType = "PL") And Val(Mid(GlYear, 1, 4)) >= 2017 <> 0 Then
                        StrmWriterV.WriteLine("       </NoBooksOfAccPL>")
                    End If
                    If (InStr(1, TempStr, "<SecuritiesPaidAmt>", vbTextCompare) And TempType = "OI") And Val(Mid(GlYear, 1, 4)) >= 2019 <> 0 Then
                        StrmWriterV.WriteLine("<MrktLossOthExpLossICDS>0</MrktLossOthExpLossICDS>")
                    End If
                    ' A headbreak closes the group enclosing the current row. The closing tag
                    ' written is the one stored for the level above the row's own indent.
                    If TempRec("headbreak").Value & "" = True Then
                        ' Open wrappers are checked in a fixed order: AmtDisallUs40, then
                        ' AmtUs43B, then ExciseCustomsVAT. Only the first one still open is closed
                        ' on this row.
                        If HeadSp = 13 Then
                            If IntAmFlag = True Then
                                IntAmFlag = False
                                StrmWriterV.WriteLine("           </AmtDisallUs40>")
                            ElseIf Flag43BAM = True Then
                                Flag43BAM = False
                                StrmWriterV.WriteLine(Space(HeadSp) & "  </AmtUs43B>")
                                ' After closing the 43B wrapper, the stored level-11 tag also
                                ' closes its parent group.
                                StrmWriterV.WriteLine(strIndent)
                                parind = ""
                            ElseIf FlagExciseAM = True Then
                                FlagExciseAM = False
                                StrmWriterV.WriteLine(Space(HeadSp) & "  </ExciseCustomsVAT>")
                                StrmWriterV.WriteLine(strIndent)
                                parind = ""
                            ElseIf FlagRawM = True Or FlagRawF = True Then
                                ' Inside DutyTaxPay or ExciseCustomsVAT, the parent's closing tag
                                ' gets the extra two spaces, and the wrapper stays open.
                                StrmWriterV.WriteLine("  " & strIndent)
                            Else
                                ' From 2013, a headbreak on BadDebt closes BadDebtDtls in place of
                                ' the stored tag.
                                If (Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(TempStr), 1, Len("<BadDebt>")) = "<BadDebt>") Then
                                    StrmWriterV.WriteLine("             </BadDebtDtls>")
                                Else
                                    StrmWriterV.WriteLine(strIndent)
                                End If
                            End If
                        ElseIf HeadSp = 15 Then
                            If Trim(strIndentt) <> "</OtherIncDtls>" And Trim(strIndentt) <> "</OtherOperatingRevenueDtls>" Then
                                StrmWriterV.WriteLine(strIndentt)
                                ' From 2013, the employee-count group is followed by the close of
                                ' AmtDisallUs36.
                                If (Trim(strIndentt) = "</NoOfEmployeesEmployed>" And Val(Mid(GlYear, 1, 4)) >= 2013) Then
                                    StrmWriterV.WriteLine("           </AmtDisallUs36>")
                                End If
                            End If
                        ElseIf HeadSp = 17 Then
                            ' From 2013, the sundry-creditors total closes the detail list instead
                            ' of the stored level-15 tag.
                            If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(TempStr), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                                StrmWriterV.WriteLine("                 </SundryCreditorDtls>")
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(TempStr), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                                StrmWriterV.WriteLine(strIndentttt)
                                StrmWriterV.WriteLine("             </LoanAdv>")
                            Else
                                StrmWriterV.WriteLine(strIndentttt)
                            End If
                        Else
                            ' Headbreaks at indent 11 or 0 write a close only for the stock rows.
                            ' Any other row at these levels writes nothing.
                            If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(TempStr), 1, Len("<ClosingStock>")) = "<ClosingStock>" Then
                                StrmWriterV.WriteLine("</ClosingStockDtls>")
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(TempStr), 1, Len("<OpeningStock>")) = "<OpeningStock>" Then
                                StrmWriterV.WriteLine("</OpeningStockDtls>")
                            End If
                        End If
                    End If
                    ' This is the loop's only regular advance. The extra MoveNext calls above mean
                    ' some rows are never examined.
                    .MoveNext()
                Loop
            End If
            ' Closing here leaves State not open, so the Finally check does not close the
            ' recordset twice.
            .Close()
        End With
        Finally
            If TempRec.State = ObjectStateEnum.adStateOpen Then TempRec.Close()
            ' Closing the writer flushes buffered lines to the file and releases the append
            ' stream, even when an exception stopped the loop.
            StrmWriterV.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Every query passed in has exactly one "?" placeholder, and this single parameter fills it.
    ''' </summary>
    Private Function TaxAuditCommand(ByVal SqlText As String) As ADODB.Command
        Dim TaxCmd As New ADODB.Command
        ' The command carries the connection con, so Open calls that pass it need no connection
        ' argument.
        TaxCmd.ActiveConnection = con
        TaxCmd.CommandText = SqlText
        ' A variable-length parameter needs a size above zero, so Math.Max keeps it at 1 when the
        ' trimmed Glcode is empty. A code such as " A12 " is sent as "A12" with size 3.
        TaxCmd.Parameters.Append(TaxCmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(Trim(Glcode)), 1), Trim(Glcode)))
        Return TaxCmd
    End Function

End Class
