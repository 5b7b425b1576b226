' Builds the "ScheduleDOA" section of a JSON document for the current Glcode and passes it to
' WriteJSON one fragment at a time. It reads ret_fassets through ADODB recordsets on the shared
' connection con. It first writes a Land object whose values are all zero. It then writes a
' Building object with one entry for each rate (5, 10 and 40) that has rows. Last come
' FurnitureFittings, IntangibleAssets and Ships objects for rates 10, 25 and 20 on rows that are
' neither buildings nor machinery. Commas between members are managed with the delimbuild
' variable.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Before calling, con must be open and Glcode set, and the JSON written so far must be at a
    ''' point where a "ScheduleDOA" key may follow. Because the section ends with "}," the caller
    ''' must write another member after it.
    ''' </summary>
    Private Sub DOAJSON()
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rsx As New ADODB.Recordset
        rsx.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rss As New ADODB.Recordset
        rss.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Trim strips surrounding spaces, and each single quote is doubled so the code can sit
        ' inside a SQL string literal. For example, O'Neil becomes O''Neil.
        Dim sqlGlcode As String = Replace(Trim(Glcode), "'", "''")

        ' The client-side cursor set above makes RecordCount return the real row count, so this
        ' test works. The query counts all assets for the code except 'Machinery & Plant'.
        rs.Open("select * from ret_fassets where code = '" & sqlGlcode & "' and ret_fassets.desc<>'Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' When no such rows exist, the method returns before writing anything, so the output gets
        ' no ScheduleDOA key at all.
        If rs.RecordCount = 0 Then
            rs.Close()
            Exit Sub
        End If

        rs.Close()

        ' This is the first building rate. The Select at the loop's end steps it from 5 to 10 to
        ' 40.
        Dim depreciationrate As Double
        depreciationrate = 5.0

        WriteJSON("""ScheduleDOA"":")
        WriteJSON("{")
        '' code for land ''

        WriteJSON("""Land"":")
        ' Land is always emitted with zero values, whatever the table holds.
        WriteJSON("{")
        WriteJSON("""DepreciationDetail"":")
        WriteJSON("{")
        WriteJSON("""WDVFirstDay"":" & 0 & ",")
        WriteJSON("""WDVLastDay"":" & 0)
        WriteJSON("}")
        WriteJSON("}")

        '''''''' end ''''''''      

        Dim delimbuild As String
        ' delimbuild holds the separator for the next member. It starts as "," because the Land
        ' object has just been written without a trailing comma.
        delimbuild = ","

        rs.Open("select * from ret_fassets where code = '" & sqlGlcode & "' and " & "ret_fassets.desc='Buildings'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ''''''''' for building '''''''''''''

        If rs.RecordCount = 0 Then
            rs.Close()
        Else
            rs.Close()
            WriteJSON(delimbuild & """Building"":")
            ' Clearing the separator keeps the first Rate entry inside Building free of a leading
            ' comma. It is set back to "," after each entry is written.
            delimbuild = ""

            WriteJSON("{")
            Do
                ' An aggregate query without GROUP BY always returns one row, with null sums when
                ' nothing matches. Appending "" before Val turns those nulls into 0.
                rsx.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal,sum(Ded382) as TDED382 from ret_fassets where f_deprate=" & Val(depreciationrate) & " and code = '" & sqlGlcode & "' and " & "ret_fassets.desc='Buildings'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ' rss only decides whether this rate has rows, and it supplies f_block from its
                ' first row.
                rss.Open("select f_block from ret_fassets where f_deprate=" & Val(depreciationrate) & " and code = '" & sqlGlcode & "' and " & "ret_fassets.desc='Buildings'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                Dim buildhalfval As Double

                ' A rate with no rows is skipped entirely. If buildings exist only at other rates,
                ' Building is written as an empty object.
                If rss.RecordCount > 0 Then
                    ' added for BLOCK DOA.........
                    WriteJSON(delimbuild & """Rate" & depreciationrate & """:")
                    WriteJSON("{")
                    WriteJSON("""DepreciationDetail"":")
                    WriteJSON("{")

                    WriteJSON("""WDVFirstDay"":" & Val(rsx.Fields("opBal").Value & "") & ",")
                    WriteJSON("""AdditionsGrThan180Days"":" & Val(rsx.Fields("pur1").Value & "") & ",")
                    WriteJSON("""RealizationTotalPeriod"":" & Val(rsx.Fields("sales1").Value & "") & ",")
                    ' The full-rate base is opBal + pur1 - sales1, floored at zero. For example,
                    ' 100 + 20 - 150 = -30, which is written as 0.
                    WriteJSON("""FullRateDeprAmt"":" & IIf(Val(rsx.Fields("opbal").Value & "") + Val(rsx.Fields("pur1").Value & "") - Val(rsx.Fields("sales1").Value & "") < 0, 0, Val(rsx.Fields("opbal").Value & "") + Val(rsx.Fields("pur1").Value & "") - Val(rsx.Fields("sales1").Value & "")) & ",")
                    WriteJSON("""AdditionsLessThan180Days"":" & Val(rsx.Fields("pur2").Value & "") & ",")
                    WriteJSON("""RealizationPeriodDuringYear"":" & Val(rsx.Fields("sales2").Value & "") & ",")
                    ' The half-rate base is pur2 - sales2, floored at zero.
                    buildhalfval = IIf(Val(rsx.Fields("pur2").Value & "") - Val(rsx.Fields("sales2").Value & "") < 0, 0, Val(rsx.Fields("pur2").Value & "") - Val(rsx.Fields("sales2").Value & ""))
                    ' When the full-rate base is negative, its shortfall is taken out of the
                    ' half-rate base. For example, a base of -30 with pur2 = 50 and sales2 = 0
                    ' gives 50 - 30 = 20. If the shortfall is larger than the base, the result is
                    ' held at 0.
                    If (Val(rsx.Fields("opBal").Value & "") + Val(rsx.Fields("pur1").Value & "") - Val(rsx.Fields("sales1").Value & "")) < 0 And buildhalfval > 0 Then
                        buildhalfval = buildhalfval + (Val(rsx.Fields("opBal").Value & "") + Val(rsx.Fields("pur1").Value & "") - Val(rsx.Fields("sales1").Value & ""))
                        If buildhalfval < 0 Then buildhalfval = 0
                    End If
                    WriteJSON("""HalfRateDeprAmt"":" & buildhalfval & ",")
                    WriteJSON("""DepreciationAtFullRate"":" & Val(rsx.Fields("dep1").Value & "") & ",")
                    WriteJSON("""DepreciationAtHalfRate"":" & Val(rsx.Fields("dep2").Value & "") & ",")
                    ' Addition binds tighter than &, so dep and TDED382 are added as numbers
                    ' before the comma is appended. TotalDepreciation therefore includes the
                    ' Ded382 amount, while NetAggregateDepreciation below is dep alone.
                    WriteJSON("""TotalDepreciation"":" & Val(rsx.Fields("dep").Value & "") + Val(rsx.Fields("TDed382").Value & "") & ",")
                    WriteJSON("""DepDisAllowUs38_2"":" & Val(rsx.Fields("TDed382").Value & "") & ",")
                    WriteJSON("""NetAggregateDepreciation"":" & Val(rsx.Fields("dep").Value & "") & ",")
                    WriteJSON("""ProportionateAggDepreciation"":0,")
                    WriteJSON("""ExpdrOnTrforSaleAsset"":" & Val(rsx.Fields("exps").Value & "") & ",")
                    ' Capital gain is sales1 + sales2 - opbal - pur1 - pur2 - exps. It is computed
                    ' only when the first row's f_block is true and there were sales. For example,
                    ' sales of 200 less 100, 20, 30 and 10 gives 40. The result can be negative.
                    If rss.Fields("f_block").Value = True And Val(rsx.Fields("sales1").Value & "") + Val(rsx.Fields("sales2").Value & "") > 0 Then
                        WriteJSON("""CapGainUs50"":" & Val(rsx.Fields("sales1").Value & "") + Val(rsx.Fields("sales2").Value & "") - Val(rsx.Fields("opbal").Value & "") - Val(rsx.Fields("pur1").Value & "") - Val(rsx.Fields("pur2").Value & "") - Val(rsx.Fields("exps").Value & "") & ",")
                    Else
                        WriteJSON("""CapGainUs50"":0,")
                    End If
                    ' This is the last member of DepreciationDetail, so it has no trailing comma.
                    WriteJSON("""WDVLastDay"":" & Val(rsx.Fields("clbal").Value & "") & "")
                    WriteJSON("}")

                    WriteJSON("}")

                    delimbuild = ","
                End If
                ' Both recordsets are reopened on the next pass. ADO refuses to open a recordset
                ' that is already open, so they must be closed here.
                rss.Close()
                rsx.Close()

                ' After rate 40, any other value ends the loop.
                Select Case depreciationrate
                    Case 5
                        depreciationrate = 10
                    Case 10
                        depreciationrate = 40
                    Case Else
                        Exit Do
                End Select
            Loop

            ' This closes the Building object. The comma that follows then leads the next
            ' category.
            WriteJSON("}")
            delimbuild = ","
        End If


        ' This selects every asset that is neither a building nor 'Machinery & Plant'.
        rs.Open("select * from ret_fassets where code = '" & sqlGlcode & "' and " & "(ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ''''''''''' end of bulding

        If rs.RecordCount = 0 Then
            rs.Close()
        Else
            rs.Close()
            ' Rates are visited in the order 10, 25, 20. Each rate maps to its own category below.
            depreciationrate = 10

            Do
                rsx.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(depreciationrate) & " and code = '" & sqlGlcode & "' and " & "(ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                rss.Open("select f_block from ret_fassets where f_deprate=" & Val(depreciationrate) & " and code = '" & sqlGlcode & "' and " & "(ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rss.RecordCount > 0 Then
                    ' The category key carries the separator, and each category holds exactly one
                    ' Rate entry. A rate outside 10, 25 and 20 never reaches this point, because
                    ' the loop exits first.
                    Select Case depreciationrate
                        Case 10
                            WriteJSON(delimbuild & """FurnitureFittings"":")
                            WriteJSON("{")
                        Case 25
                            WriteJSON(delimbuild & """IntangibleAssets"":")
                            WriteJSON("{")
                        Case 20
                            WriteJSON(delimbuild & """Ships"":")
                            WriteJSON("{")
                    End Select

                    '''''''' new added for block during loop'
                    ' added for BLOCK DOA.........
                    WriteJSON("""Rate" & depreciationrate & """:")
                    WriteJSON("{")
                    WriteJSON("""DepreciationDetail"":")
                    WriteJSON("{")

                    WriteJSON("""WDVFirstDay"":" & Val(rsx.Fields("opBal").Value & "") & ",")
                    WriteJSON("""AdditionsGrThan180Days"":" & Val(rsx.Fields("pur1").Value & "") & ",")
                    WriteJSON("""RealizationTotalPeriod"":" & Val(rsx.Fields("sales1").Value & "") & ",")
                    WriteJSON("""FullRateDeprAmt"":" & IIf(Val(rsx.Fields("opbal").Value & "") + Val(rsx.Fields("pur1").Value & "") - Val(rsx.Fields("sales1").Value & "") < 0, 0, Val(rsx.Fields("opbal").Value & "") + Val(rsx.Fields("pur1").Value & "") - Val(rsx.Fields("sales1").Value & "")) & ",")
                    WriteJSON("""AdditionsLessThan180Days"":" & Val(rsx.Fields("pur2").Value & "") & ",")
                    WriteJSON("""RealizationPeriodDuringYear"":" & Val(rsx.Fields("sales2").Value & "") & ",")
                    ' Unlike the Building branch, here the half-rate base is not reduced by a
                    ' negative full-rate base.
                    WriteJSON("""HalfRateDeprAmt"":" & IIf(Val(rsx.Fields("pur2").Value & "") - Val(rsx.Fields("sales2").Value & "") < 0, 0, Val(rsx.Fields("pur2").Value & "") - Val(rsx.Fields("sales2").Value & "")) & ",")
                    WriteJSON("""DepreciationAtFullRate"":" & Val(rsx.Fields("dep1").Value & "") & ",")
                    WriteJSON("""DepreciationAtHalfRate"":" & Val(rsx.Fields("dep2").Value & "") & ",")
                    ' Ded382 is not summed for these assets, so total and net depreciation are
                    ' both dep, and the disallowance is written as 0.
                    WriteJSON("""TotalDepreciation"":" & Val(rsx.Fields("dep").Value & "") & ",")
                    WriteJSON("""DepDisAllowUs38_2"":0,")
                    WriteJSON("""NetAggregateDepreciation"":" & Val(rsx.Fields("dep").Value & "") & ",")
                    WriteJSON("""ProportionateAggDepreciation"":0,")
                    WriteJSON("""ExpdrOnTrforSaleAsset"":" & Val(rsx.Fields("exps").Value & "") & ",")

                    If rss.Fields("f_block").Value = True And Val(rsx.Fields("sales1").Value & "") + Val(rsx.Fields("sales2").Value & "") > 0 Then
                        WriteJSON("""CapGainUs50"":" & Val(rsx.Fields("sales1").Value & "") + Val(rsx.Fields("sales2").Value & "") - Val(rsx.Fields("opbal").Value & "") - Val(rsx.Fields("pur1").Value & "") - Val(rsx.Fields("pur2").Value & "") - Val(rsx.Fields("exps").Value & "") & ",")
                    Else
                        WriteJSON("""CapGainUs50"":0,")
                    End If
                    WriteJSON("""WDVLastDay"":" & Val(rsx.Fields("clbal").Value & "") & "")
                    WriteJSON("}")

                    WriteJSON("}")

                    ' This closes the category object opened in the Select above.
                    WriteJSON("}")
                    delimbuild = ","
                End If
                rss.Close()
                rsx.Close()


                Select Case depreciationrate
                    Case 10
                        depreciationrate = 25
                    Case 25
                        depreciationrate = 20
                    Case Else
                        Exit Do
                End Select
            Loop
            delimbuild = ","
        End If

        ' This closes ScheduleDOA, which was opened at the start of the method.
        WriteJSON("},")

        rs = Nothing
    End Sub
End Class
