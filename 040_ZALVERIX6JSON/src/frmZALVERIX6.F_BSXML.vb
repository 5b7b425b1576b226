' Turns one tax-audit section (balance sheet, profit and loss, or other information) into indented
' XML lines and appends them to the file named by ClientPath plus "_Dup". Rows of ret_taxauditnew
' for the current Glcode are read in pslno order. Each row gives either a value element or the
' opening tag of a group whose closing tag is held back until a later row with headbreak set.
' Boolean flags and the AddStrap prefix carry wrapper elements (DutyTaxPay, ExciseCustomsVAT,
' AmtUs43B, AmtDisallUs40) across rows, so correct nesting depends on the rows coming in the
' expected order.
Imports System.IO

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' TempType picks the row set: "BAL" reads BS_6, "PL" reads PL_6 and "OI" reads OI_6, keeping
    ''' only OI rows with a non-empty xmlhead.
    ''' </summary>
    Sub F_BSXML(ByVal TempType As String)
        ' Append mode keeps whatever the file already holds, so each call adds its section after
        ' earlier output.
        Dim mfile As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(mfile)
        Dim DbString As String = ""
        ' DbString1 to DbString3 hold the pending closing tag of an open group at indent 11, 13
        ' and 15. They survive across rows until a headbreak row writes them.
        Dim DbString1 As String = ""
        Dim DbString2 As String = ""
        Dim DbString3 As String = ""
        Dim DbString4 As String = ""
        Dim FreightSukra As Boolean = False
        Dim AddStr575 As Boolean = False
        Dim AddStrVat As Boolean = False
        Dim AddStr57 As Boolean = False
        Dim AddStr18 As Boolean = False
        ' AddStrap is a two-space prefix put before value lines while a wrapper element is open,
        ' so they sit two columns deeper.
        Dim AddStrap As String = ""
        Dim k As Double
        Dim rsheadNew As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return a real count, which the check below relies
        ' on.
        rsheadNew.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        With rsheadNew
            If TempType = "BAL" Then
                ' Doubling single quotes keeps a Glcode that contains an apostrophe inside the SQL
                ' string literal.
                .Open("select * from ret_taxauditnew where (d_type = 'BS_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "PL" Then
                .Open("select * from ret_taxauditnew where (d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "OI" Then
                .Open("select * from ret_taxauditnew where (d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            End If
            If .RecordCount > 0 Then
                .MoveFirst()
                Do While Not .EOF
                    DbString = ""
                    k = 0
                    ' The indent depends on which description column is filled first: descr1 gives
                    ' 11 spaces, descr2 13, descr3 15, descr4 17. If none is filled, k stays 0 and
                    ' the tag starts at column zero.
                    If !descr1 & "" <> "" Then
                        k = 11
                    ElseIf !descr2 & "" <> "" Then
                        k = 13
                    ElseIf !descr3 & "" <> "" Then
                        k = 15
                    ElseIf !descr4 & "" <> "" Then
                        k = 17
                    End If

                    ' The year comes from the first four characters of GlYear, so "2017-18" gives
                    ' 2017. From that year on, the OI section gets fixed zero elements,
                    ' unindented, written just before the two named rows.
                    If Val(Mid(GlYear, 1, 4)) >= 2017 And TempType = "OI" Then
                        If !xmlhead & "" = "NonComp40aiiiChapXVIIBAmt" Then
                            sw.WriteLine("<NonComp40aibChapXVIIBAmt>0</NonComp40aibChapXVIIBAmt>")
                        End If
                        If !xmlhead & "" = "ProfTaxAmtUs41" Then
                            sw.WriteLine("<DeemedProfUs33AB>0</DeemedProfUs33AB>")
                            sw.WriteLine("<DeemedProfUs33ABA>0</DeemedProfUs33ABA>")
                            sw.WriteLine("<DeemedProfUs33AC>0</DeemedProfUs33AC>")
                        End If
                    End If

                    ' Every row starts with its opening tag. Whether it is closed on the same line
                    ' depends on the test below.
                    DbString = Space(k) & "<" & Trim((!xmlhead) & "") & ">"
                    ' A row is written as a complete value element when fig is false or when its
                    ' head is a total or computed head (any head starting with "TOT", plus the
                    ' listed names). Any other row opens a group.
                    If !fig & "" = False Or UCase(Strings.Left(Trim((!xmlhead) & ""), 3)) = "TOT" Or
                        UCase(Trim((!xmlhead) & "")) = "NETBLOCK" Or UCase(Trim((!xmlhead) & "")) = "PBT" Or
                        UCase(Trim((!xmlhead) & "")) = "PBIDTA" Or
                        UCase(Trim((!xmlhead) & "")) = "PROFITAFTERTAX" Or
                        UCase(Trim((!xmlhead) & "")) = "AMTAVLAPPR" Or
                        UCase(Trim((!xmlhead) & "")) = UCase("ProprietorAccBalTrf") Or
                        UCase(Trim((!xmlhead) & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim((!xmlhead) & "")) = UCase("BalToBalSheet") Then
                        If TempType = "OI" Then
                            ' In OI, zero figures on the stock-valuation heads are replaced by
                            ' codes: a zero valuation becomes 2, and the method-change flag
                            ' becomes N for 0 and Y for 1.
                            If (Trim(DbString) = "<ValRawMaterial>" Or Trim(DbString) = "<ValFinishedGoods>") And Val((!figure) & "") = 0 Then
                                DbString = DbString & "2</" & Trim((!xmlhead) & "") & ">"
                            ElseIf Trim(DbString) = "<ChngStockValMetFlg>" And Val((!figure) & "") = 0 Then
                                DbString = DbString & "N</" & Trim((!xmlhead) & "") & ">"
                            ElseIf Trim(DbString) = "<ChngStockValMetFlg>" And Val((!figure) & "") = 1 Then
                                DbString = DbString & "Y</" & Trim((!xmlhead) & "") & ">"
                            Else
                                DbString = DbString & Val((!figure) & "") & "</" & Trim((!xmlhead) & "") & ">"
                            End If
                        Else
                            ' Example: with k=13, xmlhead "Sales" and figure "1500.00", Val gives
                            ' 1500 and the line is thirteen spaces followed by
                            ' <Sales>1500</Sales>. An empty or non-numeric figure gives 0.
                            DbString = DbString & Val((!figure) & "") & "</" & Trim((!xmlhead) & "") & ">"
                        End If
                    Else
                        ' For a group head, only the closing tag is saved, in the slot for its
                        ' indent level. A later headbreak row on the next deeper level writes it.
                        If Trim((!descr1) & "") <> "" Then
                            DbString1 = Space(11) & "</" & Trim((!xmlhead) & "") & ">"
                        ElseIf Trim((!descr2) & "") <> "" Then
                            DbString2 = Space(13) & "</" & Trim((!xmlhead) & "") & ">"
                        ElseIf Trim((!descr3) & "") <> "" Then
                            DbString3 = Space(15) & "</" & Trim((!xmlhead) & "") & ">"
                        ElseIf Trim((!descr4) & "") <> "" Then
                            DbString4 = Space(17) & "</" & Trim((!xmlhead) & "") & ">"
                        End If
                    End If

                    ' InStr returns the match position. A nonzero position combined by And with a
                    ' True comparison stays nonzero, so each such test means "tag present and
                    ' section matches". Here MiscAdjust is opened before the MiscExpndr line and
                    ' closed after TotMiscAdjust.
                    If InStr(1, DbString, "<MiscExpndr>", vbTextCompare) And TempType = "BAL" Then
                        sw.WriteLine(Space(11) & "<MiscAdjust>")
                    End If

                    ' For every year except 2007-08, this PL head is written under the element
                    ' name AnyOtherAppr instead.
                    If InStr(1, DbString, "TaxOnDividendForEarYr", vbTextCompare) And TempType = "PL" And GlYear <> "2007-08" Then

                        sw.WriteLine(Replace(DbString, "TaxOnDividendForEarYr", "AnyOtherAppr", 1, -1, vbBinaryCompare))
                    Else
                        ' Freight closes the DutyTaxPay wrapper opened after Purchases, and the
                        ' indent prefix is dropped before Freight itself is written.
                        If InStr(1, DbString, "<Freight>", vbTextCompare) And TempType = "PL" Then
                            sw.WriteLine(Space(11) & "</DutyTaxPay>")
                            FreightSukra = False
                            AddStrap = ""
                        End If

                        If InStr(1, DbString, "<AmtDisallUs40>", vbTextCompare) And TempType = "OI" Then
                            AddStr18 = True
                        End If

                        ' While inside AmtDisallUs40, Mid(DbString, 3) removes two leading spaces,
                        ' so a k=13 line is written at 11. Only AmtDisallUs40PyNowAll keeps its
                        ' full indent. The jump skips the normal write and the MethodOfAcct
                        ' handling.
                        If AddStr18 = True Then
                            If InStr(1, DbString, "<AmtDisallUs40PyNowAll>", vbTextCompare) And TempType = "OI" Then
                                sw.WriteLine(DbString)
                            Else
                                sw.WriteLine(Mid(DbString, 3))
                            End If
                            GoTo NextStep
                        End If

                        ' MethodOfAcct is built from the first two OI rows (slno below 3) rather
                        ' than from the current row. The first row's figure "Cash System" gives
                        ' CASH and anything else MERC. The second row's figure "Yes" gives flag Y
                        ' and anything else N. With no rows, it falls back to MERC and N.
                        If InStr(1, DbString, "<MethodOfAcct>", vbTextCompare) And TempType = "OI" Then
                            Dim rs67 As New ADODB.Recordset
                            rs67.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_6' and slno < 3 order by slno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                            If rs67.RecordCount > 0 Then
                                rs67.MoveFirst()
                                If Not IsDBNull((rs67!Figure) & "") Then
                                    If Trim((rs67!Figure) & "") = "Cash System" Then
                                        sw.WriteLine(Space(11) & "<MethodOfAcct>CASH</MethodOfAcct>")
                                    Else
                                        sw.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                                    End If
                                Else
                                    sw.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                                rs67.MoveNext()
                                If Not IsDBNull((rs67!Figure) & "") Then
                                    If Trim((rs67!Figure) & "") = "Yes" Then
                                        sw.WriteLine(Space(11) & "<ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                    Else
                                        sw.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                    End If
                                Else
                                    sw.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                sw.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                                sw.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                            rs67.Close()
                            rs67 = Nothing
                            ' This extra MoveNext, together with the one at the end of the loop,
                            ' means the row right after MethodOfAcct is never written by this
                            ' loop. The headbreak test below reads that skipped row.
                            rsheadNew.MoveNext()
                        Else
                            sw.WriteLine(AddStrap & DbString)
                        End If
                    End If
NextStep:
                    ' These openers run after the current line is written, so each wrapper starts
                    ' just after the row that triggers it. Its tag is indented k+2, and AddStrap
                    ' pushes the following value lines two columns in.
                    If InStr(1, DbString, "<AmtDisallUs43BPyNowAll>", vbTextCompare) And TempType = "OI" Then
                        sw.WriteLine(Space(k) & "  <AmtUs43B>")
                        AddStr57 = True
                        AddStrap = "  "
                    End If

                    If InStr(1, DbString, "<AmtDisall43B>", vbTextCompare) And TempType = "OI" Then
                        sw.WriteLine(Space(k) & "  <AmtUs43B>")
                        AddStr57 = True
                        AddStrap = "  "
                    End If

                    If InStr(1, DbString, "<AmtExciseCustomsVATOutstanding>", vbTextCompare) And TempType = "OI" Then
                        sw.WriteLine(Space(k) & "  <ExciseCustomsVAT>")
                        AddStrVat = True
                        AddStrap = "  "
                    End If

                    ' ExciseCustomsVAT opened under RatesTaxesPays is closed only on
                    ' TotExciseCustomsVAT, and only if AddStr575 shows it is still open.
                    If InStr(1, DbString, "<TotExciseCustomsVAT>", vbTextCompare) And TempType = "PL" And AddStr575 = True Then
                        sw.WriteLine(Space(13) & "</ExciseCustomsVAT>")
                        AddStr575 = False
                        AddStrap = ""
                    End If

                    ' Reaching the total of funds sources ends FundSrc and starts FundApply at
                    ' indent 7.
                    If InStr(1, DbString, "<TotFundSrc>", vbTextCompare) And TempType = "BAL" Then
                        sw.WriteLine(Space(7) & "</FundSrc>")
                        sw.WriteLine(Space(7) & "<FundApply>")
                    End If

                    If InStr(1, DbString, "<TotMiscAdjust>", vbTextCompare) And TempType = "BAL" Then
                        sw.WriteLine(Space(11) & "</MiscAdjust>")
                    End If

                    ' The PL credits block ends at its total. The debits block and its DebitPlAcnt
                    ' part then open, later closed at PBT and BalToBalSheet.
                    If InStr(1, DbString, "<TotCreditsToPL>", vbTextCompare) And TempType = "PL" Then
                        sw.WriteLine(Space(7) & "</CreditsToPL>")
                        sw.WriteLine(Space(7) & "<DebitsToPLFor6>")
                        sw.WriteLine(Space(7) & "<DebitPlAcnt>")
                    End If

                    If InStr(1, DbString, "<Purchases>", vbTextCompare) And TempType = "PL" Then
                        sw.WriteLine(Space(11) & "<DutyTaxPay>")
                        FreightSukra = True
                        AddStrap = "  "
                    End If

                    If InStr(1, DbString, "<RatesTaxesPays>", vbTextCompare) And TempType = "PL" Then
                        sw.WriteLine(Space(13) & "<ExciseCustomsVAT>")
                        AddStr575 = True
                        AddStrap = "  "
                    End If


                    If InStr(1, DbString, "<PBT>", vbTextCompare) And TempType = "PL" Then
                        sw.WriteLine(Space(7) & "</DebitPlAcnt>")
                        sw.WriteLine(Space(7) & "<TaxProvApprFor6>")
                    End If

                    If InStr(1, DbString, "<BalToBalSheet>", vbTextCompare) And TempType = "PL" Then
                        sw.WriteLine(Space(7) & "</TaxProvApprFor6>")
                        sw.WriteLine(Space(7) & "</DebitsToPLFor6>")
                    End If


                    ' A headbreak row closes the group one level above its own. A k=13 row writes
                    ' the level-11 closing tag from DbString1, and k=15 and k=17 write DbString2
                    ' and DbString3. At k=13, any open AmtDisallUs40, AmtUs43B or ExciseCustomsVAT
                    ' wrapper is closed first, in that order of priority.
                    If !headbreak & "" = True Then
                        If k = 13 Then
                            ' Closing AmtDisallUs40 here does not write DbString1, so that group's
                            ' closing tag stays pending.
                            If AddStr18 = True Then
                                AddStr18 = False
                                sw.WriteLine(Space(11) & "</AmtDisallUs40>")
                            ElseIf AddStr57 = True Then
                                AddStr57 = False
                                sw.WriteLine(Space(k) & "  </AmtUs43B>")
                                sw.WriteLine(DbString1)
                                AddStrap = ""
                            ElseIf AddStrVat = True Then
                                AddStrVat = False
                                sw.WriteLine(Space(k) & "  </ExciseCustomsVAT>")
                                sw.WriteLine(DbString1)
                                AddStrap = ""
                            Else
                                ' While DutyTaxPay or the PL ExciseCustomsVAT wrapper is open, the
                                ' group's closing tag is shifted two columns to match its prefixed
                                ' contents.
                                If FreightSukra = True Or AddStr575 = True Then
                                    sw.WriteLine("  " & DbString1)
                                Else
                                    sw.WriteLine(DbString1)
                                End If
                            End If
                        ElseIf k = 15 Then
                            sw.WriteLine(DbString2)
                        ElseIf k = 17 Then
                            sw.WriteLine(DbString3)
                        End If
                    End If

                    rsheadNew.MoveNext()
                Loop
            End If
            .Close()
        End With
        rsheadNew = Nothing
        ' Closing the writer flushes the appended lines to the file. The loop above writes nothing
        ' that is only buffered elsewhere.
        sw.Close()
    End Sub


End Class
