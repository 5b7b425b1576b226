' GenAADHAR and ADDSTR of this form, copied from 033_ZALVERIX3JSON/src/frmZALVERIX3.GenBank_ScheduleH.vb (there they are
' private members of frmZALVERIX3, in a file with members this form has in its own versions, and read
' through Connection2; here the connection is con).
Imports System.IO
Imports ADODB
Partial Public Class frmZALVERIX2
    ''' <summary>
    ''' Writes the Aadhaar and passport lines from the first ret_1 row for Glcode. Years are read
    ''' from the first four characters of GlYear; Val gives 0 for non-digits, so a blank year counts
    ''' as before 2017.
    ''' </summary>
    Private Sub GenAADHAR()
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ts As New StreamWriter(fs)
        Dim TempSTR As String = ""

        Dim gblRecordSet As New ADODB.Recordset
        gblRecordSet.CursorLocation = CLng(CursorLocationEnum.adUseClient)
        Dim flgb As Boolean = False
        gblRecordSet.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If gblRecordSet.RecordCount > 0 Then
            gblRecordSet.MoveFirst()
            If gblRecordSet.Fields("old_ward").Value & "" <> "" Then
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    TempSTR = "<AadhaarCardFlg>Y</AadhaarCardFlg>"
                    ts.WriteLine(TempSTR)
                End If
                ' From 2017, a value longer than 20 characters is written as an enrolment ID. For
                ' example, a 28-character value in 2018 becomes AadhaarEnrolmentId, while a
                ' 12-digit value stays AadhaarCardNo. Before 2017 it is always AadhaarCardNo.
                If Len(gblRecordSet.Fields("old_ward").Value & "") > 20 And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                    TempSTR = "<AadhaarEnrolmentId>" & gblRecordSet.Fields("old_ward").Value & "</AadhaarEnrolmentId>"
                Else
                    TempSTR = "<AadhaarCardNo>" & gblRecordSet.Fields("old_ward").Value & "</AadhaarCardNo>"
                End If
                ts.WriteLine(TempSTR)
                flgb = True
            End If
        End If
        ' Flag N is written only when no Aadhaar value was written.
        If flgb = False And Val(Mid(GlYear, 1, 4)) < 2017 Then
            TempSTR = "<AadhaarCardFlg>N</AadhaarCardFlg>"
            ts.WriteLine(TempSTR)
        End If
        ' The passport number is written only before 2017, and only when the field is not empty.
        If gblRecordSet.RecordCount > 0 And Val(Mid(GlYear, 1, 4)) < 2017 Then
            gblRecordSet.MoveFirst()
            If gblRecordSet.Fields("old_ass_name").Value & "" <> "" Then
                TempSTR = "<PassportNo>" & gblRecordSet.Fields("old_ass_name").Value & "</PassportNo>"
                ts.WriteLine(TempSTR)
                flgb = True
            End If
        End If

        gblRecordSet.Close()
        ts.Close()
    End Sub

    ''' <summary>
    ''' Appends one line to ClientPath &amp; "_Dup", opening and closing the file on each call.
    ''' </summary>
    Private Sub ADDSTR(ByVal TempSTR As String)
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ts As New StreamWriter(fs)
        Dim t2str As String = ""
        ts.WriteLine(TempSTR)
        ts.Close()
    End Sub
End Class
