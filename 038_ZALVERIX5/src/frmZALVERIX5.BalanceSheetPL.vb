' Writes balance sheet, profit-and-loss or other-information XML for the current Glcode. It reads
' rows of ret_taxauditnew in pslno order and appends roughly one line per row to the file at
' ClientPath plus "_Dup". Each row's xmlhead names an element, descr1 to descr4 set its depth and
' indent, and the headbreak flag closes the group that is pending. A fixed set of xmlhead names
' adds wrapper, detail or zero-valued elements, and the year in the first four characters of
' GlYear picks which rows and extras apply. Flags and the Tmp indent carry state from row to row,
' so a wrapper opened on one row closes on a later one and the table's row order decides the XML's
' shape.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class frmZALVERIX5
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' TempType selects the section: "BAL" reads BS_5 rows, "PL" reads PL_5 rows and "OI" reads
	''' OI_5 rows. ST and ST1 hold the start and end positions used to pull a number out of a
	''' finished element string.
	''' </summary>
	Public Sub F_BSXML(ByVal TempType As String)
        Dim ST, ST1 As Integer
        Dim TxtStr As IO.FileStream
        Dim Dupstr As IO.StreamWriter
        ST = 0
        ST1 = 0
        ' Append mode adds each call's output after whatever is already in the file, so several
        ' calls with different TempType values build one document in the order they are made.
        TxtStr = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dupstr = New IO.StreamWriter(TxtStr)

        ' L2Str to L5Str hold closing tags for depth 11, 13, 15 and 17. Each is prepared on a
        ' group's opening row and written only when a later headbreak row reaches that depth.
        Dim L1Str, L2Str, L3Str, L4Str, L5Str As String
		Dim Lnth As Double
		Dim Rs As Recordset
		Dim BSRec As Recordset
		Dim Tmp As String
		
		' These flags track open wrappers. StartAddFlg is AmtDisallUs40, SWAddFlg is AmtUs43B,
		' CustVATFlg and ECustVATFlg are ExciseCustomsVAT, and DutyCustFlg is DutyTaxPay. Tmp adds
		' two spaces of indent to lines written inside some of them.
		Dim StartAddFlg As Boolean
		Dim SWAddFlg As Boolean
		Dim CustVATFlg As Boolean
		Dim DutyCustFlg As Boolean
		Dim ECustVATFlg As Boolean
		
		StartAddFlg = False
		SWAddFlg = False
		CustVATFlg = False
		DutyCustFlg = False
		ECustVATFlg = False
		Tmp = ""
		
		Rs = New Recordset
		' A client-side cursor lets RecordCount report the real row count, which the check after
		' the queries relies on.
		Rs.CursorLocation = CursorLocationEnum.adUseClient
		' BSRec and Rs point to the same Recordset, so every Rs.Fields read below sees the row
		' BSRec is on.
		BSRec = Rs
		Try
        ' Before 2013, BAL and PL rows are limited to those below a fixed pslno. From 2013 on,
        ' every row for the code is read. OI rows are always limited to those with a non-empty
        ' xmlhead. Quotes in Glcode are doubled so the literal stays intact.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            If TempType = "BAL" Then
                BSRec.Open("select * from ret_taxauditnew where (d_type = 'BS_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and pslno <173) order by pslno", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "PL" Then
                BSRec.Open("select * from ret_taxauditnew where (d_type = 'PL_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and pslno <273) order by pslno", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "OI" Then
                BSRec.Open("select * from ret_taxauditnew where (d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            End If
        Else
            If TempType = "BAL" Then
                BSRec.Open("select * from ret_taxauditnew where (d_type = 'BS_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "PL" Then
                BSRec.Open("select * from ret_taxauditnew where (d_type = 'PL_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "OI" Then
                BSRec.Open("select * from ret_taxauditnew where (d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            End If
        End If
		
		If BSRec.RecordCount > 0 Then
			BSRec.MoveFirst()
			
			Do While Not BSRec.EOF
				
				' The first non-empty description column picks the indent: descr1 gives 11, descr2
				' gives 13, descr3 gives 15 and descr4 gives 17. A row with none of them gets 0.
				' Lnth is also compared later to choose which pending closing tag to write.
				L1Str = ""
				Lnth = 0
				If (Rs.Fields("descr1").Value & "") <> "" Then
					Lnth = 11
				Else
					If (Rs.Fields("descr2").Value & "") <> "" Then
						Lnth = 13
					Else
						If (Rs.Fields("descr3").Value & "") <> "" Then
							Lnth = 15
						Else
							If (Rs.Fields("descr4").Value & "") <> "" Then
								Lnth = 17
							End If
						End If
					End If
				End If
				' Only sets the shared OI14A flag. Nothing in this method reads it back.
				If (Rs.Fields("xmlhead").Value & "") = "AmountOfExpDisAllwUs14A" Then
					OI14A = True
				End If
				
				' From 2017, OI output gets fixed zero-valued elements written just before the
				' NonComp40aiiiChapXVIIBAmt row and the ProfTaxAmtUs41 row.
				If Val(Mid(GlYear, 1, 4)) >= 2017 And TempType = "OI" Then
					If (Rs.Fields("xmlhead").Value & "") = "NonComp40aiiiChapXVIIBAmt" Then
						Dupstr.WriteLine("<NonComp40aibChapXVIIBAmt>0</NonComp40aibChapXVIIBAmt>")
					End If
					If (Rs.Fields("xmlhead").Value & "") = "ProfTaxAmtUs41" Then
						Dupstr.WriteLine("<DeemedProfUs33AB>0</DeemedProfUs33AB>")
						Dupstr.WriteLine("<DeemedProfUs33ABA>0</DeemedProfUs33ABA>")
						Dupstr.WriteLine("<DeemedProfUs33AC>0</DeemedProfUs33AC>")
					End If
				End If
				L1Str = Space(Lnth) & "<" & Trim((Rs.Fields("xmlhead").Value & "")) & ">"
                ' A row becomes a complete element holding a value when its fig column compares
                ' equal to False, or when its xmlhead matches one of the listed names, prefixes or
                ' the TOT prefix. Any other row is a group opener: L1Str stays as an open tag and
                ' the matching closing tag is saved by depth for a later headbreak row.
                If (Rs.Fields("fig").Value & "" = False Or _
 UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = UCase("InterestExpdr") Or _
 UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = UCase("BadDebt") Or _
  UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = UCase("OpeningStock") Or _
  UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = UCase("OtherExpenses") Or _
  UCase(Strings.Left(Trim((Rs.Fields("xmlhead").Value & "")), 22)) = UCase("OperatingRevenueTotAmt") Or _
  UCase(Strings.Left(Trim((Rs.Fields("xmlhead").Value & "")), 16)) = UCase("BusinessReceipts") Or _
   UCase(Strings.Left(Trim((Rs.Fields("xmlhead").Value & "")), 13)) = UCase("MiscOthIncome") Or _
   UCase(Strings.Left(Trim((Rs.Fields("xmlhead").Value & "")), 3)) = "TOT" Or UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = "NETBLOCK" Or UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = "PBT" Or UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = "PBIDTA" Or UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = "PROFITAFTERTAX" Or UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = "AMTAVLAPPR" Or UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = UCase("ProprietorAccBalTrf") Or UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = UCase("PartnerAccBalTrf") Or UCase(Trim((Rs.Fields("xmlhead").Value & ""))) = UCase("NetProfit")) Then
                    ' AnyCompPaidToNonRes takes the figure text as stored. Every other leaf goes
                    ' through Val, so non-numeric text becomes 0.
                    If Trim(L1Str) = "<AnyCompPaidToNonRes>" Then
                        L1Str = L1Str & Rs.Fields("figure").Value & "" & "</" & Trim((Rs.Fields("xmlhead").Value & "")) & ">"
                    ElseIf TempType = "OI" And (Trim(L1Str) = "<ValRawMaterial>" Or Trim(L1Str) = "<ValFinishedGoods>") And Val((Rs.Fields("figure").Value & "")) = 0 Then
                        L1Str = L1Str & "2" & "</" & Trim((Rs.Fields("xmlhead").Value & "")) & ">"
                    ElseIf TempType = "OI" And Trim(L1Str) = "<ChngStockValMetFlg>" And Val((Rs.Fields("figure").Value & "")) = 0 Then
                        L1Str = L1Str & "N" & "</" & Trim((Rs.Fields("xmlhead").Value & "")) & ">"
                    ElseIf TempType = "OI" And Trim(L1Str) = "<ChngStockValMetFlg>" And Val((Rs.Fields("figure").Value & "")) = 1 Then
                        L1Str = L1Str & "Y" & "</" & Trim((Rs.Fields("xmlhead").Value & "")) & ">"
                    Else
                        L1Str = L1Str & Val((Rs.Fields("figure").Value & "")) & "</" & Trim((Rs.Fields("xmlhead").Value & "")) & ">"
                    End If
                ElseIf Trim((Rs.Fields("descr1").Value & "")) <> "" Then
                    L2Str = "           " & "</" & Trim((Rs.Fields("xmlhead").Value & "")) & ">"
                ElseIf Trim((Rs.Fields("descr2").Value & "")) <> "" Then
                    L3Str = "             " & "</" & Trim((Rs.Fields("xmlhead").Value & "")) & ">"
                ElseIf Trim((Rs.Fields("descr3").Value & "")) <> "" Then
                    L4Str = "               " & "</" & Trim((Rs.Fields("xmlhead").Value & "")) & ">"
                ElseIf Trim((Rs.Fields("descr4").Value & "")) <> "" Then
                    L5Str = "                 " & "</" & Trim((Rs.Fields("xmlhead").Value & "")) & ">"
                End If
				
				' Before 2013, the BAL MiscExpndr row is preceded by a MiscAdjust opener, which
				' the TotMiscAdjust row closes further down.
				If Val(Mid(GlYear, 1, 4)) < 2013 Then
					If InStr(1, L1Str, "<MiscExpndr>", CompareMethod.Text) And TempType = "BAL" Then
						Dupstr.WriteLine(("           ") & "<MiscAdjust>")
					End If
				End If
				
				' This runs before the Freight line is written, so the DutyTaxPay wrapper opened
				' after Purchases closes just ahead of Freight, and the extra indent stops.
				If InStr(1, L1Str, "<Freight>", CompareMethod.Text) And TempType = "PL" Then
					Dupstr.WriteLine(("           ") & "</DutyTaxPay>")
					DutyCustFlg = False
					Tmp = ""
				End If
				
				If InStr(1, L1Str, "<AmtDisallUs40>", CompareMethod.Text) And TempType = "OI" Then
					StartAddFlg = True
				End If
				
				' Inside the AmtDisallUs40 group, Mid(L1Str, 3) strips the first two indent
				' spaces. AmtDisallUs40PyNowAll is the one line kept at full indent.
				If StartAddFlg Then
					If InStr(1, L1Str, "<AmtDisallUs40PyNowAll>", CompareMethod.Text) And TempType = "OI" Then
						Dupstr.WriteLine(L1Str)
					Else
						Dupstr.WriteLine(Mid(L1Str, 3))
					End If
				Else
					' The MethodOfAcct row is replaced by values from the first two OI_5 rows by
					' slno. A first Figure of "Cash System" gives CASH, and anything else, null or
					' no rows gives MERC. A second Figure of "Yes" gives Y, and otherwise N.
					If InStr(1, L1Str, "<MethodOfAcct>", CompareMethod.Text) And TempType = "OI" Then
						Dim RS1 As Recordset
						RS1 = New Recordset
						RS1.CursorLocation = CursorLocationEnum.adUseClient
						Try
						RS1.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_5' and slno < 3 order by slno", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
						If RS1.RecordCount > 0 Then
							RS1.MoveFirst()
							If Not IsDBNull(RS1.Fields("Figure").Value) Then
								If RS1.Fields("Figure").Value = "Cash System" Then
									Dupstr.WriteLine(("           ") & "<MethodOfAcct>CASH</MethodOfAcct>")
								Else
									Dupstr.WriteLine(("           ") & "<MethodOfAcct>MERC</MethodOfAcct>")
								End If
							Else
								Dupstr.WriteLine(("           ") & "<MethodOfAcct>MERC</MethodOfAcct>")
							End If
							RS1.MoveNext()
							If Not RS1.EOF AndAlso Not IsDBNull(RS1.Fields("Figure").Value) Then
								If RS1.Fields("Figure").Value = "Yes" Then
									Dupstr.WriteLine(("           ") & "<ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
								Else
									Dupstr.WriteLine(("           ") & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
								End If
							Else
								Dupstr.WriteLine(("           ") & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
							End If
						Else
							Dupstr.WriteLine(("           ") & "<MethodOfAcct>MERC</MethodOfAcct>")
							Dupstr.WriteLine(("           ") & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
						End If
						RS1.Close()
						RS1 = Nothing
						Finally
							If RS1 IsNot Nothing AndAlso RS1.State = ObjectStateEnum.adStateOpen Then RS1.Close()
						End Try
						' Combined with the MoveNext at the end of the loop, this advances two
						' rows, so the row after MethodOfAcct is never processed.
						BSRec.MoveNext()
					Else
                        ' From 2013, OperatingRevenueAmt leaves are wrapped one per item. ST is
                        ' the tag's length, 21. For
                        ' "<OperatingRevenueAmt>500</OperatingRevenueAmt>", ST1 is 25, so Mid
                        ' takes 3 characters starting at position 22, giving "500". A zero value
                        ' writes nothing at all.
                        If Mid(Trim(L1Str), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            ST = 21
                            ST1 = InStr(Trim(L1Str), "</OperatingRevenueAmt>", CompareMethod.Text)
                            If ST1 > ST Then
                                If Val(Mid(Trim(L1Str), ST + 1, ST1 - ST - 1)) <> 0 Then
                                    Dupstr.WriteLine(Tmp & "<OtherOperatingRevenueDtls>")
                                    ' descr3 names the item. An empty value or "__" falls back to
                                    ' Others, and Escape guards XML special characters in the
                                    ' name.
                                    If Trim((Rs.Fields("descr3").Value & "")) <> "" And Trim((Rs.Fields("descr3").Value & "")) <> "__" Then
                                        Dupstr.WriteLine(Tmp & "<OperatingRevenueName>" & System.Security.SecurityElement.Escape(Trim((Rs.Fields("descr3").Value & ""))) & "</OperatingRevenueName>")
                                    Else
                                        Dupstr.WriteLine(Tmp & "<OperatingRevenueName>Others</OperatingRevenueName>")
                                    End If
                                    Dupstr.WriteLine(Tmp & L1Str)
                                    Dupstr.WriteLine(Tmp & "</OtherOperatingRevenueDtls>")
                                End If
                            End If
                        ElseIf Mid(Trim(L1Str), 1, Len("<Amount1>")) = "<Amount1>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            ST = 9
                            ST1 = InStr(Trim(L1Str), "</Amount1>", CompareMethod.Text)
                            If ST1 > ST Then
                                If Val(Mid(Trim(L1Str), ST + 1, ST1 - ST - 1)) <> 0 Then
                                    Dupstr.WriteLine(Tmp & "<OtherIncDtls>")
                                    If Trim((Rs.Fields("descr3").Value & "")) <> "" And Trim((Rs.Fields("descr3").Value & "")) <> "__" Then
                                        Dupstr.WriteLine(Tmp & "<NatureOfIncome>" & System.Security.SecurityElement.Escape(Trim((Rs.Fields("descr3").Value & ""))) & "</NatureOfIncome>")
                                    Else
                                        Dupstr.WriteLine(Tmp & "<NatureOfIncome>Others</NatureOfIncome>")
                                    End If
                                    Dupstr.WriteLine(Tmp & Replace(L1Str, "Amount1", "Amount"))
                                    Dupstr.WriteLine(Tmp & "</OtherIncDtls>")
                                End If
                            End If
                        ElseIf Mid(Trim(L1Str), 1, Len("<Amount2>")) = "<Amount2>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            ST = 9
                            ST1 = InStr(Trim(L1Str), "</Amount2>", CompareMethod.Text)
                            If ST1 > ST Then
                                If Val(Mid(Trim(L1Str), ST + 1, ST1 - ST - 1)) <> 0 Then
                                    Dupstr.WriteLine(Tmp & "<OtherExpensesDtls>")
                                    If Trim((Rs.Fields("descr2").Value & "")) <> "" And Trim((Rs.Fields("descr2").Value & "")) <> "__" Then
                                        Dupstr.WriteLine(Tmp & "<ExpenseNature>" & System.Security.SecurityElement.Escape(Trim((Rs.Fields("descr2").Value & ""))) & "</ExpenseNature>")
                                    Else
                                        Dupstr.WriteLine(Tmp & "<ExpenseNature>Other Expenses</ExpenseNature>")
                                    End If
                                    Dupstr.WriteLine(Tmp & Replace(L1Str, "Amount2", "Amount"))
                                    Dupstr.WriteLine(Tmp & "</OtherExpensesDtls>")
                                End If
                            End If
                        ElseIf Mid(Trim(L1Str), 1, Len("<Amount3>")) = "<Amount3>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            ST = 9
                            ST1 = InStr(Trim(L1Str), "</Amount3>", CompareMethod.Text)
                            If ST1 > ST Then
                                If Val(Mid(Trim(L1Str), ST + 1, ST1 - ST - 1)) <> 0 Then
                                    Dupstr.WriteLine(Tmp & "<BadDebtAmtDtls>")
                                    If Trim((Rs.Fields("descr2").Value & "")) <> "" And Trim((Rs.Fields("descr2").Value & "")) <> "__" Then
                                        ' A usable descr2 is written as the PAN. Otherwise the
                                        ' PANNOTAVBL placeholder is used.
                                        Dupstr.WriteLine(Tmp & "<PAN>" & Trim((Rs.Fields("descr2").Value & "")) & "</PAN>")
                                    Else
                                        Dupstr.WriteLine(Tmp & "<PAN>PANNOTAVBL</PAN>")
                                    End If
                                    Dupstr.WriteLine(Tmp & Replace(L1Str, "Amount3", "Amount"))
                                    Dupstr.WriteLine(Tmp & "</BadDebtAmtDtls>")
                                End If
                            End If
                        Else
                            ' Bare opening tags for the three detail groups are dropped because
                            ' each item above already writes its own wrapper. GrossFromProfession
                            ' is renamed PLGrossReceipts on output.
                            If Trim(L1Str) <> "<OtherExpensesDtls>" And Trim(L1Str) <> "<OtherOperatingRevenueDtls>" And Trim(L1Str) <> "<OtherIncDtls>" Then
                                L1Str = Replace(L1Str, "GrossFromProfession", "PLGrossReceipts")
                                Dupstr.WriteLine(Tmp & L1Str)
                            End If
                        End If
                    End If
                End If
				
				' Either AmtDisallUs43BPyNowAll or AmtDisall43B opens an AmtUs43B wrapper,
				' indented two past the current row. The next depth-13 headbreak closes it.
				If InStr(1, L1Str, "<AmtDisallUs43BPyNowAll>", CompareMethod.Text) And TempType = "OI" Then
					Dupstr.WriteLine(Space(Lnth) & "  " & "<AmtUs43B>")
					SWAddFlg = True
					Tmp = "  "
				End If
				
				If InStr(1, L1Str, "<AmtDisall43B>", CompareMethod.Text) And TempType = "OI" Then
					Dupstr.WriteLine(Space(Lnth) & "  " & "<AmtUs43B>")
					SWAddFlg = True
					Tmp = "  "
				End If
				
				If InStr(1, L1Str, "<AmtExciseCustomsVATOutstanding>", CompareMethod.Text) And TempType = "OI" Then
					Dupstr.WriteLine(Space(Lnth) & "  " & "<ExciseCustomsVAT>")
					CustVATFlg = True
					Tmp = "  "
				End If
				
				' The PL ExciseCustomsVAT wrapper opened by RatesTaxesPays closes at
				' TotExciseCustomsVAT, and only if it is still open.
				If InStr(1, L1Str, "<TotExciseCustomsVAT>", CompareMethod.Text) And TempType = "PL" And ECustVATFlg = True Then
					Dupstr.WriteLine("             " & "</ExciseCustomsVAT>")
					ECustVATFlg = False
					Tmp = ""
				End If
				
				' In BAL, the totals rows mark the section borders: TotFundSrc closes FundSrc and
				' opens FundApply.
				If InStr(1, L1Str, "<TotFundSrc>", CompareMethod.Text) And TempType = "BAL" Then
					Dupstr.WriteLine("       " & "</FundSrc>")
					Dupstr.WriteLine("       " & "<FundApply>")
				End If
				
				' After TotFundApply, NoBooksOfAccBS is opened and one extra row is skipped by
				' this MoveNext together with the loop's own.
				If InStr(1, L1Str, "<TotFundApply>", CompareMethod.Text) And TempType = "BAL" Then
					Dupstr.WriteLine("       " & "</FundApply>")
                    Dupstr.WriteLine("       " & "<NoBooksOfAccBS>")
                    BSRec.MoveNext()
                End If

                If InStr(1, L1Str, "<TotMiscAdjust>", CompareMethod.Text) And TempType = "BAL" And Val(Mid(GlYear, 1, 4)) < 2013 Then
                    Dupstr.WriteLine("           </MiscAdjust>")
                End If
		
				' The PL borders work the same way. TotCreditsToPL switches to DebitsToPL, PBT
				' closes DebitPlAcnt and opens TaxProvAppr, and AmtAvlAppr to TrfToReserves bounds
				' Appropriations from 2013.
				If InStr(1, L1Str, "<TotCreditsToPL>", CompareMethod.Text) And TempType = "PL" Then
					Dupstr.WriteLine("       " & "</CreditsToPL>")
					Dupstr.WriteLine("       " & "<DebitsToPL>")
					Dupstr.WriteLine("       " & "<DebitPlAcnt>")
				End If
				
				' Runs after the Purchases line is written, so the DutyTaxPay wrapper begins after
				' that element and Tmp indents what follows.
				If InStr(1, L1Str, "<Purchases>", CompareMethod.Text) And TempType = "PL" Then
					Dupstr.WriteLine(("           ") & "<DutyTaxPay>")
					DutyCustFlg = True
					Tmp = "  "
				End If
				
				If InStr(1, L1Str, "<RatesTaxesPays>", CompareMethod.Text) And TempType = "PL" Then
					Dupstr.WriteLine("             " & "<ExciseCustomsVAT>")
					ECustVATFlg = True
					Tmp = "  "
				End If
				
				If InStr(1, L1Str, "<PBT>", CompareMethod.Text) And TempType = "PL" Then
					Dupstr.WriteLine("       " & "</DebitPlAcnt>")
					Dupstr.WriteLine("       " & "<TaxProvAppr>")
				End If
				
				If InStr(1, L1Str, "<AmtAvlAppr>", CompareMethod.Text) And TempType = "PL" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    Dupstr.WriteLine("       " & "<Appropriations>")
                End If

                If InStr(1, L1Str, "<TrfToReserves>", CompareMethod.Text) And TempType = "PL" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    Dupstr.WriteLine("       " & "</Appropriations>")
                End If

                ' PartnerAccBalTrf closes TaxProvAppr and DebitsToPL, opens NoBooksOfAccPL and
                ' skips one extra row.
                If InStr(1, L1Str, "<PartnerAccBalTrf>", CompareMethod.Text) And TempType = "PL" Then
                    Dupstr.WriteLine("       " & "</TaxProvAppr>")
                    Dupstr.WriteLine("       " & "</DebitsToPL>")
                    Dupstr.WriteLine("       " & "<NoBooksOfAccPL>")
                    BSRec.MoveNext()
                End If

                ' NoBooksOfAccPL closes at NetProfit before 2017 and at TotBusinessProfession from
                ' 2017, so only one of these two closers applies in any year.
                If InStr(1, L1Str, "<NetProfit>", CompareMethod.Text) And TempType = "PL" And Val(Mid(GlYear, 1, 4)) < 2017 Then
                    Dupstr.WriteLine("       " & "</NoBooksOfAccPL>")
                End If
                If InStr(1, L1Str, "<TotBusinessProfession>", CompareMethod.Text) And TempType = "PL" And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                    Dupstr.WriteLine("       " & "</NoBooksOfAccPL>")
                End If
		
				
				' From 2019, OI output adds a zero MrktLossOthExpLossICDS element after the
				' SecuritiesPaidAmt row.
				If InStr(1, L1Str, "<SecuritiesPaidAmt>", CompareMethod.Text) And TempType = "OI" And Val(Mid(GlYear, 1, 4)) >= 2019 Then
					 Dupstr.WriteLine("<MrktLossOthExpLossICDS>0</MrktLossOthExpLossICDS>")
				End If
				' A headbreak row closes the group at its own depth. At depth 13, an open
				' AmtDisallUs40, AmtUs43B or ExciseCustomsVAT wrapper is closed first, checked in
				' that order. Only the first one found is closed on that row.
				If (Rs.Fields("headbreak").Value & "") = True Then
					If Lnth = 13 Then
						If StartAddFlg Then
							StartAddFlg = False
							Dupstr.WriteLine(("           ") & "</AmtDisallUs40>")
						ElseIf SWAddFlg Then
							SWAddFlg = False
							Dupstr.WriteLine((Space(Lnth) & "  ") & "</AmtUs43B>")
							Dupstr.WriteLine(L2Str)
							Tmp = ""
						ElseIf CustVATFlg Then
							CustVATFlg = False
							Dupstr.WriteLine((Space(Lnth) & "  ") & "</ExciseCustomsVAT>")
							Dupstr.WriteLine(L2Str)
							Tmp = ""
                        ElseIf DutyCustFlg Or ECustVATFlg Then
                            Dupstr.WriteLine(("  ") & L2Str)
                        ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(L1Str), 1, Len("<BadDebt>")) = "<BadDebt>" Then
                            Dupstr.WriteLine(("             ") & "</BadDebtDtls>")
                        Else
                            Dupstr.WriteLine(L2Str)
                        End If
                    ElseIf Lnth = 15 Then
                        ' The depth-15 closers for OtherIncDtls and OtherOperatingRevenueDtls are
                        ' skipped because each item closed its own wrapper. From 2013, closing
                        ' NoOfEmployeesEmployed also closes AmtDisallUs36.
                        If Trim(L3Str) <> "</OtherIncDtls>" And Trim(L3Str) <> "</OtherOperatingRevenueDtls>" Then
                            Dupstr.WriteLine(L3Str)
                            If Trim(L3Str) = "</NoOfEmployeesEmployed>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                Dupstr.WriteLine(("           ") & "</AmtDisallUs36>")
                            End If
                        End If
                    ElseIf Lnth = 17 Then
                        ' At depth 17, the pending depth-15 closer L4Str is written. From 2013, a
                        ' TotalSundryCreditors row writes SundryCreditorDtls instead, and a
                        ' NotForPurposeOFBusOrProf row also closes LoanAdv.
                        If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(L1Str), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                            Dupstr.WriteLine(("                 ") & "</SundryCreditorDtls>")
                        Else
                            If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(L1Str), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                                Dupstr.WriteLine(L4Str)
                                Dupstr.WriteLine(("             ") & "</LoanAdv>")
                            Else
                                Dupstr.WriteLine(L4Str)
                            End If
                        End If
                    Else
                        ' A headbreak row with no description closes ClosingStockDtls or
                        ' OpeningStockDtls from 2013, and otherwise writes nothing.
                        If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(L1Str), 1, Len("<ClosingStock>")) = "<ClosingStock>" Then
                            Dupstr.WriteLine("</ClosingStockDtls>")
                        ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(L1Str), 1, Len("<OpeningStock>")) = "<OpeningStock>" Then
                            Dupstr.WriteLine("</OpeningStockDtls>")
                        End If
                    End If
                End If
            
				BSRec.MoveNext()
			Loop 
		End If
		
		' Setting BSRec to Nothing after closing keeps the Finally block from closing it a second
		' time. Closing Dupstr there flushes the appended text even when a query or field read
		' throws.
		BSRec.Close()
		BSRec = Nothing
		Finally
			If BSRec IsNot Nothing AndAlso BSRec.State = ObjectStateEnum.adStateOpen Then BSRec.Close()
			Dupstr.Close()
		End Try
	End Sub
End Class
