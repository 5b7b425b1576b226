' Writes one section of an XML document line by line, walking the ret_taxauditnew rows for the
' current client in pslno order and appending tags to the file named ClientPath plus "_Dup";
' TempType chooses the balance sheet, profit and loss or other-information rows. Each row's
' xmlhead becomes an element: value rows are written whole with their figure, while group rows
' write only the opening tag and park the closing tag in one of four level variables, which a
' later row flagged headbreak writes out. The indent of 11, 13, 15 or 17 spaces comes from the
' first filled field among descr1 to descr4. Fixed tag names, serial numbers and the year in
' mdMain.GlYear add wrapper tags and repeated detail blocks, and they skip rows. CodeCommand binds
' the trimmed mdMain.Glcode into every query. The file is opened for appending, so the order of
' the caller's BAL, PL and OI calls is the order of the sections in the file.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' TempType is expected to be "BAL", "PL" or "OI"; no other value opens a query on rsBSXML.
    ''' </summary>
    Public Sub F_BSXML_2019(ByVal TempType As String)
        Dim Fs As System.IO.FileStream
        Dim L1 As Integer
        Dim L2 As Integer
        ' Section flags set when a ManufacturingAccount, TradingAccount or GrossProfitFrmBusProf
        ' head row is reached; IsTA decides further down whether OtherIncDtlsAmt amounts are
        ' written as direct expenses or as other income.
        Dim IsMA As Boolean = False
        Dim IsGrossProfFBP As Boolean
        Dim IsTA As Boolean = False
        IsGrossProfFBP = False
        Dim rsBSXML As ADODB.Recordset
        Dim rsRepMSB As ADODB.Recordset
        Dim F2 As System.IO.StreamWriter
        ' EndLine2 to EndLine5 hold the pending closing tag of the latest group head at 11, 13, 15
        ' and 17 spaces; they are never cleared, so each keeps its tag until the next group head
        ' at that level overwrites it.
        Dim EndLine2 As String
        Dim EndLine3 As String
        Dim EndLine4 As String
        Dim EndLine5 As String
        Dim SpaceIs As Double
        Dim EndLine As String
        ' These flags record which wrapper element is open, so the level-13 headbreak handling
        ' below knows which closing tag to write before the parent's closing tag.
        Dim PVISA As Boolean
        Dim AmtUs43B As Boolean
        Dim AmtExciseCustoms As Boolean
        Dim PvtMoney As Boolean
        Dim BankInt As Boolean
        ' Extra two spaces put in front of lines while an AmtUs43B or ExciseCustomsVAT wrapper is
        ' open.
        Dim Indent As String
        ' Set when slno 241 opens ExciseCustomsVAT, so that the matching close at
        ' TotExciseCustomsVAT is written only once.
        Dim ExciseCustomsVATWritten As Boolean = False
        Dim rsitr5 As ADODB.Recordset
        Dim SlNo As Double

        L1 = 0
        L2 = 0

        ' FileMode.Append creates the file if it does not exist and otherwise adds after earlier
        ' output.
        Fs = New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        F2 = New System.IO.StreamWriter(Fs)

        EndLine2 = ""
        EndLine3 = ""
        EndLine4 = ""
        EndLine5 = ""
        Indent = ""
        PVISA = False
        AmtUs43B = False
        AmtExciseCustoms = False
        PvtMoney = False
        BankInt = False
        EndLine = ""

        rsBSXML = New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the loop guard
        ' below relies on.
        rsBSXML.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsRepMSB = New ADODB.Recordset
        rsRepMSB.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Select Case TempType
            Case "BAL" 'IF BS
                ' pslno fixes the output order, while slno (read below) is a separate key used for
                ' a few fixed markers.
                rsBSXML.Open(CodeCommand("select * from ret_taxauditnew where (d_type = 'BS_5' and code = ?) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            Case "PL"
                rsBSXML.Open(CodeCommand("select * from ret_taxauditnew where (d_type = 'PL_5' and code = ?) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            Case "OI"
                ' Unlike the BAL and PL queries, the OI query already drops rows whose xmlhead is
                ' empty.
                rsBSXML.Open(CodeCommand("select * from ret_taxauditnew where (d_type = 'OI_5' and code = ? and (xmlhead <>'')) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End Select

        If rsBSXML.RecordCount > 0 Then
            rsBSXML.MoveFirst()

            Do While Not rsBSXML.EOF

                ' A row with no tag name jumps straight to the MoveNext at the loop's end, so it
                ' writes nothing and changes no flag.
                If Trim(rsBSXML.Fields("xmlhead").Value & "") = "" Then GoTo ExitLoopOfBS

                If Trim(rsBSXML.Fields("xmlhead").Value & "") = "ManufacturingAccount" Then
                    IsMA = True
                    IsTA = False
                    IsGrossProfFBP = False
                ElseIf Trim(rsBSXML.Fields("xmlhead").Value & "") = "TradingAccount" Then
                    IsMA = False
                    IsTA = True
                    IsGrossProfFBP = False
                ElseIf Trim(rsBSXML.Fields("xmlhead").Value & "") = "GrossProfitFrmBusProf" Then
                    IsMA = False
                    IsTA = False
                    IsGrossProfFBP = True
                End If

                ' Fixed serial numbers open and close the DutyTaxPay and ExciseCustomsVAT wrappers
                ' around the rows in between; an empty slno reads as 0 and matches none of them.
                SlNo = Val(rsBSXML.Fields("slno").Value & "")
                If SlNo = 190 Then
                    F2.WriteLine("<DutyTaxPay>")
                ElseIf SlNo = 8028 Then
                    F2.WriteLine("</DutyTaxPay>")
                ElseIf SlNo = 241 Then
                    F2.WriteLine("<ExciseCustomsVAT>")
                    ExciseCustomsVATWritten = True
                End If

                EndLine = ""
                ' The first non-empty descr field picks the indent. For example, descr1 empty and
                ' descr2 filled gives 13 spaces. These tests do not trim, so a value made only of
                ' spaces still counts as filled.
                SpaceIS = 0
                If rsBSXML.Fields("descr1").Value & "" <> "" Then
                    SpaceIS = 11
                ElseIf rsBSXML.Fields("descr2").Value & "" <> "" Then
                    SpaceIS = 13
                ElseIf rsBSXML.Fields("descr3").Value & "" <> "" Then
                    SpaceIS = 15
                ElseIf rsBSXML.Fields("descr4").Value & "" <> "" Then
                    SpaceIS = 17
                End If

                ' For example, xmlhead "BadDebt" at level 13 gives 13 spaces followed by
                ' "<BadDebt>"; value rows get their figure and closing tag appended below.
                EndLine = Space(SpaceIS) & "<" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                If Trim(EndLine) = "<OthersWherePANNotAvlble>" Then
                    ' A zero or empty figure suppresses the element. Otherwise the stored detail
                    ' lines are written in its place and the tag itself is dropped.
                    If Val(rsBSXML.Fields("figure").Value & "") = 0 Then
                        EndLine = ""
                    Else
                        ' Rows are ordered by the numeric value of txt1, and each txtmem is
                        ' written verbatim, so those stored fragments must already be complete XML
                        ' lines with their own indentation.
                        rsRepMSB.Open(CodeCommand("select * from efile where code = ? and type = 'BD1' order  by val(txt1)"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsRepMSB.RecordCount > 0 Then
                            rsRepMSB.MoveFirst()

                            While Not rsRepMSB.EOF
                                F2.WriteLine(rsRepMSB.Fields("txtmem").Value)
                                rsRepMSB.MoveNext()
                            End While
                        End If
                        rsRepMSB.Close()
                        EndLine = ""
                    End If
                End If

                ' A row is written as a complete value element when its fig flag is false or its
                ' tag is one of the listed totals and computed heads; names starting with
                ' BusinessReceipts, MiscOthIncome or TOT (any case) also qualify by prefix.
                If rsBSXML.Fields("fig").Value & "" = False Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("OperatingRevenueTotal") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("GrossProfitTrnsfFrmTrdAcc") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("GrossProfitFrmBusProf") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("GoodsCostPrdcdFrmMA") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("TardingAccTotCred") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("SalesGrossReceiptsTotal") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("CostOfGoodsPrdcd") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("ClsngStckTotal") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("DirectExpenses") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("OpngInvntryTotal") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("InterestExpdr") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("BadDebt") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("OtherExpenses") Or UCase(Strings.Left(Trim(rsBSXML.Fields("xmlhead").Value & ""), 16)) = UCase("BusinessReceipts") Or UCase(Strings.Left(Trim(rsBSXML.Fields("xmlhead").Value & ""), 13)) = UCase("MiscOthIncome") Or UCase(Strings.Left(Trim(rsBSXML.Fields("xmlhead").Value & ""), 3)) = "TOT" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = "NETBLOCK" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = "PBT" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = "PBIDTA" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = "AMTAVLAPPR" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("NetProfit") Then
                    ' AnyCompPaidToNonRes keeps the figure text as it is. Every other figure goes
                    ' through Val, so an empty or null figure becomes 0; for example, figure
                    ' "1500" on PBT at level 13 gives 13 spaces followed by "<PBT>1500</PBT>".
                    If Trim(EndLine) = "<AnyCompPaidToNonRes>" Then
                        EndLine = EndLine & rsBSXML.Fields("figure").Value & "" & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    ElseIf EndLine <> "" Then
                        EndLine = EndLine & Val(rsBSXML.Fields("figure").Value & "") & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    End If
                Else
                    ' A group head writes only its opening tag now, and its closing tag waits in
                    ' the level variable until a headbreak row one level deeper writes it.
                    If Trim(rsBSXML.Fields("descr1").Value & "") <> "" And Trim(rsBSXML.Fields("xmlhead").Value & "") <> "" Then
                        EndLine2 = Space(11) & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rsBSXML.Fields("descr2").Value & "") <> "" Then
                        EndLine3 = Space(13) & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rsBSXML.Fields("descr3").Value & "") <> "" Then
                        EndLine4 = Space(15) & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rsBSXML.Fields("descr4").Value & "") <> "" Then
                        EndLine5 = Space(17) & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    End If
                End If

                ' Val of the first four characters of GlYear gives the year; for example, a GlYear
                ' starting "2012" gives 2012, which takes the pre-2013 layout with a MiscAdjust
                ' wrapper in the balance sheet.
                If Val(Mid(mdMain.GlYear, 1, 4)) < 2013 Then
                    ' InStr returns an Integer position, and with Option Strict Off And works
                    ' bitwise against the Boolean (True is -1). So position 12 And True is 12,
                    ' which counts as true, while any position And False is 0.
                    If (InStr(1, EndLine, "<MiscExpndr>", CompareMethod.Text) And TempType = "BAL") Then
                        F2.WriteLine(Space(11) & "<MiscAdjust>")
                    End If
                End If
                If PVISA = True Then
                    If (InStr(1, EndLine, "<AmtDisallUs40PyNowAll>", CompareMethod.Text) And TempType = "OI") Then
                        F2.WriteLine(EndLine)
                    Else
                        ' Mid from character 3 drops the first two characters of the line.
                        F2.WriteLine(Mid(EndLine, 3))
                    End If
                Else
                    If (InStr(1, EndLine, "<MethodOfAcct>", CompareMethod.Text) And TempType = "OI") Then

                        rsitr5 = New ADODB.Recordset
                        ' The first two OI_5 rows by slno hold the accounting method and the
                        ' change flag. "Cash System" gives CASH and anything else or null gives
                        ' MERC; "Yes" gives Y and anything else or null gives N; with no rows the
                        ' defaults MERC and N are written.
                        rsitr5.Open(CodeCommand("select * from ret_taxauditnew where code = ? and d_type = 'OI_5' and slno < 3 order by slno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                        If rsitr5.RecordCount > 0 Then
                            rsitr5.MoveFirst()
                            If IsDBNull(rsitr5.Fields("Figure").Value) = False Then
                                If rsitr5.Fields("Figure").Value = "Cash System" Then
                                    F2.WriteLine(Space(11) & "<MethodOfAcct>CASH</MethodOfAcct>")
                                Else
                                    F2.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                            Else
                                F2.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                            End If
                            rsitr5.MoveNext()
                            If IsDBNull(rsitr5.Fields("Figure").Value) = False Then
                                If rsitr5.Fields("Figure").Value = "Yes" Then
                                    F2.WriteLine(Space(11) & "<ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                Else
                                    F2.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                F2.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If

                        Else
                            F2.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                            F2.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                        End If
                        rsitr5.Close()
                        rsitr5 = Nothing
                        ' This advances the main recordset, so together with the loop's own
                        ' MoveNext the following row is never processed; the remaining checks in
                        ' this pass read headbreak from the row moved to.
                        rsBSXML.MoveNext()
                    ElseIf Mid(Trim(EndLine), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                        ' 21 is the length of "<OperatingRevenueAmt>". For
                        ' "<OperatingRevenueAmt>500</OperatingRevenueAmt>", L2 is 25, so Mid from
                        ' 22 for 25-21-1=3 characters gives "500". A line without a closing tag (a
                        ' group head) has L2 of 0 and writes nothing.
                        L1 = 21
                        L2 = InStr(Trim(EndLine), "</OperatingRevenueAmt>", CompareMethod.Text)
                        If L2 > L1 Then
                            If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                ' Each non-zero amount gets its own OtherOperatingRevenueDtls
                                ' block, and zero amounts are left out entirely.
                                F2.WriteLine(Indent & "<OtherOperatingRevenueDtls>")

                                ' A descr3 that is empty or "__" gives the name Others; any other
                                ' text passes through SecurityElement.Escape so that characters
                                ' such as & and < are XML-escaped.
                                If Trim(rsBSXML.Fields("descr3").Value & "") = "" Or Trim(rsBSXML.Fields("descr3").Value & "") = "__" Then
                                    F2.WriteLine(Indent & "<OperatingRevenueName>Others</OperatingRevenueName>")
                                Else
                                    F2.WriteLine(Indent & "<OperatingRevenueName>" & System.Security.SecurityElement.Escape(Trim(rsBSXML.Fields("descr3").Value & "")) & "</OperatingRevenueName>")
                                End If

                                F2.WriteLine(Indent & EndLine)
                                F2.WriteLine(Indent & "</OtherOperatingRevenueDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(EndLine), 1, Len("<OtherIncDtlsAmt>")) = "<OtherIncDtlsAmt>" Then
                        ' 17 is the length of "<OtherIncDtlsAmt>". This branch applies in every
                        ' year, unlike the Amount branches below.
                        L1 = 17

                        ' Inside the TradingAccount section the same amount is written as an
                        ' OtherDirectExpenses entry instead of other income.
                        If IsTA = True Then
                            L2 = InStr(Trim(EndLine), "</OtherIncDtlsAmt>", CompareMethod.Text)
                            If L2 > L1 Then
                                If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                    F2.WriteLine(Indent & "<OtherDirectExpenses>")
                                    F2.WriteLine(Indent & "<NatureOfDirectExpense>Others</NatureOfDirectExpense>")
                                    F2.WriteLine(Indent & Replace(EndLine, "OtherIncDtlsAmt", "Amount"))
                                    F2.WriteLine(Indent & "</OtherDirectExpenses>")
                                    ' Stripping the tag names and the <, > and / characters leaves
                                    ' the number. For example,
                                    ' "<OtherIncDtlsAmt>250</OtherIncDtlsAmt>" gives 250. Each
                                    ' such row overwrites the stored value rather than adding to
                                    ' it.
                                    mdMain.TotDirectExps2020 = Val(Trim(Replace(Replace(Replace(Replace(EndLine, "OtherIncDtlsAmt", ""), "<", ""), ">", ""), "/", "")))
                                End If
                            Else
                                ' A line without a closing tag is cleared, so the tag checks later
                                ' in this pass see nothing.
                                EndLine = ""
                            End If
                        Else
                            L2 = InStr(Trim(EndLine), "</OtherIncDtlsAmt>", CompareMethod.Text)
                            If L2 > L1 Then
                                If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                    F2.WriteLine(Indent & "<OtherIncDtls>")
                                    F2.WriteLine(Indent & "<NatureOfIncome>Others</NatureOfIncome>")
                                    F2.WriteLine(Indent & Replace(EndLine, "OtherIncDtlsAmt", "Amount"))
                                    F2.WriteLine(Indent & "</OtherIncDtls>")
                                End If
                            Else
                                EndLine = ""
                            End If
                        End If
                    ElseIf Mid(Trim(EndLine), 1, Len("<Amount1>")) = "<Amount1>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                        ' 9 is the length of "<Amount1>", and likewise for Amount2 and Amount3.
                        ' Replace renames both the opening and closing tags to Amount inside the
                        ' detail block.
                        L1 = 9
                        L2 = InStr(Trim(EndLine), "</Amount1>", CompareMethod.Text)
                        If L2 > L1 Then
                            If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                F2.WriteLine(Indent & "<OtherIncDtls>")
                                If Trim(rsBSXML.Fields("descr3").Value & "") = "" Or Trim(rsBSXML.Fields("descr3").Value & "") = "__" Then
                                    F2.WriteLine(Indent & "<NatureOfIncome>Others</NatureOfIncome>")
                                Else
                                    F2.WriteLine(Indent & "<NatureOfIncome>" & System.Security.SecurityElement.Escape(Trim(rsBSXML.Fields("descr3").Value & "")) & "</NatureOfIncome>")
                                End If
                                F2.WriteLine(Indent & Replace(EndLine, "Amount1", "Amount"))
                                F2.WriteLine(Indent & "</OtherIncDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(EndLine), 1, Len("<Amount2>")) = "<Amount2>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                        L1 = 9
                        L2 = InStr(Trim(EndLine), "</Amount2>", CompareMethod.Text)
                        If L2 > L1 Then
                            If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                F2.WriteLine(Indent & "<OtherExpensesDtls>")
                                ' The expense nature comes from descr2; an empty value or "__"
                                ' gives "Other Expenses".
                                If Trim(rsBSXML.Fields("descr2").Value & "") = "" Or Trim(rsBSXML.Fields("descr2").Value & "") = "__" Then
                                    F2.WriteLine(Indent & "<ExpenseNature>Other Expenses</ExpenseNature>")
                                Else
                                    F2.WriteLine(Indent & "<ExpenseNature>" & System.Security.SecurityElement.Escape(Trim(rsBSXML.Fields("descr2").Value & "")) & "</ExpenseNature>")
                                End If
                                F2.WriteLine(Indent & Replace(EndLine, "Amount2", "Amount"))
                                F2.WriteLine(Indent & "</OtherExpensesDtls>")
                            End If
                        End If

                    ElseIf Mid(Trim(EndLine), 1, Len("<Amount3>")) = "<Amount3>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                        L1 = 9
                        L2 = InStr(Trim(EndLine), "</Amount3>", CompareMethod.Text)
                        If L2 > L1 Then
                            If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                F2.WriteLine(Indent & "<BadDebtAmtDtls>")
                                ' The PAN comes from descr2 without escaping; an empty value or
                                ' "__" writes PANNOTAVBL.
                                If Trim(rsBSXML.Fields("descr2").Value & "") = "" Or Trim(rsBSXML.Fields("descr2").Value & "") = "__" Then
                                    F2.WriteLine(Indent & "<PAN>PANNOTAVBL</PAN>")
                                Else
                                    F2.WriteLine(Indent & "<PAN>" & Trim(rsBSXML.Fields("descr2").Value & "") & "</PAN>")
                                End If
                                F2.WriteLine(Indent & Replace(EndLine, "Amount3", "Amount"))
                                F2.WriteLine(Indent & "</BadDebtAmtDtls>")
                            End If
                        End If

                    Else
                        ' The bare opening tags of these three detail containers are held back
                        ' because the branches above write a wrapper around each amount. An
                        ' emptied EndLine still reaches this write and produces a line holding
                        ' only Indent.
                        If Trim(EndLine) <> "<OtherExpensesDtls>" And Trim(EndLine) <> "<OtherOperatingRevenueDtls>" And Trim(EndLine) <> "<OtherIncDtls>" Then
                            F2.WriteLine(Indent & EndLine)
                        End If

                    End If

                End If

                ' The AmtUs43B wrapper opens after the triggering line, two spaces deeper, and
                ' Indent shifts the following rows until a level-13 headbreak row closes it.
                If InStr(1, EndLine, "<AmtDisallUs43BPyNowAll>", CompareMethod.Text) And TempType = "OI" Then
                    F2.WriteLine(Space(SpaceIS) & "  <AmtUs43B>")

                    AmtUs43B = True
                    Indent = "  "

                End If

                If InStr(1, EndLine, "<AmtDisall43B>", CompareMethod.Text) And TempType = "OI" Then
                    F2.WriteLine(Space(SpaceIS) & "  <AmtUs43B>")

                    AmtUs43B = True
                    Indent = "  "

                End If

                ' Opens the ExciseCustomsVAT wrapper the same way, and the same level-13 headbreak
                ' handling closes it.
                If InStr(1, EndLine, "<AmtExciseCustomsVATOutstanding>", CompareMethod.Text) And TempType = "OI" Then
                    F2.WriteLine(Space(SpaceIS) & "  <ExciseCustomsVAT>")

                    AmtExciseCustoms = True
                    Indent = "  "

                End If

                If InStr(1, EndLine, "<TotExciseCustomsVAT>", CompareMethod.Text) And TempType = "PL" And BankInt = True Then
                    F2.WriteLine("             </ExciseCustomsVAT>")
                    BankInt = False
                    Indent = ""
                End If

                ' The fund-source total ends FundSrc and starts FundApply in the balance sheet.
                If InStr(1, EndLine, "<TotFundSrc>", CompareMethod.Text) And TempType = "BAL" Then
                    F2.WriteLine("       </FundSrc>")
                    F2.WriteLine("       <FundApply>")
                End If

                ' The fund-application total closes FundApply and opens NoBooksOfAccBS; the extra
                ' MoveNext makes the loop skip the row that follows.
                If InStr(1, EndLine, "<TotFundApply>", CompareMethod.Text) And TempType = "BAL" Then
                    F2.WriteLine("       </FundApply>")
                    F2.WriteLine("       <NoBooksOfAccBS>")
                    rsBSXML.MoveNext()

                End If

                If InStr(1, EndLine, "<TotMiscAdjust>", CompareMethod.Text) And TempType = "BAL" And Val(Mid(mdMain.GlYear, 1, 4)) < 2013 Then
                    F2.WriteLine("           </MiscAdjust>")
                End If

                ' The credits total switches the profit and loss section from credits to debits.
                If InStr(1, EndLine, "<TotCreditsToPL>", CompareMethod.Text) And TempType = "PL" Then
                    F2.WriteLine("       </CreditsToPL>")
                    F2.WriteLine("       <DebitsToPL>")
                    F2.WriteLine("       <DebitPlAcnt>")
                End If

                ' This matches the closing "</PBT>", which only exists because PBT is in the
                ' value-row list above.
                If InStr(1, EndLine, "</PBT>", CompareMethod.Text) And TempType = "PL" Then

                    F2.WriteLine("       </DebitPlAcnt>")
                    F2.WriteLine("       <TaxProvAppr>")

                End If
                ' AmtAvlAppr and TrfToReserves bracket the Appropriations element.
                If InStr(1, EndLine, "<AmtAvlAppr>", CompareMethod.Text) And TempType = "PL" Then
                    F2.WriteLine("       <Appropriations>")
                End If

                If InStr(1, EndLine, "<TrfToReserves>", CompareMethod.Text) And TempType = "PL" Then
                    F2.WriteLine("       </Appropriations>")
                End If

                ' PartnerAccBalTrf ends the debits part and opens NoBooksOfAccPL, and the next row
                ' is skipped by the extra MoveNext.
                If InStr(1, EndLine, "<PartnerAccBalTrf>", CompareMethod.Text) And TempType = "PL" Then
                    F2.WriteLine("       </TaxProvAppr>")
                    F2.WriteLine("       </DebitsToPL>")
                    F2.WriteLine("       <NoBooksOfAccPL>")
                    rsBSXML.MoveNext()

                End If

                ' Before 2017 NoBooksOfAccPL closes after NetProfit, and from 2017 it closes after
                ' TotBusinessProfession.
                If InStr(1, EndLine, "<NetProfit>", CompareMethod.Text) And TempType = "PL" And Val(Mid(mdMain.GlYear, 1, 4)) < 2017 Then

                    F2.WriteLine("       </NoBooksOfAccPL>")
                End If
                If InStr(1, EndLine, "<TotBusinessProfession>", CompareMethod.Text) And TempType = "PL" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 Then

                    F2.WriteLine("       </NoBooksOfAccPL>")
                End If

                ' A headbreak row closes the group one level above it: a level-13 row writes
                ' EndLine2, level 15 writes EndLine3 and level 17 writes EndLine4. At level 11 or
                ' with no descr field it writes nothing here.
                If rsBSXML.Fields("headbreak").Value & "" = True Then

                    If SpaceIS = 13 Then
                        If PVISA = True Then
                            PVISA = False

                            F2.WriteLine("           </AmtDisallUs40>")
                        ElseIf AmtUs43B = True Then
                            AmtUs43B = False
                            F2.WriteLine(Space(SpaceIS) & "  </AmtUs43B>")

                            F2.WriteLine(EndLine2)
                            Indent = ""

                        ElseIf AmtExciseCustoms = True Then
                            AmtExciseCustoms = False
                            F2.WriteLine(Space(SpaceIS) & "  </ExciseCustomsVAT>")

                            F2.WriteLine(EndLine2)
                            Indent = ""

                        Else
                            If PvtMoney = True Or BankInt = True Then

                                F2.WriteLine("  " & EndLine2)
                            Else
                                ' From 2013 a BadDebt row closes BadDebtDtls in place of the
                                ' stored level-11 tag.
                                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 And Mid(Trim(EndLine), 1, Len("<BadDebt>")) = "<BadDebt>" Then
                                    F2.WriteLine("             </BadDebtDtls>")
                                Else
                                    ' The ExciseCustomsVAT opened at slno 241 is closed before the
                                    ' parent group.
                                    If InStr(EndLine, "TotExciseCustomsVAT", CompareMethod.Text) > 0 And ExciseCustomsVATWritten = True Then
                                        F2.WriteLine("</ExciseCustomsVAT>")
                                        ExciseCustomsVATWritten = False
                                    End If
                                    F2.WriteLine(EndLine2)
                                End If
                            End If
                        End If
                    ElseIf SpaceIS = 15 Then
                        ' These detail containers were already closed per amount, so their stored
                        ' closing tags are not written again.
                        If Trim(EndLine3) <> "</OtherIncDtls>" And Trim(EndLine3) <> "</OtherOperatingRevenueDtls>" Then
                            F2.WriteLine(EndLine3)
                            ' From 2013 the employee-count group also ends the AmtDisallUs36
                            ' element.
                            If Trim(EndLine3) = "</NoOfEmployeesEmployed>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                                F2.WriteLine("           </AmtDisallUs36>")
                            End If
                        End If
                    ElseIf SpaceIS = 17 Then
                        ' From 2013 SundryCreditorDtls is closed in place of the stored level-15
                        ' tag.
                        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 And Mid(Trim(EndLine), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                            F2.WriteLine("                 </SundryCreditorDtls>")

                        ElseIf Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 And Mid(Trim(EndLine), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                            'new head added in which more than one instance
                            F2.WriteLine(EndLine4)
                            ' After this group LoanAdv is closed as well.
                            F2.WriteLine("             </LoanAdv>")
                        Else
                            F2.WriteLine(EndLine4)
                        End If
                    End If
                End If
                If (TempType = "PL" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 And Trim(EndLine) = "<CreditsToPL>") Then
                    ' From 2019 every row after CreditsToPL up to TotRevenueFrmOperations is
                    ' skipped. The loop's MoveNext then passes TotRevenueFrmOperations too, so
                    ' none of those rows is written.
                    While rsBSXML.EOF <> True
                        If Trim(rsBSXML.Fields("xmlhead").Value & "") = "TotRevenueFrmOperations" Then
                            Exit While
                        End If
                        rsBSXML.MoveNext()
                    End While

                    ' From 2019 this value is always written as 0.
                    F2.WriteLine("<GrossProfitTrnsfFrmTrdAcc>0</GrossProfitTrnsfFrmTrdAcc>")
                End If
                ' Case-insensitive substring matches close the manufacturing and trading sections;
                ' only the first match applies.
                If InStr(EndLine, "TotalDebtsManfctrngAcc", CompareMethod.Text) > 0 Then
                    F2.WriteLine("</OpeningInventory>")
                ElseIf InStr(EndLine, "ClsngStckTotal", CompareMethod.Text) > 0 Then
                    F2.WriteLine("</ClosingStock>")
                ElseIf InStr(EndLine, "CostOfGoodsPrdcd", CompareMethod.Text) > 0 Then
                    F2.WriteLine("</ManufacturingAccount>")
                ElseIf InStr(EndLine, "GrossProfitFrmBusProf", CompareMethod.Text) > 0 Then
                    ' The trading section ends here, and PARTA_PL and CreditsToPL are opened in
                    ' its place.
                    F2.WriteLine("</TradingAccount>")
                    F2.WriteLine("<PARTA_PL>")
                    F2.WriteLine("<CreditsToPL>")
                End If

ExitLoopOfBS:
                ' Every path through the loop, including skipped rows, advances here.
                rsBSXML.MoveNext()
            Loop
        End If
        rsBSXML.Close()
        rsBSXML = Nothing
        ' Closing the writer flushes its buffer and closes the underlying FileStream.
        F2.Close()

    End Sub

    'Builds a command for a query whose only parameter is the client code
    Private Function CodeCommand(ByVal Sql As String) As ADODB.Command
        Dim Cmd As New ADODB.Command
        ' The command carries the connection, which is why the Recordset.Open calls above pass no
        ' connection argument.
        Cmd.ActiveConnection = mdMain.con
        Cmd.CommandText = Sql
        ' The trimmed client code is bound as a wide-string input parameter of size 255, which ADO
        ' fills in positionally, so each SQL string passed here must contain exactly one ?
        ' placeholder.
        Cmd.Parameters.Append(Cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(mdMain.Glcode)))
        Return Cmd
    End Function

End Class
