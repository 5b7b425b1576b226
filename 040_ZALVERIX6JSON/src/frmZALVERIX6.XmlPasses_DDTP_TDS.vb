' Rewrites the DDTP and TDS1 schedule blocks of the XML text at ClientPath into the file named
' ClientPath plus "_Dup", moving a few buffered child lines after a later element. Each routine
' opens the source through the shared fs field and reads it line by line. Only lines of matched
' blocks are copied; all other lines are dropped. The first four characters of GlYear, read as a
' number, change the layout.
Option Strict Off
Option Explicit On
Imports System.IO
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies each block that contains StartStr and holds back the four lines after its opening
    ''' line, then adds a closing ScheduleDDTP tag if any block matched.
    ''' </summary>
    Private Sub edfunGeneral_DDTP(ByVal StartStr As String, ByVal EndStr As String)
        Dim Str2 As String

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim FW As New StreamWriter(fs1)
        Dim fr As New StreamReader(fs)
        Dim Flag As Boolean
        Flag = False
        While fr.Peek <> -1
            Str2 = fr.ReadLine
            ' This is a case-insensitive substring test. After the first block, StartStr becomes
            ' "<TaxPayment>", so later blocks are found by that tag instead.
            If InStr(Str2, StartStr, CompareMethod.Text) Then
                Flag = True
                ' The schedule's own opening line is written before the block's opening line.
                If StartStr = "<ScheduleDDTP >" Then
                    FW.WriteLine(Str2)
                    Str2 = fr.ReadLine
                End If
                FW.WriteLine(Str2)
                Str2 = fr.ReadLine
                Dim Str3 As String
                Str3 = Str2
                Str2 = fr.ReadLine
                Dim Str4 As String
                Str4 = Str2
                Str2 = fr.ReadLine
                Dim Str5 As String
                Str5 = Str2
                Str2 = fr.ReadLine
                Dim Str6 As String
                Str6 = Str2
                ' GlYear "2010-11" gives Val("2010") = 2010, so the lines through
                ' </NameOfBankAndBranch> go ahead of the four held lines. From 2011 on, the held
                ' lines are written in their original order.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    While InStr(Str2, "</NameOfBankAndBranch>", CompareMethod.Text) = 0 AndAlso fr.Peek <> -1
                        Str2 = fr.ReadLine
                        FW.WriteLine(Str2)
                    End While
                End If
                FW.WriteLine(Str3)
                FW.WriteLine(Str4)
                FW.WriteLine(Str5)
                FW.WriteLine(Str6)
                Str2 = fr.ReadLine
                FW.WriteLine(Str2)
                StartStr = "<TaxPayment>"
                If InStr(Str2, EndStr, CompareMethod.Text) Then
                    FW.WriteLine(Str2)
                    Exit While
                End If
            End If
        End While
        If Flag Then FW.WriteLine("    </ScheduleDDTP>")
        fr.Close()
        FW.Close()
    End Sub
    ''' <summary>
    ''' Copies each StartStr block, writing the lines through
    ''' &lt;/EmployerOrDeductorOrCollectDetl&gt; ahead of the two held lines, or five before 2011.
    ''' </summary>
    Private Sub edfunGeneral_TDS1(ByVal StartStr As String, ByVal EndStr As String)
        Dim Str As String
        Dim Str2 As String
        Dim Str3 As String
        Dim Str5 As String
        Dim Str6 As String
        Dim Str7 As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim f As New StreamWriter(fs1)
        Dim Fr As New StreamReader(fs)
        While Fr.Peek <> -1
            Str = Fr.ReadLine
            ' The match needs the four leading spaces, and this closing line is not copied.
            If Str = "    </ScheduleTDS1>" Then
                Exit While
            ElseIf InStr(Str, StartStr, CompareMethod.Text) And InStr(Str, Trim(EndStr), CompareMethod.Text) = 0 Then
                f.WriteLine(Str)
                Str = Fr.ReadLine
                Str2 = Str
                Str = Fr.ReadLine
                Str3 = Str
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    Str = Fr.ReadLine
                    Str5 = Str
                    Str = Fr.ReadLine
                    Str6 = Str
                    Str = Fr.ReadLine
                    Str7 = Str
                End If
                ' If the last held line already holds the closing tag, nothing is copied here.
                While InStr(Str, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0 AndAlso Fr.Peek <> -1
                    Str = Fr.ReadLine
                    f.WriteLine(Str)
                End While
                f.WriteLine(Str2)
                f.WriteLine(Str3)
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    f.WriteLine(Str5)
                    f.WriteLine(Str6)
                    f.WriteLine(Str7)
                End If
                Str = Fr.ReadLine
                If InStr(Str, EndStr, CompareMethod.Text) Then
                    f.WriteLine(Str)
                End If
            End If
        End While

        Fr.Close()
        f.Close()
    End Sub

End Class
