' Builds and rewrites an XML return file line by line as plain text. GenAMT and GenAL read figures
' for the current Glcode from ADODB tables and append element lines to the ClientPath & "_Dup"
' file. Remarks and the edfunGeneral_* routines read ClientPath through the shared fs field, write
' changed lines into "_Dup", then copy "_Dup" over ClientPath and delete it. The 2013/2014
' routines turn every closing tag into "<ZALVERIXForm:/X>", so edfunGeneral_ZALVERIX1 must run
' after them to restore valid closing tags. Because "_Dup" is always opened in Append mode,
' anything already in it stays ahead of the new lines.
Option Strict Off
Option Explicit On
Imports ADODB
Imports Microsoft.VisualBasic
Imports System.IO

Partial Public Class frmZALVERIX7
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Writes the ZALVERIXScheduleAMT and ZALVERIXScheduleAMTC blocks from the first ret_dep1 row
	''' of type DAMT and of type DAMTC. Any figure with no row stays 0.
	''' </summary>
	Private Sub GenAMT()
		Dim f27A, f27C, f27C1, f27AA, f27B, f27D, f27D1 As Double
		Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sw2 As New StreamWriter(fs2)
		Dim str, str2 As String
		Dim Rs As ADODB.Recordset
		str = ""
		str2 = ""
		Rs = New ADODB.Recordset
		Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		f27A = 0 : f27C = 0 : f27C1 = 0 : f27AA = 0 : f27B = 0 : f27D = 0 : f27D1 = 0
		' Single quotes in Glcode are doubled so the code can sit inside the SQL literal. Only the
		' first matching row is read.
		Rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DAMT'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If Not Rs.RecordCount <= 0 Then
			Rs.MoveFirst()
			' Appending "" turns a Null field into an empty string, which Val reads as 0.
			f27A = Val(Rs.Fields("fig_1").Value & "")
			f27AA = Val(Rs.Fields("fig_2").Value & "")
			f27C1 = Val(Rs.Fields("fig_3").Value & "")
			f27B = Val(Rs.Fields("fig_4").Value & "")
			f27D = Val(Rs.Fields("fig_5").Value & "")
			f27D1 = Val(Rs.Fields("fig_6").Value & "")
		End If
		Rs.Close()
		str = "<ZALVERIXScheduleAMT>"
		sw2.WriteLine(str)
		str = "<TotalIncItem11>" & f27A & "</TotalIncItem11>"
		sw2.WriteLine(str)
		str = "<AdjustmentSec115JC>"
		sw2.WriteLine(str)
		str = "<DeductClaimSec6A>" & f27AA & "</DeductClaimSec6A>"
		sw2.WriteLine(str)
		str = "<DeductClaimSec10AA>" & f27C1 & "</DeductClaimSec10AA>"
		sw2.WriteLine(str)
		' The year is the numeric value of GlYear's first four characters. For example, "2015-16"
		' gives 2015, so DeductClaimSec35AD is written as 0. "2014-15" gives 2014, so the element
		' is left out.
		If Val(Mid(GlYear, 1, 4)) >= 2015 Then
			str = "<DeductClaimSec35AD>0</DeductClaimSec35AD>" : sw2.WriteLine(str)
		End If
		str = "<Total>" & f27B & "</Total>"
		sw2.WriteLine(str)
		str = "</AdjustmentSec115JC>"
		sw2.WriteLine(str)
		str = "<AdjustedUnderSec115JC>" & f27D & "</AdjustedUnderSec115JC>"
		sw2.WriteLine(str)
		str = "<TaxPayableUnderSec115JC>" & f27D1 & "</TaxPayableUnderSec115JC>"
		sw2.WriteLine(str)
		str = "</ZALVERIXScheduleAMT>"
		sw2.WriteLine(str)
		' The figures are cleared so a missing DAMTC row writes zeros rather than the DAMT values.
		' f27D1 is not cleared because the AMTC block never writes it.
		f27A = 0 : f27AA = 0 : f27C1 = 0 : f27B = 0 : f27D = 0
		Rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DAMTC'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If Not Rs.RecordCount <= 0 Then
			Rs.MoveFirst()
			f27A = Val(Rs.Fields("fig_1").Value & "")
			f27AA = Val(Rs.Fields("fig_2").Value & "")
			f27C1 = Val(Rs.Fields("fig_3").Value & "")
			f27B = Val(Rs.Fields("fig_4").Value & "")
			f27D = Val(Rs.Fields("fig_5").Value & "")
		End If
		Rs.Close()
		Rs = Nothing
		str = "<ZALVERIXScheduleAMTC>"
		sw2.WriteLine(str)
		str = "<TaxSection115JC>" & f27A & "</TaxSection115JC>"
		sw2.WriteLine(str)
		str = "<TaxOthProvisions>" & f27AA & "</TaxOthProvisions>"
		sw2.WriteLine(str)
		str = "<AmtTaxCreditAvailable>" & f27C1 & "</AmtTaxCreditAvailable>"
		sw2.WriteLine(str)
		str = "<ScheduleAMTC>"
		sw2.WriteLine(str)
		'FOR Year 2013-14
		str = "<AssYr>2013-14</AssYr>" : sw2.WriteLine(str)
		' "2017-18" gives 2017 and writes AmtCreditFwd. "2018-19" gives 2018 and writes
		' AmtCreditGross. The value is 0 either way.
		If Val(Mid(GlYear, 1, 4)) < 2018 Then
			str = "<AmtCreditFwd>0</AmtCreditFwd>"
		Else
			str = "<AmtCreditGross>0</AmtCreditGross>"
		End If
		sw2.WriteLine(str)
		str = "<AmtCreditSetOfEy>0</AmtCreditSetOfEy>" : sw2.WriteLine(str)
		str = "<AmtCreditBalBroughtFwd>0</AmtCreditBalBroughtFwd>" : sw2.WriteLine(str)
		str = "<AmtCreditUtilized>0</AmtCreditUtilized>" : sw2.WriteLine(str)
		str = "<BalAmtCreditCarryFwd>0</BalAmtCreditCarryFwd>" : sw2.WriteLine(str)
		str = "</ScheduleAMTC>"
		sw2.WriteLine(str)
		'For 2014-2015 Begin
		If Val(Mid(GlYear, 1, 4)) >= 2014 Then
			' The whole GlYear string is written, not just the first four characters.
			sw2.WriteLine("<CurrAssYr>" & GlYear & "</CurrAssYr>")
			If Val(Mid(GlYear, 1, 4)) < 2018 Then
				sw2.WriteLine("<CurrYrAmtCreditFwd>0</CurrYrAmtCreditFwd>")
			Else
				sw2.WriteLine("<CurrYrAmtCreditGross>0</CurrYrAmtCreditGross>")
			End If
			sw2.WriteLine("<CurrYrCreditBalBF>0</CurrYrCreditBalBF>")
			sw2.WriteLine("<CurrYrCreditCarryFwd>0</CurrYrCreditCarryFwd>")
		End If
		'For 2014-2015 End
		str = "<TotAMTGross>" & 0 & "</TotAMTGross>"
		sw2.WriteLine(str)
		str = "<TotSetOffEys>" & 0 & "</TotSetOffEys>"
		sw2.WriteLine(str)
		str = "<TotBalBF>" & 0 & "</TotBalBF>"
		sw2.WriteLine(str)
		str = "<TotAmtCreditUtilisedCY>" & 0 & "</TotAmtCreditUtilisedCY>"
		sw2.WriteLine(str)
		str = "<TotBalAMTCreditCF>" & 0 & "</TotBalAMTCreditCF>"
		sw2.WriteLine(str)
		str = "<TaxSection115JD>" & f27B & "</TaxSection115JD>"
		sw2.WriteLine(str)
		str = "<AmtLiabilityAvailable>" & f27D & "</AmtLiabilityAvailable>"
		sw2.WriteLine(str)
		str = "</ZALVERIXScheduleAMTC>"
		sw2.WriteLine(str)
		sw2.Close()
	End Sub

	''' <summary>
	''' Writes ScheduleAL from the Sch_AL rows of ret_taxauditnew. Each row's slno chooses which
	''' asset or liability figure its "figure" column fills.
	''' </summary>
	Private Sub GenAL()
		Dim f28l, f28Lb, f28Lf, f28Lg, f28Lh, f28Li, f28Lj, f28Lk, f28Ll, f28Lc, f28Ld, f28Le As Double
		Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sw2 As New StreamWriter(fs2)
		Dim str, str2 As String
		Dim Rs As ADODB.Recordset
		str = "" : str2 = ""
		Rs = New ADODB.Recordset
		Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		f28l = 0 : f28Lb = 0 : f28Lf = 0 : f28Lg = 0 : f28Lh = 0 : f28Li = 0 : f28Lj = 0 : f28Lk = 0 : f28Ll = 0 : f28Lc = 0 : f28Ld = 0 : f28Le = 0
		Rs.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' order by slno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If Not Rs.RecordCount <= 0 Then
			Rs.MoveFirst()
			While Not Rs.EOF
				' Only slno 3, 4 and 7 to 16 are used, and any other slno is skipped. If two rows
				' share an slno, the one read later overwrites the earlier one.
				Select Case Val(Rs.Fields("slno").Value & "")
					Case 3 : f28l = Val(Rs.Fields("figure").Value & "")
					Case 4 : f28Lb = Val(Rs.Fields("figure").Value & "")
					Case 7 : f28Lf = Val(Rs.Fields("figure").Value & "")
					Case 8 : f28Lg = Val(Rs.Fields("figure").Value & "")
					Case 9 : f28Lh = Val(Rs.Fields("figure").Value & "")
					Case 10 : f28Li = Val(Rs.Fields("figure").Value & "")
					Case 11 : f28Lj = Val(Rs.Fields("figure").Value & "")
					Case 12 : f28Lk = Val(Rs.Fields("figure").Value & "")
					Case 13 : f28Ll = Val(Rs.Fields("figure").Value & "")
					Case 14 : f28Lc = Val(Rs.Fields("figure").Value & "")
					Case 15 : f28Ld = Val(Rs.Fields("figure").Value & "")
					Case 16 : f28Le = Val(Rs.Fields("figure").Value & "")
				End Select
				Rs.MoveNext()
			End While
		End If
		Rs.Close() : Rs = Nothing
		str = "<ScheduleAL>" : sw2.WriteLine(str)
		str = "<ImmovableAssetLand>" & f28l & "</ImmovableAssetLand>" : sw2.WriteLine(str)
		str = "<ImmovableAssetBuilding>" & f28Lb & "</ImmovableAssetBuilding>" : sw2.WriteLine(str)
		str = "<MovableAsset>" : sw2.WriteLine(str)
		str = "<DepositsInBank>" & f28Lf & "</DepositsInBank>" : sw2.WriteLine(str)
		str = "<SharesAndSecurities>" & f28Lg & "</SharesAndSecurities>" : sw2.WriteLine(str)
		str = "<InsurancePolicies>" & f28Lh & "</InsurancePolicies>" : sw2.WriteLine(str)
		str = "<LoansAndAdvancesGiven>" & f28Li & "</LoansAndAdvancesGiven>" : sw2.WriteLine(str)
		str = "<CashInHand>" & f28Lj & "</CashInHand>" : sw2.WriteLine(str)
		str = "<JewelleryBullionEtc>" & f28Lk & "</JewelleryBullionEtc>" : sw2.WriteLine(str)
		str = "<ArchCollDrawPaintSulpArt>" & f28Ll & "</ArchCollDrawPaintSulpArt>" : sw2.WriteLine(str)
		' Slno 14 feeds the vehicles element, and slno 15 feeds the total. The total comes from
		' its own row and is not summed here.
		str = "<VehiclYachtsBoatsAircrafts>" & f28Lc & "</VehiclYachtsBoatsAircrafts>" : sw2.WriteLine(str)
		str = "<TotalImmovablMovablAssets>" & f28Ld & "</TotalImmovablMovablAssets>" : sw2.WriteLine(str)
		str = "</MovableAsset>" : sw2.WriteLine(str)
		str = "<LiabilityInRelatAssets>" & f28Le & "</LiabilityInRelatAssets>" : sw2.WriteLine(str)
		str = "</ScheduleAL>" : sw2.WriteLine(str)
		sw2.Close()
	End Sub

	''' <summary>
	''' Appends the return notes to the file as an XML comment, but only when the first NOTES row of
	''' ret_taxes has non-blank Notes. Otherwise ClientPath is left untouched and "_Dup" is never
	''' opened.
	''' </summary>
	Private Sub Remarks()
		Dim Rs As ADODB.Recordset
		Rs = New ADODB.Recordset
		Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		Rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='NOTES'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If Not Rs.RecordCount <= 0 Then
			Rs.MoveFirst()
			If Not Trim(Rs.Fields("Notes").Value & "") = "" Then
				fs = New FileStream(ClientPath, FileMode.Open)
				Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
				Dim sw2 As New StreamWriter(fs2)
				Dim sr As New StreamReader(fs)
				Dim stri As String
				' The whole current file is copied first, so the comment lands after its last
				' line.
				Do While sr.Peek <> -1
					stri = sr.ReadLine()
					sw2.WriteLine(stri)
				Loop
				sw2.WriteLine("<!-- NOTES ON RETURN")
				' An XML comment may not contain "--". One Replace pass leaves "---" as "- --",
				' and the second pass makes it "- - -".
				sw2.WriteLine("Notes: " & Replace(Replace(Trim(Rs.Fields("Notes").Value & ""), "--", "- -"), "--", "- -") & " -->")
				' Closing the reader and writer also closes their streams. Without that,
				' ClientPath would still be held open when CopyTo overwrites it.
				sr.Close()
				sw2.Close()
				Dim fii As New FileInfo(ClientPath & "_Dup")
				Dim fi As FileInfo
				fi = fii.CopyTo(ClientPath, True)
				fii.Delete()
			End If
		End If
		Rs.Close() : Rs = Nothing
	End Sub
	''' <summary>
	''' Pads an empty pin code. A line whose trimmed text is exactly the PinCode element holding 0
	''' becomes 000000.
	''' </summary>
	Private Sub edfunGeneral_PIN()
		fs = New FileStream(ClientPath, FileMode.Open)
		Dim fi As FileInfo, fii As FileInfo
		Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sr As New StreamReader(fs)
		Dim sw2 As New StreamWriter(fs2)
		Dim stri As String
		Do While sr.Peek <> -1
			stri = sr.ReadLine()
			If Trim(stri) = "<ZALVERIXForm:PinCode>0</ZALVERIXForm:PinCode>" Then
				' Replace swaps only the element text, so the line's leading indent is kept.
				sw2.WriteLine(Replace(stri, "<ZALVERIXForm:PinCode>0</ZALVERIXForm:PinCode>", "<ZALVERIXForm:PinCode>000000</ZALVERIXForm:PinCode>"))
			Else
				sw2.WriteLine(stri)
			End If
		Loop
		sr.Close()
		sw2.Close()
		fii = New FileInfo(ClientPath & "_Dup")
		fi = fii.CopyTo(ClientPath, True)
		fii.Delete()
	End Sub

	''' <summary>
	''' Scans ClientPath for the first line that holds "&lt;TaxPaid&gt;" and is followed by a line
	''' containing StartStr. It appends only that following line to "_Dup". Nothing is copied back
	''' to ClientPath.
	''' </summary>
	Private Sub edfunGeneral_BAL(ByVal StartStr As String)
		fs = New FileStream(ClientPath, FileMode.Open)
		Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sr As New StreamReader(fs)
		Dim sw2 As New StreamWriter(fs2)
		Dim stri As String
		Do While sr.Peek <> -1
			stri = sr.ReadLine()
			' InStr returns the match position, and any nonzero position counts as True. The
			' comparison ignores case.
			If InStr(stri, "<TaxPaid>", CompareMethod.Text) Then
				' This consumes the line after "<TaxPaid>". If that line fails the check, scanning
				' resumes after it, so the line itself is never tested for "<TaxPaid>".
				stri = sr.ReadLine()
				If InStr(stri, StartStr, CompareMethod.Text) Then
					sw2.WriteLine(stri)
					Exit Do
				End If
			End If
		Loop
		sr.Close()
		sw2.Close()
	End Sub
	Private Sub edfunGeneral_ZALVERIX1()
		fs = New FileStream(ClientPath, FileMode.Open)
		Dim fi As FileInfo, fii As FileInfo
		Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sr As New StreamReader(fs)
		Dim sw2 As New StreamWriter(fs2)
		Dim stri As String
		Do While sr.Peek <> -1
			stri = sr.ReadLine()
			' These exact-line checks must run before the general Replace because they match the
			' "<ZALVERIXForm:/" forms made by the 2013/2014 routines. The match includes the two-space
			' indent. The root close becomes </ITRETURN:ZALVERIX> to pair with the root those routines
			' open.
			If stri = "<ZALVERIXForm:/ZALVERIX>" Then stri = "</ITRETURN:ZALVERIX>"
			If stri = "  <ZALVERIXForm:ZALVERIX7>" Then stri = "  <ZALVERIX7FORM:ZALVERIX7>"
			If stri = "  <ZALVERIXForm:/ZALVERIX7>" Then stri = "  </ZALVERIX7FORM:ZALVERIX7>"
			' Every remaining "<ZALVERIXForm:/X>" becomes "</ZALVERIXForm:X>". Lines already
			' rewritten above no longer hold that pattern and pass through unchanged.
			sw2.WriteLine(Replace(stri, "<ZALVERIXForm:/", "</ZALVERIXForm:"))
		Loop
		sr.Close()
		sw2.Close()
		fii = New FileInfo(ClientPath & "_Dup")
		fi = fii.CopyTo(ClientPath, True)
		fii.Delete()
	End Sub


	''' <summary>
	''' Rebuilds the file with a fixed XML declaration and the ITRETURN root, and prefixes every
	''' element with ZALVERIXForm. The DeductUndChapVIA block is written twice, first as
	''' UsrDeductUndChapVIA and then under its own name.
	''' </summary>
	Private Sub edfunGeneral_ZALVERIX_2013()
		Dim Jxml As Boolean
		fs = New FileStream(ClientPath, FileMode.Open)
		Dim fi As FileInfo, fii As FileInfo
		Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sr As New StreamReader(fs)
		Dim sw2 As New StreamWriter(fs2)
		Dim stri As String
		' The source's first line is read and discarded, and a fixed declaration is written in its
		' place.
		stri = sr.ReadLine()
		stri = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>"
		sw2.WriteLine(stri)

		stri = "<ITRETURN:ZALVERIX xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX7FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX7"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"">"
		sw2.WriteLine(stri)

		Dim i, j As Integer
		' The source's second line is also dropped, because the root element has just been
		' written.
		stri = sr.ReadLine()
		Do While sr.Peek <> -1
ReadNext:
			stri = sr.ReadLine()
			' Every "<" gets the prefix, closing tags included, so "</X>" becomes "<ZALVERIXForm:/X>".
			' edfunGeneral_ZALVERIX1 later turns these back into "</ZALVERIXForm:X>".
			stri = Replace(stri, "<", "<ZALVERIXForm:")
			' Renaming every DeductUndChapVIA keeps the first copy of the block under the Usr
			' name. For example, "  <DeductUndChapVIA>" becomes "
			' <ZALVERIXForm:UsrDeductUndChapVIA>".
			stri = Replace(stri, "DeductUndChapVIA", "UsrDeductUndChapVIA")
			' From the opening tag through its closing tag, each line is written and also stored
			' in ComboBox1. Lines after that are read and prefixed the same way as the outer loop.
			If Trim(stri) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
				Do While sr.Peek <> -1
					If Trim(stri) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
						sw2.WriteLine(stri)
						ComboBox1.Items.Add(stri)
						For i = 0 To ComboBox1.Items.Count - 1
							' The stored lines are written again with the Usr prefix removed,
							' giving the second copy. ComboBox1 is not cleared here, so the replay
							' holds only this block when the list starts empty.
							sw2.WriteLine(Replace(ComboBox1.Items(i), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
						Next i
						' Control goes back to reading the line after the closing tag, skipping
						' the outer write of the current line, which was already written.
						GoTo ReadNext
					Else
						sw2.WriteLine(stri)
						ComboBox1.Items.Add(stri)
					End If
					stri = sr.ReadLine()
					stri = Replace(stri, "<", "<ZALVERIXForm:")
					stri = Replace(stri, "DeductUndChapVIA", "UsrDeductUndChapVIA")
				Loop
			End If
			sw2.WriteLine(stri)
		Loop
		sr.Close()
		sw2.Close()
		fii = New FileInfo(ClientPath & "_Dup")
		fi = fii.CopyTo(ClientPath, True)
		fii.Delete()
	End Sub

	Private Sub edfunGeneral_ZALVERIX_2014()
		Dim Jxml As Boolean
		fs = New FileStream(ClientPath, FileMode.Open)
		Dim fi As FileInfo, fii As FileInfo
		Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sr As New StreamReader(fs)
		Dim sw2 As New StreamWriter(fs2)
		Dim stri As String
		stri = sr.ReadLine()
		stri = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>"
		' This declaration replaces the one assigned just before it. It is the only one written,
		' with standalone="no".
		stri = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?>"
		sw2.WriteLine(stri)

		' Unlike the 2013 root, this one also declares the xsi namespace.
		stri = "<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX7FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX7"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
		sw2.WriteLine(stri)

		Dim i, j As Integer
		stri = sr.ReadLine()
		Do While sr.Peek <> -1
ReadNext:
			stri = sr.ReadLine()
			' The prefixing and the UsrDeductUndChapVIA buffering work the same way as in
			' edfunGeneral_ZALVERIX_2013.
			stri = Replace(stri, "<", "<ZALVERIXForm:")
			stri = Replace(stri, "DeductUndChapVIA", "UsrDeductUndChapVIA")
			If Trim(stri) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
				Do While sr.Peek <> -1
					If Trim(stri) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
						sw2.WriteLine(stri)
						ComboBox1.Items.Add(stri)
						For i = 0 To ComboBox1.Items.Count - 1
							sw2.WriteLine(Replace(ComboBox1.Items(i), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
						Next i
						GoTo ReadNext
					Else
						sw2.WriteLine(stri)
						ComboBox1.Items.Add(stri)
					End If
					stri = sr.ReadLine()
					stri = Replace(stri, "<", "<ZALVERIXForm:")
					stri = Replace(stri, "DeductUndChapVIA", "UsrDeductUndChapVIA")
				Loop
			End If
			sw2.WriteLine(stri)
		Loop
		sr.Close()
		sw2.Close()
		fii = New FileInfo(ClientPath & "_Dup")
		fi = fii.CopyTo(ClientPath, True)
		fii.Delete()
	End Sub

End Class
