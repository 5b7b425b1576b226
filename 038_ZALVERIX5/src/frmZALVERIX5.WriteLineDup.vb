' Appends one text line to the file named by ClientPath followed by "_Dup".
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    Private Sub edfunGeneral_WL(ByVal FindStr As String)
        ' Append mode creates the file if missing and writes at its end.
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim str1 As New System.IO.StreamWriter(fs1)
        str1.WriteLine(FindStr)
        ' Closing the writer flushes the line and closes fs1.
        str1.Close()
    End Sub
End Class
