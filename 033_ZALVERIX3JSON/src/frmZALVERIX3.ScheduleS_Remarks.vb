' Rewrites the XML-like text file at ClientPath line by line. Selected blocks are copied into
' ClientPath & "_Dup", which is opened for append, while held-back lines are reordered, empty or
' zero-valued elements are dropped and stored rows are inserted from the Connection2 tables. Each
' call reopens ClientPath from the start through the shared _sourceStream field, so a series of
' calls builds _Dup piece by piece. Only edfunGeneral_1 or edfunGeneral_2_SI with flg set, and
' Remarks, copy _Dup over ClientPath and delete it, so the next call starts a fresh _Dup from the
' rebuilt file. Year rules read the first four characters of Glyear as a number, and lookups
' filter on Glcode.
Option Strict Off
Option Explicit On

Imports System.IO
Imports VB = Microsoft.VisualBasic
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the block from the first line containing StartStr to the line containing EndStr. The
    ''' four lines after the start line are moved to just before the EndStr line, and in each record
    ''' the four lines after its first three are moved to just after its &lt;/AddressDetail&gt;
    ''' line.
    ''' </summary>
    Private Sub edfunGeneral_80_2019(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Writer As New StreamWriter(fsDup)
        Dim Reader As New StreamReader(_sourceStream)
        Dim LineStr, Add1, Add2, Add3, Add4 As String
        Dim Flag As Integer
        Dim HEADER1 As String = ""
        Dim HEADER2 As String = ""
        Dim HEADER3 As String = ""
        Dim HEADER4 As String = ""


        ' Lines before StartStr are read but never written, so only the edited block reaches _Dup.
        While Reader.Peek > -1
            LineStr = Reader.ReadLine
            If InStr(LineStr, StartStr, CompareMethod.Text) Then
                'start edit 

                Writer.WriteLine(LineStr)
                ' These four lines are held back and written just before the EndStr line.
                HEADER1 = Reader.ReadLine()
                HEADER2 = Reader.ReadLine()
                HEADER3 = Reader.ReadLine()
                HEADER4 = Reader.ReadLine()

                'END Edit
                LineStr = Reader.ReadLine
                ' Each pass handles one record: three lines are copied as they stand, the next
                ' four are held in Add1 to Add4, and copying resumes after them.
                Do
                    Writer.WriteLine(LineStr)

                    LineStr = Reader.ReadLine
                    Writer.WriteLine(LineStr)

                    LineStr = Reader.ReadLine
                    Writer.WriteLine(LineStr)

                    'Added from the <AddressDetail> to </AddressDetail>
                    LineStr = Reader.ReadLine
                    Add1 = LineStr
                    LineStr = Reader.ReadLine
                    Add2 = LineStr
                    LineStr = Reader.ReadLine
                    Add3 = LineStr
                    LineStr = Reader.ReadLine
                    Add4 = LineStr
                    'End
                    Do While InStr(LineStr, "</AddressDetail>", CompareMethod.Text) = 0
                        LineStr = Reader.ReadLine
                        Writer.WriteLine(LineStr)

                    Loop
                    Writer.WriteLine(Add1)
                    Writer.WriteLine(Add2)
                    Writer.WriteLine(Add3)
                    Writer.WriteLine(Add4)

                    ' After the held address lines, one line is copied and the next one decides:
                    ' EndStr ends the block, and anything else is written as the first line of the
                    ' next record.
                    LineStr = Reader.ReadLine
                    Writer.WriteLine(LineStr)
                    LineStr = Reader.ReadLine

                    If InStr(LineStr, EndStr, CompareMethod.Text) Then
                        Exit Do
                    End If
                Loop
                Writer.WriteLine(HEADER1)
                Writer.WriteLine(HEADER2)
                Writer.WriteLine(HEADER3)
                Writer.WriteLine(HEADER4)

                ' The Do loop exits only after EndStr is found, so the EndStr line follows the
                ' four header lines.
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    Writer.WriteLine(LineStr)
                Else

                End If
                Flag = 1
            End If
        End While
        Reader.Close()
        Writer.Close()
    End Sub

    ''' <summary>
    ''' Appends only the first line containing FindStr to the _Dup file. With flg set, _Dup replaces
    ''' ClientPath and is deleted, so the next call reads the rebuilt file and appends to a fresh
    ''' _Dup.
    ''' </summary>
    Private Sub edfunGeneral_1(ByVal FindStr As String, Optional ByVal flg As Boolean = False)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Writer As New StreamWriter(fsDup)
        Dim Reader As New StreamReader(_sourceStream)
        Dim LineStr As String

        While Reader.Peek > -1
            LineStr = Reader.ReadLine
            ' CompareMethod.Text makes the match ignore case, and Exit While stops after the first
            ' matching line.
            If InStr(LineStr, FindStr, CompareMethod.Text) Then
                Writer.WriteLine(LineStr)
                Exit While
            End If
        End While
        ' Closing the reader releases ClientPath, which has to happen before CopyTo overwrites it.
        Reader.Close()
        Writer.Close()
        If flg = True Then
            Dim srcDir As New System.IO.FileInfo(ClientPath & "_Dup")
            Dim destdir As System.IO.FileInfo
            destdir = srcDir.CopyTo(ClientPath, True)
            srcDir.Delete()
        End If

    End Sub

    ''' <summary>
    ''' Copies the run of blocks that begins at the first line containing StartStr, ending each
    ''' block at a line containing EndStr and carrying on while the next line starts another block.
    ''' For example, two back-to-back blocks are both copied, and the first later line without
    ''' StartStr stops the scan unwritten. With flg set, _Dup then replaces ClientPath.
    ''' </summary>
    Private Sub edfunGeneral_2_SI(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)

        Dim rs As New ADODB.Recordset
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Writer As New StreamWriter(fsDup)
        Dim Reader As New StreamReader(_sourceStream)
        Dim LineStr As String
        Dim Flag As Integer
        While Reader.Peek > -1
            LineStr = Reader.ReadLine
            ' Flag stays 0 until the first start line is written; before that, lines without
            ' StartStr are skipped, and afterwards every line is copied.
            If Flag = 1 Then
            ElseIf InStr(LineStr, StartStr, CompareMethod.Text) = 0 Then
                Continue While
            End If
            Writer.WriteLine(LineStr)
            If InStr(LineStr, EndStr, CompareMethod.Text) Then
                ' The line after a block end is read here, so a following start line is written at
                ' once without being checked for EndStr itself.
                LineStr = Reader.ReadLine
                If InStr(LineStr, StartStr, CompareMethod.Text) Then
                    Writer.WriteLine(LineStr)
                Else
                    Exit While
                End If
            End If
            Flag = 1
        End While
        Reader.Close()
        Writer.Close()
        If flg = True Then
            Dim srcDir As New System.IO.FileInfo(ClientPath & "_Dup")
            Dim destdir As System.IO.FileInfo
            destdir = srcDir.CopyTo(ClientPath, True)
            srcDir.Delete()

        End If
    End Sub
    ''' <summary>
    ''' Copies one block, from the first line containing StartStr but not EndStr through the first
    ''' later line containing EndStr, leaving out empty &lt;PANofEmployer /&gt; lines.
    ''' </summary>
    Private Sub edfunGeneral_S(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Writer As New StreamWriter(fsDup)
        Dim Reader As New StreamReader(_sourceStream)
        Dim LineStr As String
        Dim Flag As Integer
        While Reader.Peek > -1
            LineStr = Reader.ReadLine
            If Flag = 1 Then
            ElseIf Not (InStr(LineStr, StartStr, CompareMethod.Text) <> 0 And InStr(LineStr, Trim$(EndStr), CompareMethod.Text) = 0) Then
                Continue While
            End If
            ' Only the exact empty tag after trimming is dropped; a PAN element with a value is
            ' copied.
            If Trim$(LineStr) = "<PANofEmployer />" Then
                Continue While
            End If
            Writer.WriteLine(LineStr)

            If InStr(LineStr, EndStr, CompareMethod.Text) Then
                Exit While
            End If
            Flag = 1
        End While
        Reader.Close()
        Writer.Close()
    End Sub

    ''' <summary>
    ''' Copies from the first line containing StartStr but not EndStr up to the &lt;/ScheduleS&gt;
    ''' line, which is not written. After the start, EndStr no longer ends copying, so every
    ''' following block is taken. Empty PAN and TAN tags are dropped, and later years reorder other
    ''' allowances and insert stored salary lines.
    ''' </summary>
    Private Sub edfunGeneral_SMulti(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Writer As New StreamWriter(fsDup)
        Dim Reader As New StreamReader(_sourceStream)
        Dim LineStr As String
        Dim Flag As Integer
        Dim Looprun As Boolean = False
        Dim TempStr As String = ""
        Dim ToEmployeeName As String = ""
        Dim RsEfile As New ADODB.Recordset
        ' A client-side cursor gives a real RecordCount for the checks below.
        RsEfile.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        While Reader.Peek > -1
            LineStr = Reader.ReadLine
            If Trim(LineStr) = "</ScheduleS>" Then
                Exit While
            End If
            If Flag = 1 Then
            ElseIf Not (InStr(LineStr, StartStr, CompareMethod.Text) <> 0 And InStr(LineStr, Trim$(EndStr), CompareMethod.Text) = 0) Then
                Continue While
            End If
            If Trim$(LineStr) = "<PANofEmployer />" Or Trim$(LineStr) = "<TANofEmployer />" Then
                Continue While
            End If

            ' The first four characters of Glyear are read as a year; for example, a value
            ' starting with 2018 runs this block but not the 2019 one below.
            If Val(Mid$(Glyear, 1, 4)) >= 2018 Then
                ' When the line after <OtherAllowances> holds <OthersIncTotal>, that total is held
                ' in TempStr and written just before </OtherAllowances>, moving it from first to
                ' last child. The line after the total goes on through the rest of this pass.
                If Trim$(LineStr) = "<OtherAllowances>" Then
                    Writer.WriteLine(LineStr)
                    LineStr = Reader.ReadLine
                    If InStr(LineStr, "<OthersIncTotal>", CompareMethod.Text) Then
                        TempStr = LineStr
                        Looprun = True
                        LineStr = Reader.ReadLine
                    End If

                End If
                ' Looprun stays set across passes, so the held total is written on whichever later
                ' line closes the allowances.
                If Looprun And Trim$(LineStr) = "</OtherAllowances>" Then
                    Writer.WriteLine(TempStr)
                    TempStr = ""
                    Looprun = False
                End If
            End If
            ' The current line is written before any inserted rows, so stored lines follow the
            ' closing tags tested below.
            Writer.WriteLine(LineStr)
            Flag = 1
            If Val(Mid$(Glyear, 1, 4)) >= 2019 Then
                If InStr(LineStr, "</NameOfEmployer>", CompareMethod.Text) Then
                    ' "<NameOfEmployer>" is 16 characters, so Mid$ from 17 leaves the name, and
                    ' "&amp;" is turned back to "&" to match txt1. For example, "<NameOfEmployer>A
                    ' &amp; B</NameOfEmployer>" gives "A & B". The name stays set until the next
                    ' employer name replaces it.
                    ToEmployeeName = Trim$(Mid$(LineStr, 1, InStr(LineStr, "</NameOfEmployer>", CompareMethod.Text) - 1))
                    ToEmployeeName = Replace(Mid$(ToEmployeeName, 17), "&amp;", "&")
                End If
                ' Rows are inserted only after an employer name has been seen. num2 picks the
                ' section: 1 after </Salary>, 2 after </ValueOfPerquisites> and 3 after
                ' </ProfitsinLieuOfSalary>, and rows come in order of val(num1).
                If ToEmployeeName <> "" Then
                    If InStr(LineStr, "</Salary>", CompareMethod.Text) Then
                        ' Single quotes are doubled to keep code and name inside the SQL string
                        ' literals; a name such as A'B becomes A''B.
                        RsEfile.Open("select * from efile where code = '" & Replace(Trim$(Glcode), "'", "''") & "'  and type='SALARY' and txt1 = '" & Replace(ToEmployeeName, "'", "''") & "' and num2  = '1' order by val(num1)", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If RsEfile.RecordCount > 0 Then
                            RsEfile.MoveFirst()
                            Do While Not (RsEfile.EOF)
                                ' Appending an empty string turns a Null txtmem into an empty line
                                ' instead of failing.
                                Writer.WriteLine(Trim$(RsEfile.Fields("txtmem").Value & ""))
                                RsEfile.MoveNext()
                            Loop
                        End If
                        ' The recordset is closed after each lookup so it can be reopened for the
                        ' next tag.
                        RsEfile.Close()
                    End If
                    If InStr(LineStr, "</ValueOfPerquisites>", CompareMethod.Text) Then
                        RsEfile.Open("select * from efile where code = '" & Replace(Trim$(Glcode), "'", "''") & "'  and type='SALARY' and txt1 = '" & Replace(ToEmployeeName, "'", "''") & "' and num2  = '2' order by val(num1)", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If RsEfile.RecordCount > 0 Then
                            RsEfile.MoveFirst()
                            Do While Not (RsEfile.EOF)
                                Writer.WriteLine(Trim$(RsEfile.Fields("txtmem").Value & ""))
                                RsEfile.MoveNext()
                            Loop
                        End If
                        RsEfile.Close()
                    End If
                    If InStr(LineStr, "</ProfitsinLieuOfSalary>", CompareMethod.Text) Then
                        RsEfile.Open("select * from efile where code = '" & Replace(Trim$(Glcode), "'", "''") & "'  and type='SALARY' and txt1 = '" & Replace(ToEmployeeName, "'", "''") & "' and num2  = '3' order by val(num1)", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If RsEfile.RecordCount > 0 Then
                            RsEfile.MoveFirst()
                            Do While Not (RsEfile.EOF)
                                Writer.WriteLine(Trim$(RsEfile.Fields("txtmem").Value & ""))
                                RsEfile.MoveNext()
                            Loop
                        End If
                        RsEfile.Close()
                    End If
                End If
            End If

        End While
        Reader.Close()
        Writer.Close()
    End Sub

    ''' <summary>
    ''' Adds the return's notes from ret_taxes to the end of ClientPath as an XML comment, but only
    ''' when a NOTES row exists and the first row's Notes is not blank. The whole file is copied to
    ''' _Dup, the comment is added, and _Dup then replaces ClientPath.
    ''' </summary>
    Private Sub Remarks()
        Dim rsRet As New ADODB.Recordset
        rsRet.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsRet.Open("select * from ret_taxes where code = '" & Replace(Trim$(Glcode), "'", "''") & "'  and d_type='NOTES'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsRet.RecordCount > 0 Then
            rsRet.MoveFirst()
            If Trim$(rsRet.Fields("Notes").Value & "") <> "" Then
                _sourceStream = New FileStream(ClientPath, FileMode.Open)
                ' _Dup is opened for append, so any lines already in it end up ahead of the copied
                ' file.
                Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
                Dim Writer As New StreamWriter(fsDup)
                Dim Reader As New StreamReader(_sourceStream)
                Dim LineStr As String

                While Reader.Peek > -1
                    LineStr = Reader.ReadLine
                    Writer.WriteLine(LineStr)
                End While
                Writer.WriteLine("<!-- NOTES ON RETURN")
                ' XML comments may not contain "--", so each is broken up, and the second pass
                ' catches runs the first leaves; for example "---" becomes "- --" and then "- -
                ' -".
                Writer.WriteLine("Notes: " & Replace(Replace(Trim(rsRet.Fields("Notes").Value & ""), "--", "- -"), "--", "- -") & " -->")
                Reader.Close()
                Writer.Close()
                ' The reader was closed above, so ClientPath is free to be overwritten before _Dup
                ' is deleted.
                Dim srcDir As New System.IO.FileInfo(ClientPath & "_Dup")
                Dim destdir As System.IO.FileInfo
                destdir = srcDir.CopyTo(ClientPath, True)
                srcDir.Delete()

            End If
        End If
        rsRet.Close()
        rsRet = Nothing

    End Sub
    ''' <summary>
    ''' Copies each block that starts at a line containing StartStr but not EndStr, moving the three
    ''' lines after its start to just after its &lt;/EmployerOrDeductorOrCollectDetl&gt; line.
    ''' Scanning stops at the exact line "    &lt;/ScheduleTCS&gt;", which is not written.
    ''' </summary>
    Private Sub edfunGeneral_TCS(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Writer As New StreamWriter(fsDup)
        Dim Reader As New StreamReader(_sourceStream)
        Dim LineStr, Add1, Add2, Add3 As String

        While Reader.Peek > -1
            LineStr = Reader.ReadLine
            ' The end test compares the untrimmed line, so it matches only with exactly four
            ' leading spaces.
            If LineStr = "    </ScheduleTCS>" Then
                Exit While
            End If
            ' With Option Strict Off, InStr's position And the Boolean test gives the position
            ' when EndStr is absent (True is -1, all bits set) and 0 when present; for example, 5
            ' And True gives 5, so the block starts.
            If InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim$(EndStr), CompareMethod.Text) = 0 Then
                Writer.WriteLine(LineStr)

                LineStr = Reader.ReadLine
                Add1 = LineStr

                LineStr = Reader.ReadLine
                Add2 = LineStr

                LineStr = Reader.ReadLine
                Add3 = LineStr

                ' Add3 is the first line tested, so lines after it are copied up to and including
                ' the closing detail tag.
                Do While InStr(LineStr, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    LineStr = Reader.ReadLine
                    Writer.WriteLine(LineStr)
                Loop

                If Val(Mid$(Glyear, 1, 4)) >= 2018 Then
                    ' & binds more loosely than -, so the year minus one is built first; with
                    ' Glyear starting 2019, the line <DeductedYr>2018</DeductedYr> is dropped.
                    If Trim$(Add1) = "<DeductedYr>" & Val(Mid$(Glyear, 1, 4)) - 1 & "</DeductedYr>" Then
                        Add1 = ""
                    End If
                End If
                If Add1 <> "" Then Writer.WriteLine(Add1)
                Writer.WriteLine(Add2)
                Writer.WriteLine(Add3)

                ' Only a following line holding EndStr is written; any other line read here is
                ' left out.
                LineStr = Reader.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    Writer.WriteLine(LineStr)
                End If
            End If
        End While

        Reader.Close()
        Writer.Close()

    End Sub
    ''' <summary>
    ''' Rewrites TDS blocks up to &lt;/ScheduleTDS2&gt; when TempSEC is 1 or &lt;/ScheduleTDS3&gt;
    ''' when it is 2. Each start line is written, the next seven lines are held, the detail section
    ''' is copied, and the held lines follow it. Empty certificate numbers, the prior-year
    ''' DeductedYr, a zero brought-forward amount and, from 2018, zero TaxDeductedOwnHands lines are
    ''' left out.
    ''' </summary>
    Private Sub edfunGeneral_TDS2_2014(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Writer As New StreamWriter(fsDup)
        Dim Reader As New StreamReader(_sourceStream)
        Dim LineStr As String
        Dim LineStr1 As String = "", LineStr2 As String = "", LineStr3 As String = "", LineStr4 As String = "", LineStr5 As String = "", LineStr6 As String = "", LineStr7 As String = ""
        Dim yearcheck As Boolean = False
        Dim sc1Start As String = "<EmployerOrDeductorOrCollectDetl>"
        ' The closing pattern has no >, so InStr matches wherever the closing tag begins.
        Dim sc1end As String = "</EmployerOrDeductorOrCollectDetl"
        ' Only from 2018 does TempSEC 2 switch to the Tds3 detail tags; earlier years keep the
        ' default pair for both values.
        If Val(Mid$(Glyear, 1, 4)) >= 2018 Then
            If TempSEC = 1 Then
                sc1Start = "<EmployerOrDeductorOrCollectDetl>"
                sc1end = "</EmployerOrDeductorOrCollectDetl"

            ElseIf TempSEC = 2 Then
                sc1Start = "<EmployerOrDeductorOrCollectDetlTds3>"
                sc1end = "</EmployerOrDeductorOrCollectDetlTds3"
            End If
        End If
        While Reader.Peek > -1
            LineStr = Reader.ReadLine
            If TempSEC = 1 And Trim$(LineStr) = Trim$("</ScheduleTDS2>") Then
                Exit While
            End If
            If TempSEC = 2 And Trim$(LineStr) = Trim$("</ScheduleTDS3>") Then
                Exit While
            End If
            ' As in edfunGeneral_TCS, Integer And Boolean gives InStr's position when EndStr is
            ' absent and 0 otherwise, so a line is skipped unless it holds StartStr without
            ' EndStr.
            If (InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim$(EndStr), CompareMethod.Text) = 0) = 0 Then Continue While

            Writer.WriteLine(LineStr)

            LineStr = Reader.ReadLine
            LineStr1 = LineStr

            If Val(Mid$(Glyear, 1, 4)) >= 2018 Then
                ' From 2018, a TDSCreditName of S is written straight after the start line instead
                ' of being held.
                If Trim$(LineStr) = "<TDSCreditName>S</TDSCreditName>" Then
                    Writer.WriteLine(LineStr)
                    LineStr1 = ""
                End If
            End If

            LineStr = Reader.ReadLine
            LineStr2 = LineStr

            LineStr = Reader.ReadLine
            LineStr3 = LineStr

            LineStr = Reader.ReadLine
            LineStr4 = LineStr

            LineStr = Reader.ReadLine
            LineStr5 = LineStr

            LineStr = Reader.ReadLine
            LineStr6 = LineStr
            LineStr = Reader.ReadLine
            LineStr7 = LineStr
            If Val(Mid$(Glyear, 1, 4)) >= 2018 Then
                ' When the sixth held line opens the detail section, it and the next line are
                ' written now so the section stays in place; otherwise both are written after
                ' LineStr5.
                If Trim$(LineStr6) = sc1Start Then
                    Writer.WriteLine(LineStr6)
                    Writer.WriteLine(LineStr7)
                    LineStr6 = ""
                    LineStr7 = ""
                End If
            End If

            ' LineStr7 is the first line tested, so if it already closes the section, no further
            ' lines are copied here.
            Do While InStr(LineStr, sc1end, CompareMethod.Text) = 0
                LineStr = Reader.ReadLine
                Writer.WriteLine(LineStr)
            Loop

            ' Held lines already written or holding an empty UniqueTDSCerNo tag are left out.
            If Trim$(LineStr1) <> Trim$("<UniqueTDSCerNo />") And LineStr1 <> "" Then Writer.WriteLine(LineStr1)

            If Trim$(LineStr2) <> Trim$("<UniqueTDSCerNo />") And LineStr2 <> "" Then Writer.WriteLine(LineStr2)

            If Val(Mid$(Glyear, 1, 4)) >= 2018 Then
                If Trim$(LineStr3) = "<DeductedYr>" & Val(Mid$(Glyear, 1, 4)) - 1 & "</DeductedYr>" Then
                    LineStr3 = ""
                End If
            End If
            If LineStr3 <> "" Then Writer.WriteLine(LineStr3)

            If Trim$(LineStr4) = "<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>" Then
                LineStr4 = ""
            End If
            If LineStr4 <> "" Then Writer.WriteLine(LineStr4)
            If Val(Mid$(Glyear, 1, 4)) >= 2018 Then
                ' From 2018 the line after the detail section is read; it is copied with its
                ' section only when it opens TaxDeductCreditDtls, and is left out otherwise.
                LineStr = Reader.ReadLine()
                If Trim$(LineStr) = "<TaxDeductCreditDtls>" Then
                    Writer.WriteLine(LineStr)
                    While InStr(LineStr, "</TaxDeductCreditDtls", CompareMethod.Text) = 0
                        LineStr = Reader.ReadLine()
                        If Trim$(LineStr) = "<TaxDeductedOwnHands>0</TaxDeductedOwnHands>" Then
                            LineStr = ""
                        Else
                            Writer.WriteLine(LineStr)
                        End If

                    End While
                End If
            End If
            Writer.WriteLine(LineStr5)
            If LineStr6 <> "" Then Writer.WriteLine(LineStr6)
            If LineStr7 <> "" Then Writer.WriteLine(LineStr7)

            ' Only a following line holding EndStr is written; any other line read here is left
            ' out.
            LineStr = Reader.ReadLine

            If InStr(LineStr, EndStr, CompareMethod.Text) Then
                Writer.WriteLine(LineStr)
            End If

        End While

        Reader.Close()
        Writer.Close()

    End Sub

End Class
