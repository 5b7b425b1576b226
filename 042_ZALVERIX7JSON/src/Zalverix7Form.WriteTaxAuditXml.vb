' Writes tax-audit XML fragments line by line to the file named by ClientPath with "_Dup"
' appended. Both methods open that file in append mode, so the order of its content follows the
' order in which they are called. WriteTaxAuditXml turns ret_taxauditnew rows for the current
' Glcode into indented elements. Leaf rows become one-line elements holding their figure, while
' container rows hold back their closing tag until a later headbreak row writes it, and certain
' tag names add extra wrapper elements. edfunGeneral_S copies a marked section of the existing
' ClientPath file into the same output.
Imports System.IO
Partial Public Class Zalverix7Form
    Inherits Form

    ''' <summary>
    ''' TempType selects the rows: BAL, PL and OI map to d_type BS_6, PL_6 and OI_6, and for any
    ''' other value no query is opened. Rows are handled in pslno order and no nesting is computed,
    ''' so the stored order must already match the XML structure.
    ''' </summary>
    Public Sub WriteTaxAuditXml(ByVal TempType As String)
        Dim reserveStart As Integer = 0
        Dim reserveEnd As Integer = 0
        ' FileMode.Append creates the file if it is absent and adds after any existing content;
        ' closing the writer in the Finally block also closes this stream.
        Dim dupStream As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim writer As New StreamWriter(dupStream)
        ' These hold the pending closing tag of the open container at each descr level. They are
        ' set when a container row is read and written when a later headbreak row arrives, and
        ' their leading spaces match the 11/13/15/17 indents.
        Dim level1Close As String = ""
        Dim level2Close As String = ""
        Dim level3Close As String = ""
        Dim level4Close As String = ""
        ' Extra prefix for ordinary lines while a generated wrapper (AmtUs43B, ExciseCustomsVAT,
        ' DutyTaxPay) is open, so its children sit two spaces deeper.
        Dim nestIndent As String = ""
        ' These flags record which generated wrapper is open, so a later headbreak or marker tag
        ' can close the matching element.
        Dim inDisallUs40 As Boolean = False
        Dim inUs43B As Boolean = False
        Dim inExciseOutstanding As Boolean = False
        Dim inDutyTaxPay As Boolean = False
        Dim inExciseCustomsVat As Boolean = False
        Dim xmlLine As String = ""
        Dim indent As Double
        Dim rsAudit As New ADODB.Recordset
        rsAudit.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Try
        With rsAudit
            If TempType = "BAL" Then
                ' Single quotes in Glcode are doubled so the code value stays one SQL string
                ' literal.
                .Open("select * from ret_taxauditnew where (d_type = 'BS_6' and code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "') order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "PL" Then
                .Open("select * from ret_taxauditnew where (d_type = 'PL_6' and code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "') order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "OI" Then
                ' Only the OI query drops rows with an empty xmlhead.
                .Open("select * from ret_taxauditnew where (d_type = 'OI_6' and code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            End If
            If .RecordCount > 0 Then
                .MoveFirst()
                Do While Not .EOF
                    xmlLine = ""
                    indent = 0
                    ' The indent comes from the first non-empty descr column, checked from 1 to 4.
                    ' For example, a row with descr1 empty and descr2 filled gets 13 spaces, and a
                    ' row with all four empty gets none.
                    If rsAudit.Fields("descr1").Value & "" <> "" Then
                        indent = 11
                    ElseIf rsAudit.Fields("descr2").Value & "" <> "" Then
                        indent = 13
                    ElseIf rsAudit.Fields("descr3").Value & "" <> "" Then
                        indent = 15
                    ElseIf rsAudit.Fields("descr4").Value & "" <> "" Then
                        indent = 17
                    End If
                    xmlLine = Space(CInt(indent)) & "<" & Trim(rsAudit.Fields("xmlhead").Value & "") & ">"
                    ' A row is written as a complete leaf element when its fig flag is False or
                    ' its xmlhead is a total or one of the listed summary heads.
                    ' TotShortTermLoanAdv starts with Tot but is excluded, so it stays a container
                    ' that is closed after STLoanAdvDtls. The figure passes through Val, so a
                    ' blank figure becomes 0, giving for example <PBT>0</PBT>.
                    If (rsAudit.Fields("fig").Value & "" = False _
                        Or UCase(Strings.Left(Trim(rsAudit.Fields("xmlhead").Value & ""), 3)) = "TOT" _
                        Or UCase(Trim(rsAudit.Fields("xmlhead").Value & "")) = "NETBLOCK" _
                        Or UCase(Trim(rsAudit.Fields("xmlhead").Value & "")) = "PBT" _
                        Or UCase(Trim(rsAudit.Fields("xmlhead").Value & "")) = "PBIDTA" _
                        Or UCase(Trim(rsAudit.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX" _
                        Or UCase(Trim(rsAudit.Fields("xmlhead").Value & "")) = "AMTAVLAPPR" _
                        Or UCase(Trim(rsAudit.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") _
                        Or UCase(Trim(rsAudit.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") _
                        Or UCase(Trim(rsAudit.Fields("xmlhead").Value & "")) = UCase("BalToBalSheet") _
                        Or UCase(Trim(rsAudit.Fields("xmlhead").Value & "")) = UCase("OtherResrvTotal")) _
                        And UCase(Trim(rsAudit.Fields("xmlhead").Value & "")) <> UCase("TotShortTermLoanAdv") Then
                        xmlLine = xmlLine & Val(rsAudit.Fields("figure").Value & "") & "</" & Trim(rsAudit.Fields("xmlhead").Value & "") & ">"
                    Else
                        ' For a container, xmlLine keeps only the opening tag, and its closing tag
                        ' is stored for its descr level, replacing any earlier pending one at that
                        ' level.
                        If Trim(rsAudit.Fields("descr1").Value & "") <> "" Then
                            level1Close = "           </" & Trim(rsAudit.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(rsAudit.Fields("descr2").Value & "") <> "" Then
                            level2Close = "             </" & Trim(rsAudit.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(rsAudit.Fields("descr3").Value & "") <> "" Then
                            level3Close = "               </" & Trim(rsAudit.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(rsAudit.Fields("descr4").Value & "") <> "" Then
                            level4Close = "                 </" & Trim(rsAudit.Fields("xmlhead").Value & "") & ">"
                        End If
                    End If
                    ' These two checks run before the current line is written, so </Assets> lands
                    ' just ahead of the TotalAssets line and </DutyTaxPay> just ahead of Freight.
                    If InStr(1, xmlLine, "<TotalAssets>", CompareMethod.Text) And TempType = "BAL" Then writer.WriteLine("       </Assets>")
                    If InStr(1, xmlLine, "<Freight>", CompareMethod.Text) And TempType = "PL" Then
                        writer.WriteLine("           </DutyTaxPay>")
                        inDutyTaxPay = False
                        nestIndent = ""
                    End If
                    ' Once AmtDisallUs40 appears in OI data, the flag stays set until a headbreak
                    ' at indent 13 writes </AmtDisallUs40>. Meanwhile, lines ignore nestIndent and
                    ' lose their first two characters, including the trigger line itself.
                    ' AmtDisallUs40PyNowAll is the exception and keeps its full indent.
                    If InStr(1, xmlLine, "<AmtDisallUs40>", CompareMethod.Text) And TempType = "OI" Then inDisallUs40 = True
                    If inDisallUs40 Then
                        If InStr(1, xmlLine, "<AmtDisallUs40PyNowAll>", CompareMethod.Text) And TempType = "OI" Then
                            writer.WriteLine(xmlLine)
                        Else
                            writer.WriteLine(Mid(xmlLine, 3))
                        End If
                    Else
                        ' MethodOfAcct is not written from its own row; the first two OI_6 rows by
                        ' slno supply the values. A first-row figure of 'Cash System' gives CASH
                        ' and anything else gives MERC, while a second-row 'Yes' gives Y and
                        ' anything else N. With no such rows, MERC and N are written.
                        If InStr(1, xmlLine, "<MethodOfAcct>", CompareMethod.Text) And TempType = "OI" Then
                            Dim rsAcct As New ADODB.Recordset
                            rsAcct.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type = 'OI_6' and slno < 3 order by slno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                            If rsAcct.RecordCount > 0 Then
                                rsAcct.MoveFirst()
                                If Not IsDBNull(rsAcct.Fields("Figure").Value & "") Then
                                    If Trim(rsAcct.Fields("Figure").Value & "") = "Cash System" Then
                                        writer.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                                    Else
                                        writer.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                    End If
                                Else
                                    writer.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                                rsAcct.MoveNext()
                                If Not IsDBNull(rsAcct.Fields("Figure").Value & "") Then
                                    If Trim(rsAcct.Fields("Figure").Value & "") = "Yes" Then
                                        writer.WriteLine("           <ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                    Else
                                        writer.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                    End If
                                Else
                                    writer.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                writer.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                writer.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                            rsAcct.Close()
                            rsAcct = Nothing
                            ' This extra advance, together with the one at the end of the loop,
                            ' skips the row after MethodOfAcct so that row produces no output.
                            .MoveNext()
                        Else
                            ' Reserve1 leaf rows are rewritten as an OtherResrvDtls block. The
                            ' figure is the text between the 10-character opening tag and the
                            ' closing tag. For '<Reserve1>500</Reserve1>', reserveEnd is 14, so
                            ' Mid takes 3 characters from position 11 and gives 500. A zero figure
                            ' writes nothing, and a container Reserve1 line has no closing tag, so
                            ' reserveEnd is 0 and the line is skipped.
                            If Mid(Trim(xmlLine), 1, Len("<Reserve1>")) = "<Reserve1>" Then
                                reserveStart = 10
                                reserveEnd = InStr(Trim(xmlLine), "</Reserve1>", CompareMethod.Text)
                                If reserveEnd > reserveStart Then
                                    If Val(Mid(Trim(xmlLine), reserveStart + 1, reserveEnd - reserveStart - 1)) <> 0 Then
                                        writer.WriteLine(nestIndent & "<OtherResrvDtls>")
                                        If Trim(rsAudit.Fields("descr4").Value & "") <> "" And Trim(rsAudit.Fields("descr4").Value & "") <> "__" Then
                                            writer.WriteLine(nestIndent & "<Nature>" & Trim(rsAudit.Fields("descr4").Value & "") & "</Nature>")
                                        Else
                                            writer.WriteLine(nestIndent & "<Nature>Other Reserve</Nature>")
                                        End If
                                        ' Replace renames both tags, for example to
                                        ' <Amount>500</Amount>, and keeps the row's indent.
                                        writer.WriteLine(nestIndent & Replace(xmlLine, "Reserve1", "Amount"))
                                        writer.WriteLine(nestIndent & "</OtherResrvDtls>")
                                    End If
                                End If
                            Else
                                ' Rows whose own tag is OtherResrvDtls are dropped because the
                                ' block is built per reserve above.
                                If Trim(xmlLine) <> "<OtherResrvDtls>" Then writer.WriteLine(nestIndent & xmlLine)
                            End If
                        End If
                    End If
                    ' The checks from here on run after the current line is written, so a wrapper
                    ' opens after its trigger line, and the closings for TotExciseCustomsVAT,
                    ' TotMiscAdjust and the PL section tags come after theirs.
                    If InStr(1, xmlLine, "<AmtDisallUs43BPyNowAll>", CompareMethod.Text) And TempType = "OI" Then
                        ' AmtUs43B opens two spaces deeper than the trigger row, and nestIndent
                        ' shifts the following lines until a headbreak at indent 13 closes it.
                        writer.WriteLine(Space(CInt(indent)) & "  <AmtUs43B>")
                        inUs43B = True
                        nestIndent = "  "
                    End If
                    If InStr(1, xmlLine, "<AmtDisall43B>", CompareMethod.Text) And TempType = "OI" Then
                        writer.WriteLine(Space(CInt(indent)) & "  <AmtUs43B>")
                        inUs43B = True
                        nestIndent = "  "
                    End If
                    If InStr(1, xmlLine, "<AmtExciseCustomsVATOutstanding>", CompareMethod.Text) And TempType = "OI" Then
                        writer.WriteLine(Space(CInt(indent)) & "  <ExciseCustomsVAT>")
                        inExciseOutstanding = True
                        nestIndent = "  "
                    End If
                    ' This closes only a wrapper that RatesTaxesPays opened earlier; the
                    ' TotExciseCustomsVAT line itself has already been written inside it.
                    If InStr(1, xmlLine, "<TotExciseCustomsVAT>", CompareMethod.Text) And TempType = "PL" And inExciseCustomsVat Then
                        writer.WriteLine("             </ExciseCustomsVAT>")
                        inExciseCustomsVat = False
                        nestIndent = ""
                    End If
                    If InStr(1, xmlLine, "<TotEquityAndLiabilities>", CompareMethod.Text) And TempType = "BAL" Then
                        writer.WriteLine("       </EquityAndLiablities>")
                        writer.WriteLine("       <Assets>")
                    End If
                    If InStr(1, xmlLine, "<TotMiscAdjust>", CompareMethod.Text) And TempType = "BAL" Then writer.WriteLine("           </MiscAdjust>")
                    ' PL sections switch on fixed tags, so these heads must come in this order.
                    ' TotCreditsToPL opens DebitsToPLFor6 and DebitPlAcnt, PBT then closes
                    ' DebitPlAcnt and opens TaxProvApprFor6, and BalToBalSheet closes both.
                    If InStr(1, xmlLine, "<TotCreditsToPL>", CompareMethod.Text) And TempType = "PL" Then
                        writer.WriteLine("       </CreditsToPL>")
                        writer.WriteLine("       <DebitsToPLFor6>")
                        writer.WriteLine("       <DebitPlAcnt>")
                    End If
                    ' DutyTaxPay opens after the Purchases line and is closed just before the
                    ' Freight line.
                    If InStr(1, xmlLine, "<Purchases>", CompareMethod.Text) And TempType = "PL" Then
                        writer.WriteLine("           <DutyTaxPay>")
                        inDutyTaxPay = True
                        nestIndent = "  "
                    End If
                    If InStr(1, xmlLine, "<RatesTaxesPays>", CompareMethod.Text) And TempType = "PL" Then
                        writer.WriteLine("             <ExciseCustomsVAT>")
                        inExciseCustomsVat = True
                        nestIndent = "  "
                    End If
                    If InStr(1, xmlLine, "<PBT>", CompareMethod.Text) And TempType = "PL" Then
                        writer.WriteLine("       </DebitPlAcnt>")
                        writer.WriteLine("       <TaxProvApprFor6>")
                    End If
                    If InStr(1, xmlLine, "<BalToBalSheet>", CompareMethod.Text) And TempType = "PL" Then
                        writer.WriteLine("       </TaxProvApprFor6>")
                        writer.WriteLine("       </DebitsToPLFor6>")
                    End If
                    ' A headbreak row closes the container one level above its own. At indent 13
                    ' it writes the pending descr1 tag and at 15 the descr2 tag. At 17 it writes
                    ' the descr4 tag if one is pending, otherwise the descr3 tag, and a headbreak
                    ' at indent 11 closes nothing.
                    If rsAudit.Fields("headbreak").Value & "" = True Then
                        If indent = 13 Then
                            ' Any open generated wrapper is handled first. inDisallUs40 writes
                            ' only </AmtDisallUs40>, while an open DutyTaxPay or ExciseCustomsVAT
                            ' just indents the container close by two spaces and leaves its flag
                            ' set.
                            If inDisallUs40 Then
                                inDisallUs40 = False
                                writer.WriteLine("           </AmtDisallUs40>")
                            ElseIf inUs43B Then
                                inUs43B = False
                                writer.WriteLine(Space(CInt(indent)) & "  </AmtUs43B>")
                                writer.WriteLine(level1Close)
                                nestIndent = ""
                            ElseIf inExciseOutstanding Then
                                inExciseOutstanding = False
                                writer.WriteLine(Space(CInt(indent)) & "  </ExciseCustomsVAT>")
                                writer.WriteLine(level1Close)
                                nestIndent = ""
                            ElseIf inDutyTaxPay Or inExciseCustomsVat Then
                                writer.WriteLine("  " & level1Close)
                            Else
                                writer.WriteLine(level1Close)
                            End If
                        ElseIf indent = 15 Then
                            If level2Close <> "" Then writer.WriteLine(level2Close)
                            level2Close = ""
                        ElseIf indent = 17 Then
                            If level4Close <> "" Then
                                writer.WriteLine(level4Close)
                                level4Close = ""
                            Else
                                writer.WriteLine(level3Close)
                                ' Loan detail lists sit inside an extra parent, so closing
                                ' LTLoanAdvDtls also closes LongTrmLoanAdv, and closing
                                ' STLoanAdvDtls also closes TotShortTermLoanAdv.
                                If Trim(level3Close) = "</LTLoanAdvDtls>" Then
                                    writer.WriteLine("          </LongTrmLoanAdv>")
                                ElseIf Trim(level3Close) = "</STLoanAdvDtls>" Then
                                    writer.WriteLine("          </TotShortTermLoanAdv>")
                                End If
                                level3Close = ""
                            End If
                        End If
                    End If
                    .MoveNext()
                Loop
            End If
            .Close()
        End With
        Finally
            ' The recordset is closed only if still open, since the normal path has already closed
            ' it; closing the writer flushes it and releases the _Dup file.
            If (rsAudit.State And ADODB.ObjectStateEnum.adStateOpen) <> 0 Then rsAudit.Close()
            writer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Copies one section of the ClientPath file into the _Dup file, matching markers without
    ''' regard to case. A line starts the section only if it contains StartStr but not the trimmed
    ''' EndStr, so a one-line element that contains both markers is not taken as a start. After
    ''' that, every line is copied up to and including the first line containing EndStr, except
    ''' lines that trim to '&lt;PANofEmployer /&gt;'. If no line contains EndStr, copying runs to
    ''' the end of the file.
    ''' </summary>
    Private Sub edfunGeneral_S(ByVal StartStr As String, ByVal EndStr As String)

        ' The source stream is kept in the _sourceStream field, and closing RDR in the Finally
        ' block closes it too.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim RDR As StreamReader = New StreamReader(_sourceStream)
        Dim SW As StreamWriter = Nothing
        Try
        ' The output is opened inside Try so the reader is still closed if opening fails; SW then
        ' stays Nothing.
        Dim FN As New FileStream(ClientPath & "_Dup", FileMode.Append)
        SW = New StreamWriter(FN)
        Dim ln As String
        Dim count As Integer
        Do While RDR.Peek > -1
            ln = RDR.ReadLine
            ' count is 0 until the first section line is written and 1 afterwards; the empty
            ' branch lets every later line skip the start test.
            If count = 1 Then

            ElseIf Not (InStr(ln, StartStr, CompareMethod.Text) <> 0 And InStr(ln, Trim(EndStr), CompareMethod.Text) = 0) Then
                Continue Do
            End If
            If Trim(ln) = "<PANofEmployer />" Then
                Continue Do
            End If
            SW.WriteLine(ln)
            ' The stop test uses EndStr as given, while the start test uses it trimmed.
            If InStr(ln, EndStr, CompareMethod.Text) <> 0 Then Exit Do
            count = 1
        Loop
        Finally
            RDR.Close()
            If SW IsNot Nothing Then SW.Close()
        End Try
    End Sub

End Class
