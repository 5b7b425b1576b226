' Reads four command-line arguments, builds the path of a .pd file in an ITRV folder and, if it
' exists, passes it to DECODEITRV for decryption beside the original. The process then ends
' whatever happened.
Imports System.IO
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strDob As String
        Dim strUserID As String
        Dim strITRV As String
        Dim strWinDir As String
        Dim ObjFileInfo As FileInfo
        '********************************************************************************************
        If My.Application.CommandLineArgs.Count < 4 Then
            End
        End If
        ' With fewer than four arguments, the process ends before any argument is read.
        strWinDir = My.Application.CommandLineArgs(0)
        strITRV = My.Application.CommandLineArgs(1)
        strUserID = My.Application.CommandLineArgs(2)
        strDob = My.Application.CommandLineArgs(3)
        ObjFileInfo = New FileInfo(strWinDir & "\ITRV\" & strITRV & strUserID & ".pd")
        If ObjFileInfo.Exists Then
            ' Every "1800" in the date argument becomes "0001", so "01/01/1800" is passed as
            ' "01/01/0001".
            DECODEITRV(strWinDir & "\ITRV\" & strITRV & strUserID & ".pd", strITRV, Replace(strDob, "1800", "0001"))
        End If
        End
    End Sub
    Private Sub DECODEITRV(ByVal TempFile As String, ByVal TempUSERID As String, ByVal TempDOB As String)
        Try
        Dim ObjBAL As New PelsaVel.PelsaVel
        Dim DestPath As String
        Dim strDecFileName As String
        DestPath = ""
        Dim count As Integer
        count = 1
        ' Leaves count one past the last backslash; for "C:\W\ITRV\a.pd" that is 11, so DestPath
        ' is "C:\W\ITRV\".
        While InStr(count, TempFile, "\", CompareMethod.Text) <> 0
            count = InStr(count, TempFile, "\", CompareMethod.Text)
            count = count + 1
        End While

        DestPath = Mid(TempFile, 1, count - 1)
        ' The key is the lowercased second argument followed by the date without slashes (e.g.
        ' "01010001"), and the output path is the input path plus "f".
        strDecFileName = ObjBAL.DecryptFile(TempFile, TempFile & "f", TempUSERID.ToLower & Replace(TempDOB, "/", ""))
        ObjBAL = Nothing
        Catch
            End
        End Try

    End Sub
End Class
