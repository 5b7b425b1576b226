' Rewrites the return XML at ClientPath in place, one line at a time. Each method opens the source
' through the form-level stream fs and writes a transformed copy to ClientPath plus "_Dup". It
' then closes both streams, copies the result over the source and deletes the copy. The
' edfunGeneral_ZALVERIX methods, which differ by the suffix in their names, write a fixed XML
' declaration or the source's first line, then a fixed root element, and give every tag the
' ZALVERIXForm: prefix. The 2013 and both 2014 variants also write each DeductUndChapVIA block
' twice, using ComboBox1 as a line buffer. edfunGeneral_PIN adjusts already-prefixed lines
' according to GlYear, so it only matches after one of the prefixing methods has run.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The year tests take the first four characters of GlYear through Val. "2016-17" gives 2016,
    ''' and a value that does not start with digits gives 0, which fails every year test below.
    ''' </summary>
    Private Sub edfunGeneral_PIN()
        ' fs is a form-level field, so this replaces whatever stream it held. The source must
        ' already exist, because FileMode.Open does not create it.
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        ' Append mode means that a _Dup file left from an earlier run would have this output added
        ' to its end, and that combined content is what gets copied back.
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim Line As String
        ' Despite its name, this holds the Section80ID line being moved. Once it is non-empty, no
        ' later Section80ID line is moved.
        Dim Section80GGA As String = ""

        ' Peek returns -1 only at the end of the stream, so every line, including the last, is
        ' read exactly once.
        Do While sr.Peek > -1
            Line = sr.ReadLine
            ' This matches only a whole line that is exactly the prefixed tag holding 0, so it
            ' expects the ZALVERIXForm: prefix the edfunGeneral_ZALVERIX methods add. Replace keeps the
            ' line's indentation.
            If Trim(Line) = "<ZALVERIXForm:PinCode>0</ZALVERIXForm:PinCode>" Then
                sw.WriteLine(Replace(Line, "<ZALVERIXForm:PinCode>0</ZALVERIXForm:PinCode>", "<ZALVERIXForm:PinCode>000000</ZALVERIXForm:PinCode>"))
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2014 And InStr(Line, "<ZALVERIXForm:AmtPaidToNonRes>") <> 0 Then
                If Trim(Line) = "<ZALVERIXForm:AmtPaidToNonRes>0</ZALVERIXForm:AmtPaidToNonRes>" Then
                    If Val(Mid(GlYear, 1, 4)) < 2019 Then sw.WriteLine("<ZALVERIXForm:AnyCompPaidToNonRes>N</ZALVERIXForm:AnyCompPaidToNonRes>")
                Else
                    If Val(Mid(GlYear, 1, 4)) < 2019 Then sw.WriteLine("<ZALVERIXForm:AnyCompPaidToNonRes>Y</ZALVERIXForm:AnyCompPaidToNonRes>")
                End If
                ' The AmtPaidToNonRes line itself is always kept, after any flag. This branch also
                ' skips the section drops below.
                sw.WriteLine(Line)
            Else
                ' From 2013 on, Section80GGA lines are dropped through 2019, and Section80GGB
                ' lines are dropped with no upper year. InStr matches a substring, so opening,
                ' closing and single-line elements all go.
                If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    If InStr(1, Line, "Section80GGA") <> 0 And Val(Mid(GlYear, 1, 4)) < 2020 Then Line = ""
                    If InStr(1, Line, "Section80GGB") <> 0 Then Line = ""
                End If

                ' For 2016-17 and 2017-18 only, the first line containing Section80ID swaps places
                ' with the line after it. The line pulled forward is written at once and bypasses
                ' the PinCode, AmtPaidToNonRes and drop checks.
                If (GlYear = "2017-18" Or GlYear = "2016-17") And Section80GGA = "" Then
                    If InStr(Line, "Section80ID") <> 0 Then
                        Section80GGA = Line
                        Line = sr.ReadLine
                        sw.WriteLine(Line)
                        sw.WriteLine(Section80GGA)
                        Line = ""
                    End If
                End If

                ' Lines emptied above are skipped here. This also drops any blank line that was in
                ' the source.
                If Line <> "" Then sw.WriteLine(Line)
            End If
        Loop

        ' Closing the reader also closes fs, which releases ClientPath so CopyTo can overwrite it.
        ' Closing the writer flushes the buffered output into _Dup before it is copied.
        sr.Close()
        sw.Close()
        ' The copy replaces the source, then the temporary file is deleted.
        Dim FL As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim Flag As System.IO.FileInfo = FL.CopyTo(ClientPath, True)
        FL.Delete()
    End Sub

    ''' <summary>
    ''' Writes the first line as read, then a new root with the namespaces, then every remaining
    ''' line with each tag given the ZALVERIXForm: prefix.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim Line As String

        Line = sr.ReadLine
        sw.WriteLine(Line)
        ' This is the root for the base schema CorpZALVERIXMain.xsd. The year variants differ in schema
        ' file, declared prefixes and XML declaration.
        Line = "<ITRETURN:ZALVERIX xsi:schemaLocation=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain.xsd" & Chr(34)
        Line = Line & " xmlns:ZALVERIXForm = " & Chr(34) & "http://incometaxindiaefiling.gov.in/Corpmaster" & Chr(34)
        Line = Line & " xmlns:ZALVERIX5FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX5" & Chr(34)
        Line = Line & " xmlns:ZALVERIX6FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX6" & Chr(34)
        Line = Line & " xmlns:ZALVERIX8FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX8" & Chr(34)
        Line = Line & " xmlns:ITRETURN = " & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34)
        Line = Line & " xmlns:xsi = " & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & "> "
        sw.WriteLine(Line)

        ' The source's second line is read and discarded, so the root written above takes its
        ' place. The loop then prefixes everything after it.
        Line = sr.ReadLine
        Do While sr.Peek > -1
            Line = sr.ReadLine
            ' Every "<" gets the prefix, closing tags included, so </Name> becomes
            ' <ZALVERIXForm:/Name>. The deduction block matching in the later variants relies on this
            ' exact form.
            sw.WriteLine(Replace(Line, "<", "<ZALVERIXForm:"))
        Loop
        sr.Close()
        sw.Close()
        Dim FL As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim Flag As System.IO.FileInfo = FL.CopyTo(ClientPath, True)
        FL.Delete()
    End Sub

    ''' <summary>
    ''' Same steps as edfunGeneral_ZALVERIX. The only difference is the schema file named in
    ''' schemaLocation, CorpZALVERIXMain08.xsd.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2008()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim Line As String

        Line = sr.ReadLine
        sw.WriteLine(Line)
        Line = "<ITRETURN:ZALVERIX xsi:schemaLocation=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain08.xsd" & Chr(34)
        Line = Line & " xmlns:ZALVERIXForm = " & Chr(34) & "http://incometaxindiaefiling.gov.in/Corpmaster" & Chr(34)
        Line = Line & " xmlns:ZALVERIX5FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX5" & Chr(34)
        Line = Line & " xmlns:ZALVERIX6FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX6" & Chr(34)
        Line = Line & " xmlns:ZALVERIX8FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX8" & Chr(34)
        Line = Line & " xmlns:ITRETURN = " & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34)
        Line = Line & " xmlns:xsi = " & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & "> "
        sw.WriteLine(Line)

        Line = sr.ReadLine
        Do While sr.Peek > -1
            Line = sr.ReadLine
            sw.WriteLine(Replace(Line, "<", "<ZALVERIXForm:"))
        Loop
        sr.Close()
        sw.Close()
        Dim FL As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim Flag As System.IO.FileInfo = FL.CopyTo(ClientPath, True)
        FL.Delete()
    End Sub

    ''' <summary>
    ''' Same steps as edfunGeneral_ZALVERIX, with CorpZALVERIXMain09.xsd as the schema file.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2009()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim Line As String

        Line = sr.ReadLine
        sw.WriteLine(Line)

        Line = "<ITRETURN:ZALVERIX xsi:schemaLocation=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain09.xsd" & Chr(34)
        Line = Line & " xmlns:ZALVERIXForm = " & Chr(34) & "http://incometaxindiaefiling.gov.in/Corpmaster" & Chr(34)
        Line = Line & " xmlns:ZALVERIX5FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX5" & Chr(34)
        Line = Line & " xmlns:ZALVERIX6FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX6" & Chr(34)
        Line = Line & " xmlns:ZALVERIX8FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX8" & Chr(34)
        Line = Line & " xmlns:ITRETURN = " & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34)
        Line = Line & " xmlns:xsi = " & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & "> "
        sw.WriteLine(Line)

        Line = sr.ReadLine
        Do While sr.Peek > -1
            Line = sr.ReadLine
            sw.WriteLine(Replace(Line, "<", "<ZALVERIXForm:"))
        Loop
        sr.Close()
        sw.Close()
        Dim FL As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim Flag As System.IO.FileInfo = FL.CopyTo(ClientPath, True)
        FL.Delete()
    End Sub

    ''' <summary>
    ''' Unlike the earlier variants, the source's first line is read and thrown away and a fixed
    ''' UTF-8 declaration is written instead. The root names CorpZALVERIXMain10.xsd and declares no
    ''' ZALVERIX8FORM prefix.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2010()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim Line As String

        Line = sr.ReadLine
        Line = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>"
        sw.WriteLine(Line)

        Line = "<ITRETURN:ZALVERIX xsi:schemaLocation=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain10.xsd" & Chr(34)
        Line = Line & " xmlns:ZALVERIXForm = " & Chr(34) & "http://incometaxindiaefiling.gov.in/Corpmaster" & Chr(34)
        Line = Line & " xmlns:ZALVERIX5FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX5" & Chr(34)
        Line = Line & " xmlns:ZALVERIX6FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX6" & Chr(34)
        Line = Line & " xmlns:ITRETURN = " & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34)
        Line = Line & " xmlns:xsi = " & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & "> "
        sw.WriteLine(Line)

        Line = sr.ReadLine
        Do While sr.Peek > -1
            Line = sr.ReadLine
            sw.WriteLine(Replace(Line, "<", "<ZALVERIXForm:"))
        Loop
        sr.Close()
        sw.Close()
        Dim FL As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim Flag As System.IO.FileInfo = FL.CopyTo(ClientPath, True)
        FL.Delete()
    End Sub

    ''' <summary>
    ''' Writes a fixed ISO-8859-1 declaration in place of the source's first line. The root names
    ''' CorpZALVERIXMain12.xsd, declares no ZALVERIX8FORM prefix and ends in "&gt;" without the
    ''' trailing space the earlier roots have.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2012()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim Line As String

        Line = sr.ReadLine
        Line = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "ISO-8859-1" & Chr(34) & "?>"
        sw.WriteLine(Line)

        Line = "<ITRETURN:ZALVERIX xsi:schemaLocation=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain12.xsd" & Chr(34)
        Line = Line & " xmlns:ZALVERIXForm =" & Chr(34) & "http://incometaxindiaefiling.gov.in/Corpmaster" & Chr(34)
        Line = Line & " xmlns:ZALVERIX5FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX5" & Chr(34)
        Line = Line & " xmlns:ZALVERIX6FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX6" & Chr(34)
        Line = Line & " xmlns:ITRETURN = " & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34)
        Line = Line & " xmlns:xsi = " & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & ">"
        sw.WriteLine(Line)

        Line = sr.ReadLine
        Do While sr.Peek > -1
            Line = sr.ReadLine
            sw.WriteLine(Replace(Line, "<", "<ZALVERIXForm:"))
        Loop
        sr.Close()
        sw.Close()
        Dim FL As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim Flag As System.IO.FileInfo = FL.CopyTo(ClientPath, True)
        FL.Delete()
    End Sub

    ''' <summary>
    ''' Declaration and root match the 2012 variant except for CorpZALVERIXMain13.xsd. Each
    ''' DeductUndChapVIA block is written twice: once renamed to UsrDeductUndChapVIA, then again
    ''' with its original name.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2013()
        Dim m As Integer
        Dim kk4 As Integer
        Dim kk1 As Integer
        Dim Line As String
        ' ComboBox1 is only a line buffer here. It is cleared once per call, not per block, so it
        ' holds every block line read during this run.
        ComboBox1.Items.Clear()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)

        Line = sr.ReadLine
        Line = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "ISO-8859-1" & Chr(34) & "?>"
        sw.WriteLine(Line)

        Line = "<ITRETURN:ZALVERIX xsi:schemaLocation=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain13.xsd" & Chr(34)
        Line = Line & " xmlns:ZALVERIXForm =" & Chr(34) & "http://incometaxindiaefiling.gov.in/Corpmaster" & Chr(34)
        Line = Line & " xmlns:ZALVERIX5FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX5" & Chr(34)
        Line = Line & " xmlns:ZALVERIX6FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX6" & Chr(34)
        Line = Line & " xmlns:ITRETURN = " & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34)
        Line = Line & " xmlns:xsi = " & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & ">"
        sw.WriteLine(Line)

        Line = sr.ReadLine
        Do While sr.Peek > -1
            Line = sr.ReadLine
            Line = Replace(Line, "<", "<ZALVERIXForm:")
            ' The rename applies to any line containing the substring, not only the block's own
            ' tags. Lines outside a block therefore keep the Usr form in the output. The prefix is
            ' added first, so the opening-tag test below expects both changes.
            Line = Replace(Line, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            ' For example, the source lines "<DeductUndChapVIA>", "<Section80C>100</Section80C>"
            ' and "</DeductUndChapVIA>" come out as the same three lines under UsrDeductUndChapVIA
            ' with ZALVERIXForm: prefixes. They are followed by the same three lines under
            ' DeductUndChapVIA, and then an empty line.
            If Trim(Line) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                Do While sr.Peek > -1
                    ' When the closing tag arrives, the block has been written once under the Usr
                    ' name. It is added to the buffer, and every buffered line, closing tag
                    ' included, is written again with the original name restored.
                    If Trim(Line) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        sw.WriteLine(Line)
                        ComboBox1.Items.Add(Line)
                        For kk1 = 0 To ComboBox1.Items.Count - 1
                            If GlYear = "2017-18" Then
                            End If
                            sw.WriteLine(Replace(ComboBox1.Items.Item(kk1), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
                        ' Clearing Line makes the outer WriteLine emit an empty line right after
                        ' the restored copy.
                        Line = "" : Exit Do
                    End If
                    ' Each block line is written and buffered. The next line then gets the same
                    ' prefix and rename as in the outer loop. If the stream ends before a closing
                    ' tag, this loop stops, the outer loop writes the last line read, and no
                    ' restored copy is written.
                    sw.WriteLine(Line)
                    ComboBox1.Items.Add(Line)
                    Line = sr.ReadLine
                    Line = Replace(Line, "<", "<ZALVERIXForm:")
                    Line = Replace(Line, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                Loop
            End If
            sw.WriteLine(Line)
        Loop
        sr.Close()
        sw.Close()
        Dim FL As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim Flag As System.IO.FileInfo = FL.CopyTo(ClientPath, True)
        FL.Delete()
    End Sub

    ''' <summary>
    ''' Works like the 2013 variant, with two differences. It writes a UTF-8 declaration with
    ''' standalone="no" and a shorter root. Some deduction lines are also kept out of the Usr copy
    ''' so that they appear only in the restored copy.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2014()
        Dim m As Integer
        Dim kk4 As Integer
        Dim kk1 As Integer
        Dim Line As String
        ComboBox1.Items.Clear()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)

        Line = sr.ReadLine
        Line = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "ISO-8859-1" & Chr(34) & "?>"
        Line = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & " standalone=" & Chr(34) & "no" & Chr(34) & " ?>"
        sw.WriteLine(Line)

        Line = "<ITRETURN:ZALVERIX xsi:schemaLocation=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain13.xsd" & Chr(34)
        Line = Line & " xmlns:ZALVERIXForm =" & Chr(34) & "http://incometaxindiaefiling.gov.in/Corpmaster" & Chr(34)
        Line = Line & " xmlns:ZALVERIX5FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX5" & Chr(34)
        Line = Line & " xmlns:ZALVERIX6FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX6" & Chr(34)
        Line = Line & " xmlns:ITRETURN = " & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34)
        Line = Line & " xmlns:xsi = " & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & ">"
        ' The root written declares only ITRETURN, ZALVERIX5FORM, ZALVERIXForm and xsi, with no
        ' schemaLocation.
        Line = "<ITRETURN:ZALVERIX xmlns:ITRETURN=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34)
        Line = Line & " xmlns:ZALVERIX5FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX5" & Chr(34)
        Line = Line & " xmlns:ZALVERIXForm=" & Chr(34) & "http://incometaxindiaefiling.gov.in/Corpmaster" & Chr(34)
        Line = Line & " xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & ">"
        sw.WriteLine(Line)

        Line = sr.ReadLine
        Do While sr.Peek > -1
            Line = sr.ReadLine
            Line = Replace(Line, "<", "<ZALVERIXForm:")
            Dim Decate As String = ""
            Line = Replace(Line, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            If Trim(Line) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                Do While sr.Peek > -1
                    If Trim(Line) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        sw.WriteLine(Line)
                        ComboBox1.Items.Add(Line)
                        For kk1 = 0 To ComboBox1.Items.Count - 1
                            sw.WriteLine(Replace(ComboBox1.Items.Item(kk1), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
                        Line = "" : Exit Do
                    End If
                    sw.WriteLine(Line)
                    ComboBox1.Items.Add(Line)
                    ' After each block line is written, the following lines that pass the test go
                    ' only into the buffer. The first line that fails the test leaves this loop
                    ' and is handled as an ordinary block line.
                    Do
                        Line = sr.ReadLine
                        Line = Replace(Line, "<", "<ZALVERIXForm:")
                        ' In VB, And binds tighter than Or, so the test is (Section80JJA> or
                        ' (Section80P and GLSTATUS not 4)) and year at least 2014. With GlYear
                        ' "2014-15" and GLSTATUS 4, a Section80JJA line is held back, but a
                        ' Section80P line appears in both copies. With any other GLSTATUS, both
                        ' are held back.
                        If (InStr(Line, "Section80JJA>") <> 0 Or InStr(Line, "Section80P") <> 0 _
                            And Not GLSTATUS = 4) And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                            ComboBox1.Items.Add(Line)
                        Else
                            Exit Do
                        End If
                    Loop
                    ' Only the line that failed the test gets the Usr rename. Held lines are
                    ' buffered without it, which leaves their restored-copy form unchanged because
                    ' that copy maps Usr back anyway.
                    Line = Replace(Line, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                Loop
            End If
            sw.WriteLine(Line)
        Loop
        sr.Close()
        sw.Close()
        Dim FL As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim Flag As System.IO.FileInfo = FL.CopyTo(ClientPath, True)
        FL.Delete()
    End Sub


    ''' <summary>
    ''' Same as the 2014 variant, but it accepts input that already carries the ZALVERIXForm: prefix.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2014_Update()
        Dim m As Integer
        Dim kk4 As Integer
        Dim kk1 As Integer
        Dim Line As String
        ComboBox1.Items.Clear()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)

        Line = sr.ReadLine
        Line = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "ISO-8859-1" & Chr(34) & "?>"
        Line = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & " standalone=" & Chr(34) & "no" & Chr(34) & " ?>"
        sw.WriteLine(Line)

        ' The root is the same as the one the 2014 variant finally writes. The existing prefix
        ' collapsing below is the only change from that variant.
        Line = "<ITRETURN:ZALVERIX xmlns:ITRETURN=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34)
        Line = Line & " xmlns:ZALVERIX5FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX5" & Chr(34)
        Line = Line & " xmlns:ZALVERIXForm=" & Chr(34) & "http://incometaxindiaefiling.gov.in/Corpmaster" & Chr(34)
        Line = Line & " xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & ">"
        sw.WriteLine(Line)

        Line = sr.ReadLine
        Do While sr.Peek > -1
            Line = sr.ReadLine
            Line = Replace(Line, "<", "<ZALVERIXForm:")
            ' Collapses a prefix the source already had. <ZALVERIXForm:Name> becomes
            ' <ZALVERIXForm:ZALVERIXForm:Name> and then <ZALVERIXForm:Name> again. </ZALVERIXForm:Name> comes out as
            ' </ZALVERIXForm:Name>. Unprefixed closing tags still come out as <ZALVERIXForm:/Name>.
            Line = Replace(Line, "<ZALVERIXForm:ZALVERIXForm:", "<ZALVERIXForm:")
            Line = Replace(Line, "<ZALVERIXForm:/ZALVERIXForm:", "</ZALVERIXForm:")
            Dim Decate As String = ""
            Line = Replace(Line, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            If Trim(Line) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                Do While sr.Peek > -1
                    ' The block end is recognised only as <ZALVERIXForm:/UsrDeductUndChapVIA>, which is
                    ' what an unprefixed closing tag turns into. The source closing tag must
                    ' therefore lack the ZALVERIXForm prefix.
                    If Trim(Line) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        sw.WriteLine(Line)
                        ComboBox1.Items.Add(Line)
                        For kk1 = 0 To ComboBox1.Items.Count - 1
                            sw.WriteLine(Replace(ComboBox1.Items.Item(kk1), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
                        Line = "" : Exit Do
                    End If
                    sw.WriteLine(Line)
                    ComboBox1.Items.Add(Line)
                    ' The held-back lines get the same prefix collapsing as the outer loop. This
                    ' lets the Section80JJA and Section80P tests, and the buffered copy, see the
                    ' same tag forms.
                    Do
                        Line = sr.ReadLine
                        Line = Replace(Line, "<", "<ZALVERIXForm:")
                        Line = Replace(Line, "<ZALVERIXForm:ZALVERIXForm:", "<ZALVERIXForm:")
                        Line = Replace(Line, "<ZALVERIXForm:/ZALVERIXForm:", "</ZALVERIXForm:")
                        ' Same grouping as in the 2014 variant. Matching lines go only into the
                        ' buffer and so appear only in the restored DeductUndChapVIA copy.
                        If (InStr(Line, "Section80JJA>") <> 0 Or InStr(Line, "Section80P") <> 0 _
                            And Not GLSTATUS = 4) And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                            ComboBox1.Items.Add(Line)
                        Else
                            Exit Do
                        End If
                    Loop
                    Line = Replace(Line, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                Loop
            End If
            sw.WriteLine(Line)
        Loop
        sr.Close()
        sw.Close()
        Dim FL As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim Flag As System.IO.FileInfo = FL.CopyTo(ClientPath, True)
        FL.Delete()
    End Sub

    ''' <summary>
    ''' Writes a fixed UTF-8 declaration in place of the source's first line. The root lists the
    ''' namespace declarations first and puts schemaLocation last, giving a full file path for
    ''' CorpZALVERIXMain11.xsd and no ZALVERIX8FORM prefix. Tag prefixing is the same as in
    ''' edfunGeneral_ZALVERIX.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2011()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim Line As String

        Line = sr.ReadLine
        Line = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>"
        sw.WriteLine(Line)

        Line = "<ITRETURN:ZALVERIX xmlns:ZALVERIXForm =" & Chr(34) & "http://incometaxindiaefiling.gov.in/Corpmaster" & Chr(34)
        Line = Line & " xmlns:ZALVERIX5FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX5" & Chr(34)
        Line = Line & " xmlns:ZALVERIX6FORM = " & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX6" & Chr(34)
        Line = Line & " xmlns:ITRETURN = " & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34)
        Line = Line & " xmlns:xsi = " & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34)
        Line = Line & " xsi:schemaLocation=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & " C:\u01\itportal\zalverix\schema\AY11-12\CorpZALVERIXMain11.xsd" & Chr(34) & ">"
        sw.WriteLine(Line)

        ' As in the other plain variants, the source's second line is dropped here, and the new
        ' root stands in for it.
        Line = sr.ReadLine
        Do While sr.Peek > -1
            Line = sr.ReadLine
            sw.WriteLine(Replace(Line, "<", "<ZALVERIXForm:"))
        Loop
        sr.Close()
        sw.Close()
        Dim FL As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim Flag As System.IO.FileInfo = FL.CopyTo(ClientPath, True)
        FL.Delete()
    End Sub

End Class
