' Copies selected blocks of the text file at ClientPath into the file ClientPath & "_Dup" line by
' line, moving held-back lines or renaming tags inside each block, and separately writes exemption
' detail elements from a database query. Each edfunGeneral_ method opens ClientPath through the
' shared fs field and opens _Dup in append mode. It then scans for a line containing StartStr and
' copies that block with some leading lines held back and written after the block's inner nodes.
' The line after the block is kept only when it contains EndStr. Because _Dup is appended to,
' output from successive calls stacks up in call order. The year checks read GlYear, while
' FillExDet reads Glcode and con and writes to a writer supplied by its caller.
Imports System.Data.OleDb
Imports System.IO
Partial Public Class frmZALVERIX2
    Inherits System.Windows.Forms.Form

#Region "Function for Enter Tag(s) from Duplicate to Original"

    ''' <summary>
    ''' Moves the lines that directly follow each StartStr line (two, or five when GlYear begins
    ''' with a year before 2011) to just after that block's closing EmployerOrDeductorOrCollectDetl
    ''' tag, and handles every such block until the ScheduleTDS1 closing line.
    ''' </summary>
    Private Sub edfunGeneral_TDS1(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim FS1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW1 As New System.IO.StreamWriter(FS1)
        Dim SR1 As New System.IO.StreamReader(fs)
        Dim str1 As String, strLast1 As String, strLast2 As String
        Dim strJ1 As String, strJ2 As String, strJ3 As String

        Do While SR1.Peek() > -1
            str1 = SR1.ReadLine()

            ' This must match exactly, four spaces included. In the ElseIf, the Integer from InStr
            ' is ANDed with a Boolean whose True is -1, so the test is nonzero only when StartStr
            ' occurs and the trimmed EndStr does not. A line that opens and closes on itself is
            ' therefore not treated as a block.
            If str1 = "    </ScheduleTDS1>" Then
                Exit Do
            ElseIf InStr(str1, StartStr, CompareMethod.Text) And InStr(str1, Trim(EndStr), CompareMethod.Text) = 0 Then

                SW1.WriteLine(str1)

                'Start Reading Last Tags inside this Block ====================================================
                str1 = SR1.ReadLine()
                ' The two lines straight after the start line are held here rather than written,
                ' so they can be placed after the copied inner nodes.
                strLast1 = str1
                str1 = SR1.ReadLine()
                strLast2 = str1
                ' Mid takes the first four characters of GlYear. A GlYear starting with 2010 gives
                ' Val 2010, which is below 2011, so three more lines are held, five in all; a year
                ' from 2011 on holds just two.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    str1 = SR1.ReadLine()
                    strJ1 = str1
                    str1 = SR1.ReadLine()
                    strJ2 = str1
                    str1 = SR1.ReadLine()
                    strJ3 = str1
                End If
                'Write Here all Node Contained --------------------------------------------------------------------
                Do Until InStr(str1, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) <> 0
                    ' The loop test runs once before any read, against the last held line. Because
                    ' the read comes before the write, the closing EmployerOrDeductorOrCollectDetl
                    ' line itself is written before the loop stops. Finding that tag is the loop's
                    ' only stop, so the block must contain it.
                    str1 = SR1.ReadLine()
                    SW1.WriteLine(str1)
                Loop
                'Write Last Tags after Contained all Other Tags------------------------------------------------
                SW1.WriteLine(strLast1)
                SW1.WriteLine(strLast2)
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    SW1.WriteLine(strJ1)
                    SW1.WriteLine(strJ2)
                    SW1.WriteLine(strJ3)
                End If
                ' The line after the held tags is written only if it contains EndStr; any other
                ' line is consumed here and dropped, and the outer loop goes on to look for the
                ' next StartStr block.
                str1 = SR1.ReadLine()
                If (InStr(str1, EndStr, CompareMethod.Text)) <> 0 Then SW1.WriteLine(str1)
            End If
        Loop
        ' Closing the reader also closes the shared fs stream, and closing the writer flushes
        ' buffered text into _Dup. Both must happen before the next method reopens the same files.
        SR1.Close()
        SW1.Close()
    End Sub
    ''' <summary>
    ''' Copies one StartStr block up to its TotalBFLossSetOff closing tag, drops the current-year
    ''' set-off lines, renames IncCYLA to IncBFLA, and moves the first inner line to after the
    ''' closing tag.
    ''' </summary>
    Private Sub edfunGeneral_BFLA(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw1 As New System.IO.StreamWriter(fs1)
        Dim sr1 As New System.IO.StreamReader(fs)
        Dim str1 As String, strLast1 As String
        Do While sr1.Peek() > -1
            str1 = sr1.ReadLine()
            ' Unlike the TDS methods, a line holding both StartStr and EndStr still counts as a
            ' start here, and there is no schedule end marker, so scanning runs to end of file
            ' unless EndStr is met.
            If InStr(str1, StartStr, CompareMethod.Text) <> 0 Then
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                ' The line after the start is held and written after the closing TotalBFLossSetOff
                ' line.
                strLast1 = str1
                Do Until InStr(str1, "</TotalBFLossSetOff>", CompareMethod.Text) <> 0
                    str1 = sr1.ReadLine()
                    ' Lines containing any of these five tags fall into empty branches and are not
                    ' written. The tag match ignores case because of CompareMethod.Text.
                    If InStr(str1, "<IncOfCurYrUnderThatHead>", CompareMethod.Text) <> 0 Then
                    ElseIf InStr(str1, "<HPlossCurYrSetoff>", CompareMethod.Text) <> 0 Then
                    ElseIf InStr(str1, "<BusLossSetoff>", CompareMethod.Text) <> 0 Then
                    ElseIf InStr(str1, "<OthSrcLossNoRaceHorseSetoff>", CompareMethod.Text) <> 0 Then
                    ElseIf InStr(str1, "<IncOfCurYrAfterSetOff>", CompareMethod.Text) <> 0 Then
                    Else
                        ' Count -1 replaces every occurrence, and vbBinaryCompare makes it
                        ' case-sensitive. For example, <IncCYLA> becomes <IncBFLA>, while incCYLA
                        ' stays unchanged. The closing TotalBFLossSetOff line also passes through
                        ' here before the loop ends.
                        sw1.WriteLine(Replace(str1, "IncCYLA", "IncBFLA", 1, -1, vbBinaryCompare))
                    End If
                Loop
                sw1.WriteLine(strLast1)
                str1 = sr1.ReadLine()
                ' Finding EndStr ends the whole scan, so at most one block is finished this way.
                ' If EndStr is missing, the line is dropped and scanning continues.
                If (InStr(str1, EndStr, CompareMethod.Text)) <> 0 Then
                    sw1.WriteLine(str1)
                    Exit Do
                End If
            End If
        Loop
        sr1.Close()
        sw1.Close()
    End Sub
    ''' <summary>
    ''' Like the TDS1 variant, but it stops at the ScheduleTDS2 closing line, holds either two or
    ''' four lines depending on the year, and can omit an empty UniqueTDSCerNo line.
    ''' </summary>
    Private Sub edfunGeneral_TDS2(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim FS1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW1 As New System.IO.StreamWriter(FS1)
        Dim SR1 As New System.IO.StreamReader(fs)
        Dim str1 As String, strLast1 As String = ""
        Dim strJ1 As String = "", strJ2 As String = ""
        Dim SdTDSlast As String = ""

        Do While SR1.Peek() > -1
            str1 = SR1.ReadLine()
            ' This exact match needs the four leading spaces.
            If str1 = "    </ScheduleTDS2>" Then
                Exit Do
            ElseIf InStr(str1, StartStr, CompareMethod.Text) And InStr(str1, Trim(EndStr), CompareMethod.Text) = 0 Then
                SW1.WriteLine(str1)
                str1 = SR1.ReadLine()
                strLast1 = str1
                str1 = SR1.ReadLine()
                SdTDSlast = str1
                ' The extra two lines are held for years before 2011 and for 2012 onward. A GlYear
                ' starting with 2011 matches neither test, so only strLast1 and SdTDSlast are
                ' held.
                If Val(Mid(GlYear, 1, 4)) < 2011 Or Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    str1 = SR1.ReadLine()
                    strJ1 = str1
                    str1 = SR1.ReadLine()
                    strJ2 = str1
                End If

                Do Until InStr(str1, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) <> 0
                    str1 = SR1.ReadLine()
                    SW1.WriteLine(str1)
                Loop
                ' An empty UniqueTDSCerNo element with exactly eight leading spaces is dropped.
                ' With any other indentation it is written like a normal line.
                If strLast1 <> "        <UniqueTDSCerNo />" Then SW1.WriteLine(strLast1)
                SW1.WriteLine(SdTDSlast)
                If Val(Mid(GlYear, 1, 4)) < 2011 Or Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    SW1.WriteLine(strJ1)
                    SW1.WriteLine(strJ2)
                End If
                str1 = SR1.ReadLine()
                If (InStr(str1, EndStr, CompareMethod.Text)) <> 0 Then SW1.WriteLine(str1)
            End If
        Loop
        SR1.Close()
        SW1.Close()
    End Sub
    ''' <summary>
    ''' Handles both the TDS2 and TDS3 schedules: TempSEC 1 stops at the ScheduleTDS2 closing line
    ''' and TempSEC 2 at the ScheduleTDS3 one. Any other value has no stop marker, so the scan runs
    ''' to end of file.
    ''' </summary>
    Private Sub edfunGeneral_TDS2_2014(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim FS1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW1 As New System.IO.StreamWriter(FS1)
        Dim SR1 As New System.IO.StreamReader(fs)
        Dim str1 As String, strLast1 As String = "", strLast2 As String = ""
        Dim strLast3 As String = ""
        Dim strLast4 As String = "", strLast5 As String = ""
        Dim strLast6 As String = "", strLast7 As String = ""
        Dim flagD As Boolean = False
        Do While SR1.Peek() > -1
            str1 = SR1.ReadLine()
            ' Trim on both sides makes this match ignore indentation, unlike the exact matches in
            ' the older TDS methods.
            If TempSEC = 1 And Trim(str1) = Trim("</ScheduleTDS2>") Then
                Exit Do
            ElseIf TempSEC = 2 And Trim(str1) = Trim("</ScheduleTDS3>") Then
                Exit Do
            ElseIf InStr(str1, StartStr, CompareMethod.Text) And InStr(str1, Trim(EndStr), CompareMethod.Text) = 0 Then
                SW1.WriteLine(str1)
                str1 = SR1.ReadLine()
                ' Seven lines after the start are always held, with no year check.
                strLast1 = str1
                str1 = SR1.ReadLine()
                strLast2 = str1
                str1 = SR1.ReadLine()
                strLast3 = str1
                str1 = SR1.ReadLine()
                strLast4 = str1
                str1 = SR1.ReadLine()
                strLast5 = str1
                str1 = SR1.ReadLine()
                strLast6 = str1
                str1 = SR1.ReadLine()
                strLast7 = str1

                Do Until InStr(str1, "</EmployerOrDeductorOrCollectDetl", CompareMethod.Text) <> 0
                    ' The search text has no closing >, so any line that begins this closing tag
                    ' ends the copy.
                    str1 = SR1.ReadLine()
                    SW1.WriteLine(str1)
                Loop
                ' Both sides are trimmed, so an empty UniqueTDSCerNo line is dropped at any
                ' indentation.
                If Trim(strLast1) <> Trim("        <UniqueTDSCerNo />") Then SW1.WriteLine(strLast1)
                SW1.WriteLine(strLast2)
                SW1.WriteLine(strLast3)
                SW1.WriteLine(strLast4)
                SW1.WriteLine(strLast5)
                SW1.WriteLine(strLast6)
                SW1.WriteLine(strLast7)
                str1 = SR1.ReadLine()
                If (InStr(str1, EndStr, CompareMethod.Text)) <> 0 Then SW1.WriteLine(str1)
            End If
        Loop
        SR1.Close()
        SW1.Close()
    End Sub
    ''' <summary>
    ''' Rebuilds each StartStr block as follows: the start line and the next line, then two more
    ''' lines written from further down, then the copied body through the DeductSec48 closing tag.
    ''' After that come four held lines (J5 to J8), the next line, and four earlier held lines (J1
    ''' to J4). Every block in the file is handled.
    ''' </summary>
    Private Sub edfunGeneral_ST(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw1 As New System.IO.StreamWriter(fs1)
        Dim sr1 As New System.IO.StreamReader(fs)
        Dim str1 As String, strJ1 As String, strJ2 As String, strJ3 As String, strJ4 As String, strJ5 As String, strJ6 As String
        Dim strJ7 As String, strJ8 As String
        Do While sr1.Peek() > -1
            str1 = sr1.ReadLine()
            If InStr(str1, StartStr, CompareMethod.Text) <> 0 Then

                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                strJ1 = str1
                str1 = sr1.ReadLine()
                strJ2 = str1
                str1 = sr1.ReadLine()
                strJ3 = str1
                str1 = sr1.ReadLine()
                strJ4 = str1
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                strJ5 = str1
                str1 = sr1.ReadLine()
                strJ6 = str1
                str1 = sr1.ReadLine()
                strJ7 = str1
                str1 = sr1.ReadLine()
                strJ8 = str1
                ' The copy runs through the line containing the DeductSec48 closing tag; that tag
                ' is the only stop.
                Do Until InStr(str1, "</DeductSec48>", CompareMethod.Text) <> 0
                    str1 = sr1.ReadLine()
                    sw1.WriteLine(str1)
                Loop
                sw1.WriteLine(strJ5)
                sw1.WriteLine(strJ6)
                sw1.WriteLine(strJ7)
                sw1.WriteLine(strJ8)
                ' The single line after DeductSec48 is written before J1 to J4, so those four
                ' lines end up after the first nested section.
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                sw1.WriteLine(strJ1)
                sw1.WriteLine(strJ2)
                sw1.WriteLine(strJ3)
                sw1.WriteLine(strJ4)
                str1 = sr1.ReadLine()
                If (InStr(str1, EndStr, CompareMethod.Text)) <> 0 Then sw1.WriteLine(str1)
            End If
        Loop
        sr1.Close()
        sw1.Close()
    End Sub
    ''' <summary>
    ''' Handles two DeductSec48 sections per block. Two lines after the start are held for the very
    ''' end, three lines are held per section for the first section and four for the second, and
    ''' each group is written after its section's body.
    ''' </summary>
    Private Sub edfunGeneral_ST_2013(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw1 As New System.IO.StreamWriter(fs1)
        Dim sr1 As New System.IO.StreamReader(fs)
        Dim str1 As String, strJ1 As String, strJ2 As String, strJ3 As String, strJ4 As String, strJ5 As String
        Dim strJ7 As String, strJ8 As String, strJ9 As String, strJ10 As String
        Do While sr1.Peek() > -1
            str1 = sr1.ReadLine()
            If InStr(str1, StartStr, CompareMethod.Text) <> 0 Then
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                strJ1 = str1
                str1 = sr1.ReadLine()
                strJ2 = str1
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                strJ3 = str1
                str1 = sr1.ReadLine()
                strJ4 = str1
                str1 = sr1.ReadLine()
                strJ5 = str1
                ' The first section body is copied through its DeductSec48 closing line.
                Do Until InStr(str1, "</DeductSec48>", CompareMethod.Text) <> 0
                    str1 = sr1.ReadLine()
                    sw1.WriteLine(str1)
                Loop
                sw1.WriteLine(strJ3)
                sw1.WriteLine(strJ4)
                sw1.WriteLine(strJ5)
                str1 = sr1.ReadLine()
                ' These three lines follow the first section, and the four lines after them are
                ' held as J7 to J10 for the second section.
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                strJ7 = str1
                str1 = sr1.ReadLine()
                strJ8 = str1
                str1 = sr1.ReadLine()
                strJ9 = str1
                str1 = sr1.ReadLine()
                strJ10 = str1
                ' The second section is copied the same way, through the next DeductSec48 closing
                ' line.
                Do Until InStr(str1, "</DeductSec48>", CompareMethod.Text) <> 0
                    str1 = sr1.ReadLine()
                    sw1.WriteLine(str1)
                Loop
                sw1.WriteLine(strJ7)
                sw1.WriteLine(strJ8)
                sw1.WriteLine(strJ9)
                sw1.WriteLine(strJ10)
                str1 = sr1.ReadLine()
                ' The line after the second section is written, then J1 and J2, so the first two
                ' inner lines end up just before EndStr.
                sw1.WriteLine(str1)
                sw1.WriteLine(strJ1)
                sw1.WriteLine(strJ2)
                str1 = sr1.ReadLine()
                If (InStr(str1, EndStr, CompareMethod.Text)) <> 0 Then sw1.WriteLine(str1)
            End If
        Loop
        sr1.Close()
        sw1.Close()
    End Sub
    ''' <summary>
    ''' Shaped like the ST layout, but the two asset sections have their cost tags renamed to
    ''' Indexed and NoIndex names, and each copy stops at its asset closing tag.
    ''' </summary>
    Private Sub edfunGeneral_LT_2012(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw1 As New System.IO.StreamWriter(fs1)
        Dim sr1 As New System.IO.StreamReader(fs)
        Dim str1 As String, strJ1 As String, strJ2 As String, strJ3 As String, strJ4 As String, strJ5 As String, strJ6 As String
        Dim strJ7 As String, strJ8 As String, strJ9 As String, strJ10 As String
        Do While sr1.Peek() > -1
            str1 = sr1.ReadLine()
            If InStr(str1, StartStr, CompareMethod.Text) <> 0 Then
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                strJ1 = str1
                str1 = sr1.ReadLine()
                strJ2 = str1
                str1 = sr1.ReadLine()
                strJ3 = str1
                str1 = sr1.ReadLine()
                strJ4 = str1
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                strJ5 = str1
                str1 = sr1.ReadLine()
                strJ6 = str1
                str1 = sr1.ReadLine()
                strJ7 = str1
                ' Each copied line has its cost tags renamed case-sensitively in every occurrence.
                ' For example, <AquisitCost>500</AquisitCost> becomes
                ' <AquisitCostIndexed>500</AquisitCostIndexed>.
                Do Until InStr(str1, "</DeductSec48>", CompareMethod.Text) <> 0
                    str1 = sr1.ReadLine()
                    ' The OtherAssetNoProviso112 closing line is read here but left unwritten
                    ' because Exit Do comes before the write. The loop otherwise ends after
                    ' writing a DeductSec48 closing line.
                    If InStr(str1, "</OtherAssetNoProviso112>", CompareMethod.Text) <> 0 Then Exit Do
                    str1 = Replace(str1, "AquisitCost", "AquisitCostIndexed", 1, -1, vbBinaryCompare)
                    str1 = Replace(str1, "ImproveCost", "ImproveCostIndexed", 1, -1, vbBinaryCompare)
                    sw1.WriteLine(str1)
                Loop

                sw1.WriteLine(strJ5)
                sw1.WriteLine(strJ6)
                sw1.WriteLine(strJ7)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                ' Three more lines are held as J8 to J10 for the second, NoIndex section.
                strJ8 = str1
                str1 = sr1.ReadLine()
                strJ9 = str1
                str1 = sr1.ReadLine()
                strJ10 = str1

                Do Until InStr(str1, "</DeductSec48>", CompareMethod.Text) <> 0
                    str1 = sr1.ReadLine()
                    ' The same rule applies with the OtherAssetProviso112 closing tag: that line
                    ' is consumed without being written.
                    If InStr(str1, "</OtherAssetProviso112>", CompareMethod.Text) <> 0 Then Exit Do
                    str1 = Replace(str1, "AquisitCost", "AquisitCostNoIndex", 1, -1, vbBinaryCompare)
                    str1 = Replace(str1, "ImproveCost", "ImproveCostNoIndex", 1, -1, vbBinaryCompare)
                    sw1.WriteLine(str1)
                Loop

                sw1.WriteLine(strJ8)
                sw1.WriteLine(strJ9)
                sw1.WriteLine(strJ10)
                str1 = sr1.ReadLine()
                ' One line is written after the second section, then J1 to J4, and then the EndStr
                ' check follows.
                sw1.WriteLine(str1)
                sw1.WriteLine(strJ1)
                sw1.WriteLine(strJ2)
                sw1.WriteLine(strJ3)
                sw1.WriteLine(strJ4)
                str1 = sr1.ReadLine()
                If (InStr(str1, EndStr, CompareMethod.Text)) <> 0 Then sw1.WriteLine(str1)
            End If
        Loop
        sr1.Close()
        sw1.Close()
    End Sub
    ''' <summary>
    ''' Same flow as the 2012 layout, except that three lines are held in each group (J1 to J3 at
    ''' the top, J4 to J6 and J7 to J9 for the two sections) instead of four at the top.
    ''' </summary>
    Private Sub edfunGeneral_LT_2013(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw1 As New System.IO.StreamWriter(fs1)
        Dim sr1 As New System.IO.StreamReader(fs)
        Dim str1 As String, strJ1 As String, strJ2 As String, strJ3 As String, strJ4 As String, strJ5 As String, strJ6 As String
        Dim strJ7 As String, strJ8 As String, strJ9 As String
        Do While sr1.Peek() > -1
            str1 = sr1.ReadLine()
            If InStr(str1, StartStr, CompareMethod.Text) <> 0 Then
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                strJ1 = str1
                str1 = sr1.ReadLine()
                strJ2 = str1
                str1 = sr1.ReadLine()
                strJ3 = str1
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                strJ4 = str1
                str1 = sr1.ReadLine()
                strJ5 = str1
                str1 = sr1.ReadLine()
                strJ6 = str1
                Do Until InStr(str1, "</DeductSec48>", CompareMethod.Text) <> 0
                    str1 = sr1.ReadLine()
                    If InStr(str1, "</OtherAssetNoProviso112>", CompareMethod.Text) <> 0 Then Exit Do
                    str1 = Replace(str1, "AquisitCost", "AquisitCostIndexed", 1, -1, vbBinaryCompare)
                    str1 = Replace(str1, "ImproveCost", "ImproveCostIndexed", 1, -1, vbBinaryCompare)
                    sw1.WriteLine(str1)
                Loop
                sw1.WriteLine(strJ4)
                sw1.WriteLine(strJ5)
                sw1.WriteLine(strJ6)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                str1 = sr1.ReadLine()
                strJ7 = str1
                str1 = sr1.ReadLine()
                strJ8 = str1
                str1 = sr1.ReadLine()
                strJ9 = str1

                Do Until InStr(str1, "</DeductSec48>", CompareMethod.Text) <> 0
                    str1 = sr1.ReadLine()
                    If InStr(str1, "</OtherAssetProviso112>", CompareMethod.Text) <> 0 Then Exit Do
                    str1 = Replace(str1, "AquisitCost", "AquisitCostNoIndex", 1, -1, vbBinaryCompare)
                    str1 = Replace(str1, "ImproveCost", "ImproveCostNoIndex", 1, -1, vbBinaryCompare)
                    sw1.WriteLine(str1)
                Loop
                sw1.WriteLine(strJ7)
                sw1.WriteLine(strJ8)
                sw1.WriteLine(strJ9)
                str1 = sr1.ReadLine()
                sw1.WriteLine(str1)
                sw1.WriteLine(strJ1)
                sw1.WriteLine(strJ2)
                sw1.WriteLine(strJ3)
                str1 = sr1.ReadLine()
                If (InStr(str1, EndStr, CompareMethod.Text)) <> 0 Then sw1.WriteLine(str1)
            End If
        Loop
        sr1.Close()
        sw1.Close()
    End Sub
    ''' <summary>
    ''' Writes one ExemptionOrDednUs54Dtls element per distinct txt1 for the current Glcode and the
    ''' EX_ type numbered by TempNO, into a writer the caller opened.
    ''' </summary>
    Private Sub FillExDet(ByVal TempNO As Double, ByVal SW As StreamWriter)
        Dim mRs As New ADODB.Recordset
        ' Single quotes in Glcode are doubled to keep the SQL literal intact. TempNO is
        ' concatenated as text, so 3 gives EX_3. For example, rows with txt1 54f and txt2 100 and
        ' 50 group to one row with total 150.
        mRs.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "' group by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The static cursor makes RecordCount available. With zero rows nothing is written.
        If mRs.RecordCount > 0 Then
            mRs.MoveFirst()
            Do While Not mRs.EOF
                SW.WriteLine("<ExemptionOrDednUs54Dtls>")
                ' The section code is written upper-cased, so 54f comes out as 54F. Appending an
                ' empty string guards a null field value.
                SW.WriteLine("<ExemptionSecCode>" & UCase(mRs.Fields!txt1.Value.ToString & "") & "</ExemptionSecCode>")
                SW.WriteLine("<ExemptionAmount>" & mRs.Fields!tottxt2.Value.ToString & "</ExemptionAmount>")
                SW.WriteLine("</ExemptionOrDednUs54Dtls>")
                mRs.MoveNext()
            Loop
        End If
        ' Only the recordset is closed here; SW stays open for the caller to keep writing.
        mRs.Close()
        mRs = Nothing
    End Sub
#End Region

End Class
