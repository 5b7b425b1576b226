Imports System.Data.Odbc


Module ModMain
    Dim TPan As Integer
    Public Tempuse10PANArr() As String
    Public Tempuse10PAN As String
    Public TempUse As Double = 0
    Dim ProcCaptcha As Boolean = False
    Dim TempTime As String
    Public TempTime1 As Date = Now
    Public GLx As Integer = 424
    Public GLy As Integer = 330
    Public GLDrive As String = "C:"
    Public GLUserVer As Double = 0
    Public FontH As String = ""
    Public FontD As String = ""
    Public FontF As String = ""
    Dim N_Year As String
    Dim N_AckNo As String
    Dim N_AckDate As String
    Dim N_ZALVERIXStatus As String
    Dim N_ITRVStatus As String
    Dim N_Name As String
    Dim N_ZALVERIXRectNo As String
    Dim N_ZALVERIXRectDate As String
    Dim N_ITRNO As String

    Public GLFirmNoType As String
    Public GLPrnSD As String ' For Printer Setup
    Public GLDated As Boolean = False ' Not Used
    Public GLBlock As Boolean = False ' UnBlock the Menu items
    Public GlVertType As String = "1"
    Public FTyp As Byte
    Public GLVer As Double
    Public GLCompany As String
    Public GlCode, GlpCode, GlStatus As String
    Public GLId, GLAssId As Double
    Public GL1, GL2, GL3, GL4, GL5, GL6 As String
    Public GLSt_Date, GLEd_Date As Date
    Public GLAss_Yr, GLDbName As String
    Public GLSvrName, GLSvrPath As String
    Public LoginNM As String
    Public LoginPwd As String
    Public GblStatus As Char = "Y" ' Used as Status Char between "Assessee" & "Assessment"
    Public GlToBy As Boolean = False
    Public GLYear As String
    Public GLFType As Boolean
    Public Temp_Account As String
    Public TempItem As New ListBox '  Used as String Inbox for sorting Levels of Advanced Acoounts
    Public TempItem2 As New ListBox
    Public CnnSQL As New OdbcConnection() ' Server Connection
    Public CnnMDB As New OdbcConnection() ' Normal Connection
    Public CnnHelp As New OdbcConnection() ' For Accessing Help file
    Public GlPackage As Boolean
    Public GlMasCode As Boolean = False
    Public GlDatabase As String
    Public GluserID As String
    Public GlPassWD As String
    Public GLSameGroup As Boolean = False
    Public GLSch As Boolean = False
    Public GLTitle As String = "An JALRIVIA Software"
    Public GLHelp As String = ""
    Public GLMDATitle As String = "[Audit Manager]"
    Public GLPreYr As Boolean = True ' Used to Show the Transctions of Previous Year also
    Public GlComma As Boolean = True
    Public GlDecimal As Boolean = True
    Public GLDrCr As Boolean = False
    Public count As Integer = 1
    Public GLFSch As Boolean = False
    Public Glserver As String = ""
    Dim StartSyn As Boolean
    Dim CustID As Double
    Public Cnn As New OdbcConnection()
    Public dCompany As New OdbcConnection()
    Public dBalance As New OdbcConnection()
    Dim CC As String

    Private Sub ProfileUpdate()
        On Error GoTo L1
        Dim TmpStr, TmpDir As String
        Dim TmpInt As Double = 0
        Dim rs As New JALRIVIATable
        Dim obj As New clsIniFile
        obj.INIFileName = Glserver & "\Settin.ini"

        rs.OpenTable("select count(code) as [MAXX] from assessee1 where " & "year = '2013-14'", dCompany)
        If rs.Rows.Count > 0 Then obj.WriteValue("JALRIVIA", "YR1", Val(rs.Rows(0).Item("MAXX").ToString & ""))

        rs.OpenTable("select count(code) as [MAXX] from assessee1 where " & "year = '2014-15'", dCompany)
        If rs.Rows.Count > 0 Then obj.WriteValue("JALRIVIA", "YR2", Val(rs.Rows(0).Item("MAXX").ToString & ""))

        obj = Nothing

        If GlPackage = True Then
            rs.OpenTable("select * from assessee where l_ayear = '' and " & "convert(char,assessee.company) not in " & "(select code from misc_items where type = 'SITE_PRO' or type = 'SITE_PRO1')" & " order by company", dCompany)
        Else
            rs.OpenTable("select * from assessee where l_ayear= '' and " & "cstr(assessee.company) not in " & "(select code from misc_items where type = 'SITE_PRO' or type = 'SITE_PRO1')" & " order by company", dCompany)
        End If

        If rs.Rows.Count > 0 Then
            For x As Integer = 0 To rs.Rows.Count - 1
                If (rs.Rows(x).Item("password").ToString & "") <> "" Then
                    Dim rs1 As New JALRIVIATable
                    rs1.OpenTable("select * from misc_items where (type = 'SITE_PRO' or type = 'SITE_PRO1') and code = '" & rs.Rows(x).Item("company") & "'", dCompany)
                    If rs1.Rows.Count > 0 Then GoTo MoveNext
                    TmpDir = System.Windows.Forms.Application.StartupPath & "\p_a.txt"
                    Dim aa As New IO.FileInfo(TmpDir)
                    If aa.Exists Then Kill(TmpDir)
                    aa = Nothing
                    TmpDir = System.Windows.Forms.Application.StartupPath & "\P_A.bat"
                    Dim bb As New IO.FileInfo(TmpDir)
                    If bb.Exists Then Kill(TmpDir)
                    bb = Nothing
                    Dim PWD As String = Replace(rs.Rows(x).Item("password").ToString & "", "&", "Ampercent")
                    PWD = Replace(PWD, "%", "Persent")
                    PWD = Replace(PWD, "^", "Caret")
                    Dim Date1 As String = Replace(Replace(Format(rs.Rows(x).Item("d_o_b"), "dd/MM/yyyy"), "-", "/"), "1800", "0001")
                    TmpStr = "-cp mdaitax.jar com.in.tt.ItaxData " & QuoteArg(rs.Rows(x).Item("pan").ToString) & " " & QuoteArg(PWD) & " " & QuoteArg(Date1) & " 1 621 A NO " & QuoteArg(Val(Format(Now, "yyyyddHHMM")) * 56.27 & "")
                    Dim psi As New System.Diagnostics.ProcessStartInfo("Java")
                    psi.Arguments = TmpStr
                    psi.UseShellExecute = False
                    psi.RedirectStandardOutput = True
                    psi.CreateNoWindow = True
                    Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(psi)
                    Dim procOut As String = proc.StandardOutput.ReadToEnd()
                    proc.WaitForExit()
                    proc.Dispose()
                    IO.File.WriteAllText(System.Windows.Forms.Application.StartupPath & "\p_a.txt", procOut)

                    TmpDir = System.Windows.Forms.Application.StartupPath & "\p_a.txt"
                    Dim file As New IO.FileInfo(TmpDir)
                    If file.Exists Then
                        Dim strArray() As String = New String() {}
                        Dim fs1 As New IO.FileStream(TmpDir, IO.FileMode.Open)
                        Dim sr As New IO.StreamReader(fs1)
                        Dim sAns As String
                        Do While sr.Peek > -1
                            sAns = sr.ReadToEnd()
                        Loop
                        sr.Close()
                        fs1.Close()
                        sr = Nothing
                        fs1 = Nothing

                        If Mid(sAns, 1, Len("--PAN Details--")) <> "--PAN Details--" Then GoTo MoveNext

                        Dim strPan As String = ""
                        Dim strName As String = ""
                        Dim strDOB As String = ""
                        Dim strGender As String = ""
                        Dim strSatus As String = ""
                        Dim strFlat As String = ""
                        Dim strRoad As String = ""
                        Dim strArea As String = ""
                        Dim strTownCode As String = ""
                        Dim strPin As String = ""
                        Dim strState As String = ""
                        Dim strCountry As String = ""
                        Dim strPMobile As String = ""
                        Dim strPEmail As String = ""
                        Dim strSMobile As String = ""
                        Dim strSEmail As String = ""
                        Dim strPBelong As String = ""
                        Dim PBelong As String = ""
                        Dim fText As String = ""
                        Dim lText As String = ""
                        Dim mText As String = ""
                        Dim DSGN As String = ""
                        Dim DOB As String = ""
                        strArray = Split(sAns, vbLf)
                        Dim arr(UBound(strArray), 2)
                        Dim IsPan As Boolean = False
                        Dim tmp2 As String
                        For i = 0 To UBound(strArray)
                            tmp2 = InStr(1, strArray(i), ":")
                            If tmp2 = 0 Then GoTo MoveNext1
                            arr(i, 0) = Mid(strArray(i), 1, tmp2 - 1)
                            arr(i, 1) = Replace(Trim(Mid(strArray(i), tmp2 + 1)), "'", "''")
                            Select Case UCase(arr(i, 0))
                                Case "PAN"
                                    If IsPan = False Then
                                        strPan = arr(i, 1)
                                        IsPan = True
                                    Else
                                        PBelong = arr(i, 1)
                                    End If
                                Case "NAME OF ASSESSEE"
                                    strName = arr(i, 1)
                                Case "DATE OF BIRTH"
                                    strDOB = arr(i, 1)
                                Case "GENDER"
                                    strGender = arr(i, 1)
                                Case "STATUS"
                                    strSatus = arr(i, 1)
                                Case "FLAT/DOOR/BUILDING"
                                    strFlat = arr(i, 1)
                                Case "ROAD/STREET"
                                    strRoad = arr(i, 1)
                                Case "AREA/LOCALITY"
                                    strArea = arr(i, 1)
                                Case "TOWN/CITY/DISTRICT"
                                    strTownCode = arr(i, 1)
                                Case "PINCODE"
                                    strPin = arr(i, 1)
                                Case "STATE"
                                    strState = arr(i, 1)
                                Case UCase("Country")
                                    strCountry = arr(i, 1)
                                Case "P MOBILE"
                                    strPMobile = arr(i, 1)
                                Case "P EMAIL"
                                    strPEmail = arr(i, 1)
                                Case "S MOBLILE"
                                    strSMobile = arr(i, 1)
                                Case "S EMAIL"
                                    strSEmail = arr(i, 1)
                                Case "CONTACT BELONGS TO"
                                    strPBelong = arr(i, 1)
                                Case UCase("First Name")
                                    lText = arr(i, 1)
                                Case UCase("Middle Name")
                                    mText = arr(i, 1)
                                Case UCase("Surname")
                                    fText = arr(i, 1)
                                Case UCase("Designation")
                                    DSGN = arr(i, 1)
                                Case "DOB"
                                    DOB = arr(i, 1)
                            End Select
MoveNext1:
                        Next

                        If GlPackage = False Then
                            ExecuteSQL("delete * from misc_items " & "where (type = 'SITE_PRO' or type = 'SITE_PRO1') " & "and code = '" & rs.Rows(x).Item("company") & "'", dCompany)
                        Else
                            ExecuteSQL("delete from misc_items " & "where (type = 'SITE_PRO' or type = 'SITE_PRO1') " & "and code = '" & rs.Rows(x).Item("company") & "'", dCompany)
                        End If

                        ExecuteSQL("Insert Into Misc_Items (Name1,Name2,Name5,Name3,Name4,Add1,Add2,Na2,na3,UTN,type,code)" & " VALUES ( '" & strPan & "','" & strDOB & "','" & strName & "','" & strFlat & "','" & strRoad & "','" & strArea & "','" & strTownCode & "','" & strState & "','" & strCountry & "','" & strPin & "','SITE_PRO','" & rs.Rows(x).Item("company") & "')", dCompany)
                        ExecuteSQL("Insert Into Misc_Items ( Name1,Name2,Linking,Name5,UTN,name3,name4,add1,add2,na2,na3,Type,Code )" & " VALUES ( '" & strPMobile & "','" & strSMobile & "','" & strPEmail & "','" & strSEmail & "','" & strPBelong & "','" & PBelong & "','" & lText & "','" & mText & "','" & fText & "','" & DSGN & "','" & DOB & "','SITE_PRO1','" & rs.Rows(x).Item("company") & "')", dCompany)
                        TmpInt += 1
                        If TmpInt = 50 Then Exit For
                    End If
MoveNext:
                End If
            Next
        End If
        rs = Nothing
        Exit Sub
L1:

    End Sub

    Private Function QuoteArg(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder("""")
        Dim slashes As Integer = 0
        For Each c As Char In value
            If c = "\"c Then
                slashes += 1
                Continue For
            End If
            If c = """"c Then
                sb.Append("\"c, slashes * 2 + 1)
            Else
                sb.Append("\"c, slashes)
            End If
            slashes = 0
            sb.Append(c)
        Next
        sb.Append("\"c, slashes * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function

    Public Sub Main()
        TempUse = 0

        Dim Tempvar As String = ""
        Dim obj2 As New clsIniFile
        Dim tempdir As String = Application.StartupPath & "\Settings.ini"
        Dim findit1 As New IO.FileInfo(tempdir)
        Dim Tempsr As String = ""
        obj2.INIFileName = tempdir
        GlPackage = IIf(UCase(obj2.GetValue("DBTYPE", "DB")) = "MDB", False, True)
        Dim ServerName As String = obj2.GetValue("Server", "ServerNM")
        LoginNM = obj2.GetValue("Login", "LogName")
        LoginPwd = obj2.GetValue("Login", "LogPwd")
        Glserver = obj2.GetValue("JALRIVIA", "GLSERVER")
        obj2 = Nothing
        Dim Temp, DB As String
        If GlPackage = False Then
            Temp = "DBQ=" & Glserver & "\company.mdb;DefaultDir=" & Application.StartupPath & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" _
        & Application.StartupPath & "\Temp.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_DB_PASSWORD;SafeTransactions=0;" _
        & "Threads=3;UID=admin;UserCommitSync=Yes;"
            If dCompany.State = ConnectionState.Open Then
            Else
                dCompany.ConnectionString = Temp
            End If
            If dCompany.State <> ConnectionState.Open Then dCompany.Open()

            Temp = "DBQ=" & Glserver & "\balance.mdb;DefaultDir=" & Application.StartupPath & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" _
            & Application.StartupPath & "\Temp.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_DB_PASSWORD;SafeTransactions=0;" _
            & "Threads=3;UID=admin;UserCommitSync=Yes;"
            If dBalance.State = ConnectionState.Open Then
            Else
                dBalance.ConnectionString = Temp
            End If
            If dBalance.State <> ConnectionState.Open Then dBalance.Open()

        Else
            DB = "JALRIVIA_iTaxCompany"
            Temp = "Driver={SQL Server};server=" & ServerName & ";app=Microsoft Data Access Components;database=" & DB & ";uid=" & Trim(LoginNM) & ";pwd=" & Trim(LoginPwd)
            If dCompany.State <> ConnectionState.Open Then
                dCompany.ConnectionTimeout = 600
                dCompany.ConnectionString = Temp
            End If
            If dCompany.State <> ConnectionState.Open Then dCompany.Open()

            DB = "JALRIVIA_iTaxBalance"
            Temp = "Driver={SQL Server};server=" & ServerName & ";app=Microsoft Data Access Components;database=" & DB & ";uid=" & Trim(LoginNM) & ";pwd=" & Trim(LoginPwd)
            If dBalance.State <> ConnectionState.Open Then
                dBalance.ConnectionTimeout = 360
                dBalance.ConnectionString = Temp
            End If
            If dBalance.State <> ConnectionState.Open Then dBalance.Open()

        End If

        Dim dd As New IO.DirectoryInfo(Glserver & "\ITRV")
        If Not dd.Exists Then
            Dim fs As Object = CreateObject("Scripting.FileSystemObject")
            fs.CreateFolder(Glserver & "\ITRV")
            fs = Nothing
        End If
        dd = Nothing
    End Sub

    Public Sub AllChkData()
        Dim Tmp As String
        Dim i As Integer
        Dim rs As New JALRIVIATable

        If GlPackage Then
            Tmp = " and substring(code,1,1)='C'"
        Else
            Tmp = " and mid(code,1,1)='C'"
        End If

        rs.OpenTable("SELECT distinct PAN,comp_name FROM assessee1 where autosync=0 and (ack_done<>7 and ack_done<>5) and (year = '2011-12' or year = '2012-13' or year = '2013-14' or year = '2014-15' or year = '2015-16') " & Tmp & " order by comp_name", dCompany)
        If rs.Rows.Count > 0 Then
            ReDim Tempuse10PANArr(rs.Rows.Count)
            For i = 0 To rs.Rows.Count - 1
                Tempuse10PANArr(i) = rs.Rows(i).Item("PAN")
            Next
        End If
        TPan = 0
        Tempuse10PAN = Tempuse10PANArr(TPan)
        TPan = TPan + 1
    End Sub

    Private Sub InsLog(TempCode As String, TempName As String, TempPAN As String, TempYear As String, TempDesc As String, TempTitle As String)
        ' Description : Keeps Account of All the changes by the User
        Dim TempStr As String
        TempCode = Replace(TempCode, "'", "''")
        TempName = Replace(TempName, "'", "''")
        TempPAN = Replace(TempPAN, "'", "''")
        TempYear = Replace(TempYear, "'", "''")
        TempDesc = Replace(TempDesc, "'", "''")
        TempTitle = Replace(TempTitle, "'", "''")
        If GlPackage = True Then
            ExecuteSQL("delete from misc_items where code = '" & TempCode & "' and type = 'AUTOLOG'", dBalance)
            TempStr = "Insert into misc_items (code,type,name1,name2,name3,name4,add1,date1) " & _
            "values ('" & TempCode & "','AUTOLOG','" & TempName & "','" & TempPAN & "','" & TempYear & "','" & TempTitle & "','" & TempDesc & "'," & SQLDate(Format(Now, "dd-MM-yyyy")) & ")"
        Else
            ExecuteSQL("delete * from misc_items where code = '" & TempCode & "' and type = 'AUTOLOG'", dBalance)
            TempStr = "Insert into misc_items (code,type,name1,name2,name3,name4,add1,date1) " & _
            "values ('" & TempCode & "','AUTOLOG','" & TempName & "','" & TempPAN & "','" & TempYear & "','" & TempTitle & "','" & TempDesc & "',#" & JALRIVIADate1(Format(Now, "dd-MM-yyyy")) & "#)"
        End If
        ExecuteSQL(TempStr, dBalance)
    End Sub

    Public Function SQLDate(ByVal rDate As String, Optional ByVal dtype As String = "") As String

        If rDate <> "" Then
            rDate = Replace(Replace(rDate, ".", "-"), "/", "-")
            Dim i1, i2 As Integer
            Dim j1, j2, j3 As String
            i1 = InStr(1, rDate, "-")
            i2 = InStr(i1 + 1, rDate, "-")
            j1 = Mid(rDate, 1, i1 - 1) ' dd
            j2 = Mid(rDate, i1 + 1, i2 - i1 - 1) ' mm
            j3 = Mid(rDate, i2 + 1) ' year 
            rDate = j3 & "-" & j2 & "-" & j1
        End If

        If rDate = "" Then
            SQLDate = "NULL"
        ElseIf dtype <> "" Then
            SQLDate = rDate
        Else
            SQLDate = "'" & rDate & "'"
        End If
    End Function
    Public Function JALRIVIADate1(ByVal DateText As String) As Date
        If DateText = "" Then
            Exit Function
        End If
        Dim strCurDate As String
        Dim TempSTr As String
        strCurDate = Format("01 August, 2005", "Short Date") ' " IN CONTROL PANEL
        TempSTr = InStr(1, strCurDate, "8") ' TO KNOW THE DATE FORMAT
        If TempSTr > 2 Then
            JALRIVIADate1 = Replace(DateText, "/", "-")
        Else
            JALRIVIADate1 = Mid(DateText, 4, 2) & "-" & Mid(DateText, 1, 2) & "-" & Right(DateText, 4) ' In system controlPanel DD-MM-YYYY
        End If
    End Function
    Public Function JALRIVIADate(ByVal DateText As String) As Date
        ' WE HAVE TO ALWAYS SEND TO DATE DATA IN DD-MM-YYYY FORMAT
        ' AND IT IS DEPEND ON TYPE OF ACCESS DATABASE IF WE SEND IN DD-MM-YYYY
        ' HAS TO CONVERT THE SAME IN MM-DD-YYYY
        Dim strCurDate As String
        Dim TempSTr As String
        Dim DateFormat As String
        Dim TDate As Date
        If Len(DateText & "") < 10 Then
            Exit Function
        End If
        strCurDate = Format("01 August, 2005", "Short Date") ' " IN CONTROL PANEL
        TempSTr = InStr(1, strCurDate, "8") ' TO KNOW THE DATE FORMAT
        If TempSTr > 2 Then
            DateFormat = "MM-dd-yyyy"
            TDate = Format(CDate(DateText), "dd-MM-yyyy")
        Else
            DateFormat = "dd-MM-yyyy"
            TDate = Format(CDate(DateText), DateFormat)
        End If

        JALRIVIADate = TDate
    End Function
    Public Sub ExecuteSQL(ByVal Qry As String, ByVal CNN As OdbcConnection)
        'Description :Executes a SQL query and returns no value
        Try
            Dim cmd As New OdbcCommand(Qry, CNN)
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub RESave(Optional ByVal Code As String = "")
        Dim DeleteStatus As Boolean = False
        Dim ttyear As Double = 2011
        If Code <> "" Then Code = Replace(Code, "'", "''")
        Do
again:
11:
            Dim TempGr1 As String = "(assessee.l_ayear = '' OR assessee.l_ayear IS NULL)"
            Dim TempCode As String = ""
            If Code <> "" Then
                TempCode = " and assessee1.code = '" & Code & "'"
            End If
            Dim TempCode2 As String = ""
            If Code <> "" Then
                TempCode2 = " and code = '" & Code & "'"
            End If
            Dim TempTitle As String
            Dim rs1111 As New JALRIVIATable
            TempTitle = "insert into misc_items (na2,utn,code,type,name1,name2,amt1,amt2,name3,name4,name5,linking,add1,add2) "
            If Not GlPackage Then
                TempTitle = TempTitle & _
                  "SELECT assessee1.notreq,assessee1.status,assessee1.code,'JALRIVIA_STAT1' as EXPR1,assessee.U_Group,assessee.pan,assessee.company,assessee1.ACK_Done," & _
                  "assessee1.ReType, assessee1.year,assessee.comp_name, (SELECT  distinct Add1 + ',' + add2 + ',' + na3 + ',' + na2 FROM misc_items " & _
                  "WHERE (code = assessee1.code) AND (type = 'JALRIVIA_STAT')) AS ZALVERIX , (SELECT distinct(format(date1,'dd-MM-yyyy') + ',' + name1) From " & _
                  "misc_items WHERE (code = assessee1.code) AND (type = 'FILING')) AS ReturnFileDate,  (SELECT distinct name2 + ',' + name4 + '=>>' + name3 " & _
                  "FROM misc_items WHERE (name2 is not null) and (name3 is not null) and (name4 is not null) and (code = assessee1.code) AND (type = 'DIGIT')) AS " & _
                  "ITRvDicpDate  FROM assessee INNER JOIN  assessee1 ON assessee.company = assessee1.company WHERE " & TempGr1 & TempCode & " AND (assessee1.year ='" & ttyear & "-" & Right(ttyear + 1, 2) & "') AND (assessee1.NotReq <> 1 or assessee1.NotReq is Null)"
            Else
                TempTitle = TempTitle & _
                  "SELECT assessee1.notreq,assessee1.status,assessee1.code,'JALRIVIA_STAT1' as EXPR1,assessee.U_Group,assessee.pan,assessee.company,assessee1.ACK_Done," & _
                  "assessee1.ReType, assessee1.year,assessee.comp_name, (SELECT  distinct Add1 + ',' + add2 + ',' + na3 + ',' + na2 FROM misc_items " & _
                  "WHERE (code = assessee1.code) AND (type = 'JALRIVIA_STAT')) AS ZALVERIX , (SELECT distinct(replace(convert(varchar,date1,103),'/','-') + ',' + name1) From " & _
                  "misc_items WHERE (code = assessee1.code) AND (type = 'FILING')) AS ReturnFileDate,  (SELECT distinct name2 + ',' + name4 + '=>>' + name3 " & _
                  "FROM misc_items WHERE (name2 is not null) and (name3 is not null) and (name4 is not null) and (code = assessee1.code) AND (type = 'DIGIT')) AS " & _
                  "ITRvDicpDate  FROM assessee INNER JOIN  assessee1 ON assessee.company = assessee1.company WHERE " & TempGr1 & TempCode & " AND (assessee1.year ='" & ttyear & "-" & Right(ttyear + 1, 2) & "') AND (assessee1.NotReq <> 1 or assessee1.NotReq is Null)"
            End If
            Dim cmd As New OdbcCommand
            Dim xTrans As OdbcTransaction

            Try
                xTrans = dCompany.BeginTransaction
                cmd.CommandTimeout = 600
                cmd.Connection = dCompany
                cmd.Transaction = xTrans
                If Not GlPackage Then
                    cmd.CommandText = "delete * from misc_items where type = 'JALRIVIA_STAT1' and " & "name4 = '" & ttyear & "-" & Right(ttyear + 1, 2) & "'" & TempCode2
                Else
                    cmd.CommandText = "delete from misc_items where type = 'JALRIVIA_STAT1' and " & "name4 = '" & ttyear & "-" & Right(ttyear + 1, 2) & "'" & TempCode2
                End If
                cmd.ExecuteNonQuery()

                cmd.CommandText = TempTitle
                cmd.ExecuteNonQuery()

                xTrans.Commit()
                cmd.Dispose()
            Catch ex As Exception
                If Mid(ex.Message, 1, Len("ERROR [21000]")) = "ERROR [21000]" Then
                    If DeleteStatus = False Then
                        xTrans.Rollback()
                        RepairData(ttyear)
                        DeleteStatus = True
                        GoTo again
                    End If
                End If
                xTrans.Rollback()
            Finally
                cmd.Dispose()
            End Try
            DeleteStatus = False
            ttyear = ttyear + 1
        Loop While ttyear <= 2014
    End Sub
    Private Sub RepairData(ByVal i As Double)
        Dim TmpStr, TmpTitle As String
        Dim rs As New JALRIVIATable
        If GlPackage = False Then
            TmpStr = "select count(*) as Expr1,code from (SELECT DISTINCT name4 as [ttt],code FROM  misc_items  WHERE (type = 'DIGIT') and right(code,7)='" & i & "-" & Right(i + 1, 2) & "') group by code order by count(*) desc"
            TmpTitle = "Delete *"
        Else
            TmpStr = "SELECT COUNT(DISTINCT name4) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'DIGIT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"
            TmpTitle = "Delete"
        End If
        Dim x As Integer = 0
        rs.OpenTable(TmpStr, dCompany)
        If rs.Rows.Count > 0 Then
            For x = 0 To rs.Rows.Count - 1
                If Val(rs.Rows(x).Item("expr1") & "") > 1 Then
                    ExecuteSQL(TmpTitle & " from misc_items where type = 'DIGIT' and code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                    ExecuteSQL("update assessee1 set ack_done=0,autosync=0 where code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                Else
                    GoTo BB
                End If
            Next
        End If
BB:
        If GlPackage = False Then
            TmpStr = "select count(*) as Expr1,code from (SELECT DISTINCT name3 as [ttt],code FROM  misc_items  WHERE (type = 'DIGIT') and right(code,7)='" & i & "-" & Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            TmpStr = "SELECT COUNT(DISTINCT name3) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'DIGIT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"
        End If

        rs.OpenTable(TmpStr, dCompany)
        If rs.Rows.Count > 0 Then
            For x = 0 To rs.Rows.Count - 1
                If Val(rs.Rows(x).Item("expr1") & "") > 1 Then
                    ExecuteSQL(TmpTitle & " from misc_items where type = 'DIGIT' and code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                    ExecuteSQL("update assessee1 set ack_done=0,autosync=0 where code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                Else
                    GoTo KK
                End If
            Next
        End If
KK:
        If GlPackage = False Then
            TmpStr = "select count(*) as Expr1,code from (SELECT DISTINCT name2 as [ttt],code FROM  misc_items  WHERE (type = 'DIGIT') and right(code,7)='" & i & "-" & Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            TmpStr = "SELECT COUNT(DISTINCT name2) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'DIGIT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"
        End If

        rs.OpenTable(TmpStr, dCompany)
        If rs.Rows.Count > 0 Then
            For x = 0 To rs.Rows.Count - 1
                If Val(rs.Rows(x).Item("expr1") & "") > 1 Then
                    ExecuteSQL(TmpTitle & " from misc_items where type = 'DIGIT' and code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                    ExecuteSQL("update assessee1 set ack_done=0,autosync=0 where code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                Else
                    GoTo LL
                End If
            Next
        End If
LL:
        If GlPackage = False Then
            TmpStr = "select count(*) as Expr1,code from (SELECT DISTINCT name1 as [ttt],code FROM  misc_items  WHERE (type = 'DIGIT') and right(code,7)='" & i & "-" & Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            TmpStr = "SELECT COUNT(DISTINCT name1) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'DIGIT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"
        End If
        rs.OpenTable(TmpStr, dCompany)
        If rs.Rows.Count > 0 Then
            For x = 0 To rs.Rows.Count - 1
                If Val(rs.Rows(x).Item("expr1") & "") > 1 Then
                    ExecuteSQL(TmpTitle & " from misc_items where type = 'DIGIT' and code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                    ExecuteSQL("update assessee1 set ack_done=0,autosync=0 where code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                Else
                    GoTo MM
                End If
            Next
        End If

MM:     'Start JALRIVIA_STAT
        If GlPackage = False Then
            TmpStr = "select count(*) as Expr1,code from (SELECT DISTINCT add2 as [ttt],code FROM  misc_items  WHERE (type = 'JALRIVIA_STAT') and right(code,7)='" & i & "-" & Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            TmpStr = "SELECT COUNT(DISTINCT add2) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'JALRIVIA_STAT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"
        End If

        rs.OpenTable(TmpStr, dCompany)
        If rs.Rows.Count > 0 Then
            For x = 0 To rs.Rows.Count - 1
                If Val(rs.Rows(x).Item("expr1") & "") > 1 Then
                    ExecuteSQL(TmpTitle & " from misc_items where type = 'JALRIVIA_STAT' and code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                    ExecuteSQL("update assessee1 set ack_done=0,autosync=0 where code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                Else
                    GoTo PP
                End If
            Next
        End If
PP:
        If GlPackage = False Then
            TmpStr = "select count(*) as Expr1,code from (SELECT DISTINCT na2 as [ttt],code FROM  misc_items  WHERE (type = 'JALRIVIA_STAT') and right(code,7)='" & i & "-" & Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            TmpStr = "SELECT COUNT(DISTINCT na2) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'JALRIVIA_STAT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"
        End If

        rs.OpenTable(TmpStr, dCompany)
        If rs.Rows.Count > 0 Then
            For x = 0 To rs.Rows.Count - 1
                If Val(rs.Rows(x).Item("expr1") & "") > 1 Then
                    ExecuteSQL(TmpTitle & " from misc_items where type = 'JALRIVIA_STAT' and code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                    ExecuteSQL("update assessee1 set ack_done=0,autosync=0 where code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                Else
                    GoTo QQ
                End If
            Next
        End If
QQ:
        If GlPackage = False Then
            TmpStr = "select count(*) as Expr1,code from (SELECT DISTINCT na3 as [ttt],code FROM  misc_items  WHERE (type = 'JALRIVIA_STAT') and right(code,7)='" & i & "-" & Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            TmpStr = "SELECT COUNT(DISTINCT na3) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'JALRIVIA_STAT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"
        End If

        rs.OpenTable(TmpStr, dCompany)
        If rs.Rows.Count > 0 Then
            For x = 0 To rs.Rows.Count - 1
                If Val(rs.Rows(x).Item("expr1") & "") > 1 Then
                    ExecuteSQL(TmpTitle & " from misc_items where type = 'JALRIVIA_STAT' and code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                    ExecuteSQL("update assessee1 set ack_done=0,autosync=0 where code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                Else
                    GoTo BBB
                End If
            Next
        End If

BBB:    'Start filing
        If GlPackage = False Then
            TmpStr = "select count(*) as Expr1,code from (SELECT DISTINCT name1 as [ttt],code FROM  misc_items  WHERE (type = 'FILING') and right(code,7)='" & i & "-" & Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            TmpStr = "SELECT COUNT(DISTINCT name1) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'FILING') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"
        End If
        rs.OpenTable(TmpStr, dCompany)
        If rs.Rows.Count > 0 Then
            For x = 0 To rs.Rows.Count - 1
                If Val(rs.Rows(x).Item("expr1") & "") > 1 Then
                    ExecuteSQL(TmpTitle & " from misc_items where type = 'FILING' and code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                    ExecuteSQL("update assessee1 set ack_done=0,autosync=0 where code = '" & rs.Rows(x).Item("code") & "'", dCompany)
                Else
                    Exit Sub
                End If
            Next
        End If
        rs = Nothing
    End Sub

End Module
