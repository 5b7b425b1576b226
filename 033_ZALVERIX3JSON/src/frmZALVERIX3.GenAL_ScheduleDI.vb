' Appends XML-style tagged lines to a working file named ClientPath plus "_Dup". One routine
' copies capital-gain blocks out of the file at ClientPath, moving held lines and renaming cost
' tags on the way. The other routines write Schedule AL and Schedule DI elements from rows that
' Connection2 returns for the code in Glcode. Each routine opens the target in append mode and
' closes its writer before it returns or before it calls another writer. A FileStream opened with
' only a path and a mode lets other handles read but not write, so a second writer could not open
' while one is held. The order of elements in the file is the order in which these routines run.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports ADODB

Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies each block that starts on a line containing StartStr to the "_Dup" file, and writes
    ''' nothing from outside such blocks. Within a block, four lines near the top are moved to the
    ''' end, and three header lines of each asset section are moved to follow that section's body.
    ''' The block must keep a fixed line layout, because lines are taken by position and not by tag.
    ''' </summary>
    Private Sub edfunGeneral_LT_2012(StartStr As String, EndStr As String)
        ' The reader takes ownership of this shared stream field, and closing sr at the end also
        ' closes it.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(_sourceStream)
        Dim TempStr, TempStr1 As String
        Dim TcgNoIndexPurchaseValue, TcgNoIndexAdjust, TcgNoIndexDeductionClaimed As String
        Dim TcgNoIndexWithdrawBond As String
        While sr.Peek() > -1
            TempStr = sr.ReadLine()
            ' InStr returns the 1-based position of the match, or 0 if there is none, and any
            ' nonzero result counts as True. CompareMethod.Text makes the match ignore case.
            If InStr(TempStr, StartStr, CompareMethod.Text) Then
                sw.WriteLine(TempStr)
                TempStr = sr.ReadLine()
                sw.WriteLine(TempStr)
                ' These four lines are held here and written only after the second asset section,
                ' so they move to just before the closing line of the block.
                TempStr = sr.ReadLine() : TcgNoIndexPurchaseValue = TempStr
                TempStr = sr.ReadLine() : TcgNoIndexAdjust = TempStr
                TempStr = sr.ReadLine() : TcgNoIndexDeductionClaimed = TempStr
                TempStr = sr.ReadLine() : TcgNoIndexWithdrawBond = TempStr
                TempStr = sr.ReadLine() : sw.WriteLine(TempStr)
                TempStr = sr.ReadLine() : sw.WriteLine(TempStr)
                ' Three lines are held and written after the indexed body, so they move below it.
                TempStr = sr.ReadLine()
                Dim hh As String : hh = TempStr
                TempStr = sr.ReadLine()
                Dim ll As String : ll = TempStr
                TempStr = sr.ReadLine()
                Dim pp As String : pp = TempStr
                ' The loop stops after writing a line that contains "</DeductSec48>", or on the
                ' section's end marker. The block is therefore expected to contain one of them. If
                ' the held line pp already contains "</DeductSec48>", the body loop is skipped
                ' entirely.
                While InStr(TempStr, "</DeductSec48>", CompareMethod.Text) = 0
                    TempStr = sr.ReadLine()
                    ' The end-marker line is consumed here but never written. The held lines take
                    ' its place in the output.
                    If InStr(TempStr, "</OtherAssetNoProviso112>", CompareMethod.Text) Then
                        Exit While
                    Else
                        ' A line "<AquisitCost>100</AquisitCost>" becomes
                        ' "<AquisitCostIndexed>100</AquisitCostIndexed>", because both the opening
                        ' tag and the closing tag contain the searched text.
                        TempStr1 = Replace(TempStr, "AquisitCost", "AquisitCostIndexed")
                        TempStr1 = Replace(TempStr1, "ImproveCost", "ImproveCostIndexed")
                        sw.WriteLine(TempStr1)
                    End If
                End While
                sw.WriteLine(hh)
                sw.WriteLine(ll)
                sw.WriteLine(pp)
                TempStr = sr.ReadLine()
                sw.WriteLine(TempStr)
                TempStr = sr.ReadLine()
                sw.WriteLine(TempStr)
                TempStr = sr.ReadLine()
                sw.WriteLine(TempStr)
                ' The second section uses the same layout: three header lines are copied, then
                ' three lines are held until its body has been written.
                TempStr = sr.ReadLine() : Dim gg As String : gg = TempStr
                TempStr = sr.ReadLine() : Dim ff As String : ff = TempStr
                TempStr = sr.ReadLine() : Dim tt As String : tt = TempStr
                While InStr(TempStr, "</DeductSec48>", CompareMethod.Text) = 0
                    TempStr = sr.ReadLine()
                    If InStr(TempStr, "</OtherAssetProviso112>", CompareMethod.Text) Then
                        Exit While
                    Else
                        ' The same renaming gives the NoIndex variants for this section, which
                        ' ends at "</OtherAssetProviso112>".
                        TempStr1 = Replace(TempStr, "AquisitCost", "AquisitCostNoIndex")
                        TempStr1 = Replace(TempStr1, "ImproveCost", "ImproveCostNoIndex")
                        sw.WriteLine(TempStr1)
                    End If
                End While
                sw.WriteLine(gg)
                sw.WriteLine(ff)
                sw.WriteLine(tt)
                TempStr = sr.ReadLine()
                sw.WriteLine(TempStr)
                ' The four lines held from the top of the block are released here.
                sw.WriteLine(TcgNoIndexPurchaseValue)
                sw.WriteLine(TcgNoIndexAdjust)
                sw.WriteLine(TcgNoIndexDeductionClaimed)
                sw.WriteLine(TcgNoIndexWithdrawBond)
                TempStr = sr.ReadLine()
                ' The line after them is written only if it contains EndStr; otherwise it is
                ' dropped. The outer loop then resumes searching for the next StartStr.
                If InStr(TempStr, EndStr, CompareMethod.Text) Then sw.WriteLine(TempStr)
            End If
        End While
        ' Closing the writer flushes the buffered output to the "_Dup" file.
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Writes a ScheduleAL element from the Sch_AL rows of ret_taxauditnew. It writes it only when
    ''' at least one mapped figure is nonzero and the year in Glyear is 2017 or later.
    ''' </summary>
    Private Sub GenAL()
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim TemStr As String = ""
        Dim rallrecord As New ADODB.Recordset
        rallrecord.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' r11 to r22 hold figures in the order of the tags written below. Any slno with no row
        ' stays 0.
        Dim r11, r12, r13, r14, r15, r16, r17, r18, r19, r20, r21, r22 As Double : r11 = 0 : r12 = 0 : r13 = 0 : r14 = 0 : r15 = 0 : r16 = 0 : r17 = 0 : r18 = 0 : r19 = 0 : r20 = 0 : r21 = 0 : r22 = 0

        ' Doubling single quotes keeps a code such as A'1 inside the SQL literal as A''1. The
        ' adUseClient cursor makes RecordCount available before the loop.
        rallrecord.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(Glcode), "'", "''") + "" + "' and d_type='Sch_AL' order by slno", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rallrecord.RecordCount > 0 Then
            rallrecord.MoveFirst()
            Do While Not rallrecord.EOF = True
                ' Appending "" turns a Null field into "", which Val reads as 0. Val reads leading
                ' digits only, so "1,250" yields 1. Serial numbers outside the listed cases are
                ' ignored. If two rows share an slno, the later row's figure replaces the earlier
                ' one.
                Select Case Val(rallrecord.Fields("slno").Value & "")
                    Case 3
                        r11 = Val(rallrecord.Fields("figure").Value & "")
                    Case 4
                        r12 = Val(rallrecord.Fields("figure").Value & "")
                    Case 7
                        r13 = Val(rallrecord.Fields("figure").Value & "")
                    Case 8
                        r14 = Val(rallrecord.Fields("figure").Value & "")
                    Case 9
                        r15 = Val(rallrecord.Fields("figure").Value & "")
                    Case 10
                        r16 = Val(rallrecord.Fields("figure").Value & "")
                    Case 11
                        r17 = Val(rallrecord.Fields("figure").Value & "")
                    Case 12
                        r18 = Val(rallrecord.Fields("figure").Value & "")
                    Case 13
                        r19 = Val(rallrecord.Fields("figure").Value & "")
                    Case 14
                        r20 = Val(rallrecord.Fields("figure").Value & "")
                    Case 15
                        r21 = Val(rallrecord.Fields("figure").Value & "")
                    Case 16
                        r22 = Val(rallrecord.Fields("figure").Value & "")
                End Select
                rallrecord.MoveNext()
            Loop
        End If
        rallrecord.Close() : rallrecord = Nothing

        ' Mid(Glyear, 1, 4) takes the leading year. For "2018-19" that gives 2018, which passes
        ' the test; "2016-17" gives 2016, which skips the element. When every figure is 0, nothing
        ' is written either.
        If (r11 <> 0 Or r12 <> 0 Or r13 <> 0 Or r14 <> 0 Or r15 <> 0 Or r16 <> 0 Or r17 <> 0 Or r18 <> 0 Or r19 <> 0 Or r20 <> 0 Or r21 <> 0 Or r22 <> 0) And Val(Mid(Glyear, 1, 4)) >= 2017 Then
        Else
            GoTo LLL2
        End If

        TemStr = "<ScheduleAL>" : sw.WriteLine(TemStr)
        TemStr = "<ImmovableAssetLand>" & r11 & "</ImmovableAssetLand>" : sw.WriteLine(TemStr)
        TemStr = "<ImmovableAssetBuilding>" & r12 & "</ImmovableAssetBuilding>" : sw.WriteLine(TemStr)
        TemStr = "<MovableAsset>" : sw.WriteLine(TemStr)
        TemStr = "<DepositsInBank>" & r13 & "</DepositsInBank>" : sw.WriteLine(TemStr)
        TemStr = "<SharesAndSecurities>" & r14 & "</SharesAndSecurities>" : sw.WriteLine(TemStr)
        TemStr = "<InsurancePolicies>" & r15 & "</InsurancePolicies>" : sw.WriteLine(TemStr)
        TemStr = "<LoansAndAdvancesGiven>" & r16 & "</LoansAndAdvancesGiven>" : sw.WriteLine(TemStr)
        TemStr = "<CashInHand>" & r17 & "</CashInHand>" : sw.WriteLine(TemStr)
        TemStr = "<JewelleryBullionEtc>" & r18 & "</JewelleryBullionEtc>" : sw.WriteLine(TemStr)
        TemStr = "<ArchCollDrawPaintSulpArt>" & r19 & "</ArchCollDrawPaintSulpArt>" : sw.WriteLine(TemStr)
        TemStr = "<VehiclYachtsBoatsAircrafts>" & r20 & "</VehiclYachtsBoatsAircrafts>" : sw.WriteLine(TemStr)
        ' The total is written as stored in the table. It is not computed from the figures above
        ' it.
        TemStr = "<TotalImmovablMovablAssets>" & r21 & "</TotalImmovablMovablAssets>" : sw.WriteLine(TemStr)
        TemStr = "</MovableAsset>" : sw.WriteLine(TemStr)
        TemStr = "<LiabilityInRelatAssets>" & r22 & "</LiabilityInRelatAssets>" : sw.WriteLine(TemStr)
        TemStr = "</ScheduleAL>" : sw.WriteLine(TemStr)
' Both paths arrive here, so the writer and its file handle are released even when nothing was
' written.
LLL2:
        sw.Close()
    End Sub
    ''' <summary>
    ''' Appends one DeductionUndChapVIA element. The amounts are written exactly as passed, with no
    ''' escaping or formatting.
    ''' </summary>
    Private Sub GenSchDI1(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim TemStr As String = ""

        sw.WriteLine("<DeductionUndChapVIA>")
        sw.WriteLine("<Section>" & TempSec & "</Section>")
        sw.WriteLine("<EligibleAmount>" & TempFig1 & "</EligibleAmount>")
        sw.WriteLine("<DeductionAttribute>" & TempFig2 & "</DeductionAttribute>")
        sw.WriteLine("</DeductionUndChapVIA>")

        sw.Close()
    End Sub
    ''' <summary>
    ''' Appends one LongTermCapitalGain element with the section name and its two utilised amounts.
    ''' </summary>
    Private Sub GenSchDI2(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim TemStr As String = ""

        sw.WriteLine("<LongTermCapitalGain>")
        sw.WriteLine("<Section>" & TempSec & "</Section>")
        sw.WriteLine("<AmountUtilizedCG>" & TempFig1 & "</AmountUtilizedCG>")
        sw.WriteLine("<AmountUtilized>" & TempFig2 & "</AmountUtilized>")
        sw.WriteLine("</LongTermCapitalGain>")
        sw.Close()
    End Sub
    ''' <summary>
    ''' Appends one ShortTermCapitalGain element, laid out the same way as the long-term element.
    ''' </summary>
    Private Sub GenSchDI3(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim TemStr As String = ""

        sw.WriteLine("<ShortTermCapitalGain>")
        sw.WriteLine("<Section>" & TempSec & "</Section>")
        sw.WriteLine("<AmountUtilizedCG>" & TempFig1 & "</AmountUtilizedCG>")
        sw.WriteLine("<AmountUtilized>" & TempFig2 & "</AmountUtilized>")
        sw.WriteLine("</ShortTermCapitalGain>")
        sw.Close()
    End Sub
    ''' <summary>
    ''' Writes the ScheduleDI element from the SCHDI row of efile for Glcode. When no row exists, it
    ''' writes the same sections with zeros, so the element has the same shape in both cases.
    ''' </summary>
    Private Sub GenSchDI()
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim TemStr As String = ""
        Dim rallrecord As New ADODB.Recordset
        rallrecord.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim GenYes As Boolean : GenYes = False


        sw.WriteLine("<ScheduleDI>")
        ' The opening tag's writer is closed before the helpers run, because each helper opens its
        ' own append writer on the same file.
        sw.Close() : fs1.Close()

        ' Only the row at the cursor's starting position is read. Any further SCHDI rows for the
        ' code are ignored.
        rallrecord.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "" + "' and type = 'SCHDI'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rallrecord.RecordCount > 0 Then
            ' Each section takes a fixed pair of columns. Val of the field's text gives a Double,
            ' which Visual Basic converts back to text for the String parameter. A Null value
            ' gives "" and is written as 0.
            GenSchDI1("80C", Val(rallrecord.Fields("num1").Value.ToString), Val(rallrecord.Fields("num2").Value.ToString))
            GenSchDI1("80CCC", Val(rallrecord.Fields("num3").Value.ToString), Val(rallrecord.Fields("num4").Value.ToString))
            GenSchDI1("80CCD_SE", Val(rallrecord.Fields("num5").Value.ToString), Val(rallrecord.Fields("num6").Value.ToString))
            GenSchDI1("80CCD1B", Val(rallrecord.Fields("num7").Value.ToString), Val(rallrecord.Fields("num8").Value.ToString))
            GenSchDI1("80CCDEmp", Val(rallrecord.Fields("num9").Value.ToString), Val(rallrecord.Fields("num10").Value.ToString))
            GenSchDI1("80D", Val(rallrecord.Fields("num11").Value.ToString), Val(rallrecord.Fields("num12").Value.ToString))
            GenSchDI1("80DD", Val(rallrecord.Fields("num13").Value.ToString), Val(rallrecord.Fields("num14").Value.ToString)) 'Added 14032017
            GenSchDI1("80DDB", Val(rallrecord.Fields("num17").Value.ToString), Val(rallrecord.Fields("num18").Value.ToString))
            GenSchDI1("80E", Val(rallrecord.Fields("num19").Value.ToString), Val(rallrecord.Fields("num20").Value.ToString))
            GenSchDI1("80EE", Val(rallrecord.Fields("txt1").Value.ToString), Val(rallrecord.Fields("txt2").Value.ToString))
            GenSchDI1("80EEA", Val(rallrecord.Fields("txt3").Value.ToString), Val(rallrecord.Fields("txt4").Value.ToString))
            GenSchDI1("80EEB", Val(rallrecord.Fields("txt5").Value.ToString), Val(rallrecord.Fields("txt6").Value.ToString))
            GenSchDI1("80G", Val(rallrecord.Fields("txt7").Value.ToString), Val(rallrecord.Fields("txt8").Value.ToString))
            GenSchDI1("80GG", Val(rallrecord.Fields("txt9").Value.ToString), Val(rallrecord.Fields("txt10").Value.ToString))
            GenSchDI1("80GGA", Val(rallrecord.Fields("txt11").Value.ToString), Val(rallrecord.Fields("txt12").Value.ToString))
            GenSchDI1("80GGC", Val(rallrecord.Fields("txt13").Value.ToString), Val(rallrecord.Fields("txt14").Value.ToString))
            ' The totals are copied from stored columns and are not summed from the sections
            ' above. They must follow the last deduction element and come before the capital-gain
            ' elements.
            Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw2 As New StreamWriter(fs2)
            sw2.WriteLine("<TotalEligibleAmount>" & Val(rallrecord.Fields("txt21").Value.ToString) & "</TotalEligibleAmount>")
            sw2.WriteLine("<TotalDeductionAttribute>" & Val(rallrecord.Fields("txt22").Value.ToString) & "</TotalDeductionAttribute>")
            sw2.Close() : fs2.Close()
            ' The four long-term sections pair a "new" column, for the capital-gain amount, with a
            ' "txt" column, for the utilised amount.
            GenSchDI2("54", Val(rallrecord.Fields("new1").Value.ToString), Val(rallrecord.Fields("txt15").Value.ToString))
            GenSchDI2("54B", Val(rallrecord.Fields("new2").Value.ToString), Val(rallrecord.Fields("txt16").Value.ToString))
            GenSchDI2("54F", Val(rallrecord.Fields("new3").Value.ToString), Val(rallrecord.Fields("txt17").Value.ToString))
            GenSchDI2("54GB", Val(rallrecord.Fields("new4").Value.ToString), Val(rallrecord.Fields("txt18").Value.ToString))
            Dim fs4 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw4 As New StreamWriter(fs4)
            sw4.WriteLine("<TotalAmountUtilizedCGLTCG>" & Val(rallrecord.Fields("new5").Value.ToString) & "</TotalAmountUtilizedCGLTCG>")
            sw4.WriteLine("<TotalAmountUtilizedLTCG>" & Val(rallrecord.Fields("new6").Value.ToString) & "</TotalAmountUtilizedLTCG>")
            sw4.Close() : fs4.Close()
            ' Only section 54B is written under short-term gain, followed by its totals from
            ' columns a2 and a3.
            GenSchDI3("54B", Val(rallrecord.Fields("a1").Value.ToString), Val(rallrecord.Fields("txt19").Value.ToString))
            Dim fs6 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw6 As New StreamWriter(fs6)
            sw6.WriteLine("<TotalAmountUtilizedCGSTCG>" & Val(rallrecord.Fields("a2").Value.ToString) & "</TotalAmountUtilizedCGSTCG>")
            sw6.WriteLine("<TotalAmountUtilizedSTCG>" & Val(rallrecord.Fields("a3").Value.ToString) & "</TotalAmountUtilizedSTCG>")
            sw6.Close() : fs6.Close()
        Else
            ' The section names and their order match the branch above, so the two branches differ
            ' only in their values.
            GenSchDI1("80C", "0", "0")
            GenSchDI1("80CCC", "0", "0")
            GenSchDI1("80CCD_SE", "0", "0")
            GenSchDI1("80CCD1B", "0", "0")
            GenSchDI1("80CCDEmp", "0", "0")
            GenSchDI1("80D", "0", "0")
            GenSchDI1("80DD", "0", "0") 'Added 14032017
            GenSchDI1("80DDB", "0", "0")
            GenSchDI1("80E", "0", "0")
            GenSchDI1("80EE", "0", "0")
            GenSchDI1("80EEA", "0", "0")
            GenSchDI1("80EEB", "0", "0")
            GenSchDI1("80G", "0", "0")
            GenSchDI1("80GG", "0", "0")
            GenSchDI1("80GGA", "0", "0")
            GenSchDI1("80GGC", "0", "0")
            Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw2 As New StreamWriter(fs2)
            sw2.WriteLine("<TotalEligibleAmount>0</TotalEligibleAmount>")
            sw2.WriteLine("<TotalDeductionAttribute>0</TotalDeductionAttribute>")
            sw2.Close() : fs2.Close()
            GenSchDI2("54", "0", "0")
            GenSchDI2("54B", "0", "0")
            GenSchDI2("54F", "0", "0")
            GenSchDI2("54GB", "0", "0")
            Dim fs4 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw4 As New StreamWriter(fs4)
            sw4.WriteLine("<TotalAmountUtilizedCGLTCG>0</TotalAmountUtilizedCGLTCG>")
            sw4.WriteLine("<TotalAmountUtilizedLTCG>0</TotalAmountUtilizedLTCG>")
            sw4.Close() : fs4.Close()
            GenSchDI3("54B", "0", "0")
            Dim fs6 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw6 As New StreamWriter(fs6)
            sw6.WriteLine("<TotalAmountUtilizedCGSTCG>0</TotalAmountUtilizedCGSTCG>")
            sw6.WriteLine("<TotalAmountUtilizedSTCG>0</TotalAmountUtilizedSTCG>")
            sw6.Close() : fs6.Close()
        End If

        ' The closing tag is written through a fresh writer after all helper writers have closed,
        ' so it is the last line of the element.
        rallrecord.Close()
        Dim fs3 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw3 As New StreamWriter(fs3)
        sw3.WriteLine("</ScheduleDI>")
        sw3.Close() : fs3.Close()

    End Sub
End Class
