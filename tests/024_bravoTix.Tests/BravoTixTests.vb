Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports bravoTix
Imports Xunit

Public Class BravoTixTests
    Private Shared Sub NoSqlErrors()
        Assert.DoesNotContain(Messages, Function(m) m.Contains("< Execute"))
    End Sub

    Private Shared Function XDo(args As String) As Integer
        Dim p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        If Not p.WaitForExit(30000) Then p.Kill() : Return -1 ' a window that never comes
        Return p.ExitCode
    End Function

    <Fact>
    Public Sub ACodeOfNoAuditClientIsRefusedAndTheFormStays()
        Dim run = Threading.Tasks.Task.Run(Function() RunProgram("bravoTix.exe", 20))
        Assert.Equal(0, XDo("search --sync --name ""JALRIVIA Audit"" windowfocus --sync type 9999100120241X"))
        XDo("key Tab space")
        Assert.Equal(0, XDo("search --sync --name ""^bravoTix$"""))
        ' The box's first window may be gone as it opens: Return is pressed while a window of it is there.
        For i = 1 To 5
            XDo("search --name ""^bravoTix$"" windowfocus --sync key Return")
            Threading.Thread.Sleep(500)
            If XDo("search --name ""^bravoTix$""") <> 0 Then Exit For
        Next
        Assert.NotEqual(0, XDo("search --name ""^bravoTix$"""))
        Assert.Equal(0, XDo("search --name ""JALRIVIA Audit - """))
        Assert.Equal(-1, run.Result) ' still open at the time-out

    End Sub

    <Fact>
    Public Sub TheChooserSetsTheImportTypeAndItsLayout()
        OnUi(Sub(f)
                 CType(Member(f, "Button5"), Button).PerformClick()
                 Dim chooser = Application.OpenForms.OfType(Of FrmDiffAccSoft).Single()
                 CType(chooser.Controls("CmdBUSYXLS"), Button).PerformClick()
                 Dim busy = Application.OpenForms.OfType(Of FrmImportMaster_Ledger_Day).Last(Function(x) Not x.IsDisposed)
                 Assert.Equal("BUSYXLS", busy.FImpTy)
                 Assert.Equal("Import Data (Busy Excel Files)", CType(Member(busy, "L5"), Label).Text)
                 Assert.False(CType(Member(busy, "TxtPath"), Control).Visible)
                 busy.Dispose()
             End Sub)
    End Sub

    <Fact>
    Public Sub TallyXmlMasterTrialBalanceDayBookAndVoucherTypes()
        OnUi(Sub(f)
                 SetText(f, "TxtMaster", Sample("tally_master.xml"))
                 SetText(f, "TxtPath", Sample("tally_tb.xml"))
                 SetText(f, "TxtPath1", Sample("tally_daybook.xml"))
                 SetText(f, "TxtPath2", Sample("tally_vchtypes.xml"))
                 Answer = "Yes" ' import other parts: the form stays
                 CType(Member(f, "CmdOk"), Button).PerformClick()
                 Answer = "OK"
                 NoSqlErrors()
                 Assert.Equal("", CType(Member(f, "TxtMaster"), Control).Text)
                 Assert.Equal({"Cash-in-hand|1|Current Assets", "Bank Accounts|2|Current Assets", "Sundry Debtors|3|Current Assets", "Sales Accounts|4|", "General Group|5|"},
                              Rows("select Name, POS, Parent from Maacct2 where Code='C1' order by POS"))
                 Assert.Equal({"Cash|1|5000|", "HDFC Bank|2|20000|", "ABC Traders|3|0|27AAAAA0000A1Z5", "Sales|4|0|"},
                              Rows("select Name, POS, Amount, GSTIN from Maacct where Code='C1' order by M_id"))
                 Assert.Equal({"Sales|-1000|Sales GST|S1|S1|INV1|Goods sold", "ABC Traders|1000|Sales GST|S1||INV1|Goods sold", "Cash|1000|Receipt|R1|R1||", "ABC Traders|-1000|Receipt|R1|||"},
                              Rows("select Name, Amount, V_Type, Narr, OrgVno, RefNo, u_desc2 from Trvchr where Code='C1' order by m_id"))
                 Assert.Equal({"S1|Widget|100|10"}, Rows("select VoucherNo, ItemName, Rate, Qty from TallyData where Code='C1'"))
                 Assert.Equal({"Sales|Sales GST", "Receipt|Receipt"}, Rows("select V_Mstr, V_Tran from VoucherTypeLink where Code='C1'"))
             End Sub)
    End Sub

    <Fact>
    Public Sub BusyExcelMasterAndDayBook()
        OnUi(Sub(f)
                 SetText(f, "TxtMaster", Sample("busy_master.csv"))
                 SetText(f, "TxtPath1", Sample("busy_daybook.csv"))
                 f.BUSYxlsImport()
                 f.BUSYXlsImport_DayBook()
                 NoSqlErrors()
                 Assert.Equal({"Cash|5000|1", "HDFC Bank|20000|2", "Capital|-25000|3", "ABC Traders|0|4"}, Rows("select Name, Amount, POS from Maacct where Code='C1' order by M_id").Take(4))
                 Assert.Equal({"ABC Traders|1000|2023-04-15|Sales|Sale|S1|4|4", "Sales|-1000|2023-04-15|Sales|Sale|S1|5|5", "Cash|1000|2023-04-20|Bank Receipt|Rcpt|R1|1|1"},
                              Rows("select Name, Amount, cast(date1 as varchar(11)), V_Type, OrgVType, OrgVno, POS, AccountID from Trvchr where Code='C1' order by m_id").Take(3))
             End Sub, "BUSYXLS")
    End Sub

    <Fact>
    Public Sub BusyMasterThatCannotBeOpenedLeavesTheLedgerAsItWas()
        OnUi(Sub(f)
                 SetText(f, "TxtMaster", Sample("busy_master.csv"))
                 f.BUSYxlsImport()
                 Dim before = Rows("select count(*) from Maacct where Code='C1'")
                 SetText(f, "TxtMaster", Sample("no_such_master.csv"))
                 Assert.ThrowsAny(Of Exception)(Sub() f.BUSYxlsImport())
                 Assert.Equal(before, Rows("select count(*) from Maacct where Code='C1'"))
             End Sub, "BUSYXLS")
    End Sub

    <Fact>
    Public Sub BusyDayBookRowWithoutVoucherTypeTakesTheOneAbove()
        Dim book = Path.Combine(Path.GetTempPath(), "busy_daybook_notype.csv")
        File.WriteAllText(book, File.ReadAllText(Sample("busy_daybook.csv")).Replace(",Sale,,Sales,", ",,,Sales,"))
        OnUi(Sub(f)
                 SetText(f, "TxtPath1", book)
                 f.BUSYXlsImport_DayBook()
                 NoSqlErrors()
                 Assert.Equal({"ABC Traders|Sale", "Sales|Sale", "Cash|Rcpt"}, Rows("select Name, OrgVType from Trvchr where Code='C1' order by m_id").Take(3))
             End Sub, "BUSYXLS")
    End Sub

    <Fact>
    Public Sub MdaExcelMasterAndDayBook()
        OnUi(Sub(f)
                 SetText(f, "TxtMaster", Sample("mda_master.csv"))
                 SetText(f, "TxtPath1", Sample("mda_daybook.csv"))
                 f.MDAxlsImport()
                 f.MDAXlsImport_DayBook_New()
                 NoSqlErrors()
                 Assert.Equal({"Cash|5000|1|", "ABC Traders|0|4|27AAAAA0000A1Z5"}, Rows("select Name, Amount, POS, GSTIN from Maacct where Code='C1' and M_id in (1, 4) order by M_id"))
                 Assert.Equal({"ABC Traders|1000|1|Sales|INV1|S1|S1|4", "Sales|-1000|1|Sales|INV1|S1||5", "Cash|1000|2|Receipt||R1|R1|1"},
                              Rows("select Name, Amount, vno, V_Type, RefNo, Narr, OrgVno, AccountID from Trvchr where Code='C1' order by m_id").Take(3))
             End Sub, "MDAXLS")
    End Sub

    <Fact>
    Public Sub FarVisionExcelBothFormatsAndDayBook()
        OnUi(Sub(f)
                 SetText(f, "TxtMaster", Sample("farv_groups.csv"))
                 SetText(f, "TxtPath", Sample("farv_ledgers.csv"))
                 SetText(f, "TxtPath1", Sample("farv_daybook.csv"))
                 f.Fill_DGV4_DGV5_NewFarVision()
                 Invoke(f, "ProcessDayBook_Nordavio")
                 NoSqlErrors()
                 Assert.Equal({"Cash-in-hand|1", "Sundry Creditors|2", "Capital Account|3"}, Rows("select Name, POS from Maacct2 where Code='C1' order by POS"))
                 Assert.Equal({"Cash|5000|1", "XYZ Supplies|-700|2", "PQR Ltd|-300|2", "Capital|-4000|3"}, Rows("select Name, Amount, POS from Maacct where Code='C1' order by M_id"))
                 Assert.Equal({"XYZ Supplies|700|Payment|P1|2", "Cash|-700|Payment||1"}, Rows("select Name, Amount, V_Type, OrgVno, AccountID from Trvchr where Code='C1' order by m_id"))
                 SetText(f, "TxtMaster", Sample("farv1_groups.csv"))
                 SetText(f, "TxtPath", Sample("farv1_ledgers.csv"))
                 f.Fill_DGV4_DGV5()
                 Assert.Equal({"Cash|5000|1", "XYZ Supplies|-700|2"}, Rows("select Name, Amount, POS from Maacct where Code='C1' order by M_id"))
             End Sub, "FARV")
    End Sub

    <Fact>
    Public Sub FarVisionLedgerFileThatCannotBeOpenedLeavesTheLedgerAsItWas()
        OnUi(Sub(f)
                 SetText(f, "TxtMaster", Sample("farv1_groups.csv"))
                 SetText(f, "TxtPath", Sample("farv1_ledgers.csv"))
                 f.Fill_DGV4_DGV5()
                 Dim before = Rows("select Name, Amount from Maacct where Code='C1' order by M_id")
                 SetText(f, "TxtPath", Sample("no_such_ledgers.csv"))
                 Assert.ThrowsAny(Of Exception)(Sub() f.Fill_DGV4_DGV5())
                 SetText(f, "TxtMaster", Sample("farv_groups.csv"))
                 Assert.ThrowsAny(Of Exception)(Sub() f.Fill_DGV4_DGV5_NewFarVision())
                 Assert.Equal(before, Rows("select Name, Amount from Maacct where Code='C1' order by M_id"))
             End Sub, "FARV")
    End Sub

    <Fact>
    Public Sub MdaTallyTextFileGivesMastersVouchersBalancesAndCashBook()
        OnUi(Sub(f)
                 f.ReadFiles_TDL(Sample("mda_tally.txt"))
                 f.Fill_AccSmry()
                 f.SetAcSettings()
                 f.Update_ClosingBalance()
                 f.Create_DateWiseCashBankAc_New()
                 NoSqlErrors()
                 Assert.Equal({"Cash|5000|6000|Cash", "HDFC Bank|20000|20000|Bank Accounts"}, Rows("select Name, Amount, Amount1, PosType from Maacct_C1 where Code='C1' and M_id < 3 order by M_id"))
                 Assert.Equal({"Cash|1000|0"}, Rows("select Name, AmtDr, AmtCr from AccSmry where Code='C1' and Name='Cash'"))
                 Assert.Equal({"366|5000|6000"}, Rows("select count(*), min(AmtOp), max(AmtClose) from AccDateWiseDetail where Code='C1' and AcID=1"))
             End Sub, "MDATATXT")
    End Sub

    <Fact>
    Public Sub ClosingBalancesAndCashBookThenClearData()
        OnUi(Sub(f)
                 SetText(f, "TxtMaster", Sample("busy_master.csv"))
                 SetText(f, "TxtPath1", Sample("busy_daybook.csv"))
                 f.BUSYxlsImport()
                 f.BUSYXlsImport_DayBook()
                 f.SetAcSettings()
                 f.Update_ClosingBalance()
                 f.Create_DateWiseCashBankAc_New()
                 NoSqlErrors()
                 Assert.Equal({"Cash|5700", "HDFC Bank|20000", "ABC Traders|0", "Rent|300"}, Rows("select Name, Amount1 from Maacct_C1 where Code='C1' and Name in ('Cash', 'HDFC Bank', 'ABC Traders', 'Rent') order by M_id"))
                 Assert.Equal({"2023-04-20|1000|5000|6000", "2023-05-02|-300|6000|5700"}, Rows("select cast(Date1 as varchar(11)), AmtDr, AmtOp, AmtClose from AccDateWiseDetail where Code='C1' and AcID=1 and DayTrans > 0"))
                 Assert.Equal({"732"}, Rows("select count(*) from AccDateWiseDetail where Code='C1'"))
                 Answer = "Yes"
                 CType(Member(f, "Button7"), Button).PerformClick()
                 Answer = "OK"
                 Assert.Equal({"0|0|0"}, Rows("select (select count(*) from Maacct where Code='C1'), (select count(*) from Trvchr where Code='C1'), (select count(*) from AccDateWiseDetail where Code='C1')"))
             End Sub, "BUSYXLS")
    End Sub

    <Fact>
    Public Sub CashBookOfALeapYearHasItsLastDay()
        OnUi(Sub(f)
                 SetText(f, "TxtMaster", Sample("busy_master.csv"))
                 f.BUSYxlsImport()
                 f.SetAcSettings()
                 f.Create_DateWiseCashBankAc()
                 Assert.Equal({"366|2024-03-31"}, Rows("select count(*), max(cast(Date1 as varchar(11))) from AccDateWiseDetail where Code='C1' and AcID=1"))
             End Sub, "BUSYXLS")
    End Sub

    <Fact>
    Public Sub Form3cdJsonGivesItsTablesAndTheResultFile()
        File.Delete(Path.Combine(Install, "Result.txt"))
        Assert.Equal(0, RunProgram("bravoTix.exe", 60, Sample("form3cb.json"), "Result"))
        Assert.True(File.Exists(Path.Combine(Install, "Result.txt")))
        Using c As New Odbc.OdbcConnection("Driver={Microsoft Access Driver (*.mdb)};DBQ=" & Path.Combine(Install, "Data", "TempXML.mdb"))
            c.Open()
            Using cmd As New Odbc.OdbcCommand("select NatureOfFund || Amount || ActualAmount || DueDate from Form3cdEmpPfSuperann", c)
                Assert.Equal("PF1200110015-05-2023", cmd.ExecuteScalar())
            End Using
            Using cmd As New Odbc.OdbcCommand("select OtherAmount from Form3cdInadm", c)
                Assert.Equal("0", cmd.ExecuteScalar())
            End Using
        End Using
    End Sub
End Class
