' Appends lines to a file whose path is ClientPath plus "_Dup", reading rows for the code in
' Glcode through the shared connection con. Fill_SCH copies every txtmem text of one efile type in
' numeric num1 order. Fill_Ori_2019 writes receipt-number and filing-date XML elements, taken from
' ret_1 or from the efile DATE9 row. Opening in append mode means each call adds to what earlier
' calls wrote.
Imports System
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports ADODB
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic

Partial Public Class frmZALVERIX6
    Inherits Form

    Private ClientPath As String
    Private Sub Fill_SCH(ByVal TempType As String)
        Dim fStream As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim w1 As New StreamWriter(fStream)
        Dim temp1 As String
        Dim rs As New Recordset
        temp1 = ""
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes are doubled so the values stay inside the SQL literals. Sorting on
        ' val(num1) is numeric, so "10" follows "9" instead of "1".
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & Replace(TempType, "'", "''") & "' order by val(num1)", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' With a client cursor RecordCount is exact. On zero rows nothing is written, but append
        ' mode has already created the file.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            While Not rs.EOF
                w1.WriteLine(rs.Fields("txtmem").Value)
                rs.MoveNext()
            End While
        End If
        rs.Close()
        w1.Close()
    End Sub

    Private Sub Fill_Ori_2019()
        Dim fStream As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim w1 As New StreamWriter(fStream)
        Try
        Dim temp1 As String
        Dim rs As New Recordset
        temp1 = ""
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
        ' For any ori_rev other than "1", the rev_ columns of ret_1 are used, and each element is
        ' skipped when its value is empty.
        If rs.Fields("ori_rev").Value <> "1" Then     '1 Orginal Filing
            If rs.Fields("rev_rect").Value & "" <> "" Then w1.WriteLine("      <ReceiptNo>" & rs.Fields("rev_rect").Value & "" & "</ReceiptNo>")
            If rs.Fields("rev_date").Value & "" <> "" Then w1.WriteLine("      <OrigRetFiledDate>" & MdaDate(rs.Fields("rev_date").Value & "") & "</OrigRetFiledDate>")
        Else
            rs.Close()
            ' Here OrigRetFiledDate is written even when date2 is empty, unlike the other two
            ' elements.
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                If rs.Fields("txt1").Value & "" <> "" Then w1.WriteLine("      <ReceiptNo>" & rs.Fields("txt1").Value & "" & "</ReceiptNo>")
                w1.WriteLine("      <OrigRetFiledDate>" & MdaDate(rs.Fields("date2").Value & "") & "</OrigRetFiledDate>")
                If rs.Fields("date1").Value & "" <> "" Then w1.WriteLine("      <NoticeDateUnderSec>" & MdaDate(rs.Fields("date1").Value & "") & "</NoticeDateUnderSec>")
            End If
        End If
        End If
        rs.Close()
        Finally
            ' The writer is closed even if a query or field read throws.
            w1.Close()
        End Try
    End Sub

End Class
