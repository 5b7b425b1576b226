' Writes the ScheduleAL part of a JSON document by reading rows for the current code (Glcode) from
' the ret_dep1 table through the shared connection con and passing each piece of text to WriteJSON
' in order. One existence query decides whether anything is written at all. After that, ten
' queries run one after another, one per d_type, and each query that returns rows becomes a named
' JSON array inside the AsstLiabilitiesUnlistedCompany object. The local FlagAL carries the comma
' that separates one array from the next. GlYear picks the encoding of asset particulars for the
' vehicle and jewellery arrays.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Public Class frmZALVERIX6
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Called with con already open and Glcode and GlYear already set. The output is built only
    ''' from sequential WriteJSON calls, so the caller must have just written an object opening or a
    ''' preceding member ending in a comma, and must write at least one more member after this one,
    ''' because the final line ends in "},".
    ''' </summary>
    Private Sub ScheduleAL_JSON()

        ' Separator put in front of each array key. It stays empty until the first array is
        ' written and is "," from then on. If only SCHALB and SCHALF rows exist,
        ' DtlsBldLandNotResHouseUC gets no prefix and DtlsLoansAdvancesUC gets ",".
        Dim FlagAL As String = ""
        ' One Recordset object is reused for every query, so each Open below must come after a
        ' Close of the previous query.
        Dim rsad As ADODB.Recordset

        rsad = New ADODB.Recordset
        ' A client-side cursor lets RecordCount report the real row count. Every branch below
        ' tests that count to decide whether to write a section.
        rsad.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Checks for all ten d_types at once. Doubling single quotes in Glcode keeps the value
        ' inside the SQL string literal. The ten types listed are the same ten queried below, so a
        ' nonzero count means at least one array follows the flag written further down.
        rsad.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'SCHALA' or d_type = 'SCHALB' or d_type = 'LstEShPY' or d_type = 'UnLstEShPY' or d_type = 'SCHALD' or d_type = 'SCHALE' or d_type = 'SCHALF' or d_type = 'SCHALG' or d_type = 'SCHALH' or d_type = 'SCHALI')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' With no matching rows, nothing at all is written, not even the ScheduleAL key. The
        ' caller's surrounding JSON then has no member here.
        If rsad.RecordCount = 0 Then
            rsad.Close()
            Exit Sub
        End If
        rsad.Close()

        WriteJSON("""ScheduleAL"":")
        WriteJSON("{")

        WriteJSON("""AsstLiabilitiesUnlistedCompany"":")

        WriteJSON("{")
        ' The flag is always "Y", and its trailing comma relies on the earlier existence check: at
        ' least one array below is written after it, with FlagAL still empty for that first array.
        WriteJSON("""ALUnlistedCompanyFlag"":""Y"",")

        rsad.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'SCHALA')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' This section and the others all use the same shape: the key and "[" are written only
        ' when rows exist, and FlagAL becomes "," only after the closing "]".
        If rsad.RecordCount > 0 Then

            rsad.MoveFirst()

            WriteJSON("""DtlsBldLandResHouseUC"":")
            WriteJSON("[")

            Do While Not rsad.EOF

                WriteJSON("{")

                ' JsonText is applied to free-text fields such as Grp, name and city. Appending ""
                ' to a field value turns a null field into an empty string before any comparison
                ' or Val call.
                WriteJSON("""Address"":""" & JsonText(rsad.Fields("Grp").Value & "") & Chr(34) & ",")
                ' Val turns text into a number and stops at the first character it cannot read. A
                ' blank field gives 0 and "12,500" gives 12, and the number goes into the JSON
                ' without quotes.
                WriteJSON("""PinCode"":" & Val(rsad.Fields("Fig_1").Value & "") & ",")
                WriteJSON("""AcquisitionDate"":""" & MdaDate(rsad.Fields("Fig_2").Value & "") & """,")
                ' AcquisitionCost ends with a comma, and the object is closed right after the PURP
                ' call, so the members after it in this object come from PURP, which receives
                ' fig_4 as text.
                WriteJSON("""AcquisitionCost"":" & Val(rsad.Fields("fig_3").Value & "") & ",")

                PURP(rsad.Fields("fig_4").Value & "")

                ' The cursor moves before the closing brace is written, so EOF tells whether this
                ' was the last row. Only the last object is closed without a comma, which keeps
                ' the array free of a trailing comma.
                rsad.MoveNext()

                If rsad.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop

            WriteJSON("]")

            FlagAL = ","

        End If
        rsad.Close()


        rsad.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'SCHALB')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsad.RecordCount > 0 Then

            rsad.MoveFirst()
            ' From here on each array key is prefixed with FlagAL, so it is preceded by a comma
            ' only when an earlier array was actually written.
            WriteJSON(FlagAL & """DtlsBldLandNotResHouseUC"":")
            WriteJSON("[")

            Do While Not rsad.EOF

                WriteJSON("{")
                WriteJSON("""Address"":""" & JsonText(rsad.Fields("Grp").Value & "") & Chr(34) & ",")

                WriteJSON("""PinCode"":" & Val(rsad.Fields("Fig_1").Value & "") & ",")
                WriteJSON("""AcquisitionDate"":""" & MdaDate(rsad.Fields("Fig_2").Value & "") & """,")
                WriteJSON("""AcquisitionCost"":" & Val(rsad.Fields("fig_3").Value & "") & ",")

                ' As in the SCHALA array, the members after AcquisitionCost come from PURP with
                ' fig_4.
                PURP(rsad.Fields("fig_4").Value & "")


                rsad.MoveNext()

                If rsad.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop

            WriteJSON("]")

            FlagAL = ","

        End If

        rsad.Close()


        rsad.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'LstEShPY')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsad.RecordCount > 0 Then

            rsad.MoveFirst()
            WriteJSON(FlagAL & """DtlsListedEquitySharesUC"":")
            WriteJSON("[")

            Do While Not rsad.EOF

                WriteJSON("{")

                ' Each row carries an opening, acquired, transferred and closing group of fields
                ' spread over Fig_1 to Fig_12.
                WriteJSON("""OpenBalNumberOfShares"":" & Val(rsad.Fields("Fig_1").Value & "") & ",")

                ' Only the exact text "Equity Shares" gives "ES". Any other value, including a
                ' blank field, gives "BS". The same rule applies to Fig_5, Fig_8 and Fig_11.
                If (rsad.Fields("Fig_2").Value & "") = "Equity Shares" Then
                    WriteJSON("""OpenBalShareType"":""ES"",")
                Else
                    WriteJSON("""OpenBalShareType"":""BS"",")
                End If

                WriteJSON("""OpenBalAcquisitionCost"":" & Val(rsad.Fields("Fig_3").Value & "") & ",")

                ' The three acquisition members are written only when the acquired count in Fig_4
                ' is nonzero. Their trailing commas are always safe because the closing-balance
                ' members follow in every case.
                If Val(rsad.Fields("Fig_4").Value & "") <> 0 Then
                    WriteJSON("""ShrsAcqNumberOfShares"":" & Val(rsad.Fields("Fig_4").Value & "") & ",")

                    If (rsad.Fields("Fig_5").Value & "") = "Equity Shares" Then
                        WriteJSON("""ShrsAcqShareType"":""ES"",")
                    Else
                        WriteJSON("""ShrsAcqShareType"":""BS"",")
                    End If


                    WriteJSON("""ShrsAcqAcquisitionCost"":" & Val(rsad.Fields("Fig_6").Value & "") & ",")
                End If
                ' The transfer group is chosen separately from the acquisition group, so a row can
                ' carry either group, both or neither.
                If Val(rsad.Fields("Fig_7").Value & "") <> 0 Then

                    WriteJSON("""ShrsTrsNumberOfShares"":" & Val(rsad.Fields("Fig_7").Value & "") & ",")

                    If (rsad.Fields("Fig_8").Value & "") = "Equity Shares" Then
                        WriteJSON("""ShrsTrsShareType"":""ES"",")
                    Else
                        WriteJSON("""ShrsTrsShareType"":""BS"",")
                    End If

                    WriteJSON("""ShrsTrsSaleConsdr"":" & Val(rsad.Fields("Fig_9").Value & "") & ",")
                End If

                WriteJSON("""ClBalNumberOfShares"":" & Val(rsad.Fields("Fig_10").Value & "") & ",")

                If (rsad.Fields("Fig_11").Value & "") = "Equity Shares" Then
                    WriteJSON("""ClBalShareType"":""ES"",")
                Else
                    WriteJSON("""ClBalShareType"":""BS"",")
                End If
                ' The last member of each object is written without a comma. The "" appended to it
                ' adds nothing.
                WriteJSON("""ClBalAcquisitionCost"":" & Val(rsad.Fields("Fig_12").Value & "") & "")

                rsad.MoveNext()

                If rsad.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop

            WriteJSON("]")

            FlagAL = ","

        End If
        rsad.Close()

        ' Of the ten section queries, only this one sets an order (by slno). The others return
        ' rows in whatever order the database gives.
        rsad.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'UnLstEShPY') order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsad.RecordCount > 0 Then

            rsad.MoveFirst()
            WriteJSON(FlagAL & """DtlsUnListedEquitySharesUC"":")
            WriteJSON("[")

            Do While Not rsad.EOF

                WriteJSON("{")
                WriteJSON("""CompanyName"":""" & JsonText(rsad.Fields("name").Value & "") & Chr(34) & ",")

                ' When fig_1 is blank, the PAN member is left out rather than written as an empty
                ' string.
                If (rsad.Fields("fig_1").Value & "") <> "" Then

                    WriteJSON("""PAN"":""" & rsad.Fields("Fig_1").Value & "" & Chr(34) & ",")

                End If


                WriteJSON("""OpenBalNumberOfShares"":" & Val(rsad.Fields("Fig_2").Value & "") & ",")
                WriteJSON("""OpenBalAcquisitionCost"":" & Val(rsad.Fields("Fig_3").Value & "") & ",")
                ' Purchase details appear only for a nonzero acquired count in Fig_4. Within them,
                ' SubscriptionPurchaseDate is written only when Fig_5 is non-empty, and it is
                ' written as stored, without MdaDate.
                If Val(rsad.Fields("Fig_4").Value & "") <> 0 Then
                    WriteJSON("""ShrsAcqNumberOfShares"":" & Val(rsad.Fields("Fig_4").Value & "") & ",")

                    If (rsad.Fields("Fig_5").Value & "") <> "" Then

                        WriteJSON("""SubscriptionPurchaseDate"":""" & rsad.Fields("Fig_5").Value & "" & Chr(34) & ",")

                    End If

                    WriteJSON("""FaceValuePerShare"":" & Val(rsad.Fields("Fig_6").Value & "") & ",")
                    WriteJSON("""IssuePricePerShare"":" & Val(rsad.Fields("Fig_7").Value & "") & ",")
                    WriteJSON("""PurchasePricePerShare"":" & Val(rsad.Fields("Fig_8").Value & "") & ",")
                End If

                ' The transferred count and the sale consideration are tested separately, so
                ' either one can appear without the other.
                If Val(rsad.Fields("Fig_9").Value & "") <> 0 Then
                    WriteJSON("""ShrsTrsNumberOfShares"":" & Val(rsad.Fields("Fig_9").Value & "") & ",")
                End If

                If Val(rsad.Fields("Fig_10").Value & "") <> 0 Then
                    WriteJSON("""SaleConsideration"":" & Val(rsad.Fields("Fig_10").Value & "") & ",")
                End If

                WriteJSON("""ClBalNumberOfShares"":" & Val(rsad.Fields("Fig_11").Value & "") & ",")
                WriteJSON("""ClBalAcquisitionCost"":" & Val(rsad.Fields("Fig_12").Value & "") & "")

                rsad.MoveNext()

                If rsad.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop

            WriteJSON("]")

            FlagAL = ","

        End If
        rsad.Close()

        rsad.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'SCHALD')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsad.RecordCount > 0 Then

            rsad.MoveFirst()
            WriteJSON(FlagAL & """DtlsOtherSecuritiesUC"":")
            WriteJSON("[")

            Do While Not rsad.EOF

                WriteJSON("{")
                ' SecuritiesType is written straight from fig_1. The free-text city field goes
                ' into SecuritiesTypeOthers only when it is non-empty.
                WriteJSON("""SecuritiesType"":""" & rsad.Fields("fig_1").Value & "" & Chr(34) & ",")
                If (rsad.Fields("city").Value & "") <> "" Then


                    WriteJSON("""SecuritiesTypeOthers"":""" & JsonText(rsad.Fields("city").Value & "") & Chr(34) & ",")

                End If
                ' Only the first character of fig_2 is written. For example, "Listed" gives "L"
                ' and a blank field gives "".
                WriteJSON("""ListedUnlistedFlag"":""" & Mid(rsad.Fields("fig_2").Value & "", 1, 1) & """,")
                WriteJSON("""OpenBalNumberOfSecurities"":" & Val(rsad.Fields("fig_3").Value & "") & ",")
                WriteJSON("""OpenBalAcquisitionCost"":" & Val(rsad.Fields("fig_4").Value & "") & ",")

                ' When the acquired count in fig_5 is nonzero, all five acquisition members are
                ' written. The date goes through MdaDate even if fig_6 is blank.
                If Val(rsad.Fields("fig_5").Value & "") <> 0 Then
                    WriteJSON("""ShrsAcqNumberOfSecurities"":" & Val(rsad.Fields("fig_5").Value & "") & ",")
                    WriteJSON("""SubscriptionPurchaseDate"":""" & MdaDate(rsad.Fields("fig_6").Value & "") & """,")
                    WriteJSON("""FaceValuePerShare"":" & Val(rsad.Fields("fig_7").Value & "") & ",")
                    WriteJSON("""IssuePriceSecurity"":" & Val(rsad.Fields("fig_8").Value & "") & ",")
                    WriteJSON("""PurchasePricePerSecurity"":" & Val(rsad.Fields("fig_9").Value & "") & ",")
                End If


                ' The transferred count and the sale consideration are written together, and only
                ' when fig_10 is nonzero.
                If Val(rsad.Fields("fig_10").Value & "") <> 0 Then

                    WriteJSON("""ShrsTrsNumberOfSecurities"":" & Val(rsad.Fields("fig_10").Value & "") & ",")
                    WriteJSON("""SaleConsideration"":" & Val(rsad.Fields("fig_11").Value & "") & ",")
                End If

                WriteJSON("""ClBalNumberOfSecurities"":" & Val(rsad.Fields("fig_12").Value & "") & ",")
                WriteJSON("""ClBalAcquisitionCost"":" & Val(rsad.Fields("fig_13").Value & "") & "")

                rsad.MoveNext()

                If rsad.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop

            WriteJSON("]")

            FlagAL = ","

        End If
        rsad.Close()

        rsad.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'SCHALE')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsad.RecordCount > 0 Then

            rsad.MoveFirst()
            WriteJSON(FlagAL & """DtlsCapitalContributionOthEntityUC"":")
            WriteJSON("[")

            Do While Not rsad.EOF

                WriteJSON("{")
                WriteJSON("""EntityName"":""" & JsonText(rsad.Fields("name").Value & "") & Chr(34) & ",")
                ' Unlike the unlisted-shares array, PAN is always written here, and a blank fig_1
                ' gives "".
                WriteJSON("""PAN"":""" & rsad.Fields("fig_1").Value & "" & Chr(34) & ",")
                WriteJSON("""OpeningBalance"":" & Val(rsad.Fields("fig_2").Value & "") & ",")
                WriteJSON("""AmtContributedDrgTheYr"":" & Val(rsad.Fields("fig_3").Value & "") & ",")
                WriteJSON("""AmtWithdrawnDrgTheYr"":" & Val(rsad.Fields("fig_4").Value & "") & ",")
                WriteJSON("""AmtprofitLossDividend"":" & Val(rsad.Fields("fig_5").Value & "") & ",")
                WriteJSON("""ClosingBalance"":" & Val(rsad.Fields("fig_6").Value & "") & "")

                rsad.MoveNext()

                If rsad.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop

            WriteJSON("]")

            FlagAL = ","

        End If
        rsad.Close()


        rsad.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'SCHALF')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsad.RecordCount > 0 Then

            rsad.MoveFirst()
            ' The loans array and the liabilities array further down write the same eight members
            ' from the same columns and differ only in d_type and key.
            WriteJSON(FlagAL & """DtlsLoansAdvancesUC"":")
            WriteJSON("[")

            Do While Not rsad.EOF

                WriteJSON("{")
                WriteJSON("""PersonName"":""" & JsonText(rsad.Fields("name").Value & "") & Chr(34) & ",")
                WriteJSON("""PAN"":""" & rsad.Fields("fig_1").Value & "" & Chr(34) & ",")
                WriteJSON("""OpeningBalance"":" & Val(rsad.Fields("fig_2").Value & "") & ",")
                WriteJSON("""AmountReceived"":" & Val(rsad.Fields("fig_3").Value & "") & ",")
                WriteJSON("""AmountPaid"":" & Val(rsad.Fields("fig_4").Value & "") & ",")
                WriteJSON("""InterestCredited"":" & Val(rsad.Fields("fig_5").Value & "") & ",")
                WriteJSON("""ClosingBalance"":" & Val(rsad.Fields("fig_6").Value & "") & ",")
                WriteJSON("""InterestRate"":" & Val(rsad.Fields("fig_7").Value & "") & "")

                rsad.MoveNext()

                If rsad.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop

            WriteJSON("]")

            FlagAL = ","

        End If
        rsad.Close()

        rsad.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'SCHALG')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsad.RecordCount > 0 Then

            rsad.MoveFirst()
            WriteJSON(FlagAL & """DtlsVehiclestransportUC"":")
            WriteJSON("[")

            Do While Not rsad.EOF

                WriteJSON("{")


                ' The year is the number in the first four characters of GlYear. Before 2021 the
                ' full name text is written. From 2021 only its first character is written, so
                ' "2020..." keeps the whole name and "2021..." keeps one letter. A blank GlYear
                ' gives 0 and takes the full-name branch.
                If Val(Mid(GlYear, 1, 4)) < 2021 Then
                    WriteJSON("""AssetParticulars"":""" & rsad.Fields("name").Value & "" & Chr(34) & ",")
                Else
                    WriteJSON("""AssetParticulars"":""" & Mid(rsad.Fields("name").Value & "", 1, 1) & """,")
                End If

                If (rsad.Fields("city").Value & "") <> "" Then
                    WriteJSON("""AssetParticularsOthers"":""" & JsonText(rsad.Fields("city").Value & "") & Chr(34) & ",")

                End If
                WriteJSON("""RegNumVehicle"":""" & rsad.Fields("Fig_1").Value & "" & Chr(34) & ",")
                WriteJSON("""AcquisitionCost"":" & Val(rsad.Fields("fig_2").Value & "") & ",")

                ' AcquisitionDate is left out when Fig_3 is blank. PURP with fig_4 then supplies
                ' the members after it, as in the building arrays.
                If (rsad.Fields("Fig_3").Value & "") <> "" Then


                    WriteJSON("""AcquisitionDate"":""" & MdaDate(rsad.Fields("Fig_3").Value & "") & """,")

                End If

                PURP(rsad.Fields("fig_4").Value & "")

                rsad.MoveNext()

                If rsad.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop

            WriteJSON("]")

            FlagAL = ","

        End If
        rsad.Close()

        rsad.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'SCHALH')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsad.RecordCount > 0 Then

            rsad.MoveFirst()
            WriteJSON(FlagAL & """DtlsJewelleryArchCollectionsUC"":")
            WriteJSON("[")

            Do While Not rsad.EOF

                WriteJSON("{")

                ' From 2022, the name is compared in upper case on both sides. For example, "gold
                ' jewellery" matches and gives "GJ". A name that matches none of the cases writes
                ' no AssetParticulars member at all. Before 2022 the name is written as stored.
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    Select Case UCase(rsad.Fields("name").Value & "")

                        Case UCase(("Gold Jewellery"))

                            WriteJSON("""AssetParticulars"":""GJ"",")

                        Case UCase(("Silver Jewellery"))

                            WriteJSON("""AssetParticulars"":""SJ"",")

                        Case UCase(("Platinum Jewellery"))

                            WriteJSON("""AssetParticulars"":""PJ"",")

                        Case UCase(("Diamond Jewellery"))

                            WriteJSON("""AssetParticulars"":""DJ"",")
                        Case UCase(("Other precious metal Jewellery"))

                            WriteJSON("""AssetParticulars"":""OMJ"",")

                        Case UCase(("Other precious stone Jewellery"))

                            WriteJSON("""AssetParticulars"":""OSJ"",")

                        Case UCase(("Archaeological Collections"))

                            WriteJSON("""AssetParticulars"":""AC"",")
                        Case UCase(("Drawings"))

                            WriteJSON("""AssetParticulars"":""DR"",")

                        Case UCase(("Paintings"))

                            WriteJSON("""AssetParticulars"":""PA"",")

                        Case UCase(("Sculptures"))

                            WriteJSON("""AssetParticulars"":""SC"",")


                        Case UCase(("Work of Art"))

                            WriteJSON("""AssetParticulars"":""WA"",")

                        Case UCase(("Bullion"))
                            WriteJSON("""AssetParticulars"":""BN"",")

                        Case UCase(("Others"))
                            WriteJSON("""AssetParticulars"":""OT"",")

                    End Select
                Else

                    WriteJSON("""AssetParticulars"":""" & rsad.Fields("name").Value & "" & Chr(34) & ",")

                End If

                ' AssetParticularsOthers appears only when the city field holds text, and that
                ' text goes through JsonText.
                If (rsad.Fields("city").Value & "") <> "" Then
                    WriteJSON("""AssetParticularsOthers"":""" & JsonText(rsad.Fields("city").Value & "") & Chr(34) & ",")
                End If

                ' Like the other amounts, this value goes through Val, so a blank or null field
                ' gives 0.
                WriteJSON("""Quantity"":" & Val(rsad.Fields("Fig_1").Value & "") & ",")

                WriteJSON("""AcquisitionCost"":" & Val(rsad.Fields("fig_2").Value & "") & ",")
                ' As in the vehicle array, a blank Fig_3 leaves out AcquisitionDate, and PURP with
                ' fig_4 writes the members after it.
                If (rsad.Fields("Fig_3").Value & "") <> "" Then


                    WriteJSON("""AcquisitionDate"":""" & MdaDate(rsad.Fields("Fig_3").Value & "") & """,")

                End If
                PURP(rsad.Fields("fig_4").Value & "")
                rsad.MoveNext()

                If rsad.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop

            WriteJSON("]")

            FlagAL = ","

        End If
        rsad.Close()


        rsad.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'SCHALI')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsad.RecordCount > 0 Then

            rsad.MoveFirst()
            WriteJSON(FlagAL & """DtlsLiabilitiesUC"":")
            WriteJSON("[")

            Do While Not rsad.EOF

                WriteJSON("{")
                ' Same layout as the loans array: name, PAN, four movement amounts, the closing
                ' balance, then the interest rate as the last member with no comma.
                WriteJSON("""PersonName"":""" & JsonText(rsad.Fields("name").Value & "") & Chr(34) & ",")
                WriteJSON("""PAN"":""" & rsad.Fields("fig_1").Value & "" & Chr(34) & ",")
                WriteJSON("""OpeningBalance"":" & Val(rsad.Fields("fig_2").Value & "") & ",")
                WriteJSON("""AmountReceived"":" & Val(rsad.Fields("fig_3").Value & "") & ",")
                WriteJSON("""AmountPaid"":" & Val(rsad.Fields("fig_4").Value & "") & ",")
                WriteJSON("""InterestCredited"":" & Val(rsad.Fields("fig_5").Value & "") & ",")
                WriteJSON("""ClosingBalance"":" & Val(rsad.Fields("fig_6").Value & "") & ",")
                WriteJSON("""InterestRate"":" & Val(rsad.Fields("fig_7").Value & "") & "")

                rsad.MoveNext()

                If rsad.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop

            WriteJSON("]")

            FlagAL = ","

        End If
        rsad.Close()

        ' Closes the AsstLiabilitiesUnlistedCompany object opened after the ScheduleAL key.
        WriteJSON("}")

        ' Closes the ScheduleAL object. The trailing comma requires the caller to write another
        ' member after this one.
        WriteJSON("},")


    End Sub
End Class
