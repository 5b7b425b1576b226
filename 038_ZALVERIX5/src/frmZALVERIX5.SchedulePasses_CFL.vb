' Each routine copies one section of the client file at ClientPath into ClientPath & "_Dup",
' editing it on the way. It reads from the start of the file, skips lines until one contains
' StartStr, and copies through the first later line that contains EndStr. Depending on the section
' and the year taken from GlYear, lines are inserted, dropped or reordered. The _Dup file is
' opened for appending, so output from successive calls accumulates in call order. Only a call
' with flg True copies _Dup over ClientPath and deletes it, so that call has to come last. The
' edits draw on efile rows and on class-level values such as Loss1 to Loss4, GLRetType and
' TempRetFileSec, which must be set before the call.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Xml.XPath
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports ADODB
Imports ZALVERIX_5.frmZALVERIX5
Imports ZALVERIX_5.mdMain

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    'added on 09-Mar-2007

    'added on 29-sep-2007
    Private Sub edfunGeneral_2(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        ' i stays 0 until the start line has been handled, so it serves as the found-start flag.
        ' StartStr and EndStr are matched without regard to case, and lines before the start or
        ' after the end are never written.
        Dim i As Integer
        Dim fsDup As FileStream
        Dim line As String
        Dim sw As StreamWriter
        ' PrevLine1 holds a line kept out of its place and written just before the closing
        ' ScheduleBA or ZALVERIXScheduleUD line.
        Dim PrevLine1 As String
        Dim StrLine1 As String
        Dim StrLine2 As String
        Dim StrLine3 As String
        Dim IsKhead As Boolean
        Dim RetFileSec As Boolean

        'Added (4-Feb-2010)
        Dim CapGains As Boolean, OthSrc As Boolean
        ' CapGains, OthSrc and OthSrcExcRaceHorse each stay armed from the tag that sets them
        ' until the next BusLossSetoff line, whose neighbouring lines are then reordered and the
        ' flag cleared.
        Dim OthSrcExcRaceHorse As Boolean

        'added (23-Dec-2010 for Scheduel CFL)
        Dim IsKhead1 As Boolean      'CFL PrevYr to AY
        Dim IsKhead2 As Boolean      'CFL Prev2Yr to AY
        Dim IsKhead3 As Boolean      'CFL Prev3Yr to AY
        Dim IsKhead4 As Boolean      'CFL Prev4Yr to AY
        'End of addition (23-Dec-2010)


        'Add on (28-Sep-2007) 
        IsKhead4 = False
        ' IsKhead1 to IsKhead4 are armed by the ScheduleCFL year tags and each is cleared once its
        ' Loss string has been written.
        IsKhead3 = False
        IsKhead2 = False
        IsKhead1 = False
        'END of ADd()

        Dim rs As New Recordset


        ' fs is the class-level stream, and closing the reader releases it. Append mode keeps
        ' whatever earlier calls wrote to _Dup.
        fs = New FileStream(ClientPath, FileMode.Open)
        fsDup = New FileStream(ClientPath & "_Dup", FileMode.Append)
        sw = New StreamWriter(fsDup)
        Dim dr As New StreamReader(fs)

        PrevLine1 = ""
        CapGains = False
        OthSrc = False
        OthSrcExcRaceHorse = False
        StrLine1 = ""
        StrLine2 = ""
        IsKhead = False

        'changed on (17-May-2017) to apply the code from year 2018 
        If StartStr = "<ScheduleDOA >" And Val(Mid(GlYear, 1, 4)) >= 2018 Then IsKhead = True
        While (dr.Peek > -1)
            line = dr.ReadLine()
            ' Once the start line has been processed, i is 1 and every later line goes through
            ' without the StartStr test.
            If i = 1 Then 'CFL
            Else
                If InStr(line, StartStr, CompareMethod.Text) Then

                Else
                    ' The jump lands just before End While, so the line is discarded and the next
                    ' one is read.
                    GoTo FormSw
                End If
            End If

            If RetFileSec = True And StartStr = "<FilingStatus>" And _
              InStr(line, "<ReturnType>", CompareMethod.Text) Then
                GoTo FormSw
            End If

            ' For 2019 on, a zero-valued IncCYLA block wrapped in a new parent tag is inserted
            ' before each of four row tags, and the original line is still written afterwards. For
            ' example, "<SpeculationIncome>" is preceded by ProfGainUs115B around the block
            ' without BusLossSetoff; the other three tags also get a BusLossSetoff of 0.
            If Val(Mid(GlYear, 1, 4)) >= 2019 And StartStr = "<ScheduleCYLA >" And (Trim(line) = "<SpeculationIncome>" Or Trim(line) = "<LTCG10Per>" Or Trim(line) = "<OthSrcExclRaceHorseLottery>" Or Trim(line) = "<TotalCurYr>") Then
                If Trim(line) = "<SpeculationIncome>" Then : sw.WriteLine("<ProfGainUs115B>") : End If
                If Trim(line) = "<LTCG10Per>" Then : sw.WriteLine("<STCGDTAARate>") : End If
                If Trim(line) = "<OthSrcExclRaceHorseLottery>" Then : sw.WriteLine("<LTCGDTAARate>") : End If
                If Trim(line) = "<TotalCurYr>" Then : sw.WriteLine("<IncOSDTAA>") : End If
                sw.WriteLine("<IncCYLA>")
                sw.WriteLine("<IncOfCurYrUnderThatHead>0</IncOfCurYrUnderThatHead>")
                sw.WriteLine("<HPlossCurYrSetoff>0</HPlossCurYrSetoff>")
                If Trim(line) = "<LTCG10Per>" Or Trim(line) = "<OthSrcExclRaceHorseLottery>" Or Trim(line) = "<TotalCurYr>" Then : sw.WriteLine("<BusLossSetoff>0</BusLossSetoff>") : End If
                sw.WriteLine("<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>")
                sw.WriteLine("<IncOfCurYrAfterSetOff>0</IncOfCurYrAfterSetOff>")
                sw.WriteLine("</IncCYLA>")
                If Trim(line) = "<SpeculationIncome>" Then : sw.WriteLine("</ProfGainUs115B>") : End If
                If Trim(line) = "<LTCG10Per>" Then : sw.WriteLine("</STCGDTAARate>") : End If
                If Trim(line) = "<OthSrcExclRaceHorseLottery>" Then : sw.WriteLine("</LTCGDTAARate>") : End If
                If Trim(line) = "<TotalCurYr>" Then : sw.WriteLine("</IncOSDTAA>") : End If
            End If

            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And _
            (Trim(line) = "<BusProfExclSpecProf>" Or Trim(line) = "<SpeculationIncome>" Or Trim(line) = "<SpecifiedBusIncome>") Then
                CapGains = True
            End If

            ' The zero BusLossSetoff line is dropped, and the third following line is moved ahead
            ' of the two before it: following lines A, B, C come out as C, A, B. line is cleared
            ' so nothing below writes it again. The lines read here are never tested against
            ' EndStr.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And _
            Trim(line) = "<BusLossSetoff>0</BusLossSetoff>" And CapGains = True Then
                line = ""
                CapGains = False
                line = dr.ReadLine()
                StrLine1 = line
                line = dr.ReadLine()
                StrLine2 = line
                line = dr.ReadLine()
                sw.WriteLine(line)
                sw.WriteLine(StrLine1)
                sw.WriteLine(StrLine2)
                StrLine1 = ""
                StrLine2 = ""
                line = ""
            End If
            'Add on (28-sep-2007)
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And (Trim(line) = "<STCG15Per>" Or Trim(line) = "<STCG30Per>" Or Trim(line) = "<STCGAppRate>" Or _
            Trim(line) = "<LTCG10Per>" Or Trim(line) = "<LTCG20Per>" Or Trim(line) = "<ProfitFrmRaceHorse>") Then
                ' This arms OthSrc for the capital-gain and race-horse rows.
                OthSrc = True
            End If

            ' Here the BusLossSetoff line is kept but moved: following lines A, B, C come out as
            ' C, BusLossSetoff, A, B. The block above clears line when it fires, so the two blocks
            ' never act on the same line.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(line, "<BusLossSetoff>", CompareMethod.Text) And OthSrc Then
                StrLine1 = line
                OthSrc = False
                line = dr.ReadLine()
                StrLine2 = line
                line = dr.ReadLine()
                StrLine3 = line
                line = dr.ReadLine()
                sw.WriteLine(line)
                sw.WriteLine(StrLine1)
                sw.WriteLine(StrLine2)
                sw.WriteLine(StrLine3)
                StrLine1 = ""
                StrLine2 = ""
                StrLine3 = ""
                line = ""
            End If

            'Add on (10-feb-2010)
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And _
            (Trim(line) = "<OthSrcExclRaceHorseLottery>") Then
                ' This arms the reorder below only for the OthSrcExclRaceHorseLottery row.
                OthSrcExcRaceHorse = True
            End If


            ' As above, except that the line right after BusLossSetoff is read and thrown away:
            ' following lines A, B, C come out as C, BusLossSetoff, B.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(line, "<BusLossSetoff>", CompareMethod.Text) _
            And OthSrcExcRaceHorse Then
                StrLine1 = line
                OthSrcExcRaceHorse = False
                line = dr.ReadLine()
                line = dr.ReadLine()
                StrLine2 = line
                line = dr.ReadLine()
                sw.WriteLine(line)
                sw.WriteLine(StrLine1)
                sw.WriteLine(StrLine2)
                StrLine1 = ""
                StrLine2 = ""
                StrLine3 = ""
                line = ""
            End If
            'End of Add on (10-feb-2010)


            If (Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2014) And (StartStr = "<ReturnFileSec>") And _
            InStr(line, "</ReturnFileSec>", CompareMethod.Text) Then
                ' For 2012 and 2013, data is inserted before the closing ReturnFileSec line, which
                ' is written further down. It comes from the efile row of type DATE9 for Glcode,
                ' with quotes doubled for the SQL literal. Appending "" turns a null field into an
                ' empty string, so an empty txt1 or txt2 suppresses its tag, while NoticeDate is
                ' written whenever a row exists.
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    If (rs.Fields("txt1").Value & "") <> "" Then
                        sw.WriteLine("      <AckNoOriginalReturn>" & rs.Fields("txt1").Value & "</AckNoOriginalReturn>")
                    End If

                    If (rs.Fields("txt2").Value & "") <> "" Then
                        sw.WriteLine("      <NoticeNo>" & rs.Fields("txt2").Value & "</NoticeNo>")
                    End If
                    sw.WriteLine("      <NoticeDate>" & MdaDate(rs.Fields("date1").Value & "") & "</NoticeDate>")
                End If
                rs.Close()
            End If
            If (TempRetFileSec = "14" And Val(Mid(GlYear, 1, 4)) = 2020 And (StartStr = "<ReturnFileSec>") And InStr(line, "</ReturnFileSec>", CompareMethod.Text)) _
                Then
                ' This applies only to 2020 with TempRetFileSec "14": the same lookup, but only
                ' NoticeNo and NoticeDate are inserted.
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then

                    If (rs.Fields("txt2").Value & "") <> "" Then
                        sw.WriteLine("      <NoticeNo>" & rs.Fields("txt2").Value & "</NoticeNo>")
                    End If

                    sw.WriteLine("      <NoticeDate>" & MdaDate(rs.Fields("date1").Value & "") & "</NoticeDate>")
                End If
                rs.Close()

            End If
            If (Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2019) And (StartStr = "<ReturnType>") And _
            InStr(line, "</ReturnType>", CompareMethod.Text) Then
                ' For 2014 to 2018, the closing ReturnType line is replaced by a ReturnType built
                ' from GLRetType. If txt1 is filled, receipt, original filing date and notice date
                ' follow it; otherwise only the notice date does. With no DATE9 row, the original
                ' line passes through unchanged.
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    If (rs.Fields("txt1").Value & "") <> "" Then
                        sw.WriteLine("      <ReturnType>" & GLRetType & "</ReturnType>") 'Add Return Type (05-June-2014)
                        sw.WriteLine("      <ReceiptNo>" & rs.Fields("txt1").Value & "</ReceiptNo>")
                        sw.WriteLine("      <OrigRetFiledDate>" & MdaDate(rs.Fields("date3").Value & "") & "</OrigRetFiledDate>")
                        sw.WriteLine("      <NoticeDateUnderSec>" & MdaDate(rs.Fields("date1").Value & "") & "</NoticeDateUnderSec>")
                        ' Clearing line stops the original closing ReturnType from being written
                        ' as well.
                        line = ""
                    Else
                        sw.WriteLine("      <ReturnType>" & GLRetType & "</ReturnType>") 'Add Return Type (05-June-2014)
                        sw.WriteLine("      <NoticeDateUnderSec>" & MdaDate(rs.Fields("date1").Value & "") & "</NoticeDateUnderSec>")
                        line = ""
                    End If
                End If
                rs.Close()
            End If
            ' For 2018 on in ScheduleCFL, the year-block tags arm the flags, and the next line
            ' containing LossFrmSpecifiedBusCF> gets one Loss string inserted before it.
            If Val(Mid(GlYear, 1, 4)) >= 2018 And StartStr = "<ScheduleCFL >" Then
                Dim strLine As String
                strLine = Trim(line)
                If strLine = "<LossCFFromPrev4thYearFromAY>" Then : IsKhead4 = True
                ElseIf strLine = "<LossCFFromPrev3rdYearFromAY>" Then : IsKhead3 = True
                ElseIf strLine = "<LossCFFromPrev2ndYearFromAY>" Then : IsKhead2 = True
                ElseIf strLine = "<LossCFFromPrevYrToAY>" Then : IsKhead1 = True
                End If

                If InStr(line, "LossFrmSpecifiedBusCF>", CompareMethod.Text) Then
                    ' Only the first armed flag whose Loss string is non-empty is used and
                    ' cleared. For example, with IsKhead1 and IsKhead2 set and Loss1 empty, Loss2
                    ' is written, IsKhead2 clears, and IsKhead1 stays armed for the next match.
                    If IsKhead1 And Not Loss1 = "" Then : sw.WriteLine(Loss1) : IsKhead1 = False
                    ElseIf IsKhead2 And Not Loss2 = "" Then : sw.WriteLine(Loss2) : IsKhead2 = False
                    ElseIf IsKhead3 And Not Loss3 = "" Then : sw.WriteLine(Loss3) : IsKhead3 = False
                    ElseIf IsKhead4 And Not Loss4 = "" Then : sw.WriteLine(Loss4) : IsKhead4 = False
                    End If
                End If
            End If
            'added on 20 April for malaria seciton 35ABC 
            If IsKhead = True And (InStr(line, "WDVFirstDayOfPrevYr>", CompareMethod.Text) _
            Or InStr(line, "AddlnDeprOnGT180DayAdditions>", CompareMethod.Text) _
            Or InStr(line, "AddlnDeprOnLessThan180DayAdditions>", CompareMethod.Text) _
            Or InStr(line, "AddlnDeprOnAssetLessThan180Days>", CompareMethod.Text) _
            Or InStr(line, "<AddlnDeprDuringYearAdditions>", CompareMethod.Text)) Then
                ' Blanking the line makes the write step skip it, so these depreciation lines
                ' vanish from ScheduleDOA output.
                line = ""
            End If


            '---------Address Problem  added on 5th May 2007---------------------
            'added on 3rd july 2007 for handling AssetOutsideIndiaFlg
            If (Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<ScheduleBA >") And _
            InStr(line, "</AssetOutsideIndiaFlg>", CompareMethod.Text) Then
                ' The closing AssetOutsideIndiaFlg line is held back rather than written, which
                ' moves it to just before the closing ScheduleBA line.
                PrevLine1 = line
                'added on 22nd Dec 2008
            ElseIf (Val(Mid(GlYear, 1, 4)) >= 2012 And ((StartStr = "<ScheduleBA >" And _
               InStr(line, "</ScheduleBA>", CompareMethod.Text)) Or (StartStr = "<ZALVERIXScheduleUD >" And _
               InStr(line, "</ZALVERIXScheduleUD>", CompareMethod.Text)))) Then
                ' PrevLine1 is written even if nothing was held, so a section without a held line
                ' gains an empty line here.
                sw.WriteLine(PrevLine1)
                If Not line = "" Then
                    sw.WriteLine(line)
                End If
            ElseIf Not line = "" Then
                ' Blanked lines are how the blocks above drop or consume a line; every non-empty
                ' line reaches the output here.
                sw.WriteLine(line)
            End If

            ' Trim keeps the inner space, so the line must read exactly "<ZALVERIXScheduleUD >". The
            ' line read here is not checked against EndStr.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = Trim(line) And Trim(line) = "<ZALVERIXScheduleUD >" _
            And Val(Mid(GlYear, 1, 4)) < 2014 Then
                ' The line after the opening ZALVERIXScheduleUD tag is taken out of sequence here
                ' and written just before that section's closing line.
                PrevLine1 = dr.ReadLine() 'for BLANK  added on 5th May 2007
            End If

            ' For 2012 on in EducationCess, two renamed copies of the closing GrossTaxLiability
            ' line follow it, around a zero CreditUS115JD. For example,
            ' "<GrossTaxLiability>500</GrossTaxLiability>" also yields GrossTaxPayable and
            ' TaxPaidUnderCredit lines holding 500.
            If (Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<EducationCess>") And InStr(line, "</GrossTaxLiability>", CompareMethod.Text) Then
                sw.WriteLine(Replace(line, "GrossTaxLiability", "GrossTaxPayable"))
                sw.WriteLine(" <CreditUS115JD>0</CreditUS115JD>")
                sw.WriteLine(Replace(line, "GrossTaxLiability", "TaxPaidUnderCredit"))
            End If

            ' This is tested after the write, so the closing line is part of the output. If EndStr
            ' never appears, copying runs to the end of the file.
            If InStr(line, EndStr, CompareMethod.Text) Then
                Exit While
            End If
            ' This is reached only after the start line, because skipped lines jump past it.
            i = 1
FormSw:
        End While
        dr.Close()
        sw.Close()

        ' Only with flg True is ClientPath overwritten by everything accumulated in _Dup, after
        ' which _Dup is deleted.
        If flg Then
            Dim FileInfor As FileInfo = New FileInfo(ClientPath & "_Dup")
            Dim FileInf As FileInfo
            FileInf = FileInfor.CopyTo(ClientPath, True)
            'delete the file DupFile
            FileInfor.Delete()

        End If

    End Sub

    ''' <summary>
    ''' Copies a section the same way, but reshapes each CarryFwdLossDetail block according to which
    ''' year tag came before it.
    ''' </summary>
    Private Sub edfunGeneral_CFL(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim i As Integer
        fs = New FileStream(ClientPath, FileMode.Open)
        ' _Dup is appended to, so output of earlier calls is kept, as in edfunGeneral_2.
        Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim line As String
        Dim sw As New StreamWriter(fsDup)
        Dim PrevLine1 As String
        Dim PrevLine2 As String
        Dim StrLine1 As String
        Dim StrLine2 As String
        Dim IsKhead1 As Boolean      'CFL PrevYr to AY
        Dim IsKhead2 As Boolean      'CFL Prev2Yr to AY
        Dim IsKhead3 As Boolean      'CFL Prev3Yr to AY
        Dim IsKhead4 As Boolean      'CFL Prev4Yr to AY
        Dim dr As New StreamReader(fs)
        Dim IsKhead As Boolean
        'End of addition (23-Dec-2010)

        'Add on (28-Sep-2007)
        PrevLine1 = ""
        PrevLine2 = ""
        StrLine1 = ""
        StrLine2 = ""
        IsKhead1 = False
        IsKhead2 = False
        IsKhead3 = False
        IsKhead4 = False
        ' IsKhead marks the current-assessment-year block here. The flag-to-Loss pairing is one
        ' step off from edfunGeneral_2.
        IsKhead = False
        'END of ADd()
        While (dr.Peek > -1)
            line = dr.ReadLine()
            If i = 1 Then

            Else
                If InStr(line, StartStr, CompareMethod.Text) Then

                Else
                    GoTo FormSw
                End If
            End If

            Dim strLine As String
            strLine = Trim(line)
            ' The 8th-year tag arms IsKhead4, which suppresses lines instead of adding a Loss
            ' string.
            If strLine = "<LossCFFromPrev8thYearFromAY>" Then : IsKhead4 = True
            ElseIf strLine = "<LossCFFromPrev3rdYearFromAY>" Then : IsKhead3 = True
            ElseIf strLine = "<LossCFFromPrev2ndYearFromAY>" Then : IsKhead2 = True
            ElseIf strLine = "<LossCFFromPrevYrToAY>" Then : IsKhead1 = True
            ElseIf strLine = "<LossCFCurrentAssmntYear>" Then : IsKhead = True
            End If
            ' This rewrites the seven lines after the tag, A to G: A is written, then B is held. C
            ' and D are written, one Loss string goes in, then B, E and F follow, and G falls
            ' through to the normal write. After an IsKhead4 tag, C to F are dropped, giving tag,
            ' A, B, G unless another flag is still armed.
            If Trim(line) = "<CarryFwdLossDetail>" Then
                sw.WriteLine(line)
                line = dr.ReadLine()
                sw.WriteLine(line)
                line = dr.ReadLine()
                PrevLine1 = line

                line = dr.ReadLine()
                'changed on (17-Apr-2011)
                If IsKhead4 = False Then : sw.WriteLine(line) : End If

                line = dr.ReadLine()
                'changed on (17-Apr-2011)
                If IsKhead4 = False Then : sw.WriteLine(line) : End If

                ' The pairs are IsKhead to Loss1, IsKhead1 to Loss2, IsKhead2 to Loss3 and
                ' IsKhead3 to Loss4. Only the first armed flag with a non-empty string is used and
                ' cleared.
                If IsKhead And Not Loss1 = "" Then : sw.WriteLine(Loss1) : IsKhead = False
                ElseIf IsKhead1 And Not Loss2 = "" Then : sw.WriteLine(Loss2) : IsKhead1 = False
                ElseIf IsKhead2 And Not Loss3 = "" Then : sw.WriteLine(Loss3) : IsKhead2 = False
                ElseIf IsKhead3 And Not Loss4 = "" Then : sw.WriteLine(Loss4) : IsKhead3 = False
                End If

                sw.WriteLine(PrevLine1)

                line = dr.ReadLine()
                'changed on (17-Apr-2011)
                If IsKhead4 = False Then : sw.WriteLine(line) : End If

                line = dr.ReadLine()
                'changed on (17-Apr-2011)
                If IsKhead4 = False Then : sw.WriteLine(line) : End If

                ' G stays in line for the write and EndStr test below; A to F are never tested
                ' against EndStr.
                line = dr.ReadLine()
                ' Clearing IsKhead4 limits its effect to the first block after its tag.
                IsKhead4 = False
            End If

            ' Lines holding only spaces are also skipped here, which edfunGeneral_2 does not do.
            If Not Trim(line) = "" Then sw.WriteLine(line)

            If InStr(line, EndStr, CompareMethod.Text) Then
                Exit While
            End If
            i = 1
FormSw:
        End While
        dr.Close()
        sw.Close()

        ' As in edfunGeneral_2, only flg True replaces ClientPath with the accumulated _Dup and
        ' deletes it.
        If flg Then
            Dim FileInfor As FileInfo = New FileInfo(ClientPath & "_Dup")
            Dim FileInf As FileInfo
            FileInf = FileInfor.CopyTo(ClientPath, True)
            'delete the file DupFile
            FileInfor.Delete()

        End If


    End Sub

End Class
