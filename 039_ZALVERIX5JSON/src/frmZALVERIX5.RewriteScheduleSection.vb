' Rewrites sections of the XML return file at ClientPath by reading it line by line and appending
' a possibly altered copy to a sibling "_Dup" file. Each routine skips lines until one contains
' StartStr, then handles lines until one contains EndStr. Because the duplicate is opened in
' append mode, successive calls build it up section by section in call order. The year in the
' first four characters of GlYear and the section tag decide which tags are inserted, moved or
' dropped, and some steps add values read from the efile table through con. A call with flg set
' copies the duplicate over ClientPath and deletes it.
Imports System.IO
Imports ADODB
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies one section into the duplicate and applies year-specific edits on the way; the
    ''' Boolean flags carry state from one line to a later line, since each edit is only recognised
    ''' several lines after the tag that arms it.
    ''' </summary>
    Private Sub RewriteScheduleSection(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim i As Integer
        Dim CGlFlg1 = False
        Dim CGlFlg2 = False
        Dim CGlFlg3 = False
        Dim CGlFlg4 = False
        Dim CGlFlg5 = False
        Dim Rs As ADODB.Recordset = New ADODB.Recordset
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fwrite As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fwrite)
        Dim sr As New StreamReader(_sourceStream)
        Dim innerText As String
        Dim temp As String = ""
        Dim IStockField = False
        Dim IFlgSpeculation = False
        Dim ILtcgFlg = False
        Dim IBuslossText As String = ""
        Dim ISplText As String = ""
        Dim IBusLoss As String = ""
        Dim SplTaxFlg As Boolean = False
        ' Val of the first four characters gives the year, so "2019-20" yields 2019; the
        ' depreciation lines are dropped only in ScheduleDOA from 2018 on.
        If StartStr = "<ScheduleDOA >" And Val(Mid(GlYear, 1, 4)) >= 2018 Then SplTaxFlg = True
        ' Peek returns -1 at end of file, so a file without StartStr produces no output for this
        ' section.
        While (sr.Peek() > -1)
            innerText = sr.ReadLine()
            ' i stays 0 until the first processed line, and the empty branch then lets every later
            ' line through, so only the start of the section is tested against StartStr; InStr
            ' with CompareMethod.Text matches regardless of case.
            If i = 1 Then
            ElseIf InStr(innerText, StartStr, CompareMethod.Text) = 0 Then
                Continue While    'General Change for reading every Tag 
            End If
            If CGlFlg1 And StartStr = "<FilingStatus>" And InStr(innerText, "<ReturnType>", CompareMethod.Text) Then Continue While

            If Val(Mid(GlYear, 1, 4)) >= 2019 And StartStr = "<ScheduleCYLA >" Then
                ' From 2019, ScheduleCYLA gets a new zero-filled IncCYLA block placed before each
                ' of these four tags, so for "<LTCG10Per>" an STCGDTAARate block with a
                ' BusLossSetoff line is written first and the "<LTCG10Per>" line follows later;
                ' the block written for SpeculationIncome has no BusLossSetoff line.
                If Trim(innerText) = "<SpeculationIncome>" Or Trim(innerText) = "<LTCG10Per>" Or Trim(innerText) = "<OthSrcExclRaceHorseLottery>" Or Trim(innerText) = "<TotalCurYr>" Then
                    If Trim(innerText) = "<SpeculationIncome>" Then sw.WriteLine("<ProfGainUs115B>") 'change for 1 change in general change
                    If Trim(innerText) = "<LTCG10Per>" Then sw.WriteLine("<STCGDTAARate>") 'change for 1 change in general change
                    If Trim(innerText) = "<OthSrcExclRaceHorseLottery>" Then sw.WriteLine("<LTCGDTAARate>") 'change for 1 change in general change
                    If Trim(innerText) = "<TotalCurYr>" Then sw.WriteLine("<IncOSDTAA>") 'change for 1 change in general change
                    sw.WriteLine("<IncCYLA>")
                    sw.WriteLine("<IncOfCurYrUnderThatHead>0</IncOfCurYrUnderThatHead>")
                    sw.WriteLine("<HPlossCurYrSetoff>0</HPlossCurYrSetoff>")
                    If Trim(innerText) = "<LTCG10Per>" Or Trim(innerText) = "<OthSrcExclRaceHorseLottery>" Or Trim(innerText) = "<TotalCurYr>" Then sw.WriteLine("<BusLossSetoff>0</BusLossSetoff>") 'Enter Tag And value
                    sw.WriteLine("<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>")
                    sw.WriteLine("<IncOfCurYrAfterSetOff>0</IncOfCurYrAfterSetOff>")
                    sw.WriteLine("</IncCYLA>")
                    If Trim(innerText) = "<SpeculationIncome>" Then sw.WriteLine("</ProfGainUs115B>") 'change for 1 change in general change
                    If Trim(innerText) = "<LTCG10Per>" Then sw.WriteLine("</STCGDTAARate>") 'change for 1 change in general change
                    If Trim(innerText) = "<OthSrcExclRaceHorseLottery>" Then sw.WriteLine("</LTCGDTAARate>") 'change for 1 change in general change
                    If Trim(innerText) = "<TotalCurYr>" Then sw.WriteLine("</IncOSDTAA>") 'change for 1 change in general change
                End If
            End If
            ' Arms the reordering below; the flag stays set across lines until the next exact
            ' "<BusLossSetoff>0</BusLossSetoff>" line.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And (Trim(innerText) = "<BusProfExclSpecProf>" Or Trim(innerText) = "<SpeculationIncome>" Or Trim(innerText) = "<SpecifiedBusIncome>") Then
                IStockField = True
            End If
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' The matched BusLossSetoff line itself is not written; of the next three lines A,
                ' B, C, the output is C, A, B, and clearing innerText keeps the later steps from
                ' writing anything more for this pass.
                If Trim(innerText) = "<BusLossSetoff>0</BusLossSetoff>" And IStockField Then
                    innerText = ""
                    IStockField = False
                    innerText = sr.ReadLine()
                    IBuslossText = innerText
                    innerText = sr.ReadLine()
                    ISplText = innerText
                    innerText = sr.ReadLine()
                    sw.WriteLine(innerText)
                    sw.WriteLine(IBuslossText)
                    sw.WriteLine(ISplText)
                    IBuslossText = ""
                    ISplText = ""
                    innerText = ""
                End If
            End If
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 Then
                If (Trim(innerText) = "<STCG15Per>" Or Trim(innerText) = "<STCG30Per>" Or Trim(innerText) = "<STCGAppRate>" Or Trim(innerText) = "<LTCG10Per>" Or Trim(innerText) = "<LTCG20Per>" Or Trim(innerText) = "<ProfitFrmRaceHorse>") Then
                    ILtcgFlg = True
                End If
            End If
            ' After a capital gains tag, the BusLossSetoff line X and the next three lines A, B, C
            ' are written as C, X, A, B. InStr returns a position, and a nonzero position combined
            ' with the True flags still tests as true.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(innerText, "<BusLossSetoff>", CompareMethod.Text) And ILtcgFlg Then
                IBuslossText = innerText
                ILtcgFlg = False
                innerText = sr.ReadLine()
                ISplText = innerText
                innerText = sr.ReadLine()
                IBusLoss = innerText
                innerText = sr.ReadLine()
                sw.WriteLine(innerText)
                sw.WriteLine(IBuslossText)
                sw.WriteLine(ISplText)
                sw.WriteLine(IBusLoss)
                IBuslossText = ""
                ISplText = ""
                IBusLoss = ""
                innerText = ""
            End If
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 Then

                ' Arms the next step, which handles the BusLossSetoff that follows the
                ' OthSrcExclRaceHorseLottery tag.
                If Trim(innerText) = "<OthSrcExclRaceHorseLottery>" Then IFlgSpeculation = True

            End If
            ' Here lines X, A, B, C become C, X, B: the line right after X is read and discarded.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(innerText, "<BusLossSetoff>", CompareMethod.Text) And IFlgSpeculation Then

                IBuslossText = innerText

                IFlgSpeculation = False
                innerText = sr.ReadLine()
                innerText = sr.ReadLine()
                ISplText = innerText
                innerText = sr.ReadLine()
                sw.WriteLine(innerText)
                sw.WriteLine(IBuslossText)
                sw.WriteLine(ISplText)
                IBuslossText = ""
                ISplText = ""
                IBusLoss = ""
                innerText = ""
            End If
            ' For 2012 and 2013, the DATE9 row of the client is looked up when the closing
            ' ReturnFileSec line arrives, so its values are written before that closing line,
            ' which is written further down. Quotes in Glcode are doubled to keep the SQL literal
            ' intact.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2014 And StartStr = "<ReturnFileSec>" And InStr(innerText, "</ReturnFileSec>", CompareMethod.Text) Then
                Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs.RecordCount > 0 Then
                    ' The acknowledgement and notice numbers are written only when present, but
                    ' NoticeDate is written whenever a row exists.
                    If Rs("txt1").Value & "" <> "" Then sw.WriteLine("      <AckNoOriginalReturn>" & Rs("txt1").Value & "" & "</AckNoOriginalReturn>")
                    If Rs("txt2").Value & "" <> "" Then sw.WriteLine("      <NoticeNo>" & Rs("txt2").Value & "" & "</NoticeNo>")
                    sw.WriteLine("      <NoticeDate>" & MdaDate(Rs("date1").Value & "") & "</NoticeDate>")
                End If
                Rs.Close()
            End If
            ' For 2014 to 2018 the closing ReturnType line is replaced by a rebuilt ReturnType
            ' from GLRetType plus the notice fields; clearing innerText drops the original line,
            ' which is kept only when no DATE9 row exists.
            If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2019 And StartStr = "<ReturnType>" And InStr(innerText, "</ReturnType>", CompareMethod.Text) Then
                Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs.RecordCount > 0 Then
                    If Rs("txt1").Value & "" <> "" Then
                        sw.WriteLine("      <ReturnType>" & GLRetType & "</ReturnType>")
                        sw.WriteLine("      <ReceiptNo>" & Rs("txt1").Value & "" & "</ReceiptNo>")
                        sw.WriteLine("      <OrigRetFiledDate>" & MdaDate(Rs("date3").Value & "") & "</OrigRetFiledDate>")
                        sw.WriteLine("      <NoticeDateUnderSec>" & MdaDate(Rs("date1").Value & "") & "</NoticeDateUnderSec>")
                        innerText = ""
                    Else
                        sw.WriteLine("      <ReturnType>" & GLRetType & "</ReturnType>")
                        sw.WriteLine("      <NoticeDateUnderSec>" & MdaDate(Rs("date1").Value & "") & "</NoticeDateUnderSec>")
                        innerText = ""
                    End If
                End If
                Rs.Close()
            End If
            ' Each year tag in ScheduleCFL arms one flag, and the next line containing
            ' "LossFrmSpecifiedBusCF>" (opening or closing tag) writes the matching stored text
            ' before it: Loss1 for the previous year, then Loss2, Loss3 and Loss4 for the 2nd, 3rd
            ' and 4th years.
            If Val(Mid(GlYear, 1, 4)) >= 2018 And StartStr = "<ScheduleCFL >" Then
                Select Case Trim(innerText)
                    Case "<LossCFFromPrev4thYearFromAY>"
                        CGlFlg2 = True
                    Case "<LossCFFromPrev3rdYearFromAY>"
                        CGlFlg5 = True
                    Case "<LossCFFromPrev2ndYearFromAY>"
                        CGlFlg4 = True
                    Case "<LossCFFromPrevYrToAY>"
                        CGlFlg3 = True
                End Select
                If InStr(innerText, "LossFrmSpecifiedBusCF>", CompareMethod.Text) Then
                    ' Only the first armed flag with non-empty text is used per line, in this
                    ' order, and it is cleared so that text is written once for that year.
                    If CGlFlg3 And Loss1 <> "" Then
                        sw.WriteLine(Loss1)
                        CGlFlg3 = False
                    ElseIf CGlFlg4 And Loss2 <> "" Then
                        sw.WriteLine(Loss2)
                        CGlFlg4 = False
                    ElseIf CGlFlg5 And Loss3 <> "" Then
                        sw.WriteLine(Loss3)
                        CGlFlg5 = False
                    ElseIf CGlFlg2 And Loss4 <> "" Then
                        sw.WriteLine(Loss4)
                        CGlFlg2 = False
                    End If
                End If
            End If
            ' The partial tag names match opening, closing and single-line forms, so every line
            ' carrying these depreciation fields is dropped.
            If SplTaxFlg And (InStr(innerText, "WDVFirstDayOfPrevYr>", CompareMethod.Text) Or InStr(innerText, "AddlnDeprOnGT180DayAdditions>", CompareMethod.Text) Or InStr(innerText, "AddlnDeprOnLessThan180DayAdditions>", CompareMethod.Text) Or InStr(innerText, "AddlnDeprOnAssetLessThan180Days>", CompareMethod.Text) Or InStr(innerText, "<AddlnDeprDuringYearAdditions>", CompareMethod.Text)) Then
                innerText = ""
            End If

            ' The line with the closing AssetOutsideIndiaFlg is held back in temp instead of being
            ' written.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<ScheduleBA >" And InStr(innerText, "</AssetOutsideIndiaFlg>", CompareMethod.Text) Then
                temp = innerText
            Else
                ' The held line is written just before the closing ScheduleBA or
                ' ZALVERIXScheduleUD line; if nothing was held, temp is empty and an empty line is
                ' written.
                If Val(Mid(GlYear, 1, 4)) >= 2012 And ((StartStr = "<ScheduleBA >" And InStr(innerText, "</ScheduleBA>", CompareMethod.Text) Or StartStr = "<ZALVERIXScheduleUD >" And InStr(innerText, "</ZALVERIXScheduleUD>", CompareMethod.Text))) Then
                    sw.WriteLine(temp)
                End If
                ' Lines cleared by earlier steps are skipped here, which is how those steps drop
                ' or replace a line.
                If innerText <> "" Then sw.WriteLine(innerText)
            End If
            ' For 2012 to 2013, the line after the UD start tag is taken out here and written back
            ' just before </ZALVERIXScheduleUD>.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = Trim(innerText) And Trim(innerText) = "<ZALVERIXScheduleUD >" And Val(Mid(GlYear, 1, 4)) < 2014 Then temp = sr.ReadLine()
            ' After the closing GrossTaxLiability line is copied, two renamed copies and a zero
            ' credit line follow, so "<GrossTaxLiability>500</GrossTaxLiability>" also gives
            ' GrossTaxPayable 500, CreditUS115JD 0 and TaxPaidUnderCredit 500.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<EducationCess>" And InStr(innerText, "</GrossTaxLiability>", CompareMethod.Text) Then
                sw.WriteLine(Replace(innerText, "GrossTaxLiability", "GrossTaxPayable"))
                sw.WriteLine(" <CreditUS115JD>0</CreditUS115JD>")
                sw.WriteLine(Replace(innerText, "GrossTaxLiability", "TaxPaidUnderCredit"))
            End If

            ' The end test sees innerText after all edits, so a line cleared by an earlier step
            ' cannot end the loop.
            If InStr(innerText, EndStr, CompareMethod.Text) Then Exit While
            i = 1
        End While
        sr.Close()
        sw.Close()
        ' Without flg the duplicate is left in place, so further calls keep appending to it.
        If flg = True Then
            Dim FlPath As System.IO.FileInfo = New System.IO.FileInfo(ClientPath & "_dup")
            Dim FlMain As System.IO.FileInfo = FlPath.CopyTo(ClientPath, True)
            FlPath.Delete()
        End If
    End Sub

#If ZALVERIX5_REPEAT Then ' repeats a member of 038's frmZALVERIX5, which is built
    ''' <summary>
    ''' Copies one section and rewrites each CarryFwdLossDetail block: the stored Loss text for the
    ''' armed year goes between the detail lines, and the 8th-year block loses four of its lines.
    ''' </summary>
    Private Sub edfunGeneral_CFL(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim i As Integer
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fwrite As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fwrite)
        Dim sr As New StreamReader(_sourceStream)
        Dim innerText As String
        Dim LossText As String = ""
        Dim temp As String = ""
        Dim CGlFlg2 = False
        Dim CGlFlg3 = False
        Dim CGlFlg4 = False
        Dim CGlFlg5 = False
        Dim Writeit = False
        While (sr.Peek() > -1)
            innerText = sr.ReadLine()
            If i = 1 Then
            ElseIf InStr(innerText, StartStr, CompareMethod.Text) = 0 Then
                Continue While    'General Change for reading every Tag 
            End If
            ' Flags map current year to Loss1, previous year to Loss2, 2nd year to Loss3 and 3rd
            ' year to Loss4; Writeit marks the 8th-year block.
            Select Case Trim(innerText)
                Case "<LossCFFromPrev8thYearFromAY>"
                    Writeit = True
                Case "<LossCFFromPrev3rdYearFromAY>"
                    CGlFlg2 = True
                Case "<LossCFFromPrev2ndYearFromAY>"
                    CGlFlg3 = True
                Case "<LossCFFromPrevYrToAY>"
                    CGlFlg4 = True
                Case "<LossCFCurrentAssmntYear>"
                    CGlFlg5 = True
            End Select
            ' For detail lines L1 to L7 after the tag, the output is the tag, L1, L3, L4, the Loss
            ' text, L2, L5, L6 and L7; with Writeit set, L3, L4, L5 and L6 are left out. Only L7
            ' reaches the end-tag test.
            If Trim(innerText) = "<CarryFwdLossDetail>" Then
                sw.WriteLine(innerText)
                innerText = sr.ReadLine()
                sw.WriteLine(innerText)
                innerText = sr.ReadLine()
                LossText = innerText
                innerText = sr.ReadLine()
                If Not Writeit Then sw.WriteLine(innerText)
                innerText = sr.ReadLine()
                If Not Writeit Then sw.WriteLine(innerText)

                If CGlFlg5 And Loss1 <> "" Then
                    sw.WriteLine(Loss1)
                    CGlFlg5 = False
                ElseIf CGlFlg4 And Loss2 <> "" Then
                    sw.WriteLine(Loss2)
                    CGlFlg4 = False
                ElseIf CGlFlg3 And Loss3 <> "" Then
                    sw.WriteLine(Loss3)
                    CGlFlg3 = False
                ElseIf CGlFlg2 And Loss4 <> "" Then
                    sw.WriteLine(Loss4)
                    CGlFlg2 = False
                End If

                sw.WriteLine(LossText)
                innerText = sr.ReadLine()
                If Not Writeit Then sw.WriteLine(innerText)
                innerText = sr.ReadLine()
                If Not Writeit Then sw.WriteLine(innerText)
                innerText = sr.ReadLine()
                Writeit = False


            End If
            ' Whitespace-only lines are not copied in this routine.
            If Trim(innerText) <> "" Then sw.WriteLine(innerText)
            If InStr(innerText, EndStr, CompareMethod.Text) Then Exit While
            i = 1
        End While
        sr.Close()
        sw.Close()
        If flg = True Then
            Dim FlPath As System.IO.FileInfo = New System.IO.FileInfo(ClientPath & "_dup")
            Dim FlMain As System.IO.FileInfo = FlPath.CopyTo(ClientPath, True)
            FlPath.Delete()
        End If
    End Sub
#End If

    ''' <summary>
    ''' Appends only the NoticeDateUnderSec line from the DATE9 row, without reading the source, so
    ''' it lands wherever the duplicate currently ends and its place depends on the calls made
    ''' before it.
    ''' </summary>
    Private Sub FillNotice()
        Dim Rs As ADODB.Recordset = New ADODB.Recordset
        Dim fwrite As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fwrite)
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then

            sw.WriteLine("      <NoticeDateUnderSec>" & MdaDate(Rs("date1").Value & "") & "</NoticeDateUnderSec>")
        End If
        Rs.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Copies a section and any repeats of it that follow directly: after the EndStr line, the next
    ''' line is read, and if it contains StartStr, copying goes on from it.
    ''' </summary>
    Private Sub edfunGeneral_2_SI(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim Rs As ADODB.Recordset = New ADODB.Recordset
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fwrite As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fwrite)
        Dim sr As New StreamReader(_sourceStream)
        Dim innerText As String
        Dim i As Integer
        While (sr.Peek() > -1)
            innerText = sr.ReadLine()
            If i = 1 Then
            ElseIf InStr(innerText, StartStr, CompareMethod.Text) = 0 Then
                Continue While
            End If
            sw.WriteLine(innerText)
            ' A following line that does not start a new section is read but not written, and
            ' copying stops; at end of file ReadLine gives Nothing, InStr returns 0 and the loop
            ' ends too.
            If InStr(innerText, EndStr, CompareMethod.Text) Then
                innerText = sr.ReadLine()
                If InStr(innerText, StartStr, CompareMethod.Text) Then
                    sw.WriteLine(innerText)
                Else
                    Exit While
                End If
            End If
            i = 1
        End While
        sr.Close()
        sw.Close()
        ' The duplicate replaces ClientPath only when flg is set, as in the other routines.
        If flg = True Then
            Dim FlPath As System.IO.FileInfo = New System.IO.FileInfo(ClientPath & "_Dup")
            Dim FlMain As System.IO.FileInfo = FlPath.CopyTo(ClientPath, True)
            FlPath.Delete()
        End If
    End Sub

End Class
