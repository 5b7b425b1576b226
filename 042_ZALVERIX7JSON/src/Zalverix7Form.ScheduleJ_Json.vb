' Builds the ZALVERIXScheduleJ member of a JSON document for the current code (Glcode) and year
' (GlYear), passing each piece of text to WriteJSON in the order it must appear. One ADODB
' recordset is opened, read and closed for each source in turn: efile rows of types SCH-J-COR,
' SCH-J-LAB, SCHJJSON and 7_JB, and ret_dep1 rows of types 7_JA and 7_JC. The local string comma
' records whether a member has already been written, so the next member is prefixed with a
' separator. Fig1, Fig3 and Fig4 are shared between sections as running totals and are reset
' between them. Which members and fields appear, and how their codes are spelled, depends on the
' four-digit year at the start of GlYear.
Imports ADODB

Partial Public Class Zalverix7Form
    Inherits Form

    ''' <summary>
    ''' Writes the member name, an opening brace, then zero or more members, and finally "}," with a
    ''' trailing comma. That trailing comma assumes the enclosing object gets another member after
    ''' this one. The method writes nothing at all when no source has rows.
    ''' </summary>
    Public Sub SchJJSON()

        Dim Fig1 As Double = 0
        Dim Fig3 As Double = 0
        Dim Fig4 As Double = 0
        ' Each apostrophe in the trimmed code is doubled so the value can sit inside the
        ' single-quoted SQL literals built below, e.g. AB'C becomes AB''C.
        Dim codeValue As String = Replace(Trim(Glcode), "'", "''")

        ' This single recordset is reused for every query. Each Open must be paired with a Close
        ' before the next Open, because an ADODB recordset cannot be reopened while it is still
        ' open.
        Dim oRs As New ADODB.Recordset
        With oRs
            ' The client-side cursor, together with adOpenStatic, gives a real RecordCount. Every
            ' "any rows?" test in this method depends on that count.
            .CursorLocation = CursorLocationEnum.adUseClient
            ' The whole ZALVERIXScheduleJ member is written only when at least one of these four
            ' sources (from 2022 also the corpus and loan rows) has rows. Otherwise the method
            ' returns before writing anything.
            .Open("select * from efile where code = '" & codeValue & "' and (type = 'SCHJJSON' or type ='7_JB'" & If(Val(Mid$(GlYear, 1, 4)) >= 2022, " or type = 'SCH-J-COR' or type = 'SCH-J-LAB'", "") & ")", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ' If no efile rows exist, ret_dep1 is checked next. Only 7_JA rows with an amount in
            ' fig_3, or any 7_JC rows, count here, which matches what the 11(5) and
            ' other-investment sections will later emit.
            If .RecordCount = 0 Then
                .Close()
                .Open("select * from ret_dep1 where code = '" & codeValue & "' and ((d_type = '7_JA' and fig_3 is not null) or d_type = '7_JC' )", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If .RecordCount = 0 Then
                    .Close()
                    Exit Sub
                End If
            End If
            ' This only closes the existence check. Every section below runs its own query again.
            .Close()

            'SchJ A1
            WriteJSON("""ZALVERIXScheduleJ"":")
            ' comma starts empty, so the first member written after this brace has no leading
            ' separator.
            WriteJSON("{")
            Dim comma As String = ""

            ' The corpus (A1) and loan (A2) sections exist only from 2022 on. Val(Mid$(GlYear, 1,
            ' 4)) reads the first four characters, so a GlYear of "2024-25" gives 2024.
            If Val(Mid$(GlYear, 1, 4)) >= 2022 Then
                Dim oTotOpeningBlc As Double = 0
                Dim oTotReceivedCorpus As Double = 0
                Dim oTotAppliedPY As Double = 0
                Dim oTotAmtDepositedBack As Double = 0
                Dim oTotClosingBlc As Double = 0
                Dim oTotInvestment_11_5 As Double = 0
                Dim oTotInvestment_11_5_Other As Double = 0

                .Open("select * from efile where code = '" & codeValue & "' and type = 'SCH-J-COR'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    .MoveFirst()
                    WriteJSON("""ScheduleJ_A1"":")
                    WriteJSON("{")
                    WriteJSON("""ScheduleJ_A1Dtls"":")
                    WriteJSON("[")
                    Do While Not .EOF
                        WriteJSON("{")
                        ' From 2025 the CorpusDonation codes are written bare. Before 2025 they
                        ' are wrapped in parentheses. A txt1 that matches neither text exactly,
                        ' after trimming, becomes OTHER.
                        If Val(Mid$(GlYear, 1, 4)) >= 2025 Then
                            If Trim(.Fields("txt1").Value & "") = "Representing donation received for the renovation" Then
                                WriteJSON("""CorpusDonation"":""80G2B"",")
                            ElseIf Trim(.Fields("txt1").Value & "") = "Other than i above recd on or after 1.4.21" Then
                                WriteJSON("""CorpusDonation"":""OTIA"",")
                            Else
                                WriteJSON("""CorpusDonation"":""OTHER"",")
                            End If
                        Else
                            If Trim(.Fields("txt1").Value & "") = "Representing donation received for the renovation" Then
                                WriteJSON("""CorpusDonation"":""(80G2B)"",")
                            ElseIf Trim(.Fields("txt1").Value & "") = "Other than i above recd on or after 1.4.21" Then
                                WriteJSON("""CorpusDonation"":""(OTIA)"",")
                            Else
                                WriteJSON("""CorpusDonation"":""(OTHER)"",")
                            End If
                        End If
                        ' Only OpeningBlc goes through Val, so a blank is written as 0. The other
                        ' amounts are written as their stored text.
                        WriteJSON("""OpeningBlc"":" & Val(.Fields("txt2").Value & "") & ",")
                        WriteJSON("""ReceivedCorpus"":" & .Fields("txt3").Value & "" & ",")
                        WriteJSON("""AppliedPY"":" & .Fields("txt4").Value & "" & ",")
                        WriteJSON("""AmtDepositedBack"":" & .Fields("txt5").Value & "" & ",")
                        ' This amount is always written as 0. TotAmtDepositedBack repeats txt5,
                        ' the same value as AmtDepositedBack.
                        WriteJSON("""AmtTxdAssYr22_23"":0,")
                        WriteJSON("""TotAmtDepositedBack"":" & .Fields("txt5").Value & "" & ",")
                        ' The txt6 year label is mapped to the code written in FinacialYr. For
                        ' example, "2022-23" becomes "12". Labels other than the three listed
                        ' write no FinacialYr field.
                        Select Case .Fields("txt6").Value & ""
                            Case "2021-22"
                                WriteJSON("""FinacialYr"":""11"",")
                            Case "2022-23"
                                WriteJSON("""FinacialYr"":""12"",")
                            Case "2023-24"
                                WriteJSON("""FinacialYr"":""13"",")
                        End Select
                        WriteJSON("""ClosingBlc"":" & .Fields("txt7").Value & "" & ",")
                        WriteJSON("""Investment_11_5"":" & .Fields("txt8").Value & "" & ",")
                        ' This is the last field of the row, so it has no trailing comma. The
                        ' row's closing brace is written after MoveNext below.
                        WriteJSON("""Investment_11_5_Other"":" & .Fields("txt9").Value & "")

                        ' The totals use Val, so blank or non-numeric text counts as 0. For
                        ' example, txt2 values "100", "" and "50" sum to 150.
                        oTotOpeningBlc += Val(.Fields("txt2").Value & "")
                        oTotReceivedCorpus += Val(.Fields("txt3").Value & "")
                        oTotAppliedPY += Val(.Fields("txt4").Value & "")
                        oTotAmtDepositedBack += Val(.Fields("txt5").Value & "")
                        oTotClosingBlc += Val(.Fields("txt7").Value & "")
                        oTotInvestment_11_5 += Val(.Fields("txt8").Value & "")
                        oTotInvestment_11_5_Other += Val(.Fields("txt9").Value & "")

                        .MoveNext()
                        ' The cursor is advanced first, so EOF tells whether this was the last
                        ' row. Only the last row's object closes without a comma, which keeps the
                        ' array valid.
                        If .EOF Then WriteJSON("}") Else WriteJSON("},")
                    Loop
                    WriteJSON("],")
                    WriteJSON("""TotOpeningBlc"":" & oTotOpeningBlc & ",")
                    WriteJSON("""TotReceivedCorpus"":" & oTotReceivedCorpus & ",")
                    WriteJSON("""TotAppliedPY"":" & oTotAppliedPY & ",")
                    WriteJSON("""TotAmtDepositedBack"":" & oTotAmtDepositedBack & ",")
                    ' From 2023, TotTotAmtDepositedBack repeats the deposited-back total, and a
                    ' fixed 0 transferred-amount total is added.
                    If Val(Mid$(GlYear, 1, 4)) >= 2023 Then
                        WriteJSON("""TotTotAmtDepositedBack"":" & oTotAmtDepositedBack & ",")
                        WriteJSON("""TotAmtTxdAssYr22_23"":0,")
                    End If
                    WriteJSON("""TotClosingBlc"":" & oTotClosingBlc & ",")
                    WriteJSON("""TotInvestment_11_5"":" & oTotInvestment_11_5 & ",")
                    WriteJSON("""TotInvestment_11_5_Other"":" & oTotInvestment_11_5_Other & "")
                    WriteJSON("}")
                    ' Marks that A1 was written, so A2 or any later member is prefixed with a
                    ' comma.
                    comma = ","
                ElseIf Val(Mid$(GlYear, 1, 4)) >= 2024 Then
                    'Mandatory Node
                    WriteJSON("""ScheduleJ_A1"":")
                    WriteJSON("{")
                    ' Only 2024 gets a placeholder detail row. From 2025 the empty node holds just
                    ' the zero totals.
                    If Val(Mid$(GlYear, 1, 4)) < 2025 Then
                        WriteJSON("""ScheduleJ_A1Dtls"":")
                        WriteJSON("[")
                        WriteJSON("{")
                        WriteJSON("""CorpusDonation"":""(OTHER)"",")
                        WriteJSON("""OpeningBlc"":0,")
                        WriteJSON("""ReceivedCorpus"":0,")
                        WriteJSON("""AppliedPY"":0,")
                        WriteJSON("""AmtDepositedBack"":0,")
                        WriteJSON("""AmtTxdAssYr22_23"":0,")
                        WriteJSON("""TotAmtDepositedBack"":0,")
                        WriteJSON("""FinacialYr"":""11"",")
                        WriteJSON("""ClosingBlc"":0,")
                        WriteJSON("""Investment_11_5"":0,")
                        WriteJSON("""Investment_11_5_Other"":0")
                        ' No row was read, so these totals are already zero. Setting them again
                        ' makes sure the totals written below are 0.
                        oTotOpeningBlc = 0
                        oTotReceivedCorpus = 0
                        oTotAppliedPY = 0
                        oTotAmtDepositedBack = 0
                        oTotClosingBlc = 0
                        oTotInvestment_11_5 = 0
                        oTotInvestment_11_5_Other = 0
                        WriteJSON("}")
                        WriteJSON("],")
                    End If

                    WriteJSON("""TotOpeningBlc"":" & oTotOpeningBlc & ",")
                    WriteJSON("""TotReceivedCorpus"":" & oTotReceivedCorpus & ",")
                    WriteJSON("""TotAppliedPY"":" & oTotAppliedPY & ",")
                    WriteJSON("""TotAmtDepositedBack"":" & oTotAmtDepositedBack & ",")
                    WriteJSON("""TotTotAmtDepositedBack"":" & oTotAmtDepositedBack & ",")
                    WriteJSON("""TotAmtTxdAssYr22_23"":0,")
                    WriteJSON("""TotClosingBlc"":" & oTotClosingBlc & ",")
                    WriteJSON("""TotInvestment_11_5"":" & oTotInvestment_11_5 & ",")
                    WriteJSON("""TotInvestment_11_5_Other"":" & oTotInvestment_11_5_Other & "")
                    WriteJSON("}")
                    comma = ","
                End If
                .Close()

                'Sch J A2
                oTotOpeningBlc = 0
                oTotReceivedCorpus = 0
                oTotAppliedPY = 0
                oTotAmtDepositedBack = 0
                oTotClosingBlc = 0
                oTotInvestment_11_5 = 0
                oTotInvestment_11_5_Other = 0
                .Open("select * from efile where code = '" & codeValue & "' and type = 'SCH-J-LAB'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    .MoveFirst()
                    ' A leading comma is written only if A1 was output before this.
                    WriteJSON(comma & """ScheduleJ_A2"":")
                    WriteJSON("{")
                    WriteJSON("""ScheduleJ_A2Dtls"":")
                    WriteJSON("[")
                    Do While Not .EOF
                        WriteJSON("{")
                        ' Only OpeningBlc goes through Val. The other loan amounts are written as
                        ' their stored text.
                        WriteJSON("""OpeningBlc"":" & Val(.Fields("txt1").Value & "") & ",")
                        WriteJSON("""LoanBorrow"":" & .Fields("txt2").Value & "" & ",")
                        WriteJSON("""AppliedPY"":" & .Fields("txt3").Value & "" & ",")
                        WriteJSON("""Repayment"":" & .Fields("txt4").Value & "" & ",")
                        Select Case .Fields("txt5").Value & ""
                            Case "2021-22"
                                WriteJSON("""FinacialYr"":""11"",")
                            Case "2022-23"
                                WriteJSON("""FinacialYr"":""12"",")
                            Case "2023-24"
                                WriteJSON("""FinacialYr"":""13"",")
                        End Select
                        ' Before 2023, each loan row carries the two investment amounts. From
                        ' 2023, those are replaced by TotRepOfLoan, which repeats the txt4
                        ' repayment.
                        If Val(Mid$(GlYear, 1, 4)) < 2023 Then
                            WriteJSON("""Investment_11_5"":" & .Fields("txt7").Value & "" & ",")
                            WriteJSON("""Investment_11_5_Other"":" & .Fields("txt8").Value & "" & ",")
                        Else
                            WriteJSON("""TotRepOfLoan"":" & .Fields("txt4").Value & "" & ",")
                        End If
                        WriteJSON("""ClosingBlc"":" & .Fields("txt6").Value & "")

                        ' txt7 and txt8 are added up for every year, but the investment totals are
                        ' written only before 2023.
                        oTotOpeningBlc += Val(.Fields("txt1").Value & "")
                        oTotReceivedCorpus += Val(.Fields("txt2").Value & "")
                        oTotAppliedPY += Val(.Fields("txt3").Value & "")
                        oTotAmtDepositedBack += Val(.Fields("txt4").Value & "")
                        oTotClosingBlc += Val(.Fields("txt6").Value & "")
                        oTotInvestment_11_5 += Val(.Fields("txt7").Value & "")
                        oTotInvestment_11_5_Other += Val(.Fields("txt8").Value & "")

                        .MoveNext()
                        If .EOF Then WriteJSON("}") Else WriteJSON("},")
                    Loop
                    WriteJSON("],")
                    WriteJSON("""TotOpeningBlc"":" & oTotOpeningBlc & ",")
                    WriteJSON("""TotLoanBorrow"":" & oTotReceivedCorpus & ",")
                    WriteJSON("""TotAppliedPY"":" & oTotAppliedPY & ",")
                    WriteJSON("""TotRepayment"":" & oTotAmtDepositedBack & ",")
                    ' This keeps the totals in step with the per-row choice above. Before 2023 the
                    ' investment totals are written. From 2023, TotTotRepOfLoan repeats the
                    ' repayment total.
                    If Val(Mid$(GlYear, 1, 4)) < 2023 Then
                        WriteJSON("""TotInvestment_11_5"":" & oTotInvestment_11_5 & ",")
                        WriteJSON("""TotInvestment_11_5_Other"":" & oTotInvestment_11_5_Other & ",")
                    Else
                        WriteJSON("""TotTotRepOfLoan"":" & oTotAmtDepositedBack & ",")
                    End If
                    WriteJSON("""TotClosingBlc"":" & oTotClosingBlc & "")

                    WriteJSON("}")
                    comma = ","
                ElseIf Val(Mid$(GlYear, 1, 4)) >= 2024 Then
                    'Mandatory Node
                    WriteJSON(comma & """ScheduleJ_A2"":")
                    WriteJSON("{")
                    WriteJSON("""ScheduleJ_A2Dtls"":")
                    WriteJSON("[")
                    WriteJSON("{")
                    WriteJSON("""OpeningBlc"":0,")
                    WriteJSON("""LoanBorrow"":0,")
                    WriteJSON("""AppliedPY"":0,")
                    WriteJSON("""Repayment"":0,")
                    WriteJSON("""FinacialYr"":""11"",")
                    WriteJSON("""TotRepOfLoan"":0,")
                    WriteJSON("""ClosingBlc"":0")
                    oTotOpeningBlc = 0
                    oTotReceivedCorpus = 0
                    oTotAppliedPY = 0
                    oTotAmtDepositedBack = 0
                    oTotClosingBlc = 0
                    oTotInvestment_11_5 = 0
                    oTotInvestment_11_5_Other = 0
                    WriteJSON("}")
                    WriteJSON("],")
                    WriteJSON("""TotOpeningBlc"":" & oTotOpeningBlc & ",")
                    WriteJSON("""TotLoanBorrow"":" & oTotReceivedCorpus & ",")
                    WriteJSON("""TotAppliedPY"":" & oTotAppliedPY & ",")
                    WriteJSON("""TotRepayment"":" & oTotAmtDepositedBack & ",")
                    WriteJSON("""TotTotRepOfLoan"":" & oTotAmtDepositedBack & ",")
                    WriteJSON("""TotClosingBlc"":" & oTotClosingBlc & "")
                    WriteJSON("}")
                    comma = ","

                End If
                .Close()

            End If
            '------11(5)(i)------
            .Open("select * from efile where code = '" & codeValue & "' and type = 'SCHJJSON'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                .MoveFirst()
                ' The balance fields exist only before 2022. In those years the 2022 block has not
                ' run, so comma is still empty and the first balance field needs no separator.
                If Val(Mid$(GlYear, 1, 4)) < 2022 Then
                    WriteJSON("""BalanceCorpusFund"":" & .Fields("txt1").Value & "" & ",")
                    WriteJSON("""BalanceNonCorpusFund"":" & .Fields("txt2").Value & "")
                    comma = ","
                End If
                Fig1 = Val(.Fields("txt3").Value & "")
                Fig3 = Val(.Fields("txt4").Value & "")
            Else
                ' Before 2022, both balance fields are written as zeros when there is no SCHJJSON
                ' row. In that case Fig1 and Fig3 stay 0.
                If Val(Mid$(GlYear, 1, 4)) < 2022 Then
                    WriteJSON("""BalanceCorpusFund"":0,")
                    WriteJSON("""BalanceNonCorpusFund"":0")
                    comma = ","
                End If
            End If
            .Close()
            '----------------

            '---------11(5)---------
            .Open("select * from ret_dep1 where code = '" & codeValue & "' and d_type = '7_JA' and fig_3 is not null", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then

                .MoveFirst()
                WriteJSON(comma & """ScheduleJUs11_5"":")
                WriteJSON("{")
                WriteJSON("""ScheduleJUs11_5Dtls"":")
                WriteJSON("[")

                Do While Not .EOF
                    WriteJSON("{")
                    ' Before 2022 the mode codes are bare, and any other description falls back to
                    ' OTHER. From 2022 they are wrapped in parentheses, and only the exact text
                    ' "Any Other" maps to (OTHER). A description that matches no case writes no
                    ' ModeOfInvestment field.
                    If Val(Mid$(GlYear, 1, 4)) < 2022 Then
                        Select Case .Fields("descr").Value & ""
                            Case "Investment in Government Saving Scheme"
                                WriteJSON("""ModeOfInvestment"":""IGSS"",")
                            Case "Post Office Saving Bank"
                                WriteJSON("""ModeOfInvestment"":""POSB"",")
                            Case "Deposit in Schedule Bank or Co-operative ssocities as per section 11(5)(iii)"
                                WriteJSON("""ModeOfInvestment"":""DSBC"",")
                            Case "Investment in UTI"
                                WriteJSON("""ModeOfInvestment"":""IUTI"",")
                            Case Else
                                WriteJSON("""ModeOfInvestment"":""OTHER"",")
                        End Select
                    Else
                        Select Case .Fields("descr").Value & ""
                            Case "Investment in Government Saving Scheme"
                                WriteJSON("""ModeOfInvestment"":""(IGSS)"",")
                            Case "Post Office Saving Bank"
                                WriteJSON("""ModeOfInvestment"":""(POSB)"",")
                            Case "Deposit in Schedule Bank or Co-operative ssocities as per section 11(5)(iii)"
                                WriteJSON("""ModeOfInvestment"":""(DSBC)"",")
                            Case "Investment in UTI"
                                WriteJSON("""ModeOfInvestment"":""(IUTI)"",")
                            Case "Any Other"
                                WriteJSON("""ModeOfInvestment"":""(OTHER)"",")
                        End Select
                    End If
                    If Val(Mid$(GlYear, 1, 4)) < 2023 Then
                        ' The stored text is rearranged by position: characters 7-10, 4-5 and 1-2.
                        ' For example, "31/03/2021" becomes "2021-03-31". This field is written
                        ' only before 2023.
                        WriteJSON("""DateOfInvestment"":" & """" & Mid$(.Fields("Fig_1").Value, 7, 4) & "-" & Mid$(.Fields("Fig_1").Value, 4, 2) & "-" & Mid$(.Fields("Fig_1").Value, 1, 2) & """,")
                    End If


                    ' Before 2022 each row also has a maturity date and a maturity amount. From
                    ' 2022 the amount of investment is the row's only remaining value, so it
                    ' closes the object.
                    If Val(Mid$(GlYear, 1, 4)) < 2022 Then
                        WriteJSON("""DateOfMaturity"":" & """" & Mid$(.Fields("Fig_2").Value, 7, 4) & "-" & Mid$(.Fields("Fig_2").Value, 4, 2) & "-" & Mid$(.Fields("Fig_2").Value, 1, 2) & """,")
                        WriteJSON("""AmtOfInvestment"":" & .Fields("fig_3").Value & "" & ",")
                        WriteJSON("""MaturityAmt"":" & .Fields("fig_4").Value & "")
                    Else
                        WriteJSON("""AmtOfInvestment"":" & .Fields("fig_3").Value & "")
                    End If

                    .MoveNext()
                    If .EOF Then WriteJSON("}") Else WriteJSON("},")
                Loop

                WriteJSON("],")
                ' The totals come from the SCHJJSON figures captured earlier, not from these rows.
                ' If that source had no row, the totals are 0.
                If Val(Mid$(GlYear, 1, 4)) < 2022 Then
                    WriteJSON("""TotalInvestmentAmt"":" & Fig1 & ",")
                    WriteJSON("""MaturityAmount"":" & Fig3 & "")
                Else
                    WriteJSON("""TotalInvestmentAmt"":" & Fig1 & "")
                End If
                WriteJSON("}")
                comma = ","

            End If
            .Close()
            ' Resets the shared totals so the share-holding section below starts summing from
            ' zero. Fig1 and Fig3 still hold the 11(5) figures at this point.
            Fig1 = 0
            Fig3 = 0
            Fig4 = 0
            '--------------------------------

            '----------11(5)(p)(B)----------
            '7_JB
            .Open("select * from efile where code = '" & codeValue & "' and type = '7_JB'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ' efile rows of type 7_JB become the ScheduleJUs13_3 member. Each row is one concern
            ' in which shares are held.
            If .RecordCount > 0 Then
                .MoveFirst()
                WriteJSON(comma & """ScheduleJUs13_3"":")
                WriteJSON("{")
                WriteJSON("""ScheduleJUs13_3Dtls"":")
                WriteJSON("[")

                Do While Not .EOF
                    WriteJSON("{")
                    ' The free-text name and address passes through JsonText before it is placed
                    ' between quotes.
                    WriteJSON("""NameAndAddress"":""" & JsonText(.Fields("txtmem").Value & "") & """,")
                    ' Only an exact "Company" gives Y. Any other text, including a blank, gives N.
                    If .Fields("txt1").Value & "" = "Company" Then
                        WriteJSON("""ConcernIsCompany"":""Y"",")
                    Else
                        WriteJSON("""ConcernIsCompany"":""N"",")
                    End If
                    WriteJSON("""NoOfSharesHeld"":" & .Fields("txt2").Value & "" & ",")
                    Fig1 = Fig1 + Val(.Fields("txt2").Value & "")
                    WriteJSON("""ClassOfSharesHeld"":""" & .Fields("txt3").Value & "" & """,")
                    WriteJSON("""NominalaValueOfInvestment"":" & .Fields("txt4").Value & "" & ",")
                    ' The value of the investment is the share count times the nominal value. For
                    ' example, 100 shares at 10 add 1000 to Fig3.
                    Fig3 = Fig3 + (Val(.Fields("txt2").Value & "") * Val(.Fields("txt4").Value & ""))
                    WriteJSON("""IncFromInvestment"":" & .Fields("txt5").Value & "" & ",")
                    Fig4 = Fig4 + Val(.Fields("txt5").Value & "")
                    ' Only the first character of txt6 is written, as a quoted string.
                    WriteJSON("""PercentOfCapitalConcern"":""" & Mid$(.Fields("txt6").Value & "", 1, 1) & """" & "")
                    .MoveNext()
                    If .EOF Then WriteJSON("}") Else WriteJSON("},")
                Loop

                WriteJSON("],")
                WriteJSON("""TotalNoOfShares"":" & Fig1 & ",")
                WriteJSON("""TotalValueOfInvestment"":" & Fig3 & ",")
                WriteJSON("""TotalIncFromInvestment"":" & Fig4 & "")
                WriteJSON("}")
                comma = ","
            End If
            .Close()
            ' Resets the share and value totals before the other-investments section. Fig4 is not
            ' used there, so it is not reset.
            Fig1 = 0
            Fig3 = 0
            '------------11(5)(q)----------

            '7_JC
            .Open("select * from ret_dep1 where code = '" & codeValue & "' and d_type = '7_JC'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                '--------------
                .MoveFirst()
                WriteJSON(comma & """ScheduleJOtherInvstmts"":")
                WriteJSON("{")
                WriteJSON("""ScheduleJOtherInvstmtsDtls"":")
                WriteJSON("[")
                Do While Not .EOF
                    WriteJSON("{")
                    WriteJSON("""NameAndAddress"":""" & JsonText(.Fields("descr").Value & "") & """,")
                    If .Fields("fig_1").Value & "" = "Company" Then
                        WriteJSON("""ConcernIsCompany"":""Y"",")
                    Else
                        WriteJSON("""ConcernIsCompany"":""N"",")
                    End If
                    WriteJSON("""ClassOfSharesHeld"":""" & .Fields("fig_2").Value & "" & """,")
                    WriteJSON("""NoOfSharesHeld"":" & .Fields("fig_3").Value & "" & ",")
                    Fig1 = Fig1 + Val(.Fields("fig_3").Value & "")
                    WriteJSON("""NominalaValueOfInvestment"":" & .Fields("fig_4").Value & "")
                    ' As in the section above, the total value is the sum of count times nominal
                    ' value. For example, rows (10 × 5) and (20 × 2) give 90.
                    Fig3 = Fig3 + (Val(.Fields("fig_3").Value & "") * Val(.Fields("fig_4").Value & ""))
                    .MoveNext()
                    If .EOF Then WriteJSON("}") Else WriteJSON("},")
                Loop
                WriteJSON("],")
                WriteJSON("""TotalNoOfShares"":" & Fig1 & ",")
                WriteJSON("""TotalValueOfInvestment"":" & Fig3 & "")
                WriteJSON("}")
                comma = ","

            End If
            .Close()
            '----------------

            WriteJSON("},")
        End With

    End Sub

End Class
