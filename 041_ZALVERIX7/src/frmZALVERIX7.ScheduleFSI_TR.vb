' Builds parts of an XML return by appending schedule blocks to the file at ClientPath & "_Dup",
' taking figures from ADO recordsets or from lines of the file at ClientPath. Every method opens
' ClientPath into the shared fs field and wraps it in a reader, opens the _Dup file in append
' mode, and closes both at the end. Because of this, the blocks land in the output in the order
' the caller runs the methods. Numeric fields pass through Val, so Null or blank values come out
' as 0. Text fields are XML-escaped before they are written.
Imports ADODB
Imports System
Imports System.Math
Imports System.IO
Imports System.Security.Cryptography
Imports System.Array
Imports System.Net.Mail

Partial Public Class frmZALVERIX7
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one IncSpecifiedBusiness block from the efile row of type SP35 for the current
    ''' Glcode. When no such row exists, the block is still written with every element set to 0, so
    ''' the section is always present.
    ''' </summary>
    Private Sub edfunGeneral_New1()
        Dim dupfs As FileStream
        Dim rs1 As Recordset
        rs1 = New Recordset
        ' A client-side cursor lets RecordCount below report the real row count rather than -1.
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        ' The reader on ClientPath is never read in this method; closing it at the end releases
        ' the handle held in the shared fs field.
        fs = New FileStream(ClientPath, FileMode.Open)

        ' Append mode adds this block after whatever earlier calls have already written to the
        ' _Dup file.
        dupfs = New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim sw3 As StreamWriter
        Dim sr As StreamReader
        Dim s2 As String
        sw3 = New StreamWriter(dupfs)
        sr = New StreamReader(fs)
        sw3.WriteLine(" <IncSpecifiedBusiness>")
        If (rs1.RecordCount > 0) Then

            ' Concatenating with "" turns a Null field into an empty string, which Val converts to
            ' 0; Val also keeps only a leading number, so "125abc" gives 125.
            sw3.WriteLine("        <NetPLFrmSpecifiedBus>" & Val("" & rs1.Fields.Item("Txt1").Value & "") & "</NetPLFrmSpecifiedBus>")

            sw3.WriteLine("        <AddSec28to44DA>" & Val("" & rs1.Fields.Item("Txt2").Value & "") & "</AddSec28to44DA>")

            sw3.WriteLine("        <DedSec28to44DAOTDedSec35AD>" & Val("" & rs1.Fields.Item("Txt3").Value & "") & "</DedSec28to44DAOTDedSec35AD>")

            sw3.WriteLine("        <ProfitLossSpecifiedBusiness>" & Val("" & rs1.Fields.Item("num1").Value & "") & "</ProfitLossSpecifiedBusiness>")

            sw3.WriteLine("        <DedSec35AD>" & Val("" & rs1.Fields.Item("num2").Value & "") & "</DedSec35AD>")


            ' Only when GlYear starts with 2017 (for example "2017-18") are the two extra 35AD
            ' tags added, with DedSec35AD1 repeating the num2 value.
            If Val(Mid(GlYear, 1, 4)) = 2017 Then
                sw3.WriteLine("        <DedSec35AD1>" & Val("" & rs1.Fields.Item("num2").Value & "") & "</DedSec35AD1>")

                sw3.WriteLine("        <DedSec35AD1A>0</DedSec35AD1A>")
            End If

            sw3.WriteLine("        <ProfitLossSpecifiedBusFinal>" & Val("" & rs1.Fields.Item("num3").Value & "") & "</ProfitLossSpecifiedBusFinal>")

        Else
            sw3.WriteLine("        <NetPLFrmSpecifiedBus>0</NetPLFrmSpecifiedBus>")

            sw3.WriteLine("        <AddSec28to44DA>0</AddSec28to44DA>")

            sw3.WriteLine("        <DedSec28to44DAOTDedSec35AD>0</DedSec28to44DAOTDedSec35AD>")

            sw3.WriteLine("        <ProfitLossSpecifiedBusiness>0</ProfitLossSpecifiedBusiness>")

            sw3.WriteLine("        <DedSec35AD>0</DedSec35AD>")

            If Val(Mid(GlYear, 1, 4)) = 2017 Then
                sw3.WriteLine("        <DedSec35AD1>0</DedSec35AD1>")

                sw3.WriteLine("        <DedSec35AD1A>0</DedSec35AD1A>")
            End If
            sw3.WriteLine("        <ProfitLossSpecifiedBusFinal>0</ProfitLossSpecifiedBusFinal>")

        End If
        sw3.WriteLine(" </IncSpecifiedBusiness>")
        sr.Close()
        sw3.Close()

        rs1.Close()
        rs1 = Nothing
    End Sub

    ''' <summary>
    ''' Writes one ScheduleFSI entry per matching Ret_Taxes row and then three totals of amt_recd.
    ''' The PIN flag splits each row's amount into the DTAA or the non-DTAA total.
    ''' </summary>
    Public Sub ScheduleFSI()
        Dim dupfs As FileStream
        Dim rs1 As Recordset
        Dim sr As StreamReader
        Dim linestr2 As String
        Dim sw3 As StreamWriter
        Dim TotalIncomeOutIndia As Double = 0
        Dim TotalIncomeOutIndiaDTAA As Double = 0
        Dim TotalIncomeOutIndiaWoDTAA As Double = 0
        fs = New FileStream(ClientPath, FileMode.Open)

        dupfs = New FileStream(ClientPath & "_Dup", FileMode.Append)


        sw3 = New StreamWriter(dupfs)
        sr = New StreamReader(fs)
        rs1 = New Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        ' Only rows with a country name are listed. When none match, the whole ZALVERIXScheduleFSI
        ' block is left out.
        rs1.Open("Select * from Ret_Taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90' and name_bank <>''", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If (rs1.RecordCount > 0) Then
            sw3.WriteLine(" <ZALVERIXScheduleFSI>")
            While Not rs1.EOF

                sw3.WriteLine("   <ScheduleFSI>")
                ' Country name, code and tax number are escaped so characters such as & or < in
                ' the database cannot break the XML; numeric fields go through Val instead.
                sw3.WriteLine("     <CountryName>" & System.Security.SecurityElement.Escape("" & rs1.Fields.Item("name_bank").Value & "") & "</CountryName>")
                sw3.WriteLine("     <CountryCode>" & System.Security.SecurityElement.Escape("" & rs1.Fields.Item("add_bank1").Value & "") & "</CountryCode>")
                sw3.WriteLine("     <TaxIdentificationNo>" & System.Security.SecurityElement.Escape("" & rs1.Fields.Item("add_bank2").Value & "") & "</TaxIdentificationNo>")
                sw3.WriteLine("     <IncFromHPPartBTIA>" & Val("" & rs1.Fields.Item("nat_payment").Value & "") & "</IncFromHPPartBTIA>")
                sw3.WriteLine("     <IncBusinessPartBTIB>" & Val("" & rs1.Fields.Item("fig_tot1").Value & "") & "</IncBusinessPartBTIB>")
                sw3.WriteLine("     <IncCapGainPartBTIC>" & Val("" & rs1.Fields.Item("fig_tot2").Value & "") & "</IncCapGainPartBTIC>")
                sw3.WriteLine("     <IncOthSrcPartBTID>" & Val("" & rs1.Fields.Item("circle").Value & "") & "</IncOthSrcPartBTID>")
                sw3.WriteLine("     <TotalCountryWise>" & Val("" & rs1.Fields.Item("amt_recd").Value & "") & "</TotalCountryWise>")
                sw3.WriteLine("   </ScheduleFSI>")
                ' Each row's amount goes into the overall total and into exactly one of the two
                ' split totals, so the two split totals add up to the overall one. Example: 1000
                ' with PIN 1 and 500 with PIN 0 give 1500, 1000 and 500.
                TotalIncomeOutIndia = TotalIncomeOutIndia + Val("" & rs1.Fields("amt_recd").Value & "")
                If Val("" & rs1.Fields("PIN").Value & "") = 1 Then
                    TotalIncomeOutIndiaDTAA = TotalIncomeOutIndiaDTAA + Val("" & rs1.Fields("amt_recd").Value & "")
                Else
                    TotalIncomeOutIndiaWoDTAA = TotalIncomeOutIndiaWoDTAA + Val("" & rs1.Fields("amt_recd").Value & "")
                End If
                rs1.MoveNext()
            End While
            ' The totals follow the country entries inside the same wrapper and use the default
            ' Double-to-string conversion.
            sw3.WriteLine("   <TotalIncomeOutIndia>" & TotalIncomeOutIndia & "</TotalIncomeOutIndia>")
            sw3.WriteLine("   <TotalIncomeOutIndiaDTAA>" & TotalIncomeOutIndiaDTAA & "</TotalIncomeOutIndiaDTAA>")
            sw3.WriteLine("   <TotalIncomeOutIndiaWoDTAA>" & TotalIncomeOutIndiaWoDTAA & "</TotalIncomeOutIndiaWoDTAA>")
            sw3.WriteLine(" </ZALVERIXScheduleFSI>")
        End If

        sr.Close()

        sw3.Close()

        rs1.Close()
        rs1 = Nothing


    End Sub

    ''' <summary>
    ''' Writes one ScheduleTR entry per Ret_Taxes row, chosen by the same filter as ScheduleFSI, and
    ''' sums rate_intt into the same three totals. When no row matches, the ScheduleTR1 wrapper is
    ''' left out entirely.
    ''' </summary>
    Public Sub ScheduleTR()
        Dim dupfs As FileStream
        Dim rs1 As Recordset
        Dim sr As StreamReader
        Dim linestr2 As String
        Dim sw3 As StreamWriter
        Dim TotalIncomeOutIndia As Double = 0
        Dim TotalIncomeOutIndiaDTAA As Double = 0
        Dim TotalIncomeOutIndiaWoDTAA As Double = 0
        fs = New FileStream(ClientPath, FileMode.Open)

        dupfs = New FileStream(ClientPath & "_Dup", FileMode.Append)


        sw3 = New StreamWriter(dupfs)
        sr = New StreamReader(fs)
        rs1 = New Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        rs1.Open("Select * from Ret_Taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90' and name_bank <>''", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If (rs1.RecordCount > 0) Then
            sw3.WriteLine(" <ScheduleTR1>")
            While Not rs1.EOF
                sw3.WriteLine("   <ScheduleTR>")
                sw3.WriteLine("     <CountryName>" & System.Security.SecurityElement.Escape("" & rs1.Fields.Item("name_bank").Value & "") & "</CountryName>")
                sw3.WriteLine("     <CountryCode>" & System.Security.SecurityElement.Escape("" & rs1.Fields.Item("add_bank1").Value & "") & "</CountryCode>")
                sw3.WriteLine("     <TaxIdentificationNo>" & System.Security.SecurityElement.Escape("" & rs1.Fields.Item("add_bank2").Value & "") & "</TaxIdentificationNo>")
                sw3.WriteLine("     <TotTaxIncScheduleFSI>" & Val("" & rs1.Fields.Item("rate_intt").Value & "") & "</TotTaxIncScheduleFSI>")
                sw3.WriteLine("     <ReleifClaimedUS9090A>" & Val("" & rs1.Fields.Item("last_amt").Value & "") & "</ReleifClaimedUS9090A>")
                ' Relief under section 91 is always written as 0, whatever the row holds.
                sw3.WriteLine("     <ReleifClaimedUS91>" & 0 & "</ReleifClaimedUS91>")
                sw3.WriteLine("   </ScheduleTR>")
                ' The totals here sum rate_intt, the value written as TotTaxIncScheduleFSI, split
                ' by PIN exactly as in ScheduleFSI.
                TotalIncomeOutIndia = TotalIncomeOutIndia + Val("" & rs1.Fields("rate_INTT").Value & "")
                If Val("" & rs1.Fields("PIN").Value & "") = 1 Then
                    TotalIncomeOutIndiaDTAA = TotalIncomeOutIndiaDTAA + Val("" & rs1.Fields("Rate_intt").Value & "")
                Else
                    TotalIncomeOutIndiaWoDTAA = TotalIncomeOutIndiaWoDTAA + Val("" & rs1.Fields("rate_intt").Value & "")
                End If
                rs1.MoveNext()
            End While
            sw3.WriteLine("   <TotalIncomeOutIndia>" & TotalIncomeOutIndia & "</TotalIncomeOutIndia>")
            sw3.WriteLine("   <TotalIncomeOutIndiaDTAA>" & TotalIncomeOutIndiaDTAA & "</TotalIncomeOutIndiaDTAA>")
            sw3.WriteLine("   <TotalIncomeOutIndiaWoDTAA>" & TotalIncomeOutIndiaWoDTAA & "</TotalIncomeOutIndiaWoDTAA>")
            sw3.WriteLine(" </ScheduleTR1>")
        End If

        sr.Close()

        sw3.Close()

        rs1.Close()
        rs1 = Nothing


    End Sub
    ''' <summary>
    ''' Copies TDS detail entries from the ClientPath file into the _Dup file, reordering and
    ''' pruning their lines. StartStr and EndStr are an entry's opening and closing tags, and
    ''' TempSEC selects the TDS2 (1) or TDS3 (2) layout.
    ''' </summary>
    Private Sub edfunGeneral_TDS2_2018(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim dupfs As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim linestr As String
        Dim line2str As String
        Dim line3str As String
        Dim line4str As String
        Dim line5str As String
        Dim line6str As String
        Dim line7str As String
        Dim sr As StreamReader
        Dim s2 As String
        Dim sw3 As StreamWriter = New StreamWriter(dupfs)
        sr = New StreamReader(fs)
        linestr = ""
        line2str = ""
        line3str = ""
        line4str = ""
        line5str = ""
        line6str = ""
        line7str = ""
        Dim ClosingStr As Boolean = False

        Dim TempEMP As String = "<EmployerOrDeductorOrCollectDetl>"
        Dim TempEMPEND As String = "</EmployerOrDeductorOrCollectDetl"
        ' Any other TempSEC keeps the TDS2 employer tags but matches no stop tag in the loop, so
        ' reading continues to the end of the file.
        If TempSEC = 1 Then
            TempEMP = "<EmployerOrDeductorOrCollectDetl>"
            TempEMPEND = "</EmployerOrDeductorOrCollectDetl"
        ElseIf TempSEC = 2 Then
            TempEMP = "<EmployerOrDeductorOrCollectDetlTds3>"
            TempEMPEND = "</EmployerOrDeductorOrCollectDetlTds3"
        End If

        ' Reading stops at the closing tag of the schedule being processed, so entries after it
        ' are not copied.
        Do While sr.Peek() > -1
            s2 = sr.ReadLine()
            If TempSEC = 1 And Trim(s2) = Trim("</ScheduleTDS2>") Then
                Exit Do
            ElseIf TempSEC = 2 And Trim(s2) = Trim("</ScheduleTDS3>") Then
                Exit Do
            End If

            ' An entry starts on a line holding StartStr but not EndStr; a line holding both is
            ' treated as complete and skipped.
            If InStr(s2, StartStr, CompareMethod.Text) And InStr(s2, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw3.WriteLine(s2)
                s2 = sr.ReadLine()

                linestr = s2
                ' A TDSCreditName of S is written at once; any other line here is held and written
                ' later, after the employer block.
                If Trim(s2) = "<TDSCreditName>S</TDSCreditName>" Then
                    sw3.WriteLine(s2)
                    linestr = ""
                End If

                ' The next lines are buffered in fixed positions and written after the employer
                ' details, which moves them behind that block in the output.
                s2 = sr.ReadLine()
                line2str = s2

                s2 = sr.ReadLine()
                line3str = s2

                s2 = sr.ReadLine()
                line4str = s2


                s2 = sr.ReadLine()
                line7str = s2
                ' When the fourth buffered line opens the employer block, it and the line after
                ' are written now. Otherwise a line beginning with either employer tag variant is
                ' written as soon as it is seen.
                If Trim(line4str) = TempEMP Then
                    sw3.WriteLine(line4str)
                    sw3.WriteLine(line7str)
                    line4str = ""
                    line7str = ""
                ElseIf Mid(Trim(line7str), 1, Len("<EmployerOrDeductorOrCollectDetl")) = "<EmployerOrDeductorOrCollectDetl" Then
                    sw3.WriteLine(line7str)
                    line7str = ""
                End If

                ' Lines are copied up to the employer block's closing tag. An empty certificate
                ' number and a TDSFinYr equal to the year before GlYear are dropped; for GlYear
                ' "2018-19" that is 2017.
                Do While InStr(s2, TempEMPEND, CompareMethod.Text) = 0

                    s2 = sr.ReadLine()
                    If Trim(s2) = "<TDSCertificateNumber />" Then s2 = ""
                    If Trim(s2) = "<TDSFinYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</TDSFinYr>" Then s2 = ""
                    If s2 <> "" Then sw3.WriteLine(s2)
                Loop

                ' A deducted year of 0 is padded to four digits.
                If Trim(linestr) = "<DeductedYr>0</DeductedYr>" Then linestr = "<DeductedYr>0000</DeductedYr>"
                If Trim(line2str) = "<DeductedYr>0</DeductedYr>" Then line2str = "<DeductedYr>0000</DeductedYr>"

                If Trim(line2str) = "<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>" Then line2str = ""

                If linestr <> "" Then sw3.WriteLine(linestr)

                ' An empty UniqueTDSCerNo line is not written.
                If Trim(line2str) <> Trim("        <UniqueTDSCerNo />") And line2str <> "" Then sw3.WriteLine(line2str)

                ' When a credit details block follows, it is copied through to its closing tag
                ' with zero TaxDeductedOwnHands lines removed.
                s2 = sr.ReadLine()
                If Trim(s2) = "<TaxDeductCreditDtls>" Then
                    sw3.WriteLine(s2)

                    Do While InStr(s2, "</TaxDeductCreditDtls", CompareMethod.Text) = 0
                        s2 = sr.ReadLine()
                        If Trim(s2) = "<TaxDeductedOwnHands>0</TaxDeductedOwnHands>" Then
                            s2 = ""
                        Else
                            sw3.WriteLine(s2)
                        End If
                    Loop
                End If

                ' For TDS3 only, a DeductedYr equal to the previous year and a zero
                ' brought-forward amount are also dropped.
                If TempSEC = 2 Then
                    If Trim(line3str) = "<DeductedYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</DeductedYr>" Then line3str = ""
                    If Trim(line4str) = "<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>" Then line4str = ""
                End If

                If line3str <> "" Then sw3.WriteLine(line3str)
                If line4str <> "" Then sw3.WriteLine(line4str)
                If line5str <> "" Then sw3.WriteLine(line5str)
                If line6str <> "" Then sw3.WriteLine(line6str)
                If line7str <> "" Then sw3.WriteLine(line7str)

                ' The line after the entry is written only if it holds the entry's closing tag.
                s2 = sr.ReadLine()
                If InStr(s2, EndStr, CompareMethod.Text) Then
                    sw3.WriteLine(s2)
                End If
            End If
        Loop
        sr.Close()


        sw3.Close()

    End Sub

End Class
