' Rewrites the return XML at ClientPath one line at a time. Each pass reads the file through the
' shared fs stream and writes the kept or altered lines to ClientPath & "_Dup". Most passes then
' copy that file back over ClientPath and delete it. Tags are found with case-insensitive InStr
' tests on raw lines, not by parsing, so every pass relies on each element sitting on its own
' line. The header passes prefix every tag with ZALVERIXForm: and put an ITRETURN root in place of
' the old one; edfunGeneral_ZALVERIX1 then repairs the closing tags, so it must follow them.
Imports System.Xml
Imports ADODB
Imports System.IO

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every pass assigns a fresh stream on ClientPath to this field. The StreamReader built on it
    ''' closes it when the pass calls sr.Close, and that must happen before CopyTo overwrites the
    ''' same path.
    ''' </summary>
    Dim fs As FileStream
    ''' <summary>
    ''' edfunGeneral_ZALVERIX_2013 uses its Items list as scratch storage.
    ''' </summary>
    Friend WithEvents ComboBox1 As ComboBox

    ''' <summary>
    ''' Copies the file with targeted edits. It injects totals from the efile row of type N_2020 for
    ''' Glcode, adds a zero SumPayaleLoanBrToFinComp after IntPayaleToFI, and renames one element.
    ''' It also drops two adjustment elements inside ScheduleDOA and, for year 2020, three lines
    ''' after Rate45.
    ''' </summary>
    Private Sub Correction2020()
        '*****Correction list dt. 20.06.2020 ******
        INDAS = False
        ' No initializer, so this starts False. Once a PARTA_PLIndAS line passes, it stays True
        ' for the rest of the pass, and every later injected total is written as 0 instead of the
        ' efile value.
        Dim DutyTaxA As Boolean
        ' True once BadDebtAmtDtlsTotal has been written ahead of OthersPANNotAvlblDtl. The
        ' OthersAmtLt1Lakh branch reads it so that it doesn't write that total a second time.
        Dim Schmod As Boolean = False
        ' True only between the ScheduleDOA opening and closing lines; the drop branch further
        ' down needs it to be True.
        Dim M14flg As Boolean = False
        Dim ASet40 As Double = 0
        Dim ARes115 As Double = 0
        Dim APres115 As Double = 0
        Dim StrOld As String = ""
        Dim StrNew As String = ""
        Dim StrOld1 As String = ""
        Dim StrNew1 As String = ""
        Dim StrTag As String = ""
        Dim RsYearly As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count, and the branches below
        ' test that count.
        RsYearly.CursorLocation = CursorLocationEnum.adUseClient
        fs = New FileStream(ClientPath, FileMode.Open)
        ' FileMode.Append adds to any temp file already present, so "_Dup" must not exist when
        ' this starts.
        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim sData As String
        While sr.Peek() > -1
            sData = sr.ReadLine()
            ' Copies this line and every line after it, up to and including the first DutyTaxPay
            ' line, without testing them against the other branches. Tags inside that span are
            ' passed through unedited.
            If InStr(sData, "<TradingAccount>", CompareMethod.Text) Then

                While sr.Peek() > -1
                    If InStr(sData, "<DutyTaxPay>", CompareMethod.Text) Then Sw.WriteLine(sData) : Exit While
                    Sw.WriteLine(sData)
                    sData = sr.ReadLine()
                End While
            ElseIf InStr(sData, "<PARTA_PLIndAS>", CompareMethod.Text) Then
                DutyTaxA = True
                Sw.WriteLine(sData)
            ElseIf InStr(sData, "<OthersPANNotAvlblDtl>", CompareMethod.Text) Then
                If Schmod = False Then
                    ' The query runs at most once per pass here, because Schmod is set once a row
                    ' has been found. Doubling apostrophes keeps a code such as AB'C inside the
                    ' SQL literal as AB''C.
                    RsYearly.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'N_2020'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If RsYearly.RecordCount > 0 Then
                        RsYearly.MoveFirst()
                        If DutyTaxA = False Then
                            Sw.WriteLine("<BadDebtAmtDtlsTotal>" & RsYearly.Fields("txt1").Value & "" & "</BadDebtAmtDtlsTotal>")

                        Else
                            Sw.WriteLine("<BadDebtAmtDtlsTotal>0</BadDebtAmtDtlsTotal>")
                        End If
                        ' Set only when a row exists; with no row, nothing is injected and the
                        ' OthersAmtLt1Lakh branch will also find no row.
                        Schmod = True
                    End If
                    ' Closed in both cases so the same recordset can be opened again by the next
                    ' branch.
                    RsYearly.Close()
                End If
                ' The original line follows the injected element, so the total lands just before
                ' OthersPANNotAvlblDtl.
                Sw.WriteLine(sData)
            ElseIf InStr(sData, "<OthersAmtLt1Lakh>", CompareMethod.Text) Then
                ' Unlike the branch above, this query runs for each OthersAmtLt1Lakh line.
                RsYearly.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'N_2020'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If RsYearly.RecordCount > 0 Then
                    RsYearly.MoveFirst()
                    If DutyTaxA = False Then
                        ' Example: if OthersPANNotAvlblDtl came earlier, Schmod is True and only
                        ' OthersPANNotAvlblDtlTotal is written here. If it never came, both totals
                        ' are written just before OthersAmtLt1Lakh.
                        If Schmod = False Then Sw.WriteLine("<BadDebtAmtDtlsTotal>" & RsYearly.Fields("txt1").Value & "" & "</BadDebtAmtDtlsTotal>")
                        Sw.WriteLine("<OthersPANNotAvlblDtlTotal>" & RsYearly.Fields("txt2").Value & "" & "</OthersPANNotAvlblDtlTotal>")
                    Else
                        If Schmod = False Then Sw.WriteLine("<BadDebtAmtDtlsTotal>0</BadDebtAmtDtlsTotal>")

                        Sw.WriteLine("<OthersPANNotAvlblDtlTotal>0</OthersPANNotAvlblDtlTotal>")
                    End If
                    ' Reset so a later OthersPANNotAvlblDtl line can inject its total again.
                    Schmod = False
                End If
                RsYearly.Close()
                Sw.WriteLine(sData)
            ElseIf InStr(sData, "<AmtDisall43B>", CompareMethod.Text) Then
                Sw.WriteLine(sData)
                ' Copies lines until IntPayaleToFI and adds the zero element right after it. If
                ' IntPayaleToFI never appears, the rest of the file is copied and nothing is
                ' added.
                While sr.Peek() > -1
                    sData = sr.ReadLine()
                    If InStr(sData, "<IntPayaleToFI>", CompareMethod.Text) Then
                        Sw.WriteLine(sData)
                        Sw.WriteLine("<SumPayaleLoanBrToFinComp>0</SumPayaleLoanBrToFinComp>")
                        Exit While
                    End If
                    Sw.WriteLine(sData)
                End While
            ElseIf InStr(sData, "<NonComp40aiiChapXVIIBAmt>", CompareMethod.Text) Then
                ' InStr matches in any case, but Replace here compares exactly. A line whose tag
                ' differs in case is therefore written unchanged.
                Sw.WriteLine(Replace(sData, "NonComp40aiiChapXVIIBAmt", "NonComp40aiaChapXVIIBAmt"))
            ElseIf InStr(sData, "<ScheduleDOA >", CompareMethod.Text) Then
                ' The test above expects a space before the closing bracket, so only an opener in
                ' that form sets the flag.
                M14flg = True
                Sw.WriteLine(sData)
            ElseIf InStr(sData, "</ScheduleDOA>", CompareMethod.Text) Then
                M14flg = False
                Sw.WriteLine(sData)
            ElseIf M14flg = True And (InStr(sData, "<AmtAdjOnAccOptTaxUs115BAA>", CompareMethod.Text) Or InStr(sData, "<AdjWrtnValueOnFirstDayPrvYr>", CompareMethod.Text)) Then
                ' Clearing sData and writing nothing removes the line from the output.
                sData = ""
            ElseIf InStr(sData, "<Rate45>", CompareMethod.Text) And (Val(Mid(GlYear, 1, 4)) = 2020) Then
                'Code inserted on 11th Jan 2020
                '<Rate45>0</Rate45>
                'As per XML insert<Rate45Nat>0</Rate45Nat>  <Rate45Noop>0</Rate45Noop>  <Rate45Inop>0</Rate45Inop>
                Sw.WriteLine(sData)
                ' Keeps Rate45 and the line after it, then reads the next three lines and discards
                ' them. The outer loop reads a new line before anything is written, so the last
                ' one is discarded too.
                sData = sr.ReadLine() : Sw.WriteLine(sData)
                sData = sr.ReadLine()
                sData = sr.ReadLine()
                sData = sr.ReadLine()
            Else
                Sw.WriteLine(sData)
            End If
        End While
        ' Both streams must be closed before the copy: the reader's stream still holds ClientPath,
        ' and the writer may still hold unflushed lines.
        sr.Close()
        Sw.Close()
        Dim DriveFileInfo As New FileInfo(ClientPath & "_Dup")
        ' Overwrite is True, so the rewritten file replaces the original. Deleting the temporary
        ' file next leaves no "_Dup" for the next pass to append to.
        Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
        DriveFileInfo.Delete()
    End Sub
    ''' <summary>
    ''' Does nothing when the first four characters of GlYear are below 2013. Otherwise it strips
    ''' four yield and consumption elements from the TradingConcern block. From 2018 on, it also
    ''' inserts a zero RailwayAsstsPyble.
    ''' </summary>
    Private Sub CorrTrading()
        If Val(Mid(GlYear, 1, 4)) < 2013 Then Exit Sub


        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim sData As String
        While sr.Peek() > -1
            sData = sr.ReadLine()
            ' A bare substring test. Any line naming TradingConcern starts the block, and the
            ' inner loop ends at the first line containing "/TradingConcern".
            If InStr(sData, "TradingConcern", CompareMethod.Text) Then

                While sr.Peek() > -1
                    ' The empty Then branch drops every line that mentions any of these four
                    ' names, matched in any case.
                    If InStr(sData, "PrevYrConsum", CompareMethod.Text) Or InStr(sData, "PrevyrManfact", CompareMethod.Text) Or InStr(sData, "yldFinisProd", CompareMethod.Text) Or InStr(sData, "PercentYld", CompareMethod.Text) Then
                    Else
                        Sw.WriteLine(sData)
                    End If
                    ' Checked after the write, so the closing line itself is kept.
                    If InStr(sData, "/TradingConcern", CompareMethod.Text) Then
                        Exit While
                    End If
                    sData = sr.ReadLine()
                End While
            Else
                ' Example: a GlYear starting 2019 gives Val("2019") = 2019, so the zero element
                ' goes just before TotAmtUs43b.
                If (Val(Mid(GlYear, 1, 4)) >= 2018) And (InStr(sData, "<TotAmtUs43b>", CompareMethod.Text)) Then
                    Sw.WriteLine("<RailwayAsstsPyble>0</RailwayAsstsPyble>")
                End If
                Sw.WriteLine(sData)
            End If
        End While
        sr.Close()
        Sw.Close()
        Dim DriveFileInfo As New FileInfo(ClientPath & "_Dup")
        Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
        DriveFileInfo.Delete()
    End Sub
    ''' <summary>
    ''' Reads the NOTES row for Glcode from ret_taxes. When its Notes text isn't blank, it copies
    ''' the whole file and then appends that text as an XML comment after the last line.
    ''' </summary>
    Private Sub Remarks()
        Dim Adoremark As New ADODB.Recordset
        Adoremark.CursorLocation = CursorLocationEnum.adUseClient
        Adoremark.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='NOTES'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Adoremark.RecordCount > 0 Then
            Adoremark.MoveFirst()
            ' Appending an empty string lets a Null Notes value read as blank, and then the file
            ' is left alone.
            If Trim(Adoremark.Fields("Notes").Value & "") <> "" Then
                fs = New FileStream(ClientPath, FileMode.Open)
                Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
                Dim Sw As StreamWriter = New StreamWriter(fs1)
                Dim sr As StreamReader = New StreamReader(fs)
                Dim sData As String
                While sr.Peek() > -1
                    sData = sr.ReadLine()
                    Sw.WriteLine(sData)
                End While
                Sw.WriteLine("<!-- NOTES ON RETURN")
                ' XML comments may not contain "--", and one Replace pass can leave a pair.
                ' Example: "---" becomes "- --" after the first pass and "- - -" after the second.
                ' The space before "-->" keeps a trailing hyphen from joining the closer.
                Sw.WriteLine("Notes: " & Replace(Replace(Trim(Adoremark.Fields("Notes").Value & ""), "--", "- -"), "--", "- -") & " -->")
                sr.Close()
                Sw.Close()
                Dim DriveFileInfo As New FileInfo(ClientPath & "_Dup")
                Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
                DriveFileInfo.Delete()
            End If
        End If
        ' Runs whether or not a row was found.
        Adoremark.Close()
        Adoremark = Nothing
    End Sub
    ''' <summary>
    ''' Matches only the prefixed PinCode form. It widens a zero pin to six zeros and keeps the
    ''' indentation, because Replace works on the untrimmed line. From 2013 on, it drops every line
    ''' that mentions 115JD or Sec115JC.
    ''' </summary>
    Private Sub edfunGeneral_PIN()

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim sData As String
        While sr.Peek() > -1
            sData = sr.ReadLine()
            If Trim(sData) = "<ZALVERIXForm:PinCode>0</ZALVERIXForm:PinCode>" Then
                Sw.WriteLine(Replace(sData, "<ZALVERIXForm:PinCode>0</ZALVERIXForm:PinCode>", "<ZALVERIXForm:PinCode>000000</ZALVERIXForm:PinCode>"))
            ElseIf (InStr(sData, "115JD", CompareMethod.Text) Or InStr(sData, "Sec115JC", CompareMethod.Text)) And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                'Ignore these lines
            Else
                Sw.WriteLine(sData)
            End If
        End While
        sr.Close()
        Sw.Close()
        Dim DriveFileInfo As New FileInfo(ClientPath & "_Dup")
        Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
        DriveFileInfo.Delete()

    End Sub
    ''' <summary>
    ''' Looks for a TaxPaid line whose following line contains StartStr, in any case. It writes only
    ''' that following line to the "_Dup" file and stops. ClientPath isn't rewritten, and the output
    ''' stays in "_Dup".
    ''' </summary>
    Private Sub edfunGeneral_BAL(ByVal StartStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim sData As String
        Do While sr.Peek() > -1
            sData = sr.ReadLine
            If InStr(sData, "<TaxPaid>", CompareMethod.Text) Then
                ' The line after TaxPaid is consumed here. If it doesn't match, scanning resumes
                ' after it, so that line is never tested as a TaxPaid line itself.
                sData = sr.ReadLine
                If InStr(sData, StartStr, CompareMethod.Text) Then
                    Sw.WriteLine(sData)
                    Exit Do
                End If
            End If
        Loop

        sr.Close()
        Sw.Close()
    End Sub
    ''' <summary>
    ''' Finishes the prefixing started by the header passes. It maps the root and ZALVERIX6 lines to
    ''' their own prefixes, drops empty prefixed tags and, from 2017, WTProvision lines. It also
    ''' turns each "&lt;ZALVERIXForm:/X&gt;" into "&lt;/ZALVERIXForm:X&gt;".
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX1()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)

        Dim sr As StreamReader = New StreamReader(fs)

        Dim sData As String
        While sr.Peek() > -1
            sData = sr.ReadLine()


            ' These exact matches, including the two leading spaces, must come before the general
            ' Replace below. "<ZALVERIXForm:/ZALVERIX>" is the root closing tag left by the prefixing step,
            ' and it becomes the ITRETURN closing tag.
            If sData = "<ZALVERIXForm:/ZALVERIX>" Then sData = "</ITRETURN:ZALVERIX>"

            If sData = "  <ZALVERIXForm:ZALVERIX6>" Then sData = "  <ZALVERIX6FORM:ZALVERIX6>"

            If sData = "  <ZALVERIXForm:/ZALVERIX6>" Then sData = "  </ZALVERIX6FORM:ZALVERIX6>"

            'Remove <ZALVERIXForm:WTProvision>0</ZALVERIXForm:WTProvision>    ..not required
            If (InStr(sData, "WTProvision", CompareMethod.Text) And Val(Mid(GlYear, 1, 4)) >= 2017) Or Trim(sData) = "<ZALVERIXForm:>" Then

            Else
                ' The root and ZALVERIX6 lines rewritten above no longer contain
                ' "<ZALVERIXForm:/", so this Replace leaves them as they are.
                Sw.WriteLine(Replace(sData, "<ZALVERIXForm:/", "</ZALVERIXForm:"))
            End If
        End While
        sr.Close()
        Sw.Close()
        Dim DriveFileInfo As FileInfo = New FileInfo(ClientPath & "_Dup")
        Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
        DriveFileInfo.Delete()
    End Sub

    ''' <summary>
    ''' Moves an unprefixed file into the ZALVERIXForm namespace under a new root header. The year
    ''' variants differ only in the declaration and the schema header.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)

        Dim sr As StreamReader = New StreamReader(fs)

        Dim sData As String
        ' The source's first line is copied as it is; the variants from 2010 onward write a fixed
        ' declaration instead.
        sData = sr.ReadLine
        Sw.WriteLine(sData)

        sData = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain.xsd"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ZALVERIX8FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX8"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "
        Sw.WriteLine(sData)
        ' The source's second line, its original root opener, is read and discarded; the ITRETURN
        ' header written above takes its place without a prefix.
        sData = sr.ReadLine

        While sr.Peek() > -1
            sData = sr.ReadLine()


            ' Every "<" gets the prefix, closing tags included, so "</PAN>" comes out as
            ' "<ZALVERIXForm:/PAN>". edfunGeneral_ZALVERIX1 turns that form back into "</ZALVERIXForm:PAN>", so
            ' it must run after this.
            Sw.WriteLine(Replace(sData, "<", "<ZALVERIXForm:"))
        End While
        sr.Close()
        Sw.Close()
        Dim DriveFileInfo As FileInfo = New FileInfo(ClientPath & "_Dup")
        Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
        DriveFileInfo.Delete()
    End Sub

    ''' <summary>
    ''' Same pass as edfunGeneral_ZALVERIX; only the schema file named in the root header differs.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2008()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)

        Dim sr As StreamReader = New StreamReader(fs)

        Dim sData As String
        sData = sr.ReadLine
        Sw.WriteLine(sData)

        sData = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain08.xsd"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ZALVERIX8FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX8"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "
        Sw.WriteLine(sData)
        sData = sr.ReadLine

        While sr.Peek() > -1
            sData = sr.ReadLine()


            Sw.WriteLine(Replace(sData, "<", "<ZALVERIXForm:"))
        End While
        sr.Close()
        Sw.Close()
        Dim DriveFileInfo As FileInfo = New FileInfo(ClientPath & "_Dup")
        Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
        DriveFileInfo.Delete()
    End Sub

    ''' <summary>
    ''' Same pass as edfunGeneral_ZALVERIX; only the schema file named in the root header differs.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2009()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)

        Dim sr As StreamReader = New StreamReader(fs)

        Dim sData As String
        sData = sr.ReadLine
        Sw.WriteLine(sData)

        sData = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain09.xsd"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ZALVERIX8FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX8"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "
        Sw.WriteLine(sData)
        sData = sr.ReadLine

        While sr.Peek() > -1
            sData = sr.ReadLine()


            Sw.WriteLine(Replace(sData, "<", "<ZALVERIXForm:"))
        End While
        sr.Close()
        Sw.Close()
        Dim DriveFileInfo As FileInfo = New FileInfo(ClientPath & "_Dup")
        Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
        DriveFileInfo.Delete()
    End Sub

    ''' <summary>
    ''' Discards the source's first line and writes a fixed UTF-8 declaration. Its header declares
    ''' no ZALVERIX8FORM prefix.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2010()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)

        Dim sr As StreamReader = New StreamReader(fs)

        Dim sData As String
        sData = sr.ReadLine
        sData = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        Sw.WriteLine(sData)

        sData = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain10.xsd"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "
        Sw.WriteLine(sData)
        sData = sr.ReadLine

        While sr.Peek() > -1
            sData = sr.ReadLine()


            Sw.WriteLine(Replace(sData, "<", "<ZALVERIXForm:"))
        End While
        sr.Close()
        Sw.Close()
        Dim DriveFileInfo As FileInfo = New FileInfo(ClientPath & "_Dup")
        Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
        DriveFileInfo.Delete()
    End Sub

    ''' <summary>
    ''' Like the 2010 variant, but its schemaLocation names a full file path rather than a bare file
    ''' name.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2011()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)

        Dim sr As StreamReader = New StreamReader(fs)

        Dim sData As String
        sData = sr.ReadLine
        sData = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        Sw.WriteLine(sData)

        sData = "<ITRETURN:ZALVERIX xmlns:ZALVERIXForm =""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main C:\u01\itportal\zalverix\schema\AY11-12\CorpZALVERIXMain11.xsd"">"
        Sw.WriteLine(sData)
        sData = sr.ReadLine

        While sr.Peek() > -1
            sData = sr.ReadLine()


            Sw.WriteLine(Replace(sData, "<", "<ZALVERIXForm:"))
        End While
        sr.Close()
        Sw.Close()
        Dim DriveFileInfo As FileInfo = New FileInfo(ClientPath & "_Dup")
        Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
        DriveFileInfo.Delete()
    End Sub

    ''' <summary>
    ''' Writes an ISO-8859-1 declaration and declares the ZALVERIX8FORM prefix again.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2012()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)

        Dim sr As StreamReader = New StreamReader(fs)

        Dim sData As String
        sData = sr.ReadLine
        sData = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        Sw.WriteLine(sData)

        sData = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain12.xsd"" xmlns:ZALVERIXForm =""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ZALVERIX8FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX8"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"">"
        Sw.WriteLine(sData)
        sData = sr.ReadLine

        While sr.Peek() > -1
            sData = sr.ReadLine()


            Sw.WriteLine(Replace(sData, "<", "<ZALVERIXForm:"))
        End While
        sr.Close()
        Sw.Close()
        Dim DriveFileInfo As FileInfo = New FileInfo(ClientPath & "_Dup")
        Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
        DriveFileInfo.Delete()
    End Sub

    ''' <summary>
    ''' Prefixes like the other header passes and also renames DeductUndChapVIA to
    ''' UsrDeductUndChapVIA. Each such block is written twice: first under the new name, then again
    ''' under the original name.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2013()

        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter = New StreamWriter(fs1)

        Dim sr As StreamReader = New StreamReader(fs)

        Dim sData As String
        sData = sr.ReadLine
        sData = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        Sw.WriteLine(sData)

        sData = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain13.xsd"" xmlns:ZALVERIXForm =""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ZALVERIX8FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX8"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"">"
        Sw.WriteLine(sData)
        sData = sr.ReadLine

        While sr.Peek() > -1
' After a block is written, GoTo lands here. That skips the Sw.WriteLine at the bottom, so the
' block's closing line isn't written a third time.
ReadNextLine:
            sData = sr.ReadLine()


            ' Prefixed first, so the trimmed tests below compare against prefixed forms.
            sData = Replace(sData, "<", "<ZALVERIXForm:")

            'Correction
            sData = Replace(sData, "DeductUndChapVIA", "UsrDeductUndChapVIA")

            ' Example: "<DeductUndChapVIA>" becomes "<ZALVERIXForm:DeductUndChapVIA>" and then
            ' "<ZALVERIXForm:UsrDeductUndChapVIA>", which starts the block. Its closer arrives as
            ' "<ZALVERIXForm:/UsrDeductUndChapVIA>".
            If Trim(sData) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                While sr.Peek() > -1
                    If Trim(sData) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        Sw.WriteLine(sData)
                        ' Each line of the block is collected here, and the whole block is written
                        ' again below under the original name, so it appears twice in the output.
                        ' Items is cleared once the block is written, so a later block re-emits
                        ' only its own lines.
                        ComboBox1.Items.Add(sData)
                        For i = 0 To ComboBox1.Items.Count - 1
                            ' Reversing the rename restores the original name on the second copy.
                            ' Any child name containing DeductUndChapVIA is restored too.
                            Sw.WriteLine(Replace(ComboBox1.Items(i), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next i
                        ComboBox1.Items.Clear()
                        GoTo ReadNextLine
                    End If
                    Sw.WriteLine(sData)
                    ComboBox1.Items.Add(sData)
                    ' Each new line gets the same two replacements before it is tested as the
                    ' closer.
                    sData = sr.ReadLine
                    sData = Replace(sData, "<", "<ZALVERIXForm:")
                    sData = Replace(sData, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                End While
            End If

            Sw.WriteLine(sData)
        End While
        sr.Close()
        Sw.Close()
        Dim DriveFileInfo As FileInfo = New FileInfo(ClientPath & "_Dup")
        Dim CopyFileInfo As FileInfo = DriveFileInfo.CopyTo(ClientPath, True)
        DriveFileInfo.Delete()

    End Sub


End Class
