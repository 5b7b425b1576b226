' Builds the ScheduleBFLA member of a JSON document by passing text fragments to WriteJSON one at
' a time. The output is valid only if the fragments arrive in exactly this order, with their
' hand-placed commas and braces. One procedure reads a single ret_prevloss row for the client in
' Glcode and writes the per-head figures and their column totals. It also looks up efile rows of
' type BFLA_1 for the capital-gains rate buckets. The year prefix of GlYear decides which optional
' members appear, and both queries run on the connection held in con.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the schedule as one object followed by a trailing comma. With no ret_prevloss row it
    ''' writes an empty object, or one holding only the edit flag when the year prefix is at least
    ''' 2024.
    ''' </summary>
    Private Sub SchBFLAJSON()
        Dim rs As New ADODB.Recordset, rs1 As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the check below
        ' relies on; a server-side cursor may report -1 instead.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The member name and opening brace are written even when no data exists, so the schedule
        ' key is always present in the output.
        WriteJSON("""ScheduleBFLA"":")
        WriteJSON("{")

        ' Val reads the leading digits of the first four characters. A GlYear of "2024-25" gives
        ' 2024 and adds the flag, "2023-24" gives 2023 and skips it, and a non-numeric prefix
        ' gives 0.
        If Val(Mid(GlYear, 1, 4)) >= 2024 Then
            WriteJSON("""BFLAEditFlag"":""Y""")
        End If
        ' Doubling single quotes keeps the client code inside the SQL string literal. The options
        ' open a static cursor with optimistic locking.
        rs.Open("select * from ret_prevloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first row for the client is read. The whole body, including the totals, is
        ' skipped when no row exists.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            ' The leading comma is needed only when the edit flag was written, so this repeats the
            ' same year test; changing one test without the other produces invalid JSON.
            WriteJSON(If(Val(Mid(GlYear, 1, 4)) >= 2024, ",", "") & """HP"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            ' Each head maps its five Fig columns, in suffix order 1 to 5, onto the same five
            ' keys. Val turns the stored value into a number, so text such as "12abc" becomes 12.
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & (Val(rs.Fields("Fig_1_1").Value)) & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & (Val(rs.Fields("Fig_1_2").Value)) & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & (Val(rs.Fields("Fig_1_3").Value)) & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & (Val(rs.Fields("Fig_1_4").Value)) & ",")
            ' The last key of an inner object has no trailing comma, and each head ends with "},"
            ' so the next head can follow directly.
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & (Val(rs.Fields("Fig_1_5").Value)) & "")
            WriteJSON("}")
            WriteJSON("},")

            WriteJSON("""BusProfExclSpecProf"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & (Val(rs.Fields("Fig_2_1").Value)) & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & (Val(rs.Fields("Fig_2_2").Value)) & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & (Val(rs.Fields("Fig_2_3").Value)) & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & (Val(rs.Fields("Fig_2_4").Value)) & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & (Val(rs.Fields("Fig_2_5").Value)) & "")
            WriteJSON("}")
            WriteJSON("},")

            WriteJSON("""SpeculationIncome"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & (Val(rs.Fields("Fig_sp_1").Value)) & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & (Val(rs.Fields("Fig_sp_2").Value)) & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & (Val(rs.Fields("Fig_sp_3").Value)) & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & (Val(rs.Fields("Fig_sp_4").Value)) & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & (Val(rs.Fields("Fig_sp_5").Value)) & "")
            WriteJSON("}")
            WriteJSON("},")

            WriteJSON("""SpecifiedBusIncome"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & (Val(rs.Fields("Fig_sp35_1").Value)) & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & (Val(rs.Fields("Fig_sp35_2").Value)) & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & (Val(rs.Fields("Fig_sp35_3").Value)) & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & (Val(rs.Fields("Fig_sp35_4").Value)) & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & (Val(rs.Fields("Fig_sp35_5").Value)) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' From here the capital-gains buckets come from efile rather than ret_prevloss, with
            ' one query per bucket through rs1.
            WriteJSON("""STCG15Per"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")

            ' Each rate bucket is picked by num6: A for 15 percent, A1 for 20, C for the
            ' applicable rate, D for 10, D1 for 12.5 and E for 20 percent long-term. Without a
            ' matching row the bucket is written as zeros.
            rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'A'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & RowFieldVal(rs1, "num1") & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & RowFieldVal(rs1, "num2") & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & RowFieldVal(rs1, "num3") & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & RowFieldVal(rs1, "num4") & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & RowFieldVal(rs1, "num5") & "")
            WriteJSON("}")
            WriteJSON("},")
            ' rs1 is reused for every bucket, so it has to be closed before the next Open; ADO
            ' raises an error when Open is called on a recordset that is already open.
            rs1.Close()

            ' These buckets appear only for year prefixes of 2025 and later. For 2024, STCG15Per
            ' is followed directly by STCG30Per.
            If Val(Mid(GlYear, 1, 4)) >= 2025 Then
                WriteJSON("""STCG20Per"":")
                WriteJSON("{")
                WriteJSON("""IncBFLA"":")
                WriteJSON("{")

                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'A1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & RowFieldVal(rs1, "num1") & ",")
                WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & RowFieldVal(rs1, "num2") & ",")
                WriteJSON("""BFUnabsorbedDeprSetoff"":" & RowFieldVal(rs1, "num3") & ",")
                WriteJSON("""BFAllUs35Cl4Setoff"":" & RowFieldVal(rs1, "num4") & ",")
                WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & RowFieldVal(rs1, "num5") & "")
                WriteJSON("}")
                WriteJSON("},")
                rs1.Close()
            End If


            ' Heads with no stored source, here and in the other zero-filled blocks, are written
            ' as literals. Val("0") yields 0, so every key is still present with the value 0.
            WriteJSON("""STCG30Per"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & (Val("0")) & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & (Val("0")) & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & (Val("0")) & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & (Val("0")) & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & (Val("0")) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' The applicable-rate bucket is written for every year, between the two zero-filled
            ' short-term heads.
            WriteJSON("""STCGAppRate"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'C'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & RowFieldVal(rs1, "num1") & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & RowFieldVal(rs1, "num2") & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & RowFieldVal(rs1, "num3") & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & RowFieldVal(rs1, "num4") & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & RowFieldVal(rs1, "num5") & "")
            WriteJSON("}")
            WriteJSON("},")
            rs1.Close()

            WriteJSON("""STCGDTAARate"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & (Val("0")) & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & (Val("0")) & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & (Val("0")) & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & (Val("0")) & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & (Val("0")) & "")
            WriteJSON("}")
            WriteJSON("},")

            WriteJSON("""LTCG10Per"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'D'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & RowFieldVal(rs1, "num1") & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & RowFieldVal(rs1, "num2") & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & RowFieldVal(rs1, "num3") & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & RowFieldVal(rs1, "num4") & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & RowFieldVal(rs1, "num5") & "")
            WriteJSON("}")
            WriteJSON("},")
            rs1.Close()

            ' Uses the same 2025 cut-off as STCG20Per. At 2024, LTCG10Per is followed directly by
            ' LTCG20Per.
            If Val(Mid(GlYear, 1, 4)) >= 2025 Then
                WriteJSON("""LTCG12_5Per"":")
                WriteJSON("{")
                WriteJSON("""IncBFLA"":")
                WriteJSON("{")
                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'D1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & RowFieldVal(rs1, "num1") & ",")
                WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & RowFieldVal(rs1, "num2") & ",")
                WriteJSON("""BFUnabsorbedDeprSetoff"":" & RowFieldVal(rs1, "num3") & ",")
                WriteJSON("""BFAllUs35Cl4Setoff"":" & RowFieldVal(rs1, "num4") & ",")
                WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & RowFieldVal(rs1, "num5") & "")
                WriteJSON("}")
                WriteJSON("},")
                rs1.Close()
            End If

            ' This is the last efile bucket; after it, rs1 stays closed for the rest of the
            ' procedure.
            WriteJSON("""LTCG20Per"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'E'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & RowFieldVal(rs1, "num1") & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & RowFieldVal(rs1, "num2") & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & RowFieldVal(rs1, "num3") & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & RowFieldVal(rs1, "num4") & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & RowFieldVal(rs1, "num5") & "")
            WriteJSON("}")
            WriteJSON("},")
            rs1.Close()

            WriteJSON("""LTCGDTAARate"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & (Val("0")) & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & (Val("0")) & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & (Val("0")) & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & (Val("0")) & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & (Val("0")) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Other-source figures come back from the ret_prevloss row in rs, which has stayed
            ' open through all the efile queries.
            WriteJSON("""OthSrcExclRaceHorse"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & Val(rs.Fields("Fig_5_1").Value) & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & Val(rs.Fields("Fig_5_3").Value) & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & Val(rs.Fields("Fig_5_4").Value) & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & Val(rs.Fields("Fig_5_5").Value) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Written as zeros like the other heads with no stored source. The comma after it
            ' leads into the totals object.
            WriteJSON("""ProfitFrmRaceHorse"":")
            WriteJSON("{")
            WriteJSON("""IncBFLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUndHeadFromCYLA"":" & (Val("0")) & ",")
            WriteJSON("""BFlossPrevYrUndSameHeadSetoff"":" & (Val("0")) & ",")
            WriteJSON("""BFUnabsorbedDeprSetoff"":" & (Val("0")) & ",")
            WriteJSON("""BFAllUs35Cl4Setoff"":" & (Val("0")) & ",")
            WriteJSON("""IncOfCurYrAfterSetOffBFLosses"":" & (Val("0")) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Totals are recomputed from the ret_prevloss columns rather than from the efile
            ' buckets written above, so they include the Fig_3 and Fig_4 columns that no head in
            ' this procedure writes.
            WriteJSON("""TotalBFLossSetOff"":")
            WriteJSON("{")
            ' In VB, + binds tighter than &, so the seven values are summed before the comma is
            ' appended. For example, 500, 200 and five zeros write 700 followed by a comma.
            WriteJSON("""TotBFLossSetoff"":" & Val(rs.Fields("Fig_1_2").Value) + Val(rs.Fields("Fig_2_2").Value) + Val(rs.Fields("Fig_sp_2").Value) + Val(rs.Fields("Fig_sp35_2").Value) + Val(rs.Fields("Fig_3_2").Value) + Val(rs.Fields("Fig_4_2").Value) + Val(rs.Fields("Fig_5_2").Value) & ",")
            ' Sums the column-3 figure of the six heads listed here, in the same way as the line
            ' above.
            WriteJSON("""TotUnabsorbedDeprSetoff"":" & Val(rs.Fields("Fig_1_3").Value) + Val(rs.Fields("Fig_2_3").Value) + Val(rs.Fields("Fig_3_3").Value) + Val(rs.Fields("Fig_4_3").Value) + Val(rs.Fields("Fig_5_3").Value) + Val(rs.Fields("Fig_sp_3").Value) & ",")
            ' Column-4 total over five heads. As the last key of the totals object, it has no
            ' trailing comma.
            WriteJSON("""TotAllUs35cl4Setoff"":" & Val(rs.Fields("Fig_1_4").Value) + Val(rs.Fields("Fig_2_4").Value) + Val(rs.Fields("Fig_3_4").Value) + Val(rs.Fields("Fig_4_4").Value) + Val(rs.Fields("Fig_5_4").Value) & "")
            WriteJSON("},")
            ' This is the final member of the schedule, taken straight from Fig_8730, with no
            ' comma because the closing brace follows.
            WriteJSON("""IncomeOfCurrYrAftCYLABFLA"":" & (Val(rs.Fields("Fig_8730").Value)) & "")

        End If

        ' rs is closed on both paths, because the Open above runs before the row check.
        rs.Close()
        ' The trailing comma means the caller must write another member after this schedule,
        ' inside the enclosing object, for the result to parse.
        WriteJSON("},")
        ' Releases both recordset references. rs1 was either closed after its last bucket or never
        ' opened when no row was found.
        rs = Nothing : rs1 = Nothing
    End Sub

End Class
