' Rewrites the client's return XML by reading ClientPath line by line and writing to a second
' file, ClientPath & "_Dup", opened in append mode. edfunGeneral_SMulti copies a Schedule S
' section that begins at a line holding StartStr. It moves the OthersIncTotal line to the end of
' its block. From year 2019 it also inserts stored salary lines from the efile table for the
' current employer. Remarks copies the whole file, adds the saved return notes as an XML comment,
' copies _Dup back over ClientPath and deletes it. Both methods assign _sourceStream and use
' mdMain's code, year and connection.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.IO
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

#Region "General Single Basis for multiple records (TTM)"
    Private Sub edfunGeneral_SMulti(ByVal StartStr As String, ByVal EndStr As String)

        Dim nameOfEmpr As String = ""

        Dim rs1 As ADODB.Recordset
        rs1 = New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClientBatch

        ' Append mode keeps anything already in _Dup, so this output lands after it.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim writer As New StreamWriter(fs1)
        Dim reader As New StreamReader(_sourceStream)

        Dim str As String
        Dim tap As Integer

        Dim ExtraAllowance As Boolean = False
        Dim OthrIncTotal As String = ""

        Do While reader.Peek() > -1
            str = reader.ReadLine()

            ' The closing </ScheduleS> line ends the copy and is not itself written.
            If Trim(str) = "</ScheduleS>" Then
                Exit Do
            End If

            ' tap latches on. Copying starts at a line that contains StartStr but not EndStr.
            ' After that, every later line is copied, whatever it holds, until </ScheduleS>.
            If tap = 1 OrElse (InStr(str, StartStr, CompareMethod.Text) <> 0 And InStr(str, Trim(EndStr), CompareMethod.Text) = 0) Then
                ' Empty self-closing PAN and TAN tags are dropped from the output.
                If Trim(str) = "<PANofEmployer />" Or Trim(str) = "<TANofEmployer />" Then Continue Do

                ' Only the first four characters of GlYear count. For example, a year starting
                ' "2019" gives Val 2019, which turns on both the 2018 and the 2019 blocks.
                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
                    If Trim(str) = "<OtherAllowances>" Then
                        writer.WriteLine(str)
                        str = reader.ReadLine()
                        ' If the line after <OtherAllowances> is OthersIncTotal, it is held back
                        ' and not written yet. The next line is then read so that it is processed
                        ' in this same pass.
                        If InStr(str, "<OthersIncTotal>", CompareMethod.Text) <> 0 Then
                            OthrIncTotal = str
                            ExtraAllowance = True
                            str = reader.ReadLine()
                        End If
                    End If
                    ' The held OthersIncTotal line is written just before </OtherAllowances>. So
                    ' it moves from the first to the last entry of the block.
                    If ExtraAllowance And Trim(str) = "</OtherAllowances>" Then
                        writer.WriteLine(OthrIncTotal)
                        OthrIncTotal = ""
                        ExtraAllowance = False
                    End If
                End If

                writer.WriteLine(str)
                tap = 1

                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then

                    If InStr(str, "</NameOfEmployer>", CompareMethod.Text) <> 0 Then
                        ' Mid from 17 skips the 16-character <NameOfEmployer> tag. "&amp;" is
                        ' turned back into "&" before the name is matched against txt1.
                        nameOfEmpr = Trim(Mid(str, 1, InStr(str, "</NameOfEmployer>", CompareMethod.Text) - 1))
                        nameOfEmpr = Replace(Mid(nameOfEmpr, 17), "&amp;", "&")
                    End If

                    ' nameOfEmpr keeps its value across lines. The tags below are matched to the
                    ' most recent NameOfEmployer seen.
                    If nameOfEmpr <> "" Then
                        If InStr(str, "</Salary>", CompareMethod.Text) <> 0 Then
                            ' num2 picks the group of stored lines. Group 1 follows </Salary>, 2
                            ' follows </ValueOfPerquisites> and 3 follows
                            ' </ProfitsinLieuOfSalary>. Each group is ordered by the numeric value
                            ' of num1.
                            rs1.Open("select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'  and type='SALARY' and txt1 = '" & Replace(nameOfEmpr, "'", "''") & "' and num2  = '1' order by val(num1)", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                            If rs1.RecordCount > 0 Then
                                rs1.MoveFirst()
                                Do While rs1.EOF = False
                                    writer.WriteLine(Trim(rs1.Fields("txtmem").Value & ""))
                                    rs1.MoveNext()
                                Loop
                            End If
                            rs1.Close()
                        End If

                        If InStr(str, "</ValueOfPerquisites>", CompareMethod.Text) <> 0 Then
                            rs1.Open("select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'  and type='SALARY' and txt1 = '" & Replace(nameOfEmpr, "'", "''") & "' and num2  = '2' order by val(num1)", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                            If rs1.RecordCount > 0 Then
                                rs1.MoveFirst()
                                Do While rs1.EOF = False
                                    writer.WriteLine(Trim(rs1.Fields("txtmem").Value & ""))
                                    rs1.MoveNext()
                                Loop
                            End If
                            rs1.Close()
                        End If

                        If InStr(str, "</ProfitsinLieuOfSalary>", CompareMethod.Text) <> 0 Then
                            rs1.Open("select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'  and type='SALARY' and txt1 = '" & Replace(nameOfEmpr, "'", "''") & "' and num2  = '3' order by val(num1)", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                            If rs1.RecordCount > 0 Then
                                rs1.MoveFirst()
                                Do While rs1.EOF = False
                                    writer.WriteLine(Trim(rs1.Fields("txtmem").Value & ""))
                                    rs1.MoveNext()
                                Loop
                            End If
                            rs1.Close()
                        End If
                    End If
                End If

            End If
        Loop

        ' Closing the reader also closes _sourceStream.
        reader.Close()
        writer.Close()


    End Sub

#End Region

#Region "Remarks on Return"

    Private Sub Remarks()
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClientBatch
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'  and d_type='NOTES'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' When there is more than one NOTES row, only the first row's Notes are used.
        If rs.RecordCount > 0 Then rs.MoveFirst()

        If rs.RecordCount > 0 Then
            If Trim(rs.Fields("Notes").Value & "") <> "" Then
                _sourceStream = New FileStream(ClientPath, FileMode.Open)
                Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
                Dim writer As New StreamWriter(fs1)
                Dim reader As New StreamReader(_sourceStream)

                Dim str As String
                Do While reader.Peek() > -1
                    str = reader.ReadLine()
                    writer.WriteLine(str)
                Loop

                writer.WriteLine("<!-- NOTES ON RETURN")
                ' The text goes inside an XML comment, which cannot contain "--". One Replace pass
                ' on "---" gives "- --". The second pass turns that into "- - -".
                writer.WriteLine("Notes: " & Replace(Replace(Trim(rs.Fields("Notes").Value & ""), "--", "- -"), "--", "- -") & " -->")
                ' Both streams are closed before CopyTo, so ClientPath is no longer held open when
                ' it is overwritten.
                reader.Close()
                writer.Close()
                Dim existingFile As New IO.FileInfo(ClientPath & "_Dup")
                ' CopyTo with overwrite replaces the original file. Deleting _Dup afterwards means
                ' the next append starts from an empty file.
                Dim newFile As IO.FileInfo = existingFile.CopyTo(ClientPath, True)
                existingFile.Delete()
            End If
        End If

        rs.Close()
        rs = Nothing
    End Sub

#End Region

End Class
