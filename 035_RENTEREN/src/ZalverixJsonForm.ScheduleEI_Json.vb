' Writes the "ScheduleEI" member of a JSON document through WriteJSON, built from the efile and
' ret_misc rows whose code matches Glcode. Two recordsets share the work: rsAgri checks DTAA_IE
' and EXE_PTI rows first and then holds the ret_misc row open until the end, while rsAgriDIS is
' reopened for each child list (AGRI_LAND, DTAA_IE, EXEMSPE). Commas are written by hand, so the
' order of WriteJSON calls and the comma checks must stay in step. The schedule ends with "}," and
' nothing is written when there is no ret_misc row, no DTAA_IE row and the year in GlYear is
' before 2024.
Imports ADODB

Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Builds the schedule in a fixed order: agricultural land list, DTAA list, OthersInc block,
    ''' then the scalar totals. The year test Val(Mid(GlYear, 1, 4)) reads the leading four
    ''' characters, so a GlYear starting "2024" gives 2024.
    ''' </summary>
    Private Sub SchEIJSON()

        ' Set once any OthersIncDtls element has been written, so the pre-2024 dividend element
        ' knows it needs a leading comma.
        Dim FoundDTAADeferred As Boolean
        ' Holds the EXEMSPE amount, which is subtracted from Fig_5504 to give the residual
        ' "Others" element.
        Dim TotOthInc As Double
        ' Sum of num1 over all DTAA_IE rows; it feeds IncChrgblAsPerDTAA and TotalExemptInc and
        ' stays 0 when no such rows are written.
        Dim TotDTAAInc As Double


        FoundDTAADeferred = False

        Dim rsAgri As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count, and every branch below
        ' tests RecordCount > 0.
        rsAgri.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsAgriDIS As New ADODB.Recordset
        rsAgriDIS.CursorLocation = CursorLocationEnum.adUseClient
        TotOthInc = 0
        TotDTAAInc = 0
        Dim givtaxreliefOthinc As Boolean
        givtaxreliefOthinc = False

        ' Only the existence of DTAA_IE rows is checked here; the rows themselves are read again
        ' when the DTAA list is written.
        rsAgri.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DTAA_IE'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsAgri.RecordCount > 0 Then
            givtaxreliefOthinc = True
        End If
        rsAgri.Close()

        Dim Exetaxrate As Double

        Exetaxrate = 0

        rsAgri.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EXE_PTI'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsAgri.RecordCount > 0 Then
            ' Appending "" turns a Null field into an empty string, and Val then yields 0 for
            ' blank or non-numeric text.
            Exetaxrate = Val(rsAgri.Fields("txt1").Value & "")
        End If
        rsAgri.Close()

        ' Left open until the end of the method, because its Fig_ and num_ fields are read in the
        ' closing block.
        rsAgri.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Example: with no ret_misc row and no DTAA_IE row, a 2024 year still writes the schedule,
        ' using the zero-filled branch.
        If rsAgri.RecordCount > 0 Or givtaxreliefOthinc Or Val(Mid(GlYear, 1, 4)) >= 2024 Then
            WriteJSON("""ScheduleEI""" & ":")
            WriteJSON("{")

            rsAgriDIS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'AGRI_LAND'", con, 2, 3)

            If rsAgriDIS.RecordCount > 0 Then
                rsAgriDIS.MoveFirst()

                WriteJSON("" & """ExcNetAgriInc" & """" & ":")
                WriteJSON("{")

                WriteJSON("" & """ExcNetAgriIncDtls" & """" & ":")
                WriteJSON("[")

                ' The separator is chosen after MoveNext, so the last element gets no trailing
                ' comma; two rows give "{...}," then "{...}".
                Do While Not rsAgriDIS.EOF
                    WriteJSON("{")

                    ' Text fields are quoted as stored, while PinCode and MeasurementOfLand go
                    ' through Val, so blank values become 0.
                    WriteJSON("" & """NameOfDistrict" & """" & ":" & """" & rsAgriDIS.Fields("txt1").Value & "" & """" & ",")

                    WriteJSON("" & """PinCode" & """" & ":" & Val(rsAgriDIS.Fields("txt2").Value & "") & ",")

                    WriteJSON("" & """MeasurementOfLand" & """" & ":" & Val(rsAgriDIS.Fields("txt3").Value & "") & ",")

                    ' Only the exact text "False" maps to H; any other value, including blank,
                    ' maps to O.
                    If rsAgriDIS.Fields("txt4").Value & "" = "False" Then
                        WriteJSON("" & """AgriLandOwnedFlag" & """:" & """H" & ""","  & "")

                    Else
                        WriteJSON("" & """AgriLandOwnedFlag" & """:" & """O" & ""","  & "")
                    End If

                    ' Same rule for txt5: "False" gives RF and anything else gives IRG; this is
                    ' the last property, so it has no comma.
                    If rsAgriDIS.Fields("txt5").Value & "" = "False" Then
                        WriteJSON("" & """AgriLandIrrigatedFlag" & """:" & """RF" & """" & "")
                    Else
                        WriteJSON("" & """AgriLandIrrigatedFlag" & """:" & """IRG" & """" & "")
                    End If

                    rsAgriDIS.MoveNext()

                    If rsAgriDIS.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")

                    End If
                Loop

                WriteJSON("]")
                ' The trailing comma is safe because every later path writes at least the
                ' InterestInc group before the schedule closes.
                WriteJSON("},")

            End If

            rsAgriDIS.Close()

            If givtaxreliefOthinc Then
                rsAgriDIS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DTAA_IE'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                If rsAgriDIS.RecordCount > 0 Then
                    rsAgriDIS.MoveFirst()
                    WriteJSON("" & """IncNotChrgblAsPerDTAA" & """" & ":")
                    WriteJSON("{")
                    WriteJSON("" & """IncNotChrgblAsPerDTAADtls" & """" & ":")
                    WriteJSON("[")

                    Do While Not rsAgriDIS.EOF
                        WriteJSON("{")

                        WriteJSON("" & """AmountOfIncome" & """" & ":" & Val(rsAgriDIS.Fields("num1").Value & "") & ",")
                        WriteJSON("" & """CountryName" & """" & ":" & """" & rsAgriDIS.Fields("txt2").Value & "" & """" & ",")
                        ' From 2022 the same txt6 value is written under CountryCodeExcludingIndia
                        ' instead of CountryCode.
                        If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                            WriteJSON("" & """CountryCodeExcludingIndia" & """" & ":" & """" & rsAgriDIS.Fields("txt6").Value & "" & """" & ",")

                        Else
                            WriteJSON("" & """CountryCode" & """" & ":" & """" & rsAgriDIS.Fields("txt6").Value & "" & """" & ",")

                        End If

                        WriteJSON("" & """ArticleOfDTAA" & """" & ":" & """" & rsAgriDIS.Fields("txt3").Value & "" & """" & ",")
                        WriteJSON("" & """HeadOfIncome" & """" & ":" & """" & rsAgriDIS.Fields("txt4").Value & "" & """" & ",")
                        WriteJSON("" & """TRCFlag" & """" & ":" & """" & rsAgriDIS.Fields("txt5").Value & "" & """" & "")

                        ' The running total uses the same num1 value that was written as
                        ' AmountOfIncome.
                        TotDTAAInc = TotDTAAInc + Val(rsAgriDIS.Fields("num1").Value & "")

                        rsAgriDIS.MoveNext()

                        If rsAgriDIS.EOF Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")

                        End If
                    Loop
                    WriteJSON("]")
                    WriteJSON("},")

                End If
                rsAgriDIS.Close()

            End If


            If rsAgri.RecordCount > 0 Then
                ' The OthersInc block with its array appears only when Fig_5504 plus Fig_5502 is
                ' positive.
                If Val(rsAgri.Fields("Fig_5504").Value & "") + Val(rsAgri.Fields("Fig_5502").Value & "") > 0 Then

                    WriteJSON("" & """OthersInc" & """" & ":")
                    WriteJSON("{")

                    WriteJSON("" & """OthersIncDtls" & """" & ":")
                    WriteJSON("[")

                    ' Only the first matching row is written, since this recordset is never looped
                    ' over.
                    rsAgriDIS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EXEMSPE' and (txt1='10(10D)' or txt1='10(11)' or txt1='10(12)' or txt1='10(12C)' or txt1='10(13)' or txt1='10(16)' or txt1='10(17)' or txt1='10(18)' or txt1='10(19)' or txt1='10(26)')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsAgriDIS.RecordCount > 0 Then
                        WriteJSON("{")
                        WriteJSON("" & """NatureDesc" & """" & ":" & """" & rsAgriDIS.Fields("txt1").Value & "" & """" & ",")
                        ' Format "###0" writes the amount as a whole number without group
                        ' separators.
                        WriteJSON("" & """OthAmount" & """" & ":" & Format(Val(rsAgriDIS.Fields("txt2").Value & ""), "###0") & "")
                        WriteJSON("}")
                        TotOthInc = TotOthInc + Val(rsAgriDIS.Fields("txt2").Value & "")
                        ' This uses the same test as the residual block below (TotOthInc does not
                        ' change in between), so the comma is written only when that element
                        ' follows.
                        If Val(rsAgri.Fields("Fig_5504").Value & "") - TotOthInc > 0 Then
                            WriteJSON(",")

                        End If
                        FoundDTAADeferred = True

                    End If
                    rsAgriDIS.Close()
                    ' Example: Fig_5504 = 50000 and an EXEMSPE amount of 20000 write an "Others"
                    ' element of 30000; an amount of 50000 leaves 0, and nothing is written.
                    If Val(rsAgri.Fields("Fig_5504").Value & "") - TotOthInc > 0 Then
                        WriteJSON("{")
                        WriteJSON("" & """NatureDesc" & """" & ":" & """" & "OTH" & """" & ",")
                        WriteJSON("" & """OthNatOfInc" & """" & ":" & """" & "Others" & """" & ",")
                        WriteJSON("" & """OthAmount" & """" & ":" & Val(rsAgri.Fields("Fig_5504").Value & "") - TotOthInc & "")
                        WriteJSON("}")
                        FoundDTAADeferred = True

                    End If

                    ' Before 2024 the dividend is an array element, needing a comma only if an
                    ' EXEMSPE or residual element came before it.
                    If Val(rsAgri.Fields("Fig_5502").Value & "") > 0 And Val(Mid(GlYear, 1, 4)) < 2024 Then
                        If FoundDTAADeferred Then
                            WriteJSON(",")
                        End If
                        WriteJSON("{")
                        WriteJSON("" & """NatureDesc" & """" & ":" & """" & "OTH" & """" & ",")
                        WriteJSON("" & """OthNatOfInc" & """" & ":" & """" & "Dividend" & """" & ",")
                        WriteJSON("" & """OthAmount" & """" & ":" & Val(rsAgri.Fields("Fig_5502").Value & "") & "")
                        WriteJSON("}")
                    End If
                    WriteJSON("]")
                    ' From 2024 the dividend is written after the array as two properties; the
                    ' leading comma separates them from "]".
                    If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                        WriteJSON("," & """NatureofDescDivName" & """:""Dividend" & """,")
                        WriteJSON("" & """OthDividendAmt" & """:" & Val(rsAgri.Fields("Fig_5502").Value & "") & "")
                    End If
                    WriteJSON("},")


                Else

                    ' With no positive amounts, 2024 and later years still write OthersInc with a
                    ' zero dividend, while earlier years leave it out.
                    If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                        WriteJSON("" & """OthersInc" & """:")
                        WriteJSON("{")
                        WriteJSON("" & """NatureofDescDivName" & """:""Dividend" & """,")
                        WriteJSON("" & """OthDividendAmt" & """:" & "0" & "")
                        WriteJSON("},")

                    End If

                End If


                WriteJSON("" & """InterestInc" & """" & ":" & Val(rsAgri.Fields("Fig_5501").Value & "") & ",")
                WriteJSON("" & """GrossAgriRecpt" & """" & ":" & Val(rsAgri.Fields("num_10b_8").Value & "") & ",")
                WriteJSON("" & """ExpIncAgri" & """" & ":" & Val(rsAgri.Fields("num_10ba_8").Value & "") & ",")
                ' UnabAgriLossPrev8 is always written as 0.
                WriteJSON("" & """UnabAgriLossPrev8" & """" & ":" & 0 & ",")
                WriteJSON("" & """NetAgriIncOrOthrIncRule7" & """" & ":" & Val(rsAgri.Fields("Fig_5505").Value & "") & ",")

                ' This is the same sum tested before the OthersInc block.
                WriteJSON("" & """Others" & """" & ":" & Val(rsAgri.Fields("Fig_5504").Value & "") + Val(rsAgri.Fields("Fig_5502").Value & "") & ",")

                If Val(Mid(GlYear, 1, 14)) < 2021 Then
                    WriteJSON("" & """IncNotChrgblToTax" & """" & ":" & 0 & ",")
                End If
                ' PassThrIncNotChrgblTax carries the txt1 value read from the EXE_PTI row, or 0
                ' when there is none.
                WriteJSON("" & """PassThrIncNotChrgblTax" & """" & ":" & Exetaxrate & ",")
                WriteJSON("" & """IncChrgblAsPerDTAA" & """" & ":" & TotDTAAInc & ",")
                ' Example: Fig_5520 = 1000, a DTAA total of 500 and an EXE_PTI value of 200 give
                ' 1700. This is the last property, so it has no comma.
                WriteJSON("" & """TotalExemptInc" & """" & ":" & Val(rsAgri.Fields("Fig_5520").Value & "") + TotDTAAInc + Exetaxrate & "")


            Else

                ' Reached when the schedule was opened only by DTAA rows or by the year, so the
                ' ret_misc figures are written as zeros.
                WriteJSON("" & """InterestInc" & """" & ":" & "0" & ",")
                WriteJSON("" & """GrossAgriRecpt" & """" & ":" & "0" & ",")
                WriteJSON("" & """ExpIncAgri" & """" & ":" & "0" & ",")
                WriteJSON("" & """UnabAgriLossPrev8" & """" & ":" & "0" & ",")
                WriteJSON("" & """NetAgriIncOrOthrIncRule7" & """" & ":" & "0" & ",")

                If Val(Mid(GlYear, 1, 4)) >= 2024 Then


                    WriteJSON("" & """OthersInc" & """:")
                    WriteJSON("{")
                    WriteJSON("" & """NatureofDescDivName" & """:""Dividend" & """,")
                    WriteJSON("" & """OthDividendAmt" & """:" & "0" & "")
                    WriteJSON("},")

                End If


                WriteJSON("" & """Others" & """" & ":" & "0" & ",")
                If Val(Mid(GlYear, 1, 14)) < 2021 Then
                    WriteJSON("" & """IncNotChrgblToTax" & """" & ":" & "0" & ",")
                End If
                WriteJSON("" & """PassThrIncNotChrgblTax" & """" & ":" & Exetaxrate & ",")
                WriteJSON("" & """IncChrgblAsPerDTAA" & """" & ":" & TotDTAAInc & ",")
                ' Without a ret_misc row there is no Fig_5520, so the total is only the DTAA sum
                ' plus the EXE_PTI value.
                WriteJSON("" & """TotalExemptInc" & """" & ":" & TotDTAAInc + Exetaxrate & "")

            End If

            ' The closing comma means the caller must write another member after this schedule.
            WriteJSON("},")
        End If

        ' Closed here, outside the If, because it was opened unconditionally before the test;
        ' rsAgriDIS is closed after each of its uses.
        rsAgri.Close()
        rsAgri = Nothing
        rsAgriDIS = Nothing

    End Sub

End Class
