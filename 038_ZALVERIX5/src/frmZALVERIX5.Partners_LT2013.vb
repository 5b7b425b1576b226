' Rewrites selected blocks of a line-oriented XML return file into a companion file, reordering
' lines as text without parsing the XML. Each routine opens the file at ClientPath from its start
' through the class-level fs and appends to ClientPath & "_Dup". Only blocks that begin at a line
' containing StartStr are copied, so lines outside those blocks are not carried over by these
' routines. The three edfunGeneral_Part variants move PAN, status and similar one-line elements
' from before the address block to after it, and how many header lines they copy depends on the
' first four characters of GlYear. edfunGeneral_LT_2013 regroups a capital-gains block, renames
' its cost tags and adds totals from TempNewCgain1 and TempNewCgain2, which must be set before it
' runs; because every call appends, the order of calls sets the order of sections in the _Dup
' file.
Imports System.Data.OleDb
Imports System.IO
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies each block that starts at a StartStr line into the _Dup file, moving the PAN line and
    ''' the one or two lines held after it below the closing &lt;/AddressDetail&gt; line.
    ''' </summary>
    Private Sub edfunGeneral_Part(ByVal StartStr As String, ByVal EndStr As String)
        ' FileMode.Open requires ClientPath to exist, while FileMode.Append on the _Dup path
        ' creates that file if missing and otherwise writes after what earlier calls added.
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim PanTag, AddressTag, AddressTagNew, StrCurrentLine, AddrTag, StatusTag As String
        Dim AddressTagNew1 As Boolean
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        AddrTag = "" : AddressTagNew = "" : StatusTag = ""
        AddressTagNew1 = False
        While sr.Peek() > -1
            StrCurrentLine = sr.ReadLine()
            ' This comparison is exact and case-sensitive, so scanning stops only when the four
            ' leading spaces match the file's indentation.
            If StrCurrentLine = "    </PartA_GEN2>" Then Exit While
            ''==========Below Condition will check for StartString & soon after EndTag line===========
            If InStr(StrCurrentLine, StartStr, CompareMethod.Text) And InStr(StrCurrentLine, Trim(EndStr), CompareMethod.Text) = 0 Then
                ' A block opens only when StartStr appears and the trimmed EndStr does not, so an
                ' element that opens and closes on one line is skipped; InStr with text comparison
                ' ignores case. The holders are reset per block so a block without a PAN or status
                ' line does not repeat the previous block's values.
                PanTag = "" : AddressTag = "" : AddrTag = ""
                sw.WriteLine(StrCurrentLine)
                StrCurrentLine = sr.ReadLine()
                sw.WriteLine(StrCurrentLine)
                ' Val(Mid(GlYear, 1, 4)) reads the leading four characters as a number, e.g.
                ' "2013-14" gives 2013. For 2013 or later three more header lines are copied (two
                ' here, one below), for 2012 two, and before 2012 none, so the PAN check starts at
                ' a different line for each year.
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                    StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                    End If
                End If

                ''=========Reads PAN & will write it soon after first AddressTag========
                StrCurrentLine = sr.ReadLine()
                ' The Then part is empty, so the Else statements run only when the line holds
                ' <PAN>: it is held back in PanTag and the next line is read. A block without PAN
                ' goes straight to the address check.
                If InStr(StrCurrentLine, "<PAN>", CompareMethod.Text) = 0 Then Else : PanTag = StrCurrentLine : StrCurrentLine = sr.ReadLine()
                AddressTagNew1 = False
                ' If the line is the opening <AddressDetail>, the flag is set; otherwise the line
                ' is held in AddressTag to be written after the address block.
                If Trim(StrCurrentLine) = "<AddressDetail>" Then AddressTagNew1 = True : Else AddressTag = StrCurrentLine
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    ' For 2012 and later one more line is held in AddrTag. The loop then copies
                    ' the following lines through the closing </AddressDetail>, writing an opening
                    ' tag only when the flag is set and the current line is that tag.
                    StrCurrentLine = sr.ReadLine() : AddrTag = StrCurrentLine
                    While InStr(StrCurrentLine, "</AddressDetail>", CompareMethod.Text) = 0
                        If Trim(StrCurrentLine) = "<AddressDetail>" And AddressTagNew1 = True Then sw.WriteLine(StrCurrentLine)
                        ' Each line is written before the loop test, so the closing
                        ' </AddressDetail> line itself is copied and then ends the loop.
                        StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                    End While
                Else
                    While InStr(StrCurrentLine, "</AddressDetail>", CompareMethod.Text) = 0
                        If Trim(StrCurrentLine) = "<AddressDetail>" And AddressTagNew1 = True Then sw.WriteLine(StrCurrentLine)
                        StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                    End While
                End If
                ' Held lines go out in a fixed order after the address block: PAN, then
                ' AddressTag, then AddrTag; blank holders are skipped.
                If Trim(PanTag) <> "" Then sw.WriteLine(PanTag)
                If Trim(AddressTag) <> "" Then sw.WriteLine(AddressTag)
                If Trim(AddrTag) <> "" Then sw.WriteLine(AddrTag)
                StrCurrentLine = sr.ReadLine()
                ' The line after the moved elements is written only if it contains EndStr; any
                ' other line read here is dropped.
                If InStr(StrCurrentLine, EndStr, CompareMethod.Text) <> 0 Then sw.WriteLine(StrCurrentLine) ''WRITES THE EndStr
            End If
        End While
        ' Closing the reader closes fs, and closing the writer flushes and closes the _Dup stream,
        ' releasing both files before the next routine reopens them.
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Follows the same walk as edfunGeneral_Part, but after AddressTag it may hold up to three
    ''' more lines. LLP1 takes the next line, LLP2 an LLPIdentificationNo or AadhaarCardNo line, and
    ''' LLP3 a Status line, including one met inside the address block, which is pulled out rather
    ''' than copied in place.
    ''' </summary>
    Private Sub edfunGeneral_Part_2014(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim PanTag, AddressTag, StrCurrentLine, AddressTagLLP1, AddressTagLLP2, AddressTagLLP3 As String
        Dim AddressTagNew1 As Boolean
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        AddressTagLLP1 = "" : AddressTagLLP2 = "" : AddressTagLLP3 = ""
        AddressTagNew1 = False
        While sr.Peek() > -1
            StrCurrentLine = sr.ReadLine()
            If StrCurrentLine = "    </PartA_GEN2>" Then Exit While
            ''==========Below Condition will check for StartString & soon after EndTag line===========
            If InStr(StrCurrentLine, StartStr, CompareMethod.Text) And InStr(StrCurrentLine, Trim(EndStr), CompareMethod.Text) = 0 Then
                PanTag = "" : AddressTag = "" : AddressTagLLP1 = "" : AddressTagLLP2 = "" : AddressTagLLP3 = ""
                sw.WriteLine(StrCurrentLine)
                StrCurrentLine = sr.ReadLine()
                sw.WriteLine(StrCurrentLine)
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                    StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                    End If
                End If

                ''=========Reads PAN & will write it soon after first AddressTag========
                StrCurrentLine = sr.ReadLine()
                If InStr(StrCurrentLine, "<PAN>", CompareMethod.Text) = 0 Then Else : PanTag = StrCurrentLine : StrCurrentLine = sr.ReadLine()
                AddressTagNew1 = False
                If Trim(StrCurrentLine) = "<AddressDetail>" Then AddressTagNew1 = True : Else AddressTag = StrCurrentLine
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    StrCurrentLine = sr.ReadLine()
                    ' If the line after AddressTag is already the opening address tag, nothing
                    ' more is held; otherwise that line becomes LLP1 and the line after it is
                    ' sorted by its tag. A line matching none of the three tags is not held and,
                    ' unless it is the opening address tag, is not written.
                    If Trim(StrCurrentLine) = "<AddressDetail>" Then
                        AddressTagNew1 = True
                    Else
                        AddressTagLLP1 = StrCurrentLine : StrCurrentLine = sr.ReadLine()
                        If InStr(StrCurrentLine, "<LLPIdentificationNo>", CompareMethod.Text) <> 0 Then
                            AddressTagLLP2 = StrCurrentLine
                        ElseIf InStr(StrCurrentLine, "<AadhaarCardNo>", CompareMethod.Text) <> 0 Then
                            AddressTagLLP2 = StrCurrentLine
                        ElseIf InStr(StrCurrentLine, "<Status>", CompareMethod.Text) <> 0 Then
                            AddressTagLLP3 = StrCurrentLine
                        End If
                    End If
                    ' Re-checks the line after the second read, so an opening tag found there
                    ' still sets the flag and is written by the loop.
                    If Trim(StrCurrentLine) = "<AddressDetail>" Then AddressTagNew1 = True
                    While InStr(StrCurrentLine, "</AddressDetail>", CompareMethod.Text) = 0
                        If Trim(StrCurrentLine) = "<AddressDetail>" And AddressTagNew1 = True Then sw.WriteLine(StrCurrentLine)
                        StrCurrentLine = sr.ReadLine()
                        ' A Status line inside the address block is held instead of written; if
                        ' more than one appears, only the last one is kept.
                        If InStr(StrCurrentLine, "<Status>", CompareMethod.Text) <> 0 Then
                            AddressTagLLP3 = StrCurrentLine
                        Else
                            sw.WriteLine(StrCurrentLine)
                        End If
                    End While
                Else
                    While InStr(StrCurrentLine, "</AddressDetail>", CompareMethod.Text) = 0
                        If Trim(StrCurrentLine) = "<AddressDetail>" And AddressTagNew1 = True Then sw.WriteLine(StrCurrentLine)
                        StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                    End While
                End If
                ' Only holders containing a <Status> tag are touched, and Replace uses binary
                ' comparison, so only the exact upper-case text changes. "<Status>DOMESTIC
                ' COMPANY</Status>" becomes "<Status>DOMESTIC_COMPANY</Status>", while "Domestic
                ' Company" is left as it is.
                If InStr(PanTag, "<Status>", CompareMethod.Text) <> 0 Then PanTag = Replace(PanTag, "DOMESTIC COMPANY", "DOMESTIC_COMPANY", 1, -1, CompareMethod.Binary)
                If InStr(AddressTag, "<Status>", CompareMethod.Text) <> 0 Then AddressTag = Replace(AddressTag, "DOMESTIC COMPANY", "DOMESTIC_COMPANY", 1, -1, CompareMethod.Binary)
                If InStr(AddressTagLLP1, "<Status>", CompareMethod.Text) <> 0 Then AddressTagLLP1 = Replace(AddressTagLLP1, "DOMESTIC COMPANY", "DOMESTIC_COMPANY", 1, -1, CompareMethod.Binary)
                If InStr(AddressTagLLP2, "<Status>", CompareMethod.Text) <> 0 Then AddressTagLLP2 = Replace(AddressTagLLP2, "DOMESTIC COMPANY", "DOMESTIC_COMPANY", 1, -1, CompareMethod.Binary)
                If InStr(AddressTagLLP3, "<Status>", CompareMethod.Text) <> 0 Then AddressTagLLP3 = Replace(AddressTagLLP3, "DOMESTIC COMPANY", "DOMESTIC_COMPANY", 1, -1, CompareMethod.Binary)
                ' The output order is PAN, AddressTag, LLP1, LLP2, LLP3, all after the closing
                ' address line; blank holders are skipped.
                If Trim(PanTag) <> "" Then sw.WriteLine(PanTag)
                If Trim(AddressTag) <> "" Then sw.WriteLine(AddressTag)
                If Trim(AddressTagLLP1) <> "" Then sw.WriteLine(AddressTagLLP1)
                If Trim(AddressTagLLP2) <> "" Then sw.WriteLine(AddressTagLLP2)
                If Trim(AddressTagLLP3) <> "" Then sw.WriteLine(AddressTagLLP3)
                StrCurrentLine = sr.ReadLine()
                If InStr(StrCurrentLine, EndStr, CompareMethod.Text) <> 0 Then sw.WriteLine(StrCurrentLine) ''WRITES THE EndStr
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Extends edfunGeneral_Part_2014 by also holding RateOfInterest and RemunerationPaid lines and
    ''' writing them after the status line.
    ''' </summary>
    Private Sub edfunGeneral_Part_2015(ByVal StartStr As String, ByVal EndStr As String)
        Dim AddTagAsiak As String
        AddTagAsiak = "<AddressDetail>"
        Dim AddTagNachiak As String
        AddTagNachiak = "</AddressDetail>"
        ' From 2017 on, both delimiter names switch to the ZipCode form. The opening name is
        ' matched exactly after Trim, and the closing name by case-insensitive substring.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            AddTagAsiak = "<AddressDetailWithZipCode>"
            AddTagNachiak = "</AddressDetailWithZipCode>"
        End If

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim PanTag, AddressTag, AddressTagLLP1, AddressTagLLP2, AddressTagLLP3, RateOfInterestTag, RemunerationTag, StrCurrentLine As String
        Dim AddressTagNew1 As Boolean
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        AddressTagLLP1 = "" : AddressTagLLP2 = "" : AddressTagLLP3 = "" : RateOfInterestTag = "" : RemunerationTag = ""
        AddressTagNew1 = False
        While sr.Peek() > -1
            StrCurrentLine = sr.ReadLine()
            If StrCurrentLine = "    </PartA_GEN2>" Then Exit While
            ''==========Below Condition will check for StartString & soon after EndTag line===========
            If InStr(StrCurrentLine, StartStr, CompareMethod.Text) And InStr(StrCurrentLine, Trim(EndStr), CompareMethod.Text) = 0 Then
                PanTag = "" : AddressTag = "" : AddressTagLLP1 = "" : AddressTagLLP2 = "" : AddressTagLLP3 = "" : RateOfInterestTag = "" : RemunerationTag = ""
                sw.WriteLine(StrCurrentLine)
                StrCurrentLine = sr.ReadLine()
                sw.WriteLine(StrCurrentLine)
                ' These three header lines are copied whatever the year, unlike the older
                ' routines, so five lines in all precede the PAN check.
                StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)

                ''=========Reads PAN & will write it soon after first AddressTag========
                StrCurrentLine = sr.ReadLine()
                If InStr(StrCurrentLine, "<PAN>", CompareMethod.Text) = 0 Then Else : PanTag = StrCurrentLine : StrCurrentLine = sr.ReadLine()
                AddressTagNew1 = False
                If Trim(StrCurrentLine) = AddTagAsiak Then AddressTagNew1 = True : Else AddressTag = StrCurrentLine
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    StrCurrentLine = sr.ReadLine()
                    If Trim(StrCurrentLine) = AddTagAsiak Then
                        AddressTagNew1 = True
                    Else
                        AddressTagLLP1 = StrCurrentLine : StrCurrentLine = sr.ReadLine()
                        If InStr(StrCurrentLine, "<LLPIdentificationNo>", CompareMethod.Text) <> 0 Then
                            AddressTagLLP2 = StrCurrentLine
                        ElseIf InStr(StrCurrentLine, "<AadhaarCardNo>", CompareMethod.Text) <> 0 Then
                            AddressTagLLP2 = StrCurrentLine
                        ElseIf InStr(StrCurrentLine, "<Status>", CompareMethod.Text) <> 0 Then
                            AddressTagLLP3 = StrCurrentLine
                        ElseIf InStr(StrCurrentLine, "<RateOfInterest>", CompareMethod.Text) <> 0 Then
                            RateOfInterestTag = StrCurrentLine
                        ElseIf InStr(StrCurrentLine, "<RemunerationPaid>", CompareMethod.Text) <> 0 Then
                            RemunerationTag = StrCurrentLine
                        End If
                    End If
                    If Trim(StrCurrentLine) = AddTagAsiak Then AddressTagNew1 = True
                    While InStr(StrCurrentLine, AddTagNachiak, CompareMethod.Text) = 0
                        If Trim(StrCurrentLine) = AddTagAsiak And AddressTagNew1 = True Then sw.WriteLine(StrCurrentLine)
                        StrCurrentLine = sr.ReadLine()
                        ' Inside the block, RateOfInterest, Status and RemunerationPaid lines are
                        ' held rather than written, and a later match overwrites an earlier one.
                        ' The checks run in that order, so a line holding both a rate tag and a
                        ' status tag goes to RateOfInterestTag.
                        If InStr(StrCurrentLine, "<RateOfInterest>", CompareMethod.Text) <> 0 Then
                            RateOfInterestTag = StrCurrentLine
                        ElseIf InStr(StrCurrentLine, "<Status>", CompareMethod.Text) <> 0 Then
                            AddressTagLLP3 = StrCurrentLine
                        ElseIf InStr(StrCurrentLine, "<RemunerationPaid>", CompareMethod.Text) <> 0 Then
                            RemunerationTag = StrCurrentLine
                        Else
                            sw.WriteLine(StrCurrentLine)
                        End If
                    End While
                Else
                    ' Before 2012 the address block is copied line by line and nothing is pulled
                    ' out of it.
                    While InStr(StrCurrentLine, AddTagNachiak, CompareMethod.Text) = 0
                        If Trim(StrCurrentLine) = AddTagAsiak And AddressTagNew1 = True Then sw.WriteLine(StrCurrentLine)
                        StrCurrentLine = sr.ReadLine() : sw.WriteLine(StrCurrentLine)
                    End While
                End If
                If InStr(PanTag, "<Status>", CompareMethod.Text) <> 0 Then PanTag = Replace(PanTag, "DOMESTIC COMPANY", "DOMESTIC_COMPANY", 1, -1, CompareMethod.Binary)
                If InStr(AddressTag, "<Status>", CompareMethod.Text) <> 0 Then AddressTag = Replace(AddressTag, "DOMESTIC COMPANY", "DOMESTIC_COMPANY", 1, -1, CompareMethod.Binary)
                If InStr(AddressTagLLP1, "<Status>", CompareMethod.Text) <> 0 Then AddressTagLLP1 = Replace(AddressTagLLP1, "DOMESTIC COMPANY", "DOMESTIC_COMPANY", 1, -1, CompareMethod.Binary)
                If InStr(AddressTagLLP2, "<Status>", CompareMethod.Text) <> 0 Then AddressTagLLP2 = Replace(AddressTagLLP2, "DOMESTIC COMPANY", "DOMESTIC_COMPANY", 1, -1, CompareMethod.Binary)
                If InStr(AddressTagLLP3, "<Status>", CompareMethod.Text) <> 0 Then AddressTagLLP3 = Replace(AddressTagLLP3, "DOMESTIC COMPANY", "DOMESTIC_COMPANY", 1, -1, CompareMethod.Binary)
                If Trim(PanTag) <> "" Then sw.WriteLine(PanTag)
                If Trim(AddressTag) <> "" Then sw.WriteLine(AddressTag)
                If Trim(AddressTagLLP1) <> "" Then sw.WriteLine(AddressTagLLP1)
                If Trim(AddressTagLLP2) <> "" Then sw.WriteLine(AddressTagLLP2)
                If Trim(AddressTagLLP3) <> "" Then sw.WriteLine(AddressTagLLP3)
                ' The two extra holders are written last, rate before remuneration, after the
                ' status line.
                If Trim(RateOfInterestTag) <> "" Then sw.WriteLine(RateOfInterestTag) ''Rate of Interest
                If Trim(RemunerationTag) <> "" Then sw.WriteLine(RemunerationTag) ''Remuneration
                StrCurrentLine = sr.ReadLine()
                If InStr(StrCurrentLine, EndStr, CompareMethod.Text) <> 0 Then sw.WriteLine(StrCurrentLine) ''WRITES THE EndStr
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Regroups each block that starts at a StartStr line. The four lines after the start line are
    ''' held and placed elsewhere, two cost sections are rewritten with renamed tags, and two total
    ''' lines are added before the EndStr line. Unlike the routines above, it does not stop at
    ''' &lt;/PartA_GEN2&gt; and handles every matching block to the end of the file.
    ''' </summary>
    Private Sub edfunGeneral_LT_2013(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim StrCurrentLine, COL1_112, COL2_112, COL3_112, COL1, COL2, COL3 As String
        Dim Tag11, Tag12, Tag13, Tag14 As String
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)

        While sr.Peek() > -1
            StrCurrentLine = sr.ReadLine()
            ''==========Below Condition will check for StartString & soon after EndTag line===========
            If InStr(StrCurrentLine, StartStr, CompareMethod.Text) Then
                sw.WriteLine(StrCurrentLine)
                StrCurrentLine = sr.ReadLine()
                ' Tag11 to Tag14 hold the four lines after the start line. Tag11 is written after
                ' the slump-sale block, and Tag12 to Tag14 after both cost sections.
                Tag11 = StrCurrentLine
                StrCurrentLine = sr.ReadLine()
                Tag12 = StrCurrentLine
                StrCurrentLine = sr.ReadLine()
                Tag13 = StrCurrentLine
                StrCurrentLine = sr.ReadLine()
                Tag14 = StrCurrentLine
                StrCurrentLine = sr.ReadLine()
                sw.WriteLine(StrCurrentLine)
                ' Copies through the line holding </CapGainSlumpSale>; if the line just written is
                ' already that line, the loop does not run.
                While InStr(StrCurrentLine, "</CapGainSlumpSale>", CompareMethod.Text) = 0
                    StrCurrentLine = sr.ReadLine()
                    sw.WriteLine(StrCurrentLine)
                End While
                sw.WriteLine(Tag11)
                StrCurrentLine = sr.ReadLine()
                sw.WriteLine(StrCurrentLine)
                StrCurrentLine = sr.ReadLine()
                sw.WriteLine(StrCurrentLine)
                ' The first three lines of the first cost section are held, then written after the
                ' renamed lines that follow them, so they end up at the bottom of the section.
                StrCurrentLine = sr.ReadLine() : COL1_112 = StrCurrentLine
                StrCurrentLine = sr.ReadLine() : COL2_112 = StrCurrentLine
                StrCurrentLine = sr.ReadLine() : COL3_112 = StrCurrentLine


                ' The loop starts with COL3_112 as the current line. Each later line has its cost
                ' tags renamed before it is written: because both the opening and closing names
                ' contain the substring, "<AquisitCost>500</AquisitCost>" becomes
                ' "<AquisitCostIndexed>500</AquisitCostIndexed>"; the rename is case-sensitive.
                While InStr(StrCurrentLine, "</DeductSec48>", CompareMethod.Text) = 0
                    StrCurrentLine = sr.ReadLine()
                    ' A </OtherAssetNoProviso112> line ends the loop without being written,
                    ' whereas a </DeductSec48> line is written first and then ends it.
                    If InStr(StrCurrentLine, "</OtherAssetNoProviso112>", CompareMethod.Text) Then Exit While
                    StrCurrentLine = Replace(StrCurrentLine, "AquisitCost", "AquisitCostIndexed", 1, -1, CompareMethod.Binary)
                    StrCurrentLine = Replace(StrCurrentLine, "ImproveCost", "ImproveCostIndexed", 1, -1, CompareMethod.Binary)
                    sw.WriteLine(StrCurrentLine)
                End While
                sw.WriteLine(COL1_112)
                sw.WriteLine(COL2_112)
                sw.WriteLine(COL3_112)

                StrCurrentLine = sr.ReadLine()
                sw.WriteLine(StrCurrentLine)
                StrCurrentLine = sr.ReadLine()
                sw.WriteLine(StrCurrentLine)
                StrCurrentLine = sr.ReadLine()
                sw.WriteLine(StrCurrentLine)

                ' The second section works like the first, with NoIndex suffixes and
                ' </OtherAssetProviso112> as the line that ends its loop unwritten.
                StrCurrentLine = sr.ReadLine() : COL1 = StrCurrentLine
                StrCurrentLine = sr.ReadLine() : COL2 = StrCurrentLine
                StrCurrentLine = sr.ReadLine() : COL3 = StrCurrentLine

                While InStr(StrCurrentLine, "</DeductSec48>", CompareMethod.Text) = 0
                    StrCurrentLine = sr.ReadLine()
                    If InStr(StrCurrentLine, "</OtherAssetProviso112>", CompareMethod.Text) Then Exit While
                    StrCurrentLine = Replace(StrCurrentLine, "AquisitCost", "AquisitCostNoIndex", 1, -1, CompareMethod.Binary)
                    StrCurrentLine = Replace(StrCurrentLine, "ImproveCost", "ImproveCostNoIndex", 1, -1, CompareMethod.Binary)
                    sw.WriteLine(StrCurrentLine)
                End While
                sw.WriteLine(COL1)
                sw.WriteLine(COL2)
                sw.WriteLine(COL3)
                StrCurrentLine = sr.ReadLine()
                sw.WriteLine(StrCurrentLine)
                ' The held Tag12 to Tag14 lines follow the line after the second cost section.
                sw.WriteLine(Tag12)
                sw.WriteLine(Tag13)
                sw.WriteLine(Tag14)
                StrCurrentLine = sr.ReadLine()
                ' The two total lines go just before the EndStr line: TempNewCgain1 fills
                ' TotalLTCGUS112Ex and TempNewCgain2 fills TotalLTCGUS112NotEx. If this line lacks
                ' EndStr, neither the totals nor the line are written.
                If InStr(StrCurrentLine, EndStr, CompareMethod.Text) Then
                    sw.WriteLine("<TotalLTCGUS112Ex>" & TempNewCgain1 & "</TotalLTCGUS112Ex>")
                    sw.WriteLine("<TotalLTCGUS112NotEx>" & TempNewCgain2 & "</TotalLTCGUS112NotEx>")
                    sw.WriteLine(StrCurrentLine)
                End If
            End If
        End While
        ' Closing both streams releases ClientPath and the _Dup file for the next routine that
        ' opens them.
        sr.Close()
        sw.Close()
    End Sub

End Class
