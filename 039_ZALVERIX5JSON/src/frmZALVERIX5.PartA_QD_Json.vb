' Writes the "PARTA_QD" JSON member for the current Glcode from ret_dep1 rows, passing fragments
' to WriteJSON in output order. QD_T rows become a TradingConcern quantity list, while QD_M and
' QD_F rows go under ManfactrConcern as RawMaterial and FinishrByProd lists. One recordset is
' reused: each query is opened, read and closed before the next one opens. jsonText holds a
' pending comma that separates sibling sections. GLManu is set when the manufacturing section is
' written.
Imports System.Xml.Serialization
Imports System.Convert
Imports ZALVERIX_5JSON.mdMain

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    Public Sub PartA_QD_JSON()

        Dim rsCmd As New ADODB.Recordset

        rsCmd.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' This query only checks that at least one quantity row with a grp value exists. If none
        ' does, the method returns before writing anything, so the "PARTA_QD" key is left out
        ' entirely.
        rsCmd.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_T' or d_type='QD_M' or d_type='QD_F') and (grp is not null)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsCmd.RecordCount = 0 Then
            rsCmd.Close()
            Exit Sub
        End If
        rsCmd.Close()

        Dim jsonText As String = ""
        WriteJSON("""PARTA_QD"":")
        WriteJSON("{")

        rsCmd.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='QD_T' and (grp is not null)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsCmd.RecordCount > 0 Then
            WriteJSON("""TradingConcern"":")
            WriteJSON("{")
            WriteJSON("""QuantitDet"":")
            WriteJSON("[")
            rsCmd.MoveFirst()
            While Not rsCmd.EOF
                WriteJSON("{")
                ' Appending "" turns a Null field into an empty string. The description is trimmed
                ' and cut to its first 25 characters before it is escaped by JsonText.
                WriteJSON("""ItemName"":""" & Me.JsonText(Mid$(Trim(rsCmd.Fields("descr").Value & ""), 1, 25)) & """,")
                ' UnitOfMeasure is a number taken by Val but written inside quotes. For example,
                ' grp "3kg" becomes Val 3 and is emitted as "3".
                WriteJSON("""UnitOfMeasure"":""" & Val(rsCmd.Fields("grp").Value & "") & """,")
                ' Val returns 0 for a Null or non-numeric field. For example, "12.5" is written as
                ' 12.5 and "" is written as 0.
                WriteJSON("""OpeningStock"":" & Val(rsCmd.Fields("fig_1").Value & "") & ",")
                WriteJSON("""PurchaseQty"":" & Val(rsCmd.Fields("fig_2").Value & "") & ",")
                WriteJSON("""SaleQty"":" & Val(rsCmd.Fields("fig_3").Value & "") & ",")
                WriteJSON("""ClgStock"":" & Val(rsCmd.Fields("fig_4").Value & "") & ",")
                WriteJSON("""AnyShortExces"":" & Val(rsCmd.Fields("fig_5").Value & "") & "")
                rsCmd.MoveNext()
                ' Because MoveNext runs before this check, only the last row closes without a
                ' comma. Two rows give "}," and then "}".
                If rsCmd.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            WriteJSON("}")
            ' This comma is pending only when TradingConcern was written, so ManfactrConcern is
            ' prefixed with a separator only in that case.
            jsonText = ","
        End If
        rsCmd.Close()

        rsCmd.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_M' or d_type='QD_F')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsCmd.RecordCount > 0 Then
            WriteJSON(jsonText & """ManfactrConcern"":")
            WriteJSON("{")
            ' Cleared so that RawMaterial, which is always the first child, gets no leading comma.
            jsonText = ""

            rsCmd.Close()
            rsCmd.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_M')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsCmd.RecordCount > 0 Then

                ' Set before RawMaterial is written, so FinishrByProd is prefixed with a comma
                ' only when RawMaterial exists.
                jsonText = ","
                WriteJSON("""RawMaterial"":")
                WriteJSON("{")
                WriteJSON("""QuantitDet"":")
                WriteJSON("[")
                rsCmd.MoveFirst()
                While Not rsCmd.EOF
                    WriteJSON("{")
                    WriteJSON("""ItemName"":""" & Me.JsonText(Mid$(Trim(rsCmd.Fields("descr").Value & ""), 1, 25)) & """,")
                    WriteJSON("""UnitOfMeasure"":""" & Val(rsCmd.Fields("grp").Value & "") & """,")
                    WriteJSON("""OpeningStock"":" & Val(rsCmd.Fields("fig_1").Value & "") & ",")
                    WriteJSON("""PurchaseQty"":" & Val(rsCmd.Fields("fig_2").Value & "") & ",")
                    ' PrevYrConsum is read from the "name" column through Val, so any text that
                    ' does not start with a number becomes 0.
                    WriteJSON("""PrevYrConsum"":" & Val(rsCmd.Fields("name").Value & "") & ",")
                    WriteJSON("""SaleQty"":" & Val(rsCmd.Fields("fig_3").Value & "") & ",")
                    WriteJSON("""ClgStock"":" & Val(rsCmd.Fields("fig_4").Value & "") & ",")
                    WriteJSON("""yldFinisProd"":" & Val(rsCmd.Fields("fig_6").Value & "") & ",")
                    WriteJSON("""PercentYld"":" & Val(rsCmd.Fields("fig_7").Value & "") & ",")
                    WriteJSON("""AnyShortExces"":" & Val(rsCmd.Fields("fig_5").Value & "") & "")
                    rsCmd.MoveNext()
                    If rsCmd.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                End While
                WriteJSON("]")
                WriteJSON("}")
            End If
            rsCmd.Close()
            rsCmd.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_F')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsCmd.RecordCount > 0 Then
                WriteJSON(jsonText & """FinishrByProd"":")
                WriteJSON("{")
                WriteJSON("""QuantitDet"":")
                WriteJSON("[")
                rsCmd.MoveFirst()
                While Not rsCmd.EOF
                    WriteJSON("{")
                    WriteJSON("""ItemName"":""" & Me.JsonText(Mid$(Trim(rsCmd.Fields("descr").Value & ""), 1, 25)) & """,")
                    WriteJSON("""UnitOfMeasure"":""" & Val(rsCmd.Fields("grp").Value & "") & """,")
                    WriteJSON("""OpeningStock"":" & Val(rsCmd.Fields("fig_1").Value & "") & ",")
                    WriteJSON("""PurchaseQty"":" & Val(rsCmd.Fields("fig_2").Value & "") & ",")
                    ' The fig_6 column feeds PrevyrManfact here, while in the raw-material list it
                    ' feeds yldFinisProd.
                    WriteJSON("""PrevyrManfact"":" & Val(rsCmd.Fields("fig_6").Value & "") & ",")
                    WriteJSON("""SaleQty"":" & Val(rsCmd.Fields("fig_3").Value & "") & ",")
                    WriteJSON("""ClgStock"":" & Val(rsCmd.Fields("fig_4").Value & "") & ",")
                    WriteJSON("""AnyShortExces"":" & Val(rsCmd.Fields("fig_5").Value & "") & "")
                    rsCmd.MoveNext()
                    If rsCmd.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                End While
                WriteJSON("]")
                WriteJSON("}")
            End If
            rsCmd.Close()
            ' The outer query matched QD_M or QD_F rows, so at least one of the two lists is
            ' written before this brace closes ManfactrConcern.
            WriteJSON("}")
            GLManu = True
        End If
        ' The recordset is still open here when the manufacturing query
        ' returned no rows.
        If rsCmd.State = ADODB.ObjectStateEnum.adStateOpen Then rsCmd.Close()

        ' Closes PARTA_QD with a trailing comma, so the caller must write another member after it
        ' to keep the JSON valid.
        WriteJSON("},")
    End Sub

End Class
