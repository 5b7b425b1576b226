' Builds the "ScheduleFA" member of a JSON document from the ret_taxes rows for the current
' Glcode, writing every fragment through WriteJSON. It first checks whether any FA1 to FA8 row
' exists at all; if none does, nothing is written. Otherwise it reopens the same recordset once
' per d_type, in the fixed order FA1, FA2, FA3, FA8, FA4, FA5, FA6, FA7, and emits one named array
' per type that has rows, with commas only between the arrays. It relies on the form-level Glcode,
' GlYear and con, and the same generic columns carry different meanings in each section. The
' object ends with "}," so the caller must write another member after it for the output to stay
' valid JSON.
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Each record becomes one JSON object. Text columns are wrapped in quotes and numeric columns
    ''' are passed through Val and written unquoted, so the key order inside each object follows the
    ''' order of the WriteJSON calls.
    ''' </summary>
    Private Sub SchFAJSON()
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count instead of -1, and
        ' every "no rows" test below depends on that count.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Doubling single quotes keeps a quote inside Glcode from ending the SQL literal, so
        ' O'Neil is sent as O''Neil. Unlike the section queries, this check does not filter on
        ' name_bank, so a code whose FA rows all have an empty name_bank passes here and still
        ' produces an empty "ScheduleFA":{} object.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'FA1' or d_type = 'FA2' or d_type = 'FA3' or d_type = 'FA4' or d_type = 'FA5' or d_type = 'FA6' or d_type = 'FA7' or d_type = 'FA8')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no FA rows the recordset is closed and the method returns before writing anything,
        ' so the ScheduleFA key is absent from the output.
        If rs.RecordCount = 0 Then
            rs.Close()
            Exit Sub
        End If

        WriteJSON("""ScheduleFA"":")
        WriteJSON("{")

        ' Separator state shared by all sections. It stays empty until the first array is written
        ' and then becomes ",". Each later section writes it before its own key, so if only FA2
        ' and FA5 have rows the output is the FA2 array, one comma, then the FA5 array.
        Dim strstr As String = ""
        ' Holds the InStr position of the first CRLF in a multi-line column. A value of 0 means
        ' the text has no line break.
        Dim i As Double = 0

        ' Hold the two halves of a split multi-line column: the text before the first CRLF, and
        ' everything after it with any remaining CRLFs removed.
        Dim CyCode As String = ""
        Dim CyDesc As String = ""

        rs.Close()
        ' The name_bank <>'' condition also excludes NULL name_bank, because a comparison with
        ' NULL is never true in SQL, so such rows never reach any array.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA1' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' Positions on the first row before the loop, because EOF drives both the loop and the
            ' comma logic.
            rs.MoveFirst()

            WriteJSON("""DetailsForiegnBank"":")
            WriteJSON("[")
            While rs.EOF = False
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rs.Fields("name_bank").Value & "" & """" & ",")
                ' Val reads the first four characters of GlYear, so "2023-24" gives 2023 and
                ' selects the CountryCodeExcludingIndia key. A year before 2022, or non-numeric
                ' text (Val gives 0), selects CountryCode. Both keys carry the same sno_chal
                ' value.
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                End If

                ' Worked split: for notes "Bank A" CRLF "Street 1" CRLF "City", i is 7. CyCode
                ' becomes "Bank A", and Mid from i+2 skips the CR and LF, giving "Street 1" CRLF
                ' "City". The Replace then yields "Street 1City", with no space between the joined
                ' lines.
                i = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                If i <> 0 Then
                    CyCode = Mid(rs.Fields("notes").Value & "", 1, i - 1)
                    CyDesc = Replace(Mid(rs.Fields("notes").Value & "", i + 2), vbCrLf, "")
                Else
                    CyCode = rs.Fields("notes").Value & ""
                    CyDesc = ""
                End If

                WriteJSON("""Bankname"":""" & CyCode & """" & ",")
                WriteJSON("""AddressOfBank"":""" & CyDesc & """" & ",")


                WriteJSON("""ZipCode"":""" & rs.Fields("utn").Value & "" & """" & ",")
                WriteJSON("""ForeignAccountNumber"":""" & rs.Fields("state").Value & "" & """" & ",")
                ' Uppercases the text and turns spaces into underscores, so "beneficial owner" is
                ' written as "BENEFICIAL_OWNER".
                WriteJSON("""OwnerStatus"":""" & Replace(UCase(rs.Fields("add_bank2").Value & ""), " ", "_") & """" & ",")

                WriteJSON("""AccOpenDate"":""" & MdaDate(rs.Fields("circle").Value & "") & """" & ",")
                ' Val stops at the first character it cannot parse, so "1,200" becomes 1, while an
                ' empty or NULL column becomes 0.
                WriteJSON("""PeakBalanceDuringYear"":" & Val(rs.Fields("bank_amt").Value & "") & ",")
                WriteJSON("""ClosingBalance"":" & Val(rs.Fields("srno").Value & "") & ",")
                ' The last property has no trailing comma so that the object can be closed
                ' directly.
                WriteJSON("""IntrstAccured"":" & Val(rs.Fields("nat_payment").Value & "") & "")


                ' Advancing before the EOF test is a look-ahead. The last row closes with "}" and
                ' every earlier row closes with "},", which keeps commas between array elements
                ' only.
                rs.MoveNext()
                If rs.EOF = True Then
                    Call WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            ' Marks that an array has been written, so the next section that has rows writes a
            ' comma first.
            strstr = ","
        End If

        ' The same recordset object is reused for every section, so it must be closed before each
        ' Open; opening an already open recordset fails.
        rs.Close()
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA2' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            ' Writes the comma only when an earlier section produced an array, so a first array
            ' never starts with a leading comma.
            If strstr <> "" Then
                WriteJSON(strstr)
            End If

            WriteJSON("""DetailsFinancialInterest"":")
            WriteJSON("[")
            While rs.EOF = False
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rs.Fields("name_bank").Value & "" & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                End If

                i = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                If i <> 0 Then
                    CyCode = Mid(rs.Fields("notes").Value & "", 1, i - 1)
                    CyDesc = Replace(Mid(rs.Fields("notes").Value & "", i + 2), vbCrLf, "")
                Else
                    CyCode = rs.Fields("notes").Value & ""
                    CyDesc = ""
                End If

                ' In this section add_bank1 holds the entity nature, and notes is split into the
                ' entity name (first line) and address (the rest).
                WriteJSON("""ZipCode"":""" & rs.Fields("utn").Value & "" & """" & ",")
                WriteJSON("""NatureOfEntity"":""" & rs.Fields("add_bank1").Value & "" & """" & ",")

                WriteJSON("""NameOfEntity"":""" & CyCode & """" & ",")
                WriteJSON("""AddressOfEntity"":""" & CyDesc & """" & ",")

                ' The text is uppercased and spaces become underscores, for example "direct owner"
                ' becomes "DIRECT_OWNER". The outer UCase has no further effect.
                WriteJSON("""NatureOfInt"":""" & UCase(Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_")) & """" & ",")
                WriteJSON("""DateHeld"":""" & MdaDate(rs.Fields("circle").Value & "") & """" & ",")

                WriteJSON("""TotalInvestment"":" & Val(rs.Fields("bank_amt").Value & "") & ",")
                WriteJSON("""IncFromInt"":" & Val(rs.Fields("amt_recd").Value & "") & ",")
                ' state is written here as a quoted text value, while in the FA1 section it held
                ' the account number.
                WriteJSON("""NatureOfInc"":""" & rs.Fields("state").Value & "" & """" & ",")

                WriteJSON("""IncTaxAmt"":" & Val(rs.Fields("fig_tot1").Value & "") & ",")

                ' NULL and empty fig_tot2 both become "" after concatenation, and either case
                ' defaults the schedule to "OS". Any other value is written unchanged.
                If rs.Fields("fig_tot2").Value & "" = "" Then
                    WriteJSON("""IncTaxSch"":""OS"",")
                Else
                    WriteJSON("""IncTaxSch"":""" & rs.Fields("fig_tot2").Value & "" & """" & ",")
                End If

                ' The last property has no comma; the closing brace follows after the look-ahead.
                WriteJSON("""IncTaxSchNo"":""" & rs.Fields("tds_sec").Value & "" & """" & "")


                rs.MoveNext()
                If rs.EOF = True Then
                    Call WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            strstr = ","
        End If

        rs.Close()
        ' This query uses the same FA filter pattern with d_type FA3. Each section repeats the
        ' name_bank filter, so the check near the top and these queries can disagree.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA3' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            If strstr <> "" Then
                WriteJSON(strstr)
            End If

            WriteJSON("""DetailsImmovableProperty"":")
            WriteJSON("[")
            While rs.EOF = False
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rs.Fields("name_bank").Value & "" & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                End If

                WriteJSON("""ZipCode"":""" & rs.Fields("utn").Value & "" & """" & ",")
                ' CRLF is replaced first, so a Windows line break becomes one space rather than
                ' two; any lone CR or LF left after that also becomes a space, keeping the address
                ' on one line.
                WriteJSON("""AddressOfProperty"":""" & Replace(Replace(Replace(rs.Fields("notes").Value & "", vbCrLf, " "), vbCr, " "), vbLf, " ") & """" & ",")
                ' Same uppercase-and-underscore rule as OwnerStatus, here applied to nat_payment.
                WriteJSON("""Ownership"":""" & Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_") & """" & ",")

                WriteJSON("""DateOfAcq"":""" & MdaDate(rs.Fields("circle").Value & "") & """" & ",")
                WriteJSON("""TotalInvestment"":" & Val(rs.Fields("bank_amt").Value & "") & ",")
                WriteJSON("""IncDrvProperty"":" & Val(rs.Fields("amt_recd").Value & "") & ",")

                WriteJSON("""NatureOfInc"":""" & rs.Fields("state").Value & "" & """" & ",")

                WriteJSON("""IncTaxAmt"":" & Val(rs.Fields("fig_tot1").Value & "") & ",")

                If rs.Fields("fig_tot2").Value & "" = "" Then
                    WriteJSON("""IncTaxSch"":""OS"",")
                Else
                    WriteJSON("""IncTaxSch"":""" & rs.Fields("fig_tot2").Value & "" & """" & ",")
                End If

                WriteJSON("""IncTaxSchNo"":""" & rs.Fields("tds_sec").Value & "" & """" & "")


                rs.MoveNext()
                If rs.EOF = True Then
                    Call WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            strstr = ","
        End If

        rs.Close()
        ' FA8 is read between FA3 and FA4, so DtlsForeignEquityDebtInterest is the fourth array in
        ' the output regardless of its d_type number.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA8' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            If strstr <> "" Then
                WriteJSON(strstr)
            End If

            WriteJSON("""DtlsForeignEquityDebtInterest"":")
            WriteJSON("[")
            While rs.EOF = False
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rs.Fields("name_bank").Value & "" & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                End If

                ' notes is split here as in the other sections, but the entity name comes from
                ' tds_sec instead of the first line.
                i = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                If i <> 0 Then
                    CyCode = Mid(rs.Fields("notes").Value & "", 1, i - 1)
                    CyDesc = Replace(Mid(rs.Fields("notes").Value & "", i + 2), vbCrLf, "")
                Else
                    CyCode = rs.Fields("notes").Value & ""
                    CyDesc = ""
                End If

                WriteJSON("""NameOfEntity"":""" & rs.Fields("tds_sec").Value & "" & """" & ",")
                ' Both parts are joined without a separator, so "Line1" CRLF "Line2" is written as
                ' "Line1Line2".
                WriteJSON("""AddressOfEntity"":""" & CyCode & CyDesc & """" & ",")

                WriteJSON("""ZipCode"":""" & rs.Fields("utn").Value & "" & """" & ",")
                WriteJSON("""NatureOfEntity"":""" & rs.Fields("Nat_Payment").Value & "" & """" & ",")

                WriteJSON("""InterestAcquiringDate"":""" & MdaDate(rs.Fields("circle").Value & "") & """" & ",")
                ' In this section fig_tot2 is a numeric closing balance rather than a schedule
                ' code, and Rate_Intt and Last_Amt supply the two gross amounts; all five pass
                ' through Val.
                WriteJSON("""InitialValOfInvstmnt"":" & Val(rs.Fields("amt_recd").Value & "") & ",")
                WriteJSON("""PeakBalanceDuringPeriod"":" & Val(rs.Fields("fig_tot1").Value & "") & ",")
                WriteJSON("""ClosingBalance"":" & Val(rs.Fields("fig_tot2").Value & "") & ",")
                WriteJSON("""TotGrossAmtPaidCredited"":" & Val(rs.Fields("Rate_Intt").Value & "") & ",")
                WriteJSON("""TotGrossProceeds"":" & Val(rs.Fields("Last_Amt").Value & "") & "")


                rs.MoveNext()
                If rs.EOF = True Then
                    Call WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            strstr = ","
        End If

        rs.Close()
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA4' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            If strstr <> "" Then
                WriteJSON(strstr)
            End If

            WriteJSON("""DetailsOthAssets"":")
            WriteJSON("[")
            While rs.EOF = False
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rs.Fields("name_bank").Value & "" & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                End If

                WriteJSON("""ZipCode"":""" & rs.Fields("utn").Value & "" & """" & ",")
                ' Same line-break flattening as the property address, here for the asset
                ' description in notes.
                WriteJSON("""NatureOfAsset"":""" & Replace(Replace(Replace(rs.Fields("notes").Value & "", vbCrLf, " "), vbCr, " "), vbLf, " ") & """" & ",")
                WriteJSON("""Ownership"":""" & Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_") & """" & ",")

                WriteJSON("""DateOfAcq"":""" & MdaDate(rs.Fields("circle").Value & "") & """" & ",")
                WriteJSON("""TotalInvestment"":" & Val(rs.Fields("bank_amt").Value & "") & ",")
                WriteJSON("""IncDrvAsset"":" & Val(rs.Fields("amt_recd").Value & "") & ",")

                WriteJSON("""NatureOfInc"":""" & rs.Fields("state").Value & "" & """" & ",")

                WriteJSON("""IncTaxAmt"":" & Val(rs.Fields("fig_tot1").Value & "") & ",")

                If rs.Fields("fig_tot2").Value & "" = "" Then
                    WriteJSON("""IncTaxSch"":""OS"",")
                Else
                    WriteJSON("""IncTaxSch"":""" & rs.Fields("fig_tot2").Value & "" & """" & ",")
                End If

                WriteJSON("""IncTaxSchNo"":""" & rs.Fields("tds_sec").Value & "" & """" & "")


                rs.MoveNext()
                If rs.EOF = True Then
                    Call WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            strstr = ","
        End If

        rs.Close()
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA5' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            If strstr <> "" Then
                WriteJSON(strstr)
            End If

            WriteJSON("""DetailsOfAccntsHvngSigningAuth"":")
            WriteJSON("[")
            While rs.EOF = False
                WriteJSON("{")
                ' The columns are mapped differently here: name_bank is the institution name and
                ' nat_payment supplies the country name.
                WriteJSON("""NameOfInstitution"":""" & rs.Fields("name_bank").Value & "" & """" & ",")
                ' The institution address is flattened to one line, turning every CRLF, CR or LF
                ' into a space.
                WriteJSON("""AddressOfInstitution"":""" & Replace(Replace(Replace(rs.Fields("notes").Value & "", vbCrLf, " "), vbCr, " "), vbLf, " ") & """" & ",")
                WriteJSON("""CountryName"":""" & rs.Fields("nat_payment").Value & "" & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                End If
                WriteJSON("""ZipCode"":""" & rs.Fields("utn").Value & "" & """" & ",")
                WriteJSON("""NameMentionedInAccnt"":""" & rs.Fields("add_bank1").Value & "" & """" & ",")
                WriteJSON("""InstitutionAccountNumber"":""" & rs.Fields("state").Value & "" & """" & ",")
                WriteJSON("""PeakBalanceOrInvestment"":" & Val(rs.Fields("bank_amt").Value & "") & ",")

                ' Only the first character of circle is kept and uppercased, so "yes" gives "Y",
                ' "no" gives "N", and an empty column gives "".
                WriteJSON("""IncAccuredTaxFlag"":""" & UCase(Mid((rs.Fields("circle").Value & ""), 1, 1)) & """" & ",")

                ' Format with "###0" rounds to a whole number without grouping, so 1234.6 is
                ' written as 1235 and 0 stays 0.
                WriteJSON("""IncAccuredInAcc"":" & Format(Val(rs.Fields("amt_recd").Value & "" & ""), "###0") & ",")

                WriteJSON("""IncOfferedAmt"":" & Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0") & ",")
                If rs.Fields("fig_tot2").Value & "" = "" Then
                    WriteJSON("""IncOfferedSch"":""OS"",")
                Else
                    WriteJSON("""IncOfferedSch"":""" & rs.Fields("fig_tot2").Value & "" & """" & ",")
                End If

                WriteJSON("""IncOfferedSchNo"":""" & rs.Fields("tds_sec").Value & "" & """" & "")

                rs.MoveNext()
                If rs.EOF = True Then
                    Call WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            strstr = ","
        End If

        rs.Close()
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA6' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            If strstr <> "" Then
                WriteJSON(strstr)
            End If

            WriteJSON("""DetailsOfTrustOutIndiaTrustee"":")
            WriteJSON("[")
            While rs.EOF = False
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rs.Fields("name_bank").Value & "" & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                End If

                WriteJSON("""ZipCode"":""" & rs.Fields("utn").Value & "" & """" & ",")

                ' Clearing both values before each split keeps one column's parts from carrying
                ' over into the next pair of keys.
                CyCode = "" : CyDesc = ""
                i = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                If i <> 0 Then
                    CyCode = Mid(rs.Fields("notes").Value & "", 1, i - 1)
                    CyDesc = Replace(Mid(rs.Fields("notes").Value & "", i + 2), vbCrLf, "")
                Else
                    CyCode = rs.Fields("notes").Value & ""
                    CyDesc = ""
                End If

                WriteJSON("""NameOfTrust"":""" & CyCode & """" & ",")
                WriteJSON("""AddressOfTrust"":""" & CyDesc & """" & ",")

                CyCode = "" : CyDesc = ""
                ' The state column is split by the same first-CRLF rule into the other trustees'
                ' name and address.
                i = InStr(rs.Fields("state").Value & "", vbCrLf, CompareMethod.Text)
                If i <> 0 Then
                    CyCode = Mid(rs.Fields("state").Value & "", 1, i - 1)
                    CyDesc = Replace(Mid(rs.Fields("state").Value & "", i + 2), vbCrLf, "")
                Else
                    CyCode = rs.Fields("state").Value & ""
                    CyDesc = ""
                End If

                WriteJSON("""NameOfOtherTrustees"":""" & CyCode & """" & ",")
                WriteJSON("""AddressOfOtherTrustees"":""" & CyDesc & """" & ",")

                CyCode = "" : CyDesc = ""
                ' bank_amt is treated as text in this section and split into the settlor's name
                ' and address.
                i = InStr(rs.Fields("bank_amt").Value & "", vbCrLf, CompareMethod.Text)
                If i <> 0 Then
                    CyCode = Mid(rs.Fields("bank_amt").Value & "", 1, i - 1)
                    CyDesc = Replace(Mid(rs.Fields("bank_amt").Value & "", i + 2), vbCrLf, "")
                Else
                    CyCode = rs.Fields("bank_amt").Value & ""
                    CyDesc = ""
                End If

                WriteJSON("""NameOfSettlor"":""" & CyCode & """" & ",")
                WriteJSON("""AddressOfSettlor"":""" & CyDesc & """" & ",")


                CyCode = "" : CyDesc = ""
                ' add_bank1 is split into the beneficiaries' name and address.
                i = InStr(rs.Fields("add_bank1").Value & "", vbCrLf, CompareMethod.Text)
                If i <> 0 Then
                    CyCode = Mid(rs.Fields("add_bank1").Value & "", 1, i - 1)
                    CyDesc = Replace(Mid(rs.Fields("add_bank1").Value & "", i + 2), vbCrLf, "")
                Else
                    CyCode = rs.Fields("add_bank1").Value & ""
                    CyDesc = ""
                End If

                WriteJSON("""NameOfBeneficiaries"":""" & CyCode & """" & ",")
                WriteJSON("""AddressOfBeneficiaries"":""" & CyDesc & """" & ",")

                WriteJSON("""DateHeld"":""" & MdaDate(rs.Fields("circle").Value & "") & """" & ",")

                ' The flag reads circle, the same column used for DateHeld just above. It is "Y"
                ' only when circle, uppercased, equals "YES"; any other content, including a date,
                ' gives "N".
                WriteJSON("""IncDrvTaxFlag"":""" & IIf(UCase(rs.Fields("circle").Value & "") = "YES", "Y", "N") & """" & ",")
                ' Amounts are rounded to whole numbers by the "###0" format, as in the FA5
                ' section.
                WriteJSON("""IncDrvFromTrust"":" & Format(Val(rs.Fields("amt_recd").Value & "" & ""), "###0") & ",")
                WriteJSON("""IncOfferedAmt"":" & Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0") & ",")
                If rs.Fields("fig_tot2").Value & "" = "" Then
                    WriteJSON("""IncOfferedSch"":""OS"",")
                Else
                    WriteJSON("""IncOfferedSch"":""" & rs.Fields("fig_tot2").Value & "" & """" & ",")
                End If
                WriteJSON("""IncOfferedSchNo"":""" & rs.Fields("tds_sec").Value & "" & """" & "")


                rs.MoveNext()
                If rs.EOF = True Then
                    Call WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            strstr = ","
        End If

        rs.Close()
        ' FA7 is written last, after FA6, and the comma rule still applies if it is the only
        ' section with rows.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA7' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            If strstr <> "" Then
                WriteJSON(strstr)
            End If

            WriteJSON("""DetailsOfOthSourcesIncOutsideIndia"":")
            WriteJSON("[")
            While rs.EOF = False
                WriteJSON("{")
                WriteJSON("""CountryName"":""" & rs.Fields("name_bank").Value & "" & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    WriteJSON("""CountryCodeExcludingIndia"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                Else
                    WriteJSON("""CountryCode"":""" & rs.Fields("sno_chal").Value & "" & """" & ",")
                End If
                WriteJSON("""ZipCode"":""" & rs.Fields("utn").Value & "" & """" & ",")

                CyCode = "" : CyDesc = ""
                i = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                If i <> 0 Then
                    CyCode = Mid(rs.Fields("notes").Value & "", 1, i - 1)
                    CyDesc = Replace(Mid(rs.Fields("notes").Value & "", i + 2), vbCrLf, "")
                Else
                    CyCode = rs.Fields("notes").Value & ""
                    CyDesc = ""
                End If

                WriteJSON("""NameOfPerson"":""" & CyCode & """" & ",")
                WriteJSON("""AddressOfPerson"":""" & CyDesc & """" & ",")

                ' Unlike the FA5 and FA6 amounts, this value is written through Val without
                ' rounding.
                WriteJSON("""IncDerived"":" & Val(rs.Fields("amt_recd").Value & "") & ",")

                WriteJSON("""NatureOfInc"":""" & rs.Fields("nat_payment").Value & "" & """" & ",")

                ' The flag comes from state here: "yes" in any letter case gives "Y", and anything
                ' else, including empty, gives "N".
                WriteJSON("""IncDrvTaxFlag"":""" & IIf(UCase(rs.Fields("state").Value & "") = "YES", "Y", "N") & """" & ",")

                ' The offered amount is rounded by "###0" even though IncDerived above is not.
                WriteJSON("""IncOfferedAmt"":" & Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0") & ",")

                If rs.Fields("fig_tot2").Value & "" = "" Then
                    WriteJSON("""IncOfferedSch"":""OS"",")
                Else
                    WriteJSON("""IncOfferedSch"":""" & rs.Fields("fig_tot2").Value & "" & """" & ",")
                End If

                WriteJSON("""IncOfferedSchNo"":""" & rs.Fields("tds_sec").Value & "" & """" & "")

                rs.MoveNext()
                If rs.EOF = True Then
                    Call WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            strstr = ","
        End If

        ' Closes the last section's recordset; the method opens no further query after this.
        rs.Close()
        ' Closes the ScheduleFA object with a trailing comma, which assumes the caller writes
        ' another member next.
        WriteJSON("},")

        ' Drops the form's only reference to the closed recordset.
        rs = Nothing
    End Sub

End Class
