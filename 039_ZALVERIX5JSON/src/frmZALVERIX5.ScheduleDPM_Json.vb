' Writes a ScheduleDPM JSON fragment for the plant-and-machinery assets of the current Glcode,
' grouped by depreciation rate. DPMJSON first checks that such ret_fassets rows exist and returns
' without writing anything if none do. It then steps through the rates 15, 30, 40 and 45, summing
' the rows for each rate and writing one Rate object for each rate that has rows. Output goes
' through WriteJSON in sequence, so the caller must already have an enclosing object open.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    Private Sub DPMJSON()
        Dim rsComp As New ADODB.Recordset
        Dim rsSc As New ADODB.Recordset
        Dim rsTemp As New ADODB.Recordset
        Dim fRate As Double


        rsComp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsSc.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        ' This query only checks that rows exist; when there are none, no ScheduleDPM key is
        ' written at all.
        rsComp.Open("select * from ret_fassets" _
            & " where code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsComp.RecordCount = 0 Then
            rsComp.Close()
            Exit Sub
        End If
        rsComp.Close()


        fRate = 15
        WriteJSON("""ScheduleDPM"":")
        WriteJSON("{")
        WriteJSON("""PlantMachinery"":")
        WriteJSON("{")
        ' strsep is empty before the first rate object written and a comma afterwards, so skipped
        ' rates leave no stray separators.
        Dim strsep As String = ""

        Do
            ' SUM over no matching rows yields nulls, which the Val(... & "") pattern below turns
            ' into 0.
            rsSc.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2" _
                    & ",sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2" _
                    & ",sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal" _
                    & ",sum(Ded382) as TDed382 from ret_fassets" _
                    & " where f_deprate=" & Val(fRate) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            rsTemp.Open("select f_block from ret_fassets" _
                   & " where f_deprate=" & Val(fRate) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            ' Rates with no rows are skipped entirely; f_block is read from the first returned row
            ' only.
            If rsTemp.RecordCount > 0 Then

                WriteJSON(strsep & """Rate" & fRate & """:")
                WriteJSON("{")

                WriteJSON("""DepreciationDetail"":")
                WriteJSON("{")
                WriteJSON("""WDVFirstDay"":" & Val(rsSc.Fields("opBal").Value & "") & ",")
                ' GlYear's leading four digits decide the extra fields: Total is written from 2024
                ' on and AdjustedWDVFirstDay before 2022, and both repeat the opening balance.
                If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                    WriteJSON("""Total"":" & Val(rsSc.Fields("opBal").Value & "") & ",")
                End If
                If Val(Mid(GlYear, 1, 4)) < 2022 Then
                    WriteJSON("""AdjustedWDVFirstDay"":" & Val(rsSc.Fields("opBal").Value & "") & ",")
                End If
                WriteJSON("""AdditionsGrThan180Days"":" & Val(rsSc.Fields("pur1").Value & "") & ",")
                WriteJSON("""RealizationTotalPeriod"":" & Val(rsSc.Fields("sales1").Value & "") & ",")
                ' The full-rate base is opBal + pur1 - sales1 floored at 0; for example 100 + 20 -
                ' 150 gives -30, which is written as 0.
                WriteJSON("""FullRateDeprAmt"":" & IIf(Val(rsSc.Fields("opbal").Value & "") + Val(rsSc.Fields("pur1").Value & "") - Val(rsSc.Fields("sales1").Value & "") < 0, 0, Val(rsSc.Fields("opbal").Value & "") + Val(rsSc.Fields("pur1").Value & "") - Val(rsSc.Fields("sales1").Value & "")) & ",")


                WriteJSON("""AdditionsLessThan180Days"":" & Val(rsSc.Fields("pur2").Value & "") & ",")
                WriteJSON("""RealizationPeriodDuringYear"":" & Val(rsSc.Fields("sales2").Value & "") & ",")
                ' The half-rate base is pur2 - sales2 floored at 0, and a negative full-rate base
                ' is absorbed here. For example, a full base of -30 with pur2 50 and sales2 0
                ' gives 20; a larger shortfall clamps the base to 0.
                Dim lHalfRate As Double = IIf(Val(rsSc.Fields("pur2").Value & "") - Val(rsSc.Fields("sales2").Value & "") < 0, 0, Val(rsSc.Fields("pur2").Value & "") - Val(rsSc.Fields("sales2").Value & ""))
                If Val(rsSc.Fields("opBal").Value & "") + Val(rsSc.Fields("pur1").Value & "") - Val(rsSc.Fields("sales1").Value & "") < 0 And lHalfRate > 0 Then
                    lHalfRate = lHalfRate + Val(rsSc.Fields("opBal").Value & "") + Val(rsSc.Fields("pur1").Value & "") - Val(rsSc.Fields("sales1").Value & "")
                    If lHalfRate < 0 Then lHalfRate = 0
                End If
                WriteJSON("""HalfRateDeprAmt"":" & lHalfRate & ",")
                WriteJSON("""DepreciationAtFullRate"":" & Val(rsSc.Fields("dep1").Value & "") & ",")
                WriteJSON("""DepreciationAtHalfRate"":" & Val(rsSc.Fields("dep2").Value & "") & ",")
                WriteJSON("""AddlnDeprOnGT180DayAdditions"":" & Val(rsSc.Fields("add1").Value & "") & ",")
                WriteJSON("""AddlnDeprOnLessThan180DayAdditions"":" & Val(rsSc.Fields("add2").Value & "") & ",")
                ' TotalDepreciation adds the disallowed TDed382 back onto dep, while
                ' NetAggregateDepreciation reports dep alone.
                WriteJSON("""TotalDepreciation"":" & Val(rsSc.Fields("dep").Value & "") + Val(rsSc.Fields("TDed382").Value & "") & ",")
                WriteJSON("""DepDisAllowUs38_2"":" & Val(rsSc.Fields("TDed382").Value & "") & ",")
                WriteJSON("""NetAggregateDepreciation"":" & Val(rsSc.Fields("dep").Value & "") & ",")
                WriteJSON("""ProportionateAggDepreciation"":0,")
                WriteJSON("""ExpdrOnTrforSaleAsset"":" & Val(rsSc.Fields("exps").Value & "") & ",")
                ' A gain is computed only when f_block is True and there were sales: total sales
                ' minus opening balance, both additions and exps. For example, 200 - (100 + 30 +
                ' 20 + 10) = 40. The result is not floored.
                If rsTemp.Fields("f_block").Value = True And Val(rsSc.Fields("sales1").Value & "") + Val(rsSc.Fields("sales2").Value & "") > 0 Then
                    WriteJSON("""CapGainUs50"":" & Val(rsSc.Fields("sales1").Value & "") + Val(rsSc.Fields("sales2").Value & "") - Val(rsSc.Fields("opbal").Value & "") - Val(rsSc.Fields("pur1").Value & "") - Val(rsSc.Fields("pur2").Value & "") - Val(rsSc.Fields("exps").Value & "") & ",")
                Else
                    WriteJSON("""CapGainUs50"":0,")

                End If
                ' This last member has no trailing comma so the object stays valid JSON.
                WriteJSON("""WDVLastDay"":" & Val(rsSc.Fields("clbal").Value & "") & "")

                WriteJSON("}")
                WriteJSON("}")
                strsep = ","
            End If
            ' Both recordsets are closed on every pass so they can be reopened with the next
            ' rate's query.
            rsTemp.Close()
            rsSc.Close()
            ' The rate advances 15 → 30 → 40 → 45, and after 45 Case Else ends the loop, so only
            ' these four rates are visited.
            Select Case fRate
                Case 15
                    fRate = 30
                Case 30
                    fRate = 40
                Case 40
                    fRate = 45
                Case Else
                    Exit Do
            End Select
        Loop
        rsComp = Nothing


        ' These braces close PlantMachinery and ScheduleDPM; the trailing comma requires the
        ' caller to write another member next.
        WriteJSON("}")
        WriteJSON("},")

    End Sub


End Class
