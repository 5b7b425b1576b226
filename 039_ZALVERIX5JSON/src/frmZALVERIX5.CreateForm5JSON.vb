' Builds the return as a JSON file at ClientPath and stamps it with a digest. CreateForm5JSON
' recreates the file and lets ReadDataFromTableForJSON write into it through _jsonWriter, one
' WriteJSON call per line. CheckSpe then rewrites the file to blank out characters 128–254 and
' drop tabs. When iTAX_ZALVERIX.exe sits beside the application, it is run on the file, the digest
' it leaves in TempZALVERIX.ini is read, and each line containing "Digest" is rewritten with it.
' Both rewrites go through a ClientPath + "_Dup" copy that replaces the original and is then
' deleted.
Imports System.Data.OleDb
Imports System.IO
Imports System.Data.SqlClient

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form
#If ZALVERIX5_REPEAT Then ' repeats a member of 038's frmZALVERIX5, which is built
    Dim FormZALVERIX5 As DataTable
    Dim FormZALVERIX5_ROW As DataRow
    Dim ClientPath As String
    Dim ds As DataSet
#End If
    ''' <summary>
    ''' Read stream over ClientPath, reopened by each rewrite pass; closing its StreamReader closes
    ''' it too.
    ''' </summary>
    Dim _sourceStream As FileStream

    Private Sub CreateForm5JSON()
        Dim FiCom As FileInfo
        FiCom = New FileInfo(ClientPath)
        ' FileMode.CreateNew throws if the file still exists, so it is deleted first.
        If FiCom.Exists = True Then FiCom.Delete()
        Dim filecom As New FileStream(ClientPath, FileMode.CreateNew)
        Dim Xsw As New StreamWriter(filecom)

        ' ReadDataFromTableForJSON writes through WriteJSON, so _jsonWriter must be set before it
        ' runs. Closing the writer also closes filecom, which lets CheckSpe reopen the file.
        _jsonWriter = New StreamWriter(filecom)
        ReadDataFromTableForJSON()
        _jsonWriter.Close()

        Xsw = Nothing
        filecom = Nothing
        ' Runs before the tool, so the digest is computed over the cleaned text.
        CheckSpe()

        ' "-" stays as the digest when the tool is not started or has not exited.
        Dim strDigest As String = "-"
        Dim FiCom1 As FileInfo
        FiCom1 = New FileInfo(Application.StartupPath + "\iTAX_ZALVERIX.exe")
        Dim CheckSumProc As Process
        If FiCom1.Exists = True Then
            'Call the Exe to Generate the Hash Value
            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2021 Then
                CheckSumProc = Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "1639" & "^" & ClientPath & "^YOUR_CHECKSUM_KEY")
            End If

            ' Waits for the tool to exit so its INI entry exists before it is read.
            Do While CheckSumProc IsNot Nothing AndAlso CheckSumProc.HasExited = False         'Halts Execution of the program until the process completes....
            Loop

            If CheckSumProc IsNot Nothing AndAlso CheckSumProc.HasExited = True Then
                Dim objInf As New clsIniFile
                objInf.INIFileName = Application.StartupPath + "\TempZALVERIX.ini"
                ' The INI key is ClientPath with all spaces removed, so "C:\My Returns\a.json"
                ' becomes "C:\MyReturns\a.json". Each "###1234###" in the stored value becomes
                ' "=".
                strDigest = Replace(objInf.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
                objInf = Nothing
            End If

            _sourceStream = New FileStream(ClientPath, FileMode.Open)
            ' FileMode.Create starts a new "_Dup", so a file left behind does not end up in the return.
            Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Create)
            Dim swd As New StreamWriter(fs2)
            Dim sr As New StreamReader(_sourceStream)
            Dim str As String

            ' Each line containing "Digest" anywhere is replaced whole by one "Digest" property
            ' with a trailing comma.
            Do While sr.Peek() > -1
                str = sr.ReadLine()
                If InStr(1, str, "Digest") Then
                    swd.WriteLine("""Digest"":""" & strDigest & """,")
                Else
                    swd.WriteLine(str)
                End If
            Loop
            sr.Close()
            swd.Close()
            Dim fila As FileInfo = New FileInfo(ClientPath + "_Dup")
            ' The rewritten copy overwrites the original, and the _Dup file is then removed.
            Dim filb As FileInfo = fila.CopyTo(ClientPath, True)
            fila.Delete()

        Else
            ' The JSON file stays on disk here, but without a digest.
            MsgBox("Please update the software to generate the return", , )
        End If


    End Sub
    Private Sub CheckSpe()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Create)
        Dim swd As New StreamWriter(fs2)
        Dim sr As New StreamReader(_sourceStream)
        Dim Strg As String
        Do While sr.Peek() > -1
            Strg = sr.ReadLine()
            ' Each code from 128 to 254 becomes one space, so the line length is kept. Chr maps
            ' these codes through the system ANSI code page.
            For i As Integer = 128 To 254
                Strg = Replace(Strg, Chr(i), " ")
            Next
            ' Tabs are removed rather than replaced, so they shorten the line.
            Strg = Replace(Strg, vbTab, "")
            swd.WriteLine(Strg)
        Loop
        sr.Close()
        swd.Close()
        Dim fila As FileInfo = New FileInfo(ClientPath + "_Dup")
        Dim filb As FileInfo = fila.CopyTo(ClientPath, True)
        fila.Delete()
    End Sub

#If ZALVERIX5_REPEAT Then ' repeats a member of 038's frmZALVERIX5, which is built
    ''' <summary>
    ''' Any year not listed falls through to the 2020 schema.
    ''' </summary>
    Private Sub CreateForm2Xml()
        'Load the schema of the assessment year
        If mdMain.GlYear = "2007-08" Then
            ' Left(dataPath, Len - 5) drops the last five characters of dataPath before "\eReturn"
            ' is appended.
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX5s.xsd")
        ElseIf mdMain.GlYear = "2008-09" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX5s08.xsd")
        ElseIf mdMain.GlYear = "2009-10" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX5s09.xsd")
        ElseIf mdMain.GlYear = "2010-11" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX5s10.xsd")
        ElseIf mdMain.GlYear = "2011-12" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX5s11.xsd")
        ElseIf mdMain.GlYear = "2012-13" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX5s12.xsd")
        ElseIf mdMain.GlYear = "2013-14" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX5s13.xsd")
        ElseIf mdMain.GlYear = "2014-15" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX-5_2014.xsd")
        ElseIf mdMain.GlYear = "2015-16" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX-5_2015.xsd")
        ElseIf mdMain.GlYear = "2016-17" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX-5_2016.xsd")
        ElseIf mdMain.GlYear = "2017-18" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX-5_2017.xsd")
        ElseIf mdMain.GlYear = "2018-19" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX-5_2018.xsd")
        ElseIf mdMain.GlYear = "2019-20" Then
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX-5_2019.xsd")
        Else
            ds.ReadXmlSchema(Left(mdMain.dataPath, Len(mdMain.dataPath) - 5) + "\eReturn\ZALVERIX-5_2020.xsd")
        End If

        FormZALVERIX5 = ds.Tables("ZALVERIX5")
        FormZALVERIX5_ROW = FormZALVERIX5.NewRow
        ' The table gets a single row with Id 1 before filling starts.
        FormZALVERIX5_ROW("ZALVERIX5_Id") = Val("1")

        FormZALVERIX5.Rows.Add(FormZALVERIX5_ROW)

        ' An unparsable year gives Val = 0, which is below 2019, so it takes FillMainForm.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2019 Then
            FillMainForm()
        Else
            FillMainForm2019()
        End If
    End Sub
#End If
    ''' <summary>
    ''' Works only between the point where CreateForm5JSON sets _jsonWriter and the point where it
    ''' closes it.
    ''' </summary>
    Public Sub WriteJSON(ByVal FSt As String)
        _jsonWriter.WriteLine(FSt)
    End Sub
End Class
