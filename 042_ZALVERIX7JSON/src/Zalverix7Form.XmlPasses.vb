' Rewrites a client XML file with line-by-line text passes rather than an XML parser. Each pass
' reads ClientPath, through the shared _sourceStream or a local stream, and writes to a side file
' named ClientPath plus "_Dup". RemoveRows_Xml and the two ZALVERIX passes copy that side file
' back over ClientPath and delete it, and edfunGeneral_2_SI does the same when flg is True.
' EditXmlFile starts a fresh side file holding the head of the document, while edfunGeneral_2_SI
' and edfunGeneral_OTNew open it with FileMode.Append, so they add sections after whatever an
' earlier pass left there.
Imports System.Xml
Imports System.IO
Imports System.Data.OleDb
Partial Public Class Zalverix7Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used by the ZALVERIX passes as a scratch list of the lines of one UsrDeductUndChapVIA block,
    ''' cleared at the start of each block.
    ''' </summary>
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox

    Private Sub edfunGeneral_ZALVERIX_2013()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(_sourceStream)

        Dim str As String = ""
        ' The first source line is read only to skip it, and the declaration written next takes
        ' its place.
        str = sr.ReadLine()

        str = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>"
        sw.WriteLine(str)

        str = "<ITRETURN:ZALVERIX xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ZALVERIX7FORM = ""http://incometaxindiaefiling.gov.in/ZALVERIX7"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"">"
        sw.WriteLine(str)
        ' Discards the source root element line, which is replaced by the ITRETURN:ZALVERIX root
        ' written above.
        str = sr.ReadLine()
        Do While sr.Peek > -1
ReadNextLine:
            str = sr.ReadLine()
            ' Every "<" is prefixed, closing tags included, so "</X>" becomes "<ZALVERIXForm:/X>". That
            ' is why the end check below compares against "<ZALVERIXForm:/UsrDeductUndChapVIA>".
            str = Replace(str, "<", "<ZALVERIXForm:")
            ' For example "<Amt>5</Amt>" is now "<ZALVERIXForm:Amt>5<ZALVERIXForm:/Amt>", and the
            ' rename gives deduction tags the Usr name so that the block can be told apart when it
            ' is written twice.
            str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            ' From the block's opening tag up to its closing tag, each line is written at once and
            ' also kept in ComboBox1.
            If Trim(str) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                ComboBox1.Items.Clear()
                Do While sr.Peek > -1
                    If Trim(str) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        sw.WriteLine(str)
                        ComboBox1.Items.Add(str)
                        ' Replays the buffered block, closing tag included, so the output holds it
                        ' once as UsrDeductUndChapVIA and then once more as DeductUndChapVIA.
                        For intList As Integer = 0 To ComboBox1.Items.Count - 1
                            sw.WriteLine(Replace(ComboBox1.Items(intList), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
                        ' Jumps back to read the line after the block without taking the outer
                        ' Peek test, so the write below does not emit the closing tag again.
                        GoTo ReadNextLine
                    Else
                        sw.WriteLine(str)
                        ComboBox1.Items.Add(str)
                        ' Each following line gets the same prefix and rename as in the outer
                        ' loop, so the block's end is found in its prefixed form.
                        str = sr.ReadLine()
                        str = Replace(str, "<", "<ZALVERIXForm:")
                        str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                    End If
                Loop
            End If
            sw.WriteLine(str)
        Loop

        sr.Close()
        sw.Close()
        ' Windows file names ignore case, so "_dup" names the "_Dup" file just written, and
        ' copying it over ClientPath and then deleting it leaves only the rewritten file.
        Dim f1 As FileInfo = New FileInfo(ClientPath & "_dup")
        Dim newFile As FileInfo = f1.CopyTo(ClientPath, True)
        f1.Delete()

    End Sub
    ''' <summary>
    ''' Same pass as the 2013 one, except that its declaration says standalone="no" and its root
    ''' also declares the xsi namespace.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2014()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(_sourceStream)

        Dim str As String = ""
        str = sr.ReadLine()
        str = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>"
        str = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?>"
        sw.WriteLine(str)
        str = "<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX7FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX7"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        sw.WriteLine(str)
        str = sr.ReadLine()
        Do While sr.Peek > -1
ReadNextLine:
            str = sr.ReadLine()
            str = Replace(str, "<", "<ZALVERIXForm:")
            str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            If Trim(str) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                ComboBox1.Items.Clear()
                Do While sr.Peek > -1
                    If Trim(str) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        sw.WriteLine(str)
                        ComboBox1.Items.Add(str)
                        For intList As Integer = 0 To ComboBox1.Items.Count - 1
                            sw.WriteLine(Replace(ComboBox1.Items(intList), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
                        GoTo ReadNextLine
                    Else
                        sw.WriteLine(str)
                        ComboBox1.Items.Add(str)
                        str = sr.ReadLine()
                        str = Replace(str, "<", "<ZALVERIXForm:")
                        str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                    End If
                Loop
            End If
            sw.WriteLine(str)
        Loop

        sr.Close()
        sw.Close()
        Dim f1 As FileInfo = New FileInfo(ClientPath & "_dup")
        Dim newFile As FileInfo = f1.CopyTo(ClientPath, True)
        f1.Delete()

    End Sub

    ''' <summary>
    ''' Cleans a file written from a DataSet by renaming NewDataSet to ZALVERIX, stripping two
    ''' default namespace declarations and cutting the midnight time from date values, then copies
    ''' the result back over ClientPath.
    ''' </summary>
    Private Sub RemoveRows_Xml()
        Dim fs As FileStream = New FileStream(ClientPath, FileMode.Open)
        Dim f1 As FileInfo = New FileInfo(ClientPath & "_dup")
        ' CreateNew below throws if the side file already exists, so any leftover one is removed
        ' first.
        If f1.Exists Then f1.Delete()

        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim sw As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)

        Dim str As String
        Dim srchEnd As Integer
        Dim srchStart As Integer
        Dim srch As String = "xmlns=""http://incometaxindiaefiling.gov.in/ZALVERIX6"""
        Dim srch1 As String = "xmlns=""http://incometaxindiaefiling.gov.in/Corpmaster"""
        Do While sr.Peek > -1
            str = sr.ReadLine()
            If InStr(str, "NewDataSet", CompareMethod.Text) Then
                ' InStr here ignores case but Replace compares exactly, so only the exact spelling
                ' NewDataSet is renamed.
                str = Replace(str, "NewDataSet", "ZALVERIX")
            End If
            If Not (str = "<NewDataSet>" Or str = "</NewDataSet>") Then
                If InStr(str, srch, CompareMethod.Text) Then
                    str = Replace(str, srch, "")
                End If
                If InStr(str, srch1, CompareMethod.Text) Then
                    str = Replace(str, srch1, "")
                End If
                If InStr(str, "NewDataSet", CompareMethod.Text) Then
                    str = Replace(str, "NewDataSet ", "ITRETURN:ZALVERIX")
                End If
                ' Cuts from the first "T00:" up to the next "<", so
                ' "<Dt>yyyy-mm-ddT00:00:00+05:30</Dt>" becomes "<Dt>yyyy-mm-dd</Dt>".
                If InStr(str, "T00:00:00", CompareMethod.Text) Then
                    srchStart = InStr(str, "T00:", CompareMethod.Text)
                    srchEnd = InStr(srchStart, str, "<", CompareMethod.Text)
                    str = Mid(str, 1, srchStart - 1) & Mid(str, srchEnd)
                    sw.WriteLine(str)
                Else
                    sw.WriteLine(str)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()
        ' f1 still points at the side file, so the side file replaces ClientPath and is then
        ' deleted.
        Dim newFile As FileInfo = f1.CopyTo(ClientPath, True)
        f1.Delete()

    End Sub
    'Copy portion of an xml file in another file
    Private Sub EditXmlFile()
        ' Unlike the other rewriting passes, this one leaves the side file in place, where later
        ' appending passes can extend it.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim f1 As FileInfo = New FileInfo(ClientPath & "_dup")
        If f1.Exists Then f1.Delete()

        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim sw As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Do While sr.Peek > -1
            str = sr.ReadLine

            ' The year is read from the first four characters of mdMain.GlYear. From 2019,
            ' ProjectOrInstDtlsFlg lines are blanked, so the empty-line check below drops them
            ' along with any blank source lines.
            If InStr(str, "<ProjectOrInstDtlsFlg>", CompareMethod.Text) And (Val(Mid(mdMain.GlYear, 1, 4)) >= 2019) Then
                str = ""
            End If
            ' Copying stops after the first line holding <OrgFirmInfo>, which is written, and the
            ' rest of the source is not read.
            If InStr(str, "<OrgFirmInfo>", CompareMethod.Text) <> 0 Then
                sw.WriteLine(str)
                Exit Do
            Else
                If str <> "" Then
                    sw.WriteLine(str)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Appends the first run of lines that starts at a StartStr line and continues while each
    ''' EndStr line is directly followed by another StartStr line. With "&lt;Row&gt;" and
    ''' "&lt;/Row&gt;", two adjacent Row blocks are both copied, and the line after them is read but
    ''' not written.
    ''' </summary>
    Private Sub edfunGeneral_2_SI(StartStr As String, EndStr As String, Optional flg As Boolean = False)


        Dim cnBack As New ADODB.Recordset
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim FoundFlg As Boolean
        Do While sr.Peek > -1
            str = sr.ReadLine
            ' After the first StartStr line, every line is written without being tested against
            ' StartStr.
            If FoundFlg Then GoTo WriteData
            If InStr(str, StartStr, CompareMethod.Text) = 0 Then Continue Do

WriteData:

            sw.WriteLine(str)
            If InStr(str, EndStr, CompareMethod.Text) <> 0 Then
                ' This read-ahead line is consumed either way: it is written when it opens another
                ' section and dropped when the pass ends.
                str = sr.ReadLine
                If InStr(str, StartStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(str)
                Else
                    Exit Do
                End If
            End If
            FoundFlg = True
        Loop
        sr.Close()
        sw.Close()
        ' Only with flg True is the side file copied over ClientPath, so calls with flg False
        ' leave it in place to be appended to.
        If flg = True Then
            Dim f1 As FileInfo = New FileInfo(ClientPath & "_dup")
            Dim newFile As FileInfo = f1.CopyTo(ClientPath, True)
            f1.Delete()
        End If
    End Sub
    ''' <summary>
    ''' Appends every line from the first one containing StartStr until a stop line is reached, and
    ''' never copies the side file back.
    ''' </summary>
    Private Sub edfunGeneral_OTNew(StartStr As String, EndStr As String)

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim FoundFlg As Boolean = False
        Do While sr.Peek > -1
            str = sr.ReadLine

            ' Stop lines are tested before the found check, so they are never written, and a stop
            ' line met before StartStr ends the pass with nothing written.
            If Trim(str) = "<Deductions>" Then
                Exit Do
            End If

            ' From year 2014, IncChargblSplRateOS also ends the section.
            If Trim(str) = "<IncChargblSplRateOS>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then
                Exit Do
            End If

            If FoundFlg = True Then GoTo WriteData
            If InStr(str, StartStr, CompareMethod.Text) = 0 Then Continue Do

WriteData:

            sw.WriteLine(str)
            FoundFlg = True
        Loop
        sr.Close()
        sw.Close()
    End Sub

End Class
