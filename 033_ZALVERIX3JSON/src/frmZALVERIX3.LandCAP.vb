' Writes the sale-of-land-or-building section of a JSON document to the shared writer Jsw, reading
' rows for the current Glcode from the efile table through Connection2. Each Cap2014_2_Multi row
' whose txt1 equals the requested type becomes one array element. Buyer rows (CAP_H_B_Multi) and,
' for type "L", improvement rows (C_IMP_Multi) are linked to their parent row by num20. The
' function returns the sum of the gains in num10, and Jsw must already be open before it is
' called.
Imports ADODB
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared writer that every JSON line passes through, interleaved with WriteJSON calls, so the
    ''' order of writes is the order of the output.
    ''' </summary>
    Dim Jsw As System.IO.StreamWriter

    ''' <summary>
    ''' "S" gives short-term output with a 54B deduction. "L" adds improvements, an indexed cost and
    ''' the FillExDetJSONMulti block. Any other value gets only the LTCG key. Returns 0 and writes
    ''' nothing when no row matches.
    ''' </summary>
    Private Function LandCAP(ByVal TempType As String) As Double
        LandCAP = 0

        Dim Rs1 As New ADODB.Recordset
        Rs1.CursorLocation = CursorLocationEnum.adUseClient
        Dim Rs2 As New ADODB.Recordset
        Rs2.CursorLocation = CursorLocationEnum.adUseClient

        ' Single quotes are doubled so that values such as O'Neil stay inside the SQL string
        ' literal.
        Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_2_Multi' and txt1 = '" & Replace(TempType, "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' A client-side cursor makes RecordCount reliable. With zero rows the whole
        ' SaleofLandBuild key is left out.
        If Rs1.RecordCount > 0 Then
            Jsw.WriteLine("""SaleofLandBuild"":")
            WriteJSON("{")
            Jsw.WriteLine("""SaleofLandBuildDtls"":")
            WriteJSON("[")
            Rs1.MoveFirst()
            Do While Not Rs1.EOF
                WriteJSON("{")
                Jsw.WriteLine("""TrnsfImmblPrprty"":")
                WriteJSON("{")
                Jsw.WriteLine("""TrnsfImmblPrprtyDtls"":")
                WriteJSON("[")

                ' Rs2 is reused for each parent row, so it is closed before it is opened again. A
                ' blank num20 passes through Val and matches rows stored as '0'.
                Rs2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B_Multi' and num20 = '" & Val(Rs1("num20").Value & "") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs2.RecordCount > 0 Then
                    Do While Not Rs2.EOF
                        WriteJSON("{")
                        Jsw.WriteLine("""NameOfBuyer"":""" & JsonText(Rs2("txt1").Value & "") & """,")
                        ' The PAN key is written only when the buyer has one.
                        If Rs2("txt2").Value & "" <> "" Then
                            Jsw.WriteLine("""PANofBuyer"":""" & JsonText(Rs2("txt2").Value & "") & """,")
                        End If
                        Jsw.WriteLine("""PercentageShare"":" & Val(Rs2("txt3").Value & "") & ",")
                        Jsw.WriteLine("""Amount"":" & Val(Rs2("num1").Value & "") & ",")
                        Jsw.WriteLine("""AddressOfProperty"":""" & JsonText(Rs2("txtmem").Value & "") & """,")
                        ' State and country codes are written only when they read as a positive
                        ' number, and the raw stored value is quoted.
                        If Val(Rs2("new3").Value & "") > 0 Then
                            Jsw.WriteLine("""StateCode"":""" & Rs2("new3").Value & """,")
                        End If
                        If Val(Rs2("new4").Value & "") > 0 Then
                            Jsw.WriteLine("""CountryCode"":""" & Rs2("new4").Value & """,")
                        End If
                        ' PinCode is the last key and has no comma, so the closing brace that
                        ' follows keeps the object valid. A blank pin becomes 0.
                        Jsw.WriteLine("""PinCode"":" & Val(Rs2("txt4").Value & ""))
                        Rs2.MoveNext()
                        ' Only the last buyer closes with a bare brace, which avoids a trailing
                        ' comma in the array.
                        If Rs2.EOF = True Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If
                    Loop
                End If
                Rs2.Close()

                WriteJSON("]")
                ' The trailing comma is needed because more keys of the same sale object follow.
                WriteJSON("},")
                If TempType = "L" Then
                    Rs2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'C_IMP_Multi' and num20 = '" & Val(Rs1("num20").Value & "") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If Rs2.RecordCount > 0 Then
                        Jsw.WriteLine("""CostOfImprovements"":")
                        WriteJSON("{")
                        Jsw.WriteLine("""CostOfImprovementsDtls"":")
                        WriteJSON("[")
                        Do While Not Rs2.EOF
                            WriteJSON("{")
                            Jsw.WriteLine("""slno"":" & Val(Rs2("txt1").Value & "") & ",")
                            Jsw.WriteLine("""ImproveCost"":" & Val(Rs2("txt2").Value & "") & ",")
                            ' Uses the first four characters of Glyear. For example, "2023-24"
                            ' gives 2023, so txt3 is written unchanged, while earlier years go
                            ' through MdaDate.
                            If Val(Mid(mdMain.Glyear, 1, 4)) >= 2022 Then
                                Jsw.WriteLine("""ImproveDate"":""" & Rs2("txt3").Value & "" & """,")
                            Else
                                Jsw.WriteLine("""ImproveDate"":""" & MdaDate(Rs2("txt3").Value & "") & """,")
                            End If

                            Jsw.WriteLine("""CostOfImpIndex"":" & Val(Rs2("txt4").Value & ""))
                            Rs2.MoveNext()
                            If Rs2.EOF = True Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If
                        Loop
                        WriteJSON("]")
                        WriteJSON("},")
                    End If
                    Rs2.Close()

                End If
                If TempType = "L" Then
                    FillExDetJSONMulti(2, Val(Rs1("num20").Value & ""))
                End If

                Jsw.WriteLine("""FullConsideration"":" & Val(Rs1("num1").Value & "") & ",")
                ' Sale and purchase dates are emitted only for years from 2022 onward, and the
                ' purchase date only when one is stored.
                If Val(Mid(mdMain.Glyear, 1, 4)) >= 2022 Then
                    Jsw.WriteLine("""DateofSale"":""" & Rs1("txt5").Value & "" & """,")
                    If Rs1("txt4").Value & "" <> "" Then
                        Jsw.WriteLine("""DateofPurchase"":""" & Rs1("txt4").Value & "" & """,")
                    End If
                End If

                Jsw.WriteLine("""PropertyValuation"":" & Val(Rs1("num2").Value & "") & ",")
                Jsw.WriteLine("""FullConsideration50C"":" & Val(Rs1("num3").Value & "") & ",")
                Jsw.WriteLine("""AquisitCost"":" & Val(Rs1("num4").Value & "") & ",")
                If TempType = "L" Then
                    Jsw.WriteLine("""AquisitCostIndex"":" & Val(Rs1("num11").Value & "") & ",")
                End If
                Jsw.WriteLine("""ImproveCost"":" & Val(Rs1("num5").Value & "") & ",")
                Jsw.WriteLine("""ExpOnTrans"":" & Val(Rs1("num6").Value & "") & ",")
                Jsw.WriteLine("""TotalDedn"":" & Val(Rs1("num7").Value & "") & ",")
                Jsw.WriteLine("""Balance"":" & Val(Rs1("num8").Value & "") & ",")
                ' The final gain key has no comma, because the sale object closes right after it.
                If TempType = "S" Then
                    Jsw.WriteLine("""DeductionUs54B"":" & Val(Rs1("num9").Value & "") & ",")
                    Jsw.WriteLine("""STCGonImmvblPrprty"":" & Val(Rs1("num10").Value & "") & "")
                Else
                    Jsw.WriteLine("""LTCGonImmvblPrprty"":" & Val(Rs1("num10").Value & "") & "")
                End If
                ' Running total of gains. Two rows holding 150000 and -20000 return 130000.
                LandCAP = LandCAP + Val(Rs1("num10").Value & "")

                Rs1.MoveNext()
                If Rs1.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            ' The section ends with "},", so the caller must write another key after it.
            WriteJSON("},")
        End If
        Rs1.Close()
    End Function

    Private Function JsonText(ByVal s As String) As String
        ' Backslashes are escaped first so the backslashes added by the later replacements are not
        ' doubled again. For example, a"b becomes a\"b.
        Return s.Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")
    End Function

End Class
