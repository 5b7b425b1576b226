' Copies matched blocks of lines from the file at ClientPath into the file named ClientPath &
' "_Dup", reordering and renaming lines along the way. Each method skips source lines until one
' contains StartStr. It then walks a fixed line layout: some lines are copied straight through, a
' few fixed-position lines are held in locals and written back later, and AquisitCost/ImproveCost
' tags are renamed to Indexed or NoIndex forms in two sections. The three methods differ only in
' which lines they hold and where those lines are written back. Output is appended, so repeated
' calls build up in the same _Dup file.
Imports System.IO

Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the three lines that follow the two header lines and writes them back after the
    ''' no-index section.
    ''' </summary>
    Private Sub edfunGeneral_LT_2013(ByVal StartStr As String, ByVal EndStr As String)
        ' FileMode.Open throws if the source is missing, and FileMode.Append creates the _Dup file
        ' when absent. Each call replaces the _sourceStream field.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim wtr As New StreamWriter(fs1)
        Dim rdr As New StreamReader(_sourceStream)
        ' Peek returns -1 at end of stream. Lines read here that lack StartStr are discarded and
        ' never written.
        Do While rdr.Peek() > -1
            Dim buf As String = rdr.ReadLine()
            ' InStr returns a 1-based position or 0. CompareMethod.Text makes StartStr match
            ' regardless of case.
            If (InStr(buf, StartStr, CompareMethod.Text) <> 0) Then
                wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                ' These three lines are held rather than written, so they move from the top of the
                ' block to just after the no-index section.
                Dim SSTLine As String = buf
                buf = rdr.ReadLine()
                Dim BalLine As String = buf
                buf = rdr.ReadLine()
                Dim TotalLine As String = buf
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                ' The condition tests the line already written above, so if that line holds the
                ' closing slump-sale tag, the loop copies nothing more. Otherwise the closing-tag
                ' line is written inside the loop.
                Do While (InStr(buf, "</CapGainSlumpSale>", CompareMethod.Text) = 0) AndAlso rdr.Peek() > -1
                    buf = rdr.ReadLine()
                    wtr.WriteLine(buf)
                Loop
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                Dim OtherAssetNoProviso112Line As String = buf
                buf = rdr.ReadLine()
                Dim LandBldgTL263Line As String = buf
                buf = rdr.ReadLine()
                Dim TotalOtherAssetLine As String = buf
                ' The loop ends in two ways. A line with </OtherAssetNoProviso112> exits before
                ' being written. A line containing </DeductSec48> is written first and then stops
                ' the loop, because the condition is only checked after the write.
                Do While InStr(buf, "</DeductSec48>", CompareMethod.Text) = 0 AndAlso rdr.Peek() > -1
                    buf = rdr.ReadLine()
                    If InStr(buf, "</OtherAssetNoProviso112>", CompareMethod.Text) <> 0 Then Exit Do
                    ' Replace changes every occurrence, case-sensitively. For example,
                    ' "<AquisitCost>500</AquisitCost>" becomes
                    ' "<AquisitCostIndexed>500</AquisitCostIndexed>".
                    buf = Replace(buf, "AquisitCost", "AquisitCostIndexed")
                    buf = Replace(buf, "ImproveCost", "ImproveCostIndexed")
                    wtr.WriteLine(buf)
                Loop
                ' The three held lines stand in for the closing-tag line, which was read but not
                ' copied.
                wtr.WriteLine(OtherAssetNoProviso112Line)
                wtr.WriteLine(LandBldgTL263Line)
                wtr.WriteLine(TotalOtherAssetLine)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                Dim OtherAssetProviso112Line As String = buf
                buf = rdr.ReadLine()
                Dim OtherReceiptLine As String = buf
                buf = rdr.ReadLine()
                Dim TotalOtherAsset1Line As String = buf
                ' Unlike the indexed loop, this loop has no end-of-stream check, so it relies on
                ' the source reaching one of the two closing tags.
                Do While InStr(buf, "</DeductSec48>", CompareMethod.Text) = 0
                    buf = rdr.ReadLine()
                    If InStr(buf, "</OtherAssetProviso112>", CompareMethod.Text) <> 0 Then Exit Do
                    ' The same renaming applies, but with the NoIndex suffix, so the two sections
                    ' end up with distinct tag names.
                    buf = Replace(buf, "AquisitCost", "AquisitCostNoIndex")
                    buf = Replace(buf, "ImproveCost", "ImproveCostNoIndex")
                    wtr.WriteLine(buf)
                Loop
                wtr.WriteLine(OtherAssetProviso112Line)
                wtr.WriteLine(OtherReceiptLine)
                wtr.WriteLine(TotalOtherAsset1Line)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                ' The three lines held at the start of the block are written here, after one more
                ' copied line.
                wtr.WriteLine(SSTLine)
                wtr.WriteLine(BalLine)
                wtr.WriteLine(TotalLine)
                buf = rdr.ReadLine()
                ' The line after the block is written only if it contains EndStr; otherwise it is
                ' dropped. Either way it is not checked for StartStr, because the outer loop reads
                ' a fresh line.
                If (InStr(buf, EndStr, CompareMethod.Text) <> 0) Then
                    wtr.WriteLine(buf)
                End If
            End If
        Loop
        ' Closing the reader and the writer also closes their underlying streams, and closing the
        ' writer flushes the buffered output to the _Dup file.
        rdr.Close()
        wtr.Close()
    End Sub
    ''' <summary>
    ''' Holds four lines after the header and writes them at the very end of the block. It also
    ''' holds three lines before the no-index section and writes them after it.
    ''' </summary>
    Private Sub edfunGeneral_LT_2012(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim wtr As New StreamWriter(fs1)
        Dim rdr As New StreamReader(_sourceStream)
        Do While rdr.Peek() > -1
            Dim buf As String = rdr.ReadLine()
            If (InStr(buf, StartStr, CompareMethod.Text) <> 0) Then
                wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                Dim OtherAssetNoProviso112Line As String = buf
                buf = rdr.ReadLine()
                Dim LandBldgTL263Line As String = buf
                buf = rdr.ReadLine()
                Dim TotalOtherAssetLine As String = buf
                buf = rdr.ReadLine()
                Dim TotalLine As String = buf
                ' The first test uses TotalLine, the fourth held line. Copying stops at the line
                ' containing </CapGainSlumpSale>, which is written.
                Do While (InStr(buf, "</CapGainSlumpSale>", CompareMethod.Text) = 0)
                    buf = rdr.ReadLine()
                    wtr.WriteLine(buf)
                Loop
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                Dim OtherAssetProviso112Line As String = buf
                buf = rdr.ReadLine()
                Dim OtherReceiptLine As String = buf
                buf = rdr.ReadLine()
                Dim TotalOtherAsset1Line As String = buf
                ' This loop tests TotalOtherAsset1Line first, so a closing DeductSec48 tag on that
                ' held line skips the indexed section entirely.
                Do While InStr(buf, "</DeductSec48>", CompareMethod.Text) = 0
                    buf = rdr.ReadLine()
                    If InStr(buf, "</OtherAssetNoProviso112>", CompareMethod.Text) <> 0 Then Exit Do
                    buf = Replace(buf, "AquisitCost", "AquisitCostIndexed")
                    buf = Replace(buf, "ImproveCost", "ImproveCostIndexed")
                    wtr.WriteLine(buf)
                Loop
                wtr.WriteLine(OtherAssetProviso112Line)
                wtr.WriteLine(OtherReceiptLine)
                wtr.WriteLine(TotalOtherAsset1Line)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                ' These three lines are held and written back after the no-index section, ahead of
                ' the lines held at the block start.
                Dim PassCapGain10AcqLine As String = buf
                buf = rdr.ReadLine()
                Dim PassCapGain20AcqLine As String = buf
                buf = rdr.ReadLine()
                Dim PassCapGain30AcqLine As String = buf
                Do While InStr(buf, "</DeductSec48>", CompareMethod.Text) = 0
                    buf = rdr.ReadLine()
                    If InStr(buf, "</OtherAssetProviso112>", CompareMethod.Text) <> 0 Then Exit Do
                    buf = Replace(buf, "AquisitCost", "AquisitCostNoIndex")
                    buf = Replace(buf, "ImproveCost", "ImproveCostNoIndex")
                    wtr.WriteLine(buf)
                Loop
                wtr.WriteLine(PassCapGain10AcqLine)
                wtr.WriteLine(PassCapGain20AcqLine)
                wtr.WriteLine(PassCapGain30AcqLine)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                ' The four lines held since the header are written here, after the no-index
                ' section and one copied line, just before the EndStr check.
                wtr.WriteLine(OtherAssetNoProviso112Line)
                wtr.WriteLine(LandBldgTL263Line)
                wtr.WriteLine(TotalOtherAssetLine)
                wtr.WriteLine(TotalLine)
                buf = rdr.ReadLine()
                If (InStr(buf, EndStr, CompareMethod.Text) <> 0) Then
                    wtr.WriteLine(buf)
                End If
            End If
        Loop
        rdr.Close()
        wtr.Close()
    End Sub

    ''' <summary>
    ''' Holds only two lines at the block start and, unlike the other two methods, writes no total
    ''' line before the EndStr check.
    ''' </summary>
    Private Sub edfunGeneral_LT(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim wtr As New StreamWriter(fs1)
        Dim rdr As New StreamReader(_sourceStream)
        Do While rdr.Peek() > -1
            Dim buf As String = rdr.ReadLine()
            If (InStr(buf, StartStr, CompareMethod.Text) <> 0) Then
                wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                Dim OtherAssetNoProviso112Line As String = buf
                buf = rdr.ReadLine()
                Dim LandBldgTL263Line As String = buf
                ' The first test uses LandBldgTL263Line. If that line already holds the closing
                ' slump-sale tag, nothing is copied.
                Do While (InStr(buf, "</CapGainSlumpSale>", CompareMethod.Text) = 0)
                    buf = rdr.ReadLine()
                    wtr.WriteLine(buf)
                Loop
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                Dim OtherAssetProviso112Line As String = buf
                buf = rdr.ReadLine()
                Dim OtherReceiptLine As String = buf
                buf = rdr.ReadLine()
                Dim TotalOtherAsset1Line As String = buf
                Do While InStr(buf, "</DeductSec48>", CompareMethod.Text) = 0
                    buf = rdr.ReadLine()
                    If InStr(buf, "</OtherAssetNoProviso112>", CompareMethod.Text) <> 0 Then Exit Do
                    buf = Replace(buf, "AquisitCost", "AquisitCostIndexed")
                    buf = Replace(buf, "ImproveCost", "ImproveCostIndexed")
                    wtr.WriteLine(buf)
                Loop
                wtr.WriteLine(OtherAssetProviso112Line)
                wtr.WriteLine(OtherReceiptLine)
                wtr.WriteLine(TotalOtherAsset1Line)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                buf = rdr.ReadLine()
                ' These lines are held until the no-index section has been copied and are written
                ' back in the same order.
                Dim PassCapGain10AcqLine As String = buf
                buf = rdr.ReadLine()
                Dim PassCapGain20AcqLine As String = buf
                buf = rdr.ReadLine()
                Dim PassCapGain30AcqLine As String = buf
                Do While InStr(buf, "</DeductSec48>", CompareMethod.Text) = 0
                    buf = rdr.ReadLine()
                    If InStr(buf, "</OtherAssetProviso112>", CompareMethod.Text) <> 0 Then Exit Do
                    buf = Replace(buf, "AquisitCost", "AquisitCostNoIndex")
                    buf = Replace(buf, "ImproveCost", "ImproveCostNoIndex")
                    wtr.WriteLine(buf)
                Loop
                wtr.WriteLine(PassCapGain10AcqLine)
                wtr.WriteLine(PassCapGain20AcqLine)
                wtr.WriteLine(PassCapGain30AcqLine)
                buf = rdr.ReadLine() : wtr.WriteLine(buf)
                ' The two lines held at the block start end up after the no-index section and its
                ' following line.
                wtr.WriteLine(OtherAssetNoProviso112Line)
                wtr.WriteLine(LandBldgTL263Line)
                buf = rdr.ReadLine()
                ' A non-matching line here is dropped, as in the other two methods.
                If (InStr(buf, EndStr, CompareMethod.Text) <> 0) Then
                    wtr.WriteLine(buf)
                End If
            End If
        Loop
        rdr.Close()
        wtr.Close()
    End Sub

End Class
