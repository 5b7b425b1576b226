' Writes one JSON object of four fields through WriteJSON, starting with the LastComma text so
' that consecutive objects can be separated.
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    Private Sub WriteSPI(Txt1 As String, txt2 As String, txt3 As String, txt4 As String, Optional LastComma As String = "")
        WriteJSON(LastComma & "{")
        WriteJSON("""SecCode"":""" & Txt1 & """" & ",")
        ' The txt2 to txt4 values are written without quotes, so each must already be valid JSON
        ' number text, for example 2.5.
        WriteJSON("""SplRatePercent"":" & txt2 & ",")
        WriteJSON("""SplRateInc"":" & txt3 & ",")
        WriteJSON("""SplRateIncTax"":" & txt4)
        WriteJSON("}")
        LastComma = ","
    End Sub

End Class
