' Writes tax-audit figures from ret_taxauditnew as indented XML lines, appending them to the
' ClientPath file name with "_Dup" added. It also copies a marked block of lines from the
' ClientPath file into that same file. F_BSXML_13 reads one statement's rows for the current
' mdMain.Glcode in pslno order and turns each row into either a value element or a group opening
' tag. It closes groups when a row's headbreak flag is set, and inserts wrapper elements around
' fixed tag names, using flags and an extra indent to track them. Both methods append to the same
' file, so the order callers invoke them in fixes the order of sections in it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class frmZALVERIX7
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Only BAL (d_type BS_6), PL (PL_6) and OI (OI_6) open a query. HLine1 to HLine4 hold the
    ''' pending closing tag of the last group opened at each description level. Aln_line is an extra
    ''' two-space indent used while a wrapper is open. The FlagYes variables record which wrapper is
    ''' open, so that a later headbreak row can close it.
    ''' </summary>
    Sub F_BSXML_13(ByVal TempType As String)
        Dim fs As System.IO.FileStream
        Dim lvl As Integer = 0
        Dim TabStr As Integer = 0
        Dim rsCode As ADODB.Recordset
        ' Append mode keeps what earlier calls wrote to the _Dup file; closing the writer at the
        ' end flushes these lines after them.
        fs = New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim m_Write As System.IO.StreamWriter = New System.IO.StreamWriter(fs)
        Dim HLine1, HLine2, HLine3, HLine4 As String
        HLine1 = ""
        HLine2 = ""
        HLine3 = ""
        HLine4 = ""
        Dim FlagYes As Boolean
        Dim FlagYes1 As Boolean
        Dim FlagYes2 As Boolean
        Dim FlagYes3 As Boolean
        Dim FlagYes5 As Boolean
        FlagYes = False
        FlagYes1 = False
        FlagYes2 = False
        FlagYes3 = False
        FlagYes5 = False
        Dim Aln_line As String = ""
        rsCode = New ADODB.Recordset
        rsCode.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        With rsCode
            If TempType = "BAL" Then
                ' Single quotes in Glcode are doubled so the SQL string literal stays intact.
                .Open("select * from ret_taxauditnew where (d_type = '" & "BS_6" & "'" & " and code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "') order by pslno", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "PL" Then
                .Open("select * from ret_taxauditnew where (d_type = '" & "PL_6" & "'" & " and code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "') order by pslno", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "OI" Then
                ' For OI, rows whose xmlhead is empty are left out.
                .Open("select * from ret_taxauditnew where (d_type = '" & "OI_6" & "'" & " and code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and (xmlhead <>''" & ")) order by pslno", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            End If
            ' The client-side static cursor gives a real RecordCount, so an empty result skips the
            ' loop.
            If .RecordCount > 0 Then
                .MoveFirst()
                Do While Not .EOF
                    Dim tempstr As String = ""
                    ' The first non-empty description column sets both indent and level: descr1
                    ' gives 11 spaces, descr2 13, descr3 15 and descr4 17. A row with all four
                    ' empty gets no indent.
                    Dim Spc_Count As Double = 0
                    If rsCode.Fields("descr1").Value & "" <> "" Then
                        Spc_Count = 11
                    ElseIf rsCode.Fields("descr2").Value & "" <> "" Then
                        Spc_Count = 13
                    ElseIf rsCode.Fields("descr3").Value & "" <> "" Then
                        Spc_Count = 15
                    ElseIf rsCode.Fields("descr4").Value & "" <> "" Then
                        Spc_Count = 17
                    End If
                    tempstr = Space(Spc_Count) & "<" & Trim(rsCode.Fields("xmlhead").Value & "") & ">"
                    ' A row becomes a complete element carrying its figure when fig is false, when
                    ' its tag starts with TOT, or when it is one of the named result tags.
                    ' TotShortTermLoanAdv is excluded and always stays a group. For example, PBT
                    ' with figure 1200 at descr1 gives 11 spaces then <PBT>1200</PBT>. Val turns
                    ' an empty figure into 0.
                    If ((rsCode.Fields("fig").Value & "" = False Or UCase(VB.Left(Trim(rsCode.Fields("xmlhead").Value & ""), 3)) = "TOT" Or UCase(Trim(rsCode.Fields("xmlhead").Value & "")) = "NETBLOCK" Or UCase(Trim(rsCode.Fields("xmlhead").Value & "")) = "PBT" Or UCase(Trim(rsCode.Fields("xmlhead").Value & "")) = "PBIDTA" Or UCase(Trim(rsCode.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX" Or UCase(Trim(rsCode.Fields("xmlhead").Value & "")) = "AMTAVLAPPR" Or UCase(Trim(rsCode.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") Or UCase(Trim(rsCode.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim(rsCode.Fields("xmlhead").Value & "")) = UCase("BalToBalSheet") Or UCase(Trim(rsCode.Fields("xmlhead").Value & "")) = UCase("OtherResrvTotal")) And UCase(Trim(rsCode.Fields("xmlhead").Value & "")) <> UCase("TotShortTermLoanAdv")) Then
                        tempstr &= Val(rsCode.Fields("figure").Value & "") & "</" & Trim(rsCode.Fields("xmlhead").Value & "") & ">"
                    Else
                        ' Otherwise the tag stays open, and its closing tag, at the same indent,
                        ' waits in that level's slot until a headbreak row writes it.
                        If Trim(rsCode.Fields("descr1").Value & "") <> "" Then
                            HLine1 = "           </" & Trim(rsCode.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(rsCode.Fields("descr2").Value & "") <> "" Then
                            HLine2 = "             </" & Trim(rsCode.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(rsCode.Fields("descr3").Value & "") <> "" Then
                            HLine3 = "               </" & Trim(rsCode.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(rsCode.Fields("descr4").Value & "") <> "" Then
                            HLine4 = "                 </" & Trim(rsCode.Fields("xmlhead").Value & "") & ">"
                        End If
                    End If
                    ' These closers are written before the row itself, so TotalAssets and Freight
                    ' land just outside the Assets and DutyTaxPay wrappers.
                    If InStr(1, tempstr, "<TotalAssets>", vbTextCompare) And TempType = "BAL" Then
                        m_Write.WriteLine("       </Assets>")
                    End If
                    If InStr(1, tempstr, "<Freight>", vbTextCompare) And TempType = "PL" Then
                        m_Write.WriteLine("           </DutyTaxPay>")
                        FlagYes2 = False
                        Aln_line = ""
                    End If
                    ' From the AmtDisallUs40 row on, OI lines lose their first two characters,
                    ' except AmtDisallUs40PyNowAll. This lasts until a level-13 headbreak writes
                    ' </AmtDisallUs40>.
                    If InStr(1, tempstr, "<AmtDisallUs40>", vbTextCompare) And TempType = "OI" Then
                        FlagYes = True
                    End If
                    If FlagYes = True Then
                        If InStr(1, tempstr, "<AmtDisallUs40PyNowAll>", vbTextCompare) And TempType = "OI" Then
                            m_Write.WriteLine(tempstr)
                        Else
                            m_Write.WriteLine(Mid(tempstr, 3))
                        End If
                    ElseIf InStr(1, tempstr, "<MethodOfAcct>", vbTextCompare) And TempType = "OI" Then
                        Dim Rs As ADODB.Recordset
                        Rs = New ADODB.Recordset
                        Rs.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type = 'OI_6' and slno < 3 order by slno", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        If Rs.RecordCount > 0 Then
                            Rs.MoveFirst()
                            If Not IsDBNull(Rs.Fields("Figure").Value & "") Then
                                If Trim(Rs.Fields("Figure").Value & "") = "Cash System" Then
                                    m_Write.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                                Else
                                    m_Write.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                            Else
                                m_Write.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            End If
                            Rs.MoveNext()
                            If Not Rs.EOF AndAlso Not IsDBNull(Rs.Fields("Figure").Value & "") Then
                                If Trim(Rs.Fields("Figure").Value & "") = "Yes" Then
                                    m_Write.WriteLine("           <ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                Else
                                    m_Write.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                m_Write.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                        Else
                            m_Write.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            m_Write.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                        End If
                        Rs.Close()
                        Rs = Nothing
                        ' With the loop's own MoveNext, this skips the record after MethodOfAcct.
                        ' The headbreak check below then reads that next record or meets EOF,
                        ' which is why the later checks test EOF first.
                        rsCode.MoveNext()
                    ElseIf Mid(Trim(tempstr), 1, Len("<Reserve1>")) = "<Reserve1>" Then
                        ' 10 is the length of "<Reserve1>". For trimmed
                        ' "<Reserve1>500</Reserve1>", TabStr is 14 and Mid takes 3 characters from
                        ' position 11, giving 500. A zero amount, or an opening tag with no
                        ' closing tag (TabStr 0), writes nothing.
                        lvl = 10
                        TabStr = InStr(Trim(tempstr), "</Reserve1>", vbTextCompare)
                        If TabStr > lvl Then
                            If Val(Mid(Trim(tempstr), lvl + 1, TabStr - lvl - 1)) <> 0 Then
                                m_Write.WriteLine(Aln_line & "<OtherResrvDtls>")
                                ' descr4 is free text and is XML-escaped. An empty value or "__"
                                ' falls back to the fixed label.
                                If Trim(rsCode.Fields("descr4").Value & "") <> "" And Trim(rsCode.Fields("descr4").Value & "") <> "__" Then
                                    m_Write.WriteLine(Aln_line & "<Nature>" & System.Security.SecurityElement.Escape(Trim(rsCode.Fields("descr4").Value & "")) & "</Nature>")
                                Else
                                    m_Write.WriteLine(Aln_line & "<Nature>Other Reserve</Nature>")
                                End If
                                ' Replace renames both the opening and the closing tag, so the
                                ' amount is written as <Amount>500</Amount>.
                                m_Write.WriteLine(Aln_line & Replace(tempstr, "Reserve1", "Amount"))
                                m_Write.WriteLine(Aln_line & "</OtherResrvDtls>")
                            End If
                        End If
                    Else
                        ' A bare OtherResrvDtls group tag is dropped, since each nonzero Reserve1
                        ' row writes its own OtherResrvDtls wrapper.
                        If Trim(tempstr) <> "<OtherResrvDtls>" Then
                            m_Write.WriteLine(Aln_line & tempstr)
                        End If
                    End If
                    ' Openers are written after the triggering row, two spaces deeper than it.
                    ' Setting Aln_line indents the rows that follow inside the wrapper.
                    If InStr(1, tempstr, "<AmtDisallUs43BPyNowAll>", vbTextCompare) And TempType = "OI" Then
                        m_Write.WriteLine(Space(Spc_Count) & "  <AmtUs43B>")
                        FlagYes1 = True
                        Aln_line = "  "
                    End If
                    If InStr(1, tempstr, "<AmtDisall43B>", vbTextCompare) And TempType = "OI" Then
                        m_Write.WriteLine(Space(Spc_Count) & "  <AmtUs43B>")
                        FlagYes1 = True
                        Aln_line = "  "
                    End If
                    If InStr(1, tempstr, "<AmtExciseCustomsVATOutstanding>", vbTextCompare) And TempType = "OI" Then
                        m_Write.WriteLine(Space(Spc_Count) & "  <ExciseCustomsVAT>")
                        FlagYes3 = True
                        Aln_line = "  "
                    End If
                    ' This closes ExciseCustomsVAT only when the RatesTaxesPays opener below has
                    ' set FlagYes5.
                    If InStr(1, tempstr, "<TotExciseCustomsVAT>", vbTextCompare) And TempType = "PL" And FlagYes5 = True Then
                        m_Write.WriteLine("             </ExciseCustomsVAT>")
                        FlagYes5 = False
                        Aln_line = ""
                    End If
                    ' In the balance sheet, TotEquityAndLiabilities ends the liabilities section
                    ' and opens Assets, which the TotalAssets row closes.
                    If InStr(1, tempstr, "<TotEquityAndLiabilities>", vbTextCompare) And TempType = "BAL" Then
                        m_Write.WriteLine("       </EquityAndLiablities>")
                        m_Write.WriteLine("       <Assets>")
                    End If
                    If InStr(1, tempstr, "<TotMiscAdjust>", vbTextCompare) And TempType = "BAL" Then
                        m_Write.WriteLine("           </MiscAdjust>")
                    End If
                    ' PL rows move through fixed sections. TotCreditsToPL opens DebitsToPLFor6 and
                    ' DebitPlAcnt, PBT swaps DebitPlAcnt for TaxProvApprFor6, and BalToBalSheet
                    ' closes both remaining sections.
                    If InStr(1, tempstr, "<TotCreditsToPL>", vbTextCompare) And TempType = "PL" Then
                        m_Write.WriteLine("       </CreditsToPL>")
                        m_Write.WriteLine("       <DebitsToPLFor6>")
                        m_Write.WriteLine("       <DebitPlAcnt>")
                    End If
                    ' Purchases opens DutyTaxPay, which the Freight row closes before it is
                    ' written.
                    If InStr(1, tempstr, "<Purchases>", vbTextCompare) And TempType = "PL" Then
                        m_Write.WriteLine("           <DutyTaxPay>")
                        FlagYes2 = True
                        Aln_line = "  "
                    End If
                    If InStr(1, tempstr, "<RatesTaxesPays>", vbTextCompare) And TempType = "PL" Then
                        m_Write.WriteLine("             <ExciseCustomsVAT>")
                        FlagYes5 = True
                        Aln_line = "  "
                    End If
                    If InStr(1, tempstr, "<PBT>", vbTextCompare) And TempType = "PL" Then
                        m_Write.WriteLine("       </DebitPlAcnt>")
                        m_Write.WriteLine("       <TaxProvApprFor6>")
                    End If
                    If InStr(1, tempstr, "<BalToBalSheet>", vbTextCompare) And TempType = "PL" Then
                        m_Write.WriteLine("       </TaxProvApprFor6>")
                        m_Write.WriteLine("       </DebitsToPLFor6>")
                    End If
                    ' A headbreak row writes a pending closer chosen by its level. Level 13 writes
                    ' HLine1, 15 writes HLine2, and 17 writes HLine4 if set or else HLine3.
                    If Not rsCode.EOF AndAlso rsCode.Fields("headbreak").Value & "" = True Then
                        If Spc_Count = 13 Then
                            ' At level 13, an open AmtDisallUs40 wrapper is closed in place of
                            ' HLine1. AmtUs43B and ExciseCustomsVAT are closed, then HLine1
                            ' follows and Aln_line resets. DutyTaxPay and PL ExciseCustomsVAT stay
                            ' open and only push HLine1 two spaces deeper.
                            If FlagYes = True Then
                                FlagYes = False
                                m_Write.WriteLine("           </AmtDisallUs40>")
                            ElseIf FlagYes1 = True Then
                                FlagYes1 = False
                                m_Write.WriteLine(Space(Spc_Count) & "  </AmtUs43B>")
                                m_Write.WriteLine(HLine1)
                                Aln_line = ""
                            ElseIf FlagYes3 = True Then
                                FlagYes3 = False
                                m_Write.WriteLine(Space(Spc_Count) & "  </ExciseCustomsVAT>")
                                m_Write.WriteLine(HLine1)
                                Aln_line = ""
                            ElseIf FlagYes2 = True Or FlagYes5 = True Then
                                m_Write.WriteLine("  " & HLine1)
                            Else
                                m_Write.WriteLine(HLine1)
                            End If
                        ElseIf Spc_Count = 15 Then
                            If HLine2 <> "" Then
                                m_Write.WriteLine(HLine2)
                            End If
                            HLine2 = ""
                        ElseIf Spc_Count = 17 Then
                            If HLine4 <> "" Then
                                m_Write.WriteLine(HLine4)
                                HLine4 = ""
                            Else
                                m_Write.WriteLine(HLine3)
                                ' Closing a loan-advance details group also closes its enclosing
                                ' LongTrmLoanAdv or TotShortTermLoanAdv element.
                                If Trim(HLine3) = "</LTLoanAdvDtls>" Then
                                    m_Write.WriteLine("          </LongTrmLoanAdv>")
                                ElseIf Trim(HLine3) = "</STLoanAdvDtls>" Then
                                    m_Write.WriteLine("          </TotShortTermLoanAdv>")
                                End If
                                HLine3 = ""
                            End If
                        End If
                    End If
                    ' The EOF guard covers the MethodOfAcct branch, which may already have moved
                    ' the recordset to its end.
                    If Not rsCode.EOF Then rsCode.MoveNext()
                Loop
            End If
            .Close()
            rsCode = Nothing
        End With
        m_Write.Close()
    End Sub
    ''' <summary>
    ''' Copies from the ClientPath file into the _Dup file, starting at the first line that contains
    ''' StartStr but not EndStr (case-insensitive). Copying runs through the first later line
    ''' containing EndStr. If StartStr never appears, nothing is written; if no EndStr line follows,
    ''' copying runs to the end of the file.
    ''' </summary>
    Private Sub edfunGeneral_S(ByVal StartStr As String, ByVal EndStr As String)
        Dim FlagYes As Integer
        ' fs is not declared in this method. FileMode.Open needs ClientPath to exist already.
        fs = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fsDup As System.IO.FileStream
        fsDup = New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim objStreamReader As System.IO.StreamReader
        Dim LineStr As String
        Dim m_Write As System.IO.StreamWriter = New System.IO.StreamWriter(fsDup)
        objStreamReader = New System.IO.StreamReader(fs)
        Do While objStreamReader.Peek() > -1
            LineStr = objStreamReader.ReadLine()
            ' Once FlagYes is 1, every line passes; before that, only a start line does.
            If FlagYes = 1 Then
            ElseIf InStr(LineStr, StartStr, vbTextCompare) <> 0 And InStr(LineStr, Trim(EndStr), vbTextCompare) = 0 Then
            Else
                GoTo N
            End If
            ' Lines that are just an empty PANofEmployer element are left out of the copy.
            If Trim(LineStr) = "<PANofEmployer />" Then GoTo N
            m_Write.WriteLine(LineStr)
            ' The end line is written before the loop exits, so the block includes it.
            If InStr(LineStr, EndStr, vbTextCompare) Then Exit Do
            FlagYes = 1
N:
        Loop
        ' Closing the reader also closes its underlying stream fs.
        objStreamReader.Close()
        m_Write.Close()
    End Sub
End Class
