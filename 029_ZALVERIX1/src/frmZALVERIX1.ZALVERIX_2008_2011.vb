' Rewrites the XML file at ClientPath in place, line by line, either to fit a chosen schema year
' or to tidy a serialized dataset. Each routine streams ClientPath through a StreamReader into a
' sibling file named ClientPath & "_Dup". In all but the truncating routine, it then closes both
' streams, copies the _Dup file over ClientPath and deletes the copy. The year routines drop the
' input's second line and write a fixed root element carrying that year's schema location; 2010
' and 2011 also replace the first line with their own declaration. ClientPath and fs are shared
' with the rest of the form, and the year routines and EditXmlFile reassign fs.
Partial Public Class frmZALVERIX1
    Inherits System.Windows.Forms.Form

    Private Sub edfunGeneral_ZALVERIX_2011()
        ' Opened with FileMode.Open, so a missing ClientPath throws before any _Dup file is
        ' created.
        fs = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fi1 As System.IO.FileInfo
        Dim fi2 As System.IO.FileInfo
        Dim Line As String
        ' Create mode replaces any _Dup file already present.
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Create)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As System.IO.StreamReader
        sr = New System.IO.StreamReader(fs)
        ' The input's first line is read and discarded; the fixed UTF-8 declaration below takes
        ' its place.
        Line = sr.ReadLine()
        Line = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        sw.WriteLine(Line)
        Line = "<ITRETURN:ZALVERIX xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ZALVERIX4SFORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4S"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain11.xsd"">"
        sw.WriteLine(Line)
        ' Discards the input's second line; the root element written above stands in its place.
        Line = sr.ReadLine()
        ' Peek is checked before each ReadLine, so the loop stops at end of stream; an input of
        ' two lines or fewer yields just the new declaration and root.
        While sr.Peek > -1
            Line = sr.ReadLine()
            ' Replace compares case-sensitively and hits every occurrence, opening and closing
            ' tags alike, e.g. "<TaxComputation>" becomes "<ZALVERIX1_TaxComputation>"; an already
            ' renamed line would gain a second prefix, so the routine expects unconverted input.
            Line = Replace(Line, "IncomeDeductions", "ZALVERIX1_IncomeDeductions")
            Line = Replace(Line, "TaxComputation", "ZALVERIX1_TaxComputation")
            sw.WriteLine(Line)
        End While
        ' Both streams must close before the copy: closing the writer flushes buffered lines, and
        ' closing the reader releases ClientPath so CopyTo can overwrite it.
        sr.Close()
        sw.Close()
        fi1 = New System.IO.FileInfo(ClientPath & "_Dup")
        ' Overwrite True replaces ClientPath with the rewritten copy; the temporary file is then
        ' deleted.
        fi2 = fi1.CopyTo(ClientPath, True)
        fi1.Delete()
    End Sub
    Private Sub edfunGeneral_ZALVERIX_2010()
        fs = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fi1 As System.IO.FileInfo
        Dim fi2 As System.IO.FileInfo
        Dim Line As String
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Create)
        ' Writer encoding is ISO-8859-1 to match the declaration written below, unlike the 2011
        ' routine's default writer.
        Dim sw As New System.IO.StreamWriter(fs1, System.Text.Encoding.GetEncoding("ISO-8859-1"))
        Dim sr As System.IO.StreamReader
        sr = New System.IO.StreamReader(fs)
        Line = sr.ReadLine()
        Line = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        sw.WriteLine(Line)
        Line = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain10.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "
        sw.WriteLine(Line)
        Line = sr.ReadLine()
        While sr.Peek > -1
            Line = sr.ReadLine()
            Line = Replace(Line, "IncomeDeductions", "ZALVERIX1_IncomeDeductions")
            Line = Replace(Line, "TaxComputation", "ZALVERIX1_TaxComputation")
            sw.WriteLine(Line)
        End While
        sr.Close()
        sw.Close()
        fi1 = New System.IO.FileInfo(ClientPath & "_Dup")
        fi2 = fi1.CopyTo(ClientPath, True)
        fi1.Delete()
    End Sub
    Private Sub edfunGeneral_ZALVERIX_2008()
        fs = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fi1 As System.IO.FileInfo
        Dim fi2 As System.IO.FileInfo
        Dim Line As String
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Create)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As System.IO.StreamReader
        sr = New System.IO.StreamReader(fs)
        ' Here the input's first line is kept as written; only the second line is swapped for the
        ' 2008 root, and no tags are renamed.
        Line = sr.ReadLine()
        sw.WriteLine(Line)
        Line = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain08.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "
        sw.WriteLine(Line)
        Line = sr.ReadLine()
        While sr.Peek > -1
            Line = sr.ReadLine()
            sw.WriteLine(Line)
        End While
        sr.Close()
        sw.Close()
        fi1 = New System.IO.FileInfo(ClientPath & "_Dup")
        fi2 = fi1.CopyTo(ClientPath, True)
        fi1.Delete()
    End Sub
    Private Sub RemoveRows_Xml()
        Dim fi1 As System.IO.FileInfo
        ' Declares its own local fs, so the shared fs is left as it was.
        Dim fs As New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        fi1 = New System.IO.FileInfo(ClientPath & "_Dup")
        ' CreateNew throws if the file exists, so any leftover _Dup is removed first.
        If fi1.Exists Then : fi1.Delete() : End If
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.CreateNew)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim LookUP1, LookUP2, LookUp3, line As String
        Dim startpos, endpos As Integer
        LookUP1 = "xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"""
        LookUP2 = "xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"""
        LookUp3 = "xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"""
        While sr.Peek > -1
            line = sr.ReadLine()
            If InStr(line, "NewDataSet", vbTextCompare) Then line = Replace(line, "NewDataSet", "ZALVERIX")
            ' The rename above runs first, so no line matches here and the wrapper lines are written, renamed.
            If line = "<NewDataSet>" Or line = "</NewDataSet>" Then GoTo L2
            ' Removes these three namespace declarations wherever they occur, leaving other
            ' attributes and the spaces around them in place.
            If InStr(line, LookUP1, vbTextCompare) Then line = Replace(line, LookUP1, "")
            If InStr(line, LookUP2, vbTextCompare) Then line = Replace(line, LookUP2, "")
            If InStr(line, LookUp3, vbTextCompare) Then line = Replace(line, LookUp3, "")
            If InStr(line, "NewDataSet", vbTextCompare) Then line = Replace(line, "NewDataSet ", "ITRETURN:ZALVERIX")
            ' Strips the time part from date values, e.g. "<Date>2010-04-01T00:00:00</Date>":
            ' startpos is 17 at "T00:", endpos is 26 at "</", and the result is
            ' "<Date>2010-04-01</Date>".
            If InStr(line, "T00:00:00", vbTextCompare) Then
                startpos = InStr(line, "T00:", vbTextCompare)
                ' If no "<" follows, endpos is 0 and Mid raises an error, so such a line must
                ' carry its closing tag.
                endpos = InStr(startpos, line, "<", vbTextCompare)
                line = Mid(line, 1, startpos - 1) & Mid(line, endpos)
                sw.WriteLine(line)
                GoTo L2
            End If
            sw.WriteLine(line)
L2:     End While
        sr.Close()
        sw.Close()
        Dim fi2 As System.IO.FileInfo
        ' Both streams are closed above, so the rewritten _Dup can overwrite ClientPath and then
        ' be removed.
        fi2 = fi1.CopyTo(ClientPath, True)
        fi1.Delete()
    End Sub
    ''' <summary>
    ''' Copies lines up to and including the first one holding "&lt;ZALVERIX1FORM:ZALVERIX1 &gt;", matched
    ''' case-insensitively with the space. Everything after it is left out.
    ''' </summary>
    Private Sub EditXmlFile()
        fs = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fi1 As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim fs1 As System.IO.FileStream
        Dim sr As System.IO.StreamReader
        Dim Line As String
        Dim sw As System.IO.StreamWriter
        If fi1.Exists Then : fi1.Delete() : End If
        fs1 = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.CreateNew)
        sw = New System.IO.StreamWriter(fs1)
        sr = New System.IO.StreamReader(fs)
        While sr.Peek > -1
            Line = sr.ReadLine()
            If InStr(Line, "<ZALVERIX1FORM:ZALVERIX1 >", vbTextCompare) Then
                sw.WriteLine(Line)
                Exit While
            Else
                sw.WriteLine(Line)
            End If
        End While
        ' The truncated copy stays in the _Dup file; ClientPath itself is not changed by this
        ' routine.
        sr.Close()
        sw.Close()
    End Sub
End Class
