' Copies one section of the file at ClientPath into ClientPath & "_Dup". The section runs from the
' first line containing StartStr through the first line containing EndStr, and tags are adjusted
' on the way according to the year read from GlYear. Lines before the start are not copied, but
' the FilingStatus and EI checks after the csr label still run on them and may write elements.
' Inserted elements come from efile records for Glcode, read through con, and from form fields
' such as Loss1 to Loss4 and GLExOth. The copy file is opened for append, so successive calls add
' to it until a call with flg True copies it over ClientPath and deletes it.
Imports System.IO

Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Year tests use Val of the first four characters of GlYear, so a value beginning "2019"
    ''' compares as 2019, and one with no leading digits gives 0 and fails every year test.
    ''' </summary>
    Private Sub RewriteScheduleSection(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        ' RI stays 0 until the first line containing StartStr has been processed, then becomes 1.
        ' While it is 0, each line jumps to csr without being written.
        Dim RI As Integer
        Dim inEiSchedule As Boolean = False
        ' The pendingLoss flags record which carried-forward loss headings of ScheduleCFL have
        ' been seen, so the matching Loss field can be emitted at the next LossFrmSpecifiedBusCF
        ' tag.
        Dim pendingLoss4 As Boolean = False
        Dim pendingLoss3 As Boolean = False
        Dim pendingLoss2 As Boolean = False
        Dim pendingLoss1 As Boolean = False
        Dim heldLine1 As String = ""
        Dim heldLine2 As String = ""
        Dim heldLine3 As String = ""
        ' Set only for ScheduleDOA from 2018; it blanks the depreciation lines further down.
        Dim dropDepreciation As Boolean = False

        If StartStr = "<ScheduleDOA >" And Val(Mid(GlYear, 1, 4)) >= 2018 Then
            dropDepreciation = True
        End If
        ' Turns True once filing-status elements have been written from the DATE9 record. After
        ' that, any <ReturnType> line inside the section is dropped.
        Dim flgCrXml As Boolean = False
        Dim RsH As New ADODB.Recordset
        RsH.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' FileMode.Open requires ClientPath to exist. Append creates the copy file if it is
        ' missing, or else writes after its current end.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim writestream1 As New StreamWriter(fs1)
        Dim readstream As New StreamReader(_sourceStream)
        Dim line As String
        Dim afterHpHead As Boolean = False
        Dim afterOthSrcExcl As Boolean = False
        Dim afterIncomeHead As Boolean = False
        Dim skipHeldLine As Boolean = False
        Dim spareFlag As Boolean = False
        ' Peek returns -1 at end of file, so if EndStr never appears the copy runs to the end of
        ' the file.
        Do While readstream.Peek() > -1
            line = readstream.ReadLine
            ' The StartStr line itself falls through to all the rules below and is written like
            ' any later line.
            If RI <> 1 Then
                If InStr(line, StartStr, vbTextCompare) = 0 Then GoTo csr
                If StartStr = "<ScheduleEI >" Then inEiSchedule = True
            End If

            ' Continue Do skips both the write and the csr checks for the dropped line.
            If flgCrXml = True And StartStr = "<FilingStatus>" And InStr(line, "<ReturnType>", vbTextCompare) Then
                Continue Do

            End If
            ' For CYLA from 2018, the <HP> heading arms afterHpHead. The next zero
            ' HPlossCurYrSetoff line is then dropped, and the three lines after it are reordered:
            ' read as A, B, C, they are written as C, A, B. The three read-ahead lines are not
            ' checked against EndStr or any other rule.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(line) = "<HP>" Then
                afterHpHead = True
            End If
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(line) = "<HPlossCurYrSetoff>0</HPlossCurYrSetoff>" And afterHpHead = True Then
                line = ""
                afterHpHead = False
                line = readstream.ReadLine
                heldLine1 = line
                line = readstream.ReadLine
                heldLine2 = line
                line = readstream.ReadLine
                writestream1.WriteLine(line)
                writestream1.WriteLine(heldLine1)
                writestream1.WriteLine(heldLine2)

                heldLine1 = ""
                heldLine2 = ""
                line = ""
            End If
            ' This rule and the next test EndStr rather than StartStr. Each listed income-head
            ' opening arms afterIncomeHead, and OthSrcExclRaceHorse also sets skipHeldLine.
            If EndStr = "</ScheduleCYLA>" And Val(Mid(GlYear, 1, 4)) >= 2018 And (Trim(line) = "<STCG15Per>" Or Trim(line) = "<STCG30Per>" Or Trim(line) = "<STCGAppRate>" Or Trim(line) = "<LTCG10Per>" Or Trim(line) = "<LTCG20Per>" Or Trim(line) = "<OthSrcRaceHorse>" Or Trim(line) = "<OthSrcExclRaceHorse>") Then
                afterIncomeHead = True
                If Trim(line) = "<OthSrcExclRaceHorse>" Then
                    skipHeldLine = True
                End If
            End If

            ' When armed, the HPlossCurYrSetoff line is written at once and the next three lines
            ' A, B, C are written as C, A, B, or as C, B when skipHeldLine is set. Blanking line
            ' afterwards keeps the common write below from writing C again.
            If EndStr = "</ScheduleCYLA>" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(line, "<HPlossCurYrSetoff>", vbTextCompare) And afterIncomeHead = True Then
                writestream1.WriteLine(line)
                afterIncomeHead = False
                line = readstream.ReadLine
                heldLine1 = line
                line = readstream.ReadLine
                heldLine2 = line
                line = readstream.ReadLine
                writestream1.WriteLine(line)
                If skipHeldLine = False Then
                    writestream1.WriteLine(heldLine1)
                End If
                writestream1.WriteLine(heldLine2)

                heldLine1 = ""
                heldLine2 = ""
                line = ""
                skipHeldLine = False
            End If

            ' After <OthSrcExclRaceHorse>, only the first zero OthSrcLossNoRaceHorseSetoff line is
            ' dropped. The flag then resets, so later ones are kept.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(line) = "<OthSrcExclRaceHorse>" Then
                afterOthSrcExcl = True
            End If
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(line) = "<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>" And afterOthSrcExcl = True Then
                line = ""
                afterOthSrcExcl = False
            End If

            ' Each heading arms one slot, and the mapping depends on the year. In 2018,
            ' <LossCFFromPrev4thYearFromAY> arms slot 4 and <LossCFFromPrevYrToAY> arms slot 1.
            ' From 2019, each slot is armed by the next more recent heading: slot 4 by the
            ' 3rd-year heading and slot 1 by <LossCFCurrentAssmntYear>.
            If Val(Mid(GlYear, 1, 4)) >= 2018 And StartStr = "<ScheduleCFL >" Then

                If Val(Mid(GlYear, 1, 4)) = 2018 Then

                    Select Case Trim(line)
                        Case "<LossCFFromPrev4thYearFromAY>"
                            pendingLoss4 = True
                        Case "<LossCFFromPrev3rdYearFromAY>"
                            pendingLoss3 = True
                        Case "<LossCFFromPrev2ndYearFromAY>"
                            pendingLoss2 = True
                        Case "<LossCFFromPrevYrToAY>"
                            pendingLoss1 = True
                    End Select

                Else
                    Select Case Trim(line)
                        Case "<LossCFFromPrev3rdYearFromAY>"
                            pendingLoss4 = True
                        Case "<LossCFFromPrev2ndYearFromAY>"
                            pendingLoss3 = True
                        Case "<LossCFFromPrevYrToAY>"
                            pendingLoss2 = True
                        Case "<LossCFCurrentAssmntYear>"
                            pendingLoss1 = True
                    End Select

                End If

                ' Any line containing the fragment matches, whether opening or closing tag. Each
                ' matching line emits at most one Loss value, with slot 1 tried first. An armed
                ' slot whose Loss field is empty stays armed and the next slot is tried. The value
                ' lands ahead of the matched line because the common write comes later.
                If InStr(line, "LossFrmSpecifiedBusCF>", vbTextCompare) Then
                    If pendingLoss1 = True And Loss1 <> "" Then
                        writestream1.WriteLine(Loss1)
                        pendingLoss1 = False
                    ElseIf pendingLoss2 = True And Loss2 <> "" Then
                        writestream1.WriteLine(Loss2)
                        pendingLoss2 = False
                    ElseIf pendingLoss3 = True And Loss3 <> "" Then
                        writestream1.WriteLine(Loss3)
                        pendingLoss3 = False
                    ElseIf pendingLoss4 = True And Loss4 <> "" Then
                        writestream1.WriteLine(Loss4)
                        pendingLoss4 = False
                    End If
                End If

            End If

            ' The OthersInc block is written ahead of the <Others> line. For example, GLExOth
            ' 50000 with a 10(10D) record of 20000 gives a 10(10D) entry of 20000 and an OTH entry
            ' of 30000.
            If StartStr = "<ScheduleEI >" And Val(Mid(GlYear, 1, 4)) >= 2018 And GLExOth > 0 Then


                If InStr(line, "<Others>", vbTextCompare) Then
                    Dim exemptAmount As Double = 0
                    writestream1.WriteLine("<OthersInc>")
                    If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                        ' Replace doubles any single quote in Glcode so the code stays within the
                        ' quoted SQL literal. Only the first matching record's txt2 is used.
                        RsH.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EXEMSPE' and txt1='10(10D)'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If RsH.RecordCount > 0 Then
                            writestream1.WriteLine("<OthersIncDtls>")
                            writestream1.WriteLine("<NatureDesc>10(10D)</NatureDesc>")
                            writestream1.WriteLine("<OthAmount>" & (Format(Val(RsH.Fields("txt2").Value & ""), "###0")) & "</OthAmount>")
                            writestream1.WriteLine("</OthersIncDtls>")
                            exemptAmount = Val(RsH.Fields("txt2").Value & "")
                        End If
                        RsH.Close()
                    End If
                    ' If the 10(10D) amount is at least GLExOth, no Others entry is written.
                    ' Before 2019, exemptAmount stays 0 and the whole GLExOth is written without a
                    ' NatureDesc.
                    If GLExOth - exemptAmount > 0 Then
                        writestream1.WriteLine("<OthersIncDtls>")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            writestream1.WriteLine("<NatureDesc>OTH</NatureDesc>")
                        End If
                        writestream1.WriteLine("<OthNatOfInc>Others</OthNatOfInc>")
                        writestream1.WriteLine("<OthAmount>" & (Format(GLExOth - exemptAmount, "###0")) & "</OthAmount>")
                        writestream1.WriteLine("</OthersIncDtls>")
                    End If
                    writestream1.WriteLine("</OthersInc>")
                End If
            End If

            ' A line containing any of these fragments, opening or closing tag, is blanked and
            ' therefore not written.
            If dropDepreciation = True And (InStr(line, "WDVFirstDayOfPrevYr>", vbTextCompare) Or InStr(line, "AddlnDeprOnGT180DayAdditions>", vbTextCompare) Or InStr(line, "AddlnDeprOnLessThan180DayAdditions>", vbTextCompare) Or InStr(line, "AddlnDeprOnAssetLessThan180Days>", vbTextCompare)) <> 0 Then
                line = ""
            End If

            ' Before the closing </OthersGross> line is written, each SCHPF record's txtmem is
            ' written trimmed, in order of the numeric value of num1.
            If InStr(line, EndStr, vbTextCompare) And Trim(EndStr) = "</OthersGross>" Then
                RsH.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and type='SCHPF' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsH.RecordCount > 0 Then
                    RsH.MoveFirst()
                    Do While RsH.EOF = False
                        writestream1.WriteLine(Trim(RsH.Fields("txtmem").Value & ""))
                        RsH.MoveNext()
                    Loop
                End If
                RsH.Close()
            End If

            ' From 2020, NoticeNo and NoticeDate from the DATE9 record go ahead of the
            ' </ResidentialStatus> line. ReceiptNo and OrigRetFiledDate are added only when
            ' TempReturnType is "18", and flgCrXml is set only if a record exists.
            If Val(Mid(GlYear, 1, 4)) >= 2020 And StartStr = "<FilingStatus>" And InStr(line, "</ResidentialStatus>", vbTextCompare) Then
                RsH.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsH.RecordCount > 0 Then

                    writestream1.WriteLine("      <NoticeNo>" & RsH.Fields("txt2").Value & "" & "</NoticeNo>")
                    writestream1.WriteLine("      <NoticeDate>" & MdaDate((RsH.Fields("date1").Value & "")) & "</NoticeDate>")
                    If TempReturnType = "18" Then
                        writestream1.WriteLine("      <ReceiptNo>" & RsH.Fields("txt1").Value & "" & "</ReceiptNo>")
                        writestream1.WriteLine("      <OrigRetFiledDate>" & MdaDate((RsH.Fields("date3").Value & "")) & "</OrigRetFiledDate>")
                    End If
                    flgCrXml = True
                End If
                RsH.Close()
            End If
            ' Lines blanked by the rules above are skipped here, including those the reorder rules
            ' already wrote. Empty source lines are dropped too, but whitespace-only lines are
            ' kept.
            If line <> "" Then
                writestream1.WriteLine(line)
            End If
            ' The EndStr line is written before the exit, so it closes the copied section, and the
            ' insertions and csr checks below do not run for it.
            If InStr(line, EndStr, vbTextCompare) Then
                Exit Do
            End If
            ' With StartStr "</SpecifiedInc>", copying begins at that closing tag. From 2019, a
            ' zero-valued DTAA block is appended right after each of </STCGAppRate>, </LTCG20Per>
            ' and </OthSrcRaceHorse>.
            If StartStr = "</SpecifiedInc>" And Val(Mid(GlYear, 1, 4)) >= 2019 And Trim(line) = "</STCGAppRate>" Then
                writestream1.WriteLine("<STCGDTAARate>")
                writestream1.WriteLine("<IncCYLA>")
                writestream1.WriteLine("<IncOfCurYrUnderThatHead>0</IncOfCurYrUnderThatHead>")
                writestream1.WriteLine("<HPlossCurYrSetoff>0</HPlossCurYrSetoff>")
                writestream1.WriteLine("<BusLossSetoff>0</BusLossSetoff>")
                writestream1.WriteLine("<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>")
                writestream1.WriteLine("<IncOfCurYrAfterSetOff>0</IncOfCurYrAfterSetOff>")
                writestream1.WriteLine("</IncCYLA>")
                writestream1.WriteLine("</STCGDTAARate>")
            End If
            If StartStr = "</SpecifiedInc>" And Val(Mid(GlYear, 1, 4)) >= 2019 And Trim(line) = "</LTCG20Per>" Then
                writestream1.WriteLine("<LTCGDTAARate>")
                writestream1.WriteLine("<IncCYLA>")
                writestream1.WriteLine("<IncOfCurYrUnderThatHead>0</IncOfCurYrUnderThatHead>")
                writestream1.WriteLine("<HPlossCurYrSetoff>0</HPlossCurYrSetoff>")
                writestream1.WriteLine("<BusLossSetoff>0</BusLossSetoff>")
                writestream1.WriteLine("<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>")
                writestream1.WriteLine("<IncOfCurYrAfterSetOff>0</IncOfCurYrAfterSetOff>")
                writestream1.WriteLine("</IncCYLA>")
                writestream1.WriteLine("</LTCGDTAARate>")
            End If
            If StartStr = "</SpecifiedInc>" And Val(Mid(GlYear, 1, 4)) >= 2019 And Trim(line) = "</OthSrcRaceHorse>" Then
                writestream1.WriteLine("<IncOSDTAA>")
                writestream1.WriteLine("<IncCYLA>")
                writestream1.WriteLine("<IncOfCurYrUnderThatHead>0</IncOfCurYrUnderThatHead>")
                writestream1.WriteLine("<HPlossCurYrSetoff>0</HPlossCurYrSetoff>")
                writestream1.WriteLine("<BusLossSetoff>0</BusLossSetoff>")
                writestream1.WriteLine("<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>")
                writestream1.WriteLine("<IncOfCurYrAfterSetOff>0</IncOfCurYrAfterSetOff>")
                writestream1.WriteLine("</IncCYLA>")
                writestream1.WriteLine("</IncOSDTAA>")
            End If
            ' Setting RI only after the first processed line makes every later line bypass the
            ' StartStr search.
            RI = 1
csr:
            ' The csr checks run for every line, whether copied or not, so the elements below may
            ' be written even before the section starts. For 2012 to 2013, when the DATE9 record
            ' has a txt1, the original-return elements follow the </ReturnFileSec> line.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2014 And StartStr = "<FilingStatus>" And InStr(line, "</ReturnFileSec>", vbTextCompare) Then
                RsH.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsH.RecordCount > 0 Then
                    If ("" & RsH.Fields("txt1").Value & "") <> "" Then
                        If ("" & RsH.Fields("txt1").Value & "") <> "" Then
                            writestream1.WriteLine("      <AckNoOriginalReturn>" & RsH.Fields("txt1").Value & "" & "</AckNoOriginalReturn>")
                        End If
                        If ("" & RsH.Fields("txt2").Value & "") <> "" Then
                            writestream1.WriteLine("      <NoticeNo>" & RsH.Fields("txt2").Value & "" & "</NoticeNo>")
                        End If
                        writestream1.WriteLine("      <NoticeDate>" & MdaDate((RsH.Fields("date1").Value & "")) & "</NoticeDate>")
                    End If
                End If
                RsH.Close()
            End If
            ' For 2014 to 2019, a non-empty DATE9 txt1 adds elements after </ReturnFileSec>. A
            ' year of 2019 with TempReturnType "18" omits NoticeNo and ReturnType. Setting
            ' flgCrXml then drops any later <ReturnType> line in the section.
            If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2020 And StartStr = "<FilingStatus>" And InStr(line, "</ReturnFileSec>", vbTextCompare) Then
                RsH.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsH.RecordCount > 0 Then
                    If ("" & RsH.Fields("txt1").Value & "") <> "" Then
                        If (Val(Mid(GlYear, 1, 4)) < 2019) Or (TempReturnType <> "18") Then
                            writestream1.WriteLine("      <NoticeNo>" & RsH.Fields("txt2").Value & "" & "</NoticeNo>")
                            writestream1.WriteLine("      <ReturnType>" & GlRetType & "</ReturnType>")
                        End If
                        writestream1.WriteLine("      <ReceiptNo>" & RsH.Fields("txt1").Value & "" & "</ReceiptNo>")
                        writestream1.WriteLine("      <OrigRetFiledDate>" & MdaDate((RsH.Fields("date3").Value & "")) & "</OrigRetFiledDate>")
                        writestream1.WriteLine("      <NoticeDateUnderSec>" & MdaDate((RsH.Fields("date1").Value & "")) & "</NoticeDateUnderSec>")
                        flgCrXml = True
                    End If
                End If
                RsH.Close()
            End If
            ' From 2014, a <ReturnType> line is followed by NoticeDateUnderSec when the DATE9 txt1
            ' is empty. Lines already dropped through flgCrXml never reach this check.
            If Val(Mid(GlYear, 1, 4)) >= 2014 And StartStr = "<FilingStatus>" And InStr(line, "<ReturnType>", vbTextCompare) Then
                RsH.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsH.RecordCount > 0 Then
                    If ("" & RsH.Fields("txt1").Value & "") = "" Then
                        writestream1.WriteLine("      <NoticeDateUnderSec>" & MdaDate((RsH.Fields("date1").Value & "")) & "</NoticeDateUnderSec>")
                    End If
                End If
                RsH.Close()
            End If

            ' inEiSchedule is set only once the ScheduleEI start line is found. From 2019, each
            ' AGRI_LAND record becomes one ExcNetAgriIncDtls entry, written after the
            ' NetAgriIncOrOthrIncRule7 line, and a new RsE is opened for each match.
            If inEiSchedule = True And InStr(line, "<NetAgriIncOrOthrIncRule7>", vbTextCompare) <> 0 Then
                Dim RsE As New ADODB.Recordset
                RsE.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    RsE.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'AGRI_LAND'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If RsE.RecordCount > 0 Then
                        RsE.MoveFirst()
                        writestream1.WriteLine("<ExcNetAgriInc>")
                        Do While RsE.EOF = False
                            writestream1.WriteLine("<ExcNetAgriIncDtls>")
                            writestream1.WriteLine("<NameOfDistrict>" & RsE.Fields("txt1").Value & "" & "</NameOfDistrict>")
                            writestream1.WriteLine("<PinCode>" & RsE.Fields("txt2").Value & "" & "</PinCode>")
                            writestream1.WriteLine("<MeasurementOfLand>" & RsE.Fields("txt3").Value & "" & "</MeasurementOfLand>")
                            ' The text "False" in txt4 or txt5 gives H or RF; any other value,
                            ' including empty, gives O or IRG.
                            If (RsE.Fields("txt4").Value & "") = "False" Then
                                writestream1.WriteLine("<AgriLandOwnedFlag>H</AgriLandOwnedFlag>")
                            Else
                                writestream1.WriteLine("<AgriLandOwnedFlag>O</AgriLandOwnedFlag>")
                            End If
                            If (RsE.Fields("txt5").Value & "") = "False" Then
                                writestream1.WriteLine("<AgriLandIrrigatedFlag>RF</AgriLandIrrigatedFlag>")
                            Else
                                writestream1.WriteLine("<AgriLandIrrigatedFlag>IRG</AgriLandIrrigatedFlag>")
                            End If
                            writestream1.WriteLine("</ExcNetAgriIncDtls>")

                            RsE.MoveNext()
                        Loop
                        writestream1.WriteLine("</ExcNetAgriInc>")
                    End If
                    RsE.Close()
                End If
            End If

        Loop
        ' Closing the writer flushes its buffered output into the copy file before the copy below
        ' can happen.
        readstream.Close()
        writestream1.Close()
        ' With flg True, the accumulated copy overwrites ClientPath and is deleted, so the next
        ' call starts a new copy file. Without flg, the copy file stays and the next call appends
        ' to it.
        If flg = True Then
            Dim pathDel As New IO.FileInfo(ClientPath & "_Dup")
            Dim pathDeleted As IO.FileInfo = pathDel.CopyTo(ClientPath, True)
            pathDel.Delete()

        End If
    End Sub

End Class
