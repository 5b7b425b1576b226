' Work behind bravoTix's code check, done as FrmLicCode does after a passed check: CnnSQL on the client database
' (here a fresh copy of the sample one), the company and year globals, ClsDBA.Create_Tables; then the import form's
' own routines. Runs on a UI thread of its own; each message box shown is noted and answered.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports bravoTix

Public Module Behind
    Public Messages As New List(Of String)
    Public Answer As String = "OK"

    Public Sub OnUi(act As Action(Of FrmImportMaster_Ledger_Day), Optional fImpTy As String = "T")
        Messages.Clear()
        Environment.SetEnvironmentVariable("ODBCSYSINI", Install)
        Dim db = "bt" & Guid.NewGuid().ToString("N").Substring(0, 8)
        File.Copy(Path.Combine(Install, "SqlServer", "jalrivia_audit.db"), Path.Combine(Install, "SqlServer", db & ".db"))
        Dim err As Exception = Nothing
        Dim t As New Thread(
            Sub()
                Dim tm As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler tm.Tick, Sub() AnswerBoxes()
                tm.Start()
                Try
                    If CnnSQL.State = ConnectionState.Open Then CnnSQL.Close()
                    CnnSQL.ConnectionString = "Driver={SQL Server};server=(local);database=" & db
                    CnnSQL.Open()
                    GlCode = "C1" : GLYear = "2024-2025" : GLAss_Yr = GLYear : GLLicCode = "1001100120241X"
                    GLSt_Date = #4/1/2023# : GLEd_Date = #3/31/2024#
                    Call New ClsDBA().Create_Tables()
                    Dim f As New FrmImportMaster_Ledger_Day With {.FImpTy = fImpTy}
                    f.Show()
                    act(f)
                    f.Dispose()
                Catch ex As Exception
                    err = ex
                End Try
                tm.Stop()
                CnnSQL.Close()
            End Sub)
        t.Start()
        t.Join()
        File.Delete(Path.Combine(Install, "SqlServer", db & ".db"))
        If err IsNot Nothing Then Throw New Exception(String.Join(" | ", Messages), err)
    End Sub

    Private Sub AnswerBoxes()
        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
            Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
            Dim b = f.Controls.OfType(Of Button)().OrderBy(Function(x) If(x.Text = Answer, 0, 1)).FirstOrDefault()
            If b IsNot Nothing Then b.PerformClick() Else f.Close()
        Next
    End Sub

    ''' <summary>A control or a value of the form's by name (its designer fields are Friend).</summary>
    Public Function Member(f As Object, name As String) As Object
        Dim p = f.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
        Return p.GetValue(f)
    End Function

    Public Sub SetText(f As Object, name As String, text As String)
        CType(Member(f, name), Control).Text = text
    End Sub

    Public Function Sample(name As String) As String
        Return Path.Combine(Install, "bravoTix", name)
    End Function

    ''' <summary>The rows of a query on the client database, each as its values joined by "|".</summary>
    Public Function Rows(sql As String) As String()
        Dim t As New JALRIVIATable
        t.OpenTable(sql, CnnSQL)
        Return t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))).ToArray()
    End Function
End Module

Public Module Calls
    ''' <summary>Calls a routine of the form's that is not Public.</summary>
    Public Sub Invoke(f As Object, name As String, ParamArray args() As Object)
        f.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(f, args)
    End Sub
End Module
