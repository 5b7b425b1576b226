Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports Xunit

' Each test writes the job row (Main of iTaxAM.mdb, the folder Drive.txt names) for a code of its
' own, starts iTaxLink.exe as its caller would and answers its boxes on the X display (xdotool),
' then reads the rows it wrote into the sample Access databases (install/Data).
Public Class ITaxLinkTests
    Private Shared Function Run(file As String, cmd As String, ParamArray a() As String) As String
        Dim psi As New ProcessStartInfo(file, cmd & " " & String.Join(" ", a)) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            Dim o = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            Return o
        End Using
    End Function

    Private Shared Function Sql(db As String, text As String) As String
        Return Run("sqlite3", Path.Combine(Install, db), """" & text & """")
    End Function

    ' Runs the job; every box or dialog of the program gets Return (OK, Yes, the first AM company),
    ' except the unlinked-accounts question when answerNo is set.
    Private Shared Function Job(code As String, rep As String, company As String, Optional answerNo As Boolean = False) As Integer
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), Install & vbCrLf)
        Sql("itaxam.mdb", "DELETE FROM Main; INSERT INTO Main VALUES ('2021-22','" & code & "','" & rep & "','" & company & "','" & Install & "/Data','','FIRM',1)")
        Dim t = Tasks.Task.Run(Function() RunProgram("iTaxLink.exe", 90))
        While Not t.Wait(1500)
            For Each w In Run("xdotool", "search --name", "'iTaxLink|AM Link'").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim no = answerNo AndAlso Run("xdotool", "getwindowname", w) = "[AM Link]:- Information"
                Run("xdotool", "key --window", w, If(no, "Tab Return", "Return"))
            Next
        End While
        Return t.Result
    End Function

    Private Shared Function Rows(code As String, type As String) As String
        Return Sql("Data/balance.mdb", "SELECT group_concat(amt1 || '=' || name8, ' ') FROM (SELECT * FROM JALRIVIAGeneral WHERE code='" & code & "' AND type='" & type & "' ORDER BY amt1)")
    End Function

    Private Shared Function NewCode() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 6)
    End Function

    <Fact>
    Public Sub TaxaImportsTheAmTaxAuditFigures()
        Dim code = NewCode()
        Assert.Equal(0, Job(code, "TAXA", "Lakshmi Traders"))
        Assert.Equal("5=250000 12=Yes", Rows(code, "NEWTA"))
        Assert.False(File.Exists(Path.Combine(Install, "TAXA" & code & ".xml")))
    End Sub

    <Fact>
    Public Sub BalSumsTheLinkedAccountsWithCapitalAndFixedAssets()
        Dim code = NewCode()
        Assert.Equal(0, Job(code, "BAL", "Lakshmi Traders"))
        Assert.Equal("86=52000 110=60000 111=20000 112=40000 120=20000 130=8000 150=10000", Rows(code, "NEWBAL"))
    End Sub

    <Fact>
    Public Sub BalStopsWhenTheUserRefusesUnlinkedAccounts()
        ' The closing-stock item added under Stock is linked to no slno: the question comes.
        Dim code = NewCode()
        Assert.Equal(0, Job(code, "BAL", "Lakshmi Traders", answerNo:=True))
        Assert.Equal("", Rows(code, "NEWBAL"))
    End Sub

    <Fact>
    Public Sub PlAddsClosingStockAndTheIncomeTaxAssets()
        Dim code = NewCode()
        Assert.Equal(0, Job(code, "PL", "Lakshmi Traders"))
        Assert.Equal("200=90000 201=8000 210=60000", Rows(code, "NEWPL"))
        Assert.Equal("Car|0|1 Plant|102000|0", Sql("Data/balance.mdb", "SELECT group_concat(F_Name || '|' || F_CLBal || '|' || F_Block, ' ') FROM (SELECT * FROM fAssets WHERE Code='" & code & "' AND Type='P' ORDER BY F_Name)"))
        Assert.Equal("Car|120|150|30|31/03/2021", Sql("Data/company.mdb", "SELECT Name1 || '|' || Amt1 || '|' || Amt2 || '|' || Amt3 || '|' || Date1 FROM Capital1 WHERE Code='" & code & "' AND Type='Sec50'"))
    End Sub

    <Fact>
    Public Sub AmLinkPicksTheAmCompanyThatTaxaThenFinds()
        Dim code = NewCode(), company = "Firm " & code
        Assert.Equal(0, Job(code, "AMLNK", company))
        Assert.Equal("28", Sql("Data/company.mdb", "SELECT Name1 FROM Misc_Items WHERE Type='AMLNK' AND Name2='" & company & "' AND Am3=1"))
        Assert.Equal(0, Job(code, "TAXA", company))
        Assert.Equal("5=250000 12=Yes", Rows(code, "NEWTA"))
    End Sub
End Class
