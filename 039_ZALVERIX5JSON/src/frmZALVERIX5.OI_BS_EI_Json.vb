' Builds the PARTA_OI, PARTA_BS and ScheduleEI pieces of a JSON document for the current Glcode.
' It reads rows over the shared connection con and passes text fragments to WriteJSON in sequence.
' For OI and BS, the table rows supply most of the structure through their J_Field, J_Brac,
' J_val_Text and J_comma columns, so row order (pslno) decides the output layout. ScheduleEI is
' assembled in code from efile and ret_misc rows. Each schedule ends with "},", so something must
' follow it in the document, and the first four characters of GlYear pick year-specific keys.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class frmZALVERIX5
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Emits PARTA_OI from the OI_5 rows, or writes nothing at all when there are no rows.
    ''' </summary>
    Private Sub FillOIJSON()
        Dim schOIRs As ADODB.Recordset = New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, and the If below
        ' depends on that count.
        schOIRs.CursorLocation = CursorLocationEnum.adUseClient
        Dim strVal As String = ""

        ' Quotes in Glcode are doubled so the SQL literal stays intact. Ordering by pslno matters
        ' because each row's bracket and comma text only makes valid JSON in sequence.
        schOIRs.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_5' order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If schOIRs.RecordCount > 0 Then
            schOIRs.MoveFirst()


            WriteJSON("""PARTA_OI"":")
            WriteJSON("{")
            Do While schOIRs.EOF = False
                ' These two rows open a nested object before their own key is written. This method
                ' writes no matching brace, so a later row's J_Brac/J_comma text has to balance
                ' it.
                If (schOIRs.Fields("J_Field").Value & "") = "TaxDutyCesAmt" Then


                    WriteJSON("""AmtUs43B"":")
                    WriteJSON("{")
                ElseIf (schOIRs.Fields("J_Field").Value & "") = "UnionExciseDuty" Then


                    WriteJSON("""ExciseCustomsVAT"":")
                    WriteJSON("{")
                ElseIf (schOIRs.Fields("J_Field").Value & "") = "NonComp40aiiiChapXVIIBAmt" And Val(Mid(GlYear, 1, 4)) < 2022 Then

                    WriteJSON("""NonComp40aibChapXVIIBAmt"":0,")


                End If
                ' Rows with an empty J_Field produce no output but still advance the cursor.
                If (schOIRs.Fields("J_Field").Value & "") <> "" Then
                    ' For "V" rows the figure goes through Val, so an empty figure becomes 0;
                    ' other rows keep the raw text.
                    strVal = IIf((schOIRs.Fields("J_val_Text").Value & "") = "V", Val(schOIRs.Fields("figure").Value & ""), schOIRs.Fields("figure").Value & "")
                    If ((schOIRs.Fields("J_val_Text").Value & "") = "V" Or (schOIRs.Fields("J_val_Text").Value & "") = "T") Then
                        ' J_Brac sits between the colon and the value. For example, J_Field "X",
                        ' J_Brac "", type "T", figure "ABC" and J_comma "," produce "X":"ABC",
                        WriteJSON("""" & schOIRs.Fields("J_Field").Value & """" & ":" & schOIRs.Fields("J_Brac").Value & "" & IIf((schOIRs.Fields("J_val_Text").Value & "") = "T", """", "") & strVal & IIf((schOIRs.Fields("J_val_Text").Value & "") = "T", """", "") & schOIRs.Fields("J_comma").Value & "")
                    Else
                        ' Any other J_val_Text writes the key with only its bracket and comma
                        ' text, for example "Key":{ when J_Brac is "{".
                        WriteJSON("""" & schOIRs.Fields("J_Field").Value & """" & ":" & schOIRs.Fields("J_Brac").Value & "" & schOIRs.Fields("J_comma").Value & "")
                    End If
                End If

                schOIRs.MoveNext()


            Loop

            ' This fixed member is written without a trailing comma so it can be the last one
            ' before the brace that follows.
            WriteJSON("""ScheduleTPSAFlg"":""N""")
            WriteJSON("},")    ' close PARTA_OI

        End If
        ' The recordset is closed whether or not any rows were found.
        schOIRs.Close()
        schOIRs = Nothing
    End Sub
    ''' <summary>
    ''' Emits PARTA_BS from the BS_5 rows, opening PARTA_BS and its FundSrc object first.
    ''' </summary>
    Private Sub FillBSJSON()
        Dim strVal As String = ""
        Dim schOIRs As ADODB.Recordset = New ADODB.Recordset
        schOIRs.CursorLocation = CursorLocationEnum.adUseClient
        schOIRs.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'BS_5' order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If schOIRs.RecordCount > 0 Then
            schOIRs.MoveFirst()
            WriteJSON("""PARTA_BS"":")
            WriteJSON("{")
            WriteJSON("""FundSrc"":")
            WriteJSON("{")

            Do While schOIRs.EOF = False
                If (schOIRs.Fields("J_Field").Value & "") <> "" Then
                    ' The FixedAsset row starts the FundApply object, so rows from here on are
                    ' written inside it.
                    If (schOIRs.Fields("J_Field").Value & "") = "FixedAsset" Then
                        WriteJSON("""FundApply"":")
                        WriteJSON("{")
                    End If
                    strVal = IIf((schOIRs.Fields("J_val_Text").Value & "") = "V", Val(schOIRs.Fields("figure").Value & ""), schOIRs.Fields("figure").Value & "")
                    If ((schOIRs.Fields("J_val_Text").Value & "") = "V" Or (schOIRs.Fields("J_val_Text").Value & "") = "T") Then
                        WriteJSON("""" & schOIRs.Fields("J_Field").Value & """" & ":" & schOIRs.Fields("J_Brac").Value & "" & IIf((schOIRs.Fields("J_val_Text").Value & "") = "T", """", "") & strVal & IIf((schOIRs.Fields("J_val_Text").Value & "") = "T", """", "") & schOIRs.Fields("J_comma").Value & "")
                    Else
                        WriteJSON("""" & schOIRs.Fields("J_Field").Value & """" & ":" & schOIRs.Fields("J_Brac").Value & "" & schOIRs.Fields("J_comma").Value & "")
                    End If

                End If
                schOIRs.MoveNext()
            Loop


            ' Only one brace is closed here, so the row text must already have closed FundSrc and
            ' FundApply.
            WriteJSON("},")

        End If
        schOIRs.Close()
        schOIRs = Nothing
    End Sub

    ''' <summary>
    ''' Emits ScheduleEI when either ret_misc has a row or DTAA_IE rows exist, writing agricultural
    ''' land, DTAA and other exempt-income parts and then fixed totals.
    ''' </summary>
    Private Sub SchEIJSON()
        Dim flgIE As Boolean = False
        Dim schEIRs As ADODB.Recordset = New ADODB.Recordset


        schEIRs.CursorLocation = CursorLocationEnum.adUseClient
        Dim AgriRs As ADODB.Recordset = New ADODB.Recordset
        AgriRs.CursorLocation = CursorLocationEnum.adUseClient
        Dim TotEI As Double = 0, TotEIDTAA As Double = 0
        Dim flgDTAA As Boolean = False
        ' This query only checks whether DTAA_IE rows exist; the flag lets the schedule appear
        ' even without a ret_misc row.
        schEIRs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DTAA_IE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If schEIRs.RecordCount > 0 Then
            flgDTAA = True
        End If
        schEIRs.Close()
        ' The same recordset is reused for ret_misc. Only the current, first row's fields are read
        ' later.
        schEIRs.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If schEIRs.RecordCount > 0 Or flgDTAA = True Then
            WriteJSON("""ScheduleEI"":")
            WriteJSON("{")

            AgriRs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'AGRI_LAND'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If AgriRs.RecordCount > 0 Then
                AgriRs.MoveFirst()
                WriteJSON("""ExcNetAgriInc"":")
                WriteJSON("{")
                WriteJSON("""ExcNetAgriIncDtls"":")
                WriteJSON("[")
                Do While AgriRs.EOF = False
                    WriteJSON("{")
                    ' The district name goes through JsonText, while the pin code and land measure
                    ' are forced to numbers with Val.
                    WriteJSON("""NameOfDistrict"":""" & JsonText(AgriRs.Fields("txt1").Value & "") & """" & ",")
                    WriteJSON("""PinCode"":" & Val(AgriRs.Fields("txt2").Value & "") & ",")
                    WriteJSON("""MeasurementOfLand"":" & Val(AgriRs.Fields("txt3").Value & "") & ",")

                    ' Only the exact text "False" gives "H"; any other value, including empty,
                    ' gives "O".
                    If AgriRs.Fields("txt4").Value & "" = "False" Then
                        WriteJSON("""AgriLandOwnedFlag"":""H"",")
                    Else
                        WriteJSON("""AgriLandOwnedFlag"":""O"",")
                    End If

                    If AgriRs.Fields("txt5").Value & "" = "False" Then
                        WriteJSON("""AgriLandIrrigatedFlag"":""RF""")
                    Else
                        WriteJSON("""AgriLandIrrigatedFlag"":""IRG""")
                    End If

                    ' The cursor is advanced before closing the element, so the last element gets
                    ' no trailing comma.
                    AgriRs.MoveNext()
                    If AgriRs.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If

                Loop
                WriteJSON("]")
                WriteJSON("},")
            End If
            AgriRs.Close()

            If flgDTAA = True Then
                ' The DTAA rows are written as an array, and their num1 amounts are summed into
                ' TotEIDTAA.
                AgriRs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DTAA_IE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If AgriRs.RecordCount > 0 Then
                    AgriRs.MoveFirst()
                    WriteJSON("""IncNotChrgblAsPerDTAA"":")
                    WriteJSON("{")
                    WriteJSON("""IncNotChrgblAsPerDTAADtls"":")
                    WriteJSON("[")
                    Do While AgriRs.EOF = False
                        WriteJSON("{")
                        WriteJSON("""AmountOfIncome"":" & Val(AgriRs.Fields("num1").Value & "") & ",")
                        WriteJSON("""CountryName"":""" & JsonText(AgriRs.Fields("txt2").Value & "") & """" & ",")
                        WriteJSON("""CountryCode"":""" & AgriRs.Fields("txt6").Value & "" & """" & ",")
                        WriteJSON("""ArticleOfDTAA"":""" & JsonText(AgriRs.Fields("txt3").Value & "") & """" & ",")
                        WriteJSON("""HeadOfIncome"":""" & AgriRs.Fields("txt4").Value & "" & """" & ",")
                        WriteJSON("""TRCFlag"":""" & AgriRs.Fields("txt5").Value & "" & """")
                        ' This running sum is later added to TotalExemptInc in both branches
                        ' below.
                        TotEIDTAA = TotEIDTAA + Val(AgriRs.Fields("num1").Value & "")
                        AgriRs.MoveNext()
                        If AgriRs.EOF Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If

                    Loop
                    WriteJSON("]")
                    WriteJSON("},")
                End If
                AgriRs.Close()
            End If

            If schEIRs.RecordCount > 0 Then

                ' The OthersInc block is written only when Fig_5504 plus Fig_5502 is positive.
                If Val(schEIRs.Fields("Fig_5504").Value & "") + Val(schEIRs.Fields("Fig_5502").Value & "") > 0 Then
                    WriteJSON("""OthersInc"":")
                    WriteJSON("{")
                    WriteJSON("""OthersIncDtls"":")
                    WriteJSON("[")
                    ' A 10(10D) row in efile splits Fig_5504 into a 10(10D) part and an "Others"
                    ' remainder.
                    AgriRs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EXEMSPE' and txt1='10(10D)'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If AgriRs.RecordCount > 0 Then
                        WriteJSON("{")
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then
                            WriteJSON("""OthNatOfInc"":""10(10D)"",")
                        Else
                            WriteJSON("""NatureExempt"":""10(10D)"",")
                        End If

                        WriteJSON("""OthAmount"":" & (Format(Val((AgriRs.Fields("txt2").Value & "")), "###0") & ""))
                        WriteJSON("}")
                        ' A comma is added only when a remainder entry will follow. Example:
                        ' Fig_5504 500 and txt2 200 give a 200 entry, a comma, then an entry of
                        ' 300.
                        If Val((schEIRs.Fields("Fig_5504").Value & "")) - Val((AgriRs.Fields("txt2").Value & "")) > 0 Then
                            WriteJSON(",")
                        End If
                        ' TotEI holds the 10(10D) amount, so the remainder below is Fig_5504 minus
                        ' it; it stays 0 when there is no such row.
                        TotEI = Val((AgriRs.Fields("txt2").Value & ""))
                        flgIE = True
                    End If
                    AgriRs.Close()

                    ' With no 10(10D) row, this single entry carries all of Fig_5504.
                    If Val((schEIRs.Fields("Fig_5504").Value & "")) - TotEI > 0 Then
                        WriteJSON("{")
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then
                            WriteJSON("""OthNatOfInc"":""Others"",")
                        Else
                            WriteJSON("""NatureExempt"":""OTH"",")
                        End If

                        WriteJSON("""OthAmount"":" & (Val((schEIRs.Fields("Fig_5504").Value & "")) - TotEI) & "")
                        WriteJSON("}")
                        flgIE = True
                    End If


                    ' Before 2024, Fig_5502 becomes another array entry, and flgIE tells whether a
                    ' separating comma is needed.
                    If Val((schEIRs.Fields("Fig_5502").Value & "")) > 0 And Val(Mid(GlYear, 1, 4)) < 2024 Then
                        If flgIE = True Then
                            WriteJSON(",")
                        End If

                        WriteJSON("{")
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then
                            WriteJSON("""OthNatOfInc"":""Others"",")
                        Else
                            WriteJSON("""NatureExempt"":""OTH"",")
                        End If

                        WriteJSON("""OthAmount"":" & Val((schEIRs.Fields("Fig_5502").Value & "")) & "")
                        WriteJSON("}")
                    End If
                    WriteJSON("]")

                    ' From 2024, Fig_5502 is written after the array as separate dividend keys,
                    ' which is why the text starts with a comma. Example: Fig_5502 150 gives
                    ' ],"NatureofDescDivName":"Dividend","OthDividendAmt":150
                    If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                        WriteJSON(",""NatureofDescDivName"":""Dividend"",")
                        WriteJSON("""OthDividendAmt"":" & Val((schEIRs.Fields("Fig_5502").Value & "")) & "")
                    End If

                    WriteJSON("},")

                End If




                ' All figures come from the first ret_misc row, with empty fields read as 0
                ' through Val.
                WriteJSON("""InterestInc"":" & Val((schEIRs.Fields("Fig_5501").Value & "")) & ",")
                WriteJSON("""GrossAgriRecpt"":" & Val((schEIRs.Fields("num_10b_8").Value & "")) & ",")
                WriteJSON("""ExpIncAgri"":" & Val((schEIRs.Fields("num_10ba_8").Value & "")) & ",")
                WriteJSON("""UnabAgriLossPrev8"":" & 0 & ",")
                WriteJSON("""NetAgriIncOrOthrIncRule7"":" & Val((schEIRs.Fields("Fig_5505").Value & "")) & ",")
                ' Others is the sum of Fig_5504 and Fig_5502, the same total that gated OthersInc
                ' above.
                WriteJSON("""Others"":" & Val((schEIRs.Fields("Fig_5504").Value & "")) + Val((schEIRs.Fields("Fig_5502").Value & "")) & ",")
                WriteJSON("""PassThrIncNotChrgblTax"":" & 0 & ",")
                ' TotalExemptInc is Fig_5520 plus the DTAA total. Example: 1000 plus DTAA 250
                ' gives 1250.
                WriteJSON("""TotalExemptInc"":" & Val((schEIRs.Fields("Fig_5520").Value & "")) + TotEIDTAA & "")

            Else


                ' This branch runs when only DTAA rows exist: every field is zero except
                ' TotalExemptInc, which carries the DTAA total.
                WriteJSON("""InterestInc"":" & 0 & ",")
                WriteJSON("""GrossAgriRecpt"":" & 0 & ",")
                WriteJSON("""ExpIncAgri"":" & 0 & ",")
                WriteJSON("""UnabAgriLossPrev8"":" & 0 & ",")
                WriteJSON("""NetAgriIncOrOthrIncRule7"":" & 0 & ",")
                WriteJSON("""Others"":" & 0 & ",")
                WriteJSON("""PassThrIncNotChrgblTax"":" & 0 & ",")
                WriteJSON("""TotalExemptInc"":" & TotEIDTAA & "")

            End If

            WriteJSON("},")

        End If


        ' schEIRs is closed only here, after all of its fields have been read.
        schEIRs.Close()
        schEIRs = Nothing
        AgriRs = Nothing
    End Sub
End Class
