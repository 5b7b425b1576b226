' Writes two deduction sections, Schedule80_IB and Schedule80_IC, as JSON text for the code held
' in Glcode, reading from ret_Dep1 through the shared connection con. Each method runs a
' parameterized query and, when a row matches, emits a keyed object through WriteJSON one fragment
' at a time. Each object ends with "},", so the caller must already be inside an open JSON object
' and must write another member after it. Amounts are the Val of text columns, so blank text
' becomes 0. The Schedule80_IB layout also depends on the year number taken from the first four
' characters of GlYear.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the "Schedule80_IB" member from the ret_Dep1 row whose d_type is 80IB. Which
    ''' sub-blocks appear depends on Fig_3, Fig_4, Fig_10 and Fig_11 and on the GlYear number, but
    ''' the JK, mineral-oil, housing and food-grain blocks and the total are always written once a
    ''' row exists.
    ''' </summary>
    Sub Schedule80IBJSON()
        Dim rsSC80 As ADODB.Recordset = New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count; with a server-side
        ' forward-only cursor it can be -1, and the section would then be skipped.
        rsSC80.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmdSC80 As New ADODB.Command
        cmdSC80.ActiveConnection = con
        cmdSC80.CommandText = "select * from ret_Dep1 where code = ? and d_type='80IB'"
        ' Glcode is trimmed and passed as a parameter rather than spliced into the SQL, so spaces
        ' around the stored code do not stop the match.
        cmdSC80.Parameters.Append(cmdSC80.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsSC80.Open(cmdSC80, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the current (first) matching row is read. When nothing matches, no text is written
        ' at all, so the caller's JSON has no Schedule80_IB key.
        If rsSC80.RecordCount > 0 Then
            WriteJSON("""Schedule80_IB"":")
            WriteJSON("{")
            WriteJSON("""Sch80SectionCode"":""80-IB"",")
            WriteJSON("""DeductJKLocUs80_IB_4_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_JK"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            ' Appending "" turns the field value into text for Val, which reads the leading number
            ' and gives 0 for empty text. Every amount below follows this pattern.
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("Fig_2").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            ' The back-states block is written when either Fig_3 or Fig_4 is non-zero. For
            ' example, Fig_3 = 0 and Fig_4 = 500 still emits it, with an amount of 0.
            If Val(rsSC80.Fields("Fig_3").Value & "") <> 0 Or Val(rsSC80.Fields("Fig_4").Value & "") <> 0 Then
                WriteJSON("""DeductBackStatesUs80_IB_4_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_BCKWRD_ST"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("Fig_3").Value & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")

                ' Nested inside the Fig_3/Fig_4 test, so Fig_4 is written only when that test
                ' passes and the year is below 2022. If GlYear begins "2022", Val gives 2022 and
                ' this block is dropped even if Fig_4 is non-zero.
                If Val(Mid(GlYear, 1, 4)) < 2022 Then
                    WriteJSON("""DeductBackDisttUs80_IB_5_Und"":")
                    WriteJSON("{")
                    WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_BCLWRD_DIST"",")
                    WriteJSON("""Sch80DeductAmtDtls"":")
                    WriteJSON("[")
                    WriteJSON("{")
                    WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("Fig_4").Value & "") & "")
                    WriteJSON("}")
                    WriteJSON("]")
                    WriteJSON("},")
                End If
            End If

            ' The multiplex (Fig_5) and convention-centre (Fig_6) blocks exist only for years
            ' below 2022 and are written regardless of their amounts.
            If Val(Mid(GlYear, 1, 4)) < 2022 Then
                WriteJSON("""DeductMultiplexUs80_IB_7A_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""MULTPLX_THEATRE"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("Fig_5").Value & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
                WriteJSON("""DeductConvCentUs80_IB_7B_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""CONEVNTION_CENTRE"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("Fig_6").Value & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")

            End If
            WriteJSON("""DeductMinOilUs80_IB_9_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""COMM_PROD"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("Fig_8").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""DeductHousUs80_IB_10_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""HOUSING_PROJECT"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("Fig_9").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            ' The cold-chain block appears only when Fig_10 is non-zero; a zero amount omits the
            ' key entirely.
            If Val(rsSC80.Fields("Fig_10").Value & "") <> 0 Then
                WriteJSON("""DeductColdChainUs80_IB_11_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""CHAIN_FACILITY"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("Fig_10").Value & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If
            ' Written for any year from 2021 on, even with a zero amount, and for earlier years
            ' only when Fig_11 is non-zero. For example, year 2020 with Fig_11 = 0 omits it.
            If Val(Mid(GlYear, 1, 4)) >= 2021 Or Val(rsSC80.Fields("Fig_11").Value & "") <> 0 Then
                WriteJSON("""DeductFruitVegUs80_IB_11A_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""FRIUTS_VEGTBLE"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("Fig_11").Value & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If
            ' Shares the 11A suffix with the fruit-and-vegetable key but uses a different key name
            ' and Fig_12.
            WriteJSON("""DeductFoodGrainUs80_IB_11A_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""STOR_TRANS"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("Fig_12").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            If Val(Mid(GlYear, 1, 4)) < 2022 Then
                WriteJSON("""DeductRurHospUs80_IB_11B_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""RURAL_HOSPTL"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                ' The rural-hospital amount comes from the column named add, not a Fig_ column.
                WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("add").Value & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
                WriteJSON("""DeductHospAnyAreaUs80IB_11C_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""MAINTAIN_HOSP"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("fig_13").Value & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")

            End If
            ' The total is read from the column named city as stored, not summed from the amounts
            ' written above, so it changes only if that column changes.
            Dim TotSec80 As Double = Val(rsSC80.Fields("city").Value & "")
            WriteJSON("""TotSchedule80_IB"":" & TotSec80 & "")
            ' The trailing comma closes Schedule80_IB and expects another member to follow in the
            ' caller's output.
            WriteJSON("},")
        End If
        ' The recordset is closed only on the normal path; the command object is left to the
        ' garbage collector.
        rsSC80.Close()
        rsSC80 = Nothing

    End Sub

    ''' <summary>
    ''' Builds the "Schedule80_IC" member from the 80IC row of ret_Dep1. Unlike the IB section,
    ''' every sub-block is written unconditionally once a row is found.
    ''' </summary>
    Sub Schedule80ICJSON()
        Dim rsSC80 As ADODB.Recordset = New ADODB.Recordset
        rsSC80.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmdSC80 As New ADODB.Command
        cmdSC80.ActiveConnection = con
        ' val(fig_12)>0 in the SQL means a row whose total is zero, blank or negative returns no
        ' rows. The whole section is then omitted, rather than written with a zero total.
        cmdSC80.CommandText = "select * from ret_Dep1 where code = ? and d_type='80IC' and val(fig_12)>0"
        cmdSC80.Parameters.Append(cmdSC80.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsSC80.Open(cmdSC80, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' As in the IB method, only the first matching row is used, and a client cursor keeps
        ' RecordCount meaningful.
        If rsSC80.RecordCount > 0 Then
            WriteJSON("""Schedule80_IC"":")
            WriteJSON("{")
            WriteJSON("""Sch80SectionCode"":""80-IC_IE"",")
            WriteJSON("""DeductInSikkim_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSTRL_SIKKIM"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("fig_1").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""DeductInHimachalP_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_HP"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("fig_2").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""DeductInUttaranchal_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_UTTARANCHAL"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("fig_3").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            ' Opens a nested object holding seven per-state blocks (fig_4 to fig_10) plus its own
            ' total. It is closed by the "}," after TotDeductInNorthEast, so the brace count there
            ' must match if blocks are added or removed.
            WriteJSON("""DeductInNorthEast"":")
            WriteJSON("{")
            WriteJSON("""Assam_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_ASSAM"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("fig_4").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""ArunachalPradesh_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_ARUNPRADESH"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("fig_5").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""Manipur_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_MANIPUR"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("fig_6").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""Mizoram_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_MIZORAM"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("fig_7").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""Meghalaya_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_MEGHALAYA"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("fig_8").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""Nagaland_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_NAGALND"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("fig_9").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""Tripura_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_TRIPURA"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rsSC80.Fields("fig_10").Value & "") & "")
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            ' The north-east total is taken from fig_11 as stored, not computed from fig_4 to
            ' fig_10.
            WriteJSON("""TotDeductInNorthEast"":" & Val(rsSC80.Fields("fig_11").Value & "") & "")
            WriteJSON("},")

            ' fig_12 is the same column the query filtered on, so here it is always greater than
            ' zero.
            Dim TotSec80 As Double = Val(rsSC80.Fields("fig_12").Value & "")
            WriteJSON("""TotSchedule80_IC"":" & TotSec80 & "")
            ' Ends with a comma like the IB section, so the caller must write a further member
            ' after Schedule80_IC.
            WriteJSON("},")
        End If
        rsSC80.Close()
        rsSC80 = Nothing


    End Sub

End Class
