Imports System.Diagnostics
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports Xunit

' iTaxImportIntimation.exe [ALL|EMAIL|IMPORT]: notices locked with the assessee's PAN + date of birth
' (Meera Pillai, AAAPM1234Q, 05/03/1975, in the sample databases) land in <GLSERVER>\Intimations\Raw;
' the program unlocks them into Final, files them by type and records them in the databases.
Public Class ImportIntimationTests
    Implements IDisposable
    Const Pwd As String = "aaapm1234q05031975"
    ' The form's Activated event, where the program starts its work, needs a window manager.
    Private ReadOnly Wm As Process = Process.Start(New ProcessStartInfo("evilwm") With {.UseShellExecute = False, .RedirectStandardError = True})

    Public Sub New()
        Environment.SetEnvironmentVariable("LANG", "en_GB.UTF-8") ' the program reads dates day first (dd/MM/yyyy); Mono follows LANG
        Thread.Sleep(1500) ' the window manager takes the display before the program's form appears
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Wm.HasExited Then Wm.Kill()
    End Sub

    ' A notice as the tax department sends it: Info Title and Author, one line per label, locked.
    Private Shared Sub Notice(file As String, title As String, ParamArray lines() As String)
        Using ms As New MemoryStream()
            Dim doc As New Document()
            PdfWriter.GetInstance(doc, ms)
            doc.AddTitle(title) : doc.AddAuthor("CPC")
            doc.Open()
            For Each l In lines : doc.Add(New Paragraph(l)) : Next
            doc.Close()
            Using outp = System.IO.File.Create(file)
                Dim pw = Text.Encoding.ASCII.GetBytes(Pwd)
                PdfEncryptor.Encrypt(New PdfReader(ms.ToArray()), outp, pw, pw, PdfWriter.AllowPrinting, PdfWriter.STRENGTH128BITS)
            End Using
        End Using
    End Sub

    Private Shared Sub Notice143(file As String)
        Notice(file, "Intimation u/s 143(1) for AY 2014-15", "Intimation under section 143(1)", "Reference No: CPC/1415/A1/14143",
               "Form: ZALVERIX-1", "PAN: AAAPM1234Q", "Assessment Year: 2014-15", "Acknowledgement No: 281234567050814",
               "Date of filing: 05/08/2014", "Net amount refundable: 12000")
    End Sub

    ' One notice of each type in Raw (the 154 order zipped), one of an unknown PAN, and their mail list.
    Private Shared Sub Notices(raw As String)
        Notice143(Path.Combine(raw, "I143_AAAPM1234Q.pdf"))
        Notice(Path.Combine(raw, "O154_AAAPM1234Q.pdf"), "Order u/s 154 for AY 2013-14", "Rectification order", "Reference No: CPC/1314/R1/154", "PAN: AAAPM1234Q", "Assessment Year: 2013-14")
        Using z = ZipFile.Open(Path.Combine(raw, "O154_AAAPM1234Q.zip"), ZipArchiveMode.Create)
            z.CreateEntryFromFile(Path.Combine(raw, "O154_AAAPM1234Q.pdf"), "O154_AAAPM1234Q.pdf")
        End Using
        File.Delete(Path.Combine(raw, "O154_AAAPM1234Q.pdf"))
        Notice(Path.Combine(raw, "RREJ_AAAPM1234Q.pdf"), "CPC cannot process Rectification Application - Communication", "Communication", "PAN: AAAPM1234Q", "Assessment Year: 2013-14")
        Notice(Path.Combine(raw, "C245_AAAPM1234Q.pdf"), "Communication u/s 245", "Intimation under section 245 of the Income-tax Act, 1961", "PAN: AAAPM1234Q",
               "Assessment Year: 2014-15", "Refund: 12000", "Demand for Assessment Year 2011-12: 4500", "Demand for Assessment Year 2012-13: 700")
        Notice(Path.Combine(raw, "ITRV_AAAPM1234Q.pdf"), "ITR-V receipt", "Receipt of ZALVERIX-V at Centralized Processing Center", "Reference No: CPC/1415/ITRV/5550001",
               "Form: ZALVERIX-1", "PAN: AAAPM1234Q", "Assessment Year: 2014-15", "Acknowledgement No: 281234567050814", "Date of filing: 28/07/2014", "Date of receipt: 20/08/2014")
        Notice(Path.Combine(raw, "NOTR_AAAPM1234Q.pdf"), "ITR-V not received", "Non-Receipt of ZALVERIX V for PAN AAAPM1234Q", "PAN: AAAPM1234Q",
               "Assessment Year: 2013-14", "Acknowledgement No: 281234567010813", "Date of filing: 01/08/2013")
        Notice(Path.Combine(raw, "D139_AAAPM1234Q.pdf"), "Defective return", "Notice under section 139(9) of the Income-tax Act, 1961", "Reference No: CPC/1314/G22/139009",
               "PAN: AAAPM1234Q", "Reason No. 3 : tax payable", "Reason No. 7 : schedule missing")
        Notice143(Path.Combine(raw, "I143_ZZZPZ9999Z.pdf"))
        File.WriteAllText(Path.Combine(Install, "RData.txt"), String.Join("#@@#", Directory.GetFiles(raw).Select(
            Function(f) "Notice " & Path.GetFileName(f) & "#@#cpc@example.invalid#@#14/12/2025 10:00#@#" & Path.GetFileName(f))) & vbCrLf)
    End Sub

    ' Settings.ini beside the program, the data folder with copies of the sample Access databases.
    Private Shared Function Setup(db As String, Optional mail As String = "") As String
        Dim data = NewFolder()
        For Each f In {"company.mdb", "balance.mdb"}
            File.Copy(Path.Combine(Install, "Data", f), Path.Combine(data, f))
        Next
        File.WriteAllText(Path.Combine(Install, "Settings.ini"), $"[DBTYPE]{vbLf}DB={db}{vbLf}[Server]{vbLf}ServerNM=(local){vbLf}[Login]{vbLf}LogName=sa{vbLf}LogPwd=sa{vbLf}[JALRIVIA]{vbLf}GLSERVER={data}{vbLf}{mail}")
        File.Delete(Path.Combine(Install, "RData.txt"))
        Directory.CreateDirectory(Path.Combine(data, "Intimations", "Raw"))
        Return data
    End Function

    Private Shared Function Sql(db As String, query As String) As String
        Dim p = Process.Start(New ProcessStartInfo("sqlite3", $"""{db}"" ""{query}""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim s = p.StandardOutput.ReadToEnd() : p.WaitForExit()
        Return s.Trim().Replace(vbLf, " ; ")
    End Function

    Private Shared Function Files(dir As String) As String
        Return String.Join(" ", Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(dir.Length + 1)).OrderBy(Function(f) f, StringComparer.Ordinal))
    End Function

    ' Job 1 on the given databases: every known notice unlocked and filed, its rows written.
    Private Shared Sub FilesEveryNotice(data As String, company As String, balance As String)
        Notices(Path.Combine(data, "Intimations", "Raw"))
        Assert.Equal(0, RunProgram("iTaxImportIntimation.exe", 120, "ALL"))
        Dim int = Path.Combine(data, "Intimations")
        Assert.Equal("Final/F139_9/D139_AAAPM1234Q.PDF Final/F143_1/I143_AAAPM1234Q.PDF Final/F154/O154_AAAPM1234Q.pdf Final/F245/C245_AAAPM1234Q.PDF " &
                     "Final/ITRVNOT/NOTR_AAAPM1234Q.PDF Final/ITRVRECD/ITRV_AAAPM1234Q.PDF Final/RectReje/RREJ_AAAPM1234Q.PDF Raw/I143_ZZZPZ9999Z.pdf", Files(int))
        Assert.False(New PdfReader(Path.Combine(int, "Final", "F154", "O154_AAAPM1234Q.pdf")).IsEncrypted())
        Assert.Equal("C245_AAAPM1234Q.PDF|245|2014-15|Refund Adj. ag. Demand of AY 2011-12 & 2012-13|AAAPM1234Q ; " &
                     "D139_AAAPM1234Q.PDF|139_9|2013-14|Defective due to Reason No. 3 & 7|AAAPM1234Q ; " &
                     "I143_AAAPM1234Q.PDF|143(1)|2014-15|Intimation u/s 143(1): Refund 12000|AAAPM1234Q ; " &
                     "I143_ZZZPZ9999Z.pdf|||| ; " &
                     "ITRV_AAAPM1234Q.PDF|ITRVR|2014-15|ZALVERIX-V Recd. by CPC|AAAPM1234Q ; " &
                     "NOTR_AAAPM1234Q.PDF|ITRVNR|2013-14|ZALVERIX-V not Recd. by CPC|AAAPM1234Q ; " &
                     "O154_AAAPM1234Q.pdf|154|2013-14|Rectification Accepted|AAAPM1234Q ; " &
                     "RREJ_AAAPM1234Q.PDF|RECREJ|2013-14|Rectification Rejected|AAAPM1234Q",
                     Sql(balance, "select name7, ifnull(name5,''), ifnull(name6,''), ifnull(name10,''), ifnull(utn,'') from misc_items where type='M_Recd' order by name7"))
        Assert.Equal("2513|139_9|\Final\F139_9\D139_AAAPM1234Q.PDF|3^7 ; 2513|154|\Final\F154\O154_AAAPM1234Q.pdf| ; " &
                     "2513|RectReje|\Final\RectReje\RREJ_AAAPM1234Q.PDF| ; 2514|143(1)|\Final\F143_1\I143_AAAPM1234Q.PDF|Refund 12000 ; " &
                     "2514|245|\Final\F245\C245_AAAPM1234Q.PDF|2011-12^2012-13",
                     Sql(company, "select code, name4, linking, ifnull(add1,'') from Misc_Items where type='MDA_STAT2' order by code, name4"))
        Assert.Equal("2513|281234567010813| ; 2514|281234567050814|5550001", Sql(company, "select code, ifnull(name1,''), ifnull(name4,'') from Misc_Items where type='DIGIT' order by code"))
        Assert.Equal("2513|281234567010813|2013-08-01 ; 2514|281234567050814|2014-08-05", Sql(company, "select code, name1, date1 from Misc_Items where type='FILING' and code between 2500 and 2599 order by code"))
        Assert.Equal("281234567050814|20/08/2014|ZALVERIX-1", Sql(company, "select name1, name4, add1 from Misc_Items where type='MDA_STAT' and code between 2500 and 2599"))
        Assert.Equal("2514|AAAPM1234Q", Sql(company, "select code, name2 from Misc_Items where type='MDA_STAT1' and code between 2500 and 2599"))
    End Sub

    <Fact>
    Public Sub AllFilesEachNoticeTypeFromAccessDatabases()
        Dim data = Setup("MDB")
        FilesEveryNotice(data, Path.Combine(data, "company.mdb"), Path.Combine(data, "balance.mdb"))
        Assert.Equal("2013-08-01", Sql(Path.Combine(data, "company.mdb"), "select date1 from Misc_Items where type='DIGIT' and code='2513'")) ' #date# read month first
    End Sub

    <Fact>
    Public Sub AllFilesEachNoticeTypeFromSqlServerDatabases()
        Dim data = Setup("SQL")
        Dim dbs = {"jalrivia_itaxcompany.db", "jalrivia_itaxbalance.db"}.Select(Function(f) Path.Combine(Install, "SqlServer", f)).ToArray()
        Dim keep = dbs.Select(Function(f) File.ReadAllBytes(f)).ToArray()
        Try
            FilesEveryNotice(data, dbs(0), dbs(1))
        Finally
            File.WriteAllBytes(dbs(0), keep(0)) : File.WriteAllBytes(dbs(1), keep(1))
        End Try
    End Sub

    ' Job 3's mail list with a record that lacks its file name: the failure is shown, not passed over.
    <Fact>
    Public Sub AMailRecordThatCannotBeReadIsReported()
        Setup("MDB")
        File.WriteAllText(Path.Combine(Install, "RData.txt"), "Notice I143#@#cpc@example.invalid#@#14/12/2025 10:00" & vbCrLf)
        Dim run = Tasks.Task.Run(Function() RunProgram("iTaxImportIntimation.exe", 90, "ALL"))
        Try
            Xdo("key", "--window", Win("iTaxImportIntimation"), "Return")
            Assert.Equal(0, run.Result)
        Finally
            run.Wait() : File.Delete(Path.Combine(Install, "RData1.txt")) ' the list that failed stays for the next run
        End Try
    End Sub

    ' Job 2: Debian's dovecot on loopback (own configuration) holds a mail with a notice attached.
    <Fact>
    Public Sub EmailFetchesTheAttachedNoticesThenFilesThem()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start() : Dim port = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()
        Dim dv = NewFolder()
        Dim box = Path.Combine(dv, "mail", "intim")
        For Each d In {"new", "cur", "tmp"} : Directory.CreateDirectory(Path.Combine(box, d)) : Next
        File.WriteAllText(Path.Combine(dv, "users"), "intim:{PLAIN}MAIL_PASSWORD" & vbLf)
        File.WriteAllText(Path.Combine(dv, "dovecot.conf"), String.Join(vbLf, {$"base_dir = {dv}/run", $"state_dir = {dv}/state", $"log_path = {dv}/log",
            "protocols = pop3", "listen = 127.0.0.1", "ssl = no", "disable_plaintext_auth = no",
            $"passdb {{{vbLf}driver = passwd-file{vbLf}args = scheme=PLAIN {dv}/users{vbLf}}}",
            $"userdb {{{vbLf}driver = static{vbLf}args = uid=65534 gid=65534 home={dv}/mail/%u{vbLf}}}", $"mail_location = maildir:{dv}/mail/%u",
            $"service pop3-login {{{vbLf}inet_listener pop3 {{{vbLf}port = {port}{vbLf}}}{vbLf}}}"}) & vbLf)
        Dim pdf = Path.Combine(dv, "I143_AAAPM1234Q.pdf")
        Notice143(pdf)
        File.WriteAllText(Path.Combine(box, "new", "1.eml"), String.Join(vbCrLf, {"From: cpc@example.invalid", "To: intim@localhost", "Subject: Intimation u/s 143(1)",
            "Date: Sun, 14 Dec 2025 10:00:00 +0000", "MIME-Version: 1.0", "Content-Type: multipart/mixed; boundary=b", "", "--b", "Content-Type: text/plain", "", "See attachment.",
            "--b", "Content-Type: application/pdf", "Content-Disposition: attachment; filename=I143_AAAPM1234Q.pdf", "Content-Transfer-Encoding: base64", "",
            Convert.ToBase64String(File.ReadAllBytes(pdf), Base64FormattingOptions.InsertLineBreaks), "--b--", ""}))
        Process.Start("chmod", $"-R a+rwX {dv}").WaitForExit()
        Dim data = Setup("MDB", $"[MAIL]{vbLf}Server=127.0.0.1{vbLf}Port={port}{vbLf}User=intim{vbLf}Pwd=MAIL_PASSWORD{vbLf}")
        Dim pop = Process.Start(New ProcessStartInfo("dovecot", $"-F -c {dv}/dovecot.conf") With {.UseShellExecute = False})
        Try
            Thread.Sleep(1500)
            Assert.Equal(0, RunProgram("iTaxImportIntimation.exe", 120, "EMAIL"))
        Finally
            pop.Kill()
        End Try
        Assert.Equal("Final/F143_1/I143_AAAPM1234Q.PDF", Files(Path.Combine(data, "Intimations")))
        Assert.Equal("Intimation u/s 143(1)|cpc@example.invalid|14/12/2025 10:00|I143_AAAPM1234Q.PDF|143(1)|Intimation u/s 143(1): Refund 12000",
                     Sql(Path.Combine(data, "balance.mdb"), "select name2, add1, name1, name7, name5, name10 from misc_items where type='M_Recd'"))
        Assert.Empty({"new", "cur"}.SelectMany(Function(d) Directory.GetFiles(Path.Combine(box, d)))) ' fetched mail deleted
    End Sub

    ' Job 3: the file picked in Import Intimation is copied into Raw and filed when the form closes.
    <Fact>
    Public Sub ImportCopiesThePickedNoticeAndFilesItOnClose()
        Dim data = Setup("MDB")
        Dim pdf = Path.Combine(NewFolder(), "I143_AAAPM1234Q.pdf")
        Notice143(pdf)
        Dim run = Tasks.Task.Run(Function() RunProgram("iTaxImportIntimation.exe", 90, "IMPORT"))
        Dim w = Win("Import Intimation")
        Xdo("mousemove", "--window", w, "673", "54", "click", "1")
        Dim d = Win("Open")
        Xdo("type", "--window", d, pdf)
        Xdo("key", "--window", d, "Return")
        Xdo("key", "--window", Win("iTaxImportIntimation"), "Return")
        Xdo("mousemove", "--window", w, "673", "88", "click", "1")
        Assert.Equal(0, run.Result)
        Assert.Equal("Final/F143_1/I143_AAAPM1234Q.PDF", Files(Path.Combine(data, "Intimations")))
        Assert.Equal("143(1)|\Final\F143_1\I143_AAAPM1234Q.PDF", Sql(Path.Combine(data, "company.mdb"), "select name4, linking from Misc_Items where type='MDA_STAT2'"))
    End Sub

    Private Shared Function Xdo(ParamArray a() As String) As String
        Using p = Process.Start(New ProcessStartInfo("xdotool", String.Join(" ", a)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim o = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return o.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
        End Using
    End Function

    Private Shared Function Win(title As String) As String
        For i = 1 To 60
            Dim w = Xdo("search", "--name", "'^" & title & "$'")
            If w IsNot Nothing Then Thread.Sleep(1000) : Return w
            Thread.Sleep(500)
        Next
        Throw New TimeoutException(title)
    End Function
End Class
