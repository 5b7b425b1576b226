' Writes the SaleofLandBuild section of a JSON document through the shared _jsonWriter and
' WriteJSON helpers, reading efile rows for the current Glcode over the con connection. LandCAP
' walks the 'Cap2014_2_Multi' rows of one txt1 type. For each row it nests the 'CAP_H_B_Multi'
' buyer rows, then the 'C_IMP_Multi' improvement rows for type "L" from 2022 on, then
' FillExDetJSONMulti's exemption block, and finally the row's own amounts. Commas are placed by
' hand, and each block ends with "}," so more properties must follow it.
Imports System.IO
Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Running total of 54F exemption amounts. It is only ever added to here, so it accumulates
    ''' over every FillExDetJSONMulti call the instance makes.
    ''' </summary>
    Dim Net54F As Double
    ''' <summary>
    ''' Returns the sum of num10 over the matching rows; for example, 1200 and -300 give 900. With
    ''' no rows it returns 0 and writes nothing.
    ''' </summary>
    Private Function LandCAP(ByVal TempType As String) As Double
        Dim Rs1 As New ADODB.Recordset
        Dim D As New ADODB.Recordset
        LandCAP = 0
        ' Client-side cursors make RecordCount report the real row count, which the emptiness
        ' checks below rely on.
        Rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        D.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode and TempType are doubled so the values stay inside the SQL
        ' string literals.
        Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_2_Multi' and txt1 = '" & Replace(TempType, "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs1.RecordCount > 0 Then
            _jsonWriter.WriteLine("""SaleofLandBuild"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""SaleofLandBuildDtls"":")
            WriteJSON("[")
            Rs1.MoveFirst()
            Do While Not Rs1.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine("""TrnsfImmblPrprty"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""TrnsfImmblPrprtyDtls"":")
                WriteJSON("[")
                ' The buyer rows are linked by num20, so an outer num20 of "7" becomes num20 =
                ' '7'. D is reused for every outer row, which is why it is closed before the next
                ' Open.
                D.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B_Multi' and num20 = '" & Val(Rs1.Fields("num20").Value & "") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If D.RecordCount > 0 Then
                    Do While Not D.EOF
                        WriteJSON("{")
                        ' Optional PANofBuyer, StateCode and CountryCode lines each end with a
                        ' comma and sit before PinCode, the only property without one. The object
                        ' stays valid whichever optional lines are skipped.
                        _jsonWriter.WriteLine("""NameOfBuyer"":""" & JsonText(D.Fields("txt1").Value & "") & """" & ",")
                        If D.Fields("txt2").Value & "" <> "" Then
                            _jsonWriter.WriteLine("""PANofBuyer"":""" & JsonText(D.Fields("txt2").Value & "") & """" & ",")
                        End If
                        _jsonWriter.WriteLine("""PercentageShare"":" & Val(D.Fields("txt3").Value & "") & ",")
                        _jsonWriter.WriteLine("""Amount"":" & Val(D.Fields("num1").Value & "") & ",")
                        _jsonWriter.WriteLine("""AddressOfProperty"":""" & JsonText(D.Fields("txtmem").Value & "") & """" & ",")
                        If Val(D.Fields("new3").Value & "") > 0 Then
                            _jsonWriter.WriteLine("""StateCode"":""" & D.Fields("new3").Value & """" & ",")
                        End If
                        If Val(D.Fields("new4").Value & "") > 0 Then
                            _jsonWriter.WriteLine("""CountryCode"":""" & D.Fields("new4").Value & """" & ",")
                        End If
                        _jsonWriter.WriteLine("""PinCode"":" & Val(D.Fields("txt4").Value & ""))
                        D.MoveNext()
                        ' Moving first and then testing EOF lets the last object close with "}"
                        ' and the others with "},".
                        If D.EOF Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If
                    Loop
                End If
                D.Close()
                WriteJSON("]")
                ' The trailing comma is needed because the row's remaining properties follow the
                ' transfer block inside the same object.
                WriteJSON("},")
                ' The first four characters of GlYear are read as a number: a value starting
                ' "2022" gives 2022, and a non-numeric start gives 0. Improvement rows are
                ' therefore written only for type "L" from 2022 on.
                If TempType = "L" And Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    D.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'C_IMP_Multi' and num20 = '" & Val(Rs1.Fields("num20").Value & "") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If D.RecordCount > 0 Then
                        _jsonWriter.WriteLine("""CostOfImprovements"":")
                        WriteJSON("{")
                        _jsonWriter.WriteLine("""CostOfImprovementsDtls"":")
                        WriteJSON("[")
                        Do While Not D.EOF
                            WriteJSON("{")
                            _jsonWriter.WriteLine("""slno"":" & Val(D.Fields("txt1").Value & "") & ",")
                            _jsonWriter.WriteLine("""ImproveCost"":" & Val(D.Fields("txt2").Value & "") & ",")
                            If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                                _jsonWriter.WriteLine("""ImproveDate"":""" & D.Fields("txt3").Value & "" & """" & ",")
                            Else
                                _jsonWriter.WriteLine("""ImproveDate"":""" & MdaDate(D.Fields("txt3").Value & "") & """,")
                            End If
                            _jsonWriter.WriteLine("""CostOfImpIndex"":" & Val(D.Fields("txt4").Value & ""))
                            D.MoveNext()
                            If D.EOF Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If
                        Loop
                        WriteJSON("]")
                        ' The comma lets the exemption block or FullConsideration follow inside
                        ' the row object.
                        WriteJSON("},")
                    End If
                    D.Close()
                End If
                ' Exemption rows for this sale are those of type 'EX_2' that share the row's
                ' num20.
                FillExDetJSONMulti(2, Val(Rs1.Fields("num20").Value & ""))
                _jsonWriter.WriteLine("""FullConsideration"":" & Val(Rs1.Fields("num1").Value & "") & ",")
                ' From 2021 on, dates are copied as stored, without reformatting. DateofPurchase
                ' is left out when blank.
                If Val(Mid(GlYear, 1, 4)) >= 2021 Then
                    _jsonWriter.WriteLine("""DateofSale"":""" & Rs1.Fields("txt5").Value & "" & """" & ",")
                    If Rs1.Fields("txt4").Value & "" <> "" Then
                        _jsonWriter.WriteLine("""DateofPurchase"":""" & Rs1.Fields("txt4").Value & "" & """" & ",")
                    End If
                End If
                _jsonWriter.WriteLine("""PropertyValuation"":" & Val(Rs1.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""FullConsideration50C"":" & Val(Rs1.Fields("num3").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2021 And TempType = "L" Then
                    _jsonWriter.WriteLine("""AquisitCost"":" & Val(Rs1.Fields("num11").Value & "") & ",")
                    If TempType = "L" Then
                        _jsonWriter.WriteLine("""AquisitCostIndex"":" & Val(Rs1.Fields("num11").Value & "") & ",")
                    End If
                Else
                    _jsonWriter.WriteLine("""AquisitCost"":" & Val(Rs1.Fields("num4").Value & "") & ",")
                    If TempType = "L" Then
                        _jsonWriter.WriteLine("""AquisitCostIndex"":" & Val(Rs1.Fields("num11").Value & "") & ",")
                    End If
                End If
                _jsonWriter.WriteLine("""ImproveCost"":" & Val(Rs1.Fields("num5").Value & "") & ",")
                _jsonWriter.WriteLine("""ExpOnTrans"":" & Val(Rs1.Fields("num6").Value & "") & ",")
                _jsonWriter.WriteLine("""TotalDedn"":" & Val(Rs1.Fields("num7").Value & "") & ",")
                _jsonWriter.WriteLine("""Balance"":" & Val(Rs1.Fields("num8").Value & "") & ",")
                If TempType = "S" Then
                    _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(Rs1.Fields("num10").Value & "") & "")
                Else
                    _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(Rs1.Fields("num10").Value & "") & "")
                End If
                ' Only num10 feeds the return value; all other amounts are written but not summed.
                LandCAP = LandCAP + Val(Rs1.Fields("num10").Value & "")
                Rs1.MoveNext()
                If Rs1.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            ' The closing comma obliges the caller to write another property after this section.
            WriteJSON("},")
        End If
        Rs1.Close()
    End Function
    ''' <summary>
    ''' Writes the ExemptionOrDednUs54 block for one sale, with amounts grouped by section code. It
    ''' adds 54F totals to Net54F, and its closing "}," expects the caller to continue with
    ''' FullConsideration.
    ''' </summary>
    Private Sub FillExDetJSONMulti(ByVal TempNO As Double, ByVal TempSNO As Double)
        Dim Tot50CA As Double
        Dim RsAMT As New ADODB.Recordset
        Tot50CA = 0
        ' Grouping by txt1 gives one row per section code with its summed amount. For example,
        ' TempNO 2 and TempSNO 5 select type 'EX_2' and num20 '5'.
        RsAMT.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "' and num20 = '" & TempSNO & "' group by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsAMT.RecordCount > 0 Then
            RsAMT.MoveFirst()
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionOrDednUs54Dtls"":")
            WriteJSON("[")
            Do While Not RsAMT.EOF
                WriteJSON("{")
                ' Section codes are upper-cased, and the same upper-cased text decides the 54F
                ' check below.
                _jsonWriter.WriteLine("""ExemptionSecCode"":""" & UCase(RsAMT.Fields("txt1").Value.ToString & "") & """,")
                _jsonWriter.WriteLine("""ExemptionAmount"":" & RsAMT.Fields("tottxt2").Value.ToString & "")
                ' For example, groups 54 = 300 and 54F = 200 give an ExemptionGrandTotal of 500
                ' and add 200 to Net54F.
                If UCase(RsAMT.Fields("txt1").Value.ToString & "") = "54F" Then
                    Net54F = Net54F + Val(RsAMT.Fields("tottxt2").Value.ToString & "")
                End If
                Tot50CA = Tot50CA + Val(RsAMT.Fields("tottxt2").Value.ToString & "")
                RsAMT.MoveNext()
                If RsAMT.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            ' The array closes with a comma because ExemptionGrandTotal follows in the same
            ' object.
            WriteJSON("],")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":" & Tot50CA & "")
            WriteJSON("},")
        ElseIf TempNO = 2 And Val(Mid(GlYear, 1, 4)) >= 2021 Then
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")
        End If
        RsAMT.Close()
        RsAMT = Nothing
    End Sub

End Class
