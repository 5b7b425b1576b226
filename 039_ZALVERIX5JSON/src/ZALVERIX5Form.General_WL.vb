' Appends the given string as one new line to the file named by ClientPath plus "_Dup", creating
' that file if it does not exist.
Imports System.IO
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Math
Imports System.Windows.Forms.Application
Imports System.Globalization.CultureInfo


Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form

    Private Sub edfunGeneral_WL(ByVal FindStr As String)

        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs)
        sw.WriteLine(FindStr)
        ' Closing the writer flushes the line and closes the underlying stream.
        sw.Close()

    End Sub

End Class
