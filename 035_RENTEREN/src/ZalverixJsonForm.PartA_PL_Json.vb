' Writes the profit-and-loss part of a JSON document by walking the ret_taxauditnew rows for the
' current Glcode with d_type PL_4 in pslno order and sending text fragments to WriteJSON. Each row
' supplies its own key (J_Field), value (figure), a flag choosing quoted text or a number
' (J_val_Text), an optional prefix (J_Brac) and a trailing separator (J_comma), so the table rows
' shape most of the output. Certain keys trigger extra work: opening nested objects, sub-queries
' into ret_taxauditnew by slno or into efile by type that build arrays, and the two no-books
' helpers that write a receipt split. The routine needs con open and Glcode and GlYear set.
' Because output is raw fragments, the WriteJSON calls must run in this order, and the first key
' written assumes an enclosing object is already open.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data.SqlClient
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form
#Region "ProfitLoss"

    ''' <summary>
    ''' Each row either takes a special branch or falls through to the generic write below 'Values;
    ''' branches ending in GoTo NextRecord skip that write but still get the NextRecord checks,
    ''' which open containers after certain keys.
    ''' </summary>
    Private Sub FillPLJSON()
        ' Becomes True at the NoBooksOfAccPL row; only rows after it in pslno order reach the
        ' GrossReceipt helpers, so that marker row must sort before them.
        Dim NoBooks As Boolean = False
        ' Set by the TradingAccount row and cleared once the PowerAndFuel row has been handled, so
        ' the DutyTaxPay object is opened at most once per trading-account block.
        Dim TradingAcc As Boolean = False
        Dim PLText As String
        Dim rsPL As New Recordset
        Dim rsSub As New Recordset
        ' A client-side cursor gives an accurate RecordCount, which every RecordCount > 0 test in
        ' this file relies on.
        rsPL.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsSub.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so they cannot end the SQL literal; ordering by
        ' pslno fixes the order of keys in the JSON.
        rsPL.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_4' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsPL.RecordCount > 0 Then
            rsPL.MoveFirst()
            While Not rsPL.EOF
                ' A row with no key writes nothing; jumping to NextRecord just advances, since
                ' none of the post-write checks match an empty key.
                If (rsPL.Fields("J_Field").Value & "") = "" Then GoTo NextRecord
                If (rsPL.Fields("J_Field").Value & "") = "TradingAccount" Then
                    TradingAcc = True
                End If
                ' The amount becomes a Y/N flag: figure "1500" gives "AnyCompPaidToNonRes":"Y",
                ' while zero, negative or non-numeric text (Val gives 0) gives "N"; the comma is
                ' always written.
                If (rsPL.Fields("J_Field").Value & "") = "AnyCompPaidToNonRes" Then
                    If Val(rsPL.Fields("figure").Value & "") > 0 Then
                        WriteJSON("""" & rsPL.Fields("J_Field").Value & """" & ":" & """Y" & """,")
                    Else
                        WriteJSON("""" & rsPL.Fields("J_Field").Value & """" & ":" & """N" & """,")
                    End If
                    GoTo NextRecord
                End If
                ' These markers open containers before their own value is written by the generic
                ' write (no GoTo here); nothing in this routine closes them except the final "},"
                ' after the loop, so other closing braces come through J_comma values.
                If (rsPL.Fields("J_Field").Value & "") = "GrossProfitTrnsfFrmTrdAcc" Then
                    WriteJSON("""PARTA_PL" & """" & ":")
                    WriteJSON("{")
                    WriteJSON("""CreditsToPL""" & ":")
                    WriteJSON("{")
                ElseIf (rsPL.Fields("J_Field").Value & "") = "Freight" Then
                    WriteJSON("""DebitsToPL""" & ":")
                    WriteJSON("{")
                ElseIf (rsPL.Fields("J_Field").Value & "") = "ProvForCurrTax" Then
                    WriteJSON("""TaxProvAppr""" & ":")
                    WriteJSON("{")

                ElseIf (rsPL.Fields("J_Field").Value & "") = "NoBooksOfAccPL" Then
                    ' After PresJSON the row still falls through to the generic write of its own
                    ' key.
                    NoBooks = True
                    PresJSON()

                ElseIf NoBooks And (rsPL.Fields("J_Field").Value & "") = "GrossReceiptPrf" Then

                    ' The helper writes its two keys first; the row's own key and value follow
                    ' from the generic write.
                    NoBooksProfJSON()

                ElseIf NoBooks And (rsPL.Fields("J_Field").Value & "") = "GrossReceipt" Then

                    NoBooksJSON()

                ElseIf ((rsPL.Fields("J_Field").Value & "") = "OperatingRevenueTotal") And (Not Val(rsPL.Fields("figure").Value & "") = 0) Then
                    ' rsSub is shared by every branch, so each branch closes it before the next
                    ' Open.
                    rsSub.Open("select * from ret_taxauditnew where (slno =504 or slno=505 ) and figure<>'' and   code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_4' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsSub.RecordCount > 0 Then
                        WriteJSON("""OtherOperatingRevenueDtls""" & ":")
                        WriteJSON("[")
                        rsSub.MoveFirst()
                        While Not rsSub.EOF
                            WriteJSON("{")
                            ' "__" in descr3 marks an unnamed entry and is written as "Others";
                            ' otherwise backslashes are doubled before quotes get a backslash, so
                            ' the backslashes added for quotes are not doubled again.
                            If Not (rsSub.Fields("descr3").Value & "") = "__" Then
                                WriteJSON("""OperatingRevenueName""" & ":" & """" & Replace(Replace(rsSub.Fields("descr3").Value & "", "\", "\\"), """", "\""") & """" & ",")
                            Else
                                WriteJSON("""OperatingRevenueName""" & ":" & """" & "Others" & """" & ",")
                            End If
                            WriteJSON("""OperatingRevenueAmt""" & ":" & Val(rsSub.Fields("figure").Value & ""))
                            ' Moving on before writing the closing brace shows whether this was
                            ' the last element, so only the last element lacks a trailing comma.
                            rsSub.MoveNext()
                            If rsSub.EOF Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If
                        End While
                        ' The array ends with a comma because the total's own key follows it.
                        WriteJSON("],")
                    End If
                    rsSub.Close()
                ElseIf ((rsPL.Fields("J_Field").Value & "") = "MiscOthIncome") And (Not Val(rsPL.Fields("figure").Value & "") = 0) Then

                    ' Same array pattern as the operating revenue details, using slno 509 or 510
                    ' and the NatureOfIncome/Amount keys.
                    rsSub.Open("select * from ret_taxauditnew where (slno =509 or slno=510 ) and figure<>'' and   code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_4' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsSub.RecordCount > 0 Then
                        WriteJSON("""OtherIncDtls""" & ":")
                        WriteJSON("[")
                        rsSub.MoveFirst()
                        While Not rsSub.EOF
                            WriteJSON("{")
                            If Not (rsSub.Fields("descr3").Value & "") = "__" Then
                                WriteJSON("""NatureOfIncome""" & ":" & """" & rsSub.Fields("descr3").Value & """" & ",")
                            Else
                                WriteJSON("""NatureOfIncome""" & ":" & """" & "Others" & """" & ",")
                            End If
                            WriteJSON("""Amount""" & ":" & Val(rsSub.Fields("figure").Value & ""))
                            rsSub.MoveNext()
                            If rsSub.EOF Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If
                        End While
                        WriteJSON("],")
                    End If
                    rsSub.Close()
                ElseIf (rsPL.Fields("J_Field").Value & "") = "OthersPANNotAvlblDtlTotal" Then
                    ' Despite its name, this accumulates the bad-debt detail amounts written
                    ' further down.
                    Dim OthPanTot As Double = 0
                    ' The no-PAN party list from efile type BD1JSON is written only when this
                    ' row's figure is positive; the bad-debt query below runs either way.
                    If Val((rsPL.Fields("figure").Value & "")) > 0 Then
                        rsSub.Open("select * from efile where code =  '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BD1JSON'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsSub.RecordCount > 0 Then
                            rsSub.MoveFirst()
                            WriteJSON("""OthersPANNotAvlblDtl" & """" & ":")
                            WriteJSON("[")
                            While Not rsSub.EOF
                                WriteJSON("{")
                                WriteJSON("""Name""" & ":" & """" & rsSub.Fields("txt1").Value & """" & ",")
                                ' Blank address parts are left out entirely rather than written as
                                ' empty strings.
                                If Not (rsSub.Fields("txt2").Value & "") = "" Then
                                    WriteJSON("""FlatDoorBlockNumber""" & ":" & """" & rsSub.Fields("txt2").Value & """" & ",")
                                End If
                                If Not (rsSub.Fields("txt3").Value & "") = "" Then
                                    WriteJSON("""PremisesBuildingName""" & ":" & """" & rsSub.Fields("txt3").Value & """" & ",")
                                End If
                                If Not (rsSub.Fields("txt4").Value & "") = "" Then
                                    WriteJSON("""RoadStreetPostOffice""" & ":" & """" & rsSub.Fields("txt4").Value & """" & ",")
                                End If
                                If Not (rsSub.Fields("txt5").Value & "") = "" Then
                                    WriteJSON("""AreaLocality""" & ":" & """" & rsSub.Fields("txt5").Value & """" & ",")
                                End If
                                If Not (rsSub.Fields("txt6").Value & "") = "" Then
                                    WriteJSON("""TownCityDistrict""" & ":" & """" & rsSub.Fields("txt6").Value & """" & ",")
                                End If
                                WriteJSON("""StateCode""" & ":" & """" & rsSub.Fields("txt7").Value & """" & ",")

                                WriteJSON("""CountryCode""" & ":" & """" & rsSub.Fields("txt8").Value & """" & ",")
                                ' A state code of "99" switches from a numeric PinCode, left out
                                ' when zero or non-numeric, to a quoted ZipCode, left out when
                                ' blank.
                                If Not (rsSub.Fields("txt7").Value & "") = "99" Then
                                    If Not (Val(rsSub.Fields("txt9").Value & "")) = 0 Then
                                        WriteJSON("""PinCode""" & ":" & Val(rsSub.Fields("txt9").Value & "") & ",")
                                    End If
                                Else
                                    If Not (rsSub.Fields("txt10").Value & "") = "" Then WriteJSON("""ZipCode""" & ":" & """" & rsSub.Fields("txt10").Value & """" & ",")
                                End If


                                ' Amount is the last key of each entry, so it carries no comma.
                                WriteJSON("""Amount""" & ":" & Val(rsSub.Fields("txt11").Value & "") & "")

                                rsSub.MoveNext()
                                If rsSub.EOF Then
                                    WriteJSON("}")
                                Else
                                    WriteJSON("},")
                                End If
                            End While
                            WriteJSON("],")
                        End If
                        rsSub.Close()
                    End If

                    ' Bad-debt details come from slno 537 to 539; the total is the sum of what was
                    ' written, for example figures 1000 and 250 give "BadDebtAmtDtlsTotal":1250.
                    rsSub.Open("select * from ret_taxauditnew where (slno =537 or slno=538 or slno=539) and figure<>'' and   code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_4' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsSub.RecordCount > 0 Then
                        WriteJSON("""BadDebtAmtDtls""" & ":")
                        WriteJSON("[")
                        rsSub.MoveFirst()
                        While Not rsSub.EOF
                            WriteJSON("{")
                            ' "__" in descr2 stands for a missing PAN and is written as
                            ' PANNOTAVBL.
                            If Not (rsSub.Fields("descr2").Value & "") = "__" Then
                                WriteJSON("""PAN""" & ":" & """" & rsSub.Fields("descr2").Value & """" & ",")

                            Else
                                WriteJSON("""PAN""" & ":" & """" & "PANNOTAVBL" & """" & ",")
                            End If
                            WriteJSON("""Amount""" & ":" & Val(rsSub.Fields("figure").Value & ""))
                            OthPanTot += Val(rsSub.Fields("figure").Value & "")
                            rsSub.MoveNext()
                            If rsSub.EOF Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If
                        End While
                        WriteJSON("],")
                        WriteJSON("""BadDebtAmtDtlsTotal""" & ":" & OthPanTot & ",")

                    Else
                        ' With no detail rows, a zero total is written only when the first four
                        ' characters of GlYear read as 2021 or later; "2020-21" gives 2020, so
                        ' nothing is written.
                        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
                            WriteJSON("""BadDebtAmtDtlsTotal" & """" & ":0,")
                        End If
                    End If
                    rsSub.Close()

                ElseIf (rsPL.Fields("J_Field").Value & "") = "GrossProfitFrmBusProf" Then
                    ' From 2023 on, this row is written here without its J_comma, followed by the
                    ' intraday keys from the first efile PLNew3_23 row, and J_comma ends the last
                    ' key; earlier years fall through to the generic write.
                    If Val(Mid(GlYear, 1, 4)) >= 2023 Then
                        PLText = IIf((rsPL.Fields("J_val_Text").Value & "") = "V", Val(rsPL.Fields("figure").Value & ""), (rsPL.Fields("figure").Value & ""))
                        WriteJSON(("""" & rsPL.Fields("J_Field").Value & """" & ":" & rsPL.Fields("J_Brac").Value & "") & IIf((rsPL.Fields("J_val_Text").Value & "") = "T", """", "") & PLText & "" & IIf((rsPL.Fields("J_val_Text").Value & "") = "T", """", ""))
                        rsSub.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PLNew3_23'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsSub.RecordCount > 0 Then
                            WriteJSON("," & """TurnoverIntradayTrd""" & ":" & Val(rsSub.Fields("txt1").Value & "") & ",")
                            WriteJSON("""IncomeIntradayTrd""" & ":" & Val(rsSub.Fields("txt2").Value & "") & rsPL.Fields("J_comma").Value & "")
                        Else
                            ' Without an intraday row only the separator is written, keeping the
                            ' comma structure the same.
                            WriteJSON((rsPL.Fields("J_comma").Value & ""))
                        End If
                        rsSub.Close()
                        GoTo NextRecord

                    End If
                End If
                'Values

                PLText = IIf((rsPL.Fields("J_val_Text").Value & "") = "V", Val(rsPL.Fields("figure").Value & ""), (rsPL.Fields("figure").Value & ""))

                ' Key, J_Brac, value and J_comma are joined; with the DebitsToPL object just
                ' opened, an empty J_Brac, "V" and "," a Freight figure of 2500 gives
                ' "DebitsToPL":{"Freight":2500,.
                WriteJSON(("""" & rsPL.Fields("J_Field").Value & """" & ":" & rsPL.Fields("J_Brac").Value & "") & IIf((rsPL.Fields("J_val_Text").Value & "") = "T", """", "") & PLText & "" & IIf((rsPL.Fields("J_val_Text").Value & "") = "T", """", "") & rsPL.Fields("J_comma").Value & "")
NextRecord:
                ' Runs for every row, including those that jumped here, and opens the container
                ' that follows certain keys.
                If (rsPL.Fields("J_Field").Value & "") = "PowerAndFuel" And TradingAcc Then
                    ' This peeks at the next row; whether or not it is OtherIncDtlsAmt, that row
                    ' is used up here because the MoveNext at the loop end then moves past it.
                    rsPL.MoveNext()
                    If (rsPL.Fields("J_Field").Value & "") = "OtherIncDtlsAmt" Then
                        If Not Val((rsPL.Fields("figure").Value & "")) = 0 Then
                            WriteJSON("""OtherIncDtls""" & ":")
                            WriteJSON("[")
                            WriteJSON("{")
                            WriteJSON("""NatureOfIncome""" & ":" & """" & "Others" & """" & ",")
                            WriteJSON("""Amount""" & ":" & Val(rsPL.Fields("figure").Value & "") & "")
                            WriteJSON("}")
                            WriteJSON("],")
                            ' The direct-expenses total is set to the same amount as the single
                            ' Others entry.
                            WriteJSON("""DirectExpensesTotal""" & ":" & Val(rsPL.Fields("figure").Value & "") & ",")
                        Else
                            WriteJSON("""DirectExpensesTotal""" & ":0,")
                        End If
                    End If
                    ' The new object stays open for the rows that follow.
                    WriteJSON("""DutyTaxPay""" & ":")
                    WriteJSON("{")
                    TradingAcc = False
                ElseIf (rsPL.Fields("J_Field").Value & "") = "RatesTaxesPays" Then
                    WriteJSON("""ExciseCustomsVAT""" & ":")
                    WriteJSON("{")
                ElseIf (rsPL.Fields("J_Field").Value & "") = "OtherExpenses" And (Val(rsPL.Fields("figure").Value & "") > 0) Then
                    WriteJSON("""OtherExpensesDtls""" & ":")
                    WriteJSON("[")
                    Dim rsExp As New Recordset
                    rsExp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    rsExp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PLSUB' and txt1='534'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsExp.RecordCount > 0 Then
                        rsExp.MoveFirst()
                        While Not rsExp.EOF
                            WriteJSON("{")
                            WriteJSON("""ExpenseNature""" & ":" & """" & rsExp.Fields("txt2").Value & """" & ",")
                            WriteJSON("""Amount""" & ":" & Val(rsExp.Fields("txt3").Value & "") & "")
                            rsExp.MoveNext()
                            If rsExp.EOF Then
                                WriteJSON("}")
                            Else
                                WriteJSON("},")
                            End If
                        End While
                    Else
                        WriteJSON("{")
                        WriteJSON("""ExpenseNature""" & ":" & """" & "Others" & """" & ",")
                        WriteJSON("""Amount""" & ":" & Val(rsPL.Fields("figure").Value & "") & "")
                        WriteJSON("}")

                    End If
                    rsExp.Close()
                    rsExp = Nothing
                    WriteJSON("],")
                End If
                rsPL.MoveNext()
            End While
            ' Written only when PL rows exist, after the last row's own output.
            WriteJSON("},")
        End If
        rsPL.Close()
        rsPL = Nothing
    End Sub


    ''' <summary>
    ''' Writes the account-payee or bank-mode receipts and the other-mode remainder, the total
    ''' coming from PL_4 row slno 269 and the bank-mode amount from efile type NO_2018 txt1. A
    ''' missing row leaves its value at zero, so without NO_2018 the whole total goes to the other
    ''' mode.
    ''' </summary>
    Private Sub NoBooksJSON()
        Dim GrsRcptAccPayeeOrBankMode As Double = 0
        Dim GrsRcptOthertMode As Double = 0
        Dim GrsRcptTot As Double = 0
        Dim rsPl As New Recordset
        rsPl.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsPl.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_4' and slno = 269", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsPl.RecordCount > 0 Then
            GrsRcptTot = Val(rsPl.Fields("figure").Value & "")
        End If
        rsPl.Close()
        rsPl.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NO_2018'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsPl.RecordCount = 0 Then

        Else
            GrsRcptAccPayeeOrBankMode = Val(rsPl.Fields("txt1").Value & "")
            GrsRcptOthertMode = Val(rsPl.Fields("txt2").Value & "")


        End If
        rsPl.Close()
        ' The other-mode figure is always the difference, for example 500000 total and 350000 by
        ' bank gives 150000, and it is negative if the bank amount exceeds the total.
        GrsRcptOthertMode = GrsRcptTot - GrsRcptAccPayeeOrBankMode
        WriteJSON("""GrsRcptAccPayeeOrBankMode""" & ":" & GrsRcptAccPayeeOrBankMode & ",")
        WriteJSON("""GrsRcptOtherMode""" & ":" & GrsRcptOthertMode & ",")
    End Sub


    ''' <summary>
    ''' Same calculation as NoBooksJSON, but for the professional receipts: total from slno 1163,
    ''' bank-mode amount from efile type NO_2019, and keys ending in Prf.
    ''' </summary>
    Private Sub NoBooksProfJSON()
        Dim GrsRcptAccPayeeOrBankMode As Double = 0
        Dim GrsRcptOthertMode As Double = 0
        Dim GrsRcptTot As Double = 0
        Dim rsPl As New Recordset
        rsPl.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsPl.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_4' and slno = 1163", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsPl.RecordCount > 0 Then
            GrsRcptTot = Val(rsPl.Fields("figure").Value & "")
        End If
        rsPl.Close()
        rsPl.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NO_2019'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsPl.RecordCount = 0 Then
        Else
            GrsRcptAccPayeeOrBankMode = Val(rsPl.Fields("txt1").Value & "")
            GrsRcptOthertMode = Val(rsPl.Fields("txt2").Value & "")
        End If
        rsPl.Close()
        ' Here too the other-mode figure is total minus bank-mode, whatever txt2 held.
        GrsRcptOthertMode = GrsRcptTot - GrsRcptAccPayeeOrBankMode
        WriteJSON("""GrsRcptAccPayeeOrBankModePrf""" & ":" & GrsRcptAccPayeeOrBankMode & ",")
        WriteJSON("""GrsRcptOtherModePrf""" & ":" & GrsRcptOthertMode & ",")
    End Sub


#End Region


End Class
