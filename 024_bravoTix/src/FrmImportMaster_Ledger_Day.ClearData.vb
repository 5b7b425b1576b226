' Wipes every stored record for the company code in GlCode after a Yes/No confirmation, sending
' one DELETE per table through ExecuteSQL on CnnSQL. Fixed tables are filtered on that code, while
' three tables are picked by building the code into their names. GLSettFld is set to False before
' the deletes start.
Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Private Sub Button7_Click(sender As System.Object, e As System.EventArgs) Handles Button7.Click
        ' Only a Yes answer runs anything, so No leaves both the data and GLSettFld untouched.
        If MsgBox("Are You Sure To Clear Data?...", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            GLSettFld = False
            ' Single quotes are doubled so the code fits inside a SQL string literal, e.g. O'K
            ' becomes O''K.
            Dim sCode As String = Replace(GlCode, "'", "''")
            ' Closing brackets are doubled for use inside a bracketed table name, e.g. code ABC
            ' targets Maacct_ABC, TrvchrABC and Trvchr_ABC.
            Dim sTbl As String = Replace(GlCode, "]", "]]")
            ExecuteSQL("Delete from [Maacct_" & sTbl & "] Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from Maacct Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from Maacct2 Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from Trvchr Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from VoucherTypeLink Where Code='" & sCode & "'", CnnSQL)
            ' This table matches the code on Proc_Comp instead of Code.
            ExecuteSQL("Delete from ProcessTable Where Proc_Comp='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from Maacct22 Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from [Trvchr" & sTbl & "] Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from [Trvchr_" & sTbl & "] Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from setup Where Code='" & sCode & "'", CnnSQL)
            ' Only this delete and the next trim spaces from the code before matching.
            ExecuteSQL("Delete from AccDateWiseDetail where  code = '" & Trim(sCode) & "'", CnnSQL)
            ExecuteSQL("Delete from AccSmry where  code = '" & Trim(sCode) & "'", CnnSQL)
            ExecuteSQL("Delete from U_Misc Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from U_GSTR2 Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from ProcessRSF Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from CentPlantPurData Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from CentPlantSaleData Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from StockMstr Where Code='" & sCode & "'", CnnSQL)
            ExecuteSQL("Delete from TallyData Where Code='" & sCode & "'", CnnSQL)

            ' Shown after the last delete, whatever the ExecuteSQL calls did.
            MsgBox("Done")
        End If
    End Sub
End Class
