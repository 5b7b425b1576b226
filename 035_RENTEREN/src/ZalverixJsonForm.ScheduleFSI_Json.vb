' Writes the ScheduleFSI JSON fragment from the ret_taxes rows that match the current Glcode, with
' d_type 'REB90' and a rate_intt other than '0'. Each row becomes one ScheduleFSIDtls element. It
' holds the identifying fields, five income-head blocks and a TotalCountryWise block. All text
' goes out through WriteJSON in order, so the fragment depends on whatever the caller wrote before
' it and on what it writes after. The year prefix of GlYear decides some key names and default
' values.
Imports ADODB

Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Takes no parameters. It reads the shared Glcode, GlYear and con, and it produces output only
    ''' through WriteJSON. If no row matches, it writes nothing at all.
    ''' </summary>
    Private Sub SchFSIJSON()
        Dim i As Double, rs As Recordset, j As Double, p As Double
        i = 1
        rs = New Recordset
        j = 0
        p = 0
        ' A client-side static cursor lets RecordCount report the real row count, so the test
        ' below can use it. A server-side forward-only cursor can report -1 instead.
        rs.CursorLocation = CursorLocationEnum.adUseClient

        ' Single quotes in Glcode are doubled before they are placed in the literal. rate_intt is
        ' compared as text against '0', so a row whose rate_intt is stored as '0.00' still passes
        ' this filter.
        rs.Open("select * from ret_taxes where rate_intt <> '0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, _
        CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)


        ' With no matching rows, the ScheduleFSI key is left out entirely. No empty array is
        ' written.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            WriteJSON("""ScheduleFSI"":")
            WriteJSON("{")
            WriteJSON("""ScheduleFSIDtls"":")
            WriteJSON("[")
            Do While rs.EOF = False
                WriteJSON("{")
                ' Backslashes are doubled before quotes are escaped. In the reverse order, the
                ' backslash added before each quote would itself be doubled, which ends the JSON
                ' string early. A null field becomes "" through the & "" concatenation.
                WriteJSON("""CountryName"":""" & Replace(Replace(rs.Fields("name_bank").Value & "", "\", "\\"), Chr(34), "\" & Chr(34)) & Chr(34) & ",")
                ' Only the first four characters of GlYear are read. For "2023-24", Val gives
                ' 2023, which selects CountryCodeExcludingIndia. For "2021-22", Val gives 2021,
                ' which keeps CountryCode.
                If Val(Mid(GlYear, 1, 4)) < 2022 Then
                    WriteJSON("""CountryCode"":""" & Replace(Replace(rs.Fields("add_bank1").Value & "", "\", "\\"), Chr(34), "\" & Chr(34)) & Chr(34) & ",")
                Else
                    WriteJSON("""CountryCodeExcludingIndia"":""" & Replace(Replace(rs.Fields("add_bank1").Value & "", "\", "\\"), Chr(34), "\" & Chr(34)) & Chr(34) & ",")
                End If
                WriteJSON("""TaxIdentificationNo"":""" & Replace(Replace(rs.Fields("add_bank2").Value & "", "\", "\\"), Chr(34), "\" & Chr(34)) & Chr(34) & ",")
                WriteJSON("""IncFromSal"":")
                WriteJSON("{")
                ' The salary block is filled only when the "year" column parses as a positive
                ' number. Val yields 0 for null, empty or non-numeric text, which leads to the
                ' all-zero branch.
                If Val(rs.Fields("year").Value & "") > 0 Then
                    WriteJSON("""IncFrmOutsideInd"":" & Val(rs.Fields("year").Value & "") & ",")
                    WriteJSON("""TaxPaidOutsideInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                    ' TaxPayableinInd is the smaller of last_amt and rate_intt. With last_amt 500
                    ' and rate_intt 300, it writes 300. With last_amt 200, or with both values
                    ' equal, it writes last_amt. The same rule is repeated in every block below.
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("last_amt").Value & "") & ",")
                    End If
                    WriteJSON("""TaxReliefinInd"":" & Val(rs.Fields("last_amt").Value & "") & ",")

                    ' A non-empty state value is written without the backslash and quote escaping
                    ' that the text fields above receive.
                    If rs.Fields("state").Value & "" <> "" Then
                        WriteJSON("""DTAAReliefUs90or90A"":""" & rs.Fields("state").Value & "" & Chr(34) & "")
                    Else
                        ' When state is empty, the default depends on the year prefix. A prefix of
                        ' 2024 or later gives "NA", and earlier years give "a".
                        If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                            WriteJSON("""DTAAReliefUs90or90A"":""NA""")
                        Else
                            WriteJSON("""DTAAReliefUs90or90A"":""a""")
                        End If

                    End If

                Else
                    ' A zero head writes four zero members and no DTAAReliefUs90or90A. The last
                    ' member has no trailing comma, so the "}," that follows still forms valid
                    ' JSON.
                    WriteJSON("""IncFrmOutsideInd"":0,")
                    WriteJSON("""TaxPaidOutsideInd"":0,")
                    WriteJSON("""TaxPayableinInd"":0,")
                    WriteJSON("""TaxReliefinInd"":0")
                End If
                WriteJSON("},")
                WriteJSON("""IncFromHP"":")
                WriteJSON("{")

                ' The house-property block uses the same rules as the salary block, but its income
                ' comes from nat_payment. TaxPaidOutsideInd repeats the row's single rate_intt
                ' value.
                If Val(rs.Fields("nat_payment").Value & "") > 0 Then
                    WriteJSON("""IncFrmOutsideInd"":" & Val(rs.Fields("nat_payment").Value & "") & ",")
                    WriteJSON("""TaxPaidOutsideInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("last_amt").Value & "") & ",")

                    End If
                    WriteJSON("""TaxReliefinInd"":" & Val(rs.Fields("last_amt").Value & "") & ",")
                    If rs.Fields("state").Value & "" <> "" Then
                        WriteJSON("""DTAAReliefUs90or90A"":""" & rs.Fields("state").Value & "" & Chr(34) & "")
                    Else
                        If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                            WriteJSON("""DTAAReliefUs90or90A"":""NA""")
                        Else
                            WriteJSON("""DTAAReliefUs90or90A"":""a""")
                        End If
                    End If
                Else
                    WriteJSON("""IncFrmOutsideInd"":0,")
                    WriteJSON("""TaxPaidOutsideInd"":0,")
                    WriteJSON("""TaxPayableinInd"":0,")
                    WriteJSON("""TaxReliefinInd"":0")
                End If
                WriteJSON("},")
                WriteJSON("""IncFromBusiness"":")
                WriteJSON("{")

                ' The business block takes its income from fig_tot1 and has the same structure and
                ' defaults as the blocks above.
                If Val(rs.Fields("fig_tot1").Value & "") > 0 Then
                    WriteJSON("""IncFrmOutsideInd"":" & Val(rs.Fields("fig_tot1").Value & "") & ",")
                    WriteJSON("""TaxPaidOutsideInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("last_amt").Value & "") & ",")
                    End If
                    WriteJSON("""TaxReliefinInd"":" & Val(rs.Fields("last_amt").Value & "") & ",")

                    If rs.Fields("state").Value & "" <> "" Then
                        WriteJSON("""DTAAReliefUs90or90A"":""" & rs.Fields("state").Value & "" & Chr(34) & "")
                    Else
                        If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                            WriteJSON("""DTAAReliefUs90or90A"":""NA""")
                        Else
                            WriteJSON("""DTAAReliefUs90or90A"":""a""")
                        End If
                    End If
                Else
                    WriteJSON("""IncFrmOutsideInd"":0,")
                    WriteJSON("""TaxPaidOutsideInd"":0,")
                    WriteJSON("""TaxPayableinInd"":0,")
                    WriteJSON("""TaxReliefinInd"":0")
                End If
                WriteJSON("},")
                WriteJSON("""IncCapGain"":")
                WriteJSON("{")

                ' The capital-gains block takes its income from fig_tot2.
                If Val(rs.Fields("fig_tot2").Value & "") > 0 Then
                    WriteJSON("""IncFrmOutsideInd"":" & Val(rs.Fields("fig_tot2").Value & "") & ",")
                    WriteJSON("""TaxPaidOutsideInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("last_amt").Value & "") & ",")

                    End If
                    WriteJSON("""TaxReliefinInd"":" & Val(rs.Fields("last_amt").Value & "") & ",")

                    If rs.Fields("state").Value & "" <> "" Then

                        WriteJSON("""DTAAReliefUs90or90A"":""" & rs.Fields("state").Value & "" & Chr(34) & "")
                    Else
                        If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                            WriteJSON("""DTAAReliefUs90or90A"":""NA""")
                        Else
                            WriteJSON("""DTAAReliefUs90or90A"":""a""")
                        End If
                    End If

                Else
                    WriteJSON("""IncFrmOutsideInd"":0,")
                    WriteJSON("""TaxPaidOutsideInd"":0,")
                    WriteJSON("""TaxPayableinInd"":0,")
                    WriteJSON("""TaxReliefinInd"":0")
                End If
                WriteJSON("},")
                WriteJSON("""IncOthSrc"":")
                WriteJSON("{")

                ' The other-sources block takes its income from circle. It is followed by the
                ' total, so it ends with "}," like the earlier blocks.
                If Val(rs.Fields("circle").Value & "") > 0 Then
                    WriteJSON("""IncFrmOutsideInd"":" & Val(rs.Fields("circle").Value & "") & ",")
                    WriteJSON("""TaxPaidOutsideInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("last_amt").Value & "") & ",")
                    End If
                    WriteJSON("""TaxReliefinInd"":" & Val(rs.Fields("last_amt").Value & "") & ",")

                    If rs.Fields("state").Value & "" <> "" Then
                        WriteJSON("""DTAAReliefUs90or90A"":""" & rs.Fields("state").Value & "" & Chr(34) & "")
                    Else
                        If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                            WriteJSON("""DTAAReliefUs90or90A"":""NA""")
                        Else
                            WriteJSON("""DTAAReliefUs90or90A"":""a""")
                        End If
                    End If

                Else
                    WriteJSON("""IncFrmOutsideInd"":0,")
                    WriteJSON("""TaxPaidOutsideInd"":0,")
                    WriteJSON("""TaxPayableinInd"":0,")
                    WriteJSON("""TaxReliefinInd"":0")
                End If
                WriteJSON("},")
                WriteJSON("""TotalCountryWise"":")
                WriteJSON("{")

                ' TotalCountryWise is always written with amt_recd as income, whether or not it is
                ' positive. It has no zero branch and no DTAAReliefUs90or90A member.
                WriteJSON("""IncFrmOutsideInd"":" & Val(rs.Fields("amt_recd").Value & "") & ",")
                WriteJSON("""TaxPaidOutsideInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                    WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("rate_intt").Value & "") & ",")
                Else
                    WriteJSON("""TaxPayableinInd"":" & Val(rs.Fields("last_amt").Value & "") & ",")
                End If
                ' This member has no trailing comma because it is the last one in
                ' TotalCountryWise.
                WriteJSON("""TaxReliefinInd"":" & Val(rs.Fields("last_amt").Value & "") & "")

                WriteJSON("}")
                ' The cursor moves before the element is closed, so EOF can decide the closing
                ' text. A comma follows only when another row remains, which keeps a trailing
                ' comma out of the array.
                rs.MoveNext()
                If rs.EOF = False Then
                    WriteJSON("},")
                Else
                    WriteJSON("}")
                End If

            Loop
            WriteJSON("]")
            ' The wrapper object ends with a comma, so the caller must write another member after
            ' ScheduleFSI. When no rows match, this comma is not written either.
            WriteJSON("},")
        End If
        ' The recordset is closed whether or not any rows were found.
        rs.Close()
        rs = Nothing
    End Sub

End Class
