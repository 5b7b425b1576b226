' Writes the ScheduleFSI section of a JSON document, with one entry for each ret_taxes row that
' matches the current Glcode, has d_type REB90 and has rate_intt not equal to '0'. Each row
' becomes an object holding country fields and five blocks: house property, business, capital
' gains, other sources and a country total. WriteJSON appends the text fragments in the order they
' are called. Numeric columns pass through Val, so null or blank values become 0. The first four
' characters of GlYear choose some key names and defaults, and when the query returns no rows
' nothing is written.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    Private Sub SchFSIJSON()

        Dim zalverix As Double
        zalverix = 1
        Dim rsfsi As New ADODB.Recordset
        Dim totd As Double, totds As Double
        totd = 0
        totds = 0
        ' A client-side cursor makes RecordCount return the actual number of rows, because a
        ' server-side cursor in ADO can report -1 and the test below would fail.
        rsfsi.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and any single quote in it is doubled, so a code containing an
        ' apostrophe stays inside the SQL literal. rate_intt is compared with the text '0'.
        rsfsi.Open("select * from ret_taxes where rate_intt <> '0' and code = " & "'" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no matching rows the ScheduleFSI key is left out of the output entirely, not
        ' written as an empty array.
        If rsfsi.RecordCount > 0 Then
            rsfsi.MoveFirst()

            WriteJSON("""ScheduleFSI"":")
            WriteJSON("{")
            WriteJSON("""ScheduleFSIDtls"":")
            WriteJSON("[")
            ' Each pass writes one array element. Commas between elements are placed after
            ' MoveNext at the bottom of the loop.
            Do While rsfsi.EOF = False
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rsfsi.Fields("name_bank").Value & "" & """" & ",")
                ' The year is the first four characters of GlYear read as a number. For example,
                ' "2023-24" gives 2023, which is at least 2022, so the newer key
                ' CountryCodeExcludingIndia is used.
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rsfsi.Fields("add_bank1").Value & "" & """" & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rsfsi.Fields("add_bank1").Value & "" & """" & ",")
                End If
                WriteJSON("""TaxIdentificationNo"":""" & rsfsi.Fields("add_bank2").Value & "" & """" & ",")
                WriteJSON("""IncFromHP"":")
                WriteJSON("{")

                ' The house-property figures are written only when nat_payment is positive.
                ' Otherwise four zero fields are written and the DTAAReliefUs90or90A key is left
                ' out.
                If Val(rsfsi.Fields("nat_payment").Value & "") > 0 Then
                    WriteJSON("""IncFrmOutsideInd"":" & Val(rsfsi.Fields("nat_payment").Value & "") & ",")
                    WriteJSON("""TaxPaidOutsideInd"":" & Val(rsfsi.Fields("rate_intt").Value & "") & ",")
                    ' This writes the smaller of last_amt and rate_intt. For example, last_amt 500
                    ' and rate_intt 300 gives 300, while last_amt 200 and rate_intt 300 gives 200.
                    If Val(rsfsi.Fields("last_amt").Value & "") > Val(rsfsi.Fields("rate_intt").Value & "") Then
                        WriteJSON("""TaxPayableinInd"":" & Val(rsfsi.Fields("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON("""TaxPayableinInd"":" & Val(rsfsi.Fields("last_amt").Value & "") & ",")
                    End If
                    ' TaxReliefinInd is always last_amt, whichever value TaxPayableinInd received
                    ' just above.
                    WriteJSON("""TaxReliefinInd"":" & Val(rsfsi.Fields("last_amt").Value & "") & ",")
                    ' DTAAReliefUs90or90A is the last key in the block, so no comma follows it. A
                    ' blank or null state falls back to a year-dependent default.
                    If rsfsi.Fields("state").Value & "" <> "" Then
                        WriteJSON("""DTAAReliefUs90or90A"":""" & rsfsi.Fields("state").Value & "" & """" & "")
                    Else

                        ' A GlYear starting "2024" or later writes "NA". An earlier year such as
                        ' "2023-24" writes "a".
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
                ' This follows the same pattern as the house-property block, with fig_tot1 as the
                ' income and the same shared rate_intt, last_amt and state values.
                If Val(rsfsi.Fields("fig_tot1").Value & "") > 0 Then
                    WriteJSON("""IncFrmOutsideInd"":" & Val(rsfsi.Fields("fig_tot1").Value & "") & ",")
                    WriteJSON("""TaxPaidOutsideInd"":" & Val(rsfsi.Fields("rate_intt").Value & "") & ",")
                    If Val(rsfsi.Fields("last_amt").Value & "") > Val(rsfsi.Fields("rate_intt").Value & "") Then
                        WriteJSON("""TaxPayableinInd"":" & Val(rsfsi.Fields("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON("""TaxPayableinInd"":" & Val(rsfsi.Fields("last_amt").Value & "") & ",")
                    End If
                    WriteJSON("""TaxReliefinInd"":" & Val(rsfsi.Fields("last_amt").Value & "") & ",")
                    If rsfsi.Fields("state").Value & "" <> "" Then
                        WriteJSON("""DTAAReliefUs90or90A"":""" & rsfsi.Fields("state").Value & "" & """" & "")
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
                ' This is the same pattern again, with fig_tot2 as the income value.
                If Val(rsfsi.Fields("fig_tot2").Value & "") > 0 Then
                    WriteJSON("""IncFrmOutsideInd"":" & Val(rsfsi.Fields("fig_tot2").Value & "") & ",")
                    WriteJSON("""TaxPaidOutsideInd"":" & Val(rsfsi.Fields("rate_intt").Value & "") & ",")
                    If Val(rsfsi.Fields("last_amt").Value & "") > Val(rsfsi.Fields("rate_intt").Value & "") Then
                        WriteJSON("""TaxPayableinInd"":" & Val(rsfsi.Fields("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON("""TaxPayableinInd"":" & Val(rsfsi.Fields("last_amt").Value & "") & ",")
                    End If
                    WriteJSON("""TaxReliefinInd"":" & Val(rsfsi.Fields("last_amt").Value & "") & ",")
                    If rsfsi.Fields("state").Value & "" <> "" Then
                        WriteJSON("""DTAAReliefUs90or90A"":""" & rsfsi.Fields("state").Value & "" & """" & "")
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
                ' This is the same pattern again, with circle as the income value.
                If Val(rsfsi.Fields("circle").Value & "") > 0 Then
                    WriteJSON("""IncFrmOutsideInd"":" & Val(rsfsi.Fields("circle").Value & "") & ",")
                    WriteJSON("""TaxPaidOutsideInd"":" & Val(rsfsi.Fields("rate_intt").Value & "") & ",")
                    If Val(rsfsi.Fields("last_amt").Value & "") > Val(rsfsi.Fields("rate_intt").Value & "") Then
                        WriteJSON("""TaxPayableinInd"":" & Val(rsfsi.Fields("rate_intt").Value & "") & ",")
                    Else
                        WriteJSON("""TaxPayableinInd"":" & Val(rsfsi.Fields("last_amt").Value & "") & ",")
                    End If
                    WriteJSON("""TaxReliefinInd"":" & Val(rsfsi.Fields("last_amt").Value & "") & ",")
                    If rsfsi.Fields("state").Value & "" <> "" Then
                        WriteJSON("""DTAAReliefUs90or90A"":""" & rsfsi.Fields("state").Value & "" & """" & "")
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


                ' The total block is written for every row, whatever the income values, and takes
                ' its income from amt_recd. It has no DTAAReliefUs90or90A key.
                WriteJSON("""TotalCountryWise"":")
                WriteJSON("{")
                WriteJSON("""IncFrmOutsideInd"":" & Val(rsfsi.Fields("amt_recd").Value & "") & ",")
                WriteJSON("""TaxPaidOutsideInd"":" & Val(rsfsi.Fields("rate_intt").Value & "") & ",")
                If Val(rsfsi.Fields("last_amt").Value & "") > Val(rsfsi.Fields("rate_intt").Value & "") Then
                    WriteJSON("""TaxPayableinInd"":" & Val(rsfsi.Fields("rate_intt").Value & "") & ",")
                Else
                    WriteJSON("""TaxPayableinInd"":" & Val(rsfsi.Fields("last_amt").Value & "") & ",")
                End If
                WriteJSON("""TaxReliefinInd"":" & Val(rsfsi.Fields("last_amt").Value & "") & "")
                WriteJSON("}")
                ' The cursor moves before the EOF check, so the comma is written only when another
                ' element follows. The last element closes with a bare brace, which keeps the
                ' array valid.
                rsfsi.MoveNext()
                If rsfsi.EOF = False Then
                    WriteJSON("},")
                Else
                    WriteJSON("}")
                End If

            Loop
            ' This closes the ScheduleFSIDtls array, then writes "}," to close the ScheduleFSI
            ' object.
            WriteJSON("]")
            WriteJSON("},")
        End If
        ' The recordset is closed whether or not any rows were written.
        rsfsi.Close()
        rsfsi = Nothing
    End Sub
End Class
