' FillPDFDetails, called by ProcessFolder for the 143(1) intimations (ModMain.ProcessFolder.vb); not in the repo.
' Shaped as its siblings FillPDFDetails1 and 2 (ModMain.PDFDetails_MailDet.vb).
Imports System.Data.Odbc

Partial Module ModMain
    ''' <summary>
    ''' For each MDA_STAT2 row of the section whose add1 is still null: the amount the intimation
    ''' determines ("Net amount refundable: n" or "Net amount payable: n") goes into add1 as
    ''' "Refund n" or "Demand n" ("" if neither), and into the mail record's remark.
    ''' </summary>
    Public Sub FillPDFDetails(ByVal TempSec As String)
        Dim pdfread As New MDAPDFRead.MDAPDF
        Dim rsTemp As New DataTable
        Dim da As New OdbcDataAdapter("Select * from Misc_Items where Type='MDA_STAT2' and name4 = ? and add1 is null", dCompany)
        da.SelectCommand.Parameters.AddWithValue("@name4", TempSec)
        da.Fill(rsTemp)
        For KK As Integer = 0 To rsTemp.Rows.Count - 1
            Dim TempLink As String = rsTemp.Rows(KK).Item("linking") & ""
            Dim TempResult As String = ""
            For Each Line As String In Split(pdfread.GetPDFText(Glserver & "\Intimations" & TempLink), vbLf)
                If Line.StartsWith("Net amount refundable") Then TempResult = "Refund " & Trim(Mid(Line, InStr(Line, ":") + 1))
                If Line.StartsWith("Net amount payable") Then TempResult = "Demand " & Trim(Mid(Line, InStr(Line, ":") + 1))
            Next
            If TempResult <> "" Then FillMailDet2(Mid(TempLink, InStrRev(TempLink, "\") + 1), "Intimation u/s 143(1): " & TempResult)
            Dim cmd As New OdbcCommand("update Misc_Items set add1 = ? where code = ? and Type='MDA_STAT2' and name4 = ?", dCompany)
            cmd.Parameters.AddWithValue("@add1", TempResult)
            cmd.Parameters.AddWithValue("@code", rsTemp.Rows(KK).Item("code") & "")
            cmd.Parameters.AddWithValue("@name4", TempSec)
            cmd.ExecuteNonQuery()
        Next
    End Sub
End Module
