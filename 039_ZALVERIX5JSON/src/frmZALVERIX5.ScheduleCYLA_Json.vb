' Writes the ScheduleCYLA member of the JSON output as text fragments passed to WriteJSON, so the
' result is valid JSON only if the calls run in exactly this order. SchCYLAJSON reads one
' ret_curloss row for the current Glcode. That row supplies the house-property, business,
' speculation, specified-business, other-source and total figures. Each capital-gains bucket comes
' from an efile row of type CYLA_1, picked by num6 and read through the reused rsData1 recordset.
' The first four characters of GlYear decide whether the edit flag and the two newer capital-gains
' buckets are written. The object ends with a trailing comma, so the caller must write another
' member after it.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the key and a single object. If ret_curloss has no row for Glcode, the object holds
    ''' only the optional edit flag. For example, a year of 2024 gives {"CYLAEditFlag":"Y"}, and an
    ''' earlier year gives {}.
    ''' </summary>
    Private Sub SchCYLAJSON()
        Dim rsData As New ADODB.Recordset
        Dim rsData1 As New ADODB.Recordset
        ' A client-side cursor gives a real RecordCount for the check below; a server cursor
        ' can report -1.
        rsData.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsData1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        WriteJSON("""ScheduleCYLA"":")
        WriteJSON("{")
        ' The year is Val of the first four characters of GlYear. A GlYear that starts with 2024
        ' gives 2024 and writes the flag. A non-numeric prefix gives 0 and skips it.
        If Val(Mid(GlYear, 1, 4)) >= 2024 Then WriteJSON("""CYLAEditFlag"":""" & "Y" & """")
        ' Doubling single quotes keeps a code that contains an apostrophe inside the SQL string
        ' literal. Only the first row returned is used.
        rsData.Open("select * from ret_curloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsData.RecordCount > 0 Then
            rsData.MoveFirst()
            ' The comma before HP is written only when the edit flag was written above. With a
            ' year of 2023 no flag is written, so HP must be the object's first member, with no
            ' comma in front.
            WriteJSON(If(Val(Mid(GlYear, 1, 4)) >= 2024, ",", "") & """HP"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            ' Each head leaves out the set-off column for its own kind of loss: HP has no
            ' HPlossCurYrSetoff and the business heads have no BusLossSetoff.
            WriteJSON("""IncOfCurYrUnderThatHead"":" & Val(rsData.Fields("Fig_1_1").Value) & ",")
            WriteJSON("""BusLossSetoff"":" & Val(rsData.Fields("Fig_1_3").Value) & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & Val(rsData.Fields("Fig_1_4").Value) & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & Val(rsData.Fields("Fig_1_5").Value) & "")
            WriteJSON("}")
            WriteJSON("},")

            WriteJSON("""BusProfExclSpecProf"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            ' Current-year income here is Fig_2_1 less Fig_2_3, not a stored figure. For example,
            ' 500000 and 120000 give 380000. The same subtraction pattern appears in the
            ' speculation and specified-business heads below.
            WriteJSON("""IncOfCurYrUnderThatHead"":" & Val(rsData.Fields("Fig_2_1").Value) - Val(rsData.Fields("Fig_2_3").Value) & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & Val(rsData.Fields("Fig_2_2").Value) & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & Val(rsData.Fields("Fig_2_4").Value) & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & Val(rsData.Fields("Fig_2_5").Value) & "")
            WriteJSON("}")
            WriteJSON("},")


            WriteJSON("""SpeculationIncome"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            ' The speculation figures come from the Fig_sp_ columns, with income again computed as
            ' column 1 minus column 3.
            WriteJSON("""IncOfCurYrUnderThatHead"":" & Val(rsData.Fields("Fig_sp_1").Value) - Val(rsData.Fields("Fig_sp_3").Value) & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & Val(rsData.Fields("Fig_sp_2").Value) & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & Val(rsData.Fields("Fig_sp_4").Value) & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & Val(rsData.Fields("Fig_sp_5").Value) & "")
            WriteJSON("}")
            WriteJSON("},")


            WriteJSON("""SpecifiedBusIncome"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            ' The specified-business figures come from the Fig_sp35_ columns, with the same column
            ' 1 minus column 3 rule.
            WriteJSON("""IncOfCurYrUnderThatHead"":" & Val(rsData.Fields("Fig_sp35_1").Value) - Val(rsData.Fields("Fig_sp35_3").Value) & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & Val(rsData.Fields("Fig_sp35_2").Value) & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & Val(rsData.Fields("Fig_sp35_4").Value) & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & Val(rsData.Fields("Fig_sp35_5").Value) & "")
            WriteJSON("}")
            WriteJSON("},")


            WriteJSON("""STCG15Per"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            ' The num6 code picks the rate bucket, and num1 to num5 map in order to the five
            ' columns. A missing row or a Null field reads as 0.
            rsData1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'A'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Field num1 to num5 fill the five keys in order, matching the mapping in the comment
            ' above. The same five-field layout repeats in every efile-based bucket.
            WriteJSON("""IncOfCurYrUnderThatHead"":" & RowFieldVal(rsData1, "num1") & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & RowFieldVal(rsData1, "num2") & ",")
            WriteJSON("""BusLossSetoff"":" & RowFieldVal(rsData1, "num3") & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & RowFieldVal(rsData1, "num4") & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & RowFieldVal(rsData1, "num5") & "")
            WriteJSON("}")
            WriteJSON("},")
            ' rsData1 must be closed before the next Open, because ADO rejects Open on a recordset
            ' that is already open. Every bucket that queries efile closes it before the next
            ' bucket starts.
            rsData1.Close()
            ' The 20% bucket (num6 = 'A1') is written only when the year is 2025 or later. Each
            ' optional block writes its own trailing comma, so skipping it still leaves the member
            ' list well formed.
            If Val(Mid(GlYear, 1, 4)) >= 2025 Then
                WriteJSON("""STCG20Per"":")
                WriteJSON("{")
                WriteJSON("""IncCYLA"":")
                WriteJSON("{")
                rsData1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'A1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                WriteJSON("""IncOfCurYrUnderThatHead"":" & RowFieldVal(rsData1, "num1") & ",")
                WriteJSON("""HPlossCurYrSetoff"":" & RowFieldVal(rsData1, "num2") & ",")
                WriteJSON("""BusLossSetoff"":" & RowFieldVal(rsData1, "num3") & ",")
                WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & RowFieldVal(rsData1, "num4") & ",")
                WriteJSON("""IncOfCurYrAfterSetOff"":" & RowFieldVal(rsData1, "num5") & "")
                WriteJSON("}")
                WriteJSON("},")
                rsData1.Close()
            End If

            ' This bucket and the other literal-zero heads read no data. They always write five
            ' zeros, so the object keeps the same set of keys.
            WriteJSON("""STCG30Per"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUnderThatHead"":" & Val("0") & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & Val("0") & ",")
            WriteJSON("""BusLossSetoff"":" & Val("0") & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & Val("0") & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")


            WriteJSON("""STCGAppRate"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            ' The applicable-rate bucket reads the efile row with num6 = 'C'.
            rsData1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'C'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            WriteJSON("""IncOfCurYrUnderThatHead"":" & RowFieldVal(rsData1, "num1") & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & RowFieldVal(rsData1, "num2") & ",")
            WriteJSON("""BusLossSetoff"":" & RowFieldVal(rsData1, "num3") & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & RowFieldVal(rsData1, "num4") & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & RowFieldVal(rsData1, "num5") & "")
            WriteJSON("}")
            WriteJSON("},")
            rsData1.Close()

            WriteJSON("""STCGDTAARate"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUnderThatHead"":" & Val("0") & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & Val("0") & ",")
            WriteJSON("""BusLossSetoff"":" & Val("0") & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & Val("0") & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")

            WriteJSON("""LTCG10Per"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            ' The 10% long-term bucket reads the efile row with num6 = 'D'.
            rsData1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'D'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            WriteJSON("""IncOfCurYrUnderThatHead"":" & RowFieldVal(rsData1, "num1") & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & RowFieldVal(rsData1, "num2") & ",")
            WriteJSON("""BusLossSetoff"":" & RowFieldVal(rsData1, "num3") & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & RowFieldVal(rsData1, "num4") & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & RowFieldVal(rsData1, "num5") & "")
            WriteJSON("}")
            WriteJSON("},")
            rsData1.Close()
            ' The 12.5% long-term bucket (num6 = 'D1') follows the same rule as STCG20Per: it is
            ' written only from 2025 onward and carries its own trailing comma.
            If Val(Mid(GlYear, 1, 4)) >= 2025 Then
                WriteJSON("""LTCG12_5Per"":")
                WriteJSON("{")
                WriteJSON("""IncCYLA"":")
                WriteJSON("{")
                rsData1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'D1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                WriteJSON("""IncOfCurYrUnderThatHead"":" & RowFieldVal(rsData1, "num1") & ",")
                WriteJSON("""HPlossCurYrSetoff"":" & RowFieldVal(rsData1, "num2") & ",")
                WriteJSON("""BusLossSetoff"":" & RowFieldVal(rsData1, "num3") & ",")
                WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & RowFieldVal(rsData1, "num4") & ",")
                WriteJSON("""IncOfCurYrAfterSetOff"":" & RowFieldVal(rsData1, "num5") & "")
                WriteJSON("}")
                WriteJSON("},")
                rsData1.Close()
            End If
            WriteJSON("""LTCG20Per"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            ' The 20% long-term bucket reads the efile row with num6 = 'E' and is written for
            ' every year.
            rsData1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CYLA_1' and num6 = 'E'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            WriteJSON("""IncOfCurYrUnderThatHead"":" & RowFieldVal(rsData1, "num1") & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & RowFieldVal(rsData1, "num2") & ",")
            WriteJSON("""BusLossSetoff"":" & RowFieldVal(rsData1, "num3") & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & RowFieldVal(rsData1, "num4") & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & RowFieldVal(rsData1, "num5") & "")
            WriteJSON("}")
            WriteJSON("},")
            rsData1.Close()

            WriteJSON("""LTCGDTAARate"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUnderThatHead"":" & Val("0") & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & Val("0") & ",")
            WriteJSON("""BusLossSetoff"":" & Val("0") & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & Val("0") & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")


            ' The other-sources head has no OthSrcLossNoRaceHorseSetoff key, so Fig_5_4 is never
            ' read. Its income after set-off is taken as stored in Fig_5_5, not computed here.
            WriteJSON("""OthSrcExclRaceHorseLottery"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUnderThatHead"":" & Val(rsData.Fields("Fig_5_1").Value) & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & Val(rsData.Fields("Fig_5_2").Value) & ",")
            WriteJSON("""BusLossSetoff"":" & Val(rsData.Fields("Fig_5_3").Value) & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & Val(rsData.Fields("Fig_5_5").Value) & "")
            WriteJSON("}")
            WriteJSON("},")

            WriteJSON("""ProfitFrmRaceHorse"":")
            WriteJSON("{")
            WriteJSON("""IncCYLA"":")
            WriteJSON("{")
            WriteJSON("""IncOfCurYrUnderThatHead"":" & Val("0") & ",")
            WriteJSON("""HPlossCurYrSetoff"":" & Val("0") & ",")
            WriteJSON("""BusLossSetoff"":" & Val("0") & ",")
            WriteJSON("""OthSrcLossNoRaceHorseSetoff"":" & Val("0") & ",")
            WriteJSON("""IncOfCurYrAfterSetOff"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")

            ' The three total blocks sit directly under ScheduleCYLA without an IncCYLA wrapper.
            ' Each holds one figure per loss kind: house property, business and other sources.
            WriteJSON("""TotalCurYr"":")
            WriteJSON("{")
            WriteJSON("""TotHPlossCurYr"":" & Val(rsData.Fields("Fig_8700").Value) & ",")
            WriteJSON("""TotBusLoss"":" & Val(rsData.Fields("Fig_8705").Value) & ",")
            WriteJSON("""TotOthSrcLossNoRaceHorse"":" & Val(rsData.Fields("Fig_8710").Value) & "")
            WriteJSON("},")

            WriteJSON("""TotalLossSetOff"":")
            WriteJSON("{")
            WriteJSON("""TotHPlossCurYrSetoff"":" & Val(rsData.Fields("Fig_totalloss_2").Value) & ",")
            WriteJSON("""TotBusLossSetoff"":" & Val(rsData.Fields("Fig_totalloss_3").Value) & ",")
            WriteJSON("""TotOthSrcLossNoRaceHorseSetoff"":" & Val(rsData.Fields("Fig_totalloss_4").Value) & "")
            WriteJSON("},")

            ' As the last member inside the data branch, this block closes without a trailing
            ' comma.
            WriteJSON("""LossRemAftSetOff"":")
            WriteJSON("{")
            WriteJSON("""BalHPlossCurYrAftSetoff"":" & Val(rsData.Fields("Fig_loss_2").Value) & ",")
            WriteJSON("""BalBusLossAftSetoff"":" & Val(rsData.Fields("Fig_loss_3").Value) & ",")
            WriteJSON("""BalOthSrcLossNoRaceHorseAftSetoff"":" & Val(rsData.Fields("Fig_loss_4").Value) & "")
            WriteJSON("}")
        End If
        ' The close runs whether or not a row was found. rsData1 was only opened inside the
        ' branch, and each open there was already closed.
        rsData.Close()
        ' This closes the ScheduleCYLA object. Its trailing comma means the JSON is valid only if
        ' the caller writes another member next.
        WriteJSON("},")

        ' Both recordsets are released after use, and a new pair is created on each call.
        rsData = Nothing
        rsData1 = Nothing

    End Sub
End Class
