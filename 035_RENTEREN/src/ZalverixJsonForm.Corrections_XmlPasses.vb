' Edits the XML return file at ClientPath in place. Each pass streams it line by line into
' ClientPath & "_Dup", then copies that file back over ClientPath and deletes it. Most lines are
' matched by case-insensitive substring search rather than by XML parsing, so each anchor tag must
' sit on its own line. Two passes read figures for the client in glcode through the shared
' connection con and insert new elements at fixed anchor tags. The namespace passes work in pairs:
' an edfunGeneral_ZALVERIX variant writes the root element and prefixes every tag, and
' edfunGeneral_ZALVERIX1 then repairs the closing and form tags. Every pass opens the shared
' _sourceStream field on ClientPath and must close it before the next pass opens it again.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System
Imports System.IO
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Splits the professional gross receipts into an account-payee or bank part and an other-modes
    ''' part. Both are inserted as new elements right after the &lt;GrossReceiptPrf&gt; line inside
    ''' the &lt;NoBooksOfAccPL&gt; block.
    ''' </summary>
    Private Sub NoBooks_2019_Prof()

        ' Doubles start at 0, so TextVal1 stays 0 when there is no NO_2019 row.
        Dim TextVal1, textval2, ProfGrosss As Double
        Dim Rs4 As ADODB.Recordset
        Rs4 = New ADODB.Recordset
        Rs4.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ProfGrosss = 0
        ' The gross figure comes from row slno 1163 of PL_4. Appending "" turns a null field into
        ' "", which Val reads as 0. Single quotes in glcode are doubled so they do not end the SQL
        ' literal.
        Rs4.Open("select * from ret_taxauditnew where code = '" + Replace(VB.Trim(glcode), "'", "''") + "' and d_type = 'PL_4' and slno = 1163", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Rs4.RecordCount > 0 Then
            ProfGrosss = Val(Rs4.Fields("figure").Value & "")
        End If
        Rs4.Close()

        Rs4.Open("select * from efile where code = '" + Replace(VB.Trim(glcode), "'", "''") + "' and type = 'NO_2019'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Rs4.RecordCount = 0 Then
        Else
            TextVal1 = Val(Rs4.Fields("txt1").Value & "")
            textval2 = Val(Rs4.Fields("txt2").Value & "")
        End If

        Rs4.Close()

        ' The other-modes share is whatever the gross leaves after txt1. Example: figure 500000
        ' and txt1 350000 give 150000; with no efile row the whole 500000 goes to other modes. A
        ' txt1 above the gross yields a negative amount, and it is written as is.
        textval2 = ProfGrosss - TextVal1

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        ' Append mode adds output after any existing _Dup content, so the copy-back relies on each
        ' pass deleting _Dup when it finishes.
        Dim ftemp As New FileStream((ClientPath & "_Dup"), FileMode.Append)
        Dim Writer As New StreamWriter(ftemp)
        Dim Reader As New StreamReader(_sourceStream)

        Dim LineIn As String

        Do While Reader.Peek > -1
            LineIn = Reader.ReadLine
            ' Once the block opens, the inner loop takes over reading; after it ends, the outer
            ' loop copies the remaining lines unchanged.
            If InStr(LineIn, "<NoBooksOfAccPL>", CompareMethod.Text) <> 0 Then

                ' The first inner iteration writes the <NoBooksOfAccPL> line itself. If
                ' <GrossReceiptPrf> never appears, ReadLine returns Nothing at end of file, the
                ' loop ends and nothing is inserted.
                Do Until LineIn Is Nothing

                    If InStr(LineIn, "<GrossReceiptPrf>", CompareMethod.Text) <> 0 Then
                        Writer.WriteLine(LineIn)
                        ' The Doubles are written in their default string form, so 150000 appears
                        ' as "150000".
                        Writer.WriteLine("<GrsRcptAccPayeeOrBankModePrf>" & TextVal1 & "</GrsRcptAccPayeeOrBankModePrf>")
                        Writer.WriteLine("<GrsRcptOtherModePrf>" & textval2 & "</GrsRcptOtherModePrf>")

                        Exit Do
                    End If

                    Writer.WriteLine(LineIn)
                    LineIn = Reader.ReadLine

                Loop

            Else
                Writer.WriteLine(LineIn)
            End If

        Loop

        ' Closing the reader also closes _sourceStream, which releases ClientPath so CopyTo can
        ' overwrite it. Closing the writer flushes the buffered lines into _Dup before the copy.
        Reader.Close()
        Writer.Close()

        Dim FileCopy As FileInfo
        Dim FileTemp As FileInfo

        FileCopy = New FileInfo(ClientPath & "_Dup")
        ' Passing True lets CopyTo replace the existing ClientPath. FileTemp receives the FileInfo
        ' of the copy.
        FileTemp = FileCopy.CopyTo(ClientPath, True)
        FileCopy.Delete()

    End Sub

    ''' <summary>
    ''' Makes four independent edits in one pass over ClientPath. It inserts a direct-expenses
    ''' total, inserts bad-debt and PAN-not-available totals taken from the N_2020 efile row, moves
    ''' &lt;EmpContributionCredits&gt; ahead of the bad-debt block, and adds a zero loan-payable
    ''' element.
    ''' </summary>
    Private Sub Correction2020()
        ' Ensures <BadDebtAmtDtlsTotal> is written at most once, whichever of its two anchor tags
        ' comes first.
        Dim ab1 As Boolean = False
        Dim ProfGrosss, GrosssRcpt As Double
        Dim str1, str2, str3, str4, str5 As String
        Dim Rs4 As ADODB.Recordset
        Rs4 = New ADODB.Recordset
        Rs4.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ProfGrosss = 0
        GrosssRcpt = 0
        str1 = ""
        str2 = ""
        str3 = ""
        str4 = ""
        str5 = ""

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim ftemp As New FileStream((ClientPath & "_Dup"), FileMode.Append)
        Dim Writer As New StreamWriter(ftemp)
        Dim Reader As New StreamReader(_sourceStream)

        Dim LineIn As String

        Do While Reader.Peek > -1
            LineIn = Reader.ReadLine()
            ' The branches are tested in order, and each line takes only the first branch it
            ' matches.
            If InStr(LineIn, "<TradingAccount>", CompareMethod.Text) <> 0 Then


                ' The first iteration writes the <TradingAccount> line; copying then continues up
                ' to <DutyTaxPay>.
                Do While Reader.Peek > -1

                    If InStr(LineIn, "<DutyTaxPay>", CompareMethod.Text) <> 0 Then
                        ' The total goes in just before <DutyTaxPay>. The "###0" format drops
                        ' decimals by rounding, e.g. 1234.6 becomes "1235".
                        Writer.WriteLine("<DirectExpensesTotal>" & Format(TotDirectExps2020, "###0") & "</DirectExpensesTotal>")
                        Writer.WriteLine(LineIn)
                        Exit Do
                    End If

                    Writer.WriteLine(LineIn)
                    LineIn = Reader.ReadLine()

                Loop

            ElseIf InStr(LineIn, "<OthersPANNotAvlblDtl>", CompareMethod.Text) <> 0 Then

                ' Both anchors reopen the same N_2020 query, so Rs4 is closed at the end of each
                ' branch before it can be reused. The field is written as raw text without Val, so
                ' a null txt1 gives an empty element.
                Rs4.Open("select * from efile where code = '" + Replace(VB.Trim(glcode), "'", "''") + "' and type = 'N_2020'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs4.RecordCount > 0 Then
                    Rs4.MoveFirst()

                    If ab1 = False Then
                        Writer.WriteLine("<BadDebtAmtDtlsTotal>" & Rs4.Fields("txt1").Value & "" & "</BadDebtAmtDtlsTotal>")
                    End If
                    ab1 = True

                End If
                Rs4.Close()
                Writer.WriteLine(LineIn)

            ElseIf InStr(LineIn, "<OthersAmtLt1Lakh>", CompareMethod.Text) <> 0 Then
                ' If <OthersPANNotAvlblDtl> came earlier, ab1 is already True and only the PAN
                ' total is added here. Otherwise both totals go in ahead of this line.
                Rs4.Open("select * from efile where code = '" + Replace(VB.Trim(glcode), "'", "''") + "' and type = 'N_2020'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs4.RecordCount > 0 Then
                    Rs4.MoveFirst()

                    If ab1 = False Then
                        Writer.WriteLine("<BadDebtAmtDtlsTotal>" & Rs4.Fields("txt1").Value & "" & "</BadDebtAmtDtlsTotal>")
                    End If
                    ab1 = True
                    Writer.WriteLine("<OthersPANNotAvlblDtlTotal>" & Rs4.Fields("txt2").Value & "" & "</OthersPANNotAvlblDtlTotal>")

                End If
                Rs4.Close()
                Writer.WriteLine(LineIn)

            ElseIf InStr(LineIn, "<BadDebtDoubtAmt>", CompareMethod.Text) <> 0 Then
                ' Holds this line and the next three, then writes them after the
                ' <EmpContributionCredits> line. Example: lines A (BadDebtDoubtAmt), B, C, D, E
                ' (EmpContributionCredits) come out as E, A, B, C, D.
                str1 = LineIn
                Do While Reader.Peek > -1

                    LineIn = Reader.ReadLine()
                    ' A slot counts as free while it holds "", so a blank line fills no slot and
                    ' the following line takes it.
                    If InStr(LineIn, "<EmpContributionCredits>", CompareMethod.Text) = 0 Then
                        If str2 = "" Then
                            str2 = LineIn
                        ElseIf str3 = "" Then
                            str3 = LineIn
                        ElseIf str4 = "" Then
                            str4 = LineIn
                        End If
                    Else
                        Writer.WriteLine(LineIn)
                        Writer.WriteLine(str1)
                        Writer.WriteLine(str2)
                        Writer.WriteLine(str3)
                        Writer.WriteLine(str4)
                        LineIn = ""
                        Exit Do
                    End If

                Loop

            ElseIf InStr(LineIn, "<AmtDisall43B>", CompareMethod.Text) <> 0 Then
                ' Copies up to and including <IntPayaleToFI>, then adds a
                ' <SumPayaleLoanBrToFinComp> of 0 directly after it.
                Writer.WriteLine(LineIn)
                Do While Reader.Peek > -1

                    LineIn = Reader.ReadLine()
                    If InStr(LineIn, "<IntPayaleToFI>", CompareMethod.Text) <> 0 Then
                        Writer.WriteLine(LineIn)
                        Writer.WriteLine("<SumPayaleLoanBrToFinComp>0</SumPayaleLoanBrToFinComp>")
                        Exit Do
                    End If
                    Writer.WriteLine(LineIn)
                Loop

            Else
                Writer.WriteLine(LineIn)
            End If

        Loop


        Reader.Close()
        Writer.Close()

        Dim FileCopy As FileInfo
        Dim FileTemp As FileInfo

        FileCopy = New FileInfo(ClientPath & "_Dup")
        FileTemp = FileCopy.CopyTo(ClientPath, True)
        ' Deleting _Dup lets the next pass, which opens it in Append mode, start from an empty
        ' file.
        FileCopy.Delete()

    End Sub

    ''' <summary>
    ''' Looks for a &lt;TaxPaid&gt; line whose next line contains StartStr. Only that next line is
    ''' written to ClientPath &amp; "_Dup", and the scan stops there.
    ''' </summary>
    Private Sub edfunGeneral_BAL(ByVal StartStr As String)

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim ftemp As New FileStream((ClientPath & "_Dup"), FileMode.Append)
        Dim Writer As New StreamWriter(ftemp)
        Dim Reader As New StreamReader(_sourceStream)

        Dim LineIn As String

        Do While Reader.Peek > -1
            LineIn = Reader.ReadLine

            ' Under Option Strict Off, the InStr position is used as a Boolean, so any nonzero
            ' position counts as a match.
            If InStr(LineIn, "<TaxPaid>", CompareMethod.Text) Then
                ' The line after <TaxPaid> is consumed here. If it is itself a <TaxPaid> line, it
                ' is not checked as an anchor.
                LineIn = Reader.ReadLine

                If InStr(LineIn, StartStr, CompareMethod.Text) Then
                    Writer.WriteLine(LineIn)
                    Exit Do
                End If
            End If
        Loop

        ' No copy-back follows, so ClientPath keeps its content and _Dup holds the one matched
        ' line.
        Reader.Close()
        Writer.Close()

    End Sub


    ''' <summary>
    ''' Repairs the output of the blanket "&lt;" to "&lt;ZALVERIXForm:" replacement. It must run after
    ''' one of the edfunGeneral_ZALVERIX variants.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX1()

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim ftemp As New FileStream((ClientPath & "_Dup"), FileMode.Append)
        Dim Writer As New StreamWriter(ftemp)
        Dim Reader As New StreamReader(_sourceStream)

        Dim LineIn As String

        Do While Reader.Peek > -1
            LineIn = Reader.ReadLine()

            ' These are exact, case-sensitive comparisons, so the two leading spaces must match
            ' the indentation of the input. The first maps the prefixed closing tag of the file's
            ' own ZALVERIX root to the closing tag of the ITRETURN root written by the earlier
            ' pass. The others give the ZALVERIX4 and ZALVERIX3 elements their form prefixes, e.g.
            ' "  <ZALVERIXForm:ZALVERIX3>" becomes "  <ZALVERIX3FORM:ZALVERIX3>".
            If LineIn = "<ZALVERIXForm:/ZALVERIX>" Then LineIn = "</ITRETURN:ZALVERIX>"
            If LineIn = "  <ZALVERIXForm:ZALVERIX4>" Then LineIn = "  <ZALVERIX4FORM:ZALVERIX4>"
            If LineIn = "  <ZALVERIXForm:/ZALVERIX4>" Then LineIn = "  </ZALVERIX4FORM:ZALVERIX4>"
            If LineIn = "  <ZALVERIXForm:ZALVERIX3>" Then LineIn = "  <ZALVERIX3FORM:ZALVERIX3>"
            If LineIn = "  <ZALVERIXForm:/ZALVERIX3>" Then LineIn = "  </ZALVERIX3FORM:ZALVERIX3>"

            ' And binds tighter than Or. A line is dropped if it contains WTProvision and the year
            ' from the first four characters of GlYear is 2017 or later (e.g. "2018-19" gives
            ' 2018), or if it is a bare "<ZALVERIXForm:>".
            If InStr(LineIn, "WTProvision", CompareMethod.Text) And Val(Mid(GlYear, 1, 4)) >= 2017 Or Trim(LineIn) = "<ZALVERIXForm:>" Then
            Else
                ' The earlier replacement turned "</x>" into "<ZALVERIXForm:/x>". This puts the slash
                ' back in front: "</ZALVERIXForm:x>".
                Writer.WriteLine(Replace(LineIn, "<ZALVERIXForm:/", "</ZALVERIXForm:"))
            End If
        Loop

        ' The reader is closed before CopyTo so that ClientPath is no longer held open.
        Reader.Close()
        Writer.Close()
        Dim FileCopy As FileInfo
        Dim FileTemp As FileInfo

        FileCopy = New FileInfo(ClientPath & "_Dup")
        FileTemp = FileCopy.CopyTo(ClientPath, True)
        FileCopy.Delete()

    End Sub

    ''' <summary>
    ''' Keeps the first line, writes the namespaced root element, and drops the file's own second
    ''' line. Every "&lt;" on each remaining line then gets the ZALVERIXForm prefix.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX()

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim ftemp As New FileStream((ClientPath & "_Dup"), FileMode.Append)
        Dim Writer As New StreamWriter(ftemp)
        Dim Reader As New StreamReader(_sourceStream)

        Dim LineIn As String

        ' The first line is copied before the prefixing loop starts, so its "<" is not prefixed.
        LineIn = Reader.ReadLine
        Writer.WriteLine(LineIn)

        ' This root declares the ITRETURN, ZALVERIX4FORM and ZALVERIXForm prefixes that this pass
        ' and edfunGeneral_ZALVERIX1 produce.
        LineIn = "<ITRETURN:ZALVERIX xmlns=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ZALVERIX4FORM2=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:ZALVERIXForm2=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain.xsd"" > "
        Writer.WriteLine(LineIn)
        ' Reading the second line without writing it leaves the new root as the only root opening
        ' tag.
        LineIn = Reader.ReadLine
        ' Example: "<Name>x</Name>" becomes "<ZALVERIXForm:Name>x<ZALVERIXForm:/Name>", which
        ' edfunGeneral_ZALVERIX1 then turns into "</ZALVERIXForm:Name>".
        Do While Reader.Peek > -1
            LineIn = Reader.ReadLine
            ' Every "<" is prefixed, closing tags included, which is why edfunGeneral_ZALVERIX1 has to
            ' fix them afterwards.
            Writer.WriteLine(Replace(LineIn, "<", "<ZALVERIXForm:"))
        Loop

        Reader.Close()
        Writer.Close()
        Dim FileCopy As FileInfo
        Dim FileTemp As FileInfo

        FileCopy = New FileInfo(ClientPath & "_Dup")
        FileTemp = FileCopy.CopyTo(ClientPath, True)
        FileCopy.Delete()

    End Sub

    ''' <summary>
    ''' Same as edfunGeneral_ZALVERIX, but with the ZALVERIXMain08 schema and the ZALVERIX1 to ZALVERIX4 form
    ''' namespaces.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2008()

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim ftemp As New FileStream((ClientPath & "_Dup"), FileMode.Append)
        Dim Writer As New StreamWriter(ftemp)
        Dim Reader As New StreamReader(_sourceStream)

        Dim LineIn As String

        ' Unlike the 2011 and 2012 variants, this one keeps the file's own first line.
        LineIn = Reader.ReadLine
        Writer.WriteLine(LineIn)

        ' ZALVERIX1FORM through ZALVERIX4FORM are all declared here, but edfunGeneral_ZALVERIX1
        ' rewrites only to the ZALVERIX3 and ZALVERIX4 prefixes.
        LineIn = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain08.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "
        Writer.WriteLine(LineIn)

        ' The second line is discarded so that the root written above takes its place.
        LineIn = Reader.ReadLine
        Do While Reader.Peek > -1
            LineIn = Reader.ReadLine
            Writer.WriteLine(Replace(LineIn, "<", "<ZALVERIXForm:"))
        Loop

        Reader.Close()
        Writer.Close()
        Dim FileCopy As FileInfo
        Dim FileTemp As FileInfo

        FileCopy = New FileInfo(ClientPath & "_Dup")
        FileTemp = FileCopy.CopyTo(ClientPath, True)
        FileCopy.Delete()

    End Sub

    ''' <summary>
    ''' Same as edfunGeneral_ZALVERIX, except the file's first line is replaced by a fixed UTF-8
    ''' declaration. The root element adds the ZALVERIX4S namespace.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2011()

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim ftemp As New FileStream((ClientPath & "_Dup"), FileMode.Append)
        Dim Writer As New StreamWriter(ftemp)
        Dim Reader As New StreamReader(_sourceStream)

        Dim LineIn As String

        ' This read only moves the reader past the first line; its text is never written.
        LineIn = Reader.ReadLine
        LineIn = "<?xml version=""1.0"" encoding=""UTF-8"" ?>"

        Writer.WriteLine(LineIn)

        LineIn = "<ITRETURN:ZALVERIX xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ZALVERIX4SFORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4S"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain11.xsd"">"
        Writer.WriteLine(LineIn)

        ' The second line is skipped here, as in the other variants.
        LineIn = Reader.ReadLine
        Do While Reader.Peek > -1
            LineIn = Reader.ReadLine
            Writer.WriteLine(Replace(LineIn, "<", "<ZALVERIXForm:"))
        Loop

        Reader.Close()
        Writer.Close()
        Dim FileCopy As FileInfo
        Dim FileTemp As FileInfo

        FileCopy = New FileInfo(ClientPath & "_Dup")
        FileTemp = FileCopy.CopyTo(ClientPath, True)
        FileCopy.Delete()

    End Sub

    ''' <summary>
    ''' Same as edfunGeneral_ZALVERIX_2011, but with the ZALVERIXMain12 schema and without ZALVERIX4S.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2012()


        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim ftemp As New FileStream((ClientPath & "_Dup"), FileMode.Append)
        Dim Writer As New StreamWriter(ftemp)
        Dim Reader As New StreamReader(_sourceStream)

        Dim LineIn As String

        LineIn = Reader.ReadLine
        LineIn = "<?xml version=""1.0"" encoding=""UTF-8"" ?>"

        Writer.WriteLine(LineIn)

        LineIn = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain12.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        Writer.WriteLine(LineIn)

        ' No closing root tag is written by this pass. The file's own closing tag becomes
        ' "</ITRETURN:ZALVERIX>" in edfunGeneral_ZALVERIX1, but only when it reads exactly
        ' "</ZALVERIX>" on its own unindented line.
        LineIn = Reader.ReadLine
        Do While Reader.Peek > -1
            LineIn = Reader.ReadLine
            Writer.WriteLine(Replace(LineIn, "<", "<ZALVERIXForm:"))
        Loop

        Reader.Close()
        Writer.Close()
        Dim FileCopy As FileInfo
        Dim FileTemp As FileInfo

        FileCopy = New FileInfo(ClientPath & "_Dup")
        FileTemp = FileCopy.CopyTo(ClientPath, True)
        FileCopy.Delete()

    End Sub


End Class
