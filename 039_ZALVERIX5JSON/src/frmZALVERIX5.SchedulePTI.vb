' Copies schedule PTI data into the client's "_Dup" output file. FillSchPTI writes the stored text
' lines for the current Glcode. OTH_OTHSP writes other-income entries from GLOthIncSp as XML
' elements. Both append, so the order in which they are called sets the file's order.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    Private Sub FillSchPTI()
        Dim FS1 As FileStream
        ' Append mode keeps whatever earlier writers put in the file and adds after it.
        FS1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim str1 As StreamWriter
        str1 = New StreamWriter(FS1)

        Dim strHand As String = ""
        Dim RT As New ADODB.Recordset
        Try

        RT.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        ' val(num1) sorts numerically, so "10" follows "2".
        cmd.CommandText = "select * from efile where code = ?  and type='SCHPTI' order by val(num1)"
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))

        RT.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If RT.RecordCount > 0 Then
            RT.MoveFirst()
            Do While Not RT.EOF
                ' Appending "" turns a Null field into an empty string, which writes a blank line.
                str1.WriteLine(Trim(CStr(RT.Fields("txtmem").Value & "")))
                RT.MoveNext()
            Loop
        End If

        Finally
            If RT.State = ADODB.ObjectStateEnum.adStateOpen Then RT.Close()
            ' Closing the writer flushes buffered lines to the file.
            str1.Close()
        End Try

    End Sub


    Private Sub OTH_OTHSP()
        If GLOthIncSp = "" Then Exit Sub
        ' "Rent^500#Interest^20#" splits into two entries and a trailing empty one, which the loop
        ' skips.
        Dim arrOtherDtls() As String = Split(GLOthIncSp, "#")
        Dim FS2 As FileStream
        FS2 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim str1 As StreamWriter
        str1 = New StreamWriter(FS2)
        Try
        Dim strHand As String = ""
        Dim I As Int32
        For I = 0 To UBound(arrOtherDtls)
            If arrOtherDtls(I) <> "" And arrOtherDtls(I) <> "#" Then
                Dim arrOtherDtlsTLS() As String = Split(arrOtherDtls(I), "^")
                str1.WriteLine("<OthersGrossDtls>")

                str1.WriteLine("<SourceDescription>" + arrOtherDtlsTLS(0) + "</SourceDescription>")
                ' Each non-empty entry needs a "^", because index 1 is read.
                str1.WriteLine("<SourceAmount>" + arrOtherDtlsTLS(1) + "</SourceAmount>")
                str1.WriteLine("</OthersGrossDtls>")
            End If
        Next I
        Finally
            str1.Close()
        End Try

    End Sub
End Class
