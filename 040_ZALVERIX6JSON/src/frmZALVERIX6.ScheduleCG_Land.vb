' Writes the land-and-building capital-gains section of a JSON document by reading rows from the
' efile table for the current Glcode and streaming keys and values to Jsw. LandCAP loops over
' parent rows, and for each one emits nested buyer details, improvement costs (only for type "L"),
' and an exemption block from FillExDetJSONMulti, using num20 to link child rows to their parent.
' Structural brackets go through WriteJSON and key/value lines through Jsw.WriteLine, so the order
' of calls is the order of the JSON text. LandCAP returns the sum of the parent rows' capital
' gains.
Imports System.IO
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Returns the total of num10 over all parent rows matching TempType, for example 50000 and
    ''' -20000 give 30000; it returns 0 and writes nothing when no row matches.
    ''' </summary>
    Private Function LandCAP(ByVal TempType As String) As Double
        Dim TOTCap As Double = 0
        Dim RS As New ADODB.Recordset
        ' RS1 is reused for each child query and must be closed before it is opened again on the
        ' next parent row.
        Dim RS1 As New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RS1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode and TempType are doubled so the values stay inside the SQL
        ' string literals.
        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_2_Multi' and txt1 = '" & Replace(TempType, "'", "''") & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS.RecordCount > 0 Then
            Jsw.WriteLine("""SaleofLandBuild"":")
            WriteJSON("{")
            Jsw.WriteLine("""SaleofLandBuildDtls"":")
            WriteJSON("[")
            RS.MoveFirst()
            ' Each parent row becomes one object in SaleofLandBuildDtls, and its num20 selects its
            ' child rows below.
            While RS.EOF = False
                WriteJSON("{")
                Jsw.WriteLine("""TrnsfImmblPrprty"":")
                WriteJSON("{")
                Jsw.WriteLine("""TrnsfImmblPrprtyDtls"":")
                WriteJSON("[")
                ' Buyer rows share the parent's num20; Val turns a blank num20 into 0.
                RS1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B_Multi' and num20 = '" & Val(RS.Fields("num20").Value & "") & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If RS1.RecordCount > 0 Then
                    While RS1.EOF = False
                        WriteJSON("{")
                        ' Only the last buyer line, PinCode, has no trailing comma, so every
                        ' optional line above it may be left out without breaking the object.
                        Jsw.WriteLine("""NameOfBuyer"":""" & JsonText(RS1.Fields("txt1").Value) & """" & ",")
                        If RS1.Fields("txt2").Value & "" <> "" Then Jsw.WriteLine("""PANofBuyer"":""" & JsonText(RS1.Fields("txt2").Value) & """" & ",")
                        Jsw.WriteLine("""PercentageShare"":" & Val(RS1.Fields("txt3").Value & "") & ",")
                        Jsw.WriteLine("""Amount"":" & Val(RS1.Fields("num1").Value & "") & ",")
                        Jsw.WriteLine("""AddressOfProperty"":""" & JsonText(RS1.Fields("txtmem").Value) & """" & ",")
                        ' State and country codes are written only when they read as a positive
                        ' number, so a blank or zero code omits the key.
                        If Val(RS1.Fields("new3").Value & "") > 0 Then Jsw.WriteLine("""StateCode"":""" & RS1.Fields("new3").Value & """" & ",")
                        If Val(RS1.Fields("new4").Value & "") > 0 Then Jsw.WriteLine("""CountryCode"":""" & RS1.Fields("new4").Value & """" & ",")
                        Jsw.WriteLine("""PinCode"":" & Val(RS1.Fields("txt4").Value & ""))
                        RS1.MoveNext()
                        ' After MoveNext the EOF check decides the separator: three buyers give
                        ' "},", "}," and a final "}".
                        If RS1.EOF = True Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If
                    End While
                End If
                RS1.Close()
                WriteJSON("]")
                ' The closing "}," leaves a trailing comma, so the parent object must go on with
                ' further members, which it always does.
                WriteJSON("},")
                ' Improvement costs are read and written only for type "L"; other types skip
                ' straight to the exemption block.
                If TempType = "L" Then
                    RS1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'C_IMP_Multi' and num20 = '" & Val(RS.Fields("num20").Value & "") & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If RS1.RecordCount > 0 Then
                        Jsw.WriteLine("""CostOfImprovements"":")
                        WriteJSON("{")
                        Jsw.WriteLine("""CostOfImprovementsDtls"":")
                        WriteJSON("[")
                        While RS1.EOF = False
                            WriteJSON("{")
                            Jsw.WriteLine("""slno"":" & Val(RS1.Fields("txt1").Value & "") & ",")
                            Jsw.WriteLine("""ImproveCost"":" & Val(RS1.Fields("txt2").Value & "") & ",")
                            ' When the first four characters of GlYear read as 2021 or later, txt3
                            ' is written as stored; earlier years pass it through MdaDate.
                            If Val(Mid(GlYear, 1, 4)) >= 2021 Then
                                Jsw.WriteLine("""ImproveDate"":""" & RS1.Fields("txt3").Value & "" & """" & ",")
                            Else
                                Jsw.WriteLine("""ImproveDate"":""" & MdaDate(RS1.Fields("txt3").Value & "") & """" & ",")
                            End If

                            Jsw.WriteLine("""CostOfImpIndex"":" & Val(RS1.Fields("txt4").Value & ""))
                            RS1.MoveNext()
                            If RS1.EOF = True Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If
                        End While
                        WriteJSON("]")
                        WriteJSON("},")
                    End If
                    RS1.Close()
                End If
                ' Writes the exemption block for this parent row, or nothing, before the sale
                ' figures.
                FillExDetJSONMulti(2, Val(RS.Fields("num20").Value & ""))
                Jsw.WriteLine("""FullConsideration"":" & Val(RS.Fields("num1").Value & "") & ",")
                Jsw.WriteLine("""DateofSale"":""" & RS.Fields("txt5").Value & "" & """" & ",")
                ' DateofPurchase is omitted when txt4 is empty.
                If RS.Fields("txt4").Value & "" <> "" Then Jsw.WriteLine("""DateofPurchase"":""" & RS.Fields("txt4").Value & "" & """" & ",")
                Jsw.WriteLine("""PropertyValuation"":" & Val(RS.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""FullConsideration50C"":" & Val(RS.Fields("num3").Value & "") & ",")
                Jsw.WriteLine("""AquisitCost"":" & Val(RS.Fields("num4").Value & "") & ",")
                ' AquisitCostIndex is written only for type "L".
                If TempType = "L" Then
                    Jsw.WriteLine("""AquisitCostIndex"":" & Val(RS.Fields("num11").Value & "") & ",")
                End If
                Jsw.WriteLine("""ImproveCost"":" & Val(RS.Fields("num5").Value & "") & ",")
                Jsw.WriteLine("""ExpOnTrans"":" & Val(RS.Fields("num6").Value & "") & ",")
                Jsw.WriteLine("""TotalDedn"":" & Val(RS.Fields("num7").Value & "") & ",")
                Jsw.WriteLine("""Balance"":" & Val(RS.Fields("num8").Value & "") & ",")
                If TempType = "S" Then
                    ' CapgainonAssets is the last member and has no trailing comma.
                    Jsw.WriteLine("""CapgainonAssets"":" & Val(RS.Fields("num10").Value & "") & "")
                Else
                    Jsw.WriteLine("""CapgainonAssets"":" & Val(RS.Fields("num10").Value & "") & "")
                End If
                ' The same num10 value written above is added to the running total that the
                ' function returns.
                TOTCap = TOTCap + Val(RS.Fields("num10").Value & "")
                RS.MoveNext()
                If RS.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            ' The trailing "}," after the whole section means the caller must write another member
            ' after this one.
            WriteJSON("},")
        End If
        RS.Close()
        Return TOTCap
    End Function
    ''' <summary>
    ''' Writes one exemption entry per distinct txt1 for the given number and parent num20, with the
    ''' amounts summed in SQL.
    ''' </summary>
    Private Sub FillExDetJSONMulti(ByVal TempNO As Double, ByVal TempSNO As Double)
        Dim TOT As Double = 0
        Dim RS As New ADODB.Recordset
        ' Rows are grouped by txt1 and val(txt2) is summed, so two rows for "54" of 100 and 200
        ' plus one for "54f" of 50 give two entries, "54" as 300 and "54F" as 50, and a grand
        ' total of 350.
        RS.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "' and num20 = '" & TempSNO & "' group by txt1", mdMain.con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS.RecordCount > 0 Then
            RS.MoveFirst()
            Jsw.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionOrDednUs54Dtls"":")
            WriteJSON("[")
            While RS.EOF = False
                WriteJSON("{")
                ' UCase makes the section code upper case whatever case was stored.
                Jsw.WriteLine("""ExemptionSecCode"":""" & UCase(RS.Fields("txt1").Value.ToString & "") & """" & ",")
                Jsw.WriteLine("""ExemptionAmount"":" & RS.Fields("tottxt2").Value.ToString & "")
                ' TOT adds up the grouped sums for ExemptionGrandTotal.
                TOT = TOT + Val(RS.Fields("tottxt2").Value.ToString & "")
                RS.MoveNext()
                If RS.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            ' The array is closed with a comma because ExemptionGrandTotal follows inside the same
            ' object.
            WriteJSON("],")
            Jsw.WriteLine("""ExemptionGrandTotal"":" & TOT & "")
            WriteJSON("},")
        ElseIf TempNO = 2 And Val(Mid(GlYear, 1, 4)) >= 2021 Then
            Jsw.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")
        End If
        RS.Close()
        RS = Nothing
    End Sub
    ''' <summary>
    ''' Works like FillExDetJSONMulti but filters only by code and number, not by num20, so every
    ''' row of that number is summed together.
    ''' </summary>
    Private Sub FillExDetJSON(ByVal TempNO As Double)
        Dim TOT As Double = 0
        Dim RS As New ADODB.Recordset
        RS.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "' group by txt1", mdMain.con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS.RecordCount > 0 Then
            RS.MoveFirst()
            Jsw.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionOrDednUs54Dtls"":")
            WriteJSON("[")
            While RS.EOF = False
                WriteJSON("{")
                Jsw.WriteLine("""ExemptionSecCode"":""" & UCase(RS.Fields("txt1").Value.ToString & "") & """" & ",")
                Jsw.WriteLine("""ExemptionAmount"":" & RS.Fields("tottxt2").Value.ToString & "")
                TOT = TOT + Val(RS.Fields("tottxt2").Value.ToString & "")
                RS.MoveNext()
                If RS.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("],")
            Jsw.WriteLine("""ExemptionGrandTotal"":" & TOT & "")
            WriteJSON("},")
        ElseIf TempNO = 5 And Val(Mid(GlYear, 1, 4)) >= 2021 Then
            Jsw.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")
        End If
        RS.Close()
        RS = Nothing
    End Sub
End Class
