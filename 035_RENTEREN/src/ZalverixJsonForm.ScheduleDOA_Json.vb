' Writes the depreciation schedule (the "ScheduleDOA" member) of a JSON return for the record code
' in Glcode, using sums read from ret_fassets over the shared ADODB connection con. DOAJSON first
' checks that rows other than "Machinery & Plant" exist. It then writes a Land block of zeros, a
' Building block with one child per rate (5, 10, 40) that has rows, and FurnitureFittings,
' IntangibleAssets or Ships blocks for rates 10, 25 and 20 among the remaining descriptions. The
' text is emitted in fragments through WriteJSON, and the local comma string decides whether a
' sibling object needs a leading separator.
Imports RENTEREN.mdMain

Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes nothing at all when the code has no qualifying asset rows, so the surrounding JSON
    ''' then lacks a ScheduleDOA member.
    ''' </summary>
    Private Sub DOAJSON()
        Dim rs, rsGross, rsTemp As New ADODB.Recordset
        ' A client-side cursor gives RecordCount the real row count used by the empty
        ' checks below.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsGross.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and its single quotes are doubled so the value can sit inside the
        ' quoted SQL literals in every query below.
        Dim safeCode As String = Replace(Trim(Glcode), "'", "''")
        rs.Open("select * from ret_fassets where code = '" & safeCode & "' and ret_fassets.desc<>'Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 0 Then
            rs.Close()
            Exit Sub
        End If
        rs.Close()
        ' varrate is the loop cursor for both rate walks and is also spliced into each query's
        ' f_deprate filter.
        Dim varrate As Double = 5

        ''1. LAND
        WriteJSON("""ScheduleDOA"":")
        WriteJSON("{")
        WriteJSON("""Land"":")
        WriteJSON("{")
        WriteJSON("""DepreciationDetail"":")
        WriteJSON("{")
        WriteJSON("""WDVFirstDay"":0,")
        WriteJSON("""WDVLastDay"":0")
        WriteJSON("}")
        WriteJSON("}")

        ' Starts as "," because Land has already been written, so whichever block comes next needs
        ' a separator.
        Dim comma As String = ","
        ''2. BUILDINGS(5,10,40)
        rs.Open("select * from ret_fassets where code = '" & safeCode & "' and ret_fassets.desc='Buildings'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 0 Then
            rs.Close()
        Else
            rs.Close()
            WriteJSON(comma & """Building"":")
            ' Cleared so that the first Rate child inside Building is written without a leading
            ' comma.
            comma = ""
            WriteJSON("{")
            ' Visits rates 5, 10 and 40 in that order, and the Select Case below advances varrate;
            ' any other value exits.
            Do While True
                ' Sums are taken over every building row at this rate, and only this query also
                ' sums Ded382 into TDed382.
                rsGross.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal,sum(Ded382) as TDed382 from ret_fassets where f_deprate=" & Val(varrate) & " and code = '" & safeCode & "' and ret_fassets.desc='Buildings'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ' Used to test whether any rows exist at this rate and to read the first row's
                ' f_block flag for the capital gain test.
                rsTemp.Open("select f_block from ret_fassets where f_deprate=" & Val(varrate) & " and code = '" & safeCode & "' and ret_fassets.desc='Buildings'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ' A rate with no rows gets no key at all, even though both queries were still
                ' opened.
                If rsTemp.RecordCount > 0 Then
                    WriteJSON(comma & """Rate" & varrate & """:")
                    WriteJSON("{")

                    WriteJSON("""DepreciationDetail"":")
                    WriteJSON("{")
                    ' Appending "" turns a Null sum (no matching rows) into an empty string, which
                    ' Val reads as 0.
                    WriteJSON("""WDVFirstDay"":" & Val(rsGross.Fields("opBal").Value & "") & ",")
                    WriteJSON("""AdditionsGrThan180Days"":" & Val(rsGross.Fields("pur1").Value & "") & ",")

                    WriteJSON("""RealizationTotalPeriod"":" & Val(rsGross.Fields("sales1").Value & "") & ",")

                    ' Opening WDV plus additions over 180 days less realisation, floored at zero;
                    ' for example 100000 + 20000 - 150000 = -30000, which is written as 0.
                    WriteJSON("""FullRateDeprAmt"":" & IIf(Val(rsGross.Fields("opbal").Value & "") + Val(rsGross.Fields("pur1").Value & "") - Val(rsGross.Fields("sales1").Value & "") < 0, 0, Val(rsGross.Fields("opbal").Value & "") + Val(rsGross.Fields("pur1").Value & "") - Val(rsGross.Fields("sales1").Value & "")) & ",")

                    WriteJSON("""AdditionsLessThan180Days"":" & Val(rsGross.Fields("pur2").Value & "") & ",")

                    WriteJSON("""RealizationPeriodLessThan180days"":" & Val(rsGross.Fields("sales2").Value & "") & ",")

                    ' Short-period additions less short-period realisation, floored at zero; for
                    ' example 8000 - 3000 gives 5000.
                    WriteJSON("""HalfRateDeprAmt"":" & IIf(Val(rsGross.Fields("pur2").Value & "") - Val(rsGross.Fields("sales2").Value & "") < 0, 0, Val(rsGross.Fields("pur2").Value & "") - Val(rsGross.Fields("sales2").Value & "")) & ",")

                    WriteJSON("""DepreciationAtFullRate"":" & Val(rsGross.Fields("dep1").Value & "") & ",")

                    WriteJSON("""DepreciationAtHalfRate"":" & Val(rsGross.Fields("dep2").Value & "") & ",")
                    WriteJSON("""TotalDepreciation"":" & Val(rsGross.Fields("dep").Value & "") + Val(rsGross.Fields("Tded382").Value & "") & ",")
                    WriteJSON("""DepDisAllowUs38_2"":" & Val(rsGross.Fields("Tded382").Value & "") & ",")
                    WriteJSON("""NetAggregateDepreciation"":" & Val(rsGross.Fields("dep").Value & "") & ",")
                    WriteJSON("""ProportionateAggDepreciation"":0,")
                    WriteJSON("""ExpdrOnTrforSaleAsset"":" & Val(rsGross.Fields("exps").Value & "") & ",")

                    ' Only the first row's f_block value is consulted; VB And evaluates both
                    ' sides, and the gain is written only when that flag is True and total sales
                    ' exceed zero.
                    If rsTemp.Fields("f_block").Value = True And (Val(rsGross.Fields("sales1").Value & "") + Val(rsGross.Fields("sales2").Value & "")) > 0 Then
                        ' Total sales less opening WDV, both addition groups and transfer
                        ' expenses, with no floor; for example 160000 - 100000 - 20000 - 8000 -
                        ' 2000 = 30000.
                        WriteJSON("""CapGainUs50"":" & Val(rsGross.Fields("sales1").Value & "") + Val(rsGross.Fields("sales2").Value & "") - Val(rsGross.Fields("opbal").Value & "") - Val(rsGross.Fields("pur1").Value & "") - Val(rsGross.Fields("pur2").Value & "") - Val(rsGross.Fields("exps").Value & "") & ",")
                    Else
                        WriteJSON("""CapGainUs50"":0,")
                    End If
                    ' Last member of DepreciationDetail, so it carries no trailing comma.
                    WriteJSON("""WDVLastDay"":" & Val(rsGross.Fields("clbal").Value & "") & "")
                    WriteJSON("}")

                    WriteJSON("}")
                    comma = ","
                End If
                ' Both recordsets are closed here because the next iteration reopens the same
                ' objects.
                rsTemp.Close()
                rsGross.Close()
                Select Case varrate
                    Case 5
                        varrate = 10
                    Case 10
                        varrate = 40
                    Case Else
                        Exit Do
                End Select
            Loop
            ' Closes the Building object and marks that the next sibling needs a leading comma.
            WriteJSON("}")
            comma = ","
        End If

        ' Covers every description except Buildings and "Machinery & Plant".
        rs.Open("select * from ret_fassets where code = '" & safeCode & "' and (ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 0 Then
            rs.Close()
        Else
            rs.Close()
            ' The second walk runs through rates 10, 25 and 20, and each rate maps to one category
            ' object.
            varrate = 10
            Do While True
                rsGross.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(varrate) & " and code = '" & safeCode & "' and (ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                rsTemp.Open("select f_block from ret_fassets where f_deprate=" & Val(varrate) & " and code = '" & safeCode & "' and (ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTemp.RecordCount > 0 Then
                    ' Each category gets its own wrapper object holding a single Rate child, which
                    ' is why a third closing brace follows the detail.
                    Select Case varrate
                        Case 10
                            WriteJSON(comma & """FurnitureFittings"":")
                            WriteJSON("{")
                        Case 25
                            WriteJSON(comma & """IntangibleAssets"":")
                            WriteJSON("{")
                        Case 20
                            WriteJSON(comma & """Ships"":")
                            WriteJSON("{")
                    End Select
                    ' No comma is needed here because the Rate key is the wrapper's only member.
                    WriteJSON("""Rate" & varrate & """:")
                    WriteJSON("{")

                    WriteJSON("""DepreciationDetail"":")
                    WriteJSON("{")
                    WriteJSON("""WDVFirstDay"":" & Val(rsGross.Fields("opBal").Value & "") & ",")
                    WriteJSON("""AdditionsGrThan180Days"":" & Val(rsGross.Fields("pur1").Value & "") & ",")

                    WriteJSON("""RealizationTotalPeriod"":" & Val(rsGross.Fields("sales1").Value & "") & ",")

                    WriteJSON("""FullRateDeprAmt"":" & IIf(Val(rsGross.Fields("opbal").Value & "") + Val(rsGross.Fields("pur1").Value & "") - Val(rsGross.Fields("sales1").Value & "") < 0, 0, Val(rsGross.Fields("opbal").Value & "") + Val(rsGross.Fields("pur1").Value & "") - Val(rsGross.Fields("sales1").Value & "")) & ",")

                    WriteJSON("""AdditionsLessThan180Days"":" & Val(rsGross.Fields("pur2").Value & "") & ",")

                    WriteJSON("""RealizationPeriodLessThan180days"":" & Val(rsGross.Fields("sales2").Value & "") & ",")

                    WriteJSON("""HalfRateDeprAmt"":" & IIf(Val(rsGross.Fields("pur2").Value & "") - Val(rsGross.Fields("sales2").Value & "") < 0, 0, Val(rsGross.Fields("pur2").Value & "") - Val(rsGross.Fields("sales2").Value & "")) & ",")

                    WriteJSON("""DepreciationAtFullRate"":" & Val(rsGross.Fields("dep1").Value & "") & ",")

                    WriteJSON("""DepreciationAtHalfRate"":" & Val(rsGross.Fields("dep2").Value & "") & ",")
                    ' Ded382 is not summed for these assets, so TotalDepreciation equals the net
                    ' figure and the disallowance is fixed at 0.
                    WriteJSON("""TotalDepreciation"":" & Val(rsGross.Fields("dep").Value & "") & ",")
                    WriteJSON("""DepDisAllowUs38_2"":0,")
                    WriteJSON("""NetAggregateDepreciation"":" & Val(rsGross.Fields("dep").Value & "") & ",")
                    WriteJSON("""ProportionateAggDepreciation"":0,")
                    WriteJSON("""ExpdrOnTrforSaleAsset"":" & Val(rsGross.Fields("exps").Value & "") & ",")

                    If rsTemp.Fields("f_block").Value = True And (Val(rsGross.Fields("sales1").Value & "") + Val(rsGross.Fields("sales2").Value & "")) > 0 Then
                        WriteJSON("""CapGainUs50"":" & Val(rsGross.Fields("sales1").Value & "") + Val(rsGross.Fields("sales2").Value & "") - Val(rsGross.Fields("opbal").Value & "") - Val(rsGross.Fields("pur1").Value & "") - Val(rsGross.Fields("pur2").Value & "") - Val(rsGross.Fields("exps").Value & "") & ",")
                    Else
                        WriteJSON("""CapGainUs50"":0,")
                    End If
                    WriteJSON("""WDVLastDay"":" & Val(rsGross.Fields("clbal").Value & "") & "")
                    WriteJSON("}")

                    WriteJSON("}")
                    WriteJSON("}")
                    comma = ","
                End If
                rsTemp.Close()
                rsGross.Close()
                ' After rate 20 the Case Else branch ends the walk.
                Select Case varrate
                    Case 10
                        varrate = 25
                    Case 25
                        varrate = 20
                    Case Else
                        Exit Do
                End Select
            Loop
            comma = ","
        End If

        ' Closes ScheduleDOA with a trailing comma, so the enclosing JSON must have another member
        ' written after it.
        WriteJSON("},")

        rs = Nothing
    End Sub

End Class
