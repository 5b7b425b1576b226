' Rewrites sections of the XML return text at ClientPath by reordering child lines, and appends
' the result to ClientPath & "_Dup". Each routine reopens ClientPath from the start and scans it
' line by line for StartStr, which matches case-insensitively through CompareMethod.Text. For each
' matching entry it holds the first few lines in A1..A7, copies the lines up to a known closing
' tag, then writes the held lines after them. Only lines inside the matched section reach the
' output, so the order in which the routines are called sets the order of sections in the _Dup
' file. Which lines are held, dropped or added depends on the four-digit year at the front of
' GlYear.
Imports System.IO

Partial Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles tax payment entries. After the first match, StartStr becomes "&lt;TaxPayment&gt;",
    ''' so each later payment entry in the schedule is reordered the same way. The loop stops at the
    ''' exact indented "    &lt;/ScheduleIT&gt;" line, which is not copied and is written again at
    ''' the end.
    ''' </summary>
    Private Sub edfunGeneral_IT(ByVal StartStr As String, ByVal EndStr As String)
        ' Opens the source through the form-level fs field; closing the reader at the end also
        ' closes this stream.
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fstr As Boolean = False
        ' Append mode keeps what earlier routines wrote and creates the file if it does not exist
        ' yet.
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim A1 As String, A2 As String, A3 As String, A4 As String
        Dim sr As StreamReader
        Dim strread As String
        Dim sw As New StreamWriter(fs1)
        sr = New StreamReader(fs)

        Do While sr.Peek > -1
            strread = sr.ReadLine
            If strread = "    </ScheduleIT>" Then Exit Do
            If InStr(strread, StartStr, CompareMethod.Text) <> 0 Then
                fstr = True
                ' When the schedule tag itself matched (given with a trailing space), it is
                ' written as-is. A zero TotalTaxPayments line right after it is skipped, so a zero
                ' total is not carried over.
                If StartStr = "<ScheduleIT >" Then
                    sw.WriteLine(strread)
                    strread = sr.ReadLine
                    If Trim(strread) = "<TotalTaxPayments>0</TotalTaxPayments>" Then
                        strread = sr.ReadLine
                    End If
                End If
                ' Writes the entry's opening line; when the schedule tag matched, this is the line
                ' after it or after the skipped zero total.
                sw.WriteLine(strread)
                strread = sr.ReadLine
                A1 = strread
                strread = sr.ReadLine
                A2 = strread
                strread = sr.ReadLine
                A3 = strread
                strread = sr.ReadLine
                A4 = strread
                ' Val(Mid(GlYear, 1, 4)) takes the leading year, e.g. "2010-11" gives 2010. Before
                ' 2011 the four held lines are moved below the lines ending at
                ' </NameOfBankAndBranch>; from 2011 on they are written back in their original
                ' order.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    ' The first test sees A4, so if A4 already holds the closing bank tag, nothing
                    ' is copied.
                    Do While InStr(strread, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                        strread = sr.ReadLine
                        sw.WriteLine(strread)
                    Loop
                End If
                sw.WriteLine(A1)
                sw.WriteLine(A2)
                sw.WriteLine(A3)
                sw.WriteLine(A4)

                ' The line after the held lines is copied; if it holds EndStr, the section is over
                ' and the loop ends.
                strread = sr.ReadLine
                sw.WriteLine(strread)
                StartStr = "<TaxPayment>"
                If InStr(strread, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(strread)
                    Exit Do
                End If
            End If

        Loop

        ' The closing tag is written only when a section was found, so an absent schedule adds
        ' nothing. From 2015, a positive TAXPay_2015 is written as the total just before it, in
        ' place of the zero total skipped above.
        If fstr = True Then
            If Val(Mid(GlYear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then
                sw.WriteLine("<TotalTaxPayments>" & TAXPay_2015 & "</TotalTaxPayments>")
            End If
            sw.WriteLine("    </ScheduleIT>")
        End If
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Same reordering as the tax payment routine, for the FBT schedule. Here the bank-detail lines
    ''' are always moved ahead of the four held lines, whatever the year. There is no stop line, so
    ''' the scan runs until EndStr follows an entry or the file ends.
    ''' </summary>
    Private Sub edfunGeneral_FBT(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fstr As Boolean
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim A1 As String, A2 As String, A3 As String, A4 As String
        Dim sr As StreamReader
        Dim strread As String
        Dim sw As New StreamWriter(fs1)
        sr = New StreamReader(fs)
        fstr = False

        Do While sr.Peek > -1
            strread = sr.ReadLine
            If InStr(strread, StartStr, CompareMethod.Text) <> 0 Then
                fstr = True
                If StartStr = "<ScheduleFBT >" Then
                    sw.WriteLine(strread)
                    strread = sr.ReadLine
                End If
                sw.WriteLine(strread)
                strread = sr.ReadLine
                A1 = strread
                strread = sr.ReadLine
                A2 = strread
                strread = sr.ReadLine
                A3 = strread
                strread = sr.ReadLine
                A4 = strread

                Do While InStr(strread, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                    strread = sr.ReadLine
                    sw.WriteLine(strread)
                Loop
                sw.WriteLine(A1)
                sw.WriteLine(A2)
                sw.WriteLine(A3)
                sw.WriteLine(A4)

                strread = sr.ReadLine
                sw.WriteLine(strread)
                StartStr = "<TaxPayment>"
                If InStr(strread, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(strread)
                    Exit Do
                End If
            End If

        Loop

        ' Written only when StartStr was seen, so no lone closing tag is added for a missing
        ' schedule.
        If fstr = True Then
            sw.WriteLine("    </ScheduleFBT>")
        End If
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Reorders each TDS1 entry. The two lines after the entry's opening line (five before 2011)
    ''' are held and written after the deductor details that end at
    ''' &lt;/EmployerOrDeductorOrCollectDetl&gt;. The scan keeps going after EndStr until the exact
    ''' "    &lt;/ScheduleTDS1&gt;" line, so several entries are handled, and it writes no schedule
    ''' tags of its own.
    ''' </summary>
    Private Sub edfunGeneral_TDS1(ByVal StartStr As String, ByVal EndStr As String)
        Dim A1 As String, A2 As String, A3 As String, A4 As String, A5 As String

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sr As StreamReader
        Dim strread As String
        Dim sw As New StreamWriter(fs1)
        sr = New StreamReader(fs)

        Do While sr.Peek > -1
            strread = sr.ReadLine
            If strread = "    </ScheduleTDS1>" Then Exit Do
            ' A line counts as a start only when it contains StartStr and does not contain the
            ' trimmed EndStr.
            If InStr(strread, StartStr, CompareMethod.Text) <> 0 And InStr(strread, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(strread)
                strread = sr.ReadLine
                A1 = strread
                strread = sr.ReadLine
                A2 = strread
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    strread = sr.ReadLine
                    A3 = strread
                    strread = sr.ReadLine
                    A4 = strread
                    strread = sr.ReadLine
                    A5 = strread

                End If
                Do While InStr(strread, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    strread = sr.ReadLine
                    sw.WriteLine(strread)
                Loop
                sw.WriteLine(A1)
                sw.WriteLine(A2)
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    sw.WriteLine(A3)
                    sw.WriteLine(A4)
                    sw.WriteLine(A5)
                End If
                ' The line after the held lines is written only if it contains EndStr; any other
                ' line there is consumed without being written.
                strread = sr.ReadLine
                If InStr(strread, EndStr, CompareMethod.Text) <> 0 Then sw.WriteLine(strread)
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Rebuilds the brought-forward loss set-off section from current-year lines. The line right
    ''' after the StartStr line is held in A1 and written after &lt;/TotalBFLossSetOff&gt;, and each
    ''' line between them is written with "IncCYLA" renamed to "IncBFLA". Stops after the first
    ''' section whose following line contains EndStr.
    ''' </summary>
    Private Sub edfunGeneral_BFLA(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim A1 As String, A2 As String, A3 As String
        Dim sr As StreamReader
        Dim strread As String
        Dim sw As New StreamWriter(fs1)
        sr = New StreamReader(fs)

        Do While sr.Peek > -1
            strread = sr.ReadLine
            If InStr(strread, StartStr, CompareMethod.Text) <> 0 Then
                sw.WriteLine(strread)
                strread = sr.ReadLine
                A1 = strread
                ' The test runs before each read, so the </TotalBFLossSetOff> line is processed
                ' and written before the loop ends. If A1 already contains it, nothing in between
                ' is copied.
                Do While InStr(strread, "</TotalBFLossSetOff>", CompareMethod.Text) = 0
                    strread = sr.ReadLine
                    ' From 2019 a new zero-valued block is inserted just before each of four
                    ' trigger lines: ProfGainUs115B before SpeculationIncome, STCGDTAARate before
                    ' LTCG10Per, LTCGDTAARate before OthSrcExclRaceHorse, and IncOSDTAA before
                    ' TotalBFLossSetOff. The trigger line itself is still written below.
                    If Val(Mid(GlYear, 1, 4)) >= 2019 And (Trim(strread) = "<SpeculationIncome>" Or Trim(strread) = "<LTCG10Per>" Or Trim(strread) = "<OthSrcExclRaceHorse>" Or Trim(strread) = "<TotalBFLossSetOff>") Then
                        If Trim(strread) = "<SpeculationIncome>" Then
                            sw.WriteLine("<ProfGainUs115B>")
                        End If

                        If Trim(strread) = "<LTCG10Per>" Then
                            sw.WriteLine("<STCGDTAARate>")
                        End If

                        If Trim(strread) = "<OthSrcExclRaceHorse>" Then
                            sw.WriteLine("<LTCGDTAARate>")
                        End If

                        If Trim(strread) = "<TotalBFLossSetOff>" Then
                            sw.WriteLine("<IncOSDTAA>")
                        End If

                        sw.WriteLine("<IncBFLA>")
                        sw.WriteLine("<IncOfCurYrUndHeadFromCYLA>0</IncOfCurYrUndHeadFromCYLA>")
                        ' Only the IncOSDTAA block, the one placed before TotalBFLossSetOff,
                        ' leaves out this element.
                        If Not Trim(strread) = "<TotalBFLossSetOff>" Then
                            sw.WriteLine("<BFlossPrevYrUndSameHeadSetoff>0</BFlossPrevYrUndSameHeadSetoff>")
                        End If

                        sw.WriteLine("<BFUnabsorbedDeprSetoff>0</BFUnabsorbedDeprSetoff>")
                        sw.WriteLine("<BFAllUs35Cl4Setoff>0</BFAllUs35Cl4Setoff>")
                        sw.WriteLine("<IncOfCurYrAfterSetOffBFLosses>0</IncOfCurYrAfterSetOffBFLosses>")
                        sw.WriteLine("</IncBFLA>")

                        If Trim(strread) = "<SpeculationIncome>" Then
                            sw.WriteLine("</ProfGainUs115B>")
                        End If

                        If Trim(strread) = "<LTCG10Per>" Then
                            sw.WriteLine("</STCGDTAARate>")
                        End If

                        If Trim(strread) = "<OthSrcExclRaceHorse>" Then
                            sw.WriteLine("</LTCGDTAARate>")
                        End If

                        If Trim(strread) = "<TotalBFLossSetOff>" Then
                            sw.WriteLine("</IncOSDTAA>")
                        End If
                    End If

                    ' Lines holding any of these five current-year tags are dropped; the empty
                    ' branches exist only so that the Else writes everything else. The match
                    ' includes the '<', so closing tags alone do not match, but a one-line element
                    ' such as "<BusLossSetoff>0</BusLossSetoff>" is dropped whole.
                    If InStr(strread, "<IncOfCurYrUnderThatHead>", CompareMethod.Text) <> 0 Then
                    ElseIf InStr(strread, "<HPlossCurYrSetoff>", CompareMethod.Text) <> 0 Then
                    ElseIf InStr(strread, "<BusLossSetoff>", CompareMethod.Text) <> 0 Then
                    ElseIf InStr(strread, "<OthSrcLossNoRaceHorseSetoff>", CompareMethod.Text) <> 0 Then
                    ElseIf InStr(strread, "<IncOfCurYrAfterSetOff>", CompareMethod.Text) <> 0 Then
                    Else
                        sw.WriteLine(Replace(strread, "IncCYLA", "IncBFLA"))
                    End If


                Loop
                sw.WriteLine(A1)
                strread = sr.ReadLine
                If InStr(strread, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(strread)
                    Exit Do
                End If
            End If

        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Reorders TDS entries for TDS2 when TempSEC is 1, or TDS3 when TempSEC is 2, and stops at
    ''' that schedule's closing tag (compared after trimming). Seven lines after each entry's
    ''' opening line are held in A1..A7. Some are written early, some are cleared or normalised, and
    ''' the rest are written after the deductor block and any TaxDeductCreditDtls block.
    ''' </summary>
    Private Sub edfunGeneral_TDS2_2014(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)
        '6.0 TDS2 UniqueTDSCerNo
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim A1 As String, A2 As String, A3 As String
        Dim A4 As String, A5 As String, A6 As String, A7 As String
        Dim sr As StreamReader
        Dim strread As String
        Dim sw As New StreamWriter(fs1)
        sr = New StreamReader(fs)

        A1 = ""
        A2 = ""
        A3 = ""
        A4 = ""
        A5 = ""
        A6 = ""
        A7 = ""
        Dim TdsAmtQ4 As Boolean = False
        ' The close tags lack the final '>', so InStr matches them whatever follows the name. From
        ' 2018, TempSEC 2 switches to the Tds3 variant; any other value keeps the default.
        Dim EmplType As String = "<EmployerOrDeductorOrCollectDetl>"
        Dim EmplTypeCloseTag As String = "</EmployerOrDeductorOrCollectDetl"
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            If TempSEC = 1 Then
                EmplType = "<EmployerOrDeductorOrCollectDetl>"
                EmplTypeCloseTag = "</EmployerOrDeductorOrCollectDetl"
            ElseIf TempSEC = 2 Then
                EmplType = "<EmployerOrDeductorOrCollectDetlTds3>"
                EmplTypeCloseTag = "</EmployerOrDeductorOrCollectDetlTds3"
            End If
        End If

        Do While sr.Peek > -1
            strread = sr.ReadLine
            If TempSEC = 1 And Trim(strread) = Trim("</ScheduleTDS2>") Then Exit Do
            If TempSEC = 2 And Trim(strread) = Trim("</ScheduleTDS3>") Then Exit Do
            If InStr(strread, StartStr, CompareMethod.Text) <> 0 And InStr(strread, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(strread)
                strread = sr.ReadLine
                A1 = strread

                ' From 2018 a credit-name line of "S" stays at the top of the entry instead of
                ' being moved.
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(strread) = "<TDSCreditName>S</TDSCreditName>" Then
                    sw.WriteLine(strread)
                    A1 = ""
                End If
                strread = sr.ReadLine
                A2 = strread
                strread = sr.ReadLine
                A3 = strread
                strread = sr.ReadLine
                A4 = strread
                strread = sr.ReadLine
                A5 = strread
                strread = sr.ReadLine
                A6 = strread
                strread = sr.ReadLine
                A7 = strread
                ' If the deductor opening tag is the sixth held line, it and the seventh are
                ' written now, ahead of the copied block. Otherwise, a seventh line that starts
                ' with the deductor tag is written now; either variant qualifies because only the
                ' common prefix is compared. Cleared values are skipped when the held lines are
                ' written later.
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(A6) = EmplType Then
                    sw.WriteLine(A6)
                    sw.WriteLine(A7)
                    A6 = ""
                    A7 = ""
                ElseIf Mid(Trim(A7), 1, Len("<EmployerOrDeductorOrCollectDetl")) = "<EmployerOrDeductorOrCollectDetl" Then
                    sw.WriteLine(A7)
                    A7 = ""
                End If
                Do While InStr(strread, EmplTypeCloseTag, CompareMethod.Text) = 0
                    strread = sr.ReadLine
                    sw.WriteLine(strread)
                Loop
                ' A zero year becomes "0000"; for A3 from 2018 the line is dropped instead.
                If Trim(A1) = "<DeductedYr>0</DeductedYr>" Then
                    A1 = "<DeductedYr>0000</DeductedYr>"
                End If
                If Trim(A2) = "<DeductedYr>0</DeductedYr>" Then
                    A2 = "<DeductedYr>0000</DeductedYr>"
                End If
                If Trim(A3) = "<DeductedYr>0</DeductedYr>" Then
                    If Val(Mid(GlYear, 1, 4)) < 2018 Then
                        A3 = "<DeductedYr>0000</DeductedYr>"
                    Else
                        A3 = ""
                    End If

                End If
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(A4) = "<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>" Then
                    A4 = ""
                End If

                ' An empty UniqueTDSCerNo element in A1 or A2 is dropped; trimming both sides lets
                ' the indentation differ.
                If Not Trim(A1) = Trim("        <UniqueTDSCerNo />") Then
                    sw.WriteLine(A1)
                End If

                If Not Trim(A2) = Trim("        <UniqueTDSCerNo />") Then
                    sw.WriteLine(A2)
                End If

                ' From 2018, a DeductedYr equal to the previous year is dropped, e.g. GlYear
                ' "2019-20" drops "<DeductedYr>2018</DeductedYr>".
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    If Trim(A3) = "<DeductedYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</DeductedYr>" Then
                        A3 = ""
                    End If

                End If

                If Not A3 = "" Then
                    sw.WriteLine(A3)
                End If

                If Not A4 = "" Then
                    sw.WriteLine(A4)
                End If
                ' From 2018 one more line is read. When it opens TaxDeductCreditDtls, the block is
                ' copied through its closing tag, leaving out zero TaxDeductedOwnHands lines.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    strread = sr.ReadLine
                    If Trim(strread) = "<TaxDeductCreditDtls>" Then
                        sw.WriteLine(strread)
                        Do While InStr(strread, "</TaxDeductCreditDtls", CompareMethod.Text) = 0
                            strread = sr.ReadLine
                            If Not Trim(strread) = "<TaxDeductedOwnHands>0</TaxDeductedOwnHands>" Then
                                sw.WriteLine(strread)
                            End If

                        Loop
                    End If
                End If

                ' A5 is written without a check because nothing above clears it.
                sw.WriteLine(A5)

                If Not A6 = "" Then
                    sw.WriteLine(A6)
                End If

                If Not A7 = "" Then
                    sw.WriteLine(A7)
                End If

                strread = sr.ReadLine
                If InStr(strread, EndStr, CompareMethod.Text) <> 0 Then sw.WriteLine(strread)
            End If

        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Older TDS2 layout. The held lines A1 and A2 (plus A3 and A4 before 2011) are moved after the
    ''' deductor details, and empty TDSCertificateNumber elements inside those details are dropped.
    ''' Scanning stops at the exact "    &lt;/ScheduleTDS2&gt;" line.
    ''' </summary>
    Private Sub edfunGeneral_TDS2(ByVal StartStr As String, ByVal EndStr As String)
        '6.0 TDS2 UniqueTDSCerNo
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim A1 As String, A2 As String, A3 As String
        Dim A4 As String, A5 As String
        Dim sr As StreamReader
        Dim strread As String
        Dim sw As New StreamWriter(fs1)
        sr = New StreamReader(fs)

        Do While sr.Peek > -1
            strread = sr.ReadLine
            If strread = "    </ScheduleTDS2>" Then Exit Do
            If InStr(strread, StartStr, CompareMethod.Text) <> 0 And InStr(strread, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(strread)
                strread = sr.ReadLine
                A1 = strread
                strread = sr.ReadLine
                A2 = strread
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    strread = sr.ReadLine
                    A3 = strread
                    strread = sr.ReadLine
                    A4 = strread
                End If
                Do While InStr(strread, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    strread = sr.ReadLine
                    If Not Trim(strread) = "<TDSCertificateNumber />" Then
                        sw.WriteLine(strread)
                    End If
                Loop
                sw.WriteLine(A1)
                sw.WriteLine(A2)

                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    sw.WriteLine(A3)
                    sw.WriteLine(A4)
                End If

                strread = sr.ReadLine
                If InStr(strread, EndStr, CompareMethod.Text) <> 0 Then sw.WriteLine(strread)
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Reorders TCS entries in the same way, with the number of held lines set by the year: four
    ''' before 2011, two for 2011 through 2013, and five from 2014.
    ''' </summary>
    Private Sub edfunGeneral_TCS(ByVal StartStr As String, ByVal EndStr As String)
        Dim A1 As String, A2 As String, A3 As String, A4 As String, A5 As String
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sr As StreamReader
        Dim strread As String
        Dim sw As New StreamWriter(fs1)
        sr = New StreamReader(fs)

        Do While sr.Peek > -1
            strread = sr.ReadLine
            If strread = "    </ScheduleTCS>" Then Exit Do
            If InStr(strread, StartStr, CompareMethod.Text) <> 0 And InStr(strread, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(strread)
                strread = sr.ReadLine
                A1 = strread
                strread = sr.ReadLine
                A2 = strread

                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    strread = sr.ReadLine
                    A3 = strread
                    strread = sr.ReadLine
                    A4 = strread
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    strread = sr.ReadLine
                    A3 = strread
                    strread = sr.ReadLine
                    A4 = strread
                    strread = sr.ReadLine
                    A5 = strread
                End If
                Do While InStr(strread, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    strread = sr.ReadLine
                    sw.WriteLine(strread)
                Loop
                ' From 2018 the first held line is dropped when it is the previous year's
                ' DeductedYr; e.g. year 2020 drops "<DeductedYr>2019</DeductedYr>".
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    If Trim(A1) = "<DeductedYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</DeductedYr>" Then
                        A1 = ""
                    End If
                End If
                If Not A1 = "" Then
                    sw.WriteLine(A1)
                End If
                sw.WriteLine(A2)
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    sw.WriteLine(A3)
                    sw.WriteLine(A4)
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    sw.WriteLine(A3)
                    sw.WriteLine(A4)
                    sw.WriteLine(A5)
                End If
                ' Only a following line that contains EndStr is written; scanning then goes on to
                ' the next entry until the stop line.
                strread = sr.ReadLine
                If InStr(strread, EndStr, CompareMethod.Text) <> 0 Then sw.WriteLine(strread)
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub
End Class
