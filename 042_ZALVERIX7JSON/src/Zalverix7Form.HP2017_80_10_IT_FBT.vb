' Rewrites sections of a line-based XML return at ClientPath into a second file named ClientPath
' plus "_Dup", mostly by moving some child element lines to later positions. Each routine opens
' the source again through the shared _sourceStream field and scans it line by line, using
' case-insensitive substring matches on a start marker. It copies a matched section while holding
' some lines back, writes those held lines after a later closing tag, and then closes both
' streams. The output is opened in append mode and closed before each routine returns, so the
' order of calls is the order of sections in the output. The two 10GEN routines instead build a
' deduction section from rows read over con, and the first four characters of GlYear choose
' between layouts in the ScheduleHP and ScheduleIT routines.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Partial Public Class Zalverix7Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reorders each block that starts with a line containing StartStr, for layouts that use
    ''' AddressDetailWithZipCode. Each block is written as: start line, name, the address block,
    ''' PAN, Aadhaar, and the lines up to Rentdetails (empty PAN_CoOwner dropped, let-out line moved
    ''' in front of TenantDetails when it applies). After that come any let-out, share and plain
    ''' address lines not yet written, then the Rentdetails block, then the closing line if it
    ''' contains EndStr.
    ''' </summary>
    Private Sub edfunGeneral_H_2017(ByVal StartStr As String, ByVal EndStr As String)
        ' FileMode.Open needs the source to exist; the stream lives in the shared field and is
        ' released when sr is closed at the end.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        ' FileMode.Append creates the _Dup file on first use and adds to its end afterwards, so
        ' this routine's output follows whatever earlier routines wrote.
        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String
        Dim IsText As Integer
        Dim strSingleCoOwnerName As String = ""
        Dim strSingleCoOwnerPAN As String = ""
        Dim strSingleCoOwnerAadhaar As String = ""
        Dim strSingleCoOwnerAddress As String = ""
        Dim strSingleCoOwnerLOUr As String = ""
        Dim strSingleCoOwnerShare As String = ""
        Dim AddressDetailWithZipCode As Boolean

        ' Peek returns -1 at end of file. Scanning also stops at the exact closing ScheduleHP
        ' line, which must match including its four leading spaces, so later schedules are left
        ' alone.
        Do While sr.Peek() > -1
            strLine = sr.ReadLine
            If strLine = "    </ScheduleHP>" Then
                Exit Do
            End If

            ' InStr with CompareMethod.Text matches case-insensitively anywhere in the line, and
            ' its nonzero position counts as True. The held values are reset so nothing from an
            ' earlier block is written into this one.
            If InStr(strLine, StartStr, CompareMethod.Text) Then
                strSingleCoOwnerName = ""
                strSingleCoOwnerPAN = ""
                strSingleCoOwnerAadhaar = ""
                strSingleCoOwnerAddress = ""
                strSingleCoOwnerLOUr = ""
                strSingleCoOwnerShare = ""

                ' The next lines are taken strictly by position: name, PAN, Aadhaar, let-out flag,
                ' then share only for years before 2015. A block with a different line order would
                ' be rearranged wrongly.
                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine
                strSingleCoOwnerName = strLine

                strLine = sr.ReadLine
                strSingleCoOwnerPAN = strLine

                strLine = sr.ReadLine
                strSingleCoOwnerAadhaar = strLine

                strLine = sr.ReadLine
                strSingleCoOwnerLOUr = strLine

                ' Mid takes the first four characters of GlYear and Val reads them as a number, so
                ' a year starting 2014 reads a share line, while 2015 or later does not.
                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    strLine = sr.ReadLine
                    strSingleCoOwnerShare = strLine
                End If

                ' If this line opens AddressDetailWithZipCode, the flag lets the loop below write
                ' it. Otherwise the line is held as a plain address and written later, just before
                ' the Rentdetails block.
                strLine = sr.ReadLine
                AddressDetailWithZipCode = False
                If Trim(strLine) = "<AddressDetailWithZipCode>" Then
                    AddressDetailWithZipCode = True
                Else
                    strSingleCoOwnerAddress = strLine
                End If

                ' The name goes out ahead of the address block; blank held values are never
                ' written.
                If Trim(strSingleCoOwnerName) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerName)
                End If

                ' Copies up to and including the closing AddressDetailWithZipCode line. The
                ' current line is written only if it is the opening tag, because every other line
                ' is written right after it is read. The loop ends only when the closing tag is
                ' found.
                Do While InStr(strLine, "</AddressDetailWithZipCode>", CompareMethod.Text) = 0

                    If Trim(strLine) = "<AddressDetailWithZipCode>" And AddressDetailWithZipCode = True Then
                        swSingleCoOwner.WriteLine(strLine)
                    End If

                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                Loop

                If Trim(strSingleCoOwnerPAN) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerPAN)
                End If
                If Trim(strSingleCoOwnerAadhaar) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerAadhaar)
                End If

                strLine = sr.ReadLine

                ' The let-out line is written once, just before TenantDetails, only when its value
                ' is Y and the year is 2015 or later. Clearing it keeps the fallback write near
                ' the end of the block from repeating it.
                If Trim(strLine) = "<TenantDetails>" And Trim(strSingleCoOwnerLOUr) = "<ifLetOut>Y</ifLetOut>" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerLOUr)
                    strSingleCoOwnerLOUr = ""
                End If

                ' Copies lines up to the Rentdetails opening tag, dropping empty PAN_CoOwner
                ' elements. Each newly read line is checked again for TenantDetails so the let-out
                ' line still lands in front of it.
                Do While InStr(strLine, "<Rentdetails>", CompareMethod.Text) = 0

                    If Trim(strLine) <> "<PAN_CoOwner />" Then
                        swSingleCoOwner.WriteLine(strLine)
                    End If

                    strLine = sr.ReadLine
                    If Trim(strLine) = "<TenantDetails>" And Trim(strSingleCoOwnerLOUr) = "<ifLetOut>Y</ifLetOut>" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        swSingleCoOwner.WriteLine(strSingleCoOwnerLOUr)
                        strSingleCoOwnerLOUr = ""
                    End If
                Loop

                ' A let-out line not placed before TenantDetails, for example one with value N, is
                ' written here, followed by the share and plain address lines held earlier.
                If Trim(strSingleCoOwnerLOUr) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerLOUr)
                End If

                If Trim(strSingleCoOwnerShare) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerShare)
                End If

                If Trim(strSingleCoOwnerAddress) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerAddress)
                End If

                ' On entry the current line is the Rentdetails opening tag, so it is written
                ' first; copying stops at the closing tag, which is written below.
                Do While InStr(strLine, "</Rentdetails>", CompareMethod.Text) = 0
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                Loop

                swSingleCoOwner.WriteLine(strLine)

                ' The line after the Rentdetails block is written only if it contains EndStr.
                ' Either way it is consumed and not tested against StartStr.
                strLine = sr.ReadLine

                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    swSingleCoOwner.WriteLine(strLine)
                Else

                End If

                IsText = 1
            End If
        Loop

        ' Closing the reader also closes _sourceStream, and closing the writer flushes its buffer
        ' to the _Dup file before the next routine opens it.
        sr.Close()
        swSingleCoOwner.Close()


    End Sub

    ''' <summary>
    ''' Older layout of the same ScheduleHP reordering. Each block is written as: start line, the
    ''' AddressDetail block, name, PAN, and the held line if one stood where AddressDetail should
    ''' begin. Then come all lines through Rentdetails, and the closing line if it contains EndStr.
    ''' </summary>
    Private Sub edfunGeneral_H(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String
        Dim IsText As Integer
        Dim strSingleCoOwnerName As String = ""
        Dim strSingleCoOwnerPAN As String = ""
        Dim strSingleCoOwnerAadhaar As String = ""
        Dim AddressDetailWithZipCode As Boolean

        Do While sr.Peek() > -1
            strLine = sr.ReadLine
            If strLine = "    </ScheduleHP>" Then
                Exit Do
            End If

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                strSingleCoOwnerName = ""
                strSingleCoOwnerPAN = ""
                strSingleCoOwnerAadhaar = ""

                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine
                strSingleCoOwnerName = strLine

                strLine = sr.ReadLine
                strSingleCoOwnerPAN = strLine

                ' The third line is either the AddressDetail opening tag or a single extra
                ' element. An extra element is held in strSingleCoOwnerAadhaar and written after
                ' PAN, and the loop below then starts from the next line.
                strLine = sr.ReadLine
                AddressDetailWithZipCode = False
                If Trim(strLine) = "<AddressDetail>" Then
                    AddressDetailWithZipCode = True
                Else
                    strSingleCoOwnerAadhaar = strLine
                End If

                Do While InStr(strLine, "</AddressDetail>", CompareMethod.Text) = 0

                    If Trim(strLine) = "<AddressDetail>" And AddressDetailWithZipCode = True Then
                        swSingleCoOwner.WriteLine(strLine)
                    End If

                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                Loop

                If Trim(strSingleCoOwnerName) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerName)
                End If

                If Trim(strSingleCoOwnerPAN) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerPAN)
                End If
                If Trim(strSingleCoOwnerAadhaar) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerAadhaar)
                End If


                ' The loop first tests the closing AddressDetail line, which does not match. It
                ' then reads and writes every line after the address block up to and including the
                ' closing Rentdetails tag.
                Do While InStr(strLine, "</Rentdetails>", CompareMethod.Text) = 0
                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                Loop

                strLine = sr.ReadLine

                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    swSingleCoOwner.WriteLine(strLine)
                Else

                End If


                IsText = 1
            End If
        Loop

        sr.Close()
        swSingleCoOwner.Close()


    End Sub

    ''' <summary>
    ''' Reorders blocks starting with StartStr. The start line and the next two lines stay in place,
    ''' and a single element found where AddressDetail should begin is moved to just after the
    ''' address block.
    ''' </summary>
    Private Sub edfunGeneral_Key(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String
        Dim IsText As Integer
        Dim strSingleCoOwnerName As String = ""
        Dim strSingleCoOwnerPAN As String = ""
        Dim strSingleCoOwnerAadhaar As String = ""
        Dim AddressDetailWithZipCode As Boolean

        Do While sr.Peek() > -1
            strLine = sr.ReadLine
            ' Scanning ends at the first ShareHolderInfo, NatureOfComp or NatOfBus line, compared
            ' after trimming, so blocks after those tags are not rewritten.
            If Trim(strLine) = "<ShareHolderInfo>" Or Trim(strLine) = "<NatureOfComp>" Or Trim(strLine) = "<NatOfBus>" Then
                Exit Do
            End If

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                strSingleCoOwnerName = ""
                strSingleCoOwnerPAN = ""
                strSingleCoOwnerAadhaar = ""


                swSingleCoOwner.WriteLine(strLine)

                strLine = sr.ReadLine
                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine
                swSingleCoOwner.WriteLine(strLine)


                strLine = sr.ReadLine
                AddressDetailWithZipCode = False
                If Trim(strLine) = "<AddressDetail>" Then
                    AddressDetailWithZipCode = True
                Else
                    strSingleCoOwnerAadhaar = strLine
                End If

                Do While InStr(strLine, "</AddressDetail>", CompareMethod.Text) = 0

                    If Trim(strLine) = "<AddressDetail>" And AddressDetailWithZipCode = True Then
                        swSingleCoOwner.WriteLine(strLine)
                    End If

                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                Loop


                If Trim(strSingleCoOwnerAadhaar) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerAadhaar)
                End If


                ' The line following the address block is kept only when it contains EndStr.
                strLine = sr.ReadLine

                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    swSingleCoOwner.WriteLine(strLine)
                Else

                End If


                IsText = 1
            End If
        Loop

        sr.Close()
        swSingleCoOwner.Close()


    End Sub

    ''' <summary>
    ''' For a section starting with StartStr, the two lines after the start line are held and
    ''' written just before the closing EndStr line. Inside each repeated entry, the two lines
    ''' before the rest of the address are moved after the closing AddressDetail tag. No stop line
    ''' is checked, so the whole file is scanned.
    ''' </summary>
    Private Sub edfunGeneral_80_2012(ByVal StartStr As String, ByVal EndStr As String)

        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String
        Dim IsText As Integer

        Dim strSingleCoOwnerName As String = ""
        Dim strSingleCoOwnerPAN As String = ""


        Do While sr.Peek() > -1
            strLine = sr.ReadLine
            If InStr(strLine, StartStr, CompareMethod.Text) Then

                swSingleCoOwner.WriteLine(strLine)
                strSingleCoOwnerName = sr.ReadLine
                strSingleCoOwnerPAN = sr.ReadLine
                strLine = sr.ReadLine

                ' One pass per entry: three lines are copied in place, two are held, and the rest
                ' through the closing AddressDetail tag is copied. The held pair is then written
                ' and one more line is copied. The next line decides what follows: a line
                ' containing EndStr ends the section, anything else starts another entry.
                Do
                    swSingleCoOwner.WriteLine(strLine)

                    strLine = sr.ReadLine


                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                    Dim strSingleCoOwnerAddressLine1 As String = strLine
                    strLine = sr.ReadLine
                    Dim strSingleCoOwnerAddressLine2 As String = strLine
                    ' If the second held line is itself the closing AddressDetail tag, this loop
                    ' does not run and nothing is copied before the held pair.
                    Do While InStr(strLine, "</AddressDetail>", CompareMethod.Text) = 0
                        strLine = sr.ReadLine
                        swSingleCoOwner.WriteLine(strLine)
                    Loop
                    swSingleCoOwner.WriteLine(strSingleCoOwnerAddressLine1)
                    swSingleCoOwner.WriteLine(strSingleCoOwnerAddressLine2)


                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                    If InStr(strLine, EndStr, CompareMethod.Text) Then
                        Exit Do
                    End If
                Loop

                ' The loop exits only when strLine contains EndStr, so name and PAN land directly
                ' before the closing line.
                swSingleCoOwner.WriteLine(strSingleCoOwnerName)
                swSingleCoOwner.WriteLine(strSingleCoOwnerPAN)
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    swSingleCoOwner.WriteLine(strLine)
                Else

                End If

                IsText = 1

            End If
        Loop

        sr.Close()
        swSingleCoOwner.Close()

    End Sub

    ''' <summary>
    ''' Same entry-by-entry reordering as edfunGeneral_80_2012, but with one held line per section
    ''' and per entry. The first line after the start line goes just before the closing line. In
    ''' each entry, the line after the first two is moved past the closing AddressDetail tag.
    ''' </summary>
    Private Sub ProcessSection80(ByVal StartStr As String, ByVal EndStr As String)

        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String
        Dim IsText As Integer


        Do While sr.Peek() > -1
            strLine = sr.ReadLine

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine
                Dim strSingleCoOwner As String = strLine
                strLine = sr.ReadLine
                Do
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)

                    strLine = sr.ReadLine
                    Dim strSingleCoOwnerAddress As String = strLine
                    Do While InStr(strLine, "</AddressDetail>", CompareMethod.Text) = 0
                        strLine = sr.ReadLine
                        swSingleCoOwner.WriteLine(strLine)
                    Loop
                    swSingleCoOwner.WriteLine(strSingleCoOwnerAddress)
                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                    ' An entry is followed either by another entry, whose first line is written at
                    ' the top of the loop, or by the EndStr line, which is written after the held
                    ' section line below.
                    If InStr(strLine, EndStr, CompareMethod.Text) Then
                        Exit Do
                    End If
                Loop
                swSingleCoOwner.WriteLine(strSingleCoOwner)
                swSingleCoOwner.WriteLine(strLine)
                IsText = 1
            End If
        Loop

        sr.Close()
        swSingleCoOwner.Close()

    End Sub

    ''' <summary>
    ''' Works like ProcessSection80, except that each entry has three lines, not two, ahead of the
    ''' line moved past the address block.
    ''' </summary>
    Private Sub edfunGeneral_80_2(ByVal StartStr As String, ByVal EndStr As String)

        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String
        Dim IsText As Integer


        Do While sr.Peek() > -1
            strLine = sr.ReadLine

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine
                Dim strSingleCoOwner As String = strLine
                strLine = sr.ReadLine
                Do
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                    Dim strSingleCoOwnerAddress As String = strLine
                    Do While InStr(strLine, "</AddressDetail>", CompareMethod.Text) = 0
                        strLine = sr.ReadLine
                        swSingleCoOwner.WriteLine(strLine)
                    Loop
                    swSingleCoOwner.WriteLine(strSingleCoOwnerAddress)
                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                    If InStr(strLine, EndStr, CompareMethod.Text) Then
                        Exit Do
                    End If
                Loop
                swSingleCoOwner.WriteLine(strSingleCoOwner)
                swSingleCoOwner.WriteLine(strLine)
                IsText = 1
            End If
        Loop

        sr.Close()
        swSingleCoOwner.Close()

    End Sub

    ''' <summary>
    ''' Moves the second line after StartStr to just after the closing DedUs10Detail tag, leaving
    ''' the first line in place. The line that follows is kept only if it contains EndStr.
    ''' </summary>
    Private Sub ProcessDedUs10Details(ByVal StartStr As String, ByVal EndStr As String)

        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String
        Dim IsText As Integer


        Do While sr.Peek() > -1
            strLine = sr.ReadLine

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine
                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine
                Dim strSingleCoOwner As String = strLine
                ' The held line is tested first. If it already holds the closing tag, the loop
                ' does not run and the held line is written once, right after the first line.
                Do While InStr(strLine, "</DedUs10Detail>", CompareMethod.Text) = 0
                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                Loop
                swSingleCoOwner.WriteLine(strSingleCoOwner)
                strLine = sr.ReadLine
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    swSingleCoOwner.WriteLine(strLine)
                Else

                End If

                IsText = 1
            End If
        Loop

        sr.Close()
        swSingleCoOwner.Close()

    End Sub

    ''' <summary>
    ''' Builds a DedUs10Detail section from database rows instead of copying from the source, which
    ''' is opened here only to be closed again. str1 and str2 open the wrapper at four and six
    ''' spaces, and edStr1 and edStr2 close it at six and four. Nothing is written when the rows sum
    ''' to zero.
    ''' </summary>
    Private Sub edfunGeneral_10GEN(ByVal Type As String, ByVal QRY As String, ByVal str1 As String, ByVal str2 As String, ByVal edStr1 As String, ByVal edStr2 As String)

        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String = ""
        Dim rsEd10B As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count, which the checks below
        ' rely on; server-side cursors can report -1.
        rsEd10B.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' For type 10B, every ret_dep1 row of the trimmed client code has its grp value trimmed
        ' and stripped of percent signs before QRY is run.
        If Type = "10B" Then
            Dim clientCode As String = Trim(Glcode)
            Dim cmdSelect10B As New ADODB.Command
            cmdSelect10B.ActiveConnection = con
            cmdSelect10B.CommandText = "select * from ret_dep1 where code = ?  and d_type='10B'"
            ' Math.Max keeps the declared parameter size at least 1, so an empty code still gets a
            ' usable size.
            cmdSelect10B.Parameters.Append(cmdSelect10B.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(clientCode)), clientCode))
            rsEd10B.Open(cmdSelect10B, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsEd10B.RecordCount > 0 Then
                rsEd10B.MoveFirst()
                Do While Not rsEd10B.EOF
                    Dim grpValue As String = Replace(Trim(rsEd10B.Fields("grp").Value & ""), "%", "")
                    Dim oldGrpValue As String = rsEd10B.Fields("grp").Value & ""
                    Dim cmdUpdate10B As New ADODB.Command
                    cmdUpdate10B.ActiveConnection = con
                    ' Matching on the old grp value as well as code and type limits each update to
                    ' rows holding that exact value. For example, a grp of " 25%" is stored as
                    ' "25".
                    cmdUpdate10B.CommandText = "UPDate ret_dep1 set grp=? where code = ? and d_type='10B' and grp = ?"
                    cmdUpdate10B.Parameters.Append(cmdUpdate10B.CreateParameter("grp", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(grpValue)), grpValue))
                    cmdUpdate10B.Parameters.Append(cmdUpdate10B.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(clientCode)), clientCode))
                    cmdUpdate10B.Parameters.Append(cmdUpdate10B.CreateParameter("oldgrp", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(oldGrpValue)), oldGrpValue))
                    cmdUpdate10B.Execute()
                    rsEd10B.MoveNext()
                Loop
            End If
            ' The recordset must be closed before it is reopened on QRY below.
            rsEd10B.Close()
        End If


        ' QRY is run as given and must return a fig_1 column. The first pass totals fig_1 with
        ' Val, which treats an empty or non-numeric value as 0 and reads only the leading number.
        rsEd10B.Open(QRY, con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim sum As Double
        If rsEd10B.RecordCount > 0 Then
            rsEd10B.MoveFirst()
            Do While Not rsEd10B.EOF
                sum = sum + Val(rsEd10B.Fields("fig_1").Value & "")
                rsEd10B.MoveNext()
            Loop

            ' For fig_1 values 1500, empty and 2500, the sum is 4000. Two DedFromUndertaking lines
            ' and a TotalDedUs10Sub of 4000 are written, because zero rows are skipped in the
            ' second pass.
            If Val(sum) <> 0 Then

                swSingleCoOwner.WriteLine("    " & str1)
                swSingleCoOwner.WriteLine("      " & str2)
                swSingleCoOwner.WriteLine("        <DedUs10Detail>")
                rsEd10B.MoveFirst()
                Do While Not rsEd10B.EOF
                    If Val(rsEd10B.Fields("fig_1").Value & "") <> 0 Then

                        strLine = "          <DedFromUndertaking>" & Val(rsEd10B.Fields("fig_1").Value & "") & "</DedFromUndertaking>"
                        swSingleCoOwner.WriteLine(strLine)
                    End If
                    rsEd10B.MoveNext()
                Loop

                strLine = "          <TotalDedUs10Sub>" & Val(sum) & "</TotalDedUs10Sub>"
                swSingleCoOwner.WriteLine(strLine)

                swSingleCoOwner.WriteLine("        </DedUs10Detail>")
                swSingleCoOwner.WriteLine("      " & edStr1)
                swSingleCoOwner.WriteLine("    " & edStr2)
            End If
        End If
        ' The recordset is closed whether or not anything was written; the reader is closed only
        ' to release the source file.
        rsEd10B.Close()

        sr.Close()
        swSingleCoOwner.Close()

    End Sub

    ''' <summary>
    ''' Single-wrapper form of edfunGeneral_10GEN: only str1 opens and edStr1 closes, the Type
    ''' argument is not consulted, and no grp cleanup runs before QRY.
    ''' </summary>
    Private Sub edfunGeneral_10GEN2(ByVal Type As String, ByVal QRY As String, ByVal str1 As String, ByVal edStr1 As String)

        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String = ""

        Dim rsEd10B As New ADODB.Recordset
        rsEd10B.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        rsEd10B.Open(QRY, con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim sum As Double
        If rsEd10B.RecordCount > 0 Then
            rsEd10B.MoveFirst()
            Do While Not rsEd10B.EOF
                sum = sum + Val(rsEd10B.Fields("fig_1").Value & "")
                rsEd10B.MoveNext()
            Loop

            If Val(sum) <> 0 Then

                swSingleCoOwner.WriteLine("    " & str1)
                swSingleCoOwner.WriteLine("        <DedUs10Detail>")
                rsEd10B.MoveFirst()
                Do While Not rsEd10B.EOF
                    If Val(rsEd10B.Fields("fig_1").Value & "") <> 0 Then

                        strLine = "          <DedFromUndertaking>" & Val(rsEd10B.Fields("fig_1").Value & "") & "</DedFromUndertaking>"
                        swSingleCoOwner.WriteLine(strLine)
                    End If
                    rsEd10B.MoveNext()
                Loop

                strLine = "          <TotalDedUs10Sub>" & Val(sum) & "</TotalDedUs10Sub>"
                swSingleCoOwner.WriteLine(strLine)

                swSingleCoOwner.WriteLine("        </DedUs10Detail>")
                swSingleCoOwner.WriteLine("      " & edStr1)
            End If
        End If
        rsEd10B.Close()

        sr.Close()
        swSingleCoOwner.Close()

    End Sub

    ''' <summary>
    ''' Handles the first block that starts with StartStr. The start line and one more line stay in
    ''' place, and the next four lines are held. The rest is copied through the closing
    ''' PlantMachinerySummaryCG tag and then the BuildingSummaryCG tag, and the four held lines are
    ''' written after them.
    ''' </summary>
    Private Sub edfunGeneral_D(ByVal StartStr As String, ByVal EndStr As String)


        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String
        Dim IsText As Integer

        Do While sr.Peek() > -1
            strLine = sr.ReadLine

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine()
                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine()
                Dim strSingleCoOwnerName As String = strLine
                strLine = sr.ReadLine()
                Dim strSingleCoOwnerType As String = strLine
                strLine = sr.ReadLine()
                Dim strSingleCoOwnerPAN As String = strLine
                strLine = sr.ReadLine()
                Dim strSingleCoOwnerValue As String = strLine
                Do While InStr(strLine, "</PlantMachinerySummaryCG>", CompareMethod.Text) = 0
                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                Loop
                ' The PlantMachinerySummaryCG element must close before BuildingSummaryCG, because
                ' this loop searches only the lines after the first closing tag.
                Do While InStr(strLine, "</BuildingSummaryCG>", CompareMethod.Text) = 0
                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                Loop

                swSingleCoOwner.WriteLine(strSingleCoOwnerName)
                swSingleCoOwner.WriteLine(strSingleCoOwnerType)
                swSingleCoOwner.WriteLine(strSingleCoOwnerPAN)
                swSingleCoOwner.WriteLine(strSingleCoOwnerValue)
                strLine = sr.ReadLine()
                swSingleCoOwner.WriteLine(strLine)
                ' A line containing EndStr is written and ends the whole scan, so later matches of
                ' StartStr are not processed. Any other line here is dropped and scanning resumes.
                strLine = sr.ReadLine
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    swSingleCoOwner.WriteLine(strLine)
                    Exit Do
                End If


            End If
        Loop

        sr.Close()
        swSingleCoOwner.Close()


    End Sub

    ''' <summary>
    ''' Rewrites ScheduleIT. The first match of StartStr opens it, and StartStr then becomes the
    ''' TaxPayment tag so each payment is matched in turn. A zero total line is dropped, and for
    ''' years before 2011 the four field lines are moved after NameOfBankAndBranch. The closing line
    ''' is written by this routine rather than copied from the source.
    ''' </summary>
    Private Sub edfunGeneral_IT(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter
        Dim EdIT_isText As Boolean = False

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String

        Do While sr.Peek() > -1
            strLine = sr.ReadLine
            If strLine = "    </ScheduleIT>" Then
                Exit Do
            End If

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                EdIT_isText = True
                ' The opening line is compared with a trailing space, exactly as StartStr is
                ' passed. When it matches, that line is written and the first child line is read.
                If StartStr = "<ScheduleIT >" Then
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                End If
                ' A zero TotalTaxPayments line is skipped here; for 2015 and later, a nonzero
                ' TAXPay_2015 total is written at the end instead.
                If Trim(strLine) = "<TotalTaxPayments>0</TotalTaxPayments>" Then
                    strLine = sr.ReadLine
                End If
                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine
                Dim strSingleCoOwner As String = strLine
                strLine = sr.ReadLine
                Dim strSingleCoOwner1 As String = strLine
                strLine = sr.ReadLine
                Dim strSingleCoOwner2 As String = strLine
                strLine = sr.ReadLine
                Dim strSingleCoOwner3 As String = strLine
                ' For 2011 and later nothing is copied here, so the four held lines are written
                ' back in their original order.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    Do While InStr(strLine, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                        strLine = sr.ReadLine
                        swSingleCoOwner.WriteLine(strLine)
                    Loop
                End If
                swSingleCoOwner.WriteLine(strSingleCoOwner)
                swSingleCoOwner.WriteLine(strSingleCoOwner1)
                swSingleCoOwner.WriteLine(strSingleCoOwner2)
                swSingleCoOwner.WriteLine(strSingleCoOwner3)
                strLine = sr.ReadLine
                ' Changing the local copy of StartStr makes every later TaxPayment line start a
                ' new pass of this block.
                StartStr = "<TaxPayment>"
                ' The line containing EndStr is not written; the closing ScheduleIT line is
                ' produced after the loop.
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    Exit Do
                End If
                swSingleCoOwner.WriteLine(strLine)
            End If
        Loop

        ' The closing line is added only if at least one block matched, so a return without this
        ' schedule gets no extra closing line.
        If EdIT_isText = True Then
            If Val(Mid(GlYear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then
                swSingleCoOwner.WriteLine("<TotalTaxPayments>" & TAXPay_2015 & "</TotalTaxPayments>")
            End If
            swSingleCoOwner.WriteLine("    </ScheduleIT>")
        End If

        sr.Close()
        swSingleCoOwner.Close()
    End Sub

    ''' <summary>
    ''' Same payment handling as edfunGeneral_IT for ScheduleFBT, without the zero-total skip or the
    ''' added total. The four held lines always move after the closing NameOfBankAndBranch tag,
    ''' whatever the year.
    ''' </summary>
    Private Sub edfunGeneral_FBT(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String
        Dim FBT_isText As Boolean = False

        Do While sr.Peek() > -1
            strLine = sr.ReadLine
            If strLine = "    </ScheduleFBT>" Then
                Exit Do
            End If

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                FBT_isText = True
                If StartStr = "<ScheduleFBT >" Then
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                End If
                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine
                Dim strSingleCoOwner As String = strLine
                strLine = sr.ReadLine
                Dim strSingleCoOwner1 As String = strLine
                strLine = sr.ReadLine
                Dim strSingleCoOwner2 As String = strLine
                strLine = sr.ReadLine
                Dim strSingleCoOwner3 As String = strLine
                Do While InStr(strLine, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                Loop
                swSingleCoOwner.WriteLine(strSingleCoOwner)
                swSingleCoOwner.WriteLine(strSingleCoOwner1)
                swSingleCoOwner.WriteLine(strSingleCoOwner2)
                swSingleCoOwner.WriteLine(strSingleCoOwner3)
                strLine = sr.ReadLine
                StartStr = "<TaxPayment>"
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    Exit Do
                End If
                swSingleCoOwner.WriteLine(strLine)

            End If
        Loop

        ' The closing ScheduleFBT line is written only if a block was found, since the source's
        ' own closing line stops the scan and is never copied.
        If FBT_isText = True Then
            swSingleCoOwner.WriteLine("    </ScheduleFBT>")
        End If


        sr.Close()
        swSingleCoOwner.Close()

    End Sub

End Class
