' Builds JSON text, one WriteJSON call per fragment, for the AMT schedule and the AMT credit
' schedule of the current Glcode and GlYear. It reads these figures from the ret_mat and efile
' tables through the connection con. SchAMTJson writes the "ScheduleAMT" object, unless the skip
' rule applies, and then always writes "ScheduleAMTC". Each object ends with "},", so the caller
' must already have opened an enclosing object and must write at least one more member afterwards.
' WriteSPI writes one standalone four-field object, led by an optional separator. Numbers are
' concatenated unquoted, so each value must render as a JSON number.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Callers pass "," as LastComma for every object after the first so that consecutive objects
    ''' are separated. txt2 to txt4 are inserted unquoted and must already be numeric text, while
    ''' Txt1 is wrapped in quotes.
    ''' </summary>
    Private Sub WriteSPI(Txt1 As String, txt2 As String, txt3 As String, txt4 As String, Optional LastComma As String = "")

        WriteJSON(LastComma & "{")
        WriteJSON("""SecCode"":""" & Txt1 & """,")
        WriteJSON("""SplRatePercent"":" & txt2 & ",")
        WriteJSON("""SplRateInc"":" & txt3 & ",")
        WriteJSON("""SplRateIncTax"":" & txt4)
        WriteJSON("}")
        LastComma = ","
    End Sub

    Private Sub SchAMTJson()
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim taxSection115JC As Double = 0
        Dim taxOthProvisions As Double = 0
        Dim amtTaxCreditAvailable As Double = 0
        Dim amtCreditFwd As Double = 0
        Dim taxSection115JD As Double = 0
        Dim AmtLiabilityAvailable As Double = 0
        Dim dedClaimSec35AD As Double = 0
        ' Doubling single quotes keeps a code that contains ' inside the SQL literal. Only the
        ' first matching row is read, and with no row every figure stays 0.
        rs.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            taxSection115JC = Val(rs.Fields("fig_3").Value & "")
            taxOthProvisions = Val(rs.Fields("fig_4a").Value & "")
            amtTaxCreditAvailable = Val(rs.Fields("fig_4b").Value & "")
            amtCreditFwd = Val(rs.Fields("fig_4i").Value & "")
            taxSection115JD = Val(rs.Fields("fig_6").Value & "")
            AmtLiabilityAvailable = Val(rs.Fields("fig_7").Value & "")
            dedClaimSec35AD = 0
        End If
        rs.Close()
        ' For status 4, 6, 7 or 8, from year 2024 onward, with zero tax payable, ScheduleAMT is
        ' left out entirely. Mid takes the leading four characters, so "2024-25" gives 2024.
        If (GLSTATUS = 4 Or GLSTATUS = 6 Or GLSTATUS = 7 Or GLSTATUS = 8) And Val(Mid(GlYear, 1, 4)) >= 2024 AndAlso AmtLiabilityAvailable = 0 Then
        Else
            WriteJSON("""ScheduleAMT"":")
            WriteJSON("{")
            WriteJSON("""TotalIncItem13"":" & taxSection115JC & ",")
            WriteJSON("""AdjustmentSec115JC"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductClaimSec6A"":" & taxOthProvisions & ",")
            WriteJSON("""DeductClaimSec10AA"":" & amtTaxCreditAvailable & ",")
            WriteJSON("""DeductClaimSec35AD"":" & dedClaimSec35AD & ",")
            WriteJSON("""Total"":" & amtCreditFwd)
            WriteJSON("}")
            WriteJSON("],")
            WriteJSON("""AdjustedUnderSec115JC"":" & taxSection115JD & ",")
            ' From 2022 the adjusted amount is also split: the IFSC part is fixed at 0 and the
            ' whole of fig_6 is repeated as Other.
            If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                WriteJSON("""AdjustedUnderSec115JCIFSC"":0,")
                WriteJSON("""AdjustedUnderSec115JCOther"":" & taxSection115JD & ",")
            End If
            WriteJSON("""TaxPayableUnderSec115JC"":" & AmtLiabilityAvailable)
            WriteJSON("},")
        End If

        ' The same locals are reused for the credit schedule. AmtLiabilityAvailable keeps its
        ' earlier value, but the credit totals use AmtLiabilityAvailable1 instead.
        taxSection115JC = 0
        taxOthProvisions = 0
        amtTaxCreditAvailable = 0
        amtCreditFwd = 0
        taxSection115JD = 0
        Dim AmtLiabilityAvailable1 As Double = 0
        Dim TAMT_U_I_P As Double = 0
        Dim tot_MATC_I_P As Double = 0
        Dim totBalBF As Double = 0
        Dim totCreditUtilised As Double = 0
        rs.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            taxSection115JC = Val(rs.Fields("fig_matc_4").Value & "")
            taxOthProvisions = Val(rs.Fields("fig_matc_5").Value & "")
            ' Available credit is fig_matc_5 minus fig_matc_4, floored at 0. For example, 500 and
            ' 300 give 200, while 300 and 500 give 0.
            amtTaxCreditAvailable = Val(rs.Fields("fig_matc_5").Value & "") - Val(rs.Fields("fig_matc_4").Value & "")
            If amtTaxCreditAvailable < 0 Then
                amtTaxCreditAvailable = 0
            End If
            ' fig_matc_7 is the value written near the end as TaxSection115JD.
            amtCreditFwd = Val(rs.Fields("fig_matc_7").Value & "")
            taxSection115JD = Val(rs.Fields("fig_matc_8").Value & "") + Val(rs.Fields("fig_matc_9").Value & "")
        End If
        rs.Close()
        WriteJSON("""ScheduleAMTC"":")
        WriteJSON("{")
        WriteJSON("""TaxSection115JC"":" & taxSection115JC & ",")
        WriteJSON("""TaxOthProvisions"":" & taxOthProvisions & ",")
        WriteJSON("""AmtTaxCreditAvailable"":" & amtTaxCreditAvailable & ",")
        ' Each MATC row for this code other than the current year's becomes one ScheduleAMTCDtls
        ' element, ordered by the numeric value of txt1. With no such rows, the key is omitted.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATC' and txt1 <>'" & Replace(GlYear, "'", "''") & "' order by val(txt1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            WriteJSON("""ScheduleAMTCDtls"":")
            WriteJSON("[")
            Do While Not rs.EOF
                WriteJSON("{")
                WriteJSON("""AssYr"":""" & rs.Fields("txt1").Value & """" & ",")
                ' Gross credit forward is txt2 plus num2 as numbers, so "100" and 50 give 150.
                WriteJSON("""AmtCreditFwd"":" & Val(rs.Fields("txt2").Value & "") + Val(rs.Fields("num2").Value & "") & ",")
                WriteJSON("""AmtCreditSetOfEy"":" & Val(rs.Fields("txt2").Value & "") & ",")
                WriteJSON("""AmtCreditBalBroughtFwd"":" & Val(rs.Fields("num2").Value & "") & ",")
                WriteJSON("""AmtCreditUtilized"":" & Val(rs.Fields("num3").Value & "") & ",")
                WriteJSON("""BalAmtCreditCarryFwd"":" & Val(rs.Fields("txt3").Value & ""))

                ' Running totals are written after the current-year block.
                TAMT_U_I_P = TAMT_U_I_P + Val(rs.Fields("txt2").Value & "") + Val(rs.Fields("num2").Value & "")
                tot_MATC_I_P = tot_MATC_I_P + Val(rs.Fields("txt2").Value & "")
                totBalBF = totBalBF + Val(rs.Fields("num2").Value & "")
                totCreditUtilised = totCreditUtilised + Val(rs.Fields("num3").Value & "")
                AmtLiabilityAvailable1 = AmtLiabilityAvailable1 + Val(rs.Fields("txt3").Value & "")

                rs.MoveNext()
                ' Testing EOF right after MoveNext puts a comma after every element except the
                ' last.
                If rs.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rs.Close()
        ' Only the first current-year row is read, and its num2 is written both as credit forward
        ' and as balance brought forward. Its txt3 also adds to the gross and carry-forward
        ' totals: earlier txt2+num2 of 150 plus a current txt3 of 40 gives TotAMTGross 190.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATC' and txt1 = '" & Replace(GlYear, "'", "''") & "' order by val(txt1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            WriteJSON("""CurrAssYr"":""" & GlYear & """,")
            WriteJSON("""CurrYrAmtCreditFwd"":" & Val(rs.Fields("num2").Value & "") & ",")
            WriteJSON("""CurrYrCreditBalBF"":" & Val(rs.Fields("num2").Value & "") & ",")
            WriteJSON("""CurrYrCreditCarryFwd"":" & Val(rs.Fields("txt3").Value & "") & ",")

            TAMT_U_I_P = TAMT_U_I_P + Val(rs.Fields("txt3").Value & "")
            AmtLiabilityAvailable1 += Val(rs.Fields("txt3").Value & "")
        Else
            ' Without a current-year row the same four keys are written as zeros, so the object
            ' keeps a fixed shape.
            WriteJSON("""CurrAssYr"":""" & GlYear & """,")
            WriteJSON("""CurrYrAmtCreditFwd"":0,")
            WriteJSON("""CurrYrCreditBalBF"":0,")
            WriteJSON("""CurrYrCreditCarryFwd"":0,")
        End If
        rs.Close()
        WriteJSON("""TotAMTGross"":" & TAMT_U_I_P & ",")
        WriteJSON("""TotSetOffEys"":" & tot_MATC_I_P & ",")
        WriteJSON("""TotBalBF"":" & totBalBF & ",")
        WriteJSON("""TotAmtCreditUtilisedCY"":" & totCreditUtilised & ",")
        WriteJSON("""TotBalAMTCreditCF"":" & AmtLiabilityAvailable1 & ",")
        WriteJSON("""TaxSection115JD"":" & amtCreditFwd & ",")
        ' This repeats the TotBalAMTCreditCF total, and the closing "}," expects another member to
        ' follow.
        WriteJSON("""AmtLiabilityAvailable"":" & AmtLiabilityAvailable1)
        WriteJSON("},")

    End Sub

End Class
