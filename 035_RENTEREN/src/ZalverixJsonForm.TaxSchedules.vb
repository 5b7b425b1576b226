' Rewrites blocks of the client XML file at ClientPath by moving some lines to later positions,
' and appends the rewritten blocks to a file named ClientPath plus "_Dup". Each routine opens both
' files and scans ClientPath from its start until a line contains StartStr (case-insensitive). It
' writes that line, holds back a fixed set of following lines, and copies lines through to a known
' closing tag. It then writes the held lines, dropping or inserting some depending on the year in
' the first four characters of GlYear. Lines outside a matched block are read but never written,
' and every routine reassigns the shared _sourceStream field. Because the _Dup file is opened for
' append, successive calls add their blocks in call order.
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the first block starting at StartStr. It drops current-year set-off lines, renames
    ''' IncCYLA tags to IncBFLA, moves the first inner line to after the closing TotalBFLossSetOff
    ''' line, and adds zero-valued sections for later years.
    ''' </summary>
    Private Sub edfunGeneral_BFLA(ByVal StartStr As String, ByVal EndStr As String)
        Dim LineStr As String
        ' FileMode.Open throws if ClientPath does not exist, so the caller must have created the
        ' file before any of these routines runs.
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        ' Append creates the _Dup file if it is missing and otherwise keeps its existing content,
        ' so output from earlier calls is preserved.
        Dim fs0 As System.IO.FileStream = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs0)
        Dim sr As New System.IO.StreamReader(_sourceStream)

        ' Peek returns -1 at end of stream, so the outer scan stops at end of file if StartStr is
        ' never found.
        Do While sr.Peek > -1
            LineStr = sr.ReadLine
            ' Every line read before a StartStr match is discarded.
            If InStr(LineStr, StartStr, CompareMethod.Text) Then
                sw.WriteLine(LineStr)
                ' The first line after the start line is held back and written only after the
                ' closing TotalBFLossSetOff line.
                LineStr = sr.ReadLine
                Dim TotalBFLossSetOff As String = LineStr
                ' The test runs on the line just read, so if the held line already contains the
                ' closing tag, the loop body never runs.
                Do While InStr(LineStr, "</TotalBFLossSetOff>", CompareMethod.Text) = 0
                    LineStr = sr.ReadLine

                    ' Val of the first four characters turns a GlYear such as "2015-16" into 2015.
                    ' A GlYear that does not start with digits gives 0, which switches off every
                    ' year-gated branch.
                    If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                        If Trim(LineStr) = "<SpeculativeInc>" Then
                            ' FillBFLA_2014 is handed the writer here. The original lines from
                            ' <SpeculativeInc> up to the line before <STCG15Per> are then skipped
                            ' unwritten, and the <STCG15Per> line falls through to the filter
                            ' below.
                            FillBFLA_2014(sw)
                            LineStr = sr.ReadLine
                            Do While InStr(LineStr, "<STCG15Per>", CompareMethod.Text) = 0
                                LineStr = sr.ReadLine
                            Loop
                        End If
                    End If

                    ' The empty branches drop any line containing one of these five tags.
                    ' "<IncOfCurYrAfterSetOff>" does not match "<IncOfCurYrAfterSetOffBFLosses>"
                    ' because the character after SetOff differs, so the longer tag is kept.
                    If InStr(LineStr, "<IncOfCurYrUnderThatHead>", CompareMethod.Text) Then
                    ElseIf InStr(LineStr, "<HPlossCurYrSetoff>", CompareMethod.Text) Then
                    ElseIf InStr(LineStr, "<BusLossSetoff>", CompareMethod.Text) Then
                    ElseIf InStr(LineStr, "<OthSrcLossNoRaceHorseSetoff>", CompareMethod.Text) Then
                    ElseIf InStr(LineStr, "<IncOfCurYrAfterSetOff>", CompareMethod.Text) Then
                    Else
                        ' A bare opening IncOfCurYrUndHeadFromCYLA tag is written unchanged. Its
                        ' name does not contain "IncCYLA" anyway, so Replace would leave it alone
                        ' too.
                        If Trim(LineStr) = "<IncOfCurYrUndHeadFromCYLA>" Then
                            sw.WriteLine(LineStr)
                        Else
                            ' Replace compares case-sensitively by default. The closing
                            ' TotalBFLossSetOff line also reaches this write, which is how that
                            ' line appears in the output before the held line.
                            sw.WriteLine(Replace(LineStr, "IncCYLA", "IncBFLA"))
                            ' From 2019, a zero-valued IncBFLA group is written right after each
                            ' closing LTCG20Per, STCGAppRate or OthSrcRaceHorse line. Each group
                            ' is wrapped in LTCGDTAARate, STCGDTAARate or IncOSDTAA respectively.
                            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                                If InStr(LineStr, "</LTCG20Per>", CompareMethod.Text) Then
                                    sw.WriteLine("<LTCGDTAARate>")
                                    sw.WriteLine("<IncBFLA>")
                                    sw.WriteLine("<IncOfCurYrUndHeadFromCYLA>0</IncOfCurYrUndHeadFromCYLA>")
                                    sw.WriteLine("<BFUnabsorbedDeprSetoff>0</BFUnabsorbedDeprSetoff>")
                                    sw.WriteLine("<BFAllUs35Cl4Setoff>0</BFAllUs35Cl4Setoff>")
                                    sw.WriteLine("<IncOfCurYrAfterSetOffBFLosses>0</IncOfCurYrAfterSetOffBFLosses>")
                                    sw.WriteLine("</IncBFLA>")
                                    sw.WriteLine("</LTCGDTAARate>")
                                End If
                                If InStr(LineStr, "</STCGAppRate>", CompareMethod.Text) Then
                                    ' This group has one more field than the LTCGDTAARate group:
                                    ' BFlossPrevYrUndSameHeadSetoff.
                                    sw.WriteLine("<STCGDTAARate>")
                                    sw.WriteLine("<IncBFLA>")
                                    sw.WriteLine("<IncOfCurYrUndHeadFromCYLA>0</IncOfCurYrUndHeadFromCYLA>")
                                    sw.WriteLine("<BFlossPrevYrUndSameHeadSetoff>0</BFlossPrevYrUndSameHeadSetoff>")
                                    sw.WriteLine("<BFUnabsorbedDeprSetoff>0</BFUnabsorbedDeprSetoff>")
                                    sw.WriteLine("<BFAllUs35Cl4Setoff>0</BFAllUs35Cl4Setoff>")
                                    sw.WriteLine("<IncOfCurYrAfterSetOffBFLosses>0</IncOfCurYrAfterSetOffBFLosses>")
                                    sw.WriteLine("</IncBFLA>")
                                    sw.WriteLine("</STCGDTAARate>")
                                End If
                                ' Same five fields as the STCGDTAARate group, wrapped in
                                ' IncOSDTAA.
                                If InStr(LineStr, "</OthSrcRaceHorse>", CompareMethod.Text) Then
                                    sw.WriteLine("<IncOSDTAA>")
                                    sw.WriteLine("<IncBFLA>")
                                    sw.WriteLine("<IncOfCurYrUndHeadFromCYLA>0</IncOfCurYrUndHeadFromCYLA>")
                                    sw.WriteLine("<BFlossPrevYrUndSameHeadSetoff>0</BFlossPrevYrUndSameHeadSetoff>")
                                    sw.WriteLine("<BFUnabsorbedDeprSetoff>0</BFUnabsorbedDeprSetoff>")
                                    sw.WriteLine("<BFAllUs35Cl4Setoff>0</BFAllUs35Cl4Setoff>")
                                    sw.WriteLine("<IncOfCurYrAfterSetOffBFLosses>0</IncOfCurYrAfterSetOffBFLosses>")
                                    sw.WriteLine("</IncBFLA>")
                                    sw.WriteLine("</IncOSDTAA>")
                                End If
                            End If
                        End If
                    End If
                Loop
                ' The held first line goes out after the whole inner section, including its
                ' closing tag.
                sw.WriteLine(TotalBFLossSetOff)

                ' The line after the block is written only if it contains EndStr, and then Exit Do
                ' stops the scan, so this routine handles at most one block. If it does not
                ' contain EndStr, that line is dropped and scanning continues.
                LineStr = sr.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(LineStr)
                    Exit Do
                End If
            End If
        Loop

        ' Closing the reader also closes _sourceStream. Closing the writer flushes buffered output
        ' into the _Dup file and closes fs0; without it the end of the block may never reach disk.
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds TDS2 or TDS3 deductor entries: it holds the five lines after each start line, lets
    ''' the nested detail element go first, then writes back the held lines. TempSEC 1 selects the
    ''' TDS2 schedule and 2 the TDS3 schedule, and lines known to be empty or zero are filtered out.
    ''' </summary>
    Private Sub edfunGeneral_TDS2_2014(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)

        Dim LineStr As String
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs0 As System.IO.FileStream = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs0)
        Dim sr As New System.IO.StreamReader(_sourceStream)

        ' Holders 1 to 5 keep the five lines after the start line. The two Temp holders keep the
        ' next two lines, which may be the opening of the nested detail element.
        Dim TotalTDSonSalaries1, TotalTDSonSalaries2, TotalTDSonSalaries3, TotalTDSonSalaries4, TotalTDSonSalaries5, TempEmployerOrDeductorOrCollectDetl1, TempEmployerOrDeductorOrCollectDetl2 As String
        TotalTDSonSalaries1 = ""
        TotalTDSonSalaries2 = ""
        TotalTDSonSalaries3 = ""
        TotalTDSonSalaries4 = ""
        TotalTDSonSalaries5 = ""
        TempEmployerOrDeductorOrCollectDetl1 = ""
        TempEmployerOrDeductorOrCollectDetl2 = ""

        Dim StartStrTDS2 As String
        StartStrTDS2 = "<EmployerOrDeductorOrCollectDetl>"

        Dim EndStrTDS2 As String
        EndStrTDS2 = "</EmployerOrDeductorOrCollectDetl"

        ' For 2018 and later, TempSEC 2 switches to the Tds3 detail tag. Any other case keeps the
        ' plain tag. EndStrTDS2 omits ">", so InStr matches it as a prefix of either closing tag.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            If TempSEC = 1 Then
                StartStrTDS2 = "<EmployerOrDeductorOrCollectDetl>"
                EndStrTDS2 = "</EmployerOrDeductorOrCollectDetl"
            ElseIf TempSEC = 2 Then
                StartStrTDS2 = "<EmployerOrDeductorOrCollectDetlTds3>"
                EndStrTDS2 = "</EmployerOrDeductorOrCollectDetlTds3"
            End If
        End If

        Dim TDS3_found As Boolean = False

        Do While sr.Peek > -1
            LineStr = sr.ReadLine

            ' Scanning stops at the schedule's closing tag. With a TempSEC other than 1 or 2,
            ' neither exit applies and the scan runs to end of file.
            If TempSEC = 1 And Trim(LineStr) = Trim("</ScheduleTDS2>") Then
                Exit Do
            End If
            If TempSEC = 2 And Trim(LineStr) = Trim("</ScheduleTDS3>") Then
                Exit Do
            End If

            ' The start line must contain StartStr but not EndStr, so a one-line element holding
            ' both tags is dropped instead of being rebuilt.
            If InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim(EndStr), CompareMethod.Text) = 0 Then

                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                TotalTDSonSalaries1 = LineStr

                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    ' From 2018, a TDSCreditName of S is written straight away. Clearing the
                    ' holder stops it from being written a second time below.
                    If Trim(LineStr) = "<TDSCreditName>S</TDSCreditName>" Then
                        sw.WriteLine(LineStr)
                        TotalTDSonSalaries1 = ""
                    End If
                End If

                LineStr = sr.ReadLine
                TotalTDSonSalaries2 = LineStr

                LineStr = sr.ReadLine
                TotalTDSonSalaries3 = LineStr

                LineStr = sr.ReadLine
                TotalTDSonSalaries4 = LineStr

                LineStr = sr.ReadLine
                TotalTDSonSalaries5 = LineStr


                ' The sixth and seventh lines are always read at this point, whatever the year.
                LineStr = sr.ReadLine
                TempEmployerOrDeductorOrCollectDetl1 = LineStr

                LineStr = sr.ReadLine
                TempEmployerOrDeductorOrCollectDetl2 = LineStr

                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    ' When the sixth line is the detail start tag, it and the seventh line are
                    ' written now, so the detail element comes before all the held lines.
                    If Trim(TempEmployerOrDeductorOrCollectDetl1) = StartStrTDS2 Then
                        sw.WriteLine(TempEmployerOrDeductorOrCollectDetl1)
                        sw.WriteLine(TempEmployerOrDeductorOrCollectDetl2)
                        TempEmployerOrDeductorOrCollectDetl1 = ""
                        TempEmployerOrDeductorOrCollectDetl2 = ""
                    End If
                End If

                ' The first test is on the seventh line. Each line read is written, up to and
                ' including the one that holds the detail closing prefix.
                Do While InStr(LineStr, EndStrTDS2, CompareMethod.Text) = 0

                    LineStr = sr.ReadLine

                    sw.WriteLine(LineStr)
                Loop

                ' An empty self-closing UniqueTDSCerNo line or a cleared holder is skipped.
                ' Trimming the padded literal yields the bare tag.
                If Trim(TotalTDSonSalaries1) <> Trim("        <UniqueTDSCerNo />") And TotalTDSonSalaries1 <> "" Then 'UniqueTDSCerNo
                    sw.WriteLine(TotalTDSonSalaries1)
                End If

                If Trim(TotalTDSonSalaries2) <> Trim("<UniqueTDSCerNo />") And TotalTDSonSalaries2 <> "" Then 'UniqueTDSCerNo
                    sw.WriteLine(TotalTDSonSalaries2)
                End If

                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    ' Example: GlYear "2019-20" gives "<DeductedYr>2018</DeductedYr>", which is
                    ' then dropped. "-" binds tighter than "&", so 2019 - 1 is computed before
                    ' concatenation.
                    If Trim(TotalTDSonSalaries3) = "<DeductedYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</DeductedYr>" Then
                        TotalTDSonSalaries3 = ""
                    End If
                End If

                If TotalTDSonSalaries3 <> "" Then
                    sw.WriteLine(TotalTDSonSalaries3)
                End If

                ' A zero brought-forward amount is dropped; any other value is written.
                If Trim(TotalTDSonSalaries4) = "<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>" Then
                    TotalTDSonSalaries4 = ""
                End If

                If TotalTDSonSalaries4 <> "" Then
                    sw.WriteLine(TotalTDSonSalaries4)
                End If

                ' From 2018 one extra line is read. If it is not <TaxDeductCreditDtls>, it is
                ' discarded without being written.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    LineStr = sr.ReadLine
                    If Trim(LineStr) = "<TaxDeductCreditDtls>" Then
                        sw.WriteLine(LineStr)
                        Do While InStr(LineStr, "</TaxDeductCreditDtls", CompareMethod.Text) = 0
                            LineStr = sr.ReadLine
                            ' Zero TaxDeductedOwnHands lines are dropped. The closing
                            ' TaxDeductCreditDtls line is written because each line is written
                            ' before the loop test sees it.
                            If Trim(LineStr) = "<TaxDeductedOwnHands>0</TaxDeductedOwnHands>" Then
                            Else
                                sw.WriteLine(LineStr)
                            End If
                        Loop
                    End If
                End If
                ' The fifth held line is always written, after the credit details.
                sw.WriteLine(TotalTDSonSalaries5)

                ' The two Temp lines are written here only if they were not already written ahead
                ' of the detail element.
                If TempEmployerOrDeductorOrCollectDetl1 <> "" Then
                    sw.WriteLine(TempEmployerOrDeductorOrCollectDetl1)
                End If
                If TempEmployerOrDeductorOrCollectDetl2 <> "" Then
                    sw.WriteLine(TempEmployerOrDeductorOrCollectDetl2)
                End If

                ' Unlike the BFLA routine, the scan continues after the EndStr line, so every
                ' matching entry in the schedule is rebuilt.
                LineStr = sr.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(LineStr)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Older TDS2 variant: it holds two lines, or four in every year except 2011, copies through
    ''' the detail element, then writes the held lines back after it.
    ''' </summary>
    Private Sub edfunGeneral_TDS2(ByVal StartStr As String, ByVal EndStr As String)
        Dim LineStr As String
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs0 As System.IO.FileStream = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs0)
        Dim sr As New System.IO.StreamReader(_sourceStream)

        Dim TotalTDSonSalaries1,
        TotalTDSonSalaries2,
        TempEmployerOrDeductorOrCollectDetl1,
        TempEmployerOrDeductorOrCollectDetl2 As String
        Do While sr.Peek > -1
            LineStr = sr.ReadLine
            ' This is an exact, untrimmed match, so the closing tag must carry exactly four
            ' leading spaces to end the scan.
            If LineStr = "    </ScheduleTDS2>" Then Exit Do
            If InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                TotalTDSonSalaries1 = LineStr

                LineStr = sr.ReadLine
                TotalTDSonSalaries2 = LineStr
                ' This is true for every year except 2011. "2011-12" holds two lines, while
                ' "2012-13" or "2010-11" holds four.
                If Val(Mid(GlYear, 1, 4)) < 2011 Or Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    LineStr = sr.ReadLine
                    TempEmployerOrDeductorOrCollectDetl1 = LineStr
                    LineStr = sr.ReadLine
                    TempEmployerOrDeductorOrCollectDetl2 = LineStr
                End If
                ' The first test is on the last held line. Copying runs through the closing
                ' EmployerOrDeductorOrCollectDetl line.
                Do While InStr(LineStr, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    LineStr = sr.ReadLine
                    sw.WriteLine(LineStr)
                Loop

                ' Only an empty UniqueTDSCerNo line is dropped; the second held line is always
                ' written.
                If Trim(TotalTDSonSalaries1) <> "<UniqueTDSCerNo />" Then
                    sw.WriteLine(TotalTDSonSalaries1)
                End If
                sw.WriteLine(TotalTDSonSalaries2)
                ' The same year test as above decides whether the extra pair is written back, so
                ' it is written only in years where it was read.
                If Val(Mid(GlYear, 1, 4)) < 2011 Or Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    sw.WriteLine(TempEmployerOrDeductorOrCollectDetl1)
                    sw.WriteLine(TempEmployerOrDeductorOrCollectDetl2)
                End If
                ' If the line after the entry lacks EndStr, it is dropped and the scan moves on.
                LineStr = sr.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(LineStr)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' TCS variant of the same move. It holds two lines, plus two more only before 2011, and writes
    ''' all held lines back without filtering.
    ''' </summary>
    Private Sub edfunGeneral_TCS(ByVal StartStr As String, ByVal EndStr As String)
        Dim LineStr As String
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs0 As System.IO.FileStream = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs0)
        Dim sr As New System.IO.StreamReader(_sourceStream)

        Dim TotalTDSonSalaries1, TotalTDSonSalaries2, TempEmployerOrDeductorOrCollectDetl1, TempEmployerOrDeductorOrCollectDetl2 As String
        Do While sr.Peek > -1
            LineStr = sr.ReadLine
            ' Exact, untrimmed match on the four-space-indented ScheduleTCS closing tag.
            If LineStr = "    </ScheduleTCS>" Then Exit Do
            If InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                TotalTDSonSalaries1 = LineStr

                LineStr = sr.ReadLine
                TotalTDSonSalaries2 = LineStr

                ' Example: "2010-11" holds four lines, while "2011-12" and later hold two.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    LineStr = sr.ReadLine
                    TempEmployerOrDeductorOrCollectDetl1 = LineStr
                    LineStr = sr.ReadLine
                    TempEmployerOrDeductorOrCollectDetl2 = LineStr
                End If
                ' The first test is on the last held line. Everything through the detail closing
                ' tag is copied.
                Do While InStr(LineStr, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    LineStr = sr.ReadLine
                    sw.WriteLine(LineStr)
                Loop
                sw.WriteLine(TotalTDSonSalaries1)
                sw.WriteLine(TotalTDSonSalaries2)
                ' The extra pair is written back only in the years it was read.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    sw.WriteLine(TempEmployerOrDeductorOrCollectDetl1)
                    sw.WriteLine(TempEmployerOrDeductorOrCollectDetl2)
                End If
                LineStr = sr.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(LineStr)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' TCS variant that holds five lines after each start line, copies the detail element, then
    ''' writes the five lines back. A DeductedYr equal to the prior year is dropped from 2018 on.
    ''' </summary>
    Private Sub edfunGeneral_TCS2014(ByVal StartStr As String, ByVal EndStr As String)
        Dim LineStr As String
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs0 As System.IO.FileStream = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs0)
        Dim sr As New System.IO.StreamReader(_sourceStream)

        Dim TotalTDSonSalaries1, TotalTDSonSalaries2, TotalTDSonSalaries3, TotalTDSonSalaries4, TotalTDSonSalaries5 As String
        Do While sr.Peek > -1
            LineStr = sr.ReadLine
            If LineStr = "    </ScheduleTCS>" Then Exit Do
            If InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                TotalTDSonSalaries1 = LineStr

                LineStr = sr.ReadLine
                TotalTDSonSalaries2 = LineStr


                LineStr = sr.ReadLine
                TotalTDSonSalaries3 = LineStr
                LineStr = sr.ReadLine


                TotalTDSonSalaries4 = LineStr
                LineStr = sr.ReadLine


                TotalTDSonSalaries5 = LineStr


                ' The first test is on the fifth held line. Copying stops after the closing
                ' EmployerOrDeductorOrCollectDetl line.
                Do While InStr(LineStr, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    LineStr = sr.ReadLine
                    sw.WriteLine(LineStr)
                Loop

                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    ' Example: GlYear "2020-21" drops "<DeductedYr>2019</DeductedYr>"; any other
                    ' DeductedYr value is kept.
                    If Trim(TotalTDSonSalaries1) = "<DeductedYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</DeductedYr>" Then
                        TotalTDSonSalaries1 = ""
                    End If
                End If

                If TotalTDSonSalaries1 <> "" Then
                    sw.WriteLine(TotalTDSonSalaries1)
                End If
                ' The other four held lines are written unconditionally and in their original
                ' order.
                sw.WriteLine(TotalTDSonSalaries2)


                sw.WriteLine(TotalTDSonSalaries3)

                sw.WriteLine(TotalTDSonSalaries4)

                sw.WriteLine(TotalTDSonSalaries5)

                ' The line after the entry is kept only if it contains EndStr.
                LineStr = sr.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(LineStr)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()


        Dim TCS, TCS2 As String


    End Sub

    ''' <summary>
    ''' Rebuilds a capital-gains block. It holds the three lines after the start line until the
    ''' block's end, copies thirteen lines straight through, and moves two groups of BalanceCG-area
    ''' lines to after each DeductSec48 element.
    ''' </summary>
    Private Sub edfunGeneral_ST_2013(ByVal StartStr As String, ByVal EndStr As String)
        Dim LineStr As String
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs0 As System.IO.FileStream = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs0)
        Dim sr As New System.IO.StreamReader(_sourceStream)

        Do While sr.Peek > -1
            LineStr = sr.ReadLine
            If InStr(LineStr, StartStr, CompareMethod.Text) Then
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                ' These three lines are written only near the end, after the second DeductSec48
                ' group.
                Dim CapGain_ST1 As String = LineStr
                LineStr = sr.ReadLine
                Dim CapGain_ST2 As String = LineStr
                LineStr = sr.ReadLine
                Dim CapGain_ST3 As String = LineStr
                ' The next thirteen lines pass through in order.
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)

                ' BalanceCGf to BalanceCGi fill in order, each taking the next line once the one
                ' before it is set.
                Dim BalanceCGf As String = ""
                Dim BalanceCGg As String = ""
                Dim BalanceCGh As String = ""
                Dim BalanceCGi As String = ""

                ' Case A: the first line contains <BalanceCG> and is held, so the next lines fill
                ' g and h. Case B: it is written, and the next lines fill f and g.
                LineStr = sr.ReadLine
                If InStr(Trim(LineStr), "<BalanceCG>", CompareMethod.Text) Then
                    BalanceCGf = LineStr
                Else
                    sw.WriteLine(LineStr)
                End If

                LineStr = sr.ReadLine
                If BalanceCGf = "" Then
                    BalanceCGf = LineStr
                Else
                    BalanceCGg = LineStr
                End If

                LineStr = sr.ReadLine
                If BalanceCGg = "" Then
                    BalanceCGg = LineStr
                Else
                    BalanceCGh = LineStr
                End If

                LineStr = sr.ReadLine
                ' If the fourth line opens DeductSec48, it is written. Otherwise it becomes i in
                ' case A or h in case B, so two to four lines end up held.
                If Trim(LineStr) = "<DeductSec48>" Then
                    sw.WriteLine(LineStr)
                Else
                    If BalanceCGh = "" Then
                        BalanceCGh = LineStr
                    Else
                        BalanceCGi = LineStr
                    End If
                End If

                ' Everything through the closing DeductSec48 line is copied before the held lines.
                Do While InStr(LineStr, "</DeductSec48>", CompareMethod.Text) = 0
                    LineStr = sr.ReadLine
                    sw.WriteLine(LineStr)
                Loop

                sw.WriteLine(BalanceCGf)
                sw.WriteLine(BalanceCGg)

                ' h and i are written only when filled, matching the two-to-four count above.
                If BalanceCGh <> "" Then
                    sw.WriteLine(BalanceCGh)
                End If
                If BalanceCGi <> "" Then
                    sw.WriteLine(BalanceCGi)
                End If

                ' Three lines pass through before the second group.
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)

                ' The second group always holds exactly four lines. The closing-tag test then
                ' starts on the fourth.
                LineStr = sr.ReadLine
                BalanceCGf = LineStr
                LineStr = sr.ReadLine
                BalanceCGg = LineStr
                LineStr = sr.ReadLine
                BalanceCGh = LineStr
                LineStr = sr.ReadLine
                BalanceCGi = LineStr

                Do While InStr(LineStr, "</DeductSec48>", CompareMethod.Text) = 0
                    LineStr = sr.ReadLine
                    sw.WriteLine(LineStr)
                Loop

                sw.WriteLine(BalanceCGf)
                sw.WriteLine(BalanceCGg)
                sw.WriteLine(BalanceCGh)
                sw.WriteLine(BalanceCGi)

                ' One line passes through, and the three lines held since the start are written
                ' after it.
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)

                sw.WriteLine(CapGain_ST1)
                sw.WriteLine(CapGain_ST2)
                sw.WriteLine(CapGain_ST3)

                ' The line after the block is written only if it contains EndStr.
                LineStr = sr.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(LineStr)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()


    End Sub

    ''' <summary>
    ''' Rebuilds a capital-gains block with slump-sale data. It holds six lines after the start
    ''' line, lets the CapGainSlumpSale element go first, then places the first held line, four
    ''' DeductSec48-area lines and the other five held lines after it.
    ''' </summary>
    Private Sub edfunGeneral_ST(ByVal StartStr As String, ByVal EndStr As String)
        Dim LineStr As String
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs0 As System.IO.FileStream = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs0)
        Dim sr As New System.IO.StreamReader(_sourceStream)

        Do While sr.Peek > -1
            LineStr = sr.ReadLine
            If InStr(LineStr, StartStr, CompareMethod.Text) Then
                sw.WriteLine(LineStr)
                ' Six lines are held; the last is also the first line checked by the copy loop
                ' below.
                LineStr = sr.ReadLine
                Dim CapGain_ST1 As String = LineStr
                LineStr = sr.ReadLine
                Dim CapGain_ST2 As String = LineStr
                LineStr = sr.ReadLine
                Dim CapGain_ST3 As String = LineStr
                LineStr = sr.ReadLine
                Dim CapGain_ST4 As String = LineStr
                LineStr = sr.ReadLine
                Dim CapGain_ST5 As String = LineStr
                LineStr = sr.ReadLine
                Dim CapGain_ST6 As String = LineStr
                ' Copying runs through the closing CapGainSlumpSale line.
                Do While InStr(LineStr, "</CapGainSlumpSale>", CompareMethod.Text) = 0
                    LineStr = sr.ReadLine
                    sw.WriteLine(LineStr)
                Loop
                ' Only the first held line goes here; the other five wait until after DeductSec48.
                sw.WriteLine(CapGain_ST1)
                ' Two lines pass through, then four more are held.
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                Dim CapGainSlumpSale1 As String = LineStr
                LineStr = sr.ReadLine
                Dim CapGainSlumpSale2 As String = LineStr
                LineStr = sr.ReadLine
                Dim CapGainSlumpSale3 As String = LineStr
                LineStr = sr.ReadLine
                Dim CapGainSlumpSale4 As String = LineStr
                ' The first test is on the fourth of those held lines. Copying stops after the
                ' closing DeductSec48 line.
                Do While InStr(LineStr, "</DeductSec48>", CompareMethod.Text) = 0
                    LineStr = sr.ReadLine
                    sw.WriteLine(LineStr)
                Loop
                sw.WriteLine(CapGainSlumpSale1)
                sw.WriteLine(CapGainSlumpSale2)
                sw.WriteLine(CapGainSlumpSale3)
                sw.WriteLine(CapGainSlumpSale4)
                ' One line passes through, then the remaining five lines from the start are
                ' written in order.
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
                sw.WriteLine(CapGain_ST2)
                sw.WriteLine(CapGain_ST3)
                sw.WriteLine(CapGain_ST4)
                sw.WriteLine(CapGain_ST5)
                sw.WriteLine(CapGain_ST6)
                ' The line after the block is written only if it contains EndStr; otherwise it is
                ' dropped and scanning resumes.
                LineStr = sr.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(LineStr)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()


    End Sub
End Class
