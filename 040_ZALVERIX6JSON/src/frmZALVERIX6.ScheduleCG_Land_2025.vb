' Writes the land and building sale schedule of the return as JSON text through the shared writer
' Jsw, driven by efile rows for the client in Glcode. LandCAP25 reads the sale rows of one type
' and, for each sale, the buyer rows and, for type "L", the improvement rows linked to it through
' num20. It then writes the sale's own amounts and adds its num10 gain to running totals. The sum
' is returned, and for "L" it is also split into VAR_LTCG_BE and VAR_LTCG_AF. JsonText escapes
' free text before it is written.
Imports System.IO

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

#Region "Private Variables"

    ''' <summary>
    ''' Shared output writer; LandCAP25 only writes to it, so it must already be open and positioned
    ''' inside an open JSON object when the function is called.
    ''' </summary>
    Dim Jsw As StreamWriter

#End Region

#Region "Function"

    Private Function LandCAP25(ByVal TempType As String) As Double
        Dim TP1, TP2, TP3 As Double
        ' Both module values are reset on every call, so a later call with "S" or with no rows
        ' leaves them at 0 even after an earlier "L" call set them.
        VAR_LTCG_BE = 0
        VAR_LTCG_AF = 0
        TP1 = 0
        TP2 = 0
        TP3 = 0
        ' Running sum of num10 over every sale row, the same as TP1; it is the function's result
        ' and stays 0 when no rows match.
        Dim sttmp1 As Double
        sttmp1 = 0

        ' A client-side static cursor makes RecordCount the real row count, which the row checks
        ' below rely on.
        Dim rs_cap2012_2 As New ADODB.Recordset
        rs_cap2012_2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs_cap2012_2_imp As New ADODB.Recordset
        rs_cap2012_2_imp.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Doubling single quotes keeps Glcode and TempType inside their SQL string literals; with
        ' no matching rows nothing is written at all.
        rs_cap2012_2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_2_Multi' and txt1 = '" & Replace(TempType, "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If (rs_cap2012_2.RecordCount > 0) Then

            Jsw.WriteLine("""SaleofLandBuild"":")
            WriteJSON("{")

            Jsw.WriteLine("""SaleofLandBuildDtls"":")
            WriteJSON("[")
            rs_cap2012_2.MoveFirst()

            Do While Not rs_cap2012_2.EOF

                WriteJSON("{")

                Jsw.WriteLine("""TrnsfImmblPrprty"":")
                WriteJSON("{")


                Jsw.WriteLine("""TrnsfImmblPrprtyDtls"":")

                WriteJSON("[")

                ' The buyer rows for this sale share its num20 key, which passes through Val
                ' before being quoted, so "3" or "3.0" both query num20 = '3'.
                rs_cap2012_2_imp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B_Multi' and num20 = '" & Val(rs_cap2012_2.Fields("num20").Value & "") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                If rs_cap2012_2_imp.RecordCount > 0 Then

                    Do While Not rs_cap2012_2_imp.EOF
                        WriteJSON("{")
                        ' Buyer name and address go through JsonText because they are free text;
                        ' numeric fields pass through Val, which writes 0 for empty or non-numeric
                        ' input.
                        Jsw.WriteLine("""NameOfBuyer"":" & """" & JsonText(rs_cap2012_2_imp.Fields("txt1").Value) & """" & ",")

                        ' The PAN member is left out entirely when the field is empty or Null.
                        If rs_cap2012_2_imp.Fields("txt2").Value & "" <> "" Then
                            Jsw.WriteLine("""PANofBuyer"":" & """" & JsonText(rs_cap2012_2_imp.Fields("txt2").Value) & """" & ",")
                        End If

                        Jsw.WriteLine("""PercentageShare"":" & Val(rs_cap2012_2_imp.Fields("txt3").Value & "") & ",")
                        Jsw.WriteLine("""Amount"":" & Val(rs_cap2012_2_imp.Fields("num1").Value & "") & ",")
                        Jsw.WriteLine("""AddressOfProperty"":" & """" & JsonText(rs_cap2012_2_imp.Fields("txtmem").Value) & """" & ",")


                        ' State and country codes are written only when their numeric value is
                        ' above 0, as the stored text in quotes.
                        If Val(rs_cap2012_2_imp.Fields("new3").Value & "") > 0 Then
                            Jsw.WriteLine("""StateCode"":" & """" & rs_cap2012_2_imp.Fields("new3").Value & """" & ",")
                        End If

                        If Val(rs_cap2012_2_imp.Fields("new4").Value & "") > 0 Then
                            Jsw.WriteLine("""CountryCode"":" & """" & rs_cap2012_2_imp.Fields("new4").Value & """" & ",")
                        End If

                        ' PinCode is the last member of the buyer object, so it carries no
                        ' trailing comma.
                        Jsw.WriteLine("""PinCode"":" & Val(rs_cap2012_2_imp.Fields("txt4").Value & ""))


                        rs_cap2012_2_imp.MoveNext()

                        ' Stepping first and then testing EOF tells whether this was the last
                        ' element, which must close with "}" instead of "},".
                        If rs_cap2012_2_imp.EOF() = True Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If


                    Loop

                End If
                ' The child recordset is reused for the improvement query and for the next sale,
                ' so it has to be closed before it is opened again.
                rs_cap2012_2_imp.Close()

                WriteJSON("]")
                ' This closes TrnsfImmblPrprty with a comma because the sale's other members
                ' always follow it.
                WriteJSON("},")
                Dim TotCD, TotIndex As Double
                TotCD = 0
                TotIndex = 0
                ' Improvement details are written only for type "L"; the "S" path writes a single
                ' ImproveCost from num5 instead.
                If TempType = "L" Then
                    rs_cap2012_2_imp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'C_IMP_Multi' and num20 = '" & Val(rs_cap2012_2.Fields("num20").Value & "") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                    If rs_cap2012_2_imp.RecordCount > 0 Then

                        Jsw.WriteLine("""CostOfImprovements"":")

                        WriteJSON("{")
                        Jsw.WriteLine("""CostOfImprovementsDtls"":")
                        WriteJSON("[")
                        Do While Not rs_cap2012_2_imp.EOF
                            WriteJSON("{")

                            ' These fields are written through Val, as are the totals below, so a
                            ' non-numeric entry is written as 0 and adds 0 to the totals.
                            Jsw.WriteLine("""slno"":" & Val(rs_cap2012_2_imp.Fields("txt1").Value & "") & ",")
                            Jsw.WriteLine("""ImproveCost"":" & Val(rs_cap2012_2_imp.Fields("txt2").Value & "") & ",")
                            Jsw.WriteLine("""ImproveDate"":" & """" & rs_cap2012_2_imp.Fields("txt3").Value & "" & """" & ",")
                            Jsw.WriteLine("""CostOfImpIndex"":" & Val(rs_cap2012_2_imp.Fields("txt4").Value & ""))
                            TotCD = TotCD + Val(rs_cap2012_2_imp.Fields("txt2").Value & "")
                            TotIndex = TotIndex + Val(rs_cap2012_2_imp.Fields("txt4").Value & "")


                            rs_cap2012_2_imp.MoveNext()

                            If rs_cap2012_2_imp.EOF() = True Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If


                        Loop

                        WriteJSON("],")

                        ' With two rows having txt2 1000 and 500 and txt4 1500 and 700, the totals
                        ' are 1500 and 2200.
                        Jsw.WriteLine("""TotalImprovecost"":" & TotCD & ",")
                        Jsw.WriteLine("""TotalindexImprovecost"":" & TotIndex & "" + "")
                        WriteJSON("},")

                    End If
                    rs_cap2012_2_imp.Close()
                End If

                ' FillExDetJSONMulti is called only for "L", between the improvements block and
                ' FullConsideration, using this sale's num20.
                If TempType = "L" Then
                    FillExDetJSONMulti(2, Val(rs_cap2012_2.Fields("num20").Value & ""))
                End If

                Jsw.WriteLine("""FullConsideration"":" & Val(rs_cap2012_2.Fields("num1").Value & "") & ",")
                Jsw.WriteLine("""DateofSale"":" & """" & rs_cap2012_2.Fields("txt5").Value & "" & """" & ",")

                ' DateofPurchase is omitted when txt4 is empty.
                If rs_cap2012_2.Fields("txt4").Value & "" <> "" Then
                    Jsw.WriteLine("""DateofPurchase"":" & """" & rs_cap2012_2.Fields("txt4").Value & "" & """" & ",")
                End If


                Jsw.WriteLine("""PropertyValuation"":" & Val(rs_cap2012_2.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""FullConsideration50C"":" & Val(rs_cap2012_2.Fields("num3").Value & "") & ",")
                Jsw.WriteLine("""AquisitCost"":" & Val(rs_cap2012_2.Fields("num4").Value & "") & ",")

                If TempType = "L" Then
                    Jsw.WriteLine("""AquisitCostIndex"":" & Val(rs_cap2012_2.Fields("num11").Value & "") & ",")
                End If


                If TempType = "S" Then
                    Jsw.WriteLine("""ImproveCost"":" & Val(rs_cap2012_2.Fields("num5").Value & "") & ",")
                End If

                Jsw.WriteLine("""ExpOnTrans"":" & Val(rs_cap2012_2.Fields("num6").Value & "") & ",")
                Jsw.WriteLine("""TotalDedn"":" & Val(rs_cap2012_2.Fields("num7").Value & "") & ",")
                Jsw.WriteLine("""Balance"":" & Val(rs_cap2012_2.Fields("num8").Value & "") & ",")

                If TempType = "S" Then
                    Jsw.WriteLine("""DeductionUs54B"":" & Val(rs_cap2012_2.Fields("num9").Value & "") & ",")
                    Jsw.WriteLine("""STCGonImmvblPrprty"":" & Val(rs_cap2012_2.Fields("num10").Value & "") & ",")

                Else

                End If

                If TempType = "S" Then
                    Jsw.WriteLine("""CapgainonAssets"":" & Val(rs_cap2012_2.Fields("num10").Value & "") & "" + "")
                Else


                    ' CapgainonAssets is the last member of the sale object, so it has no trailing
                    ' comma on either branch.
                    Jsw.WriteLine("""CapgainonAssets"":" & Val(rs_cap2012_2.Fields("num10").Value & "") & "" + "")
                End If


                ' With one row of num10 100 marked "AF" and one of 50 marked anything else, TP3 is
                ' 100, TP2 is 50 and TP1 and the result are both 150.
                If rs_cap2012_2.Fields("TXT6").Value & "" = "AF" Then
                    TP3 = TP3 + Val(rs_cap2012_2.Fields("num10").Value & "")
                Else
                    TP2 = TP2 + Val(rs_cap2012_2.Fields("num10").Value & "")
                End If

                TP1 = TP1 + Val(rs_cap2012_2.Fields("num10").Value & "")

                sttmp1 = sttmp1 + Val(rs_cap2012_2.Fields("num10").Value & "")
                rs_cap2012_2.MoveNext()

                If rs_cap2012_2.EOF() = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If


            Loop

            ' For "L" the totals follow the array and start with their own comma; for "S" the
            ' array is the last member.
            WriteJSON("]")
            If TempType = "L" Then
                Jsw.WriteLine(",""TotalLTCGImmblPrprty"":" & TP1 & ",")
                Jsw.WriteLine("""TotalLTCGImmblPrprtyBE"":" & TP2 & ",")
                Jsw.WriteLine("""TotalLTCGImmblPrprtyAE"":" & TP3 & "" + "")
                VAR_LTCG_BE = TP2
                VAR_LTCG_AF = TP3
            End If
            ' The closing comma assumes the caller writes another member after this block.
            WriteJSON("},")



        End If
        rs_cap2012_2.Close()
        ' The sum of num10 is returned for both types, although only "L" writes it into the JSON.
        Return sttmp1
    End Function

    ''' <summary>
    ''' The backslash is escaped first so that the backslashes added for quotes, CR, LF and tab are
    ''' not doubled; for example a"b becomes a\"b, and Null becomes an empty string.
    ''' </summary>
    Private Function JsonText(ByVal v As Object) As String
        Dim s As String = v & ""
        s = Replace(s, "\", "\\")
        s = Replace(s, """", "\""")
        s = Replace(s, vbCr, "\r")
        s = Replace(s, vbLf, "\n")
        s = Replace(s, vbTab, "\t")
        Return s
    End Function

    ' Reads a field of the recordset's row as a number; with no row (EOF) it is 0.
    Private Function RowFieldVal(ByVal Rs As ADODB.Recordset, ByVal FieldName As String) As Double
        If Rs.EOF Then Return 0
        ' Appending "" turns Null into an empty string, and Val then yields 0; Val also reads
        ' "12abc" as 12.
        Return Val(Rs.Fields(FieldName).Value & "")
    End Function

#End Region

End Class
