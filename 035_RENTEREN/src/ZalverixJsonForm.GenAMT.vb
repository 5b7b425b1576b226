' Appends the AMT and AMT-credit schedule elements as lines of XML to the file at ClientPath plus
' "_Dup", reading the figures for Glcode through the shared connection con. The first four
' characters of GlYear, read as a number, decide the tag names and which elements and tables
' apply: from 2019 the prefixed names give way to plain ones. The AMT block always comes from the
' ret_dep1 row of type DAMT. From 2014 the credit block comes from ret_mat and the efile MATC
' rows; before that it comes from the ret_dep1 DAMTC row, with details filled with zeros. Only
' element lines are written here, with no XML declaration or root element.
Imports System.IO
Imports ADODB

Partial Public Class ZalverixJsonForm
    Inherits Form

    Private Sub GenAMT()
        ' Append mode creates the file if it is absent and otherwise writes after its existing
        ' content, so sections written earlier are kept.
        Dim Fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(Fs)

        Dim xmlstr As String = ""
        Dim rsDid As New Recordset

        ' A client-side cursor makes RecordCount the real row count, which each of the later
        ' RecordCount > 0 checks relies on.
        rsDid.CursorLocation = CursorLocationEnum.adUseClient

        Dim Fig1 As Double = 0
        Dim Fig2 As Double = 0
        Dim Fig3 As Double = 0
        Dim Fig4 As Double = 0
        Dim Fig5 As Double = 0
        Dim Fig6 As Double = 0
        Dim Fig7 As Double = 0


        ' Glcode is trimmed and any single quote in it is doubled, so the value stays one SQL
        ' string literal; when several rows match, only the first is read.
        rsDid.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DAMT'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rsDid.RecordCount > 0 Then
            rsDid.MoveFirst()
            ' Appending "" turns a Null field into an empty string, which Val reads as 0; Val also
            ' keeps only a leading number, so "12.5x" gives 12.5.
            Fig1 = Val(rsDid.Fields("fig_1").Value & "")
            Fig2 = Val(rsDid.Fields("fig_2").Value & "")
            Fig3 = Val(rsDid.Fields("fig_3").Value & "")
            Fig4 = Val(rsDid.Fields("fig_4").Value & "")
            Fig5 = Val(rsDid.Fields("fig_5").Value & "")
            Fig6 = Val(rsDid.Fields("fig_6").Value & "")
            Fig7 = Val(rsDid.Fields("fig_7").Value & "")

        End If
        rsDid.Close()
        xmlstr = "<ZALVERIXScheduleAMT>"
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then xmlstr = "<ScheduleAMT>"
        sw.WriteLine(xmlstr)

        xmlstr = "<TotalIncItem11>" & Fig1 & "</TotalIncItem11>"
        sw.WriteLine(xmlstr)
        xmlstr = "<AdjustmentSec115JC>"
        sw.WriteLine(xmlstr)
        xmlstr = "<DeductClaimSec6A>" & Fig2 & "</DeductClaimSec6A>"
        sw.WriteLine(xmlstr)
        xmlstr = "<DeductClaimSec10AA>" & Fig3 & "</DeductClaimSec10AA>"
        sw.WriteLine(xmlstr)
        ' Fig7 is read for every year but written only from 2015, placed before Total inside the
        ' adjustment group.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            xmlstr = "<DeductClaimSec35AD>" & Fig7 & "</DeductClaimSec35AD>"
            sw.WriteLine(xmlstr)
        End If

        xmlstr = "<Total>" & Fig4 & "</Total>"
        sw.WriteLine(xmlstr)
        xmlstr = "</AdjustmentSec115JC>"
        sw.WriteLine(xmlstr)
        xmlstr = "<AdjustedUnderSec115JC>" & Fig5 & "</AdjustedUnderSec115JC>"
        sw.WriteLine(xmlstr)
        xmlstr = "<TaxPayableUnderSec115JC>" & Fig6 & "</TaxPayableUnderSec115JC>"
        sw.WriteLine(xmlstr)
        xmlstr = "</ZALVERIXScheduleAMT>"
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then xmlstr = "</ScheduleAMT>"
        sw.WriteLine(xmlstr)
        ' These are cleared so that, if ret_mat has no row for the code, the credit block writes
        ' zeros instead of carrying over AMT figures; Fig6 and Fig7 are not read again after this
        ' point.
        Fig1 = 0
        Fig2 = 0
        Fig3 = 0
        Fig4 = 0
        Fig5 = 0
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            rsDid.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If rsDid.RecordCount > 0 Then
                rsDid.MoveFirst()
                Fig1 = Val(rsDid.Fields("fig_matc_4").Value & "")
                Fig2 = Val(rsDid.Fields("fig_matc_5").Value & "")
                ' The credit available is fig_matc_5 minus fig_matc_4, floored at zero: for
                ' example, 500 and 800 give -300, which is written as 0.
                Fig3 = Val(rsDid.Fields("fig_matc_5").Value & "") - Val(rsDid.Fields("fig_matc_4").Value & "")
                If Fig3 < 0 Then
                    Fig3 = 0
                End If

                Fig4 = Val(rsDid.Fields("fig_matc_7").Value & "")
                Fig5 = Val(rsDid.Fields("fig_matc_8").Value & "") + Val(rsDid.Fields("fig_matc_9").Value & "")
            End If
            rsDid.Close()
            xmlstr = "<ZALVERIXScheduleAMTC>"
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then xmlstr = "<ScheduleAMTC>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TaxSection115JC>" & Fig1 & "</TaxSection115JC>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TaxOthProvisions>" & Fig2 & "</TaxOthProvisions>"
            sw.WriteLine(xmlstr)
            xmlstr = "<AmtTaxCreditAvailable>" & Fig3 & "</AmtTaxCreditAvailable>"
            sw.WriteLine(xmlstr)
            ' All five are Double and hold running totals over the efile rows, written after the
            ' loop.
            Dim AmtCreditFwd, CreditYrs, AmtUtil, CarryFwd, TotLiab As Double
            AmtCreditFwd = 0
            CreditYrs = 0
            AmtUtil = 0
            CarryFwd = 0
            TotLiab = 0
            ' Ordering by val(txt1) makes detail blocks come out in ascending order of the leading
            ' number in txt1, so rows that sort before the current-year row are the ones written
            ' as details.
            rsDid.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATC' order by val(txt1)", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsDid.RecordCount > 0 Then
                Do While Not rsDid.EOF
                    ' A row whose txt1 equals GlYear exactly is written as the current-year
                    ' elements instead of a detail block, wherever it comes. Its txt3 is added to
                    ' the gross and carry-forward totals, and the loop stops there, so rows after
                    ' it are not read.
                    If rsDid.Fields("txt1").Value & "" = GlYear Then
                        sw.WriteLine("<CurrAssYr>" & GlYear & "</CurrAssYr>")
                        sw.WriteLine("<CurrYrAmtCreditFwd>" & CStr(Val(rsDid.Fields("txt3").Value & "")) & "</CurrYrAmtCreditFwd>")
                        sw.WriteLine("<CurrYrCreditCarryFwd>" & CStr(Val(rsDid.Fields("txt3").Value & "")) & "</CurrYrCreditCarryFwd>")
                        AmtCreditFwd = AmtCreditFwd + Val(rsDid.Fields("txt3").Value & "")
                        TotLiab = TotLiab + Val(rsDid.Fields("txt3").Value & "")
                        Exit Do
                    End If

                    ' Before 2019 each detail block uses the tag ScheduleAMTC, which is the outer
                    ' block's name from 2019 on.
                    xmlstr = "<ScheduleAMTC>"
                    If Val(Mid(GlYear, 1, 4)) >= 2019 Then xmlstr = "<ScheduleAMTCDtls>"
                    sw.WriteLine(xmlstr)
                    xmlstr = "<AssYr>" & rsDid.Fields("txt1").Value & "</AssYr>"
                    sw.WriteLine(xmlstr)
                    ' The amount brought forward for a row is txt2 plus num2, so 100 and 50 give
                    ' 150; the next two elements write those parts separately.
                    xmlstr = "<AmtCreditFwd>" & CStr(Val(rsDid.Fields("txt2").Value & "") + Val(rsDid.Fields("num2").Value & "")) & "</AmtCreditFwd>"
                    sw.WriteLine(xmlstr)
                    xmlstr = "<AmtCreditSetOfEy>" & CStr(Val(rsDid.Fields("txt2").Value & "")) & "</AmtCreditSetOfEy>"
                    sw.WriteLine(xmlstr)
                    xmlstr = "<AmtCreditBalBroughtFwd>" & CStr(Val(rsDid.Fields("num2").Value & "")) & "</AmtCreditBalBroughtFwd>"
                    sw.WriteLine(xmlstr)
                    xmlstr = "<AmtCreditUtilized>" & Val(rsDid.Fields("num3").Value & "") & "</AmtCreditUtilized>"
                    sw.WriteLine(xmlstr)
                    xmlstr = "<BalAmtCreditCarryFwd>" & CStr(Val(rsDid.Fields("txt3").Value & "")) & "</BalAmtCreditCarryFwd>"
                    sw.WriteLine(xmlstr)
                    xmlstr = "</ScheduleAMTC>"
                    If Val(Mid(GlYear, 1, 4)) >= 2019 Then xmlstr = "</ScheduleAMTCDtls>"
                    sw.WriteLine(xmlstr)
                    ' Worked totals: a detail row with txt2 100, num2 50, num3 30 and txt3 120,
                    ' followed by a current-year row with txt3 40, gives a gross of 190, a set-off
                    ' of 100, a brought-forward balance of 50, utilisation of 30 and a
                    ' carry-forward of 160.
                    AmtCreditFwd = AmtCreditFwd + Val(rsDid.Fields("txt2").Value & "") + Val(rsDid.Fields("num2").Value & "")
                    CreditYrs = CreditYrs + Val(rsDid.Fields("txt2").Value & "")
                    CarryFwd = CarryFwd + Val(rsDid.Fields("num2").Value & "")
                    AmtUtil = AmtUtil + Val(rsDid.Fields("num3").Value & "")
                    TotLiab = TotLiab + Val(rsDid.Fields("txt3").Value & "")
                    rsDid.MoveNext()
                Loop

            End If
            rsDid.Close()
            ' The totals are written even when no efile rows match, in which case every total is
            ' 0.
            xmlstr = "<TotAMTGross>" & AmtCreditFwd & "</TotAMTGross>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TotSetOffEys>" & CreditYrs & "</TotSetOffEys>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TotBalBF>" & CarryFwd & "</TotBalBF>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TotAmtCreditUtilisedCY>" & AmtUtil & "</TotAmtCreditUtilisedCY>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TotBalAMTCreditCF>" & TotLiab & "</TotBalAMTCreditCF>"
            sw.WriteLine(xmlstr)

            xmlstr = "<TaxSection115JD>" & Fig4 & "</TaxSection115JD>"
            sw.WriteLine(xmlstr)
            ' The liability available repeats the carry-forward total TotLiab.
            xmlstr = "<AmtLiabilityAvailable>" & TotLiab & "</AmtLiabilityAvailable>"
            sw.WriteLine(xmlstr)
            xmlstr = "</ZALVERIXScheduleAMTC>"
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then xmlstr = "</ScheduleAMTC>"
            sw.WriteLine(xmlstr)
        Else
            rsDid.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DAMTC'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If rsDid.RecordCount > 0 Then
                rsDid.MoveFirst()
                Fig1 = Val(rsDid.Fields("fig_1").Value & "")
                Fig2 = Val(rsDid.Fields("fig_2").Value & "")
                Fig3 = Val(rsDid.Fields("fig_3").Value & "")
                Fig4 = Val(rsDid.Fields("fig_4").Value & "")
                Fig5 = Val(rsDid.Fields("fig_5").Value & "")

            End If
            rsDid.Close()
            rsDid = Nothing
            xmlstr = "<ZALVERIXScheduleAMTC>"
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then xmlstr = "<ScheduleAMTC>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TaxSection115JC>" & Fig1 & "</TaxSection115JC>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TaxOthProvisions>" & Fig2 & "</TaxOthProvisions>"
            sw.WriteLine(xmlstr)
            xmlstr = "<AmtTaxCreditAvailable>" & Fig3 & "</AmtTaxCreditAvailable>"
            sw.WriteLine(xmlstr)
            xmlstr = "<ScheduleAMTC>"
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then xmlstr = "<ScheduleAMTCDtls>"
            sw.WriteLine(xmlstr)
            ' This branch reads no per-year rows, so one fixed detail block with a literal year
            ' and zero amounts is written instead.
            xmlstr = "<AssYr>2013-14</AssYr>"
            sw.WriteLine(xmlstr)
            xmlstr = "<AmtCreditFwd>0</AmtCreditFwd>"
            sw.WriteLine(xmlstr)
            xmlstr = "<AmtCreditSetOfEy>0</AmtCreditSetOfEy>"
            sw.WriteLine(xmlstr)
            xmlstr = "<AmtCreditBalBroughtFwd>0</AmtCreditBalBroughtFwd>"
            sw.WriteLine(xmlstr)
            xmlstr = "<AmtCreditUtilized>0</AmtCreditUtilized>"
            sw.WriteLine(xmlstr)
            xmlstr = "<BalAmtCreditCarryFwd>0</BalAmtCreditCarryFwd>"
            sw.WriteLine(xmlstr)
            xmlstr = "</ScheduleAMTC>"
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then xmlstr = "</ScheduleAMTCDtls>"
            sw.WriteLine(xmlstr)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                sw.WriteLine("<CurrAssYr>2014-15</CurrAssYr>")
                sw.WriteLine("<CurrYrAmtCreditFwd>0</CurrYrAmtCreditFwd>")
                sw.WriteLine("<CurrYrCreditCarryFwd>0</CurrYrCreditCarryFwd>")
            End If
            ' The totals are written as literal zeros, matching the zero detail block above.
            xmlstr = "<TotAMTGross>" & 0 & "</TotAMTGross>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TotSetOffEys>" & 0 & "</TotSetOffEys>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TotBalBF>" & 0 & "</TotBalBF>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TotAmtCreditUtilisedCY>" & 0 & "</TotAmtCreditUtilisedCY>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TotBalAMTCreditCF>" & 0 & "</TotBalAMTCreditCF>"
            sw.WriteLine(xmlstr)
            xmlstr = "<TaxSection115JD>" & Fig4 & "</TaxSection115JD>"
            sw.WriteLine(xmlstr)
            ' In this branch, the liability available is Fig5 from the DAMTC row rather than a
            ' total computed over rows.
            xmlstr = "<AmtLiabilityAvailable>" & Fig5 & "</AmtLiabilityAvailable>"
            sw.WriteLine(xmlstr)
            xmlstr = "</ZALVERIXScheduleAMTC>"
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then xmlstr = "<ScheduleAMTC>"
            sw.WriteLine(xmlstr)
        End If
        ' Closing sw flushes the buffered lines and closes Fs; this is the only place the file is
        ' closed in the method.
        sw.Close()
    End Sub

End Class
