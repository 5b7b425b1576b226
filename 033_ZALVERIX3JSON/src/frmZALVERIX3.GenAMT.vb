' Writes tax-return schedule fragments for the client in Glcode and the year in Glyear. The XML
' methods append lines to the file at ClientPath & "_Dup"; GenAMTJSON passes JSON text to
' WriteJSON instead. GenAMT and GenAMTJSON read the same three sources: the first ret_dep1 row of
' type DAMT, the first ret_mat row, and the efile rows of type MATC, one per assessment year. Each
' XML method opens its own append stream and closes it at the end, so fragments land in the file
' in the order the methods are called.
Imports System.IO
Imports System.Data.OleDb
Imports System.Math
Imports System.Security.Cryptography
Imports ADODB
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' GLOthInc holds "#"-separated items of the form "nature^amount", and each non-empty item
    ''' becomes one OthersIncDtls element. For example, "Rent^500#Gift^200#" gives two entries, and
    ''' the empty piece after the last "#" is skipped. An empty GLOthInc returns before the file is
    ''' opened, so not even an empty OthersInc wrapper is written.
    ''' </summary>
    Private Sub OTH_OTH()
        Dim AI() As String
        If mdMain.GLOthInc = "" Then Exit Sub
        AI = Split(mdMain.GLOthInc, "#")
        ' FileMode.Append creates the file if it is missing and writes after any earlier
        ' fragments; closing SW also closes GenFile.
        Dim GenFile As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(GenFile)
        Dim strline As String = ""
        Dim TmpArr() As String
        SW.WriteLine("<OthersInc>")
        For i1 As Integer = 0 To UBound(AI)
            If AI(i1) <> "" And AI(i1) <> "#" Then
                ' Each item must contain a "^", or reading TmpArr(1) throws
                ' IndexOutOfRangeException.
                TmpArr = Split(AI(i1), "^")
                SW.WriteLine("<OthersIncDtls>")
                ' Only the free-text nature is XML-escaped; the amount is written exactly as it
                ' appears in GLOthInc.
                SW.WriteLine("<OthNatOfInc>" & System.Security.SecurityElement.Escape(TmpArr(0)) & "</OthNatOfInc>")
                SW.WriteLine("<OthAmount>" & TmpArr(1) & "</OthAmount>")
                SW.WriteLine("</OthersIncDtls>")
            End If
        Next
        SW.WriteLine("</OthersInc>")
        SW.Close()
    End Sub
    ''' <summary>
    ''' Writes ScheduleAMT from the DAMT figures, then ScheduleAMTC from ret_mat and the MATC rows,
    ''' all through one stream. A missing row leaves its figures at 0, but every element is still
    ''' written.
    ''' </summary>
    Private Sub GenAMT()
        Dim GenFile As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(GenFile)
        Dim strline As String = ""
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim TIITot As Double = 0, DCURAS As Double = 0, TIBufSec115JC As Double = 0
        Dim TiiAfterProvision As Double = 0
        Dim AdjSec115JC As Double = 0
        Dim TaxUndrSec115JC As Double = 0
        Dim TotalIncItemPartBTI As Double = 0
        ' Glcode is trimmed and its single quotes doubled so it stays inside the SQL string
        ' literal. Only the first matching row is read.
        rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DAMT'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Appending "" turns a Null field into "", which Val reads as 0. Text that is not a
            ' number yields only its leading numeric part, or 0.
            TIITot = Val(rs.Fields("fig_1").Value & "")
            DCURAS = Val(rs.Fields("fig_2").Value & "")
            TIBufSec115JC = Val(rs.Fields("fig_3").Value & "")
            TiiAfterProvision = Val(rs.Fields("fig_4").Value & "")
            AdjSec115JC = Val(rs.Fields("fig_5").Value & "")
            TaxUndrSec115JC = Val(rs.Fields("fig_6").Value & "")
            TotalIncItemPartBTI = Val(rs.Fields("fig_7").Value & "")
        End If
        rs.Close()
        strline = "<ScheduleAMT>"
        SW.WriteLine(strline)
        strline = "<TotalIncItemPartBTI>" & TIITot & "</TotalIncItemPartBTI>"
        SW.WriteLine(strline)
        strline = "<DeductionClaimUndrAnySec>" & DCURAS & "</DeductionClaimUndrAnySec>"
        SW.WriteLine(strline)
        strline = "<AdjustedUnderSec115JC>" & AdjSec115JC & "</AdjustedUnderSec115JC>"
        SW.WriteLine(strline)
        strline = "<TaxPayableUnderSec115JC>" & TaxUndrSec115JC & "</TaxPayableUnderSec115JC>"
        SW.WriteLine(strline)
        strline = "</ScheduleAMT>"
        SW.WriteLine(strline)


        ' The same variables are reused for the ret_mat figures. Resetting them means a missing
        ' ret_mat row gives zeros rather than leftover DAMT values.
        TIITot = 0 : DCURAS = 0 : TIBufSec115JC = 0 : TiiAfterProvision = 0 : AdjSec115JC = 0
        rs.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            TIITot = Val(rs.Fields("fig_matc_4").Value & "")
            DCURAS = Val(rs.Fields("fig_matc_5").Value & "")
            ' Available credit is fig_matc_5 minus fig_matc_4, floored at zero. For example,
            ' 120000 - 90000 gives 30000, while 120000 - 150000 gives -30000, which becomes 0.
            TIBufSec115JC = Val(rs.Fields("fig_matc_5").Value & "") - Val(rs.Fields("fig_matc_4").Value & "")
            If TIBufSec115JC < 0 Then TIBufSec115JC = 0
            TiiAfterProvision = Val(rs.Fields("fig_matc_7").Value & "")
            AdjSec115JC = Val(rs.Fields("fig_matc_8").Value & "") + Val(rs.Fields("fig_matc_9").Value & "")
        End If
        rs.Close()

        strline = "<ScheduleAMTC>"
        SW.WriteLine(strline)
        strline = "<TaxSection115JC>" & TIITot & "</TaxSection115JC>"
        SW.WriteLine(strline)
        strline = "<TaxOthProvisions>" & DCURAS & "</TaxOthProvisions>"
        SW.WriteLine(strline)
        strline = "<AmtTaxCreditAvailable>" & TIBufSec115JC & "</AmtTaxCreditAvailable>"
        SW.WriteLine(strline)

        Dim GrosstotAMTC As Double = 0, TAMTETSetOff As Double = 0, TAMTCBFWD As Double = 0, TAMTCUTIL As Double = 0, TAMTCCF As Double = 0
        ' Sorting by the numeric value of txt1 lists the years in ascending order. A year text
        ' such as "2015-16" sorts by its leading 2015.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATC' order by val(txt1)", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            While Not rs.EOF
                ' A current-year row, wherever it comes, is written only as the CurrAssYr
                ' elements, and the loop stops.
                If rs.Fields("txt1").Value & "" = Glyear Then
                    SW.WriteLine("<CurrAssYr>" & Glyear & "</CurrAssYr>")
                    SW.WriteLine("<CurrYrAmtCreditFwd>" & Val(rs.Fields("txt3").Value & "") & "</CurrYrAmtCreditFwd>")
                    SW.WriteLine("<CurrYrCreditCarryFwd>" & Val(rs.Fields("txt3").Value & "") & "</CurrYrCreditCarryFwd>")
                    ' The current-year carry-forward from txt3 counts toward the gross total and
                    ' the carried-forward total. It does not count toward the set-off,
                    ' brought-forward or utilised totals.
                    GrosstotAMTC = GrosstotAMTC + Val(rs.Fields("txt3").Value & "")
                    TAMTCCF = TAMTCCF + Val(rs.Fields("txt3").Value & "")
                    Exit While
                End If
                strline = "<ScheduleAMTCDtls>"
                SW.WriteLine(strline)
                strline = "<AssYr>" & rs.Fields("txt1").Value & "</AssYr>"
                SW.WriteLine(strline)
                ' + binds tighter than &, so the two values are added before being joined into the
                ' text. For example, txt2 "5000" and num2 2000 give <Gross>7000</Gross>.
                strline = "<Gross>" & Val(rs.Fields("txt2").Value & "") + Val(rs.Fields("num2").Value & "") & "</Gross>"
                SW.WriteLine(strline)
                strline = "<AmtCreditSetOfEy>" & Val(rs.Fields("txt2").Value & "") & "</AmtCreditSetOfEy>"
                SW.WriteLine(strline)

                strline = "<AmtCreditBalBroughtFwd>" & Val(rs.Fields("num2").Value & "") & "</AmtCreditBalBroughtFwd>"
                SW.WriteLine(strline)
                strline = "<AmtCreditUtilized>" & Val(rs.Fields("num3").Value & "") & "</AmtCreditUtilized>"
                SW.WriteLine(strline)

                strline = "<BalAmtCreditCarryFwd>" & Val(rs.Fields("txt3").Value & "") & "</BalAmtCreditCarryFwd>"
                SW.WriteLine(strline)
                strline = "</ScheduleAMTCDtls>"
                SW.WriteLine(strline)
                ' These running totals add up the same values written in each detail element.
                ' TotAMTGross therefore equals the sum of the Gross figures plus any current-year
                ' txt3.
                GrosstotAMTC = GrosstotAMTC + Val(rs.Fields("txt2").Value & "") + Val(rs.Fields("num2").Value & "")
                TAMTETSetOff = TAMTETSetOff + Val(rs.Fields("txt2").Value & "")
                TAMTCBFWD = TAMTCBFWD + Val(rs.Fields("num2").Value & "")
                TAMTCUTIL = TAMTCUTIL + Val(rs.Fields("num3").Value & "")
                TAMTCCF = TAMTCCF + Val(rs.Fields("txt3").Value & "")
                rs.MoveNext()
            End While
        End If
        strline = "<TotAMTGross>" & GrosstotAMTC & "</TotAMTGross>"
        SW.WriteLine(strline)
        strline = "<TotSetOffEys>" & TAMTETSetOff & "</TotSetOffEys>"
        SW.WriteLine(strline)
        strline = "<TotBalBF>" & TAMTCBFWD & "</TotBalBF>"
        SW.WriteLine(strline)
        strline = "<TotAmtCreditUtilisedCY>" & TAMTCUTIL & "</TotAmtCreditUtilisedCY>"
        SW.WriteLine(strline)
        strline = "<TotBalAMTCreditCF>" & TAMTCCF & "</TotBalAMTCreditCF>"
        SW.WriteLine(strline)

        strline = "<TaxSection115JD>" & TiiAfterProvision & "</TaxSection115JD>"
        SW.WriteLine(strline)
        ' AmtLiabilityAvailable repeats the total carried-forward credit, TAMTCCF.
        strline = "<AmtLiabilityAvailable>" & TAMTCCF & "</AmtLiabilityAvailable>"
        SW.WriteLine(strline)
        strline = "</ScheduleAMTC>"
        SW.WriteLine(strline)
        SW.Close()
    End Sub
    ''' <summary>
    ''' Produces the same schedules as GenAMT, but as JSON members passed to WriteJSON. Each member
    ''' carries its own trailing comma, so the caller supplies the enclosing object and whatever
    ''' follows "ScheduleAMTC". Unlike GenAMT, the MATC rows are read in two queries, prior years
    ''' and then the current year. This makes the current-year row's position irrelevant and always
    ''' writes the CurrAssYr members.
    ''' </summary>
    Private Sub GenAMTJSON()
        Dim strline As String = ""
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim TIITot As Double = 0, DCURAS As Double = 0, TIBufSec115JC As Double = 0
        Dim TiiAfterProvision As Double = 0
        Dim AdjSec115JC As Double = 0
        Dim TaxUndrSec115JC As Double = 0
        Dim TotalIncItemPartBTI As Double = 0
        rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DAMT'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            TIITot = Val(rs.Fields("fig_1").Value & "")
            DCURAS = Val(rs.Fields("fig_2").Value & "")
            TIBufSec115JC = Val(rs.Fields("fig_3").Value & "")
            TiiAfterProvision = Val(rs.Fields("fig_4").Value & "")
            AdjSec115JC = Val(rs.Fields("fig_5").Value & "")
            TaxUndrSec115JC = Val(rs.Fields("fig_6").Value & "")
            TotalIncItemPartBTI = Val(rs.Fields("fig_7").Value & "")
        End If
        rs.Close()
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type = 'TAXNEW'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' The ScheduleAMT object is written only when the client has no efile row of type TAXNEW.
        ' Otherwise nothing is emitted here, and ScheduleAMTC follows directly.
        If rs.RecordCount = 0 Then
            WriteJSON("""ScheduleAMT"":")
            WriteJSON("{")
            WriteJSON("""AdjustedUnderSec115JC"":" & AdjSec115JC & ",")
            WriteJSON("""DeductionClaimUndrAnySec"":" & DCURAS & ",")
            WriteJSON("""TaxPayableUnderSec115JC"":" & TaxUndrSec115JC & ",")
            ' The last member has no trailing comma. The closing "}," allows the ScheduleAMTC
            ' member to follow.
            WriteJSON("""TotalIncItemPartBTI"":" & TIITot)
            WriteJSON("},")


        Else

        End If
        rs.Close()
        TIITot = 0 : DCURAS = 0 : TIBufSec115JC = 0 : TiiAfterProvision = 0 : AdjSec115JC = 0
        rs.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            TIITot = Val(rs.Fields("fig_matc_4").Value & "")
            DCURAS = Val(rs.Fields("fig_matc_5").Value & "")
            TIBufSec115JC = Val(rs.Fields("fig_matc_5").Value & "") - Val(rs.Fields("fig_matc_4").Value & "")
            If TIBufSec115JC < 0 Then TIBufSec115JC = 0
            TiiAfterProvision = Val(rs.Fields("fig_matc_7").Value & "")
            AdjSec115JC = Val(rs.Fields("fig_matc_8").Value & "") + Val(rs.Fields("fig_matc_9").Value & "")
        End If
        rs.Close()
        Dim GrosstotAMTC As Double = 0, TAMTETSetOff As Double = 0, TAMTCBFWD As Double = 0, TAMTCUTIL As Double = 0, TAMTCCF As Double = 0
        WriteJSON("""ScheduleAMTC"":")
        WriteJSON("{")
        WriteJSON("""TaxSection115JC"":" & TIITot & ",")
        WriteJSON("""TaxOthProvisions"":" & DCURAS & ",")
        WriteJSON("""AmtTaxCreditAvailable"":" & TIBufSec115JC & ",")
        ' Glyear's quotes are doubled for the literal. Excluding the current year here leaves that
        ' row to the separate query below.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATC' and txt1 <>'" & Replace(Glyear, "'", "''") & "' order by val(txt1)", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' The ScheduleAMTCDtls key is emitted only when prior-year rows exist. With none, the
            ' key is left out entirely rather than written as an empty array.
            WriteJSON("""ScheduleAMTCDtls"":")
            WriteJSON("[")
            While Not rs.EOF
                WriteJSON("{")
                ' AssYr is emitted as a JSON string, while the amounts that follow are bare
                ' numbers.
                WriteJSON("""AssYr"":""" & rs.Fields("txt1").Value & """,")
                WriteJSON("""Gross"":" & Val(rs.Fields("txt2").Value & "") + Val(rs.Fields("num2").Value & "") & ",")
                WriteJSON("""AmtCreditSetOfEy"":" & Val(rs.Fields("txt2").Value & "") & ",")
                WriteJSON("""AmtCreditBalBroughtFwd"":" & Val(rs.Fields("num2").Value & "") & ",")
                WriteJSON("""AmtCreditUtilized"":" & Val(rs.Fields("num3").Value & "") & ",")
                WriteJSON("""BalAmtCreditCarryFwd"":" & Val(rs.Fields("txt3").Value & "") & "")
                GrosstotAMTC = GrosstotAMTC + Val(rs.Fields("txt2").Value & "") + Val(rs.Fields("num2").Value & "")
                TAMTETSetOff = TAMTETSetOff + Val(rs.Fields("txt2").Value & "")
                TAMTCBFWD = TAMTCBFWD + Val(rs.Fields("num2").Value & "")
                TAMTCUTIL = TAMTCUTIL + Val(rs.Fields("num3").Value & "")
                TAMTCCF = TAMTCCF + Val(rs.Fields("txt3").Value & "")
                rs.MoveNext()
                ' MoveNext runs before this check, so EOF tells whether this was the last row.
                ' Only the last element closes without a trailing comma, which keeps the array
                ' valid.
                If rs.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")

                End If
            End While


            ' The "]," closes the array and allows the current-year members to follow.
            WriteJSON("],")
        End If
        rs.Close()
        ' Only the first row for the current year is read, even if several match.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATC' and txt1 = '" & Replace(Glyear, "'", "''") & "' order by val(txt1)", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then

            WriteJSON("""CurrAssYr"":""" & Glyear & """,")
            WriteJSON("""CurrYrAmtCreditFwd"":" & Val(rs.Fields("txt3").Value & "") & ",")
            WriteJSON("""CurrYrCreditCarryFwd"":" & Val(rs.Fields("txt3").Value & "") & ",")

            ' As in GenAMT, the current-year carry-forward adds only to the gross and
            ' carried-forward totals.
            GrosstotAMTC = GrosstotAMTC + Val(rs.Fields("txt3").Value & "")
            TAMTCCF = TAMTCCF + Val(rs.Fields("txt3").Value & "")

        Else
            ' With no current-year row, the year is still written and both amounts are 0, so the
            ' object always has the same members.
            WriteJSON("""CurrAssYr"":""" & Glyear & """,")
            WriteJSON("""CurrYrAmtCreditFwd"":0,")
            WriteJSON("""CurrYrCreditCarryFwd"":0,")

        End If
        rs.Close()
        WriteJSON("""TotAMTGross"":" & GrosstotAMTC & ",")
        WriteJSON("""TotSetOffEys"":" & TAMTETSetOff & ",")
        WriteJSON("""TotBalBF"":" & TAMTCBFWD & ",")
        WriteJSON("""TotAmtCreditUtilisedCY"":" & TAMTCUTIL & ",")
        WriteJSON("""TotBalAMTCreditCF"":" & TAMTCCF & ",")

        WriteJSON("""TaxSection115JD"":" & TiiAfterProvision & ",")
        ' AmtLiabilityAvailable is the last member and has no comma. The "}," after it assumes
        ' more members follow in the enclosing object.
        WriteJSON("""AmtLiabilityAvailable"":" & TAMTCCF & "")
        WriteJSON("},")

    End Sub
    ''' <summary>
    ''' Writes two fixed DateRange breakdowns, one for BBDAInc and one for LOTTInc. The first four
    ''' buckets are always 0, and the whole amount goes into the last bucket, Up16Of3To31Of3. Both
    ''' values are written without formatting or escaping.
    ''' </summary>
    Private Sub OTH_NewLast()
        Dim GenFile As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(GenFile)
        Dim strline As String = ""
        SW.WriteLine("<DividendIncUs115BBDA>")
        SW.WriteLine("<DateRange>")
        SW.WriteLine("<Upto15Of6>0</Upto15Of6>")
        SW.WriteLine("<Upto15Of9>0</Upto15Of9>")
        SW.WriteLine("<Up16Of9To15Of12>0</Up16Of9To15Of12>")
        SW.WriteLine("<Up16Of12To15Of3>0</Up16Of12To15Of3>")
        SW.WriteLine("<Up16Of3To31Of3>" & BBDAInc & "</Up16Of3To31Of3>")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</DividendIncUs115BBDA>")
        SW.WriteLine("<IncFrmLottery>")
        SW.WriteLine("<DateRange>")
        SW.WriteLine("<Upto15Of6>0</Upto15Of6>")
        SW.WriteLine("<Upto15Of9>0</Upto15Of9>")
        SW.WriteLine("<Up16Of9To15Of12>0</Up16Of9To15Of12>")
        SW.WriteLine("<Up16Of12To15Of3>0</Up16Of12To15Of3>")
        SW.WriteLine("<Up16Of3To31Of3>" & LOTTInc & "</Up16Of3To31Of3>")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</IncFrmLottery>")
        SW.Close()
    End Sub
End Class
