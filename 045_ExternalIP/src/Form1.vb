' Runs as a one-shot job with no visible work on the form. On load it writes the machine's public
' IPv4 address into the INI file named by the first command-line argument. It then reads the
' client id and package from update\JALRIVIA.ini, looks up the client's city in one database, and
' reads the open option rows for that package and city from a second database. Each matching row
' either launches customerinfo.exe or goes through ShowITAXAPP. Every path, including errors
' swallowed by the empty Catch, reaches End, so the process exits when Load finishes.
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim odbcCNN As System.Data.Odbc.OdbcConnection
        Dim odbcCNNMDA As System.Data.Odbc.OdbcConnection

        Dim rSERVER As String
        Dim rDBNAME As String
        Dim rUserId As String
        Dim rPass As String
        Dim rCon As String
        Dim Dx As String ' Data base name
        Dim Ux As String  ' User id to access DB
        Dim Px As String  ' Password
        Dim Sx As String ' Server to connect

        Try
            ' With no argument there is no INI path to write the address to, so the program exits
            ' at once.
            If My.Application.CommandLineArgs.Count = 0 Then
                End
            End If

            ' GetExternalIp returns Nothing on any failure, and VB string comparison treats
            ' Nothing as equal to "", so a failed lookup skips the write.
            Dim GS As String = GetExternalIp()
            If GS <> "" Then
                Dim aa As New clsIniFile
                aa.INIFileName = My.Application.CommandLineArgs.Item(0)
                aa.WriteValue("JALRIVIA", "PP", GS)
                aa = Nothing
            End If

            Dim IniFile As New clsIniFile
            IniFile.INIFileName = Application.StartupPath & "\update\JALRIVIA.ini"

            Dim ClientID As String = ""
            Dim ClientP As String = ""
            Dim ClientC As String = ""

            ' Val turns a missing or non-numeric ID into 0, and appending "" keeps Val from
            ' receiving Nothing; the number is stored back as a string such as "0".
            ClientID = Val(IniFile.GetValue("CLIENT", "ID") & "")
            ClientP = IniFile.GetValue("CLIENT", "PACKAGE")
            IniFile = Nothing

            ' The string "0" converts back to the number 0 in this comparison, so a missing ID or
            ' an empty package ends the run before any connection is opened.
            If ClientID = 0 Or ClientP = "" Then ' Defined when install.
                GoTo Ext1
            End If

            'Check if the client is closed or implemented only one time a month (Uncheck visible bariable) 
            'So Check in Code Master table.

            odbcCNN = New System.Data.Odbc.OdbcConnection
            rSERVER = "203.0.113.10"
            rDBNAME = "JALRIVIA"
            rUserId = "app_reader"
            rPass = "<password>"

            If rSERVER <> "" Then
                rCon = "Driver={SQL Server};server=" & rSERVER & ";app=Microsoft Data Access Components;" & _
                       "database=" & rDBNAME & ";" & _
                       "uid=" & Trim(rUserId) & ";pwd=" & Trim(rPass)

                odbcCNN.ConnectionString = rCon
                If odbcCNN.State = ConnectionState.Closed Then
                    odbcCNN.Open()
                End If
            End If


            Dim QX As New JALRIVIATable
            ' Single quotes in the id are doubled so they stay inside the SQL literal.
            QX.OpenTable("select F_city from u_codemst where u_id = '" & Replace(ClientID, "'", "''") & "'", odbcCNN)
            If QX.Rows.Count > 0 Then
                ClientC = QX.Value(0, "F_City").ToString
            End If
            QX = Nothing

            odbcCNN.Close()
            odbcCNN = Nothing

            ' A client with no code-master row, or with an empty F_City, stops here; the first
            ' connection has already been closed.
            If ClientC = "" Then GoTo Ext1

            odbcCNNMDA = New System.Data.Odbc.OdbcConnection
            rSERVER = "203.0.113.10"
            rDBNAME = "LanleFen_Net"
            rUserId = "net_reader"
            rPass = "<password>"

            If rSERVER <> "" Then
                rCon = "Driver={SQL Server};server=" & rSERVER & ";app=Microsoft Data Access Components;" & _
                       "database=" & rDBNAME & ";" & _
                       "uid=" & Trim(rUserId) & ";pwd=" & Trim(rPass)

                odbcCNNMDA.ConnectionString = rCon
                If odbcCNNMDA.State = ConnectionState.Closed Then
                    odbcCNNMDA.Open()
                End If
            End If

            Dim Rst As New JALRIVIATable
            ' patindex with % on both sides is a substring test, so a row matches when its
            ' cityname contains the client's city or equals ALL, it is not closed, and its packag
            ' equals the client's package.
            Rst.OpenTable("select * from jalrivia_per where closed = 0 and packag = '" & Replace(ClientP, "'", "''") & "' and (patindex('%" & Replace(ClientC, "'", "''") & "%',cityname)>0 or cityname = 'ALL')", odbcCNNMDA)
            If Rst.Rows.Count > 0 Then
                For I As Integer = 0 To Rst.Rows.Count - 1
                    ' OPTI is compared in upper case, and any other value is ignored.
                    Select Case UCase(Rst.Value(I, "OPTI").ToString())
                        Case "CUST_DET"
                            If New System.IO.FileInfo(Application.StartupPath & "\customerinfo.exe").Exists() Then
                                System.Diagnostics.Process.Start(Application.StartupPath & "/customerinfo.exe")
                            End If
                        Case "ITAX_APP"
                            ' Showtt is converted to Double for the call; if that conversion
                            ' fails, the outer Catch ends the run.
                            ShowITAXAPP(Rst.Value(I, "Showtt"))
                    End Select
                Next
            End If

            odbcCNNMDA.Close()
            odbcCNNMDA = Nothing

Ext1:

        Catch
        End Try

        End

    End Sub

    ''' <summary>
    ''' The show counter is kept under JALRIVIA/ITAX_APP in the file at this path. With TempC = 3,
    ''' the page opens on the first three calls only. The counter still rises when the page file is
    ''' missing.
    ''' </summary>
    Private Sub ShowITAXAPP(ByVal TempC As Double)

        Dim ITy As Double = 0

        Dim IniFile As New clsIniFile
        IniFile.INIFileName = Application.StartupPath & "\JALRIVIATool.exe"
        ' A missing or non-numeric counter reads as 0, so the first call writes 1.
        ITy = Val(IniFile.GetValue("JALRIVIA", "ITAX_APP") & "")
        If ITy >= TempC Then
            IniFile = Nothing
        Else
            IniFile.WriteValue("JALRIVIA", "ITAX_APP", ITy + 1)
            IniFile = Nothing

            Dim fi1 As New System.IO.FileInfo(Application.StartupPath & "\itax_app.mht")
            If fi1.Exists() Then
                ' A failure to open the page is ignored, and the counter keeps the value already
                ' written.
                Try : System.Diagnostics.Process.Start(Application.StartupPath & "\itax_app.mht") : Catch : End Try
            End If
            fi1 = Nothing
        End If
    End Sub

    Private Function GetExternalIp() As String
        Try
            Dim whatIsMyIp As Net.WebClient = New Net.WebClient()
            ' The whole response page is downloaded as text and searched for an address rather
            ' than parsed.
            Dim ipAddress As String = whatIsMyIp.DownloadString("http://checkip.dyndns.org/")
            ' Each part allows one to three digits without a range check, and only the first match
            ' is used.
            Dim regx As Regex = New Regex("\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}")
            Dim mc As MatchCollection = regx.Matches(ipAddress)
            ' With no match, Item(0) throws, the Catch swallows it, and the function returns
            ' Nothing.
            Dim retval As String = mc.Item(0).ToString()
            Return retval
        Catch : End Try
        Return Nothing
    End Function

End Class
