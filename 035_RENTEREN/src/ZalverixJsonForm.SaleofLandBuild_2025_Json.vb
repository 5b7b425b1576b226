' Writes a JSON section of sale details from the efile table. LandCAP25 reads the rows for the
' current Glcode whose txt1 matches the requested type. For each row it nests the linked buyer
' rows, and for type "L" the improvement rows, ahead of the row's own amounts. Output goes out
' line by line through _jsonWriter and WriteJSON. Commas are placed by testing EOF after each
' MoveNext, so the order of writes decides whether the JSON is valid. JsonText escapes free text,
' and the gain totals return to the caller through the function result and
' VAR_LTCG_BE/VAR_LTCG_AF.
Imports System.Data.OleDb
Imports System.IO

Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Receives the raw JSON lines written by LandCAP25, so it must be open before that method
    ''' runs.
    ''' </summary>
    Private _jsonWriter As StreamWriter

#Region "Landcap 2014_2 Multi"
    ''' <summary>
    ''' Writes one SaleofLandBuild object for rows of type Cap2014_2_Multi whose txt1 equals
    ''' TempType, and returns the sum of their num10 values. With no matching rows it writes nothing
    ''' and returns 0. "L" adds improvements, indexed cost, excess-tax figures and a totals block,
    ''' while "S" adds ImproveCost, DeductionUs54B and STCGonImmvblPrprty instead.
    ''' </summary>
    Private Function LandCAP25(ByVal TempType As String) As Double
        ' Reset first, so a call that finds no rows or uses a type other than "L" leaves both
        ' totals at 0 rather than keeping an earlier call's values.
        VAR_LTCG_BE = 0
        VAR_LTCG_AF = 0

        Dim TempAmt = 0.0
        Dim TempAmtBE = 0.0
        Dim TempAmtAF = 0.0
        ' For "L" rows only, adds up the positive gap txt11 minus txt12 from each row.
        Dim TempExcess = 0.0
        ' Sums num10 over every row of any type and becomes the return value, so it always ends
        ' equal to TempAmt.
        Dim TempSTCG = 0.0
        Dim Rs, Rs1 As New ADODB.Recordset
        ' A client-side cursor lets RecordCount report the real row count, which the check
        ' below depends on.
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Quotes in Glcode and TempType are doubled so the values stay inside their SQL string
        ' literals.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_2_Multi' and txt1 = '" & Replace(TempType, "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            _jsonWriter.WriteLine("""SaleofLandBuild"":")
            WriteJSON("{")

            _jsonWriter.WriteLine("""SaleofLandBuildDtls"":")

            WriteJSON("[")

            Rs.MoveFirst()
            While Not Rs.EOF

                WriteJSON("{")
                _jsonWriter.WriteLine("""TrnsfImmblPrprty"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""TrnsfImmblPrprtyDtls"":")
                WriteJSON("[")
                ' Rs1 is reused for each child query, so every Open is paired with a Close before
                ' the next one. The parent's num20, passed through Val, links the buyer rows to
                ' this sale.
                Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B_Multi' and num20 = '" & Val(Rs.Fields("num20").Value & "") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If Rs1.RecordCount > 0 Then
                    While Not Rs1.EOF
                        WriteJSON("{")
                        ' Name and address are free text, so they go through JsonText before being
                        ' placed in quotes.
                        _jsonWriter.WriteLine("""NameOfBuyer"":""" & JsonText(Rs1.Fields("txt1").Value) & """" & ",")
                        If Rs1.Fields("txt2").Value & "" <> "" Then
                            _jsonWriter.WriteLine("""PANofBuyer"":""" & Rs1.Fields("txt2").Value & """" & ",")
                        End If
                        ' Val turns blank or non-numeric text into 0, so PercentageShare, Amount
                        ' and PinCode are always written as bare numbers.
                        _jsonWriter.WriteLine("""PercentageShare"":" & Val(Rs1.Fields("txt3").Value & "") & ",")
                        _jsonWriter.WriteLine("""Amount"":" & Val(Rs1.Fields("num1").Value & "") & ",")
                        _jsonWriter.WriteLine("""AddressOfProperty"":""" & JsonText(Rs1.Fields("txtmem").Value) & """" & ",")
                        ' StateCode and CountryCode are written only when their value is above 0.
                        ' PinCode has no trailing comma because it is always the last member of a
                        ' buyer object.
                        If Val(Rs1.Fields("new3").Value & "") > 0 Then
                            _jsonWriter.WriteLine("""StateCode"":""" & Rs1.Fields("new3").Value & """" & ",")
                        End If
                        If Val(Rs1.Fields("new4").Value & "") > 0 Then
                            _jsonWriter.WriteLine("""CountryCode"":""" & Rs1.Fields("new4").Value & """" & ",")
                        End If
                        _jsonWriter.WriteLine("""PinCode"":" & Val(Rs1.Fields("txt4").Value & ""))

                        Rs1.MoveNext()


                        ' Stepping forward before this test shows whether the buyer just written
                        ' was the last one, which decides whether its object is followed by a
                        ' comma.
                        If Rs1.EOF = True Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If
                    End While
                End If
                Rs1.Close()
                WriteJSON("]")
                ' This comma is always needed because FullConsideration and the members after it
                ' follow in every case.
                WriteJSON("},")
                Dim TotalImpCost = 0.0
                Dim TotalIndexCost = 0.0
                If TempType = "L" Then
                    Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'C_IMP_Multi' and num20 = '" & Val(Rs.Fields("num20").Value & "") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If Rs1.RecordCount > 0 Then
                        _jsonWriter.WriteLine("""CostOfImprovements"":")
                        WriteJSON("{")
                        _jsonWriter.WriteLine("""CostOfImprovementsDtls"":")
                        WriteJSON("[")
                        While Not Rs1.EOF
                            WriteJSON("{")
                            _jsonWriter.WriteLine("""slno"":" & Val(Rs1.Fields("txt1").Value & "") & ",")
                            _jsonWriter.WriteLine("""ImproveCost"":" & Val(Rs1.Fields("txt2").Value & "") & ",")
                            _jsonWriter.WriteLine("""ImproveDate"":""" & Rs1.Fields("txt3").Value & "" & """" & ",")
                            _jsonWriter.WriteLine("""CostOfImpIndex"":" & Val(Rs1.Fields("txt4").Value & ""))
                            ' Totals use the same Val-parsed text that was written, so costs
                            ' 100000 and 50000 give TotalImprovecost 150000.
                            TotalImpCost = TotalImpCost + Val(Rs1.Fields("txt2").Value & "")
                            TotalIndexCost = TotalIndexCost + Val(Rs1.Fields("txt4").Value & "")

                            Rs1.MoveNext()

                            If Rs1.EOF = True Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If
                        End While
                        WriteJSON("],")
                        _jsonWriter.WriteLine("""TotalImprovecost"":" & TotalImpCost & ",")
                        _jsonWriter.WriteLine("""TotalindexImprovecost"":" & TotalIndexCost & "")

                        WriteJSON("},")

                    End If
                    Rs1.Close()
                End If
                If TempType = "L" Then
                    ' Placed between the improvements and FullConsideration so that whatever it
                    ' emits lands inside this sale's object.
                    FillExDetJSONMulti(2, Val(Rs.Fields("num20").Value & ""))
                End If
                _jsonWriter.WriteLine("""FullConsideration"":" & Val(Rs.Fields("num1").Value & "") & ",")

                _jsonWriter.WriteLine("""DateofSale"":""" & Rs.Fields("txt5").Value & "" & """" & ",")
                If Rs.Fields("txt4").Value & "" <> "" Then
                    _jsonWriter.WriteLine("""DateofPurchase"":""" & Rs.Fields("txt4").Value & "" & """" & ",")
                End If
                _jsonWriter.WriteLine("""PropertyValuation"":" & Val(Rs.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""FullConsideration50C"":" & Val(Rs.Fields("num3").Value & "") & ",")

                _jsonWriter.WriteLine("""AquisitCost"":" & Val(Rs.Fields("num4").Value & "") & ",")

                If TempType = "L" Then
                    _jsonWriter.WriteLine("""AquisitCostIndex"":" & Val(Rs.Fields("num11").Value & "") & ",")
                End If
                If TempType = "S" Then
                    _jsonWriter.WriteLine("""ImproveCost"":" & Val(Rs.Fields("num5").Value & "") & ",")
                End If


                _jsonWriter.WriteLine("""ExpOnTrans"":" & Val(Rs.Fields("num6").Value & "") & ",")

                _jsonWriter.WriteLine("""TotalDedn"":" & Val(Rs.Fields("num7").Value & "") & ",")
                _jsonWriter.WriteLine("""Balance"":" & Val(Rs.Fields("num8").Value & "") & ",")
                If TempType = "S" Then
                    _jsonWriter.WriteLine("""DeductionUs54B"":" & Val(Rs.Fields("num9").Value & "") & ",")
                    _jsonWriter.WriteLine("""STCGonImmvblPrprty"":" & Val(Rs.Fields("num10").Value & "") & ",")
                Else

                End If
                If TempType = "L" Then
                    _jsonWriter.WriteLine("""TotalDednForEiB"":" & Val(Rs.Fields("txt7").Value & "") & ",")
                    _jsonWriter.WriteLine("""BalanceForEiB"":" & Val(Rs.Fields("txt8").Value & "") & ",")
                    _jsonWriter.WriteLine("""TaxSec1121aiiB"":" & Val(Rs.Fields("txt11").Value & "") & ",")
                    _jsonWriter.WriteLine("""TaxSec1121a"":" & Val(Rs.Fields("txt12").Value & "") & ",")
                    ' Example: txt11 = 5000 and txt12 = 3000 write an excess of 2000 and add 2000
                    ' to TempExcess. If txt11 is not greater than txt12, the value 0 is written
                    ' instead.
                    If Val(Rs.Fields("txt11").Value & "") > Val(Rs.Fields("txt12").Value & "") Then
                        _jsonWriter.WriteLine("""ExcessAmtSec1121a"":" & Val(Rs.Fields("txt11").Value & "") - Val(Rs.Fields("txt12").Value & "") & ",")
                        TempExcess = TempExcess + Val(Rs.Fields("txt11").Value & "") - Val(Rs.Fields("txt12").Value & "")
                    Else
                        _jsonWriter.WriteLine("""ExcessAmtSec1121a"":0,")
                    End If
                End If
                If TempType = "S" Then
                    ' Each branch writes the object's last member without a trailing comma:
                    ' CapgainonAssets for "S" and CapgainonAssets_1ea otherwise.
                    _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(Rs.Fields("num10").Value & "") & "")
                Else
                    _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(Rs.Fields("num10").Value & "") & ",")
                    ' txt8 minus num9, floored at 0. For example, 10000 and 4000 give 6000, while
                    ' 4000 and 10000 give 0.
                    _jsonWriter.WriteLine("""CapgainonAssets_1ea"":" & IIf(Val(Rs.Fields("txt8").Value & "") - Val(Rs.Fields("num9").Value & "") > 0, Val(Rs.Fields("txt8").Value & "") - Val(Rs.Fields("num9").Value & ""), "0") & "")
                End If
                ' Only TXT6 equal to "AF" counts toward the AF total. Any other value, blank
                ' included, goes to BE.
                If Rs.Fields("TXT6").Value & "" = "AF" Then
                    TempAmtAF = TempAmtAF + Val(Rs.Fields("num10").Value & "")
                Else
                    TempAmtBE = TempAmtBE + Val(Rs.Fields("num10").Value & "")
                End If
                TempAmt = TempAmt + Val(Rs.Fields("num10").Value & "")
                TempSTCG = TempSTCG + Val(Rs.Fields("num10").Value & "")
                Rs.MoveNext()

                ' The same last-row test as for buyers decides whether this sale's object is
                ' followed by a comma.
                If Rs.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            End While
            WriteJSON("]")
            If TempType = "L" Then
                ' Starts with a comma because the array above was closed with a bare "]". For
                ' other types the "}," below follows the array directly.
                _jsonWriter.WriteLine("," & """TotalLTCGImmblPrprty"":" & TempAmt & ",")
                _jsonWriter.WriteLine("""TotalLTCGImmblPrprtyBE"":" & TempAmtBE & ",")
                _jsonWriter.WriteLine("""TotalLTCGImmblPrprtyAE"":" & TempAmtAF & ",")
                _jsonWriter.WriteLine("""TotalExcessTax"":" & TempExcess & "")

                ' Only "L" sets these totals. Other types leave them at the 0 set on entry.
                VAR_LTCG_BE = TempAmtBE
                VAR_LTCG_AF = TempAmtAF
            End If
            ' The section closes with a trailing comma, so whatever is written next becomes a
            ' sibling member in the enclosing object.
            WriteJSON("},")
        End If

        ' Rs is closed whether or not any rows were found, and Rs1 is already closed inside the
        ' loop.
        Rs.Close()
        Return TempSTCG
    End Function

    Private Function JsonText(ByVal Value As Object) As String
        ' Backslashes are escaped first so the backslashes added by later replacements are not
        ' doubled. For example, a"b becomes a\"b, and a line break becomes \r\n.
        Return (Value & "").Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")
    End Function

    ' Reads a field of the recordset's row as a number; with no row (EOF) it is 0.
    Private Function RowFieldVal(ByVal Rs As ADODB.Recordset, ByVal FieldName As String) As Double
        If Rs.EOF Then Return 0
        Return Val(Rs.Fields(FieldName).Value & "")
    End Function

#End Region

End Class
