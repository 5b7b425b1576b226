' Looks up the ICDS row of the ret_taxes table for the current Glcode over the shared connection
' con, and when one exists passes the ScheduleICDS JSON member to WriteJSON piece by piece.
' ICDSJSON2024 emits one nested object per adjustment column, splitting each amount by sign, while
' ICDSJSON emits the same ten columns as flat numbers. Both read only the first matching row, map
' the same columns to the same adjustments in the same order, and turn a null or non-numeric
' column into zero through Val. Each ends its object with a trailing comma, so it must be called
' where another member of the enclosing object follows.
Imports ADODB

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the nested form: a positive column writes IncreaseInProfit, a negative one writes
    ''' DecreaseInProfit as its absolute value, and NetEffect always carries the signed value, e.g.
    ''' -1500 gives DecreaseInProfit 1500 and NetEffect -1500, while 0 writes only NetEffect 0.
    ''' </summary>
    Private Sub ICDSJSON2024()

        Dim rsTaxes As New ADODB.Recordset
        Dim cmdTaxes As New ADODB.Command
        cmdTaxes.ActiveConnection = con
        ' Glcode is passed trimmed as a parameter of up to 255 characters rather than spliced into
        ' the SQL text, and only rows typed 'ICDS' are selected.
        cmdTaxes.CommandText = "select * from ret_taxes where code = ? and d_type = 'ICDS'"
        cmdTaxes.Parameters.Append(cmdTaxes.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        ' A client-side cursor makes RecordCount report the real row count; a server-side cursor
        ' can report -1, which would make the check below skip the schedule.
        rsTaxes.CursorLocation = CursorLocationEnum.adUseClient
        rsTaxes.Open(cmdTaxes, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' If several rows match, only the first is used; with none, nothing at all is written.
        If rsTaxes.RecordCount > 0 Then
            rsTaxes.MoveFirst()
            WriteJSON("""ScheduleICDS"":")
            WriteJSON("{")
            WriteJSON("""AccPolicyAmtDetl"":")
            WriteJSON("{")
            ' Appending an empty string turns a Null field into "" so Val returns 0 instead of
            ' failing; the trailing comma is valid because NetEffect is always written next.
            If Val(rsTaxes.Fields("name_bank").Value & "") > 0 Then WriteJSON("""IncreaseInProfit"":" & Val(rsTaxes.Fields("name_bank").Value & "") & ",")
            If Val(rsTaxes.Fields("name_bank").Value & "") < 0 Then WriteJSON("""DecreaseInProfit"":" & Val(rsTaxes.Fields("name_bank").Value & "") * -1 & ",")
            ' NetEffect has no comma because it is the last member of each detail object, and the
            ' following "}," separates it from the next detail.
            WriteJSON("""NetEffect"":" & Val(rsTaxes.Fields("name_bank").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""InventoriesValueDetl"":")
            WriteJSON("{")
            If Val(rsTaxes.Fields("add_bank1").Value & "") > 0 Then WriteJSON("""IncreaseInProfit"":" & Val(rsTaxes.Fields("add_bank1").Value & "") & ",")
            If Val(rsTaxes.Fields("add_bank1").Value & "") < 0 Then WriteJSON("""DecreaseInProfit"":" & Val(rsTaxes.Fields("add_bank1").Value & "") * -1 & ",")
            WriteJSON("""NetEffect"":" & Val(rsTaxes.Fields("add_bank1").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""ConstContractsAmtDetl"":")
            WriteJSON("{")
            If Val(rsTaxes.Fields("add_bank2").Value & "") > 0 Then WriteJSON("""IncreaseInProfit"":" & Val(rsTaxes.Fields("add_bank2").Value & "") & ",")
            If Val(rsTaxes.Fields("add_bank2").Value & "") < 0 Then WriteJSON("""DecreaseInProfit"":" & Val(rsTaxes.Fields("add_bank2").Value & "") * -1 & ",")
            WriteJSON("""NetEffect"":" & Val(rsTaxes.Fields("add_bank2").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""RevenueRcgAmtDetl"":")
            WriteJSON("{")
            If Val(rsTaxes.Fields("bank_amt").Value & "") > 0 Then WriteJSON("""IncreaseInProfit"":" & Val(rsTaxes.Fields("bank_amt").Value & "") & ",")
            If Val(rsTaxes.Fields("bank_amt").Value & "") < 0 Then WriteJSON("""DecreaseInProfit"":" & Val(rsTaxes.Fields("bank_amt").Value & "") * -1 & ",")
            WriteJSON("""NetEffect"":" & Val(rsTaxes.Fields("bank_amt").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""TangibleFixedAssetDetl"":")
            WriteJSON("{")
            If Val(rsTaxes.Fields("circle").Value & "") > 0 Then WriteJSON("""IncreaseInProfit"":" & Val(rsTaxes.Fields("circle").Value & "") & ",")
            If Val(rsTaxes.Fields("circle").Value & "") < 0 Then WriteJSON("""DecreaseInProfit"":" & Val(rsTaxes.Fields("circle").Value & "") * -1 & ",")
            WriteJSON("""NetEffect"":" & Val(rsTaxes.Fields("circle").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""ForeignExgRatesDetl"":")
            WriteJSON("{")
            If Val(rsTaxes.Fields("tan").Value & "") > 0 Then WriteJSON("""IncreaseInProfit"":" & Val(rsTaxes.Fields("tan").Value & "") & ",")
            If Val(rsTaxes.Fields("tan").Value & "") < 0 Then WriteJSON("""DecreaseInProfit"":" & Val(rsTaxes.Fields("tan").Value & "") * -1 & ",")
            WriteJSON("""NetEffect"":" & Val(rsTaxes.Fields("tan").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""GovtGrantsDetl"":")
            WriteJSON("{")
            If Val(rsTaxes.Fields("amt_recd").Value & "") > 0 Then WriteJSON("""IncreaseInProfit"":" & Val(rsTaxes.Fields("amt_recd").Value & "") & ",")
            If Val(rsTaxes.Fields("amt_recd").Value & "") < 0 Then WriteJSON("""DecreaseInProfit"":" & Val(rsTaxes.Fields("amt_recd").Value & "") * -1 & ",")
            WriteJSON("""NetEffect"":" & Val(rsTaxes.Fields("amt_recd").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""SecuritiesDetl"":")
            WriteJSON("{")
            If Val(rsTaxes.Fields("rate_intt").Value & "") > 0 Then WriteJSON("""IncreaseInProfit"":" & Val(rsTaxes.Fields("rate_intt").Value & "") & ",")
            If Val(rsTaxes.Fields("rate_intt").Value & "") < 0 Then WriteJSON("""DecreaseInProfit"":" & Val(rsTaxes.Fields("rate_intt").Value & "") * -1 & ",")
            WriteJSON("""NetEffect"":" & Val(rsTaxes.Fields("rate_intt").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""BorrowingCostsDetl"":")
            WriteJSON("{")
            If Val(rsTaxes.Fields("last_amt").Value & "") > 0 Then WriteJSON("""IncreaseInProfit"":" & Val(rsTaxes.Fields("last_amt").Value & "") & ",")
            If Val(rsTaxes.Fields("last_amt").Value & "") < 0 Then WriteJSON("""DecreaseInProfit"":" & Val(rsTaxes.Fields("last_amt").Value & "") * -1 & ",")
            WriteJSON("""NetEffect"":" & Val(rsTaxes.Fields("last_amt").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""ProvAssetsDetl"":")
            WriteJSON("{")
            If Val(rsTaxes.Fields("nat_payment").Value & "") > 0 Then WriteJSON("""IncreaseInProfit"":" & Val(rsTaxes.Fields("nat_payment").Value & "") & ",")
            If Val(rsTaxes.Fields("nat_payment").Value & "") < 0 Then WriteJSON("""DecreaseInProfit"":" & Val(rsTaxes.Fields("nat_payment").Value & "") * -1 & ",")
            WriteJSON("""NetEffect"":" & Val(rsTaxes.Fields("nat_payment").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""TotalNetAmtDetl"":")
            WriteJSON("{")
            ' The total uses >= so a zero total writes both members as 0, unlike the column blocks
            ' above, which omit both when the value is zero. Example: fig_tot1 of -200 takes the
            ' Else branch and writes IncreaseInProfit 0 and DecreaseInProfit 200.
            If Val(rsTaxes.Fields("fig_tot1").Value & "") >= 0 Then
                WriteJSON("""IncreaseInProfit"":" & Val(rsTaxes.Fields("fig_tot1").Value & "") & ",")
                WriteJSON("""DecreaseInProfit"":" & "0")
            Else
                WriteJSON("""IncreaseInProfit"":" & "0,")
                WriteJSON("""DecreaseInProfit"":" & Val(rsTaxes.Fields("fig_tot1").Value & "") * -1 & "")
            End If
            ' Closes TotalNetAmtDetl without a comma because it is the last detail in the
            ' schedule.
            WriteJSON("}")
            ' Closes ScheduleICDS; the trailing comma means another member must be written after
            ' it.
            WriteJSON("},")
        End If
        ' Runs whether or not a row was found, releasing the recordset opened above.
        rsTaxes.Close()

    End Sub

    ''' <summary>
    ''' Flat form: each column is written once as a signed number under its own key, e.g. name_bank
    ''' feeds AccPolicyAmt here and AccPolicyAmtDetl in ICDSJSON2024.
    ''' </summary>
    Private Sub ICDSJSON()

        Dim rsTaxes As New ADODB.Recordset
        Dim cmdTaxes As New ADODB.Command
        cmdTaxes.ActiveConnection = con
        cmdTaxes.CommandText = "select * from ret_taxes where code = ? and d_type = 'ICDS'"
        cmdTaxes.Parameters.Append(cmdTaxes.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsTaxes.CursorLocation = CursorLocationEnum.adUseClient
        rsTaxes.Open(cmdTaxes, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rsTaxes.RecordCount > 0 Then
            rsTaxes.MoveFirst()
            WriteJSON("""ScheduleICDS"":")
            WriteJSON("{")
            WriteJSON("""AccPolicyAmt"":" & Val(rsTaxes.Fields("name_bank").Value & "") & ",")
            WriteJSON("""InventoriesValue"":" & Val(rsTaxes.Fields("add_bank1").Value & "") & ",")
            WriteJSON("""ConstContractsAmt"":" & Val(rsTaxes.Fields("add_bank2").Value & "") & ",")
            WriteJSON("""RevenueRcgAmt"":" & Val(rsTaxes.Fields("bank_amt").Value & "") & ",")
            WriteJSON("""TangibleFixedAsset"":" & Val(rsTaxes.Fields("circle").Value & "") & ",")
            WriteJSON("""ForeignExgRates"":" & Val(rsTaxes.Fields("tan").Value & "") & ",")
            WriteJSON("""GovtGrants"":" & Val(rsTaxes.Fields("amt_recd").Value & "") & ",")
            WriteJSON("""Securities"":" & Val(rsTaxes.Fields("rate_intt").Value & "") & ",")
            WriteJSON("""BorrowingCosts"":" & Val(rsTaxes.Fields("last_amt").Value & "") & ",")
            WriteJSON("""ProvAssets"":" & Val(rsTaxes.Fields("nat_payment").Value & "") & ",")
            ' Only the total is split by sign: a non-negative fig_tot1 goes to TotalNetAmt with
            ' TotalNetAmtNegative 0, and a negative one, e.g. -350, gives TotalNetAmt 0 and
            ' TotalNetAmtNegative 350.
            If Val(rsTaxes.Fields("fig_tot1").Value & "") >= 0 Then
                WriteJSON("""TotalNetAmt"":" & Val(rsTaxes.Fields("fig_tot1").Value & "") & ",")
                WriteJSON("""TotalNetAmtNegative"":" & "0")
            Else
                WriteJSON("""TotalNetAmt"":" & "0,")
                WriteJSON("""TotalNetAmtNegative"":" & Val(rsTaxes.Fields("fig_tot1").Value & "") * -1 & "")
            End If
            ' Ends the schedule with a comma, so as in ICDSJSON2024 another member must follow it.
            WriteJSON("},")
        End If
        rsTaxes.Close()

    End Sub

End Class
