' Builds XML text for one code (Glcode) from the ret_taxauditnew rows of one section and appends
' it, line by line, to the file at ClientPath with "_Dup" added. Rows are read in pslno order.
' Each non-blank xmlhead becomes an element indented by which descr column is filled, and is
' either closed at once with its figure or left open, with its closing tag held until a later
' headbreak row one level deeper. Particular tag names met in the running text open or close
' wrapper elements, pull detail lines from the efile table, or skip rows, and the start year in
' GlYear switches between layouts. State carried across rows lives in the pending-closing-tag
' strings, the Spaces_03 indent prefix and the wrapper flags.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.IO
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' TempType picks the section: "BAL", "PL" and "OI" each select their own d_type rows, and any
    ''' other value leaves rs unopened. Glcode, GlYear, con and ClientPath are read from the form.
    ''' GlYear's first four characters give the year used in every year test below, e.g. "2019-20"
    ''' gives 2019.
    ''' </summary>
    Public Sub F_BSXML_2019(ByVal TempType As String)
        Dim MA As Boolean
        Dim TA As Boolean
        Dim PL As Boolean
        Dim blnExciseCustomsVATHead As Boolean
        ' FCnt holds the length of an opening tag and tfig the position of its closing tag, so the
        ' text between them is the figure that gets tested for zero.
        Dim FCnt As Integer
        Dim tfig As Integer
        ' Append mode creates the file if needed and adds to its end, so output from earlier calls
        ' stays in place; the writer is closed in Finally, which also closes this stream.
        Dim fobj As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim ObjWriter As New System.IO.StreamWriter(fobj)
        Try
        Dim blnDisallUs40Applied, blnAmtUs43BApplied, blnExciseCustomsVATApp, blnAmtCapExpdr As Boolean
        ' Spaces, Spaces_05 and Spaces_07 each hold the last pending closing tag for rows at 11,
        ' 13 and 15 spaces of indentation. Each is written later, when a headbreak row one level
        ' deeper closes the group. Spaces_03 is an extra prefix: two spaces while an AmtUs43B or
        ' ExciseCustomsVAT wrapper is open, empty otherwise.
        Dim Spaces As String
        Dim Spaces_05 As String
        Dim Spaces_07 As String
        Dim Spaces_09 As String
        Dim Spaces_03 As String
        Dim blnCapLoanAdvApplied As Boolean
        Dim blnTotExciseCustomsVAT As Boolean
        Dim tVar As String
        ' i is the indentation width for the current row: 11, 13, 15 or 17 depending on the first
        ' non-empty descr column, or 0 when none is filled.
        Dim i As Double
        Dim rs As New Recordset
        ' A client-side cursor gives an exact RecordCount, which the test below relies on to
        ' decide whether there is anything to walk.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        If TempType = "BAL" Then
            ' Single quotes in Glcode are doubled so the code can sit inside the SQL string
            ' literal; pslno order becomes the output order of the XML.
            rs.Open("select * from ret_taxauditnew where (d_type = 'BS_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "PL" Then
            rs.Open("select * from ret_taxauditnew where (d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "OI" Then
            ' Only the OI query drops blank xmlhead rows in SQL; for the other sections the loop
            ' skips them instead.
            rs.Open("select * from ret_taxauditnew where (d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        End If
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While Not rs.EOF
                ' Rows with a blank xmlhead produce nothing and only advance the cursor.
                If Trim(rs.Fields("xmlhead").Value & "") <> "" Then
                    If Trim(rs.Fields("xmlhead").Value & "") = "ManufacturingAccount" Then
                        MA = True
                        TA = False
                        PL = False
                    ElseIf Trim(rs.Fields("xmlhead").Value & "") = "TradingAccount" Then
                        MA = False
                        TA = True
                        PL = False
                    ElseIf Trim(rs.Fields("xmlhead").Value & "") = "GrossProfitFrmBusProf" Then
                        MA = False
                        TA = False
                        PL = True
                    End If
                    ' Some slno values bracket groups directly. 190 opens DutyTaxPay, and 8028
                    ' closes it before the row's own element. 241 opens ExciseCustomsVAT and sets
                    ' blnExciseCustomsVATHead, so that the matching TotExciseCustomsVAT headbreak
                    ' can close it.
                    Select Case Val(rs.Fields("slno").Value & "")
                        Case 190
                            ObjWriter.WriteLine("<DutyTaxPay>")
                        Case 8028
                            ObjWriter.WriteLine("</DutyTaxPay>")
                        Case 241
                            ObjWriter.WriteLine("<ExciseCustomsVAT>")
                            blnExciseCustomsVATHead = True
                    End Select
                    tVar = ""
                    i = 0
                    ' The first filled descr column sets the depth; e.g. a row with only descr2
                    ' filled and xmlhead Abc gives tVar as 13 spaces followed by <Abc>.
                    If rs.Fields("descr1").Value & "" <> "" Then
                        i = 11
                    ElseIf rs.Fields("descr2").Value & "" <> "" Then
                        i = 13
                    ElseIf rs.Fields("descr3").Value & "" <> "" Then
                        i = 15
                    ElseIf rs.Fields("descr4").Value & "" <> "" Then
                        i = 17
                    End If
                    tVar = Space(i) & "<" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                    ' When the figure is non-zero, this row writes the efile BD1 lines as stored
                    ' text, in numeric txt1 order. Either way tVar is then cleared, so the row
                    ' contributes no element of its own.
                    If Trim(tVar) = "<OthersWherePANNotAvlble>" Then
                        Dim rst1 As New Recordset
                        rst1.CursorLocation = CursorLocationEnum.adUseClient
                        If Val(rs.Fields("figure").Value & "") = 0 Then
                            tVar = ""
                        Else
                            rst1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BD1' order  by val(txt1)", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                            If rst1.RecordCount > 0 Then
                                rst1.MoveFirst()
                                Do While Not rst1.EOF
                                    ObjWriter.WriteLine(rst1.Fields("txtmem").Value)
                                    rst1.MoveNext()
                                Loop
                            End If
                            rst1.Close()
                            tVar = ""
                        End If
                    End If
                    ' A row is a leaf, closed on the same line with its figure, when its fig
                    ' column converts to False or its xmlhead is one of these totals or starts
                    ' with BusinessReceipts, MiscOthIncome or TOT (in any case). Every other row
                    ' opens a group whose closing tag is held for later.
                    If rs.Fields("fig").Value & "" = False Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("OperatingRevenueTotal")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("GrossProfitTrnsfFrmTrdAcc")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("GrossProfitFrmBusProf")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("GoodsCostPrdcdFrmMA")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("TardingAccTotCred")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("SalesGrossReceiptsTotal")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("CostOfGoodsPrdcd")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("ClsngStckTotal")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("DirectExpenses")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("OpngInvntryTotal")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("InterestExpdr")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("BadDebt")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("OtherExpenses")) Or (UCase(Strings.Left(Trim(rs.Fields("xmlhead").Value & ""), 16)) = UCase("BusinessReceipts")) Or (UCase(Strings.Left(Trim(rs.Fields("xmlhead").Value & ""), 13)) = UCase("MiscOthIncome")) Or (UCase(Strings.Left(Trim(rs.Fields("xmlhead").Value & ""), 3)) = "TOT") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = "NETBLOCK") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = "PBT") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = "PBIDTA") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = "AMTAVLAPPR") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("NetProfit")) Then
                        ' AnyCompPaidToNonRes keeps the stored figure text as is. Every other leaf
                        ' passes its figure through Val, so "1234.50" becomes 1234.5 and a blank
                        ' figure becomes 0, giving e.g. <Abc>1234.5</Abc>.
                        If Trim(tVar) = "<AnyCompPaidToNonRes>" Then
                            tVar = tVar & rs.Fields("figure").Value & "" & "</" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                        ElseIf tVar <> "" Then
                            tVar = tVar & Val(rs.Fields("figure").Value & "") & "</" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                        End If
                    Else
                        ' The closing tag is stored by depth, indented to match, and replaces
                        ' whatever the previous group at that depth left there.
                        If Trim(rs.Fields("descr1").Value & "") <> "" And Trim(rs.Fields("xmlhead").Value & "") <> "" Then
                            Spaces = "           </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(rs.Fields("descr2").Value & "") <> "" Then
                            Spaces_05 = "             </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(rs.Fields("descr3").Value & "") <> "" Then
                            Spaces_07 = "               </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(rs.Fields("descr4").Value & "") <> "" Then
                            Spaces_09 = "                 </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                        End If
                    End If
                    ' Before 2013 the balance-sheet MiscExpndr row is preceded by an opening
                    ' MiscAdjust, which the TotMiscAdjust row further down closes again.
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        If (InStr(1, tVar, "<MiscExpndr>", CompareMethod.Text)) And TempType = "BAL" Then
                            ObjWriter.WriteLine("           <MiscAdjust>")
                        End If
                    End If
                    If blnDisallUs40Applied = True Then
                        If InStr(1, tVar, "<AmtDisallUs40PyNowAll>", CompareMethod.Text) And TempType = "OI" Then
                            ObjWriter.WriteLine(tVar)
                        Else
                            ' Mid from position 3 drops the first two characters of tVar, which
                            ' are two of its indentation spaces.
                            ObjWriter.WriteLine(Mid(tVar, 3))
                        End If
                    Else
                        ' In OI the MethodOfAcct row is replaced by values taken from the first
                        ' two OI_5 rows with slno below 3. A first Figure of "Cash System" gives
                        ' CASH, and anything else or null gives MERC. A second Figure of "Yes"
                        ' gives Y, otherwise N. When the query reports no records, the defaults
                        ' MERC and N are written.
                        If InStr(1, tVar, "<MethodOfAcct>", CompareMethod.Text) And TempType = "OI" Then
                            Dim GrsRec As New Recordset
                            GrsRec.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_5' and slno < 3 order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                            If GrsRec.RecordCount > 0 Then
                                GrsRec.MoveFirst()
                                If Not IsDBNull(GrsRec.Fields("Figure").Value) Then
                                    If GrsRec.Fields("Figure").Value = "Cash System" Then
                                        ObjWriter.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                                    Else
                                        ObjWriter.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                    End If
                                Else
                                    ObjWriter.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                                GrsRec.MoveNext()
                                If Not GrsRec.EOF AndAlso Not IsDBNull(GrsRec.Fields("Figure").Value) Then
                                    If GrsRec.Fields("Figure").Value = "Yes" Then
                                        ObjWriter.WriteLine("           <ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                    Else
                                        ObjWriter.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                    End If
                                Else
                                    ObjWriter.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                ObjWriter.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                ObjWriter.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                            GrsRec.Close()
                            GrsRec = Nothing
                            ' This extra MoveNext makes the field reads below in this pass use the
                            ' next row. The loop's own MoveNext then steps past that row, so it is
                            ' never written.
                            rs.MoveNext()
                        Else
                            ' From 2013 each non-zero OperatingRevenueAmt is wrapped in its own
                            ' OtherOperatingRevenueDtls block, named from descr3 (XML-escaped), or
                            ' "Others" when descr3 is blank or "__". FCnt 21 is the length of the
                            ' opening tag: for <OperatingRevenueAmt>500</OperatingRevenueAmt> the
                            ' closing tag starts at 25, so Mid from 22 for 3 characters yields
                            ' 500.
                            If ((Mid$(Trim(tVar), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>") And (Val(Mid(GlYear, 1, 4)) >= 2013)) Then
                                FCnt = 21
                                tfig = InStr(Trim(tVar), "</OperatingRevenueAmt>", CompareMethod.Text)
                                If tfig > FCnt Then
                                    If Val(Mid(Trim(tVar), FCnt + 1, tfig - FCnt - 1)) <> 0 Then
                                        ObjWriter.WriteLine(Spaces_03 & "<OtherOperatingRevenueDtls>")
                                        If Trim(rs.Fields("descr3").Value & "") <> "" And Trim(rs.Fields("descr3").Value & "") <> "__" Then
                                            ObjWriter.WriteLine(Spaces_03 & "<OperatingRevenueName>" & System.Security.SecurityElement.Escape(Trim(rs.Fields("descr3").Value & "")) & "</OperatingRevenueName>")
                                        Else
                                            ObjWriter.WriteLine(Spaces_03 & "<OperatingRevenueName>Others</OperatingRevenueName>")
                                        End If
                                        ObjWriter.WriteLine(Spaces_03 & tVar)
                                        ObjWriter.WriteLine(Spaces_03 & "</OtherOperatingRevenueDtls>")
                                    End If
                                End If
                            ElseIf (Mid(Trim(tVar), 1, Len("<OtherIncDtlsAmt>")) = "<OtherIncDtlsAmt>") Then
                                FCnt = 17
                                tfig = InStr(Trim(tVar), "</OtherIncDtlsAmt>", CompareMethod.Text)
                                If tfig > FCnt Then
                                    If Val(Mid(Trim(tVar), FCnt + 1, tfig - FCnt - 1)) <> 0 Then
                                        ObjWriter.WriteLine(Spaces_03 & "<OtherIncDtls>")
                                        ObjWriter.WriteLine(Spaces_03 & "<NatureOfIncome>Others</NatureOfIncome>")
                                        ObjWriter.WriteLine(Spaces_03 & Replace(tVar, "OtherIncDtlsAmt", "Amount"))
                                        ObjWriter.WriteLine(Spaces_03 & "</OtherIncDtls>")
                                    End If
                                Else
                                    tVar = ""
                                End If
                            ElseIf ((Mid(Trim(tVar), 1, Len("<Amount1>")) = "<Amount1>") And (Val(Mid(GlYear, 1, 4)) >= 2013)) Then
                                FCnt = 9
                                tfig = InStr(Trim(tVar), "</Amount1>", CompareMethod.Text)
                                If tfig > FCnt Then
                                    If Val(Mid(Trim(tVar), FCnt + 1, tfig - FCnt - 1)) <> 0 Then
                                        ObjWriter.WriteLine(Spaces_03 & "<OtherIncDtls>")
                                        If Trim(rs.Fields("descr3").Value & "") <> "" And Trim(rs.Fields("descr3").Value & "") <> "__" Then
                                            ObjWriter.WriteLine(Spaces_03 & "<NatureOfIncome>" & Trim(rs.Fields("descr3").Value & "") & "</NatureOfIncome>")
                                        Else
                                            ObjWriter.WriteLine(Spaces_03 & "<NatureOfIncome>Others</NatureOfIncome>")
                                        End If
                                        ObjWriter.WriteLine(Spaces_03 & Replace(tVar, "Amount1", "Amount"))
                                        ObjWriter.WriteLine(Spaces_03 & "</OtherIncDtls>")
                                    End If
                                End If
                            ElseIf ((Mid(Trim(tVar), 1, Len("<Amount2>")) = "<Amount2>") And (Val(Mid(GlYear, 1, 4)) >= 2013)) Then
                                FCnt = 9
                                tfig = InStr(Trim(tVar), "</Amount2>", CompareMethod.Text)
                                If tfig > FCnt Then
                                    If Val(Mid(Trim(tVar), FCnt + 1, tfig - FCnt - 1)) <> 0 Then
                                        ObjWriter.WriteLine(Spaces_03 & "<OtherExpensesDtls>")
                                        If Trim(rs.Fields("descr2").Value & "") <> "" And Trim(rs.Fields("descr2").Value & "") <> "__" Then
                                            ObjWriter.WriteLine(Spaces_03 & "<ExpenseNature>" & Trim(rs.Fields("descr2").Value & "") & "</ExpenseNature>")
                                        Else
                                            ObjWriter.WriteLine(Spaces_03 & "<ExpenseNature>Other Expenses</ExpenseNature>")
                                        End If
                                        ObjWriter.WriteLine(Spaces_03 & Replace(tVar, "Amount2", "Amount"))
                                        ObjWriter.WriteLine(Spaces_03 & "</OtherExpensesDtls>")
                                    End If
                                End If
                            ElseIf ((Mid(Trim(tVar), 1, Len("<Amount3>")) = "<Amount3>") And (Val(Mid(GlYear, 1, 4)) >= 2013)) Then
                                FCnt = 9
                                tfig = InStr(Trim(tVar), "</Amount3>", CompareMethod.Text)
                                If tfig > FCnt Then
                                    If Val(Mid(Trim(tVar), FCnt + 1, tfig - FCnt - 1)) <> 0 Then
                                        ObjWriter.WriteLine(Spaces_03 & "<BadDebtAmtDtls>")
                                        If Trim(rs.Fields("descr2").Value & "") <> "" And Trim(rs.Fields("descr2").Value & "") <> "__" Then
                                            ObjWriter.WriteLine(Spaces_03 & "<PAN>" & Trim(rs.Fields("descr2").Value & "") & "</PAN>")
                                        Else
                                            ObjWriter.WriteLine(Spaces_03 & "<PAN>PANNOTAVBL</PAN>")
                                        End If
                                        ObjWriter.WriteLine(Spaces_03 & Replace(tVar, "Amount3", "Amount"))
                                        ObjWriter.WriteLine(Spaces_03 & "</BadDebtAmtDtls>")
                                    End If
                                End If
                            Else
                                ' The bare opening tags of the three detail wrappers are not
                                ' written, since the branches above write one wrapper per amount.
                                If Trim(tVar) <> "<OtherExpensesDtls>" And Trim(tVar) <> "<OtherOperatingRevenueDtls>" And Trim(tVar) <> "<OtherIncDtls>" Then
                                    ObjWriter.WriteLine(Spaces_03 & tVar)
                                End If
                            End If
                        End If
                    End If
                    ' Each InStr position is combined bitwise with the Boolean comparison (True is
                    ' -1), so the condition holds when the tag occurs anywhere in tVar and the
                    ' section matches. In OI these rows open an AmtUs43B wrapper two spaces deeper
                    ' than the row. Spaces_03 then indents what follows until the depth-13
                    ' headbreak closes the wrapper.
                    If InStr(1, tVar, "<AmtDisallUs43BPyNowAll>", CompareMethod.Text) And TempType = "OI" Then
                        ObjWriter.WriteLine(Space(i) & "  <AmtUs43B>")
                        blnAmtUs43BApplied = True
                        Spaces_03 = "  "
                    End If
                    If InStr(1, tVar, "<AmtDisall43B>", CompareMethod.Text) And TempType = "OI" Then
                        ObjWriter.WriteLine(Space(i) & "  <AmtUs43B>")
                        blnAmtUs43BApplied = True
                        Spaces_03 = "  "
                    End If
                    ' The same pattern applies to outstanding excise, customs and VAT amounts,
                    ' using an ExciseCustomsVAT wrapper tracked by blnExciseCustomsVATApp.
                    If InStr(1, tVar, "<AmtExciseCustomsVATOutstanding>", CompareMethod.Text) And TempType = "OI" Then
                        ObjWriter.WriteLine(Space(i) & "  <ExciseCustomsVAT>")
                        blnExciseCustomsVATApp = True
                        Spaces_03 = "  "
                    End If
                    If InStr(1, tVar, "<TotExciseCustomsVAT>", CompareMethod.Text) And TempType = "PL" And blnTotExciseCustomsVAT = True Then
                        ObjWriter.WriteLine("             </ExciseCustomsVAT>")
                        blnTotExciseCustomsVAT = False
                        Spaces_03 = ""
                    End If
                    ' In the balance sheet the TotFundSrc total ends the sources block and starts
                    ' the applications block, so these rows depend on pslno order.
                    If InStr(1, tVar, "<TotFundSrc>", CompareMethod.Text) And TempType = "BAL" Then
                        ObjWriter.WriteLine("       </FundSrc>")
                        ObjWriter.WriteLine("       <FundApply>")
                    End If

                    ' After TotFundApply the balance sheet moves on to NoBooksOfAccBS. The next
                    ' row is consumed here, so the loop's MoveNext skips it.
                    If InStr(1, tVar, "<TotFundApply>", CompareMethod.Text) And TempType = "BAL" Then
                        ObjWriter.WriteLine("       </FundApply>")
                        ObjWriter.WriteLine("       <NoBooksOfAccBS>")
                        rs.MoveNext()
                    End If
                    If InStr(1, tVar, "<TotMiscAdjust>", CompareMethod.Text) And TempType = "BAL" And Val(Mid(GlYear, 1, 4)) < 2013 Then
                        ObjWriter.WriteLine("           </MiscAdjust>")
                    End If
                    ' The profit-and-loss blocks are chained by totals. TotCreditsToPL opens
                    ' DebitsToPL and DebitPlAcnt. The PBT leaf, matched by its closing tag so only
                    ' a row that wrote a figure counts, switches to TaxProvAppr. AmtAvlAppr and
                    ' TotAppropriations bracket Appropriations.
                    If InStr(1, tVar, "<TotCreditsToPL>", CompareMethod.Text) And TempType = "PL" Then
                        ObjWriter.WriteLine("       </CreditsToPL>")
                        ObjWriter.WriteLine("       <DebitsToPL>")
                        ObjWriter.WriteLine("       <DebitPlAcnt>")
                    End If
                    If InStr(1, tVar, "</PBT>", CompareMethod.Text) And TempType = "PL" Then
                        ObjWriter.WriteLine("       </DebitPlAcnt>")
                        ObjWriter.WriteLine("       <TaxProvAppr>")
                    End If
                    If InStr(1, tVar, "<AmtAvlAppr>", CompareMethod.Text) And TempType = "PL" Then
                        ObjWriter.WriteLine("       <Appropriations>")
                    End If

                    If InStr(1, tVar, "<TotAppropriations>", CompareMethod.Text) And TempType = "PL" Then
                        ObjWriter.WriteLine("       </Appropriations>")
                    End If
                    ' PartnerAccBalTrf ends the debits side, writes three fixed zero
                    ' presumptive-income elements and opens NoBooksOfAccPL. It also consumes the
                    ' next row, so that row is not written.
                    If InStr(1, tVar, "<PartnerAccBalTrf>", CompareMethod.Text) And TempType = "PL" Then
                        ObjWriter.WriteLine("       </TaxProvAppr>")
                        ObjWriter.WriteLine("       </DebitsToPL>")
                        ObjWriter.WriteLine("<TotalNumOfMonths>0</TotalNumOfMonths>")
                        ObjWriter.WriteLine("<TotalPrsumptvIncUs44EGoods>0</TotalPrsumptvIncUs44EGoods>")
                        ObjWriter.WriteLine("<TotalPrsumptvIncUs44E>0</TotalPrsumptvIncUs44E>")
                        ObjWriter.WriteLine("       <NoBooksOfAccPL>")
                        rs.MoveNext()
                    End If
                    ' NoBooksOfAccPL is closed at NetProfit only for start years before 2017 or
                    ' from 2019 onward, so 2017 and 2018 leave it open at this point.
                    If InStr(1, tVar, "<NetProfit>", CompareMethod.Text) And TempType = "PL" And (Val(Mid(GlYear, 1, 4)) < 2017 Or Val(Mid(GlYear, 1, 4)) >= 2019) Then
                        ObjWriter.WriteLine("       </NoBooksOfAccPL>")
                    End If
                    ' A headbreak row closes the group one level shallower than itself. Depth 13
                    ' writes the pending depth-11 closing, or closes the open wrapper, depth 15
                    ' writes Spaces_05, and depth 17 writes Spaces_07. Rows at depth 0 or 11 close
                    ' nothing here.
                    If rs.Fields("headbreak").Value & "" = True Then
                        If i = 13 Then
                            If blnDisallUs40Applied = True Then
                                blnDisallUs40Applied = False
                                ObjWriter.WriteLine("           </AmtDisallUs40>")
                            ElseIf blnAmtUs43BApplied = True Then
                                blnAmtUs43BApplied = False
                                ObjWriter.WriteLine(Space(i) & "  </AmtUs43B>")
                                ObjWriter.WriteLine(Spaces)
                                Spaces_03 = ""
                            ElseIf blnExciseCustomsVATApp = True Then
                                blnExciseCustomsVATApp = False
                                ObjWriter.WriteLine(Space(i) & "  </ExciseCustomsVAT>")
                                ObjWriter.WriteLine(Spaces)
                                Spaces_03 = ""
                            ElseIf blnCapLoanAdvApplied = True Or blnAmtCapExpdr = True Then
                                ObjWriter.WriteLine("  " & Spaces)
                            Else
                                ' From 2013 a BadDebt headbreak closes BadDebtDtls instead of the
                                ' pending group tag.
                                If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid$(Trim(tVar), 1, Len("<BadDebt>")) = "<BadDebt>" Then
                                    ObjWriter.WriteLine("             </BadDebtDtls>")
                                Else
                                    ' A TotExciseCustomsVAT headbreak closes the ExciseCustomsVAT
                                    ' opened at slno 241 before writing the pending closing, and
                                    ' it clears the flag so the wrapper is closed only once.
                                    If InStr(tVar, "TotExciseCustomsVAT", CompareMethod.Text) > 0 And blnExciseCustomsVATHead Then
                                        ObjWriter.WriteLine("</ExciseCustomsVAT>")
                                        blnExciseCustomsVATHead = False
                                    End If
                                    ObjWriter.WriteLine(Spaces)
                                End If
                            End If

                        ElseIf i = 15 Then
                            ' The two detail-wrapper closings are not written here, because each
                            ' amount already carried its own wrapper.
                            If Trim(Spaces_05) <> "</OtherIncDtls>" And Trim(Spaces_05) <> "</OtherOperatingRevenueDtls>" Then
                                ObjWriter.WriteLine(Spaces_05)
                                If Trim(Spaces_05) = "</NoOfEmployeesEmployed>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                    ObjWriter.WriteLine("           </AmtDisallUs36>") 'As block is separated, adding tag in excel file is not working
                                End If
                            End If

                        ElseIf i = 17 Then
                            ' From 2013 the TotalSundryCreditors headbreak closes
                            ' SundryCreditorDtls instead of the pending tag.
                            ' NotForPurposeOFBusOrProf closes LoanAdv after writing the pending
                            ' depth-15 tag.
                            If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid$(Trim(tVar), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                                ObjWriter.WriteLine("                 </SundryCreditorDtls>")
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid$(Trim(tVar), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                                ObjWriter.WriteLine(Spaces_07)
                                ObjWriter.WriteLine("             </LoanAdv>")
                            Else
                                ObjWriter.WriteLine(Spaces_07)
                            End If

                        End If
                    End If
                    ' After the PL row containing TotOthDirectExpenses, one OtherDirectExpenses
                    ' block is written for each efile PLSUB row with txt1 8031, using txt2 as the
                    ' nature and txt3 as the amount, as stored. With no such rows, a single Others
                    ' block carries the row's figure, and it is left out when that figure is zero.
                    If TempType = "PL" And InStr(rs.Fields("xmlhead").Value & "", "TotOthDirectExpenses", CompareMethod.Text) <> 0 Then
                        Dim RSPL As New Recordset
                        RSPL.CursorLocation = CursorLocationEnum.adUseClient
                        RSPL.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PLSUB' and txt1='8031'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        If RSPL.RecordCount > 0 Then
                            RSPL.MoveFirst()
                            Do While Not RSPL.EOF
                                ObjWriter.WriteLine("<OtherDirectExpenses>")
                                ObjWriter.WriteLine("<NatureOfDirectExpense>" & RSPL.Fields("txt2").Value & "" & "</NatureOfDirectExpense>")
                                ObjWriter.WriteLine("<Amount>" & RSPL.Fields("txt3").Value & "" & "</Amount>")
                                ObjWriter.WriteLine("</OtherDirectExpenses>")
                                RSPL.MoveNext()
                            Loop
                        Else
                            If Val(rs.Fields("figure").Value & "") <> 0 Then
                                ObjWriter.WriteLine("<OtherDirectExpenses>")
                                ObjWriter.WriteLine("<NatureOfDirectExpense>Others</NatureOfDirectExpense>")
                                ObjWriter.WriteLine("<Amount>" & Val(rs.Fields("figure").Value & "") & "</Amount>")
                                ObjWriter.WriteLine("</OtherDirectExpenses>")
                            End If
                        End If
                        RSPL.Close()
                        RSPL = Nothing
                    End If
                    ' From 2019, after the CreditsToPL row, the cursor is moved forward to the
                    ' TotRevenueFrmOperations row. The loop's MoveNext then steps past it, so
                    ' neither the rows in between nor that row are written. A zero
                    ' GrossProfitTrnsfFrmTrdAcc is written in their place.
                    If TempType = "PL" And Val(Mid(GlYear, 1, 4)) >= 2019 And Trim(tVar) = "<CreditsToPL>" Then
                        Do While Not rs.EOF
                            If Trim(rs.Fields("xmlhead").Value & "") = "TotRevenueFrmOperations" Then
                                Exit Do
                            End If
                            rs.MoveNext()
                        Loop
                        ObjWriter.WriteLine("<GrossProfitTrnsfFrmTrdAcc>0</GrossProfitTrnsfFrmTrdAcc>")
                    End If
                    ' Closing rows of the trading and manufacturing section are detected by
                    ' case-insensitive substring, checked in this order, so a tVar matching
                    ' several names gets only the first. GrossProfitFrmBusProf also writes two
                    ' zero intraday elements and opens PARTA_PL and CreditsToPL.
                    If InStr(tVar, "TotalDebtsManfctrngAcc", CompareMethod.Text) > 0 Then
                        ObjWriter.WriteLine("</OpeningInventory>")
                    ElseIf InStr(tVar, "ClsngStckTotal", CompareMethod.Text) > 0 Then
                        ObjWriter.WriteLine("</ClosingStock>")
                    ElseIf InStr(tVar, "CostOfGoodsPrdcd", CompareMethod.Text) > 0 Then
                        ObjWriter.WriteLine("</ManufacturingAccount>")
                    ElseIf InStr(tVar, "GrossProfitFrmBusProf", CompareMethod.Text) > 0 Then
                        ObjWriter.WriteLine("<IntradayTradingTurnOver>0</IntradayTradingTurnOver>")
                        ObjWriter.WriteLine("<IntradayTradingIncome>0</IntradayTradingIncome>")
                        ObjWriter.WriteLine("</TradingAccount>")
                        ObjWriter.WriteLine("<PARTA_PL>")
                        ObjWriter.WriteLine("<CreditsToPL>")
                    End If
                End If
                ' Every pass ends here, including passes that already advanced the cursor above.
                rs.MoveNext()
            Loop
        End If
        ' rs is closed only after the walk. The writer is flushed and closed in Finally even when
        ' a query or field read throws.
        rs.Close()
        rs = Nothing
        Finally
        ObjWriter.Close()
        End Try
    End Sub
End Class
