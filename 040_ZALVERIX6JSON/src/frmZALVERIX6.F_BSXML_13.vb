' Builds XML fragments for the balance sheet, profit and loss and other-information schedules by
' appending lines to the file at ClientPath with "_Dup" added to its name. F_BSXML_13 reads rows
' of ret_taxauditnew for the current Glcode in pslno order. It turns each row into a leaf element,
' an opening tag, or a closing tag held back for later, and wraps rows with certain tag names in
' extra block tags. edfunGeneral_S copies a tag-delimited span of lines from the file at
' ClientPath itself into that same "_Dup" file. Both methods open the output in append mode, so
' each call adds to what earlier calls wrote, and the caller sets their order.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports ADODB
Partial Public Class frmZALVERIX6
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' TempType picks the schedule: "BAL", "PL" or "OI". Any other value leaves rsBs unopened. Some
    ''' state carries across rows: DupType1 to DupType4 hold pending closing tags for each nesting
    ''' level, LastType is an extra two-space prefix used while a wrapper block is open, and the
    ''' Boolean flags record which wrapper is open so that a later headbreak row can close it.
    ''' </summary>
    Public Sub F_BSXML_13(ByVal TempType As String)
        ' Append mode keeps earlier output in the _Dup file. The writer is closed at the end of
        ' the method, and closing it flushes the written lines.
        Dim Dfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim dest As New StreamWriter(Dfs)
        Dim DupType1 As String
        Dim DupType2 As String
        Dim DupType3 As String
        Dim DupType4 As String
        Dim LastType As String
        Dim AmtDisBlkField As Boolean
        Dim AmtUs36BlkFF As Boolean
        Dim AmtUs36BlkED As Boolean
        Dim DutyTaxPay As Boolean
        Dim ExciseCustomsVAT As Boolean
        Dim PrevFig As String
        Dim PrevType As Double
        ' DupType1 to DupType4 hold the closing tag of the latest block opened at each descr
        ' level, already indented with 11, 13, 15 and 17 spaces. A headbreak row writes them when
        ' it closes that level.
        DupType1 = ""
        DupType2 = ""
        DupType3 = ""
        DupType4 = ""
        LastType = ""
        AmtDisBlkField = False
        AmtUs36BlkFF = False
        AmtUs36BlkED = False
        DutyTaxPay = False
        ExciseCustomsVAT = False
        PrevFig = ""

        Dim rsBs As New ADODB.Recordset
        rsBs.CursorLocation = CursorLocationEnum.adUseClient

        Dim cmdBs As New ADODB.Command
        cmdBs.ActiveConnection = mdMain.con
        ' Glcode is trimmed and bound as a parameter. The same command object serves whichever
        ' query the TempType branch picks.
        cmdBs.Parameters.Append(cmdBs.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Trim(mdMain.Glcode)))

        If TempType = "BAL" Then
            'BSSchedule
            cmdBs.CommandText = "select * from ret_taxauditnew where (d_type = 'BS_6' and code = ?) order by pslno"
            rsBs.Open(cmdBs, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "PL" Then
            cmdBs.CommandText = "select * from ret_taxauditnew where (d_type = 'PL_6' and code = ?) order by pslno"
            rsBs.Open(cmdBs, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "OI" Then
            ' The query leaves out OI rows with an empty xmlhead, because every line written is
            ' built from that tag name.
            cmdBs.CommandText = "select * from ret_taxauditnew where (d_type = 'OI_6' and code = ? and (xmlhead <>'')) order by pslno"
            rsBs.Open(cmdBs, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End If

        ' This runs before the loop, so the xmlhead tested belongs to the row the recordset sits
        ' on right after opening, which is the first row by pslno. A match writes fixed
        ' zero-valued elements ahead of the schedule. The year test takes Val of the first four
        ' characters of GlYear, so a value starting "2019" gives 2019.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 And TempType = "OI" Then
            '30-07-2019
            If rsBs.Fields("xmlhead").Value & "" = "NonComp40aiiiChapXVIIBAmt" Then
                dest.WriteLine("<NonComp40aibChapXVIIBAmt>0</NonComp40aibChapXVIIBAmt>")
            End If
            If rsBs.Fields("xmlhead").Value & "" = "ProfTaxAmtUs41" Then
                dest.WriteLine("<DeemedProfUs33AB>0</DeemedProfUs33AB>")
                dest.WriteLine("<DeemedProfUs33ABA>0</DeemedProfUs33ABA>")
                dest.WriteLine("<DeemedProfUs33AC>0</DeemedProfUs33AC>")
            End If
        End If

        If rsBs.RecordCount > 0 Then
            rsBs.MoveFirst()
            Do While Not rsBs.EOF
                PrevFig = ""
                ' The indent depends on which descr column is the first non-empty one: descr1
                ' gives 11 spaces, descr2 gives 13, descr3 gives 15, descr4 gives 17, and none
                ' gives 0. PrevType also decides which pending closing tag a headbreak row writes.
                PrevType = 0
                'Headtag
                If rsBs.Fields("descr1").Value & "" <> "" Then
                    PrevType = 11
                ElseIf rsBs.Fields("descr2").Value & "" <> "" Then
                    PrevType = 13
                ElseIf rsBs.Fields("descr3").Value & "" <> "" Then
                    PrevType = 15
                ElseIf rsBs.Fields("descr4").Value & "" <> "" Then
                    PrevType = 17
                End If
                PrevFig = Space(PrevType) & "<" & Trim(rsBs.Fields("xmlhead").Value & "") & ">"

                ' A row becomes a leaf element when its fig column reads False, or when its tag is
                ' a Tot total or one of the listed computed heads. TotShortTermLoanAdv is the
                ' exception and is treated as a block. Val turns an empty or non-numeric figure
                ' into 0. For example, figure "1500" on tag PBT at the descr2 level yields 13
                ' spaces followed by <PBT>1500</PBT>.
                If ((rsBs.Fields("fig").Value & "" = False) Or _
                    (UCase(VB.Left(Trim(rsBs.Fields("xmlhead").Value & ""), 3)) = "TOT") Or _
                     (UCase(Trim(rsBs.Fields("xmlhead").Value & "")) = "NETBLOCK") Or _
                  (UCase(Trim(rsBs.Fields("xmlhead").Value & "")) = "PBT") Or _
                  (UCase(Trim(rsBs.Fields("xmlhead").Value & "")) = "PBIDTA") Or _
                  (UCase(Trim(rsBs.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX") Or _
                  (UCase(Trim(rsBs.Fields("xmlhead").Value & "")) = "AMTAVLAPPR") Or _
                    (UCase(Trim(rsBs.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf")) Or _
                    (UCase(Trim(rsBs.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf")) Or _
                    (UCase(Trim(rsBs.Fields("xmlhead").Value & "")) = UCase("BalToBalSheet")) Or _
                    (UCase(Trim(rsBs.Fields("xmlhead").Value & "")) = UCase("OtherResrvTotal"))) And _
                    (UCase(Trim(rsBs.Fields("xmlhead").Value & "")) <> UCase("TotShortTermLoanAdv")) Then

                    PrevFig = PrevFig & Val((rsBs.Fields("figure").Value & "")) & "</" & Trim(rsBs.Fields("xmlhead").Value & "") & ">"
                    'Figure Tag
                ElseIf Trim(rsBs.Fields("descr1").Value & "") <> "" Then
                    ' Otherwise the row opens a block. Only its opening tag is written, and the
                    ' matching closing tag is stored for the level chosen by the same descr test.
                    DupType1 = "           </" & Trim(rsBs.Fields("xmlhead").Value & "") & ">"
                ElseIf Trim(rsBs.Fields("descr2").Value & "") <> "" Then
                    DupType2 = "             </" & Trim(rsBs.Fields("xmlhead").Value & "") & ">"
                ElseIf Trim(rsBs.Fields("descr3").Value & "") <> "" Then
                    DupType3 = "               </" & Trim(rsBs.Fields("xmlhead").Value & "") & ">"
                ElseIf Trim(rsBs.Fields("descr4").Value & "") <> "" Then
                    DupType4 = "                 </" & Trim(rsBs.Fields("xmlhead").Value & "") & ">"
                End If

                'Sum up all assets

                If InStr(1, PrevFig, "<TotalAssets>", CompareMethod.Text) <> 0 And TempType = "BAL" Then
                    ' Assets is closed before the TotalAssets line is written, so the total sits
                    ' outside the Assets block that TotEquityAndLiabilities opened.
                    dest.WriteLine("       </Assets>")
                End If

                ' In PL, Freight closes the DutyTaxPay block that Purchases opened and drops the
                ' extra indent. This happens before the Freight line itself is written.
                If InStr(1, PrevFig, "<Freight>", CompareMethod.Text) <> 0 And TempType = "PL" Then
                    dest.WriteLine("           </DutyTaxPay>")
                    DutyTaxPay = False
                    LastType = ""
                End If
                ' Once AmtDisallUs40 appears in OI, every later row takes the branch below until a
                ' level-2 headbreak row closes that block.
                If InStr(1, PrevFig, "<AmtDisallUs40>", CompareMethod.Text) <> 0 And TempType = "OI" Then
                    AmtDisBlkField = True
                End If

                If AmtDisBlkField = True Then
                    ' Rows inside the AmtDisallUs40 block bypass the Reserve1 handling and the
                    ' LastType prefix. Mid(PrevFig, 3) drops the first two characters, which
                    ' removes two spaces of indent. The AmtDisallUs40PyNowAll row is the exception
                    ' and keeps its full indent. The block's own opening row also comes through
                    ' here, because the flag is set just above.
                    If InStr(1, PrevFig, "<AmtDisallUs40PyNowAll>", CompareMethod.Text) <> 0 And TempType = "OI" Then
                        dest.WriteLine(PrevFig)
                        GoTo ab
                    Else
                        dest.WriteLine(Mid(PrevFig, 3))
                        GoTo ab
                    End If
                Else
                    'Write Current Financial Year Additional assessee info  in 2016-2017 Regime
                    If InStr(1, PrevFig, "<MethodOfAcct>", CompareMethod.Text) <> 0 And TempType = "OI" Then
                        ' MethodOfAcct is not taken from the current row. A second query reads
                        ' OI_6 rows with slno below 3. The first row's Figure gives CASH only for
                        ' the exact text "Cash System" and MERC otherwise. The second row's Figure
                        ' gives Y only for "Yes" and N otherwise. With no rows, the defaults are
                        ' MERC and N.
                        Dim RsAsstTag As New ADODB.Recordset
                        Dim cmdAsst As New ADODB.Command
                        cmdAsst.ActiveConnection = mdMain.con
                        cmdAsst.CommandText = "select * from ret_taxauditnew where code = ? and d_type = 'OI_6' and slno < 3 order by slno"
                        cmdAsst.Parameters.Append(cmdAsst.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Trim(mdMain.Glcode)))
                        RsAsstTag.Open(cmdAsst, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If RsAsstTag.RecordCount > 0 Then
                            RsAsstTag.MoveFirst()
                            If Not IsDBNull(RsAsstTag.Fields("Figure").Value & "") Then
                                If Trim(RsAsstTag.Fields("Figure").Value & "") = "Cash System" Then
                                    dest.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                                Else
                                    dest.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")

                                End If
                            Else
                                dest.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            End If
                            RsAsstTag.MoveNext()
                            If Not IsDBNull(RsAsstTag.Fields("Figure").Value & "") Then
                                If Trim(RsAsstTag.Fields("Figure").Value & "") = "Yes" Then
                                    dest.WriteLine("           <ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                Else
                                    dest.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                dest.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                        Else
                            dest.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            dest.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                        End If
                        RsAsstTag.Close()
                        RsAsstTag = Nothing
                        ' This advance, together with the one at the end of the loop, skips the
                        ' row after MethodOfAcct, so that row writes no element of its own. The
                        ' headbreak test after ab then reads the headbreak of the skipped row.
                        rsBs.MoveNext()
                        GoTo ab
                    End If
                End If

                ' Reserve1 rows are rewritten as an OtherResrvDtls group. StartCnt is 10, the
                ' length of "<Reserve1>", so the amount is the text between that tag and its
                ' closing tag. For "<Reserve1>2500</Reserve1>", EndCnt is 15 and Mid takes 4
                ' characters from position 11, giving 2500. A zero amount writes nothing, and so
                ' does a Reserve1 opening tag with no closing tag, where EndCnt is 0.
                If Mid(Trim(PrevFig), 1, Len("<Reserve1>")) = "<Reserve1>" Then
                    Dim StartCnt As Integer
                    Dim EndCnt As Integer
                    StartCnt = 10
                    EndCnt = InStr(Trim(PrevFig), "</Reserve1>", CompareMethod.Text)
                    If EndCnt > StartCnt Then

                        If Val(VB.Mid(Trim(PrevFig), StartCnt + 1, EndCnt - StartCnt - 1)) <> 0 Then
                            dest.WriteLine(LastType & "<OtherResrvDtls>")
                            ' Nature comes from descr4 unless descr4 is blank or exactly "__". The
                            ' amount line keeps PrevFig's indent, with the tag renamed to Amount.
                            If Trim(rsBs.Fields("descr4").Value & "") <> "" And Trim(rsBs.Fields("descr4").Value & "") <> "__" Then
                                dest.WriteLine(LastType & "<Nature>" & Trim(rsBs.Fields("descr4").Value & "") & "</Nature>")
                            Else
                                dest.WriteLine(LastType & "<Nature>Other Reserve</Nature>")
                            End If
                            dest.WriteLine(LastType & Replace(PrevFig, "Reserve1", "Amount"))
                            dest.WriteLine(LastType & "</OtherResrvDtls>")
                        End If
                    End If
                Else
                    ' A bare OtherResrvDtls opening row is not written, since each Reserve1 row
                    ' writes its own OtherResrvDtls wrapper.
                    If Trim(PrevFig) <> "<OtherResrvDtls>" Then
                        dest.WriteLine(LastType & PrevFig)
                    End If
                End If

' The AmtDisallUs40 and MethodOfAcct paths jump here. Every row runs the tag checks below,
' whichever path it took.
ab:
                ' These OI rows open a wrapper block after their own line has been written.
                ' LastType "  " then adds two spaces to later lines written through LastType,
                ' until a level-2 headbreak closes the wrapper. Both 43B tags share the
                ' AmtUs36BlkFF flag.
                If InStr(1, PrevFig, "<AmtDisallUs43BPyNowAll>", CompareMethod.Text) <> 0 And TempType = "OI" Then
                    dest.WriteLine(Space(PrevType) & "  <AmtUs43B>")
                    AmtUs36BlkFF = True
                    LastType = "  "
                End If
                If InStr(1, PrevFig, "<AmtDisall43B>", CompareMethod.Text) <> 0 And TempType = "OI" Then
                    dest.WriteLine(Space(PrevType) & "  <AmtUs43B>")
                    AmtUs36BlkFF = True
                    LastType = "  "
                End If
                If InStr(1, PrevFig, "<AmtExciseCustomsVATOutstanding>", CompareMethod.Text) <> 0 And TempType = "OI" Then
                    dest.WriteLine(Space(PrevType) & "  <ExciseCustomsVAT>")
                    AmtUs36BlkED = True
                    LastType = "  "
                End If

                ' ExciseCustomsVAT is closed only if the RatesTaxesPays branch opened it, so a
                ' TotExciseCustomsVAT row with no such block writes no closing tag.
                If InStr(1, PrevFig, "<TotExciseCustomsVAT>", CompareMethod.Text) <> 0 And TempType = "PL" And ExciseCustomsVAT = True Then
                    dest.WriteLine("             </ExciseCustomsVAT>")
                    ExciseCustomsVAT = False
                    LastType = ""
                End If
                ' In BAL, the total line of the equity side is written inside EquityAndLiablities.
                ' That block then closes and Assets opens for the rows that follow.
                If InStr(1, PrevFig, "<TotEquityAndLiabilities>", CompareMethod.Text) <> 0 And TempType = "BAL" Then
                    dest.WriteLine("       </EquityAndLiablities>")
                    dest.WriteLine("       <Assets>")
                    'PL/Other Income Tags
                End If

				' These section boundaries are keyed on fixed tag names, and the row's own line
				' has already been written. As a result, Purchases, RatesTaxesPays and PBT sit
				' just before the block they open, while TotCreditsToPL and BalToBalSheet sit
				' inside the blocks they end.
				If InStr(1, PrevFig, "<TotMiscAdjust>", CompareMethod.Text) <> 0 And TempType = "BAL" Then
					dest.WriteLine("           </MiscAdjust>")
				ElseIf InStr(1, PrevFig, "<TotCreditsToPL>", CompareMethod.Text) <> 0 And TempType = "PL" Then   'In CreditsToPL block
                    dest.WriteLine("       </CreditsToPL>")
                    dest.WriteLine("       <DebitsToPLFor6>")
                    dest.WriteLine("       <DebitPlAcnt>")
                ElseIf InStr(1, PrevFig, "<Purchases>", CompareMethod.Text) <> 0 And TempType = "PL" Then    'Block Start Tag
                    dest.WriteLine("           <DutyTaxPay>")
                    DutyTaxPay = True
                    LastType = "  "
                ElseIf InStr(1, PrevFig, "<RatesTaxesPays>", CompareMethod.Text) <> 0 And TempType = "PL" Then     'Block Start Tag
                    dest.WriteLine("             <ExciseCustomsVAT>")
                    ExciseCustomsVAT = True
                    LastType = "  "
                ElseIf InStr(1, PrevFig, "<PBT>", CompareMethod.Text) <> 0 And TempType = "PL" Then    'Block Start Tag [There is no block end for DebitsToPLFor6 So End the DebitsToPLFor6 with the First Rivision]
                    dest.WriteLine("       </DebitPlAcnt>")
                    dest.WriteLine("       <TaxProvApprFor6>")
                ElseIf InStr(1, PrevFig, "<BalToBalSheet>", CompareMethod.Text) <> 0 And TempType = "PL" Then
                    dest.WriteLine("       </TaxProvApprFor6>")
                    dest.WriteLine("       </DebitsToPLFor6>")
                End If
                'Block Closing Tags
				If rsBs.Fields("headbreak").Value & "" = True Then
					If PrevType = 13 Then
                        ' At level 2, any open OI wrapper is closed first. AmtDisallUs40 ends
                        ' without writing DupType1. The 43B and excise wrappers are followed by
                        ' DupType1 and reset LastType. While DutyTaxPay or ExciseCustomsVAT is
                        ' open, DupType1 gets two more spaces to match the shifted lines.
                        If AmtDisBlkField = True Then
                            AmtDisBlkField = False
                            dest.WriteLine("           </AmtDisallUs40>")
                        ElseIf AmtUs36BlkFF = True Then
                            AmtUs36BlkFF = False
                            dest.WriteLine(Space(PrevType) & "  </AmtUs43B>")
                            dest.WriteLine(DupType1)
                            LastType = ""
                        ElseIf AmtUs36BlkED = True Then
                            AmtUs36BlkED = False
                            dest.WriteLine(Space(PrevType) & "  </ExciseCustomsVAT>")
                            dest.WriteLine(DupType1)
                            LastType = ""
                        ElseIf DutyTaxPay = True Or ExciseCustomsVAT = True Then
                            dest.WriteLine("  " & DupType1)
                        Else
                            dest.WriteLine(DupType1)
                        End If
                    ElseIf PrevType = 15 Then
                        ' At level 3, the stored level-2 closing tag is written once and then
                        ' cleared, so a second headbreak at this level writes nothing.
                        If DupType2 <> "" Then
                            dest.WriteLine(DupType2)
                        End If
                        DupType2 = ""
                    ElseIf PrevType = 17 Then
                        ' At level 4, a pending level-4 closing tag takes priority. Otherwise the
                        ' level-3 tag is written, and the two loan detail groups also close their
                        ' parent element, LongTrmLoanAdv or TotShortTermLoanAdv.
                        If DupType4 <> "" Then
                            dest.WriteLine(DupType4)
                            DupType4 = ""
                        Else
                            dest.WriteLine(DupType3)
                            If Trim(DupType3) = "</LTLoanAdvDtls>" Then
                                dest.WriteLine("          </LongTrmLoanAdv>")
                            ElseIf Trim(DupType3) = "</STLoanAdvDtls>" Then
                                dest.WriteLine("          </TotShortTermLoanAdv>")
                            End If
                            DupType3 = ""
                        End If
                    End If
                End If
                rsBs.MoveNext()
            Loop
        End If
        rsBs.Close()
        rsBs = Nothing
        dest.Close()
    End Sub
    ''' <summary>
    ''' Copies one span of lines from the file at ClientPath to its _Dup file, ignoring case in all
    ''' matches. Copying starts at the first line that contains StartStr but not the trimmed EndStr,
    ''' and stops after writing the first later line that contains EndStr. Lines that trim to
    ''' exactly &lt;PANofEmployer /&gt; are left out. If no start line is found, nothing is written.
    ''' </summary>
    Private Sub edfunGeneral_S(ByVal StartStr As String, ByVal EndStr As String)
        Dim line As String
        Dim Start As Integer
        ' fs is a field of the class. FileMode.Open requires the file to exist already. Closing sr
        ' also closes fs.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim Dfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim dest As New StreamWriter(Dfs)
        Dim sr As New StreamReader(fs)
        Do While sr.Peek() > -1
            line = sr.ReadLine()
            ' Start stays 0 until a line has been written. Until then, only a start line falls
            ' through to the writing code.
            If Start = 1 Then
            ElseIf InStr(line, StartStr, CompareMethod.Text) <> 0 And InStr(line, Trim(EndStr), CompareMethod.Text) = 0 Then
            Else
                Continue Do
            End If
            If Trim(line) = "<PANofEmployer />" Then
                Continue Do
            End If
            dest.WriteLine(line)
            ' Here EndStr is matched untrimmed, while the start test uses its trimmed form.
            If InStr(line, EndStr, CompareMethod.Text) <> 0 Then
                Exit Do
            End If
            Start = 1
        Loop
        sr.Close()
        dest.Close()
    End Sub

End Class
