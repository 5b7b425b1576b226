''' <summary>
''' "Change Data Import Method": the chooser of the accounting software whose export is imported. A choice
''' sets the import form's FImpTy (its Load lays the form out for it) and shows the import form.
''' </summary>
Public Class FrmDiffAccSoft
    Inherits Form

    Public Sub New()
        Text = GLMDATitle & " - Data Import Method"
        ClientSize = New Size(280, 196)
        StartPosition = FormStartPosition.CenterScreen
        FormBorderStyle = FormBorderStyle.FixedSingle
        For Each Choice In {({"T", "Tally (XML Files)"}), ({"FARV", "FarVision (Excel Files)"}), ({"BUSYXLS", "Busy (Excel Files)"}),
                            ({"MDAXLS", "MDA (Excel Files)"}), ({"MDATATXT", "MDA Tally Txt File"})}
            Dim Btn As New Button With {.Name = "Cmd" & Choice(0), .Tag = Choice(0), .Text = Choice(1), .Size = New Size(260, 32),
                                        .Location = New Point(10, 10 + 36 * Controls.Count)}
            AddHandler Btn.Click, AddressOf Choose
            Controls.Add(Btn)
        Next
    End Sub

    Private Sub Choose(ByVal sender As Object, ByVal e As EventArgs)
        FrmImportMaster_Ledger_Day.FImpTy = sender.Tag
        FrmImportMaster_Ledger_Day.Show()
        Close()
    End Sub
End Class
