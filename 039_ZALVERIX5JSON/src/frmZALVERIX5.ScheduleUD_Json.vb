' Builds the ZALVERIXScheduleUD JSON object from the ret_taxes rows of type SCHUD whose amt_recd
' is not '0' for the current code. A first pass over the rows adds up totals, and a second pass
' writes one ScheduleUD array element per row. From 2014 on, the row whose name_bank equals GlYear
' is left out of the array and supplies CurBalCFNY instead. The text starts with a key and ends
' with a comma, so it is only valid inside an enclosing object that has further members.
Imports ADODB

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    Public Sub ScheduleUD_JSON()

        Dim CapSur As Double, CapSur54EC As Double
        Dim clsMain As New clsMain

        Dim Rs As New ADODB.Recordset, rsFact As New Recordset, RsTYpe As New Recordset
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        rsFact.CursorLocation = CursorLocationEnum.adUseClient
        RsTYpe.CursorLocation = CursorLocationEnum.adUseClient
        Dim Total1 As Double = 0
        Dim totA1 As Double = 0
        Dim totA2 As Double = 0
        Dim totA3 As Double = 0

        WriteJSON("""ZALVERIXScheduleUD"":")
        WriteJSON("{")
        ' Single quotes in Glcode are doubled so the SQL literal stays intact.
        Rs.Open("select * from ret_taxes where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type = 'SCHUD' and amt_recd <> '0'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, CommandTypeEnum.adCmdUnspecified)
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()
            Do While Not Rs.EOF
                ' Total1 adds last_amt for every row, whatever the year, while totA1 and totA2
                ' only add when the year test passes.
                Total1 = Total1 + Val(Rs.Fields("last_amt").Value & "")
                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then
                    totA1 = totA1 + Val(Rs.Fields("amt_recd").Value & "")
                    totA2 = totA2 + Val(Rs.Fields("rate_intt").Value & "")
                    If (Rs.Fields("name_bank").Value & "") = mdMain.GlYear Then
                        ' This line assigns rather than adds, so the last matching row wins; a row
                        ' with name_bank "2015-16" and last_amt 500 gives CurBalCFNY 500.
                        totA3 = Val(Rs.Fields("last_amt").Value & "")
                    End If
                End If
                Rs.MoveNext()
            Loop
            Dim tmpStr As String = ""
            Dim blnWrite As Boolean = False
            Dim Count As Boolean = False
            Rs.MoveFirst()
            Do While Not Rs.EOF
                ' For GlYear "2015-16", Mid gives "2015" and Val gives 2015, so that year's row is
                ' skipped; before 2014 every row is written.
                If ((Rs.Fields("name_bank").Value & "") = mdMain.GlYear) And (Val(Mid(mdMain.GlYear, 1, 4)) >= 2014) Then
                    blnWrite = False
                Else
                    blnWrite = True
                    If Count = False Then
                        WriteJSON("""ScheduleUD"":")
                        WriteJSON("[")
                        Count = True
                    End If
                    ' tmpStr is empty before the first element and "," afterwards, so elements are
                    ' separated without a leading comma.
                    WriteJSON(tmpStr & "{")
                    WriteJSON("""AssYr"":""" & Rs.Fields("name_bank").Value & "" & """"c & ",")
                    WriteJSON("""AmtBFUD"":" & Val(Rs.Fields("amt_recd").Value & "") & ",")
                    WriteJSON("""AdjustAccTax115BADAmt"":0,")
                    WriteJSON("""AmtDeprSOCY"":" & Val(Rs.Fields("Rate_intt").Value & "") & ",")
                    WriteJSON("""BalCFNY"":" & Val(Rs.Fields("Last_amt").Value & "") & ",")
                    WriteJSON("""AmtBFUAllow"":0,")
                    WriteJSON("""AmtAllowSOCY"":0,")
                    WriteJSON("""AllowBalCFNY"":0")
                    tmpStr = ","
                End If
                Rs.MoveNext()
                If Count = True And blnWrite = True Then WriteJSON("}")
            Loop
            ' When no row was written, neither the ScheduleUD key nor its array appears.
            If Count = True Then WriteJSON("],")
        End If
        WriteJSON("""CurrAssYr"":""" & mdMain.GlYear & """,")
        WriteJSON("""CurBalCFNY"":" & (totA3) & ",")
        WriteJSON("" & """CurAllowBalCFNY"":0,")
        WriteJSON("" & """TotBFUDepritAmt"":" & totA1 & ",")
        WriteJSON("" & """TotAdjustAccTax115BADAmt"":0,")
        WriteJSON("" & """TotCurYrdepritSetoffInc"":" & (totA2) & ",")
        ' Format "###0" rounds to a whole number with no grouping; the other totals are written
        ' unformatted.
        WriteJSON("" & """TotDepritBalCFNY"":" & Format(Val(Total1), "###0") & ",")
        WriteJSON("" & """TotBFUAllowAmt"":0,")
        WriteJSON("" & """TotCurYrAllowSetoffInc"":0,")
        WriteJSON("" & """TotalBalCFNY"":0")
        WriteJSON("}" & ",")
        Rs.Close()

        Rs = Nothing
    End Sub

End Class
