' Appends revised-return XML elements (receipt number, original filing date, and a notice date for
' return type "18") to the file at ClientPath & "_Dup". If GLRetType is "R", the values come from
' the ret_1 row for GLCode. Otherwise, only for type "18", they come from that code's efile row of
' type DATE9. Nothing is written when no row matches.
Imports System.IO

Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form

    Private Sub Rev_2019()

        Dim rs_ret_1 As New ADODB.Recordset
        rs_ret_1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        If GLRetType = "R" Then

            ' Single quotes in the trimmed code are doubled so the value stays inside the SQL
            ' string literal.
            rs_ret_1.Open("select * from ret_1 where code = '" & Replace(Trim(GLCode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If rs_ret_1.RecordCount > 0 Then

                ' Append mode creates the file if it is missing and writes after any existing
                ' content.
                Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
                Dim sw As New StreamWriter(fs)
                Dim ITRFDate As String = ""

                ' Concatenating "" turns a Null field into an empty string.
                sw.WriteLine("      <ReceiptNo>" & rs_ret_1("rev_rect").Value & "" & "</ReceiptNo>")
                sw.WriteLine("      <OrigRetFiledDate>" & MdaDate(rs_ret_1("rev_date").Value & "") & "</OrigRetFiledDate>")
                If TempReturnType = "18" Then
                    sw.WriteLine("      <NoticeDateUnderSec>" & MdaDate(rs_ret_1("date1").Value & "") & "</NoticeDateUnderSec>")
                End If
                sw.Close()

            End If

            rs_ret_1.Close()

        ElseIf GLRetType <> "R" Then

            If TempReturnType = "18" Then

                rs_ret_1.Open("select * from efile where code = '" & Replace(Trim(GLCode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                If rs_ret_1.RecordCount > 0 Then

                    Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
                    Dim sw As New StreamWriter(fs)
                    Dim ITRFDate As String = ""

                    ' In the efile row, txt1 holds the receipt number and date3 the original
                    ' filing date.
                    sw.WriteLine("      <ReceiptNo>" & rs_ret_1("txt1").Value & "" & "</ReceiptNo>")
                    sw.WriteLine("      <OrigRetFiledDate>" & MdaDate(rs_ret_1("date3").Value & "") & "</OrigRetFiledDate>")
                    sw.WriteLine("      <NoticeDateUnderSec>" & MdaDate(rs_ret_1("date1").Value & "") & "</NoticeDateUnderSec>")
                    sw.Close()

                End If

                rs_ret_1.Close()

            End If

        End If

    End Sub

End Class
