' Writes two income-tax schedule fragments as JSON text through WriteJSON, each read from database
' rows found by the current Glcode over the shared connection con. Schedule80PJSON pairs a row of
' the efile table of type SCH80P_1J with one of type SCH80P_2J. For each of fourteen fields it
' emits a value from the first row and an amount from the second, and RowFieldVal lets the second
' row be missing. Schedule80IAJSON reads one ret_Dep1 row of type 80IA and emits nested deduction
' objects, some of them only when GlYear starts before 2022. Each fragment is written only when
' its main row exists, and it ends with "}," so the caller must place it where a further member
' follows.
Partial Public Class frmZALVERIX5
    Inherits Form

    Public Sub Schedule80PJSON()

        Dim rs As New ADODB.Recordset
        Dim rs1 As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the value stays inside the SQL literal, and the
        ' client-side cursor makes RecordCount below hold the actual row count.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='SCH80P_1J'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='SCH80P_2J'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only rs decides whether the schedule is written. If rs1 has no row, its amounts come out
        ' as 0 through RowFieldVal, and fields are read from the first row of each recordset only.
        If rs.RecordCount > 0 Then

            WriteJSON("""Schedule80P"":")
            WriteJSON("{")
            ' Each of the thirteen items follows this pattern: the code key is written only for a
            ' positive value, while the value and amount keys are always written. For example,
            ' txt1 = "1500" gives "Sec80P2aiCode":"23001", and then "Sec80P2ai":1500,; a Null txt1
            ' becomes 0 through Val, so the code key is left out and "Sec80P2ai":0, is written.
            If Val(rs.Fields("txt1").Value & "") > 0 Then WriteJSON("""Sec80P2aiCode"":""23001"",")
            WriteJSON("""Sec80P2ai"":" & Val(rs.Fields("txt1").Value & "") & ",")
            WriteJSON("""Sec80P2aiAmt"":" & RowFieldVal(rs1, "txt1") & ",")
            If Val(rs.Fields("txt2").Value & "") > 0 Then WriteJSON("""Sec80P2aiiCode"":""23002"",")
            WriteJSON("""Sec80P2aii"":" & Val(rs.Fields("txt2").Value & "") & ",")
            WriteJSON("""Sec80P2aiiAmt"":" & RowFieldVal(rs1, "txt2") & ",")
            If Val(rs.Fields("txt3").Value & "") > 0 Then WriteJSON("""Sec80P2aiiiCode"":""23003"",")
            WriteJSON("""Sec80P2aiii"":" & Val(rs.Fields("txt3").Value & "") & ",")
            WriteJSON("""Sec80P2aiiiAmt"":" & RowFieldVal(rs1, "txt3") & ",")
            If Val(rs.Fields("txt4").Value & "") > 0 Then WriteJSON("""Sec80P2aivCode"":""23004"",")
            WriteJSON("""Sec80P2aiv"":" & Val(rs.Fields("txt4").Value & "") & ",")
            WriteJSON("""Sec80P2aivAmt"":" & RowFieldVal(rs1, "txt4") & ",")
            If Val(rs.Fields("txt5").Value & "") > 0 Then WriteJSON("""Sec80P2avCode"":""23005"",")
            WriteJSON("""Sec80P2av"":" & Val(rs.Fields("txt5").Value & "") & ",")
            WriteJSON("""Sec80P2avAmt"":" & RowFieldVal(rs1, "txt5") & ",")
            If Val(rs.Fields("txt6").Value & "") > 0 Then WriteJSON("""Sec80P2aviCode"":""23006"",")
            WriteJSON("""Sec80P2avi"":" & Val(rs.Fields("txt6").Value & "") & ",")
            WriteJSON("""Sec80P2aviAmt"":" & RowFieldVal(rs1, "txt6") & ",")
            If Val(rs.Fields("txt7").Value & "") > 0 Then WriteJSON("""Sec80P2aviiCode"":""23007"",")
            WriteJSON("""Sec80P2avii"":" & Val(rs.Fields("txt7").Value & "") & ",")
            WriteJSON("""Sec80P2aviiAmt"":" & RowFieldVal(rs1, "txt7") & ",")
            If Val(rs.Fields("txt8").Value & "") > 0 Then WriteJSON("""Sec80P2bCode"":""23008"",")
            WriteJSON("""Sec80P2b"":" & Val(rs.Fields("txt8").Value & "") & ",")
            WriteJSON("""Sec80P2bAmt"":" & RowFieldVal(rs1, "txt8") & ",")
            If Val(rs.Fields("txt9").Value & "") > 0 Then WriteJSON("""Sec80P2ciCode"":""23009"",")
            WriteJSON("""Sec80P2ci"":" & Val(rs.Fields("txt9").Value & "") & ",")
            WriteJSON("""Sec80P2ciAmt"":" & RowFieldVal(rs1, "txt9") & ",")
            If Val(rs.Fields("txt10").Value & "") > 0 Then WriteJSON("""Sec80P2ciiCode"":""23010"",")
            WriteJSON("""Sec80P2cii"":" & Val(rs.Fields("txt10").Value & "") & ",")
            WriteJSON("""Sec80P2ciiAmt"":" & RowFieldVal(rs1, "txt10") & ",")
            If Val(rs.Fields("txt11").Value & "") > 0 Then WriteJSON("""Sec80P2dCode"":""23011"",")
            WriteJSON("""Sec80P2d"":" & Val(rs.Fields("txt11").Value & "") & ",")
            WriteJSON("""Sec80P2dAmt"":" & RowFieldVal(rs1, "txt11") & ",")
            If Val(rs.Fields("txt12").Value & "") > 0 Then WriteJSON("""Sec80P2eCode"":""23012"",")
            WriteJSON("""Sec80P2e"":" & Val(rs.Fields("txt12").Value & "") & ",")
            WriteJSON("""Sec80P2eAmt"":" & RowFieldVal(rs1, "txt12") & ",")
            If Val(rs.Fields("txt13").Value & "") > 0 Then WriteJSON("""Sec80P2fCode"":""23013"",")
            WriteJSON("""Sec80P2f"":" & Val(rs.Fields("txt13").Value & "") & ",")
            WriteJSON("""Sec80P2fAmt"":" & RowFieldVal(rs1, "txt13") & ",")
            ' Both totals come from the stored txt14 columns and are not summed from the items
            ' above. The last member has no trailing comma, so the object closes as valid JSON.
            WriteJSON("""Sec80PTotal"":" & Val(rs.Fields("txt14").Value & "") & ",")
            WriteJSON("""Sec80PTotalAmt"":" & RowFieldVal(rs1, "txt14") & "")
            ' Closing with "}," assumes the caller writes another member after this schedule.
            WriteJSON("},")


        End If
        ' Both recordsets are closed whether or not anything was written.
        rs.Close()
        rs1.Close()
        rs = Nothing
        rs1 = Nothing
    End Sub

    ' Reads a field of the recordset's row as a number; with no row (EOF) it is 0.
    Private Function RowFieldVal(ByVal Rs As ADODB.Recordset, ByVal FieldName As String) As Double
        ' Covers the case where rs1 matched no row, so no field is read at EOF and the amount
        ' becomes 0.
        If Rs.EOF Then Return 0
        ' Appending "" turns a Null field into a string before Val, which reads leading digits, so
        ' "250.75" gives 250.75 and non-numeric text gives 0.
        Return Val(Rs.Fields(FieldName).Value & "")
    End Function

    Public Sub Schedule80IAJSON()

        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IA'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Nothing is written when no 80IA row exists for Glcode; otherwise every fig column comes
        ' from the first row.
        If rs.RecordCount > 0 Then

            WriteJSON("""Schedule80_IA"":")
            WriteJSON("{")
            WriteJSON("""Sch80SectionCode"":""80-IA"",")
            ' Each deduction is an object holding a fixed description code and a one-element array
            ' with the amount from a single fig column.
            WriteJSON("""DeductUs80_IA_4_i"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INFRAFAC"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_1").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            ' Val of GlYear's first four characters decides whether the 4(ii) and 4(iii) objects
            ' appear. For example, "2021-22" gives 2021 and includes them, while "2022-23" gives
            ' 2022 and omits them, and then fig_2 and fig_3 are not read.
            If Val(Mid(GlYear, 1, 4)) < 2022 Then
                WriteJSON("""DeductUs80_IA_4_ii"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""TEECOM"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_2").Value & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
                WriteJSON("""DeductUs80_IA_4_iii"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""INDSTRL_PARK_SEZ"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_3").Value & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If

            WriteJSON("""DeductUs80_IA_4_iv"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""POWER"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_4").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            ' The same year test applies to 4(v). From 2022 on, fig_5 is ignored and the 4(iv)
            ' object is followed directly by the total.
            If Val(Mid(GlYear, 1, 4)) < 2022 Then
                WriteJSON("""DeductUs80_IA_4_v"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""REVIVAL_POWER_PLNT"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_5").Value & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If
            ' The total is the stored fig_6 value, not a sum of the amounts written, so it is not
            ' adjusted when the year test leaves objects out. It is the last member, so it carries
            ' no trailing comma.
            Dim TotSecD As Double
            TotSecD = Val(rs.Fields("fig_6").Value & "")
            WriteJSON("""TotSchedule80_IA"":" & TotSecD & "")
            WriteJSON("},")


        End If
        ' The recordset is closed whether or not the schedule was written.
        rs.Close()
        rs = Nothing
    End Sub

End Class
