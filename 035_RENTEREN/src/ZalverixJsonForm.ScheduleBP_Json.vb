' Writes the ZALVERIX3ScheduleBP member of a JSON document, one fragment per WriteJSON call. It
' draws on a client's ret_PGBP figures and on several efile and ret_DEP1 rows, all looked up by
' the trimmed Glcode. The ret_PGBP recordset rs stays open for the whole method and supplies most
' numeric members. Rs1 is reopened for each side lookup, and rsm holds the SP35 row. The leading
' four-digit year in GlYear decides whether some members are added, dropped or nested. Commas are
' written by hand, so each member except the last in an object ends with one.
Option Strict Off
Option Explicit On
Imports ADODB

Partial Public Class ZalverixJsonForm
	Inherits System.Windows.Forms.Form
  
  Private Sub SchBPJson()
      Dim rsm As New Recordset
      ' A client-side cursor makes RecordCount return the real row count, which every branch below
      ' tests; a server-side cursor can report -1 instead.
      rsm.CursorLocation = CursorLocationEnum.adUseClient
      ' Single quotes in Glcode are doubled so the code value stays inside the SQL string literal;
      ' every query in this method builds its filter the same way.
      rsm.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", _
      con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
      Dim rs As New Recordset
      rs.CursorLocation = CursorLocationEnum.adUseClient
      rs.Open("select * from ret_PGBP where code = '" & Replace(Trim(Glcode), "'", "''") & "'", _
      con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
      ' Without a ret_PGBP row nothing at all is written, so the ZALVERIX3ScheduleBP key is absent from
      ' the output rather than present with zeros.
      If rs.RecordCount = 0 Then rsm.Close() : rs.Close() : Exit Sub
      ' Rs1 is one recordset reused for each side lookup below. Every Open is followed by a Close
      ' before the next Open, since ADO raises an error when Open is called on a recordset that is
      ' already open.
      Dim Rs1 As New Recordset
      Rs1.CursorLocation = CursorLocationEnum.adUseClient

      WriteJSON(q & "ZALVERIX3ScheduleBP" & q & ":")
      WriteJSON("{")

      WriteJSON(q & "BusinessIncOthThanSpec" & q & ":")
      WriteJSON("{")

      ' Val(x & "") turns a Null field into "" and then into 0, and it reads only the leading
      ' numeric part of a string. A missing or non-numeric figure is therefore written as 0 and
      ' does not break the JSON.
      WriteJSON(q & "ProfBfrTaxPL" & q & ":" & Val(rs("FIG_2500").Value & "") & ",")

      WriteJSON(q & "NetPLFromSpecBus" & q & ":" & Val(rs("FIG_2505").Value & "") & ",")

      If rsm.RecordCount > 0 Then
          ' Only the first SP35 row is read here; rsm is closed and reopened with the same query
          ' before the specified-business block further down.
          WriteJSON(q & "NetPLFromSpecifiedBus" & q & ":" & Val(rsm("num3").Value & "") & ",")
      Else
          WriteJSON(q & "NetPLFromSpecifiedBus" & q & ":" & "0" & ",")
      End If

      WriteJSON(q & "IncRecCredPLOthHeadDtls" & q & ":")
      WriteJSON("{")
      Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BP_2014_1'", _
         con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
      If Rs1.RecordCount > 0 Then
          ' The income-credited side reads num1 to num4, num9 and num10 of the first BP_2014_1
          ' row; the debit side later reads num5 to num8 of the same row type.
          WriteJSON(q & "Salary" & q & ":" & Val(Rs1("num1").Value & "") & ",")
          WriteJSON(q & "HouseProperty" & q & ":" & Val(Rs1("num2").Value & "") & ",")
          WriteJSON(q & "CapitalGains" & q & ":" & Val(Rs1("num3").Value & "") & ",")
          WriteJSON(q & "OtherSources" & q & ":" & Val(Rs1("num4").Value & "") & ",")
          WriteJSON(q & "Dividend" & q & ":" & Val(Rs1("num9").Value & "") & ",")
          WriteJSON(q & "OtherThanDividend" & q & ":" & Val(Rs1("num10").Value & "") & ",")
          WriteJSON(q & "Us115BBF" & q & ":" & "0" & ",")
          ' Us115BBG has no trailing comma because it is the last member unless 115BBH follows, so
          ' the 115BBH member starts with its own comma.
          WriteJSON(q & "Us115BBG" & q & ":" & "0")
      Else
          WriteJSON(q & "Salary" & q & ":" & "0" & ",")
          WriteJSON(q & "HouseProperty" & q & ":" & "0" & ",")
          WriteJSON(q & "CapitalGains" & q & ":" & "0" & ",")
          WriteJSON(q & "OtherSources" & q & ":" & "0" & ",")
          WriteJSON(q & "Dividend" & q & ":" & "0" & ",")
          WriteJSON(q & "OtherThanDividend" & q & ":" & "0" & ",")
          WriteJSON(q & "Us115BBF" & q & ":" & "0" & ",")
          WriteJSON(q & "Us115BBG" & q & ":" & "0")
      End If
      ' Mid(GlYear,1,4) takes the first four characters, so a GlYear of "2023-24" gives 2023 and
      ' adds 115BBH. GLVDAP is appended as it is, without Val.
      If Val(Mid(GlYear, 1, 4)) >= 2023 Then
          WriteJSON("," & q & "115BBH" & q & ":" & GLVDAP)
      End If
      Rs1.Close()
      WriteJSON("},")


      WriteJSON(q & "PLUs44sChapXIIG" & q & ":" & Val(rs("FIG_2558").Value & "") & ",")

      WriteJSON(q & "ProfitLossInclRefrdSec" & q & ":")
      WriteJSON("{")
      ' Only the first F4S row of ret_DEP1 is used: fig_2 for 44AD and grp for 44ADA. Both members
      ' keep their commas because the 44AE member always follows.
      Rs1.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='F4S'", _
        con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
      If Rs1.RecordCount > 0 Then
          WriteJSON(q & "ProfitLossUs44AD" & q & ":" & Val(Rs1("fig_2").Value & "") & ",")
          WriteJSON(q & "ProfitLossUs44ADA" & q & ":" & Val(Rs1("grp").Value & "") & ",")
      Else
          WriteJSON(q & "ProfitLossUs44AD" & q & ":" & "0" & ",")
          WriteJSON(q & "ProfitLossUs44ADA" & q & ":" & "0" & ",")
      End If
      Rs1.Close()
      Dim PlusVehtn As Double = 0
      ' Every VEHTN row adds its txt5 value; rows holding "1200" and "800" give 2000, and with no
      ' rows the total stays 0.
      Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND TYPE='VEHTN'", _
        con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
      If Rs1.RecordCount > 0 Then
          Rs1.MoveFirst()
          While Rs1.EOF = False
              PlusVehtn = PlusVehtn + Val(Rs1.Fields("txt5").Value & "")
              Rs1.MoveNext()
          End While
      Else
          PlusVehtn = 0
      End If
      Rs1.Close()

      WriteJSON(q & "ProfitLossUs44AE" & q & ":" & PlusVehtn & ",")

      WriteJSON(q & "ProfitLossUs44B" & q & ":" & Val(rs("FIG_33IV").Value & "") & ",")

      WriteJSON(q & "ProfitLossUs44BB" & q & ":" & Val(rs("FIG_2538").Value & "") & ",")

      WriteJSON(q & "ProfitLossUs44BBA" & q & ":" & Val(rs("FIG_2539").Value & "") & ",")

      ' 44BBC appears only from 2025 and is always 0. It comes before 44DA, which closes the
      ' object without a comma.
      If Val(Mid(GlYear, 1, 4)) >= 2025 Then
          WriteJSON(q & "ProfitLossUs44BBC" & q & ":" & "0" & ",")
      End If
      WriteJSON(q & "ProfitLossUs44DA" & q & ":" & Val(rs("FIG_33IX").Value & "") & "")
      WriteJSON("},")


      ' The activity-covered figures under rules 7 to 8 are written as constant zeros.
      WriteJSON(q & "TotalProfitFrmActCvrd" & q & ":" & "0" & ",")
      WriteJSON(q & "ProfitFrmActCvrd" & q & ":")
      WriteJSON("{")
      WriteJSON(q & "ProfitFrmActCvrdUndrRule7" & q & ":" & "0" & ",")
      WriteJSON(q & "ProfitFrmActCvrdUndrRule7A" & q & ":" & "0" & ",")
      WriteJSON(q & "ProfitFrmActCvrdUndrRule7B1" & q & ":" & "0" & ",")
      WriteJSON(q & "ProfitFrmActCvrdUndrRule7B1A" & q & ":" & "0" & ",")
      WriteJSON(q & "ProfitFrmActCvrdUndrRule8" & q & ":" & "0")

      WriteJSON("},")

      WriteJSON(q & "IncCredPL" & q & ":")
      WriteJSON("{")
      WriteJSON(q & "FirmShareInc" & q & ":" & Val(rs("fig_2556").Value & "") & ",")
      WriteJSON(q & "AOPBOISharInc" & q & ":" & Val(rs("fig_2557").Value & "") & ",")
      Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BP_2014_2'", _
        con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
      ' The exempt-income layout depends on both the rows and the year. Before 2024 the rows
      ' become a bare OtherExmptIncDtls array, and with no rows that key is left out. From 2024
      ' the array, if there is one, is wrapped in an OtherExmptIncDtl object that always ends with
      ' a zero Dividend entry.
      If Rs1.RecordCount > 0 Then
          If Val(Mid(GlYear, 1, 4)) < 2024 Then
              WriteJSON(q & "OtherExmptIncDtls" & q & ":")
              WriteJSON("[")
              Rs1.MoveFirst()
              While Rs1.EOF = False
                  WriteJSON("{")
                  WriteJSON(q & "OperatingRevenueName" & q & ":" & q & JsonText(Rs1.Fields("txt1").Value & "") & q & ",")
                  WriteJSON(q & "OperatingRevenueAmt" & q & ":" & Val(Rs1.Fields("num1").Value & ""))
                  ' MoveNext runs before the EOF test so the last element is closed with "}" and
                  ' the others with "},", which keeps a trailing comma out of the array. With
                  ' three rows the closings are "},", "}," and "}".
                  Rs1.MoveNext()
                  If Rs1.EOF = True Then
                      WriteJSON("}")
                  Else
                      WriteJSON("},")
                  End If
              End While
              WriteJSON("],")
          Else
              '2024-25
              WriteJSON(q & "OtherExmptIncDtl" & q & ":")
              WriteJSON("{")
              WriteJSON(q & "OtherExmptIncDtls" & q & ":")
              WriteJSON("[")
              Rs1.MoveFirst()
              While Rs1.EOF = False
                  WriteJSON("{")
                  WriteJSON(q & "OperatingRevenueName" & q & ":" & q & JsonText(Rs1.Fields("txt1").Value & "") & q & ",")
                  WriteJSON(q & "OperatingRevenueAmt" & q & ":" & Val(Rs1.Fields("num1").Value & ""))
                  Rs1.MoveNext()
                  If Rs1.EOF = True Then
                      WriteJSON("}")
                  Else
                      WriteJSON("},")
                  End If
              End While
              WriteJSON("],")

              WriteJSON(q & "OperatingDividendName" & q & ":" & q & "Dividend" & q & ",")
              WriteJSON(q & "OperatingDividendAmt" & q & ":" & "0")
              WriteJSON("},")
          End If

      Else
          If Val(Mid(GlYear, 1, 4)) >= 2024 Then
              WriteJSON(q & "OtherExmptIncDtl" & q & ":")
              WriteJSON("{")
              WriteJSON(q & "OperatingDividendName" & q & ":" & q & "Dividend" & q & ",")
              WriteJSON(q & "OperatingDividendAmt" & q & ":" & "0")
              WriteJSON("},")
          End If
      End If
      Rs1.Close()

      ' OthExempInc and TotExempIncPL come from ret_PGBP whichever exempt-income layout was
      ' written above.
      WriteJSON(q & "OthExempInc" & q & ":" & Val(rs("fig_5C").Value & "") & ",")
      WriteJSON(q & "TotExempIncPL" & q & ":" & Val(rs("fig_5D").Value & ""))
      WriteJSON("},")


      WriteJSON(q & "BalancePLOthThanSpecBus" & q & ":" & Val(rs("FIG_6").Value & "") & ",")

      WriteJSON(q & "ExpDebToPLOthHeadDtls" & q & ":")
      WriteJSON("{")
      Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BP_2014_1'", _
         con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
      If Rs1.RecordCount > 0 Then
          WriteJSON(q & "Salary" & q & ":" & Val(Rs1("num5").Value & "") & ",")
          WriteJSON(q & "HouseProperty" & q & ":" & Val(Rs1("num6").Value & "") & ",")
          WriteJSON(q & "CapitalGains" & q & ":" & Val(Rs1("num7").Value & "") & ",")
          WriteJSON(q & "OtherSources" & q & ":" & Val(Rs1("num8").Value & "") & ",")
          WriteJSON(q & "Us115BBF" & q & ":" & "0" & ",")
          WriteJSON(q & "Us115BBG" & q & ":" & "0")
      Else
          WriteJSON(q & "Salary" & q & ":" & "0" & ",")
          WriteJSON(q & "HouseProperty" & q & ":" & "0" & ",")
          WriteJSON(q & "CapitalGains" & q & ":" & "0" & ",")
          WriteJSON(q & "OtherSources" & q & ":" & "0" & ",")
          WriteJSON(q & "Us115BBF" & q & ":" & "0" & ",")
          WriteJSON(q & "Us115BBG" & q & ":" & "0")
      End If
      Rs1.Close()
      ' The year rule matches the income side, but on the debit side 115BBH is always 0.
      If Val(Mid(GlYear, 1, 4)) >= 2023 Then
          WriteJSON("," & q & "115BBH" & q & ":" & "0")
      End If
      WriteJSON("},")

      WriteJSON(q & "ExpDebToPLExemptInc" & q & ":" & Val(rs("FIG_8").Value & "") & ",")

      WriteJSON(q & "ExpDebToPLExemptIncDisAllwUs14A" & q & ":" & Val(rs("FIG_8b").Value & "") & ",")

      WriteJSON(q & "TotExpDebPL" & q & ":" & Val(rs("FIG_9").Value & "") & ",")

      WriteJSON(q & "AdjustedPLOthThanSpecBus" & q & ":" & Val(rs("FIG_10").Value & "") & ",")

      WriteJSON(q & "DepreciationDebPLCosAct" & q & ":" & Val(rs("FIG_2565").Value & "") & ",")

      WriteJSON(q & "DepreciationAllowITAct32" & q & ":")
      WriteJSON("{")


      WriteJSON(q & "DepreciationAllowUs32_1_ii" & q & ":" & Val(rs("FIG_2570").Value & "") & ",")

      WriteJSON(q & "DepreciationAllowUs32_1_i" & q & ":" & Val(rs("FIG_12II").Value & "") & ",")

      WriteJSON(q & "TotDeprAllowITAct" & q & ":" & Val(rs("FIG_12III").Value & "") & "")
      WriteJSON("},")

      WriteJSON(q & "AdjustPLAfterDeprOthSpecInc" & q & ":" & Val(rs("FIG_13").Value & "") & ",")

      WriteJSON(q & "AmtDebPLDisallowUs36" & q & ":" & Val(rs("FIG_14").Value & "") & ",")

      WriteJSON(q & "AmtDebPLDisallowUs37" & q & ":" & Val(rs("FIG_15").Value & "") & ",")

      WriteJSON(q & "AmtDebPLDisallowUs40" & q & ":" & Val(rs("FIG_16").Value & "") & ",")

      WriteJSON(q & "AmtDebPLDisallowUs40A" & q & ":" & Val(rs("FIG_17").Value & "") & ",")

      WriteJSON(q & "AmtDebPLDisallowUs43B" & q & ":" & Val(rs("FIG_18").Value & "") & ",")

      WriteJSON(q & "InterestDisAllowUs23SMEAct" & q & ":" & Val(rs("FIG_19").Value & "") & ",")

      WriteJSON(q & "DeemIncUs41" & q & ":" & Val(rs("FIG_20").Value & "") & ",")

      WriteJSON(q & "DeemIncUs3380HHD80IA" & q & ":" & Val(rs("FIG_21").Value & "") & ",")
      ' Deemed income under these sections is always written as 0; only sections 41, 33/80HHD/80IA
      ' and 43CA take their values from ret_PGBP.
      WriteJSON(q & "DeemIncUs32AD" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemIncUs33AB" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemIncUs33ABA" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemIncUs35ABA" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemIncUs35ABB" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemIncUs40A3A" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemIncUs72A" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemIncUs80HHD" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemIncUs80IA" & q & ":" & "0" & ",")

      WriteJSON(q & "DeemIncUs43CA" & q & ":" & Val(rs("FIG_2555").Value & "") & ",")

      WriteJSON(q & "OthItemDisallowUs28To44DA" & q & ":" & Val(rs("FIG_22").Value & "") & ",")

      WriteJSON(q & "AnyOthIncNotInclInExpDisallowPL" & q & ":" & Val(rs("FIG_23").Value & "") & ",")

      Dim OldTotalIncome As Double = 0
      Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PGBP_FI'", _
         con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
      If Rs1.RecordCount > 0 Then
          WriteJSON(q & "AnyOthIncNotInclInSalary" & q & ":" & Val(Rs1("txt1").Value & "") & ",")
          WriteJSON(q & "AnyOthIncNotInclInBonus" & q & ":" & "0" & ",")
          WriteJSON(q & "AnyOthIncNotInclInCommission" & q & ":" & "0" & ",")
          WriteJSON(q & "AnyOthIncNotInclInInterest" & q & ":" & Val(Rs1("txt2").Value & "") & ",")
          ' txt1 and txt2 are read as numbers through Val, and their sum is kept for the Others
          ' split below.
          OldTotalIncome = Val(Rs1("txt1").Value & "") + Val(Rs1("txt2").Value & "")
      Else
          WriteJSON(q & "AnyOthIncNotInclInSalary" & q & ":" & "0" & ",")
          WriteJSON(q & "AnyOthIncNotInclInBonus" & q & ":" & "0" & ",")
          WriteJSON(q & "AnyOthIncNotInclInCommission" & q & ":" & "0" & ",")
          WriteJSON(q & "AnyOthIncNotInclInInterest" & q & ":" & "0" & ",")
      End If
      Rs1.Close()
      ' Others is what is left of FIG_23 after the salary and interest parts. For example, FIG_23
      ' 5000, txt1 1000 and txt2 500 give 3500; with no PGBP_FI row the value equals FIG_23.
      WriteJSON(q & "AnyOthIncNotInclInOthers" & q & ":" & Val(rs("FIG_23").Value & "") - OldTotalIncome & ",")

      ' A positive FIG_icds counts as an increase, so FIG_icds 300 and FIG_145A 100 give 400. Zero
      ' or a negative value takes the else branch, where the increase is just FIG_145A and
      ' FIG_icds is subtracted from FIG_24 plus FIG_145d.
      If Val(rs("FIG_icds").Value & "") > 0 Then
          WriteJSON(q & "IncProfDecLossAccICDSAdj" & q & ":" & Val(rs("FIG_icds").Value & "") + Val(rs("FIG_145A").Value & "") & ",")
          WriteJSON(q & "TotAfterAddToPLDeprOthSpecInc" & q & ":" & Val(rs("FIG_24").Value & "") + Val(rs("FIG_145d").Value & "") & ",")
      Else
          WriteJSON(q & "IncProfDecLossAccICDSAdj" & q & ":" & (0) + Val(rs("FIG_145A").Value & "") & ",")
          WriteJSON(q & "TotAfterAddToPLDeprOthSpecInc" & q & ":" & Val(rs("FIG_24").Value & "") + Val(rs("FIG_145d").Value & "") - Val(rs("FIG_icds").Value & "") & ",")
      End If


      WriteJSON(q & "DeductUs32_1_iii" & q & ":" & Val(rs("FIG_25").Value & "") & ",")
      ' DeductUs32_AD is written only for years before 2022.
      If Val(Mid(GlYear, 1, 4)) < 2022 Then
          WriteJSON(q & "DeductUs32_AD" & q & ":" & "0" & ",")
      End If

      WriteJSON(q & "DebPLUs35ExcessAmt" & q & ":" & Val(rs("FIG_26").Value & "") & ",")

      WriteJSON(q & "AmtDisallUs40NowAllow" & q & ":" & Val(rs("FIG_27").Value & "") & ",")

      WriteJSON(q & "AmtDisallUs43BNowAllow" & q & ":" & Val(rs("FIG_28").Value & "") & ",")

      WriteJSON(q & "AnyOthAmtAllDeduct" & q & ":" & Val(rs("FIG_30").Value & "") & ",")

      ' This mirrors the increase test. A negative FIG_icds is made positive and counted as a
      ' decrease, so FIG_icds -200 and FIG_145D 50 give 250, and the same amount is added into
      ' TotDeductionAmts. Zero or a positive value leaves only FIG_145D.
      If Val(rs("FIG_icds").Value & "") < 0 Then
          WriteJSON(q & "DecProfIncLossAccICDSAdj" & q & ":" & Val(rs("FIG_icds").Value & "") * -1 + Val(rs("FIG_145D").Value & "") & ",")
          WriteJSON(q & "TotDeductionAmts" & q & ":" & Val(rs("FIG_31").Value & "") + Val(rs("FIG_145D").Value & "") + Val(rs("FIG_icds").Value & "") * -1 & ",")
      Else
          WriteJSON(q & "DecProfIncLossAccICDSAdj" & q & ":" & (0) + Val(rs("FIG_145D").Value & "") & ",")
          WriteJSON(q & "TotDeductionAmts" & q & ":" & Val(rs("FIG_31").Value & "") + Val(rs("FIG_145D").Value & "") & ",")
      End If


      WriteJSON(q & "PLAftAdjDedBusOthThanSpec" & q & ":" & Val(rs("FIG_32").Value & "") & ",")

      WriteJSON(q & "DeemedProfitBusUs" & q & ":")
      WriteJSON("{")
      ' Section44B, 44BB, 44BBA and 44DA reuse the same ret_PGBP columns as the
      ' ProfitLossInclRefrdSec members above. 44AD and 44AE come from different sources there:
      ' ret_DEP1 and the VEHTN sum.
      WriteJSON(q & "Section44AD" & q & ":" & Val(rs("FIG_2535").Value & "") & ",")

      WriteJSON(q & "Section44ADA" & q & ":" & Val(rs("FIG_2537").Value & "") & ",")
      WriteJSON(q & "Section44AE" & q & ":" & Val(rs("FIG_2536").Value & "") & ",")

      WriteJSON(q & "Section44B" & q & ":" & Val(rs("FIG_33IV").Value & "") & ",")

      WriteJSON(q & "Section44BB" & q & ":" & Val(rs("FIG_2538").Value & "") & ",")

      WriteJSON(q & "Section44BBA" & q & ":" & Val(rs("FIG_2539").Value & "") & ",")

      If Val(Mid(GlYear, 1, 4)) >= 2025 Then
          WriteJSON(q & "Section44BBC" & q & ":" & "0" & ",")
      End If

      WriteJSON(q & "Section44DA" & q & ":" & Val(rs("FIG_33IX").Value & "") & ",")

      WriteJSON(q & "TotDeemedProfitBusUs" & q & ":" & Val(rs("FIG_2590").Value & "") & "")
      WriteJSON("},")


      WriteJSON(q & "NetPLAftAdjBusOthThanSpec" & q & ":" & Val(rs("FIG_36").Value & "") & ",")

      WriteJSON(q & "NetPLBusOthThanSpec7A7B7C" & q & ":" & Val(rs("FIG_A37").Value & "") & ",")

      WriteJSON(q & "ChrgblIncUndrRule7" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemedChrgblIncUndrRule7A" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemedChrgblIncUndrRule7B1" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemedChrgblIncUndrRule7B1A" & q & ":" & "0" & ",")
      WriteJSON(q & "DeemedChrgblIncUndrRule8" & q & ":" & "0" & ",")

      ' IncomeOtherThanRule repeats FIG_A37 because every rule-based chargeable amount above is
      ' written as 0.
      WriteJSON(q & "IncomeOtherThanRule" & q & ":" & Val(rs("FIG_A37").Value & "") & ",")

      WriteJSON(q & "BalIncDeemedFrmAgri" & q & ":" & "0")
      WriteJSON("},")

      WriteJSON(q & "SpecBusinessInc" & q & ":")
      WriteJSON("{")

      WriteJSON(q & "NetPLFrmSpecBus" & q & ":" & Val(rs("FIG_2605").Value & "") & ",")

      WriteJSON(q & "AdditionUs28to44DA" & q & ":" & Val(rs("FIG_39").Value & "") & ",")

      WriteJSON(q & "DeductUs28to44DA" & q & ":" & Val(rs("FIG_40").Value & "") & ",")

      WriteJSON(q & "AdjustedPLFrmSpecuBus" & q & ":" & Val(rs("FIG_2615").Value & "") & "")
      WriteJSON("},")

      WriteJSON(q & "SpecifiedBusinessInc" & q & ":")
      WriteJSON("{")
      ' rsm is closed and the SP35 query run again; from here the values read are Txt1, num2 and
      ' num3 of its first row.
      rsm.Close()

      rsm.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", _
          con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
      If rsm.RecordCount > 0 Then
          If Val(Mid(GlYear, 1, 4)) >= 2023 Then
              ' From 2023, only the first NATSPE row's Txt1 is written, as a one-element
              ' DedUs35ADSubSec5Dtls array; with no NATSPE row the key is left out.
              Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NATSPE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
              If Rs1.RecordCount > 0 Then
                  Rs1.MoveFirst()
                  WriteJSON(q & "DedUs35ADSubSec5Dtls" & q & ":")
                  WriteJSON("[")
                  WriteJSON("{")
                  WriteJSON(q & "DedUs35ADSubSec5" & q & ":" & q & JsonText(Rs1.Fields("Txt1").Value & "") & q & "")
                  WriteJSON("}")
                  WriteJSON("],")
              End If
              Rs1.Close()
          End If
          ' Txt1 feeds both NetPLFrmSpecifiedBus and ProfitLossSpecifiedBusiness, while the
          ' additions and deductions under 28 to 44DA are written as 0.
          WriteJSON(q & "NetPLFrmSpecifiedBus" & q & ":" & Val(rsm.Fields("Txt1").Value & "") & ",")
          WriteJSON(q & "AddSec28to44DA" & q & ":" & "0" & ",")
          WriteJSON(q & "DedSec28to44DAOTDedSec35AD" & q & ":" & "0" & ",")
          WriteJSON(q & "ProfitLossSpecifiedBusiness" & q & ":" & Val(rsm.Fields("Txt1").Value & "") & ",")
          WriteJSON(q & "DeductionUs35AD" & q & ":" & Val(rsm.Fields("num2").Value & "") & ",")
          WriteJSON(q & "PLFrmSpecifiedBus" & q & ":" & Val(rsm.Fields("num3").Value & "") & "")
      Else
          WriteJSON(q & "NetPLFrmSpecifiedBus" & q & ":" & "0" & ",")
          WriteJSON(q & "AddSec28to44DA" & q & ":" & "0" & ",")
          WriteJSON(q & "DedSec28to44DAOTDedSec35AD" & q & ":" & "0" & ",")
          WriteJSON(q & "ProfitLossSpecifiedBusiness" & q & ":" & "0" & ",")
          WriteJSON(q & "DeductionUs35AD" & q & ":" & "0" & ",")
          WriteJSON(q & "PLFrmSpecifiedBus" & q & ":" & "0")
      End If
      rsm.Close()

      WriteJSON("},")

      ' This runs after SpecifiedBusinessInc is closed with "}," and before the final
      ' IncChrgUnHdProftGain member, still inside ZALVERIX3ScheduleBP.
      FillBusLossJSON()


      WriteJSON(q & "IncChrgUnHdProftGain" & q & ":" & Val(rs("fig_599").Value & "")) 'No Commas After the field which is parent to its Child

      ' The trailing comma means ZALVERIX3ScheduleBP can never be the last member of its enclosing
      ' object.
      WriteJSON("},")

      ' rs is released here only on the normal path; the early exit above closes it itself.
      rs.Close()
      rs = Nothing

  End Sub

End Class
