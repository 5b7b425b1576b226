' Runs a one-time customer registration form on startup. Load calls ReadIni, which quits if the
' INI flag ACCV is "1" or the client id is zero. It then calls GetConnected, which quits after
' writing that flag if a CustomerInfo row already exists for the id; otherwise it prefills the
' form from U_CodeMst. Saving validates the fields, inserts a CustomerInfo row under the next
' serial number, sets the flag and ends the program. The field Guid and the connection Cnn are
' shared state.
Imports System.Data.Odbc
Partial Public Class CustInfo
    ''' <summary>
    ''' Client id read from the CLIENT/ID INI key; every query passes it as the U_id parameter.
    ''' </summary>
    Dim Guid As Double
    ''' <summary>
    ''' Opened by GetConnected and left open, because CmdSave_Click reuses it without opening it
    ''' again.
    ''' </summary>
    Public Cnn As New OdbcConnection
    Public Sub ReadIni()
        Dim o1 As New clsIniFile
        o1.INIFileName = Application.StartupPath & "\update\JALRIVIA.ini"
        ' ACCV is set to 1 by WriteIni after registration, so a later start ends here without
        ' showing the form.
        If o1.GetValue("JALRIVIA", "ACCV") = "1" Then End
        ' Val gives 0 for a missing or non-numeric id, which the check below treats as no id and
        ' ends the program.
        Guid = Val(o1.GetValue("CLIENT", "ID"))
        o1 = Nothing
        If Guid = 0 Then End
    End Sub


    ''' <summary>
    ''' Prefills the form from the U_CodeMst row whose U_id matches Guid. It uses its own
    ''' connection, closed at the end, so Cnn is untouched.
    ''' </summary>
    Public Sub GetDetailFrom_UCode_Mste()
        Try
            Dim ServerIp As String
            Dim DatabaseName As String
            Dim DataSource As String
            Dim LoginPass As String
            Dim Dcnn As New OdbcConnection
            Dim sqlCnnType As String
            Dim cmd1 As OdbcCommand
            Dim Radp1 As OdbcDataAdapter
            Dim Dtb1 As DataSet
            Dim sSql1 As String

            ServerIp = "203.0.113.10" ' IP NO OF SERVER.....
            DatabaseName = "jalrivia"
            DataSource = "LanleFen"
            LoginPass = "<password>"

            If ServerIp <> "" Then
                sqlCnnType = "Driver={SQL Server};server=" & ServerIp & ";app=Microsoft Data Access Components;database=" & DatabaseName & ";uid=" & Trim(DataSource) & ";pwd=" & Trim(LoginPass)
                Dcnn.ConnectionString = sqlCnnType
                If Dcnn.State <> ConnectionState.Closed Then
                    Dcnn.Open()
                End If
            End If

            ' Opens the connection here if it is still closed, so the query below has an open
            ' link.
            cmd1 = New OdbcCommand
            cmd1.Connection = Dcnn
            If cmd1.Connection.State = ConnectionState.Closed Then
                cmd1.Connection.Open()
            End If
            Dtb1 = New DataSet
            sSql1 = ""
            sSql1 = "SELECT * from U_CodeMst Where U_id=?"
            Radp1 = New OdbcDataAdapter(sSql1, Dcnn)
            ' ODBC binds "?" markers by position, so this one value fills the single U_id marker.
            Radp1.SelectCommand.Parameters.AddWithValue("?", Guid)
            Dtb1.Tables.Add("BB")
            Dtb1.Tables("BB").Rows.Clear()
            Radp1.Fill(Dtb1.Tables("BB"))
            ' With no matching row the fields stay blank for the user to fill in by hand.
            If Dtb1.Tables("BB").Rows.Count > 0 Then
                ' F_Name fills both the old-name box, which is saved as FirmCompOLD, and the
                ' editable new-name box.
                TxtFirmComp.Text = Dtb1.Tables("BB").Rows(0)("F_Name").ToString
                TxtFirmCompNew.Text = Dtb1.Tables("BB").Rows(0)("F_Name").ToString
                ' C_Person and F_Mobile are each copied twice below: to owner or registered
                ' mobile, and to the supplier contact fields.
                TxtOwnerName.Text = Dtb1.Tables("BB").Rows(0)("C_Person").ToString
                TxtAdd1.Text = Dtb1.Tables("BB").Rows(0)("F_Add1").ToString
                TxtAdd2.Text = Dtb1.Tables("BB").Rows(0)("F_Add2").ToString
                TxtAdd3.Text = Dtb1.Tables("BB").Rows(0)("F_Add3").ToString
                TxtCity.Text = Dtb1.Tables("BB").Rows(0)("F_City").ToString
                TxtRegMobile.Text = Dtb1.Tables("BB").Rows(0)("F_Mobile").ToString
                TxtPh1.Text = Dtb1.Tables("BB").Rows(0)("F_Phone1").ToString
                TxtPh2.Text = Dtb1.Tables("BB").Rows(0)("F_Phone2").ToString
                TxtPh3.Text = Dtb1.Tables("BB").Rows(0)("RMobile").ToString
                TxtPh4.Text = Dtb1.Tables("BB").Rows(0)("RFixed").ToString
                TxteMail.Text = Dtb1.Tables("BB").Rows(0)("eMail").ToString
                TxtContPerSupp.Text = Dtb1.Tables("BB").Rows(0)("C_Person").ToString
                TxtContPerSuppMob.Text = Dtb1.Tables("BB").Rows(0)("F_Mobile").ToString
            End If
            Dtb1.Tables.Remove("BB")
            Dcnn.Close()
        Catch ex As Exception
            ' Failures here only show a message, so the form stays open and can still be filled
            ' manually.
            MsgBox(ex.Message, MsgBoxStyle.Information, "Information")
        End Try
    End Sub
    ''' <summary>
    ''' Decides whether registration is still needed. An existing CustomerInfo row for Guid means it
    ''' was done already, so the flag is written and the program ends; otherwise the form is
    ''' prefilled.
    ''' </summary>
    Public Sub GetConnected()
        Try
            Dim cmd As OdbcCommand
            Dim rAdp As OdbcDataAdapter
            Dim Dtb As DataSet
            Dim ServerIp As String
            Dim DatabaseName As String
            Dim DataSource As String
            Dim LoginPass As String
            Dim sqlCnnType As String
            Dim sSql As String
            ServerIp = "203.0.113.10" ' IP NO OF SERVER.....
            DatabaseName = "lanleFen_Net"
            DataSource = "LanleFen_Net"
            LoginPass = "<password>"

            If ServerIp <> "" Then
                sqlCnnType = "Driver={SQL Server};server=" & ServerIp & ";app=Microsoft Data Access Components;database=" & DatabaseName & ";uid=" & Trim(DataSource) & ";pwd=" & Trim(LoginPass)
                ' Cnn is a field, so this connection string stays in effect for the insert in
                ' CmdSave_Click.
                Cnn.ConnectionString = sqlCnnType
                If Cnn.State <> ConnectionState.Closed Then
                    Cnn.Open()
                End If
            End If

            cmd = New OdbcCommand
            cmd.Connection = Cnn
            If cmd.Connection.State = ConnectionState.Closed Then
                cmd.Connection.Open()
            End If
            Dtb = New DataSet
            sSql = ""
            sSql = "SELECT * from CustomerInfo Where U_id=?"
            rAdp = New OdbcDataAdapter(sSql, Cnn)
            rAdp.SelectCommand.Parameters.AddWithValue("?", Guid)
            Dtb.Tables.Add("AA")
            Dtb.Tables("AA").Rows.Clear()
            rAdp.Fill(Dtb.Tables("AA"))
            If Dtb.Tables("AA").Rows.Count > 0 Then
                ' Writes the flag before End so the next start stops in ReadIni instead of
                ' reconnecting.
                WriteIni()
                End
            Else
                GetDetailFrom_UCode_Mste()
            End If
            Dtb.Tables.Remove("AA")
        Catch ex As Exception
            ' Without this connection the form cannot save, so any error ends the program.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            End
        End Try
    End Sub

    ''' <summary>
    ''' Sets JALRIVIA/ACCV to 1 in the same INI file that ReadIni checks.
    ''' </summary>
    Public Sub WriteIni()
        Dim o1 As New clsIniFile
        o1.INIFileName = Application.StartupPath & "\update\JALRIVIA.ini"
        o1.WriteValue("JALRIVIA", "ACCV", 1)
        o1 = Nothing
    End Sub

    Private Sub CmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBack.Click
        End
    End Sub
    ''' <summary>
    ''' Checks the required fields in form order and focuses the first empty one. It then inserts
    ''' the record on Cnn, sets the INI flag and ends the program.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSave.Click
        Try
            Dim cmd As OdbcCommand
            Dim rAdp As OdbcDataAdapter
            Dim Dtb As DataSet
            Dim MsNo As Double
            Dim sSql As String
            If Len(Trim(TxtFirmCompNew.Text)) = 0 Then
                MsgBox("Please Enter Firm/Company Name...", MsgBoxStyle.Information, "Information")
                TxtFirmCompNew.Focus()
                Exit Sub
            End If
            If Len(Trim(TxtCompType.Text)) = 0 Then
                MsgBox("Please Enter Firm/Company Type...", MsgBoxStyle.Information, "Information")
                ' TxtCompType is filled from the combo by the handlers below, so focus goes to the
                ' combo the user actually edits.
                CombCType.Focus()
                Exit Sub
            End If
            If Len(Trim(TxtOwnerName.Text)) = 0 Then
                MsgBox("Please Enter Owner Name...", MsgBoxStyle.Information, "Information")
                TxtOwnerName.Focus()
                Exit Sub
            End If
            If Len(Trim(TxtAdd1.Text)) = 0 Then
                MsgBox("Please Enter Address-1...", MsgBoxStyle.Information, "Information")
                TxtAdd1.Focus()
                Exit Sub
            End If
            If Len(Trim(TxtCity.Text)) = 0 Then
                MsgBox("Please Enter City Name...", MsgBoxStyle.Information, "Information")
                TxtCity.Focus()
                Exit Sub
            End If
            If Len(Trim(CombState.Text)) = 0 Then
                MsgBox("Please Select State...", MsgBoxStyle.Information, "Information")
                CombState.Focus()
                Exit Sub
            End If
            ' The number is checked after Val, so a leading zero is dropped: "0987654321" becomes
            ' 987654321, has nine digits and is rejected.
            If Len(Trim(Val((TxtRegMobile.Text & "")))) <> 10 Then
                MsgBox("Please Enter Registered Mobile No...", MsgBoxStyle.Information, "Information")
                TxtRegMobile.Focus()
                Exit Sub
            End If
            If Len(Trim(TxteMail.Text)) = 0 Then
                MsgBox("Please Enter eMail Address...", MsgBoxStyle.Information, "Information")
                TxteMail.Focus()
                Exit Sub
            End If

            cmd = New OdbcCommand
            cmd.Connection = Cnn

            Dtb = New DataSet
            sSql = ""
            ' The next serial number is one more than the current maximum, for example 41 becomes
            ' 42.
            sSql = "SELECT Max(Sno) + 1  as [MSno] from CustomerInfo "
            rAdp = New OdbcDataAdapter(sSql, Cnn)
            Dtb.Tables.Add("AA")
            Dtb.Tables("AA").Rows.Clear()
            rAdp.Fill(Dtb.Tables("AA"))

            If Dtb.Tables("AA").Rows.Count > 0 Then
                ' Max over an empty table returns NULL, so the first record gets serial 1.
                If IsDBNull(Dtb.Tables("AA").Rows(0)("MSno")) Then
                    MsNo = 1
                Else
                    MsNo = Dtb.Tables("AA").Rows(0)("MSno")
                End If
            End If

            ' The twenty markers are filled by position, so the AddWithValue calls below must
            ' follow this column order exactly.
            sSql = " Insert Into CustomerInfo (Sno,U_ID,FirmCompOLD,FirmComp,FCType,OwnerName,Add1,Add2,Add3,Add4,City,State,RegMobile,Ph1,Ph2,Ph3,Ph4,eMail,ContactPerSupp,ContactPerPh) VALUES ( " _
                    & "?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.CommandText = sSql
            cmd.Parameters.AddWithValue("?", MsNo)
            cmd.Parameters.AddWithValue("?", Guid)
            ' The prefilled firm name goes into FirmCompOLD, and the user's edited name goes into
            ' FirmComp.
            cmd.Parameters.AddWithValue("?", TxtFirmComp.Text)
            cmd.Parameters.AddWithValue("?", TxtFirmCompNew.Text)
            cmd.Parameters.AddWithValue("?", TxtCompType.Text)
            cmd.Parameters.AddWithValue("?", TxtOwnerName.Text)
            cmd.Parameters.AddWithValue("?", TxtAdd1.Text)
            cmd.Parameters.AddWithValue("?", TxtAdd2.Text)
            cmd.Parameters.AddWithValue("?", TxtAdd3.Text)
            cmd.Parameters.AddWithValue("?", TxtAdd4.Text)
            cmd.Parameters.AddWithValue("?", TxtCity.Text)
            cmd.Parameters.AddWithValue("?", CombState.Text)
            cmd.Parameters.AddWithValue("?", TxtRegMobile.Text)
            cmd.Parameters.AddWithValue("?", TxtPh1.Text)
            cmd.Parameters.AddWithValue("?", TxtPh2.Text)
            cmd.Parameters.AddWithValue("?", TxtPh3.Text)
            cmd.Parameters.AddWithValue("?", TxtPh4.Text)
            cmd.Parameters.AddWithValue("?", TxteMail.Text)
            cmd.Parameters.AddWithValue("?", TxtContPerSupp.Text)
            cmd.Parameters.AddWithValue("?", TxtContPerSuppMob.Text)
            cmd.ExecuteNonQuery()
            MsgBox("Information Feeded Successfully...", MsgBoxStyle.Information, "Information")
            WriteIni()
            End
        Catch ex As Exception
            ' After a failed insert the form stays open, and the flag is not written, so the user
            ' can try again.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Choosing "Other, Please Specify" shows the free-text box for a custom type. Any other choice
    ''' is copied into the hidden box, which the validation and insert both read.
    ''' </summary>
    Private Sub CombCType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CombCType.Click
        If CombCType.Text = "Other, Please Specify" Then
            TxtCompType.Visible = True
            TxtCompType.Text = ""
        Else
            TxtCompType.Visible = False
            TxtCompType.Text = CombCType.Text
        End If
    End Sub

    ''' <summary>
    ''' Same logic as the Click handler, so the type is also synced when the list closes.
    ''' </summary>
    Private Sub CombCType_DropDownClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CombCType.DropDownClosed
        If CombCType.Text = "Other, Please Specify" Then
            TxtCompType.Visible = True
            TxtCompType.Text = ""
        Else
            TxtCompType.Visible = False
            TxtCompType.Text = CombCType.Text
        End If
    End Sub

    Private Sub CustInfo_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Runs each time the form is activated, not only the first time.
        TxtFirmComp.Focus()
    End Sub

    Private Sub CustInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ReadIni must run first because GetConnected queries by the id it sets, and ReadIni may
        ' end the program.
        ReadIni()
        GetConnected()
    End Sub

    ''' <summary>
    ''' Copies the owner name and registered mobile into the supplier contact fields.
    ''' </summary>
    Private Sub CmdSaveAsAbove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSaveAsAbove.Click
        TxtContPerSupp.Text = TxtOwnerName.Text
        TxtContPerSuppMob.Text = TxtRegMobile.Text
    End Sub

    Private Sub CombCType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CombCType.SelectedIndexChanged
        ' Reuses the Click logic so keyboard selection also updates the type box.
        CombCType_Click(sender, e)
    End Sub
End Class
