Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports Xunit

' Each test starts JsonReaderForiTax.exe with its seven arguments for a client code of its own,
' works the form as a user would (xdotool: the path typed, Read File or Back) and reads what the
' import wrote into the sample databases (install/Data, Access form).
Public Class JsonReaderTests
    Private Shared Function Run(file As String, cmd As String, ParamArray a() As String) As String
        Dim psi As New ProcessStartInfo(file, cmd & " " & String.Join(" ", a)) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            Dim o = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            Return o
        End Using
    End Function

    Private Shared Function Sql(db As String, text As String) As String
        Return Run("sqlite3", Path.Combine(Install, "Data", db), """" & text & """")
    End Function

    Private Shared Function Win(name As String) As String
        Return Run("xdotool", "search --name", "'" & name & "'").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
    End Function

    ' Starts the program; message boxes met before the form get Return and are counted. With a
    ' JSON sample it types its path and presses Read File, else Back. Returns exit code and boxes.
    Private Shared Function Start(sample As String, data As String, ParamArray args() As String) As Tuple(Of Integer, Integer)
        Dim t = Tasks.Task.Run(Function() RunProgram("JsonReaderForiTax.exe", 90, args.Concat({"2021-22", data}).ToArray()))
        Dim boxes = 0, quiet = 0, w As String = Nothing
        For i = 1 To 60
            Dim b = Win("JsonReaderForiTax|Information")
            If b IsNot Nothing Then boxes += 1 : quiet = 0 : Run("xdotool", "key --window", b, "Return")
            w = Win("^Json Reader$")
            If w IsNot Nothing AndAlso b Is Nothing Then quiet += 1
            If quiet = 3 Then Exit For
            Thread.Sleep(700)
        Next
        If sample = "" Then
            Run("xdotool", "key --window", w, "Tab Tab space")
        Else
            Dim json = Path.Combine(NewFolder(), "r.json")
            File.Copy(Path.Combine(Install, "jsonreaderforitax", sample), json)
            Run("xdotool", "type --window", w, json)
            Run("xdotool", "key --window", w, "Tab Tab Tab space")
        End If
        Return Tuple.Create(t.Result, boxes)
    End Function

    Private Shared Function NewCode() As String
        Return "J" & Guid.NewGuid().ToString("N").Substring(0, 6)
    End Function

    Private Shared Function Types(db As String, table As String, code As String) As String
        Return Sql(db, "SELECT group_concat(Type, ' ') FROM (SELECT Type FROM " & table & " WHERE Code='" & code & "' ORDER BY Type)")
    End Function

    <Fact>
    Public Sub StartsInAccessAndSqlServerModeWithoutAMessage()
        Dim data = Path.Combine(Install, "Data")
        Assert.Equal(Tuple.Create(0, 0), Start("", data, "False", "~", "~", "~", NewCode()))
        Assert.Equal(Tuple.Create(0, 0), Start("", data, "True", "127.0.0.1", "sa", "~", NewCode()))
    End Sub

    <Fact>
    Public Sub ADataFolderWithoutTaxMdbShowsTheThreeConnectionBoxes()
        ' (The exit code is left aside: Mono's finaliser of the closed boxes may fail at End.)
        Assert.Equal(3, Start("", NewFolder(), "False", "~", "~", "~", NewCode()).Item2)
    End Sub

    <Fact>
    Public Sub ImportsAZalverix5ReturnEachRowOnce()
        Dim code = NewCode()
        Assert.Equal(0, Start("zalverix5.json", Path.Combine(Install, "Data"), "False", "~", "~", "~", code).Item1)
        Assert.Equal("L_FEE NEWBAL NEWBAL NEWPL NEWPL NEWPL NEWTA NEWTA NEWTA NEWTA NEWTA NEWTA NEW_NAT", Types("balance.mdb", "MDAGeneral", code))
        Assert.Equal("115JAA 234A 234B 234C 27D ADVTAX R139_1_M R139_1_M_1 R139_1_M_2 R139_1_M_3 R44AB_1_M SELFTAX", Types("company.mdb", "Misc_Items", code))
        Assert.Equal("2020-09-15", Sql("company.mdb", "SELECT Date1 FROM Misc_Items WHERE Code='" & code & "' AND Type='ADVTAX'"))
        Assert.Equal("F16I", Types("balance.mdb", "Misc_Items", code))
        Assert.Equal("State Bank|YES Other|Asha Textiles", Sql("balance.mdb", "SELECT group_concat(x, ' ') FROM (SELECT bank1 || branch_code || '|' || ECS || bank1_add AS x FROM GInfo_Trans WHERE Code='" & code & "' ORDER BY x DESC)"))
        Assert.Equal("1", Sql("balance.mdb", "SELECT count(*) FROM GInfo_Mast WHERE Code='" & code & "'"))
        Assert.Equal("HOUSE2|Karnataka", Sql("company.mdb", "SELECT Name || '|' || Add3 FROM House WHERE Code='" & code & "'"))
        Assert.Equal("1 1", Types("company.mdb", "Business", code))
        Assert.Equal("PARTREMU less", Types("company.mdb", "Business1", code))
        Assert.Equal("10000", Sql("company.mdb", "SELECT Paid_Amt FROM Deduction WHERE Code='" & code & "'"))
        Assert.Equal("INT", Types("company.mdb", "Other1", code))
        Assert.Equal("2017-18|25000", Sql("company.mdb", "SELECT Ass_year || '|' || B_loss FROM Losses WHERE Code='" & code & "'"))
        Assert.Equal("PlantMachinery - Rate15|281500", Sql("balance.mdb", "SELECT F_Name || '|' || F_CLBal FROM fAssets WHERE Code='" & code & "'"))
        Assert.Equal("Reliance|1", Sql("company.mdb", "SELECT c.name || '|' || (c1.Date1 LIKE '%2000%') FROM Capital c JOIN Capital1 c1 ON c1.Code = c.Code WHERE c.Code='" & code & "'"))
    End Sub

    <Fact>
    Public Sub ImportsAZalverix6ReturnThroughItsScheduleReaders()
        Dim code = NewCode()
        Assert.Equal(0, Start("zalverix6.json", Path.Combine(Install, "Data"), "False", "~", "~", "~", code).Item1)
        Assert.Equal("NEWPL NEWPL NEWPL NEW_NAT", Types("balance.mdb", "MDAGeneral", code))
        Assert.Equal("Other|Services - Software consultancy", Sql("balance.mdb", "SELECT branch_code || '|' || busi_descr FROM GInfo_Trans WHERE Code='" & code & "'"))
        Assert.Equal("115JBA|300000 115JBO|1200000", Sql("company.mdb", "SELECT group_concat(Type || '|' || Amt1, ' ') FROM Business1 WHERE Code='" & code & "'"))
        Assert.Equal("0|2018-19|1|70000", Sql("company.mdb", "SELECT Type || '|' || Ass_year || '|' || (Return_date IS NULL) || '|' || U_loss FROM Losses WHERE Code='" & code & "'"))
    End Sub

    <Fact>
    Public Sub ImportsTheDebitsOfAProfitAndLossWithoutCredits()
        Dim code = NewCode()
        Assert.Equal(0, Start("zalverix4.json", Path.Combine(Install, "Data"), "False", "~", "~", "~", code).Item1)
        Assert.Equal("188|60000 189|840000", Sql("balance.mdb", "SELECT group_concat(x, ' ') FROM (SELECT Amt1 || '|' || Name8 AS x FROM MDAGeneral WHERE Code='" & code & "' AND Type='NEWPL' AND Amt1 IN (188, 189) ORDER BY Amt1)"))
    End Sub

    <Fact>
    Public Sub ImportsEachTcsEntryWithItsSerialAndClaimedAmount()
        Dim code = NewCode()
        Assert.Equal(0, Start("zalverix4.json", Path.Combine(Install, "Data"), "False", "~", "~", "~", code).Item1)
        Assert.Equal("1|1500|1000 2|800|800", Sql("company.mdb", "SELECT group_concat(x, ' ') FROM (SELECT Sno || '|' || TDS || '|' || Cess AS x FROM Misc_Items WHERE Code='" & code & "' AND Type='27D' ORDER BY Sno)"))
    End Sub

    ' zalverix5b.json, imported once: secured and unsecured rupee loans, an income tax provision, an amount
    ' withdrawn from reserves among the MAT deductions, and other sources without a race-horse section.
    <Fact>
    Public Sub ImportsLoansProvisionsAndMatDeductionsOfAReturnWithoutARaceHorseSection()
        Dim code = NewCode()
        Assert.Equal(0, Start("zalverix5b.json", Path.Combine(Install, "Data"), "False", "~", "~", "~", code).Item1)
        Assert.Equal("98|300000 99|50000 103|200000 104|50000", Sql("balance.mdb", "SELECT group_concat(x, ' ') FROM (SELECT Amt1 || '|' || Name8 AS x FROM MDAGeneral WHERE Code='" & code & "' AND Type='NEWBAL' AND Amt1 IN (98, 99, 102, 103, 104) ORDER BY Amt1)"))
        Assert.Equal("155|70000|Provision for Income Tax 158|20000|Other Provisions 159|90000|Total (iiA + iiB + iiC + iiD + iiE + iiF + iiG)", Sql("balance.mdb", "SELECT group_concat(x, ' ') FROM (SELECT Amt1 || '|' || Name8 || '|' || Name9 AS x FROM MDAGeneral WHERE Code='" & code & "' AND Type='NEWBAL' AND Amt1 BETWEEN 154 AND 159 AND Name8 <> '' ORDER BY Amt1)"))
        Assert.Equal("INT", Types("company.mdb", "Other1", code))
        Assert.Equal("1", Sql("company.mdb", "SELECT count(*) FROM Business1 WHERE Code='" & code & "' AND Type='115JBO'"))
        Assert.Equal("115JBD|40000", Sql("company.mdb", "SELECT Type || '|' || Amt1 FROM Business1 WHERE Code='" & code & "' AND Type='115JBD'"))
    End Sub
End Class
