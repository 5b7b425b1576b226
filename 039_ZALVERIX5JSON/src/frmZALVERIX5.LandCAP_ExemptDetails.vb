' Writes the sale-of-land-or-building part of a JSON return as hand-built text, using efile rows
' for the current Glcode and writing through _jsonWriter and WriteJSON. LandCAP reads the sale
' rows for one txt1 type. For each sale it pulls in the buyer, improvement-cost and exemption rows
' that share that sale's num20 value. FillExDetJSONMulti writes the exemption block for one sale,
' and FillExDetJSON writes one block over every row of a type. Commas are placed by hand: each
' block closes with "}," so the caller must write another member after it, and the year in the
' first four characters of GlYear turns some fields on or off.
Imports System
Imports System.IO
Imports System.Data.OleDb
Imports System.Linq
Imports ADODB


Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Running total of exemption amounts whose section code is 54F, added to by
    ''' FillExDetJSONMulti. Nothing in these methods resets it, so it keeps growing across every
    ''' sale and every call.
    ''' </summary>
    Dim Net54F As Double

    ''' <summary>
    ''' Returns the sum of num10 over all matching sale rows, or 0 with nothing written when no row
    ''' matches. TempType "L" adds the improvement-cost block, the indexed acquisition cost and
    ''' always the exemption block; any other type gets the exemption block only from year 2022.
    ''' </summary>
    Private Function LandCAP(ByVal TempType As String) As Double
        LandCAP = 0
        Dim Rs As New ADODB.Recordset
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim Rs1 As New ADODB.Recordset
        Rs1.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in Glcode and TempType are doubled so each value stays one SQL string
        ' literal.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_2_Multi' and txt1 = '" & Replace(TempType, "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' With a client-side static cursor RecordCount is an actual count, so this test reliably
        ' detects an empty result.
        If Rs.RecordCount > 0 Then
            _jsonWriter.WriteLine("""SaleofLandBuild"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""SaleofLandBuildDtls"":")
            WriteJSON("[")
            Rs.MoveFirst()
            ' Each sale becomes one array element. The separator is chosen after MoveNext, so
            ' three sales write "},", "},", "}" and leave no trailing comma.
            Do While Not Rs.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine("""TrnsfImmblPrprty"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""TrnsfImmblPrprtyDtls"":")
                WriteJSON("[")
                ' Buyer rows are linked by the sale's num20. Val turns an empty num20 into 0, so
                ' such a sale is matched against rows whose num20 is '0'.
                Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B_Multi' and num20 = '" & Val(Rs.Fields("num20").Value & "") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                ' With no buyer rows the detail array is still written, as an empty "[" "]".
                If Rs1.RecordCount > 0 Then
                    Do While Not Rs1.EOF
                        WriteJSON("{")
                        _jsonWriter.WriteLine("""NameOfBuyer"":""" & JsonText(Rs1.Fields("txt1").Value & "") & """" & ",")
                        ' PANofBuyer is written only when non-empty. StateCode and CountryCode
                        ' below are written only when their numeric value is positive, and then as
                        ' the raw stored text.
                        If Rs1.Fields("txt2").Value & "" <> "" Then _jsonWriter.WriteLine("""PANofBuyer"":""" & JsonText(Rs1.Fields("txt2").Value & "") & """" & ",")
                        _jsonWriter.WriteLine("""PercentageShare"":" & Val(Rs1.Fields("txt3").Value & "") & ",")
                        _jsonWriter.WriteLine("""Amount"":" & Val(Rs1.Fields("num1").Value & "") & ",")
                        _jsonWriter.WriteLine("""AddressOfProperty"":""" & JsonText(Rs1.Fields("txtmem").Value & "") & """" & ",")
                        If Val(Rs1.Fields("new3").Value & "") > 0 Then _jsonWriter.WriteLine("""StateCode"":""" & Rs1.Fields("new3").Value & """" & ",")
                        If Val(Rs1.Fields("new4").Value & "") > 0 Then _jsonWriter.WriteLine("""CountryCode"":""" & Rs1.Fields("new4").Value & """" & ",")
                        ' PinCode is the last member, so it carries no trailing comma.
                        _jsonWriter.WriteLine("""PinCode"":" & Val(Rs1.Fields("txt4").Value & ""))
                        Rs1.MoveNext()
                        If Rs1.EOF Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If
                    Loop
                End If
                ' Rs1 is reopened for the next query, so it must be closed first.
                Rs1.Close()
                WriteJSON("]")
                ' The comma is safe because FullConsideration is always written later in the same
                ' object.
                WriteJSON("},")

                If TempType = "L" Then
                    Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'C_IMP_Multi' and num20 = '" & Val(Rs.Fields("num20").Value & "") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If Rs1.RecordCount > 0 Then
                        _jsonWriter.WriteLine("""CostOfImprovements"":")
                        WriteJSON("{")
                        _jsonWriter.WriteLine("""CostOfImprovementsDtls"":")
                        WriteJSON("[")
                        Do While Not Rs1.EOF
                            WriteJSON("{")
                            _jsonWriter.WriteLine("""slno"":" & Val(Rs1.Fields("txt1").Value & "") & ",")
                            _jsonWriter.WriteLine("""ImproveCost"":" & Val(Rs1.Fields("txt2").Value & "") & ",")
                            ' From year 2022 the stored date text is written as is; earlier years
                            ' pass it through MdaDate.
                            If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                                _jsonWriter.WriteLine("""ImproveDate"":""" & Rs1.Fields("txt3").Value & "" & """" & ",")
                            Else
                                _jsonWriter.WriteLine("""ImproveDate"":""" & MdaDate(Rs1.Fields("txt3").Value & "") & """" & ",")
                            End If
                            _jsonWriter.WriteLine("""CostOfImpIndex"":" & Val(Rs1.Fields("txt4").Value & ""))
                            Rs1.MoveNext()
                            If Rs1.EOF Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If
                        Loop
                        WriteJSON("]")
                        ' Trailing comma because the sale's other members follow.
                        WriteJSON("},")
                    End If
                    Rs1.Close()
                End If
                ' The exemption block is nested inside this sale object and uses EX_2 rows for the
                ' same num20.
                If TempType = "L" Or Val(Mid(GlYear, 1, 4)) >= 2022 Then FillExDetJSONMulti(2, Val(Rs.Fields("num20").Value & ""))
                _jsonWriter.WriteLine("""FullConsideration"":" & Val(Rs.Fields("num1").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    _jsonWriter.WriteLine("""DateofSale"":""" & Rs.Fields("txt5").Value & "" & """" & ",")
                    If Rs.Fields("txt4").Value & "" <> "" Then _jsonWriter.WriteLine("""DateofPurchase"":""" & Rs.Fields("txt4").Value & "" & """" & ",")
                End If
                _jsonWriter.WriteLine("""PropertyValuation"":" & Val(Rs.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""FullConsideration50C"":" & Val(Rs.Fields("num3").Value & "") & ",")
                ' Reduction48iii is always written as 0 for these years.
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")

                _jsonWriter.WriteLine("""AquisitCost"":" & Val(Rs.Fields("num4").Value & "") & ",")
                If TempType = "L" Then _jsonWriter.WriteLine("""AquisitCostIndex"":" & Val(Rs.Fields("num11").Value & "") & ",")
                _jsonWriter.WriteLine("""ImproveCost"":" & Val(Rs.Fields("num5").Value & "") & ",")
                _jsonWriter.WriteLine("""ExpOnTrans"":" & Val(Rs.Fields("num6").Value & "") & ",")
                _jsonWriter.WriteLine("""TotalDedn"":" & Val(Rs.Fields("num7").Value & "") & ",")
                _jsonWriter.WriteLine("""Balance"":" & Val(Rs.Fields("num8").Value & "") & ",")
                If TempType = "S" Then
                    _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(Rs.Fields("num10").Value & "") & "")
                Else
                    _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(Rs.Fields("num10").Value & "") & "")
                End If
                ' Example: two sales with num10 5000 and -1200 make the function return 3800.
                LandCAP += Val(Rs.Fields("num10").Value & "")
                Rs.MoveNext()
                If Rs.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            ' The closing comma requires the caller to write another member after this block.
            WriteJSON("},")
        End If
        ' Rs is closed whether or not any rows were found.
        Rs.Close()
    End Function
    ''' <summary>
    ''' Writes the exemption block for one sale. TempNO selects type EX_n and TempSNO the num20
    ''' value; matching rows are summed per section code.
    ''' </summary>
    Private Sub FillExDetJSONMulti(ByVal TempNO As Double, ByVal TempSNO As Double)
        Dim Tot As Double
        Tot = 0
        Dim rs As New ADODB.Recordset
        ' Example: rows (54F, 100), (54F, 50) and (54, 30) give two groups, 54F 150 and 54 30, and
        ' a grand total of 180.
        rs.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' " &
                "and type = 'EX_" & TempNO & "' " &
                "and num20 = '" & TempSNO & "' group by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionOrDednUs54Dtls"":")
            WriteJSON("[")
            Do While Not rs.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine("""ExemptionSecCode"":" & """" & UCase(rs.Fields("txt1").Value.ToString & "") & """" & ",")
                ' The group sum is written exactly as the recordset returns it, while the totals
                ' below take it through Val.
                _jsonWriter.WriteLine("""ExemptionAmount"":" & rs.Fields("tottxt2").Value.ToString & "")
                ' UCase makes the 54F match ignore case.
                If UCase(rs.Fields("txt1").Value.ToString & "") = "54F" Then
                    Net54F += Val(rs.Fields("tottxt2").Value.ToString & "")
                End If
                Tot += Val(rs.Fields("tottxt2").Value.ToString & "")
                rs.MoveNext()
                If rs.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            ' Comma after the array because ExemptionGrandTotal follows.
            WriteJSON("],")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":" & Tot & "")
            WriteJSON("},")
        Else
            ' With no rows, a block holding only a zero grand total is written for TempNO 2 from
            ' year 2021; otherwise nothing is written.
            If TempNO = 2 And Val(Mid(GlYear, 1, 4)) >= 2021 Then
                _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""ExemptionGrandTotal"":0")
                WriteJSON("},")
            End If
        End If
        rs.Close()
        rs = Nothing
    End Sub
    ''' <summary>
    ''' Works like FillExDetJSONMulti but sums every EX_n row for the code regardless of num20. It
    ''' leaves Net54F untouched, and its zero-total fallback applies to TempNO 5.
    ''' </summary>
    Private Sub FillExDetJSON(ByVal TempNO As Double)
        Dim t As Double
        t = 0
        Dim rs As New ADODB.Recordset
        rs.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "' group by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionOrDednUs54Dtls"":")
            WriteJSON("[")
            Do While Not rs.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine("""ExemptionSecCode"":" & """" & UCase(rs.Fields("txt1").Value.ToString & "") & """" & ",")
                _jsonWriter.WriteLine("""ExemptionAmount"":" & rs.Fields("tottxt2").Value.ToString & "")
                t += Val(rs.Fields("tottxt2").Value.ToString & "")
                rs.MoveNext()
                If rs.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":" & t & "")
            WriteJSON("},")
        Else
            If TempNO = 5 And Val(Mid(GlYear, 1, 4)) >= 2021 Then
                _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""ExemptionGrandTotal"":0")
                WriteJSON("},")
            End If
        End If
        ' Closed on both the rows and the no-rows paths.
        rs.Close()
        rs = Nothing
    End Sub
End Class
