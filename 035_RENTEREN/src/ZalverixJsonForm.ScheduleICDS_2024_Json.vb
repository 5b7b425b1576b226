' Writes the ScheduleICDS section of a JSON document from one ret_taxes row of type ICDS for the
' current Glcode, passing each piece of text to WriteJSON. A parameterised ADODB command fetches
' the row, and if no row matches, nothing is written. Nine amount columns each become an object:
' NetEffect holds the signed value, and IncreaseInProfit or DecreaseInProfit holds its size. The
' final TotalNetAmtDetl object writes both of those keys instead. The section ends with "},", so
' the caller must follow it with another key or close the object itself.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class ZalverixJsonForm
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Writes only a fragment that starts with a key and ends with a trailing comma, so it must be
    ''' called while an enclosing JSON object is open and before that object's last key.
    ''' </summary>
    Private Sub ICDSJSON2024()

        Dim RSJP As ADODB.Recordset
        RSJP = New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real number of rows instead of -1, and
        ' the emptiness check below depends on that.
        RSJP.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmdJP As New ADODB.Command
        cmdJP.ActiveConnection = con
        cmdJP.CommandText = "select * from ret_taxes where code = ? and d_type = 'ICDS'"
        ' Glcode is trimmed and bound as a parameter of up to 255 characters rather than
        ' concatenated into the SQL text.
        cmdJP.Parameters.Append(cmdJP.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        RSJP.Open(cmdJP, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no matching row, the caller's JSON has no ScheduleICDS key at all. If several rows
        ' match, only the first is read.
        If RSJP.RecordCount > 0 Then
            RSJP.MoveFirst()
            WriteJSON("" & """ScheduleICDS"":")
            WriteJSON("{")
            '------------------------------------------AccPolicyAmtDetl---------------------------------------------------------------------
            WriteJSON("" & """AccPolicyAmtDetl"":")
            WriteJSON("{")
            ' Appending "" before Val turns a Null field into 0, and Val reads only the leading
            ' number of any text. For example, 2500 writes IncreaseInProfit 2500 and NetEffect
            ' 2500, while 0 writes NetEffect 0 alone.
            If Val(RSJP.Fields("name_bank").Value & "") > 0 Then
                ' The comma is safe because NetEffect is always written after it as the object's
                ' last key.
                WriteJSON("" & """IncreaseInProfit"":" & Val(RSJP.Fields("name_bank").Value & "") & ",")
            End If
            If Val(RSJP.Fields("name_bank").Value & "") < 0 Then
                ' Negative amounts are flipped to a positive size. For example, -1500 writes
                ' DecreaseInProfit 1500, while NetEffect keeps -1500.
                WriteJSON("" & """DecreaseInProfit"":" & Val(RSJP.Fields("name_bank").Value & "") * -1 & ",")
            End If
            ' NetEffect carries no trailing comma, so the object stays valid whether zero or one
            ' optional key came before it.
            WriteJSON("" & """NetEffect"":" & Val(RSJP.Fields("name_bank").Value & "") & "")
            ' The closing "}," separates this object from the next detail key.
            WriteJSON("},")
            '------------------------------------------InventoriesValueDetl---------------------------------------------------------------------
            WriteJSON("" & """InventoriesValueDetl"":")
            WriteJSON("{")
            ' This block follows the same increase, decrease and net pattern as the one above,
            ' reading a different column.
            If Val(RSJP.Fields("add_bank1").Value & "") > 0 Then
                WriteJSON("" & """IncreaseInProfit"":" & Val(RSJP.Fields("add_bank1").Value & "") & ",")
            End If
            If Val(RSJP.Fields("add_bank1").Value & "") < 0 Then
                WriteJSON("" & """DecreaseInProfit"":" & Val(RSJP.Fields("add_bank1").Value & "") * -1 & ",")
            End If
            WriteJSON("" & """NetEffect"":" & Val(RSJP.Fields("add_bank1").Value & "") & "")
            WriteJSON("},")
            '------------------------------------------ConstContractsAmtDetl---------------------------------------------------------------------
            WriteJSON("" & """ConstContractsAmtDetl"":")
            WriteJSON("{")
            ' Each field value is read again for every comparison rather than stored, so all three
            ' writes in a block see the same current row.
            If Val(RSJP.Fields("add_bank2").Value & "") > 0 Then
                WriteJSON("" & """IncreaseInProfit"":" & Val(RSJP.Fields("add_bank2").Value & "") & ",")
            End If
            If Val(RSJP.Fields("add_bank2").Value & "") < 0 Then
                WriteJSON("" & """DecreaseInProfit"":" & Val(RSJP.Fields("add_bank2").Value & "") * -1 & ",")
            End If
            WriteJSON("" & """NetEffect"":" & Val(RSJP.Fields("add_bank2").Value & "") & "")
            WriteJSON("},")
            '------------------------------------------RevenueRcgAmtDetl---------------------------------------------------------------------
            WriteJSON("" & """RevenueRcgAmtDetl"":")
            WriteJSON("{")
            If Val(RSJP.Fields("bank_amt").Value & "") > 0 Then
                WriteJSON("" & """IncreaseInProfit"":" & Val(RSJP.Fields("bank_amt").Value & "") & ",")
            End If
            If Val(RSJP.Fields("bank_amt").Value & "") < 0 Then
                WriteJSON("" & """DecreaseInProfit"":" & Val(RSJP.Fields("bank_amt").Value & "") * -1 & ",")
            End If
            WriteJSON("" & """NetEffect"":" & Val(RSJP.Fields("bank_amt").Value & "") & "")
            WriteJSON("},")
            '------------------------------------------TangibleFixedAssetDetl---------------------------------------------------------------------
            WriteJSON("" & """TangibleFixedAssetDetl"":")
            WriteJSON("{")
            ' With a value of exactly 0, neither the increase nor the decrease key appears here,
            ' only NetEffect.
            If Val(RSJP.Fields("circle").Value & "") > 0 Then
                WriteJSON("" & """IncreaseInProfit"":" & Val(RSJP.Fields("circle").Value & "") & ",")
            End If
            If Val(RSJP.Fields("circle").Value & "") < 0 Then
                WriteJSON("" & """DecreaseInProfit"":" & Val(RSJP.Fields("circle").Value & "") * -1 & ",")
            End If
            WriteJSON("" & """NetEffect"":" & Val(RSJP.Fields("circle").Value & "") & "")
            WriteJSON("},")
            '------------------------------------------ForeignExgRatesDetl---------------------------------------------------------------------
            WriteJSON("" & """ForeignExgRatesDetl"":")
            WriteJSON("{")
            If Val(RSJP.Fields("tan").Value & "") > 0 Then
                WriteJSON("" & """IncreaseInProfit"":" & Val(RSJP.Fields("tan").Value & "") & ",")
            End If
            If Val(RSJP.Fields("tan").Value & "") < 0 Then
                WriteJSON("" & """DecreaseInProfit"":" & Val(RSJP.Fields("tan").Value & "") * -1 & ",")
            End If
            WriteJSON("" & """NetEffect"":" & Val(RSJP.Fields("tan").Value & "") & "")
            WriteJSON("},")
            '------------------------------------------GovtGrantsDetl---------------------------------------------------------------------
            WriteJSON("" & """GovtGrantsDetl"":")
            WriteJSON("{")
            ' This block follows the same pattern, and a Null amt_recd yields an object containing
            ' only NetEffect 0.
            If Val(RSJP.Fields("amt_recd").Value & "") > 0 Then
                WriteJSON("" & """IncreaseInProfit"":" & Val(RSJP.Fields("amt_recd").Value & "") & ",")
            End If
            If Val(RSJP.Fields("amt_recd").Value & "") < 0 Then
                WriteJSON("" & """DecreaseInProfit"":" & Val(RSJP.Fields("amt_recd").Value & "") * -1 & ",")
            End If
            WriteJSON("" & """NetEffect"":" & Val(RSJP.Fields("amt_recd").Value & "") & "")
            WriteJSON("},")
            '------------------------------------------SecuritiesDetl---------------------------------------------------------------------
            WriteJSON("" & """SecuritiesDetl"":")
            WriteJSON("{")
            If Val(RSJP.Fields("rate_intt").Value & "") > 0 Then
                WriteJSON("" & """IncreaseInProfit"":" & Val(RSJP.Fields("rate_intt").Value & "") & ",")
            End If
            If Val(RSJP.Fields("rate_intt").Value & "") < 0 Then
                WriteJSON("" & """DecreaseInProfit"":" & Val(RSJP.Fields("rate_intt").Value & "") * -1 & ",")
            End If
            WriteJSON("" & """NetEffect"":" & Val(RSJP.Fields("rate_intt").Value & "") & "")
            WriteJSON("},")
            '------------------------------------------BorrowingCostsDetl---------------------------------------------------------------------
            WriteJSON("" & """BorrowingCostsDetl"":")
            WriteJSON("{")
            ' A value of 300 gives IncreaseInProfit 300 and NetEffect 300, and -300 gives
            ' DecreaseInProfit 300 and NetEffect -300.
            If Val(RSJP.Fields("last_amt").Value & "") > 0 Then
                WriteJSON("" & """IncreaseInProfit"":" & Val(RSJP.Fields("last_amt").Value & "") & ",")
            End If
            If Val(RSJP.Fields("last_amt").Value & "") < 0 Then
                WriteJSON("" & """DecreaseInProfit"":" & Val(RSJP.Fields("last_amt").Value & "") * -1 & ",")
            End If
            WriteJSON("" & """NetEffect"":" & Val(RSJP.Fields("last_amt").Value & "") & "")
            WriteJSON("},")
            '------------------------------------------ProvAssetsDetl---------------------------------------------------------------------
            WriteJSON("" & """ProvAssetsDetl"":")
            WriteJSON("{")
            ' This block writes "}," like the others because TotalNetAmtDetl still follows.
            If Val(RSJP.Fields("nat_payment").Value & "") > 0 Then
                WriteJSON("" & """IncreaseInProfit"":" & Val(RSJP.Fields("nat_payment").Value & "") & ",")
            End If
            If Val(RSJP.Fields("nat_payment").Value & "") < 0 Then
                WriteJSON("" & """DecreaseInProfit"":" & Val(RSJP.Fields("nat_payment").Value & "") * -1 & ",")
            End If
            WriteJSON("" & """NetEffect"":" & Val(RSJP.Fields("nat_payment").Value & "") & "")
            WriteJSON("},")
            '------------------------------------------TotalNetAmtDetl---------------------------------------------------------------------
            WriteJSON("" & """TotalNetAmtDetl"":")
            WriteJSON("{")
            ' Unlike the earlier blocks, zero counts as an increase, both keys are always written,
            ' and there is no NetEffect. For example, 0 gives IncreaseInProfit 0 and
            ' DecreaseInProfit 0, while -200 gives 0 and 200.
            If Val(RSJP.Fields("fig_tot1").Value & "") >= 0 Then
                WriteJSON("" & """IncreaseInProfit"":" & Val(RSJP.Fields("fig_tot1").Value & "") & ",")
                ' DecreaseInProfit is the last key, so it has no trailing comma.
                WriteJSON("" & """DecreaseInProfit"":0")
            Else
                WriteJSON("" & """IncreaseInProfit"":0,")
                ' Negating turns the negative total into the positive size written for
                ' DecreaseInProfit.
                WriteJSON("" & """DecreaseInProfit"":" & Val(RSJP.Fields("fig_tot1").Value & "") * -1 & "")
            End If
            ' This closes TotalNetAmtDetl without a comma because it is the last entry inside
            ' ScheduleICDS.
            WriteJSON("}")
            ' This closes ScheduleICDS, and its trailing comma requires the caller to write
            ' another key afterwards.
            WriteJSON("},")
        End If
        ' The recordset is closed whether or not a row was found, since it was opened before the
        ' check.
        RSJP.Close()
    End Sub
End Class
