' Rewrites the XML file named by ClientPath in line-based passes. Each pass streams the file
' through a side file at ClientPath plus "_Dup", and all but EditXmlFile then copy the side file
' back over ClientPath and delete it. The three year passes replace the leading declaration and
' root start tag with fixed ones that differ in schema file, namespace list and encoding, and two
' of them also prefix two tag names. RemoveRows_Xml renames NewDataSet tags, strips three
' namespace declarations and cuts midnight time parts from values. Every edit works on whole lines
' and character positions rather than parsed XML, so each pass depends on the file's line layout.
Imports System.IO

Partial Public Class frmZALVERIX1
    Inherits System.Windows.Forms.Form

#Region "XML File"


    ''' <summary>
    ''' Replaces the first two input lines with a UTF-8 declaration and a root start tag that names
    ''' ZALVERIXMain11.xsd and five form namespaces, then copies every later line with two tag
    ''' renames. Declaring UTF-8 matches the StreamWriter's default encoding.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2011()
        ' Assigns the class-level fs field; FileMode.Open throws if ClientPath does not exist.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim writerFileStream As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Create)
        Dim writer As New IO.StreamWriter(writerFileStream)
        Dim reader As New IO.StreamReader(fs)
        ' This read only skips the input's own declaration line; its value is overwritten at once.
        Dim strRead As String = reader.ReadLine()

        strRead = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>"
        writer.WriteLine(strRead)
        strRead = "<ITRETURN:ZALVERIX xmlns:ZALVERIX1FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX1" & Chr(34) & " xmlns:ZALVERIX2FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX2" & Chr(34) & " xmlns:ZALVERIX3FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX3" & Chr(34) & " xmlns:ZALVERIX4FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX4" & Chr(34) & " xmlns:ZALVERIX4SFORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX4S" & Chr(34) & " xmlns:ITRETURN=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34) & " xmlns:ZALVERIXForm=" & Chr(34) & "http://incometaxindiaefiling.gov.in/master" & Chr(34) & " xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & " xsi:schemaLocation=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main ZALVERIXMain11.xsd" & Chr(34) & ">"
        writer.WriteLine(strRead)
        ' Skips the input's second line, taken to be the old root start tag, because the fixed tag
        ' written above replaces it.
        strRead = reader.ReadLine()
        ' Peek returns -1 at end of stream, so the loop stops after the last line has been copied.
        Do While reader.Peek() > -1
            strRead = reader.ReadLine()
            ' Matches anywhere on a line, in opening and closing tags alike. A second run turns
            ' ZALVERIX1_IncomeDeductions into ZALVERIX1_ZALVERIX1_IncomeDeductions, so each file should pass
            ' through only once.
            strRead = Replace(strRead, "IncomeDeductions", "ZALVERIX1_IncomeDeductions")
            strRead = Replace(strRead, "TaxComputation", "ZALVERIX1_TaxComputation")
            writer.WriteLine(strRead)
        Loop
        ' Both streams must be closed before the copy, because until then ClientPath is open for
        ' reading and the side file is open for writing.
        reader.Close()
        writer.Close()
        Dim fileInf As New FileInfo(ClientPath & "_dup")
        ' Passing True lets CopyTo overwrite ClientPath with the rewritten content.
        Dim fileInfCopy As FileInfo = fileInf.CopyTo(ClientPath, True)
        fileInf.Delete()
    End Sub


    ''' <summary>
    ''' Runs the same pass as the 2011 version, but uses ISO-8859-1 both in the declaration and as
    ''' the writer's encoding, so the written bytes match the declared charset. Its root tag names
    ''' ZALVERIXMain10.xsd and leaves out the ZALVERIX4S namespace.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2010()
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim writerFileStream As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Create)
        Dim writer As New IO.StreamWriter(writerFileStream, System.Text.Encoding.GetEncoding("ISO-8859-1"))
        Dim reader As New IO.StreamReader(fs)
        Dim strRead As String = reader.ReadLine()

        strRead = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "ISO-8859-1" & Chr(34) & "?>"
        writer.WriteLine(strRead)
        strRead = "<ITRETURN:ZALVERIX xsi:schemaLocation=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main ZALVERIXMain10.xsd" & Chr(34) & " xmlns:ZALVERIX1FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX1" & Chr(34) & " xmlns:ZALVERIX2FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX2" & Chr(34) & " xmlns:ZALVERIX3FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX3" & Chr(34) & " xmlns:ZALVERIX4FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX4" & Chr(34) & " xmlns:ITRETURN=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34) & " xmlns:ZALVERIXForm=" & Chr(34) & "http://incometaxindiaefiling.gov.in/master" & Chr(34) & " xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & " > "
        writer.WriteLine(strRead)
        strRead = reader.ReadLine()
        Do While reader.Peek() > -1
            strRead = reader.ReadLine()
            strRead = Replace(strRead, "IncomeDeductions", "ZALVERIX1_IncomeDeductions")
            strRead = Replace(strRead, "TaxComputation", "ZALVERIX1_TaxComputation")
            writer.WriteLine(strRead)
        Loop
        reader.Close()
        writer.Close()
        Dim fileInf As New FileInfo(ClientPath & "_dup")
        Dim fileInfCopy As FileInfo = fileInf.CopyTo(ClientPath, True)
        fileInf.Delete()
    End Sub

    ''' <summary>
    ''' Copies the input's first line unchanged, so the original declaration survives. Only the
    ''' second line is swapped for a root tag naming ZALVERIXMain08.xsd, and no tag names are
    ''' renamed.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2008()
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim writerFileStream As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Create)
        Dim writer As New IO.StreamWriter(writerFileStream)
        Dim reader As New IO.StreamReader(fs)
        Dim strRead As String = reader.ReadLine()

        writer.WriteLine(strRead)
        strRead = "<ITRETURN:ZALVERIX xsi:schemaLocation=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main ZALVERIXMain08.xsd" & Chr(34) & " xmlns:ZALVERIX1FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX1" & Chr(34) & " xmlns:ZALVERIX2FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX2" & Chr(34) & " xmlns:ZALVERIX3FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX3" & Chr(34) & " xmlns:ZALVERIX4FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX4" & Chr(34) & " xmlns:ITRETURN=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34) & " xmlns:ZALVERIXForm=" & Chr(34) & "http://incometaxindiaefiling.gov.in/master" & Chr(34) & " xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & " > "
        writer.WriteLine(strRead)
        strRead = reader.ReadLine()
        Do While reader.Peek() > -1
            strRead = reader.ReadLine()
            writer.WriteLine(strRead)
        Loop
        reader.Close()
        writer.Close()
        Dim fileInf As New FileInfo(ClientPath & "_dup")
        Dim fileInfCopy As FileInfo = fileInf.CopyTo(ClientPath, True)
        fileInf.Delete()
    End Sub
    Private Sub RemoveRows_Xml()

        ' This local variable shadows the class-level fs field, so this pass leaves that field
        ' untouched.
        Dim fs As FileStream
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fileInf As New FileInfo(ClientPath & "_dup")
        ' The stale side file is removed first because FileMode.CreateNew below throws if the file
        ' already exists.
        If fileInf.Exists Then
            fileInf.Delete()
        End If
        Dim writerFileStream As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.CreateNew)
        Dim writer As New IO.StreamWriter(writerFileStream)
        Dim reader As New IO.StreamReader(fs)
        Dim strRead As String
        Dim timePos As Integer
        Dim tagPos As Integer
        ' These are exact attribute texts, including the quotes, that are cut out of any line
        ' containing them, typically the root start tag.
        Dim strNamespace As String = "xmlns:ITRETURN=" & Chr(34) & "http://incometaxindiaefiling.gov.in/main" & Chr(34)
        Dim strNamespace1 As String = "xmlns:ZALVERIXForm=" & Chr(34) & "http://incometaxindiaefiling.gov.in/master" & Chr(34)
        Dim strNamespace2 As String = "xmlns:ZALVERIX1FORM=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX1" & Chr(34)

        While reader.Peek() > -1
            strRead = reader.ReadLine
            If InStr(strRead, "NewDataSet", CompareMethod.Text) <> False Then strRead = Replace(strRead, "NewDataSet", "ZALVERIX")
            If strRead = "<NewDataSet>" Or strRead = "</NewDataSet>" Then
            Else
                If InStr(strRead, strNamespace, CompareMethod.Text) <> False Then
                    strRead = Replace(strRead, strNamespace, "")
                End If
                If InStr(strRead, strNamespace1, CompareMethod.Text) <> False Then
                    strRead = Replace(strRead, strNamespace1, "")
                End If
                If InStr(strRead, strNamespace2, CompareMethod.Text) <> False Then
                    strRead = Replace(strRead, strNamespace2, "")
                End If
                If InStr(strRead, "NewDataSet", CompareMethod.Text) <> False Then
                    strRead = Replace(strRead, "NewDataSet ", "ITRETURN:ZALVERIX")
                End If
                ' Cuts everything from the first "T00:" up to the next "<". For example, in
                ' "<D>abcT00:00:00</D>", timePos is 7 and tagPos is 16, so the line becomes
                ' "<D>abc" plus "</D>", which gives "<D>abc</D>". Any offset that follows the
                ' time, such as "+05:30", is removed too.
                If InStr(strRead, "T00:00:00", CompareMethod.Text) <> False Then
                    timePos = InStr(strRead, "T00:", CompareMethod.Text)
                    tagPos = InStr(timePos, strRead, "<", CompareMethod.Text)
                    strRead = Mid(strRead, 1, timePos - 1) & Mid(strRead, tagPos)
                    writer.WriteLine(strRead)
                Else
                    writer.WriteLine(strRead)
                End If
            End If

        End While
        reader.Close()
        writer.Close()
        ' Copies the edited side file over ClientPath once both streams are closed, then removes
        ' it.
        Dim fInf As FileInfo = fileInf.CopyTo(ClientPath, True)
        fileInf.Delete()
    End Sub

    ''' <summary>
    ''' Copies lines up to and including the first one containing "&lt;ZALVERIX1FORM:ZALVERIX1 &gt;", and
    ''' later lines are not written. ClientPath is not replaced, so the result stays in the "_Dup"
    ''' file.
    ''' </summary>
    Private Sub EditXmlFile()
        ' Assigns the class-level fs field; reader.Close below also closes that stream.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fileInf As New FileInfo(ClientPath & "_dup")
        ' The stale side file is deleted because FileMode.CreateNew throws if it already exists.
        If fileInf.Exists Then
            fileInf.Delete()
        End If
        Dim writerFileStream As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.CreateNew)
        Dim writer As New IO.StreamWriter(writerFileStream)
        Dim reader As New IO.StreamReader(fs)
        While reader.Peek() > -1
            Dim strRead As String = reader.ReadLine()
            ' CompareMethod.Text ignores letter case, but the space before ">" must still be
            ' present for the line to match.
            If InStr(strRead, "<ZALVERIX1FORM:ZALVERIX1 >", CompareMethod.Text) <> False Then
                writer.WriteLine(strRead)
                Exit While
            Else
                writer.WriteLine(strRead)
            End If
        End While
        reader.Close()
        writer.Close()
    End Sub

#End Region


End Class
