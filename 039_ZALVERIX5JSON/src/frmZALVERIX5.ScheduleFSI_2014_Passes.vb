' Builds an XML return file at ClientPath by way of a side file named ClientPath & "_Dup".
' ScheduleFSI_2014_Details and edfunGeneral_BAL append new content to that side file.
' edfunGeneral_ZALVERIX1 and edfunGeneral_PIN stream the main file line by line, rewrite or drop
' lines, append the result to the side file, then copy the side file over ClientPath and delete
' it. Every writer opens "_Dup" in Append mode, so anything appended before a copy-back call lands
' ahead of the rewritten lines. All of them share the form-level ClientPath, GlYear and
' _sourceStream, and the schedule also reads Glcode and the open ADODB connection con.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports Microsoft.Win32
Partial Public Class frmZALVERIX5
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Writes one foreign-income block per ret_taxes row of type REB90 for the current code. Each
    ''' row gives four income heads and a country total, and all of them share the row's tax-paid
    ''' (rate_intt) and relief (last_amt) figures. The das argument is not read.
    ''' </summary>
    Public Sub ScheduleFSI_2014_Details(ByRef das As DataSet)
        ' Append mode creates the side file if it is missing and keeps whatever earlier calls
        ' wrote there.
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs)
        Dim NewTag As String = ""
        Dim i As Double = 1
        Dim rs_FSI As New ADODB.Recordset
        Dim NewNo As Double = 0
        Dim NewNo1 As Double = 0
        ' A client-side cursor with a static cursor type gives a real RecordCount, which the empty
        ' test below relies on.
        rs_FSI.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The year is the leading four digits of GlYear, so "2019-20" gives 2019 here and in every
        ' later year test.
        If VB.Val(Mid(GlYear, 1, 4)) >= 2013 Then
            ' Doubling single quotes keeps the code inside the SQL string literal. From 2013 the
            ' filter also drops rows whose rate_intt is the text '0'.
            rs_FSI.Open("select * from ret_taxes where rate_intt <> '0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            rs_FSI.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End If

        ' With no rows, no wrapper tags are written at all, but the side file has still been
        ' opened and created.
        If rs_FSI.RecordCount > 0 Then
            rs_FSI.MoveFirst()
            ' Tag names switch at 2019: before it ZalverixScheduleFsiAy2014 wraps ScheduleFsiAy2014
            ' rows, from it ScheduleFSI wraps ScheduleFSIDtls. The closing tags further down
            ' repeat this same test, so all four must change together.
            If VB.Val(Mid(GlYear, 1, 4)) < 2019 Then
                sw.WriteLine("<ZalverixScheduleFsiAy2014>")
            Else
                sw.WriteLine("<ScheduleFSI>")
            End If
            Do While Not rs_FSI.EOF
                If VB.Val(Mid(GlYear, 1, 4)) < 2019 Then
                    sw.WriteLine("<ScheduleFsiAy2014>")
                Else
                    sw.WriteLine("<ScheduleFSIDtls>")
                End If

                ' Appending "" turns a database Null into an empty string before escaping.
                ' SecurityElement.Escape replaces XML-special characters such as & and < with
                ' entities.
                sw.WriteLine("<CountryName>" & System.Security.SecurityElement.Escape(rs_FSI.Fields("name_bank").Value & "") & "</CountryName>")
                sw.WriteLine("<CountryCode>" & System.Security.SecurityElement.Escape(rs_FSI.Fields("add_bank1").Value & "") & "</CountryCode>")
                sw.WriteLine("<TaxIdentificationNo>" & System.Security.SecurityElement.Escape(rs_FSI.Fields("add_bank2").Value & "") & "</TaxIdentificationNo>")

                sw.WriteLine("<IncFromHP>")
                ' Each head is written in full only when its income is positive. Val reads only
                ' the leading number, so a blank or Null field counts as 0 and the head gets four
                ' zero elements.
                If VB.Val(rs_FSI.Fields("nat_payment").Value & "") > 0 Then
                    sw.WriteLine("<IncFrmOutsideInd>" & VB.Val(rs_FSI.Fields("nat_payment").Value & "") & "</IncFrmOutsideInd>")
                    sw.WriteLine("<TaxPaidOutsideInd>" & VB.Val(rs_FSI.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    ' Tax payable is the smaller of tax paid and relief. For example, rate_intt
                    ' 5000 and last_amt 7000 give 5000; when the two are equal, either branch
                    ' writes the same value.
                    If VB.Val(rs_FSI.Fields("last_amt").Value & "") > VB.Val(rs_FSI.Fields("rate_intt").Value & "") Then
                        sw.WriteLine("<TaxPayableinInd>" & VB.Val(rs_FSI.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        sw.WriteLine("<TaxPayableinInd>" & VB.Val(rs_FSI.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    ' Relief is always the full last_amt, even when it exceeds the payable figure
                    ' written just above.
                    sw.WriteLine("<TaxReliefinInd>" & VB.Val(rs_FSI.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    ' A blank state field falls back to the literal "a" as the DTAA relief value.
                    If rs_FSI.Fields("state").Value & "" <> "" Then
                        sw.WriteLine("<DTAAReliefUs90or90A>" & rs_FSI.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        sw.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    ' The zero branch writes no DTAA relief element.
                    sw.WriteLine("<IncFrmOutsideInd>" & 0 & "</IncFrmOutsideInd>")
                    sw.WriteLine("<TaxPaidOutsideInd>" & 0 & "</TaxPaidOutsideInd>")
                    sw.WriteLine("<TaxPayableinInd>" & 0 & "</TaxPayableinInd>")
                    sw.WriteLine("<TaxReliefinInd>" & 0 & "</TaxReliefinInd>")
                End If
                sw.WriteLine("</IncFromHP>")

                sw.WriteLine("<IncFromBusiness>")
                ' This head follows the same pattern as house property, with the income taken from
                ' fig_tot1.
                If VB.Val(rs_FSI.Fields("fig_tot1").Value & "") > 0 Then
                    sw.WriteLine("<IncFrmOutsideInd>" & VB.Val(rs_FSI.Fields("fig_tot1").Value & "") & "</IncFrmOutsideInd>")
                    sw.WriteLine("<TaxPaidOutsideInd>" & VB.Val(rs_FSI.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    If VB.Val(rs_FSI.Fields("last_amt").Value & "") > VB.Val(rs_FSI.Fields("rate_intt").Value & "") Then
                        sw.WriteLine("<TaxPayableinInd>" & VB.Val(rs_FSI.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        sw.WriteLine("<TaxPayableinInd>" & VB.Val(rs_FSI.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    sw.WriteLine("<TaxReliefinInd>" & VB.Val(rs_FSI.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If rs_FSI.Fields("state").Value & "" <> "" Then
                        sw.WriteLine("<DTAAReliefUs90or90A>" & rs_FSI.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        sw.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    sw.WriteLine("<IncFrmOutsideInd>" & 0 & "</IncFrmOutsideInd>")
                    sw.WriteLine("<TaxPaidOutsideInd>" & 0 & "</TaxPaidOutsideInd>")
                    sw.WriteLine("<TaxPayableinInd>" & 0 & "</TaxPayableinInd>")
                    sw.WriteLine("<TaxReliefinInd>" & 0 & "</TaxReliefinInd>")
                End If
                sw.WriteLine("</IncFromBusiness>")

                sw.WriteLine("<IncCapGain>")
                ' Capital gains use the same pattern, with fig_tot2 as the income.
                If VB.Val(rs_FSI.Fields("fig_tot2").Value & "") > 0 Then
                    sw.WriteLine("<IncFrmOutsideInd>" & VB.Val(rs_FSI.Fields("fig_tot2").Value & "") & "</IncFrmOutsideInd>")
                    sw.WriteLine("<TaxPaidOutsideInd>" & VB.Val(rs_FSI.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    If VB.Val(rs_FSI.Fields("last_amt").Value & "") > VB.Val(rs_FSI.Fields("rate_intt").Value & "") Then
                        sw.WriteLine("<TaxPayableinInd>" & VB.Val(rs_FSI.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        sw.WriteLine("<TaxPayableinInd>" & VB.Val(rs_FSI.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    sw.WriteLine("<TaxReliefinInd>" & VB.Val(rs_FSI.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If rs_FSI.Fields("state").Value & "" <> "" Then
                        sw.WriteLine("<DTAAReliefUs90or90A>" & rs_FSI.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        sw.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    sw.WriteLine("<IncFrmOutsideInd>" & 0 & "</IncFrmOutsideInd>")
                    sw.WriteLine("<TaxPaidOutsideInd>" & 0 & "</TaxPaidOutsideInd>")
                    sw.WriteLine("<TaxPayableinInd>" & 0 & "</TaxPayableinInd>")
                    sw.WriteLine("<TaxReliefinInd>" & 0 & "</TaxReliefinInd>")
                End If
                sw.WriteLine("</IncCapGain>")

                sw.WriteLine("<IncOthSrc>")
                ' Other-source income uses the same pattern, with the circle field as the income.
                If VB.Val(rs_FSI.Fields("circle").Value & "") > 0 Then
                    sw.WriteLine("<IncFrmOutsideInd>" & VB.Val(rs_FSI.Fields("circle").Value & "") & "</IncFrmOutsideInd>")
                    sw.WriteLine("<TaxPaidOutsideInd>" & VB.Val(rs_FSI.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    If VB.Val(rs_FSI.Fields("last_amt").Value & "") > VB.Val(rs_FSI.Fields("rate_intt").Value & "") Then
                        sw.WriteLine("<TaxPayableinInd>" & VB.Val(rs_FSI.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        sw.WriteLine("<TaxPayableinInd>" & VB.Val(rs_FSI.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    sw.WriteLine("<TaxReliefinInd>" & VB.Val(rs_FSI.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If rs_FSI.Fields("state").Value & "" <> "" Then
                        sw.WriteLine("<DTAAReliefUs90or90A>" & rs_FSI.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        sw.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    sw.WriteLine("<IncFrmOutsideInd>" & 0 & "</IncFrmOutsideInd>")
                    sw.WriteLine("<TaxPaidOutsideInd>" & 0 & "</TaxPaidOutsideInd>")
                    sw.WriteLine("<TaxPayableinInd>" & 0 & "</TaxPayableinInd>")
                    sw.WriteLine("<TaxReliefinInd>" & 0 & "</TaxReliefinInd>")
                End If
                sw.WriteLine("</IncOthSrc>")

                ' The country total is written whatever amt_recd holds, zero included, and it has
                ' no DTAA relief element.
                sw.WriteLine("<TotalCountryWise>")
                sw.WriteLine("<IncFrmOutsideInd>" & VB.Val(rs_FSI.Fields("amt_recd").Value & "") & "</IncFrmOutsideInd>")
                sw.WriteLine("<TaxPaidOutsideInd>" & VB.Val(rs_FSI.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                If VB.Val(rs_FSI.Fields("last_amt").Value & "") > VB.Val(rs_FSI.Fields("rate_intt").Value & "") Then
                    sw.WriteLine("<TaxPayableinInd>" & VB.Val(rs_FSI.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                Else
                    sw.WriteLine("<TaxPayableinInd>" & VB.Val(rs_FSI.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                End If
                sw.WriteLine("<TaxReliefinInd>" & VB.Val(rs_FSI.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                sw.WriteLine("</TotalCountryWise>")

                If VB.Val(Mid(GlYear, 1, 4)) < 2019 Then
                    sw.WriteLine("</ScheduleFsiAy2014>")
                Else
                    sw.WriteLine("</ScheduleFSIDtls>")
                End If

                ' Without this call the EOF test would never become true and the loop would not
                ' end.
                rs_FSI.MoveNext()
            Loop
            If VB.Val(Mid(GlYear, 1, 4)) < 2019 Then
                sw.WriteLine("</ZalverixScheduleFsiAy2014>")
            Else
                sw.WriteLine("</ScheduleFSI>")
            End If
        End If
        ' The recordset is closed on both paths. Closing the writer flushes it and closes the
        ' underlying FileStream.
        rs_FSI.Close()
        rs_FSI = Nothing
        sw.Close()
    End Sub
    ''' <summary>
    ''' Scans the main file for a line containing "&lt;TaxPaid&gt;" (case-insensitive) and appends
    ''' the line after it to the side file, but only if that next line contains StartStr.
    ''' </summary>
    Private Sub edfunGeneral_BAL(ByVal StartStr As String)
		Dim st As String
		' _sourceStream is a form-level field. Closing the StreamReader later also closes this
		' stream.
		_sourceStream = New FileStream(ClientPath, FileMode.Open)
		Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sw As New StreamWriter(fs1)
		Dim sr As New StreamReader(_sourceStream)
		
		
		While sr.Peek > -1
			st = sr.ReadLine()
			If (InStr(st, "<TaxPaid>", CompareMethod.Text) <> 0) Then
				' The line read here is consumed, so if it does not match, the scan resumes after
				' it and it is never tested as a "<TaxPaid>" line.
				st = sr.ReadLine
				If (InStr(st, StartStr, CompareMethod.Text) <> 0) Then
					sw.WriteLine(st)
					' Only the first matching pair is copied. Later "<TaxPaid>" blocks are
					' ignored.
					Exit While
				End If
			End If
		End While
		sr.Close()
		sw.Close()
	End Sub
	''' <summary>
	''' Copies the main file into the side file while repairing the ZALVERIXForm tags and dropping
	''' some lines, then replaces the main file with the result. Blank lines are kept as they are.
	''' </summary>
	Private Sub edfunGeneral_ZALVERIX1()
		Dim st As String
		_sourceStream = New FileStream(ClientPath, FileMode.Open)
		Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sw As New StreamWriter(fs1)
		Dim sr As New StreamReader(_sourceStream)
		
		While sr.Peek > -1
			st = sr.ReadLine()
			' These three tests compare whole lines without trimming, so the last two match only
			' with exactly two leading spaces.
			If st = "<ZALVERIXForm:/ZALVERIX>" Then st = "</ITRETURN:ZALVERIX>"
			If st = "  <ZALVERIXForm:ZALVERIX5>" Then st = "  <ZALVERIX5FORM:ZALVERIX5>"
			If st = "  <ZALVERIXForm:/ZALVERIX5>" Then st = "  </ZALVERIX5FORM:ZALVERIX5>"
			' And binds tighter than Or, so a line is dropped when it holds WTProvision in 2017 or
			' later, or when it is exactly "<ZALVERIXForm:>". InStr gives a position, and a nonzero
			' position And True stays nonzero.
			If InStr(st, "WTProvision", CompareMethod.Text) And VB.Val(Mid(GlYear, 1, 4)) >= 2017 Or (Trim(st) = "<ZALVERIXForm:>") Then
			Else
				' This match is case-sensitive. It turns every "<ZALVERIXForm:/" into a proper
				' "</ZALVERIXForm:" closing tag.
				sw.WriteLine(Replace(st, "<ZALVERIXForm:/", "</ZALVERIXForm:", 1, -1, CompareMethod.Binary))
			End If
		End While
		sr.Close()
		sw.Close()
		' The copy-back must come after both writers are closed. Any content appended to "_Dup"
		' before this call ends up at the start of the new main file.
		Dim paths As String = ClientPath & "_Dup"
		Dim fileinfo1 As FileInfo = New FileInfo(paths)
		Dim fileinfo2 As FileInfo = fileinfo1.CopyTo(ClientPath, True)
		fileinfo1.Delete()
	End Sub
#If ZALVERIX5_REPEAT Then ' repeats a member of 038's frmZALVERIX5, which is built
	''' <summary>
	''' Copies the main file into the side file, fixing a zero PIN code, adding a non-resident
	''' payment flag, dropping some deduction lines and, for two years, reordering one line, then
	''' replaces the main file. Lines that end up empty are not written.
	''' </summary>
	Private Sub edfunGeneral_PIN()
		Dim st As String
		_sourceStream = New FileStream(ClientPath, FileMode.Open)
		Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sw As New StreamWriter(fs1)
		Dim sr As New StreamReader(_sourceStream)
		Dim tmpdupstring As String = ""
		While sr.Peek > -1
			st = sr.ReadLine()
			' The line is matched after trimming, but the replacement works on the untrimmed line,
			' so its indentation is kept.
			If Trim(st) = "<ZALVERIXForm:PinCode>0</ZALVERIXForm:PinCode>" Then
				sw.WriteLine(Replace(st, "<ZALVERIXForm:PinCode>0</ZALVERIXForm:PinCode>", "<ZALVERIXForm:PinCode>000000</ZALVERIXForm:PinCode>", 1, -1, CompareMethod.Binary))
			ElseIf VB.Val(Mid(GlYear, 1, 4)) >= 2014 And InStr(st, "<ZALVERIXForm:AmtPaidToNonRes>") <> 0 Then
				If Trim(st) = "<ZALVERIXForm:AmtPaidToNonRes>0</ZALVERIXForm:AmtPaidToNonRes>" Then
                    If VB.Val(Mid(GlYear, 1, 4)) < 2019 Then

                        sw.WriteLine("<ZALVERIXForm:AnyCompPaidToNonRes>" & "N" & "</ZALVERIXForm:AnyCompPaidToNonRes>")
                    End If
                Else
                    If VB.Val(Mid(GlYear, 1, 4)) < 2019 Then

                        sw.WriteLine("<ZALVERIXForm:AnyCompPaidToNonRes>" & "Y" & "</ZALVERIXForm:AnyCompPaidToNonRes>")
                    End If
                End If
				sw.WriteLine(st)
			Else
				' These lines are dropped by blanking them: Section80GGA only for years 2013 to
				' 2019, and Section80GGB from 2013 on.
				If VB.Val(Mid(GlYear, 1, 4)) >= 2013 Then
					If InStr(1, st, "Section80GGA", CompareMethod.Binary) <> 0 And VB.Val(Mid(GlYear, 1, 4)) < 2020 Then
						st = ""
					End If
					If InStr(1, st, "Section80GGB", CompareMethod.Binary) <> 0 Then
						st = ""
					End If
				End If
				' For 2016-17 and 2017-18, the first line containing Section80ID swaps places with
				' the line after it. Setting tmpdupstring stops any later swap.
				If (GlYear = "2017-18" Or GlYear = "2016-17") And tmpdupstring = "" Then
					If InStr(st, "Section80ID", CompareMethod.Binary) <> 0 Then
						tmpdupstring = st
						' The following line is written straight out, so it skips the Section80GGA
						' and Section80GGB filters above.
						st = sr.ReadLine
						sw.WriteLine(st)
						sw.WriteLine(tmpdupstring)
						st = ""
					End If
				End If
				' Skipping empty strings also drops blank lines that were already in the source
				' file.
				If st <> "" Then
					sw.WriteLine(st)
				End If
			End If
		End While
		sr.Close()
		sw.Close()
		' The lowercase "_dup" names the same side file written above on a case-insensitive
		' Windows file system.
		Dim paths As String = ClientPath & "_dup"
		Dim fileinfo1 As FileInfo = New FileInfo(paths)
		Dim fileinfo2 As FileInfo = fileinfo1.CopyTo(ClientPath, True)
		fileinfo1.Delete()
	End Sub
#End If
End Class
