' Rewrites the line-oriented XML at ClientPath one section at a time. Each pass scans the file
' through the shared _sourceStream field and copies the lines of the sections that start with
' StartStr and end with EndStr into ClientPath & "_Dup". Most passes also move a few held lines to
' after a nested block, such as an address, rent, deduction, summary, bank or deductor detail.
' Because every pass opens the _Dup file in Append mode, successive calls add their output in call
' order, and only edfunGeneral_2_SI or edfunGeneral_2Last called with flg True copy the _Dup file
' over ClientPath and delete it. Matching uses InStr with text comparison, a case-insensitive
' substring test, so the passes depend on one element per line in a fixed order.
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the run of lines that starts at the first line containing StartStr and ends at the
    ''' first EndStr line whose next line does not contain StartStr. Lines before and after that run
    ''' are left out. Example with StartStr "&lt;A&gt;" and EndStr "&lt;/A&gt;": the source
    ''' &lt;A&gt;, x, &lt;/A&gt;, &lt;A&gt;, y, &lt;/A&gt;, z yields every line except z.
    ''' </summary>
    Private Sub edfunGeneral_2_SI(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim rs As New ADODB.Recordset
        ' The reader wraps the shared _sourceStream, and closing the reader below also closes that
        ' stream, which releases ClientPath before the optional copy overwrites it.
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        ' Append mode keeps output from earlier passes in the _Dup file, so this pass adds its
        ' lines after theirs.
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim MsgStr As String
        Dim MsgStrFlg As Integer
        While sr.Peek > -1
            MsgStr = sr.ReadLine
            ' Once the first StartStr line has been seen, MsgStrFlg stays 1 and every later line
            ' is copied without testing StartStr again.
            If MsgStrFlg = 1 Then
            ElseIf InStr(MsgStr, StartStr, CompareMethod.Text) = 0 Then
                GoTo a1
            End If
            sw.WriteLine(MsgStr)
            ' At an end marker the next line decides: a StartStr line is written and copying
            ' continues, while any other line ends the pass and is dropped. At end of file
            ' ReadLine yields Nothing, InStr returns 0 and the loop exits.
            If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                MsgStr = sr.ReadLine
                If InStr(MsgStr, StartStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(MsgStr)
                Else
                    Exit While
                End If
            End If
            MsgStrFlg = 1
a1:
        End While
        ' Closing the writer flushes its buffer, which must happen before CopyTo so the copy holds
        ' every written line.
        sr.Close()
        sw.Close()
        ' With flg True the accumulated _Dup file replaces ClientPath and is deleted, so the next
        ' pass reads the combined result and starts a fresh _Dup file. With flg False the _Dup
        ' file is left for further passes to append to.
        If flg = True Then
            Dim fileInf As New System.IO.FileInfo(ClientPath & "_Dup")
            Dim fileInf1 As IO.FileInfo
            fileInf1 = fileInf.CopyTo(ClientPath, True)
            fileInf.Delete()

        End If
    End Sub


    ''' <summary>
    ''' Uses the same copy-from-first-StartStr rule as edfunGeneral_2_SI, but a StartStr line after
    ''' an end marker jumps back to label a. That line is therefore checked for EndStr too, so any
    ''' number of chained blocks are followed. For a "&lt;FilingStatus&gt;" pass from year 2012 on,
    ''' three notice lines taken from the efile table are also inserted.
    ''' </summary>
    Private Sub edfunGeneral_2Last(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim MsgStr As String
        Dim MsgStrFlg As Integer
        Dim rs As New ADODB.Recordset
        ' A client-side cursor makes RecordCount below give the real count.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        While sr.Peek > -1
            MsgStr = sr.ReadLine

            If MsgStrFlg = 1 Then
            ElseIf InStr(MsgStr, StartStr, CompareMethod.Text) = 0 Then
                GoTo a1
            End If
a:
            sw.WriteLine(MsgStr)
            ' When the line after EndStr is not a StartStr line, GoTo b1 leaves the loop, and the
            ' rest of the file, including that line, is not copied.
            If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                MsgStr = sr.ReadLine
                If InStr(MsgStr, StartStr, CompareMethod.Text) <> 0 Then
                    GoTo a
                Else
                    GoTo b1
                End If
            End If
            MsgStrFlg = 1
a1:
            ' This point is reached both for copied lines and for lines skipped before the first
            ' StartStr. Val of the first four characters of GlYear gives the year: "2012-13" gives
            ' 2012, which qualifies, while "2011-12" gives 2011 and skips the insert. The inner If
            ' treats any nonzero InStr position as True.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<FilingStatus>" Then
                If InStr(MsgStr, "</ReturnFileSec>", CompareMethod.Text) Then
                    ' Glcode is trimmed and its single quotes doubled so it can sit inside the SQL
                    ' literal. The recordset is closed after each use so it can be reopened if
                    ' another "</ReturnFileSec>" line appears.
                    rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs.RecordCount > 0 Then
                        ' The three elements are written right after the current line, using txt1,
                        ' txt2 and date1 of the current row. Appending "" turns each field value
                        ' into a string.
                        sw.WriteLine("      <AckNoOriginalReturn>" & rs!txt1.Value & "" & "</AckNoOriginalReturn>")
                        sw.WriteLine("      <NoticeNo>" & rs!txt2.Value & "" & "</NoticeNo>")
                        sw.WriteLine("      <NoticeDate>" & MdaDate(rs!date1.Value & "") & "</NoticeDate>")
                    End If
                    rs.Close()

                End If
            End If
        End While
' The label sits after End While, so GoTo b1 ends the scan and falls into the same cleanup as a
' normal end of file.
b1:
        sr.Close()
        sw.Close()
        If flg = True Then
            Dim fileInf As New System.IO.FileInfo(ClientPath & "_Dup")
            Dim fileInf1 As IO.FileInfo
            fileInf1 = fileInf.CopyTo(ClientPath, True)
            fileInf.Delete()

        End If
    End Sub



    ''' <summary>
    ''' Rebuilds each property block that starts with a StartStr line, up to the line "
    ''' &lt;/ScheduleHP&gt;"; lines outside such blocks are not copied. The five lines after
    ''' StartStr are held, plus a sixth unless it opens &lt;AddressDetail&gt;. Example: S, L1..L5,
    ''' &lt;AddressDetail&gt;, a, &lt;/AddressDetail&gt;, p, &lt;Rentdetails&gt;, r,
    ''' &lt;/Rentdetails&gt;, E becomes S, L1, &lt;AddressDetail&gt;, a, &lt;/AddressDetail&gt;, L2,
    ''' L3, p, L4, L5, &lt;Rentdetails&gt;, r, &lt;/Rentdetails&gt;, E.
    ''' </summary>
    Private Sub edfunGeneral_H_2012(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim MsgStr As String
        Dim MsgStrFlg As Integer
        Dim Str1 As String = ""
        Dim Str2 As String = ""
        Dim Str3 As String = ""
        Dim Str4 As String = ""
        Dim Str5 As String = ""
        Dim Str6 As String = ""
        Dim AddressDetailFlg As Boolean = False

        While sr.Peek > -1
            MsgStr = sr.ReadLine
            ' The comparison is exact, so a closing tag with different indentation does not stop
            ' the scan.
            If MsgStr = "    </ScheduleHP>" Then Exit While

            If InStr(MsgStr, StartStr, CompareMethod.Text) <> 0 Then
                ' Clearing all six slots for each block matters most for Str6, which is only
                ' assigned when the sixth line is not <AddressDetail>; without the reset, a
                ' previous block's line would be written again.
                Str1 = ""
                Str2 = ""
                Str3 = ""
                Str4 = ""
                Str5 = ""
                Str6 = ""
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                Str1 = MsgStr
                MsgStr = sr.ReadLine
                Str2 = MsgStr
                MsgStr = sr.ReadLine
                Str3 = MsgStr
                MsgStr = sr.ReadLine
                Str4 = MsgStr

                MsgStr = sr.ReadLine
                Str5 = MsgStr
                MsgStr = sr.ReadLine
                ' The flag records that the sixth line was the address opening tag, so the loop
                ' below writes it instead of holding it in Str6.
                AddressDetailFlg = False
                If Trim(MsgStr) = "<AddressDetail>" Then
                    AddressDetailFlg = True
                Else
                    Str6 = MsgStr
                End If

                ' The Trim test skips empty slots, including the Nothing that ReadLine returns at
                ' end of file.
                If Trim(Str1) <> "" Then sw.WriteLine(Str1)
                ' Copies the address block through its closing tag. The opening tag is written
                ' here only when it was the sixth line; any later line is written as soon as it is
                ' read.
                While InStr(MsgStr, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(MsgStr) = "<AddressDetail>" And AddressDetailFlg = True Then
                        sw.WriteLine(MsgStr)
                    End If
                    MsgStr = sr.ReadLine
                    sw.WriteLine(MsgStr)
                End While
                If Trim(Str2) <> "" Then sw.WriteLine(Str2)
                If Trim(Str3) <> "" Then sw.WriteLine(Str3)
                MsgStr = sr.ReadLine
                ' Lines between the address block and <Rentdetails> stay in place, except a
                ' self-closing <PAN_CoOwner />, which is dropped. The <Rentdetails> line is left
                ' in MsgStr for the next loop.
                While InStr(MsgStr, "<Rentdetails>", CompareMethod.Text) = 0
                    If Trim(MsgStr) <> "<PAN_CoOwner />" Then
                        sw.WriteLine(MsgStr)
                    End If
                    MsgStr = sr.ReadLine
                End While
                ' Str4 to Str6 go just before the rent details; the first pass of the next loop
                ' then writes the <Rentdetails> line already in MsgStr.
                If Trim(Str4) <> "" Then sw.WriteLine(Str4)
                If Trim(Str5) <> "" Then sw.WriteLine(Str5)
                If Trim(Str6) <> "" Then sw.WriteLine(Str6)
                While InStr(MsgStr, "</Rentdetails>", CompareMethod.Text) = 0
                    sw.WriteLine(MsgStr)
                    MsgStr = sr.ReadLine
                End While
                ' Writes the </Rentdetails> line that ended the loop. The line after it is kept
                ' only when it contains EndStr; otherwise it is discarded and scanning resumes
                ' after it.
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(MsgStr)
                End If

                MsgStrFlg = 1
            End If
        End While
        sr.Close()
        sw.Close()


    End Sub


    ''' <summary>
    ''' Older layout of the edfunGeneral_H_2012 rebuild, also bounded by "    &lt;/ScheduleHP&gt;".
    ''' The two lines after StartStr, plus a third unless it opens &lt;AddressDetail&gt;, are held
    ''' and written right after &lt;/AddressDetail&gt;. Example: S, L1, L2, &lt;AddressDetail&gt;,
    ''' a, &lt;/AddressDetail&gt;, r, &lt;/Rentdetails&gt;, E becomes S, &lt;AddressDetail&gt;, a,
    ''' &lt;/AddressDetail&gt;, L1, L2, r, &lt;/Rentdetails&gt;, E.
    ''' </summary>
    Private Sub edfunGeneral_H(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim MsgStr As String
        Dim MsgStrFlg As Integer
        Dim Str1 As String
        Dim Str2 As String
        Dim Str3 As String
        Dim AddressDetailFlg As Boolean = False

        While sr.Peek > -1
            MsgStr = sr.ReadLine

            If MsgStr = "    </ScheduleHP>" Then Exit While

            If InStr(MsgStr, StartStr, CompareMethod.Text) <> 0 Then
                Str1 = ""
                Str2 = ""
                Str3 = ""
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                Str1 = MsgStr
                MsgStr = sr.ReadLine
                Str2 = MsgStr

                MsgStr = sr.ReadLine
                ' Str3 stays empty when the third line is the address opening tag, so the Trim
                ' test below skips it.
                AddressDetailFlg = False
                If Trim(MsgStr) = "<AddressDetail>" Then
                    AddressDetailFlg = True
                Else
                    Str3 = MsgStr
                End If
                While InStr(MsgStr, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(MsgStr) = "<AddressDetail>" And AddressDetailFlg = True Then
                        sw.WriteLine(MsgStr)
                    End If
                    MsgStr = sr.ReadLine
                    sw.WriteLine(MsgStr)
                End While
                If Trim(Str1) <> "" Then sw.WriteLine(Str1)
                If Trim(Str2) <> "" Then sw.WriteLine(Str2)
                If Trim(Str3) <> "" Then sw.WriteLine(Str3)

                ' MsgStr still holds </AddressDetail> here, so the loop first reads the next line
                ' and writes each line after reading it; </Rentdetails> is therefore written by
                ' the loop itself.
                While InStr(MsgStr, "</Rentdetails>", CompareMethod.Text) = 0
                    MsgStr = sr.ReadLine
                    sw.WriteLine(MsgStr)
                End While
                ' Only an EndStr line right after </Rentdetails> is kept; any other line there is
                ' discarded.
                MsgStr = sr.ReadLine
                If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(MsgStr)
                End If

                MsgStrFlg = 1
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Reorders a section of repeating entries between a StartStr line and an EndStr line. The two
    ''' lines after StartStr are held until the end of the section. In each entry, two lines after
    ''' the first three are held and written after its &lt;/AddressDetail&gt;. Example: S, A, B, e1,
    ''' e2, e3, h1, h2, a, &lt;/AddressDetail&gt;, t, E becomes S, e1, e2, e3, a,
    ''' &lt;/AddressDetail&gt;, h1, h2, t, A, B, E.
    ''' </summary>
    Private Sub edfunGeneral_80_2012(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim MsgStr As String
        Dim MsgStrFlg As Integer
        Dim Str1 As String = ""
        Dim Str2 As String = ""
        Dim Str3 As String
        Dim Str4 As String
        While sr.Peek > -1
            MsgStr = sr.ReadLine
            If InStr(MsgStr, StartStr, CompareMethod.Text) <> 0 Then
                sw.WriteLine(MsgStr)
                Str1 = sr.ReadLine
                Str2 = sr.ReadLine
                MsgStr = sr.ReadLine
' Each entry starts here with its first line already in MsgStr, either read just above or left
' over from the EndStr test below.
NextDeed:
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                Str3 = MsgStr
                MsgStr = sr.ReadLine
                Str4 = MsgStr
                ' MsgStr is the second held line, so if that line already holds </AddressDetail>,
                ' nothing is copied here.
                While InStr(MsgStr, "</AddressDetail>", CompareMethod.Text) = 0
                    MsgStr = sr.ReadLine
                    sw.WriteLine(MsgStr)
                End While
                sw.WriteLine(Str3)
                sw.WriteLine(Str4)

                MsgStr = sr.ReadLine
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                ' A line that is not EndStr begins the next entry and is written at NextDeed.
                If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                    GoTo b1
                End If
                GoTo NextDeed
b1:
                ' The section's two held lines go just before the closing EndStr line.
                sw.WriteLine(Str1)
                sw.WriteLine(Str2)
                If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(MsgStr)
                End If

                MsgStrFlg = 1
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub


    ''' <summary>
    ''' Uses the same entry loop as edfunGeneral_80_2012, with one line held per section and one per
    ''' entry. The line after StartStr moves to just before EndStr, and in each entry the third line
    ''' moves after &lt;/AddressDetail&gt;. Example: S, A, e1, e2, h, a, &lt;/AddressDetail&gt;, t,
    ''' E becomes S, e1, e2, a, &lt;/AddressDetail&gt;, h, t, A, E.
    ''' </summary>
    Private Sub FilterSection80Details(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim MsgStr As String
        Dim MsgStrFlg As Integer
        Dim Str1 As String
        While sr.Peek > -1
            MsgStr = sr.ReadLine
            If InStr(MsgStr, StartStr, CompareMethod.Text) <> 0 Then
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                Str1 = MsgStr
                MsgStr = sr.ReadLine
NextDeed:
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                Dim Str As String
                Str = MsgStr
                While InStr(MsgStr, "</AddressDetail>", CompareMethod.Text) = 0
                    MsgStr = sr.ReadLine
                    sw.WriteLine(MsgStr)
                End While
                sw.WriteLine(Str)

                MsgStr = sr.ReadLine
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                ' EndStr sends control to b1, and any other line starts another entry at NextDeed.
                If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                    GoTo b1
                End If
                GoTo NextDeed
b1:
                sw.WriteLine(Str1)
                If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(MsgStr)
                End If

                MsgStrFlg = 1
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub


    ''' <summary>
    ''' Uses the same entry loop as edfunGeneral_80_2012: each entry keeps its first three lines in
    ''' place and moves the fourth after &lt;/AddressDetail&gt;. The line after StartStr is written
    ''' just before EndStr. Example: S, A, e1, e2, e3, h, a, &lt;/AddressDetail&gt;, t, E becomes S,
    ''' e1, e2, e3, a, &lt;/AddressDetail&gt;, h, t, A, E.
    ''' </summary>
    Private Sub edfunGeneral_80_2(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim MsgStr As String
        Dim MsgStrFlg As Integer
        Dim Str1 As String
        Dim Str2 As String
        While sr.Peek > -1
            MsgStr = sr.ReadLine
            If InStr(MsgStr, StartStr, CompareMethod.Text) <> 0 Then
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                Str1 = MsgStr
                MsgStr = sr.ReadLine
NextDeed:
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                Str2 = MsgStr
                While InStr(MsgStr, "</AddressDetail>", CompareMethod.Text) = 0
                    MsgStr = sr.ReadLine
                    sw.WriteLine(MsgStr)
                End While
                sw.WriteLine(Str2)

                MsgStr = sr.ReadLine
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                ' Here the held line and EndStr are written before the jump, so b1 only marks the
                ' section as done.
                If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(Str1)
                    sw.WriteLine(MsgStr)
                    GoTo b1
                End If
                GoTo NextDeed
b1:
                MsgStrFlg = 1
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' For each StartStr line, copies it and the next line, holds the third, copies through
    ''' &lt;/DedUs10Detail&gt; and then writes the held line. Entries do not repeat within a
    ''' section, but scanning continues for further StartStr lines. Example: S, x, h, d,
    ''' &lt;/DedUs10Detail&gt;, E becomes S, x, d, &lt;/DedUs10Detail&gt;, h, E.
    ''' </summary>
    Private Sub FilterDedUs10Details(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim MsgStr As String
        Dim MsgStrFlg As Integer
        While sr.Peek > -1
            MsgStr = sr.ReadLine
            If InStr(MsgStr, StartStr, CompareMethod.Text) <> 0 Then
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                Dim Str As String
                Str = MsgStr
                While InStr(MsgStr, "</DedUs10Detail>", CompareMethod.Text) = 0
                    MsgStr = sr.ReadLine
                    sw.WriteLine(MsgStr)
                End While
                sw.WriteLine(Str)
                ' The line after the held one is kept only if it contains EndStr.
                MsgStr = sr.ReadLine

                If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(MsgStr)
                End If
                MsgStrFlg = 1
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Copies a StartStr line and the next line, then holds the following four lines. It copies
    ''' through the plant-and-machinery summary and then the building summary, and writes the held
    ''' lines after them. GlYear "2007-08" selects the plain tag names, and any other value selects
    ''' the CG-suffixed ones. An EndStr line after that ends the whole scan through Exit While.
    ''' </summary>
    Private Sub edfunGeneral_D(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim MsgStr As String
        Dim MsgStrFlg As Integer
        While sr.Peek > -1
            MsgStr = sr.ReadLine
            If InStr(MsgStr, StartStr, CompareMethod.Text) <> 0 Then
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                Dim Str As String
                Str = MsgStr
                MsgStr = sr.ReadLine
                Dim Str1 As String
                Str1 = MsgStr
                MsgStr = sr.ReadLine
                Dim Str2 As String
                Str2 = MsgStr
                MsgStr = sr.ReadLine
                Dim Str3 As String
                Str3 = MsgStr
                ' When this loop starts, MsgStr holds the fourth held line, and the line that
                ' closes the summary is written.
                If GlYear = "2007-08" Then
                    While InStr(MsgStr, "</PlantMachinerySummary>", CompareMethod.Text) = 0
                        MsgStr = sr.ReadLine
                        sw.WriteLine(MsgStr)
                    End While
                Else
                    While InStr(MsgStr, "</PlantMachinerySummaryCG>", CompareMethod.Text) = 0
                        MsgStr = sr.ReadLine
                        sw.WriteLine(MsgStr)
                    End While
                End If

                ' The building loop begins on the plant summary's closing line, which does not
                ' contain the building tag, so it reads on from there.
                If GlYear = "2007-08" Then
                    While InStr(MsgStr, "</BuildingSummary>", CompareMethod.Text) = 0
                        MsgStr = sr.ReadLine
                        sw.WriteLine(MsgStr)
                    End While
                Else
                    While InStr(MsgStr, "</BuildingSummaryCG>", CompareMethod.Text) = 0
                        MsgStr = sr.ReadLine
                        sw.WriteLine(MsgStr)
                    End While
                End If


                sw.WriteLine(Str)
                sw.WriteLine(Str1)
                sw.WriteLine(Str2)
                sw.WriteLine(Str3)
                MsgStr = sr.ReadLine
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                ' A line that is not EndStr is discarded, and the outer loop looks for another
                ' StartStr line.
                If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(MsgStr)
                    Exit While
                End If
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Stops at the exact line "    &lt;/ScheduleIT&gt;" and holds the four lines after each
    ''' StartStr line. When the year from GlYear is below 2011, the lines through
    ''' &lt;/NameOfBankAndBranch&gt; come first and the held lines follow; otherwise the held lines
    ''' are written back in their original order. Example: "2010-11" gives 2010, so S, h1..h4, b,
    ''' &lt;/NameOfBankAndBranch&gt;, E becomes S, b, &lt;/NameOfBankAndBranch&gt;, h1..h4, E.
    ''' </summary>
    Private Sub edfunGeneral_IT(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim MsgStr As String
        While sr.Peek > -1
            MsgStr = sr.ReadLine
            If MsgStr = "    </ScheduleIT>" Then Exit While
            If InStr(MsgStr, StartStr, CompareMethod.Text) <> 0 Then
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                Dim Str As String
                Str = MsgStr
                MsgStr = sr.ReadLine
                Dim Str1 As String
                Str1 = MsgStr
                MsgStr = sr.ReadLine
                Dim Str2 As String
                Str2 = MsgStr
                MsgStr = sr.ReadLine
                Dim Str3 As String
                Str3 = MsgStr

                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    While InStr(MsgStr, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                        MsgStr = sr.ReadLine
                        sw.WriteLine(MsgStr)
                    End While
                End If
                sw.WriteLine(Str)
                sw.WriteLine(Str1)
                sw.WriteLine(Str2)
                sw.WriteLine(Str3)

                ' The line after the held lines is written only when it contains EndStr.
                MsgStr = sr.ReadLine
                If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(MsgStr)
                End If
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Stops at the exact line "    &lt;/ScheduleTDS1&gt;" and holds two lines after each
    ''' qualifying StartStr line, or five when the year from GlYear is below 2011. It copies through
    ''' &lt;/EmployerOrDeductorOrCollectDetl&gt; and then writes the held lines. Example for 2011:
    ''' S, m1, m2, d, &lt;/EmployerOrDeductorOrCollectDetl&gt;, E becomes S, d,
    ''' &lt;/EmployerOrDeductorOrCollectDetl&gt;, m1, m2, E.
    ''' </summary>
    Private Sub edfunGeneral_TDS1(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim MsgStr As String
        Dim MsgStr1 As String = ""
        Dim MsgStr2 As String = ""
        Dim MsgStr4 As String = ""
        Dim MsgStr5 As String = ""
        Dim MsgStr6 As String = ""
        While sr.Peek > -1
            MsgStr = sr.ReadLine
            If MsgStr = "    </ScheduleTDS1>" Then Exit While
            ' The comparison binds before And, so the Integer InStr position is ANDed with a
            ' Boolean, where True is -1 and False is 0. With StartStr at position 5 and no trimmed
            ' EndStr, 5 And -1 = 5 and the block runs; if EndStr is also present, the result is 0.
            If (InStr(MsgStr, StartStr, CompareMethod.Text) And InStr(MsgStr, Trim(EndStr), CompareMethod.Text) = 0) <> 0 Then
                sw.WriteLine(MsgStr)
                MsgStr = sr.ReadLine
                MsgStr1 = MsgStr
                MsgStr = sr.ReadLine
                MsgStr2 = MsgStr
                ' MsgStr4 to MsgStr6 are filled and written only under this same year test, so
                ' values left from earlier blocks are never written for 2011 and later.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    MsgStr = sr.ReadLine
                    MsgStr4 = MsgStr
                    MsgStr = sr.ReadLine
                    MsgStr5 = MsgStr
                    MsgStr = sr.ReadLine
                    MsgStr6 = MsgStr
                End If
                ' At this point MsgStr holds the last held line, and the loop itself writes the
                ' closing tag.
                While InStr(MsgStr, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    MsgStr = sr.ReadLine
                    sw.WriteLine(MsgStr)
                End While
                sw.WriteLine(MsgStr1)
                sw.WriteLine(MsgStr2)
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    sw.WriteLine(MsgStr4)
                    sw.WriteLine(MsgStr5)
                    sw.WriteLine(MsgStr6)
                End If
                MsgStr = sr.ReadLine
                If InStr(MsgStr, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(MsgStr)
                End If
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

End Class
