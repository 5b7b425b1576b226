' Builds two JSON fragments, the foreign tax relief schedule (ScheduleTR1) and the foreign income
' schedule (ScheduleFSI), from the ret_taxes rows of type REB90 for the current Glcode. The text
' is written piece by piece through WriteJSON, with q supplying the quote around each key. Both
' methods open a client-side recordset and write nothing when it is empty. Otherwise each writes a
' named object holding an array with one element per row. The first four characters of Glyear
' choose the country code key (from 2022) and whether relief is split into DTAA and not-DTAA (from
' 2024). SchTR1JSON also leaves its DTAA and not-DTAA relief totals in GL90 and GL91.
Imports ADODB
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    Private Sub SchTR1JSON()
        ' Reset first, so a code with no REB90 rows leaves both shared totals at zero instead of
        ' keeping values from an earlier run.
        GL90 = 0
        GL91 = 0
        Dim TotalRel As Double = 0.0
        Dim KeepTrack As Double = 1.0
        Dim Rst11 As New Recordset
        Dim GLTax As Double = 0.0
        Dim DTAATax As Double = 0.0
        Dim NOTDTAATax As Double = 0.0
        'country wise relief
        Rst11.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled, so a name containing an apostrophe still forms a
        ' valid SQL literal.
        Rst11.Open("select * from ret_taxes where rate_intt <> '0' and " & "code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Rst11.RecordCount > 0 Then
            Rst11.MoveFirst()

            ' The schedule key and its brackets are written only when at least one row exists, so
            ' a code with no foreign tax rows gets no ScheduleTR1 key at all.
            WriteJSON(q + "ScheduleTR1" + q + ":")
            WriteJSON("{")

            WriteJSON(q + "ScheduleTR" + q + ":")
            WriteJSON("[")

            Do While Not Rst11.EOF
                WriteJSON("{")
                ' A row is written when it has tax paid abroad, as the query asks, also with zero
                ' relief (TaxReliefOutsideIndia 0), so the array holds every row the totals add.
                If Val(Rst11("rate_intt").Value & "") <> 0 Then
                    WriteJSON(q + "CountryName" + q & ":" & q & "" & Rst11("name_bank").Value & "" & q & "" & ",")
                    If Val(Mid(Glyear, 1, 4)) >= 2022 Then
                        ' From 2022 the code goes through Val, so leading zeros are dropped and
                        ' text without leading digits becomes 0 (for example "007" is written as
                        ' "7"); earlier years copy the stored text unchanged.
                        WriteJSON(q + "CountryCodeExcludingIndia" + q & ":" & q & "" & Val(Rst11("add_bank1").Value & "") & q & ",")
                    Else
                        WriteJSON(q + "CountryCode" + q & ":" & q & "" & Rst11("add_bank1").Value & "" & q & "" & ",")
                    End If
                    WriteJSON(q + "TaxIdentificationNo" + q & ":" & q & "" & Rst11("add_bank2").Value & "" & q & "" & ",")
                    WriteJSON(q + "TaxPaidOutsideIndia" + q & ":" & Val(Rst11("rate_intt").Value & "") & ",")
                    WriteJSON(q + "TaxReliefOutsideIndia" + q & ":" & Val(Rst11("last_amt").Value & "") & ",")

                    ' Before 2024 every row is reported under section 90. From 2024 a row is
                    ' reported under 90 only when state is neither empty nor "NA"; otherwise it is
                    ' reported under 91.
                    If Val(Mid(Glyear, 1, 4)) < 2024 Then ''Before 2023_24 there is no option of DTAA and NOTDTAA so considering all as DTAA
                        WriteJSON(q + "ReliefClaimedUsSection" + q & ":" & q & "90" & q)
                    Else
                        If Rst11("state").Value & "" <> "" And Rst11("state").Value & "" <> "NA" Then
                            WriteJSON(q + "ReliefClaimedUsSection" + q & ":" & q & "90" & q)
                        Else
                            WriteJSON(q + "ReliefClaimedUsSection" + q & ":" & q & "91" & q)
                        End If
                    End If

                End If
                ' Totals are added for every row, including one whose Val of rate_intt is zero and
                ' whose object was therefore left empty above.
                GLTax = GLTax + Val(Rst11("rate_intt").Value & "")
                TotalRel = TotalRel + Val(Rst11("last_amt").Value & "")

                ' And binds tighter than Or, so this reads as (state set and not "NA") Or year
                ' before 2024, the same choice as the section code above. Example for 2024:
                ' last_amt 500 with state "X" and 300 with empty state gives DTAA 500, NotDTAA 300
                ' and total relief 800.
                If Rst11("state").Value & "" <> "" And Rst11("state").Value & "" <> "NA" Or Val(Mid(Glyear, 1, 4)) < 2024 Then ''Before 2023_24 there is no option of DTAA and NOTDTAA so considering all as DTAA
                    DTAATax = DTAATax + Val(Rst11("last_amt").Value & "")
                Else
                    NOTDTAATax = NOTDTAATax + Val(Rst11("last_amt").Value & "")
                End If

                ' The comma decision is made after MoveNext: the last element gets a bare closing
                ' brace, so the array has no trailing comma.
                Rst11.MoveNext()
                If Not Rst11.EOF Then
                    WriteJSON("},")
                Else
                    WriteJSON("}")
                End If
            Loop


            WriteJSON("],")

            WriteJSON(q + "TotalTaxPaidOutsideIndia" + q & ":" & GLTax & ",")
            WriteJSON(q + "TotalTaxReliefOutsideIndia" + q & ":" & TotalRel & ",")

            WriteJSON(q + "TaxReliefOutsideIndiaDTAA" + q & ":" & DTAATax & ",")
            WriteJSON(q + "TaxReliefOutsideIndiaNotDTAA" + q & ":" & NOTDTAATax & ",")

            ' No comma follows the flag, because it is the last property inside ScheduleTR1.
            WriteJSON(q + "TaxPaidOutsideIndFlg" + q & ":" & q & "NO" & q)

            ' The schedule object ends with a comma, so whatever writes after this method must
            ' supply the next property of the enclosing object.
            WriteJSON("},")
            ' These totals are set only after the whole schedule is written, and only when rows
            ' exist.
            GL90 = DTAATax ''int.Enterd Amount
            GL91 = NOTDTAATax
        End If
        ' The recordset is closed on both paths, including when no rows were returned.
        Rst11.Close()
        Rst11 = Nothing
    End Sub
    ''' <summary>
    ''' Writes ScheduleFSI from the same REB90 rows as SchTR1JSON. It does not change GL90 or GL91.
    ''' </summary>
    Private Sub SchFSIJSON()
        Dim KeepTrack As Double = 1.0
        Dim Rst11 As New Recordset
        Dim TotalRel As Double = 0.0
        Dim GLTax As Double = 0.0
        'country wise relief
        Rst11.CursorLocation = CursorLocationEnum.adUseClient
        Rst11.Open("select * from ret_taxes where rate_intt <> '0' and " & "code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'REB90')", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Rst11.RecordCount > 0 Then
            Rst11.MoveFirst()

            WriteJSON(q + "ScheduleFSI" + q & ":")
            WriteJSON("{")

            WriteJSON(q + "ScheduleFSIDtls" + q & ":")
            WriteJSON("[")

            ' Each row becomes one element with four income heads and a TotalCountryWise block.
            ' The heads take their income from the year, nat_payment, fig_tot2 and circle fields
            ' in that order.
            Do While Not Rst11.EOF
                WriteJSON("{")

                WriteJSON(q + "CountryName" + q & ":" & q & "" & Rst11("name_bank").Value & "" & q & "" & ",")
                If Val(Mid(Glyear, 1, 4)) >= 2022 Then
                    WriteJSON(q + "CountryCodeExcludingIndia" + q & ":" & q & "" & Val(Rst11("add_bank1").Value & "") & q & ",")
                Else
                    WriteJSON(q + "CountryCode" + q & ":" & q & "" & Rst11("add_bank1").Value & "" & q & "" & ",")
                End If
                WriteJSON(q + "TaxIdentificationNo" + q & ":" & q & "" & Rst11("add_bank2").Value & "" & q & "" & ",")

                ' A head with positive income reports the whole row's rate_intt and last_amt as
                ' tax paid and relief; these amounts are not divided between heads. A head whose
                ' income is zero or below gets four zero amounts and no DTAA field.
                WriteJSON(q + "IncFromSal" + q & ":")
                WriteJSON("{")
                If Val(Rst11("year").Value & "") > 0 Then
                    WriteJSON(q + "IncFrmOutsideInd" + q & ":" & Val(Rst11("year").Value & "") & ",")
                    WriteJSON(q + "TaxPaidOutsideInd" + q & ":" & Val(Rst11("rate_intt").Value & "") & ",")

                    ' The tax payable is the smaller of relief and tax paid. For example,
                    ' rate_intt 1200 with last_amt 1500 gives 1200, and last_amt 800 gives 800.
                    If Val(Rst11("last_amt").Value & "") > Val(Rst11("rate_intt").Value & "") Then
                        WriteJSON(q + "TaxPayableinInd" + q & ":" & Val(Rst11("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON(q + "TaxPayableinInd" + q & ":" & Val(Rst11("last_amt").Value & "") & ",")
                    End If

                    WriteJSON(q + "TaxReliefinInd" + q & ":" & Val(Rst11("last_amt").Value & "") & ",")
                    ' A non-empty state is copied into the DTAA field as it stands. An empty state
                    ' gives "NA" from 2024 and "a" before 2024.
                    If Rst11("state").Value & "" <> "" Then
                        WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "" & Rst11("state").Value & "" & q & "")
                    Else
                        If Val(Mid(Glyear, 1, 4)) >= 2024 Then '' after 2023_24 there is no dtaa option so putting all as NOT DTAA
                            WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "NA" & q)
                        Else
                            WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "a" & q)
                        End If

                    End If
                Else
                    WriteJSON(q + "IncFrmOutsideInd" + q & ":0,")
                    WriteJSON(q + "TaxPaidOutsideInd" + q & ":0,")
                    WriteJSON(q + "TaxPayableinInd" + q & ":0,")
                    WriteJSON(q + "TaxReliefinInd" + q & ":0")
                End If
                ' Each head object ends with a comma because another head or the totals block
                ' always follows it.
                WriteJSON("}" & ",")
                WriteJSON(q + "IncFromHP" + q & ":")
                WriteJSON("{")
                ' The house property head follows the same rules as the salary head, with
                ' nat_payment as its income.
                If Val(Rst11("nat_payment").Value & "") > 0 Then
                    WriteJSON(q + "IncFrmOutsideInd" + q & ":" & Val(Rst11("nat_payment").Value & "") & ",")
                    WriteJSON(q + "TaxPaidOutsideInd" + q & ":" & Val(Rst11("rate_intt").Value & "") & ",")

                    If Val(Rst11("last_amt").Value & "") > Val(Rst11("rate_intt").Value & "") Then
                        WriteJSON(q + "TaxPayableinInd" + q & ":" & Val(Rst11("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON(q + "TaxPayableinInd" + q & ":" & Val(Rst11("last_amt").Value & "") & ",")
                    End If

                    WriteJSON(q + "TaxReliefinInd" + q & ":" & Val(Rst11("last_amt").Value & "") & ",")
                    If Rst11("state").Value & "" <> "" Then
                        WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "" & Rst11("state").Value & "" & q & "")
                    Else
                        If Val(Mid(Glyear, 1, 4)) >= 2024 Then '' after 2023_24 there is no dtaa option so putting all as NOT DTAA
                            WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "NA" & q)
                        Else
                            WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "a" & q)
                        End If
                    End If
                Else
                    WriteJSON(q + "IncFrmOutsideInd" + q & ":0,")
                    WriteJSON(q + "TaxPaidOutsideInd" + q & ":0,")
                    WriteJSON(q + "TaxPayableinInd" + q & ":0,")
                    WriteJSON(q + "TaxReliefinInd" + q & ":0")
                End If
                WriteJSON("}" & ",")
                WriteJSON(q + "IncCapGain" + q & ":")
                WriteJSON("{")
                ' The capital gains head follows the same rules, with fig_tot2 as its income.
                If Val(Rst11("fig_tot2").Value & "") > 0 Then
                    WriteJSON(q + "IncFrmOutsideInd" + q & ":" & Val(Rst11("fig_tot2").Value & "") & ",")
                    WriteJSON(q + "TaxPaidOutsideInd" + q & ":" & Val(Rst11("rate_intt").Value & "") & ",")

                    If Val(Rst11("last_amt").Value & "") > Val(Rst11("rate_intt").Value & "") Then
                        WriteJSON(q + "TaxPayableinInd" + q & ":" & Val(Rst11("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON(q + "TaxPayableinInd" + q & ":" & Val(Rst11("last_amt").Value & "") & ",")
                    End If

                    WriteJSON(q + "TaxReliefinInd" + q & ":" & Val(Rst11("last_amt").Value & "") & ",")
                    If Rst11("state").Value & "" <> "" Then
                        WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "" & Rst11("state").Value & "" & q & "")
                    Else
                        If Val(Mid(Glyear, 1, 4)) >= 2024 Then '' after 2023_24 there is no dtaa option so putting all as NOT DTAA
                            WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "NA" & q)
                        Else
                            WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "a" & q)
                        End If
                    End If
                Else
                    WriteJSON(q + "IncFrmOutsideInd" + q & ":0,")
                    WriteJSON(q + "TaxPaidOutsideInd" + q & ":0,")
                    WriteJSON(q + "TaxPayableinInd" + q & ":0,")
                    WriteJSON(q + "TaxReliefinInd" + q & ":0")
                End If
                WriteJSON("}" & ",")
                WriteJSON(q + "IncOthSrc" + q & ":")
                WriteJSON("{")
                ' The other sources head follows the same rules, with circle as its income.
                If Val(Rst11("circle").Value & "") > 0 Then
                    WriteJSON(q + "IncFrmOutsideInd" + q & ":" & Val(Rst11("circle").Value & "") & ",")

                    WriteJSON(q + "TaxPaidOutsideInd" + q & ":" & Val(Rst11("rate_intt").Value & "") & ",")



                    If Val(Rst11("last_amt").Value & "") > Val(Rst11("rate_intt").Value & "") Then
                        WriteJSON(q + "TaxPayableinInd" + q & ":" & Val(Rst11("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON(q + "TaxPayableinInd" + q & ":" & Val(Rst11("last_amt").Value & "") & ",")
                    End If

                    WriteJSON(q + "TaxReliefinInd" + q & ":" & Val(Rst11("last_amt").Value & "") & ",")
                    If Rst11("state").Value & "" <> "" Then
                        WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "" & Rst11("state").Value & "" & q & "")
                    Else
                        If Val(Mid(Glyear, 1, 4)) >= 2024 Then '' after 2023_24 there is no dtaa option so putting all as NOT DTAA
                            WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "NA" & q)
                        Else
                            WriteJSON(q + "DTAAReliefUs90or90A" + q & ":" & q & "a" & q)
                        End If
                    End If

                Else
                    WriteJSON(q + "IncFrmOutsideInd" + q & ":0,")
                    WriteJSON(q + "TaxPaidOutsideInd" + q & ":0,")
                    WriteJSON(q + "TaxPayableinInd" + q & ":0,")
                    WriteJSON(q + "TaxReliefinInd" + q & ":0")
                End If
                WriteJSON("}" & ",")
                WriteJSON(q + "TotalCountryWise" + q & ":")
                WriteJSON("{")

                ' The country total always writes all four amounts, even when every head was zero.
                ' Its income comes from amt_recd and is not recomputed from the four heads.
                WriteJSON(q + "IncFrmOutsideInd" + q & ":" & Val(Rst11("amt_recd").Value & "") & ",")
                WriteJSON(q + "TaxPaidOutsideInd" + q & ":" & Val(Rst11("rate_intt").Value & "") & ",")

                If Val(Rst11("last_amt").Value & "") > Val(Rst11("rate_intt").Value & "") Then
                    WriteJSON(q + "TaxPayableinInd" + q & ":" & Val(Rst11("rate_intt").Value & "") & ",")
                Else
                    WriteJSON(q + "TaxPayableinInd" + q & ":" & Val(Rst11("last_amt").Value & "") & ",")
                End If

                ' No comma here and a bare closing brace next, because TotalCountryWise is the
                ' last property of the row element.
                WriteJSON(q + "TaxReliefinInd" + q & ":" & Val(Rst11("last_amt").Value & "") & "")
                WriteJSON("}")
                Rst11.MoveNext()
                ' As in SchTR1JSON, EOF is checked after MoveNext so only elements that are not
                ' last get a separating comma.
                If Not Rst11.EOF Then
                    WriteJSON("},")
                Else
                    WriteJSON("}")
                End If



            Loop


            WriteJSON("]")

            ' As with ScheduleTR1, the closing brace carries a comma that expects a following
            ' property.
            WriteJSON("},")
        End If
        Rst11.Close()
        Rst11 = Nothing
    End Sub

End Class
