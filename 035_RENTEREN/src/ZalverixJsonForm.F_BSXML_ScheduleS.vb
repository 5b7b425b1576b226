' Writes indented XML schedule elements to the end of the file at ClientPath plus "_Dup". The
' elements come either from ret_taxauditnew rows or from a block of lines copied out of ClientPath
' itself. F_BSXML reads the rows for one schedule (BAL, PL or OI) and the current Glcode through
' CodeCommand. It turns each row into a leaf element, an opening tag or a stored closing tag, and
' adds fixed wrapper elements around certain heads. edfunGeneral_S copies the lines between a
' start marker and an end marker. Both append to the same _Dup file, so the order callers run them
' in is the order of the output, and they share the class members con, Glcode, GlYear and
' ClientPath.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.Logging
Imports System.IO
Imports System.Windows.Forms.Cursor
Imports Microsoft.VisualBasic.DateAndTime

Partial Public Class ZalverixJsonForm
    Inherits Form

#Region "ZalverixZalverixEd"
    ''' <summary>
    ''' Any SQL passed here must hold exactly one ? placeholder, because exactly one input parameter
    ''' is appended. That parameter is Glcode with surrounding spaces removed, sent as a Unicode
    ''' string of up to 255 characters, and the command runs on the shared connection con.
    ''' </summary>
    Private Function CodeCommand(ByVal Sql As String) As ADODB.Command
        Dim Cmd As New ADODB.Command
        Cmd.ActiveConnection = con
        Cmd.CommandText = Sql
        Cmd.Parameters.Append(Cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        Return Cmd
    End Function

    ''' <summary>
    ''' TempType picks which d_type rows become XML, and the rows are handled in pslno order so that
    ''' the inserted wrapper tags open and close in sequence. Lines are appended after whatever the
    ''' _Dup file already holds.
    ''' </summary>
    Sub F_BSXML(ByVal TempType As String)
        Dim Fso As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Fss As New StreamWriter(Fso)
        ' These hold one pending closing tag per indentation depth (11, 13, 15 and 17 spaces), so
        ' a later container at the same depth overwrites the stored tag.
        Dim Scl As String = ""
        Dim SSCl As String = ""
        Dim SSSCl As String = ""
        Dim SSSSCl As String = ""
        ' mrec is an extra two-space prefix put on written lines while an inserted wrapper such as
        ' DutyTaxPay or AmtUs43B is open, and the Trk flags record which wrapper needs closing.
        Dim mrec As String = ""
        Dim TrkDisallAmt As Boolean = False
        Dim TrkDisallAmt1 As Boolean = False
        Dim TrkDisallAmt43B As Boolean = False
        Dim TrkMiscAdjust As Boolean = False
        Dim TrkDebitsToPL As Boolean = False
        Dim Cnt As String = ""
        ' Sp is the indentation of the current row, taken from the first non-empty descr column:
        ' descr1 gives 11, descr2 gives 13, descr3 gives 15, descr4 gives 17, and none gives 0.
        Dim Sp As Double
        Dim TempRs As New Recordset
        TempRs.CursorLocation = CursorLocationEnum.adUseClient
        If TempType = "BAL" Then
            TempRs.Open(CodeCommand("select * from ret_taxauditnew where (d_type = 'BS_4' and code = ? and pslno <268) order by pslno"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "PL" Then
            ' The year is the first four characters of GlYear read as a number. Before 2014 PL
            ' stops below pslno 273, and from 2014 every PL_4 row is read.
            If Val(VB.Left(GlYear, 4)) < 2014 Then
                TempRs.Open(CodeCommand("select * from ret_taxauditnew where (d_type = 'PL_4' and code = ? and pslno <273) order by pslno"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            Else
                TempRs.Open(CodeCommand("select * from ret_taxauditnew where (d_type = 'PL_4' and code = ?) order by pslno"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            End If
        ElseIf TempType = "OI" Then
            ' OI rows with an empty xmlhead are not selected.
            TempRs.Open(CodeCommand("select * from ret_taxauditnew where (d_type = 'OI_4' and code = ? and (xmlhead <>'')) order by pslno"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        End If
        ' With no rows nothing is written, but the recordset and the writer are still closed
        ' afterwards.
        If TempRs.RecordCount > 0 Then
            TempRs.MoveFirst()
            While TempRs.EOF = False
                Cnt = ""
                Sp = 0
                If TempRs("descr1").Value & "" <> "" Then
                    Sp = 11
                ElseIf TempRs("descr2").Value & "" <> "" Then
                    Sp = 13
                ElseIf TempRs("descr3").Value & "" <> "" Then
                    Sp = 15
                ElseIf TempRs("descr4").Value & "" <> "" Then
                    Sp = 17
                End If
                ' OI14A is a class member that is set here and never cleared in this method, so it
                ' stays True once any row carries this head.
                If TempRs("xmlhead").Value & "" = "AmountOfExpDisAllwUs14A" Then
                    OI14A = True
                End If
                ' From 2017 on, three OI heads get fixed zero-valued elements written, unindented,
                ' just before their own line.
                If Val(VB.Left(GlYear, 4)) >= 2017 And TempType = "OI" Then
                    If TempRs("xmlhead").Value & "" = "NonComp40aiiiChapXVIIBAmt" Then
                        Fss.WriteLine("<NonComp40aibChapXVIIBAmt>0</NonComp40aibChapXVIIBAmt>")
                    End If
                    If TempRs("xmlhead").Value & "" = "TotAmtUs43b" Then
                        Fss.WriteLine("<RailwayAssetsPayable>0</RailwayAssetsPayable>")
                    End If
                    If TempRs("xmlhead").Value & "" = "ProfTaxAmtUs41" Then
                        Fss.WriteLine("<DeemedProfUs33AB>0</DeemedProfUs33AB>")
                        Fss.WriteLine("<DeemedProfUs33ABA>0</DeemedProfUs33ABA>")
                    End If
                End If
                Cnt = Space(Sp) & "<" & Trim(TempRs("xmlhead").Value & "") & ">"
                ' A row becomes a complete leaf element when its fig column compares as false or
                ' its head is a total (starting with TOT) or one of the listed result heads. The
                ' fig comparison is a late-bound string-to-Boolean test that Option Strict Off
                ' allows. Any other row is a container: its opening tag is written now and its
                ' closing tag is kept for a later headbreak row.
                If (TempRs("fig").Value & "" = False) Or (UCase(VB.Left(Trim(TempRs("xmlhead").Value & ""), 3)) = "TOT") Or (UCase(Trim(TempRs("xmlhead").Value & "")) = "NETBLOCK") Or (UCase(Trim(TempRs("xmlhead").Value & "")) = "PBT") Or (UCase(Trim(TempRs("xmlhead").Value & "")) = "PBIDTA") Or (UCase(Trim(TempRs("xmlhead").Value & "")) = "PROFITAFTERTAX") Or (UCase(Trim(TempRs("xmlhead").Value & "")) = "AMTAVLAPPR") Or (UCase(Trim(TempRs("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf")) Or (UCase(Trim(TempRs("xmlhead").Value & "")) = UCase("NetProfit")) Then
                    If TempType = "OI" Then
                        ' Zero stock valuations become the code 2, and a ChngStockValMetFlg figure
                        ' of 0 or 1 becomes N or Y. For example, figure 1 yields
                        ' <ChngStockValMetFlg>Y</ChngStockValMetFlg>. Other figures go through
                        ' Val, so non-numeric text writes 0.
                        If (Trim(Cnt) = "<ValRawMaterial>" Or Trim(Cnt) = "<ValFinishedGoods>") And Val(TempRs("figure").Value & "") = 0 Then
                            Cnt += "2</" & Trim(TempRs("xmlhead").Value & "") & ">"
                        ElseIf TempType = "OI" And Trim(Cnt) = "<ChngStockValMetFlg>" And Val(TempRs("figure").Value & "") = 0 Then
                            Cnt += "N</" & Trim(TempRs("xmlhead").Value & "") & ">"
                        ElseIf TempType = "OI" And Trim(Cnt) = "<ChngStockValMetFlg>" And Val(TempRs("figure").Value & "") = 1 Then
                            Cnt += "Y</" & Trim(TempRs("xmlhead").Value & "") & ">"
                        Else
                            Cnt += CStr(Val(TempRs("figure").Value & "")) & "</" & Trim(TempRs("xmlhead").Value & "") & ">"
                        End If
                    Else
                        Cnt += CStr(Val(TempRs("figure").Value & "")) & "</" & Trim(TempRs("xmlhead").Value & "") & ">"
                    End If
                Else
                    ' The closing tag is stored at this row's depth. For example, a descr2 row
                    ' with head X stores 13 spaces plus </X> in SSCl, which is written when a
                    ' later descr3 row carries headbreak.
                    If Trim(TempRs("descr1").Value & "") = "" Then
                        If Trim(TempRs("descr2").Value & "") = "" Then
                            If Trim(TempRs("descr3").Value & "") = "" Then
                                If Trim(TempRs("descr4").Value & "") = "" Then
                                Else
                                    SSSSCl = Space(17) & "</" & Trim(TempRs("xmlhead").Value & "") & ">"
                                End If
                            Else
                                SSSCl = Space(15) & "</" & Trim(TempRs("xmlhead").Value & "") & ">"
                            End If
                        Else
                            SSCl = Space(13) & "</" & Trim(TempRs("xmlhead").Value & "") & ">"
                        End If
                    Else
                        Scl = Space(11) & "</" & Trim(TempRs("xmlhead").Value & "") & ">"
                    End If
                End If
                ' InStr returns a position, and And is bitwise here with True as -1, so a position
                ' such as 12 And -1 stays 12 and the test passes, while a zero position or a False
                ' comparison yields 0.
                If (InStr(1, Cnt, "<MiscExpndr>", vbTextCompare) And TempType = "BAL") Then
                    Fss.WriteLine(Space(11) & "<MiscAdjust>")
                End If
                If (InStr(1, Cnt, "<Freight>", vbTextCompare) And TempType = "PL") Then
                    Fss.WriteLine(Space(11) & "</DutyTaxPay>")
                    TrkDebitsToPL = False
                    mrec = ""
                End If
                ' From AmtDisallUs40 on, including that row, OI lines are written with their first
                ' two characters cut (two spaces less indent) and without mrec. This lasts until a
                ' headbreak on a descr2 row writes </AmtDisallUs40> and clears the flag.
                If InStr(1, Cnt, "<AmtDisallUs40>", vbTextCompare) And TempType = "OI" Then
                    TrkDisallAmt = True
                End If
                If TrkDisallAmt Then
                    If (InStr(1, Cnt, "<AmtDisallUs40PyNowAll>", vbTextCompare) And TempType = "OI") Then
                        Fss.WriteLine(Cnt)
                    Else
                        Fss.WriteLine(Mid(Cnt, 3))
                    End If
                Else
                    ' The MethodOfAcct row is not written as it stands. Instead, the first two
                    ' OI_4 rows by slno supply its value. A first Figure of "Cash System" gives
                    ' CASH and anything else or null gives MERC; a second Figure of "Yes" gives Y
                    ' and otherwise N. With no rows, MERC and N are written.
                    If InStr(1, Cnt, "<MethodOfAcct>", vbTextCompare) And TempType = "OI" Then
                        Dim TmpRs As New ADODB.Recordset
                        TmpRs.Open(CodeCommand("select * from ret_taxauditnew where code = ? and d_type = 'OI_4' and slno < 3 order by slno"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        If TmpRs.RecordCount > 0 Then
                            TmpRs.MoveFirst()
                            If Not IsDBNull(TmpRs.Fields("Figure").Value) Then
                                If TmpRs.Fields("Figure").Value = "Cash System" Then
                                    Fss.WriteLine(Space(11) & "<MethodOfAcct>CASH</MethodOfAcct>")
                                Else
                                    Fss.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                            Else
                                Fss.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                            End If
                            TmpRs.MoveNext()
                            If Not TmpRs.EOF AndAlso Not IsDBNull(TmpRs.Fields("Figure").Value) Then
                                If TmpRs.Fields("Figure").Value = "Yes" Then
                                    Fss.WriteLine(Space(11) & "<ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                Else
                                    Fss.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                Fss.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                        Else
                            Fss.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                            Fss.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                        End If
                        TmpRs.Close()
                        TmpRs = Nothing
                        ' This extra MoveNext skips the main row after MethodOfAcct, so together
                        ' with the loop's own MoveNext two rows are consumed.
                        TempRs.MoveNext()
                    Else
                        Fss.WriteLine(mrec & Cnt)
                    End If
                End If
                ' These heads open an AmtUs43B wrapper two spaces deeper than the row and switch
                ' on the mrec indent. The next headbreak at depth 13 closes the wrapper and then
                ' writes Scl.
                If (InStr(1, Cnt, "<AmtDisallUs43BPyNowAll>", vbTextCompare) And TempType = "OI") Then
                    Fss.WriteLine(Space(Sp) & "  <AmtUs43B>")
                    TrkDisallAmt43B = True
                    mrec = "  "
                End If
                If (InStr(1, Cnt, "<AmtDisall43B>", vbTextCompare) And TempType = "OI") Then
                    Fss.WriteLine(Space(Sp) & "  <AmtUs43B>")
                    TrkDisallAmt43B = True
                    mrec = "  "
                End If
                If (InStr(1, Cnt, "<AmtExciseCustomsVATOutstanding>", vbTextCompare) And TempType = "OI") Then
                    Fss.WriteLine(Space(Sp) & "  <ExciseCustomsVAT>")
                    TrkDisallAmt1 = True
                    mrec = "  "
                End If
                ' RatesTaxesPays opens ExciseCustomsVAT under TrkMiscAdjust, and this close runs
                ' only when that flag is set, so a PL schedule without RatesTaxesPays gets no
                ' closing tag here.
                If (InStr(1, Cnt, "<TotExciseCustomsVAT>", vbTextCompare) And TempType = "PL" And TrkMiscAdjust = True) Then
                    Fss.WriteLine(Space(13) & "</ExciseCustomsVAT>")
                    TrkMiscAdjust = False
                    mrec = ""
                End If
                ' Section totals close the current balance sheet group and open the next:
                ' TotFundSrc moves from FundSrc to FundApply, and TotFundApply moves on to
                ' NoBooksOfAccBS.
                If (InStr(1, Cnt, "<TotFundSrc>", vbTextCompare) And TempType = "BAL") Then
                    Fss.WriteLine(Space(7) & "</FundSrc>")
                    Fss.WriteLine(Space(7) & "<FundApply>")
                End If
                If (InStr(1, Cnt, "<TotFundApply>", vbTextCompare) And TempType = "BAL") Then
                    Fss.WriteLine(Space(7) & "</FundApply>")
                    Fss.WriteLine(Space(7) & "<NoBooksOfAccBS>")
                    ' This skips the row after TotFundApply, so with the loop's own MoveNext two
                    ' rows are consumed.
                    TempRs.MoveNext()
                End If
                If (InStr(1, Cnt, "<TotMiscAdjust>", vbTextCompare) And TempType = "BAL") Then
                    Fss.WriteLine(Space(11) & "</MiscAdjust>")
                End If
                If (InStr(1, Cnt, "<TotCreditsToPL>", vbTextCompare) And TempType = "PL") Then
                    Fss.WriteLine(Space(7) & "</CreditsToPL>")
                    Fss.WriteLine(Space(7) & "<DebitsToPL>")
                End If
                ' Purchases opens DutyTaxPay with the extra indent, and that wrapper is closed and
                ' the indent reset when a Freight row is reached.
                If (InStr(1, Cnt, "<Purchases>", vbTextCompare) And TempType = "PL") Then
                    Fss.WriteLine(Space(11) & "<DutyTaxPay>")
                    TrkDebitsToPL = True
                    mrec = "  "
                End If
                If (InStr(1, Cnt, "<RatesTaxesPays>", vbTextCompare) And TempType = "PL") Then
                    Fss.WriteLine(Space(13) & "<ExciseCustomsVAT>")
                    TrkMiscAdjust = True
                    mrec = "  "
                End If
                ' PBT closes DebitsToPL and opens TaxProvAppr. ProprietorAccBalTrf then closes
                ' that and opens NoBooksOfAccPL, which NetProfit closes.
                If (InStr(1, Cnt, "<PBT>", vbTextCompare) And TempType = "PL") Then
                    Fss.WriteLine(Space(7) & "</DebitsToPL>")
                    Fss.WriteLine(Space(7) & "<TaxProvAppr>")
                End If
                If (InStr(1, Cnt, "<ProprietorAccBalTrf>", vbTextCompare) And TempType = "PL") Then
                    Fss.WriteLine(Space(7) & "</TaxProvAppr>")
                    Fss.WriteLine(Space(7) & "<NoBooksOfAccPL>")
                    ' This skips the row after ProprietorAccBalTrf, in the same way as after
                    ' TotFundApply.
                    TempRs.MoveNext()
                End If
                If (InStr(1, Cnt, "<NetProfit>", vbTextCompare) And TempType = "PL") Then
                    Fss.WriteLine(Space(7) & "</NoBooksOfAccPL>")
                End If
                If (InStr(1, Cnt, "<SecuritiesPaidAmt>", vbTextCompare) And TempType = "OI" And Val(VB.Left(GlYear, 4)) >= 2019) Then
                    Fss.WriteLine("<MrktLossOthExpLossICDS>0</MrktLossOthExpLossICDS>")
                End If
                ' headbreak marks the last row of a container: a descr2 row closes the depth-11
                ' container, a descr3 row the depth-13 one and a descr4 row the depth-15 one,
                ' while other rows close nothing. At depth 13 an open inserted wrapper is closed
                ' first, and for AmtDisallUs40 the written </AmtDisallUs40> takes the place of
                ' Scl.
                If TempRs("headbreak").Value & "" = True Then
                    If Sp = 13 Then
                        If TrkDisallAmt = True Then
                            TrkDisallAmt = False
                            Fss.WriteLine(Space(11) & "</AmtDisallUs40>")
                        ElseIf TrkDisallAmt43B = True Then
                            TrkDisallAmt43B = False
                            Fss.WriteLine(Space(Sp) & "  </AmtUs43B>")
                            Fss.WriteLine(Scl)
                            mrec = ""
                        ElseIf TrkDisallAmt1 = True Then
                            TrkDisallAmt1 = False
                            Fss.WriteLine(Space(Sp) & "  </ExciseCustomsVAT>")
                            Fss.WriteLine(Scl)
                            mrec = ""
                        ElseIf TrkDebitsToPL = True Or TrkMiscAdjust = True Then
                            ' Inside DutyTaxPay or ExciseCustomsVAT the closing tag gets the same
                            ' two extra spaces as the wrapped lines.
                            Fss.WriteLine("  " & Scl)
                        Else
                            Fss.WriteLine(Scl)
                        End If
                    ElseIf Sp = 15 Then
                        Fss.WriteLine(SSCl)
                    ElseIf Sp = 17 Then
                        Fss.WriteLine(SSSCl)
                    End If
                End If
                TempRs.MoveNext()
            End While
        End If
        TempRs.Close()
        TempRs = Nothing
        ' Closing the writer flushes the buffered lines to the _Dup file.
        Fss.Close()
    End Sub
#End Region
    ''' <summary>
    ''' Copies one block of lines from ClientPath to the end of the _Dup file. Lines are skipped
    ''' until one contains StartStr but not EndStr, compared case-insensitively, and from there each
    ''' line is written until one containing EndStr has been written. If StartStr never appears
    ''' nothing is copied, and if EndStr never follows, copying runs to the end of the file.
    ''' </summary>
    Private Sub edfunGeneral_S(ByVal StartStr As String, ByVal EndStr As String)
        Dim Record As String
        ' _sourceStream is a class member, and it is closed through the reader at the end.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim objFileStreamOutput As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim objStreamWriter As New System.IO.StreamWriter(objFileStreamOutput)
        Dim objstreamreader As New System.IO.StreamReader(_sourceStream)
        Dim BsDone As Integer
        Do While objstreamreader.Peek > -1
            Record = objstreamreader.ReadLine
            ' BsDone stays 0 until the start line has been written, so the marker test applies
            ' only before the block begins.
            If BsDone <> 1 Then
                If Not (InStr(Record, StartStr, CompareMethod.Text) <> 0 And InStr(Record, Trim(EndStr), CompareMethod.Text) = 0) Then
                    Continue Do
                End If
            End If
            ' Empty PANofEmployer elements are dropped anywhere in the block, since the line is
            ' trimmed before the comparison, so one indented by spaces is skipped too.
            If (Trim(Record) = "<PANofEmployer />") Then
                Continue Do
            Else
                objStreamWriter.WriteLine(Record)
                ' The end line itself is written before the loop stops, and a nonzero InStr
                ' position is read as True under Option Strict Off.
                If InStr(Record, EndStr, CompareMethod.Text) Then
                    Exit Do
                End If
            End If
            BsDone = 1
        Loop
        ' Closing the reader also closes _sourceStream, and closing the writer flushes the copied
        ' lines to the _Dup file.
        objstreamreader.Close()
        objStreamWriter.Close()
    End Sub
End Class
