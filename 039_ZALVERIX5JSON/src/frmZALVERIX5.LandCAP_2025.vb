' Builds the JSON block for sales of land or buildings from rows of the efile table and returns
' the total capital gain on them. For each sale record of the requested type, it writes the
' buyers, then the cost of improvements for the "L" type, then the sale amounts, nesting the
' objects by hand. Running sums are kept in local variables and, for the "L" type, copied into
' VAR_LTCG_BE and VAR_LTCG_AF. The shared _jsonWriter must be open before the method runs, and the
' caller writes whatever comes after the trailing "}," this block leaves.
Imports System.Drawing.Drawing2D
Imports ADODB

Imports System.Math
Imports System.IO
Imports System.Security.Cryptography
Partial Public Class frmZALVERIX5
    Inherits Form

    ''' <summary>
    ''' Output stream for the generated JSON. It is used without a null check, so it must be
    ''' assigned before LandCAP25 finds any rows.
    ''' </summary>
    Private _jsonWriter As StreamWriter

    ''' <summary>
    ''' TempType picks the record set ("L" or "S") through txt1 and switches the fields written. The
    ''' result is the sum of num10 over every matching row, or 0 when none match.
    ''' </summary>
    Private Function LandCAP25(TempType As String) As Double
        'Used in Computation of Total Capital Gains
        VAR_LTCG_BE = 0
        VAR_LTCG_AF = 0
        Dim LTCG_BE As Double = 0
        Dim LTCG_AF As Double = 0
        Dim t1 As Double = 0
        Dim t2 As Double = 0
        Dim TAC As Double = 0
        Dim rsimm As ADODB.Recordset = New ADODB.Recordset
        rsimm.CursorLocation = CursorLocationEnum.adUseClient
        Dim rstemp As ADODB.Recordset = New ADODB.Recordset
        rstemp.CursorLocation = CursorLocationEnum.adUseClient

        ' Single quotes in the code and the type are doubled so the values stay inside the SQL
        ' literals.
        rsimm.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_2_Multi' and txt1 = '" & Replace(TempType, "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsimm.RecordCount > 0 Then


            ' The whole SaleofLandBuild object is written only when at least one sale row exists.
            ' Otherwise nothing is emitted and 0 is returned.
            _jsonWriter.WriteLine("""SaleofLandBuild"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""SaleofLandBuildDtls"":")
            WriteJSON("[")

            rsimm.MoveFirst()
            Do While Not rsimm.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine("""TrnsfImmblPrprty"":")
                WriteJSON("{")

                _jsonWriter.WriteLine("""TrnsfImmblPrprtyDtls"":")
                WriteJSON("[")
                ' Buyers are linked to the sale through num20. rstemp is reused for each sale, so
                ' it is closed after each use before the next Open.
                rstemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B_Multi' and num20 = '" & Val(rsimm!num20 & "") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rstemp.RecordCount > 0 Then
                    Do While Not rstemp.EOF
                        WriteJSON("{")

                        _jsonWriter.WriteLine("""NameOfBuyer"":""" & JsonText(rstemp!txt1 & "") & """" & ",")
                        ' The PAN is written only when the text is not empty. "& """ turns a
                        ' DBNull field into an empty string.
                        If rstemp!txt2 & "" <> "" Then _jsonWriter.WriteLine("""PANofBuyer"":""" & JsonText(rstemp!txt2 & "") & """" & ",")
                        _jsonWriter.WriteLine("""PercentageShare"":" & Val(rstemp!txt3 & "") & ",")
                        _jsonWriter.WriteLine("""Amount"":" & Val(rstemp!num1 & "") & ",")

                        _jsonWriter.WriteLine("""AddressOfProperty"":""" & JsonText(rstemp!txtmem & "") & """" & ",")
                        ' State and country codes are written only when their Val is above 0, and
                        ' as raw text without JsonText.
                        If Val(rstemp!new3 & "") > 0 Then _jsonWriter.WriteLine("""StateCode"":""" & rstemp!new3 & """" & ",")
                        If Val(rstemp!new4 & "") > 0 Then _jsonWriter.WriteLine("""CountryCode"":""" & rstemp!new4 & """" & ",")
                        ' PinCode is the last buyer field, so it has no trailing comma. The comma
                        ' between buyer objects is decided after MoveNext.
                        _jsonWriter.WriteLine("""PinCode"":" & Val(rstemp!txt4 & ""))
                        rstemp.MoveNext()
                        If rstemp.EOF = True Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If
                    Loop
                End If
                rstemp.Close()
                WriteJSON("]")
                ' The object is closed with a comma because more fields of the same sale follow.
                WriteJSON("},")
                Dim TotImp As Double = 0
                Dim TotIndImp As Double = 0
                If TempType = "L" Then
                    ' Improvement costs are read only for "L" sales, so this Close sits inside the
                    ' same branch as its Open.
                    rstemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'C_IMP_Multi' and num20 = '" & Val(rsimm!num20 & "") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rstemp.RecordCount > 0 Then
                        _jsonWriter.WriteLine("""CostOfImprovements"":")
                        WriteJSON("{")
                        _jsonWriter.WriteLine("""CostOfImprovementsDtls"":")
                        WriteJSON("[")

                        Do While Not rstemp.EOF
                            WriteJSON("{")

                            _jsonWriter.WriteLine("""slno"":" & Val(rstemp!txt1 & "") & ",")
                            _jsonWriter.WriteLine("""ImproveCost"":" & Val(rstemp!txt2 & "") & ",")
                            _jsonWriter.WriteLine("""ImproveDate"":""" & rstemp!txt3 & "" & """" & ",")
                            _jsonWriter.WriteLine("""CostOfImpIndex"":" & Val(rstemp!txt4 & ""))
                            ' The totals add the Val of each text, as the detail lines also
                            ' write it.
                            TotImp += Val(rstemp!txt2 & "")
                            TotIndImp += Val(rstemp!txt4 & "")
                            rstemp.MoveNext()
                            If rstemp.EOF = True Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If
                        Loop
                        ' This is "]," because the two totals follow inside the same object.
                        WriteJSON("],")
                        _jsonWriter.WriteLine("""TotalImprovecost"":" & TotImp & ",")
                        _jsonWriter.WriteLine("""TotalindexImprovecost"":" & TotIndImp & "")
                        WriteJSON("},")
                    End If
                    rstemp.Close()
                End If

                ' This is called with the sale's num20, so its output falls between the
                ' improvements block and FullConsideration.
                If TempType = "L" Then FillExDetJSONMulti(2, Val(rsimm!num20 & ""))

                _jsonWriter.WriteLine("""FullConsideration"":" & Val(rsimm!num1 & "") & ",")
                _jsonWriter.WriteLine("""DateofSale"":""" & rsimm!txt5 & "" & """" & ",")
                If rsimm!txt4 & "" <> "" Then _jsonWriter.WriteLine("""DateofPurchase"":""" & rsimm!txt4 & "" & """" & ",")

                _jsonWriter.WriteLine("""PropertyValuation"":" & Val(rsimm!num2 & "") & ",")
                _jsonWriter.WriteLine("""FullConsideration50C"":" & Val(rsimm!num3 & "") & ",")
                _jsonWriter.WriteLine("""AquisitCost"":" & Val(rsimm!num4 & "") & ",")
                If TempType = "L" Then _jsonWriter.WriteLine("""AquisitCostIndex"":" & Val(rsimm!num11 & "") & ",")
                If TempType = "S" Then _jsonWriter.WriteLine("""ImproveCost"":" & Val(rsimm!num5 & "") & ",")
                _jsonWriter.WriteLine("""ExpOnTrans"":" & Val(rsimm!num6 & "") & ",")
                _jsonWriter.WriteLine("""TotalDedn"":" & Val(rsimm!num7 & "") & ",")
                _jsonWriter.WriteLine("""Balance"":" & Val(rsimm!num8 & "") & ",")
                ' For "S", CapgainonAssets ends the sale object without a trailing comma.
                If TempType = "S" Then
                    _jsonWriter.WriteLine("""DeductionUs54B"":" & Val(rsimm!num9 & "") & ",")
                    _jsonWriter.WriteLine("""STCGonImmvblPrprty"":" & Val(rsimm!num10 & "") & ",")
                    _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rsimm!num10 & "") & "")
                Else
                End If
                If TempType = "L" Then


                    If Val(rsimm!txt11 & "") > Val(rsimm!txt12 & "") Then
                        t2 = t2 + Val(rsimm!txt11 & "") - Val(rsimm!txt12 & "")
                    Else

                    End If
                    If TempType = "S" Then
                        _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rsimm!num10 & "") & "")
                    Else
                        _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rsimm!num10 & "") & "")
                    End If

                    ' A TXT6 of "AF" counts the gain as AF, and any other value counts it as BE.
                    ' For example, gains of 100 (AF) and 50 (BE) give LTCG_AF = 100, LTCG_BE = 50
                    ' and t1 = 150.
                    If rsimm!TXT6 & "" = "AF" Then
                        LTCG_AF += Val(rsimm!num10 & "")
                    Else
                        LTCG_BE += Val(rsimm!num10 & "")
                    End If
                    t1 += Val(rsimm!num10 & "")
                End If
                ' TAC adds num10 for both types, so it is the method's return value whether or not
                ' the LTCG totals are written.
                TAC += Val(rsimm!num10 & "")
                rsimm.MoveNext()

                ' The last sale closes with "}" and the others with "},", which keeps the array
                ' valid.
                If rsimm.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            If TempType = "L" Then
                ' The leading comma makes up for the bare "]" above, so "S" output ends the array
                ' cleanly.
                _jsonWriter.WriteLine(",""TotalLTCGImmblPrprty"":" & t1 & ",")
                _jsonWriter.WriteLine("""TotalLTCGImmblPrprtyBE"":" & LTCG_BE & ",")
                _jsonWriter.WriteLine("""TotalLTCGImmblPrprtyAE"":" & LTCG_AF & "")
                VAR_LTCG_BE = LTCG_BE
                VAR_LTCG_AF = LTCG_AF

            End If
            ' The closing "}," assumes the caller writes another member after this block.
            WriteJSON("},")

        End If
        ' The recordset is closed whether or not any rows were found.
        rsimm.Close()

        Return TAC
    End Function

End Class
