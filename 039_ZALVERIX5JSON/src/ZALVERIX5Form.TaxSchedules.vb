' Rewrites selected XML blocks of the file at ClientPath by reading it line by line and appending
' a reordered copy of each block to ClientPath plus "_Dup". Each routine stores its reader in the
' shared _sourceStream field and looks for a line containing StartStr. It copies that line, holds
' back some of the lines after it, copies the rest of the block, then writes the held lines and
' finally the EndStr line. The year, read from the first four characters of GlYear, decides how
' many lines are held and which tags are inserted, renamed or dropped. Because the copy is opened
' in Append mode, successive calls add to the same _Dup file, and lines outside the matched blocks
' are never copied.
Imports System.Data.OleDb
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the StartStr block, holding back its first inner line until the part through
    ''' &lt;/TotalBFLossSetOff&gt; has been written. In that part CYLA names become BFLA,
    ''' current-year set-off lines are dropped, and from 2019 zero-valued IncBFLA wrappers are
    ''' inserted.
    ''' </summary>
    Private Sub edfunGeneral_BFLA(ByVal StartStr As String, ByVal EndStr As String)
        Dim TempStr, TempStr1 As String
        Dim NewStr As String

        ' FileMode.Open throws if ClientPath does not exist; rdr.Close at the end also closes
        ' _sourceStream, and f1.Close flushes the appended output.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim newfile As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim f1 As New StreamWriter(newfile)
        Dim rdr As New StreamReader(_sourceStream)

        Do While rdr.Peek > -1

            TempStr = rdr.ReadLine()

            ' InStr returns a 1-based position, so any nonzero result counts as True;
            ' vbTextCompare makes the match case-insensitive.
            If InStr(TempStr, StartStr, vbTextCompare) Then


                f1.WriteLine(TempStr)
                ' Do Until tests before its first pass, so if this held line already contains
                ' </TotalBFLossSetOff> no further lines are read.
                TempStr = rdr.ReadLine()
                TempStr1 = TempStr
                Do Until InStr(TempStr, "</TotalBFLossSetOff>", vbTextCompare)
                    TempStr = rdr.ReadLine()

                    ' Maps SpeculationIncome to ProfGainUs115B, LTCG10Per to STCGDTAARate,
                    ' OthSrcExclRaceHorse to LTCGDTAARate and TotalBFLossSetOff to IncOSDTAA,
                    ' writing the wrapper just before the tag line, which then falls through and
                    ' is copied below it. A GlYear starting with 2019 gives Val 2019.
                    If Val(Mid(GlYear, 1, 4)) >= 2019 And (Trim(TempStr) = "<SpeculationIncome>" Or Trim(TempStr) = "<LTCG10Per>" Or Trim(TempStr) = "<OthSrcExclRaceHorse>" Or Trim(TempStr) = "<TotalBFLossSetOff>") Then
                        If Trim(TempStr) = "<SpeculationIncome>" Then f1.WriteLine("<ProfGainUs115B>")
                        If Trim(TempStr) = "<LTCG10Per>" Then f1.WriteLine("<STCGDTAARate>")
                        If Trim(TempStr) = "<OthSrcExclRaceHorse>" Then f1.WriteLine("<LTCGDTAARate>")
                        If Trim(TempStr) = "<TotalBFLossSetOff>" Then f1.WriteLine("<IncOSDTAA>")

                        f1.WriteLine("<IncBFLA>")

                        f1.WriteLine("<IncOfCurYrUndHeadFromCYLA>0</IncOfCurYrUndHeadFromCYLA>")
                        ' Only the IncOSDTAA wrapper leaves out BFlossPrevYrUndSameHeadSetoff.
                        If Not Trim(TempStr) = "<TotalBFLossSetOff>" Then
                            f1.WriteLine("<BFlossPrevYrUndSameHeadSetoff>0</BFlossPrevYrUndSameHeadSetoff>")
                        End If
                        f1.WriteLine("<BFUnabsorbedDeprSetoff>0</BFUnabsorbedDeprSetoff>")
                        f1.WriteLine("<BFAllUs35Cl4Setoff>0</BFAllUs35Cl4Setoff>")
                        f1.WriteLine("<IncOfCurYrAfterSetOffBFLosses>0</IncOfCurYrAfterSetOffBFLosses>")

                        f1.WriteLine("</IncBFLA>")

                        If Trim(TempStr) = "<SpeculationIncome>" Then f1.WriteLine("</ProfGainUs115B>")
                        If Trim(TempStr) = "<LTCG10Per>" Then f1.WriteLine("</STCGDTAARate>")
                        If Trim(TempStr) = "<OthSrcExclRaceHorse>" Then f1.WriteLine("</LTCGDTAARate>")
                        If Trim(TempStr) = "<TotalBFLossSetOff>" Then f1.WriteLine("</IncOSDTAA>")

                    End If

                    ' nextVal sits just before Loop, so a skipped line is not written and the loop
                    ' test runs again.
                    If InStr(TempStr, "<IncOfCurYrUnderThatHead>", vbTextCompare) Then
                        GoTo nextVal
                    End If
                    If InStr(TempStr, "<HPlossCurYrSetoff>", vbTextCompare) Then GoTo nextVal
                    If InStr(TempStr, "<BusLossSetoff>", vbTextCompare) Then GoTo nextVal
                    If InStr(TempStr, "<OthSrcLossNoRaceHorseSetoff>", vbTextCompare) Then GoTo nextVal
                    If InStr(TempStr, "<IncOfCurYrAfterSetOff>", vbTextCompare) Then GoTo nextVal
                    ' Every other line, including the closing </TotalBFLossSetOff> that ends the
                    ' loop, is written with IncCYLA renamed to IncBFLA.
                    NewStr = Replace(TempStr, "IncCYLA", "IncBFLA")
                    f1.WriteLine(NewStr)
nextVal:
                Loop
                f1.WriteLine(TempStr1)

                ' Only a following line containing EndStr is written, and it ends the whole scan;
                ' otherwise that line is dropped and scanning resumes.
                TempStr = rdr.ReadLine()
                If InStr(TempStr, EndStr, vbTextCompare) Then
                    f1.WriteLine(TempStr)
                    Exit Do
                End If
            End If
        Loop
        rdr.Close()
        f1.Close()
    End Sub


    ''' <summary>
    ''' Reorders each deductor entry of a TDS schedule by holding the seven lines after the StartStr
    ''' line, copying the detail block, and writing the held lines after it with zero values
    ''' normalised or dropped. TempSEC 1 means TDS2 and 2 means TDS3; it picks the detail tags from
    ''' 2018 on and the closing tag that stops the scan.
    ''' </summary>
    Private Sub edfunGeneral_TDS2_2014(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)
        Dim TempStr, TempStr1, TempStr2, TempStr3, TempStr4 As String
        Dim TempEmp1 As String
        Dim TempStr5, TempStr6 As String

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim newfile As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim f1 As New StreamWriter(newfile)
        Dim rdr As New StreamReader(_sourceStream)

        TempStr1 = ""
        TempStr2 = ""
        TempStr3 = ""
        TempStr4 = ""
        TempEmp1 = ""
        TempStr5 = ""
        TempStr6 = ""

        Dim FoundEmp3 As Boolean
        FoundEmp3 = False


        Dim TagStart As String
        Dim TagEnd As String

        ' TagEnd has no closing '>', so InStr matches it as a prefix; the TDS2 form also matches
        ' the Tds3 closing tag.
        TagStart = "<EmployerOrDeductorOrCollectDetl>"
        TagEnd = "</EmployerOrDeductorOrCollectDetl"

        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            If TempSEC = 1 Then
                TagStart = "<EmployerOrDeductorOrCollectDetl>"
                TagEnd = "</EmployerOrDeductorOrCollectDetl"
            ElseIf TempSEC = 2 Then
                TagStart = "<EmployerOrDeductorOrCollectDetlTds3>"
                TagEnd = "</EmployerOrDeductorOrCollectDetlTds3"
            End If
        End If

        Do While rdr.Peek > -1
            TempStr = rdr.ReadLine()

            ' For a TempSEC other than 1 or 2, no closing tag stops the scan, so it runs to end of
            ' file.
            If (TempSEC = 1 And Trim(TempStr) = Trim("</ScheduleTDS2>")) Then
                Exit Do
            ElseIf (TempSEC = 2 And Trim(TempStr) = Trim("</ScheduleTDS3>")) Then
                Exit Do
            End If

            ' With True converted to -1, the And keeps the nonzero InStr position, so the test
            ' passes when StartStr is found and EndStr is not.
            If InStr(TempStr, StartStr, vbTextCompare) And (InStr(TempStr, Trim(EndStr), vbTextCompare) = 0) Then
                f1.WriteLine(TempStr)
                TempStr = rdr.ReadLine()
                TempStr1 = TempStr

                ' From 2018, a credit-name line of S is written in place so it stays right after
                ' the opening line.
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(TempStr) = "<TDSCreditName>S</TDSCreditName>" Then
                    f1.WriteLine(TempStr)
                    TempStr1 = ""
                End If

                ' The routine relies on a fixed source order: TempStr2 to TempStr4, TempEmp1,
                ' TempStr5 and TempStr6 take the next six lines by position.
                TempStr = rdr.ReadLine()
                TempStr2 = TempStr

                TempStr = rdr.ReadLine()
                TempStr3 = TempStr

                TempStr = rdr.ReadLine()
                TempStr4 = TempStr

                TempStr = rdr.ReadLine()
                TempEmp1 = TempStr

                TempStr = rdr.ReadLine()
                TempStr5 = TempStr
                TempStr = rdr.ReadLine()
                TempStr6 = TempStr


                ' From 2018, if the detail element opens at TempStr5, that line and TempStr6 are
                ' written now; otherwise TempStr6 alone is written now if it opens the element.
                ' Cleared lines are not written again at the end.
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(TempStr5) = TagStart Then
                    f1.WriteLine(TempStr5)
                    f1.WriteLine(TempStr6)

                    TempStr5 = ""
                    TempStr6 = ""
                Else
                    If Mid(Trim(TempStr6), 1, Len("<EmployerOrDeductorOrCollectDetl")) = "<EmployerOrDeductorOrCollectDetl" Then
                        f1.WriteLine(TempStr6)
                        TempStr6 = ""
                    End If
                End If

                ' The test runs first, so if the line already written above closes the element, no
                ' lines are read.
                Do Until InStr(TempStr, TagEnd, vbTextCompare)
                    TempStr = rdr.ReadLine()
                    f1.WriteLine(TempStr)
                Loop

                ' A DeductedYr of 0 becomes 0000 in the first two held lines; in the third it
                ' becomes 0000 before 2018 and is dropped from 2018 on.
                If (Trim(TempStr1) = "<DeductedYr>0</DeductedYr>") Then
                    TempStr1 = "<DeductedYr>0000</DeductedYr>"
                End If
                If (Trim(TempStr2) = "<DeductedYr>0</DeductedYr>") Then
                    TempStr2 = "<DeductedYr>0000</DeductedYr>"
                End If
                If (Trim(TempStr3) = "<DeductedYr>0</DeductedYr>") Then
                    If Val(Mid(GlYear, 1, 4)) < 2018 Then
                        TempStr3 = "<DeductedYr>0000</DeductedYr>"
                    ElseIf Val(Mid(GlYear, 1, 4)) >= 2018 Then
                        TempStr3 = ""
                    End If

                End If
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(TempStr4) = "<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>" Then
                    TempStr4 = ""
                End If
                ' Trim strips the literal's leading spaces, so an empty UniqueTDSCerNo line is
                ' matched and not written.
                If (Trim(TempStr1) = Trim("        <UniqueTDSCerNo />")) Then
                Else
                    f1.WriteLine(TempStr1)
                End If

                If (Trim(TempStr2) = Trim("        <UniqueTDSCerNo />")) Then
                Else
                    f1.WriteLine(TempStr2)
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    ' Because & binds looser than -, a year of 2019 compares against
                    ' <DeductedYr>2018</DeductedYr>, dropping the previous-year value.
                    If Trim(TempStr3) = "<DeductedYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</DeductedYr>" Then
                        TempStr3 = ""
                    End If
                End If

                If Not TempStr3 = "" Then f1.WriteLine(TempStr3)
                If Not TempStr4 = "" Then f1.WriteLine(TempStr4)


                ' From 2018, a TaxDeductCreditDtls block directly after the detail block is copied
                ' without zero TaxDeductedOwnHands lines, and one more line is read; that line is
                ' the one tested against EndStr.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    TempStr = rdr.ReadLine
                    If Trim(TempStr) = "<TaxDeductCreditDtls>" Then
                        f1.WriteLine(TempStr)
                        Do Until InStr(TempStr, "</TaxDeductCreditDtls", vbTextCompare)
                            TempStr = rdr.ReadLine()
                            If Trim(TempStr) <> "<TaxDeductedOwnHands>0</TaxDeductedOwnHands>" Then
                                f1.WriteLine(TempStr)
                            End If
                        Loop
                        TempStr = rdr.ReadLine()
                    End If
                End If

                ' TempEmp1 comes next, then TempStr5 and TempStr6 unless they were already written
                ' above.
                f1.WriteLine(TempEmp1)

                If Not TempStr5 = "" Then f1.WriteLine(TempStr5)
                If Not TempStr6 = "" Then f1.WriteLine(TempStr6)

                ' Before 2018 no line was read after the block, so one is read here.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then TempStr = rdr.ReadLine()
                If InStr(TempStr, EndStr, vbTextCompare) Then
                    f1.WriteLine(TempStr)
                End If

            End If
        Loop
        rdr.Close()
        f1.Close()
    End Sub

    ''' <summary>
    ''' Older TDS2 reorder: two lines after the StartStr line (four before 2011) are held, the
    ''' detail block is copied without empty TDSCertificateNumber lines, and the held lines follow
    ''' it. The stop line is matched exactly, including its four leading spaces.
    ''' </summary>
    Private Sub edfunGeneral_TDS2(ByVal StartStr As String, ByVal EndStr As String)
        Dim TempStr, TempStr1, TempStr2, TempStr3, TempStr4 As String
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim newfile As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim f1 As New StreamWriter(newfile)
        Dim rdr As New StreamReader(_sourceStream)

        Do While rdr.Peek > -1
            TempStr = rdr.ReadLine()

            If (TempStr = "    </ScheduleTDS2>") Then
                Exit Do
            End If

            If InStr(TempStr, StartStr, vbTextCompare) And (InStr(TempStr, Trim(EndStr), vbTextCompare) = 0) Then
                f1.WriteLine(TempStr)
                TempStr = rdr.ReadLine()
                TempStr1 = TempStr
                TempStr = rdr.ReadLine()
                TempStr2 = TempStr
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    TempStr = rdr.ReadLine()
                    TempStr3 = TempStr
                    TempStr = rdr.ReadLine()
                    TempStr4 = TempStr
                End If
                ' Testing starts on the last held line; if that line already contains the closing
                ' tag, no block lines are read.
                Do Until InStr(TempStr, "</EmployerOrDeductorOrCollectDetl>", vbTextCompare)
                    TempStr = rdr.ReadLine()
                    If Not (Trim(TempStr) = "<TDSCertificateNumber />") Then
                        f1.WriteLine(TempStr)
                    End If
                Loop
                f1.WriteLine(TempStr1)
                f1.WriteLine(TempStr2)
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    f1.WriteLine(TempStr3)
                    f1.WriteLine(TempStr4)
                End If
                ' The line after the block is written only if it contains EndStr; otherwise it is
                ' dropped.
                TempStr = rdr.ReadLine()
                If InStr(TempStr, EndStr, vbTextCompare) Then
                    f1.WriteLine(TempStr)
                End If
            End If
        Loop
        rdr.Close()
        f1.Close()
    End Sub
    'modified on 10 sep 2014
    'On this date added New tags on 22nd Aug,2014 Notification.

    Private Sub edfunGeneral_TCS(ByVal StartStr As String, ByVal EndStr As String)
        ' Reorders TCS entries the same way, copying the whole detail block. It holds four lines
        ' before 2011, two for 2011 to 2013 and five from 2014, and stops at the exact line "
        ' </ScheduleTCS>".
        Dim TempStr, TempStr1, TempStr2, TempStr3, TempStr4, TempStr5 As String
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim newfile As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim f1 As New StreamWriter(newfile)
        Dim rdr As New StreamReader(_sourceStream)

        Do While rdr.Peek > -1
            TempStr = rdr.ReadLine()

            If (TempStr = "    </ScheduleTCS>") Then
                Exit Do
            End If

            If InStr(TempStr, StartStr, vbTextCompare) And (InStr(TempStr, Trim(EndStr), vbTextCompare) = 0) Then
                f1.WriteLine(TempStr)
                TempStr = rdr.ReadLine()
                TempStr1 = TempStr
                TempStr = rdr.ReadLine()
                TempStr2 = TempStr
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    TempStr = rdr.ReadLine()
                    TempStr3 = TempStr
                    TempStr = rdr.ReadLine()
                    TempStr4 = TempStr
                End If
                ' The pre-2011 and 2014 branches never both apply, so TempStr3 and TempStr4 are
                ' not overwritten.
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    TempStr = rdr.ReadLine()
                    TempStr3 = TempStr
                    TempStr = rdr.ReadLine()
                    TempStr4 = TempStr
                    TempStr = rdr.ReadLine()
                    TempStr5 = TempStr
                End If
                Do Until InStr(TempStr, "</EmployerOrDeductorOrCollectDetl>", vbTextCompare)
                    TempStr = rdr.ReadLine()
                    f1.WriteLine(TempStr)
                Loop

                ' From 2018 the first held line is dropped when it is a DeductedYr equal to the
                ' year before GlYear.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    If Trim(TempStr1) = "<DeductedYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</DeductedYr>" Then
                        TempStr1 = ""
                    End If
                End If
                If Not TempStr1 = "" Then f1.WriteLine(TempStr1)

                f1.WriteLine(TempStr2)

                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    f1.WriteLine(TempStr3)
                    f1.WriteLine(TempStr4)
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    f1.WriteLine(TempStr3)
                    f1.WriteLine(TempStr4)
                    f1.WriteLine(TempStr5)
                End If
                TempStr = rdr.ReadLine()
                If InStr(TempStr, EndStr, vbTextCompare) Then
                    f1.WriteLine(TempStr)
                End If
            End If
        Loop
        rdr.Close()
        f1.Close()
    End Sub
    'modified on 04 sep 2011
    'On this date added 2 new tags on page no. 1 
    Private Sub edfunGeneral_Part(ByVal StartStr As String, ByVal EndStr As String)
        ' Reorders each PartA_GEN2 entry so that the AddressDetail block comes before the PAN line
        ' and the line after it. The StartStr line and the next one are copied straight through,
        ' plus two more from 2012 and a third more from 2013. The scan stops at the exact line "
        ' </PartA_GEN2>".
        Dim TempStr, TempStr1, TempStr2 As String

        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim newfile As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim f1 As New StreamWriter(newfile)
        Dim rdr As New StreamReader(_sourceStream)
        Dim SpacePanVal As String = ""
        Dim SpaceAddressVal As String = ""
        Dim SpaceNonResidentVal As String = ""
        Dim FoundAddress, FoundNonResident As Boolean
        Do While rdr.Peek > -1

            TempStr = rdr.ReadLine()


            If (TempStr = "    </PartA_GEN2>") Then
                Exit Do
            End If

            If InStr(TempStr, StartStr, vbTextCompare) And (InStr(TempStr, Trim(EndStr), vbTextCompare) = 0) Then

                ' Held values are reset for each entry so nothing from an earlier entry is written
                ' twice.
                TempStr1 = ""
                TempStr2 = ""
                SpaceNonResidentVal = ""

                f1.WriteLine(TempStr)

                TempStr = rdr.ReadLine()
                f1.WriteLine(TempStr)
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    TempStr = rdr.ReadLine()
                    f1.WriteLine(TempStr)

                    TempStr = rdr.ReadLine()
                    f1.WriteLine(TempStr)

                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then

                        TempStr = rdr.ReadLine()
                        f1.WriteLine(TempStr)
                    End If
                End If

                TempStr = rdr.ReadLine()


                ' Without a PAN line, the line just read is treated as the next field and TempStr1
                ' stays empty.
                If InStr(TempStr, "<PAN>", vbTextCompare) Then
                    TempStr1 = TempStr
                    TempStr = rdr.ReadLine()

                End If


                FoundAddress = False

                ' If the address block does not follow directly, that line is held in TempStr2 and
                ' written after the block.
                If Trim(TempStr) = "<AddressDetail>" Then
                    FoundAddress = True
                Else
                    TempStr2 = TempStr
                End If

                ' From 2012, unless the address block follows PAN directly, one more line is
                ' read and held in SpaceNonResidentVal, then written last after the address block.
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    If FoundAddress = False Then
                        TempStr = rdr.ReadLine()
                        SpaceNonResidentVal = TempStr
                    End If

                    ' The opening AddressDetail line is written only when FoundAddress is set.
                    ' Every line read after it is written, up to and including the first one
                    ' containing </AddressDetail>.
                    Do Until InStr(TempStr, "</AddressDetail>", vbTextCompare)
                        If Trim(TempStr) = "<AddressDetail>" And FoundAddress = True Then
                            f1.WriteLine(TempStr)
                        End If

                        TempStr = rdr.ReadLine()
                        f1.WriteLine(TempStr)

                    Loop

                Else
                    Do Until InStr(TempStr, "</AddressDetail>", vbTextCompare)
                        If Trim(TempStr) = "<AddressDetail>" And FoundAddress = True Then
                            f1.WriteLine(TempStr)
                        End If

                        TempStr = rdr.ReadLine()
                        f1.WriteLine(TempStr)
                    Loop

                End If



                ' Blank or whitespace-only held lines are skipped, so a missing PAN adds no empty
                ' line.
                If Not Trim(TempStr1) = "" Then f1.WriteLine(TempStr1)
                If Not Trim(TempStr2) = "" Then f1.WriteLine(TempStr2)
                If Not Trim(SpaceNonResidentVal) = "" Then f1.WriteLine(SpaceNonResidentVal)
                ' The line after the entry is written only if it contains EndStr.
                TempStr = rdr.ReadLine()
                If InStr(TempStr, EndStr, vbTextCompare) Then
                    f1.WriteLine(TempStr)
                End If
            End If
        Loop
        rdr.Close()
        f1.Close()
    End Sub

End Class
