' Rewrites fixed-layout blocks of the text file at ClientPath line by line and appends the result
' to a companion file named ClientPath & "_Dup". Each block method scans for a line containing a
' start string and copies it. It then holds certain following lines in locals and writes them back
' later at fixed positions, past section ends marked by closing tags such as </CapGainSlumpSale>
' and </DeductSec48>; some methods also rename cost tags along the way. Lines outside matched
' blocks are not copied, so the output is built by calling these methods, edfunGeneral_1 and
' edfunGeneral_WL in the order the lines should appear. Each method opens both files itself, keeps
' the source stream in the shared field fs, and closes both streams before returning.
Option Strict Off
Option Explicit On

Imports System
Imports VB = Microsoft.VisualBasic
Imports System.IO

Imports System.Drawing.Image
Imports System.Drawing.Drawing2D
Imports System.Drawing.Graphics
Imports System.Drawing.Printing
Imports ADODB

Partial Public Class frmZALVERIX7
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reorders a long-term block. The four lines after the start line are held, copying runs
    ''' through &lt;/CapGainSlumpSale&gt;, and the held lines reappear at later fixed points. The
    ''' two cost sections are copied with renamed tags, and two total lines are inserted before the
    ''' end line.
    ''' </summary>
    Private Sub edfunGeneral_LT_2013(ByVal StartStr As String, ByVal EndStr As String)
        Dim PrevLTCG1 As String
        Dim PrevLTCG2 As String
        Dim strLine As String

        ' The reader wraps the shared field fs, so closing Read1 at the end also closes this
        ' stream and lets a later call open ClientPath again.
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)

        ' FileMode.Append creates the _Dup file if it is missing and starts writing at its end, so
        ' each call adds after whatever earlier calls wrote.
        Dim NewFile As System.IO.FileStream = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)

        Dim Read1 As System.IO.StreamReader
        Dim w As System.IO.StreamWriter
        w = New System.IO.StreamWriter(NewFile)

        Read1 = New System.IO.StreamReader(fs)

        ' Peek returns -1 at end of stream. Only lines inside matched blocks are written, and
        ' every other line read here is dropped. Each later line containing StartStr starts
        ' another block.
        Do While Read1.Peek() > -1

            strLine = Read1.ReadLine()

            ' InStr returns a 1-based position or 0, and with Option Strict Off a nonzero position
            ' counts as True. CompareMethod.Text makes the match case-insensitive. An empty
            ' StartStr yields 1 and so matches every line.
            If InStr(strLine, StartStr, CompareMethod.Text) Then
                w.WriteLine(strLine)
                ' The next four lines are held rather than written and are emitted further down,
                ' so their output position differs from their input position. If the file ends
                ' inside a block, ReadLine returns Nothing and the matching WriteLine writes an
                ' empty line.
                strLine = Read1.ReadLine()
                PrevLTCG1 = strLine


                strLine = Read1.ReadLine()
                PrevLTCG2 = strLine

                strLine = Read1.ReadLine()
                Dim PrevLTCG5 As String
                PrevLTCG5 = strLine
                strLine = Read1.ReadLine()
                Dim PrevLTCG7 As String
                PrevLTCG7 = strLine
                strLine = Read1.ReadLine()
                ' The fifth line after the start is copied before the loop tests for the
                ' slump-sale end tag.
                w.WriteLine(strLine)

                ' The block must contain </CapGainSlumpSale>; this loop ends on that line, which
                ' it writes, or at the end of the file.
                Do While InStr(strLine, "</CapGainSlumpSale>", CompareMethod.Text) = 0 AndAlso Read1.Peek() > -1
                    strLine = Read1.ReadLine()
                    w.WriteLine(strLine)

                Loop

                ' The first held line is placed right after the </CapGainSlumpSale> line instead
                ' of in its original spot before it.
                w.WriteLine(PrevLTCG1)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                'Write 112 BeforeIndexation
                strLine = Read1.ReadLine()
                ' Three lines are held and written after the first cost section. The loop test
                ' starts with the third of them, so if that line already contains </DeductSec48>,
                ' the section is not copied at all.
                Dim PrevLTCGCol1 As String
                PrevLTCGCol1 = strLine
                strLine = Read1.ReadLine()
                Dim PrevLTCGCol1Exmt As String
                PrevLTCGCol1Exmt = strLine
                strLine = Read1.ReadLine()
                Dim PrevLTCGCol1NotExmt As String
                PrevLTCGCol1NotExmt = strLine

                Do While InStr(strLine, "</DeductSec48>", CompareMethod.Text) = 0 AndAlso Read1.Peek() > -1
                    strLine = Read1.ReadLine()
                    ' The </OtherAssetNoProviso112> line ends the section and is consumed without
                    ' being written. A line containing </DeductSec48> is written, renamed, and
                    ' then stops the loop.
                    If InStr(strLine, "</OtherAssetNoProviso112>", CompareMethod.Text) Then
                        Exit Do
                    Else
                        ' Replace compares case-sensitively here and changes every occurrence, so
                        ' opening and closing tags both change: <AquisitCost>500</AquisitCost>
                        ' becomes <AquisitCostIndexed>500</AquisitCostIndexed>.
                        strLine = VB.Replace(strLine, "AquisitCost", "AquisitCostIndexed")
                        strLine = VB.Replace(strLine, "ImproveCost", "ImproveCostIndexed")
                        w.WriteLine(strLine)
                    End If
                Loop
                w.WriteLine(PrevLTCGCol1)
                w.WriteLine(PrevLTCGCol1Exmt)
                w.WriteLine(PrevLTCGCol1NotExmt)
                'Write After
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                strLine = Read1.ReadLine()
                ' Applies the same holding pattern as the first section to the three lines before
                ' the second cost section.
                Dim PrevLTCGCol2 As String
                PrevLTCGCol2 = strLine

                'Write 112 AfterIndexation
                strLine = Read1.ReadLine()

                Dim PrevLTCGCol2Exmt As String
                PrevLTCGCol2Exmt = strLine

                strLine = Read1.ReadLine()
                Dim PrevLTCGCol2NotExmt As String
                PrevLTCGCol2NotExmt = strLine

                Do While InStr(strLine, "</DeductSec48>", CompareMethod.Text) = 0 AndAlso Read1.Peek() > -1
                    strLine = Read1.ReadLine()
                    ' Here the </OtherAssetProviso112> line ends the section and is dropped, and
                    ' the cost tags get the NoIndex suffix instead of Indexed.
                    If InStr(strLine, "</OtherAssetProviso112>", CompareMethod.Text) Then
                        Exit Do
                    Else
                        strLine = VB.Replace(strLine, "AquisitCost", "AquisitCostNoIndex")
                        strLine = VB.Replace(strLine, "ImproveCost", "ImproveCostNoIndex")
                        w.WriteLine(strLine)
                    End If
                Loop
                w.WriteLine(PrevLTCGCol2)
                w.WriteLine(PrevLTCGCol2Exmt)
                w.WriteLine(PrevLTCGCol2NotExmt)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                ' The remaining three lines held from the block start are written last, after one
                ' more copied line.
                w.WriteLine(PrevLTCG2)
                w.WriteLine(PrevLTCG5)
                w.WriteLine(PrevLTCG7)

                strLine = Read1.ReadLine()
                ' The totals are inserted only if this line contains EndStr; otherwise the line is
                ' dropped and scanning for StartStr resumes. TempNewCgain1 and TempNewCgain2 are
                ' written as they stand, ahead of the end line.
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    w.WriteLine("<TotalLTCGUS112Ex>" & TempNewCgain1 & "</TotalLTCGUS112Ex>")
                    w.WriteLine("<TotalLTCGUS112NotEx>" & TempNewCgain2 & "</TotalLTCGUS112NotEx>")
                    w.WriteLine(strLine)
                End If
            End If
        Loop
        ' Both streams are closed before returning so the next method can reopen the same files.
        ' Closing the writer also flushes its buffered lines to _Dup.
        Read1.Close()
        w.Close()

    End Sub

    ''' <summary>
    ''' Reorders a short-term block. Five lines after the start are held and thirteen are copied.
    ''' Then two to four lines around the first deduction section are held, depending on a
    ''' &lt;BalanceCG&gt; line and an opening &lt;DeductSec48&gt; line. A second section holds four
    ''' more lines, and the five opening lines are written last.
    ''' </summary>
    Private Sub edfunGeneral_ST_2013(ByVal StartStr As String, ByVal EndStr As String)
        Dim PrevSTCG1 As String
        Dim strLine As String

        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)

        Dim NewFile As System.IO.FileStream = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)

        Dim Read1 As System.IO.StreamReader
        Dim w As System.IO.StreamWriter
        w = New System.IO.StreamWriter(NewFile)

        Read1 = New System.IO.StreamReader(fs)
        Do While Read1.Peek() > -1

            strLine = Read1.ReadLine()

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                PrevSTCG1 = strLine
                strLine = Read1.ReadLine()
                Dim PrevSTCG3 As String
                PrevSTCG3 = strLine
                strLine = Read1.ReadLine()
                Dim PrevSTCG6 As String
                PrevSTCG6 = strLine
                strLine = Read1.ReadLine()
                Dim PrevSTCG8 As String
                PrevSTCG8 = strLine
                strLine = Read1.ReadLine()
                Dim PrevSTCG12 As String
                PrevSTCG12 = strLine
                strLine = Read1.ReadLine()
                ' These thirteen lines are copied in order as read, with no checks.
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                ' An empty string marks a slot as unused, and the reads below fill the slots in
                ' order, so a held line that is itself empty would be treated as unused.
                Dim PrevSTCG45 As String
                PrevSTCG45 = ""
                Dim PrevSTCG4P As String
                PrevSTCG4P = ""
                Dim PrevSTCG30 As String
                PrevSTCG30 = ""
                Dim PrevSTCG30P As String
                PrevSTCG30P = ""
                strLine = Read1.ReadLine()
                ' Trim ignores indentation. A line containing <BalanceCG> is held; any other line
                ' is written, and holding starts one line later.
                If InStr(Trim(strLine), "<BalanceCG>", CompareMethod.Text) Then
                    PrevSTCG45 = strLine

                Else

                    w.WriteLine(strLine)

                End If
                strLine = Read1.ReadLine()
                ' Example: for lines A, B, C, D where A is not <BalanceCG>, A is written and B, C,
                ' D fill PrevSTCG45, PrevSTCG4P and PrevSTCG30. If A is <BalanceCG>, then A, B, C
                ' fill those three slots and D goes to PrevSTCG30P.
                If PrevSTCG45 = "" Then
                    PrevSTCG45 = strLine

                Else
                    PrevSTCG4P = strLine

                End If

                strLine = Read1.ReadLine()
                If PrevSTCG4P = "" Then
                    PrevSTCG4P = strLine

                Else
                    PrevSTCG30 = strLine


                End If
                strLine = Read1.ReadLine()
                ' A line that is exactly <DeductSec48> after trimming is written instead of held,
                ' so only the lines read before it stay held.
                If Trim(strLine) = "<DeductSec48>" Then
                    w.WriteLine(strLine)
                Else
                    If PrevSTCG30 = "" Then
                        PrevSTCG30 = strLine
                    Else
                        PrevSTCG30P = strLine
                    End If
                End If

                ' The test starts with the last line read. An opening <DeductSec48> does not
                ' contain </DeductSec48>, so copying continues up to and including the closing
                ' tag.
                Do While InStr(strLine, "</DeductSec48>", CompareMethod.Text) = 0 AndAlso Read1.Peek() > -1
                    strLine = Read1.ReadLine()
                    w.WriteLine(strLine)

                Loop
                ' Held lines follow the section end. The last two slots are skipped while still
                ' empty, so unused slots add no blank lines.
                w.WriteLine(PrevSTCG45)
                w.WriteLine(PrevSTCG4P)
                If Not PrevSTCG30 = "" Then
                    w.WriteLine(PrevSTCG30)
                End If
                If Not PrevSTCG30P = "" Then
                    w.WriteLine(PrevSTCG30P)
                End If


                strLine = Read1.ReadLine()
                w.WriteLine(strLine)


                strLine = Read1.ReadLine()
                w.WriteLine(strLine)


                strLine = Read1.ReadLine()
                w.WriteLine(strLine)


                ' The four slots are reused for the four lines before the second section, and this
                ' time all four are held unconditionally.
                strLine = Read1.ReadLine()
                PrevSTCG45 = strLine

                strLine = Read1.ReadLine()
                PrevSTCG4P = strLine

                strLine = Read1.ReadLine()
                PrevSTCG30 = strLine

                strLine = Read1.ReadLine()
                PrevSTCG30P = strLine


                ' The loop starts from the fourth held line, so if that line already contains
                ' </DeductSec48>, nothing is copied here.
                Do While InStr(strLine, "</DeductSec48>", CompareMethod.Text) = 0 AndAlso Read1.Peek() > -1

                    strLine = Read1.ReadLine()
                    w.WriteLine(strLine)

                Loop

                w.WriteLine(PrevSTCG45)
                w.WriteLine(PrevSTCG4P)
                w.WriteLine(PrevSTCG30)
                w.WriteLine(PrevSTCG30P)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)


                ' The five lines held from the block start come after one copied line and before
                ' the end line.
                w.WriteLine(PrevSTCG1)
                w.WriteLine(PrevSTCG3)
                w.WriteLine(PrevSTCG6)
                w.WriteLine(PrevSTCG8)
                w.WriteLine(PrevSTCG12)

                strLine = Read1.ReadLine()
                ' The end line is written only if it contains EndStr; otherwise it is dropped and
                ' scanning resumes.
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    w.WriteLine(strLine)
                End If
            End If
        Loop
        Read1.Close()
        w.Close()
    End Sub

    ''' <summary>
    ''' Reorders a short-term block with a fixed layout. Six lines after the start are held, four
    ''' more are held before the deduction section, and all of them are written back at later fixed
    ''' points.
    ''' </summary>
    Private Sub edfunGeneral_ST(ByVal StartStr As String, ByVal EndStr As String)
        Dim PrevSTCG1 As String
        Dim PrevSTCG2 As String
        Dim strLine As String

        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)

        Dim NewFile As System.IO.FileStream = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)

        Dim Read1 As System.IO.StreamReader
        Dim w As System.IO.StreamWriter
        w = New System.IO.StreamWriter(NewFile)

        Read1 = New System.IO.StreamReader(fs)
        Do While Read1.Peek() > -1

            strLine = Read1.ReadLine()

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                PrevSTCG1 = strLine

                strLine = Read1.ReadLine()
                Dim PrevSTCG3 As String
                PrevSTCG3 = strLine
                strLine = Read1.ReadLine()
                Dim PrevSTCG6 As String
                PrevSTCG6 = strLine
                strLine = Read1.ReadLine()
                Dim PrevSTCG8 As String
                PrevSTCG8 = strLine
                strLine = Read1.ReadLine()
                Dim PrevSTCG12 As String
                PrevSTCG12 = strLine
                ' The sixth line is held but not written here. The loop tests it first, so if it
                ' contains </CapGainSlumpSale>, nothing is copied and the line reappears only near
                ' the block end.
                strLine = Read1.ReadLine()
                PrevSTCG2 = strLine

                Do While InStr(strLine, "</CapGainSlumpSale>", CompareMethod.Text) = 0 AndAlso Read1.Peek() > -1
                    strLine = Read1.ReadLine()
                    w.WriteLine(strLine)

                Loop

                ' The first held line goes right after the slump-sale section end.
                w.WriteLine(PrevSTCG1)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                ' Four lines are held, and the loop below tests from the fourth of them onward.
                strLine = Read1.ReadLine()
                Dim PrevSTCG30 As String
                PrevSTCG30 = strLine
                strLine = Read1.ReadLine()

                Dim PrevSTCG30P As String
                PrevSTCG30P = strLine
                strLine = Read1.ReadLine()

                Dim PrevSTCG55 As String
                PrevSTCG55 = strLine

                strLine = Read1.ReadLine()
                Dim PrevSTCG55P As String
                PrevSTCG55P = strLine

                Do While InStr(strLine, "</DeductSec48>", CompareMethod.Text) = 0 AndAlso Read1.Peek() > -1
                    strLine = Read1.ReadLine()
                    w.WriteLine(strLine)

                Loop

                ' The four held lines follow the </DeductSec48> line written by the loop.
                w.WriteLine(PrevSTCG30)
                w.WriteLine(PrevSTCG30P)
                w.WriteLine(PrevSTCG55)
                w.WriteLine(PrevSTCG55P)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)


                ' The other five held lines, including the sixth line read at the start, come
                ' after one more copied line.
                w.WriteLine(PrevSTCG3)
                w.WriteLine(PrevSTCG6)
                w.WriteLine(PrevSTCG8)
                w.WriteLine(PrevSTCG12)
                w.WriteLine(PrevSTCG2)

                strLine = Read1.ReadLine()
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    w.WriteLine(strLine)
                End If
            End If
        Loop
        Read1.Close()
        w.Close()
    End Sub
    ''' <summary>
    ''' Long-term variant with three held opening lines and no inserted totals. Its two cost
    ''' sections are renamed the same way as in edfunGeneral_LT_2013.
    ''' </summary>
    Private Sub edfunGeneral_LT(ByVal StartStr As String, ByVal EndStr As String)
        Dim PrevLTCG1 As String
        Dim PrevLTCG2 As String
        Dim strLine As String

        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)

        Dim NewFile As System.IO.FileStream = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)

        Dim Read1 As System.IO.StreamReader
        Dim w As System.IO.StreamWriter
        w = New System.IO.StreamWriter(NewFile)

        Read1 = New System.IO.StreamReader(fs)

        Do While Read1.Peek() > -1

            strLine = Read1.ReadLine()

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                w.WriteLine(strLine)
                strLine = Read1.ReadLine()
                PrevLTCG1 = strLine


                strLine = Read1.ReadLine()
                PrevLTCG2 = strLine

                strLine = Read1.ReadLine()
                Dim PrevLTCG5 As String
                PrevLTCG5 = strLine

                ' No line is copied before this loop, so it tests PrevLTCG5 first. If that held
                ' line contains </CapGainSlumpSale>, nothing is copied and the held line is
                ' written only later.
                Do While InStr(strLine, "</CapGainSlumpSale>", CompareMethod.Text) = 0 AndAlso Read1.Peek() > -1
                    strLine = Read1.ReadLine()
                    w.WriteLine(strLine)

                Loop

                w.WriteLine(PrevLTCG1)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)
                'Write 112 BeforeIndexation
                strLine = Read1.ReadLine()
                Dim PrevLTCGCol1 As String
                PrevLTCGCol1 = strLine
                strLine = Read1.ReadLine()
                Dim PrevLTCGCol1Exmt As String
                PrevLTCGCol1Exmt = strLine
                strLine = Read1.ReadLine()
                Dim PrevLTCGCol1NotExmt As String
                PrevLTCGCol1NotExmt = strLine

                Do While InStr(strLine, "</DeductSec48>", CompareMethod.Text) = 0 AndAlso Read1.Peek() > -1
                    strLine = Read1.ReadLine()
                    ' The closing tag is consumed and not written. Lines before it get the Indexed
                    ' suffix on both cost tags.
                    If InStr(strLine, "</OtherAssetNoProviso112>", CompareMethod.Text) Then
                        Exit Do
                    Else
                        strLine = VB.Replace(strLine, "AquisitCost", "AquisitCostIndexed")
                        strLine = VB.Replace(strLine, "ImproveCost", "ImproveCostIndexed")
                        w.WriteLine(strLine)
                    End If
                Loop
                w.WriteLine(PrevLTCGCol1)
                w.WriteLine(PrevLTCGCol1Exmt)
                w.WriteLine(PrevLTCGCol1NotExmt)
                'Write After
                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                strLine = Read1.ReadLine()
                Dim PrevLTCGCol2 As String
                PrevLTCGCol2 = strLine

                'Write 112 AfterIndexation
                strLine = Read1.ReadLine()

                Dim PrevLTCGCol2Exmt As String
                PrevLTCGCol2Exmt = strLine

                strLine = Read1.ReadLine()

                Dim PrevLTCGCol2NotExmt As String
                PrevLTCGCol2NotExmt = strLine

                Do While InStr(strLine, "</DeductSec48>", CompareMethod.Text) = 0 AndAlso Read1.Peek() > -1
                    strLine = Read1.ReadLine()
                    ' Lines in this section get the NoIndex suffix, and the
                    ' </OtherAssetProviso112> line is dropped.
                    If InStr(strLine, "</OtherAssetProviso112>", CompareMethod.Text) Then
                        Exit Do
                    Else
                        strLine = VB.Replace(strLine, "AquisitCost", "AquisitCostNoIndex")
                        strLine = VB.Replace(strLine, "ImproveCost", "ImproveCostNoIndex")
                        w.WriteLine(strLine)
                    End If

                Loop
                w.WriteLine(PrevLTCGCol2)
                w.WriteLine(PrevLTCGCol2Exmt)
                w.WriteLine(PrevLTCGCol2NotExmt)

                strLine = Read1.ReadLine()
                w.WriteLine(strLine)

                ' Only two held lines are written before the end line here, and no total lines are
                ' added.
                w.WriteLine(PrevLTCG2)

                w.WriteLine(PrevLTCG5)

                strLine = Read1.ReadLine()
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    w.WriteLine(strLine)
                End If
            End If

        Loop

        Read1.Close()
        w.Close()

    End Sub
    ''' <summary>
    ''' Appends the first line of ClientPath that contains FindStr, matched case-insensitively, to
    ''' _Dup and stops reading. If no line matches, nothing is written, though _Dup is still created
    ''' if missing.
    ''' </summary>
    Private Sub edfunGeneral_1(ByVal FindStr As String)
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)

        Dim NewFile As System.IO.FileStream = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)

        Dim Read1 As System.IO.StreamReader
        Dim w As System.IO.StreamWriter
        w = New System.IO.StreamWriter(NewFile)

        Read1 = New System.IO.StreamReader(fs)

        Dim strLine As String

        Do While Read1.Peek() > -1
            strLine = Read1.ReadLine()

            If InStr(strLine, FindStr, CompareMethod.Text) Then
                w.WriteLine(strLine)
                Exit Do
            End If
        Loop
        Read1.Close()
        w.Close()
    End Sub
    ''' <summary>
    ''' Appends FindStr itself as one line to _Dup without reading ClientPath or touching fs.
    ''' </summary>
    Private Sub edfunGeneral_WL(ByVal FindStr As String)

        Dim NewFile As System.IO.FileStream = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)

        Dim w As System.IO.StreamWriter
        w = New System.IO.StreamWriter(NewFile)

        w.WriteLine(FindStr)
        w.Close()
    End Sub

End Class
