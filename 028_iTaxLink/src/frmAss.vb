Imports System.Data.Odbc

''' <summary>
''' Links the iTax company (Glcompany, SpInc) to an Audit Manager company: lists U_Company of
''' JALRIVIA_AM and, on OK, writes the misc_items row (Type='AMLNK', name1=C_id, name2=Glcompany,
''' Am3=SpInc) that CheckLinking and GetAM_GLCode read, replacing an earlier one.
''' </summary>
Public Class frmAss
    Inherits Form

    Private WithEvents LstComp As New ListBox With {.Dock = DockStyle.Fill}
    Private WithEvents CmdOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom}
    Private Companies As New JALRIVIATable

    Public Sub New()
        Text = GLMDATitle & " Link " & Glcompany
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(LstComp)
        Controls.Add(CmdOK)
        AcceptButton = CmdOK
    End Sub

    Private Sub frmAss_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Companies.OpenTable("SELECT C_id, C_Name FROM U_Company ORDER BY C_Name", CnnSQL)
        LstComp.DataSource = Companies
        LstComp.DisplayMember = "C_Name"
        LstComp.ValueMember = "C_id"
        If Companies.Rows.Count > 0 Then LstComp.SelectedIndex = 0
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles CmdOK.Click
        If LstComp.SelectedIndex < 0 Then Exit Sub
        Using Cmd As New OdbcCommand("DELETE FROM misc_items WHERE Type='AMLNK' AND name2=? AND Am3=?", CnnComp)
            Cmd.Parameters.AddWithValue("name2", Trim(Glcompany))
            Cmd.Parameters.AddWithValue("Am3", SpInc)
            Cmd.ExecuteNonQuery()
            Cmd.CommandText = "INSERT INTO misc_items (Type, name1, name2, Am3) VALUES ('AMLNK', ?, ?, ?)"
            Cmd.Parameters.Insert(0, New OdbcParameter("name1", CStr(LstComp.SelectedValue)))
            Cmd.ExecuteNonQuery()
        End Using
        Close()
    End Sub
End Class
