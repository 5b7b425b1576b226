' Builds the "ScheduleICDS" JSON member for the current Glcode by reading the first ICDS row of
' ret_taxes over the form's connection con and writing the text piece by piece through WriteJSON.
' ICDSJSON2024 writes each of ten adjustment columns as a nested object that splits the amount
' into increase, decrease and net effect. ICDSJSON writes the same columns as flat signed numbers.
' Both end by splitting the fig_tot1 total by sign and close with "},", so the caller must put
' them where another member follows. When no row matches, nothing at all is written.
Option Strict Off
Option Explicit On

Partial Public Class frmZALVERIX6
	Inherits System.Windows.Forms.Form
	Private Sub ICDSJSON2024()
		Dim rs As New ADODB.Recordset
		rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		' Doubling single quotes keeps the code inside the SQL string literal. The client-side
		' static cursor gives a real RecordCount, which the guard below relies on.
		rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'ICDS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
		If rs.RecordCount > 0 Then
			rs.MoveFirst()
			WriteJSON("""ScheduleICDS"":")
			WriteJSON("{")
			WriteJSON("""AccPolicyAmtDetl"":")
			WriteJSON("{")
			' Appending "" turns a Null field into an empty string, which Val reads as 0. The same
			' three-step pattern repeats for every column. For example, -250 writes no
			' IncreaseInProfit, writes DecreaseInProfit 250 and NetEffect -250. A value of 0
			' writes only NetEffect 0.
			If Val(rs.Fields("name_bank").Value & "") > 0 Then
				WriteJSON("""IncreaseInProfit"":" & Val(rs.Fields("name_bank").Value & "") & ",")
			End If
			If Val(rs.Fields("name_bank").Value & "") < 0 Then
				WriteJSON("""DecreaseInProfit"":" & Val(rs.Fields("name_bank").Value & "") * -1 & ",")
			End If
			' NetEffect has no trailing comma because it is always the last key. The optional keys
			' before it carry their own commas so the object stays valid whichever of them appear.
			WriteJSON("""NetEffect"":" & Val(rs.Fields("name_bank").Value & "") & "")
			' The comma after the closing brace separates this block from the next detail object.
			' Every block up to ProvAssetsDetl ends this way.
			WriteJSON("},")
			WriteJSON("""InventoriesValueDetl"":")
			WriteJSON("{")
			If Val(rs.Fields("add_bank1").Value & "") > 0 Then
				WriteJSON("""IncreaseInProfit"":" & Val(rs.Fields("add_bank1").Value & "") & ",")
			End If
			If Val(rs.Fields("add_bank1").Value & "") < 0 Then
				WriteJSON("""DecreaseInProfit"":" & Val(rs.Fields("add_bank1").Value & "") * -1 & ",")
			End If
			WriteJSON("""NetEffect"":" & Val(rs.Fields("add_bank1").Value & "") & "")
			WriteJSON("},")
			WriteJSON("""ConstContractsAmtDetl"":")
			WriteJSON("{")
			If Val(rs.Fields("add_bank2").Value & "") > 0 Then
				WriteJSON("""IncreaseInProfit"":" & Val(rs.Fields("add_bank2").Value & "") & ",")
			End If
			If Val(rs.Fields("add_bank2").Value & "") < 0 Then
				WriteJSON("""DecreaseInProfit"":" & Val(rs.Fields("add_bank2").Value & "") * -1 & ",")
			End If
			WriteJSON("""NetEffect"":" & Val(rs.Fields("add_bank2").Value & "") & "")
			WriteJSON("},")
			WriteJSON("""RevenueRcgAmtDetl"":")
			WriteJSON("{")
			If Val(rs.Fields("bank_amt").Value & "") > 0 Then
				WriteJSON("""IncreaseInProfit"":" & Val(rs.Fields("bank_amt").Value & "") & ",")
			End If
			If Val(rs.Fields("bank_amt").Value & "") < 0 Then
				WriteJSON("""DecreaseInProfit"":" & Val(rs.Fields("bank_amt").Value & "") * -1 & ",")
			End If
			WriteJSON("""NetEffect"":" & Val(rs.Fields("bank_amt").Value & "") & "")
			WriteJSON("},")
			WriteJSON("""TangibleFixedAssetDetl"":")
			WriteJSON("{")
			If Val(rs.Fields("circle").Value & "") > 0 Then
				WriteJSON("""IncreaseInProfit"":" & Val(rs.Fields("circle").Value & "") & ",")
			End If
			If Val(rs.Fields("circle").Value & "") < 0 Then
				WriteJSON("""DecreaseInProfit"":" & Val(rs.Fields("circle").Value & "") * -1 & ",")
			End If
			WriteJSON("""NetEffect"":" & Val(rs.Fields("circle").Value & "") & "")
			WriteJSON("},")
			WriteJSON("""ForeignExgRatesDetl"":")
			WriteJSON("{")
			If Val(rs.Fields("tan").Value & "") > 0 Then
				WriteJSON("""IncreaseInProfit"":" & Val(rs.Fields("tan").Value & "") & ",")
			End If
			If Val(rs.Fields("tan").Value & "") < 0 Then
				WriteJSON("""DecreaseInProfit"":" & Val(rs.Fields("tan").Value & "") * -1 & ",")
			End If
			WriteJSON("""NetEffect"":" & Val(rs.Fields("tan").Value & "") & "")
			WriteJSON("},")
			WriteJSON("""GovtGrantsDetl"":")
			WriteJSON("{")
			If Val(rs.Fields("amt_recd").Value & "") > 0 Then
				WriteJSON("""IncreaseInProfit"":" & Val(rs.Fields("amt_recd").Value & "") & ",")
			End If
			If Val(rs.Fields("amt_recd").Value & "") < 0 Then
				WriteJSON("""DecreaseInProfit"":" & Val(rs.Fields("amt_recd").Value & "") * -1 & ",")
			End If
			WriteJSON("""NetEffect"":" & Val(rs.Fields("amt_recd").Value & "") & "")
			WriteJSON("},")
			WriteJSON("""SecuritiesDetl"":")
			WriteJSON("{")
			If Val(rs.Fields("rate_intt").Value & "") > 0 Then
				WriteJSON("""IncreaseInProfit"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
			End If
			If Val(rs.Fields("rate_intt").Value & "") < 0 Then
				WriteJSON("""DecreaseInProfit"":" & Val(rs.Fields("rate_intt").Value & "") * -1 & ",")
			End If
			WriteJSON("""NetEffect"":" & Val(rs.Fields("rate_intt").Value & "") & "")
			WriteJSON("},")
			WriteJSON("""BorrowingCostsDetl"":")
			WriteJSON("{")
			If Val(rs.Fields("last_amt").Value & "") > 0 Then
				WriteJSON("""IncreaseInProfit"":" & Val(rs.Fields("last_amt").Value & "") & ",")
			End If
			If Val(rs.Fields("last_amt").Value & "") < 0 Then
				WriteJSON("""DecreaseInProfit"":" & Val(rs.Fields("last_amt").Value & "") * -1 & ",")
			End If
			WriteJSON("""NetEffect"":" & Val(rs.Fields("last_amt").Value & "") & "")
			WriteJSON("},")
			WriteJSON("""ProvAssetsDetl"":")
			WriteJSON("{")
			If Val(rs.Fields("nat_payment").Value & "") > 0 Then
				WriteJSON("""IncreaseInProfit"":" & Val(rs.Fields("nat_payment").Value & "") & ",")
			End If
			If Val(rs.Fields("nat_payment").Value & "") < 0 Then
				WriteJSON("""DecreaseInProfit"":" & Val(rs.Fields("nat_payment").Value & "") * -1 & ",")
			End If
			WriteJSON("""NetEffect"":" & Val(rs.Fields("nat_payment").Value & "") & "")
			WriteJSON("},")
			WriteJSON("""TotalNetAmtDetl"":")
			WriteJSON("{")
			' Unlike the ten blocks above, the total always writes both keys, and zero takes the
			' first branch. For example, fig_tot1 = -1200 gives IncreaseInProfit 0 and
			' DecreaseInProfit 1200, while 0 gives 0 for both.
			If Val(rs.Fields("fig_tot1").Value & "") >= 0 Then
				WriteJSON("""IncreaseInProfit"":" & Val(rs.Fields("fig_tot1").Value & "") & ",")
				WriteJSON("""DecreaseInProfit"":0")
			Else
				WriteJSON("""IncreaseInProfit"":0,")
				WriteJSON("""DecreaseInProfit"":" & Val(rs.Fields("fig_tot1").Value & "") * -1 & "")
			End If
			'total ten amt end
			WriteJSON("}")
			WriteJSON("},")
		End If
		' The recordset is open whether or not a row matched, so it is closed on both paths.
		rs.Close()
	End Sub
	''' <summary>
	''' This is the flat layout of the same ten columns. Each item keeps its sign as read, and only
	''' the total is split into a positive part and a negative part.
	''' </summary>
	Private Sub ICDSJSON()
		Dim rs As New ADODB.Recordset
		rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'ICDS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
		' An empty result skips all output, so the surrounding JSON gets no ScheduleICDS member.
		If rs.RecordCount > 0 Then
			rs.MoveFirst()
			WriteJSON("""ScheduleICDS"":")
			WriteJSON("{")
			' Each of these lines ends with a comma because the total keys always follow them.
			WriteJSON("""AccPolicyAmt"":" & Val(rs.Fields("name_bank").Value & "") & ",")
			WriteJSON("""InventoriesValue"":" & Val(rs.Fields("add_bank1").Value & "") & ",")
			WriteJSON("""ConstContractsAmt"":" & Val(rs.Fields("add_bank2").Value & "") & ",")
			WriteJSON("""RevenueRcgAmt"":" & Val(rs.Fields("bank_amt").Value & "") & ",")
			WriteJSON("""TangibleFixedAsset"":" & Val(rs.Fields("circle").Value & "") & ",")
			WriteJSON("""ForeignExgRates"":" & Val(rs.Fields("tan").Value & "") & ",")
			WriteJSON("""GovtGrants"":" & Val(rs.Fields("amt_recd").Value & "") & ",")
			WriteJSON("""Securities"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
			WriteJSON("""BorrowingCosts"":" & Val(rs.Fields("last_amt").Value & "") & ",")
			WriteJSON("""ProvAssets"":" & Val(rs.Fields("nat_payment").Value & "") & ",")
			' TotalNetAmtNegative holds the magnitude of a negative total. For example, fig_tot1 =
			' -300 writes TotalNetAmt 0 and TotalNetAmtNegative 300, and 450 writes 450 and 0.
			If Val(rs.Fields("fig_tot1").Value & "") >= 0 Then
				WriteJSON("""TotalNetAmt"":" & Val(rs.Fields("fig_tot1").Value & "") & ",")
				WriteJSON("""TotalNetAmtNegative"":0")
			Else
				WriteJSON("""TotalNetAmt"":0,")
				WriteJSON("""TotalNetAmtNegative"":" & Val(rs.Fields("fig_tot1").Value & "") * -1 & "")
			End If
			'total ten amt end
			WriteJSON("},")
		End If
		rs.Close()
	End Sub
End Class
