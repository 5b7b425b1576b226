' Rewrites XML-like schedule blocks, line by line, from the file at ClientPath into a file named
' ClientPath plus "_Dup", moving and renaming child-element lines inside each block. Each method
' rereads the source from the top through the shared _sourceStream field and opens the output in
' Append mode, so the output builds up block by block in the order the methods are called. Each
' method waits for a line containing StartStr, ignoring case, holds a fixed number of the lines
' after it, copies the lines up to a known closing tag, and writes the held lines after that tag.
' After a block, the next line is written only if it contains EndStr. Lines outside matched blocks
' are never copied, and several methods apply extra steps only when the year taken from the first
' four characters of Glyear passes a threshold.
Imports System.IO

Partial Public Class frmZALVERIX3
    Inherits Form

    ''' <summary>
    ''' Handles blocks until the exact line "    &lt;/ScheduleHP&gt;". The output order is: the
    ''' start line, the first held line, the address block, the second and third held lines, the
    ''' lines up to &lt;Rentdetails&gt; without any empty &lt;PAN_CoOwner /&gt; element, then the
    ''' fourth, fifth and sixth held lines, and finally the Rentdetails block. Any held line that is
    ''' blank after trimming is left out.
    ''' </summary>
    Private Sub edfunGeneral_H_2012(ByVal StartStr As String, ByVal EndStr As String)
        ' The reader wraps the shared _sourceStream field, so every call reads ClientPath from the
        ' start. Append mode keeps whatever earlier calls wrote to the _Dup file.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs2)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim i As Integer
        Dim TdsCerti As String = ""
        Dim TDsName As String = ""
        Dim TdsTaxDeduct As String = ""
        Dim TdsTaxDeposit As String = ""
        Dim TdsAmountOut As String = ""
        Dim TdsAddress As String = ""
        Dim Check As Boolean = False
        While sr.Peek() > -1   '  End of file
            str = sr.ReadLine()
            ' The match includes four spaces of indentation, so a closing tag with different
            ' indentation won't stop the scan, which then runs to end of file.
            If str = "    </ScheduleHP>" Then Exit While
            ' InStr returns a 1-based position or 0, and VB treats any non-zero position as True,
            ' so StartStr matches anywhere in the line.
            If InStr(str, StartStr, CompareMethod.Text) Then
                ' TdsAddress is assigned only when the sixth line isn't <AddressDetail>. Without
                ' this reset, an address line from an earlier block would be written again.
                TdsCerti = ""
                TDsName = ""
                TdsTaxDeduct = ""
                TdsTaxDeposit = ""
                TdsAmountOut = ""
                TdsAddress = ""
                sw.WriteLine(str)
                str = sr.ReadLine()
                TdsCerti = str
                str = sr.ReadLine()
                TDsName = str
                str = sr.ReadLine()
                TdsTaxDeduct = str
                str = sr.ReadLine()
                TdsTaxDeposit = str
                str = sr.ReadLine()
                TdsAmountOut = str
                str = sr.ReadLine()
                Check = False
                ' When the sixth line opens the address block, Check lets the loop below write
                ' that opening tag. Otherwise the sixth line is held and written just before the
                ' Rentdetails block.
                If Trim(str) = "<AddressDetail>" Then Check = True Else TdsAddress = str
                If Trim(TdsCerti) <> "" Then sw.WriteLine(TdsCerti)
                ' The loop reads and writes before it tests again, so the </AddressDetail> line
                ' itself is written. The opening tag is written only on the first pass, while str
                ' still holds it.
                While InStr(str, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(str) = "<AddressDetail>" And Check = True Then sw.WriteLine(str)
                    str = sr.ReadLine()
                    sw.WriteLine(str)
                End While
                If Trim(TDsName) <> "" Then sw.WriteLine(TDsName)
                If Trim(TdsTaxDeduct) <> "" Then sw.WriteLine(TdsTaxDeduct)
                str = sr.ReadLine()
                ' The <Rentdetails> line stays in str and is written by the next loop, after the
                ' held values.
                While InStr(str, "<Rentdetails>", CompareMethod.Text) = 0
                    If Trim(str) <> "<PAN_CoOwner />" Then sw.WriteLine(str)
                    str = sr.ReadLine()
                End While

                If Trim(TdsTaxDeposit) <> "" Then sw.WriteLine(TdsTaxDeposit)
                If Trim(TdsAmountOut) <> "" Then sw.WriteLine(TdsAmountOut)
                If Trim(TdsAddress) <> "" Then sw.WriteLine(TdsAddress)

                ' The loop stops with the closing tag still in str, and the line after the loop
                ' writes it.
                While InStr(str, "</Rentdetails>", CompareMethod.Text) = 0
                    sw.WriteLine(str)
                    str = sr.ReadLine()
                End While
                sw.WriteLine(str)

                ' A line without EndStr is discarded, and the outer scan goes back to looking for
                ' StartStr.
                str = sr.ReadLine()
                If InStr(str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(str)
                End If
                i = 1
            End If
        End While
        ' Closing the reader also closes _sourceStream. Closing the writer flushes the buffered
        ' lines to the _Dup file.
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Handles blocks until the exact line "    &lt;/ScheduleIT&gt;". The four lines after the
    ''' start line are held. Below 2011, the lines up to and including &lt;/NameOfBankAndBranch&gt;
    ''' are copied first, so the held lines end up after them. From 2011 on, the held lines are
    ''' written straight back in their original order.
    ''' </summary>
    Private Sub edfunGeneral_IT(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs2)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        While sr.Peek() > -1   ' End of file
            str = sr.ReadLine()
            If str = "    </ScheduleIT>" Then Exit While
            If InStr(str, StartStr, CompareMethod.Text) Then
                sw.WriteLine(str)
                str = sr.ReadLine()
                Dim TdsCerti As String = str
                str = sr.ReadLine()
                Dim TDsName As String = str
                str = sr.ReadLine()
                Dim TdsTaxDeduct As String = str
                str = sr.ReadLine()
                Dim TdsTaxDeposit As String = str
                ' Val reads the leading digits of the first four characters of Glyear. For
                ' example, a Glyear starting "2010" gives 2010 and takes this branch.
                If Val(Mid(Glyear, 1, 4)) < 2011 Then
                    ' The first test sees the fourth held line. If that line already holds the
                    ' closing tag, nothing is copied.
                    While InStr(str, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                        str = sr.ReadLine()
                        sw.WriteLine(str)
                    End While
                End If
                sw.WriteLine(TdsCerti)
                sw.WriteLine(TDsName)
                sw.WriteLine(TdsTaxDeduct)
                sw.WriteLine(TdsTaxDeposit)
                ' From 2011 on, any line here that lacks EndStr is discarded, so the block must
                ' hold exactly four child lines.
                str = sr.ReadLine()
                If InStr(str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(str)
                End If
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Handles blocks until "    &lt;/ScheduleTDS1&gt;". The two lines after the start line are
    ''' held, or five lines when the year is below 2011. The lines up to and including
    ''' &lt;/EmployerOrDeductorOrCollectDetl&gt; are copied, and the held lines are written after
    ''' them.
    ''' </summary>
    Private Sub edfunGeneral_TDS1(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs2)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim Certi As String
        Dim Name As String
        Dim Address As String
        Dim TaxDeduct As String
        Dim TaxDeposit As String
        While sr.Peek() > -1   ' End of file
            str = sr.ReadLine()
            If str = "    </ScheduleTDS1>" Then Exit While
            ' The And is bitwise: the Boolean from "= 0" becomes -1 when True, and 0 when False.
            ' For example, position 5 And -1 gives 5, which is True, while 5 And 0 gives 0. A line
            ' that also contains the trimmed EndStr is therefore not taken as a block start.
            If InStr(str, StartStr, CompareMethod.Text) And InStr(str, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(str)
                str = sr.ReadLine()
                Certi = str
                str = sr.ReadLine()
                Name = str
                ' Address, TaxDeduct and TaxDeposit are set only in this branch, and the matching
                ' year test below guards where they are written, so the two tests must stay the
                ' same.
                If Val(Mid(Glyear, 1, 4)) < 2011 Then
                    str = sr.ReadLine()
                    Address = str
                    str = sr.ReadLine()
                    TaxDeduct = str
                    str = sr.ReadLine()
                    TaxDeposit = str
                End If
                ' The test first sees the last held line, so copying starts with the line after it
                ' and ends with the closing tag.
                While InStr(str, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    str = sr.ReadLine()
                    sw.WriteLine(str)
                End While

                sw.WriteLine(Certi)
                sw.WriteLine(Name)
                If Val(Mid(Glyear, 1, 4)) < 2011 Then
                    sw.WriteLine(Address)
                    sw.WriteLine(TaxDeduct)
                    sw.WriteLine(TaxDeposit)
                End If
                str = sr.ReadLine()
                If InStr(str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(str)
                End If
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Unlike the other methods, this one ends the whole scan after the first block whose next line
    ''' contains EndStr. Inside the block, the first child line is held and written after
    ''' &lt;/TotalBFLossSetOff&gt;, and lines for five tags are dropped. Every kept line has IncCYLA
    ''' renamed to IncBFLA, and from 2019 on two zero-valued rate blocks are inserted.
    ''' </summary>
    Private Sub edfunGeneral_BFLA(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs2)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim HoldStr As String
        ' Ot records that <OthSrcExclRaceHorse> has been seen and that the next zero-valued
        ' BFlossPrevYrUndSameHeadSetoff line has not yet been dropped. It keeps its value across
        ' passes of the loop.
        Dim Ot As Boolean = False
        While sr.Peek() > -1   ' End of file
            str = sr.ReadLine()
            If InStr(str, StartStr, CompareMethod.Text) Then
                sw.WriteLine(str)
                str = sr.ReadLine()
                HoldStr = str
                ' The loop reads, then writes, so the </TotalBFLossSetOff> line reaches the output
                ' before HoldStr does.
                While InStr(str, "</TotalBFLossSetOff>", CompareMethod.Text) = 0
                    str = sr.ReadLine()
                    ' These patterns include the closing '>', so <IncOfCurYrAfterSetOff> does not
                    ' match <IncOfCurYrAfterSetOffBFLosses>. The empty branches drop the matching
                    ' line.
                    If InStr(str, "<IncOfCurYrUnderThatHead>", CompareMethod.Text) Then

                    ElseIf InStr(str, "<HPlossCurYrSetoff>", CompareMethod.Text) Then

                    ElseIf InStr(str, "<BusLossSetoff>", CompareMethod.Text) Then

                    ElseIf InStr(str, "<OthSrcLossNoRaceHorseSetoff>", CompareMethod.Text) Then

                    ElseIf InStr(str, "<IncOfCurYrAfterSetOff>", CompareMethod.Text) Then

                    Else
                        ' Example, from 2018 on: once Ot is set, a later line
                        ' "<BFlossPrevYrUndSameHeadSetoff>0</BFlossPrevYrUndSameHeadSetoff>" is
                        ' blanked and Ot is cleared. A value such as 5 is kept and leaves Ot set.
                        If Val(Mid(Glyear, 1, 4)) >= 2018 And Trim(str) = "<OthSrcExclRaceHorse>" Then Ot = True
                        If Val(Mid(Glyear, 1, 4)) >= 2018 And Trim(str) = "<BFlossPrevYrUndSameHeadSetoff>0</BFlossPrevYrUndSameHeadSetoff>" And Ot = True Then
                            str = ""
                            Ot = False
                        End If
                        ' Blanked lines produce no output. Replace is case-sensitive and renames
                        ' both tags, so <IncCYLA> and </IncCYLA> become <IncBFLA> and </IncBFLA>.
                        If str <> "" Then
                            sw.WriteLine(Replace(str, "IncCYLA", "IncBFLA"))
                        End If
                        ' Each inserted block follows the line that holds its sibling's closing
                        ' tag.
                        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            If InStr(str, "</LTCG20Per>", CompareMethod.Text) Then
                                sw.WriteLine("<LTCGDTAARate>")
                                sw.WriteLine("<IncBFLA>")
                                sw.WriteLine("<IncOfCurYrUndHeadFromCYLA>0</IncOfCurYrUndHeadFromCYLA>")
                                sw.WriteLine("<BFlossPrevYrUndSameHeadSetoff>0</BFlossPrevYrUndSameHeadSetoff>")
                                sw.WriteLine("<IncOfCurYrAfterSetOffBFLosses>0</IncOfCurYrAfterSetOffBFLosses>")
                                sw.WriteLine("</IncBFLA>")
                                sw.WriteLine("</LTCGDTAARate>")
                            End If
                            If InStr(str, "</STCGAppRate>", CompareMethod.Text) Then
                                sw.WriteLine("<STCGDTAARate>")
                                sw.WriteLine("<IncBFLA>")
                                sw.WriteLine("<IncOfCurYrUndHeadFromCYLA>0</IncOfCurYrUndHeadFromCYLA>")
                                sw.WriteLine("<BFlossPrevYrUndSameHeadSetoff>0</BFlossPrevYrUndSameHeadSetoff>")
                                sw.WriteLine("<IncOfCurYrAfterSetOffBFLosses>0</IncOfCurYrAfterSetOffBFLosses>")
                                sw.WriteLine("</IncBFLA>")
                                sw.WriteLine("</STCGDTAARate>")
                            End If
                        End If
                    End If
                End While
                ' HoldStr is the line that came right after the start line.
                sw.WriteLine(HoldStr)
                str = sr.ReadLine()
                ' Exit While stops the outer scan, so later blocks are not processed. A line
                ' without EndStr is dropped instead, and the scan goes on.
                If InStr(str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(str)
                    Exit While
                End If
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Handles blocks until "    &lt;/ScheduleTDS2&gt;". The start line's next two lines are held,
    ''' or four in every year except 2011, and they are written after
    ''' &lt;/EmployerOrDeductorOrCollectDetl&gt;.
    ''' </summary>
    Private Sub edfunGeneral_TDS2(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs2)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim Certi As String = ""
        Dim Name As String = ""
        Dim Address As String = ""
        Dim TaxDeduct As String = ""
        Dim TaxDeposit As String = ""
        While sr.Peek() > -1   ' End of file
            str = sr.ReadLine()
            If str = "    </ScheduleTDS2>" Then Exit While
            ' Uses the same start test as edfunGeneral_TDS1: the line must contain StartStr but
            ' not the trimmed EndStr.
            If InStr(str, StartStr, CompareMethod.Text) And InStr(str, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(str)
                str = sr.ReadLine()
                Certi = str   ''<UniqueTDSCerNo />
                str = sr.ReadLine()
                Name = str
                ' Val yields a whole year, so this test fails only for 2011. For example, 2012
                ' holds four lines, while 2011 holds two.
                If Val(Mid(Glyear, 1, 4)) < 2011 Or Val(Mid(Glyear, 1, 4)) >= 2012 Then
                    str = sr.ReadLine()
                    Address = str
                    str = sr.ReadLine()
                    TaxDeduct = str
                End If
                ' The first pass tests the last held line, and the copy includes the closing tag.
                While InStr(str, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    str = sr.ReadLine()
                    sw.WriteLine(str)
                End While
                ' An empty certificate element is dropped. Any other first held line is written
                ' back.
                If Trim(Certi) <> "<UniqueTDSCerNo />" Then sw.WriteLine(Certi)
                sw.WriteLine(Name)
                ' This test must match the one above, so that in 2011 the empty Address and
                ' TaxDeduct values are not written as blank lines.
                If Val(Mid(Glyear, 1, 4)) < 2011 Or Val(Mid(Glyear, 1, 4)) >= 2012 Then
                    sw.WriteLine(Address)
                    sw.WriteLine(TaxDeduct)
                End If
                str = sr.ReadLine()
                If InStr(str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(str)
                End If
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Processes every matching block through to end of file; there is no stop at a schedule's
    ''' closing tag. The two lines after the start line are held and written near the end. In
    ''' between, two DeductSec48 sections have their leading three lines, then four lines, held and
    ''' moved after their &lt;/DeductSec48&gt; line. The line counts are fixed, so the block's
    ''' layout must match them.
    ''' </summary>
    Private Sub edfunGeneral_ST_2013(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs2)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim Certi As String
        Dim Name As String
        While sr.Peek() > -1   ' End of file
            str = sr.ReadLine()
            If InStr(str, StartStr, CompareMethod.Text) Then
                sw.WriteLine(str)
                str = sr.ReadLine()
                Certi = str
                str = sr.ReadLine()
                Name = str
                ' These six lines are copied unchanged and in place.
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                ' SecD, SecD1 and SecD2 are reused for the second section, so the first section's
                ' values must be written before they are reassigned.
                Dim SecD As String = str
                str = sr.ReadLine()
                Dim SecD1 As String = str
                str = sr.ReadLine()
                Dim SecD2 As String = str
                ' The test first sees SecD2, and the copy then runs through the </DeductSec48>
                ' line.
                While InStr(str, "</DeductSec48>", CompareMethod.Text) = 0
                    str = sr.ReadLine()
                    sw.WriteLine(str)
                End While
                sw.WriteLine(SecD)   ''<DeductSec48>
                sw.WriteLine(SecD1)   ''<DeductSec48>
                sw.WriteLine(SecD2)   ''<DeductSec48>
                ' Three lines between the sections are copied as they are.
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                ' This section holds four lines, not three.
                SecD = str
                str = sr.ReadLine()
                SecD1 = str
                str = sr.ReadLine()
                SecD2 = str
                str = sr.ReadLine()
                Dim SecD3 As String = str
                While InStr(str, "</DeductSec48>", CompareMethod.Text) = 0
                    str = sr.ReadLine()
                    sw.WriteLine(str)
                End While
                sw.WriteLine(SecD)   ''<DeductSec48>
                sw.WriteLine(SecD1)   ''<DeductSec48>
                sw.WriteLine(SecD2)   ''<DeductSec48>
                sw.WriteLine(SecD3)   ''<DeductSec48>
                ' One line after the second section is copied before the two lines held at the
                ' block start are added.
                str = sr.ReadLine()
                sw.WriteLine(str)
                sw.WriteLine(Certi)   ''TAN
                sw.WriteLine(Name)   ''Name
                str = sr.ReadLine()
                If InStr(str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(str)
                End If
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Processes every matching block. It copies one line, holds three, and copies two more. In
    ''' each of two sections it then holds three lines, copies the section's remaining lines with
    ''' the cost tags renamed, and writes the held lines after them. The three lines held at the
    ''' start are written at the end.
    ''' </summary>
    Private Sub edfunGeneral_LT_2013(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs2)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim Certi As String
        Dim Name As String
        Dim Pan As String
        While sr.Peek() > -1   ' End of file
            str = sr.ReadLine()
            If InStr(str, StartStr, CompareMethod.Text) Then
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                Certi = str
                str = sr.ReadLine()
                Name = str
                str = sr.ReadLine()
                Pan = str
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                Dim SecA As String = str
                str = sr.ReadLine()
                Dim SecA1 As String = str
                str = sr.ReadLine()
                Dim SecA2 As String = str
                ' The loop ends either at </DeductSec48>, which is written, or at
                ' </OtherAssetNoProviso112>, which is not. For example,
                ' "<AquisitCost>100</AquisitCost>" becomes
                ' "<AquisitCostIndexed>100</AquisitCostIndexed>".
                While InStr(str, "</DeductSec48>", CompareMethod.Text) = 0
                    str = sr.ReadLine()
                    If InStr(str, "</OtherAssetNoProviso112>", CompareMethod.Text) Then Exit While
                    str = Replace(str, "AquisitCost", "AquisitCostIndexed")
                    str = Replace(str, "ImproveCost", "ImproveCostIndexed")
                    sw.WriteLine(str)
                End While
                sw.WriteLine(SecA)   ''<DeductSec48>
                sw.WriteLine(SecA1)   ''<DeductSec48>
                sw.WriteLine(SecA2)   ''<DeductSec48>
                ' The three lines between the sections are copied unchanged.
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                Dim SecB As String = str
                str = sr.ReadLine()
                Dim SecB1 As String = str
                str = sr.ReadLine()
                Dim SecB2 As String = str
                ' Works like the first section, but stops at </OtherAssetProviso112> and renames
                ' the tags to their NoIndex forms.
                While InStr(str, "</DeductSec48>", CompareMethod.Text) = 0
                    str = sr.ReadLine()
                    If InStr(str, "</OtherAssetProviso112>", CompareMethod.Text) Then Exit While
                    str = Replace(str, "AquisitCost", "AquisitCostNoIndex")
                    str = Replace(str, "ImproveCost", "ImproveCostNoIndex")
                    sw.WriteLine(str)
                End While
                sw.WriteLine(SecB)   ''<DeductSec48>
                sw.WriteLine(SecB1)   ''<DeductSec48>
                sw.WriteLine(SecB2)   ''<DeductSec48>
                str = sr.ReadLine()
                sw.WriteLine(str)
                sw.WriteLine(Certi)   ''TAN
                sw.WriteLine(Name)   ''Name
                sw.WriteLine(Pan)   ''Pan
                ' As in every method here, the line after the block is kept only if it contains
                ' EndStr.
                str = sr.ReadLine()
                If InStr(str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(str)
                End If
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Processes every matching block. After copying one line it holds four lines (Certi, Name,
    ''' SECA and SECA1) and copies two. It then holds four more, which are written after the
    ''' section's &lt;/DeductSec48&gt; line. Finally it copies one line and appends the first four
    ''' held lines in their original order.
    ''' </summary>
    Private Sub edfunGeneral_ST(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs2)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim Certi As String
        Dim Name As String
        While sr.Peek() > -1   ' End of file
            str = sr.ReadLine()
            If InStr(str, StartStr, CompareMethod.Text) Then
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                Certi = str
                str = sr.ReadLine()
                Name = str
                str = sr.ReadLine()
                Dim SECA As String = str
                str = sr.ReadLine()
                Dim SECA1 As String = str
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                Dim SECB As String = str
                str = sr.ReadLine()
                Dim SECB1 As String = str
                str = sr.ReadLine()
                Dim SECB2 As String = str
                str = sr.ReadLine()
                Dim SECB3 As String = str
                ' The test first sees SECB3, and copying then includes the closing tag.
                While InStr(str, "</DeductSec48>", CompareMethod.Text) = 0
                    str = sr.ReadLine()
                    sw.WriteLine(str)
                End While
                sw.WriteLine(SECB)   ''<DeductSec48>
                sw.WriteLine(SECB1)   ''<DeductSec48>
                sw.WriteLine(SECB2)   ''<DeductSec48>
                sw.WriteLine(SECB3)   ''<DeductSec48>
                str = sr.ReadLine()
                sw.WriteLine(str)
                sw.WriteLine(Certi)
                sw.WriteLine(Name)
                sw.WriteLine(SECA)
                sw.WriteLine(SECA1)
                str = sr.ReadLine()
                If InStr(str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(str)
                End If
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Follows the same layout as edfunGeneral_LT_2013 but holds only two lines at the start. One
    ''' line is copied, two are held and two copied, then two sections are rebuilt with renamed cost
    ''' tags, and the two held lines close the block.
    ''' </summary>
    Private Sub edfunGeneral_LT(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs2)
        Dim sr As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim Certi As String
        Dim Name As String
        While sr.Peek() > -1   ' End of file
            str = sr.ReadLine()
            If InStr(str, StartStr, CompareMethod.Text) Then
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                Certi = str
                str = sr.ReadLine()
                Name = str
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                Dim SecA As String = str
                str = sr.ReadLine()
                Dim SecA1 As String = str
                str = sr.ReadLine()
                Dim SecA2 As String = str
                While InStr(str, "</DeductSec48>", CompareMethod.Text) = 0
                    str = sr.ReadLine()
                    ' The </OtherAssetNoProviso112> line ends the copy and is not written.
                    If InStr(str, "</OtherAssetNoProviso112>", CompareMethod.Text) Then Exit While
                    str = Replace(str, "AquisitCost", "AquisitCostIndexed")
                    str = Replace(str, "ImproveCost", "ImproveCostIndexed")
                    sw.WriteLine(str)
                End While
                sw.WriteLine(SecA)   ''<DeductSec48>
                sw.WriteLine(SecA1)   ''<DeductSec48>
                sw.WriteLine(SecA2)   ''<DeductSec48>
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                sw.WriteLine(str)
                str = sr.ReadLine()
                Dim SecB As String = str
                str = sr.ReadLine()
                Dim SecB1 As String = str
                str = sr.ReadLine()
                Dim SecB2 As String = str
                While InStr(str, "</DeductSec48>", CompareMethod.Text) = 0
                    str = sr.ReadLine()
                    ' The </OtherAssetProviso112> line likewise ends the copy without being
                    ' written.
                    If InStr(str, "</OtherAssetProviso112>", CompareMethod.Text) Then Exit While
                    str = Replace(str, "AquisitCost", "AquisitCostNoIndex")
                    str = Replace(str, "ImproveCost", "ImproveCostNoIndex")
                    sw.WriteLine(str)
                End While
                sw.WriteLine(SecB)   ''<DeductSec48>
                sw.WriteLine(SecB1)   ''<DeductSec48>
                sw.WriteLine(SecB2)   ''<DeductSec48>
                str = sr.ReadLine()
                sw.WriteLine(str)
                sw.WriteLine(Certi)
                sw.WriteLine(Name)
                ' If this line lacks EndStr it is discarded, and the scan continues looking for
                ' StartStr.
                str = sr.ReadLine()
                If InStr(str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(str)
                End If
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

End Class
