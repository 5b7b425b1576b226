' Builds parts of an XML return file by reading the file at ClientPath and writing to a sibling
' file named ClientPath plus "_Dup". Each routine opens that sibling in append mode, so the parts
' pile up in the order the routines are called. One routine copies a marked block of lines. Two
' others write foreign-income and tax-relief sections from the REB90 rows of ret_taxes for the
' current Glcode. Another adds any stored notes as an XML comment, then copies the duplicate back
' over ClientPath and deletes it. The routines share the _sourceStream field and the class-level
' ClientPath, Glcode, con and GlYear values.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies one block of ClientPath to the duplicate file, matching case-insensitively. The block
    ''' starts at the first line that contains StartStr but not the trimmed EndStr. It takes every
    ''' later line until one that contains EndStr, which is written before the loop stops. Inside
    ''' the block, a line that trims to exactly "&lt;PANofEmployer /&gt;" is dropped.
    ''' </summary>
    Private Sub edfunGeneral_S(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim newfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim strEnty As String
        Dim Entry As Integer
        Dim sw As New StreamWriter(newfs)
        Dim sr As New StreamReader(_sourceStream)
        Do While sr.Peek() > -1
            strEnty = sr.ReadLine()
            ' Once Entry is 1, every following line belongs to the block, so StartStr is only
            ' tested until the block begins.
            If Entry = 1 OrElse (InStr(strEnty, StartStr, CompareMethod.Text) <> 0 And InStr(strEnty, Trim(EndStr), CompareMethod.Text) = 0) Then
                If Trim(strEnty) = "<PANofEmployer />" Then
                Else
                    sw.WriteLine(strEnty)
                    If InStr(strEnty, EndStr, CompareMethod.Text) Then Exit Do
                    Entry = 1
                End If
            End If
        Loop
        sr.Close()
        ' Closing the writer flushes its buffered lines into the duplicate file.
        sw.Close()
    End Sub

    Private Sub Remarks()
        Dim Rs As New ADODB.Recordset
        ' A client-side cursor gives a real RecordCount, and the test below relies on it;
        ' server-side cursors can report -1.
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Doubling each single quote keeps Glcode inside the SQL string literal.
        Rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' " & _
        " and d_type='" & "NOTES" & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()
            If Trim(Rs.Fields("Notes").Value & "") <> "" Then
                _sourceStream = New FileStream(ClientPath, FileMode.Open)
                Dim newfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
                Dim strEnty As String
                Dim sw As New StreamWriter(newfs)
                Dim sr As New StreamReader(_sourceStream)
                ' Copies the whole of ClientPath onto the end of the duplicate before the notes
                ' are added.
                Do While sr.Peek() > -1
                    strEnty = sr.ReadLine()
                    sw.WriteLine(strEnty)
                Loop
                ' XML comments may not contain "--", so the replace runs twice: one pass turns
                ' "---" into "- --", and the second turns that into "- - -".
                sw.WriteLine("<!-- NOTES ON RETURN") : sw.WriteLine("Notes: " & Replace(Replace(Trim(Rs.Fields("Notes").Value & ""), "--", "- -"), "--", "- -") & " -->")
                sr.Close() : sw.Close()

                ' Overwrites ClientPath with the duplicate and removes the duplicate, so the notes
                ' end up in the original file.
                Dim strOLD As String = ClientPath & "_dup"
                Dim strNew As String = ClientPath
                Dim strNewFile As New System.IO.FileInfo(strOLD)
                Dim CCCopy As FileInfo = strNewFile.CopyTo(strNew, True)
                strNewFile.Delete()
            End If
        End If
        Rs.Close() : Rs = Nothing
    End Sub

    ''' <summary>
    ''' Writes one ScheduleFSI element per REB90 row with a non-empty name_bank, then three totals;
    ''' when no row matches, nothing is written.
    ''' </summary>
    Sub ScheduleFSI()
        Dim TotalIncome As Double = 0
        Dim TotRelFSI As Double = 0
        Dim TotRelFSINOPIN As Double = 0
        ' FileMode.Open throws if ClientPath does not exist, before any query runs.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim newfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(newfs)
        Dim sr As New StreamReader(_sourceStream)
        Dim strEnty As String
        Dim Rs As New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Rs.Open("Select * from Ret_Taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & _
        " and d_type = 'REB90' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            sw.WriteLine(" <ZALVERIXScheduleFSI>")
            Do Until Rs.EOF = True
                sw.WriteLine("   <ScheduleFSI>")
                ' Text fields go through SecurityElement.Escape so characters such as & and < stay
                ' valid XML. Numeric fields go through Val, which gives 0 for an empty or null
                ' value.
                sw.WriteLine("     <CountryName>" & System.Security.SecurityElement.Escape(Rs.Fields("name_bank").Value & "") & "</CountryName>")
                sw.WriteLine("     <CountryCode>" & System.Security.SecurityElement.Escape(Rs.Fields("add_bank1").Value & "") & "</CountryCode>")
                sw.WriteLine("     <TaxIdentificationNo>" & System.Security.SecurityElement.Escape(Rs.Fields("add_bank2").Value & "") & "</TaxIdentificationNo>")
                sw.WriteLine("     <IncFromHPPartBTIA>" & Val(Rs.Fields("nat_payment").Value & "") & "</IncFromHPPartBTIA>")
                sw.WriteLine("     <IncBusinessPartBTIB>" & Val(Rs.Fields("fig_tot1").Value & "") & "</IncBusinessPartBTIB>")
                sw.WriteLine("     <IncCapGainPartBTIC>" & Val(Rs.Fields("fig_tot2").Value & "") & "</IncCapGainPartBTIC>")
                sw.WriteLine("     <IncOthSrcPartBTID>" & Val(Rs.Fields("circle").Value & "") & "</IncOthSrcPartBTID>")
                sw.WriteLine("     <TotalCountryWise>" & Val(Rs.Fields("amt_recd").Value & "") & "</TotalCountryWise>")
                sw.WriteLine("   </ScheduleFSI>")
                ' amt_recd adds to the grand total and, by PIN, to either the DTAA or the non-DTAA
                ' total. For example, rows of 100 with PIN 1 and 50 with PIN 0 give totals of 150,
                ' 100 and 50.
                TotalIncome += Val(Rs.Fields("amt_recd").Value & "")
                If Val(Rs.Fields("PIN").Value & "") = 1 Then
                    TotRelFSI += Val(Rs.Fields("amt_recd").Value & "")
                Else
                    TotRelFSINOPIN += Val(Rs.Fields("amt_recd").Value & "")
                End If
                Rs.MoveNext()
            Loop
            sw.WriteLine("   <TotalIncomeOutIndia>" & TotalIncome & "</TotalIncomeOutIndia>")
            sw.WriteLine("   <TotalIncomeOutIndiaDTAA>" & TotRelFSI & "</TotalIncomeOutIndiaDTAA>")
            sw.WriteLine("   <TotalIncomeOutIndiaWoDTAA>" & TotRelFSINOPIN & "</TotalIncomeOutIndiaWoDTAA>")
            sw.WriteLine(" </ZALVERIXScheduleFSI>")
        End If
        ' The reader on ClientPath is opened and closed here without being read.
        sr.Close() : sw.Close()
        Rs.Close() : Rs = Nothing
    End Sub


    ''' <summary>
    ''' Writes ScheduleTR elements from the same REB90 rows. rate_intt is the taxable income and
    ''' last_amt the relief claimed under 90/90A; relief under 91 is always written as 0.
    ''' </summary>
    Sub ScheduleTR()
        Dim TotalIncome As Double = 0
        Dim TotRelFSI As Double = 0
        Dim TotRelFSINOPIN As Double = 0
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim newfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(newfs)
        Dim sr As New StreamReader(_sourceStream)
        Dim strEnty As String
        Dim Rs As New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Rs.Open("Select * from Ret_Taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & _
        " and d_type = 'REB90' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            sw.WriteLine(" <ScheduleTR1>")
            Do Until Rs.EOF = True
                sw.WriteLine("   <ScheduleTR>")
                sw.WriteLine("     <CountryName>" & System.Security.SecurityElement.Escape(Rs.Fields("name_bank").Value & "") & "</CountryName>")
                sw.WriteLine("     <CountryCode>" & System.Security.SecurityElement.Escape(Rs.Fields("add_bank1").Value & "") & "</CountryCode>")
                sw.WriteLine("     <TaxIdentificationNo>" & System.Security.SecurityElement.Escape(Rs.Fields("add_bank2").Value & "") & "</TaxIdentificationNo>")
                sw.WriteLine("     <RelavantArticleDTAA>a</RelavantArticleDTAA>")
                sw.WriteLine("     <TotTaxIncScheduleFSI>" & Val(Rs.Fields("rate_intt").Value & "") & "</TotTaxIncScheduleFSI>")
                sw.WriteLine("     <ReleifClaimedUS9090A>" & Val(Rs.Fields("last_amt").Value & "") & "</ReleifClaimedUS9090A>")
                sw.WriteLine("     <ReleifClaimedUS91>" & 0 & "</ReleifClaimedUS91>")
                sw.WriteLine("   </ScheduleTR>")
                TotalIncome += Val(Rs.Fields("rate_INTT").Value & "")
                ' Only the first four characters of GlYear decide the split. "2014..." gives 2014,
                ' so rate_intt is divided by PIN. From 2015 on, last_amt goes into the DTAA total
                ' and the non-DTAA total stays 0.
                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    If Val(Rs.Fields("PIN").Value & "") = 1 Then
                        TotRelFSI += Val(Rs.Fields("Rate_intt").Value & "")
                    Else
                        TotRelFSINOPIN += Val(Rs.Fields("rate_intt").Value & "")
                    End If
                Else
                    TotRelFSI += Val(Rs.Fields("last_amt").Value & "")
                End If
                Rs.MoveNext()
            Loop
            sw.WriteLine("   <TotalIncomeOutIndia>" & TotalIncome & "</TotalIncomeOutIndia>")
            sw.WriteLine("   <TotalIncomeOutIndiaDTAA>" & TotRelFSI & "</TotalIncomeOutIndiaDTAA>")
            sw.WriteLine("   <TotalIncomeOutIndiaWoDTAA>" & TotRelFSINOPIN & "</TotalIncomeOutIndiaWoDTAA>")
            sw.WriteLine(" </ScheduleTR1>")
        End If
        sr.Close() : sw.Close()
        Rs.Close() : Rs = Nothing
    End Sub
End Class
