''' <summary>
''' The import routines that the form calls and no other file holds, written from their callers and the
''' tables they fill: the Tally XML day book (DB.xml: vouchers and their stock items), the voucher types (VM.xml),
''' the MDA Tally text file, the FarVision day book sheet and the account summary.
''' </summary>
Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    ''' <summary>The text between the tag and its end tag on a line of a Tally export, its entities undone.</summary>
    Private Shared Function TagText(ByVal Line As String) As String
        Dim S As Integer = InStr(Line, ">") + 1, E As Integer = InStr(S, Line, "</")
        If E = 0 Then Return ""
        Return Replace(Replace(Replace(Mid(Line, S, E - S), "&amp;", "&"), "&apos;", "'"), "&quot;", """").Trim()
    End Function

    ''' <summary>A Tally date (yyyyMMdd) as the dd-MMM-yyyy text the other imports store; DBNull when absent.</summary>
    Private Shared Function TallyDate(ByVal Value As String) As Object
        If Len(Value) <> 8 Then Return DBNull.Value
        Return Format(DateSerial(Val(Strings.Left(Value, 4)), Val(Mid(Value, 5, 2)), Val(Strings.Right(Value, 2))), "dd-MMM-yyyy")
    End Function

    Private Shared Function Run(ByVal Qry As String, ByVal ParamArray Values() As Object) As Object
        Using Cmd As New OdbcCommand(Qry, CnnSQL)
            For Each V In Values
                Cmd.Parameters.AddWithValue("p" & Cmd.Parameters.Count, If(V, DBNull.Value))
            Next
            If Qry.StartsWith("SELECT") Then Return Cmd.ExecuteScalar()
            Return Cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Next m_id and vno of the company's Trvchr rows.</summary>
    Private Sub NextTrvchrIds(ByRef NextId As Double, ByRef Vno As Double)
        NextId = Val(Run("SELECT COALESCE(MAX(m_id), 0) FROM Trvchr WHERE Code = ?", GlCode) & "") + 1
        Vno = Val(Run("SELECT COALESCE(MAX(vno), 0) FROM Trvchr WHERE Code = ?", GlCode) & "") + 1
    End Sub

    Private Sub InsertTrvchr(ByVal NextId As Double, ByVal Name As String, ByVal Amount As Double, ByVal Date1 As Object, ByVal Vno As Double,
                             ByVal Desc As String, ByVal VType As String, ByVal RefNo As String, ByVal RefDT As Object,
                             ByVal GSTIN As String, ByVal EnteredBy As String, ByVal Narr As String, ByVal OrgVno As String)
        Run("INSERT INTO Trvchr (m_id, code, name, amount, type, date1, vno, u_desc2, V_Type, RefNo, RefDT, PartyGSTIN, EnteredBy, Narr, OrgVno) " &
            "VALUES (?, ?, ?, ?, 1, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
            NextId, GlCode, Name, Amount, Date1, Vno, Desc, VType, RefNo, RefDT, GSTIN, EnteredBy, Narr, OrgVno)
    End Sub

    ''' <summary>POS and AccountID of the company's voucher lines from the ledger of the same name.</summary>
    Private Sub LinkTrvchrAccounts()
        Run("UPDATE Trvchr SET POS = (SELECT POS FROM Maacct WHERE Maacct.Code = Trvchr.Code AND Maacct.Name = Trvchr.Name), " &
            "AccountID = (SELECT M_id FROM Maacct WHERE Maacct.Code = Trvchr.Code AND Maacct.Name = Trvchr.Name) WHERE Code = ?", GlCode)
    End Sub

    ''' <summary>
    ''' Tally day book (DB.xml, the lines CorrectXMLFiles keeps) → Trvchr: one row per LEDGERNAME and the AMOUNT
    ''' after it (Tally's negative amount is a debit, stored positive); the voucher's date, type, number, reference,
    ''' party GSTIN, narration and entering user on each row, the number in OrgVno on its first row only.
    ''' Optional vouchers are left out.
    ''' </summary>
    Sub ProcessDayBook_TXT_New(ByVal rPath As String)
        Dim NextId, Vno As Double
        NextTrvchrIds(NextId, Vno)
        Dim H As New Dictionary(Of String, String), Names As New List(Of String), Amts As New List(Of Double)
        Dim Ledger As String = Nothing
        For Each Line As String In IO.File.ReadAllLines(rPath)
            Dim T As String = Line.Trim()
            If T.StartsWith("<VOUCHER ") Then
                H.Clear() : Names.Clear() : Amts.Clear() : Ledger = Nothing
            ElseIf T.StartsWith("<LEDGERNAME>") Then
                Ledger = TagText(T)
            ElseIf T.StartsWith("<STOCKITEMNAME>") Then
                Ledger = Nothing
            ElseIf T.StartsWith("<AMOUNT>") Then
                If Ledger IsNot Nothing Then Names.Add(Ledger) : Amts.Add(-Val(TagText(T)))
                Ledger = Nothing
            ElseIf T.StartsWith("</VOUCHER>") Then
                If H.ContainsKey("ISOPTIONAL") AndAlso H("ISOPTIONAL") = "Yes" Then Continue For
                Dim VNum As String = If(H.ContainsKey("VOUCHERNUMBER"), H("VOUCHERNUMBER"), "")
                For I As Integer = 0 To Names.Count - 1
                    InsertTrvchr(NextId, Names(I), Amts(I), TallyDate(If(H.ContainsKey("DATE"), H("DATE"), "")), Vno,
                                 If(H.ContainsKey("NARRATION"), H("NARRATION"), ""), If(H.ContainsKey("VOUCHERTYPENAME"), H("VOUCHERTYPENAME"), ""),
                                 If(H.ContainsKey("REFERENCE"), H("REFERENCE"), ""), TallyDate(If(H.ContainsKey("REFERENCEDATE"), H("REFERENCEDATE"), "")),
                                 If(H.ContainsKey("PARTYGSTIN"), H("PARTYGSTIN"), ""), If(H.ContainsKey("ENTEREDBY"), H("ENTEREDBY"), ""),
                                 VNum, If(I = 0, VNum, ""))
                    NextId += 1
                Next
                Vno += 1
            ElseIf T.StartsWith("<") AndAlso T.Contains("</") Then
                H(Mid(T, 2, InStr(T, ">") - 2)) = TagText(T)
            End If
        Next
        LinkTrvchrAccounts()
    End Sub

    ''' <summary>Stock items of the Tally day book (DB.xml) → TallyData: voucher number, item, rate and quantity.</summary>
    Sub ImportDayBook_Items(ByVal rPath As String)
        Dim VNum As String = "", Item As String = "", Rate As Double
        For Each Line As String In IO.File.ReadAllLines(rPath)
            Dim T As String = Line.Trim()
            If T.StartsWith("<VOUCHERNUMBER>") Then VNum = TagText(T)
            If T.StartsWith("<STOCKITEMNAME>") Then Item = TagText(T) : Rate = 0
            If T.StartsWith("<RATE>") Then Rate = Val(TagText(T))
            If T.StartsWith("<ACTUALQTY>") AndAlso Item <> "" Then
                Run("INSERT INTO TallyData (Code, VoucherNo, ItemName, Rate, Qty) VALUES (?, ?, ?, ?, ?)", GlCode, VNum, Item, Rate, Val(TagText(T)))
                Item = ""
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tally voucher types (VM.xml) → VoucherTypeLink: each type (V_Tran) with the type it is made from (V_Mstr),
    ''' which Update_ClosingBalance copies into Trvchr_&lt;code&gt;.VTypeMstr.
    ''' </summary>
    Sub ProcessVoucherParent(ByVal rPath As String)
        Dim VType As String = Nothing
        Run("DELETE FROM VoucherTypeLink WHERE Code = ?", GlCode)
        For Each Line As String In IO.File.ReadAllLines(rPath)
            Dim T As String = Line.Trim()
            If T.StartsWith("<VOUCHERTYPE NAME=""") Then
                VType = Replace(Split(T, """")(1), "&amp;", "&")
            ElseIf T.StartsWith("<PARENT>") AndAlso VType IsNot Nothing Then
                Run("INSERT INTO VoucherTypeLink (Code, V_Mstr, V_Tran) VALUES (?, ?, ?)", GlCode, TagText(T), VType)
                VType = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' The MDA Tally text file: the lines of a Tally export (groups, ledgers with their opening balances, vouchers).
    ''' The first part brings the masters and the day book; a further part (FTxtDBMore) adds vouchers.
    ''' </summary>
    Sub ReadFiles_TDL(ByVal rPath As String)
        If Not FTxtDBMore Then
            Dim K As Double = ProcessMaster_TXT(rPath, 10000)
            Run("INSERT INTO Maacct2 (Name, POS, Code) VALUES ('General Group', ?, ?)", K, GlCode)
            ProcessMaster_Ledger_TXT_New(rPath, K)
            Dim Ledger As String = Nothing
            For Each Line As String In IO.File.ReadAllLines(rPath)
                Dim T As String = Line.Trim()
                If T.StartsWith("<LEDGER NAME=""") Then Ledger = Replace(Split(T, """")(1), "&amp;", "&")
                If T.StartsWith("</LEDGER>") Then Ledger = Nothing
                If T.StartsWith("<OPENINGBALANCE>") AndAlso Ledger IsNot Nothing Then
                    Run("UPDATE Maacct SET Amount = ? WHERE Code = ? AND Name = ?", -Val(TagText(T)), GlCode, Ledger)
                End If
            Next
        End If
        ProcessDayBook_TXT_New(rPath)
    End Sub

    ''' <summary>
    ''' FarVision day book sheet (TxtPath1) → Trvchr: the rows below the header row whose first cell is "Date";
    ''' column 1 date (dd/MM/yyyy), 2 voucher type, 3 voucher number, 4 account, 5 debit, 6 credit, 7 narration.
    ''' A row with an empty date continues the voucher above it.
    ''' </summary>
    Sub ProcessDayBook_Nordavio()
        Dim NextId, Vno As Double
        NextTrvchrIds(NextId, Vno)
        Vno -= 1
        Dim XL As Object = CreateObject("Excel.Application")
        XL.Workbooks.Open(TxtPath1.Text)
        Dim Sh As Object = XL.ActiveWorkbook.Worksheets.Item(1)
        Dim First As Integer = 0, Date1 As Object = Nothing, VType As String = "", VNum As String = ""
        For R As Integer = 1 To Sh.UsedRange.Rows.Count
            Dim C1 As Object = Sh.cells(R, 1).value
            If First = 0 Then
                If C1 IsNot Nothing AndAlso C1.ToString = "Date" Then First = R
                Continue For
            End If
            Dim NewVch As Boolean = C1 IsNot Nothing AndAlso C1.ToString <> ""
            If NewVch Then
                Date1 = Format(If(TypeOf C1 Is Date, C1, Date.ParseExact(C1.ToString, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)), "dd-MMM-yyyy")
                VType = Sh.cells(R, 2).value & "" : VNum = Sh.cells(R, 3).value & "" : Vno += 1
            End If
            If Sh.cells(R, 4).value & "" = "" Then Continue For
            InsertTrvchr(NextId, Sh.cells(R, 4).value & "", Val(Sh.cells(R, 5).value & "") - Val(Sh.cells(R, 6).value & ""), Date1, Vno,
                         Sh.cells(R, 7).value & "", VType, "", Nothing, "", "", VNum, If(NewVch, VNum, ""))
            NextId += 1
        Next
        XL.Application.Workbooks.Close()
        XL.Quit()
        Run("DELETE FROM VoucherTypeLink WHERE Code = ?", GlCode)
        Run("INSERT INTO VoucherTypeLink (Code, V_Mstr, V_Tran) SELECT DISTINCT Code, V_Type, V_Type FROM Trvchr WHERE Code = ?", GlCode)
        LinkTrvchrAccounts()
    End Sub

    ''' <summary>AccSmry: the company's debit and credit totals of each account of the day book.</summary>
    Sub Fill_AccSmry()
        Run("DELETE FROM AccSmry WHERE Code = ?", GlCode)
        Run("INSERT INTO AccSmry (Code, Name, AmtDr, AmtCr) SELECT Code, Name, SUM(CASE WHEN Amount > 0 THEN Amount ELSE 0 END), " &
            "SUM(CASE WHEN Amount < 0 THEN -Amount ELSE 0 END) FROM Trvchr WHERE Code = ? GROUP BY Code, Name", GlCode)
    End Sub
End Class
