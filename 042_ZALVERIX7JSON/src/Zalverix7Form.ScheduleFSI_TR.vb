' Appends XML fragments for several return schedules to a companion file named ClientPath plus
' "_Dup". The fragments are built either from ADO recordsets filtered by Glcode or by copying and
' filtering lines from the source XML at ClientPath. Every method reopens ClientPath through the
' shared _sourceStream field and opens the "_Dup" file in append mode, so fragments appear in the
' order callers invoke the methods. Recordset methods emit fixed tag sequences with numbers passed
' through Val, while the TDS method streams the source and reorders held-back lines inside each
' matched block.
Imports System.IO

Partial Public Class Zalverix7Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one IncSpecifiedBusiness block from the efile row of type SP35 for Glcode, or an
    ''' all-zero block with the same tags when no row exists, so the element sequence is the same
    ''' either way.
    ''' </summary>
    Private Sub edfunGeneral_New1()
        Dim rs_Temp As New ADODB.Recordset
        rs_Temp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and its single quotes doubled so it stays inside the SQL literal; the
        ' client-side cursor makes RecordCount a real count for the test below.
        rs_Temp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' FileMode.Open throws if ClientPath does not exist, while FileMode.Append creates the
        ' "_Dup" file if needed and writes after anything earlier calls left there.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ofile As New StreamWriter(fs1)
        Dim file1 As New StreamReader(_sourceStream)
        ofile.WriteLine(" <IncSpecifiedBusiness>")
        ' Only the current (first) row is read even if the query returns several.
        If rs_Temp.RecordCount > 0 Then
            ' Appending "" turns a null field into an empty string, which Val turns into 0; Val
            ' also keeps only the leading number, so "12abc" becomes 12.
            ofile.WriteLine("        <NetPLFrmSpecifiedBus>" & Val(rs_Temp.Fields("Txt1").Value & "") & "</NetPLFrmSpecifiedBus>")
            ofile.WriteLine("        <AddSec28to44DA>" & Val(rs_Temp.Fields("Txt2").Value & "") & "</AddSec28to44DA>")
            ofile.WriteLine("        <DedSec28to44DAOTDedSec35AD>" & Val(rs_Temp.Fields("Txt3").Value & "") & "</DedSec28to44DAOTDedSec35AD>")
            ofile.WriteLine("        <ProfitLossSpecifiedBusiness>" & Val(rs_Temp.Fields("num1").Value & "") & "</ProfitLossSpecifiedBusiness>")
            ofile.WriteLine("        <DedSec35AD>" & Val(rs_Temp.Fields("num2").Value & "") & "</DedSec35AD>")

            ' Mid takes the first four characters of GlYear; for the one year tested, two extra
            ' tags are emitted, repeating num2 and a fixed 0.
            If Val(Mid(GlYear, 1, 4)) = 2017 Then
                ofile.WriteLine("        <DedSec35AD1>" & Val(rs_Temp.Fields("num2").Value & "") & "</DedSec35AD1>")
                ofile.WriteLine("        <DedSec35AD1A>0</DedSec35AD1A>")
            End If

            ofile.WriteLine("        <ProfitLossSpecifiedBusFinal>" & Val(rs_Temp.Fields("num3").Value & "") & "</ProfitLossSpecifiedBusFinal>")
        Else
            ofile.WriteLine("        <NetPLFrmSpecifiedBus>0</NetPLFrmSpecifiedBus>")
            ofile.WriteLine("        <AddSec28to44DA>0</AddSec28to44DA>")
            ofile.WriteLine("        <DedSec28to44DAOTDedSec35AD>0</DedSec28to44DAOTDedSec35AD>")
            ofile.WriteLine("        <ProfitLossSpecifiedBusiness>0</ProfitLossSpecifiedBusiness>")
            ofile.WriteLine("        <DedSec35AD>0</DedSec35AD>")

            If Val(Mid(GlYear, 1, 4)) = 2017 Then
                ofile.WriteLine("        <DedSec35AD1>0</DedSec35AD1>")
                ofile.WriteLine("        <DedSec35AD1A>0</DedSec35AD1A>")
            End If

            ofile.WriteLine("        <ProfitLossSpecifiedBusFinal>0</ProfitLossSpecifiedBusFinal>")
        End If
        ofile.WriteLine(" </IncSpecifiedBusiness>")
        ' Closing the writer flushes its buffer, so lines written above reach the "_Dup" file only
        ' once this runs.
        file1.Close()
        ofile.Close()
        rs_Temp.Close()
        rs_Temp = Nothing
    End Sub

    'dtaa
    Public Sub ScheduleFSI()
        ' Emits one ScheduleFSI entry per foreign-income row, then three totals built from these
        ' accumulators; nothing at all is written when no row matches.
        Dim amt_recd As Double = 0
        Dim amt_dtaa As Double = 0
        Dim amt_no_dtaa As Double = 0
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ofile As New StreamWriter(fs1)
        Dim file1 As New StreamReader(_sourceStream)
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Selects REB90 rows with a non-empty name_bank, the same filter ScheduleTR uses.
        rs.Open("Select * from Ret_Taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ofile.WriteLine(" <ZALVERIXScheduleFSI>")
            Do While Not rs.EOF
                ofile.WriteLine("   <ScheduleFSI>")
                ' Text fields are written as stored, without Val, so a null field yields an empty
                ' element.
                ofile.WriteLine("     <CountryName>" & rs.Fields("name_bank").Value & "" & "</CountryName>")
                ofile.WriteLine("     <CountryCode>" & rs.Fields("add_bank1").Value & "" & "</CountryCode>")
                ofile.WriteLine("     <TaxIdentificationNo>" & rs.Fields("add_bank2").Value & "" & "</TaxIdentificationNo>")
                ofile.WriteLine("     <IncFromHPPartBTIA>" & Val(rs.Fields("nat_payment").Value & "") & "</IncFromHPPartBTIA>")
                ofile.WriteLine("     <IncBusinessPartBTIB>" & Val(rs.Fields("fig_tot1").Value & "") & "</IncBusinessPartBTIB>")
                ofile.WriteLine("     <IncCapGainPartBTIC>" & Val(rs.Fields("fig_tot2").Value & "") & "</IncCapGainPartBTIC>")
                ofile.WriteLine("     <IncOthSrcPartBTID>" & Val(rs.Fields("circle").Value & "") & "</IncOthSrcPartBTID>")
                ofile.WriteLine("     <TotalCountryWise>" & Val(rs.Fields("amt_recd").Value & "") & "</TotalCountryWise>")
                ofile.WriteLine("   </ScheduleFSI>")

                ' Each row's amt_recd goes into the grand total and into exactly one of the two
                ' split totals: rows of 100 with PIN 1 and 50 with PIN 0 give 150, 100 and 50; a
                ' PIN that does not parse to 1, including an empty one, counts as without DTAA.
                amt_recd = amt_recd + Val(rs.Fields("amt_recd").Value & "")
                If Val(rs.Fields("PIN").Value & "") = 1 Then
                    amt_dtaa = amt_dtaa + Val(rs.Fields("amt_recd").Value & "")
                Else
                    amt_no_dtaa = amt_no_dtaa + Val(rs.Fields("amt_recd").Value & "")
                End If
                rs.MoveNext()
            Loop
            ofile.WriteLine("   <TotalIncomeOutIndia>" & amt_recd & "</TotalIncomeOutIndia>")
            ofile.WriteLine("   <TotalIncomeOutIndiaDTAA>" & amt_dtaa & "</TotalIncomeOutIndiaDTAA>")
            ofile.WriteLine("   <TotalIncomeOutIndiaWoDTAA>" & amt_no_dtaa & "</TotalIncomeOutIndiaWoDTAA>")
            ofile.WriteLine(" </ZALVERIXScheduleFSI>")
        End If
        file1.Close()
        ofile.Close()
        rs.Close()
        rs = Nothing
    End Sub
    ''' <summary>
    ''' Emits one ScheduleTR entry per REB90 row and three totals, using the same row filter and PIN
    ''' split as ScheduleFSI but summing rate_intt instead of amt_recd.
    ''' </summary>
    Public Sub ScheduleTR()
        Dim amt_recd As Double = 0
        Dim amt_dtaa As Double = 0
        Dim amt_no_dtaa As Double = 0
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ofile As New StreamWriter(fs1)
        Dim file1 As New StreamReader(_sourceStream)
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("Select * from Ret_Taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ofile.WriteLine(" <ScheduleTR1>")
            Do While Not rs.EOF
                ofile.WriteLine("   <ScheduleTR>")
                ofile.WriteLine("     <CountryName>" & rs.Fields("name_bank").Value & "" & "</CountryName>")
                ofile.WriteLine("     <CountryCode>" & rs.Fields("add_bank1").Value & "" & "</CountryCode>")
                ofile.WriteLine("     <TaxIdentificationNo>" & rs.Fields("add_bank2").Value & "" & "</TaxIdentificationNo>")
                ofile.WriteLine("     <TotTaxIncScheduleFSI>" & Val(rs.Fields("rate_intt").Value & "") & "</TotTaxIncScheduleFSI>")
                ofile.WriteLine("     <ReleifClaimedUS9090A>" & Val(rs.Fields("last_amt").Value & "") & "</ReleifClaimedUS9090A>")
                ' Relief under section 91 is always written as 0.
                ofile.WriteLine("     <ReleifClaimedUS91>" & 0 & "</ReleifClaimedUS91>")
                ofile.WriteLine("   </ScheduleTR>")
                ' The totals add the same rate_intt value written as TotTaxIncScheduleFSI, so rows
                ' of 30 (PIN 1) and 20 (PIN 2) give 50, 30 and 20.
                amt_recd = amt_recd + Val(rs.Fields("rate_INTT").Value & "")
                If Val(rs.Fields("PIN").Value & "") = 1 Then
                    amt_dtaa = amt_dtaa + Val(rs.Fields("Rate_intt").Value & "")
                Else
                    amt_no_dtaa = amt_no_dtaa + Val(rs.Fields("rate_intt").Value & "")
                End If
                rs.MoveNext()
            Loop
            ofile.WriteLine("   <TotalIncomeOutIndia>" & amt_recd & "</TotalIncomeOutIndia>")
            ofile.WriteLine("   <TotalIncomeOutIndiaDTAA>" & amt_dtaa & "</TotalIncomeOutIndiaDTAA>")
            ofile.WriteLine("   <TotalIncomeOutIndiaWoDTAA>" & amt_no_dtaa & "</TotalIncomeOutIndiaWoDTAA>")
            ofile.WriteLine(" </ScheduleTR1>")
        End If
        file1.Close()
        ofile.Close()
        rs.Close()
        rs = Nothing
    End Sub
    ''' <summary>
    ''' Copies TDS blocks from the source XML into the "_Dup" file, reordering some lines and
    ''' dropping zero or prior-year lines; TempSEC 1 handles TDS2 and 2 handles TDS3, and any other
    ''' value keeps the default wrapper tag and has no stop tag, so reading runs to the end of the
    ''' file.
    ''' </summary>
    Private Sub edfunGeneral_TDS2_2018(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ofile As New StreamWriter(fs1)
        Dim file1 As New StreamReader(_sourceStream)
        Dim Temp As String
        Dim str2 As String = ""
        Dim str3 As String = ""
        Dim str4 As String = ""
        Dim str5 As String = ""
        Dim str6 As String = ""
        Dim StrUnqTDS As String = ""
        Dim str7 As String = ""
        Dim StrEmplDeductGov As String = "<EmployerOrDeductorOrCollectDetl>"
        Dim StrEmplDeductGovEnd As String = "</EmployerOrDeductorOrCollectDetl"
        ' The end strings lack the final ">", so InStr finds them as a prefix of the closing
        ' wrapper tag.
        If TempSEC = 1 Then
            StrEmplDeductGov = "<EmployerOrDeductorOrCollectDetl>"
            StrEmplDeductGovEnd = "</EmployerOrDeductorOrCollectDetl"
        ElseIf TempSEC = 2 Then
            StrEmplDeductGov = "<EmployerOrDeductorOrCollectDetlTds3>"
            StrEmplDeductGovEnd = "</EmployerOrDeductorOrCollectDetlTds3"
        End If

        Do While file1.Peek() > -1
            Temp = file1.ReadLine
            If TempSEC = 1 And Trim(Temp) = Trim("</ScheduleTDS2>") Then
                Exit Do
            ElseIf TempSEC = 2 And Trim(Temp) = Trim("</ScheduleTDS3>") Then
                Exit Do
            End If
            ' A block starts on a line containing StartStr but not EndStr; InStr compared with
            ' False tests for a zero result.
            If InStr(Temp, StartStr, CompareMethod.Text) And InStr(Temp, Trim(EndStr), CompareMethod.Text) = False Then

                ofile.WriteLine(Temp)
                ' The block layout is read by position: the five lines after the start line are
                ' held in str2, str3, str4, str5 and str7 in that order.
                Temp = file1.ReadLine()
                str2 = Temp
                ' A TDSCreditName of S is copied at once, ahead of everything held back.
                If Trim(Temp) = "<TDSCreditName>S</TDSCreditName>" Then
                    ofile.WriteLine(Temp)
                    str2 = ""
                End If
                Temp = file1.ReadLine()
                str3 = Temp
                Temp = file1.ReadLine()
                str4 = Temp
                Temp = file1.ReadLine()
                str5 = Temp
                Temp = file1.ReadLine()
                str7 = Temp

                ' If the fifth line is the wrapper open tag, it and the following line are written
                ' now; otherwise a sixth line starting with the wrapper prefix, which matches both
                ' the TDS2 and TDS3 tags, is written alone and str5 stays held.
                If Trim(str5) = StrEmplDeductGov Then
                    ofile.WriteLine(str5)
                    ofile.WriteLine(str7)
                    str5 = ""
                    str7 = ""
                Else
                    If Mid(Trim(str7), 1, Len("<EmployerOrDeductorOrCollectDetl")) = "<EmployerOrDeductorOrCollectDetl" Then
                        ofile.WriteLine(str7)
                        str7 = ""
                    End If
                End If

                ' Copies lines up to and including the wrapper close; when str7 itself holds the
                ' close, this loop does not run.
                Do While InStr(Temp, StrEmplDeductGovEnd, CompareMethod.Text) = 0
                    Temp = file1.ReadLine()

                    If Trim(Temp) = "<TDSCertificateNumber />" Then
                        Temp = ""
                    End If
                    ' Drops a TDSFinYr equal to one less than the leading four digits of GlYear.
                    If Trim(Temp) = "<TDSFinYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</TDSFinYr>" Then
                        Temp = ""
                    End If

                    ' Lines removed above were blanked rather than skipped, so this test is what
                    ' leaves them out.
                    If Temp <> "" Then ofile.WriteLine(Temp)
                Loop

                ' A DeductedYr of 0 is normalised to four zeros in the held lines.
                If Trim(str2) = "<DeductedYr>0</DeductedYr>" Then
                    str2 = "<DeductedYr>0000</DeductedYr>"
                End If
                If Trim(str3) = "<DeductedYr>0</DeductedYr>" Then
                    str3 = "<DeductedYr>0000</DeductedYr>"
                End If
                If Trim(str3) = "<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>" Then
                    str3 = ""
                End If
                ' str3 is written after the deductor details unless it is an empty UniqueTDSCerNo
                ' tag or was dropped as a zero brought-forward amount.
                If Trim(str3) <> Trim("        <UniqueTDSCerNo />") And str3 <> "" Then
                    ofile.WriteLine(str3)
                End If
                ' The line after the wrapper close is consumed here; only a TaxDeductCreditDtls
                ' open tag leads to copying, through its close, with zero TaxDeductedOwnHands
                ' lines left out.
                Temp = file1.ReadLine()
                If Trim(Temp) = "<TaxDeductCreditDtls>" Then
                    ofile.WriteLine(Temp)
                    Do While InStr(Temp, "</TaxDeductCreditDtls", CompareMethod.Text) = 0
                        Temp = file1.ReadLine()
                        If Trim(Temp) = "<TaxDeductedOwnHands>0</TaxDeductedOwnHands>" Then
                            Temp = ""
                        Else
                            ofile.WriteLine(Temp)
                        End If
                    Loop
                End If
                ' For TDS3 only, a prior-year DeductedYr in str4 and a zero brought-forward amount
                ' in str5 are dropped.
                If TempSEC = 2 Then
                    If Trim(str4) = "<DeductedYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</DeductedYr>" Then str4 = ""
                    If Trim(str5) = "<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>" Then str5 = ""
                End If
                ' The remaining held lines follow the credit details in fixed order, with empty
                ' ones skipped.
                If str4 <> "" Then ofile.WriteLine(str4)
                If str5 <> "" Then ofile.WriteLine(str5)
                If str6 <> "" Then ofile.WriteLine(str6)
                If StrUnqTDS <> "" Then ofile.WriteLine(StrUnqTDS)
                If str7 <> "" Then ofile.WriteLine(str7)
                ' The next line is copied only if it contains EndStr, after which scanning resumes
                ' for the next block.
                Temp = file1.ReadLine()
                If InStr(Temp, EndStr, CompareMethod.Text) Then ofile.WriteLine(Temp)
            End If
        Loop
        file1.Close()
        ofile.Close()
    End Sub

End Class
