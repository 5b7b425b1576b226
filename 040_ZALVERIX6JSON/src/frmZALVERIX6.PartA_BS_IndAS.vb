' Builds JSON fragments for the balance sheet and profit and loss sections of a return by reading
' rows for the current Glcode from ret_taxauditnew (and efile) over the shared connection con, and
' appending text through WriteJSON. Rows are read in pslno order, and each row's J_Field, J_Brac,
' J_val_Text and J_comma columns supply the key, the text after the colon, the value kind and the
' trailing text. Most nesting and commas therefore come from the stored rows; the code adds
' headers only before or after a few named fields. FillSubLed and BadDebts1 insert nested blocks
' partway through a row sequence, so where they land depends on the row order. Every method
' appends to the same output, so the order in which callers invoke them decides where each section
' appears.
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the two gross receipt figures. The first is read from efile; the second is derived
    ''' from the net profit row.
    ''' </summary>
    Private Sub NoBooksJSON()
        Dim netProfit, AssTotal, LiaTotal As Double
        netProfit = 0 : AssTotal = 0 : LiaTotal = 0
        Dim rsN As New ADODB.Recordset
        rsN.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the code stays inside the SQL literal. Only the
        ' first matching row's figure is used, and it stays 0 when no row matches.
        rsN.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_6' and slno = 269", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsN.RecordCount > 0 Then netProfit = Val(rsN.Fields("figure").Value & "")
        ' The same Recordset is reused, so it must be closed before the next Open; ADO raises an
        ' error when Open is called on an open Recordset.
        rsN.Close()

        ' With no NO_2018 row, AssTotal stays 0, and the second receipt figure then equals the
        ' whole net profit.
        rsN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NO_2018'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsN.RecordCount = 0 Then
        Else
            AssTotal = Val(rsN.Fields("txt1").Value & "")
            LiaTotal = Val(rsN.Fields("txt2").Value & "")
        End If
        rsN.Close()
        ' Second figure = net profit − first figure. For example, 500000 − 320000 = 180000.
        LiaTotal = netProfit - AssTotal
        ' Both figures end with a comma, so this output must be followed by more keys in the same
        ' object.
        WriteJSON("""GrsRcptAccPayeeOrBankMode"":" & AssTotal & ",")
        WriteJSON("""GrsRcptOtherMode"":" & LiaTotal & ",")
    End Sub


    ''' <summary>
    ''' Emits the balance sheet object from BS_6 rows. No closing braces are written here, so they
    ''' must come from the rows' J_Brac and J_comma text. When there are no rows, nothing at all is
    ''' written.
    ''' </summary>
    Private Sub FillBSJSON()
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim fig As String
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'BS_6' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            ' These two objects are opened before any row is read. Later rows have to close them.
            WriteJSON("""PARTA_BSFor6FrmAY13"":")
            WriteJSON("{")
            WriteJSON("""EquityAndLiablities"":")
            WriteJSON("{")
            Do While rs1.EOF = False
                ' The first four characters of GlYear are read as a year. For example, "2021-22"
                ' gives 2021, so a WTProvision row is dropped for that year and all later ones.
                If (rs1.Fields("J_Field").Value.ToString & "") = "WTProvision" And Val(Mid(GlYear, 1, 4)) >= 2021 Then
                Else
                    ' Rows with a blank J_Field produce no output and do not trigger any of the
                    ' special cases below.
                    If (rs1.Fields("J_Field").Value.ToString & "") = "" Then
                    Else
                        ' The Assets object is opened just before the NonCurrAssets row is
                        ' written, so the row ordered before it must close the liabilities side.
                        If (rs1.Fields("J_Field").Value.ToString & "") = "NonCurrAssets" Then
                            WriteJSON("""Assets"":")
                            WriteJSON("{")
                        End If
                        ' Runs only when the row's figure is nonzero (Val of blank text is 0). The
                        ' details array is then written ahead of the total row itself.
                        If (rs1.Fields("J_Field").Value.ToString & "") = "OtherResrvTotal" And (Val(rs1.Fields("figure").Value.ToString & "") = 0) = False Then
                            WriteJSON("""OtherResrvDtls"":")
                            WriteJSON("[")
                            ' Picks up only the Reserve1 rows with a non-empty figure, in pslno
                            ' order. The second Recordset is opened and closed entirely inside
                            ' this block.
                            rs.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'BS_6' and xmlhead='Reserve1' and figure<>'' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                            If rs.RecordCount > 0 Then
                                rs.MoveFirst()
                                Do Until rs.EOF = True
                                    WriteJSON("{")
                                    WriteJSON("""Nature"":""" & JsonText(rs.Fields("descr4").Value.ToString) & """" & ",")
                                    WriteJSON("""Amount"":" & CStr(Val(rs.Fields("figure").Value.ToString & "")) & "")
                                    rs.MoveNext()
                                    ' The cursor is advanced before the brace is written, so a
                                    ' comma follows every entry except the last. This keeps the
                                    ' array valid JSON.
                                    If rs.EOF = True Then
                                        WriteJSON("}")
                                    Else
                                        WriteJSON("},")
                                    End If
                                Loop
                            End If
                            rs.Close()
                            ' The trailing comma is needed because the OtherResrvTotal key is
                            ' written right after this array.
                            WriteJSON("],")
                        End If
                        ' V rows pass through Val, so non-numeric text becomes 0. T rows keep the
                        ' stored text, escaped, and are wrapped in quotes below.
                        fig = IIf((rs1.Fields("J_val_Text").Value.ToString & "") = "V", Val(rs1.Fields("figure").Value.ToString & ""), JsonText(rs1.Fields("figure").Value))
                        ' Rows whose J_val_Text is neither V nor T write only the key, J_Brac and
                        ' J_comma, which is how a row opens an object or array.
                        If (rs1.Fields("J_val_Text").Value.ToString & "") = "V" Or (rs1.Fields("J_val_Text").Value.ToString & "") = "T" Then
                            ' Worked example: J_Field "ShareCapital", J_Brac "", J_val_Text "V",
                            ' figure "1500.00", J_comma "," gives "ShareCapital":1500, while a T
                            ' row with figure Y gives "Key":"Y",.
                            WriteJSON("""" & rs1.Fields("J_Field").Value.ToString & """" & ":" & rs1.Fields("J_Brac").Value.ToString & "" & IIf((rs1.Fields("J_val_Text").Value.ToString & "") = "T", Chr(34), "") & fig & "" & IIf((rs1.Fields("J_val_Text").Value.ToString & "") = "T", Chr(34), "") & rs1.Fields("J_comma").Value.ToString & "")
                        Else
                            WriteJSON("""" & rs1.Fields("J_Field").Value.ToString & """" & ":" & rs1.Fields("J_Brac").Value.ToString & rs1.Fields("J_comma").Value.ToString & "")
                        End If
                    End If
                End If
                rs1.MoveNext()
            Loop
        End If
        ' rs1 is closed and released here.
        rs1.Close()
        rs1 = Nothing
    End Sub

    ''' <summary>
    ''' Emits the Ind AS balance sheet from NEWINDBAL rows, writing each row the same way as
    ''' FillBSJSON. Some rows are followed by a sub-ledger block from FillSubLed, chosen by slno or
    ''' J_Field.
    ''' </summary>
    Private Sub FillINDASBSJSON()
        Dim cnt As Double
        ' cnt records whether the PROVI sub-ledger has already been written.
        cnt = 0
        Dim rs1 As New ADODB.Recordset, fig As String
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWINDBAL' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            ' The header and the two opening objects are written only when NEWINDBAL rows exist.
            ' Otherwise the whole section comes from FillTXT.
            WriteJSON("""PARTA_BSIndAS"":")
            WriteJSON("{")
            WriteJSON("""EquityAndLiablities"":")
            WriteJSON("{")
            Do While rs1.EOF = False
                If (rs1.Fields("J_Field").Value.ToString & "") = "" Then
                Else
                    fig = IIf((rs1.Fields("J_val_Text").Value.ToString & "") = "V", Val(rs1.Fields("figure").Value.ToString & ""), JsonText(rs1.Fields("figure").Value))
                    If (rs1.Fields("J_val_Text").Value.ToString & "") = "V" Or (rs1.Fields("J_val_Text").Value.ToString & "") = "T" Then
                        WriteJSON("""" & rs1.Fields("J_Field").Value.ToString & """" & ":" & rs1.Fields("J_Brac").Value.ToString & "" & IIf((rs1.Fields("J_val_Text").Value.ToString & "") = "T", Chr(34), "") & fig & "" & IIf((rs1.Fields("J_val_Text").Value.ToString & "") = "T", Chr(34), "") & rs1.Fields("J_comma").Value.ToString & "")
                    Else
                        WriteJSON("""" & rs1.Fields("J_Field").Value.ToString & """" & ":" & rs1.Fields("J_Brac").Value.ToString & rs1.Fields("J_comma").Value.ToString & "")
                    End If
                    ' FillSubLed runs after the row's own text is written, so its output follows
                    ' that row directly. The first matching branch wins, so a row with slno 5012
                    ' never reaches the name tests.
                    If Val(rs1.Fields("slno").Value.ToString & "") = 5012 Then 'RESERVES AND SURPLUS
                        FillSubLed("RESER")
                    ElseIf Trim(rs1.Fields("j_field").Value.ToString & "") = "Provisions" And cnt = 0 Then 'PROVISIONS
                        FillSubLed("PROVI")
                        cnt = 1
                    ElseIf Trim(rs1.Fields("j_field").Value.ToString & "") = "Advances" Then 'ADVANCES AND DEPOSITS
                        FillSubLed("ADV")
                    ElseIf Trim(rs1.Fields("j_field").Value.ToString & "") = "Deposits" Then 'BORROWINGS
                        FillSubLed("BORR")
                    ElseIf Trim(rs1.Fields("j_field").Value.ToString & "") = "UnpaidMatureDebenture" Then 'TRADE PAYABLES
                        FillSubLed("TPAY")
                    ElseIf Val(rs1.Fields("slno").Value.ToString & "") = 5150 Then 'INVESTMENT
                        FillSubLed("INV1")
                    ElseIf Val(rs1.Fields("slno").Value.ToString & "") = 5162 Then 'ADD:- ACQUS. OF SUBS.
                        FillSubLed("INV5165")
                    ElseIf Val(rs1.Fields("slno").Value.ToString & "") = 5178 Then 'ADD ACQS. OF ASSOC.
                        FillSubLed("INV5181")
                    ElseIf Val(rs1.Fields("slno").Value.ToString & "") = 5217 Then 'ADD ACQS. OF JV
                        FillSubLed("INV5220")
                    ElseIf Val(rs1.Fields("slno").Value.ToString & "") = 5225 Then 'ADD ACQS. OF OTHERS
                        FillSubLed("INV5228")
                    ElseIf Val(rs1.Fields("slno").Value.ToString & "") = 5242 Then 'DIVIDENT RECVD
                        FillSubLed("INV5241")
                    ElseIf Val(rs1.Fields("slno").Value.ToString & "") = 5096 Then 'ADVANCED RECOVRED
                        ' For slno 5096, two sub-ledgers are written in turn, INV5099 first and
                        ' then INV5102.
                        FillSubLed("INV5099")
                        FillSubLed("INV5102")
                    ElseIf Val(rs1.Fields("slno").Value.ToString & "") = 5104 Then 'LOSS SHARE OF AOP
                        FillSubLed("INV5108")
                    End If
                End If
                rs1.MoveNext()
            Loop
        Else
            ' The fallback applies only when the query returns no rows at all. Rows whose J_Field
            ' is blank still count as rows and block it.
            FillTXT("INDASBS2022.txt")
        End If

        rs1.Close()
        rs1 = Nothing
    End Sub

    ''' <summary>
    ''' Emits the Ind AS profit and loss object from NEWINDPL rows. Section headers are written
    ''' before the rows that start each section, and sub-ledger blocks are written after certain
    ''' rows.
    ''' </summary>
    Private Sub FillINDASPLJSON()
        Dim fig As String
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWINDPL' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            Do While rs1.EOF = False
                If (rs1.Fields("J_Field").Value.ToString & "") = "" Then
                Else
                    ' The PARTA_PLIndAS header is written only when a GrossProfitTrnsfFrmTrdAcc
                    ' row is reached. If that row is missing, the later rows are written with no
                    ' enclosing key. For a BadDebtDtls row, the PLEXP sub-ledger comes before the
                    ' row's own text.
                    If (rs1.Fields("J_Field").Value.ToString & "") = "GrossProfitTrnsfFrmTrdAcc" Then
                        WriteJSON("""PARTA_PLIndAS"":")
                        WriteJSON("{")
                        WriteJSON("""CreditsToPL"":")
                        WriteJSON("{")
                    ElseIf (rs1.Fields("J_Field").Value.ToString & "") = "Freight" Then
                        WriteJSON("""DebitsToPL"":")
                        WriteJSON("{")
                        WriteJSON("""DebitPlAcnt"":")
                        WriteJSON("{")
                    ElseIf (rs1.Fields("J_Field").Value.ToString & "") = "ProvForCurrTax" Then
                        WriteJSON("""TaxProvAppr"":")
                        WriteJSON("{")
                    ElseIf (rs1.Fields("J_Field").Value.ToString & "") = "BadDebtDtls" Then
                        'BAds and Doubtful Debt
                        FillSubLed("PLEXP")
                    End If
                    fig = IIf((rs1.Fields("J_val_Text").Value.ToString & "") = "V", Val(rs1.Fields("figure").Value.ToString & ""), JsonText(rs1.Fields("figure").Value))
                    ' This field ignores J_val_Text and J_comma. It becomes "Y" when the figure is
                    ' above 0 and "N" otherwise (including blank or negative), and it always ends
                    ' with a comma.
                    If (rs1.Fields("J_Field").Value.ToString & "") = "AnyCompPaidToNonRes" Then
                        If Val(rs1.Fields("figure").Value.ToString & "") > 0 Then
                            WriteJSON("""" & rs1.Fields("J_Field").Value.ToString & """" & ":""" & "Y" & """" & ",")
                        Else
                            WriteJSON("""" & rs1.Fields("J_Field").Value.ToString & """" & ":""" & "N" & """" & ",")
                        End If
                    Else
                        If (rs1.Fields("J_val_Text").Value.ToString & "") = "V" Or (rs1.Fields("J_val_Text").Value.ToString & "") = "T" Then
                            WriteJSON("""" & rs1.Fields("J_Field").Value.ToString & """" & ":" & rs1.Fields("J_Brac").Value.ToString & "" & IIf((rs1.Fields("J_val_Text").Value.ToString & "") = "T", Chr(34), "") & fig & "" & IIf((rs1.Fields("J_val_Text").Value.ToString & "") = "T", Chr(34), "") & rs1.Fields("J_comma").Value.ToString & "")
                        Else
                            WriteJSON("""" & rs1.Fields("J_Field").Value.ToString & """" & ":" & rs1.Fields("J_Brac").Value.ToString & rs1.Fields("J_comma").Value.ToString & "")
                        End If
                        ' The ExciseCustomsVAT object is opened after the DutyTaxPay or
                        ' RatesTaxesPays row has been written, so the rows that follow fill it and
                        ' must also close it.
                        If (rs1.Fields("J_Field").Value.ToString & "") = "DutyTaxPay" Then
                            WriteJSON("""ExciseCustomsVAT"": {")
                        ElseIf (rs1.Fields("J_Field").Value.ToString & "") = "RatesTaxesPays" Then
                            'SUB HEAD FOR RATES AND TAXES
                            WriteJSON("""ExciseCustomsVAT"":")
                            WriteJSON("{")
                        End If
                    End If
                    ' Sub-ledger blocks follow the row's own text. A BadDebtDtls row ends up with
                    ' PLEXP before it and the BadDebts1 output after it.
                    If Trim(rs1.Fields("j_field").Value.ToString & "") = "TradingAccountIndAS" Then 'if subhead of Trading Account then only data will be displayed
                        FillSubLed("Trading")
                    ElseIf (rs1.Fields("J_Field").Value.ToString & "") = "OthIncome" Then                'if subhead of Other Income then only data will be displayed
                        FillSubLed("PLINC")
                    ElseIf (rs1.Fields("J_Field").Value.ToString & "") = "ItemsNotReclsfdPnL" Then       'ITEMS NOT RE-CLASIFIED PROFIT LOSS
                        FillSubLed("BELOW1")
                    ElseIf (rs1.Fields("J_Field").Value.ToString & "") = "ItemsReclsfdPnL" Then          'ITEMS RE-CLASIFIED PROFIT LOSS
                        FillSubLed("BELOW2")
                    ElseIf (rs1.Fields("J_Field").Value.ToString & "") = "BadDebtDtls" Then
                        'TO FILL BAD DOUBTFUL DEBT DETAILS
                        BadDebts1()
                    End If
                End If
                rs1.MoveNext()
            Loop
        Else
            ' As in the balance sheet method, the fallback is used only when no NEWINDPL rows
            ' exist.
            FillTXT("INDASPL2023.txt")
        End If

        rs1.Close()
        rs1 = Nothing
    End Sub

    ''' <summary>
    ''' Writes the bad debt array and its total. It first uses NEWINDPL rows 537–539 that have a
    ''' figure, and falls back to NEWINDPL2 rows only when none are found.
    ''' </summary>
    Private Sub BadDebts1()
        'BAD DOUBTFUL DEBT DETAILS
        Dim rs As New ADODB.Recordset, BadDebtTotal As Double
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        BadDebtTotal = 0
        ' Only figures that are neither empty nor the literal text '0' are kept, so zero entries
        ' do not become array items.
        rs.Open("select * from ret_taxauditnew where (slno =537 or slno=538 or slno=539) and figure<>'' and figure<>'0' and  code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWINDPL' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            WriteJSON("""BadDebtAmtDtls"":")
            WriteJSON("[")
            rs.MoveFirst()
            Do Until rs.EOF = True
                WriteJSON("{")
                ' When descr2 holds the marker "__", the PAN is written as PANNOTAVBL instead of
                ' descr4.
                If (rs.Fields("descr2").Value.ToString & "") <> "__" Then
                    WriteJSON("""PAN"":""" & rs.Fields("descr4").Value.ToString & """" & ",")
                Else
                    WriteJSON("""PAN"":""" & "PANNOTAVBL" & """" & ",")
                End If
                WriteJSON("""Amount"":" & Val(rs.Fields("figure").Value.ToString & ""))
                BadDebtTotal = BadDebtTotal + Val(rs.Fields("figure").Value.ToString & "")
                rs.MoveNext()
                ' Checking EOF after MoveNext means the last object gets no trailing comma.
                If rs.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            ' The comma is needed because BadDebtAmtDtlsTotal is always written after the array.
            WriteJSON("],")

        Else
            ' The first Recordset has to be closed before it is reopened for the fallback query.
            rs.Close()
            ' This query matches on pslno and does not filter out empty figures, so empty entries
            ' appear with Amount 0. Here descr4 is written unescaped and without the "__" check.
            rs.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWINDPL2' and (pslno = 537 or pslno=538 or pslno=539)  order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""BadDebtAmtDtls"":")
                WriteJSON("[")
                Do Until rs.EOF = True
                    WriteJSON("{")
                    WriteJSON("""PAN"":""" & rs.Fields("descr4").Value & "" & """" & ",")
                    WriteJSON("""Amount"":" & Val(rs.Fields("figure").Value & "") & "")
                    BadDebtTotal = BadDebtTotal + Val(rs.Fields("figure").Value & "")
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("],")
            End If
        End If
        rs.Close()
        ' The total is written even when neither query returns rows, giving
        ' "BadDebtAmtDtlsTotal":0,. For example, figures 12000 and 8000 give a total of 20000.
        WriteJSON("""BadDebtAmtDtlsTotal"":" & BadDebtTotal & ",")
    End Sub
End Class
