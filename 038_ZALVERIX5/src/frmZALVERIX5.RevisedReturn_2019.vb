' Appends revision details (receipt number, original filing date, notice date) as XML lines to the
' file at ClientPath & "_Dup", reading them through one client-side ADODB recordset. When
' GLRetType is "R", values come from ret_1 for the current code. Otherwise they come from the
' efile row of type DATE9, for return type "18", or for "14" when the year is before 2020. Each
' branch writes only if a row exists, then closes the recordset.
Imports ADODB

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    Private Sub Rev_2019()
        Dim rsrev As New ADODB.Recordset
        rsrev.CursorLocation = CursorLocationEnum.adUseClient
        Dim objWriter As System.IO.FileStream
        Dim Record As String


        Dim objWriter2 As System.IO.FileStream
        Dim Record2 As String

        Dim objWriter3 As System.IO.FileStream
        Dim Record3 As String

        '''''''''''''''' revision ''''''''''''''''''''''


        If GLRetType = "R" Then
            ' Single quotes in the code are doubled so the value stays inside the SQL literal;
            ' only the first returned row is read below.
            rsrev.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsrev.RecordCount > 0 Then
                ' FileMode.Append creates the file if missing and adds to its end, so these lines
                ' follow whatever was written there earlier.
                objWriter = New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
                Dim swWriter = New System.IO.StreamWriter(objWriter)
                Record = ""
                swWriter.WriteLine("      <ReceiptNo>" & rsrev("rev_rect").Value & "" & "</ReceiptNo>")
                swWriter.WriteLine("      <OrigRetFiledDate>" & MdaDate(rsrev("rev_date").Value & "") & "</OrigRetFiledDate>")
                ' In this branch only type "18" also gets the notice date.
                If TempReturnType = "18" Then
                    swWriter.WriteLine("      <NoticeDateUnderSec>" & MdaDate(rsrev("date1").Value & "") & "</NoticeDateUnderSec>")
                End If

                swWriter.Close()
            End If

            rsrev.Close()

        Else
            If TempReturnType = "18" Then
                rsrev.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsrev.RecordCount > 0 Then
                    objWriter2 = New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
                    Dim swWriter2 = New System.IO.StreamWriter(objWriter2)
                    Record2 = ""

                    ' Here the receipt number and original date come from txt1 and date3 instead
                    ' of rev_rect and rev_date.
                    swWriter2.WriteLine("      <ReceiptNo>" & rsrev("txt1").Value & "" & "</ReceiptNo>")
                    swWriter2.WriteLine("      <OrigRetFiledDate>" & MdaDate(rsrev("date3").Value & "") & "</OrigRetFiledDate>")

                    swWriter2.WriteLine("      <NoticeDateUnderSec>" & MdaDate(rsrev("date1").Value & "") & "</NoticeDateUnderSec>")
                    swWriter2.Close()
                End If

                rsrev.Close()

            ElseIf TempReturnType = "14" And Val(Mid(GlYear, 1, 4)) < 2020 Then
                rsrev.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsrev.RecordCount > 0 Then
                    objWriter3 = New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
                    Dim swWriter3 = New System.IO.StreamWriter(objWriter3)
                    Record3 = ""


                    ' Type "14" writes only the notice date.
                    swWriter3.WriteLine("      <NoticeDateUnderSec>" & MdaDate(rsrev("date1").Value & "") & "</NoticeDateUnderSec>")
                    swWriter3.Close()
                End If

                rsrev.Close()
            End If

        End If
    End Sub

End Class
