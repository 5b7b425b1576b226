' Builds two JSON fragments of a return from rows of ret_dep1 that match the current Glcode,
' writing every piece through WriteJSON over the shared connection con. PartA_QD_JSON writes a
' "PARTA_QD" object from quantitative-detail rows: a trading section from QD_T rows and a
' manufacturing section that groups QD_M and QD_F rows. Schedule80IAJSON writes a "Schedule80_IA"
' object from the fig columns of the first 80IA row, choosing which subsections to write by
' GlYear. Each written fragment ends with "},", so the caller must place it where another member
' follows. PartA_QD_JSON sets GLManu when it writes the manufacturing section.
Imports ADODB
Partial Public Class frmZALVERIX6
    Inherits Form

    Public Sub PartA_QD_JSON()
        Dim rs As Recordset = New Recordset

        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' This query only checks whether any QD row with a non-null grp exists; with none, nothing
        ' is written, not even the key. Single quotes in Glcode are doubled so that they stay
        ' inside the SQL literal.
        rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_T' or d_type='QD_M' or d_type='QD_F') and (grp is not null)", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rs.RecordCount = 0 Then
            rs.Close()
            Exit Sub
        End If

        rs.Close()
        ' MrkJSON is the separator put before the next sibling key: it is "," once an earlier
        ' sibling has been written, so no leading or doubled comma appears.
        Dim MrkJSON$
        MrkJSON = ""
        WriteJSON("""PARTA_QD"":")
        WriteJSON("{")
        ' Only the trading query requires grp to be non-null; the manufacturing queries below do
        ' not filter on grp.
        rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='QD_T' and (grp is not null)", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            WriteJSON("""TradingConcern"":")
            WriteJSON("{")
            WriteJSON("""QuantitDet"":")
            WriteJSON("[")
            rs.MoveFirst()
            While rs.EOF = False
                WriteJSON("{")
                ' Appending "" turns a database null into an empty string, and the name is trimmed
                ' and cut to its first 25 characters before JsonText is applied.
                WriteJSON("""ItemName"":""" & JsonText(Mid(Trim(rs("descr").Value & ""), 1, 25)) & """,")
                ' Val keeps only the leading numeric part of grp, so "3" gives "3" and non-numeric
                ' text gives "0", which is then written as a quoted string.
                WriteJSON("""UnitOfMeasure"":""" & Val(rs("grp").Value & "") & """,")
                ' The numeric figures are written unquoted, and a null or empty column gives 0.
                WriteJSON("""OpeningStock"":" & Val(rs("fig_1").Value & "") & ",")
                WriteJSON("""PurchaseQty"":" & Val(rs("fig_2").Value & "") & ",")
                WriteJSON("""SaleQty"":" & Val(rs("fig_3").Value & "") & ",")
                WriteJSON("""ClgStock"":" & Val(rs("fig_4").Value & "") & ",")
                WriteJSON("""AnyShortExces"":" & Val(rs("fig_5").Value & "") & "")
                rs.MoveNext()
                ' The EOF test after MoveNext decides whether this element closes with "}" or
                ' "},". With two rows the output is "{...}," then "{...}", so the array has no
                ' trailing comma.
                If rs.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            WriteJSON("}")
            ' The separator is set only when the trading section was written, so ManfactrConcern
            ' gets a leading comma only when it follows that section.
            MrkJSON = ","
        End If
        rs.Close()
        ' Either a QD_M row or a QD_F row is enough to open ManfactrConcern.
        rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_M' or d_type='QD_F')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            WriteJSON(MrkJSON & """ManfactrConcern"":")
            WriteJSON("{")
            ' From here, MrkJSON tracks siblings inside ManfactrConcern rather than inside
            ' PARTA_QD.
            MrkJSON = ""

            rs.Close()
            rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_M')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                ' The separator is set before the raw-material rows are written, so a following
                ' FinishrByProd is preceded by a comma.
                MrkJSON = ","
                WriteJSON("""RawMaterial"":")
                WriteJSON("{")
                WriteJSON("""QuantitDet"":")
                WriteJSON("[")
                rs.MoveFirst()
                While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""ItemName"":""" & JsonText(Mid(Trim(rs("descr").Value & ""), 1, 25)) & """,")
                    WriteJSON("""UnitOfMeasure"":""" & Val(rs("grp").Value & "") & """,")
                    WriteJSON("""OpeningStock"":" & Val(rs("fig_1").Value & "") & ",")
                    WriteJSON("""PurchaseQty"":" & Val(rs("fig_2").Value & "") & ",")
                    ' PrevYrConsum is read from the name column, not from one of the fig columns.
                    WriteJSON("""PrevYrConsum"":" & Val(rs("name").Value & "") & ",")
                    WriteJSON("""SaleQty"":" & Val(rs("fig_3").Value & "") & ",")
                    WriteJSON("""ClgStock"":" & Val(rs("fig_4").Value & "") & ",")
                    WriteJSON("""yldFinisProd"":" & Val(rs("fig_6").Value & "") & ",")
                    WriteJSON("""PercentYld"":" & Val(rs("fig_7").Value & "") & ",")
                    WriteJSON("""AnyShortExces"":" & Val(rs("fig_5").Value & "") & "")

                    rs.MoveNext()
                    If rs.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                End While
                WriteJSON("]")
                WriteJSON("}")
            End If
            rs.Close()
            rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_F')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then

                WriteJSON(MrkJSON & """FinishrByProd"":")
                WriteJSON("{")
                WriteJSON("""QuantitDet"":")
                WriteJSON("[")
                rs.MoveFirst()
                While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""ItemName"":""" & JsonText(Mid(Trim(rs("descr").Value & ""), 1, 25)) & """,")
                    WriteJSON("""UnitOfMeasure"":""" & Val(rs("grp").Value & "") & """,")
                    WriteJSON("""OpeningStock"":" & Val(rs("fig_1").Value & "") & ",")
                    WriteJSON("""PurchaseQty"":" & Val(rs("fig_2").Value & "") & ",")
                    ' For finished products, fig_6 feeds PrevyrManfact, while for raw materials it
                    ' feeds yldFinisProd.
                    WriteJSON("""PrevyrManfact"":" & Val(rs("fig_6").Value & "") & ",")
                    WriteJSON("""SaleQty"":" & Val(rs("fig_3").Value & "") & ",")
                    WriteJSON("""ClgStock"":" & Val(rs("fig_4").Value & "") & ",")
                    WriteJSON("""AnyShortExces"":" & Val(rs("fig_5").Value & "") & "")
                    rs.MoveNext()
                    If rs.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                End While
                WriteJSON("]")
                WriteJSON("}")
            End If
            rs.Close()
            ' This closes ManfactrConcern, and GLManu is set only on this path.
            WriteJSON("}")
            GLManu = True
        End If
        ' When the manufacturing block is skipped, the recordset opened for it is still open here.
        If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
        ' This closes PARTA_QD with a trailing comma, so another member must follow in the
        ' caller's output.
        WriteJSON("},")
    End Sub
    ''' <summary>
    ''' Writes output only when an 80IA row exists, and takes every amount from the current row,
    ''' which is the first one after Open.
    ''' </summary>
    Public Sub Schedule80IAJSON()
        Dim rs As Recordset = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IA'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            WriteJSON("""Schedule80_IA"":")
            WriteJSON("{")
            WriteJSON("""Sch80SectionCode"":""80-IA"",")
            WriteJSON("""DeductUs80_IA_4_i"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INFRAFAC"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            ' Only the first row's values are used, so any further 80IA rows for the code are
            ' ignored.
            WriteJSON("""DeductAmountSec80"":" & Val(rs("fig_1").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            Dim YYYY As Double
            ' The year is the leading number of GlYear: a value starting with 2021 writes the 4_ii
            ' and 4_iii subsections, and one starting with 2022 or later skips them.
            YYYY = Val(Mid(GlYear, 1, 4))
            If YYYY < 2022 Then
                WriteJSON("""DeductUs80_IA_4_ii"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""TEECOM"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs("fig_2").Value & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
                WriteJSON("""DeductUs80_IA_4_iii"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""INDSTRL_PARK_SEZ"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs("fig_3").Value & "") & "")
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
            WriteJSON("""DeductAmountSec80"":" & Val(rs("fig_4").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""DeductUs80_IA_4_v"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""REVIVAL_POWER_PLNT"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs("fig_5").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            Dim SchTot As Double
            ' The total is read from the stored fig_6 column, not summed from the amounts written
            ' above.
            SchTot = Val(rs("fig_6").Value & "")
            WriteJSON("""TotSchedule80_IA"":" & SchTot & "")
            WriteJSON("},")
        End If

        ' The recordset is closed whether or not a row was found.
        rs.Close()
        rs = Nothing
    End Sub

End Class
