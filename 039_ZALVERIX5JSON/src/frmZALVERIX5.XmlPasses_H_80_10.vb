' Reorders the lines of a line-oriented XML file at ClientPath by copying selected records into
' ClientPath & "_Dup". Most methods scan for a line containing StartStr, hold a few of the lines
' that follow it, stream the record body through, and then write the held lines later, so those
' elements move behind the body. Lines outside matched records are read but not written. Each call
' reopens ClientPath through the shared _sourceStream field and appends to the _Dup file, so
' successive calls add their sections one after another. The two 10GEN methods instead build a
' DedUs10Detail block from a database query on con, summing fig_1 and writing one
' DedFromUndertaking per nonzero row.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Permissions
Imports VB = Microsoft.VisualBasic
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Per matched record, five lines after the start line are held. The address block is copied,
    ''' then two held lines, then the lines before &lt;Rentdetails&gt;, then three more held lines,
    ''' then the Rentdetails block. Example:
    ''' S,a,b,c,d,e,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,x,&lt;Rentdetails&gt;,…,&lt;/Rentdetails&gt;,E
    ''' becomes
    ''' S,a,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,b,c,x,d,e,&lt;Rentdetails&gt;,…,&lt;/Rentdetails&gt;,E.
    ''' Held lines that trim to empty are not written.
    ''' </summary>
    Private Sub edfunGeneral_H_2012(ByVal StartStr As String, ByVal EndStr As String)
        Dim newLine3 As String
        Dim newLine4 As String
        Dim newLine5 As String
        Dim newLine6 As String
        Dim i As Integer
        ' ClientPath must already exist for FileMode.Open. FileMode.Append creates the _Dup file
        ' if it is missing and places this call's output after whatever earlier calls wrote.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String
        Dim newLine1 As String
        Dim newLine2 As String
        newLine3 = ""
        newLine4 = ""
        newLine5 = ""
        newLine6 = ""
        newLine1 = ""
        newLine2 = ""
        Dim val As Boolean = False
        ' Peek returns -1 at end of stream. The scan also stops at an exact "    </ScheduleHP>"
        ' line with four leading spaces, and that line is not copied.
        Do While re.Peek > -1
            newLine = re.ReadLine
            If newLine = "    </ScheduleHP>" Then
                Exit Do
            End If
            ' InStr with CompareMethod.Text is a case-insensitive substring test. A nonmatching
            ' line falls into the empty branch and is dropped.
            If InStr(newLine, StartStr, CompareMethod.Text) = 0 Then
            Else
                ' The buffers are cleared so that values held for an earlier record cannot be
                ' written again for this one.
                newLine3 = ""
                newLine4 = ""
                newLine5 = ""
                newLine6 = ""
                newLine1 = ""
                newLine2 = ""

                sw.WriteLine(newLine)
                newLine = re.ReadLine

                newLine3 = newLine
                newLine = re.ReadLine

                newLine4 = newLine
                newLine = re.ReadLine

                newLine5 = newLine
                newLine = re.ReadLine

                newLine6 = newLine
                newLine = re.ReadLine

                newLine1 = newLine
                newLine = re.ReadLine

                ' If the sixth line is not the address opening tag, it is held in newLine2 and
                ' written just before the Rentdetails block. The address loop below then starts
                ' from that line without writing it.
                val = False
                If Trim(newLine) = "<AddressDetail>" Then
                    val = True
                Else
                    newLine2 = newLine
                End If
                If Trim(newLine3) <> "" Then
                    sw.WriteLine(newLine3)
                End If
                ' The opening tag is written only on the first pass, when val is set. Each pass
                ' reads a line and then writes it, so the closing tag is written before the test
                ' ends the loop.
                Do While InStr(newLine, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(newLine) = "<AddressDetail>" And val = True Then
                        sw.WriteLine(newLine)
                    End If
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                Loop

                If Trim(newLine4) <> "" Then
                    sw.WriteLine(newLine4)
                End If
                If Trim(newLine5) <> "" Then
                    sw.WriteLine(newLine5)
                End If
                ' Lines between </AddressDetail> and the line containing <Rentdetails> are copied
                ' in place. The test cannot match "</Rentdetails>", because the slash breaks the
                ' substring.
                newLine = re.ReadLine
                Do While InStr(newLine, "<Rentdetails>", CompareMethod.Text) = 0
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                Loop

                If Trim(newLine6) <> "" Then
                    sw.WriteLine(newLine6)
                End If
                If Trim(newLine1) <> "" Then
                    sw.WriteLine(newLine1)
                End If
                If Trim(newLine2) <> "" Then
                    sw.WriteLine(newLine2)
                End If
                ' On entry newLine holds the <Rentdetails> line, so it is written first. The
                ' closing line that stops the loop is written just after.
                Do While InStr(newLine, "</Rentdetails>", CompareMethod.Text) = 0
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                Loop
                sw.WriteLine(newLine)

                ' The line after </Rentdetails> is written only if it contains EndStr. Otherwise
                ' it is consumed, and the outer scan continues from the line after it.
                newLine = re.ReadLine
                If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                Else
                    sw.WriteLine(newLine)
                End If

                i = 1
            End If
        Loop
        re.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Per matched record, three lines after the start line are held and written together straight
    ''' after the address block. The rest, through &lt;/Rentdetails&gt;, stays in order. Example:
    ''' S,a,b,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,r,&lt;/Rentdetails&gt;,E becomes
    ''' S,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,a,b,r,&lt;/Rentdetails&gt;,E.
    ''' </summary>
    Private Sub edfunGeneral_H(ByVal StartStr As String, ByVal EndStr As String)
        Dim newLine3 As String
        Dim newLine4 As String
        Dim newLine5 As String
        Dim i As Integer
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String

        Dim val As Boolean = False
        Do While re.Peek > -1
            newLine = re.ReadLine
            ' Reaching the schedule's closing line ends the scan without copying it, as in
            ' edfunGeneral_H_2012.
            If newLine = "    </ScheduleHP>" Then
                Exit Do
            End If
            If InStr(newLine, StartStr, CompareMethod.Text) = 0 Then
            Else
                newLine3 = ""
                newLine4 = ""
                newLine5 = ""

                sw.WriteLine(newLine)
                newLine = re.ReadLine

                newLine3 = newLine
                newLine = re.ReadLine

                newLine4 = newLine
                newLine = re.ReadLine

                ' As in edfunGeneral_H_2012, a third line that is not <AddressDetail> is held
                ' instead of written, and the address loop copies from the line after it.
                val = False
                If Trim(newLine) = "<AddressDetail>" Then
                    val = True
                Else
                    newLine5 = newLine
                End If
                Do While InStr(newLine, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(newLine) = "<AddressDetail>" And val = True Then
                        sw.WriteLine(newLine)
                    End If
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                Loop

                ' Unlike edfunGeneral_H_2012, all held lines are written together here, right
                ' after </AddressDetail>.
                If Trim(newLine3) <> "" Then
                    sw.WriteLine(newLine3)
                End If
                If Trim(newLine4) <> "" Then
                    sw.WriteLine(newLine4)
                End If
                If Trim(newLine5) <> "" Then
                    sw.WriteLine(newLine5)
                End If
                ' newLine still holds the </AddressDetail> line, which never matches, so every
                ' line through the one containing </Rentdetails> is read and copied in order.
                Do While InStr(newLine, "</Rentdetails>", CompareMethod.Text) = 0
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                Loop

                newLine = re.ReadLine
                If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                Else
                    sw.WriteLine(newLine)
                End If

                i = 1
            End If
        Loop
        re.Close()
        sw.Close()

    End Sub

    ''' <summary>
    ''' Reorders a list of entries between StartStr and EndStr. The two lines after the start line
    ''' are held and written just before the end tag. Inside each entry, the fourth and fifth lines
    ''' move behind the address block. Example entry
    ''' e1,e2,e3,s1,s2,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,c becomes
    ''' e1,e2,e3,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,s1,s2,c.
    ''' </summary>
    Private Sub edfunGeneral_80_2012(ByVal StartStr As String, ByVal EndStr As String)
        Dim newLine3 As String
        Dim newLine4 As String
        Dim i As Integer
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String
        newLine3 = ""
        newLine4 = ""

        Do While re.Peek > -1
            newLine = re.ReadLine
            If InStr(newLine, StartStr, CompareMethod.Text) = 0 Then
            Else
                sw.WriteLine(newLine)
                newLine3 = re.ReadLine
                newLine4 = re.ReadLine

                newLine = re.ReadLine
                ' One pass handles one entry. newLine holds the entry's first line on entry and
                ' the next entry's first line on return, so the EndStr test at the bottom decides
                ' whether another entry follows.
                Do While InStr(newLine, EndStr, CompareMethod.Text) = 0
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    ' The fourth and fifth lines of the entry are held here, not written. The
                    ' address loop tests StrSco2 first and then copies from the following line.
                    Dim StrSco1 = newLine
                    newLine = re.ReadLine
                    Dim StrSco2 = newLine
                    ' ReadLine returns Nothing at end of file. The Nothing check stops this loop,
                    ' and the check below also leaves the entry loop, so a truncated address block
                    ' cannot spin forever.
                    Do While newLine IsNot Nothing AndAlso InStr(newLine, "</AddressDetail>", CompareMethod.Text) = 0
                        newLine = re.ReadLine
                        sw.WriteLine(newLine)
                    Loop
                    If newLine Is Nothing Then Exit Do
                    sw.WriteLine(StrSco1)
                    sw.WriteLine(StrSco2)
                    ' The single line after </AddressDetail> is copied. The next line is then
                    ' either EndStr or the start of another entry.
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                    Else
                        Exit Do
                    End If
                Loop
                ' The header lines are written after all entries, even when the entry loop ended
                ' at end of file.
                sw.WriteLine(newLine3)
                sw.WriteLine(newLine4)


                ' The loop exits on a line containing EndStr, which is written here after the moved
                ' header lines, or at the end of the file.
                If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                Else
                    sw.WriteLine(newLine)
                End If

                i = 1
            End If
        Loop
        re.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Same shape as edfunGeneral_80_2012, but four lines are held after the start line and four
    ''' per entry. Example entry
    ''' e1,e2,e3,s1,s2,s3,s4,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,c becomes
    ''' e1,e2,e3,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,s1,s2,s3,s4,c. The four header lines
    ''' are then written before the EndStr line.
    ''' </summary>
    Private Sub edfunGeneral_80_2019(ByVal StartStr As String, ByVal EndStr As String)
        Dim newLine3 As String
        Dim newLine4 As String
        Dim newLine5 As String
        Dim newLine6 As String
        Dim i As Integer
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String
        newLine3 = ""
        newLine4 = ""
        newLine5 = ""
        newLine6 = ""

        Do While re.Peek > -1
            newLine = re.ReadLine
            If InStr(newLine, StartStr, CompareMethod.Text) = 0 Then
            Else
                sw.WriteLine(newLine)
                newLine3 = re.ReadLine
                newLine4 = re.ReadLine
                newLine5 = re.ReadLine
                newLine6 = re.ReadLine

                newLine = re.ReadLine
                Do While InStr(newLine, EndStr, CompareMethod.Text) = 0
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine

                    ' The address loop first tests StrSco4, so the address block is copied from
                    ' the eighth line of the entry onward.
                    Dim StrSco1 = newLine
                    newLine = re.ReadLine
                    Dim StrSco2 = newLine
                    newLine = re.ReadLine
                    Dim StrSco3 = newLine
                    newLine = re.ReadLine
                    Dim StrSco4 = newLine
                    Do While newLine IsNot Nothing AndAlso InStr(newLine, "</AddressDetail>", CompareMethod.Text) = 0
                        newLine = re.ReadLine
                        sw.WriteLine(newLine)
                    Loop
                    If newLine Is Nothing Then Exit Do
                    sw.WriteLine(StrSco1)
                    sw.WriteLine(StrSco2)
                    sw.WriteLine(StrSco3)
                    sw.WriteLine(StrSco4)
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                    Else
                        Exit Do
                    End If
                Loop
                ' Written after the entry loop, so the header lines end up between the last entry
                ' and the EndStr line.
                sw.WriteLine(newLine3)
                sw.WriteLine(newLine4)
                sw.WriteLine(newLine5)
                sw.WriteLine(newLine6)


                If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                Else
                    sw.WriteLine(newLine)
                End If

                i = 1
            End If
        Loop
        re.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' One header line after the start line is held until the end tag. Inside each entry, the third
    ''' line moves behind the address block. Example entry
    ''' e1,e2,s,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,c becomes
    ''' e1,e2,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,s,c.
    ''' </summary>
    Private Sub edfunGeneral_80(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String
        Dim i As Integer
        Dim StrSco1 As String
        Dim StrSco2 As String
        Do While re.Peek > -1
            newLine = re.ReadLine
            If InStr(newLine, StartStr, CompareMethod.Text) = 0 Then
            Else
                sw.WriteLine(newLine)
                newLine = re.ReadLine
                StrSco1 = newLine
                newLine = re.ReadLine
                ' The loop has no condition of its own. It ends only when EndStr follows an entry,
                ' or when the file ends inside an address block.
                Do While True
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    StrSco2 = newLine
                    Do While newLine IsNot Nothing AndAlso InStr(newLine, "</AddressDetail>", CompareMethod.Text) = 0
                        newLine = re.ReadLine
                        sw.WriteLine(newLine)
                    Loop
                    ' On end of file, neither StrSco1 nor an EndStr line is written for this
                    ' record.
                    If newLine Is Nothing Then Exit Do
                    sw.WriteLine(StrSco2)
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    ' When EndStr follows, the held header line is written just before it.
                    ' Otherwise newLine carries the next entry's first line into the next pass.
                    If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                    Else
                        sw.WriteLine(StrSco1)
                        sw.WriteLine(newLine)
                        Exit Do
                    End If
                Loop
                i = 1
            End If
        Loop
        re.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Matches edfunGeneral_80, except each entry has three leading lines copied in place before
    ''' the held line. Example entry e1,e2,e3,s,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,c
    ''' becomes e1,e2,e3,&lt;AddressDetail&gt;,…,&lt;/AddressDetail&gt;,s,c.
    ''' </summary>
    Private Sub edfunGeneral_80_2(ByVal StartStr As String, ByVal EndStr As String)

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String
        Dim i As Integer
        Dim StrSco1 As String
        Dim StrSco2 As String
        Do While re.Peek > -1
            newLine = re.ReadLine
            If InStr(newLine, StartStr, CompareMethod.Text) = 0 Then
            Else
                sw.WriteLine(newLine)
                newLine = re.ReadLine
                StrSco1 = newLine
                newLine = re.ReadLine
                Do While True
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    ' The fourth line is held, and the address loop starts copying from the fifth.
                    StrSco2 = newLine
                    Do While newLine IsNot Nothing AndAlso InStr(newLine, "</AddressDetail>", CompareMethod.Text) = 0
                        newLine = re.ReadLine
                        sw.WriteLine(newLine)
                    Loop
                    If newLine Is Nothing Then Exit Do
                    sw.WriteLine(StrSco2)
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                    Else
                        sw.WriteLine(StrSco1)
                        sw.WriteLine(newLine)
                        Exit Do
                    End If
                Loop
                i = 1
            End If
        Loop
        re.Close()
        sw.Close()

    End Sub
    ''' <summary>
    ''' Builds the DedUs10Detail block straight from QRY instead of copying it from ClientPath.
    ''' Example: fig_1 values 1500, Null and 250 give Tot10 = 1750, two DedFromUndertaking lines
    ''' (1500 and 250) and &lt;TotalDedUs10Sub&gt;1750&lt;/TotalDedUs10Sub&gt;, wrapped in str1 and
    ''' edStr1.
    ''' </summary>
    Private Sub edfunGeneral_10GEN2(ByVal Type As String, ByVal QRY As String, ByVal str1 As String, ByVal edStr1 As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String = ""
        Dim Tot10 As Double
        Dim rs As New ADODB.Recordset
        ' A client-side static cursor gives an accurate RecordCount and allows MoveFirst for the
        ' second pass.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open(QRY, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While Not rs.EOF
                ' Appending "" turns a Null field into an empty string, for which Val returns 0.
                ' Val reads only the leading number in the text.
                Tot10 = Tot10 + Val(rs.Fields("fig_1").Value & "")
                rs.MoveNext()
            Loop
            ' A zero total writes nothing, so an empty wrapper is never emitted.
            If Val(Tot10) = 0 Then

            Else
                sw.WriteLine("    " & str1)
                sw.WriteLine("        <DedUs10Detail>")
                rs.MoveFirst()
                Do While Not rs.EOF
                    If Val(rs.Fields("fig_1").Value & "") = 0 Then

                    Else
                        newLine = "          <DedFromUndertaking>" & Val(rs.Fields("fig_1").Value & "") & "</DedFromUndertaking>"
                        sw.WriteLine(newLine)
                    End If
                    rs.MoveNext()
                Loop
                newLine = "          <TotalDedUs10Sub>" & Val(Tot10) & "</TotalDedUs10Sub>"
                sw.WriteLine(newLine)
                sw.WriteLine("        </DedUs10Detail>")
                sw.WriteLine("      " & edStr1)
            End If
        End If
        ' The reader over ClientPath is only closed here. Closing it releases the file for the
        ' next call's FileMode.Open.
        rs.Close()
        re.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Same as edfunGeneral_10GEN2, with one more wrapper level (str1/str2 before, edStr1/edStr2
    ''' after). When Type is "10B", the grp values of the current code's 10B rows in ret_dep1 are
    ''' first normalised.
    ''' </summary>
    Private Sub edfunGeneral_10GEN(ByVal Type As String, ByVal QRY As String, ByVal str1 As String, ByVal str2 As String, ByVal edStr1 As String, ByVal edStr2 As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String = ""
        Dim rs As New ADODB.Recordset
        Dim Tot10 As Double
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Example: a grp of " 25% " is rewritten as "25", with the trimming and "%" removal done
        ' in VB before the update. Single quotes are doubled so they stay inside the SQL string
        ' literals.
        If Type = "10B" Then
            rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' " & " and d_type='10B'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                Do While Not rs.EOF
                    ' The WHERE clause matches the untrimmed original grp, so the update reaches
                    ' the row it was read from.
                    con.Execute("UPDate ret_dep1 set grp='" & Replace(Replace(Trim(rs.Fields("grp").Value & ""), "%", ""), "'", "''") & "' where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10B' and grp='" & Replace(rs.Fields("grp").Value & "", "'", "''") & "'")
                    rs.MoveNext()
                Loop
            End If
            rs.Close()
        End If

        ' QRY runs after the grp update, so if it reads grp it sees the cleaned values.
        rs.Open(QRY, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While Not rs.EOF
                Tot10 = Tot10 + Val(rs.Fields("fig_1").Value & "")
                rs.MoveNext()
            Loop
            If Val(Tot10) = 0 Then

            Else
                sw.WriteLine("    " & str1)
                sw.WriteLine("      " & str2)
                sw.WriteLine("        <DedUs10Detail>")
                rs.MoveFirst()
                Do While Not rs.EOF
                    If Val(rs.Fields("fig_1").Value & "") = 0 Then

                    Else
                        newLine = "          <DedFromUndertaking>" & Val(rs.Fields("fig_1").Value & "") & "</DedFromUndertaking>"
                        sw.WriteLine(newLine)
                    End If
                    rs.MoveNext()
                Loop
                newLine = "          <TotalDedUs10Sub>" & Val(Tot10) & "</TotalDedUs10Sub>"
                sw.WriteLine(newLine)
                sw.WriteLine("        </DedUs10Detail>")
                sw.WriteLine("      " & edStr1)
                sw.WriteLine("    " & edStr2)
            End If
        End If
        rs.Close()
        re.Close()
        sw.Close()

    End Sub
    ''' <summary>
    ''' Per matched record, the start line and the next line are copied. The third line is held and
    ''' written right after the line containing &lt;/DedUs10Detail&gt;. Example:
    ''' S,h,x,y,&lt;/DedUs10Detail&gt;,E becomes S,h,y,&lt;/DedUs10Detail&gt;,x,E.
    ''' </summary>
    Private Sub edfunGeneral_10(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String
        Dim i As Integer
        Dim StrSco1 As String
        Do While re.Peek > -1
            newLine = re.ReadLine
            If InStr(newLine, StartStr, CompareMethod.Text) = 0 Then
            Else
                sw.WriteLine(newLine)
                newLine = re.ReadLine
                sw.WriteLine(newLine)
                newLine = re.ReadLine
                StrSco1 = newLine
                ' If the held line itself contains the closing tag, the loop does not run and that
                ' line is written once, just after.
                Do While InStr(newLine, "</DedUs10Detail>", CompareMethod.Text) = 0
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                Loop
                sw.WriteLine(StrSco1)
                newLine = re.ReadLine
                ' The line after the moved line is written only if it contains EndStr. Otherwise
                ' it is consumed before the outer scan resumes.
                If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                Else
                    sw.WriteLine(newLine)
                End If
                i = 1
            End If
        Loop
        re.Close()
        sw.Close()

    End Sub
    ''' <summary>
    ''' Per matched record, the first two lines are copied and lines three to six are held.
    ''' Everything through &lt;/PlantMachinerySummaryCG&gt; and then through
    ''' &lt;/BuildingSummaryCG&gt; is copied. After that come the four held lines and one more line.
    ''' </summary>
    Private Sub edfunGeneral_D(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String
        Do While re.Peek > -1
            newLine = re.ReadLine
            If InStr(newLine, StartStr, CompareMethod.Text) = 0 Then
            Else
                sw.WriteLine(newLine)
                newLine = re.ReadLine
                sw.WriteLine(newLine)
                newLine = re.ReadLine
                Dim StrSco1 = newLine
                newLine = re.ReadLine
                Dim StrSco2 = newLine
                newLine = re.ReadLine
                Dim StrSco3 = newLine
                newLine = re.ReadLine
                Dim StrSco4 = newLine
                ' The two closing tags are found in sequence. The plant summary must close before
                ' the building summary, since the second loop only looks forward from the plant
                ' closing line.
                Do While InStr(newLine, "</PlantMachinerySummaryCG>", CompareMethod.Text) = 0
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                Loop
                Do While InStr(newLine, "</BuildingSummaryCG>", CompareMethod.Text) = 0
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                Loop
                sw.WriteLine(StrSco1)
                sw.WriteLine(StrSco2)
                sw.WriteLine(StrSco3)
                sw.WriteLine(StrSco4)
                newLine = re.ReadLine
                sw.WriteLine(newLine)
                newLine = re.ReadLine
                ' Finding EndStr here ends the whole scan, so later StartStr lines are not
                ' processed.
                If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                Else
                    sw.WriteLine(newLine)
                    Exit Do
                End If
            End If
        Loop
        re.Close()
        sw.Close()
    End Sub
#If ZALVERIX5_REPEAT Then ' repeats a member of 038's frmZALVERIX5, which is built
    ''' <summary>
    ''' Copies the tax-payment entries of ScheduleIT. After the first match, StartStr becomes
    ''' "&lt;TaxPayment&gt;", so each later entry is found the same way. For years before 2011, four
    ''' lines per entry are moved behind &lt;/NameOfBankAndBranch&gt;. From 2011 on, they are
    ''' written back in their original order.
    ''' </summary>
    Private Sub edfunGeneral_IT(ByVal StartStr As String, ByVal EndStr As String)

        Dim flgDone As Boolean
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        flgDone = False
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String
        Do While re.Peek > -1
            newLine = re.ReadLine
            ' The closing line is not copied here. It is written once after the loop, when
            ' anything matched.
            If newLine = "    </ScheduleIT>" Then
                Exit Do
            End If
            If InStr(newLine, StartStr, CompareMethod.Text) = 0 Then
            Else
                flgDone = True
                ' Only the first call's StartStr takes this branch. A zero TotalTaxPayments line
                ' directly after the schedule opening is skipped, and a nonzero one is written as
                ' the entry's first line.
                If StartStr = "<ScheduleIT >" Then
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                    If Trim(newLine) = "<TotalTaxPayments>0</TotalTaxPayments>" Then
                        newLine = re.ReadLine
                    End If
                End If

                sw.WriteLine(newLine)
                newLine = re.ReadLine
                Dim StrSco1 = newLine
                newLine = re.ReadLine
                Dim StrSco2 = newLine
                newLine = re.ReadLine
                Dim StrSco3 = newLine
                newLine = re.ReadLine
                Dim StrSco4 = newLine

                ' Val(Mid(GlYear, 1, 4)) uses the first four characters. For example, a GlYear
                ' starting "2010" gives 2010, and the bank lines are then copied before the held
                ' four.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    Do While InStr(newLine, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                        newLine = re.ReadLine
                        sw.WriteLine(newLine)
                    Loop
                End If
                sw.WriteLine(StrSco1)
                sw.WriteLine(StrSco2)
                sw.WriteLine(StrSco3)
                sw.WriteLine(StrSco4)

                newLine = re.ReadLine
                sw.WriteLine(newLine)
                ' StartStr is ByVal, so the switch to "<TaxPayment>" lasts only for this call's
                ' scan.
                StartStr = "<TaxPayment>"
                If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                Else
                    Exit Do
                End If
            End If

        Loop

        If flgDone Then
            ' From 2015 on, a positive TAXPay_2015 is written as TotalTaxPayments, directly before
            ' the schedule's closing tag.
            If Val(Mid(GlYear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then
                sw.WriteLine("<TotalTaxPayments>" & TAXPay_2015 & "</TotalTaxPayments>")
            End If
            sw.WriteLine("    </ScheduleIT>")
        End If
        re.Close()
        sw.Close()
    End Sub
#End If
#If ZALVERIX5_REPEAT Then ' repeats a member of 038's frmZALVERIX5, which is built
    ''' <summary>
    ''' Copies the tax-payment entries of ScheduleFBT the same way edfunGeneral_IT does, but with no
    ''' year condition and no zero-total check. The four held lines always move behind
    ''' &lt;/NameOfBankAndBranch&gt;. There is no early stop on the schedule's closing line, so the
    ''' scan runs to EndStr or end of file.
    ''' </summary>
    Private Sub edfunGeneral_FBT(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String
        Dim flgDone As Boolean
        flgDone = False
        Do While re.Peek > -1
            newLine = re.ReadLine
            If InStr(newLine, StartStr, CompareMethod.Text) = 0 Then
            Else
                flgDone = True
                If StartStr = "<ScheduleFBT >" Then
                    sw.WriteLine(newLine)
                    newLine = re.ReadLine
                End If

                sw.WriteLine(newLine)
                newLine = re.ReadLine
                Dim StrSco1 = newLine
                newLine = re.ReadLine
                Dim StrSco2 = newLine
                newLine = re.ReadLine
                Dim StrSco3 = newLine
                newLine = re.ReadLine
                Dim StrSco4 = newLine
                Do While InStr(newLine, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                Loop
                sw.WriteLine(StrSco1)
                sw.WriteLine(StrSco2)
                sw.WriteLine(StrSco3)
                sw.WriteLine(StrSco4)

                newLine = re.ReadLine
                sw.WriteLine(newLine)
                StartStr = "<TaxPayment>"
                If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                Else
                    Exit Do
                End If
            End If

        Loop
        ' "    </ScheduleFBT>" is appended only when at least one StartStr line was found.
        If flgDone Then
            sw.WriteLine("    </ScheduleFBT>")
        End If

        re.Close()
        sw.Close()
    End Sub
#End If
#If ZALVERIX5_REPEAT Then ' repeats a member of 038's frmZALVERIX5, which is built

    ''' <summary>
    ''' Per matched record, two lines after the start line are held, plus three more when the year
    ''' is before 2011. They are written after the line containing
    ''' &lt;/EmployerOrDeductorOrCollectDetl&gt;. The scan stops at an exact "
    ''' &lt;/ScheduleTDS1&gt;" line.
    ''' </summary>
    Private Sub edfunGeneral_TDS1(ByVal StartStr As String, ByVal EndStr As String)
        Dim newLine3 As String
        Dim newLine4 As String
        Dim newLine5 As String
        Dim newLine6 As String
        Dim newLine7 As String
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim nfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(nfs)
        Dim re As New StreamReader(_sourceStream)
        Dim newLine As String
        Do While re.Peek > -1
            newLine = re.ReadLine
            If newLine = "    </ScheduleTDS1>" Then
                Exit Do
            End If
            ' Comparison operators group left to right, so the second test reads (InStr(...) = 0)
            ' = False, true when the line contains EndStr. Processing therefore runs only for a
            ' line that contains StartStr and lacks EndStr, which skips one-line elements.
            If InStr(newLine, StartStr, CompareMethod.Text) = 0 Or InStr(newLine, Trim(EndStr), CompareMethod.Text) = 0 = False Then
            Else
                sw.WriteLine(newLine)
                newLine = re.ReadLine
                newLine3 = newLine
                newLine = re.ReadLine
                newLine4 = newLine
                ' Example: a GlYear beginning "2010" holds five lines, and the copy loop below
                ' then tests the fifth. From 2011 on, only two are held and the loop tests the
                ' second.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    newLine = re.ReadLine
                    newLine5 = newLine
                    newLine = re.ReadLine
                    newLine6 = newLine
                    newLine = re.ReadLine
                    newLine7 = newLine
                End If
                Do While InStr(newLine, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    newLine = re.ReadLine
                    sw.WriteLine(newLine)
                Loop
                sw.WriteLine(newLine3)
                sw.WriteLine(newLine4)
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    sw.WriteLine(newLine5)
                    sw.WriteLine(newLine6)
                    sw.WriteLine(newLine7)
                End If

                newLine = re.ReadLine
                ' As in the other passes, the following line is written only when it contains
                ' EndStr, and otherwise it is consumed.
                If InStr(newLine, EndStr, CompareMethod.Text) = 0 Then
                Else
                    sw.WriteLine(newLine)
                End If
            End If
        Loop
        re.Close()
        sw.Close()
    End Sub
#End If
End Class
