' Writes the "ScheduleDOA" part of a JSON document for the current Glcode. It reads ret_fassets
' through the shared ADODB connection con and hands each text piece to WriteJSON in output order.
' A first query decides whether anything is written at all. After that come a Land object with
' zero values, a Building object with one entry per depreciation rate, and then, for rows that are
' neither Buildings nor Machinery & Plant, one object per rate. Each rate entry uses one summing
' query for the amounts and a second query that checks for matching rows and reads the block flag.
' The separator variable supplies the commas between sibling objects, so the order of WriteJSON
' calls must stay as it is.
Imports ADODB

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes nothing when the code has no rows other than Machinery &amp; Plant. Otherwise it
    ''' writes the ScheduleDOA key and its object, ending with "}," so a caller is expected to write
    ''' another key after it.
    ''' </summary>
    Private Sub DOAJSON()
        Dim rs As New Recordset
        ' A client-side cursor makes RecordCount return the real number of rows rather than -1,
        ' and every branch below depends on that count.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim rs1 As New Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsb As New Recordset
        rsb.CursorLocation = CursorLocationEnum.adUseClient
        ' Holds the current depreciation rate in percent. The same value filters the queries and
        ' builds the "RateNN" key.
        Dim valCounter As Double


        ' Doubling single quotes keeps Glcode inside its SQL string literal.
        rs.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc<>'Machinery & Plant'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 0 Then
            rs.Close()
            Exit Sub
        Else
            rs.Close()
            valCounter = 5
            WriteJSON("""ScheduleDOA"":")
            WriteJSON("{")
            ' Land is always written with zero values. It does not depend on any table data.
            WriteJSON("""Land"":")
            WriteJSON("{")
            WriteJSON("""DepreciationDetail"":")
            WriteJSON("{")
            WriteJSON("""WDVFirstDay"":0,")
            WriteJSON("""WDVLastDay"":0")
            WriteJSON("}")
            WriteJSON("}")

            ' Starts as a comma because Land has already been written, so the next sibling needs a
            ' leading comma.
            Dim separator As String = ","

            rs.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Buildings'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount = 0 Then
                rs.Close()
            Else

                rs.Close()

                WriteJSON(separator & """Building"":")
                ' Cleared so that the first Rate entry inside Building has no leading comma.
                separator = ""

                WriteJSON("{")

                ' Visits the Building rates 5, 10 and 40 in that order. The Select at the end of
                ' the loop moves to the next rate or leaves the loop.
                Do While True
                    ' When no rows match the rate, each SUM returns Null. Appending "" turns Null
                    ' into an empty string, and Val then gives 0.
                    rs1.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(valCounter) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Buildings'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    ' Used only to check whether rows exist for this rate and, at the f_block
                    ' test, to read the flag from the first returned row.
                    rsb.Open("select f_block from ret_fassets where f_deprate=" & Val(valCounter) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Buildings'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rsb.RecordCount > 0 Then
                        ' For example, valCounter 10 produces the key "Rate10".
                        WriteJSON(separator & """Rate" & CStr(valCounter) & """:")
                        WriteJSON("{")

                        WriteJSON("""DepreciationDetail"":")
                        WriteJSON("{")
                        WriteJSON("""WDVFirstDay"":" & Val(rs1.Fields("opBal").Value & "") & ",")
                        WriteJSON("""AdditionsGrThan180Days"":" & Val(rs1.Fields("pur1").Value & "") & ",")
                        WriteJSON("""RealizationTotalPeriod"":" & Val(rs1.Fields("sales1").Value & "") & ",")
                        ' The full-rate base is opbal + pur1 - sales1, with a floor of 0. For
                        ' example, 100 + 20 - 150 = -30 is written as 0.
                        WriteJSON("""FullRateDeprAmt""" & ":" & IIf(Val(rs1.Fields("opbal").Value & "") + Val(rs1.Fields("pur1").Value & "") - Val(rs1.Fields("sales1").Value & "") < 0, 0, Val(rs1.Fields("opbal").Value & "") + Val(rs1.Fields("pur1").Value & "") - Val(rs1.Fields("sales1").Value & "")) & ",")
                        WriteJSON("""AdditionsLessThan180Days"":" & Val(rs1.Fields("pur2").Value & "") & ",")
                        WriteJSON("""RealizationPeriodDuringYear"":" & Val(rs1.Fields("sales2").Value & "") & ",")
                        ' When the full-rate base is negative and the half-rate net additions are
                        ' positive, the negative part is set against the half-rate base. For
                        ' example, opbal 100, pur1 0, sales1 130 gives -30. With pur2 50 and
                        ' sales2 0, the result is -30 + 50 = 20, so HalfRateDeprAmt is 20.
                        If Val(rs1.Fields("opbal").Value & "") + Val(rs1.Fields("pur1").Value & "") - Val(rs1.Fields("sales1").Value & "") < 0 And Val(rs1.Fields("pur2").Value & "") - Val(rs1.Fields("sales2").Value & "") > 0 Then
                            If Val(rs1.Fields("opbal").Value & "") + Val(rs1.Fields("pur1").Value & "") - Val(rs1.Fields("sales1").Value & "") + (Val(rs1.Fields("pur2").Value & "") - Val(rs1.Fields("sales2").Value & "")) > 0 Then
                                ' In VB, + and - bind tighter than &, so the sum is computed
                                ' before it is joined to the key text.
                                WriteJSON("""HalfRateDeprAmt"":" & Val(rs1.Fields("opbal").Value & "") + Val(rs1.Fields("pur1").Value & "") - Val(rs1.Fields("sales1").Value & "") + (Val(rs1.Fields("pur2").Value & "") - Val(rs1.Fields("sales2").Value & "")) & ",")
                            Else
                                WriteJSON("""HalfRateDeprAmt""" & ":" & IIf(Val(rs1.Fields("pur2").Value & "") - Val(rs1.Fields("sales2").Value & "") < 0, 0, Val(rs1.Fields("pur2").Value & "") - Val(rs1.Fields("sales2").Value & "")) & ",")
                            End If
                        Else
                            ' In the normal case the half-rate base is pur2 - sales2, with a floor
                            ' of 0.
                            WriteJSON("""HalfRateDeprAmt""" & ":" & IIf(Val(rs1.Fields("pur2").Value & "") - Val(rs1.Fields("sales2").Value & "") < 0, 0, Val(rs1.Fields("pur2").Value & "") - Val(rs1.Fields("sales2").Value & "")) & ",")
                        End If
                        WriteJSON("""DepreciationAtFullRate"":" & Val(rs1.Fields("dep1").Value & "") & ",")
                        WriteJSON("""DepreciationAtHalfRate"":" & Val(rs1.Fields("dep2").Value & "") & ",")
                        WriteJSON("""TotalDepreciation"":" & Val(rs1.Fields("dep").Value & "") & ",")
                        WriteJSON("""DepDisAllowUs38_2"":0,")
                        ' Uses the same summed dep as TotalDepreciation, because the disallowance
                        ' above is written as a fixed 0.
                        WriteJSON("""NetAggregateDepreciation"":" & Val(rs1.Fields("dep").Value & "") & ",")
                        WriteJSON("""ProportionateAggDepreciation"":0,")
                        WriteJSON("""ExpdrOnTrforSaleAsset"":" & Val(rs1.Fields("exps").Value & "") & ",")
                        ' The block flag comes only from the first row that rsb returns for this
                        ' rate.
                        If rsb.Fields("f_block").Value = True Then
                            ' The capital gain is total sales minus opening balance, all purchases
                            ' and transfer expenses, and it can be negative. For example, sales
                            ' 200, opbal 150, no purchases and exps 10 give 40.
                            WriteJSON("""CapGainUs50"":" & Val(rs1.Fields("sales1").Value & "") + Val(rs1.Fields("sales2").Value & "") - Val(rs1.Fields("opbal").Value & "") - Val(rs1.Fields("pur1").Value & "") - Val(rs1.Fields("pur2").Value & "") - Val(rs1.Fields("exps").Value & "") & ",")
                        Else
                            WriteJSON("""CapGainUs50"":0,")
                        End If

                        ' This is the last key of the object, so it has no trailing comma.
                        WriteJSON("""WDVLastDay"":" & Val(rs1.Fields("clbal").Value & "") & "")
                        WriteJSON("}")
                        WriteJSON("}")

                        ' Any later Rate entry inside Building now gets a leading comma.
                        separator = ","

                    End If
                    ' Both recordsets are closed on every pass so they can be reopened with the
                    ' next rate's query.
                    rsb.Close()
                    rs1.Close()



                    ' Moves the rate from 5 to 10 to 40. After 40 the loop ends.
                    Select Case valCounter
                        Case 5
                            valCounter = 10
                        Case 10
                            valCounter = 40
                        Case Else
                            Exit Do
                    End Select
                Loop

                ' Closes the Building object. The separator goes back to a comma for the next
                ' sibling.
                WriteJSON("}")
                separator = ","
            End If


            ' Checks for assets that are neither Buildings nor Machinery & Plant before that
            ' section is written.
            rs.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount = 0 Then
                rs.Close()
            Else
                rs.Close()

                ' This section visits the rates 10, 25 and 20, in that order.
                valCounter = 10
                Do While True
                    rs1.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(valCounter) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    rsb.Open("select f_block from ret_fassets where f_deprate=" & Val(valCounter) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rsb.RecordCount > 0 Then
                        ' Each rate has its own parent object: 10 is FurnitureFittings, 25 is
                        ' IntangibleAssets and 20 is Ships. That is why every entry here closes
                        ' three braces.
                        Select Case valCounter
                            Case 10
                                WriteJSON(separator & """FurnitureFittings"":")
                                WriteJSON("{")
                            Case 25
                                WriteJSON(separator & """IntangibleAssets"":")
                                WriteJSON("{")
                            Case 20
                                WriteJSON(separator & """Ships"":")
                                WriteJSON("{")
                        End Select

                        ' No separator is needed here, because the Rate key is the first member of
                        ' the wrapper just opened.
                        WriteJSON("""Rate" & CStr(valCounter) & """:")
                        WriteJSON("{")

                        WriteJSON("""DepreciationDetail"":")
                        WriteJSON("{")
                        WriteJSON("""WDVFirstDay"":" & Val(rs1.Fields("opBal").Value & "") & ",")
                        WriteJSON("""AdditionsGrThan180Days"":" & Val(rs1.Fields("pur1").Value & "") & ",")
                        WriteJSON("""RealizationTotalPeriod"":" & Val(rs1.Fields("sales1").Value & "") & ",")
                        WriteJSON("""FullRateDeprAmt""" & ":" & IIf(Val(rs1.Fields("opbal").Value & "") + Val(rs1.Fields("pur1").Value & "") - Val(rs1.Fields("sales1").Value & "") < 0, 0, Val(rs1.Fields("opbal").Value & "") + Val(rs1.Fields("pur1").Value & "") - Val(rs1.Fields("sales1").Value & "")) & ",")
                        WriteJSON("""AdditionsLessThan180Days"":" & Val(rs1.Fields("pur2").Value & "") & ",")
                        WriteJSON("""RealizationPeriodDuringYear"":" & Val(rs1.Fields("sales2").Value & "") & ",")
                        ' Unlike Building, this section does not carry a negative full-rate base
                        ' into the half-rate base.
                        WriteJSON("""HalfRateDeprAmt""" & ":" & IIf(Val(rs1.Fields("pur2").Value & "") - Val(rs1.Fields("sales2").Value & "") < 0, 0, Val(rs1.Fields("pur2").Value & "") - Val(rs1.Fields("sales2").Value & "")) & ",")
                        WriteJSON("""DepreciationAtFullRate"":" & Val(rs1.Fields("dep1").Value & "") & ",")
                        WriteJSON("""DepreciationAtHalfRate"":" & Val(rs1.Fields("dep2").Value & "") & ",")
                        WriteJSON("""TotalDepreciation"":" & Val(rs1.Fields("dep").Value & "") & ",")
                        WriteJSON("""DepDisAllowUs38_2"":0,")
                        WriteJSON("""NetAggregateDepreciation"":" & Val(rs1.Fields("dep").Value & "") & ",")
                        WriteJSON("""ProportionateAggDepreciation"":0,")
                        WriteJSON("""ExpdrOnTrforSaleAsset"":" & Val(rs1.Fields("exps").Value & "") & ",")
                        If rsb.Fields("f_block").Value = True Then
                            WriteJSON("""CapGainUs50"":" & Val(rs1.Fields("sales1").Value & "") + Val(rs1.Fields("sales2").Value & "") - Val(rs1.Fields("opbal").Value & "") - Val(rs1.Fields("pur1").Value & "") - Val(rs1.Fields("pur2").Value & "") - Val(rs1.Fields("exps").Value & "") & ",")
                        Else
                            WriteJSON("""CapGainUs50"":0,")
                        End If

                        WriteJSON("""WDVLastDay"":" & Val(rs1.Fields("clbal").Value & "") & "")
                        WriteJSON("}")
                        WriteJSON("}")
                        ' This third brace closes the wrapper object opened in the rate Select
                        ' above.
                        WriteJSON("}")
                        separator = ","
                    End If
                    rsb.Close()
                    rs1.Close()

                    ' Moves the rate from 10 to 25 to 20. After 20 the loop ends.
                    Select Case valCounter
                        Case 10
                            valCounter = 25
                        Case 25
                            valCounter = 20
                        Case Else
                            Exit Do
                    End Select
                Loop
                separator = ","

            End If
            ' Closes the ScheduleDOA object. The trailing comma assumes more keys follow in the
            ' same JSON object.
            WriteJSON("},")

        End If
        ' Releases the reference. rs was already closed in every branch above.
        rs = Nothing
    End Sub
End Class
