' Builds the ScheduleFSI section of a JSON return for the current code by reading foreign-income
' rows from ret_taxes and streaming them piece by piece through WriteJSON. Each matching row
' becomes one entry of the ScheduleFSIDtls array. An entry holds country identifiers and five
' income heads, and all five share one tax-paid figure and one relief figure. Commas between
' entries and members are written by hand, so the order of the WriteJSON calls fixes the shape of
' the output. When no row matches, nothing is written and the schedule is left out.
Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes straight to the JSON output through WriteJSON and returns nothing; it needs the
    ''' connection con open and Glcode set before it is called.
    ''' </summary>
    Public Sub SchFSIJSON()


        Dim strr As String
        Dim intTemp As Double
        Dim j As Double
        Dim rsTDS As New ADODB.Recordset
        Dim iCount As Double


        strr = ""
        j = 1
        intTemp = 0

        iCount = 0
        ' A client-side cursor makes RecordCount return the real row count, so the test below
        ' can rely on it.
        rsTDS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Selects only REB90 rows for this code whose rate_intt is not '0'; single quotes in
        ' Glcode are doubled so the value stays inside the SQL string literal.
        rsTDS.Open("select * from ret_taxes where rate_intt <> '0' and code = '" & Replace(Trim$(Glcode), "'", "''") & "' and d_type = 'REB90'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no matching rows the whole block is skipped, so neither the ScheduleFSI key nor its
        ' braces appear and only the recordset is closed.
        If rsTDS.RecordCount > 0 Then
            rsTDS.MoveFirst()
            ' Opens "ScheduleFSI":{"ScheduleFSIDtls":[ and the matching "]" and "}," are written
            ' after the loop.
            Call WriteJSON("""ScheduleFSI"":")
            Call WriteJSON("{")

            Call WriteJSON("""ScheduleFSIDtls"":")
            Call WriteJSON("[")


            Do While Not rsTDS.EOF

                ' Each row opens one array element; columns are read with & "" so a Null becomes
                ' an empty string, and Val of an empty string gives 0.
                Call WriteJSON("{")
                'ScheduleFSIDtls []
                'CountryName
                Call WriteJSON("""CountryName"":""" & JsonText(rsTDS!name_bank & "") & """" & ",")
                'CountryCodeExcludingIndia
                Call WriteJSON("""CountryCodeExcludingIndia"":""" & rsTDS!add_bank1 & "" & """" & ",")
                'TaxIdentificationNo
                Call WriteJSON("""TaxIdentificationNo"":""" & rsTDS!add_bank2 & "" & """" & ",")

                'IncFromHP
                Call WriteJSON("""IncFromHP"":")
                Call WriteJSON("{")

                ' Each income head is filled only when its own amount is nonzero: nat_payment
                ' feeds IncFromHP, fig_tot1 business, fig_tot2 capital gains, circle other sources
                ' and amt_recd the country total. Every head reuses rate_intt as tax paid outside
                ' and last_amt as relief.
                If Val(rsTDS!nat_payment & "") <> 0 Then
                    'IncFrmOutsideInd
                    Call WriteJSON("""IncFrmOutsideInd"":" & (Val(rsTDS!nat_payment & "")) & ",")
                    'TaxPaidOutsideInd
                    Call WriteJSON("""TaxPaidOutsideInd"":" & (Val(rsTDS!rate_intt & "")) & ",")
                    'TaxPayableinInd
                    If (Val(rsTDS!last_amt & "")) > (Val(rsTDS!rate_intt & "")) Then
                        ' TaxPayableinInd is the smaller of last_amt and rate_intt: with last_amt
                        ' 5000 and rate_intt 3000 it is 3000, with last_amt 2000 it is 2000; equal
                        ' values fall to the Else branch, which writes the same number.
                        Call WriteJSON("""TaxPayableinInd"":" & (Val(rsTDS!rate_intt & "")) & ",")
                    Else
                        Call WriteJSON("""TaxPayableinInd"":" & (Val(rsTDS!last_amt & "")) & ",")
                    End If
                    'TaxReliefinInd
                    Call WriteJSON("""TaxReliefinInd"":" & (Val(rsTDS!last_amt & "")) & "")
                Else
                    'IncFromHP
                    Call WriteJSON("""IncFrmOutsideInd"":0,")
                    ' A zero amount still writes all four members as 0 so the object keeps the
                    ' same keys; the last one has no comma because "}" follows.
                    Call WriteJSON("""TaxPaidOutsideInd"":0,")
                    Call WriteJSON("""TaxPayableinInd"":0,")
                    Call WriteJSON("""TaxReliefinInd"":0")

                End If

                'IncFromHP
                Call WriteJSON("},")

                'IncFromBusiness
                Call WriteJSON("""IncFromBusiness"":")
                Call WriteJSON("{")

                ' Here TaxReliefinInd ends with a comma because DTAAReliefUs90or90A follows, and
                ' that member is written only in this nonzero branch.
                If Val(rsTDS!fig_tot1 & "") <> 0 Then
                    'IncFrmOutsideInd
                    Call WriteJSON("""IncFrmOutsideInd"":" & (Val(rsTDS!fig_tot1 & "")) & ",")
                    'TaxPaidOutsideInd
                    Call WriteJSON("""TaxPaidOutsideInd"":" & (Val(rsTDS!rate_intt & "")) & ",")
                    'TaxPayableinInd
                    If (Val(rsTDS!last_amt & "")) > (Val(rsTDS!rate_intt & "")) Then
                        Call WriteJSON("""TaxPayableinInd"":" & (Val(rsTDS!rate_intt & "")) & ",")
                    Else
                        Call WriteJSON("""TaxPayableinInd"":" & (Val(rsTDS!last_amt & "")) & ",")
                    End If
                    'TaxReliefinInd
                    Call WriteJSON("""TaxReliefinInd"":" & (Val(rsTDS!last_amt & "")) & ",")
                    'DTAAReliefUs90or90A
                    If (rsTDS!state & "") <> "" Then
                        Call WriteJSON("""DTAAReliefUs90or90A"":""" & rsTDS!state & "" & """" & "")
                    Else
                        ' An empty state column writes the literal "a" as the DTAAReliefUs90or90A
                        ' value.
                        Call WriteJSON("""DTAAReliefUs90or90A"":""a""")
                    End If
                Else
                    'IncFromBusiness
                    Call WriteJSON("""IncFrmOutsideInd"":0,")
                    Call WriteJSON("""TaxPaidOutsideInd"":0,")
                    Call WriteJSON("""TaxPayableinInd"":0,")
                    Call WriteJSON("""TaxReliefinInd"":0")
                End If

                'IncFromBusiness
                Call WriteJSON("},")

                'IncCapGain
                Call WriteJSON("""IncCapGain"":")
                Call WriteJSON("{")

                If Val(rsTDS!fig_tot2 & "") <> 0 Then
                    'IncCapGain
                    Call WriteJSON("""IncFrmOutsideInd"":" & (Val(rsTDS!fig_tot2 & "")) & ",")
                    'TaxPaidOutsideInd
                    Call WriteJSON("""TaxPaidOutsideInd"":" & (Val(rsTDS!rate_intt & "")) & ",")
                    'TaxPayableinInd
                    If (Val(rsTDS!last_amt & "")) > (Val(rsTDS!rate_intt & "")) Then
                        Call WriteJSON("""TaxPayableinInd"":" & (Val(rsTDS!rate_intt & "")) & ",")
                    Else
                        Call WriteJSON("""TaxPayableinInd"":" & (Val(rsTDS!last_amt & "")) & ",")
                    End If
                    'TaxReliefinInd
                    Call WriteJSON("""TaxReliefinInd"":" & (Val(rsTDS!last_amt & "")) & "")
                Else
                    'IncCapGain
                    Call WriteJSON("""IncFrmOutsideInd"":0,")
                    Call WriteJSON("""TaxPaidOutsideInd"":0,")
                    Call WriteJSON("""TaxPayableinInd"":0,")
                    Call WriteJSON("""TaxReliefinInd"":0")
                End If

                'IncCapGain
                Call WriteJSON("},")

                'IncOthSrc
                Call WriteJSON("""IncOthSrc"":")
                Call WriteJSON("{")

                If Val(rsTDS!circle & "") <> 0 Then
                    'IncOthSrc
                    Call WriteJSON("""IncFrmOutsideInd"":" & (Val(rsTDS!circle & "")) & ",")
                    'TaxPaidOutsideInd
                    Call WriteJSON("""TaxPaidOutsideInd"":" & (Val(rsTDS!rate_intt & "")) & ",")
                    'TaxPayableinInd
                    If (Val(rsTDS!last_amt & "")) > (Val(rsTDS!rate_intt & "")) Then
                        Call WriteJSON("""TaxPayableinInd"":" & (Val(rsTDS!rate_intt & "")) & ",")
                    Else
                        Call WriteJSON("""TaxPayableinInd"":" & (Val(rsTDS!last_amt & "")) & ",")
                    End If
                    'TaxReliefinInd
                    Call WriteJSON("""TaxReliefinInd"":" & (Val(rsTDS!last_amt & "")) & "")
                Else
                    'IncOthSrc
                    Call WriteJSON("""IncFrmOutsideInd"":0,")
                    Call WriteJSON("""TaxPaidOutsideInd"":0,")
                    Call WriteJSON("""TaxPayableinInd"":0,")
                    Call WriteJSON("""TaxReliefinInd"":0")
                End If

                'IncOthSrc
                Call WriteJSON("},")


                'TotalCountryWise
                Call WriteJSON("""TotalCountryWise"":")
                Call WriteJSON("{")

                ' The country total is taken from amt_recd as stored rather than summed from the
                ' four heads above, so it matches their sum only if the columns agree; this object
                ' is the last member of the row and closes without a comma.
                If Val(rsTDS!amt_recd & "") <> 0 Then
                    'TotalCountryWise
                    Call WriteJSON("""IncFrmOutsideInd"":" & (Val(rsTDS!amt_recd & "")) & ",")
                    'TaxPaidOutsideInd
                    Call WriteJSON("""TaxPaidOutsideInd"":" & (Val(rsTDS!rate_intt & "")) & ",")
                    'TaxPayableinInd
                    If (Val(rsTDS!last_amt & "")) > (Val(rsTDS!rate_intt & "")) Then
                        Call WriteJSON("""TaxPayableinInd"":" & (Val(rsTDS!rate_intt & "")) & ",")
                    Else
                        Call WriteJSON("""TaxPayableinInd"":" & (Val(rsTDS!last_amt & "")) & ",")
                    End If
                    'TaxReliefinInd
                    Call WriteJSON("""TaxReliefinInd"":" & (Val(rsTDS!last_amt & "")) & "")
                Else
                    'TotalCountryWise
                    Call WriteJSON("""IncFrmOutsideInd"":0,")
                    Call WriteJSON("""TaxPaidOutsideInd"":0,")
                    Call WriteJSON("""TaxPayableinInd"":0,")
                    Call WriteJSON("""TaxReliefinInd"":0")
                End If

                'TotalCountryWise
                Call WriteJSON("}")

                ' MoveNext comes before the element is closed so EOF tells whether this was the
                ' last row: the last element gets "}" and the others "},", which keeps the array
                ' free of a trailing comma.
                rsTDS.MoveNext()

                If rsTDS.EOF = True Then
                    Call WriteJSON("}")
                Else
                    Call WriteJSON("},")
                End If

            Loop

            'ScheduleFSIDtls
            Call WriteJSON("]")
            ' Closes ScheduleFSI with a trailing comma, so whatever is written after this method
            ' must supply another member of the enclosing object.
            Call WriteJSON("},")

        End If
        ' Close sits outside the RecordCount test, so the recordset is closed whether or not any
        ' rows were written.
        rsTDS.Close()
        rsTDS = Nothing

    End Sub

End Class
