' Rearranges the order of lines inside selected blocks of an XML text file, working purely by line
' position instead of parsing the XML. Each method opens the file at ClientPath through the shared
' _sourceStream field and appends to ClientPath + "_Dup". It skips lines until one contains
' StartStr, then copies some lines of the block straight through while holding others in local
' strings and writing them after a later closing tag. Only lines inside matched blocks reach the
' output; lines between blocks are read and dropped. Because the output is opened in append mode,
' repeated calls add to the same file, so the order in which callers run these methods sets the
' order of sections in it.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.IO
Partial Public Class ZALVERIX5Form
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Moves the PAN line and the lines after it so they follow the address block, in each block
	''' that starts with StartStr, and stops at the exact line "    &lt;/PartA_GEN2&gt;". The first
	''' four characters of GlYear, read as a number, decide how many header lines are copied first
	''' and whether Status lines inside the address block are held.
	''' </summary>
	Private Sub edfunGeneral_Part_2014(ByVal StartStr As String, ByVal EndStr As String)
		
		'This Function Only For Sorting XMLTags
		'Fields PAN and AddressDetail Only
		
        _sourceStream = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fsWrite As FileStream = New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim w As New StreamWriter(fsWrite)
        Dim r As New StreamReader(_sourceStream)
        Dim LineStr, PANStr, AddrStr, AddressDetailStr As String
        Dim LLPINSTR As String
        Dim StatusStr As String
        AddressDetailStr = ""

        LLPINSTR = ""
        StatusStr = ""

        Dim AddressDetail_exist As Boolean = False
        Do While r.Peek() > -1
            LineStr = r.ReadLine()
            ' This match is exact and sensitive to case and spacing: the closing tag must carry
            ' exactly four leading spaces to end the scan, otherwise reading goes on to the end of
            ' the file.
            If LineStr = "    </PartA_GEN2>" Then
                Exit Do
            ElseIf InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim(EndStr), CompareMethod.Text) = 0 Then
                ' Held lines are reset for each block so that values from the previous block are
                ' never written again.
                PANStr = ""
                AddrStr = ""
                AddressDetailStr = ""
                LLPINSTR = ""
                StatusStr = ""

                ' The start line and the line after it are always copied in place.
                w.WriteLine(LineStr)
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                ' Extra header lines are copied in place by year: a year of 2011 gives 2 header
                ' lines, 2012 gives 4, and 2013 or later gives 5.
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    LineStr = r.ReadLine
                    w.WriteLine(LineStr)
                    LineStr = r.ReadLine
                    w.WriteLine(LineStr)
                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        LineStr = r.ReadLine
                        w.WriteLine(LineStr)
                    End If
                End If

                ' The PAN line is held only when this line contains <PAN>. Otherwise the line just
                ' read goes on to the address check without another read.
                LineStr = r.ReadLine()
                If InStr(LineStr, "<PAN>", CompareMethod.Text) Then
                    PANStr = LineStr
                    LineStr = r.ReadLine()
                End If
                AddressDetail_exist = False
                ' A line that opens the address block is only flagged here; the loop below writes
                ' it. Any other line is held in AddrStr and output after the block.
                If Trim(LineStr) = "<AddressDetail>" Then
                    AddressDetail_exist = True
                Else
                    AddrStr = LineStr
                End If


                ' For 2012 and later one more line is examined. It is either the address open tag,
                ' or a line that is held, followed by a line held as LLPINSTR when it carries
                ' <LLPIdentificationNo> or <AadhaarCardNo>, or as StatusStr when it carries
                ' <Status>. A line matching none of these is neither held nor written, since the
                ' loop below reads before it writes.
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    LineStr = r.ReadLine
                    If Trim(LineStr) = "<AddressDetail>" Then
                        AddressDetail_exist = True
                    Else
                        AddressDetailStr = LineStr
                        LineStr = r.ReadLine
                        If InStr(LineStr, "<LLPIdentificationNo>", CompareMethod.Text) Then LLPINSTR = LineStr Else If InStr(LineStr, "<AadhaarCardNo>", CompareMethod.Text) Then LLPINSTR = LineStr Else If InStr(LineStr, "<Status>", CompareMethod.Text) Then StatusStr = LineStr
                    End If
                    If Trim(LineStr) = "<AddressDetail>" Then AddressDetail_exist = True

                    ' Copies the address block through its closing tag. The open tag is written
                    ' here when it was flagged, and <Status> lines found inside are held so that
                    ' they move after the block. Example: <AddressDetail>, <City>X</City>,
                    ' <Status>Y</Status>, </AddressDetail> come out as the first, second and
                    ' fourth lines, and the Status line appears later among the held lines.
                    Do While InStr(LineStr, "</AddressDetail>", CompareMethod.Text) = 0
                        If Trim(LineStr) = "<AddressDetail>" And AddressDetail_exist = True Then w.WriteLine(LineStr)
                        LineStr = r.ReadLine()
                        If InStr(LineStr, "<Status>", CompareMethod.Text) Then
                            StatusStr = LineStr
                        Else
                            w.WriteLine(LineStr)
                        End If
                    Loop
                Else
                    ' Before 2012 every line of the address block is copied in place, Status lines
                    ' included, so they are neither held nor renamed.
                    Do While InStr(LineStr, "</AddressDetail>", CompareMethod.Text) = 0
                        If Trim(LineStr) = "<AddressDetail>" And AddressDetail_exist = True Then w.WriteLine(LineStr)
                        LineStr = r.ReadLine()
                        w.WriteLine(LineStr)
                    Loop
                End If

                ' The DOMESTIC COMPANY to DOMESTIC_COMPANY rewrite touches only held lines that
                ' carry <Status>. Replace here is case-sensitive.
                If InStr(PANStr, "<Status>", CompareMethod.Text) Then PANStr = Replace(PANStr, "DOMESTIC COMPANY", "DOMESTIC_COMPANY")
                If InStr(AddrStr, "<Status>", CompareMethod.Text) Then AddrStr = Replace(AddrStr, "DOMESTIC COMPANY", "DOMESTIC_COMPANY")
                If InStr(AddressDetailStr, "<Status>", CompareMethod.Text) Then AddressDetailStr = Replace(AddressDetailStr, "DOMESTIC COMPANY", "DOMESTIC_COMPANY")
                If InStr(LLPINSTR, "<Status>", CompareMethod.Text) Then LLPINSTR = Replace(LLPINSTR, "DOMESTIC COMPANY", "DOMESTIC_COMPANY")
                If InStr(StatusStr, "<Status>", CompareMethod.Text) Then StatusStr = Replace(StatusStr, "DOMESTIC COMPANY", "DOMESTIC_COMPANY")

                ' Held lines are written after the address block in a fixed order: PAN, address
                ' line, extra line, LLP or Aadhaar line, then Status. Empty ones are skipped.
                If Trim(PANStr) <> "" Then w.WriteLine(PANStr)
                If Trim(AddrStr) <> "" Then w.WriteLine(AddrStr)
                If Trim(AddressDetailStr) <> "" Then w.WriteLine(AddressDetailStr)
                If Trim(LLPINSTR) <> "" Then w.WriteLine(LLPINSTR)
                If Trim(StatusStr) <> "" Then w.WriteLine(StatusStr)

                ' Only one line is read after the held lines. It is written when it contains
                ' EndStr; otherwise it is dropped and scanning resumes from the next line.
                LineStr = r.ReadLine()
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    w.WriteLine(LineStr)
                End If
            End If
        Loop
        r.Close()
        w.Close()
    End Sub
	''' <summary>
	''' Performs the same reordering as the 2014 variant, with a fixed count of header lines. It
	''' also holds two more lines, &lt;RateOfInterest&gt; and &lt;RemunerationPaid&gt;, and moves
	''' them after the address block.
	''' </summary>
	Private Sub edfunGeneral_Part_2015(ByVal StartStr As String, ByVal EndStr As String)
		
		'This Function Only For Sorting XMLTags
		'Fields PAN and AddressDetail Only
		Dim AddressStr As String
		Dim AddressStr_end As String
		
		AddressStr = "<AddressDetail>"
		AddressStr_end = "</AddressDetail>"
		
		' From 2017 on, the address block is recognised by the <AddressDetailWithZipCode> tags.
		' Both the opening test and the loop end use the chosen pair.
		If Val(Mid(GlYear, 1, 4)) >= 2017 Then
			AddressStr = "<AddressDetailWithZipCode>"
			AddressStr_end = "</AddressDetailWithZipCode>"
		End If
		
        _sourceStream = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fsWrite As FileStream = New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim w As New StreamWriter(fsWrite)
        Dim r As New StreamReader(_sourceStream)
        Dim LineStr, PANStr, AddrStr, AddressDetailStr As String
        Dim LLPINSTR As String
        Dim StatusStr As String
        Dim RateOfInterestStr As String
        Dim RemunerationPaidStr As String
        AddressDetailStr = ""

        LLPINSTR = ""
        StatusStr = ""
        RateOfInterestStr = ""
        RemunerationPaidStr = ""
        Dim AddressDetail_exist As Boolean = False
        Do While r.Peek() > -1
            LineStr = r.ReadLine()
            If LineStr = "    </PartA_GEN2>" Then
                Exit Do
            ElseIf InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim(EndStr), CompareMethod.Text) = 0 Then
                PANStr = ""
                AddrStr = ""
                AddressDetailStr = ""
                LLPINSTR = ""
                StatusStr = ""
                RateOfInterestStr = ""
                RemunerationPaidStr = ""

                ' The start line plus four more lines are copied in place whatever the year,
                ' unlike the year-dependent header in the 2014 variant.
                w.WriteLine(LineStr)
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)
                LineStr = r.ReadLine()
                If InStr(LineStr, "<PAN>", CompareMethod.Text) Then
                    PANStr = LineStr
                    LineStr = r.ReadLine()
                End If
                AddressDetail_exist = False
                If Trim(LineStr) = AddressStr Then
                    AddressDetail_exist = True
                Else
                    AddrStr = LineStr
                End If


                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    LineStr = r.ReadLine
                    If Trim(LineStr) = AddressStr Then
                        AddressDetail_exist = True
                    Else
                        AddressDetailStr = LineStr
                        LineStr = r.ReadLine
                        ' The tags are tested in order, so a line carrying more than one of them
                        ' lands only in the first matching slot.
                        If InStr(LineStr, "<LLPIdentificationNo>", CompareMethod.Text) Then LLPINSTR = LineStr Else If InStr(LineStr, "<AadhaarCardNo>", CompareMethod.Text) Then LLPINSTR = LineStr Else If InStr(LineStr, "<Status>", CompareMethod.Text) Then StatusStr = LineStr Else If InStr(LineStr, "<RateOfInterest>", CompareMethod.Text) Then RateOfInterestStr = LineStr Else If InStr(LineStr, "<RemunerationPaid>", CompareMethod.Text) Then RemunerationPaidStr = LineStr
                    End If
                    If Trim(LineStr) = AddressStr Then AddressDetail_exist = True

                    ' RateOfInterest, Status and RemunerationPaid lines inside the block are held.
                    ' A later match of the same tag overwrites the earlier held line, so only the
                    ' last one is output.
                    Do While InStr(LineStr, AddressStr_end, CompareMethod.Text) = 0
                        If Trim(LineStr) = AddressStr And AddressDetail_exist = True Then w.WriteLine(LineStr)
                        LineStr = r.ReadLine()
                        If InStr(LineStr, "<RateOfInterest>", CompareMethod.Text) Then
                            RateOfInterestStr = LineStr
                        ElseIf InStr(LineStr, "<Status>", CompareMethod.Text) Then
                            StatusStr = LineStr
                        ElseIf InStr(LineStr, "<RemunerationPaid>", CompareMethod.Text) Then
                            RemunerationPaidStr = LineStr
                        Else
                            w.WriteLine(LineStr)
                        End If
                    Loop
                Else
                    Do While InStr(LineStr, AddressStr_end, CompareMethod.Text) = 0
                        If Trim(LineStr) = AddressStr And AddressDetail_exist = True Then w.WriteLine(LineStr)
                        LineStr = r.ReadLine()
                        w.WriteLine(LineStr)
                    Loop
                End If

                ' RateOfInterestStr and RemunerationPaidStr are not passed through this rewrite.
                If InStr(PANStr, "<Status>", CompareMethod.Text) Then PANStr = Replace(PANStr, "DOMESTIC COMPANY", "DOMESTIC_COMPANY")
                If InStr(AddrStr, "<Status>", CompareMethod.Text) Then AddrStr = Replace(AddrStr, "DOMESTIC COMPANY", "DOMESTIC_COMPANY")
                If InStr(AddressDetailStr, "<Status>", CompareMethod.Text) Then AddressDetailStr = Replace(AddressDetailStr, "DOMESTIC COMPANY", "DOMESTIC_COMPANY")
                If InStr(LLPINSTR, "<Status>", CompareMethod.Text) Then LLPINSTR = Replace(LLPINSTR, "DOMESTIC COMPANY", "DOMESTIC_COMPANY")
                If InStr(StatusStr, "<Status>", CompareMethod.Text) Then StatusStr = Replace(StatusStr, "DOMESTIC COMPANY", "DOMESTIC_COMPANY")

                If Trim(PANStr) <> "" Then w.WriteLine(PANStr)
                If Trim(AddrStr) <> "" Then w.WriteLine(AddrStr)
                If Trim(AddressDetailStr) <> "" Then w.WriteLine(AddressDetailStr)
                If Trim(LLPINSTR) <> "" Then w.WriteLine(LLPINSTR)
                If Trim(StatusStr) <> "" Then w.WriteLine(StatusStr)
                ' The two extra held lines go last, after Status.
                If Trim(RateOfInterestStr) <> "" Then w.WriteLine(RateOfInterestStr)
                If Trim(RemunerationPaidStr) <> "" Then w.WriteLine(RemunerationPaidStr)

                LineStr = r.ReadLine()
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    w.WriteLine(LineStr)
                End If
            End If
        Loop
        r.Close()
        w.Close()
    End Sub
	''' <summary>
	''' Reorders a capital-gains block. Lines at fixed offsets after StartStr are held and written
	''' after later closing tags, and the two asset sub-blocks have their AquisitCost and
	''' ImproveCost tag names renamed. Unlike the Part variants, it does not stop at
	''' &lt;/PartA_GEN2&gt; and does not exclude start lines that also contain EndStr.
	''' </summary>
	Private Sub edfunGeneral_LT_2013(ByVal StartStr As String, ByVal EndStr As String)
		
		'This Function Only For Sorting XMLTags
		Dim LineStr As String
        _sourceStream = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fsWrite As FileStream = New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim w As New StreamWriter(fsWrite)
        Dim r As New StreamReader(_sourceStream)
        Do While r.Peek() > -1
            LineStr = r.ReadLine()
            If InStr(LineStr, StartStr, CompareMethod.Text) Then
                w.WriteLine(LineStr)


                ' The four lines right after the start line are held by position alone. Their tags
                ' are not checked, so the input must have them in this order.
                LineStr = r.ReadLine()
                Dim CapGainSlumpSaleIntStr As String = LineStr

                LineStr = r.ReadLine()
                Dim FullValueConsdStr As String = LineStr

                LineStr = r.ReadLine()
                Dim AquisitCostStr As String = LineStr

                LineStr = r.ReadLine()
                Dim ImproveCostStr As String = LineStr

                ' The fifth line is copied, and the loop copies up to and including the
                ' </CapGainSlumpSale> line; the first held line is written after that.
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                Do While InStr(LineStr, "</CapGainSlumpSale>", CompareMethod.Text) = 0
                    LineStr = r.ReadLine()
                    w.WriteLine(LineStr)
                Loop

                w.WriteLine(CapGainSlumpSaleIntStr)

                ' Two lines are copied in place, then three lines are held for the first asset
                ' sub-block.
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                Dim OtherAssetFullValueConsdStr As String = LineStr


                LineStr = r.ReadLine()
                Dim NPOtherAssetAquisitCostStr As String = LineStr

                LineStr = r.ReadLine()
                Dim ImproveCostStr_other As String = LineStr

                ' Copies the sub-block with tag names renamed across the whole line, for example
                ' <AquisitCost>100</AquisitCost> becomes
                ' <AquisitCostIndexed>100</AquisitCostIndexed>, and Replace is case-sensitive. The
                ' loop ends on reading a line containing </OtherAssetNoProviso112>, before that
                ' line is renamed or written, or once a copied line contains </DeductSec48>.
                Do While InStr(LineStr, "</DeductSec48>", CompareMethod.Text) = 0
                    LineStr = r.ReadLine()
                    If InStr(LineStr, "</OtherAssetNoProviso112>", CompareMethod.Text) Then
                        Exit Do
                    Else
                        LineStr = Replace(LineStr, "AquisitCost", "AquisitCostIndexed")
                        LineStr = Replace(LineStr, "ImproveCost", "ImproveCostIndexed")
                        w.WriteLine(LineStr)
                    End If
                Loop
                ' The three held lines follow the renamed lines of the first sub-block.
                w.WriteLine(OtherAssetFullValueConsdStr)
                w.WriteLine(NPOtherAssetAquisitCostStr)
                w.WriteLine(ImproveCostStr_other)

                ' Three lines are copied in place, then three lines are held for the second asset
                ' sub-block.
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                Dim AltOtherAssetFullValueConsdStr As String = LineStr


                LineStr = r.ReadLine()
                Dim AltNPOtherAssetAquisitCostStr As String = LineStr

                LineStr = r.ReadLine()
                Dim AltImproveCostStr_other As String = LineStr

                ' Works like the first sub-block, but the tags get the NoIndex suffix and the loop
                ' ends at </OtherAssetProviso112>.
                Do While InStr(LineStr, "</DeductSec48>", CompareMethod.Text) = 0
                    LineStr = r.ReadLine()
                    If InStr(LineStr, "</OtherAssetProviso112>", CompareMethod.Text) Then
                        Exit Do
                    Else
                        LineStr = Replace(LineStr, "AquisitCost", "AquisitCostNoIndex")
                        LineStr = Replace(LineStr, "ImproveCost", "ImproveCostNoIndex")
                        w.WriteLine(LineStr)
                    End If
                Loop
                w.WriteLine(AltOtherAssetFullValueConsdStr)
                w.WriteLine(AltNPOtherAssetAquisitCostStr)
                w.WriteLine(AltImproveCostStr_other)
                ' One line is copied, then the three remaining held lines from the top of the
                ' block follow it.
                LineStr = r.ReadLine()

                w.WriteLine(LineStr)
                w.WriteLine(FullValueConsdStr)
                w.WriteLine(AquisitCostStr)
                w.WriteLine(ImproveCostStr)
                LineStr = r.ReadLine()
                ' The two total lines, built from TempNewCgain1 and TempNewCgain2 as they stand at
                ' this moment, are written before this line only when it contains EndStr.
                ' Otherwise neither the totals nor this line are output.
                If InStr(LineStr, EndStr, CompareMethod.Text) Then

                    w.WriteLine("<TotalLTCGUS112Ex>" & TempNewCgain1 & "</TotalLTCGUS112Ex>")
                    w.WriteLine("<TotalLTCGUS112NotEx>" & TempNewCgain2 & "</TotalLTCGUS112NotEx>")

                    w.WriteLine(LineStr)
                End If
            End If
        Loop
        r.Close()
        w.Close()
    End Sub
	''' <summary>
	''' Reorders a short-term capital-gains block. Five lines after StartStr are held and written
	''' near the end, and thirteen lines are copied in place. In each of two DeductSec48 sections, a
	''' run of balance lines is held and moved after the section's closing tag.
	''' </summary>
	Private Sub edfunGeneral_ST_2013(ByVal StartStr As String, ByVal EndStr As String)
		'This Function Only For Sorting XMLTags
		Dim LineStr As String
        _sourceStream = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fsWrite As FileStream = New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim w As New StreamWriter(fsWrite)
        Dim r As New StreamReader(_sourceStream)
        Do While r.Peek() > -1
            LineStr = r.ReadLine()
            If InStr(LineStr, StartStr, CompareMethod.Text) Then
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                Dim CapGainSlumpSaleIntStr As String = LineStr

                LineStr = r.ReadLine()
                Dim FullValueConsdStr As String = LineStr

                LineStr = r.ReadLine()
                Dim AquisitCostStr As String = LineStr

                LineStr = r.ReadLine()
                Dim ImproveCostStr As String = LineStr

                LineStr = r.ReadLine()
                Dim ExpenditureStr As String = LineStr

                ' Thirteen fixed lines are copied in place here. A change in the number of
                ' elements before the balance lines shifts every later position.
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                ' The four slots fill in order, so the first line decides the shape. If it
                ' contains <BalanceCG> it is held, and three or four lines are held in all;
                ' otherwise it is copied and the next two or three are held. A fourth line that is
                ' exactly <DeductSec48> after trimming is copied instead of held. Example:
                ' <BalanceCG>, A, B, <DeductSec48> gives D111=<BalanceCG>, D111a=A, Z112=B and
                ' leaves Z113 empty.
                Dim BalanceStr_D111 As String = ""
                Dim BalanceStr_D111a As String = ""
                Dim BalanceStr_Z112 As String = ""
                Dim BalanceStr_Z113 As String = ""
                LineStr = r.ReadLine()
                If InStr(Trim(LineStr), "<BalanceCG>", CompareMethod.Text) Then
                    BalanceStr_D111 = LineStr
                Else
                    w.WriteLine(LineStr)
                End If

                LineStr = r.ReadLine()
                If BalanceStr_D111 = "" Then
                    BalanceStr_D111 = LineStr
                Else
                    BalanceStr_D111a = LineStr
                End If

                LineStr = r.ReadLine()
                If BalanceStr_D111a = "" Then
                    BalanceStr_D111a = LineStr
                Else
                    BalanceStr_Z112 = LineStr
                End If

                LineStr = r.ReadLine()
                If Trim(LineStr) = "<DeductSec48>" Then
                    w.WriteLine(LineStr)
                Else
                    If BalanceStr_Z112 = "" Then
                        BalanceStr_Z112 = LineStr
                    Else
                        BalanceStr_Z113 = LineStr
                    End If
                End If

                ' Copies through </DeductSec48>; if the fourth line was held, copying starts with
                ' the line after it. The held lines follow, and the two later slots are written
                ' only when filled.
                Do While InStr(LineStr, "</DeductSec48>", CompareMethod.Text) = 0
                    LineStr = r.ReadLine()
                    w.WriteLine(LineStr)
                Loop

                w.WriteLine(BalanceStr_D111)
                w.WriteLine(BalanceStr_D111a)
                If BalanceStr_Z112 <> "" Then w.WriteLine(BalanceStr_Z112)
                If BalanceStr_Z113 <> "" Then w.WriteLine(BalanceStr_Z113)

                ' Three lines are copied. Then four balance lines of the second section are held
                ' unconditionally and written after its </DeductSec48>, all four even if empty.
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)


                LineStr = r.ReadLine()
                BalanceStr_D111 = LineStr

                LineStr = r.ReadLine()
                BalanceStr_D111a = LineStr

                LineStr = r.ReadLine()
                BalanceStr_Z112 = LineStr

                LineStr = r.ReadLine()
                BalanceStr_Z113 = LineStr
                Do While InStr(LineStr, "</DeductSec48>", CompareMethod.Text) = 0
                    LineStr = r.ReadLine()
                    w.WriteLine(LineStr)
                Loop
                w.WriteLine(BalanceStr_D111)
                w.WriteLine(BalanceStr_D111a)
                w.WriteLine(BalanceStr_Z112)
                w.WriteLine(BalanceStr_Z113)
                ' One line is copied after the second section, then the five lines held at the
                ' start of the block follow.
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                w.WriteLine(CapGainSlumpSaleIntStr)
                w.WriteLine(FullValueConsdStr)
                w.WriteLine(AquisitCostStr)
                w.WriteLine(ImproveCostStr)
                w.WriteLine(ExpenditureStr)

                ' The line after the held lines is written only if it contains EndStr; otherwise
                ' it is dropped.
                LineStr = r.ReadLine()
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    w.WriteLine(LineStr)
                End If
            End If
        Loop
        r.Close()
        w.Close()
    End Sub
	''' <summary>
	''' Handles another short-term layout. Six lines after StartStr are held, the rest of the
	''' slump-sale section is copied through &lt;/CapGainSlumpSale&gt;, and the first held line
	''' follows it. One DeductSec48 section has four held balance lines moved after its closing tag,
	''' and the remaining five held lines come just before the end line.
	''' </summary>
	Private Sub edfunGeneral_ST(ByVal StartStr As String, ByVal EndStr As String)
		
		'This Function Only For Sorting XMLTags
		Dim LineStr As String
        _sourceStream = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fsWrite As FileStream = New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim w As New StreamWriter(fsWrite)
        Dim r As New StreamReader(_sourceStream)
        Do While r.Peek() > -1
            LineStr = r.ReadLine()
            If InStr(LineStr, StartStr, CompareMethod.Text) Then
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                Dim CapGainSlumpSaleIntStr As String = LineStr

                LineStr = r.ReadLine()
                Dim FullValueConsdStr As String = LineStr

                LineStr = r.ReadLine()
                Dim AquisitCostStr As String = LineStr

                LineStr = r.ReadLine()
                Dim ImproveCostStr As String = LineStr

                LineStr = r.ReadLine()
                Dim ExpenditureStr As String = LineStr

                ' The copy loop starts by testing this sixth held line, so if it contains
                ' </CapGainSlumpSale>, nothing more of that section is copied.
                LineStr = r.ReadLine()
                Dim LineSTr_DS As String = LineStr

                Do While InStr(LineStr, "</CapGainSlumpSale>", CompareMethod.Text) = 0
                    LineStr = r.ReadLine()
                    w.WriteLine(LineStr)
                Loop

                w.WriteLine(CapGainSlumpSaleIntStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)


                ' The four lines after the two copied lines are held and written after the copied
                ' run ending in </DeductSec48>.
                LineStr = r.ReadLine()
                Dim BalanceStr_D111 As String = LineStr

                LineStr = r.ReadLine()
                Dim BalanceStr_D111a As String = LineStr

                LineStr = r.ReadLine()
                Dim BalanceStr_Z112 As String = LineStr

                LineStr = r.ReadLine()
                Dim BalanceStr_Z113 As String = LineStr
                Do While InStr(LineStr, "</DeductSec48>", CompareMethod.Text) = 0
                    LineStr = r.ReadLine()
                    w.WriteLine(LineStr)
                Loop
                w.WriteLine(BalanceStr_D111)
                w.WriteLine(BalanceStr_D111a)
                w.WriteLine(BalanceStr_Z112)
                w.WriteLine(BalanceStr_Z113)
                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                ' Held lines two to six follow the copied line, in their input order.
                w.WriteLine(FullValueConsdStr)
                w.WriteLine(AquisitCostStr)
                w.WriteLine(ImproveCostStr)
                w.WriteLine(ExpenditureStr)
                w.WriteLine(LineSTr_DS)

                LineStr = r.ReadLine()
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    w.WriteLine(LineStr)
                End If
            End If
        Loop
        r.Close()
        w.Close()
    End Sub
	''' <summary>
	''' Long-term counterpart of edfunGeneral_ST. Three lines after StartStr are held. The two asset
	''' sub-blocks are copied with AquisitCost and ImproveCost renamed to their Indexed and NoIndex
	''' forms, each followed by three of its own held lines. The second and third top-level held
	''' lines are written just before the end line.
	''' </summary>
	Private Sub edfunGeneral_LT(ByVal StartStr As String, ByVal EndStr As String)
		
		'This Function Only For Sorting XMLTags
		Dim LineStr As String
        _sourceStream = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fsWrite As FileStream = New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim w As New StreamWriter(fsWrite)
        Dim r As New StreamReader(_sourceStream)
        Do While r.Peek() > -1
            LineStr = r.ReadLine()
            If InStr(LineStr, StartStr, CompareMethod.Text) Then
                w.WriteLine(LineStr)

                ' Only three lines are held at the top, fewer than in the other capital-gains
                ' variants. The third held line is also where the copy loop starts testing for
                ' </CapGainSlumpSale>.
                LineStr = r.ReadLine()
                Dim CapGainSlumpSaleIntStr As String = LineStr

                LineStr = r.ReadLine()
                Dim FullValueConsdStr As String = LineStr

                LineStr = r.ReadLine()
                Dim LineSTr_DS As String = LineStr

                Do While InStr(LineStr, "</CapGainSlumpSale>", CompareMethod.Text) = 0
                    LineStr = r.ReadLine()
                    w.WriteLine(LineStr)
                Loop

                w.WriteLine(CapGainSlumpSaleIntStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                ' Three lines are held for the first sub-block, and the rename loop tests the
                ' third of them for </DeductSec48> before reading on.
                LineStr = r.ReadLine()
                Dim AquisitCostStr As String = LineStr

                LineStr = r.ReadLine()
                Dim ImproveCostStr As String = LineStr

                LineStr = r.ReadLine()
                Dim ExpenditureStr As String = LineStr

                Do While InStr(LineStr, "</DeductSec48>", CompareMethod.Text) = 0
                    LineStr = r.ReadLine()
                    If InStr(LineStr, "</OtherAssetNoProviso112>", CompareMethod.Text) Then
                        Exit Do
                    Else
                        LineStr = Replace(LineStr, "AquisitCost", "AquisitCostIndexed")
                        LineStr = Replace(LineStr, "ImproveCost", "ImproveCostIndexed")
                        w.WriteLine(LineStr)
                    End If
                Loop
                w.WriteLine(AquisitCostStr)
                w.WriteLine(ImproveCostStr)
                w.WriteLine(ExpenditureStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                w.WriteLine(LineStr)

                LineStr = r.ReadLine()
                Dim AquisitCostStr_1 As String = LineStr

                LineStr = r.ReadLine()
                Dim ImproveCostStr_1 As String = LineStr

                LineStr = r.ReadLine()
                Dim ExpenditureStr_1 As String = LineStr

                ' The second sub-block gets the NoIndex suffix, and its loop ends at
                ' </OtherAssetProviso112>.
                Do While InStr(LineStr, "</DeductSec48>", CompareMethod.Text) = 0
                    LineStr = r.ReadLine()
                    If InStr(LineStr, "</OtherAssetProviso112>", CompareMethod.Text) Then
                        Exit Do
                    Else
                        LineStr = Replace(LineStr, "AquisitCost", "AquisitCostNoIndex")
                        LineStr = Replace(LineStr, "ImproveCost", "ImproveCostNoIndex")
                        w.WriteLine(LineStr)
                    End If
                Loop
                w.WriteLine(AquisitCostStr_1)
                w.WriteLine(ImproveCostStr_1)
                w.WriteLine(ExpenditureStr_1)
                ' One line is copied, then the two remaining top-level held lines follow it.
                LineStr = r.ReadLine()

                w.WriteLine(LineStr)
                w.WriteLine(FullValueConsdStr)
                w.WriteLine(LineSTr_DS)
                LineStr = r.ReadLine()
                ' The end line is written only when it contains EndStr; otherwise it is dropped
                ' and scanning resumes.
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    w.WriteLine(LineStr)
                End If
            End If
        Loop
        r.Close()
        w.Close()
    End Sub
End Class
