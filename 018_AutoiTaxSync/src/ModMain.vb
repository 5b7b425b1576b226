' Reads Settings.ini, opens the two local stores (company and balance) either as Access files or
' as SQL Server databases, opens a fixed remote SQL Server connection, and checks that this
' installation is registered before anything is copied. Main calls ChkConditions first. Only when
' ChkConditions sets StartSyn does Main launch two helper executables, call SyncRecords to push
' every local row whose Syn or sno marker is unset into the prefixed remote tables, and call
' ChkReturnReq to pull pending requests back into the local balance store. The connections
' dCompany, dBalance and Cnn, together with CC, CustID and DataPre, are module state filled in
' that order, so later steps depend on the earlier ones. Every path through Main ends the process.
Imports System.Data.Odbc
Imports System.IO
Module ModMain

    ''' <summary>
    ''' DataPre stays empty until ChkConditions validates the app code. SyncRecords and ChkReturnReq
    ''' put it in front of every remote table name, so they are only meaningful after it is set.
    ''' </summary>
    Public DataPre As String = "", GLx As Integer = 424, GLy As Integer = 330, GLDrive As String = "C:", GLDated As Boolean = False, GLUserVer As Double = 0.0
    Public GLBlock As Boolean = False, GlVertType As String = "1", GblStatus As Char = "Y", GlToBy As Boolean = False, FontH As String = "", FontD As String = "", FontF As String = ""
    Public GLFirmNoType As String, GLPrnSD As String
    Public TempItem As New ListBox
    Public TempItem2 As New ListBox
    Public CnnSQL As New OdbcConnection
    Public FTyp As Byte, GLVer As Double
    Public GLCompany As String
    Public GlCode As String, GlpCode As String, GlStatus As String, GLId As Double, GLAssId As Double
    Public GL1 As String, GL2 As String, GL3 As String, GL4 As String, GL5 As String, GL6 As String, GLSt_Date As Date
    Public GLEd_Date As Date
    Public GLAss_Yr As String, GLDbName As String, GLSvrName As String, GLSvrPath As String, CnnMDB As New OdbcConnection
    Public LoginNM As String, LoginPwd As String, GLYear As String, GLFType As Boolean, Temp_Account As String
    Public GlMasCode As Boolean = False, GLSameGroup As Boolean = False, GLSch As Boolean = False
    Public GLTitle As String = "An JALRIVIA Software"
    Public GLHelp As String = ""
    Public GLMDATitle As String = "[Audit Manager]"
    Public GLPreYr As Boolean = True, GlComma As Boolean = True, GlDecimal As Boolean = True, GLDrCr As Boolean = False
    ''' <summary>
    ''' GlPackage is False only when the ini DBTYPE is MDB, which selects Access files for the local
    ''' stores; True selects the SQL Server databases on the ini server.
    ''' </summary>
    Public CnnHelp As New OdbcConnection, GlPackage As Boolean
    ''' <summary>
    ''' Glserver is the folder holding company.mdb and balance.mdb in Access mode. It is also the
    ''' path whose drive serial FunSystem1 reads in both modes.
    ''' </summary>
    Public Glserver As String, GlDatabase As String, GluserID As String, GlPassWD As String, count As Integer = 1
    Public GLFSch As Boolean = False
    ''' <summary>
    ''' Cnn is the remote connection opened in Main. Every statement against a prefixed table, and
    ''' the iTaxMaster lookups, run on it.
    ''' </summary>
    Public Cnn As New OdbcConnection
    ''' <summary>
    ''' dCompany is the local company store. It holds the Misc_Items UID and APPID registration
    ''' rows, the assessee table and the FILING and status items that are pushed.
    ''' </summary>
    Public dCompany As New OdbcConnection
    ''' <summary>
    ''' dBalance is the local balance store. It holds CaseEnter, CaseProc, Compu and the HISTORY
    ''' rows that are pushed, and it receives the REQU rows pulled from the remote side.
    ''' </summary>
    Public dBalance As New OdbcConnection
    ''' <summary>
    ''' The entry point runs straight through with no loop. It configures and opens the connections,
    ''' validates the installation, and then either syncs once or ends.
    ''' </summary>
    Public Sub Main()
        ' Any runtime error here or in a called procedure without its own handler, such as a
        ' failed Open, jumps to ErrNew and ends the process with no message.
        On Error GoTo ErrNew
        Dim Installfolder As String
        Dim objIniFile As New clsIniFile
        ' The settings file is resolved next to the executable, not against the current directory,
        ' so shortcuts with another working folder still find it.
        Installfolder = Application.StartupPath & "\Settings.ini"

        Dim inifo As New FileInfo(Installfolder)

        Dim TSQL As String = ""
        objIniFile.INIFileName = Installfolder

        ' UCase makes the MDB test case-insensitive, so mdb and Mdb also select Access mode. Every
        ' other value selects SQL Server mode.
        GlPackage = IIf(UCase(objIniFile.GetValue("DBTYPE", "DB")) = "MDB", False, True)

        ' ServerNM is used only in SQL Server mode. The login name and password are stored in
        ' module fields and trimmed when the connection strings are built.
        Dim ServerNM As String = objIniFile.GetValue("Server", "ServerNM")
        LoginNM = objIniFile.GetValue("Login", "LogName")
        LoginPwd = objIniFile.GetValue("Login", "LogPwd")
        Glserver = objIniFile.GetValue("JALRIVIA", "GLSERVER")
        objIniFile = Nothing
        Dim Ws As String, WsComp As String
        If Not GlPackage Then

            ' The Access connection string names company.mdb inside the Glserver folder and uses a
            ' file DSN and default directory under the executable's folder.
            WsComp = "DBQ=" & Glserver & "\company.mdb" & ";DefaultDir=" & Application.StartupPath & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & Application.StartupPath & "\Temp.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_DB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
            ' An OdbcConnection rejects a new ConnectionString while it is open, so the string is
            ' assigned only to a closed connection.
            If dCompany.State = ConnectionState.Open Then
            Else
                dCompany.ConnectionString = WsComp
            End If

            ' The guard avoids calling Open on a connection that is already open, which would
            ' throw.
            If dCompany.State <> ConnectionState.Open Then dCompany.Open()

            ' This is the same pattern for balance.mdb, reusing WsComp for the second connection
            ' string.
            WsComp = "DBQ=" & Glserver & "\balance.mdb" & ";DefaultDir=" & Application.StartupPath & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & Application.StartupPath & "\Temp.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_DB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
            If dBalance.State = ConnectionState.Open Then
            Else
                dBalance.ConnectionString = WsComp
            End If

            If dBalance.State <> ConnectionState.Open Then dBalance.Open()
        Else


            ' In SQL Server mode the two local stores are fixed database names on the ini server,
            ' reached with the trimmed ini login.
            WsComp = "JALRIVIA_iTaxCompany"
            Ws = "Driver={SQL Server};server=" & ServerNM & ";app=Microsoft Data Access Components;database=" & WsComp & ";uid=" & Trim(LoginNM) & ";pwd=" & Trim(LoginPwd) & ""
            ' ConnectionTimeout is in seconds, so Open may wait up to six minutes before failing
            ' and sending control to ErrNew.
            dCompany.ConnectionTimeout = 360
            dCompany.ConnectionString = Ws

            If dCompany.State <> ConnectionState.Open Then dCompany.Open()


            WsComp = "JALRIVIA_iTaxBalance"
            Ws = "Driver={SQL Server};server=" & ServerNM & ";app=Microsoft Data Access Components;database=" & WsComp & ";uid=" & Trim(LoginNM) & ";pwd=" & Trim(LoginPwd) & ""
            dBalance.ConnectionTimeout = 360
            dBalance.ConnectionString = Ws

            If dBalance.State <> ConnectionState.Open Then dBalance.Open()
        End If
        ' The remote connection details are fixed in code and do not come from Settings.ini, so
        ' changing the remote target means changing these four values.
        Dim Database As String = "JALRIVIA_iTAX"
        Dim ServerName As String = "203.0.113.10"
        Dim Uname As String = "LanleFen_iTAX"
        Dim PassWD As String = "YOUR_SQL_PASSWORD"

        Cnn.ConnectionString = "Driver={SQL Server};server=" & ServerName & ";app=Microsoft Data Access Components;database=" & Database & ";uid=" & Uname & ";pwd=" & PassWD & ""
        ' The remote connection opens whatever the local mode is. If it cannot connect, ErrNew
        ' ends the run before any validation takes place.
        Cnn.Open()

        ' StartSyn is cleared first because ChkConditions is the only code that sets it True, and
        ' it leaves it False on every rejection path.
        StartSyn = False

        ' ChkConditions can end the process by itself when the UID row is missing or blank, or
        ' when the app code is rejected.
        ChkConditions()

        If StartSyn = True Then
            ' Each helper is started only if its executable sits beside this one. A missing file
            ' is skipped quietly.
            Dim Fi2 As New FileInfo(Application.StartupPath & "\iTaxComputation.exe")

            If Fi2.Exists = True Then
                ' Shell is called with Wait set to False, so it returns at once and the helper
                ' runs alongside the sync. The argument ends with the numeric CustID.
                Shell(Application.StartupPath & "\iTaxComputation.exe iTax.Comp@04052019#C" & CustID, AppWinStyle.MinimizedFocus, False)
            End If
            Fi2 = New FileInfo(Application.StartupPath & "\ZALVERIX_vUpload.exe")

            If Fi2.Exists = True Then
                Shell(Application.StartupPath & "\ZALVERIX_vUpload.exe iTax.ITRV@06052019#C" & CustID, AppWinStyle.MinimizedFocus, False)
            End If

            ' SyncRecords must come after ChkConditions because it relies on CC, CustID and
            ' DataPre, which only that procedure sets.
            SyncRecords()
            ' Requests are pulled only after the local changes have been pushed, using the same
            ' prefix and connections.
            ChkReturnReq()


        Else
            End
        End If
' ErrNew is reached both by an error and by plain fall-through after a successful sync, so the
' process ends either way.
ErrNew:
        End
    End Sub
    ''' <summary>
    ''' Decides whether this installation may sync. It reads the customer id and saved app code from
    ''' the local UID row, asks for the code on first use, and checks the code against iTaxMaster
    ''' rows with Start=1. It then binds the installation to the drive serial from FunSystem1
    ''' through the remote linkcode and hdd columns and the local APPID row. On success it records
    ''' amt2=1 on the UID row, sets DataPre and sets StartSyn. Otherwise it records amt2=0 and
    ''' leaves StartSyn False.
    ''' </summary>
    Public Sub ChkConditions()
        Dim Qry As String

        Dim cmd As New OdbcCommand
        Dim TSql As String
        Dim ds As New DataSet
        Dim DT As New DataTable

        ' The UID row carries the customer id in Name1 and the accepted app code in Name2. When
        ' several UID rows exist, only the first one returned is read.
        TSql = "Select *  from Misc_Items Where Code='UID'"
        Dim daOld As New OdbcDataAdapter(TSql, dCompany)
        ds.Clear()
        ds.Tables.Add("b")
        ds.Tables("b").Rows.Clear()
        daOld.Fill(ds.Tables("b"))
        ' With no UID row there is no customer id to sync under, so the process ends at once.
        If ds.Tables("b").Rows.Count = 0 Then
            End
        End If
        If Len(Trim(ds.Tables("b").Rows(0).Item("Name1"))) = 0 Then
            End
        End If
        ' CustID is a Double, so Name1 is converted implicitly. Text that cannot convert raises an
        ' error, which reaches Main's handler and ends the run.
        CustID = ds.Tables("b").Rows(0).Item("Name1")
        Dim CCCTT_Ques As String
        ' A null Name2 is treated like an empty one, meaning no app code has been accepted yet.
        If IsDBNull(ds.Tables("b").Rows(0).Item("Name2")) Then
            CCCTT_Ques = ""
        Else
            CCCTT_Ques = ds.Tables("b").Rows(0).Item("Name2")
        End If
        If Len(CCCTT_Ques) = 0 Then

            ' When the program is started with any command-line argument, no prompt appears. An
            ' unattended run therefore needs a code already saved in Name2, or it ends.
            If My.Application.CommandLineArgs.Count > 0 Then
                End
            End If


            CC = ""
            ' InputBox returns an empty string when the user cancels, and that empty string is
            ' then looked up like any other code.
            CC = InputBox("Please Enter APP Code...", "APP Code ", "")
            ' ODBC binds parameters by position to the ? marker, so the name given to AddWithValue
            ' is ignored. CustID is inserted as a number in the text.
            TSql = "Select *  from iTaxMaster Where ClientCode=?  and CustID=" & CustID & " and Start=1"
            daOld = New OdbcDataAdapter(TSql, Cnn)
            daOld.SelectCommand.Parameters.AddWithValue("@ClientCode", CC)
            ds.Clear()
            ds.Tables.Add("bb")
            ds.Tables("bb").Rows.Clear()
            daOld.Fill(ds.Tables("bb"))
            If ds.Tables("bb").Rows.Count = 0 Then
                MsgBox("APP Code is wrong...")
                End
            Else
                ' Saving the accepted code in Name2 lets later runs take the Else branch and skip
                ' the prompt.
                TSql = "Update Misc_Items Set name2=?,Name3='Site' where Code='UID'"
                cmd.Connection = dCompany
                cmd.CommandText = TSql
                cmd.Parameters.AddWithValue("@name2", CC)
                cmd.ExecuteNonQuery()
                ' The parameter is cleared because the same command object is reused below for
                ' statements that have no placeholders.
                cmd.Parameters.Clear()
                ' Both tables are removed so the names can be added again below, since adding an
                ' existing table name to a DataSet throws.
                ds.Tables.Remove("b")
                ds.Tables.Remove("bb")
            End If

        Else
            ' A saved code is reused as is, without another prompt.
            CC = CCCTT_Ques
            ds.Tables.Remove("b")
        End If

        ' This lookup runs on both paths. On the prompt path it repeats the query that just
        ' succeeded, so the row is present again.
        TSql = "Select *  from iTaxMaster Where ClientCode=?  and CustID=" & CustID & " and Start=1"
        daOld = New OdbcDataAdapter(TSql, Cnn)
        daOld.SelectCommand.Parameters.AddWithValue("@ClientCode", CC)
        ds.Clear()
        ds.Tables.Add("bb")
        ds.Tables("bb").Rows.Clear()
        daOld.Fill(ds.Tables("bb"))

        ' When no matching master row exists, control goes to the Else branch, which records
        ' amt2=0 and leaves StartSyn False.
        If ds.Tables("bb").Rows.Count > 0 Then
            Dim HDDDD As String
            ' Here ServerNM holds the drive serial text from FunSystem1, not the ini server name
            ' used in Main.
            Dim ServerNM As String = FunSystem1()
            Dim BGG As New DataSet
            Dim BBGG As New DataTable


            Dim TLC As Boolean
            ' The local APPID row records which client code this installation was first bound to.
            TSql = "Select *  from misc_items Where Code='APPID'"
            Dim DB As New OdbcDataAdapter(TSql, dCompany)
            BGG.Clear()
            BGG.Tables.Add("bb")
            BGG.Tables("bb").Rows.Clear()
            DB.Fill(BGG.Tables("bb"))

            ' There are three cases. If the remote row already has a linkcode, the local APPID
            ' Name1 must equal it and the remote hdd must equal the current serial. If the remote
            ' row has no linkcode and there is no local APPID row, the installation is bound now.
            ' If the remote row has no linkcode but a local APPID row exists, the installation is
            ' rejected.
            If ds.Tables("bb").Rows(0).Item("linkcode") & "" <> "" Then
                If BGG.Tables("bb").Rows.Count = 0 Then
                    GoTo 11
                Else
                    ' Appending an empty string turns DBNull into empty text, so the comparisons
                    ' never throw. For example, linkcode X, APPID X, hdd 123 and serial 123 give
                    ' True, while serial 456 gives False and jumps to 11.
                    TLC = ds.Tables("bb").Rows(0).Item("linkcode") & "" = BGG.Tables("bb").Rows(0).Item("name1") & "" And ds.Tables("bb").Rows(0).Item("hdd") & "" = ServerNM & ""
                    If TLC = True Then
                    Else
                        GoTo 11
                    End If
                End If
            Else


                If BGG.Tables("bb").Rows.Count = 0 Then

                    ' The first binding stores the master row's client code as the local APPID.
                    TSql = "insert into Misc_Items (code,name1) values('APPID','" & ds.Tables("bb").Rows(0).Item("clientcode") & "')"
                    cmd.Connection = dCompany
                    cmd.CommandText = TSql
                    cmd.ExecuteNonQuery()

                    ' Writing linkcode and the serial to the remote row makes later runs take the
                    ' first branch, where they must match this machine's drive serial.
                    TSql = "update itaxmaster set linkcode = '" & ds.Tables("bb").Rows(0).Item("clientcode") & "',hdd = '" & ServerNM & "' where ClientCode='" & CC & "'  and CustID='" & CustID & "'"
                    cmd.Connection = Cnn
                    cmd.CommandText = TSql
                    cmd.ExecuteNonQuery()


                Else
                    GoTo 11
                End If
            End If


            BGG.Tables.Remove("bb")

            ' amt2=1 on the UID row records locally that the last check passed.
            TSql = "Update Misc_Items Set amt2=1 where Code='UID'"
            cmd.Connection = dCompany
            cmd.CommandText = TSql
            cmd.ExecuteNonQuery()

            ' DataPre builds the remote table prefix. For example, a code AB12 gives C_AB12_, so
            ' assessee rows go to C_AB12_assessee.
            DataPre = "C_" & CC & "_"
            ' StartSyn is the only signal Main reads to decide whether to launch the helpers and
            ' sync.
            StartSyn = True
        Else
11:
            ' This is reached when no master row matches, when the serial or link does not match,
            ' or when a remote row without a link meets an existing APPID. In each case amt2=0 is
            ' recorded and StartSyn stays False.
            TSql = "Update Misc_Items Set amt2=0 where Code='UID'"
            cmd.Connection = dCompany
            cmd.CommandText = TSql
            cmd.ExecuteNonQuery()

        End If
        ' Table bb exists on both paths at this point, because it was added for the lookup above.
        ds.Tables.Remove("bb")
        Exit Sub

    End Sub
    Public Sub Alter_Table()

    End Sub

    ''' <summary>
    ''' Runs a statement on the remote connection. Any exception is caught and ignored, so the
    ''' caller is not told whether the statement ran.
    ''' </summary>
    Public Sub ExecuteSQL(ByVal Qry As String)
        Try
            Dim db As New OdbcCommand(Qry, Cnn)
            db.ExecuteNonQuery()
            db.Dispose()

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' StartSyn is set only by ChkConditions and read by Main after that call.
    ''' </summary>
    Dim StartSyn As Boolean

    ''' <summary>
    ''' CC is the accepted app code. It is stamped into the ClientCode column of every remote row
    ''' and forms part of DataPre.
    ''' </summary>
    Private CC As String
    ''' <summary>
    ''' CustID comes from the local UID row and is stamped into the ClientID column of every remote
    ''' row, so remote deletes touch only this customer's rows.
    ''' </summary>
    Public CustID As Double

    ''' <summary>
    ''' Pushes pending local rows in a fixed order: assessee, CaseEnter, CaseProc, status items,
    ''' FILING items, Compu and HISTORY, then writes a SYNUP timestamp. For most tables each row is
    ''' handled as a remote delete by key, then a remote insert, then a local marker update. If a
    ''' run stops between the insert and the marker, the next run deletes and re-inserts the same
    ''' row instead of duplicating it.
    ''' </summary>
    Public Sub SyncRecords()
        ' Resume Next covers only the two default-filling updates, so an error in either of them
        ' does not stop the sync.
        On Error Resume Next

        Dim cmd As New OdbcCommand
        Dim Tsql As String
        Dim ds As New DataSet
        Dim dt As New DataTable


        Dim ds1 As New DataSet
        Dim dt1 As New DataTable

        Dim daOld As OdbcDataAdapter, daOld1 As OdbcDataAdapter, J As Double

        ' The assessee insert reads sex with no null check, so nulls are set to 1 first to give
        ' that conversion a value.
        Tsql = "update assessee set sex = 1 where sex is null"
        cmd.Connection = dCompany
        cmd.CommandText = Tsql
        cmd.ExecuteNonQuery()

        ' H_rebate nulls are also set to 1 before reading, so those rows are pushed as 1 rather
        ' than through the null-to-0 branch.
        Tsql = "update assessee set h_rebate = 1 where h_rebate is null"
        cmd.Connection = dCompany
        cmd.CommandText = Tsql
        cmd.ExecuteNonQuery()

        ' From here on any error jumps to label 100, which shows the failing SQL and ends the
        ' process. Rows already marked stay marked.
        On Error GoTo 100
        ' A row is pending while Syn is null or 0. The marker update below sets it to 1.
        Tsql = "Select *  from assessee Where Syn is Null or Syn=0"
        daOld = New OdbcDataAdapter(Tsql, dCompany)
        ds.Clear()
        ds.Tables.Add("b")
        ds.Tables("b").Rows.Clear()
        daOld.Fill(ds.Tables("b"))
        If ds.Tables("b").Rows.Count > 0 Then
            For J = 0 To ds.Tables("b").Rows.Count - 1

                ' Remote assessee rows are keyed by company number within this client. Val turns
                ' an empty or non-numeric company into 0.
                Tsql = "Delete from " & DataPre & "assessee where Company=" & Val(ds.Tables("b").Rows(J).Item("company") & "") & " and ClientCode='" & CC & "' and ClientID='" & CustID & "'"
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                ' Text columns are quoted as they are, with nulls becoming empty strings. Only
                ' comp_name below has its apostrophes stripped.
                Tsql = " INSERT INTO " & DataPre & "Assessee(ClientCode,ClientID,status,title,f_name,m_name,l_name,father,add_r1,add_r2,add_r3,add_r4,pin_r,add_o1,add_o2,add_o3,add_o4,pin_o,comm,tel_r1,tel_r2,tel_o1,tel_o2,fax, " & _
                           "email,mobile,sex,d_o_b,ward,ward_no,r_status,city_r,state_r,city_o,state_o,comp_name,name,name_status,pan,company,pass,flag,H_rebate,a_status,fileno,f_ayear,l_ayear,Ward_no1,NewType," & _
                           "UserName,Password,U_Group,Ver_PAN,TAN,Rem1,eMail2,Country_O,Country_R) VALUES( " & _
                           "'" & CC & "','" & CustID & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("status")), "", ds.Tables("b").Rows(J).Item("status") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("title")), "", ds.Tables("b").Rows(J).Item("title") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("f_name")), "", ds.Tables("b").Rows(J).Item("f_name") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("m_name")), "", ds.Tables("b").Rows(J).Item("m_name") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("l_name")), "", ds.Tables("b").Rows(J).Item("l_name") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("father")), "", ds.Tables("b").Rows(J).Item("father") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("add_r1")), "", ds.Tables("b").Rows(J).Item("add_r1") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("add_r2")), "", ds.Tables("b").Rows(J).Item("add_r2") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("add_r3")), "", ds.Tables("b").Rows(J).Item("add_r3") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("add_r4")), "", ds.Tables("b").Rows(J).Item("add_r4") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("pin_r")), "", ds.Tables("b").Rows(J).Item("pin_r") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("add_o1")), "", ds.Tables("b").Rows(J).Item("add_o1") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("add_o2")), "", ds.Tables("b").Rows(J).Item("add_o2") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("add_o3")), "", ds.Tables("b").Rows(J).Item("add_o3") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("add_o4")), "", ds.Tables("b").Rows(J).Item("add_o4") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("pin_o")), "", ds.Tables("b").Rows(J).Item("pin_o") & "") & "',"


                ' comm and flag become 0 or 1, with null as 0. Phone and mobile values go through
                ' Val, so 98-76 becomes 98 and an empty value becomes 0. Dates go through TempDDD.
                Tsql = Tsql & "" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("comm")) OrElse ds.Tables("b").Rows(J).Item("comm") = False, 0, 1) & "," & _
                              "" & Val(IIf(IsDBNull(ds.Tables("b").Rows(J).Item("tel_r1")), "", ds.Tables("b").Rows(J).Item("tel_r1") & "")) & "," & _
                              "" & Val(IIf(IsDBNull(ds.Tables("b").Rows(J).Item("tel_r2")), "", ds.Tables("b").Rows(J).Item("tel_r2") & "")) & "," & _
                              "" & Val(IIf(IsDBNull(ds.Tables("b").Rows(J).Item("tel_o1")), "", ds.Tables("b").Rows(J).Item("tel_o1") & "")) & "," & _
                              "" & Val(IIf(IsDBNull(ds.Tables("b").Rows(J).Item("tel_o2")), "", ds.Tables("b").Rows(J).Item("tel_o2") & "")) & "," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("fax")), "", ds.Tables("b").Rows(J).Item("fax") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("email")), "", ds.Tables("b").Rows(J).Item("email") & "") & "'," & _
                              "" & Val(IIf(IsDBNull(ds.Tables("b").Rows(J).Item("mobile")), "", ds.Tables("b").Rows(J).Item("mobile") & "")) & "," & _
                              "" & IIf(ds.Tables("b").Rows(J).Item("sex") = False, 0, 1) & "," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("d_o_b")), "", TempDDD(ds.Tables("b").Rows(J).Item("d_o_b"))) & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("ward")), "", ds.Tables("b").Rows(J).Item("ward") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("ward_no")), "", ds.Tables("b").Rows(J).Item("ward_no") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("r_status")), "", ds.Tables("b").Rows(J).Item("r_status") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("city_r")), "", ds.Tables("b").Rows(J).Item("city_r") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("state_r")), "", ds.Tables("b").Rows(J).Item("state_r") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("city_o")), "", ds.Tables("b").Rows(J).Item("city_o") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("state_o")), "", ds.Tables("b").Rows(J).Item("state_o") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("comp_name")), "", Replace(ds.Tables("b").Rows(J).Item("comp_name"), "'", "") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("name")), "", ds.Tables("b").Rows(J).Item("name") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("name_status")), "", ds.Tables("b").Rows(J).Item("name_status") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("pan")), "", ds.Tables("b").Rows(J).Item("pan") & "") & "'," & _
                              "" & Val(IIf(IsDBNull(ds.Tables("b").Rows(J).Item("company")), "", ds.Tables("b").Rows(J).Item("company") & "")) & "," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("pass")), "", ds.Tables("b").Rows(J).Item("pass") & "") & "'," & _
                              "" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("flag")) OrElse ds.Tables("b").Rows(J).Item("flag") = False, 0, 1) & "," & _
                              "" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("H_rebate")), 0, IIf(ds.Tables("b").Rows(J).Item("H_rebate") = False, 0, 1)) & "," & _
                              "" & Val(IIf(IsDBNull(ds.Tables("b").Rows(J).Item("a_status")), "", ds.Tables("b").Rows(J).Item("a_status") & "")) & "," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("fileno")), "", ds.Tables("b").Rows(J).Item("fileno") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("f_ayear")), "", ds.Tables("b").Rows(J).Item("f_ayear") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("l_ayear")), "", ds.Tables("b").Rows(J).Item("l_ayear") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("Ward_no1")), "", ds.Tables("b").Rows(J).Item("Ward_no1") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("NewType")), "", ds.Tables("b").Rows(J).Item("NewType") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("UserName")), "", ds.Tables("b").Rows(J).Item("UserName") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("Password")), "", ds.Tables("b").Rows(J).Item("Password") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("U_Group")), "", ds.Tables("b").Rows(J).Item("U_Group") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("Ver_PAN")), "", ds.Tables("b").Rows(J).Item("Ver_PAN") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("TAN")), "", ds.Tables("b").Rows(J).Item("TAN") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("Rem1")), "", ds.Tables("b").Rows(J).Item("Rem1") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("eMail2")), "", ds.Tables("b").Rows(J).Item("eMail2") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("Country_O")), "", ds.Tables("b").Rows(J).Item("Country_O") & "") & "'," & _
                              "'" & IIf(IsDBNull(ds.Tables("b").Rows(J).Item("Country_R")), "", ds.Tables("b").Rows(J).Item("Country_R") & "") & "')"


                ' The remote insert runs before the local marker, so a failure here leaves the row
                ' pending for the next run.
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                ' The marker matches on company only, so every local assessee row that shares this
                ' company number is marked at once.
                Tsql = "Update assessee Set SYN=1 where Company=" & ds.Tables("b").Rows(J).Item("company") & ""
                cmd.Connection = dCompany
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

            Next
        End If

        ' Case entries are read from the balance store and tracked by their own Syn column.
        Tsql = "Select *  from CaseEnter Where Syn is Null or Syn=0 "
        daOld = New OdbcDataAdapter(Tsql, dBalance)
        ds.Clear()
        ds.Tables.Add("bb")
        ds.Tables("bb").Rows.Clear()
        daOld.Fill(ds.Tables("bb"))
        If ds.Tables("bb").Rows.Count > 0 Then
            For J = 0 To ds.Tables("bb").Rows.Count - 1

                ' u_ID is numeric and written unquoted. Together with ClientCode and ClientID it
                ' identifies the remote row to replace.
                Tsql = "Delete from " & DataPre & "CaseEnter where U_ID=" & ds.Tables("bb").Rows(J).Item("u_ID") & "" & " and ClientCode='" & CC & "' and ClientID='" & CustID & "'"
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                ' TempDDD already returns an empty string for null, so both branches of the HDATE
                ' IIf give the same result. Locked becomes 1 only when it is non-null and True.
                Tsql = "Insert Into " & DataPre & "CaseEnter (ClientCode,ClientID,u_ID,C_ID,Name,AssYear,Ward,UnderSection,HDATE,HTIME,OffName,OffDesig,Fact,Locked,Ldate) VALUES ( " & _
                       "'" & CC & "','" & CustID & "'," & _
                       "" & IIf(IsDBNull(ds.Tables("bb").Rows(J).Item("u_ID")), "", ds.Tables("bb").Rows(J).Item("u_ID") & "") & "," & _
                       "" & IIf(IsDBNull(ds.Tables("bb").Rows(J).Item("C_ID")), "", ds.Tables("bb").Rows(J).Item("C_ID") & "") & "," & _
                       "'" & IIf(IsDBNull(ds.Tables("bb").Rows(J).Item("Name")), "", ds.Tables("bb").Rows(J).Item("Name") & "") & "'," & _
                       "'" & IIf(IsDBNull(ds.Tables("bb").Rows(J).Item("AssYear")), "", ds.Tables("bb").Rows(J).Item("AssYear") & "") & "'," & _
                       "'" & IIf(IsDBNull(ds.Tables("bb").Rows(J).Item("Ward")), "", ds.Tables("bb").Rows(J).Item("Ward") & "") & "'," & _
                       "'" & IIf(IsDBNull(ds.Tables("bb").Rows(J).Item("UnderSection")), "", ds.Tables("bb").Rows(J).Item("UnderSection") & "") & "'," & _
                       "'" & IIf(TempDDD(ds.Tables("bb").Rows(J).Item("HDATE")) = "", "", TempDDD(ds.Tables("bb").Rows(J).Item("HDATE"))) & "'," & _
                               "'" & IIf(IsDBNull(ds.Tables("bb").Rows(J).Item("HTIME")), "", ds.Tables("bb").Rows(J).Item("HTIME") & "") & "'," & _
                               "'" & IIf(IsDBNull(ds.Tables("bb").Rows(J).Item("OffName")), "", ds.Tables("bb").Rows(J).Item("OffName") & "") & "'," & _
                               "'" & IIf(IsDBNull(ds.Tables("bb").Rows(J).Item("OffDesig")), "", ds.Tables("bb").Rows(J).Item("OffDesig") & "") & "'," & _
                               "'" & IIf(IsDBNull(ds.Tables("bb").Rows(J).Item("Fact")), "", ds.Tables("bb").Rows(J).Item("Fact") & "") & "'," & _
                               "" & IIf(Not IsDBNull(ds.Tables("bb").Rows(J).Item("Locked")) AndAlso ds.Tables("bb").Rows(J).Item("Locked") = True, 1, 0) & "," & _
                               "'" & IIf(IsDBNull(ds.Tables("bb").Rows(J).Item("Ldate")), "", TempDDD(ds.Tables("bb").Rows(J).Item("Ldate"))) & "'" & _
                               ")"
                ' This is the same order as for assessee: remote insert first, then the local SYN
                ' marker keyed by u_ID.
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                Tsql = "Update CaseEnter Set SYN=1 where u_ID=" & ds.Tables("bb").Rows(J).Item("u_ID") & ""
                cmd.Connection = dBalance
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

            Next


            ' This runs once after the batch and clears remote hdate values earlier than the fixed
            ' cutoff across the whole prefixed table, not only the rows just inserted.
            Tsql = "Update " & DataPre & "CaseEnter Set hdate=null where hdate<'31-Jan-1950'"
            cmd.Connection = Cnn
            cmd.CommandText = Tsql
            cmd.ExecuteNonQuery()

            ' Ldate gets the same cutoff cleanup, also across the whole table.
            Tsql = "Update " & DataPre & "CaseEnter Set ldate=null where ldate<'31-Jan-1950'"
            cmd.Connection = Cnn
            cmd.CommandText = Tsql
            cmd.ExecuteNonQuery()
        End If
        ' The table is removed outside the If, so the name bb is free whether or not any rows were
        ' pending.
        ds.Tables.Remove("bb")

        ' Case proceedings are read from the balance store and replaced remotely by u_ID, like the
        ' case entries.
        Tsql = "Select *  from CaseProc Where Syn is Null or Syn=0 "
        daOld = New OdbcDataAdapter(Tsql, dBalance)
        ds.Clear()
        ds.Tables.Add("bbb")
        ds.Tables("bbb").Rows.Clear()
        daOld.Fill(ds.Tables("bbb"))
        If ds.Tables("bbb").Rows.Count > 0 Then
            For J = 0 To ds.Tables("bbb").Rows.Count - 1

                Tsql = "Delete from " & DataPre & "CaseProc where u_ID=" & ds.Tables("bbb").Rows(J).Item("u_ID") & "" & " and ClientCode='" & CC & "' and ClientID='" & CustID & "'"
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                ' Cdate and Ndate are formatted by TempDDD, while times are copied as text. L_id
                ' is written unquoted.
                Tsql = "Insert Into " & DataPre & "CaseProc (ClientCode,ClientID,u_ID,L_id,Cdate,Ctime,Ndate,NTIME,Proceding) Values (" & _
                   "'" & CC & "','" & CustID & "'," & _
                   "" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("u_ID")), "", ds.Tables("bbb").Rows(J).Item("u_ID") & "") & "," & _
                   "" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("L_id")), "", ds.Tables("bbb").Rows(J).Item("L_id") & "") & "," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("Cdate")), "", TempDDD(ds.Tables("bbb").Rows(J).Item("Cdate"))) & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("Ctime")), "", ds.Tables("bbb").Rows(J).Item("Ctime") & "") & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("Ndate")), "", TempDDD(ds.Tables("bbb").Rows(J).Item("Ndate"))) & "'," & _
                           "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("NTIME")), "", ds.Tables("bbb").Rows(J).Item("NTIME") & "") & "'," & _
                            "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("Proceding")), "", ds.Tables("bbb").Rows(J).Item("Proceding") & "") & "'" & _
                           ")"
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                Tsql = "Update CaseProc Set SYN=1 where u_ID=" & ds.Tables("bbb").Rows(J).Item("u_ID") & ""
                cmd.Connection = dBalance
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

            Next

            ' The same cutoff cleanup is applied to the cdate and ndate columns of the prefixed
            ' CaseProc table.
            Tsql = "Update " & DataPre & "Caseproc Set cdate=null where cdate<'31-Jan-1950'"
            cmd.Connection = Cnn
            cmd.CommandText = Tsql
            cmd.ExecuteNonQuery()

            Tsql = "Update " & DataPre & "Caseproc Set ndate=null where ndate<'31-Jan-1950'"
            cmd.Connection = Cnn
            cmd.CommandText = Tsql
            cmd.ExecuteNonQuery()
        End If
        ds.Tables.Remove("bbb")


        ' For misc_items, sno serves as the sync marker. Null or 0 means pending, and this step
        ' sets it to 1 for the fixed status type.
        Tsql = "Select *  from misc_items Where (sno is Null or sno=0) and (type = 'JALRIVIA_STAT1')"
        daOld = New OdbcDataAdapter(Tsql, dCompany)
        ds.Clear()
        ds.Tables.Add("bbb")
        ds.Tables("bbb").Rows.Clear()
        daOld.Fill(ds.Tables("bbb"))
        If ds.Tables("bbb").Rows.Count > 0 Then
            For J = 0 To ds.Tables("bbb").Rows.Count - 1

                ' Remote items are keyed by type and code within this client, so a changed local
                ' row replaces its earlier copy.
                Tsql = "Delete from " & DataPre & "misc_items_com where type = '" & ds.Tables("bbb").Rows(J).Item("type") & "' and code='" & ds.Tables("bbb").Rows(J).Item("code") & "' and ClientCode='" & CC & "' and ClientID='" & CustID & "'"
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                ' A null amt1 or amt2 is written as the quoted empty literal, not 0. Other text
                ' columns become empty strings.
                Tsql = "Insert Into " & DataPre & "misc_items_com (ClientCode,ClientID,na2,utn,code,type,name1,name2,amt1,amt2,name3,name4,name5,linking,add1,add2) Values (" & _
                   "'" & CC & "','" & CustID & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("na2")), "", ds.Tables("bbb").Rows(J).Item("na2") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("utn")), "", ds.Tables("bbb").Rows(J).Item("utn") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("code")), "", ds.Tables("bbb").Rows(J).Item("code") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("type")), "", ds.Tables("bbb").Rows(J).Item("type") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("name1")), "", ds.Tables("bbb").Rows(J).Item("name1") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("name2")), "", ds.Tables("bbb").Rows(J).Item("name2") & "") & "'," & _
                   "" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("amt1")), "''", ds.Tables("bbb").Rows(J).Item("amt1") & "") & "," & _
                   "" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("amt2")), "''", ds.Tables("bbb").Rows(J).Item("amt2") & "") & "," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("name3")), "", ds.Tables("bbb").Rows(J).Item("name3") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("name4")), "", ds.Tables("bbb").Rows(J).Item("name4") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("name5")), "", ds.Tables("bbb").Rows(J).Item("name5") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("linking")), "", ds.Tables("bbb").Rows(J).Item("linking") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("add1")), "", ds.Tables("bbb").Rows(J).Item("add1") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("add2")), "", ds.Tables("bbb").Rows(J).Item("add2") & "") & "'" & _
                   ")"
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                ' The local marker matches on code and type, the same pair used for the remote
                ' delete.
                Tsql = "Update misc_items Set sno=1 where code='" & ds.Tables("bbb").Rows(J).Item("code") & "' and type = '" & ds.Tables("bbb").Rows(J).Item("type") & "'"
                cmd.Connection = dCompany
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

            Next
        End If
        ds.Tables.Remove("bbb")

        ' FILING rows are included while sno is null, 0 or 1 and are marked 2 after the push. A
        ' row at 1 is therefore sent once more, and a row at 2 is skipped on later runs.
        Tsql = "Select *  from misc_items Where (sno is Null or sno=0 or sno=1) and (type = 'FILING') and left(code,1)='C' and date1 is not null"
        daOld = New OdbcDataAdapter(Tsql, dCompany)
        ds.Clear()
        ds.Tables.Add("bbb")
        ds.Tables("bbb").Rows.Clear()
        daOld.Fill(ds.Tables("bbb"))
        If ds.Tables("bbb").Rows.Count > 0 Then
            For J = 0 To ds.Tables("bbb").Rows.Count - 1

                Tsql = "Delete from " & DataPre & "misc_items_com where type = '" & ds.Tables("bbb").Rows(J).Item("type") & "' and code='" & ds.Tables("bbb").Rows(J).Item("code") & "' and ClientCode='" & CC & "' and ClientID='" & CustID & "'"
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                ' The date1 value is copied into na4 as text with a two-digit day, a two-digit
                ' month and a four-digit year. This differs from the three-letter month format
                ' used elsewhere.
                Tsql = "Insert Into " & DataPre & "misc_items_com (ClientCode,ClientID,na2,utn,code,type,name1,name2,amt1,amt2,name3,name4,name5,linking,add1,na4,add2) Values (" & _
                   "'" & CC & "','" & CustID & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("na2")), "", ds.Tables("bbb").Rows(J).Item("na2") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("utn")), "", ds.Tables("bbb").Rows(J).Item("utn") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("code")), "", ds.Tables("bbb").Rows(J).Item("code") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("type")), "", ds.Tables("bbb").Rows(J).Item("type") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("name1")), "", ds.Tables("bbb").Rows(J).Item("name1") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("name2")), "", ds.Tables("bbb").Rows(J).Item("name2") & "") & "'," & _
                   "" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("amt1")), "''", ds.Tables("bbb").Rows(J).Item("amt1") & "") & "," & _
                   "" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("amt2")), "''", ds.Tables("bbb").Rows(J).Item("amt2") & "") & "," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("name3")), "", ds.Tables("bbb").Rows(J).Item("name3") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("name4")), "", ds.Tables("bbb").Rows(J).Item("name4") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("name5")), "", ds.Tables("bbb").Rows(J).Item("name5") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("linking")), "", ds.Tables("bbb").Rows(J).Item("linking") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("add1")), "", ds.Tables("bbb").Rows(J).Item("add1") & "") & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("date1")), "", Format(ds.Tables("bbb").Rows(J).Item("date1"), "dd-MM-yyyy")) & "'," & _
                   "'" & IIf(IsDBNull(ds.Tables("bbb").Rows(J).Item("add2")), "", ds.Tables("bbb").Rows(J).Item("add2") & "") & "'" & _
                   ")"
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                ' The marker value 2 is what stops this query from selecting the row again.
                Tsql = "Update misc_items Set sno=2 where code='" & ds.Tables("bbb").Rows(J).Item("code") & "' and type = '" & ds.Tables("bbb").Rows(J).Item("type") & "'"
                cmd.Connection = dCompany
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

            Next
        End If
        ds.Tables.Remove("bbb")

        ' Computation rows come from the balance store and are keyed by code.
        Tsql = "Select *  from Compu Where Syn is Null or Syn=0 "
        daOld = New OdbcDataAdapter(Tsql, dBalance)
        ds.Clear()
        ds.Tables.Add("b1")
        ds.Tables("b1").Rows.Clear()
        daOld.Fill(ds.Tables("b1"))
        If ds.Tables("b1").Rows.Count > 0 Then
            For J = 0 To ds.Tables("b1").Rows.Count - 1

                Tsql = "Delete from " & DataPre & "Compu where code='" & ds.Tables("b1").Rows(J).Item("code") & "' and ClientCode='" & CC & "' and ClientID='" & CustID & "'"
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                ' Numeric nulls become 0 and a null code becomes '0'. mat1 and mat2 become 1 only
                ' when True.
                Tsql = "Insert Into " & DataPre & "Compu (ClientCode,ClientID,Code,salary,house,pgbp1,pgbp2,cap1,cap2,other,club,DED64,gross,ded6a,income,agri,tax,rebate,surcharge,taxpayable,relief,interest,dividend,taxpaid,net,mat1,mat2,advance,tds,self,TCS) Values (" & _
                        "'" & CC & "','" & CustID & "'," & _
                        "'" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("code")), "0", ds.Tables("b1").Rows(J).Item("code") & "") & "'," & _
                        "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("salary")), "0", ds.Tables("b1").Rows(J).Item("salary") & "") & "," & _
                        "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("house")), "0", ds.Tables("b1").Rows(J).Item("house") & "") & "," & _
                        "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("pgbp1")), "0", ds.Tables("b1").Rows(J).Item("pgbp1") & "") & "," & _
                        "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("pgbp2")), "0", ds.Tables("b1").Rows(J).Item("pgbp2") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("cap1")), "0", ds.Tables("b1").Rows(J).Item("cap1") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("cap2")), "0", ds.Tables("b1").Rows(J).Item("cap2") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("other")), "0", ds.Tables("b1").Rows(J).Item("other") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("club")), "0", ds.Tables("b1").Rows(J).Item("club") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("DED64")), "0", ds.Tables("b1").Rows(J).Item("DED64") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("gross")), "0", ds.Tables("b1").Rows(J).Item("gross") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("ded6a")), "0", ds.Tables("b1").Rows(J).Item("ded6a") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("income")), "0", ds.Tables("b1").Rows(J).Item("income") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("agri")), "0", ds.Tables("b1").Rows(J).Item("agri") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("tax")), "0", ds.Tables("b1").Rows(J).Item("tax") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("rebate")), "0", ds.Tables("b1").Rows(J).Item("rebate") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("surcharge")), "0", ds.Tables("b1").Rows(J).Item("surcharge") & "") & "," & _
                           "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("taxpayable")), "0", ds.Tables("b1").Rows(J).Item("taxpayable") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("relief")), "0", ds.Tables("b1").Rows(J).Item("relief") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("interest")), "0", ds.Tables("b1").Rows(J).Item("interest") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("dividend")), "0", ds.Tables("b1").Rows(J).Item("dividend") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("taxpaid")), "0", ds.Tables("b1").Rows(J).Item("taxpaid") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("net")), "0", ds.Tables("b1").Rows(J).Item("net") & "") & "," & _
                         "" & IIf(ds.Tables("b1").Rows(J).Item("mat1") = True, 1, 0) & "," & _
                         "" & IIf(ds.Tables("b1").Rows(J).Item("mat2") = True, 1, 0) & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("advance")), "0", ds.Tables("b1").Rows(J).Item("advance") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("tds")), "0", ds.Tables("b1").Rows(J).Item("tds") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("self")), "0", ds.Tables("b1").Rows(J).Item("self") & "") & "," & _
                         "" & IIf(IsDBNull(ds.Tables("b1").Rows(J).Item("TCS")), "0", ds.Tables("b1").Rows(J).Item("TCS") & "") & _
                              ")"
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                ' The local marker matches on code alone.
                Tsql = "Update Compu Set SYN=1 where  code='" & ds.Tables("b1").Rows(J).Item("code") & "' "
                cmd.Connection = dBalance
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()


            Next
        End If
        ds.Tables.Remove("b1")

        ' HISTORY rows use an existence check instead of delete-then-insert, so rows already on
        ' the remote side are never replaced.
        Tsql = "Select *  from Misc_Items Where type='HISTORY' and ( Syn is Null or Syn=0 ) "
        daOld = New OdbcDataAdapter(Tsql, dBalance)
        ds.Clear()
        ds.Tables.Add("b1b")
        ds.Tables("b1b").Rows.Clear()
        daOld.Fill(ds.Tables("b1b"))
        If ds.Tables("b1b").Rows.Count > 0 Then
            For J = 0 To ds.Tables("b1b").Rows.Count - 1

                ' The remote match uses name1, name2 and date1 within this client. date1 is
                ' formatted with a three-letter month to compare as text.
                Tsql = "select * from " & DataPre & "Misc_Items_Com where clientcode = '" & CC & "' and clientid = '" & CustID & "' and type = 'HISTORY' and name1 = '" & ds.Tables("b1b").Rows(J).Item("name1") & "' " & _
                            " and name2 = '" & ds.Tables("b1b").Rows(J).Item("name2") & "" & "' and date1 = '" & Format(ds.Tables("b1b").Rows(J).Item("date1"), "dd-MMM-yyyy") & "'"
                daOld1 = New OdbcDataAdapter(Tsql, Cnn)
                ds1.Clear()
                ds1.Tables.Add("bbb1")
                ds1.Tables("bbb1").Rows.Clear()
                daOld1.Fill(ds1.Tables("bbb1"))
                ' A local row is marked only when it is inserted. A row that already has a remote
                ' match stays pending and is checked again on each run.
                If ds1.Tables("bbb1").Rows.Count = 0 Then
                    Tsql = "Insert Into " & DataPre & "Misc_Items_Com (ClientCode,ClientID,type,date1,name1,name2,name3) Values (" & _
                       "'" & CC & "','" & CustID & "'," & _
                       "'" & IIf(IsDBNull(ds.Tables("b1b").Rows(J).Item("type")), "", ds.Tables("b1b").Rows(J).Item("type") & "") & "'," & _
                       "'" & IIf(IsDBNull(ds.Tables("b1b").Rows(J).Item("date1")), "", Format(ds.Tables("b1b").Rows(J).Item("date1"), "dd-MMM-yyyy") & "") & "'," & _
                       "'" & IIf(IsDBNull(ds.Tables("b1b").Rows(J).Item("name1")), "", ds.Tables("b1b").Rows(J).Item("name1") & "") & "'," & _
                       "'" & IIf(IsDBNull(ds.Tables("b1b").Rows(J).Item("name2")), "", ds.Tables("b1b").Rows(J).Item("name2") & "") & "'," & _
                       "'" & IIf(IsDBNull(ds.Tables("b1b").Rows(J).Item("name3")), "", ds.Tables("b1b").Rows(J).Item("name3") & "") & "'" & _
                       ")"
                    cmd.Connection = Cnn
                    cmd.CommandText = Tsql
                    cmd.ExecuteNonQuery()


                    ' The local marker matches on type, date1, name1, name2 and name3 together, so
                    ' all local rows with those values are marked.
                    Tsql = "Update Misc_Items Set SYN=1 where  type='" & ds.Tables("b1b").Rows(J).Item("Type") & "' and  date1='" & TempDDD(ds.Tables("b1b").Rows(J).Item("Date1")) & "' and name1='" & ds.Tables("b1b").Rows(J).Item("name1") & "'  and name2='" & ds.Tables("b1b").Rows(J).Item("name2") & "'  and name3='" & ds.Tables("b1b").Rows(J).Item("name3") & "'"
                    cmd.Connection = dBalance
                    cmd.CommandText = Tsql
                    cmd.ExecuteNonQuery()
                End If
                ' The inner table is removed on each iteration so that the next row can add bbb1
                ' again.
                ds1.Tables.Remove("bbb1")
            Next

            ds.Tables.Remove("b1b")
        End If

        ' Cnn is reopened only if it is closed, before the final timestamp writes.
        If Cnn.State = ConnectionState.Closed Then Cnn.Open()

        ' Deleting before inserting keeps at most one SYNUP row per client for this step.
        Tsql = "delete from " & DataPre & "misc_items_com where type = 'SYNUP' and ClientCode='" & CC & "' and ClientID='" & CustID & "'"
        cmd.Connection = Cnn
        cmd.CommandText = Tsql
        cmd.ExecuteNonQuery()

        ' The timestamp is computed and formatted on the remote server from its clock, shifted by
        ' a fixed number of minutes, and stored as text in name1.
        Tsql = "insert into " & DataPre & "misc_items_com (type,clientcode,clientid,name1) values ('SYNUP','" & CC & "','" & CustID & "',format(dateadd(minute,328,getdate()),'dd-MM-yyyy HH:mm tt'))"
        cmd.Connection = Cnn
        cmd.CommandText = Tsql
        cmd.ExecuteNonQuery()

        ' Exit Sub keeps the successful path from falling into the error label.
        Exit Sub
100:
        ' The message shows the error and the SQL text that failed. The process then ends without
        ' running ChkReturnReq.
        MsgBox("SYNC" & vbNewLine & Err.Description & vbNewLine & Tsql)
        End
    End Sub
    ''' <summary>
    ''' Returns an empty string for DBNull. Otherwise it formats the value as a two-digit day, an
    ''' abbreviated month name and a four-digit year, joined by hyphens, using the month names of
    ''' the current culture.
    ''' </summary>
    Private Function TempDDD(ByVal TempDD As Object) As String
        TempDDD = ""
        If Not IsDBNull(TempDD) Then TempDDD = Format(TempDD, "dd-MMM-yyyy")

    End Function

    ''' <summary>
    ''' Pulls remote requests into the local balance store. A ReqRC row qualifies when Return is set
    ''' and not yet received, or when Compu is set and not yet received. Each qualifying row becomes
    ''' a REQU row in the local Misc_Items, and then both received flags are set remotely so the row
    ''' is not fetched again.
    ''' </summary>
    Public Sub ChkReturnReq()
        Dim Tsql As String
        Dim cmd As New OdbcCommand
        Dim ds As New DataSet
        Dim dt As New DataTable

        Dim daOld As OdbcDataAdapter, J As Integer
        ' Return is bracketed because it is a reserved word in SQL Server.
        Tsql = "Select *  from " & DataPre & "ReqRC Where (([Return]=1) and (RecReturn is null or RecReturn=0)) or  ((Compu=1) and (RecCompu is Null or RecCompu=0))"
        daOld = New OdbcDataAdapter(Tsql, Cnn)
        ds.Clear()
        ds.Tables.Add("b")
        ds.Tables("b").Rows.Clear()
        daOld.Fill(ds.Tables("b"))
        If ds.Tables("b").Rows.Count > 0 Then
            For J = 0 To ds.Tables("b").Rows.Count - 1
                ' Code holds the customer code, Name1 the Return flag value, Name2 the request ID
                ' and Name3 the customer name.
                Tsql = "Insert into Misc_Items (Code,Type,Name1,Name2,Name3) VALUES ('" & ds.Tables("b").Rows(J).Item("CustCode") & "','REQU','" & ds.Tables("b").Rows(J).Item("Return") & "','" & ds.Tables("b").Rows(J).Item("ID") & "','" & ds.Tables("b").Rows(J).Item("CustName") & "')"
                cmd.Connection = dBalance
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

                ' Both received flags are set whichever condition matched, so each request is
                ' pulled exactly once, after its local insert has succeeded.
                Tsql = "Update " & DataPre & "ReqRC set RecReturn=1,RecCompu=1 where ID=" & ds.Tables("b").Rows(J).Item("ID") & ""
                cmd.Connection = Cnn
                cmd.CommandText = Tsql
                cmd.ExecuteNonQuery()

            Next
        End If

    End Sub
    ''' <summary>
    ''' Returns the volume serial number, as text, of the drive holding Glserver. ChkConditions
    ''' compares it with the remote hdd column to bind an installation to one machine.
    ''' </summary>
    Public Function FunSystem1()

        Dim GSerialNumber
        Dim objWMIService = CreateObject("Scripting.FileSystemObject", "")

        ' FileSystemObject is created by late binding. GetAbsolutePathName resolves a relative
        ' Glserver against the current folder, and GetDriveName reduces the path to its drive or
        ' share before GetDrive is called.
        Dim objSerial = objWMIService.GetDrive(objWMIService.GetDriveName(objWMIService.GetAbsolutePathName(Glserver)))

        ' SerialNumber can be negative, so Abs is applied first. Str adds a leading space for
        ' positive numbers, which Trim removes. For example, -123456 gives 123456.
        GSerialNumber = Trim(Str(Math.Abs(objSerial.SerialNumber)))

        ' The string is compared with the number 0 by implicit conversion, and a zero serial is
        ' replaced with a fixed fallback value.
        If GSerialNumber = 0 Then GSerialNumber = 1234567890
        FunSystem1 = GSerialNumber

    End Function
End Module
