Imports System.Data.Odbc
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit

' AutoiTaxSync.exe [silent]: its activation check (UID row, APP code, remote iTaxMaster, APPID and drive tie)
' is tried from the start; no shipped row passes it. The work behind it is tried by calling ModMain's
' routines with the connections Main opens and the globals a passed check sets (APP code JX18, CustID 1801).
Public Class AutoiTaxSyncTests
    Implements IDisposable
    Private ReadOnly Remote As String = Path.Combine(Install, "SqlServer", "jalrivia_itax.db")
    Private ReadOnly Keep As Byte() = File.ReadAllBytes(Remote)
    Private ReadOnly Data As String = NewFolder()
    Private ReadOnly Company As String = Path.Combine(Data, "company.mdb")
    Private ReadOnly Balance As String = Path.Combine(Data, "balance.mdb")
    Private ReadOnly Started As String = Path.Combine(Install, "iTaxComputation.txt")
    Private Shared ReadOnly M As Type = GetType(AutoiTaxSync.clsIniFile).Assembly.GetType("AutoiTaxSync.ModMain")

    ' The shipped company/balance databases in a folder of their own, named by Settings.ini.
    Public Sub New()
        For Each f In {Company, Balance}
            File.Copy(Path.Combine(Install, "Data", Path.GetFileName(f)), f)
        Next
        Settings("MDB")
        File.Delete(Started)
    End Sub

    Private Sub Settings(db As String)
        File.WriteAllText(Path.Combine(Install, "Settings.ini"), $"[DBTYPE]{vbLf}DB={db}{vbLf}[JALRIVIA]{vbLf}GLSERVER={Data}{vbLf}")
    End Sub

    Private Shared Function Sql(db As String, q As String) As String
        Dim p = Process.Start(New ProcessStartInfo("sqlite3", $"""{db}"" ""{q}""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim s = p.StandardOutput.ReadToEnd() : p.WaitForExit()
        Return s.Replace(vbLf, " ").Trim()
    End Function

    ' What Main opens and a passed check sets: the three connections, CustID, the APP code and DataPre.
    Private Sub PassedCheck()
        Environment.SetEnvironmentVariable("ODBCSYSINI", Install)
        For Each c In {("dCompany", $"DBQ={Company};Driver={{Microsoft Access Driver (*.mdb)}}"),
                       ("dBalance", $"DBQ={Balance};Driver={{Microsoft Access Driver (*.mdb)}}"),
                       ("Cnn", "Driver={SQL Server};server=127.0.0.1;database=JALRIVIA_iTAX")}
            Dim cn = New OdbcConnection(c.Item2)
            cn.Open()
            M.GetField(c.Item1).SetValue(Nothing, cn)
        Next
        M.GetField("CustID").SetValue(Nothing, 1801.0)
        M.GetField("CC", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, "JX18")
        M.GetField("DataPre").SetValue(Nothing, "C_JX18_")
    End Sub

    Private Shared Sub Run(routine As String)
        M.GetMethod(routine).Invoke(Nothing, Nothing)
    End Sub

    ' Nothing synced or started, and UID amt2 as given.
    Private Sub Refused(amt2 As String)
        Assert.Equal(amt2, Sql(Company, "select amt2 from Misc_Items where Code='UID'"))
        Assert.Equal("0", Sql(Remote, "select count(*) from C_JX18_Assessee"))
        Assert.Equal("1", Sql(Company, "select count(*) from assessee where company=1801 and Syn is null"))
        Assert.False(File.Exists(Started))
    End Sub

    <Fact>
    Public Sub RefusesAWrongOrUnboundAppCode()
        ' Sample: JX18 has Start=0; then a code the server lacks; then JX18H (bound to APPID JX18H and drive serial 0)
        ' without the local APPID row, and with it on this drive.
        For Each change In {"", "update Misc_Items set Name2='JX99' where Code='UID'", "update Misc_Items set Name2='JX18H' where Code='UID'",
                          "insert into Misc_Items (Code, Name1) values ('APPID', 'JX18H')"}
            Sql(Company, change & ";update Misc_Items set amt2=1 where Code='UID'")
            Assert.Equal(0, RunProgram("AutoiTaxSync.exe", 60, "silent"))
            Refused("0")
        Next
        Assert.Equal("JX18|1801|0|| JX18H|1801|1|JX18H|0", Sql(Remote, "select * from iTaxMaster"))
        ' Silent start without an APP code: ends before the check.
        Sql(Company, "update Misc_Items set Name2=NULL, amt2=1 where Code='UID'")
        Assert.Equal(0, RunProgram("AutoiTaxSync.exe", 60, "silent"))
        Refused("1")
        ' The SQL Server form of the local databases, with the sample UID row.
        Dim db = Path.Combine(Install, "SqlServer", "jalrivia_itaxcompany.db")
        Dim keepDb = File.ReadAllBytes(db)
        Try
            Settings("SQL")
            Sql(db, "update Misc_Items set amt2=1 where Code='UID'")
            Assert.Equal(0, RunProgram("AutoiTaxSync.exe", 60, "silent"))
            Assert.Equal("0", Sql(db, "select amt2 from Misc_Items where Code='UID'"))
        Finally
            File.WriteAllBytes(db, keepDb)
        End Try
    End Sub

    <Fact>
    Public Sub AsksForTheAppCodeWhenStartedWithoutArgument()
        Sql(Company, "update Misc_Items set Name2=NULL where Code='UID'")
        Dim run = Tasks.Task.Run(Function() RunProgram("AutoiTaxSync.exe", 60))
        Dim w = Win("APP Code ")
        Xdo("windowfocus", "--sync", w, "type", "JX99") ' typed to the focused box: sent to a window unfocused, Mono drops Shift
        Xdo("key", "--window", w, "Return")
        Xdo("key", "--window", Win("AutoiTaxSync"), "Return") ' "APP Code is wrong..."
        Assert.Equal(0, run.Result)
        Assert.Equal("", Sql(Company, "select Name2 from Misc_Items where Code='UID'"))
        Assert.Equal("0", Sql(Remote, "select count(*) from C_JX18_Assessee"))
    End Sub

    Private Shared Function Xdo(ParamArray a() As String) As String
        Dim psi As New ProcessStartInfo("xdotool", String.Join(" ", a.Select(Function(x) "'" & x & "'"))) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim o = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return o.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
        End Using
    End Function

    Private Shared Function Win(title As String) As String
        For i = 1 To 60
            Dim w = Xdo("search", "--name", "^" & title & "$")
            If w IsNot Nothing Then Thread.Sleep(1000) : Return w
            Thread.Sleep(500)
        Next
        Throw New TimeoutException(title)
    End Function

    <Fact>
    Public Sub SyncPushesUnsyncedRowsAndMarksThem()
        Sql(Remote, "insert into C_JX18_Assessee (ClientCode, ClientID, company, comp_name) values ('JX18', '1801', 1801, 'Old')")
        PassedCheck()
        Run("SyncRecords")
        Run("SyncRecords")
        Assert.Equal("Kiran Desai|1980-06-15|1|0", Sql(Remote, "select comp_name, d_o_b, comm, flag from C_JX18_Assessee where company=1801"))
        Assert.Equal("2019-09-16|1|1", Sql(Remote, "select HDATE, Ldate is null, Locked from C_JX18_CaseEnter"))
        Assert.Equal("2019-09-16|1", Sql(Remote, "select Cdate, Ndate is null from C_JX18_CaseProc"))
        Assert.Equal("C1801|72500|1|0", Sql(Remote, "select Code, tax, mat1, mat2 from C_JX18_Compu"))
        Assert.Equal("FILING|C1801|181234567250719|25-07-2019 HISTORY|2019-07-25|C1801|Return filed JALRIVIA_STAT1|C1801|Filed| SYNUP|1",
                     Sql(Remote, "select type, ifnull(code, date1), name1, ifnull(na4, name2) from C_JX18_misc_items_com where type<>'SYNUP' order by type;" &
                                 "select type, count(*) from C_JX18_misc_items_com where type='SYNUP' and name1 like '__-__-____ __:__ _M'"))
        Assert.Equal("0 1|JALRIVIA_STAT1 2|FILING", Sql(Company, "select count(*) from assessee where Syn is null or Syn=0;" &
                                                               "select sno, type from Misc_Items where Code='C1801' order by sno"))
        Assert.Equal("1 1 1 1", Sql(Balance, "select Syn from CaseEnter; select Syn from CaseProc; select Syn from Compu; select Syn from Misc_Items where type='HISTORY'"))
    End Sub

    <Fact>
    Public Sub RequestsBecomeLocalRequRowsAndAreMarkedReceived()
        PassedCheck()
        Run("ChkReturnReq")
        Assert.Equal("A1801|1|1|Kiran Desai A1802|0|2|Nisha Menon", Sql(Balance, "select Code, Name1, Name2, Name3 from Misc_Items where Type='REQU' order by Code"))
        Assert.Equal("1|1|1 2|1|1 3|1|1", Sql(Remote, "select ID, RecReturn, RecCompu from C_JX18_ReqRC order by ID"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In {"dCompany", "dBalance", "Cnn"}
            CType(M.GetField(f).GetValue(Nothing), OdbcConnection).Close()
        Next
        File.WriteAllBytes(Remote, Keep)
    End Sub
End Class
