' Writes two fragments of a JSON document through WriteJSON, using rows for the current Glcode
' read from ret_dep1 and ret_taxes over the shared connection con. The quantitative-details
' routine first checks whether any qualifying rows exist and writes nothing if there are none.
' Otherwise it writes a PARTA_QD object with an optional TradingConcern block and an optional
' ManfactrConcern block, which can hold RawMaterial and FinishrByProd arrays, and it sets GLManu
' when the manufacturing block is written. The ICDS routine writes a flat ScheduleICDS object from
' the first matching row. Each numeric field passes through Val, so empty or non-numeric text
' becomes 0.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

Public Sub PartA_QD_JSON()

        Dim adoPartA_QD As ADODB.Recordset

        adoPartA_QD = New ADODB.Recordset
        adoPartA_QD.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' This query only checks whether there are rows to write. Single quotes in Glcode are
        ' doubled so the code can sit inside a SQL literal, and the client cursor makes
        ' RecordCount an actual count rather than -1.
        adoPartA_QD.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_T' or d_type='QD_M' or d_type='QD_F') and (grp is not null)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' With no qualifying rows the routine exits before writing anything, so the PARTA_QD key
        ' is left out entirely.
        If adoPartA_QD.RecordCount = 0 Then
            adoPartA_QD.Close()
            Exit Sub
        End If
        adoPartA_QD.Close()


        ' comma holds the separator for the next sibling member. It becomes "," only after a block
        ' has been written, so if there are no QD_T rows, ManfactrConcern is written without a
        ' leading comma.
        Dim comma As String = ""

        WriteJSON("""PARTA_QD"":")
        WriteJSON("{")

        adoPartA_QD.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='QD_T' and (grp is not null)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If adoPartA_QD.RecordCount > 0 Then

            WriteJSON("""TradingConcern"":")
            WriteJSON("{")

            WriteJSON("""QuantitDet"":")
            WriteJSON("[")

            adoPartA_QD.MoveFirst()
            Do While Not adoPartA_QD.EOF

                WriteJSON("{")

                ' ItemName is trimmed and cut to its first 25 characters. UnitOfMeasure is the
                ' numeric prefix of grp written as a JSON string, so a grp of "12 kg" gives "12".
                WriteJSON("""ItemName"":""" & Mid(Trim(adoPartA_QD.Fields("descr").Value & ""), 1, 25) & """,")
                WriteJSON("""UnitOfMeasure"":""" & Val(adoPartA_QD.Fields("grp").Value & "") & """,")
                WriteJSON("""OpeningStock"":" & Val(adoPartA_QD.Fields("fig_1").Value & "") & ",")
                WriteJSON("""PurchaseQty"":" & Val(adoPartA_QD.Fields("fig_2").Value & "") & ",")
                WriteJSON("""SaleQty"":" & Val(adoPartA_QD.Fields("fig_3").Value & "") & ",")
                WriteJSON("""ClgStock"":" & Val(adoPartA_QD.Fields("fig_4").Value & "") & ",")
                ' The last member has no trailing comma because the separator after each object is
                ' chosen when the object is closed.
                WriteJSON("""AnyShortExces"":" & Val(adoPartA_QD.Fields("fig_5").Value & "") & "")


                ' The cursor advances before the EOF test, so the last object is closed with "}"
                ' and every earlier one with "},". For example, three rows give "},", "},", "}".
                adoPartA_QD.MoveNext()

                If adoPartA_QD.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop

            WriteJSON("]")

            WriteJSON("}")
            ' A trading block now exists, so a manufacturing block that follows needs a leading
            ' comma.
            comma = ","

        End If

        adoPartA_QD.Close()

        ' This query decides whether to open ManfactrConcern at all. Its RawMaterial and
        ' FinishrByProd parts are then queried separately below.
        adoPartA_QD.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_M' or d_type='QD_F')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If adoPartA_QD.RecordCount > 0 Then

            WriteJSON(comma & """ManfactrConcern"":")
            WriteJSON("{")

            ' This resets the separator for the members inside ManfactrConcern, where the first
            ' member has nothing before it.
            comma = ""

            adoPartA_QD.Close()
            adoPartA_QD.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_M')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If adoPartA_QD.RecordCount > 0 Then
                ' Once RawMaterial is written, FinishrByProd must be preceded by a comma. If there
                ' are no QD_M rows, FinishrByProd is written first without one.
                comma = ","

                WriteJSON("""RawMaterial"":")
                WriteJSON("{")

                WriteJSON("""QuantitDet"":")
                WriteJSON("[")

                adoPartA_QD.MoveFirst()
                Do While Not adoPartA_QD.EOF
                    WriteJSON("{")

                    WriteJSON("""ItemName"":""" & Mid(Trim(adoPartA_QD.Fields("descr").Value & ""), 1, 25) & """,")
                    WriteJSON("""UnitOfMeasure"":""" & Val(adoPartA_QD.Fields("grp").Value & "") & """,")
                    WriteJSON("""OpeningStock"":" & Val(adoPartA_QD.Fields("fig_1").Value & "") & ",")
                    WriteJSON("""PurchaseQty"":" & Val(adoPartA_QD.Fields("fig_2").Value & "") & ",")
                    ' PrevYrConsum comes from the name column, converted with Val like the fig
                    ' columns.
                    WriteJSON("""PrevYrConsum"":" & Val(adoPartA_QD.Fields("name").Value & "") & ",")
                    WriteJSON("""SaleQty"":" & Val(adoPartA_QD.Fields("fig_3").Value & "") & ",")
                    WriteJSON("""ClgStock"":" & Val(adoPartA_QD.Fields("fig_4").Value & "") & ",")
                    WriteJSON("""yldFinisProd"":" & Val(adoPartA_QD.Fields("fig_6").Value & "") & ",")
                    WriteJSON("""PercentYld"":" & Val(adoPartA_QD.Fields("fig_7").Value & "") & ",")
                    WriteJSON("""AnyShortExces"":" & Val(adoPartA_QD.Fields("fig_5").Value & "") & "")


                    adoPartA_QD.MoveNext()

                    If adoPartA_QD.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop

                WriteJSON("]")
                WriteJSON("}")

            End If

            adoPartA_QD.Close()
            adoPartA_QD.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_F')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If adoPartA_QD.RecordCount > 0 Then

                WriteJSON(comma & """FinishrByProd"":")
                WriteJSON("{")

                WriteJSON("""QuantitDet"":")
                WriteJSON("[")
                adoPartA_QD.MoveFirst()
                Do While Not adoPartA_QD.EOF
                    WriteJSON("{")

                    WriteJSON("""ItemName"":""" & Mid(Trim(adoPartA_QD.Fields("descr").Value & ""), 1, 25) & """,")
                    WriteJSON("""UnitOfMeasure"":""" & Val(adoPartA_QD.Fields("grp").Value & "") & """,")
                    WriteJSON("""OpeningStock"":" & Val(adoPartA_QD.Fields("fig_1").Value & "") & ",")
                    WriteJSON("""PurchaseQty"":" & Val(adoPartA_QD.Fields("fig_2").Value & "") & ",")
                    WriteJSON("""PrevyrManfact"":" & Val(adoPartA_QD.Fields("fig_6").Value & "") & ",")
                    WriteJSON("""SaleQty"":" & Val(adoPartA_QD.Fields("fig_3").Value & "") & ",")
                    WriteJSON("""ClgStock"":" & Val(adoPartA_QD.Fields("fig_4").Value & "") & ",")
                    WriteJSON("""AnyShortExces"":" & Val(adoPartA_QD.Fields("fig_5").Value & "") & "")

                    adoPartA_QD.MoveNext()

                    If adoPartA_QD.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop

                WriteJSON("]")
                WriteJSON("}")
            End If

            adoPartA_QD.Close()

            WriteJSON("}")
            ' GLManu is set only when the ManfactrConcern block has been written.
            GLManu = True
        End If


        ' If the query at 72 returned no rows, the recordset is still open at this point. On the
        ' other path it was closed at 158, so the state check avoids a second Close.
        If adoPartA_QD.State = ADODB.ObjectStateEnum.adStateOpen Then adoPartA_QD.Close()
        ' This closes PARTA_QD with a trailing comma, which assumes another member follows in the
        ' enclosing object.
        WriteJSON("},")

    End Sub

    Private Sub ICDSJSON()

        Dim adoICDS As ADODB.Recordset

        adoICDS = New ADODB.Recordset
        adoICDS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' ICDS figures are stored in ret_taxes columns whose names do not match the JSON keys. The
        ' mapping below pairs each column with its key.
        adoICDS.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'ICDS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If adoICDS.RecordCount > 0 Then

            ' Only the first matching row is written, even if several rows have d_type ICDS for
            ' this code.
            adoICDS.MoveFirst()

            WriteJSON("""ScheduleICDS"":")
            WriteJSON("{")
            WriteJSON("""AccPolicyAmt"":" & Val(adoICDS.Fields("name_bank").Value & "") & ",")
            WriteJSON("""InventoriesValue"":" & Val(adoICDS.Fields("add_bank1").Value & "") & ",")
            WriteJSON("""ConstContractsAmt"":" & Val(adoICDS.Fields("add_bank2").Value & "") & ",")
            WriteJSON("""RevenueRcgAmt"":" & Val(adoICDS.Fields("bank_amt").Value & "") & ",")
            WriteJSON("""TangibleFixedAsset"":" & Val(adoICDS.Fields("circle").Value & "") & ",")
            WriteJSON("""ForeignExgRates"":" & Val(adoICDS.Fields("tan").Value & "") & ",")
            WriteJSON("""GovtGrants"":" & Val(adoICDS.Fields("amt_recd").Value & "") & ",")
            WriteJSON("""Securities"":" & Val(adoICDS.Fields("rate_intt").Value & "") & ",")
            WriteJSON("""BorrowingCosts"":" & Val(adoICDS.Fields("last_amt").Value & "") & ",")
            WriteJSON("""ProvAssets"":" & Val(adoICDS.Fields("nat_payment").Value & "") & ",")
            ' fig_tot1 is split by sign. A value of -250 gives TotalNetAmt 0 and
            ' TotalNetAmtNegative 250, while 0 or a positive value goes into TotalNetAmt with
            ' TotalNetAmtNegative 0.
            If Val(adoICDS.Fields("fig_tot1").Value & "") >= 0 Then
                WriteJSON("""TotalNetAmt"":" & Val(adoICDS.Fields("fig_tot1").Value & "") & ",")
                WriteJSON("""TotalNetAmtNegative"":" & 0 & "")
            Else
                WriteJSON("""TotalNetAmt"":" & 0 & ",")
                WriteJSON("""TotalNetAmtNegative"":" & (Val(adoICDS.Fields("fig_tot1").Value & "") * -1) & "")
            End If
            WriteJSON("},")

        End If

        ' The recordset is closed on both the empty and non-empty paths, since Open leaves it open
        ' either way.
        adoICDS.Close()

    End Sub

End Class
