' Produces a reordered copy of capital-gains sections of the client's text file, and appends MAT
' and AMT tax elements built from database rows, all written to a sibling file named ClientPath
' plus "_Dup" that is opened in append mode. The edfunGeneral_ST_2013, edfunGeneral_ST and
' edfunGeneral_LT routines stream ClientPath line by line. For each block that starts with a line
' containing StartStr, they hold back lines by position, copy the lines in between, and write the
' held lines after closing tags such as </CapGainSlumpSale> and </DeductSec48>. The New, AMT and
' AMT_2019 routines do not read the input file; they write fixed elements from efile, zalverix_1
' and ret_mat rows keyed by Glcode, and some tags depend on the first four characters of GlYear.
' Each routine assigns the shared fs field and closes its own reader and writer, so the _Dup file
' grows with each call and its content follows call order.
Imports System.IO
Imports VB = Microsoft.VisualBasic
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For each line that matches StartStr (case-insensitive InStr), writes that line, holds the
    ''' next five, and copies thirteen. It then sorts up to four more lines into held slots or
    ''' straight to output, depending on whether a &lt;BalanceCG&gt; or &lt;DeductSec48&gt; line
    ''' appears where expected. The five lines held first are written last, just before the EndStr
    ''' line. Positions are counted rather than parsed, so each block must have exactly this line
    ''' layout.
    ''' </summary>
    Private Sub edfunGeneral_ST_2013(ByVal StartStr As String, ByVal EndStr As String)
        'STCG
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsTemp As New FileStream(ClientPath & "_Dup", FileMode.Append)
        ' Each slot holds one whole raw line, with indentation and tags included, and is written
        ' back unchanged.
        Dim S15Str, STR20Str, S15LTextStr, S20LTextStr, S15I1str, S20I1Str, S15TotalLStr, S20TotalLStr As String
        Dim STcg15Str As String
        Dim sw As New StreamWriter(fsTemp)
        Dim strread As New StreamReader(fs)
        Dim temp As String
        ' Only lines inside a StartStr block are written; any other line is read and dropped.
        While strread.Peek() > -1
            temp = strread.ReadLine()
            If InStr(temp, StartStr, CompareMethod.Text) <> 0 Then
                sw.WriteLine(temp)
                ' The five lines after the StartStr line are held by position and written back at
                ' the end of the block.
                temp = strread.ReadLine
                STcg15Str = temp
                temp = strread.ReadLine
                S15Str = temp
                temp = strread.ReadLine
                STR20Str = temp
                temp = strread.ReadLine
                S15I1str = temp
                temp = strread.ReadLine
                S15TotalLStr = temp
                ' Thirteen lines pass through unchanged; the count is fixed, so the input must
                ' have exactly this many lines here.
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                ' Clears the four slots so the checks below can tell which slot the next lines
                ' fill.
                S15LTextStr = ""
                S20LTextStr = ""
                S20I1Str = ""
                S20TotalLStr = ""
                temp = strread.ReadLine
                ' A line containing <BalanceCG> fills the first slot; otherwise it passes through,
                ' and the next line takes the first slot, which shifts every later assignment down
                ' by one.
                If InStr((Trim(temp)), "<BalanceCG>", CompareMethod.Text) <> 0 Then
                    S15LTextStr = temp
                Else
                    sw.WriteLine(temp)
                End If
                temp = strread.ReadLine
                If S15LTextStr = "" Then
                    S15LTextStr = temp
                Else
                    S20LTextStr = temp
                End If
                temp = strread.ReadLine
                If S20LTextStr = "" Then
                    S20LTextStr = temp
                Else
                    S20I1Str = temp
                End If
                temp = strread.ReadLine
                ' A bare <DeductSec48> line passes through; otherwise the line fills the next
                ' empty slot. Example: with <BalanceCG> found, the following lines go to
                ' S20LTextStr, S20I1Str and S20TotalLStr; without it, S15LTextStr, S20LTextStr and
                ' S20I1Str are filled and S20TotalLStr stays empty.
                If Trim(temp) = "<DeductSec48>" Then
                    sw.WriteLine(temp)
                Else
                    If S20I1Str = "" Then
                        S20I1Str = temp
                    Else
                        S20TotalLStr = temp
                    End If
                End If

                ' Copies lines through the first one containing </DeductSec48>. The test runs
                ' before reading, so if the line just classified already holds that tag, nothing
                ' is copied here.
                While InStr(temp, "</DeductSec48>", CompareMethod.Text) = 0
                    temp = strread.ReadLine
                    sw.WriteLine(temp)
                End While
                ' Held lines follow the closing tag; the last two slots are skipped when empty so
                ' no blank lines are written.
                sw.WriteLine(S15LTextStr)
                sw.WriteLine(S20LTextStr)
                If S20I1Str <> "" Then
                    sw.WriteLine(S20I1Str)
                End If
                If S20TotalLStr <> "" Then
                    sw.WriteLine(S20TotalLStr)
                End If

                ' Second section: three lines pass through, then four are held and written after
                ' the next </DeductSec48>. The loop test starts on the fourth held line.
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                S15LTextStr = temp
                temp = strread.ReadLine
                S20LTextStr = temp
                temp = strread.ReadLine
                S20I1Str = temp
                temp = strread.ReadLine
                S20TotalLStr = temp
                While InStr(temp, "</DeductSec48>", CompareMethod.Text) = 0
                    temp = strread.ReadLine
                    sw.WriteLine(temp)
                End While

                sw.WriteLine(S15LTextStr)
                sw.WriteLine(S20LTextStr)
                sw.WriteLine(S20I1Str)
                sw.WriteLine(S20TotalLStr)


                ' One line passes through, then the five lines held at the start of the block are
                ' written in their original order.
                temp = strread.ReadLine
                sw.WriteLine(temp)


                sw.WriteLine(STcg15Str)
                sw.WriteLine(S15Str)
                sw.WriteLine(STR20Str)
                sw.WriteLine(S15I1str)
                sw.WriteLine(S15TotalLStr)

                ' The line after the block is written only if it contains EndStr; otherwise it is
                ' dropped and scanning resumes with the next line.
                temp = strread.ReadLine
                If InStr(temp, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(temp)
                End If

            End If
        End While
        ' Closing the reader also closes the shared fs stream, which releases ClientPath for the
        ' next routine.
        strread.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Uses the same scheme as edfunGeneral_ST_2013 with a different layout. Of the six lines held
    ''' after the StartStr line, the first is written right after &lt;/CapGainSlumpSale&gt;. The
    ''' other five are written at the end of the block, before the EndStr line, in the order they
    ''' were read.
    ''' </summary>
    Private Sub edfunGeneral_ST(ByVal StartStr As String, ByVal EndStr As String)
        'STCG
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsTemp As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim STcg20Str, S15Str, STR20Str, S15LTextStr, S20LTextStr, S15I1str, S20I1Str, S15TotalLStr, S20TotalLStr As String
        Dim STcg15Str As String
        Dim sw As New StreamWriter(fsTemp)
        Dim strread As New StreamReader(fs)
        Dim temp As String
        While strread.Peek() > -1
            temp = strread.ReadLine()
            If InStr(temp, StartStr, CompareMethod.Text) <> 0 Then
                sw.WriteLine(temp)
                temp = strread.ReadLine
                STcg20Str = temp
                temp = strread.ReadLine
                S15Str = temp
                temp = strread.ReadLine
                STR20Str = temp
                temp = strread.ReadLine
                S15I1str = temp
                temp = strread.ReadLine
                S15TotalLStr = temp
                temp = strread.ReadLine
                STcg15Str = temp
                ' The loop test begins on the sixth held line, so lines are copied through the one
                ' containing </CapGainSlumpSale>, and STcg20Str follows it directly.
                While InStr(temp, "</CapGainSlumpSale>", CompareMethod.Text) = 0
                    temp = strread.ReadLine
                    sw.WriteLine(temp)
                End While
                sw.WriteLine(STcg20Str)
                ' Two lines pass through, then four are held and moved to after the following
                ' </DeductSec48>.
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                S15LTextStr = temp
                temp = strread.ReadLine
                S20LTextStr = temp
                temp = strread.ReadLine
                S20I1Str = temp
                temp = strread.ReadLine
                S20TotalLStr = temp
                While InStr(temp, "</DeductSec48>", CompareMethod.Text) = 0
                    temp = strread.ReadLine
                    sw.WriteLine(temp)
                End While

                sw.WriteLine(S15LTextStr)
                sw.WriteLine(S20LTextStr)
                sw.WriteLine(S20I1Str)
                sw.WriteLine(S20TotalLStr)


                temp = strread.ReadLine
                sw.WriteLine(temp)
                sw.WriteLine(S15Str)
                sw.WriteLine(STR20Str)
                sw.WriteLine(S15I1str)
                sw.WriteLine(S15TotalLStr)
                sw.WriteLine(STcg15Str)
                temp = strread.ReadLine
                If InStr(temp, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(temp)
                End If

            End If
        End While
        strread.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Long-term version. It holds three lines after the StartStr line and writes the first of them
    ''' after &lt;/CapGainSlumpSale&gt;. In each of the two asset sections it renames cost tags and
    ''' puts that section's three held lines where the section's closing tag stood. The other two
    ''' lines held first close the block before the EndStr line.
    ''' </summary>
    Private Sub edfunGeneral_LT(ByVal StartStr As String, ByVal EndStr As String)
        'LTCG
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsTemp As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim LtcgRateStr, LTR20Str, LTcg20Str, LTOtherStr, LTOtherRateStr, LTOther20Str, LTProvisoStr, LTProvisoRateStr, LTProviso20Str As String
        Dim sw As New StreamWriter(fsTemp)
        Dim strread As New StreamReader(fs)
        Dim temp As String
        While strread.Peek() > -1
            temp = strread.ReadLine()
            If InStr(temp, StartStr, CompareMethod.Text) <> 0 Then
                sw.WriteLine(temp)
                temp = strread.ReadLine
                LTR20Str = temp
                temp = strread.ReadLine
                LtcgRateStr = temp
                temp = strread.ReadLine
                LTcg20Str = temp
                While InStr(temp, "</CapGainSlumpSale>", CompareMethod.Text) = 0
                    temp = strread.ReadLine
                    sw.WriteLine(temp)
                End While

                sw.WriteLine(LTR20Str)

                temp = strread.ReadLine
                sw.WriteLine(temp)

                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                LTOtherStr = temp
                temp = strread.ReadLine
                LTOtherRateStr = temp
                temp = strread.ReadLine
                LTOther20Str = temp
                ' Copies lines until one contains </OtherAssetNoProviso112>; that line is read but
                ' not written, and the three held lines take its place. The loop also ends after
                ' writing a line that contains </DeductSec48>.
                While InStr(temp, "</DeductSec48>", CompareMethod.Text) = 0
                    temp = strread.ReadLine
                    If InStr(temp, "</OtherAssetNoProviso112>", CompareMethod.Text) Then
                        Exit While
                    Else
                        ' Replacement is by plain substring, so opening and closing tags both
                        ' change: <AquisitCost>100</AquisitCost> becomes
                        ' <AquisitCostIndexed>100</AquisitCostIndexed>. A line that already
                        ' carries the suffix gets it a second time.
                        temp = Replace(temp, "AquisitCost", "AquisitCostIndexed")
                        temp = Replace(temp, "ImproveCost", "ImproveCostIndexed")
                        sw.WriteLine(temp)
                    End If
                End While


                sw.WriteLine(LTOtherStr)
                sw.WriteLine(LTOtherRateStr)
                sw.WriteLine(LTOther20Str)

                ' Three lines pass through before the proviso section's three lines are held.
                temp = strread.ReadLine
                sw.WriteLine(temp)


                temp = strread.ReadLine
                sw.WriteLine(temp)

                temp = strread.ReadLine
                sw.WriteLine(temp)
                temp = strread.ReadLine
                LTProvisoStr = temp
                temp = strread.ReadLine
                LTProvisoRateStr = temp
                temp = strread.ReadLine
                LTProviso20Str = temp
                ' Same copy as the section above, but it stops at </OtherAssetProviso112>, which
                ' is dropped, and the cost tags get the NoIndex suffix instead.
                While InStr(temp, "</DeductSec48>", CompareMethod.Text) = 0
                    temp = strread.ReadLine
                    If InStr(temp, "</OtherAssetProviso112>", CompareMethod.Text) Then
                        Exit While
                    Else
                        temp = Replace(temp, "AquisitCost", "AquisitCostNoIndex")
                        temp = Replace(temp, "ImproveCost", "ImproveCostNoIndex")
                        sw.WriteLine(temp)
                    End If
                End While
                sw.WriteLine(LTProvisoStr)
                sw.WriteLine(LTProvisoRateStr)
                sw.WriteLine(LTProviso20Str)
                ' One line passes through, then the second and third lines held at the block's
                ' start are written.
                temp = strread.ReadLine

                sw.WriteLine(temp)
                sw.WriteLine(LtcgRateStr)
                sw.WriteLine(LTcg20Str)


                temp = strread.ReadLine
                If InStr(temp, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(temp)
                End If

            End If
        End While
        strread.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Writes a TaxPayableOnDeemedTI element from two lookups keyed by Glcode: the tax comes from
    ''' zalverix_1.fig_mattax and the cess from efile.num2 for type MATT. ClientPath is opened, so
    ''' it must exist, but none of its lines are read.
    ''' </summary>
    Private Sub edfunGeneral_New()

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsTemp As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fsTemp)
        Dim strread As New StreamReader(fs)
        Dim rsnew As ADODB.Recordset
        Dim mattax As Double
        Dim mateduce As Double
        Dim rs As ADODB.Recordset
        rsnew = New ADODB.Recordset
        mattax = 0
        mateduce = 0
        rs = New ADODB.Recordset
        ' Glcode is trimmed and each single quote is doubled so the value fits inside the SQL
        ' string literal.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATT'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        rsnew.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        sw.WriteLine(" <TaxPayableOnDeemedTI>")
        If rsnew.RecordCount > 0 Then
            ' Appending an empty string turns a Null field into a string, so Val returns 0 instead
            ' of failing; the same value is kept in mattax for the total.
            sw.WriteLine("   <TaxDeemedTISec115JC>" & Val(rsnew.Fields("fig_mattax").Value & "") & "</TaxDeemedTISec115JC>")
            mattax = (Val(rsnew.Fields("fig_mattax").Value & ""))
        Else
            sw.WriteLine("   <TaxDeemedTISec115JC>" & 0 & "</TaxDeemedTISec115JC>")
        End If
        ' The first four characters of GlYear are read as a year, so a GlYear starting 2014 gives
        ' 2014; from that year on, a zero Surcharge element is included.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            sw.WriteLine("   <Surcharge>" & "0" & "</Surcharge>")
        End If
        ' Cess comes from num2 only when a MATT row exists and the tax is positive, so a zero tax
        ' always gives zero cess.
        If rs.RecordCount > 0 Then
            If mattax > 0 Then
                sw.WriteLine("   <EducationCess>" & Val(rs.Fields("num2").Value & "") & "</EducationCess>")
                mateduce = (Val(rs.Fields("num2").Value & ""))
            Else
                sw.WriteLine("   <EducationCess>" & 0 & "</EducationCess>")
            End If
        Else
            sw.WriteLine("   <EducationCess>" & 0 & "</EducationCess>")
        End If
        ' + binds tighter than &, so the two figures are summed before concatenation: a tax of
        ' 1500 and a cess of 45 give <TotalTax>1545</TotalTax>.
        sw.WriteLine("   <TotalTax>" & mattax + mateduce & "</TotalTax>")
        sw.WriteLine(" </TaxPayableOnDeemedTI>")
        rs.Close()
        rsnew.Close()
        strread.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Appends ZALVERIXScheduleAMT from the client's ret_mat row; with no row every figure is 0 but the
    ''' tag layout stays the same.
    ''' </summary>
    Private Sub edfunGeneral_AMT()
        ' ClientPath is opened and closed but never read; FileMode.Open still requires it to
        ' exist.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsTemp As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fsTemp)
        Dim strread As New StreamReader(fs)
        Dim mattax As Double
        Dim mateduce As Double
        Dim rs As ADODB.Recordset
        Dim strSection20 As String
        rs = New ADODB.Recordset
        ' A client-side cursor makes RecordCount hold the real row count.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        mattax = 0
        mateduce = 0
        rs.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        sw.WriteLine("  <ZALVERIXScheduleAMT>")
        ' The fields fig_3, fig_4a, fig_4b, fig_4i, fig_6 and fig_7 supply the six figures; with
        ' several rows, only the current (first) record's fields are used.
        If rs.RecordCount > 0 Then
            sw.WriteLine("    <TotalIncItem11>" & Val(rs.Fields("fig_3").Value & "") & "</TotalIncItem11>")
            sw.WriteLine("    <AdjustmentSec115JC>")
            sw.WriteLine("        <DeductClaimSec6A>" & Val(rs.Fields("fig_4a").Value & "") & "</DeductClaimSec6A>")
            sw.WriteLine("        <DeductClaimSec10AA>" & Val(rs.Fields("fig_4b").Value & "") & "</DeductClaimSec10AA>")
            ' From 2015 on, DeductClaimSec35AD is always written as 0 in both branches, so the
            ' layout is the same whether or not a row exists.
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                strSection20 = "<" & "DeductClaimSec35AD>" & "0" & "</DeductClaimSec35AD>"
                sw.WriteLine(strSection20)
            End If
            ' Total is taken from fig_4i as stored, not summed from the deduction lines above.
            sw.WriteLine("        <Total>" & Val(rs.Fields("fig_4i").Value & "") & "</Total>")
            sw.WriteLine("    </AdjustmentSec115JC>")
            sw.WriteLine("    <AdjustedUnderSec115JC>" & Val(rs.Fields("fig_6").Value & "") & "</AdjustedUnderSec115JC>")
            sw.WriteLine("    <TaxPayableUnderSec115JC>" & Val(rs.Fields("fig_7").Value & "") & "</TaxPayableUnderSec115JC>")
        Else
            ' With no row, each figure is the literal 0, the same text Val gives for a Null or
            ' non-numeric field.
            sw.WriteLine("    <TotalIncItem11>" & 0 & "</TotalIncItem11>")
            sw.WriteLine("    <AdjustmentSec115JC>")
            sw.WriteLine("        <DeductClaimSec6A>" & 0 & "</DeductClaimSec6A>")
            sw.WriteLine("        <DeductClaimSec10AA>" & 0 & "</DeductClaimSec10AA>")
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                strSection20 = "<" & "DeductClaimSec35AD>" & "0" & "</DeductClaimSec35AD>"
                sw.WriteLine(strSection20)
            End If
            sw.WriteLine("        <Total>" & 0 & "</Total>")
            sw.WriteLine("    </AdjustmentSec115JC>")
            sw.WriteLine("    <AdjustedUnderSec115JC>" & 0 & "</AdjustedUnderSec115JC>")
            sw.WriteLine("    <TaxPayableUnderSec115JC>" & 0 & "</TaxPayableUnderSec115JC>")
        End If
        sw.WriteLine("  </ZALVERIXScheduleAMT>")
        rs.Close()
        strread.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Gives the same output as edfunGeneral_AMT, except that the root element is ScheduleAMT and,
    ''' from 2020, the income line is TotalIncItem13 instead of TotalIncItem11. The year check is
    ''' repeated in the no-row branch so both branches produce matching tags.
    ''' </summary>
    Private Sub edfunGeneral_AMT_2019()
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsTemp As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fsTemp)
        Dim strread As New StreamReader(fs)
        Dim mattax As Double
        Dim mateduce As Double
        Dim rs As ADODB.Recordset
        Dim strSection20 As String
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        mattax = 0
        mateduce = 0
        rs.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        sw.WriteLine("  <ScheduleAMT>")
        If rs.RecordCount > 0 Then
            ' Example: a GlYear starting 2019 writes TotalIncItem11, and one starting 2020 writes
            ' TotalIncItem13.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                sw.WriteLine("    <TotalIncItem11>" & Val(rs.Fields("fig_3").Value & "") & "</TotalIncItem11>")
            Else
                sw.WriteLine("    <TotalIncItem13>" & Val(rs.Fields("fig_3").Value & "") & "</TotalIncItem13>")
            End If
            sw.WriteLine("    <AdjustmentSec115JC>")
            sw.WriteLine("        <DeductClaimSec6A>" & Val(rs.Fields("fig_4a").Value & "") & "</DeductClaimSec6A>")
            sw.WriteLine("        <DeductClaimSec10AA>" & Val(rs.Fields("fig_4b").Value & "") & "</DeductClaimSec10AA>")
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                strSection20 = "<" & "DeductClaimSec35AD>" & "0" & "</DeductClaimSec35AD>"
                sw.WriteLine(strSection20)
            End If
            sw.WriteLine("        <Total>" & Val(rs.Fields("fig_4i").Value & "") & "</Total>")
            sw.WriteLine("    </AdjustmentSec115JC>")
            sw.WriteLine("    <AdjustedUnderSec115JC>" & Val(rs.Fields("fig_6").Value & "") & "</AdjustedUnderSec115JC>")
            sw.WriteLine("    <TaxPayableUnderSec115JC>" & Val(rs.Fields("fig_7").Value & "") & "</TaxPayableUnderSec115JC>")
        Else
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                sw.WriteLine("    <TotalIncItem11>" & 0 & "</TotalIncItem11>")
            Else
                sw.WriteLine("    <TotalIncItem13>" & 0 & "</TotalIncItem13>")
            End If
            sw.WriteLine("    <AdjustmentSec115JC>")
            sw.WriteLine("        <DeductClaimSec6A>" & 0 & "</DeductClaimSec6A>")
            sw.WriteLine("        <DeductClaimSec10AA>" & 0 & "</DeductClaimSec10AA>")
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                strSection20 = "<" & "DeductClaimSec35AD>" & "0" & "</DeductClaimSec35AD>"
                sw.WriteLine(strSection20)
            End If
            sw.WriteLine("        <Total>" & 0 & "</Total>")
            sw.WriteLine("    </AdjustmentSec115JC>")
            sw.WriteLine("    <AdjustedUnderSec115JC>" & 0 & "</AdjustedUnderSec115JC>")
            sw.WriteLine("    <TaxPayableUnderSec115JC>" & 0 & "</TaxPayableUnderSec115JC>")
        End If
        sw.WriteLine("  </ScheduleAMT>")
        rs.Close()
        strread.Close()
        sw.Close()
    End Sub

End Class
