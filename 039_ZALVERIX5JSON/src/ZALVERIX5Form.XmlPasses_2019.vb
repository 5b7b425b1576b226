' Appends XML fragments for several schedules to the file at ClientPath & "_Dup", one schedule
' block per method. The values come from ADO recordsets on the shared connection con, filtered by
' Glcode, from the edfunGeneral_H_2019 pass that copies and reorders lines from ClientPath itself,
' or from the GLOthInc string. GlYear controls which tags appear, judged by the numeric value of
' its first four characters. Each method opens, appends to and closes the _Dup file on its own, so
' the order in which callers invoke them fixes the order of blocks in that file.
Option Strict Off
Option Explicit On
Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Writes a ScheduleAMT block from the single ret_mat row for Glcode. When no row exists, it
    ''' writes the same tags with every value set to 0, so the block always has the same shape.
    ''' </summary>
    Private Sub edfunGeneral_AMT_2019JSON()
        ' FileMode.Open throws if ClientPath does not exist, so that file must already be present
        ' even though this method writes only to the _Dup file.
        _sourceStream = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fs1 As System.IO.FileStream = New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)
        Dim s As System.IO.StreamWriter = New System.IO.StreamWriter(fs1)
        Dim r As System.IO.StreamReader = New System.IO.StreamReader(_sourceStream)
        Dim writeData As String
        Dim Rs As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count. The If below depends
        ' on that count to choose between real figures and zeros.
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Totalofyearwise As Double = 0
        Dim dintI As Double = 0
        ' Single quotes inside Glcode are doubled so they stay inside the SQL string literal.
        Rs.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        s.WriteLine("  " & "<ScheduleAMT>")
        If Rs.RecordCount > 0 Then
            ' The year is the numeric value of the first four characters of GlYear. For a GlYear
            ' beginning "2019", Val gives 2019, which is below 2020, so TotalIncItem11 is written;
            ' from 2020 on, the same figure goes under TotalIncItem13.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                ' Appending "" turns a DBNull field into an empty string, and Val of that is 0.
                ' Val also reads only the leading numeric part of the text.
                s.WriteLine("    " & "<TotalIncItem11>" & Val(Rs.Fields("fig_3").Value & "") & "</TotalIncItem11>")
            Else
                s.WriteLine("    " & "<TotalIncItem13>" & Val(Rs.Fields("fig_3").Value & "") & "</TotalIncItem13>")
            End If
            s.WriteLine("    " & "<AdjustmentSec115JC>")
            s.WriteLine("        " & "<DeductClaimSec6A>" & Val(Rs.Fields("fig_4a").Value & "") & "</DeductClaimSec6A>")
            s.WriteLine("        " & "<DeductClaimSec10AA>" & Val(Rs.Fields("fig_4b").Value & "") & "</DeductClaimSec10AA>")
            ' For a year of 2015 or later a DeductClaimSec35AD element is always written as 0,
            ' whether or not a row was found. Unlike its siblings, it has no indentation.
            If (Val(Mid(GlYear, 1, 4))) >= 2015 Then
                writeData = "<DeductClaimSec35AD>0</DeductClaimSec35AD>"
                s.WriteLine(writeData)
            End If
            s.WriteLine("        " & "<Total>" & Val(Rs.Fields("fig_4i").Value & "") & "</Total>")
            s.WriteLine("    " & "</AdjustmentSec115JC>")
            s.WriteLine("    " & "<AdjustedUnderSec115JC>" & Val(Rs.Fields("fig_6").Value & "") & "</AdjustedUnderSec115JC>")
            s.WriteLine("    " & "<TaxPayableUnderSec115JC>" & Val(Rs.Fields("fig_7").Value & "") & "</TaxPayableUnderSec115JC>")
        Else
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                s.WriteLine("    " & "<TotalIncItem11>" & 0 & "</TotalIncItem11>")
            Else
                s.WriteLine("    " & "<TotalIncItem13>" & 0 & "</TotalIncItem13>")
            End If
            s.WriteLine("    " & "<AdjustmentSec115JC>")
            s.WriteLine("        " & "<DeductClaimSec6A>" & 0 & "</DeductClaimSec6A>")
            s.WriteLine("        " & "<DeductClaimSec10AA>" & 0 & "</DeductClaimSec10AA>")
            If (Val(Mid(GlYear, 1, 4))) >= 2015 Then
                writeData = "<DeductClaimSec35AD>0</DeductClaimSec35AD>"
                s.WriteLine(writeData)
            End If
            s.WriteLine("        " & "<Total>" & 0 & "</Total>")
            s.WriteLine("    " & "</AdjustmentSec115JC>")
            s.WriteLine("    " & "<AdjustedUnderSec115JC>" & 0 & "</AdjustedUnderSec115JC>")
            s.WriteLine("    " & "<TaxPayableUnderSec115JC>" & 0 & "</TaxPayableUnderSec115JC>")

        End If
        s.WriteLine("  " & "</ScheduleAMT>")
        ' Closing the reader also closes _sourceStream, and closing the writer flushes the
        ' appended text into the _Dup file.
        r.Close()
        s.Close()
        Rs.Close()
        Rs = Nothing
    End Sub
    ''' <summary>
    ''' Writes a ScheduleAMTC block from the ret_mat row for Glcode and the efile rows of type MATC.
    ''' If ret_mat has no row, nothing at all is written, not even the outer tags.
    ''' </summary>
    Private Sub edfunGeneral_AMTC_2019()
        _sourceStream = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fs1 As System.IO.FileStream = New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)
        Dim s As System.IO.StreamWriter = New System.IO.StreamWriter(fs1)
        Dim r As System.IO.StreamReader = New System.IO.StreamReader(_sourceStream)
        Dim writeData As String
        Dim Rs As New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Rs.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim Rs1 As New ADODB.Recordset
        Rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The rows are ordered by num1 ascending. The MoveLast below relies on this order to pick
        ' the row treated as the current year.
        Rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATC' order by num1 ASC", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim Totalofyearwise As Double = 0
        Dim dintI As Double = 0
        Dim TotAMTGross As Double = 0
        Dim TotSetOffEys As Double = 0
        Dim TotBalBF As Double = 0
        Dim TotAmtCreditUtilised As Double = 0
        Dim TotBalAMTCreditCF As Double = 0
        If Rs.RecordCount > 0 Then
            s.WriteLine("  " & "<ScheduleAMTC>")
            s.WriteLine("    " & "<TaxSection115JC>" & Val(Rs.Fields("Fig_matc_4").Value & "") & "</TaxSection115JC>")
            s.WriteLine("    " & "<TaxOthProvisions>" & Val(Rs.Fields("Fig_matc_5").Value & "") & "</TaxOthProvisions>")
            ' The available credit is Fig_matc_5 minus Fig_matc_4, floored at zero. With 1200 and
            ' 1000 it writes 200; with 1000 and 1200 it writes 0. Arithmetic binds tighter than &,
            ' so the difference is computed before concatenation.
            If Val(Rs.Fields("Fig_matc_5").Value & "") - Val(Rs.Fields("Fig_matc_4").Value & "") > 0 Then
                s.WriteLine("    " & "<AmtTaxCreditAvailable>" & Val(Rs.Fields("Fig_matc_5").Value & "") - Val(Rs.Fields("Fig_matc_4").Value & "") & "</AmtTaxCreditAvailable>")
            Else
                s.WriteLine("    " & "<AmtTaxCreditAvailable>" & 0 & "</AmtTaxCreditAvailable>")
            End If
            If Rs1.RecordCount > 0 Then
                Rs1.MoveFirst()
                ' Every row feeds the totals, including a row that the test below leaves out of
                ' the detail output. num2 is added to both TotAMTGross and TotBalBF, so those two
                ' totals are always equal, and TotSetOffEys stays 0.
                Do While Not Rs1.EOF
                    TotAMTGross = TotAMTGross + Val(Rs1.Fields("num2").Value & "")
                    TotSetOffEys = 0
                    TotBalBF = TotBalBF + Val(Rs1.Fields("num2").Value & "")
                    TotAmtCreditUtilised = TotAmtCreditUtilised + Val(Rs1.Fields("num3").Value & "")
                    TotBalAMTCreditCF = TotBalAMTCreditCF + Val(Rs1.Fields("txt3").Value & "")
                    ' From 2014 on, the row whose txt1 equals GlYear gets no ScheduleAMTCDtls
                    ' entry. That year is reported through the CurrAssYr elements further down.
                    If Val(Mid(GlYear, 1, 4)) >= 2014 And (Rs1.Fields("txt1").Value & "" = GlYear) Then
                    Else
                        s.WriteLine("      " & "<ScheduleAMTCDtls>")
                        s.WriteLine("          " & "<AssYr>" & Rs1.Fields("txt1").Value & "" & "</AssYr>")
                        ' Detail values are written as raw field text, not through Val, so a null
                        ' field produces an empty element rather than 0.
                        s.WriteLine("          " & "<AmtCreditFwd>" & Rs1.Fields("num2").Value & "" & "</AmtCreditFwd>")
                        ' Years from 2013 on get the set-off and brought-forward elements. Earlier
                        ' years instead get AmtCredit from txt2 and zero-valued AmtCreditAvailable
                        ' and TotalAmt.
                        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            s.WriteLine("          " & "<AmtCreditSetOfEy>" & 0 & "</AmtCreditSetOfEy>")
                            s.WriteLine("          " & "<AmtCreditBalBroughtFwd>" & Rs1.Fields("num2").Value & "" & "</AmtCreditBalBroughtFwd>")
                        End If
                        s.WriteLine("          " & "<AmtCreditUtilized>" & Rs1.Fields("num3").Value & "" & "</AmtCreditUtilized>")
                        If Val(Mid(GlYear, 1, 4)) < 2013 Then
                            s.WriteLine("          " & "<AmtCredit>" & Rs1.Fields("txt2").Value & "" & "</AmtCredit>")
                        End If

                        s.WriteLine("          " & "<BalAmtCreditCarryFwd>" & Rs1.Fields("txt3").Value & "" & "</BalAmtCreditCarryFwd>")
                        If Val(Mid(GlYear, 1, 4)) < 2013 Then
                            s.WriteLine("          " & "<AmtCreditAvailable>" & 0 & "</AmtCreditAvailable>")
                            s.WriteLine("          " & "<TotalAmt>" & 0 & "</TotalAmt>")
                        End If
                        s.WriteLine("      " & "</ScheduleAMTCDtls>")
                    End If
                    Rs1.MoveNext()
                Loop
            End If
            ' The current-year figures come from the row with the highest num1. Its txt1 is not
            ' compared with GlYear here.
            If (Val(Mid(GlYear, 1, 4))) >= 2014 And Rs1.RecordCount > 0 Then
                Rs1.MoveLast()
                s.WriteLine("<CurrAssYr>" & GlYear & "</CurrAssYr>")
                s.WriteLine("<CurrYrAmtCreditFwd>" & Rs1.Fields("num2").Value & "" & "</CurrYrAmtCreditFwd>")
                s.WriteLine("<CurrYrCreditBalBF>" & Rs1.Fields("num2").Value & "" & "</CurrYrCreditBalBF>")
                s.WriteLine("<CurrYrCreditCarryFwd>" & Rs1.Fields("txt3").Value & "" & "</CurrYrCreditCarryFwd>")
            End If
            ' The totals are written only for 2013 and later, although they are accumulated for
            ' every year.
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                s.WriteLine("    " & "<TotAMTGross>" & TotAMTGross & "</TotAMTGross>")
                s.WriteLine("    " & "<TotSetOffEys>" & TotSetOffEys & "</TotSetOffEys>")
                s.WriteLine("    " & "<TotBalBF>" & TotBalBF & "</TotBalBF>")
                s.WriteLine("    " & "<TotAmtCreditUtilisedCY>" & TotAmtCreditUtilised & "</TotAmtCreditUtilisedCY>")
                s.WriteLine("    " & "<TotBalAMTCreditCF>" & TotBalAMTCreditCF & "</TotBalAMTCreditCF>")
            End If

            s.WriteLine("    " & "<TaxSection115JD>" & Val(Rs.Fields("Fig_matc_7").Value & "") & "</TaxSection115JD>")
            ' The liability is the sum of the two fields, computed before concatenation. For
            ' example, 300 and 50 give 350.
            s.WriteLine("    " & "<AmtLiabilityAvailable>" & Val(Rs.Fields("Fig_matc_8").Value & "") + Val(Rs.Fields("Fig_matc_9").Value & "") & "</AmtLiabilityAvailable>")
            s.WriteLine("  " & "</ScheduleAMTC>")
        End If
        ' Rs1 is closed even when Rs had no row, since both recordsets were opened
        ' unconditionally.
        r.Close()
        s.Close()
        Rs1.Close()
        Rs1 = Nothing
        Rs.Close()
        Rs = Nothing
    End Sub
    ''' <summary>
    ''' Writes an IncSpecifiedBusiness block from the efile row of type SP35 for Glcode, or the same
    ''' tags with zeros when no row exists. Only the first matching row is used.
    ''' </summary>
    Private Sub edfunGeneral_New1()
        Dim Rs As New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        _sourceStream = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fs1 As System.IO.FileStream = New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)
        Dim s As System.IO.StreamWriter = New System.IO.StreamWriter(fs1)
        Dim r As System.IO.StreamReader = New System.IO.StreamReader(_sourceStream)
        Dim writeData As String
        s.WriteLine(" " & "<IncSpecifiedBusiness>")
        If Rs.RecordCount > 0 Then
            s.WriteLine("        " & "<NetPLFrmSpecifiedBus>" & Val(Rs.Fields("Txt1").Value & "") & "</NetPLFrmSpecifiedBus>")
            ' From 2019 on, the Txt2 and Txt3 figures go under the 44DB tag names; earlier years
            ' use the 44DA names. The zero branch below makes the same choice.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                s.WriteLine("        " & "<AddSec28to44DB>" & Val(Rs.Fields("Txt2").Value & "") & "</AddSec28to44DB>")
                s.WriteLine("        " & "<DedSec28to44DBOTDedSec35AD>" & Val(Rs.Fields("Txt3").Value & "") & "</DedSec28to44DBOTDedSec35AD>")
            Else
                s.WriteLine("        " & "<AddSec28to44DA>" & Val(Rs.Fields("Txt2").Value & "") & "</AddSec28to44DA>")
                s.WriteLine("        " & "<DedSec28to44DAOTDedSec35AD>" & Val(Rs.Fields("Txt3").Value & "") & "</DedSec28to44DAOTDedSec35AD>")
            End If
            s.WriteLine("        " & "<ProfitLossSpecifiedBusiness>" & Val(Rs.Fields("num1").Value & "") & "</ProfitLossSpecifiedBusiness>")
            s.WriteLine("        " & "<DedSec35AD>" & Val(Rs.Fields("num2").Value & "") & "</DedSec35AD>")
            s.WriteLine("        " & "<ProfitLossSpecifiedBusFinal>" & Val(Rs.Fields("num3").Value & "") & "</ProfitLossSpecifiedBusFinal>")
        Else
            s.WriteLine("        " & "<NetPLFrmSpecifiedBus>0</NetPLFrmSpecifiedBus>")
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                s.WriteLine("        " & "<AddSec28to44DB>0</AddSec28to44DB>")
                s.WriteLine("        " & "<DedSec28to44DBOTDedSec35AD>0</DedSec28to44DBOTDedSec35AD>")
            Else
                s.WriteLine("        " & "<AddSec28to44DA>0</AddSec28to44DA>")
                s.WriteLine("        " & "<DedSec28to44DAOTDedSec35AD>0</DedSec28to44DAOTDedSec35AD>")
            End If
            s.WriteLine("        " & "<ProfitLossSpecifiedBusiness>0</ProfitLossSpecifiedBusiness>")
            s.WriteLine("        " & "<DedSec35AD>0</DedSec35AD>")
            s.WriteLine("        " & "<ProfitLossSpecifiedBusFinal>0</ProfitLossSpecifiedBusFinal>")
        End If
        s.WriteLine(" " & "</IncSpecifiedBusiness>")
        r.Close()
        s.Close()
        Rs.Close()
        Rs = Nothing
    End Sub
    ''' <summary>
    ''' Copies house-property blocks from ClientPath into the _Dup file, reordering lines inside
    ''' each one. Scanning stops at the ScheduleHP closing line or at end of file. Lines outside a
    ''' block that starts with StartStr are not copied.
    ''' </summary>
    Private Sub edfunGeneral_H_2019(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fs1 As System.IO.FileStream = New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)
        Dim s As System.IO.StreamWriter = New System.IO.StreamWriter(fs1)
        Dim r As System.IO.StreamReader = New System.IO.StreamReader(_sourceStream)
        Dim writeData As String
        Dim i As Integer
        Dim strNatureOFLoss As String = ""
        Dim strLossCurrentYear As String = ""
        Dim strLossSetOff As String = ""
        Dim strDepCurrentYr As String = ""
        Dim strLossNotSetOffFromEarlierEy As String = ""
        Dim strLossCarriedForwardtoFutureEy As String = ""
        Dim Consider As Boolean
        ' Peek returns -1 at end of file, so a missing ScheduleHP closing line still ends the
        ' scan.
        While r.Peek > -1
            writeData = r.ReadLine()

            ' Both sides are trimmed, so the indentation of the closing line in the file does not
            ' matter.
            If Trim(writeData) = Trim("    </ScheduleHP>") Then Exit While
            ' InStr returns the match position, or 0 when there is no match, so any nonzero
            ' position counts as True. The comparison ignores case.
            If InStr(writeData, StartStr, CompareMethod.Text) Then
                strNatureOFLoss = ""
                strLossCurrentYear = ""
                strLossSetOff = ""
                strDepCurrentYr = ""
                strLossNotSetOffFromEarlierEy = ""
                strLossCarriedForwardtoFutureEy = ""
                s.WriteLine(writeData)
                ' The five lines after the start line are taken as fixed positions: nature of
                ' loss, current-year loss, set-off, current-year depreciation, and loss not set
                ' off from earlier years. They are held back so they can be written in a different
                ' order.
                writeData = r.ReadLine()
                strNatureOFLoss = writeData
                writeData = r.ReadLine()
                strLossCurrentYear = writeData
                writeData = r.ReadLine()
                strLossSetOff = writeData
                writeData = r.ReadLine()
                strDepCurrentYr = writeData
                writeData = r.ReadLine()
                strLossNotSetOffFromEarlierEy = writeData
                ' The sixth line is written only if it is exactly the address opening tag.
                ' Otherwise it is dropped, and Consider stays False for the CoOwners copy as well.
                writeData = r.ReadLine() '<AddressDetailWithZipCode>
                Consider = False
                If Trim(writeData) = "<AddressDetailWithZipCode>" Then
                    Consider = True
                Else

                End If
                ' A held line is written only when it is not blank, so an empty line in the input
                ' produces no output line.
                If Trim(strNatureOFLoss) <> "" Then s.WriteLine(strNatureOFLoss)
                ' Lines are copied up to and including the address closing tag. The input must
                ' contain that tag after each start line, because the loop ends only when it finds
                ' it.
                While InStr(writeData, "</AddressDetailWithZipCode>", CompareMethod.Text) = 0
                    If Trim(writeData) = "<AddressDetailWithZipCode>" And Consider = True Then
                        s.WriteLine(writeData)
                    End If
                    writeData = r.ReadLine()
                    s.WriteLine(writeData)
                End While
                ' The three held loss lines are written after the address block, although they
                ' appeared before it in the input.
                If Trim(strLossCurrentYear) <> "" Then s.WriteLine(strLossCurrentYear)
                If Trim(strLossSetOff) <> "" Then s.WriteLine(strLossSetOff)
                If Trim(strDepCurrentYr) <> "" Then s.WriteLine(strDepCurrentYr)
                ' If this line starts a CoOwners block, the block is copied through its closing
                ' tag. Otherwise the line is kept as the carried-forward loss and written after
                ' the loss-not-set-off line.
                writeData = r.ReadLine()
                If InStr(writeData, "<CoOwners>", CompareMethod.Text) <> 0 Then

                    While InStr(writeData, "</CoOwners>", CompareMethod.Text) = 0
                        If Trim(writeData) = "<CoOwners>" And Consider = True Then
                            s.WriteLine(writeData)
                        End If
                        writeData = r.ReadLine()
                        s.WriteLine(writeData)
                    End While
                Else
                    strLossCarriedForwardtoFutureEy = writeData 'added on 10082017
                End If
                If Trim(strLossNotSetOffFromEarlierEy) <> "" Then s.WriteLine(strLossNotSetOffFromEarlierEy)
                If Trim(strLossCarriedForwardtoFutureEy) <> "" Then s.WriteLine(strLossCarriedForwardtoFutureEy)
                writeData = r.ReadLine()

                ' Everything up to the Rentdetails closing tag is copied unchanged, and the
                ' closing tag itself is written after the loop.
                While InStr(writeData, "</Rentdetails>", CompareMethod.Text) = 0
                    s.WriteLine(writeData)
                    writeData = r.ReadLine()
                End While
                s.WriteLine(writeData) '</Rentdetails>

                ' The line after Rentdetails is consumed here and written only if it contains
                ' EndStr. Any other line in that position is lost.
                writeData = r.ReadLine()
                If InStr(writeData, EndStr, CompareMethod.Text) Then
                    s.WriteLine(writeData)
                End If
                i = 1
            End If

        End While
        r.Close()
        s.Close()
    End Sub
    ''' <summary>
    ''' Writes an OthersInc block from GLOthInc, which holds entries separated by "#", each entry
    ''' being a nature and an amount separated by "^".
    ''' </summary>
    Private Sub WriteOtherIncome()

        ' With an empty GLOthInc, no tags are written and the _Dup file is not opened.
        If GLOthInc = "" Then Exit Sub
        Dim GLOthIncArr() As String
        ' A trailing "#" yields an empty last element. For "Interest^500#Rent^1200#", the split
        ' gives three elements, and the empty one is skipped below, so two OthersIncDtls entries
        ' are written.
        GLOthIncArr = VB.Split(GLOthInc, "#")
        Dim fs1 As System.IO.FileStream = New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)
        Dim s As System.IO.StreamWriter = New System.IO.StreamWriter(fs1)
        Dim StrOthinc As String = ""
        Dim i As Integer


        s.WriteLine("<OthersInc>")
        For i = 0 To UBound(GLOthIncArr)
            If GLOthIncArr(i) <> "" And GLOthIncArr(i) <> "#" Then
                Dim arr() As String
                ' Each entry must contain a "^". Without it, arr has a single element and reading
                ' arr(1) throws. Text after a second "^" is ignored.
                arr = VB.Split(GLOthIncArr(i), "^")
                s.WriteLine("<OthersIncDtls>")
                s.WriteLine("<OthNatOfInc>" & arr(0) & "</OthNatOfInc>")
                s.WriteLine("<OthAmount>" & arr(1) & "</OthAmount>")
                s.WriteLine("</OthersIncDtls>")
            End If
        Next

        s.WriteLine("</OthersInc>")

        s.Close()
    End Sub




End Class
