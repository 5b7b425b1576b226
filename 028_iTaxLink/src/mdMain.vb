' Moves account balances from an accounting database into a tax database. main first opens the
' ODBC connections in a fixed order. The drive folder comes first, then the local iTaxAM.mdb, then
' the SQL Server link, and then the company, balance and tax databases, whose folder comes from
' the Main row. It then branches on the report mode in Glrep. The balance and profit-and-loss
' modes copy the accounts into a newly named work table and add temporary closing-stock and
' capital adjustments. They total linked balances per tax number into an XML file, store that file
' into the balance database, and then undo the adjustments. Every method shares the module-level
' connections, company fields and Temp_Account name, so the setup calls in main must finish before
' any processing method runs.
Imports System.Data.Odbc
Imports System.IO

Module mdMain

    ''' <summary>
    ''' Prefix of every delete statement built by StoreDataFromXML and StoreDataFromXML_IT, which
    ''' append " from ...". main sets the Access form "Delete * ". MDB_Connection2 switches it to
    ''' "Delete " when Settings.ini selects SQL, because SQL Server does not accept the asterisk.
    ''' </summary>
    Public GLDelS As String
    ''' <summary>
    ''' Filled by GetSvrName from AMServer.ini and read only by SQL_Connection when it builds its
    ''' connection string.
    ''' </summary>
    Private LoginNM As String
    Private LoginPwd As String
    ''' <summary>
    ''' Folder read from Drive.txt, always ending in a backslash. It holds iTaxAM.mdb, Temp.dsn and
    ''' the XML files that pass data between the two sides.
    ''' </summary>
    Public GlDrive As String
    ''' <summary>
    ''' Numeric value from the Main row that scopes imported data. It is matched as Am3 in
    ''' misc_items, amt2 in JALRIVIAGeneral and sno in fAssets, so rows with another value are left
    ''' alone.
    ''' </summary>
    Public SpInc As Double
    ''' <summary>
    ''' A_Bal values saved by Process_PL before it overwrites them, indexed by U_Capital row
    ''' position. UNDO_PL writes them back by the same index.
    ''' </summary>
    Private arr_cap() As Double
    ''' <summary>
    ''' Output table filled by GenerateXML_TABLE. Its two columns are added by CreateXSD_Tree.
    ''' </summary>
    Private rs_AM As New JALRIVIATable

    ''' <summary>
    ''' Hands the reader back through the ByRef argument. On failure it shows the message and query
    ''' text and leaves dReader as the caller passed it, so a caller that passes Nothing gets
    ''' Nothing back.
    ''' </summary>
    Public Sub ExecuteReader(Qry As String, ByRef dReader As OdbcDataReader, Cnn As OdbcConnection)
        Dim iCmd As New OdbcCommand(Qry, Cnn)
        Try
            dReader = iCmd.ExecuteReader
            iCmd.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & " < ExecuteReader() > " & vbCrLf & Qry)
        End Try
    End Sub
    ''' <summary>
    ''' Errors are shown with the failing statement and then swallowed, so the caller carries on
    ''' with its next statement either way.
    ''' </summary>
    Public Sub ExecuteSQL(Qry As String, Cnn As OdbcConnection)
        Try
            Dim iCmd As New OdbcCommand(Qry, Cnn)
            iCmd.ExecuteNonQuery()
            iCmd.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & " < ExecuteSQL() > " & vbCrLf & Qry)
        End Try
    End Sub
    ''' <summary>
    ''' Doubles each apostrophe so the value can sit inside a single-quoted SQL literal, e.g. it's
    ''' becomes it''s. Convert.ToString turns Nothing or DBNull into an empty string. Numeric values
    ''' in this module go through Val instead.
    ''' </summary>
    Private Function SqlStr(Value As Object) As String
        Return Convert.ToString(Value).Replace("'", "''")
    End Function
    ''' <summary>
    ''' Connections are created once and reused by every query. MDB_Connection opens CnnTemp,
    ''' SQL_Connection opens CnnSQL, MDB_Connection2 opens CnnComp, MDB_Connection3 opens CnnBal and
    ''' MDB_Connection4 opens CnnTax.
    ''' </summary>
    Public CnnTemp As New OdbcConnection
    Public CnnComp As New OdbcConnection
    Public CnnTax As New OdbcConnection
    Public CnnSQL As New OdbcConnection
    Public CnnBal As New OdbcConnection
    ''' <summary>
    ''' Glcode through Glstatus are filled by GetCompanyDetails from the Main table. Glrep picks the
    ''' branch in main, and GlServer is the folder MDB_Connection2–4 use for their Access files.
    ''' </summary>
    Public Glcode As String = ""
    Public Glrep As String = ""
    Public Glcompany As String = ""
    Public GlServer As String = ""
    Public GlClient As String = ""
    Public Glyear As String = ""
    Public Glstatus As String = ""
    Public GLMDATitle As String = "[AM Link]"
    ''' <summary>
    ''' Name of the work table made by Create_Temp_Account. Every work-table query concatenates this
    ''' name, so TEMP_Import must run before any of them.
    ''' </summary>
    Public Temp_Account As String = ""

    ''' <summary>
    ''' Opens CnnTemp on iTaxAM.mdb in GlDrive, so GetGlDrive must have run first. It returns True
    ''' only when this call opens the connection. An already-open connection or a failed open (after
    ''' the message) gives False, which makes main stop.
    ''' </summary>
    Private Function MDB_Connection() As Boolean
        Dim UP As String = ""
        Dim iCnn As OdbcConnection
        UP = "DBQ=" & GlDrive & "iTaxAM.mdb;DefaultDir=" & GlDrive & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & GlDrive & "Temp.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_MDB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"

        Try
            iCnn = CnnTemp
            iCnn.ConnectionString = UP
            If iCnn.State <> ConnectionState.Open Then
                iCnn.Open()
                Return True
            End If
        Catch ex As Exception
            MsgBox("[" & ex.ToString & "]" & vbCrLf & " Error in MDB Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Opens CnnComp. When the DBTYPE/DB setting in Settings.ini is "SQL" (any case), it uses SQL
    ''' Server with the server and login from the ini file and also switches GLDelS. Otherwise it
    ''' uses company.mdb under GlServer, which is only known after GetCompanyDetails.
    ''' </summary>
    Private Function MDB_Connection2() As Boolean
        Dim UP As String = ""
        Dim iCnn As OdbcConnection
        Dim iIniFile As New clsIniFile
        iIniFile.INIFileName = Application.StartupPath & "\Settings.ini"
        If UCase(iIniFile.GetValue("DBTYPE", "DB")) = "SQL" Then
            GLDelS = "Delete "
            UP = "Driver={SQL Server};server=" & iIniFile.GetValue("Server", "ServerNM") & ";app=Microsoft Data Access Components;database=" & "JALRIVIA_iTaxCompany" & ";uid=" & iIniFile.GetValue("Login", "LogName") & ";pwd=" & iIniFile.GetValue("Login", "LogPwd")
        Else
            UP = "DBQ=" & GlServer & "\company.mdb;DefaultDir=" & GlServer & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & GlServer & "\Temp.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_MDB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        End If
        Try
            iCnn = CnnComp
            iCnn.ConnectionString = UP
            If iCnn.State <> ConnectionState.Open Then
                iCnn.Open()
                Return True
            End If
        Catch ex As Exception
            MsgBox("[" & ex.ToString & "]" & vbCrLf & " Error in MDB Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Makes the same SQL-or-Access choice for CnnBal, using the balance database or balance.mdb
    ''' under GlServer. It leaves GLDelS alone and relies on MDB_Connection2 having read the same
    ''' setting.
    ''' </summary>
    Private Function MDB_Connection3() As Boolean
        Dim UP As String = ""
        Dim iCnn As OdbcConnection
        Dim iIniFile As New clsIniFile
        iIniFile.INIFileName = Application.StartupPath & "\Settings.ini"
        If UCase(iIniFile.GetValue("DBTYPE", "DB")) = "SQL" Then
            UP = "Driver={SQL Server};server=" & iIniFile.GetValue("Server", "ServerNM") & ";app=Microsoft Data Access Components;database=" & "JALRIVIA_iTaxBalance" & ";uid=" & iIniFile.GetValue("Login", "LogName") & ";pwd=" & iIniFile.GetValue("Login", "LogPwd")
        Else
            UP = "DBQ=" & GlServer & "\balance.mdb;DefaultDir=" & GlServer & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & GlServer & "\Temp1.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_MDB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        End If
        Try
            iCnn = CnnBal
            iCnn.ConnectionString = UP
            If iCnn.State <> ConnectionState.Open Then
                iCnn.Open()
                Return True
            End If
        Catch ex As Exception
            MsgBox("[" & ex.ToString & "]" & vbCrLf & " Error in MDB Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' CnnTax always points at tax.mdb under GlServer, whatever Settings.ini says.
    ''' </summary>
    Private Function MDB_Connection4() As Boolean
        Dim UP As String = ""
        Dim iCnn As OdbcConnection
        UP = "DBQ=" & GlServer & "\tax.mdb;DefaultDir=" & GlServer & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & GlServer & "\Temp1.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_MDB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        Try
            iCnn = CnnTax
            iCnn.ConnectionString = UP
            If iCnn.State <> ConnectionState.Open Then
                iCnn.Open()
                Return True
            End If
        Catch ex As Exception
            MsgBox("[" & ex.ToString & "]" & vbCrLf & " Error in MDB Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads the AM3 section of AMServer.ini. It stores the user name and password in the module
    ''' fields as a side effect and returns the server name, or "" if reading the file throws.
    ''' </summary>
    Private Function GetSvrName() As String
        Dim oIniFile As New clsIniFile
        Try
            oIniFile.INIFileName = Application.StartupPath & "\AMServer.ini"
            LoginNM = oIniFile.GetValue("AM3", "USER") : LoginPwd = oIniFile.GetValue("AM3", "PASS")
            Return oIniFile.GetValue("AM3", "SERVER")
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Connects CnnSQL to the accounting database. A blank server name becomes "(local)", meaning
    ''' the default instance on this machine. The login values are trimmed before use. Like the MDB
    ''' functions, it returns True only when this call opens the connection.
    ''' </summary>
    Public Function SQL_Connection() As Boolean
        Dim uPs As String = ""
        Dim SvrNM As String = GetSvrName()
        SvrNM = IIf(SvrNM = "", "(local)", SvrNM)
        Dim DBNM As String = "JALRIVIA_AM"
        If SvrNM <> "" Then
            uPs = "Driver={SQL Server};server=" & SvrNM & ";app=Microsoft Data Access Components;database=" & DBNM & ";uid=" & Trim(LoginNM) & ";pwd=" & Trim(LoginPwd)
            Try
                CnnSQL.ConnectionString = uPs
                If CnnSQL.State <> ConnectionState.Open Then
                    CnnSQL.Open()
                    Return True
                End If
            Catch ex As Exception
                MsgBox("[" & ex.Message & "]" & vbCrLf & " Error in SQL Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Looks for Drive.txt next to the executable. The loop overwrites GlDrive on each line, so the
    ''' last line wins. A missing file gives "C:\". An existing empty file leaves GlDrive as
    ''' Nothing, which the last line turns into "\".
    ''' </summary>
    Private Sub GetGlDrive()
        Dim FilName As String
        Dim fs As FileStream
        Dim s As StreamReader
        FilName = Application.StartupPath
        If Right$(FilName, 1) <> "\" Then FilName = FilName & "\"
        FilName = FilName & "Drive.txt"
        Dim fI As New FileInfo(FilName)
        If fI.Exists = True Then
            fs = New FileStream(FilName, FileMode.Open, FileAccess.Read)
            s = New StreamReader(fs)
            While s.Peek() > -1
                GlDrive = s.ReadLine
            End While
            s.Close()
        Else
            GlDrive = "C:\"
        End If
        If Right(GlDrive, 1) <> "\" Then GlDrive = GlDrive & "\"
    End Sub

    ''' <summary>
    ''' Reads Main through CnnTemp. Each row overwrites the fields, so the last row wins, and with
    ''' no rows the "" defaults stay. Appending "" turns DBNull into an empty string before Trim,
    ''' and Val makes SpInc 0 when the column is blank.
    ''' </summary>
    Private Sub GetCompanyDetails()
        Dim DR As OdbcDataReader = Nothing
        ExecuteReader("Select Glyear,Glcode,Glrep,Glcompany,GlServer,GlClient,Glstatus,SpInc from Main", DR, CnnTemp)
        Do While DR.Read()
            Glcode = Trim(DR.Item("Glcode") & "")
            Glrep = Trim(DR.Item("Glrep") & "")
            Glcompany = Trim(DR.Item("Glcompany") & "")
            GlServer = Trim(DR.Item("GlServer") & "")
            GlClient = Trim(DR.Item("GlClient") & "")
            Glstatus = Trim(DR.Item("Glstatus") & "")
            SpInc = Val(DR.Item("SpInc") & "")
            Glyear = Trim(DR.Item("Glyear") & "")
        Loop
        DR.Close()
        DR = Nothing
    End Sub

    ''' <summary>
    ''' True when the company database has an AMLNK row in misc_items whose name2 is this company
    ''' and whose Am3 equals SpInc. main opens frmAss instead of importing when this is False.
    ''' </summary>
    Public Function CheckLinking() As Boolean
        Dim rsT As New JALRIVIATable
        rsT.OpenTable("Select name1 from misc_items where Type='AMLNK' and name2='" & SqlStr(Trim(Glcompany)) & "' and Am3=" & Val(SpInc), CnnComp)
        If rsT.Rows.Count > 0 Then
            Return True
        End If
        rsT = Nothing
        Return False

    End Function


    ''' <summary>
    ''' Takes name1 from the first row of Qry (the AMLNK lookup) as c_id and finds the matching
    ''' assessment year on CnnSQL. For a Glyear shaped "AAAA-BB", "AAAA" is compared with Ass_Yr
    ''' characters 1–4 and Mid(Glyear, 6), i.e. "BB", with characters 8–9. It returns the trimmed
    ''' code, or "" when either lookup finds nothing.
    ''' </summary>
    Public Function GetAM_GLCode(Qry As String) As String
        Dim RST As New JALRIVIATable
        Dim RSTX As New JALRIVIATable
        RST.OpenTable(Qry, CnnComp)
        If RST.Rows.Count > 0 Then
            RSTX.OpenTable("Select code from U_Ass_Year where substring(Ass_Yr,1,4)='" & SqlStr(Mid(Glyear, 1, 4)) & "' and substring(Ass_Yr,8,2)='" & SqlStr(Mid(Glyear, 6)) & "' and T_Type='ASS_YEAR' and c_id=" & Val(RST.Value(0, "name1") & ""), CnnSQL)
            If RSTX.Rows.Count > 0 Then
                Return Trim(RSTX.Value(0, "code") & "")
            End If
        End If
        RST = Nothing : RSTX = Nothing
        Return ""
    End Function


    ''' <summary>
    ''' Fills a dataset named DBName with one table, TblName, from the query on CnnSQL and writes it
    ''' as XML. The Store* methods later read it back by that same table name.
    ''' </summary>
    Public Sub GenerateXML(DBName As String, TblName As String, Qry As String, FileName As String)
        Dim Ds As New DataSet(DBName)
        Dim DA As New OdbcDataAdapter(Qry, CnnSQL)
        DA.Fill(Ds, TblName)
        Ds.WriteXml(FileName)
    End Sub

    ''' <summary>
    ''' Returns the numeric value of column fldName for the one work-table account matching code,
    ''' A_ID and A_Type, or 0 when no row matches. fldName is both the selected column and the
    ''' lookup key into the result, so it must be a real column name.
    ''' </summary>
    Public Function GetBalances(fldName As String, AID As Double, AType As String, AMCode As String) As Double
        Dim RST As New JALRIVIATable
        RST.OpenTable("SELECT " & fldName & " from " & Temp_Account & " where code='" & SqlStr(Trim(AMCode)) & "' and T_Type='ACCOUNT' and A_ID=" & Val(AID) & " and A_Type='" & SqlStr(Trim(AType)) & "'", CnnSQL)
        If RST.Rows.Count > 0 Then
            Return Val(RST.Value(0, fldName) & "")
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Swaps in closing capital balances. For each U_Capital row of the code, it saves the current
    ''' A_Bal of the account named by P_aid and T_Type into arr_cap and then sets A_Bal to p_clbal.
    ''' Example: A_Bal 1200 and p_clbal 900 leave arr_cap(k)=1200, and the work table shows 900
    ''' until UNDO_PL runs.
    ''' </summary>
    Public Sub Process_PL(AMCode As String)
        Dim rst As New JALRIVIATable
        rst.OpenTable("SELECT * from U_Capital where code='" & SqlStr(Trim(AMCode)) & "' ", CnnSQL)
        If rst.Rows.Count > 0 Then
            flg_Cap = True
        End If
        If flg_Cap = False Then Exit Sub

        Dim TempBal As Double = 0
        rst.OpenTable("SELECT * from U_Capital where code='" & SqlStr(Trim(AMCode)) & "'", CnnSQL)
        If rst.Rows.Count = 0 Then Exit Sub
        ' arr_cap is reset to one slot and grown with Preserve on each pass, so after the loop it
        ' has exactly one entry per U_Capital row.
        ReDim arr_cap(0)
        For kk As Integer = 0 To rst.Rows.Count - 1
            ReDim Preserve arr_cap(kk)
            arr_cap(kk) = GetBalances("A_Bal", Trim(rst.Value(kk, "P_aid")), Trim(rst.Value(kk, "T_Type")), AMCode)
            ExecuteSQL("UPDATE " & Temp_Account & " SET  A_Bal =" & Val(rst.Value(kk, "p_clbal") & "") & " WHERE Code='" & SqlStr(Trim(AMCode)) & "' AND A_Type='" & SqlStr(Trim(rst.Value(kk, "T_Type") & "")) & "' AND A_ID = " & Val(rst.Value(kk, "p_aid") & ""), CnnSQL)
        Next

    End Sub

    ''' <summary>
    ''' Restores the balances Process_PL saved, matching them by position. The kk-th U_Capital row
    ''' here must be the same row Process_PL saw at kk, so this must follow Process_PL for the same
    ''' code in the same run.
    ''' </summary>
    Public Sub UNDO_PL(AMCode As String)
        Dim rst As New JALRIVIATable
        rst.OpenTable("SELECT * from U_Capital where code='" & SqlStr(Trim(AMCode)) & "'", CnnSQL)
        If rst.Rows.Count > 0 Then
            For kk As Integer = 0 To rst.Rows.Count - 1
                ExecuteSQL("UPDATE " & Temp_Account & " SET  A_Bal =" & Val(arr_cap(kk)) & " WHERE Code='" & SqlStr(Trim(AMCode)) & "' AND A_Type='" & SqlStr(Trim(rst.Value(kk, "T_Type") & "")) & "' AND A_ID = " & Val(rst.Value(kk, "p_aid") & ""), CnnSQL)
            Next
        End If
        rst = Nothing
    End Sub


    ''' <summary>
    ''' Next free id: the largest fldname among rows of the given T_Type, narrowed by cond (which
    ''' must start with " and"), plus one. Example: a max of 7 returns 8. It returns 1 when the
    ''' query yields no row.
    ''' </summary>
    Private Function GetMax(fldname As String, tblname As String, d_type As String, Optional cond As String = "") As Double
        Dim RST As New JALRIVIATable
        RST.OpenTable("SELECT max(" & fldname & ") as DMAX from " & tblname & " where T_Type='" & d_type & "'" & cond, CnnSQL)
        If RST.Rows.Count > 0 Then
            Return Val(RST.Value(0, "DMAX")) + 1
        End If
        Return 1
    End Function


    ''' <summary>
    ''' Adds one child account per closing-stock item under the account named by the TRANSFER_CL row
    ''' in u_misc. M_Id is that account's A_Id and M_F1 its A_Type. It leaves without changes when
    ''' there are no closing-stock items, no transfer row, or no such account in the work table.
    ''' </summary>
    Public Sub ProcessPL_ClosingAcc_Inv(AMCode As String)
        Dim RST As New JALRIVIATable
        Dim RST_Det As JALRIVIATable, RST_Det1 As JALRIVIATable
        Dim DexpYear As Double = 0, tKey As String = ""
        Dim lngMax As Double = 0, Tport As String = ""
        RST.OpenTable("SELECT * FROM U_MDAGENERAL WHERE Code='" & SqlStr(Trim(AMCode)) & "' AND t_Type='CLOSINGSTOCK' order by G_TEXT1 ; ", CnnSQL)
        If RST.Rows.Count <= 0 Then RST.Dispose() : Exit Sub

        RST_Det1 = New JALRIVIATable()
        RST_Det = New JALRIVIATable()

        lngMax = 0 : DexpYear = 0 : tKey = ""
        RST_Det1.OpenTable("SELECT M_Id,M_F1 FROM u_misc WHERE Code ='" & SqlStr(Trim(AMCode)) & "' AND T_Type='TRANSFER_CL' ", CnnSQL)
        If RST_Det1.Rows.Count > 0 Then
            Tport = Trim(RST_Det1.Value(0, "M_F1") & "")

            '------- Closing stock in profit loss
            RST.OpenTable("SELECT a_key from " & Temp_Account & " where code='" & SqlStr(AMCode) & "' and a_type='" & SqlStr(Tport) & "' and A_Id=" & Val(RST_Det1.Value(0, "M_Id") & "") & "", CnnSQL)
            If RST.Rows.Count > 0 Then
                ' Clears the parent's a_exp before the children are added. It is set back to 1
                ' further down only when there is exactly one item.
                ExecuteSQL("UPDATE " & Temp_Account & " set a_exp=0 where code='" & SqlStr(AMCode) & "' and a_type='" & SqlStr(Tport) & "' and A_Id=" & Val(RST_Det1.Value(0, "M_Id") & "") & "", CnnSQL)

                ' ISNULL makes the next child order 1 when the parent has no children yet.
                ' Otherwise it is the highest a_order under the parent key plus one. DexpYear
                ' serves both as A_Order and, minus one, as the last segment of each child key.
                RST_Det.OpenTable("SELECT  IsNull(max(a_order)+1,1) As rMax from " & Temp_Account & " where code='" & SqlStr(AMCode) & "' and a_type='" & SqlStr(Tport) & "' and a_pkey='" & SqlStr(RST.Value(0, "a_key").ToString.Trim) & "'", CnnSQL)
                If RST_Det.Rows.Count > 0 Then
                    DexpYear = Val(RST_Det.Value(0, "rMax") & "")
                End If
                RST_Det.Clear()

                tKey = RST.Value(0, "a_key").ToString.Trim
                If Val(DexpYear) = 0 Then Exit Sub
                RST_Det.OpenTable("SELECT * FROM U_MDAGENERAL WHERE Code='" & SqlStr(Trim(AMCode)) & "' AND t_Type='CLOSINGSTOCK' order by G_TEXT1 ; ", CnnSQL)
                If RST_Det.Rows.Count > 0 Then

                    ' Removes INV children left by an earlier run. Those are inserted with A_Group
                    ' 0, so rerunning replaces them instead of duplicating them.
                    ExecuteSQL("DELETE from " & Temp_Account & " where a_tempcode = 'INV' and a_group=0 and code='" & SqlStr(AMCode) & "' and a_type='" & SqlStr(Tport) & "' and a_pkey='" & SqlStr(tKey) & "'", CnnSQL)

                    ' Worked example: parent key "2.1" with existing max order 2 gives DexpYear 3.
                    ' The first item gets key "2.1.2" and order 3, the second "2.1.3" and order 4.
                    ' Each row also gets a fresh A_ID from GetMax within the Tport type.
                    For jj As Integer = 0 To RST_Det.Rows.Count - 1
                        lngMax = GetMax("A_ID", "" & Temp_Account & "", "ACCOUNT", " and A_Type='" & SqlStr(Tport) & "'")

                        ' Column order matters here. The values after A_Desc are A_Bal=g_num3,
                        ' A_pBal=g_num4, and A_Deb and A_pDeb both 1. In the key, DexpYear - 1 is
                        ' evaluated before the string concatenation.
                        ExecuteSQL("INSERT INTO " & Temp_Account & "(code,a_tempcode,T_type,A_Id,A_Name,A_pKey,A_Key,A_Path,A_Exp,A_Group,A_Desc,A_Bal,A_pBal,A_Deb,A_pDeb,A_Type,A_Order,A_ImportName,a_format,A_MERGE) values('" & SqlStr(AMCode) & "','INV','ACCOUNT'," & lngMax & ",'" & SqlStr(Trim(RST_Det.Value(jj, "g_text1") & "")) & "','" & SqlStr(tKey) & "','" & SqlStr(tKey) & "." & DexpYear - 1 & "','',0,0,''," & Val(RST_Det.Value(jj, "g_num3") & "") & "," & Val(RST_Det.Value(jj, "g_num4") & "") & ",1,1,'" & SqlStr(Tport) & "'," & DexpYear & ",'',0,0)", CnnSQL)
                        DexpYear = DexpYear + 1
                    Next
                    If RST_Det.Rows.Count = 1 Then
                        ExecuteSQL("UPDATE " & Temp_Account & " set a_exp=1 where code='" & SqlStr(AMCode) & "' and a_type='" & SqlStr(Tport) & "' and A_Id=" & Val(RST_Det1.Value(0, "M_Id") & "") & "", CnnSQL)
                    End If
                End If

            End If
        End If

        RST.Dispose()
        RST_Det.Dispose()
        RST_Det1.Dispose()
    End Sub

    ''' <summary>
    ''' Removes the children ProcessPL_ClosingAcc_Inv added. It locates the same parent through the
    ''' TRANSFER_CL row, then deletes INV rows with A_Group 0 under that parent key whose name
    ''' matches each closing-stock item.
    ''' </summary>
    Public Sub UndoPL_ClosingAcc_Inv(AMCode As String)
        Dim RST As New JALRIVIATable
        Dim RST_Det As JALRIVIATable, RST_Det1 As JALRIVIATable
        Dim tPort As String = "", Tkey As String = ""
        RST.OpenTable("SELECT * FROM U_MDAGENERAL WHERE Code='" & SqlStr(Trim(AMCode)) & "' AND t_Type='CLOSINGSTOCK' order by G_TEXT1 ; ", CnnSQL)
        If RST.Rows.Count <= 0 Then RST.Dispose() : Exit Sub

        RST_Det = New JALRIVIATable()
        RST_Det1 = New JALRIVIATable()

        Tkey = ""
        RST_Det1.OpenTable("SELECT M_Id,M_F1 FROM u_misc WHERE Code ='" & SqlStr(Trim(AMCode)) & "' AND T_Type='TRANSFER_CL' ", CnnSQL)
        If RST_Det1.Rows.Count > 0 Then
            tPort = Trim(RST_Det1.Value(0, "M_F1") & "")

            RST.OpenTable("SELECT a_key from " & Temp_Account & " where code='" & SqlStr(AMCode) & "' and a_type='" & SqlStr(tPort) & "' and A_Id=" & Val(RST_Det1.Value(0, "M_Id") & "") & "", CnnSQL)
            If RST.Rows.Count > 0 Then
                RST_Det.OpenTable("SELECT * FROM U_MDAGENERAL WHERE Code='" & SqlStr(Trim(AMCode)) & "' AND t_Type='CLOSINGSTOCK' order by G_TEXT1 ; ", CnnSQL)
                If RST_Det.Rows.Count > 0 Then
                    For kk As Integer = 0 To RST_Det.Rows.Count - 1
                        ExecuteSQL("DELETE from " & Temp_Account & " where a_tempcode = 'INV' and a_group=0 and code='" & SqlStr(AMCode) & "' and a_type='" & SqlStr(tPort) & "' and a_pkey='" & SqlStr(RST.Value(0, "a_key").ToString.Trim) & "' and a_name='" & SqlStr(RST_Det.Value(kk, "G_TEXT1").ToString.Trim) & "'", CnnSQL)
                    Next
                End If
            End If
        End If

        RST.Dispose()
        RST_Det.Dispose()
        RST_Det1.Dispose()
    End Sub

    ''' <summary>
    ''' Rebuilds a "Closing Stock" group under the Income account with A_Id 1. It deletes any
    ''' existing group with that name, together with that group's ungrouped children. It then
    ''' inserts a new group at the next order and adds its children: one summed row when S_CL is
    ''' set, otherwise one row per item.
    ''' </summary>
    Public Sub ProcessPL_ClosingAcc(AMCode As String)
        Dim RST As New JALRIVIATable
        Dim RST_Det As JALRIVIATable, RST_Det1 As JALRIVIATable, RST_Det2 As JALRIVIATable
        Dim DexpYear As Double = 0, tKey As String = ""
        Dim lngMax As Double = 0, lnginvcode As String = ""
        RST.OpenTable("SELECT * FROM U_MDAGENERAL WHERE Code='" & SqlStr(Trim(AMCode)) & "' AND t_Type='CLOSINGSTOCK' order by G_TEXT1 ; ", CnnSQL)
        If RST.Rows.Count <= 0 Then RST.Dispose() : Exit Sub

        RST_Det1 = New JALRIVIATable()
        RST_Det2 = New JALRIVIATable()
        RST_Det = New JALRIVIATable()
        Dim sclp As Boolean = False
        ' S_CL from U_Setting decides between a summed child and per-item children. When no
        ' setting row exists, sclp stays False and items are listed one by one.
        RST_Det2.OpenTable("SELECT S_CL from U_Setting where code='" & SqlStr(AMCode) & "'", CnnSQL)
        If RST_Det2.Rows.Count > 0 Then
            sclp = RST_Det2.Value(0, "S_CL")
        End If
        RST_Det2.Dispose()

        lngMax = 0 : DexpYear = 0 : tKey = "" : lnginvcode = ""
        RST.OpenTable("SELECT a_key from " & Temp_Account & " where code='" & SqlStr(AMCode) & "' and a_type='Income' and A_Id=1", CnnSQL)
        If RST.Rows.Count > 0 Then
            ' A_ID for the new group row, taken as the next free id among Income accounts.
            lngMax = GetMax("A_ID", "" & Temp_Account & "", "ACCOUNT", " and A_Type='Income' ")

            RST_Det.OpenTable("SELECT  IsNull(max(a_order)+1,1) As rMax from " & Temp_Account & " where code='" & SqlStr(AMCode) & "' and a_type='Income' and a_pkey='" & SqlStr(RST.Value(0, "a_key").ToString.Trim) & "'", CnnSQL)
            If RST_Det.Rows.Count > 0 Then
                DexpYear = Val(RST_Det.Value(0, "rMax") & "")
            End If
            RST_Det.Clear()

            ' Worked example: root key "4" with max child order 6 gives DexpYear 7, so tKey is
            ' "4.6". The group row is inserted with that key and A_Order 7.
            tKey = RST.Value(0, "a_key").ToString.Trim & "." & DexpYear - 1
            If Val(DexpYear) = 0 Then Exit Sub

            ' The old group's key is kept in lnginvcode before the group is deleted, so its
            ' children (whose a_pkey is that key) can be deleted further down.
            RST_Det1.OpenTable("SELECT a_key from " & Temp_Account & " where code='" & SqlStr(AMCode) & "' and a_type='Income' and a_name='Closing Stock' and a_pkey='" & SqlStr(RST.Value(0, "a_key").ToString.Trim) & "'", CnnSQL)
            If RST_Det1.Rows.Count > 0 Then
                lnginvcode = RST_Det1.Value(0, "a_key").ToString.Trim
                ExecuteSQL("DELETE from " & Temp_Account & " where code='" & SqlStr(AMCode) & "' and a_type='Income' and a_name='Closing Stock' and a_pkey='" & SqlStr(RST.Value(0, "a_key").ToString.Trim) & "'", CnnSQL)
            End If
            RST_Det1.Clear()
            ' The group row gets A_Group 1, and A_Exp 0 when summarised or 1 when items are
            ' listed. Its balances are zero because the totals sit on the children.
            ExecuteSQL("INSERT INTO " & Temp_Account & "(code,T_type,A_Id,A_Name,A_pKey,A_Key,A_Path,A_Exp,A_Group,A_Desc,A_Bal,A_pBal,A_Deb,A_pDeb,A_Type,A_Order,A_ImportName,a_format,A_MERGE) values" & "('" & SqlStr(AMCode) & "','ACCOUNT'," & lngMax & ",'" & "Closing Stock" & "','" & SqlStr(RST.Value(0, "a_key").ToString.Trim) & "','" & SqlStr(tKey) & "','" & "" & "'," & IIf(sclp, "0", "1") & "," & "1" & ",'" & "" & "',0,0,0,0,'Income'," & DexpYear & ",'" & "" & "',0,0)", CnnSQL)
            If sclp Then
                ' The aggregate returns one row, with sums aliased as the item columns and the
                ' name "Closing Stock", so the loop below inserts a single child.
                RST_Det.OpenTable("SELECT sum(g_num3) as g_num3,sum(g_num4) as g_num4,'Closing Stock' as g_text1 FROM U_MDAGENERAL WHERE Code='" & SqlStr(Trim(AMCode)) & "' AND t_Type='CLOSINGSTOCK' order by G_TEXT1 ; ", CnnSQL)
            Else
                RST_Det.OpenTable("SELECT * FROM U_MDAGENERAL WHERE Code='" & SqlStr(Trim(AMCode)) & "' AND t_Type='CLOSINGSTOCK' order by G_TEXT1 ; ", CnnSQL)
            End If
            If RST_Det.Rows.Count > 0 Then
                If lnginvcode.Trim <> "" Then
                    ExecuteSQL("DELETE from " & Temp_Account & " where a_group=0 and code='" & SqlStr(AMCode) & "' and a_type='Income' and a_pkey='" & SqlStr(lnginvcode) & "'", CnnSQL)
                End If

                ' Children are keyed tKey.jj with jj starting at 0 and ordered jj+1. With tKey
                ' "4.6" they are "4.6.0" at order 1, "4.6.1" at order 2, and so on. Each gets
                ' A_Bal=g_num3, A_pBal=g_num4 and A_Deb 0.
                For jj As Integer = 0 To RST_Det.Rows.Count - 1
                    lngMax = GetMax("A_ID", "" & Temp_Account & "", "ACCOUNT", " and A_Type='Income'")
                    ExecuteSQL("INSERT INTO " & Temp_Account & "(code,T_type,A_Id,A_Name,A_pKey,A_Key,A_Path,A_Exp,A_Group,A_Desc,A_Bal,A_pBal,A_Deb,A_pDeb,A_Type,A_Order,A_ImportName,a_format,A_MERGE) values('" _
                               & SqlStr(AMCode) & "','ACCOUNT'," & lngMax & ",'" _
                               & SqlStr(Trim(RST_Det.Value(jj, "g_text1") & "")) & "','" _
                               & SqlStr(tKey) & "','" _
                               & SqlStr(tKey) & "." & jj & "','',0,0,''," _
                               & Val(RST_Det.Value(jj, "g_num3") & "") & "," _
                               & Val(RST_Det.Value(jj, "g_num4") & "") & "," _
                               & "0" & "," _
                               & "0" & ",'" _
                               & "Income" & "'," _
                               & jj + 1 & ",'" _
                               & "" & "',0,0)", CnnSQL)
                Next
            End If
        End If
        RST_Det1.Dispose()
        RST_Det.Dispose()
        RST.Dispose()


    End Sub

    ''' <summary>
    ''' Removes the group ProcessPL_ClosingAcc added under the Income root and then, using that
    ''' group's key, its ungrouped children. It does nothing when the code has no closing-stock
    ''' items.
    ''' </summary>
    Public Sub UndoPL_ClosingAcc(AMCode As String)
        Dim RST As New JALRIVIATable
        Dim RST_Det1 As JALRIVIATable
        Dim lngmax As String = ""
        RST.OpenTable("SELECT * FROM U_MDAGENERAL WHERE Code='" & SqlStr(Trim(AMCode)) & "' AND t_Type='CLOSINGSTOCK' order by G_TEXT1 ; ", CnnSQL)
        If RST.Rows.Count <= 0 Then RST.Dispose() : Exit Sub

        RST_Det1 = New JALRIVIATable()
        lngmax = ""
        RST.OpenTable("SELECT a_key from " & Temp_Account & " where code='" & SqlStr(AMCode) & "' and a_type='Income' and A_Id=1", CnnSQL)
        If RST.Rows.Count > 0 Then
            RST_Det1.OpenTable("SELECT a_key from " & Temp_Account & " where code='" & SqlStr(AMCode) & "' and a_type='Income' and a_name='Closing Stock' and a_pkey='" & SqlStr(RST.Value(0, "a_key").ToString.Trim) & "'", CnnSQL)
            If RST_Det1.Rows.Count > 0 Then
                lngmax = RST_Det1.Value(0, "a_key").ToString.Trim
                ExecuteSQL("DELETE from " & Temp_Account & " where code='" & SqlStr(AMCode) & "' and a_type='Income' and a_name='Closing Stock' and a_pkey='" & SqlStr(RST.Value(0, "a_key").ToString.Trim) & "'", CnnSQL)
                If lngmax.Trim <> "" Then
                    ExecuteSQL("DELETE from " & Temp_Account & " where a_group=0 and code='" & SqlStr(AMCode) & "' and a_type='Income' and a_pkey='" & SqlStr(lngmax) & "'", CnnSQL)
                End If
            End If
            RST_Det1.Clear()
        End If
        RST.Dispose()
    End Sub



    ''' <summary>
    ''' Replaces the rows for this code, type and SpInc in JALRIVIAGeneral with the rows from the
    ''' XML file. BAL maps to NEWBAL, PL to NEWPL, and anything else to NEWTA.
    ''' </summary>
    Public Sub StoreDataFromXML(FileName As String, DBName As String, TblName As String, DType As String)
        Dim Ds As New DataSet
        Dim Dt As DataTable
        Dim tType As String
        If DType = "BAL" Then
            tType = "NEWBAL"
        ElseIf DType = "PL" Then
            tType = "NEWPL"
        Else
            tType = "NEWTA"
        End If
        Ds.ReadXml(FileName)

        If Ds.Tables.Count > 0 Then
            ' TblName must match the table name inside the file: "A3CD" for files from
            ' GenerateXML, "iTAxLink" for files from GenerateXML_TABLE. DataTable.WriteXml wraps
            ' the latter in a DocumentElement root.
            Dt = Ds.Tables(TblName)
            ' The delete is narrowed by code, type and amt2=SpInc, so other import types and
            ' scopes stay untouched.
            ExecuteSQL(GLDelS & " from JALRIVIAGeneral where code='" & SqlStr(Glcode) & "' and type='" & SqlStr(Trim(tType)) & "' and  amt2=" & Val(SpInc), CnnBal)
            For x As Integer = 0 To Dt.Rows.Count - 1
                ' Each row stores the tax value text in name8, the tax number in amt1, SpInc in
                ' amt2 and Glstatus in name7, with amt10 set to 0.
                ExecuteSQL("INSERT into JALRIVIAGeneral(code,type,name8,amt1,amt2,name7,amt10) values('" & SqlStr(Trim(Glcode)) & "','" & SqlStr(Trim(tType)) & "','" & SqlStr(Dt.Rows(x).Item("iTaxValue")) & "'," & Val(Dt.Rows(x).Item("iTaxNo")) & "," & Val(SpInc) & ",'" & SqlStr(Glstatus) & "',0)", CnnBal)
            Next
            Dim RST As JALRIVIATable
            Do
                RST = New JALRIVIATable
                RST.OpenTable("SELECT * from JALRIVIAGeneral where amt2=" & Val(SpInc) & " and code='" & SqlStr(Trim(Glcode)) & "' and type='" & SqlStr(Trim(tType)) & "'", CnnBal)
                If RST.Rows.Count > 0 Then
                    Exit Do
                Else
                    Exit Do
                End If
            Loop
        Else
            MsgBox("No Data to Import.", MsgBoxStyle.Information, GLMDATitle & ":- Information")
        End If
    End Sub

    ''' <summary>
    ''' Replaces the fAssets rows of type 'P' for this code and SpInc with one row per asset in the
    ''' XML file. clsSave takes each column name with ready SQL literal text, so strings are quoted
    ''' here and numbers pass through Val.
    ''' </summary>
    Public Sub StoreDataFromXML_IT(FileName As String, DBName As String, TblName As String)
        Dim Ds As New DataSet
        Dim Dt As DataTable
        Dim FSales As Double = 0.0, FDep As Double = 0.0, DDate As String = ""
        Ds.ReadXml(FileName)
        Dim CA As New clsSave
        If Ds.Tables.Count > 0 Then
            Dt = Ds.Tables(TblName)
            ExecuteSQL(GLDelS & " from fAssets where code='" & SqlStr(Glcode) & "' and type='P' and  sno=" & Val(SpInc), CnnBal)
            For x As Integer = 0 To Dt.Rows.Count - 1
                CA.TableName = "fAssets" : CA.AddNew()
                CA.Fields("Code", "'" & SqlStr(Trim(Glcode)) & "'")
                CA.Fields("type", "'P'")
                CA.Fields("sno", "" & Val(SpInc) & "")
                CA.Fields("f_name", "'" & SqlStr(Dt.Rows(x).Item("f_name")) & "'")
                CA.Fields("f_opbal", "" & Val(Dt.Rows(x).Item("f_opbal")) & "")
                CA.Fields("f_pur1", "" & Val(Dt.Rows(x).Item("f_pur1")) & "")
                CA.Fields("f_pur2", "" & Val(Dt.Rows(x).Item("f_pur2")) & "")
                CA.Fields("f_sales", "" & Val(Dt.Rows(x).Item("f_sales")) & "")
                CA.Fields("F_Dep", "" & Val(Dt.Rows(x).Item("f_dep")) & "")
                CA.Fields("f_clbal", "" & Val(Dt.Rows(x).Item("f_clbal")) & "")
                CA.Fields("f_deprate", "" & Val(Dt.Rows(x).Item("f_deprate")) & "")
                CA.Fields("f_sales1", "" & Val(Dt.Rows(x).Item("F_Sales1")) & "")
                CA.Fields("f_sales2", "" & Val(Dt.Rows(x).Item("F_Sales2")) & "")
                CA.Fields("f_dep1", "" & Val(Dt.Rows(x).Item("F_Dep1")) & "")
                CA.Fields("f_dep2", "" & Val(Dt.Rows(x).Item("F_Dep2")) & "")
                CA.Fields("f_add1", "" & Val(Dt.Rows(x).Item("F_Add1")) & "")
                CA.Fields("f_add2", "" & Val(Dt.Rows(x).Item("F_Add2")) & "")
                ' Any nonzero F_Block value is stored as 1 and zero stays 0.
                CA.Fields("f_block", "" & IIf(Val(Dt.Rows(x).Item("F_Block")) = 0, 0, 1) & "")
                CA.Save(CnnBal)
                ' A block asset (F_Block exactly 1) also writes a Sec50 row to capital1. amt1 is
                ' opbal+pur1+pur2, amt2 the sales, and amt3 the sales minus amt1. Example:
                ' 100+20+30=150 and sales 200 give amt3=50. The delete runs for each such asset,
                ' so after the loop only the last block asset's row remains.
                If Val(Dt.Rows(x).Item("F_Block")) = 1 Then
                    ExecuteSQL(GLDelS & " from capital1 where code='" & SqlStr(Glcode) & "' and type='Sec50'", CnnComp)
                    FSales = Val(Dt.Rows(x).Item("f_opbal")) + Val(Dt.Rows(x).Item("f_pur1")) + Val(Dt.Rows(x).Item("f_pur2"))
                    FDep = Val(Dt.Rows(x).Item("f_sales")) - Val(FSales)
                    ' The day and month are fixed by the literal, and the year is the first four
                    ' characters of Glyear.
                    DDate = "31/03/" & Mid(Glyear, 1, 4)
                    CA.TableName = "capital1" : CA.AddNew()
                    CA.Fields("Code", "'" & SqlStr(Trim(Glcode)) & "'")
                    CA.Fields("type", "'Sec50'")
                    CA.Fields("name1", "'" & SqlStr(Dt.Rows(x).Item("f_name")) & "'")
                    CA.Fields("amt2", "" & Val(Dt.Rows(x).Item("f_sales")) & "")
                    CA.Fields("amt1", "" & Val(FSales) & "")
                    CA.Fields("amt3", "" & Val(FDep) & "")
                    CA.Fields("date1", "'" & SqlStr(Trim(DDate)) & "'")
                    CA.Save(CnnComp)
                End If
            Next
            Dim RST As JALRIVIATable
            Do
                RST = New JALRIVIATable
                RST.OpenTable("SELECT * from fAssets where sno=" & Val(SpInc) & " and code='" & SqlStr(Trim(Glcode)) & "' and type='P'", CnnBal)
                If RST.Rows.Count > 0 Then
                    Exit Do
                Else
                    Exit Do
                End If
            Loop
        Else
            MsgBox("No Data to Import.", MsgBoxStyle.Information, GLMDATitle & ":- Information")
        End If
    End Sub

    ''' <summary>
    ''' Returns a signed balance. For Assets and Expenditure, a_deb=1 keeps A_Bal positive and any
    ''' other flag negates it. Every other type works the other way round. Example: a Liabilities
    ''' account with a_deb=1 and A_Bal 500 returns -500. No matching row returns 0.
    ''' </summary>
    Public Function GetBalances_AM(AMcode As String, AID As Double, AType As String) As Double
        Dim RST As New JALRIVIATable
        RST.OpenTable("SELECT a_bal,a_pbal,a_deb from " & Temp_Account & " where code='" & SqlStr(Trim(AMcode)) & "' and T_Type='ACCOUNT' and a_id=" & Val(AID) & " and a_type='" & SqlStr(Trim(AType)) & "'", CnnSQL)
        If RST.Rows.Count > 0 Then
            If AType = "Assets" Or AType = "Expenditure" Then
                If RST.Value(0, "a_deb") = 1 Then
                    Return Val(RST.Value(0, "A_Bal"))
                Else
                    Return Val(RST.Value(0, "A_Bal")) * -1
                End If
            Else
                If RST.Value(0, "a_deb") = 1 Then
                    Return Val(RST.Value(0, "A_Bal")) * -1
                Else
                    Return Val(RST.Value(0, "A_Bal"))
                End If
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Totals gross, depreciation and net over U_ComAssets for the code and returns them as
    ''' "gross#dep#net", e.g. "1000#200#800". It returns "" when there is no row or all three totals
    ''' are zero.
    ''' </summary>
    Private Function Process_FA(AMCOde As String) As String
        Dim RSTx As New JALRIVIATable, DbPart As String = ""
        DbPart = " sum(f_gross) As fGross, sum(f_dep) As fDep, sum(f_net) As fNet, sum(f_pgross) As fpGross, sum(f_pdep) As fpDep, sum(f_pnet) As fPNet  "
        RSTx.OpenTable("SELECT " & DbPart & " FROM U_ComAssets WHERE Code='" & SqlStr(Trim(AMCOde)) & "'", CnnSQL)
        If RSTx.Rows.Count > 0 Then
            If Val(RSTx.Value(0, "fGross") & "") = 0 And Val(RSTx.Value(0, "fDep") & "") = 0 And Val(RSTx.Value(0, "fNet") & "") = 0 Then
                Return ""
            End If
            Return Val(RSTx.Value(0, "fGross") & "") & "#" & Val(RSTx.Value(0, "fDep") & "") & "#" & Val(RSTx.Value(0, "fNet") & "")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Adds the two Double columns to rs_AM. A second call would add duplicate column names, which
    ''' DataColumnCollection rejects. In main, GenerateXML_TABLE runs at most once per run.
    ''' </summary>
    Public Sub CreateXSD_Tree()
        rs_AM.Columns.Add("iTaxNo", Type.GetType("System.Double"))
        rs_AM.Columns.Add("iTaxValue", Type.GetType("System.Double"))

    End Sub

    ''' <summary>
    ''' For each slno returned by Qry, sets A_Used=1 on every work-table account linked to it
    ''' through U_AMLink. Check_AMAccount counts accounts whose a_used is NULL, so this must run
    ''' first. Qry is then reused for the join query.
    ''' </summary>
    Public Sub UpDateAccounts(Qry As String, AMCode As String)
        Dim RST As New JALRIVIATable
        Dim RSTx As New JALRIVIATable
        RST.OpenTable(Qry, CnnSQL)
        If RST.Rows.Count > 0 Then
            For kk As Integer = 0 To RST.Rows.Count - 1
                Qry = "SELECT U_AMLink.A_ID, U_AMLink.A_Type," & Temp_Account & ".A_Deb,dbo." & Temp_Account & ".A_Bal, dbo." & Temp_Account & ".A_pBal FROM " & Temp_Account & " INNER JOIN U_AMLink ON " & Temp_Account & ".A_Id = U_AMLink.A_ID and " & Temp_Account & ".A_type = U_AMLink.A_type where " & Temp_Account & ".T_Type='ACCOUNT' and slno=" & Val(RST.Value(kk, "slno") & "") & " and U_AMLink.code='" & SqlStr(Trim(AMCode)) & "' and " & Temp_Account & ".code='" & SqlStr(Trim(AMCode)) & "'"
                RSTx.OpenTable(Qry, CnnSQL)
                For i As Integer = 0 To RSTx.Rows.Count - 1
                    ExecuteSQL("UPDATE " & Temp_Account & " set A_Used=1 where T_Type='ACCOUNT' and a_id=" & Val(RSTx.Value(i, "A_ID") & "") & " and a_type='" & SqlStr(Trim(RSTx.Value(i, "A_type") & "")) & "' and code='" & SqlStr(Trim(AMCode)) & "'", CnnSQL)
                Next
            Next
        End If
        RST = Nothing
    End Sub

    ''' <summary>
    ''' True when no account of the chosen family has a nonzero balance while also being ungrouped,
    ''' unmerged and unmarked by UpDateAccounts. In other words, every posting balance maps to a tax
    ''' number. "1" selects balance-sheet types and "2" income and expenditure, the only values main
    ''' passes.
    ''' </summary>
    Public Function Check_AMAccount(AMCode As String, Atype As String) As Boolean
        Dim StrWhere As String = "", RSTX As New JALRIVIATable
        If Atype = "1" Then
            StrWhere = " (A_Type='Assets' or A_Type='Liabilities') "
        ElseIf Atype = "2" Then
            StrWhere = " (A_Type='Income' or A_Type='Expenditure') "
        End If
        RSTX.OpenTable("SELECT count(*) as aCount from " & Temp_Account & " where " & StrWhere & " and code='" & SqlStr(Trim(AMCode)) & "' and T_Type='ACCOUNT' and a_bal<>0 and a_group=0 and a_merge=0 and a_used IS NULL", CnnSQL)
        If RSTX.Rows.Count > 0 Then
            If Val(RSTX.Value(0, "aCount") & "") > 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds rs_AM with one row per tax number (slno) and writes it to FileName. For each slno, it
    ''' sums the linked work-table balances separately for debit and credit accounts. Example:
    ''' Assets debits 1000 and 300 with a credit of 200 give 1100, stored as "1100.00".
    ''' </summary>
    Public Sub GenerateXML_TABLE(DBName As String, TblName As String, Qry As String, FileName As String, AMCode As String)
        CreateXSD_Tree()
        Dim RST As New JALRIVIATable, RSTx As New JALRIVIATable
        Dim Ra() As String, Dr As DataRow, ts As String
        Dim amL As Double = 0.0, amR As Double = 0.0, PandL As Double
        RST.OpenTable(Qry, CnnSQL)
        If RST.Rows.Count > 0 Then
            For kk As Integer = 0 To RST.Rows.Count - 1
                Qry = "SELECT U_AMLink.A_ID, U_AMLink.A_Type," & Temp_Account & ".A_Deb,dbo." & Temp_Account & ".A_Bal, dbo." & Temp_Account & ".A_pBal FROM " & Temp_Account & " INNER JOIN U_AMLink ON " & Temp_Account & ".A_Id = U_AMLink.A_ID and " & Temp_Account & ".A_type = U_AMLink.A_type where " & Temp_Account & ".T_Type='ACCOUNT' and slno=" & Val(RST.Value(kk, "slno") & "") & " and U_AMLink.code='" & SqlStr(Trim(AMCode)) & "' and " & Temp_Account & ".code='" & SqlStr(Trim(AMCode)) & "'"
                RSTx.OpenTable(Qry, CnnSQL)
                If RSTx.Rows.Count > 0 Then
                    amL = 0 : amR = 0
                    For i As Integer = 0 To RSTx.Rows.Count - 1
                        If RSTx.Value(i, "A_Deb") = 1 Then
                            amL = amL + Val(RSTx.Value(i, "a_bal") & "")
                        Else
                            amR = amR + Val(RSTx.Value(i, "a_bal") & "")
                        End If
                    Next
                    ' The sign rule comes from the first linked row's type only. Debit-natured
                    ' types take debits minus credits, and Liabilities and Income take credits
                    ' minus debits.
                    If Trim(RSTx.Value(0, "a_type") & "") = "Assets" Or Trim(RSTx.Value(0, "a_type") & "") = "Expenditure" Then
                        PandL = amL - amR
                    ElseIf Trim(RSTx.Value(0, "a_type") & "") = "Liabilities" Or Trim(RSTx.Value(0, "a_type") & "") = "Income" Then
                        PandL = amR - amL
                    End If
                End If
                ' Number 109 is expanded into 110, 112 and 111. With fixed-asset totals these get
                ' gross, net and depreciation. Without them, 110 and 112 both get the computed
                ' balance and 111 gets 0.
                If Val(RST.Value(kk, "slno") & "") <> 109 Then
                    Dr = rs_AM.NewRow()
                    Dr("iTaxNo") = Val(RST.Value(kk, "slno") & "")
                    Dr("iTaxValue") = Format(Val(PandL), "###0.00")
                    rs_AM.Rows.Add(Dr)
                Else
                    ts = Process_FA(AMCode)
                    If ts = "" Then
                        Dr = rs_AM.NewRow()
                        Dr("iTaxNo") = 110
                        Dr("iTaxValue") = Format(Val(PandL), "###0.00")
                        rs_AM.Rows.Add(Dr)
                        Dr = rs_AM.NewRow()
                        Dr("iTaxNo") = 112
                        Dr("iTaxValue") = Format(Val(PandL), "###0.00")
                        rs_AM.Rows.Add(Dr)
                        Dr = rs_AM.NewRow()
                        Dr("iTaxNo") = 111
                        Dr("iTaxValue") = 0
                        rs_AM.Rows.Add(Dr)
                    Else
                        Ra = Split(ts, "#")
                        Dr = rs_AM.NewRow()
                        Dr("iTaxNo") = 110
                        Dr("iTaxValue") = Format(Val(Ra(0)), "###0.00")
                        rs_AM.Rows.Add(Dr)
                        Dr = rs_AM.NewRow()
                        Dr("iTaxNo") = 112
                        Dr("iTaxValue") = Format(Val(Ra(2)), "###0.00")
                        rs_AM.Rows.Add(Dr)
                        Dr = rs_AM.NewRow()
                        Dr("iTaxNo") = 111
                        Dr("iTaxValue") = Format(Val(Ra(1)), "###0.00")
                        rs_AM.Rows.Add(Dr)
                    End If
                End If
                ' Reset so that an slno with no linked accounts writes 0 instead of the previous
                ' slno's total.
                PandL = 0
            Next
        End If
        RST = Nothing : RSTx = Nothing
        ' This table name is the element name StoreDataFromXML later looks up in the file.
        rs_AM.TableName = "iTAxLink"
        rs_AM.WriteXml(FileName)
    End Sub

    ''' <summary>
    ''' Set True by Process_PL when capital rows exist for the code.
    ''' </summary>
    Public flg_Cap As Boolean = False

    ''' <summary>
    ''' The order is required. GetGlDrive supplies the folder for MDB_Connection, GetCompanyDetails
    ''' reads through CnnTemp, and its GlServer value is needed by MDB_Connection2–4. Any connection
    ''' that does not open ends the run.
    ''' </summary>
    Public Sub main()
        GLDelS = "Delete * "
        GetGlDrive()
        If Not MDB_Connection() Then Exit Sub
        If Not SQL_Connection() Then Exit Sub
        GetCompanyDetails()
        If Not MDB_Connection2() Then Exit Sub
        If Not MDB_Connection3() Then Exit Sub
        If Not MDB_Connection4() Then Exit Sub

        ' AMLNK opens frmAss directly. TAXA copies U_a3cd entries, BAL maps balance-sheet
        ' accounts, and PL maps income and expenditure. An unlinked company opens frmAss, and any
        ' other Glrep value does nothing.
        Select Case UCase(Glrep)

            Case "AMLNK"
                frmAss.ShowDialog()

            Case "TAXA"
                Dim QryS As String = ""
                If CheckLinking() Then
                    QryS = "Select name1 from misc_items where Type='AMLNK' and name2='" & SqlStr(Trim(Glcompany)) & "' and Am3=" & Val(SpInc)
                    Dim GLAMCode As String = GetAM_GLCode(QryS)
                    If GLAMCode <> "" Then
                        QryS = "Select iTaxNo,iTaxValue from U_a3cd where iTaxNo<>0 and code='" & SqlStr(Trim(GLAMCode)) & "'"
                        ' The exchange file is GlDrive + "TAXA" + Glcode + ".xml". It is written,
                        ' read back into the balance database and then deleted.
                        GenerateXML("JALRIVIA_iTAX", "A3CD", QryS, GlDrive & "TAXA" & Glcode & ".xml")
                        MsgBox("Press OK")
                        StoreDataFromXML(GlDrive & "TAXA" & Glcode & ".xml", "JALRIVIA_iTAX", "A3CD", "TA")
                        Dim DReader As New FileInfo(GlDrive & "TAXA" & Glcode & ".xml")
                        DReader.Delete()
                    Else
                        MsgBox("No Data to Import.", MsgBoxStyle.Information, GLMDATitle & ":- Information")
                    End If
                Else
                    frmAss.ShowDialog()
                End If

            Case "BAL"
                Dim GLAMCode As String
                If CheckLinking() Then
                    Dim QryS As String = "Select name1 from misc_items where Type='AMLNK' and name2='" & SqlStr(Trim(Glcompany)) & "' and Am3=" & Val(SpInc)
                    GLAMCode = GetAM_GLCode(QryS)
                    ' The work table and the used-account marks are set up before GLAMCode is
                    ' checked. The temporary closing-stock and capital changes are then applied
                    ' and, after the import, undone in the reverse order of applying them.
                    TEMP_Import(GLAMCode)
                    QryS = "Select distinct slno from U_AMLink where (A_Type='Assets' or A_Type='Liabilities') and code='" & SqlStr(Trim(GLAMCode)) & "'"
                    UpDateAccounts(QryS, GLAMCode)

                    If GLAMCode <> "" Then
                        ProcessPL_ClosingAcc(GLAMCode)
                        ProcessPL_ClosingAcc_Inv(GLAMCode)
                        Process_PL(GLAMCode)

                        If Check_AMAccount(GLAMCode, "1") = False Then
                            ' Answering No ends the run before the export and before the undo
                            ' calls, so the work table keeps the adjustments made just above.
                            If MsgBox("Some Accounts are not linked with ZALVERIX Structure." & vbCrLf & "Please check in Audit Manager 3." & vbCrLf & "Are you still want to continue?", MsgBoxStyle.YesNo, GLMDATitle & ":- Information") = MsgBoxResult.No Then Exit Sub
                        End If

                        QryS = "Select distinct slno from U_AMLink where (A_Type='Assets' or A_Type='Liabilities') and code='" & SqlStr(Trim(GLAMCode)) & "'"
                        GenerateXML_TABLE("JALRIVIA_iTAX", "A3CD", QryS, GlDrive & "BAL" & Glcode & ".xml", GLAMCode)
                        MsgBox("Press OK")
                        StoreDataFromXML(GlDrive & "BAL" & Glcode & ".xml", "DocumentElement", "iTAxLink", "BAL")
                        Dim DReader As New FileInfo(GlDrive & "BAL" & Glcode & ".xml")
                        DReader.Delete()

                        UNDO_PL(GLAMCode)
                        UndoPL_ClosingAcc_Inv(GLAMCode)
                        UndoPL_ClosingAcc(GLAMCode)

                    Else
                        MsgBox("No Data to Import.", MsgBoxStyle.Information, GLMDATitle & ":- Information")
                    End If
                Else
                    frmAss.ShowDialog()
                End If

            Case "PL"
                Dim GLAMCode As String
                If CheckLinking() Then
                    Dim QryS As String = "Select name1 from misc_items where Type='AMLNK' and name2='" & SqlStr(Trim(Glcompany)) & "' and Am3=" & Val(SpInc)
                    GLAMCode = GetAM_GLCode(QryS)
                    TEMP_Import(GLAMCode)
                    QryS = "Select distinct slno from U_AMLink where (A_Type='Income' or A_Type='Expenditure') and code='" & SqlStr(Trim(GLAMCode)) & "'"

                    ' Only the Income closing-stock group is added in this mode. It is added
                    ' before the used-account marking, so the new rows exist when UpDateAccounts
                    ' runs.
                    ProcessPL_ClosingAcc(GLAMCode)
                    UpDateAccounts(QryS, GLAMCode)

                    If GLAMCode <> "" Then
                        QryS = "Select distinct slno from U_AMLink where (A_Type='Expenditure' or A_Type='Income') and code='" & SqlStr(Trim(GLAMCode)) & "'"
                        GenerateXML_TABLE("JALRIVIA_iTAX", "A3CD", QryS, GlDrive & "PL" & Glcode & ".xml", GLAMCode)
                        MsgBox("Press OK")
                        StoreDataFromXML(GlDrive & "PL" & Glcode & ".xml", "DocumentElement", "iTAxLink", "PL")
                        Dim DReader As New FileInfo(GlDrive & "PL" & Glcode & ".xml")
                        DReader.Delete()

                        ' Here the link check runs after the import has already been stored.
                        ' Answering No only skips the fixed-asset export below and the
                        ' closing-stock undo.
                        If Check_AMAccount(GLAMCode, "2") = False Then
                            If MsgBox("Some Accounts are not linked with ZALVERIX Structure." & vbCrLf & "Please check in Audit Manager 3." & vbCrLf & "Are you still want to continue?", MsgBoxStyle.YesNo, GLMDATitle & ":- Information") = MsgBoxResult.No Then Exit Sub
                        End If
                        ' Only income-tax assets (t_type 'I') with a nonzero depreciation rate are
                        ' exported to fAssets.
                        QryS = "Select f_name,f_opbal,f_pur1,f_pur2,f_sales,F_Dep,f_clbal,f_deprate,descrptn,f_sales1,f_sales2,f_dep1,f_dep2,f_add1,f_add2,f_block from U_fassets_IT where code='" & SqlStr(Trim(GLAMCode)) & "' and t_type = 'I' and f_deprate <> 0"
                        GenerateXML("JALRIVIA_iTAX", "IT_iTAX", QryS, GlDrive & "IT" & Glcode & ".xml")
                        StoreDataFromXML_IT(GlDrive & "IT" & Glcode & ".xml", "JALRIVIA_iTAX", "IT_iTAX")
                        Dim DReader_IT As New FileInfo(GlDrive & "IT" & Glcode & ".xml")
                        DReader_IT.Delete()

                    Else
                        MsgBox("No Data to Import.", MsgBoxStyle.Information, GLMDATitle & ":- Information")
                    End If

                    ' Runs whether or not a code was found, removing the Closing Stock group added
                    ' above.
                    UndoPL_ClosingAcc(GLAMCode)
                Else
                    frmAss.ShowDialog()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Same as the two-argument ExecuteSQL but always on CnnSQL, and any error is swallowed without
    ''' a message.
    ''' </summary>
    Public Sub ExecuteSQL(Qry As String)
        Try
            Dim iCmd As New OdbcCommand(Qry, CnnSQL)
            iCmd.ExecuteNonQuery()
            iCmd.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first user-table name in the sequence TEMP, TEMP1, TEMP2, … that is not in
    ''' sysobjects. It copies the U_Account rows for the code into that table with SELECT INTO and
    ''' records the name in Temp_Account.
    ''' </summary>
    Public Sub Create_Temp_Account(TempCode As String)
        Dim TempFormData As String = "TEMP"
        Dim TempCNT As Double = 0
        Dim RST As New JALRIVIATable
        Do
            RST.OpenTable("Select Name from sysobjects where name='" & TempFormData & "' and xtype='U'", CnnSQL)
            If RST.Rows.Count > 0 Then
                TempCNT += 1 : TempFormData = "TEMP" & TempCNT
            Else
                Exit Do
            End If

        Loop
        ' The IF NOT EXISTS guard repeats the name check in the same batch, so SELECT INTO only
        ' runs while the name is still free.
        Dim TempQry As String = "IF NOT EXISTS (SELECT * from sysobjects where name='" & TempFormData & "' and xtype='U') "

        ExecuteSQL(TempQry & " Select * INTO " & TempFormData & " from U_Account where code='" & SqlStr(TempCode) & "'")
        Temp_Account = TempFormData
    End Sub

    ''' <summary>
    ''' Creates the work table for the code. main calls it before any method that reads
    ''' Temp_Account.
    ''' </summary>
    Public Sub TEMP_Import(NewCode As String)
        Create_Temp_Account(NewCode)
    End Sub

    ''' <summary>
    ''' Reorders a day-month-year string into year-month-day joined by "-". It accepts ".", "/" or
    ''' "-" as separators, e.g. "12/34/5678" becomes "5678-34-12". Parts are not padded, "" returns
    ''' "", and the input needs two separators.
    ''' </summary>
    Public Function VallavexDate(rDate As String) As String
        If rDate = "" Then Return ""
        rDate = Replace(Replace(rDate, ".", "-"), "/", "-")
        Dim FromDay As String, FromMonth As String
        Dim FromPos As Integer = InStr(1, rDate, "-")
        Dim FromPos1 As Integer = InStr(FromPos + 1, rDate, "-")
        FromDay = Mid(rDate, 1, FromPos - 1)
        FromMonth = Mid(rDate, FromPos + 1, FromPos1 - FromPos - 1)
        Dim FromYear As String = Mid(rDate, FromPos1 + 1)
        rDate = FromYear & "-" & FromMonth & "-" & FromDay
        Return rDate
    End Function

End Module
