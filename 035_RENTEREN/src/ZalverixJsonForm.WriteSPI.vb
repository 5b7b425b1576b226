' Writes one JSON object, preceded by a comma, holding a quoted security code and three numeric
' fields, through successive WriteJSON calls.
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    Private Sub WriteSPI(ByVal Txt1 As String, ByVal txt2 As String, ByVal txt3 As String, ByVal txt4 As String)
        WriteJSON(",{")
        WriteJSON("""SecCode"":""" & Txt1 & """,")
        ' txt2 to txt4 go in unquoted, so each must already be valid JSON value text.
        WriteJSON("""SplRatePercent"":" & txt2 & ","c)
        WriteJSON("""SplRateInc"":" & txt3 & ","c)
        WriteJSON("""SplRateIncTax"":" & txt4)
        WriteJSON("}")
    End Sub


End Class
