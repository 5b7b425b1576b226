' Builds indented XML-like lines for one section and appends them to the file named ClientPath &
' "_Dup". TempType "BAL", "PL" or "OI" selects the rows of ret_taxauditnew for the current Glcode,
' read in pslno order. Each row's first non-empty descr column sets its indent, and its fig flag
' or head name decides whether it becomes a complete element holding its figure or only an opening
' tag. The closing tag is saved and written on a later headbreak row. Marker heads open and close
' wrapper elements across rows, tracked in Ok1 to Ok5 and in the String_ToPrint prefix, so the row
' order of the table fixes the nesting.
Partial Public Class frmZALVERIX7
    Inherits System.Windows.Forms.Form
    Public Sub F_BSXML(ByVal TempType As String)
        ' Append mode creates the file if absent and adds to its end, so repeated calls for
        ' different sections build up one file; the writer is closed only in the Finally block.
        Dim FSrec As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim SWrec As New System.IO.StreamWriter(FSrec)
        ' Each of these holds the closing tag of the last group opened at indent 11, 13, 15 or 17,
        ' and it survives across rows so a later headbreak row can close that group.
        Dim HeadContD As String = ""
        Dim HeadContE As String = ""
        Dim HeadContF As String = ""
        Dim HeadContG As String = ""
        Dim HeadSpaces As Double
        Dim HeadStr As String
        ' Ok1 to Ok5 mark open wrappers: AmtDisallUs40 (OI), AmtUs43B (OI), ExciseCustomsVAT (OI),
        ' DutyTaxPay (PL) and ExciseCustomsVAT (PL).
        Dim Ok1 As Boolean
        Dim Ok2 As Boolean
        Dim Ok3 As Boolean
        Dim Ok4 As Boolean
        Dim Ok5 As Boolean
        Dim FinalHStr As String
        ' Prefix added to ordinary lines: two spaces while a wrapper opened by a marker head is
        ' open, empty otherwise.
        Dim String_ToPrint As String = ""

        ' Reused as a scratch flag for each marker test below.
        Dim ChkDoneDisAsDed As Boolean
        Dim ChkMiscApp As Boolean

        Ok1 = False
        Ok2 = False
        Ok3 = False
        Ok4 = False
        Ok5 = False
        HeadStr = ""
        Dim Rs As ADODB.Recordset = New ADODB.Recordset
        Try
        ' A client-side cursor makes RecordCount return the real row count, which the loop test
        ' relies on.
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If TempType = "BAL" Then
            ' Glcode is trimmed and its single quotes doubled before it goes into the SQL literal.
            Rs.Open("select * from ret_taxauditnew where (d_type = 'BS_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "PL" Then
            Rs.Open("select * from ret_taxauditnew where (d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "OI" Then
            ' For OI, rows with an empty xmlhead are excluded in the query itself.
            Rs.Open("select * from ret_taxauditnew where (d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End If
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()
            Do While Not Rs.EOF
                HeadStr = ""
                HeadSpaces = 0
                ' The first non-empty descr column picks the indent: descr1 gives 11 spaces,
                ' descr2 13, descr3 15, descr4 17, and none gives 0.
                If (Rs.Fields("descr1").Value & "") <> "" Then
                    HeadSpaces = 11
                ElseIf (Rs.Fields("descr2").Value & "") <> "" Then
                    HeadSpaces = 13
                ElseIf (Rs.Fields("descr3").Value & "") <> "" Then
                    HeadSpaces = 15
                ElseIf (Rs.Fields("descr4").Value & "") <> "" Then
                    HeadSpaces = 17
                End If

                ' For example, HeadSpaces 13 and xmlhead " Sales " give 13 spaces followed by
                ' "<Sales>".
                HeadStr = Space(CInt(HeadSpaces)) & "<" & Trim(Rs.Fields("xmlhead").Value & "") & ">"
                ' A row becomes a complete element when fig is false or the head is a total
                ' (prefix TOT) or one of the listed heads. The value comes from Val, so a figure
                ' of "1250.50" yields "<Sales>1250.5</Sales>" and non-numeric text yields 0.
                If (Rs.Fields("fig").Value & "") = False Or _
                    UCase(Microsoft.VisualBasic.Left(Trim(Rs.Fields("xmlhead").Value & ""), 3)) = "TOT" Or _
                    UCase(Trim(Rs.Fields("xmlhead").Value & "")) = "NETBLOCK" Or _
                    UCase(Trim(Rs.Fields("xmlhead").Value & "")) = "PBT" Or _
                    UCase(Trim(Rs.Fields("xmlhead").Value & "")) = "PBIDTA" Or _
                    UCase(Trim(Rs.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX" Or _
                    UCase(Trim(Rs.Fields("xmlhead").Value & "")) = "AMTAVLAPPR" Or _
                    UCase(Trim(Rs.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") Or _
                    UCase(Trim(Rs.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") Or _
                    UCase(Trim(Rs.Fields("xmlhead").Value & "")) = UCase("BalToBalSheet") Then
                    FinalHStr = HeadStr & Val(Rs.Fields("figure").Value & "") & "</" & Trim(Rs.Fields("xmlhead").Value & "") & ">"
                Else
                    ' Other rows write only the opening tag; the closing tag is stored in the slot
                    ' for its level, replacing any earlier one there.
                    If Trim(Rs.Fields("descr1").Value & "") <> "" Then
                        HeadContD = Space(11) & "</" & Trim(Rs.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(Rs.Fields("descr2").Value & "") <> "" Then
                        HeadContE = Space(13) & "</" & Trim(Rs.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(Rs.Fields("descr3").Value & "") <> "" Then
                        HeadContF = Space(15) & "</" & Trim(Rs.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(Rs.Fields("descr4").Value & "") <> "" Then
                        HeadContG = Space(17) & "</" & Trim(Rs.Fields("xmlhead").Value & "") & ">"
                    End If
                    FinalHStr = HeadStr
                End If

                ' InStr returns a position, and And with the Boolean leaves it non-zero only when
                ' the tag is found and TempType matches. For BAL, MiscAdjust is opened just before
                ' the MiscExpndr line.
                ChkDoneDisAsDed = InStr(1, FinalHStr, "<MiscExpndr>", CompareMethod.Text) And _
                    TempType = "BAL"
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine("           <MiscAdjust>")
                End If
                ' For PL, unless GlYear is "2007-08", a line containing TaxOnDividendForEarYr is
                ' written with that name changed to AnyOtherAppr, and the checks in the Else
                ' branch are skipped for that row.
                ChkMiscApp = (InStr(1, FinalHStr, "TaxOnDividendForEarYr", CompareMethod.Text) And _
                    TempType = "PL") And GlYear <> "2007-08"
                If ChkMiscApp Then
                    SWrec.WriteLine(Replace(FinalHStr, "TaxOnDividendForEarYr", "AnyOtherAppr"))
                Else
                    ' The Freight row first closes the DutyTaxPay wrapper opened at Purchases and
                    ' clears the prefix, then is written itself.
                    ChkDoneDisAsDed = InStr(1, FinalHStr, "<Freight>", CompareMethod.Text) And _
                    TempType = "PL"
                    If ChkDoneDisAsDed Then
                        SWrec.WriteLine("           </DutyTaxPay>")
                        Ok4 = False
                        String_ToPrint = ""
                    End If

                    ' Once AmtDisallUs40 appears in OI, Ok1 stays set until a headbreak row at
                    ' indent 13 closes that wrapper.
                    ChkDoneDisAsDed = InStr(1, FinalHStr, "<AmtDisallUs40>", CompareMethod.Text) And TempType = "OI"
                    If ChkDoneDisAsDed Then
                        Ok1 = True
                    End If

                    ' While Ok1 is set, Mid(..., 3) removes the first two characters, shifting
                    ' each line two spaces left; only the AmtDisallUs40PyNowAll line keeps its
                    ' full indent.
                    If Ok1 Then
                        ChkDoneDisAsDed = InStr(1, FinalHStr, "<AmtDisallUs40PyNowAll>", CompareMethod.Text) And TempType = "OI"
                        If ChkDoneDisAsDed Then
                            SWrec.WriteLine(FinalHStr)
                        Else
                            SWrec.WriteLine(Mid(FinalHStr, 3))
                        End If

                    ElseIf InStr(1, FinalHStr, "<MethodOfAcct>", CompareMethod.Text) And TempType = "OI" Then
                        ' The MethodOfAcct row is replaced by values read from the OI_6 rows with
                        ' slno below 3. A first-row Figure of "Cash System" gives CASH and
                        ' anything else gives MERC; a second-row "Yes" gives Y and anything else
                        ' N. With no rows, MERC and N are written.
                        Dim Rs1 As ADODB.Recordset = New ADODB.Recordset

                        Rs1.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_6' and slno < 3 order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If Rs1.RecordCount > 0 Then
                            Rs1.MoveFirst()
                            If Not IsDBNull(Rs1.Fields("Figure").Value & "") Then
                                If Trim(Rs1.Fields("Figure").Value & "") = "Cash System" Then
                                    SWrec.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                                Else
                                    SWrec.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                            Else
                                SWrec.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            End If
                            Rs1.MoveNext()
                            If Not Rs1.EOF AndAlso Not IsDBNull(Rs1.Fields("Figure").Value & "") Then
                                If Trim(Rs1.Fields("Figure").Value & "") = "Yes" Then
                                    SWrec.WriteLine("           <ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                Else
                                    SWrec.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                SWrec.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                        Else
                            SWrec.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            SWrec.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                        End If
                        Rs1.Close()
                        Rs1 = Nothing
                        Rs.MoveNext()
                    Else
                        ' Ordinary lines carry the current prefix, which puts them two spaces
                        ' deeper while a wrapper is open.
                        SWrec.WriteLine(String_ToPrint & FinalHStr)
                    End If

                End If

                ' After either of these OI heads, an AmtUs43B wrapper opens two spaces deeper than
                ' the row, and the prefix indents the rows that follow until a headbreak closes
                ' it.
                ChkDoneDisAsDed = InStr(1, FinalHStr, "<AmtDisallUs43BPyNowAll>", CompareMethod.Text) And TempType = "OI"
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine(Space(CInt(HeadSpaces)) & "  <AmtUs43B>")
                    Ok2 = True
                    String_ToPrint = "  "
                End If
                ChkDoneDisAsDed = InStr(1, FinalHStr, "<AmtDisall43B>", CompareMethod.Text) And TempType = "OI"
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine(Space(CInt(HeadSpaces)) & "  <AmtUs43B>")
                    Ok2 = True
                    String_ToPrint = "  "
                End If
                ' ExciseCustomsVAT opens the same way after this OI head.
                ChkDoneDisAsDed = InStr(1, FinalHStr, "<AmtExciseCustomsVATOutstanding>", CompareMethod.Text) And TempType = "OI"
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine(Space(CInt(HeadSpaces)) & "  <ExciseCustomsVAT>")
                    Ok3 = True
                    String_ToPrint = "  "
                End If

                ' The PL ExciseCustomsVAT wrapper closes at TotExciseCustomsVAT only if
                ' RatesTaxesPays opened it.
                ChkDoneDisAsDed = InStr(1, FinalHStr, "<TotExciseCustomsVAT>", CompareMethod.Text) And TempType = "PL" And Ok5
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine("             </ExciseCustomsVAT>")
                    Ok5 = False
                    String_ToPrint = ""
                End If
                ' These tags are written after the total line, so TotFundSrc stays inside FundSrc
                ' and the rows after it go into FundApply.
                ChkDoneDisAsDed = InStr(1, FinalHStr, "<TotFundSrc>", CompareMethod.Text) And TempType = "BAL"
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine("       </FundSrc>")
                    SWrec.WriteLine("       <FundApply>")
                End If

                ChkDoneDisAsDed = InStr(1, FinalHStr, "<TotMiscAdjust>", CompareMethod.Text) And TempType = "BAL"
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine("           </MiscAdjust>")
                End If

                ' After the credits total, CreditsToPL closes and the two debit containers open.
                ChkDoneDisAsDed = InStr(1, FinalHStr, "<TotCreditsToPL>", CompareMethod.Text) And TempType = "PL"
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine("       </CreditsToPL>")
                    SWrec.WriteLine("       <DebitsToPLFor6>")
                    SWrec.WriteLine("       <DebitPlAcnt>")
                End If
                ' DutyTaxPay opens after the Purchases line, so Purchases stays outside it and the
                ' rows up to Freight fall inside.
                ChkDoneDisAsDed = InStr(1, FinalHStr, "<Purchases>", CompareMethod.Text) And TempType = "PL"
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine("           <DutyTaxPay>")
                    Ok4 = True
                    String_ToPrint = "  "
                End If
                ChkDoneDisAsDed = InStr(1, FinalHStr, "<RatesTaxesPays>", CompareMethod.Text) And TempType = "PL"
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine("             <ExciseCustomsVAT>")
                    Ok5 = True
                    String_ToPrint = "  "
                End If
                ' The PBT line closes DebitPlAcnt and opens TaxProvApprFor6; the BalToBalSheet
                ' line later closes TaxProvApprFor6 and DebitsToPLFor6.
                ChkDoneDisAsDed = InStr(1, FinalHStr, "<PBT>", CompareMethod.Text) And TempType = "PL"
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine("       </DebitPlAcnt>")
                    SWrec.WriteLine("       <TaxProvApprFor6>")
                End If
                ChkDoneDisAsDed = InStr(1, FinalHStr, "<BalToBalSheet>", CompareMethod.Text) And TempType = "PL"
                If ChkDoneDisAsDed Then
                    SWrec.WriteLine("       </TaxProvApprFor6>")
                    SWrec.WriteLine("       </DebitsToPLFor6>")
                End If

                ' The EOF guard is needed because the cursor may already have moved past the last
                ' row. The closing written depends on the current row's indent: 13 closes the
                ' indent-11 group, 15 the indent-13 group, and 17 the indent-15 group.
                ChkDoneDisAsDed = Not Rs.EOF AndAlso (Rs.Fields("headbreak").Value & "") = True
                If ChkDoneDisAsDed Then
                    ChkDoneDisAsDed = (HeadSpaces = 13)
                    If ChkDoneDisAsDed Then
                        ' The AmtDisallUs40 wrapper closes without writing the saved HeadContD
                        ' tag.
                        If Ok1 Then
                            Ok1 = False
                            SWrec.WriteLine("           </AmtDisallUs40>")
                        ElseIf Ok2 Then
                            Ok2 = False
                            SWrec.WriteLine(Space(CInt(HeadSpaces)) & "  </AmtUs43B>")
                            SWrec.WriteLine(HeadContD)
                            String_ToPrint = ""
                        ElseIf Ok3 Then
                            Ok3 = False
                            SWrec.WriteLine(Space(CInt(HeadSpaces)) & "  </ExciseCustomsVAT>")
                            SWrec.WriteLine(HeadContD)
                            String_ToPrint = ""
                        ElseIf Ok4 Or Ok5 Then
                            ' While the DutyTaxPay or PL ExciseCustomsVAT wrapper is still open,
                            ' the group closing tag is indented two more spaces and those wrappers
                            ' stay open.
                            SWrec.WriteLine("  " & HeadContD)
                        Else
                            SWrec.WriteLine(HeadContD)
                        End If
                    ElseIf (HeadSpaces = 15) Then
                        SWrec.WriteLine(HeadContE)
                    ElseIf HeadSpaces = 17 Then
                        SWrec.WriteLine(HeadContF)
                    End If
                End If

                ' The guard stops MoveNext from being called when the cursor is already at EOF.
                If Not Rs.EOF Then Rs.MoveNext()
            Loop
        End If
        Rs.Close()
        Rs = Nothing
        Finally
            ' Rs is still set here only if an exception skipped the close above; closing the
            ' writer also flushes and closes the file stream.
            If Rs IsNot Nothing AndAlso Rs.State = ADODB.ObjectStateEnum.adStateOpen Then Rs.Close()
            SWrec.Close()
        End Try

    End Sub
End Class
