' Writes the Schedule80_IB and Schedule80_IC objects of a JSON return for the entity in Glcode,
' one method per schedule. Each method reads one ret_Dep1 row for its d_type over the shared
' connection con and passes text fragments to WriteJSON in output order. When no row matches,
' nothing is written. Otherwise the object is written as a keyed member ending in "},", so the
' caller must place it among sibling members and close the enclosing object. Amounts come from
' numbered Fig columns through Val, and the IB layout also depends on the year read from GlYear.
Imports ADODB
Imports System.Data.OleDb
Imports System.Math
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds Schedule80_IB from the 80IB row. Several members are written only for some years or
    ''' only when certain columns are non-zero.
    ''' </summary>
    Sub Schedule80IBJSON()
        Dim rs As New Recordset
        ' A client-side cursor makes RecordCount give the real row count. Without it, ADO can
        ' report -1 and the test below would skip output.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Glcode is trimmed and any single quote is doubled so it stays inside the SQL literal. If
        ' several rows match, only the first is read, because the fields are never read after a
        ' move.
        rs.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IB'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' With no matching row the Schedule80_IB key is omitted entirely.
        If rs.RecordCount > 0 Then
            WriteJSON("""Schedule80_IB"":")
            WriteJSON("{")
            WriteJSON("""Sch80SectionCode"":""80-IB"",")
            ' The year is Val of the first four characters of GlYear. For example, "2022-23" gives
            ' 2022 and the J&K member is written, while "2023-24" gives 2023 and it is skipped. A
            ' non-numeric start gives 0, so the member is written.
            If Val(Mid(GlYear, 1, 4)) < 2023 Then
                WriteJSON("""DeductJKLocUs80_IB_4_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_JK"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                ' Appending "" turns a null field into "", which Val reads as 0. Val also stops at
                ' the first non-numeric character, so "1500x" gives 1500. The value is
                ' concatenated without quotes so it appears as a JSON number.
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("Fig_2").Value & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If
            ' The backward-state and backward-district members are written as a pair when either
            ' amount is non-zero. For example, Fig_3=0 and Fig_4=500 emit both members, with 0 and
            ' 500.
            If Val(rs.Fields("Fig_3").Value & "") <> 0 Or Val(rs.Fields("Fig_4").Value & "") <> 0 Then
                WriteJSON("""DeductBackStatesUs80_IB_4_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_BCKWRD_ST"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("Fig_3").Value & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
                WriteJSON("""DeductBackDisttUs80_IB_5_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_BCLWRD_DIST"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("Fig_4").Value & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If
            ' Multiplex and convention-centre members are written only for years before 2022.
            If Val(Mid(GlYear, 1, 4)) < 2022 Then
                WriteJSON("""DeductMultiplexUs80_IB_7A_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""MULTPLX_THEATRE"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("Fig_5").Value & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
                WriteJSON("""DeductConvCentUs80_IB_7B_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""CONEVNTION_CENTRE"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("Fig_6").Value & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If
            ' Mineral-oil and housing members are always written, even when their amounts are 0.
            WriteJSON("""DeductMinOilUs80_IB_9_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""COMM_PROD"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("Fig_8").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""DeductHousUs80_IB_10_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""HOUSING_PROJECT"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("Fig_9").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            ' When Fig_10 or Fig_11 is non-zero, cold chain is added only if Fig_10 is non-zero,
            ' and fruit-veg is always added. When both are zero, fruit-veg is written with 0 only
            ' from 2021 on. For example, 2020 with both zero writes neither member, while 2021
            ' writes fruit-veg with 0.
            If Val(rs.Fields("Fig_10").Value & "") <> 0 Or Val(rs.Fields("Fig_11").Value & "") <> 0 Then
                If Val(rs.Fields("Fig_10").Value & "") <> 0 Then
                    WriteJSON("""DeductColdChainUs80_IB_11_Und"":")
                    WriteJSON("{")
                    WriteJSON("""Sch80LocOrDescCode"":""CHAIN_FACILITY"",")
                    WriteJSON("""Sch80DeductAmtDtls"":")
                    WriteJSON("[")
                    WriteJSON("{")
                    WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("Fig_10").Value & ""))
                    WriteJSON("}")
                    WriteJSON("]")
                    WriteJSON("},")
                End If
                WriteJSON("""DeductFruitVegUs80_IB_11A_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""FRIUTS_VEGTBLE"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("Fig_11").Value & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2021 Then
                WriteJSON("""DeductFruitVegUs80_IB_11A_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""FRIUTS_VEGTBLE"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("Fig_11").Value & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If
            ' The food-grain member is written in every case, taking its amount from Fig_12.
            WriteJSON("""DeductFoodGrainUs80_IB_11A_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""STOR_TRANS"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("Fig_12").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            ' Both hospital members are written only for years before 2022.
            If Val(Mid(GlYear, 1, 4)) < 2022 Then
                WriteJSON("""DeductRurHospUs80_IB_11B_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""RURAL_HOSPTL"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                ' This amount is read from the column named add, not from a Fig column.
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("add").Value & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
                WriteJSON("""DeductHospAnyAreaUs80IB_11C_Und"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""MAINTAIN_HOSP"",")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_13").Value & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If
            ' The total is read from the city column, not summed from the amounts above. It
            ' therefore matches them only if the stored value does. As the last member it has no
            ' trailing comma.
            Dim TotAGIQ1 As Double = Val(rs.Fields("city").Value & "")
            WriteJSON("""TotSchedule80_IB"":" & TotAGIQ1 & "")
            ' The closing "}," leaves the comma for whatever sibling the caller writes next.
            WriteJSON("},")
        End If
        ' The recordset is closed whether or not a row matched.
        rs.Close()
        rs = Nothing
    End Sub
    ''' <summary>
    ''' Builds Schedule80_IC from the 80IC row. All members are written unconditionally once a row
    ''' qualifies.
    ''' </summary>
    Sub Schedule80ICJSON()
        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' The val(fig_12)>0 filter is evaluated in the query itself. A row whose total is zero or
        ' blank therefore yields no Schedule80_IC at all.
        rs.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IC' and val(fig_12)>0", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' Only the first qualifying row is read; any others are ignored.
        If rs.RecordCount > 0 Then
            WriteJSON("""Schedule80_IC"":")
            WriteJSON("{")
            WriteJSON("""Sch80SectionCode"":""80-IC_IE"",")
            WriteJSON("""DeductInSikkim_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSTRL_SIKKIM"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            ' Each amount uses the same null-to-0 Val conversion as the IB schedule and is written
            ' as an unquoted number.
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_1").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""DeductInHimachalP_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_HP"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_2").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""DeductInUttaranchal_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_UTTARANCHAL"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_3").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            ' DeductInNorthEast nests seven per-state members, read from fig_4 through fig_10,
            ' followed by their total.
            WriteJSON("""DeductInNorthEast"":")
            WriteJSON("{")
            WriteJSON("""Assam_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_ASSAM"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_4").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""ArunachalPradesh_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_ARUNPRADESH"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_5").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""Manipur_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_MANIPUR"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_6").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""Mizoram_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_MIZORAM"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_7").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""Meghalaya_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_MEGHALAYA"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_8").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""Nagaland_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_NAGALND"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_9").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            WriteJSON("""Tripura_Und"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""INDSRTL_TRIPURA"",")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & Val(rs.Fields("fig_10").Value & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")
            ' The north-east total is read from fig_11, not summed from fig_4 through fig_10. It
            ' carries no comma because it is the last member of the nested object.
            WriteJSON("""TotDeductInNorthEast"":" & Val(rs.Fields("fig_11").Value & "") & "")
            ' This closes DeductInNorthEast, and its comma separates it from the schedule total
            ' that follows.
            WriteJSON("},")
            ' The schedule total is fig_12, the same column the query filtered on.
            Dim TotAGIQ1 As Double = Val(rs.Fields("fig_12").Value & "")
            WriteJSON("""TotSchedule80_IC"":" & TotAGIQ1 & "")
            ' As in the IB schedule, the trailing comma assumes the caller writes another member
            ' after this object.
            WriteJSON("},")
        End If
        ' The recordset is released on both the matched and unmatched paths.
        rs.Close()
        rs = Nothing
    End Sub
End Class
