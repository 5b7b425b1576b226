' Rewrites the tax-return XML at ClientPath line by line, always reading the source from its start
' and writing to a sibling file named ClientPath plus "_Dup". The year passes and RemoveRows_Xml
' each rebuild the whole file, then copy _Dup over the source and delete it. EditXmlFile instead
' leaves _Dup holding the head of the file up to <PersonalInfo>. The section passes then open _Dup
' in append mode, so each call adds its section after whatever earlier calls wrote. Only
' edfunGeneral_2Last with flg True copies that assembled file back over the source, so the order
' of calls decides the order of sections in the result.
Imports ADODB
Imports System.IO
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Rebuilds the whole file for the 2013 layout: the first two source lines are replaced by a
    ''' fixed declaration and root element, and every later line gets the ZALVERIXForm: prefix. A
    ''' DeductUndChapVIA block is written twice, first renamed to UsrDeductUndChapVIA and then under
    ''' its own name, and both copies lack any line containing Section80ID.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2013()
        Dim fs2 As FileStream
        ComboBox1.Items.Clear()
        '***** FS is a file which is already exists
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        ' FileMode.Append keeps anything already in the _Dup file, so the new text is added after
        ' it.
        fs2 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim sr As New StreamReader(_sourceStream)
        Dim ss As String

        ' The source's own first line is read only to skip it, because the fixed declaration below
        ' takes its place.
        ss = sr.ReadLine
        ss = "<?xml version=""1.0"" encoding=""ISO-8859-1"" ?>"
        sw.WriteLine(ss)

        ss = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain13.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        sw.WriteLine(ss)

        ' The source's second line, its root element, is skipped too, since the fixed root was
        ' written above.
        ss = sr.ReadLine

        Do While sr.Peek > -1
ReadNext:
            ss = sr.ReadLine
            ' Every "<" gets the prefix, so closing tags come out as "<ZALVERIXForm:/Name>" rather than
            ' "</ZALVERIXForm:Name>". The comparisons below rely on that exact form.
            ss = Replace(ss, "<", "<ZALVERIXForm:")
            ' Example: "<DeductUndChapVIA>" first becomes "<ZALVERIXForm:DeductUndChapVIA>" and
            ' then "<ZALVERIXForm:UsrDeductUndChapVIA>", which is what the next test matches.
            ss = Replace(ss, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            If Trim(ss) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                Do While sr.Peek > -1
                    If Trim(ss) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        sw.WriteLine(ss)
                        ' ComboBox1 collects every line written inside the block, closing tag
                        ' included, so the block can be replayed.
                        ComboBox1.Items.Add(ss)
                        For i = 0 To ComboBox1.Items.Count - 1
                            ' The replay undoes the rename on each collected line, so the block
                            ' appears again as DeductUndChapVIA right after the Usr copy.
                            sw.WriteLine(Replace(ComboBox1.Items(i), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
                        ' Jumping back reads the next line directly, past the Peek test of the
                        ' outer loop.
                        GoTo ReadNext
                    Else
                        sw.WriteLine(ss)
                        ComboBox1.Items.Add(ss)
                    End If
sx:
                    ss = sr.ReadLine
                    ss = Replace(ss, "<", "<ZALVERIXForm:")
                    ss = Replace(ss, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                    ' Lines mentioning Section80ID are neither written nor collected; the jump
                    ' reads the following line instead.
                    If InStr(1, ss, "Section80ID") <> 0 Then
                        GoTo sx
                    End If
                Loop
            End If
            ' Reached for ordinary lines, and for the last line read when the inner loop stops at
            ' end of input.
            sw.WriteLine(ss)
        Loop

        sr.Close()
        sw.Close()
        Dim fi As FileInfo
        Dim fnew As FileInfo
        ' The copy overwrites the original, then the temporary file is removed.
        fi = New FileInfo(ClientPath & "_Dup")
        fnew = fi.CopyTo(ClientPath, True)
        fi.Delete()
    End Sub

    ''' <summary>
    ''' Same rebuild for the 2010 layout without any block handling: the first two source lines are
    ''' replaced by a fixed declaration and root element, and each remaining line only gets the
    ''' ZALVERIXForm: prefix on every "&lt;".
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2010()
        Dim fs2 As FileStream
        '***** FS is a file which is already exists
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        fs2 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim sr As New StreamReader(_sourceStream)
        Dim ss As String

        ss = sr.ReadLine
        ss = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        sw.WriteLine(ss)

        ss = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain10.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "
        sw.WriteLine(ss)

        ss = sr.ReadLine
        Do While sr.Peek > -1
            ss = sr.ReadLine
            ss = Replace(ss, "<", "<ZALVERIXForm:")
            sw.WriteLine(ss)
        Loop

        sr.Close()
        sw.Close()


        Dim fi As FileInfo
        Dim fnew As FileInfo
        fi = New FileInfo(ClientPath & "_Dup")
        fnew = fi.CopyTo(ClientPath, True)
        fi.Delete()
    End Sub

    ''' <summary>
    ''' Unlike the later year passes, the 2009 pass keeps the source's own first line and replaces
    ''' only the second line with the fixed root element.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2009()
        Dim fs2 As FileStream
        '***** FS is a file which is already exists
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        fs2 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim sr As New StreamReader(_sourceStream)
        Dim ss As String

        ss = sr.ReadLine
        sw.WriteLine(ss)

        ss = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain09.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "
        sw.WriteLine(ss)

        ss = sr.ReadLine
        Do While sr.Peek > -1
            ss = sr.ReadLine
            ss = Replace(ss, "<", "<ZALVERIXForm:")
            sw.WriteLine(ss)
        Loop

        sr.Close()
        sw.Close()


        Dim fi As FileInfo
        Dim fnew As FileInfo
        fi = New FileInfo(ClientPath & "_Dup")
        fnew = fi.CopyTo(ClientPath, True)
        fi.Delete()
    End Sub
    ''' <summary>
    ''' Turns a dataset-style XML dump into the return layout in one rebuild. The wrapper name
    ''' becomes ZALVERIX, default namespace declarations are removed and time parts are cut from
    ''' date values, then _Dup replaces the source.
    ''' </summary>
    Private Sub RemoveRows_Xml()

        Dim fs As FileStream = New FileStream(ClientPath, FileMode.Open)
        Dim fidel As FileInfo
        fidel = New FileInfo(ClientPath & "_Dup")
        ' A leftover _Dup is deleted first because the file is then opened with CreateNew, which
        ' fails if it already exists.
        If fidel.Exists = True Then
            fidel.Delete()
        End If

        Dim fs2 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim sw As New StreamWriter(fs2)

        Dim sr As New StreamReader(fs)
        Dim s As String
        Dim declstr2 As String
        Dim Trimpos, CliPos As Integer
        Dim yrAssment As String

        ' Only the first four characters of Glyear are read as a year. Below 2017 the ZALVERIX3 default
        ' namespace is stripped, otherwise the ZALVERIX2 one.
        If (Val(Mid(Glyear, 1, 4))) < 2017 Then
            yrAssment = "xmlns=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX3" & Chr(34)
        Else
            yrAssment = "xmlns=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX2" & Chr(34)
        End If

        ' The master namespace declaration is stripped in every year, in addition to the
        ' year-dependent one.
        declstr2 = "xmlns=" & Chr(34) & "http://incometaxindiaefiling.gov.in/master" & Chr(34)
        Do While sr.Peek > -1
            s = sr.ReadLine
            If InStr(s, "NewDataSet", vbTextCompare) <> 0 Then
                s = Replace(s, "NewDataSet", "ZALVERIX")
            End If
            If s = "<NewDataSet>" Or s = "</NewDataSet>" Then
                'Do Nothing
            Else
                Trimpos = InStr(s, yrAssment, vbTextCompare)
                If Trimpos <> 0 Then
                    s = Replace(s, yrAssment, "")
                End If
                Trimpos = InStr(s, declstr2, vbTextCompare)
                If Trimpos <> 0 Then
                    s = Replace(s, declstr2, "")
                End If
                CliPos = InStr(s, "NewDataSet", vbTextCompare)
                If CliPos <> 0 Then
                    s = Replace(s, "NewDataSet ", "ITRETURN:ZALVERIX")
                End If
                CliPos = InStr(s, "T00:00:00", vbTextCompare)
                If CliPos <> 0 Then
                    Dim startpos, lastpos As Integer

                    ' Example: "<DOB>1980-05-01T00:00:00+05:30</DOB>" keeps the text before "T00:"
                    ' and resumes at the next "<", giving "<DOB>1980-05-01</DOB>"; only the first
                    ' such value on a line is cut.
                    startpos = InStr(s, "T00:", vbTextCompare)
                    lastpos = InStr(startpos, s, "<", vbTextCompare)
                    s = Mid(s, 1, startpos - 1) & Mid(s, lastpos)
                    sw.WriteLine(s)
                Else
                    sw.WriteLine(s)
                End If
            End If

        Loop
        sr.Close()
        sw.Close()

        Dim fnew As FileInfo
        ' The cleaned _Dup overwrites the source and is then removed.
        fnew = fidel.CopyTo(ClientPath, True)
        fidel.Delete()
    End Sub
    ''' <summary>
    ''' Starts a fresh _Dup holding the source's lines up to and including the first one that
    ''' contains &lt;PersonalInfo&gt;, ignoring case. The source is left unchanged, and _Dup stays
    ''' in place for the section passes to append to.
    ''' </summary>
    Private Sub EditXmlFile()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fi As FileInfo
        fi = New FileInfo(ClientPath & "_Dup")
        If fi.Exists = True Then
            fi.Delete()
        End If
        Dim fs2 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.CreateNew)

        Dim sw As New StreamWriter(fs2)


        Dim sr As New StreamReader(_sourceStream)
        Dim s As String
        Dim startpos As Integer

        Do While sr.Peek > -1
            s = sr.ReadLine
            startpos = InStr(s, "<PersonalInfo>", vbTextCompare)
            If startpos <> 0 Then
                sw.WriteLine(s)
                Exit Do
            Else
                sw.WriteLine(s)
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Copies one repeated section to _Dup while reordering it. The two lines after the StartStr
    ''' line are held back and written just before the EndStr line, and in each entry the fourth and
    ''' fifth lines are moved after the address block. Lines outside StartStr...EndStr are not
    ''' copied, and every StartStr occurrence in the file is handled this way.
    ''' </summary>
    Private Sub edfunGeneral_80(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim sr As New StreamReader(_sourceStream)
        Dim s1, sTrim, sg, sTot2, chk As String
        Dim startpos As Integer
        sg = ""
        sTot2 = ""


        Do While sr.Peek > -1

            s1 = sr.ReadLine
            sTrim = InStr(s1, StartStr, CompareMethod.Text)

            If sTrim <> 0 Then
                sw.WriteLine(s1)

                sg = sr.ReadLine
                sTot2 = sr.ReadLine
                s1 = sr.ReadLine


' Each pass of Add_Auto handles one entry: three lines written as read, the fourth and fifth held
' in chk and chk3, lines up to and including </AddressDetail>, then the held pair and one more
' line.
Add_Auto:
                sw.WriteLine(s1)

                s1 = sr.ReadLine
                sw.WriteLine(s1)

                s1 = sr.ReadLine
                sw.WriteLine(s1)

                s1 = sr.ReadLine
                chk = s1

                s1 = sr.ReadLine
                Dim chk3 As String = s1
                ' The fifth line is not tested here; the search for </AddressDetail> starts with
                ' the line after it, and each line read is written before the test.
                Do While InStr(s1, "</AddressDetail>", vbTextCompare) = 0
                    s1 = sr.ReadLine
                    sw.WriteLine(s1)
                Loop

                sw.WriteLine(chk)
                sw.WriteLine(chk3)

                s1 = sr.ReadLine
                sw.WriteLine(s1)


                s1 = sr.ReadLine
                ' Any line that is not the EndStr line is taken as the first line of the next
                ' entry.
                If InStr(s1, EndStr, vbTextCompare) = 0 Then
                    GoTo Add_Auto
                End If


                '**** Total of Serial.
                sw.WriteLine(sg)
                sw.WriteLine(sTot2)


                startpos = InStr(s1, EndStr, vbTextCompare)
                If startpos <> 0 Then
                    sw.WriteLine(s1)
                Else
                End If
            End If
        Loop

        sr.Close()
        sw.Close()


    End Sub

    ''' <summary>
    ''' Copies to _Dup everything from the first line containing StartStr (case ignored) onward. It
    ''' stops before the first line that trims to &lt;Deductions&gt; or &lt;IncChargblSplRateOS&gt;;
    ''' that line is not written, and reaching it before StartStr leaves nothing copied.
    ''' </summary>
    Private Sub edfunGeneral_OTNew(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim sr As New StreamReader(_sourceStream)
        Dim s1, sTrim As String
        Dim Flg As Boolean = False

        Do While sr.Peek > -1

            s1 = sr.ReadLine

            If Trim(s1) = "<Deductions>" Or Trim(s1) = "<IncChargblSplRateOS>" Then
                Exit Do
            End If

            ' Once Flg is set, later lines are written without testing for StartStr.
            If Flg = False Then
                sTrim = InStr(s1, StartStr, CompareMethod.Text)

                If sTrim = 0 Then
                    Continue Do
                End If
            End If

            sw.WriteLine(s1)
            Flg = True

        Loop

        sr.Close()
        sw.Close()


    End Sub
    ''' <summary>
    ''' Copies to _Dup from the first StartStr line through a run of StartStr...EndStr sections that
    ''' follow each other directly. For filing-status passes from 2012 on, it adds original-return
    ''' and notice details from the efile table. With flg True it ends the assembly by copying _Dup
    ''' over the source.
    ''' </summary>
    Private Sub edfunGeneral_2Last(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim s1 As String
        Dim Found As Integer
        Dim Rs2 As New ADODB.Recordset
        Rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient



        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim sr As New StreamReader(_sourceStream)

        Do While sr.Peek > -1

            s1 = sr.ReadLine

            ' Until Found is 1, lines without StartStr are skipped, though they still pass the
            ' check at TableStart.
            If Found <> 1 AndAlso InStr(s1, StartStr, CompareMethod.Text) = 0 Then
                GoTo TableStart
            End If

            ' After an EndStr line the next line is read. If it opens another StartStr section,
            ' the loop writes it and goes on; otherwise all reading stops and that line is not
            ' written.
            Do
                sw.WriteLine(s1)

                If InStr(s1, EndStr, CompareMethod.Text) <> 0 Then

                    s1 = sr.ReadLine

                    If InStr(s1, StartStr, CompareMethod.Text) <> 0 Then
                        Continue Do
                    Else
                        GoTo OutOfLoop
                    End If
                End If
                Exit Do
            Loop
            Found = 1

TableStart:
            ' Applies only when the first four characters of Glyear give 2012 or later, StartStr
            ' is <FilingStatus> and the current line contains </ReturnFileSec>; the three elements
            ' go right after that line.
            If Val(Mid(Glyear, 1, 4)) >= 2012 And StartStr = "<FilingStatus>" And InStr(s1, "</ReturnFileSec>", vbTextCompare) Then
                Dim cmd As New ADODB.Command
                cmd.ActiveConnection = Connection2
                cmd.CommandText = "select * from efile where code = ? and type = 'DATE9'"
                ' Glcode is passed as a command parameter rather than joined into the SQL text.
                cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
                Rs2.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs2.RecordCount > 0 Then
                    ' Only the first matching row is used; with no row, nothing is added.
                    sw.WriteLine("      <AckNoOriginalReturn>" & Rs2.Fields("txt1").Value & "" & "</AckNoOriginalReturn>")
                    sw.WriteLine("      <NoticeNo>" & Rs2.Fields("txt2").Value & "" & "</NoticeNo>")

                    sw.WriteLine("      <NoticeDate>" & MdaDate(CStr(Rs2.Fields("date1").Value & "")) & "</NoticeDate>")


                End If
                Rs2.Close()
            End If
        Loop
OutOfLoop:
        sr.Close()
        sw.Close()


        If flg = True Then
            'SAve
            Dim fi As FileInfo
            Dim fnew As FileInfo
            fi = New FileInfo(ClientPath & "_Dup")
            fnew = fi.CopyTo(ClientPath, True)
            fi.Delete()
        End If
    End Sub


End Class
