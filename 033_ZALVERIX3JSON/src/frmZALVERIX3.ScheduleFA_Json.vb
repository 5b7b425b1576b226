' Builds the "ScheduleFA" member of a JSON document from the ret_taxes rows stored under the
' current Glcode, and emits it as text pieces through WriteJSON. One recordset is reused: it is
' closed and reopened once per record type (d_type FA1 to FA8), and each type with rows becomes
' one named array. The arrays are written in the order FA1, FA2, FA3, FA8, FA4, FA5, FA6, FA7. The
' local strline carries a pending comma between arrays, so a separator appears only after an array
' has actually been written. The first four characters of Glyear choose the country-code key for
' every row, and several multi-line text fields are split at their first line break into a name
' and an address.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes nothing when the code has no FA rows at all. Otherwise it writes a complete object
    ''' and ends it with "},", so the caller has to follow it with another member before closing its
    ''' own object.
    ''' </summary>
    Private Sub SchFAJSON()
        Dim rsNew As Recordset
        rsNew = New ADODB.Recordset
        ' A client-side cursor makes ADO fill RecordCount with the real row count, and the
        ' RecordCount checks below depend on that count.
        rsNew.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Quotes in Glcode are doubled so the value stays inside the SQL string literal. This
        ' first query only tests whether any FA1 to FA8 row exists. It does not filter on
        ' name_bank, so rows that all have a blank name_bank still produce an empty
        ' "ScheduleFA":{} object.
        rsNew.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'FA1' or d_type = 'FA2' or d_type = 'FA3' or d_type = 'FA4' or d_type = 'FA5' or d_type = 'FA6' or d_type = 'FA7' or d_type = 'FA8')", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The recordset is closed before leaving, so it is not left open when the schedule is
        ' skipped.
        If rsNew.RecordCount = 0 Then rsNew.Close() : Exit Sub
        WriteJSON("""ScheduleFA"":")
        WriteJSON("{")
        ' Pending separator between arrays. It stays empty until the first array is written and is
        ' "," after that. Later sections write it before their own key, which puts a comma between
        ' arrays but none before the first.
        Dim strline As String = ""
        Dim strbName As String = ""
        Dim strbAddress As String = ""
        Dim PositionA As Double = 0
        Dim PositionB As Double = 1
        ' ADO cannot open a recordset that is already open, so each section closes rsNew before
        ' reopening it with its own filter.
        rsNew.Close()
        ' Each section selects a single d_type and leaves out rows whose name_bank is empty. When
        ' a section has no rows, its key is omitted entirely rather than written as an empty
        ' array.
        rsNew.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA1' and name_bank <>''", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsNew.RecordCount > 0 Then
            rsNew.MoveFirst()
            WriteJSON("""DetailsForiegnBank"":")
            WriteJSON("[")
            ' Each row becomes one object. The comma after its closing brace is decided after
            ' MoveNext, by testing EOF, so the last object in the array gets no trailing comma.
            Do While Not rsNew.EOF
                WriteJSON("{")
                ' Appending "" to a field value turns a database Null into an empty string, and
                ' Chr(34) closes the quoted value.
                WriteJSON("""CountryName"":""" & rsNew("name_bank").Value & "" & Chr(34) & ",")
                ' Val reads the leading number of Glyear's first four characters. For example,
                ' "2022-23" gives 2022 and the key CountryCodeExcludingIndia, while "2021-22"
                ' gives 2021 and the key CountryCode. A Glyear that does not begin with digits
                ' gives 0, which also selects CountryCode.
                If Val(Mid(Glyear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")

                End If
                ' The notes field holds a name, then CRLF, then an address. For "ABC Bank"+CRLF+"1
                ' Main St"+CRLF+"City", InStr returns 9, the name is the first 8 characters ("ABC
                ' Bank"), and the address starts at character 11, after CR and LF. Its remaining
                ' CRLFs are removed, giving "1 Main StCity". Notes with no CRLF become the name,
                ' and the address is then empty.
                PositionA = InStr((rsNew("notes").Value & ""), vbCrLf, CompareMethod.Text)
                If PositionA <> 0 Then
                    strbName = Mid(rsNew("notes").Value & "", 1, (PositionA - 1))
                    strbAddress = Replace(Mid(rsNew("notes").Value & "", PositionA + 2), vbCrLf, "")
                Else
                    strbName = rsNew("notes").Value & ""
                    strbAddress = ""
                End If
                ' In this section the bank name and address pass through JsonText before being
                ' quoted. The other sections insert their split text directly.
                WriteJSON("""Bankname"":""" & JsonText(strbName) & """,")
                WriteJSON("""AddressOfBank"":""" & JsonText(strbAddress) & """,")
                WriteJSON("""ZipCode"":""" & rsNew("utn").Value & "" & Chr(34) & ",")
                WriteJSON("""ForeignAccountNumber"":""" & rsNew("state").Value & "" & Chr(34) & ",")
                ' The owner status is upper-cased and its spaces become underscores, so
                ' "beneficial owner" is written as "BENEFICIAL_OWNER".
                WriteJSON("""OwnerStatus"":""" & Replace(UCase(rsNew("add_bank2").Value & ""), " ", "_") & """,")
                ' The circle column supplies the date, converted by MdaDate.
                WriteJSON("""AccOpenDate"":""" & MdaDate(rsNew("circle").Value & "") & """,")
                ' Amounts are written as bare JSON numbers through Val. An empty or Null field
                ' gives 0, and Val stops at the first character it cannot read, so "1,500" gives
                ' 1.
                WriteJSON("""PeakBalanceDuringYear"":" & Val(rsNew("bank_amt").Value & "") & ",")
                WriteJSON("""ClosingBalance"":" & Val(rsNew("srno").Value & "") & ",")
                ' This is the last member of the object, so it is written with no comma after it.
                WriteJSON("""IntrstAccured"":" & Val(rsNew("nat_payment").Value & "") & "")
                rsNew.MoveNext()
                If rsNew.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop
            WriteJSON("]")
            ' Marks that an array now exists, so the next section that has rows writes a comma
            ' before its key.
            strline = ","
        End If
        rsNew.Close()
        rsNew.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA2' and name_bank <>''", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsNew.RecordCount > 0 Then
            rsNew.MoveFirst()
            ' Writes the comma left pending by an earlier array, but only when one has been
            ' written.
            If strline <> "" Then
                WriteJSON(strline)
            End If
            WriteJSON("""DetailsFinancialInterest"":")
            WriteJSON("[")
            Do While Not rsNew.EOF
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rsNew("name_bank").Value & "" & Chr(34) & ",")
                If Val(Mid(Glyear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")

                End If
                ' The notes field is split into an entity name and an address, using the same
                ' first-CRLF rule as the bank section.
                PositionA = InStr((rsNew("notes").Value & ""), vbCrLf, CompareMethod.Text)
                If PositionA <> 0 Then
                    strbName = Mid(rsNew("notes").Value & "", 1, (PositionA - 1))
                    strbAddress = Replace(Mid(rsNew("notes").Value & "", PositionA + 2), vbCrLf, "")
                Else
                    strbName = rsNew("notes").Value & ""
                    strbAddress = ""
                End If
                WriteJSON("""ZipCode"":""" & rsNew("utn").Value & "" & Chr(34) & ",")
                WriteJSON("""NatureOfEntity"":""" & rsNew("add_bank1").Value & "" & Chr(34) & ",")
                WriteJSON("""NameOfEntity"":""" & strbName & """,")
                WriteJSON("""AddressOfEntity"":""" & strbAddress & """,")
                ' The nature of interest is upper-cased with spaces turned into underscores, in
                ' the same way as OwnerStatus above.
                WriteJSON("""NatureOfInt"":""" & UCase(Replace(UCase(rsNew("nat_payment").Value & ""), " ", "_")) & """,")
                WriteJSON("""DateHeld"":""" & MdaDate(rsNew("circle").Value & "") & """,")
                WriteJSON("""TotalInvestment"":" & Val(rsNew("bank_amt").Value & "") & ",")
                WriteJSON("""IncFromInt"":" & Val(rsNew("amt_recd").Value & "") & ",")
                WriteJSON("""NatureOfInc"":""" & rsNew("state").Value & "" & Chr(34) & ",")
                WriteJSON("""IncTaxAmt"":" & Val(rsNew("fig_tot1").Value & "") & ",")
                ' When fig_tot2 is blank, the schedule code "OS" is written in its place.
                If rsNew("fig_tot2").Value & "" = "" Then
                    WriteJSON("""IncTaxSch"":""OS"",")
                Else
                    WriteJSON("""IncTaxSch"":""" & rsNew("fig_tot2").Value & "" & Chr(34) & ",")
                End If
                ' This is the final member and is written without a trailing comma.
                WriteJSON("""IncTaxSchNo"":""" & rsNew("tds_sec").Value & "" & Chr(34) & "")

                rsNew.MoveNext()
                If rsNew.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop
            WriteJSON("]")
            strline = ","
        End If
        rsNew.Close()
        rsNew.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA3' and name_bank <>''", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsNew.RecordCount > 0 Then
            rsNew.MoveFirst()
            If strline <> "" Then
                WriteJSON(strline)
            End If
            WriteJSON("""DetailsImmovableProperty"":")
            WriteJSON("[")
            Do While Not rsNew.EOF
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rsNew("name_bank").Value & "" & Chr(34) & ",")
                ' The test is reversed compared with the other sections, but it gives the same
                ' result: years before 2022 use CountryCode, and later years use
                ' CountryCodeExcludingIndia.
                If Val(Mid(Glyear, 1, 4)) < 2022 Then
                    WriteJSON("""CountryCode"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")
                Else
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")
                End If

                WriteJSON("""ZipCode"":""" & rsNew("utn").Value & "" & Chr(34) & ",")
                ' Here the whole notes text is the property address. Its line breaks are removed
                ' rather than split into a name and an address.
                WriteJSON("""AddressOfProperty"":""" & Replace(rsNew("notes").Value & "", vbCrLf, "") & Chr(34) & ",")
                WriteJSON("""Ownership"":""" & Replace(UCase(rsNew("nat_payment").Value & ""), " ", "_") & """,")
                WriteJSON("""DateOfAcq"":""" & MdaDate(rsNew("circle").Value & "") & """,")
                WriteJSON("""TotalInvestment"":" & Val(rsNew("bank_amt").Value & "") & ",")
                WriteJSON("""IncDrvProperty"":" & Val(rsNew("amt_recd").Value & "") & ",")
                WriteJSON("""NatureOfInc"":""" & rsNew("state").Value & "" & Chr(34) & ",")
                WriteJSON("""IncTaxAmt"":" & Val(rsNew("fig_tot1").Value & "") & ",")
                ' Unlike the other sections, a fig_tot2 of "0" is treated like a blank one here,
                ' and both are written as "OS".
                If rsNew("fig_tot2").Value & "" = "" Or rsNew("fig_tot2").Value & "" = "0" Then
                    WriteJSON("""IncTaxSch"":""OS"",")
                Else
                    WriteJSON("""IncTaxSch"":""" & rsNew("fig_tot2").Value & "" & Chr(34) & ",")
                End If
                WriteJSON("""IncTaxSchNo"":""" & rsNew("tds_sec").Value & "" & Chr(34) & "")
                rsNew.MoveNext()
                If rsNew.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop
            WriteJSON("]")
            strline = ","
        End If
        rsNew.Close()

        ' FA8 is written here, between FA3 and FA4, so the arrays follow this sequence rather than
        ' d_type order.
        rsNew.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA8' and name_bank <>''", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsNew.RecordCount > 0 Then
            rsNew.MoveFirst()
            If strline <> "" Then
                WriteJSON(strline)
            End If
            WriteJSON("""DtlsForeignEquityDebtInterest"":")
            WriteJSON("[")
            Do While Not rsNew.EOF

                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rsNew("name_bank").Value & "" & Chr(34) & ",")
                If Val(Mid(Glyear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")

                End If

                PositionA = InStr((rsNew("notes").Value & ""), vbCrLf, CompareMethod.Text)
                If PositionA <> 0 Then
                    strbName = Mid(rsNew("notes").Value & "", 1, (PositionA - 1))
                    strbAddress = Replace(Mid(rsNew("notes").Value & "", PositionA + 2), vbCrLf, "")
                Else
                    strbName = rsNew("notes").Value & ""
                    strbAddress = ""
                End If

                ' The entity name comes from tds_sec. Both halves of the notes split are joined
                ' with no separator into the address, so "Name"+CRLF+"Street" becomes
                ' "NameStreet".
                WriteJSON("""NameOfEntity"":""" & rsNew("tds_sec").Value & "" & Chr(34) & ",")
                WriteJSON("""AddressOfEntity"":""" & strbName & strbAddress & """,")
                WriteJSON("""ZipCode"":""" & rsNew("utn").Value & "" & Chr(34) & ",")
                WriteJSON("""NatureOfEntity"":""" & rsNew("Nat_Payment").Value & "" & Chr(34) & ",")
                WriteJSON("""InterestAcquiringDate"":""" & MdaDate(rsNew("circle").Value & "") & """,")
                ' The columns amt_recd, fig_tot1, fig_tot2, Rate_Intt and Last_Amt each fill one
                ' numeric member. Each value goes through Val, so a blank field becomes 0.
                WriteJSON("""InitialValOfInvstmnt"":" & Val(rsNew("amt_recd").Value & "") & ",")
                WriteJSON("""PeakBalanceDuringPeriod"":" & Val(rsNew("fig_tot1").Value & "") & ",")
                WriteJSON("""ClosingBalance"":" & Val(rsNew("fig_tot2").Value & "") & ",")
                WriteJSON("""TotGrossAmtPaidCredited"":" & Val(rsNew("Rate_Intt").Value & "") & ",")
                WriteJSON("""TotGrossProceeds"":" & Val(rsNew("Last_Amt").Value & "") & "")

                rsNew.MoveNext()
                If rsNew.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop
            WriteJSON("]")
            strline = ","
        End If
        rsNew.Close()
        rsNew.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA4' and name_bank <>''", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsNew.RecordCount > 0 Then
            rsNew.MoveFirst()
            If strline <> "" Then
                WriteJSON(strline)
            End If
            WriteJSON("""DetailsOthAssets"":")
            WriteJSON("[")
            Do While Not rsNew.EOF
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rsNew("name_bank").Value & "" & Chr(34) & ",")
                If Val(Mid(Glyear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")

                End If

                WriteJSON("""ZipCode"":""" & rsNew("utn").Value & "" & Chr(34) & ",")
                ' The notes field, with its line breaks removed, describes the asset itself in
                ' this section.
                WriteJSON("""NatureOfAsset"":""" & Replace(rsNew("notes").Value & "", vbCrLf, "") & Chr(34) & ",")
                WriteJSON("""Ownership"":""" & Replace(UCase(rsNew("nat_payment").Value & ""), " ", "_") & """,")
                WriteJSON("""DateOfAcq"":""" & MdaDate(rsNew("circle").Value & "") & """,")
                WriteJSON("""TotalInvestment"":" & Val(rsNew("bank_amt").Value & "") & ",")
                WriteJSON("""IncDrvAsset"":" & Val(rsNew("amt_recd").Value & "") & ",")
                ' A blank state is written as the text "No Income" instead of an empty string.
                If rsNew("state").Value & "" = "" Then
                    WriteJSON("""NatureOfInc"":""No Income"",")
                Else
                    WriteJSON("""NatureOfInc"":""" & rsNew("state").Value & "" & Chr(34) & ",")
                End If
                WriteJSON("""IncTaxAmt"":" & Val(rsNew("fig_tot1").Value & "") & ",")
                If rsNew("fig_tot2").Value & "" = "" Then
                    WriteJSON("""IncTaxSch"":""OS"",")
                Else
                    WriteJSON("""IncTaxSch"":""" & rsNew("fig_tot2").Value & "" & Chr(34) & ",")
                End If
                ' A blank tds_sec is written as the string "0".
                If rsNew("tds_sec").Value & "" = "" Then
                    WriteJSON("""IncTaxSchNo"":""0""")
                Else
                    WriteJSON("""IncTaxSchNo"":""" & rsNew("tds_sec").Value & "" & Chr(34) & "")
                End If

                rsNew.MoveNext()
                If rsNew.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop
            WriteJSON("]")
            strline = ","
        End If
        rsNew.Close()
        rsNew.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA5' and name_bank <>''", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsNew.RecordCount > 0 Then
            rsNew.MoveFirst()
            If strline <> "" Then
                WriteJSON(strline)
            End If
            WriteJSON("""DetailsOfAccntsHvngSigningAuth"":")
            WriteJSON("[")
            Do While Not rsNew.EOF
                WriteJSON("{")
                ' In this section name_bank holds the institution name, and the country name is
                ' read from nat_payment instead.
                WriteJSON("""NameOfInstitution"":""" & rsNew("name_bank").Value & "" & Chr(34) & ",")
                WriteJSON("""AddressOfInstitution"":""" & Replace(rsNew("notes").Value & "", vbCrLf, "") & Chr(34) & ",")
                WriteJSON("""CountryName"":""" & rsNew("nat_payment").Value & "" & Chr(34) & ",")
                If Val(Mid(Glyear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")

                End If
                WriteJSON("""ZipCode"":""" & rsNew("utn").Value & "" & Chr(34) & ",")
                WriteJSON("""NameMentionedInAccnt"":""" & rsNew("add_bank1").Value & "" & Chr(34) & ",")
                WriteJSON("""InstitutionAccountNumber"":""" & rsNew("state").Value & "" & Chr(34) & ",")
                WriteJSON("""PeakBalanceOrInvestment"":" & Val(rsNew("bank_amt").Value & "") & ",")
                ' The flag is the first character of circle in upper case, so "yes" gives "Y". An
                ' empty circle gives an empty flag.
                WriteJSON("""IncAccuredTaxFlag"":""" & UCase(Mid(rsNew("circle").Value & "", 1, 1)) & """,")
                ' Format with "###0" writes a whole number with no grouping. For example, 1234.6
                ' becomes 1235, and a blank field becomes 0.
                WriteJSON("""IncAccuredInAcc"":" & Format(Val(rsNew("amt_recd").Value & "" & ""), "###0") & ",")
                WriteJSON("""IncOfferedAmt"":" & Format(Val(rsNew("fig_tot1").Value & "" & ""), "###0") & ",")
                If rsNew("fig_tot2").Value & "" = "" Then
                    WriteJSON("""IncOfferedSch"":""OS"",")
                Else
                    WriteJSON("""IncOfferedSch"":""" & rsNew("fig_tot2").Value & "" & Chr(34) & ",")
                End If
                WriteJSON("""IncOfferedSchNo"":""" & rsNew("tds_sec").Value & "" & Chr(34) & "")
                rsNew.MoveNext()
                If rsNew.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop
            WriteJSON("]")
            strline = ","
        End If
        rsNew.Close()
        rsNew.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA6' and name_bank <>''", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsNew.RecordCount > 0 Then
            rsNew.MoveFirst()
            If strline <> "" Then
                WriteJSON(strline)
            End If
            WriteJSON("""DetailsOfTrustOutIndiaTrustee"":")
            WriteJSON("[")
            Do While Not rsNew.EOF
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rsNew("name_bank").Value & "" & Chr(34) & ",")
                If Val(Mid(Glyear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")

                End If
                WriteJSON("""ZipCode"":""" & rsNew("utn").Value & "" & Chr(34) & ",")
                ' The name and address holders are cleared before each split, so no value carries
                ' over from the previous field or row.
                strbName = ""
                strbAddress = ""
                PositionA = InStr((rsNew("notes").Value & ""), vbCrLf, CompareMethod.Text)
                If PositionA <> 0 Then
                    strbName = Mid(rsNew("notes").Value & "", 1, (PositionA - 1))
                    strbAddress = Replace(Mid(rsNew("notes").Value & "", PositionA + 2), vbCrLf, "")
                Else
                    strbName = rsNew("notes").Value & ""
                    strbAddress = ""
                End If
                WriteJSON("""NameOfTrust"":""" & strbName & """,")
                WriteJSON("""AddressOfTrust"":""" & strbAddress & """,")
                strbName = ""
                strbAddress = ""
                ' The state column is split into the other trustees' name and address using the
                ' same first-CRLF rule.
                PositionA = InStr((rsNew("state").Value & ""), vbCrLf, CompareMethod.Text)
                If PositionA <> 0 Then
                    strbName = Mid(rsNew("state").Value & "", 1, (PositionA - 1))
                    strbAddress = Replace(Mid(rsNew("state").Value & "", PositionA + 2), vbCrLf, "")
                Else
                    strbName = rsNew("state").Value & ""
                    strbAddress = ""
                End If
                WriteJSON("""NameOfOtherTrustees"":""" & strbName & """,")
                WriteJSON("""AddressOfOtherTrustees"":""" & strbAddress & """,")
                strbName = ""
                strbAddress = ""
                ' bank_amt is read as text here and split into the settlor's name and address, not
                ' used as an amount.
                PositionA = InStr((rsNew("bank_amt").Value & ""), vbCrLf, CompareMethod.Text)
                If PositionA <> 0 Then
                    strbName = Mid(rsNew("bank_amt").Value & "", 1, (PositionA - 1))
                    strbAddress = Replace(Mid(rsNew("bank_amt").Value & "", PositionA + 2), vbCrLf, "")
                Else
                    strbName = rsNew("bank_amt").Value & ""
                    strbAddress = ""
                End If
                WriteJSON("""NameOfSettlor"":""" & strbName & """,")
                WriteJSON("""AddressOfSettlor"":""" & strbAddress & """,")
                strbName = ""
                strbAddress = ""
                ' add_bank1 is split in the same way to give the beneficiaries' name and address.
                PositionA = InStr((rsNew("add_bank1").Value & ""), vbCrLf, CompareMethod.Text)
                If PositionA <> 0 Then
                    strbName = Mid(rsNew("add_bank1").Value & "", 1, (PositionA - 1))
                    strbAddress = Replace(Mid(rsNew("add_bank1").Value & "", PositionA + 2), vbCrLf, "")
                Else
                    strbName = rsNew("add_bank1").Value & ""
                    strbAddress = ""
                End If
                WriteJSON("""NameOfBeneficiaries"":""" & strbName & """,")
                WriteJSON("""AddressOfBeneficiaries"":""" & strbAddress & """,")
                ' The circle column feeds both DateHeld (through MdaDate) and the flag on the next
                ' line.
                WriteJSON("""DateHeld"":""" & MdaDate(rsNew("circle").Value & "") & """,")
                ' The flag is "Y" only when circle equals "YES" in any letter case. Any other
                ' value, including blank, gives "N".
                WriteJSON("""IncDrvTaxFlag"":""" & IIf(UCase(rsNew("circle").Value & "") = "YES", "Y", "N") & """,")
                WriteJSON("""IncDrvFromTrust"":" & Format(Val(rsNew("amt_recd").Value & "" & ""), "###0") & ",")
                WriteJSON("""IncOfferedAmt"":" & Format(Val(rsNew("fig_tot1").Value & "" & ""), "###0") & ",")
                If rsNew("fig_tot2").Value & "" = "" Then
                    WriteJSON("""IncOfferedSch"":""OS"",")
                Else
                    WriteJSON("""IncOfferedSch"":""" & rsNew("fig_tot2").Value & "" & Chr(34) & ",")
                End If
                WriteJSON("""IncOfferedSchNo"":""" & rsNew("tds_sec").Value & "" & Chr(34) & "")
                rsNew.MoveNext()
                If rsNew.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop
            WriteJSON("]")
            strline = ","
        End If
        rsNew.Close()
        rsNew.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA7' and name_bank <>''", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsNew.RecordCount > 0 Then
            rsNew.MoveFirst()
            If strline <> "" Then
                WriteJSON(strline)
            End If
            WriteJSON("""DetailsOfOthSourcesIncOutsideIndia"":")
            WriteJSON("[")
            Do While Not rsNew.EOF
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rsNew("name_bank").Value & "" & Chr(34) & ",")
                If Val(Mid(Glyear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rsNew("sno_chal").Value & "" & Chr(34) & ",")

                End If
                WriteJSON("""ZipCode"":""" & rsNew("utn").Value & "" & Chr(34) & ",")
                strbName = ""
                strbAddress = ""
                ' The notes field is split into the person's name and address.
                PositionA = InStr((rsNew("notes").Value & ""), vbCrLf, CompareMethod.Text)
                If PositionA <> 0 Then
                    strbName = Mid(rsNew("notes").Value & "", 1, (PositionA - 1))
                    strbAddress = Replace(Mid(rsNew("notes").Value & "", PositionA + 2), vbCrLf, "")
                Else
                    strbName = rsNew("notes").Value & ""
                    strbAddress = ""
                End If
                WriteJSON("""NameOfPerson"":""" & strbName & """,")
                WriteJSON("""AddressOfPerson"":""" & strbAddress & """,")
                WriteJSON("""IncDerived"":" & Val(rsNew("amt_recd").Value & "") & ",")
                WriteJSON("""NatureOfInc"":""" & rsNew("nat_payment").Value & "" & Chr(34) & ",")
                ' Here the income flag comes from state: "YES" in any case gives "Y", and anything
                ' else gives "N".
                WriteJSON("""IncDrvTaxFlag"":""" & IIf(UCase(rsNew("state").Value & "") = "YES", "Y", "N") & """,")
                WriteJSON("""IncOfferedAmt"":" & Format(Val(rsNew("fig_tot1").Value & "" & ""), "###0") & ",")
                If rsNew("fig_tot2").Value & "" = "" Then
                    WriteJSON("""IncOfferedSch"":""OS"",")
                Else
                    WriteJSON("""IncOfferedSch"":""" & rsNew("fig_tot2").Value & "" & Chr(34) & ",")
                End If
                WriteJSON("""IncOfferedSchNo"":""" & rsNew("tds_sec").Value & "" & Chr(34) & "")
                rsNew.MoveNext()
                If rsNew.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop
            WriteJSON("]")
            strline = ","
        End If
        rsNew.Close()
        ' Closes the ScheduleFA object. The trailing comma expects the caller to write a further
        ' member after this schedule.
        WriteJSON("},")
        ' Drops the reference to the recordset once its last query has been closed.
        rsNew = Nothing
    End Sub

End Class
