''' <summary>
''' Runs an import on the main form's first activation, choosing a mode from the first command-line
''' argument. It then imports mail data, loads pending records from RData1.txt and RData.txt into
''' misc_items, and calls ProcessFolder. The flags GlMAIL and GLReProcess are set before those
''' shared calls. The ALL and EMAIL modes end the process once processing returns.
''' </summary>
Public Class FrmMain

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Hides this form instead of closing it, so the application keeps running while FrmImport
        ' is open.
        Visible = False
        FrmImport.Show()
    End Sub

    Private Sub CmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdClose.Click
        End
    End Sub

    Private Sub CmdProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdProcess.Click
        ProcessFolder()
    End Sub

    Private Sub FrmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Activated fires each time the form regains focus, and the Static flag keeps its value
        ' across calls, so the startup work runs only once.
        Static activatedOnce As Boolean
        If activatedOnce Then Exit Sub
        activatedOnce = True

        ' With no arguments the run matches EMAIL, except that GlMAIL is left unchanged and the
        ' form stays open afterwards.
        If My.Application.CommandLineArgs.Count = 0 Then
            Call ImportFromMailAcc(False)
            Call ReadData()
            Call CmdProcess_Click(sender, e)
        Else
            Select Case My.Application.CommandLineArgs(0)
                Case "IMPORT"
                    GlMAIL = False
                    Call FrmImport.Show()


                Case "ALL"
                    GlMAIL = False
                    GLReProcess = True
                    Call ReadData()
                    Call CmdProcess_Click(sender, e)
                    End
                Case "EMAIL"
                    GlMAIL = True
                    Call ImportFromMailAcc(False)
                    Call ReadData()
                    Call CmdProcess_Click(sender, e)
                    End
            End Select
        End If

    End Sub

    Private Shared Function SqlText(ByVal value As String) As String
        ' Doubles single quotes so values fit inside the SQL literals built below; O'Neil becomes
        ' O''Neil.
        Return Replace(value, "'", "''")
    End Function

    Private Sub ReadData()

        Dim fecthedstr As String
        Dim mTableTemp() As String
        Dim MTABLE3 As JALRIVIATable
        Dim GLDONE As Boolean = False
        Dim GLFirst As Boolean = False

        ' RData1.txt is read first, and GLFirst records whether RData.txt has already been taken
        ' over, which decides the second pass.
        Dim sFile1 As String = System.Windows.Forms.Application.StartupPath + "\" + "RData1.txt"
KK:
        Dim fn1 As IO.FileInfo = New IO.FileInfo(sFile1)
        Dim str1 As String = ""
        Dim sArray As String() = New String() {}
        Try
            If Not fn1.Exists Then
                If sFile1 = System.Windows.Forms.Application.StartupPath + "\" + "RData1.txt" Then
                    sFile1 = System.Windows.Forms.Application.StartupPath + "\" + "RData.txt"
                    GLFirst = True
                    GoTo KK
                Else
                    Exit Sub
                End If
            Else

                ' RData.txt is renamed to RData1.txt by copy and delete, so every later step works
                ' on RData1.txt.
                If sFile1 = System.Windows.Forms.Application.StartupPath + "\" + "RData.txt" Then
                    FileCopy(System.Windows.Forms.Application.StartupPath + "\" + "RData.txt", System.Windows.Forms.Application.StartupPath + "\" + "RData1.txt")
                    Kill(System.Windows.Forms.Application.StartupPath + "\" + "RData.txt")
                    sFile1 = System.Windows.Forms.Application.StartupPath + "\" + "RData1.txt"
                    GLFirst = True
                End If

                Dim fs6 As IO.FileStream = New IO.FileStream(sFile1, IO.FileMode.Open)
                Dim r6 As IO.StreamReader = New IO.StreamReader(fs6)

                ' Each ReadLine overwrites fecthedstr, so only the file's last line is split into
                ' records.
                Do While r6.Peek > -1
                    fecthedstr = r6.ReadLine()
                Loop

                r6.Close()
                fs6.Close()

                Dim strExFile As String = ""

                mTableTemp = Split(fecthedstr, "#@@#", , CompareMethod.Binary)

                MTABLE3 = New JALRIVIATable
                Dim strname2, strname3, stradd1, stradd2 As String

                For i1 As Integer = 0 To mTableTemp.Length - 1
                    If mTableTemp(i1) & "" <> "" Then
                        Dim str2 As String() = Split(mTableTemp(i1), "#@#", , CompareMethod.Binary)
                        ' Mid cuts the name into 50-character pieces: a 120-character name gives
                        ' name2 as characters 1–50, name3 as 51–100 and name4 as 101–120, and
                        ' anything past 150 is dropped.
                        strname2 = Mid(str2(0), 1, 50)
                        strname3 = Mid(str2(0), 51, 50)
                        Dim strname4 As String = Mid(str2(0), 101, 50)
                        stradd1 = Mid(str2(3), 1, 50)
                        stradd2 = Mid(str2(3), 51, 50)
                        Dim stradd3 As String = Mid(str2(3), 101, 50)
                        ' A record is inserted only when no M_Recd row already has the same joined
                        ' name, so reading the same data again adds no duplicates.
                        MTABLE3.OpenTable("select * from misc_items where name2+name3+name4='" + SqlText(str2(0)) + "' and type = 'M_Recd'", dBalance)

                        If MTABLE3.Rows.Count = 0 Then
                            strExFile = "Insert into misc_items (type,name1,name2,name3,name4,name7,name8,name9,add1) values ('M_Recd','" + SqlText(str2(2)) + "','" + SqlText(strname2) + "','" + SqlText(strname3) + "','" + SqlText(strname4) + "','" + SqlText(stradd1) + "','" + SqlText(stradd2) + "','" + SqlText(stradd3) + "','" + SqlText(str2(1)) + "')"
                            ExecuteSQL1(strExFile, dBalance)
                        End If

                    End If

                Next
            End If
            Kill(System.Windows.Forms.Application.StartupPath + "\" + "RData1.txt")

            ' After RData1.txt, the method jumps back once to handle RData.txt; if that file is
            ' missing, Exit Sub ends the method.
            If GLFirst = False Then
                sFile1 = System.Windows.Forms.Application.StartupPath + "\" + "RData.txt"
                GoTo KK
            End If
        Catch ex As Exception
            ' An error skips the deletion and the second pass, so the file stays on disk.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub FrmMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

    End Sub

    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Main()
    End Sub

End Class
