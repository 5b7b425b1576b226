' Rebuilds a return's XML text line by line: routines read ClientPath, append to a companion file
' named ClientPath & "_Dup", and add elements built from efile rows for the current Glcode read
' through Connection2. FilterScheduleSection copies one section bounded by StartStr and EndStr,
' inserting year-dependent elements keyed on the first four characters of Glyear.
' FillScheduleD2020 and GenDed2020 append fragments straight from the database, and edfunGeneral_H
' copies house-property blocks with the address moved forward. Every writer opens _Dup in append
' mode, so output builds up in call order until a FilterScheduleSection call with flg True copies
' _Dup over ClientPath and deletes it.
Imports System.Data.OleDb
Imports ADODB
Imports System.IO
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies from the first line containing StartStr (case-insensitive) through the first later
    ''' line containing EndStr into _Dup; earlier lines are not copied but still pass through the
    ''' CheckFiling checks. Pass flg on the last call of a sequence so the collected _Dup replaces
    ''' ClientPath.
    ''' </summary>
    Private Sub FilterScheduleSection(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim flag As Integer
        ' Set when the section is ScheduleEI; enables the agricultural-land insertion further
        ' down.
        Dim ExVal As Boolean = False
        ' Becomes True once notice and receipt details from the DATE9 row are written; after that,
        ' original ReturnType lines in FilingStatus are dropped.
        Dim checkex As Boolean = False
        Dim rs As Recordset
        rs = New Recordset
        ' FileMode.Open shares ClientPath for reading only, which is why the reader is closed
        ' before the final CopyTo overwrites it.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)

        Dim sr As New StreamReader(_sourceStream)

        Dim CheckWord As String
        Dim flg80HC As Boolean = False
        Dim NONCHUB As Boolean = False
        While sr.Peek() > -1
            CheckWord = sr.ReadLine()
            ' Once flag is 1, every line is processed; before that, only a line containing
            ' StartStr is.
            If flag = 1 Then
            ElseIf InStr(CheckWord, StartStr, CompareMethod.Text) Then
                If StartStr = "<ScheduleEI >" Then
                    ExVal = True
                End If
            Else
                ' Lines before the section skip copying and go straight to the filing-status and
                ' agricultural checks.
                GoTo CheckFiling
            End If

            ' Skips the line entirely, CheckFiling included, because a replacement ReturnType was
            ' already written with the notice details.
            If checkex = True And StartStr = "<FilingStatus>" And InStr(CheckWord, "<ReturnType>", CompareMethod.Text) Then
                Continue While
            End If

            ' Each flag pairs an opening element with the first zero set-off line after it, which
            ' is then blanked so it isn't written. Example: <HP> followed by
            ' <HPlossCurYrSetoff>0</HPlossCurYrSetoff> drops the second line; a nonzero value is
            ' kept. Trim ignores indentation, but the text must match exactly.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(mdMain.Glyear, 1, 4)) >= 2018 And Trim(CheckWord) = "<HP>" Then
                flg80HC = True
            End If
            If StartStr = "<ScheduleCYLA >" And Val(Mid(mdMain.Glyear, 1, 4)) >= 2018 And Trim(CheckWord) = "<HPlossCurYrSetoff>0</HPlossCurYrSetoff>" And flg80HC = True Then
                CheckWord = ""
                flg80HC = False
            End If

            If StartStr = "<ScheduleCYLA >" And Val(Mid(mdMain.Glyear, 1, 4)) >= 2018 And Trim(CheckWord) = "<OthSrcExclRaceHorse>" Then
                NONCHUB = True
            End If
            If StartStr = "<ScheduleCYLA >" And Val(Mid(mdMain.Glyear, 1, 4)) >= 2018 And Trim(CheckWord) = "<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>" And NONCHUB = True Then
                CheckWord = ""
                NONCHUB = False
            End If

            ' The OthersInc block is written before each line containing <Others>, because that
            ' line itself is only written at the common write step below.
            If StartStr = "<ScheduleEI >" And Val(Mid(mdMain.Glyear, 1, 4)) >= 2018 Then
                If GLExOth > 0 Then
                    If InStr(CheckWord, "<Others>", CompareMethod.Text) Then
                        Dim amt As Double = 0
                        sw.WriteLine("<OthersInc>")
                        ' From 2019, an EXEMSPE row tagged 10(10D) is reported as its own detail
                        ' and subtracted from GLExOth, and the remainder goes out as OTH. Example:
                        ' GLExOth 50000 and txt2 20000 give 10(10D) 20000 and OTH 30000; with txt2
                        ' at 50000 or more no OTH detail is written.
                        If Val(Mid(mdMain.Glyear, 1, 4)) >= 2019 Then
                            ' Doubling quotes keeps a quote in Glcode from ending the SQL literal.
                            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EXEMSPE' and txt1='10(10D)'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                            If rs.RecordCount > 0 Then
                                sw.WriteLine("<OthersIncDtls>")
                                sw.WriteLine("<NatureDesc>10(10D)</NatureDesc>")
                                ' "###0" rounds to a whole number without group separators.
                                sw.WriteLine("<OthAmount>" & Format(Val(rs.Fields("txt2").Value & ""), "###0") & "</OthAmount>")
                                sw.WriteLine("</OthersIncDtls>")
                                amt = Val(rs.Fields("txt2").Value & "")
                            End If
                            rs.Close()
                        End If


                        If GLExOth - amt > 0 Then
                            sw.WriteLine("<OthersIncDtls>")
                            If Val(Mid(mdMain.Glyear, 1, 4)) >= 2019 Then sw.WriteLine("<NatureDesc>OTH</NatureDesc>")
                            sw.WriteLine("<OthNatOfInc>Others</OthNatOfInc>")
                            sw.WriteLine("<OthAmount>" & Format(GLExOth - amt, "###0") & "</OthAmount>")
                            sw.WriteLine("</OthersIncDtls>")
                        End If
                        sw.WriteLine("</OthersInc>")
                    End If
                End If
            End If

            ' When the section ends at </OthersGross>, stored SCHPF fragments are written just
            ' before the closing line, ordered by the numeric value of num1.
            If InStr(CheckWord, EndStr, CompareMethod.Text) And Trim(EndStr) = "</OthersGross>" Then
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and type='SCHPF' order by val(num1)", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                    While Not rs.EOF
                        sw.WriteLine(Trim(rs.Fields("txtmem").Value & ""))
                        rs.MoveNext()
                    End While
                End If
                rs.Close()
            End If

            ' From 2020, notice details go in before the </ResidentialStatus> line; return type
            ' "18" also gets receipt number and original filing date. Setting checkex drops the
            ' later ReturnType line.
            If Val(Mid(mdMain.Glyear, 1, 4)) >= 2020 And StartStr = "<FilingStatus>" And InStr(CheckWord, "</ResidentialStatus>", CompareMethod.Text) Then
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    sw.WriteLine("      <NoticeNo>" & rs.Fields("txt2").Value & "" & "</NoticeNo>")
                    sw.WriteLine("      <NoticeDate>" & MdaDate(rs.Fields("date1").Value & "") & "</NoticeDate>")
                    If TempReturnType = "18" Then
                        sw.WriteLine("      <ReceiptNo>" & rs.Fields("txt1").Value & "" & "</ReceiptNo>")
                        sw.WriteLine("      <OrigRetFiledDate>" & MdaDate(rs.Fields("date3").Value & "") & "</OrigRetFiledDate>")
                    End If
                    checkex = True
                End If
                rs.Close()
            End If

            ' Blank lines, including those blanked above, are not copied.
            If CheckWord <> "" Then
                sw.WriteLine(CheckWord)
            End If

            ' The end line is written before this check, so it is included; nothing after it is
            ' read, and CheckFiling does not run for it.
            If InStr(CheckWord, EndStr, CompareMethod.Text) Then
                Exit While
            End If

            ' From 2019, a zero-valued DTAA rate block is inserted right after </STCGAppRate>, and
            ' likewise after </LTCG20Per> below.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(mdMain.Glyear, 1, 4)) >= 2019 And Trim(CheckWord) = "</STCGAppRate>" Then
                sw.WriteLine("<STCGDTAARate>")
                sw.WriteLine("<IncCYLA>")
                sw.WriteLine("<IncOfCurYrUnderThatHead>0</IncOfCurYrUnderThatHead>")
                sw.WriteLine("<HPlossCurYrSetoff>0</HPlossCurYrSetoff>")
                sw.WriteLine("<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>")
                sw.WriteLine("<IncOfCurYrAfterSetOff>0</IncOfCurYrAfterSetOff>")
                sw.WriteLine("</IncCYLA>")
                sw.WriteLine("</STCGDTAARate>")
            End If

            If StartStr = "<ScheduleCYLA >" And Val(Mid(mdMain.Glyear, 1, 4)) >= 2019 And Trim(CheckWord) = "</LTCG20Per>" Then
                sw.WriteLine("<LTCGDTAARate>")
                sw.WriteLine("<IncCYLA>")
                sw.WriteLine("<IncOfCurYrUnderThatHead>0</IncOfCurYrUnderThatHead>")
                sw.WriteLine("<HPlossCurYrSetoff>0</HPlossCurYrSetoff>")
                sw.WriteLine("<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>")
                sw.WriteLine("<IncOfCurYrAfterSetOff>0</IncOfCurYrAfterSetOff>")
                sw.WriteLine("</IncCYLA>")
                sw.WriteLine("</LTCGDTAARate>")
            End If

            ' Set only after the first pass, so the start line itself goes through every check
            ' above.
            flag = 1
' Reached by lines before the section and by copied lines alike; elements added here follow the
' matching line when it was copied.
CheckFiling:
            ' For 2012 and 2013, acknowledgement and notice numbers are added when non-empty, and
            ' the notice date whenever a DATE9 row exists.
            If Val(Mid(mdMain.Glyear, 1, 4)) >= 2012 And Val(Mid(mdMain.Glyear, 1, 4)) < 2014 And StartStr = "<FilingStatus>" And InStr(CheckWord, "</ReturnFileSec>", CompareMethod.Text) Then
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    If (rs.Fields("txt1").Value & "") <> "" Then
                        sw.WriteLine("      <AckNoOriginalReturn>" & rs.Fields("txt1").Value & "" & "</AckNoOriginalReturn>")
                    End If
                    If (rs.Fields("txt2").Value & "") <> "" Then
                        sw.WriteLine("      <NoticeNo>" & rs.Fields("txt2").Value & "" & "</NoticeNo>")
                    End If
                    sw.WriteLine("      <NoticeDate>" & MdaDate(rs.Fields("date1").Value & "") & "</NoticeDate>")
                End If
                rs.Close()
            End If
            ' For 2014 to 2019 with a receipt number in txt1, receipt and notice details follow
            ' </ReturnFileSec>; before 2019, or when the return type isn't "18", NoticeNo and a
            ' ReturnType from GlRetType come first, and checkex then drops the original ReturnType
            ' line. Example: 2016 with txt1 present writes all five elements.
            If Val(Mid(mdMain.Glyear, 1, 4)) >= 2014 And Val(Mid(mdMain.Glyear, 1, 4)) < 2020 And StartStr = "<FilingStatus>" And InStr(CheckWord, "</ReturnFileSec>", CompareMethod.Text) Then
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    If (rs.Fields("txt1").Value & "") <> "" Then
                        If Val(Mid(mdMain.Glyear, 1, 4)) < 2019 Or (TempReturnType <> "18") Then
                            sw.WriteLine("      <NoticeNo>" & rs.Fields("txt2").Value & "" & "</NoticeNo>")
                            sw.WriteLine("      <ReturnType>" & GlRetType & "</ReturnType>")
                        End If
                        sw.WriteLine("      <ReceiptNo>" & rs.Fields("txt1").Value & "" & "</ReceiptNo>")
                        sw.WriteLine("      <OrigRetFiledDate>" & MdaDate(rs.Fields("date3").Value & "") & "</OrigRetFiledDate>")
                        sw.WriteLine("      <NoticeDateUnderSec>" & MdaDate(rs.Fields("date1").Value & "") & "</NoticeDateUnderSec>")
                        checkex = True
                    End If
                End If
                rs.Close()
            End If
            ' Without a receipt number, the notice date follows the ReturnType line instead; this
            ' runs only when checkex did not skip that line.
            If Val(Mid(mdMain.Glyear, 1, 4)) >= 2014 And StartStr = "<FilingStatus>" And InStr(CheckWord, "<ReturnType>", CompareMethod.Text) Then
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    If (rs.Fields("txt1").Value & "") = "" Then
                        sw.WriteLine("      <NoticeDateUnderSec>" & MdaDate(rs.Fields("date1").Value & "") & "</NoticeDateUnderSec>")
                    End If
                End If
                rs.Close()
            End If

            ' For ScheduleEI from 2019, each AGRI_LAND row becomes one ExcNetAgriIncDtls entry
            ' after the <NetAgriIncOrOthrIncRule7> line.
            If ExVal = True And InStr(CheckWord, "<NetAgriIncOrOthrIncRule7>", CompareMethod.Text) Then
                Dim rs3 As Recordset
                rs3 = New Recordset
                rs3.CursorLocation = CursorLocationEnum.adUseClient
                If Val(Mid(mdMain.Glyear, 1, 4)) >= 2019 Then
                    rs3.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'AGRI_LAND'", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rs3.RecordCount > 0 Then
                        rs3.MoveFirst()
                        sw.WriteLine("<ExcNetAgriInc>")
                        While Not rs3.EOF
                            sw.WriteLine("<ExcNetAgriIncDtls>")
                            sw.WriteLine("<NameOfDistrict>" & rs3.Fields("txt1").Value & "" & "</NameOfDistrict>")
                            sw.WriteLine("<PinCode>" & rs3.Fields("txt2").Value & "" & "</PinCode>")
                            sw.WriteLine("<MeasurementOfLand>" & rs3.Fields("txt3").Value & "" & "</MeasurementOfLand>")

                            ' Only the exact text "False" selects H or RF; any other value, empty
                            ' included, gives O or IRG.
                            If ((rs3.Fields("txt4").Value & "") = "False") Then
                                sw.WriteLine("<AgriLandOwnedFlag>H</AgriLandOwnedFlag>")
                            Else
                                sw.WriteLine("<AgriLandOwnedFlag>O</AgriLandOwnedFlag>")
                            End If
                            If ((rs3.Fields("txt5").Value & "") = "False") Then
                                sw.WriteLine("<AgriLandIrrigatedFlag>RF</AgriLandIrrigatedFlag>")
                            Else
                                sw.WriteLine("<AgriLandIrrigatedFlag>IRG</AgriLandIrrigatedFlag>")
                            End If
                            sw.WriteLine("</ExcNetAgriIncDtls>")
                            rs3.MoveNext()
                        End While
                        sw.WriteLine("</ExcNetAgriInc>")
                    End If
                    rs3.Close()
                End If
            End If
        End While

        sr.Close()
        sw.Close()

        ' Without flg, _Dup stays for later calls to append to; with flg, reader and writer are
        ' already closed, so ClientPath can be overwritten and _Dup removed.
        If flg = True Then
            Dim FInfo As System.IO.FileInfo = New IO.FileInfo(ClientPath & "_Dup")

            Dim cMove = FInfo.CopyTo(ClientPath, True)

            FInfo.Delete()

        End If

    End Sub


    ''' <summary>
    ''' Appends each SCH.D fragment for Glcode to _Dup, ordered by the numeric value of txt1;
    ''' nothing is written when there are no rows.
    ''' </summary>
    Private Sub FillScheduleD2020()
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim CheckWord As String = ""
        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim ExpPresent As Boolean = False
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCH.D' order by val(txt1)", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While Not rs.EOF
                sw.WriteLine(rs.Fields("txtmem").Value.ToString())
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Writes one Y/N element: Y when at least one SCHDI row exists for Glcode, otherwise N.
    ''' </summary>
    Private Sub GenDed2020()
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim CheckWord As String = ""
        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim ExpPresent As Boolean = False
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHDI'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            sw.WriteLine("<DepPayInvClmUndDednVIA>Y</DepPayInvClmUndDednVIA>")
        Else
            sw.WriteLine("<DepPayInvClmUndDednVIA>N</DepPayInvClmUndDednVIA>")
        End If
        rs.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Copies each block starting at a line containing StartStr, moving its AddressDetail element
    ''' ahead of the lines before it, and stops at the exact line "    &lt;/ScheduleHP&gt;"; lines
    ''' outside such blocks are not copied. It never replaces ClientPath itself.
    ''' </summary>
    Private Sub edfunGeneral_H(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim sr As New StreamReader(_sourceStream)
        Dim flag As Integer
        Dim CheckWord As String
        Dim CheckLine As Boolean = False
        While sr.Peek() > -1
            CheckWord = sr.ReadLine()
            If CheckWord = "    </ScheduleHP>" Then
                Exit While
            End If
            ' Example: StartStr line, A, B, <AddressDetail>, x, </AddressDetail>, C becomes
            ' StartStr line, <AddressDetail>, x, </AddressDetail>, A, B, C.
            If InStr(CheckWord, StartStr, CompareMethod.Text) Then
                Dim CheckWord1 = ""
                Dim CheckWord2 = ""
                Dim CheckWord3 = ""
                sw.WriteLine(CheckWord)
                CheckWord = sr.ReadLine()
                CheckWord1 = CheckWord
                CheckWord = sr.ReadLine()
                CheckWord2 = CheckWord
                CheckWord = sr.ReadLine()
                CheckLine = False
                ' When the third line isn't the AddressDetail opener it is held back too and
                ' written after the first two.
                If Trim(CheckWord) = "<AddressDetail>" Then
                    CheckLine = True
                Else
                    CheckWord3 = CheckWord
                End If

                ' Expects an </AddressDetail> line ahead; each line up to and including it is read
                ' and written.
                Do While InStr(CheckWord, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(CheckWord) = "<AddressDetail>" And CheckLine = True Then
                        sw.WriteLine(CheckWord)
                    End If
                    CheckWord = sr.ReadLine()
                    sw.WriteLine(CheckWord)
                Loop
                ' Held lines that are blank are dropped.
                If Trim(CheckWord1) <> "" Then
                    sw.WriteLine(CheckWord1)
                End If
                If Trim(CheckWord2) <> "" Then
                    sw.WriteLine(CheckWord2)
                End If
                If Trim(CheckWord3) <> "" Then
                    sw.WriteLine(CheckWord3)
                End If
                ' Starts from the </AddressDetail> line, so copying resumes with the next line and
                ' runs through </Rentdetails>.
                Do While InStr(CheckWord, "</Rentdetails>", CompareMethod.Text) = 0
                    CheckWord = sr.ReadLine()
                    sw.WriteLine(CheckWord)
                Loop
                ' The line after </Rentdetails> is written only if it contains EndStr; otherwise
                ' it is consumed and dropped.
                CheckWord = sr.ReadLine()
                If InStr(CheckWord, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(CheckWord)
                End If
                flag = 1
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

End Class
