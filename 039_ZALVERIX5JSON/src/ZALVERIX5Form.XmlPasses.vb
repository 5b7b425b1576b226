' Rewrites an XML file at ClientPath line by line through a sibling file whose path is ClientPath
' plus _Dup. An in-place pass reads ClientPath through the shared _sourceStream field, appends its
' output to the sibling, closes both streams, copies the sibling over ClientPath and deletes it,
' so the next pass starts from an empty sibling. The dated passes differ in the declaration and
' root they write, and the 2013 and 2014 passes also emit a DeductUndChapVIA block twice, buffered
' in ComboBox1. EditXmlFile starts the sibling afresh, and edfunGeneral_OTNew, Fill92E and
' Fill_Bus_2019 append to it; none of these four copy it back. Database rows come through
' OpenByCode, keyed by Glcode.
Imports System.IO

Partial Public Class ZALVERIX5Form
    Inherits Form

    ''' <summary>
    ''' ComboBox1 serves the 2013 and 2014 passes as a list of buffered lines; each of those passes
    ''' clears it on entry, and it must already hold an instance when they run.
    ''' </summary>
    Friend WithEvents ComboBox1 As ComboBox

    ''' <summary>
    ''' Rewrites ClientPath in place. It keeps the first line, writes a new root element with the
    ''' namespace declarations, and drops the input's own root line. Then it prefixes every "&lt;"
    ''' on the remaining lines with ZALVERIXForm:. The dated variants differ in the schema named, and
    ''' from 2010 on they write a fixed XML declaration instead of the input's first line.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX()
        ' FileMode.Open throws if ClientPath is missing. Each pass reassigns the shared
        ' _sourceStream field, so a pass must close its reader, and with it this stream, before
        ' the file can be overwritten or reopened.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        ' Append creates the sibling when it is absent; if one is left over, the new lines land
        ' after its old content and all of it is copied over ClientPath at the end.
        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim strWriter As New StreamWriter(FSDup)
        Dim strReader As New StreamReader(_sourceStream)

        Dim TextLine As String

        ' The first input line is passed through unchanged, so it must already be the declaration
        ' the output needs.
        TextLine = strReader.ReadLine

        strWriter.WriteLine(TextLine)

        ' The ZALVERIXForm prefix declared on this root is the one the loop puts on every tag, so
        ' the two strings must change together.
        TextLine = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain.xsd"" xmlns:ZALVERIXForm = ""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ZALVERIX8FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX8"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "

        strWriter.WriteLine(TextLine)

        ' This assumes the input root sits alone on the second line; anything else on that line is
        ' dropped with it.
        TextLine = strReader.ReadLine

        ' Peek gives -1 at end of stream, so the loop stops after the last line; an input of
        ' exactly two lines yields only the passed-through first line and the new root.
        Do While strReader.Peek > -1

            TextLine = strReader.ReadLine

            ' Replace works on raw text, so every "<" on the line gets the prefix, whether it
            ' opens a tag, a comment or a processing instruction.
            strWriter.WriteLine(Replace(TextLine, "<", "<ZALVERIXForm:"))

        Loop

        ' Closing the writer flushes its buffer into the sibling, and closing the reader releases
        ' ClientPath; both must happen before CopyTo, or the copy misses the tail or cannot
        ' overwrite the still-open file.
        strReader.Close()
        strWriter.Close()

        Dim flInfo As New FileInfo(ClientPath & "_dup")
        ' Overwrite True replaces ClientPath; deleting the sibling afterwards keeps the next
        ' Append-mode pass from adding to this output.
        Dim DCopyInfo As FileInfo = flInfo.CopyTo(ClientPath, True)
        flInfo.Delete()

    End Sub

    ''' <summary>
    ''' Identical to edfunGeneral_ZALVERIX except that the root's schemaLocation names the 08 main
    ''' schema.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2008()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim strWriter As New StreamWriter(FSDup)
        Dim strReader As New StreamReader(_sourceStream)

        Dim TextLine As String

        TextLine = strReader.ReadLine

        strWriter.WriteLine(TextLine)

        TextLine = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain08.xsd"" xmlns:ZALVERIXForm = ""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ZALVERIX8FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX8"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "

        strWriter.WriteLine(TextLine)

        TextLine = strReader.ReadLine

        Do While strReader.Peek > -1

            TextLine = strReader.ReadLine

            strWriter.WriteLine(Replace(TextLine, "<", "<ZALVERIXForm:"))

        Loop

        strReader.Close()
        strWriter.Close()

        Dim flInfo As New FileInfo(ClientPath & "_dup")
        Dim DCopyInfo As FileInfo = flInfo.CopyTo(ClientPath, True)
        flInfo.Delete()

    End Sub
    ''' <summary>
    ''' Identical to edfunGeneral_ZALVERIX except that the root's schemaLocation names the 09 main
    ''' schema.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2009()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim strWriter As New StreamWriter(FSDup)
        Dim strReader As New StreamReader(_sourceStream)

        Dim TextLine As String

        TextLine = strReader.ReadLine

        strWriter.WriteLine(TextLine)

        TextLine = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain09.xsd"" xmlns:ZALVERIXForm = ""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ZALVERIX8FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX8"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "

        strWriter.WriteLine(TextLine)

        TextLine = strReader.ReadLine

        Do While strReader.Peek > -1

            TextLine = strReader.ReadLine

            strWriter.WriteLine(Replace(TextLine, "<", "<ZALVERIXForm:"))

        Loop

        strReader.Close()
        strWriter.Close()

        Dim flInfo As New FileInfo(ClientPath & "_dup")
        Dim DCopyInfo As FileInfo = flInfo.CopyTo(ClientPath, True)
        flInfo.Delete()

    End Sub

    ''' <summary>
    ''' The root here names the 10 schema and, unlike the 2008 and 2009 roots, declares no
    ''' ZALVERIX8FORM prefix.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2010()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim strWriter As New StreamWriter(FSDup)
        Dim strReader As New StreamReader(_sourceStream)

        Dim TextLine As String

        TextLine = strReader.ReadLine

        TextLine = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain10.xsd"" xmlns:ZALVERIXForm = ""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "

        strWriter.WriteLine(TextLine)

        TextLine = strReader.ReadLine

        Do While strReader.Peek > -1

            TextLine = strReader.ReadLine

            strWriter.WriteLine(Replace(TextLine, "<", "<ZALVERIXForm:"))

        Loop

        strReader.Close()
        strWriter.Close()

        Dim flInfo As New FileInfo(ClientPath & "_dup")
        Dim DCopyInfo As FileInfo = flInfo.CopyTo(ClientPath, True)
        flInfo.Delete()

    End Sub
    ''' <summary>
    ''' As the 2010 pass, but the declaration states ISO-8859-1 encoding and the root names the 12
    ''' schema.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2012()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim strWriter As New StreamWriter(FSDup)
        Dim strReader As New StreamReader(_sourceStream)

        Dim TextLine As String

        TextLine = strReader.ReadLine

        TextLine = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain12.xsd"" xmlns:ZALVERIXForm =""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"">"
        strWriter.WriteLine(TextLine)

        TextLine = strReader.ReadLine

        Do While strReader.Peek > -1

            TextLine = strReader.ReadLine

            strWriter.WriteLine(Replace(TextLine, "<", "<ZALVERIXForm:"))

        Loop

        strReader.Close()
        strWriter.Close()

        Dim flInfo As New FileInfo(ClientPath & "_dup")
        Dim DCopyInfo As FileInfo = flInfo.CopyTo(ClientPath, True)
        flInfo.Delete()

    End Sub
    ''' <summary>
    ''' As the 2012 pass with the 13 schema, plus the DeductUndChapVIA duplication described at its
    ''' loop; clearing ComboBox1 first keeps lines buffered by an earlier call out of this file.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2013()
        ComboBox1.Items.Clear()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim strWriter As New StreamWriter(FSDup)
        Dim strReader As New StreamReader(_sourceStream)

        Dim TextLine As String

        TextLine = strReader.ReadLine
        TextLine = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        strWriter.WriteLine(TextLine)


        TextLine = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain13.xsd"" xmlns:ZALVERIXForm =""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"">"
        strWriter.WriteLine(TextLine)

        TextLine = strReader.ReadLine

        ' Each remaining line gets every "<" prefixed, so closing tags come out as
        ' "<ZALVERIXForm:/Name>". Lines of a DeductUndChapVIA block are written renamed to
        ' UsrDeductUndChapVIA and also buffered in ComboBox1. At the closing tag the buffer is
        ' written again with the original name, so the block appears twice, Usr form first. GoTo
        ' 11 resumes reading so the closing tag is not written again by the outer WriteLine. The
        ' rename applies to every line, so any element whose name contains DeductUndChapVIA is
        ' written in Usr form. The buffer is cleared only on entry, so a second block would repeat
        ' the first one too. If the input ends before the closing tag, the copy is never written.
        Do While strReader.Peek > -1
11:         TextLine = strReader.ReadLine

12:         TextLine = Replace(TextLine, "<", "<ZALVERIXForm:")
13:         TextLine = Replace(TextLine, "DeductUndChapVIA", "UsrDeductUndChapVIA")

14:         If Trim(TextLine) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
15:             Do While strReader.Peek > -1
16:                 If Trim(TextLine) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
17:                     strWriter.WriteLine(TextLine)
18:                     ComboBox1.Items.Add(TextLine)
19:                     For i = 0 To ComboBox1.Items.Count - 1
21:                         strWriter.WriteLine(Replace(ComboBox1.Items(i), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
22:                     GoTo 11
23:                 Else
24:                     strWriter.WriteLine(TextLine)
25:                     ComboBox1.Items.Add(TextLine)
26:                     TextLine = strReader.ReadLine
27:                     TextLine = Replace(TextLine, "<", "<ZALVERIXForm:")
28:                     TextLine = Replace(TextLine, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                    End If
                Loop
            End If
            ' Reached for lines outside a block, and also when the inner loop ends at end of
            ' input. That loop tests Peek before examining the line it has just read, so if a
            ' block's closing tag is the last input line it is written here once and the second
            ' copy is never emitted.
            strWriter.WriteLine(TextLine)
        Loop

        strReader.Close()
        strWriter.Close()

        Dim flInfo As New FileInfo(ClientPath & "_dup")
        Dim DCopyInfo As FileInfo = flInfo.CopyTo(ClientPath, True)
        flInfo.Delete()

    End Sub
    ''' <summary>
    ''' Writes a UTF-8 declaration marked standalone="no" and a root without schemaLocation, then
    ''' runs the 2013 loop with a filter that keeps certain Section80 lines out of the Usr copy.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2014()
        ComboBox1.Items.Clear()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim strWriter As New StreamWriter(FSDup)
        Dim strReader As New StreamReader(_sourceStream)

        Dim TextLine As String
        TextLine = strReader.ReadLine
        TextLine = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        TextLine = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?>"
        strWriter.WriteLine(TextLine)


        TextLine = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpZALVERIXMain13.xsd"" xmlns:ZALVERIXForm =""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"">"
        ' The root written declares ITRETURN, ZALVERIX5FORM, ZALVERIXForm and xsi; ZALVERIXForm
        ' must stay because the loop prefixes every tag with it.
        TextLine = "<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX5FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        strWriter.WriteLine(TextLine)

        TextLine = strReader.ReadLine

        ' Same two-copy scheme as edfunGeneral_ZALVERIX_2013, plus the Section80 filter below.
        Do While strReader.Peek > -1
11:         TextLine = strReader.ReadLine

12:         TextLine = Replace(TextLine, "<", "<ZALVERIXForm:")
13:         TextLine = Replace(TextLine, "DeductUndChapVIA", "UsrDeductUndChapVIA")

14:         If Trim(TextLine) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
15:             Do While strReader.Peek > -1
16:                 If Trim(TextLine) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
17:                     strWriter.WriteLine(TextLine)
18:                     ComboBox1.Items.Add(TextLine)
19:                     For i = 0 To ComboBox1.Items.Count - 1

21:                         strWriter.WriteLine(Replace(ComboBox1.Items(i), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
22:                     GoTo 11
23:                 Else
24:                     strWriter.WriteLine(TextLine)
25:                     ComboBox1.Items.Add(TextLine)

26:                     Do
27:                         TextLine = strReader.ReadLine
28:                         TextLine = Replace(TextLine, "<", "<ZALVERIXForm:")
                            ' And binds tighter than Or, so the test reads: (line has
                            ' "Section80JJA>" or (line has "Section80P" and GLSTATUS <> 4)) and
                            ' GlYear starts with 2014 or later. Matching lines stay in this Do and
                            ' are buffered without being written, so they appear only in the
                            ' second copy. Example: with GlYear "2015-16" and GLSTATUS 2 a
                            ' Section80P line is held back; with GLSTATUS 4 only Section80JJA>
                            ' lines are. The trailing ">" means a name such as Section80JJAA does
                            ' not match, while any name starting with Section80P does. At end of
                            ' input ReadLine gives Nothing, InStr finds nothing and the Do exits.
                            If Not ((InStr(TextLine, "Section80JJA>") <> 0 Or InStr(TextLine, "Section80P") <> 0 And GLSTATUS <> 4) And Val(Mid(GlYear, 1, 4)) >= 2014) Then
                                Exit Do
                            End If
29:                         ComboBox1.Items.Add(TextLine)
                        Loop


30:                     TextLine = Replace(TextLine, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                    End If
                Loop
            End If
            ' As at the 2013 loop's final write, this takes the last-read line when input ends
            ' inside a block, so a closing tag on the last input line suppresses the second copy.
            strWriter.WriteLine(TextLine)
        Loop

        strReader.Close()
        strWriter.Close()

        Dim flInfo As New FileInfo(ClientPath & "_dup")
        Dim DCopyInfo As FileInfo = flInfo.CopyTo(ClientPath, True)
        flInfo.Delete()

    End Sub
    ''' <summary>
    ''' Same plain prefixing loop as the 2008 pass, with a fixed UTF-8 declaration and a root that
    ''' lists the namespace declarations before schemaLocation, naming the 11 schema by a local file
    ''' path.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2011()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim strWriter As New StreamWriter(FSDup)
        Dim strReader As New StreamReader(_sourceStream)

        Dim TextLine As String

        TextLine = strReader.ReadLine

        TextLine = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ITRETURN:ZALVERIX xmlns:ZALVERIXForm =""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX5FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX5"" xmlns:ZALVERIX6FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX6"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main C:\u01\itportal\zalverix\schema\AY11-12\CorpZALVERIXMain11.xsd"">"

        strWriter.WriteLine(TextLine)

        TextLine = strReader.ReadLine

        Do While strReader.Peek > -1

            TextLine = strReader.ReadLine

            strWriter.WriteLine(Replace(TextLine, "<", "<ZALVERIXForm:"))

        Loop

        strReader.Close()
        strWriter.Close()

        Dim flInfo As New FileInfo(ClientPath & "_dup")
        Dim DCopyInfo As FileInfo = flInfo.CopyTo(ClientPath, True)
        flInfo.Delete()

    End Sub
    ''' <summary>
    ''' Cleans a data-set export in place through a freshly created sibling: renames NewDataSet,
    ''' strips two default-namespace attributes and cuts the time part from lines holding T00:00:00,
    ''' then copies the result over ClientPath.
    ''' </summary>
    Private Sub RemoveRows_Xml()


        Dim objFStream As FileStream
        Dim strReader As StreamReader


        objFStream = New FileStream(ClientPath, FileMode.Open)
        Dim flInfo As New FileInfo(ClientPath & "_dup")
        ' CreateNew throws when the file exists, so a leftover sibling is deleted first; flInfo is
        ' kept for the copy-back at the end, which works by path even though the file is created
        ' after this object.
        If flInfo.Exists Then
            flInfo.Delete()
        End If
        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.CreateNew)

        Dim strWriter As New StreamWriter(FSDup)


        strReader = New StreamReader(objFStream)

        Dim TextLine As String
        Dim FF As Integer
        Dim GG As Integer
        ' Each attribute string is removed whole with its quotes; the space before it stays, so
        ' for example <Form xmlns="..."> becomes <Form >.
        Dim RemStr1 As String = "xmlns=""http://incometaxindiaefiling.gov.in/ZALVERIX5"""
        Dim RemStr2 As String = "xmlns=""http://incometaxindiaefiling.gov.in/Corpmaster"""
        Do While strReader.Peek > -1
            TextLine = strReader.ReadLine

            ' Every occurrence on the line is renamed, so an opening tag with attributes and the
            ' closing tag both come out as ZALVERIX.
            If InStr(TextLine, "NewDataSet", vbTextCompare) <> 0 Then
                TextLine = Replace(TextLine, "NewDataSet", "ZALVERIX")
            End If

            If (TextLine = "<NewDataSet>" Or TextLine = "</NewDataSet>") = True Then
            Else
                If InStr(TextLine, RemStr1, vbTextCompare) <> 0 Then
                    TextLine = Replace(TextLine, RemStr1, "")
                End If

                If InStr(TextLine, RemStr2, vbTextCompare) <> 0 Then
                    TextLine = Replace(TextLine, RemStr2, "")
                End If

                If InStr(TextLine, "NewDataSet", vbTextCompare) <> 0 Then
                    TextLine = Replace(TextLine, "NewDataSet ", "ITRETURN:ZALVERIX")
                End If

                '*** Remove T00:00:00 ***
                If InStr(TextLine, "T00:00:00", vbTextCompare) <> 0 Then
                    ' The cut runs from the first "T00:" to the next "<". Example:
                    ' <Dt>YYYY-MM-DDT00:00:00+05:30</Dt> becomes <Dt>YYYY-MM-DD</Dt>, so any zone
                    ' offset goes too.
                    FF = InStr(TextLine, "T00:", vbTextCompare)
                    ' GG is 0 when no "<" follows, and Mid rejects a start of 0, so a matched line
                    ' must carry its closing tag.
                    GG = InStr(FF, TextLine, "<", vbTextCompare)
                    TextLine = Mid(TextLine, 1, FF - 1) & Mid(TextLine, GG)
                    strWriter.WriteLine(TextLine)
                Else
                    strWriter.WriteLine(TextLine)
                End If
                '*** End Remove T00:00:00 ***

            End If
        Loop

        strReader.Close()
        strWriter.Close()

        ' Both streams are closed above, so the sibling can replace ClientPath; deleting it leaves
        ' no leftover for the next pass.
        Dim flInfo1 As FileInfo = flInfo.CopyTo(ClientPath, True)
        flInfo.Delete()
    End Sub
    ''' <summary>
    ''' Starts the sibling afresh with the input lines up to and including the first one containing
    ''' &lt;OrgFirmInfo&gt; in any letter case; if none does, the whole input is copied. ClientPath
    ''' is not rewritten, and the sibling stays in place for the Append-mode writers.
    ''' </summary>
    Private Sub EditXmlFile()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim flInfo As New FileInfo(ClientPath & "_dup")

        If flInfo.Exists Then
            flInfo.Delete()
        End If

        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.CreateNew)

        Dim strWriter As New StreamWriter(FSDup)
        Dim strReader As New StreamReader(_sourceStream)

        Dim TextLine As String

        Do While strReader.Peek > -1

            TextLine = strReader.ReadLine
            If InStr(TextLine, "<OrgFirmInfo>", vbTextCompare) <> 0 Then
                strWriter.WriteLine(TextLine)
                Exit Do
            Else
                strWriter.WriteLine(TextLine)
            End If


        Loop


        ' Closing the writer flushes the copied lines into the sibling; closing the reader
        ' releases ClientPath for later passes.
        strReader.Close()
        strWriter.Close()



    End Sub

    ''' <summary>
    ''' Appends to the sibling a run of input lines starting at the first line containing StartStr
    ''' in any letter case and ending before a stop tag. Example: with StartStr "X" and lines "A",
    ''' "X1", "B", "&lt;Deductions&gt;", "C", it writes "X1" and "B".
    ''' </summary>
    Private Sub edfunGeneral_OTNew(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim strWriter As New StreamWriter(FSDup)
        Dim strReader As New StreamReader(_sourceStream)

        Dim TextLine As String


        Dim SSS As Boolean
        SSS = False

        Do While strReader.Peek > -1

            TextLine = strReader.ReadLine

            ' Stop tags are compared after trimming and are not written; they are tested before
            ' the start search, so a stop tag ahead of StartStr ends the pass with nothing
            ' written.
            If Trim(TextLine) = "<Deductions>" Then
                Exit Do
            End If

            ' Val of GlYear's first four characters gives its year, e.g. "2014-15" gives 2014, so
            ' this stop applies from 2014; for earlier years the line is handled like any other.
            If Trim(TextLine) = "<IncChargblSplRateOS>" And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Exit Do
            End If

            ' SSS latches once the start line is written, so later lines are copied without
            ' testing StartStr again.
            If SSS = True Then

            Else
                If InStr(TextLine, StartStr, vbTextCompare) = 0 Then

                    Continue Do
                End If
            End If

            strWriter.WriteLine(TextLine)
            SSS = True

        Loop


        strReader.Close()
        strWriter.Close()

    End Sub

    ''' <summary>
    ''' Opens RecSet on Sql through the shared connection con, binding Trim(Glcode) to the
    ''' statement's "?" as a varchar input of up to 255 characters; Sql must hold exactly one
    ''' placeholder, matching the single parameter appended.
    ''' </summary>
    Private Sub OpenByCode(ByVal RecSet As ADODB.Recordset, ByVal Sql As String)
        Dim Cmd As New ADODB.Command
        Cmd.ActiveConnection = con
        Cmd.CommandText = Sql
        Cmd.Parameters.Append(Cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        ' A static cursor gives RecordCount a real count, which the callers test before reading; a
        ' forward-only cursor would report -1.
        RecSet.Open(Cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
    End Sub

    ''' <summary>
    ''' Appends an AuditDetails92E element to the sibling from the first D_92E efile row for Glcode
    ''' when GlYear starts with 2017 or later; otherwise nothing is added.
    ''' </summary>
    Private Sub Fill92E()

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim strWriter As New StreamWriter(FSDup)
        Dim strReader As New StreamReader(_sourceStream)

        '*** Do not make changes below ***
        Dim RecSet As New ADODB.Recordset
        OpenByCode(RecSet, "select * from efile where code = ? and type = 'D_92E'")

        If RecSet.RecordCount > 0 Then
            RecSet.MoveFirst()

            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                strWriter.WriteLine("<AuditDetails92E>")
                ' txt1 is read by position as a dd/mm/yyyy string: characters 7-10, 4-5 and 1-2
                ' are reordered into yyyy-mm-dd, whatever the separator.
                strWriter.WriteLine("<DateOfAudit>" & Mid(RecSet.Fields("txt1").Value, 7, 4) & "-" & Mid(RecSet.Fields("txt1").Value, 4, 2) & "-" & Mid(RecSet.Fields("txt1").Value, 1, 2) & "</DateOfAudit>")

                strWriter.WriteLine("</AuditDetails92E>")
            End If
        End If

        RecSet.Close()

        strReader.Close()
        strWriter.Close()


    End Sub
    ''' <summary>
    ''' Appends a profit total and its 44AD, 44ADA and 44AE parts to the sibling, with every other
    ''' listed section written as 0; the values come from the F4S row of ret_DEP1 and the VEHTN rows
    ''' of efile for Glcode.
    ''' </summary>
    Private Sub Fill_Bus_2019()

        Dim Pro9 As Double = 0
        Dim Pro14 As Double = 0
        Dim Pro15 As Double = 0
        Dim Pro20 As Double = 0

        Dim FSDup As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim strWriter As New StreamWriter(FSDup)

        '*** Do not make changes below ***

        Dim TextLine As String = ""
        Dim RecSet As New ADODB.Recordset
        ' A client-side cursor gives RecordCount a real count, which the checks below rely on.
        RecSet.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        OpenByCode(RecSet, "select * from ret_DEP1 where code = ? AND D_TYPE='F4S'")

        If RecSet.RecordCount > 0 Then
            ' Appending "" turns a Null field into an empty string, which Val reads as 0; fig_10
            ' is negated to give Pro9 its starting value.
            Pro9 = Val((RecSet.Fields("fig_10").Value) & "") * -1
            Pro15 = Val((RecSet.Fields("fig_2").Value) & "")
            Pro20 = Val((RecSet.Fields("grp").Value) & "")

        End If
        RecSet.Close()

        OpenByCode(RecSet, "select * from efile where code = ? AND TYPE='VEHTN'")

        ' With VEHTN rows their txt5 values add to Pro9; with none, Pro9 is reset to 0, dropping
        ' the negated fig_10 too. Example: fig_10 2000 and txt5 values 15000 and 9000 give Pro9 =
        ' -2000 + 24000 = 22000.
        If RecSet.RecordCount > 0 Then
            RecSet.MoveFirst()
            While RecSet.EOF = False
                Pro9 += Val((RecSet.Fields("txt5").Value) & "")
                RecSet.MoveNext()
            End While
        Else
            Pro9 = 0
        End If

        RecSet.Close()

        ' Continuing the example, fig_2 50000 and grp 8000 give Pro14 = 50000 + 22000 + 8000 =
        ' 80000.
        Pro14 = Pro15 + Pro9 + Pro20

        ' The total is written ahead of ProfitLossInclRefrdSec, which then lists Pro15, Pro20 and
        ' Pro9 as its three nonzero parts, so those three tags add up to this value.
        TextLine = "<PLUs44sChapXIIGOthrUs115B>" & Pro14 & "</PLUs44sChapXIIGOthrUs115B>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitLossInclRefrdSec>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitLossUs44AD>" & Pro15 & "</ProfitLossUs44AD>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitLossUs44ADA>" & Pro20 & "</ProfitLossUs44ADA>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitLossUs44AE>" & Pro9 & "</ProfitLossUs44AE>"
        strWriter.WriteLine(TextLine)

        ' The remaining sections, and the ProfitFrmActCvrd block below, are fixed at 0 regardless
        ' of the data.
        TextLine = "<ProfitLossUs44B>0</ProfitLossUs44B>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitLossUs44BB>0</ProfitLossUs44BB>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitLossUs44BBA>0</ProfitLossUs44BBA>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitLossUs44BBB>0</ProfitLossUs44BBB>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitLossUs44D>0</ProfitLossUs44D>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitLossUs44DA>0</ProfitLossUs44DA>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitLossUs44DB>0</ProfitLossUs44DB>"
        strWriter.WriteLine(TextLine)

        TextLine = "<FirstSchITActOthr115B>0</FirstSchITActOthr115B>"
        strWriter.WriteLine(TextLine)

        TextLine = "</ProfitLossInclRefrdSec>"
        strWriter.WriteLine(TextLine)

        TextLine = "<PLUs44sChapXIIGUs115B>0</PLUs44sChapXIIGUs115B>"
        strWriter.WriteLine(TextLine)

        TextLine = "<TotalProfitFrmActCvrd>0</TotalProfitFrmActCvrd>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitFrmActCvrd>"
        strWriter.WriteLine(TextLine)
        TextLine = "<ProfitFrmActCvrdUndrRule7>0</ProfitFrmActCvrdUndrRule7>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitFrmActCvrdUndrRule7A>0</ProfitFrmActCvrdUndrRule7A>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitFrmActCvrdUndrRule7B1>0</ProfitFrmActCvrdUndrRule7B1>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitFrmActCvrdUndrRule7B1A>0</ProfitFrmActCvrdUndrRule7B1A>"
        strWriter.WriteLine(TextLine)

        TextLine = "<ProfitFrmActCvrdUndrRule8>0</ProfitFrmActCvrdUndrRule8>"
        strWriter.WriteLine(TextLine)
        TextLine = "</ProfitFrmActCvrd>"
        strWriter.WriteLine(TextLine)

        ' Closing flushes every written line into the sibling; this method opens no reader on
        ' ClientPath.
        strWriter.Close()


    End Sub

End Class
