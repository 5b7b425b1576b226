' Appends one section of tax-audit XML to the file named by ClientPath with "_Dup" added. Each
' element is built from a row of ret_taxauditnew, selected by TempType ("BAL", "PL" or "OI") and
' the trimmed Glcode. Each row becomes either a bare opening tag or a value element, indented by
' which descr column is filled. The closing tag of a group is stored per indent level and written
' when a later row has headbreak set. Local flags and varSpaceCount track wrapper elements opened
' by marker rows, while branches keyed on the first four characters of GlYear add, rename or wrap
' tags.
Imports System.Security.Cryptography
Imports System.Math
Imports ADODB
Imports System.Globalization.CultureInfo
Imports System.Text.ASCIIEncoding
Imports System.Data.SqlClient


Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    Public Sub F_PLXML_13(TempType As String)

        Dim starloc As Integer = 0
        Dim endloc As Integer = 0
        Dim FileName As String
        Dim TextFile As System.IO.FileStream
        Dim sw As System.IO.StreamWriter
        ' Append mode keeps whatever earlier calls wrote, so successive calls for different
        ' TempType values add their sections to the same file in call order.
        FileName = ClientPath & "_Dup"
        TextFile = New System.IO.FileStream(FileName, System.IO.FileMode.Append)
        sw = New System.IO.StreamWriter(TextFile)
        ' The four strings each hold the closing tag of the latest group header at one indent
        ' level (11, 13, 15 and 17 spaces, in declaration order), replaced whenever another header
        ' at that level appears.
        Dim varMultipleHead As String = ""
        Dim varM6denseSecXML As String = ""
        Dim varMultipleHead4 As String = ""
        Dim varMultipleHead2 As String = ""
        ' varSpaceCount is two spaces while a wrapper added by this method (DutyTaxPay,
        ' ExciseCustomsVAT, AmtUs43B) is open and empty otherwise; it prefixes lines written in
        ' the general branches so wrapped rows sit two spaces deeper.
        Dim varSpaceCount As String = ""
        ' The five flags record which added wrapper is open; they are local, so each call starts
        ' with none open.
        Dim VarAMTDISALLOWED As Boolean = False
        Dim AMTDIS43B As Boolean = False
        Dim EXCISECUSTOMVATDIS As Boolean = False
        Dim DEBITSTOPL As Boolean = False
        Dim INEXCISECUSTOMVAT As Boolean = False
        Dim varNextXML As String = ""
        Dim Temp As Double
        Dim RsForSummary As Recordset
        ' A client-side cursor makes RecordCount a real count, which the emptiness test below
        ' depends on.
        RsForSummary = New Recordset
        RsForSummary.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Try
        ' Quotes in Glcode are doubled before being put into the SQL text. pslno fixes the order
        ' of elements in the output, so reordering rows in the table reorders the XML. Only the OI
        ' query skips rows with an empty xmlhead.
        If TempType = "BAL" Then
            RsForSummary.Open("select * from ret_taxauditnew where (d_type = 'BS_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "PL" Then
            RsForSummary.Open("select * from ret_taxauditnew where (d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "OI" Then
            RsForSummary.Open("select * from ret_taxauditnew where (d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        End If

        ' With no matching rows nothing is written, but the output file is still opened in append
        ' mode and closed.
        If Not RsForSummary.RecordCount <= 0 Then
            RsForSummary.MoveFirst()
            While Not RsForSummary.EOF

                varNextXML = ""

                ' The indent width comes from the first filled descr column: descr1 gives 11,
                ' descr2 13, descr3 15, descr4 17, none gives 0. A row with only descr3 set yields
                ' Temp 15, and Temp also selects the headbreak branch below.
                Temp = 0
                If (RsForSummary.Fields("descr1").Value & "") <> "" Then
                    Temp = 11
                ElseIf (RsForSummary.Fields("descr2").Value & "") <> "" Then
                    Temp = 13
                ElseIf (RsForSummary.Fields("descr3").Value & "") <> "" Then
                    Temp = 15
                ElseIf (RsForSummary.Fields("descr4").Value & "") <> "" Then
                    Temp = 17
                End If
                ' OI14A is shared with the rest of the form and is only set here, never cleared.
                If (RsForSummary.Fields("xmlhead").Value & "") = "AmountOfExpDisAllwUs14A" Then
                    OI14A = True
                End If
                ' Val(Mid(GlYear, 1, 4)) reads the leading four characters as a number, e.g.
                ' "2018-19" gives 2018, and gates every year-dependent branch below. These zero
                ' elements are written unindented, ahead of the current row's own tag.
                If Val(Mid(GlYear, 1, 4)) >= 2017 And TempType = "OI" Then


                    If (RsForSummary.Fields("xmlhead").Value & "") = "NonComp40aiiiChapXVIIBAmt" Then
                        sw.WriteLine("<NonComp40aibChapXVIIBAmt>0</NonComp40aibChapXVIIBAmt>")
                    End If

                    If (RsForSummary.Fields("xmlhead").Value & "") = "ProfTaxAmtUs41" Then
                        sw.WriteLine("<DeemedProfUs33AB>0</DeemedProfUs33AB>")
                        sw.WriteLine("<DeemedProfUs33ABA>0</DeemedProfUs33ABA>")
                        sw.WriteLine("<DeemedProfUs33AC>0</DeemedProfUs33AC>")
                    End If


                End If

                ' Only the opening tag is built here; the test below decides whether a value and
                ' closing tag follow.
                varNextXML = Space(Temp) & "<" & Trim(RsForSummary.Fields("xmlhead").Value & "") & ">"

                ' A row becomes a value element when (fig & "") compares equal to False or its
                ' xmlhead matches one of the listed names, case-insensitively, some whole and some
                ' by prefix, e.g. "TotRevenue" matches "TOT". Every other row is a group header
                ' whose opening tag is written bare and whose closing tag is stored.
                If (RsForSummary.Fields("fig").Value & "" = False) Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = UCase("InterestExpdr")) Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = UCase("BadDebt")) Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = UCase("OpeningStock")) Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = UCase("OtherExpenses")) Or (UCase(Strings.Left(Trim((RsForSummary.Fields("xmlhead").Value & "")), 22)) = UCase("OperatingRevenueTotAmt")) Or (UCase(Strings.Left(Trim((RsForSummary.Fields("xmlhead").Value & "")), 16)) = UCase("BusinessReceipts")) Or (UCase(Strings.Left(Trim((RsForSummary.Fields("xmlhead").Value & "")), 13)) = UCase("MiscOthIncome")) Or (UCase(Strings.Left(Trim((RsForSummary.Fields("xmlhead").Value & "")), 3)) = "TOT") Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = "NETBLOCK") Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = "PBT") Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = "PBIDTA") Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = "PROFITAFTERTAX") Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = "AMTAVLAPPR") Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = UCase("ProprietorAccBalTrf")) Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = UCase("PartnerAccBalTrf")) Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = UCase("NetProfit")) Or (UCase(Trim((RsForSummary.Fields("xmlhead").Value & ""))) = UCase("ClosingStock")) Then
                    If Trim(varNextXML) = "<AnyCompPaidToNonRes>" Then
                        ' This element takes the figure text as stored, without Val, so
                        ' non-numeric content survives.
                        varNextXML = varNextXML & RsForSummary.Fields("figure").Value & "" & "</" & Trim((RsForSummary.Fields("xmlhead").Value & "")) & ">"
                    Else
                        If TempType = "OI" Then
                            ' In OI a zero figure is replaced: ValRawMaterial and ValFinishedGoods
                            ' get 2, and ChngStockValMetFlg gets N for 0 and Y for 1.
                            If (Trim(varNextXML) = "<ValRawMaterial>" Or Trim(varNextXML) = "<ValFinishedGoods>") And Val(RsForSummary.Fields("figure").Value & "") = 0 Then
                                varNextXML = varNextXML & "2</" & Trim(RsForSummary.Fields("xmlhead").Value & "") & ">"
                            ElseIf TempType = "OI" And Trim(varNextXML) = "<ChngStockValMetFlg>" And Val(RsForSummary.Fields("figure").Value & "") = 0 Then
                                varNextXML = varNextXML & "N</" & Trim(RsForSummary.Fields("xmlhead").Value & "") & ">"
                            ElseIf TempType = "OI" And Trim(varNextXML) = "<ChngStockValMetFlg>" And Val(RsForSummary.Fields("figure").Value & "") = 1 Then
                                varNextXML = varNextXML & "Y</" & Trim(RsForSummary.Fields("xmlhead").Value & "") & ">"
                            Else
                                ' Val reads only the leading numeric part, so "1500.50" gives
                                ' 1500.5, "1,500" gives 1, and an empty or text figure gives 0.
                                varNextXML = varNextXML & Val(RsForSummary.Fields("figure").Value & "") & "</" & Trim(RsForSummary.Fields("xmlhead").Value & "") & ">"
                            End If
                        Else
                            ' Outside OI no figure substitution happens; every value row gets Val
                            ' of its figure.
                            varNextXML = varNextXML & Val(RsForSummary.Fields("figure").Value & "") & "</" & Trim(RsForSummary.Fields("xmlhead").Value & "") & ">"
                        End If
                    End If
                Else
                    ' A header row's closer is prepared with the same width as its opening indent
                    ' and kept in that level's slot. Unlike the Temp test above, these tests trim
                    ' the descr value, so a descr holding only spaces sets the indent but stores
                    ' no closer.
                    If Trim(RsForSummary.Fields("descr1").Value & "") <> "" Then
                        varMultipleHead = "           </" & Trim(RsForSummary.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(RsForSummary.Fields("descr2").Value & "") <> "" Then
                        varM6denseSecXML = "             </" & Trim(RsForSummary.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(RsForSummary.Fields("descr3").Value & "") <> "" Then
                        varMultipleHead4 = "               </" & Trim(RsForSummary.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(RsForSummary.Fields("descr4").Value & "") <> "" Then
                        varMultipleHead2 = "                 </" & Trim(RsForSummary.Fields("xmlhead").Value & "") & ">"
                    End If
                End If

                ' Before 2013, MiscAdjust opens just ahead of the MiscExpndr row and closes after
                ' the TotMiscAdjust row further down.
                If Val(Mid(GlYear, 1, 4)) < 2013 Then
                    If InStr(1, varNextXML, "<MiscExpndr>", vbTextCompare) And TempType = "BAL" Then
                        sw.WriteLine("           <MiscAdjust>")
                    End If
                End If

                ' The DutyTaxPay wrapper opened after the Purchases row closes here, before the
                ' Freight line is written, so Freight sits outside it and the extra indent ends.
                If InStr(1, varNextXML, "<Freight>", vbTextCompare) And TempType = "PL" Then
                    sw.WriteLine("           </DutyTaxPay>")
                    DEBITSTOPL = False
                    varSpaceCount = ""
                End If

                ' The flag is set before the row is written, so the AmtDisallUs40 row itself is
                ' already shortened below.
                If InStr(1, varNextXML, "<AmtDisallUs40>", vbTextCompare) And TempType = "OI" Then
                    VarAMTDISALLOWED = True
                End If

                ' While the flag is set, every row except AmtDisallUs40PyNowAll loses its first
                ' two characters (two of the indent spaces for an indented row), and none of the
                ' special branches in the Else part run. A headbreak row at indent 13 clears the
                ' flag and closes AmtDisallUs40.
                If VarAMTDISALLOWED = True Then
                    If InStr(1, varNextXML, "<AmtDisallUs40PyNowAll>", vbTextCompare) And TempType = "OI" Then
                        sw.WriteLine(varNextXML)
                    Else
                        sw.WriteLine(Mid(varNextXML, 3))
                    End If

                Else

                    ' This replaces the stored MethodOfAcct row with two OI_6 rows (slno below 3,
                    ' in slno order). In the first, "Cash System" gives CASH, while anything else,
                    ' null or no rows gives MERC. In the second, "Yes" gives Y and anything else
                    ' gives N.
                    If InStr(1, varNextXML, "<MethodOfAcct>", vbTextCompare) And TempType = "OI" Then 'start of Method of Accounting

                        Dim RsForMeAcc As Recordset
                        RsForMeAcc = New Recordset
                        RsForMeAcc.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_6' and slno < 3 order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        If RsForMeAcc.RecordCount > 0 Then
                            RsForMeAcc.MoveFirst()
                            If Not IsDBNull(RsForMeAcc.Fields("Figure").Value) = True Then
                                If RsForMeAcc.Fields("Figure").Value = "Cash System" Then
                                    sw.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                                Else
                                    sw.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                            Else
                                sw.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            End If
                            ' The second row, if present, supplies the change flag; the EOF guard
                            ' covers the case of a single row.
                            RsForMeAcc.MoveNext()
                            If Not RsForMeAcc.EOF AndAlso Not IsDBNull(RsForMeAcc.Fields("Figure").Value) = True Then
                                If RsForMeAcc.Fields("Figure").Value = "Yes" Then
                                    sw.WriteLine("           <ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                Else
                                    sw.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                sw.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                        Else
                            sw.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            sw.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                        End If

                        RsForMeAcc.Close()
                        RsForMeAcc = Nothing
                        ' Both tags come from OI_6 rows, so the cursor moves here as well as
                        ' at the loop end. This skips the row after MethodOfAcct, and the
                        ' headbreak test below reads that skipped row's fields.
                        RsForSummary.MoveNext()
                    ElseIf Mid(Trim(varNextXML), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        ' starloc is the length of "<OperatingRevenueAmt>" and endloc the position
                        ' of the closing tag in the trimmed string. For
                        ' "<OperatingRevenueAmt>500</OperatingRevenueAmt>", endloc is 25 and
                        ' Mid(..., 22, 3) gives "500". A zero value writes nothing at all, and a
                        ' bare header (endloc 0) is skipped.
                        starloc = 21
                        endloc = InStr(Trim(varNextXML), "</OperatingRevenueAmt>", vbTextCompare)
                        If endloc > starloc Then
                            If Not Val(Mid(Trim(varNextXML), starloc + 1, endloc - starloc - 1)) = 0 Then
                                ' Each nonzero item gets its own OtherOperatingRevenueDtls wrapper
                                ' named from descr3, or "Others" when descr3 is empty or "__". The
                                ' group's own opening tag is dropped in the final Else below.
                                sw.WriteLine(varSpaceCount & "<OtherOperatingRevenueDtls>")
                                If Trim(RsForSummary.Fields("descr3").Value & "") <> "" And Trim(RsForSummary.Fields("descr3").Value & "") <> "__" Then
                                    sw.WriteLine(varSpaceCount & "<OperatingRevenueName>" & Trim(RsForSummary.Fields("descr3").Value & "") & "</OperatingRevenueName>")
                                Else
                                    sw.WriteLine(varSpaceCount & "<OperatingRevenueName>Others</OperatingRevenueName>")
                                End If
                                sw.WriteLine(varSpaceCount & varNextXML)
                                sw.WriteLine(varSpaceCount & "</OtherOperatingRevenueDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(varNextXML), 1, Len("<Amount1>")) = "<Amount1>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        ' Same extraction with starloc 9, the length of "<Amount1>". The item is
                        ' written with both tags renamed to Amount, inside an OtherIncDtls wrapper
                        ' named from descr3.
                        starloc = 9
                        endloc = InStr(Trim(varNextXML), "</Amount1>", vbTextCompare)
                        If endloc > starloc Then
                            If Not Val(Mid(Trim(varNextXML), starloc + 1, endloc - starloc - 1)) = 0 Then
                                sw.WriteLine(varSpaceCount & "<OtherIncDtls>")
                                If Trim(RsForSummary.Fields("descr3").Value & "") <> "" And Trim(RsForSummary.Fields("descr3").Value & "") <> "__" Then
                                    sw.WriteLine(varSpaceCount & "<NatureOfIncome>" & Trim(RsForSummary.Fields("descr3").Value & "") & "</NatureOfIncome>")
                                Else
                                    sw.WriteLine(varSpaceCount & "<NatureOfIncome>Others</NatureOfIncome>")
                                End If
                                sw.WriteLine(varSpaceCount & Replace(varNextXML, "Amount1", "Amount"))
                                sw.WriteLine(varSpaceCount & "</OtherIncDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(varNextXML), 1, Len("<Amount2>")) = "<Amount2>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        ' Amount2 items go into OtherExpensesDtls named from descr2, defaulting to
                        ' "Other Expenses".
                        starloc = 9
                        endloc = InStr(Trim(varNextXML), "</Amount2>", vbTextCompare)
                        If endloc > starloc Then
                            If Not Val(Mid(Trim(varNextXML), starloc + 1, endloc - starloc - 1)) = 0 Then
                                sw.WriteLine(varSpaceCount & "<OtherExpensesDtls>")
                                If Trim(RsForSummary.Fields("descr2").Value & "") <> "" And Trim(RsForSummary.Fields("descr2").Value & "") <> "__" Then
                                    sw.WriteLine(varSpaceCount & "<ExpenseNature>" & Trim(RsForSummary.Fields("descr2").Value & "") & "</ExpenseNature>")
                                Else
                                    sw.WriteLine(varSpaceCount & "<ExpenseNature>Other Expenses</ExpenseNature>")
                                End If
                                sw.WriteLine(varSpaceCount & Replace(varNextXML, "Amount2", "Amount"))
                                sw.WriteLine(varSpaceCount & "</OtherExpensesDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(varNextXML), 1, Len("<Amount3>")) = "<Amount3>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        ' Amount3 items go into BadDebtAmtDtls, with descr2 as the PAN value or
                        ' PANNOTAVBL when it is empty or "__".
                        starloc = 9
                        endloc = InStr(Trim(varNextXML), "</Amount3>", vbTextCompare)
                        If endloc > starloc Then
                            If Not Val(Mid(Trim(varNextXML), starloc + 1, endloc - starloc - 1)) = 0 Then
                                sw.WriteLine(varSpaceCount & "<BadDebtAmtDtls>")
                                If Trim(RsForSummary.Fields("descr2").Value & "") <> "" And Trim(RsForSummary.Fields("descr2").Value & "") <> "__" Then
                                    sw.WriteLine(varSpaceCount & "<PAN>" & Trim(RsForSummary.Fields("descr2").Value & "") & "</PAN>")
                                Else
                                    sw.WriteLine(varSpaceCount & "<PAN>PANNOTAVBL</PAN>")
                                End If
                                sw.WriteLine(varSpaceCount & Replace(varNextXML, "Amount3", "Amount"))
                                sw.WriteLine(varSpaceCount & "</BadDebtAmtDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(varNextXML), 1, Len("<Reserve1>")) = "<Reserve1>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        ' starloc 10 is the length of "<Reserve1>"; items go into OtherResrvDtls
                        ' named from descr4, defaulting to "Other Reserve".
                        starloc = 10
                        endloc = InStr(Trim(varNextXML), "</Reserve1>", vbTextCompare)
                        If endloc > starloc Then
                            If Not Val(Mid(Trim(varNextXML), starloc + 1, endloc - starloc - 1)) = 0 Then
                                sw.WriteLine(varSpaceCount & "<OtherResrvDtls>")
                                If Trim(RsForSummary.Fields("descr4").Value & "") <> "" And Trim(RsForSummary.Fields("descr4").Value & "") <> "__" Then
                                    sw.WriteLine(varSpaceCount & "<Nature>" & Trim(RsForSummary.Fields("descr4").Value & "") & "</Nature>")
                                Else
                                    sw.WriteLine(varSpaceCount & "<Nature>Other Reserve</Nature>")
                                End If
                                sw.WriteLine(varSpaceCount & Replace(varNextXML, "Reserve1", "Amount"))
                                sw.WriteLine(varSpaceCount & "</OtherResrvDtls>")
                            End If
                        End If
                    Else
                        ' The bare opening tags of these three groups are dropped because each
                        ' item writes its own wrapper. When the dropped group's closer is the one
                        ' stored at level 11, it is cleared, so a later level-13 headbreak writes
                        ' an empty line in its place.
                        If Trim(varNextXML) <> "<OtherExpensesDtls>" And Trim(varNextXML) <> "<OtherOperatingRevenueDtls>" And Trim(varNextXML) <> "<OtherIncDtls>" Then
                            sw.WriteLine(varSpaceCount & varNextXML)
                        ElseIf Trim(varMultipleHead) = "</" & Trim(RsForSummary.Fields("xmlhead").Value & "") & ">" Then
                            varMultipleHead = ""
                        End If

                    End If

                End If

                'start 43B flag
                If InStr(1, varNextXML, "<AmtDisallUs43BPyNowAll>", vbTextCompare) And TempType = "OI" Then
                    ' AmtUs43B opens after the marker row, two spaces deeper than it.
                    ' varSpaceCount indents the rows that follow until a level-13 headbreak closes
                    ' this wrapper together with the stored level-11 closer.
                    sw.WriteLine(Space(Temp) & "  <AmtUs43B>")
                    AMTDIS43B = True
                    varSpaceCount = "  "
                End If
                If InStr(1, varNextXML, "<AmtDisall43B>", vbTextCompare) And TempType = "OI" Then
                    sw.WriteLine(Space(Temp) & "  <AmtUs43B>")
                    AMTDIS43B = True
                    varSpaceCount = "  "
                End If
                'end 43B flag

                If InStr(1, varNextXML, "<AmtExciseCustomsVATOutstanding>", vbTextCompare) And TempType = "OI" Then
                    ' Same pattern for ExciseCustomsVAT in OI, tracked by its own flag.
                    sw.WriteLine(Space(Temp) & "  <ExciseCustomsVAT>")
                    EXCISECUSTOMVATDIS = True
                    varSpaceCount = "  "
                End If


                ' In PL, the ExciseCustomsVAT wrapper opened after RatesTaxesPays closes after the
                ' TotExciseCustomsVAT row, but only if this call opened it.
                If InStr(1, varNextXML, "<TotExciseCustomsVAT>", vbTextCompare) And TempType = "PL" _
                        And INEXCISECUSTOMVAT = True Then
                    sw.WriteLine("             </ExciseCustomsVAT>")
                    INEXCISECUSTOMVAT = False
                    varSpaceCount = ""
                End If


                ' In BAL the fund sections are fixed: the FundSrc closer and FundApply opener
                ' follow the TotFundSrc row.
                If InStr(1, varNextXML, "<TotFundSrc>", vbTextCompare) And TempType = "BAL" Then
                    sw.WriteLine("       </FundSrc>")
                    sw.WriteLine("       <FundApply>")
                End If
                If InStr(1, varNextXML, "<TotFundApply>", vbTextCompare) And TempType = "BAL" Then
                    sw.WriteLine("       </FundApply>")
                    sw.WriteLine("       <NoBooksOfAccBS>")
                    ' Moving here skips writing the row after TotFundApply; the headbreak test
                    ' below reads that row's fields before the loop-end MoveNext.
                    RsForSummary.MoveNext()
                End If

                If InStr(1, varNextXML, "<TotMiscAdjust>", vbTextCompare) And TempType = "BAL" And Val(Mid(GlYear, 1, 4)) < 2013 Then
                    sw.WriteLine("           </MiscAdjust>")
                End If


                ' In PL the totals mark fixed boundaries: TotCreditsToPL starts the debits part,
                ' PBT moves to TaxProvAppr, PartnerAccBalTrf ends DebitsToPL, and NetProfit closes
                ' NoBooksOfAccPL. These wrappers are written at seven spaces regardless of Temp.
                If InStr(1, varNextXML, "<TotCreditsToPL>", vbTextCompare) And TempType = "PL" Then
                    sw.WriteLine("       </CreditsToPL>")
                    sw.WriteLine("       <DebitsToPL>")
                    sw.WriteLine("       <DebitPlAcnt>")

                End If

                ' While DutyTaxPay is open, DEBITSTOPL makes level-13 headbreaks write their
                ' closer two spaces deeper.
                If InStr(1, varNextXML, "<Purchases>", vbTextCompare) And TempType = "PL" Then
                    sw.WriteLine("           <DutyTaxPay>")
                    DEBITSTOPL = True
                    varSpaceCount = "  "
                End If

                ' INEXCISECUSTOMVAT has the same indent effect and is cleared at
                ' TotExciseCustomsVAT.
                If InStr(1, varNextXML, "<RatesTaxesPays>", vbTextCompare) And TempType = "PL" Then
                    sw.WriteLine("             <ExciseCustomsVAT>")
                    INEXCISECUSTOMVAT = True
                    varSpaceCount = "  "
                End If



                If InStr(1, varNextXML, "<PBT>", vbTextCompare) And TempType = "PL" Then
                    sw.WriteLine("       </DebitPlAcnt>")
                    sw.WriteLine("       <TaxProvAppr>")
                End If


                If InStr(1, varNextXML, "<PartnerAccBalTrf>", vbTextCompare) And TempType = "PL" Then
                    sw.WriteLine("       </TaxProvAppr>")
                    sw.WriteLine("       </DebitsToPL>")
                    sw.WriteLine("       <NoBooksOfAccPL>")
                    ' As with TotFundApply, the row after PartnerAccBalTrf is skipped.
                    RsForSummary.MoveNext()
                End If

                If InStr(1, varNextXML, "<NetProfit>", vbTextCompare) And TempType = "PL" Then
                    sw.WriteLine("       </NoBooksOfAccPL>")
                End If

                ' From 2019, OI adds a zero MrktLossOthExpLossICDS element right after
                ' SecuritiesPaidAmt.
                If InStr(1, varNextXML, "<SecuritiesPaidAmt>", vbTextCompare) And TempType = "OI" And Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    sw.WriteLine("<MrktLossOthExpLossICDS>0</MrktLossOthExpLossICDS>")
                End If

                ' A headbreak row closes the group one level above its own indent: a row at 13
                ' writes the stored level-11 closer, at 15 the level-13 closer, and at 17 the
                ' level-15 closer. Rows at 11 or 0 close nothing. For example, a descr2 row with
                ' headbreak after a descr1 header "Expenses" writes "           </Expenses>".
                If (RsForSummary.Fields("headbreak").Value & "") = True Then
                    If Temp = 13 Then
                        ' The added wrappers are checked in order. AmtDisallUs40 takes the place
                        ' of the group closer entirely, while AmtUs43B and ExciseCustomsVAT close
                        ' themselves first and then the group.
                        If VarAMTDISALLOWED = True Then
                            VarAMTDISALLOWED = False
                            sw.WriteLine("           </AmtDisallUs40>")
                        ElseIf AMTDIS43B = True Then
                            AMTDIS43B = False
                            sw.WriteLine(Space(Temp) & "  </AmtUs43B>")
                            sw.WriteLine(varMultipleHead)
                            varSpaceCount = ""
                        ElseIf EXCISECUSTOMVATDIS = True Then
                            EXCISECUSTOMVATDIS = False
                            sw.WriteLine(Space(Temp) & "  </ExciseCustomsVAT>")
                            sw.WriteLine(varMultipleHead)
                            varSpaceCount = ""
                        Else
                            If DEBITSTOPL = True Or INEXCISECUSTOMVAT = True Then
                                sw.WriteLine("  " & varMultipleHead)
                            Else
                                ' From 2013, a BadDebt row closes BadDebtDtls instead of the
                                ' stored closer.
                                If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(varNextXML), 1, Len("<BadDebt>")) = "<BadDebt>" Then
                                    sw.WriteLine("             </BadDebtDtls>")
                                Else
                                    sw.WriteLine(varMultipleHead)
                                End If
                            End If

                        End If
                    ElseIf Temp = 15 Then
                        ' These two closers are skipped because their opening tags were dropped in
                        ' the general branch. From 2013, NoOfEmployeesEmployed also closes
                        ' AmtDisallUs36.
                        If Trim(varM6denseSecXML) <> "</OtherIncDtls>" And Trim(varM6denseSecXML) <> "</OtherOperatingRevenueDtls>" Then
                            sw.WriteLine(varM6denseSecXML)
                            If Trim(varM6denseSecXML) = "</NoOfEmployeesEmployed>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                sw.WriteLine("           </AmtDisallUs36>")
                            End If
                        End If
                    ElseIf Temp = 17 Then
                        ' From 2013, TotalSundryCreditors writes a SundryCreditorDtls closer
                        ' instead of the stored one, and NotForPurposeOFBusOrProf closes LoanAdv
                        ' after the stored closer.
                        If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(varNextXML), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                            sw.WriteLine("                 </SundryCreditorDtls>")
                        ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(varNextXML), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                            sw.WriteLine(varMultipleHead4)
                            sw.WriteLine("             </LoanAdv>")
                        Else
                            sw.WriteLine(varMultipleHead4)
                        End If

                    End If
                Else
                    ' Without headbreak, from 2013 the ClosingStock and OpeningStock rows close
                    ' their Dtls wrappers, written unindented.
                    If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(varNextXML), 1, Len("<ClosingStock>")) = "<ClosingStock>" Then
                        sw.WriteLine("</ClosingStockDtls>")
                    ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(varNextXML), 1, Len("<OpeningStock>")) = "<OpeningStock>" Then
                        sw.WriteLine("</OpeningStockDtls>")

                    End If

                End If


                ' The MethodOfAcct, TotFundApply and PartnerAccBalTrf branches have already moved
                ' once, so each of those rows uses up two rows.
                RsForSummary.MoveNext()
            End While

        End If
        Finally
        ' The recordset is closed only if a query opened it. Closing the writer also closes the
        ' FileStream and flushes what was written, even when a row raised an error.
        If RsForSummary.State = ObjectStateEnum.adStateOpen Then RsForSummary.Close()
        RsForSummary = Nothing
        sw.Close()
        End Try

    End Sub


End Class
