' Writes the land-and-building capital gains part of a JSON document, reading rows from the efile
' table through Connection2 and writing each line through the shared writer Jsw. LandCAP25 walks
' the sale rows of one type and, for each sale, nests its buyer rows, its improvement rows and its
' exemption rows, all linked to the sale by num20. The exemption writers also add any 54F amounts
' into the field Net54F, which keeps growing across calls. Commas are placed by hand as lines are
' written, so the order of the writes decides whether the JSON is well formed, and CloseJSon must
' come after the last write.
Option Strict Off
Option Explicit On

Imports ADODB
Imports ZALVERIX_3JSON.mdMain
Imports System
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.IO


Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Running sum of exemption amounts whose section code upper-cases to "54F", added to by both
    ''' exemption writers; nothing in this file sets it back to zero.
    ''' </summary>
    Dim Net54F As Double
    ''' <summary>
    ''' Returns TotAll, the sum of num10 over every sale row whose txt1 equals TempType, or 0 with
    ''' nothing written when no row matches; "L" and "S" choose which fields and totals are written.
    ''' </summary>
    Private Function LandCAP25(ByVal TempType As String) As Double

        ' Cleared first so these shared values hold 0, not an earlier call's totals, when there
        ' are no rows or TempType is not "L".
        VAR_LTCG_BE = 0
        VAR_LTCG_AF = 0
        Dim TotalLTCG As Double = 0
        Dim TotalLTCGBE As Double = 0
        Dim TotalLTCGAF As Double = 0
        Dim TotalExcessTax As Double = 0
        Dim TotAll As Double = 0
        Dim rsCapS3 As New ADODB.Recordset
        ' A client-side cursor makes RecordCount a real count, which the check below relies on.
        rsCapS3.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsCapBe As New ADODB.Recordset
        rsCapBe.CursorLocation = CursorLocationEnum.adUseClient

        ' Apostrophes are doubled so a code or type containing a quote cannot break the SQL text.
        rsCapS3.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_2_Multi' and txt1 = '" & Replace(TempType, "'", "''") & "'", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rsCapS3.RecordCount > 0 Then
            ' No comma goes before this key, and the section ends with "}," so the caller must
            ' write another member after it.
            Jsw.WriteLine("""SaleofLandBuild"":")
            WriteJSON("{")
            Jsw.WriteLine("""SaleofLandBuildDtls"":")
            WriteJSON("[")
            rsCapS3.MoveFirst()
            Do While rsCapS3.EOF = False
                WriteJSON("{")
                Jsw.WriteLine("""TrnsfImmblPrprty"":")
                WriteJSON("{")
                Jsw.WriteLine("""TrnsfImmblPrprtyDtls"":")
                WriteJSON("[")

                ' rsCapBe is reused: it is opened here for each sale and closed again before the
                ' next Open, since an already open recordset cannot be opened again.
                rsCapBe.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B_Multi' and num20 = '" & Val(rsCapS3.Fields("num20").Value & "") & "'", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rsCapBe.RecordCount > 0 Then
                    Do While rsCapBe.EOF = False
                        WriteJSON("{")
                        Jsw.WriteLine("""NameOfBuyer"":""" & JsonText(rsCapBe.Fields("txt1").Value & "") & """" & ",")
                        If rsCapBe.Fields("txt2").Value & "" <> "" Then
                            Jsw.WriteLine("""PANofBuyer"":""" & JsonText(rsCapBe.Fields("txt2").Value & "") & """" & ",")
                        End If
                        Jsw.WriteLine("""PercentageShare"":" & Val(rsCapBe.Fields("txt3").Value & "") & ",")
                        Jsw.WriteLine("""Amount"":" & Val(rsCapBe.Fields("num1").Value & "") & ",")
                        Jsw.WriteLine("""AddressOfProperty"":""" & JsonText(rsCapBe.Fields("txtmem").Value & "") & """" & ",")
                        ' StateCode and CountryCode are left out when the stored value is blank,
                        ' zero or not numeric, and are written raw without JsonText.
                        If Val(rsCapBe.Fields("new3").Value & "") > 0 Then
                            Jsw.WriteLine("""StateCode"":""" & rsCapBe.Fields("new3").Value & """" & ",")
                        End If
                        If Val(rsCapBe.Fields("new4").Value & "") > 0 Then
                            Jsw.WriteLine("""CountryCode"":""" & rsCapBe.Fields("new4").Value & """" & ",")
                        End If
                        ' PinCode is the last member, so it has no trailing comma.
                        Jsw.WriteLine("""PinCode"":" & Val(rsCapBe.Fields("txt4").Value & ""))
                        rsCapBe.MoveNext()
                        ' The comma test comes after MoveNext, so every object except the last
                        ' gets "},".
                        If rsCapBe.EOF = True Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If
                    Loop
                End If
                rsCapBe.Close()
                WriteJSON("]")
                ' Closes TrnsfImmblPrprty with a comma because the sale's own members always
                ' follow.
                WriteJSON("},")

                Dim TotalCI As Double = 0
                Dim TotalCII As Double = 0
                If TempType = "L" Then
                    rsCapBe.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'C_IMP_Multi' and num20 = '" & Val(rsCapS3.Fields("num20").Value & "") & "'", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rsCapBe.RecordCount > 0 Then
                        Jsw.WriteLine("""CostOfImprovements"":")
                        WriteJSON("{")
                        Jsw.WriteLine("""CostOfImprovementsDtls"":")
                        WriteJSON("[")
                        Do While rsCapBe.EOF = False
                            WriteJSON("{")
                            Jsw.WriteLine("""slno"":" & Val(rsCapBe.Fields("txt1").Value & "") & ",")
                            Jsw.WriteLine("""ImproveCost"":" & Val(rsCapBe.Fields("txt2").Value & "") & ",")
                            Jsw.WriteLine("""ImproveDate"":""" & rsCapBe.Fields("txt3").Value & "" & """" & ",")
                            Jsw.WriteLine("""CostOfImpIndex"":" & Val(rsCapBe.Fields("txt4").Value & ""))
                            ' Improvements of 100000 and 50000 give a TotalImprovecost of 150000.
                            TotalCI = TotalCI + Val(rsCapBe.Fields("txt2").Value & "")
                            ' Indexed costs add up the same way, so 180000 and 90000 give a
                            ' TotalindexImprovecost of 270000.
                            TotalCII = TotalCII + Val(rsCapBe.Fields("txt4").Value & "")
                            rsCapBe.MoveNext()
                            If rsCapBe.EOF = True Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If
                        Loop
                        WriteJSON("],")
                        Jsw.WriteLine("""TotalImprovecost"":" & TotalCI & ",")
                        Jsw.WriteLine("""TotalindexImprovecost"":" & TotalCII & "")
                        WriteJSON("},")
                    End If
                    ' Closed inside the "L" branch because it is only opened there.
                    rsCapBe.Close()
                End If

                If TempType = "L" Then
                    ' Writes this sale's exemption block, which ends in "}," so FullConsideration
                    ' can follow.
                    FillExDetJSONMulti(2, Val(rsCapS3.Fields("num20").Value & ""))
                End If
                Jsw.WriteLine("""FullConsideration"":" & Val(rsCapS3.Fields("num1").Value & "") & ",")
                Jsw.WriteLine("""DateofSale"":""" & rsCapS3.Fields("txt5").Value & "" & """" & ",")
                If rsCapS3.Fields("txt4").Value & "" <> "" Then
                    Jsw.WriteLine("""DateofPurchase"":""" & rsCapS3.Fields("txt4").Value & "" & """" & ",")
                End If
                Jsw.WriteLine("""PropertyValuation"":" & Val(rsCapS3.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""FullConsideration50C"":" & Val(rsCapS3.Fields("num3").Value & "") & ",")
                Jsw.WriteLine("""AquisitCost"":" & Val(rsCapS3.Fields("num4").Value & "") & ",")
                If TempType = "L" Then Jsw.WriteLine("""AquisitCostIndex"":" & Val(rsCapS3.Fields("num11").Value & "") & ",")
                ' For "S" the improvement cost is one field here, while for "L" it comes from the
                ' CostOfImprovements block above.
                If TempType = "S" Then Jsw.WriteLine("""ImproveCost"":" & Val(rsCapS3.Fields("num5").Value & "") & ",")
                Jsw.WriteLine("""ExpOnTrans"":" & Val(rsCapS3.Fields("num6").Value & "") & ",")
                Jsw.WriteLine("""TotalDedn"":" & Val(rsCapS3.Fields("num7").Value & "") & ",")
                Jsw.WriteLine("""Balance"":" & Val(rsCapS3.Fields("num8").Value & "") & ",")
                If TempType = "S" Then
                    Jsw.WriteLine("""DeductionUs54B"":" & Val(rsCapS3.Fields("num9").Value & "") & ",")
                    ' The last member for "S" has no comma; for "L" the extra members continue
                    ' from the leading comma at the next write.
                    Jsw.WriteLine("""STCGonImmvblPrprty"":" & Val(rsCapS3.Fields("num10").Value & "") & "")
                Else
                    Jsw.WriteLine("""LTCGonImmvblPrprty"":" & Val(rsCapS3.Fields("num10").Value & "") & "")
                End If
                'LTCG
                If TempType = "L" Then

                    Jsw.WriteLine("," & """TotalDednForEiB"":" & Val(rsCapS3.Fields("txt7").Value & "") & ",")
                    Jsw.WriteLine("""BalanceForEiB"":" & Val(rsCapS3.Fields("txt8").Value & "") & ",")
                    Jsw.WriteLine("""LTCGonImmvblPrprtyBE"":" & Val(rsCapS3.Fields("txt10").Value & "") & ",")
                    Jsw.WriteLine("""TaxSec1121aiiB"":" & Val(rsCapS3.Fields("txt11").Value & "") & ",")
                    Jsw.WriteLine("""TaxSec1121a"":" & Val(rsCapS3.Fields("txt12").Value & "") & ",")
                    ' Only a positive difference counts: txt11 5000 and txt12 3000 give 2000,
                    ' which is written and added to TotalExcessTax, while txt11 of 3000 against
                    ' 5000 writes 0 and adds nothing.
                    If Val(rsCapS3.Fields("txt11").Value & "") > Val(rsCapS3.Fields("txt12").Value & "") Then
                        Jsw.WriteLine("""ExcessAmtSec1121a"":" & (Val(rsCapS3.Fields("txt11").Value & "") - Val(rsCapS3.Fields("txt12").Value & "")) & "")
                        TotalExcessTax = TotalExcessTax + Val(rsCapS3.Fields("txt11").Value & "") - Val(rsCapS3.Fields("txt12").Value & "")
                    Else
                        Jsw.WriteLine("""ExcessAmtSec1121a"":" & "0")
                    End If

                    ' Only "AF" goes to the AF total; any other value, blank included, counts as
                    ' BE. Sales of 100000 marked AF and 40000 left blank give AF 100000, BE 40000
                    ' and TotalLTCG 140000.
                    If rsCapS3.Fields("TXT6").Value & "" = "AF" Then
                        TotalLTCGAF = TotalLTCGAF + Val(rsCapS3.Fields("num10").Value & "")
                    Else
                        TotalLTCGBE = TotalLTCGBE + Val(rsCapS3.Fields("num10").Value & "")
                    End If
                    TotalLTCG = TotalLTCG + Val(rsCapS3.Fields("num10").Value & "")
                End If
                ' Added for both types, so the return value covers "S" sales too.
                TotAll = TotAll + Val(rsCapS3.Fields("num10").Value & "")
                rsCapS3.MoveNext()
                If rsCapS3.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            ' The array ends without a comma; for "L" the totals start with their own leading
            ' comma.
            WriteJSON("]")
            If TempType = "L" Then
                Jsw.WriteLine("," & """TotalLTCGImmblPrprty"":" & TotalLTCG & ",")
                Jsw.WriteLine("""TotalLTCGImmblPrprtyBE"":" & TotalLTCGBE & ",")
                Jsw.WriteLine("""TotalLTCGImmblPrprtyAE"":" & TotalLTCGAF & ",")
                Jsw.WriteLine("""TotalExcessTax"":" & TotalExcessTax & "")
                ' The split totals are published only for "L", so for "S" they keep the zeros set
                ' at the start.
                VAR_LTCG_BE = TotalLTCGBE
                VAR_LTCG_AF = TotalLTCGAF
            End If
            WriteJSON("},")
        End If
        ' Closed outside the If because it is opened whatever the record count.
        rsCapS3.Close()
        LandCAP25 = TotAll
    End Function

    ''' <summary>
    ''' Writes one exemption entry per section code for rows of type EX_ followed by TempNO, then a
    ''' grand total TT of all entries.
    ''' </summary>
    Private Sub FillExDetJSON(ByVal TempNO As Double)
        Dim TT As Double
        TT = 0
        Dim rsExe As New ADODB.Recordset
        ' Summing and grouping happen in the query, so two rows with the same txt1 come back as
        ' one entry whose TOTTxt2 is their total.
        rsExe.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "' group by txt1", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rsExe.RecordCount > 0 Then
            rsExe.MoveFirst()
            Jsw.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionOrDednUs54Dtls"":")
            WriteJSON("[")
            Do While rsExe.EOF = False
                WriteJSON("{")
                Jsw.WriteLine("""ExemptionSecCode"":" & """" & UCase(rsExe.Fields("txt1").Value.ToString & "") & """,")
                ' The amount is written as the text of the summed value, while TT and Net54F add
                ' it through Val.
                Jsw.WriteLine("""ExemptionAmount"":" & rsExe.Fields("tottxt2").Value.ToString & "")
                If UCase(rsExe.Fields("txt1").Value.ToString & "") = "54F" Then Net54F = Net54F + Val(rsExe.Fields("tottxt2").Value.ToString & "")
                TT = TT + Val(rsExe.Fields("tottxt2").Value.ToString & "")
                rsExe.MoveNext()
                If rsExe.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
            Jsw.WriteLine("""ExemptionGrandTotal"":" & TT & "")
            WriteJSON("},")
        ElseIf TempNO = 5 And Val(Mid(Glyear, 1, 4)) >= 2021 Then
            Jsw.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionGrandTotal"":" & "0")
            WriteJSON("},")
        End If

        rsExe.Close()
        rsExe = Nothing
    End Sub
    ''' <summary>
    ''' Same as FillExDetJSON but limited to rows whose num20 matches TempSNO, so each sale gets
    ''' only its own exemptions; the empty fallback is tied to TempNO 2.
    ''' </summary>
    Private Sub FillExDetJSONMulti(ByVal TempNO As Double, ByVal TempSNO As Double)
        Dim TT As Double
        TT = 0
        Dim rsExe As New ADODB.Recordset
        ' TempSNO is compared as quoted text, so it must match the stored num20 text exactly as it
        ' converts from the Double.
        rsExe.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "' and num20 = '" & TempSNO & "' group by txt1", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rsExe.RecordCount > 0 Then
            rsExe.MoveFirst()
            Jsw.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionOrDednUs54Dtls"":")
            WriteJSON("[")
            Do While rsExe.EOF = False
                WriteJSON("{")
                Jsw.WriteLine("""ExemptionSecCode"":" & """" & UCase(rsExe.Fields("txt1").Value.ToString & "") & """,")
                Jsw.WriteLine("""ExemptionAmount"":" & rsExe.Fields("tottxt2").Value.ToString & "")
                If UCase(rsExe.Fields("txt1").Value.ToString & "") = "54F" Then Net54F = Net54F + Val(rsExe.Fields("tottxt2").Value.ToString & "")
                TT = TT + Val(rsExe.Fields("tottxt2").Value.ToString & "")
                rsExe.MoveNext()
                If rsExe.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
            Jsw.WriteLine("""ExemptionGrandTotal"":" & TT & "")
            WriteJSON("},")
        ElseIf TempNO = 2 And Val(Mid(Glyear, 1, 4)) >= 2021 Then
            Jsw.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionGrandTotal"":" & "0")
            WriteJSON("},")
        End If
        rsExe.Close()
        rsExe = Nothing
    End Sub
    ''' <summary>
    ''' Closes the shared writer; any later WriteJSON or Jsw.WriteLine call would fail.
    ''' </summary>
    Public Sub CloseJSon()
        Jsw.Close()
    End Sub
    ''' <summary>
    ''' Writes the fragment as one line with no escaping or indentation, so callers pass exact JSON
    ''' text including their own commas.
    ''' </summary>
    Public Sub WriteJSON(ByVal FSt As String)
        Jsw.WriteLine(FSt)
    End Sub
End Class
