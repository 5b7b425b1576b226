' Lets the user pick files into three path boxes through one shared open-file dialog, rewrites a
' source file into a cleaned copy in the application's startup folder, and resets a three-column
' grid. CorrectXMLFiles reads the source file line by line, replaces each Chr(5) with a space, and
' writes to DB.txt for type "DB" or VM.txt for any other type. For "DB" only lines holding one of
' a fixed set of voucher, ledger and inventory tags are kept. The text file is then copied to
' DB.xml or VM.xml; for a type other than "DB" or "VM" the text file is written but no XML copy is
' made.
Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Private Sub cmdBrowse2_Click(sender As Object, e As EventArgs) Handles cmdBrowse2.Click
        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            TxtMaster.Text = OFD.FileName
        End If
    End Sub
    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            TxtPath.Text = OFD.FileName
        End If
    End Sub
    Private Sub cmdBrowse1_Click(sender As Object, e As EventArgs) Handles cmdBrowse1.Click
        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            TxtPath1.Text = OFD.FileName
        End If
    End Sub
    Sub CorrectXMLFiles(ByVal FN As String, ByVal FT As String)

        Dim SVF As Boolean = False
        Dim OfilePath, NFilePath As String
        Dim NewFileName As String

        NewFileName = ""

        NFilePath = FN

        Dim finfo As New System.IO.FileInfo(NFilePath)

        Dim NFile As IO.FileStream

        Dim flg As Integer
        Dim Textline As String
        Dim Catched(-1) As String

        Dim desktop_path As String
        desktop_path = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        If FT = "DB" Then
            OfilePath = Application.StartupPath() & "\DB.txt"
        Else
            OfilePath = Application.StartupPath() & "\VM.txt"
        End If
        ' Deleting and recreating the output file matters because the writer below appends, so any
        ' earlier content would otherwise stay ahead of the new lines.
        If System.IO.File.Exists(OfilePath) = True Then
            System.IO.File.Delete(OfilePath)
        End If
        If System.IO.File.Exists(OfilePath) = False Then
            System.IO.File.Create(OfilePath).Dispose()
        End If
        If System.IO.File.Exists(OfilePath) = False Then
            System.IO.File.Create(OfilePath).Dispose()
        End If

        Dim objWriter As New System.IO.StreamWriter(OfilePath, True)

        NFile = New System.IO.FileStream(NFilePath, IO.FileMode.Open)
        Dim NFileReader As New System.IO.StreamReader(NFile)
        ' Peek returns -1 at end of stream, so every remaining line is read, including empty ones.
        Do While NFileReader.Peek > -1
            If FT = "DB" Then
                Textline = Replace(NFileReader.ReadLine(), Chr(5), " ")
                ' A line is kept if it contains any listed tag, matched as plain text with no XML
                ' parsing, so a tag split across lines or written in other letter case is dropped.
                If (InStr(Textline, "</VOUCHER>") > 0 Or InStr(Textline, "<AMOUNT>") > 0) Or InStr(Textline, "</LEDGERENTRIES") Or InStr(Textline, "<LEDGERNAME>") > 0 Or InStr(Textline, "<ENTEREDBY") > 0 Or InStr(Textline, "<ISOPTIONAL>") > 0 Or InStr(Textline, "<PARTYLEDGERNAME") > 0 Or InStr(Textline, "<VOUCHERTYPENAME") > 0 Or InStr(Textline, "<NARRATION") > 0 Or InStr(Textline, "<PARTYGSTIN>") > 0 Or InStr(Textline, "<VOUCHER ") > 0 Or InStr(Textline, "<DATE>") > 0 Or InStr(Textline, "<REFERENCEDATE>") > 0 Or InStr(Textline, "<REFERENCE>") > 0 Or InStr(Textline, "<VOUCHERNUMBER>") > 0 Or InStr(Textline, "<PARTYNAME>") > 0 Or InStr(Textline, "<BUYERNAME>") > 0 Or InStr(Textline, "<RATE>") > 0 Or InStr(Textline, "<ACTUALQTY>") > 0 Or InStr(Textline, "<STOCKITEMNAME>") > 0 Or InStr(Textline, "<ALLINVENTORYENTRIES>") > 0 Then
                    objWriter.WriteLine(Textline)
                End If
            Else
                Textline = Replace(NFileReader.ReadLine(), Chr(5), " ")
                objWriter.WriteLine(Textline)

            End If


        Loop
        objWriter.Close()

        ' The copy runs after the writer is closed, so every buffered line is already in the file
        ' being copied.
        If FT = "DB" Then
            FileCopy(OfilePath, Application.StartupPath() & "\DB.xml")
        ElseIf FT = "VM" Then
            FileCopy(OfilePath, Application.StartupPath() & "\VM.xml")
        End If
        NFileReader.Close()
        NFile.Close()

    End Sub
    ''' <summary>
    ''' Clearing rows before columns leaves an empty grid, which is then rebuilt with exactly three
    ''' columns, each 100 pixels wide.
    ''' </summary>
    Sub SetDGV2()
        DGV2.Rows.Clear()
        DGV2.Columns.Clear()
        DGV2.Columns.Add("Blk1", "Name")
        DGV2.Columns.Add("Blk2", "Grp")
        DGV2.Columns.Add("Blk3", "POS")


        DGV2.Columns(0).Width = 100
        DGV2.Columns(1).Width = 100
        DGV2.Columns(2).Width = 100

    End Sub

End Class
