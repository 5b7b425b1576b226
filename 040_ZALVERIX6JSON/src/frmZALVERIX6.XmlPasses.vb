' Rebuilds a generated XML file section by section: each routine reads the file at ClientPath line
' by line and appends a copy of selected sections to ClientPath plus "_Dup". Some child lines are
' held back and written later, so elements come out in a different order. The reading routines
' find a section by a case-insensitive search for StartStr and assume a fixed line layout after
' it. They then copy blocks up to known closing tags, and lines outside matched sections are not
' copied. Every routine opens its own reader on the shared fs field and closes it, and each one
' appends to the output, so the order in which callers invoke them fixes the order of sections in
' the output; the two 10GEN routines instead build a deduction block from database rows through
' the shared ADODB connection con.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.IO
Imports System.Xml
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Reorders each section containing StartStr that comes before the "    &lt;/ScheduleHP&gt;"
    ''' line. The five lines after the start line are taken as slots, and so is the sixth unless it
    ''' opens AddressDetail. Traced output order: start line, slot 1, AddressDetail block, slots 2
    ''' and 3, lines up to Rentdetails, slots 4 to 6, Rentdetails block, then the EndStr line.
    ''' </summary>
    Private Sub edfunGeneral_H_2012(ByVal StartStr As String, ByVal EndStr As String)
        Dim StrAddress As String
        Dim StrAddress1 As String
        Dim StrAddress2 As String
        Dim StrAddress3 As String
        Dim StrAddress4 As String
        Dim StrAddress5 As String
        ' FileMode.Open needs the input to exist, while FileMode.Append creates the _Dup file when
        ' absent and adds to its end, so output from earlier calls is kept.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim aswr = New StreamWriter(fsn)
        ' Closing this reader at the end also closes the stream held in the shared fs field.
        Dim asr = New StreamReader(fs)
        Dim str As String
        Dim Index As Integer
        '** To create the XML
        StrAddress = ""
        StrAddress1 = ""
        StrAddress2 = ""
        StrAddress3 = ""
        StrAddress4 = ""
        StrAddress5 = ""
        Dim blnFlag As Boolean = False
        ' The comparison is exact, indentation included, so a closing tag with other spacing does
        ' not stop the scan.
        While asr.Peek > -1
            str = asr.ReadLine
            If str = "    </ScheduleHP>" Then
                Exit While
            End If
            ' InStr with CompareMethod.Text finds StartStr anywhere in the line, ignoring case;
            ' each later match starts a new section, so repeated entries are reordered one by one.
            If InStr(str, StartStr, CompareMethod.Text) Then
                ' Slots are reset per section so text from a previous entry cannot be written into
                ' this one.
                StrAddress = ""
                StrAddress1 = ""
                StrAddress2 = ""
                StrAddress3 = ""
                StrAddress4 = ""
                StrAddress5 = ""
                aswr.WriteLine(str)
                str = asr.ReadLine
                StrAddress = str

                str = asr.ReadLine
                StrAddress1 = str

                str = asr.ReadLine
                StrAddress2 = str

                str = asr.ReadLine
                StrAddress3 = str

                str = asr.ReadLine
                StrAddress4 = str


                ' When the sixth line is the AddressDetail opening, the flag makes the copy loop
                ' below write it first so it stays in front of its block.
                str = asr.ReadLine
                blnFlag = False
                If Trim(str) = "<AddressDetail>" Then
                    blnFlag = True
                Else
                    StrAddress5 = str
                End If

                ' Slots that are blank or only spaces are dropped rather than written as empty
                ' lines.
                If Trim(StrAddress) <> "" Then
                    aswr.WriteLine(StrAddress)
                End If
                ' Copies the address block through its closing tag. When the sixth line was held
                ' instead, the opening tag is reached by the read at the bottom and written there.
                While InStr(str, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(str) = "<AddressDetail>" And blnFlag = True Then
                        aswr.WriteLine(str)
                    End If
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                End While
                If Trim(StrAddress1) <> "" Then
                    aswr.WriteLine(StrAddress1)
                End If
                If Trim(StrAddress2) <> "" Then
                    aswr.WriteLine(StrAddress2)
                End If
                ' Lines between the AddressDetail close and the Rentdetails opening pass through;
                ' the Rentdetails line itself stays in str until the slots meant for before it are
                ' written.
                str = asr.ReadLine
                While InStr(str, "<Rentdetails>", CompareMethod.Text) = 0
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                End While
                If Trim(StrAddress3) <> "" Then
                    aswr.WriteLine(StrAddress3)
                End If
                If Trim(StrAddress4) <> "" Then
                    aswr.WriteLine(StrAddress4)
                End If
                If Trim(StrAddress5) <> "" Then
                    aswr.WriteLine(StrAddress5)
                End If
                ' Copies the Rentdetails block, starting with the line already in str and ending
                ' with the line that holds the closing tag.
                While InStr(str, "</Rentdetails>", CompareMethod.Text) = 0
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                End While
                aswr.WriteLine(str)
                ' The line after the block is written only when it holds EndStr; any other line
                ' there is skipped before the scan goes on.
                str = asr.ReadLine
                If InStr(str, EndStr, CompareMethod.Text) Then aswr.WriteLine(str)
                Index = 1
            End If
        End While
        asr.Close()
        aswr.Close()
    End Sub

    ''' <summary>
    ''' Works like the 2012 routine but with three slots: the first two lines after the start line,
    ''' and a third unless it opens AddressDetail. All three go after the AddressDetail block,
    ''' followed by every line up to and including the one holding &lt;/Rentdetails&gt;. Traced
    ''' order: start line, AddressDetail block, slots 1 to 3, remaining lines through
    ''' &lt;/Rentdetails&gt;, EndStr line.
    ''' </summary>
    Private Sub edfunGeneral_H(ByVal StartStr As String, ByVal EndStr As String)
        Dim StrAddress As String
        Dim StrAddress1 As String
        Dim StrAddress2 As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim aswr = New StreamWriter(fsn)
        Dim asr = New StreamReader(fs)
        Dim str As String
        Dim Index As Integer
        '** To create the XML
        StrAddress = ""
        StrAddress1 = ""
        StrAddress2 = ""
        Dim blnFlag As Boolean = False
        While asr.Peek > -1
            str = asr.ReadLine
            If str = "    </ScheduleHP>" Then
                Exit While
            End If
            If InStr(str, StartStr, CompareMethod.Text) Then
                StrAddress = ""
                StrAddress1 = ""
                StrAddress2 = ""
                aswr.WriteLine(str)
                str = asr.ReadLine
                StrAddress = str

                str = asr.ReadLine
                StrAddress1 = str

                str = asr.ReadLine
                blnFlag = False
                If Trim(str) = "<AddressDetail>" Then
                    blnFlag = True
                Else
                    StrAddress2 = str
                End If


                While InStr(str, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(str) = "<AddressDetail>" And blnFlag = True Then
                        aswr.WriteLine(str)
                    End If
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                End While
                ' Unlike the 2012 routine, the first slot is written after the address block, not
                ' before it.
                If Trim(StrAddress) <> "" Then
                    aswr.WriteLine(StrAddress)
                End If
                If Trim(StrAddress1) <> "" Then
                    aswr.WriteLine(StrAddress1)
                End If
                If Trim(StrAddress2) <> "" Then
                    aswr.WriteLine(StrAddress2)
                End If
                ' str still holds the </AddressDetail> line here, so copying begins with the line
                ' after it.
                While InStr(str, "</Rentdetails>", CompareMethod.Text) = 0
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                End While
                str = asr.ReadLine
                If InStr(str, EndStr, CompareMethod.Text) Then aswr.WriteLine(str)
                Index = 1
            End If
        End While
        asr.Close()
        aswr.Close()
    End Sub


    ''' <summary>
    ''' Reorders the address part of sections found by StartStr until a trimmed line equal to
    ''' &lt;ShareHolderInfo&gt;, &lt;NatureOfComp&gt; or &lt;NatOfBus&gt; is reached. The start line
    ''' and the next two lines pass through. Up to two following lines that come before the address
    ''' opening tag are held and written after the address block.
    ''' </summary>
    Private Sub edfunGeneral_Key(ByVal StartStr As String, ByVal EndStr As String)
        Dim StrAddress As String
        Dim StrAddress1 As String
        Dim StrAddress2 As String
        Dim StrAddress3 As String
        Dim str_audt As String = "<AddressDetail>"
        Dim end_audit As String = "</AddressDetail>"

        ' GlYear is read by its first four characters: for "2017-18", Mid gives "2017", Val gives
        ' 2017 and the ZipCode tag pair is used, while "2016-17" keeps the plain AddressDetail
        ' pair.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            str_audt = "<AddressDetailWithZipCode>"
            end_audit = "</AddressDetailWithZipCode>"
        End If

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim aswr = New StreamWriter(fsn)
        Dim asr = New StreamReader(fs)
        Dim str As String
        Dim Index As Integer
        '** To create the XML
        StrAddress = ""
        StrAddress1 = ""
        StrAddress2 = ""
        StrAddress3 = ""
        Dim blnFlag As Boolean = False
        While asr.Peek > -1
            str = asr.ReadLine
            If Trim(str) = "<ShareHolderInfo>" Or Trim(str) = "<NatureOfComp>" Or Trim(str) = "<NatOfBus>" Then
                Exit While
            End If
            If InStr(str, StartStr, CompareMethod.Text) Then
                StrAddress = ""
                StrAddress1 = ""
                StrAddress2 = ""
                StrAddress3 = ""
                aswr.WriteLine(str)
                str = asr.ReadLine
                aswr.WriteLine(str)
                str = asr.ReadLine
                aswr.WriteLine(str)
                str = asr.ReadLine
                blnFlag = False
                ' Either the fourth line opens the address block, or it is held and the fifth is
                ' tested the same way. Only two lines can be held, so a further line before the
                ' tag is written in place by the copy loop.
                If Trim(str) = str_audt Then
                    blnFlag = True
                Else
                    StrAddress2 = str

                    str = asr.ReadLine
                    blnFlag = False
                    If Trim(str) = str_audt Then
                        blnFlag = True
                    Else
                        StrAddress3 = str
                    End If

                End If


                While InStr(str, end_audit, CompareMethod.Text) = 0
                    If Trim(str) = str_audt And blnFlag = True Then
                        aswr.WriteLine(str)
                    End If
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                End While
                If Trim(StrAddress2) <> "" Then
                    aswr.WriteLine(StrAddress2)
                End If
                If Trim(StrAddress3) <> "" Then
                    aswr.WriteLine(StrAddress3)
                End If
                str = asr.ReadLine
                If InStr(str, EndStr, CompareMethod.Text) Then aswr.WriteLine(str)
                Index = 1
            End If
        End While
        asr.Close()
        aswr.Close()
    End Sub
    ''' <summary>
    ''' Handles a section of repeated entries. The two lines after the start line belong to the
    ''' section and are written at its end, just before the EndStr line. In each entry the first
    ''' three lines pass through and the fourth and fifth are held. The address block is copied
    ''' through &lt;/AddressDetail&gt;, and then the held pair and one more line are written. With
    ''' two entries the output is: start, entry 1 with its pair moved after its address block, entry
    ''' 2 likewise, the two section lines, the EndStr line.
    ''' </summary>
    Private Sub edfunGeneral_80_2012(ByVal StartStr As String, ByVal EndStr As String)
        Dim StrAddress As String
        Dim StrAddress1 As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim aswr = New StreamWriter(fsn)
        Dim asr = New StreamReader(fs)
        Dim str As String
        Dim Index As Integer
        '** To create the XML
        StrAddress = ""
        StrAddress1 = ""
        While asr.Peek > -1
            str = asr.ReadLine
            If InStr(str, StartStr, CompareMethod.Text) Then
                aswr.WriteLine(str)

                StrAddress = asr.ReadLine
                StrAddress1 = asr.ReadLine

                str = asr.ReadLine
                ' The loop ends on a line holding EndStr, or at the end of the file. Any other line
                ' read at the bottom is taken as the first line of the next entry and written at
                ' the top.
                Do While InStr(str, EndStr, CompareMethod.Text) = 0
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                    aswr.WriteLine(str)

                    str = asr.ReadLine
                    Dim StrAddress3 As String = str
                    str = asr.ReadLine
                    Dim StrAddress4 As String = str


                    ' Stops at the line holding </AddressDetail> or at the end of the file, where
                    ' ReadLine returns Nothing; the Nothing check then leaves the entry loop, so
                    ' the section lines are still written.
                    While str IsNot Nothing AndAlso InStr(str, "</AddressDetail>", CompareMethod.Text) = 0
                        str = asr.ReadLine
                        aswr.WriteLine(str)
                    End While
                    If str Is Nothing Then Exit Do
                    aswr.WriteLine(StrAddress3)
                    aswr.WriteLine(StrAddress4)
                    ' One more line passes through after the held pair, and the line after it is
                    ' tested against EndStr.
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                    If InStr(str, EndStr, CompareMethod.Text) Then
                        Exit Do
                    End If
                Loop
                aswr.WriteLine(StrAddress)
                aswr.WriteLine(StrAddress1)
                ' When the loop ended at the end of the file, str is Nothing and InStr returns 0,
                ' so no closing line is written.
                If InStr(str, EndStr, CompareMethod.Text) Then
                    aswr.WriteLine(str)
                Else

                End If

                Index = 1
            End If
        End While
        asr.Close()
        aswr.Close()
    End Sub
    ''' <summary>
    ''' Uses the entry layout of edfunGeneral_80_2012, but with one section line and one held line
    ''' per entry. Each entry passes two lines, holds the third, and copies through
    ''' &lt;/AddressDetail&gt;. It then writes the held line and one more. The section line read
    ''' after StartStr is written after the last entry.
    ''' </summary>
    Private Sub edfunGeneral_80(ByVal StartStr As String, ByVal EndStr As String)
        Dim StrAddress As String

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim aswr = New StreamWriter(fsn)
        Dim asr = New StreamReader(fs)
        Dim str As String
        Dim Index As Integer

        While asr.Peek > -1
            str = asr.ReadLine
            If InStr(str, StartStr, CompareMethod.Text) Then
                aswr.WriteLine(str)
                str = asr.ReadLine
                StrAddress = str
                str = asr.ReadLine
                ' There is no exit inside the body; the loop test alone detects EndStr on the line
                ' read last, and any other line becomes the first line of the next entry.
                Do While InStr(str, EndStr, CompareMethod.Text) = 0
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                    aswr.WriteLine(str)

                    str = asr.ReadLine
                    Dim StrAddress3 As String = str


                    While str IsNot Nothing AndAlso InStr(str, "</AddressDetail>", CompareMethod.Text) = 0
                        str = asr.ReadLine
                        aswr.WriteLine(str)
                    End While
                    If str Is Nothing Then Exit Do
                    aswr.WriteLine(StrAddress3)
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                Loop
                aswr.WriteLine(StrAddress)
                If InStr(str, EndStr, CompareMethod.Text) Then aswr.WriteLine(str)
                Index = 1
            End If
        End While
        asr.Close()
        aswr.Close()
    End Sub
    ''' <summary>
    ''' Same as edfunGeneral_80 except that three lines of each entry, not two, pass through before
    ''' the held line.
    ''' </summary>
    Private Sub edfunGeneral_80_2(ByVal StartStr As String, ByVal EndStr As String)
        Dim StrAddress As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim aswr = New StreamWriter(fsn)
        Dim asr = New StreamReader(fs)
        Dim str As String
        Dim Index As Integer
        While asr.Peek > -1
            str = asr.ReadLine
            If InStr(str, StartStr, CompareMethod.Text) Then
                aswr.WriteLine(str)
                str = asr.ReadLine
                StrAddress = str
                str = asr.ReadLine
                Do While InStr(str, EndStr, CompareMethod.Text) = 0
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                    aswr.WriteLine(str)

                    str = asr.ReadLine
                    Dim StrAddress3 As String = str


                    While str IsNot Nothing AndAlso InStr(str, "</AddressDetail>", CompareMethod.Text) = 0
                        str = asr.ReadLine
                        aswr.WriteLine(str)
                    End While
                    If str Is Nothing Then Exit Do
                    aswr.WriteLine(StrAddress3)
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                Loop
                aswr.WriteLine(StrAddress)
                If InStr(str, EndStr, CompareMethod.Text) Then aswr.WriteLine(str)

                Index = 1
            End If
        End While
        asr.Close()
        aswr.Close()
    End Sub
    ''' <summary>
    ''' Passes the start line and the next line through, then holds the third line and writes it
    ''' after the line holding &lt;/DedUs10Detail&gt;. Example: start, A, B, detail lines,
    ''' &lt;/DedUs10Detail&gt; comes out as start, A, detail lines, &lt;/DedUs10Detail&gt;, B,
    ''' followed by the EndStr line when present.
    ''' </summary>
    Private Sub edfunGeneral_10(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim aswr = New StreamWriter(fsn)
        Dim asr = New StreamReader(fs)
        Dim str As String
        Dim Index As Integer

        While asr.Peek > -1
            str = asr.ReadLine
            If InStr(str, StartStr, CompareMethod.Text) Then
                aswr.WriteLine(str)
                str = asr.ReadLine
                aswr.WriteLine(str)
                str = asr.ReadLine
                Dim ADDRESS As String = str
                While InStr(str, "</DedUs10Detail>", CompareMethod.Text) = 0
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                End While
                aswr.WriteLine(ADDRESS)
                str = asr.ReadLine
                If InStr(str, EndStr, CompareMethod.Text) Then aswr.WriteLine(str)
                Index = 1
            End If
        End While
        asr.Close()
        aswr.Close()
    End Sub
    ''' <summary>
    ''' Writes a DedUs10Detail block built from database rows instead of copying input; the input
    ''' reader is opened and closed without being read. QRY must return a fig_1 column, and nothing
    ''' is written when there are no rows or they sum to zero.
    ''' </summary>
    Private Sub edfunGeneral_10GEN(ByVal Type As String, ByVal QRY As String, ByVal str1 As String, ByVal str2 As String, ByVal edStr1 As String, ByVal edStr2 As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim aswr = New StreamWriter(fsn)
        Dim asr = New StreamReader(fs)
        Dim str As String = ""
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim tot_amt As Double
        ' For type 10B, the grp value of each matching ret_dep1 row is stored back with percent
        ' signs removed and surrounding spaces trimmed, so " 50%" becomes "50". The WHERE clause
        ' matches the row by its original grp, and single quotes are doubled so the values fit
        ' inside SQL string literals.
        If Type = "10B" Then
            rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10B'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                While rs.EOF = False
                    con.Execute("UPDate ret_dep1 set grp='" & Replace(Replace(Trim(rs.Fields("grp").Value & ""), "%", ""), "'", "''") & "' where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10B' and grp='" & Replace(rs.Fields("grp").Value & "", "'", "''") & "'")
                    rs.MoveNext()
                End While

            End If
            rs.Close()
        End If

        ' A client-side static cursor gives a usable RecordCount and lets the rows be walked
        ' twice, once to total them and once to write them.
        rs.Open(QRY, con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF = False
                ' Val turns an empty or null field into 0, so such rows add nothing; fig_1 values
                ' "1000", empty and "250" give a total of 1250.
                tot_amt = tot_amt + Val(rs.Fields("fig_1").Value & "")
                rs.MoveNext()
            Loop
            If Val(tot_amt) = 0 Then

            Else

                ' The leading spaces set the nesting: str1 and edStr2 at four, str2 and edStr1 at
                ' six, the detail tags at eight and ten.
                aswr.WriteLine("    " & str1)
                aswr.WriteLine("      " & str2)
                aswr.WriteLine("        <DedUs10Detail>")
                rs.MoveFirst()
                While rs.EOF = False

                    ' Rows with a zero amount get no DedFromUndertaking line, while the total
                    ' counts every row; for the example above, lines for 1000 and 250 are written
                    ' and TotalDedUs10Sub is 1250.
                    If Val(rs.Fields("fig_1").Value & "") <> 0 Then
                        str = "          <DedFromUndertaking>" & Val(rs.Fields("fig_1").Value & "") & "</DedFromUndertaking>"
                        aswr.WriteLine(str)
                    End If
                    rs.MoveNext()
                End While
                str = "          <TotalDedUs10Sub>" & Val(tot_amt) & "</TotalDedUs10Sub>"
                aswr.WriteLine(str)
                aswr.WriteLine("        </DedUs10Detail>")
                aswr.WriteLine("      " & edStr1)
                aswr.WriteLine("    " & edStr2)
            End If
        End If
        rs.Close()
        asr.Close()
        aswr.Close()
    End Sub
    ''' <summary>
    ''' Uses the same totalling and zero check as edfunGeneral_10GEN, without the ret_dep1 update.
    ''' It has a single wrapping tag: str1 at four spaces before the block and edStr1 at six after
    ''' it.
    ''' </summary>
    Private Sub edfunGeneral_10GEN2(ByVal Type As String, ByVal QRY As String, ByVal str1 As String, ByVal edStr1 As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim aswr = New StreamWriter(fsn)
        Dim asr = New StreamReader(fs)
        Dim str As String = ""
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient

        rs.Open(QRY, con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            Dim tot_amt As Double
            rs.MoveFirst()
            Do While rs.EOF = False
                tot_amt = tot_amt + Val(rs.Fields("fig_1").Value & "")
                rs.MoveNext()
            Loop
            If Val(tot_amt) = 0 Then

            Else

                aswr.WriteLine("    " & str1)
                aswr.WriteLine("        <DedUs10Detail>")
                rs.MoveFirst()
                While rs.EOF = False

                    If Val(rs.Fields("fig_1").Value & "") <> 0 Then
                        str = "          <DedFromUndertaking>" & Val(rs.Fields("fig_1").Value & "") & "</DedFromUndertaking>"
                        aswr.WriteLine(str)
                    End If
                    rs.MoveNext()
                End While
                str = "          <TotalDedUs10Sub>" & Val(tot_amt) & "</TotalDedUs10Sub>"
                aswr.WriteLine(str)
                aswr.WriteLine("        </DedUs10Detail>")
                aswr.WriteLine("      " & edStr1)
            End If
        End If
        rs.Close()
        asr.Close()
        aswr.Close()
    End Sub
    ''' <summary>
    ''' Passes the start line and the next line through and holds the following four lines. It
    ''' copies everything through &lt;/PlantMachinerySummaryCG&gt; and then on through
    ''' &lt;/BuildingSummaryCG&gt;, and writes the held four after that. The plant block must close
    ''' before the building block, because the second search starts where the first stopped.
    ''' </summary>
    Private Sub edfunGeneral_D(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim aswr = New StreamWriter(fsn)
        Dim asr = New StreamReader(fs)
        Dim str As String

        While asr.Peek > -1
            str = asr.ReadLine
            If InStr(str, StartStr, CompareMethod.Text) Then
                aswr.WriteLine(str)
                str = asr.ReadLine
                aswr.WriteLine(str)
                str = asr.ReadLine
                Dim STR1 As String = str

                str = asr.ReadLine
                Dim STR2 As String = str

                str = asr.ReadLine
                Dim STR3 As String = str

                str = asr.ReadLine
                Dim STR4 As String = str

                While InStr(str, "</PlantMachinerySummaryCG>", CompareMethod.Text) = 0
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                End While
                While InStr(str, "</BuildingSummaryCG>", CompareMethod.Text) = 0
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                End While

                aswr.WriteLine(STR1)
                aswr.WriteLine(STR2)
                aswr.WriteLine(STR3)
                aswr.WriteLine(STR4)
                ' One line after the held lines passes through. If the next holds EndStr, it is
                ' written and the scan ends, so only the first matching section is handled;
                ' otherwise that line is skipped and the scan goes on.
                str = asr.ReadLine
                aswr.WriteLine(str)
                str = asr.ReadLine
                If InStr(str, EndStr, CompareMethod.Text) Then
                    aswr.WriteLine(str)
                    Exit While
                End If
            End If
        End While
        asr.Close()
        aswr.Close()
    End Sub
    ''' <summary>
    ''' Copies tax payment entries up to the "    &lt;/ScheduleIT&gt;" line, which itself is not
    ''' copied; the routine writes its own closing tag only when at least one entry matched.
    ''' </summary>
    Private Sub edfunGeneral_IT(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim flg As Boolean = False
        Dim aswr = New StreamWriter(fsn)
        Dim asr = New StreamReader(fs)
        Dim str As String

        While asr.Peek > -1
            str = asr.ReadLine
            If str = "    </ScheduleIT>" Then
                Exit While
            End If
            If InStr(str, StartStr, CompareMethod.Text) Then
                flg = True
                ' The schedule's opening line is passed through only when StartStr is exactly this
                ' text, trailing space included; a caller passing "<TaxPayment>" starts directly
                ' at an entry.
                If StartStr = "<ScheduleIT >" Then
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                End If


                ' A zero TotalTaxPayments line here is dropped; a total can be written at the end
                ' from TAXPay_2015.
                If Trim(str) = "<TotalTaxPayments>0</TotalTaxPayments>" Then
                    str = asr.ReadLine

                End If

                aswr.WriteLine(str)

                ' The four lines after the entry's first line are held. For years before 2011 they
                ' are moved after the line holding </NameOfBankAndBranch>; from 2011 on they are
                ' written at once in their original order.
                str = asr.ReadLine
                Dim STR1 As String = str

                str = asr.ReadLine
                Dim STR2 As String = str
                str = asr.ReadLine
                Dim STR3 As String = str
                str = asr.ReadLine
                Dim STR4 As String = str


                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    While InStr(str, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                        str = asr.ReadLine
                        aswr.WriteLine(str)
                    End While
                End If
                aswr.WriteLine(STR1)
                aswr.WriteLine(STR2)
                aswr.WriteLine(STR3)
                aswr.WriteLine(STR4)

                str = asr.ReadLine
                aswr.WriteLine(str)
                ' Later matches use the <TaxPayment> tag, since the schedule's opening line has
                ' already been consumed; StartStr is ByVal, so the caller's value is unchanged.
                StartStr = "<TaxPayment>"
                If InStr(str, EndStr, CompareMethod.Text) Then
                    aswr.WriteLine(str)
                    Exit While
                End If
            End If
        End While
        If flg = True Then

            ' For a GlYear starting 2015 or later with a positive TAXPay_2015, a total line comes
            ' before the close; "2016-17" with 5000 gives
            ' <TotalTaxPayments>5000</TotalTaxPayments>.
            If Val(Mid(GlYear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then
                aswr.WriteLine("<TotalTaxPayments>" & TAXPay_2015 & "</TotalTaxPayments>")
            End If
            aswr.WriteLine("    </ScheduleIT>")
        End If

        asr.Close()
        aswr.Close()
    End Sub

    ''' <summary>
    ''' Handles entries like edfunGeneral_IT, but for the "    &lt;/ScheduleFBT&gt;" schedule and
    ''' with no year checks. The four held lines always move after the &lt;/NameOfBankAndBranch&gt;
    ''' line, and no zero total is dropped. Only the closing tag is added at the end, and only when
    ''' an entry matched.
    ''' </summary>
    Private Sub edfunGeneral_FBT(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsn As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim aswr = New StreamWriter(fsn)
        Dim asr = New StreamReader(fs)
        Dim str As String
        Dim flg As Boolean = False
        While asr.Peek > -1
            str = asr.ReadLine
            If str = "    </ScheduleFBT>" Then
                Exit While
            End If
            If InStr(str, StartStr, CompareMethod.Text) Then
                flg = True
                If StartStr = "<ScheduleFBT >" Then
                    aswr.WriteLine(str)
                    str = asr.ReadLine
                End If
                aswr.WriteLine(str)

                str = asr.ReadLine
                Dim STR1 As String = str

                str = asr.ReadLine
                Dim STR2 As String = str
                str = asr.ReadLine
                Dim STR3 As String = str
                str = asr.ReadLine
                Dim STR4 As String = str

                While InStr(str, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                    str = asr.ReadLine
                    aswr.WriteLine(str)
                End While
                aswr.WriteLine(STR1)
                aswr.WriteLine(STR2)
                aswr.WriteLine(STR3)
                aswr.WriteLine(STR4)

                str = asr.ReadLine
                aswr.WriteLine(str)
                StartStr = "<TaxPayment>"
                If InStr(str, EndStr, CompareMethod.Text) Then
                    aswr.WriteLine(str)
                    Exit While
                End If
            End If
        End While
        If flg = True Then aswr.WriteLine("    </ScheduleFBT>")

        asr.Close()
        aswr.Close()
    End Sub

End Class
