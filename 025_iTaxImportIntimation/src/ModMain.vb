' Startup and licensing checks for the intimation import tool. Main reads Settings.ini, creates
' the Intimations folder tree under the configured server path, and opens the company and balance
' connections against either Access files or SQL Server. ChkConditions then ties the install to a
' client code held in iTaxMaster on Cnn, and sets StartSyn when that client is marked as started.
' Alter_Table, ExecuteSQL and ExecuteSQL1 run schema and update statements and discard any error
' they raise. Most settings live in public module fields that other code reads after Main has
' filled them.
Option Explicit On

Imports System.IO
Imports System.Data.Odbc
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports pelsavel

Module ModMain
    Public GLFirmNoType As String
    Public GLPrnSD As String
    ''' <summary>
    ''' Connection used by ChkConditions for the iTaxMaster lookups and by ExecuteSQL; it must be
    ''' open before either is called.
    ''' </summary>
    Public Cnn As New OdbcConnection
    ''' <summary>
    ''' Company database connection, opened in Main; ChkConditions reads and updates the Misc_Items
    ''' UID row through it.
    ''' </summary>
    Public dCompany As New OdbcConnection
    Public dBalance As New OdbcConnection
    Public GlMAIL As Boolean = True
    Public CnnSQL As New OdbcConnection
    Public CnnMDB As New OdbcConnection
    Public CnnHelp As New OdbcConnection
    Public FTyp As Byte
    Public GLVer As Double
    Public GLCompany As String
    Public GlCode As String
    Public GlpCode As String
    Public GlStatus As String
    Public GLId As Double
    Public GLAssId As Double
    Public GL1 As String
    Public GL2 As String
    Public GL3 As String
    Public GL4 As String
    Public GL5 As String
    Public GL6 As String
    Public GLSt_Date As Date
    Public GLEd_Date As Date
    Public GLAss_Yr As String
    Public GLDbName As String
    Public GLSvrName As String
    Public GLSvrPath As String
    Public GLx As Int32 = 424
    Public GLy As Int32 = 330
    Public GLDrive As String = "C:"
    Public LoginNM As String
    Public LoginPwd As String
    Public GLYear As String
    Public GLUserVer As Double = 0.0
    Public GLFType As Boolean
    Public Temp_Account As String
    Public FontH As String = ""
    Public FontD As String = ""
    Public FontF As String = ""
    Public GLDated As Boolean = False
    Public GlPackage As Boolean
    Public TempItem As New ListBox
    Public TempItem2 As New ListBox
    Public GLBlock As Boolean = False
    Public GlVertType As String = "1"
    Public GblStatus As Char = "Y"c
    Public GlToBy As Boolean = False
    Public Glserver, GlDatabase, GluserID, GlPassWD As String
    Public GlMasCode As Boolean = False
    Public GLSameGroup As Boolean = False
    Public GLSch As Boolean = False
    Public GLTitle As String = "An JALRIVIA Software"
    Public GLHelp As String = ""
    Public GLMDATitle As String = "[Audit Manager]"
    Public GLReProcess As Boolean = False
    Public GLPreYr As Boolean = True
    Public GlComma As Boolean = True
    Public GlDecimal As Boolean = True
    Public GLDrCr As Boolean = False
    Public count As Int32 = 1
    Public GLFSch As Boolean = False
    ''' <summary>
    ''' Reset to False by Main; ChkConditions sets it to True only when the client code has an
    ''' iTaxMaster row with Start=1.
    ''' </summary>
    Dim StartSyn As Boolean
    ''' <summary>
    ''' Numeric customer id parsed from Misc_Items.Name1 and concatenated into the iTaxMaster
    ''' queries.
    ''' </summary>
    Private CustID As Double
    ''' <summary>
    ''' Client code for this site, taken from Misc_Items.Name2 or entered by the user; bound as the
    ''' ClientCode parameter.
    ''' </summary>
    Private CC As String

    Sub Main()
        Dim INIFullPath As String
        Dim MyIni As clsIniFile = New clsIniFile
        INIFullPath = System.Windows.Forms.Application.StartupPath & "\Settings.ini"
        Dim DBFile As New System.IO.FileInfo(INIFullPath)
        Dim TmpType As String = ""
        MyIni.INIFileName = INIFullPath
        ' Any DBTYPE other than "MDB" (compared case-insensitively) selects SQL Server; for
        ' example "mdb" gives False and "SQL" gives True.
        GlPackage = CBool(IIf(UCase(MyIni.GetValue("DBTYPE", "DB")) = "MDB", False, True))
        Dim strServer As String = CStr(MyIni.GetValue("Server", "ServerNM"))
        LoginNM = CStr(MyIni.GetValue("Login", "LogName"))
        LoginPwd = CStr(MyIni.GetValue("Login", "LogPwd"))
        Glserver = CStr(MyIni.GetValue("JALRIVIA", "GLSERVER"))

        MyIni = Nothing

        ' The four checks build Intimations, then Raw, Final and Raw\X beneath it, so every later
        ' path under Glserver exists before files are written there.
        If Not (System.IO.Directory.Exists(Glserver & "\Intimations")) Then
            System.IO.Directory.CreateDirectory(Glserver & "\Intimations")
        End If
        If Not (System.IO.Directory.Exists(Glserver & "\Intimations\Raw")) Then
            System.IO.Directory.CreateDirectory(Glserver & "\Intimations\Raw")
        End If
        If Not (System.IO.Directory.Exists(Glserver & "\Intimations\Final")) Then
            System.IO.Directory.CreateDirectory(Glserver & "\Intimations\Final")
        End If

        If Not (System.IO.Directory.Exists(Glserver & "\Intimations\Raw\X")) Then
            System.IO.Directory.CreateDirectory(Glserver & "\Intimations\Raw\X")
        End If
        Dim DsnCnn As String
        If GlPackage = False Then
            ' Access mode opens company.mdb and balance.mdb from the Glserver folder with the
            ' Access ODBC driver.
            DsnCnn = "DBQ=" & Glserver & "\company.mdb" & _
                    ";DefaultDir=" & Application.StartupPath & _
                    ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & _
                    Application.StartupPath & "\Temp.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;" & _
                    "PWD=DB_PASSWORD_PLACEHOLDER;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
            ' ConnectionString is only assigned while the connection is closed, because changing
            ' it on an open OdbcConnection throws.
            If dCompany.State = ConnectionState.Open Then
            Else
                dCompany.ConnectionString = DsnCnn
            End If
            If dCompany.State <> ConnectionState.Open Then dCompany.Open()

            DsnCnn = "DBQ=" & Glserver & "\balance.mdb" & _
                ";DefaultDir=" & Application.StartupPath & _
                ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & _
                Application.StartupPath & "\Temp.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;" & _
                "PWD=DB_PASSWORD_PLACEHOLDER;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
            If dBalance.State = ConnectionState.Open Then
            Else
                dBalance.ConnectionString = DsnCnn
            End If
            If dBalance.State <> ConnectionState.Open Then dBalance.Open()
        Else
            Dim DBName As String
            DBName = "JALRIVIA_iTaxCompany"
            ' SQL Server mode connects to the server named by ServerNM in the ini file, using the
            ' trimmed login name and password read from the Login section.
            DsnCnn = "Driver={SQL Server};server=" + strServer + ";app=Microsoft Data Access Components;" + _
                            "database=" + DBName + ";uid=" + Trim(LoginNM) + ";pwd=" + Trim(LoginPwd)

            dCompany.ConnectionString = DsnCnn
            If dCompany.State <> ConnectionState.Open Then dCompany.Open()

            DBName = "JALRIVIA_iTaxBalance"
            DsnCnn = "Driver={SQL Server};server=" + strServer + ";app=Microsoft Data Access Components;" + _
                            "database=" + DBName + ";uid=" + Trim(LoginNM) + ";pwd=" + Trim(LoginPwd)

            ' The 360-second timeout applies only to the balance connection and must be set before
            ' Open to take effect.
            dBalance.ConnectionTimeout = 360
            dBalance.ConnectionString = DsnCnn
            If dBalance.State <> ConnectionState.Open Then dBalance.Open()
        End If
        StartSyn = False

    End Sub
    Public Sub ChkConditions()
        Dim SiteCode As String
        Dim Cmdinit As New OdbcCommand
        Dim DtUs As DataTable
        Dim oDS As New DataSet
        Dim Str1 As String
        Dim oDa As OdbcDataAdapter

        DtUs = New DataTable
        ' The UID row must exist and hold a non-blank Name1; otherwise End stops the whole
        ' application at once.
        Str1 = "Select *  from Misc_Items Where Code='UID'"
        oDa = New OdbcDataAdapter(Str1, dCompany)
        oDS.Clear()
        oDS.Tables.Add("b")
        oDS.Tables("b").Rows.Clear()
        oDa.Fill(oDS.Tables("b"))
        If oDS.Tables("b").Rows.Count = 0 Then
            End
        Else
            If Len(Trim(oDS.Tables("b").Rows(0).Item("Name1"))) = 0 Then End
            ' CDbl throws if Name1 is not numeric, so a malformed UID row stops startup with an
            ' exception.
            CustID = CDbl(oDS.Tables("b").Rows(0).Item("Name1"))
            If IsDBNull(oDS.Tables("b").Rows(0).Item("Name2")) Then
                SiteCode = ""
            Else
                SiteCode = CStr(oDS.Tables("b").Rows(0).Item("Name2"))
            End If
            If Len(SiteCode) = 0 Then
                ' With no stored site code, any command-line argument ends the program instead of
                ' showing the prompt.
                If My.Application.CommandLineArgs.Count > 0 Then End
                CC = ""
                CC = InputBox("Please Enter Client Code...", "Client Code For Site", "")
                ' CustID is spliced into the text while the client code is bound through the ?
                ' placeholder; for CustID 1234 the filter reads "ClientCode=? and CustID=1234 and
                ' Start=1".
                Str1 = "Select *  from iTaxMaster Where ClientCode=?  and CustID=" & CustID & " and Start=1"
                oDa = New OdbcDataAdapter(Str1, Cnn)
                oDa.SelectCommand.Parameters.AddWithValue("@ClientCode", CC)
                oDS.Clear()
                oDS.Tables.Add("bb")
                oDS.Tables("bb").Rows.Clear()
                oDa.Fill(oDS.Tables("bb"))
                ' A code with no matching started row ends the program after the message, so the
                ' site code is never saved.
                If oDS.Tables("bb").Rows.Count = 0 Then
                    MsgBox("Client Code is wrong...")
                    End
                Else
                    ' Saving the code in Name2 means later runs take the SiteCode branch and skip
                    ' the prompt; Name3 is set to 'Site'.
                    Str1 = "Update Misc_Items Set name2=? , Name3='Site' where Code='UID'"
                    Cmdinit.Connection = dCompany
                    Cmdinit.CommandText = Str1
                    Cmdinit.Parameters.AddWithValue("@ClientCode", CC)
                    Cmdinit.ExecuteNonQuery()
                    ' Both tables are removed here, and only "b" in the other branch, so that "bb"
                    ' can be added again below; adding a table whose name already exists in the
                    ' DataSet throws.
                    oDS.Tables.Remove("b")
                    oDS.Tables.Remove("bb")
                End If
            Else
                CC = SiteCode
                oDS.Tables.Remove("b")
            End If
        End If
        ' This final check runs on every path that reaches it, so it confirms a code that was just
        ' saved as well as one that was already stored.
        Str1 = "Select *  from iTaxMaster Where ClientCode=?  and CustID=" & CustID & " and Start=1"
        oDa = New OdbcDataAdapter(Str1, Cnn)
        oDa.SelectCommand.Parameters.AddWithValue("@ClientCode", CC)
        oDS.Clear()
        oDS.Tables.Add("bb")
        oDS.Tables("bb").Rows.Clear()
        oDa.Fill(oDS.Tables("bb"))
        If oDS.Tables("bb").Rows.Count > 0 Then
            StartSyn = True
        End If
        oDS.Tables.Remove("bb")
    End Sub
    Public Sub Alter_Table()
        ' Each statement adds a nullable ClientCode or ClientID column to Assessee, CaseEnter or
        ' CaseProc on Cnn; running it again when a column exists fails inside ExecuteSQL and the
        ' failure is swallowed.
        ExecuteSQL("Alter Table Assessee  Add  ClientCode Varchar(10) Null")
        ExecuteSQL("Alter Table Assessee  Add  ClientID Varchar(10) Null")
        ExecuteSQL("Alter Table CaseEnter  Add  ClientCode Varchar(10) Null")
        ExecuteSQL("Alter Table CaseEnter  Add  ClientID Varchar(10) Null")
        ExecuteSQL("Alter Table CaseProc  Add  ClientCode Varchar(10) Null")
        ExecuteSQL("Alter Table CaseProc  Add  ClientID Varchar(10) Null")
    End Sub
    ''' <summary>
    ''' Runs a non-query on Cnn; any exception, including a closed connection or a SQL error, is
    ''' caught and discarded, so callers get no signal of failure.
    ''' </summary>
    Public Sub ExecuteSQL(ByVal Qry As String)
        Try
            Dim Cmd As New OdbcCommand(Qry, Cnn)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same as ExecuteSQL but against the connection passed in, which lets callers target dCompany
    ''' or dBalance.
    ''' </summary>
    Public Sub ExecuteSQL1(ByVal Qry As String, ByVal CNN As OdbcConnection)
        Try
            Dim Cmd As New OdbcCommand(Qry, CNN)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
        Catch ex As Exception
        End Try
    End Sub

End Module
