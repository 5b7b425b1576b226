' Writes one JSON object of carried-forward balances for the current code and year, built from
' ret_taxes rows of type SCHUD whose amt_recd is not '0'. A first pass over the rows totals three
' amounts and picks out the current-year balance. A second pass writes one array entry per earlier
' year. Fixed fields and the totals come last. It relies on shared state set elsewhere: con,
' Glcode, GlYear, WriteJSON and the indent strings.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports System.Object

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form
    Sub ScheduleUD_JSON()
        Dim clsobj As New clsMain
        Dim rs13 As New ADODB.Recordset
        rs13.CursorLocation = CursorLocationEnum.adUseClient
        Dim rs131 As New ADODB.Recordset
        rs131.CursorLocation = CursorLocationEnum.adUseClient

        Dim rs132 As New ADODB.Recordset
        rs132.CursorLocation = CursorLocationEnum.adUseClient

        Dim x As Double
        Dim rsBal, rsdep, rsInc As Double

        rsBal = 0
        rsdep = 0
        rsInc = 0

        x = 0
        WriteJSON(i6 & qs & "ZALVERIXScheduleUD" & qs & ":")
        WriteJSON(i6 & "{")

        ' Single quotes in Glcode are doubled so they cannot break the SQL literal. The
        ' client-side static cursor makes RecordCount accurate before any rows are read.
        rs13.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'SCHUD' and amt_recd <> '0'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs13.RecordCount > 0 Then
            rs13.MoveFirst()
            Do While Not rs13.EOF
                ' rsBal adds up last_Amt from every row. rsdep and rsInc count only when GlYear
                ' starts with 2014 or later, so GlYear "2015-16" reads as 2015.
                rsBal = rsBal + Val(rs13.Fields("last_Amt").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    rsdep = rsdep + Val(rs13.Fields("Amt_recd").Value & "")
                    rsInc = rsInc + Val(rs13.Fields("rate_intt").Value & "")

                    ' If several rows match GlYear, the last one sets x. If none match, x stays 0
                    ' and CurBalCFNY is written as 0.
                    If rs13.Fields("name_bank").Value & "" = GlYear Then
                        x = Val(rs13.Fields("last_Amt").Value & "")

                    End If
                End If
                rs13.MoveNext()
            Loop

            Dim Del As String = ""
            Dim isvalid = False
            Dim Iscancel = False
            ' The second pass rewinds the same recordset rather than querying again.
            rs13.MoveFirst()
            Do While Not rs13.EOF
                ' From 2014 on, the current-year row is left out of the array, because its balance
                ' is reported through CurBalCFNY.
                If ((rs13.Fields("name_bank").Value & "" = GlYear) And (Val(Mid(GlYear, 1, 4)) >= 2014)) Then
                    isvalid = False
                Else
                    isvalid = True
                    ' The array header is written only at the first included row, and Del puts a
                    ' comma before every entry after the first.
                    If Iscancel = False Then
                        WriteJSON(i7 & qs & "ScheduleUD" & qs & ":")
                        WriteJSON(i7 & "[")
                        Iscancel = True
                    End If
                    WriteJSON(Del & i8 & "{")

                    WriteJSON(i9 & qs & "AssYr" & qs & ":" & qs & rs13.Fields("name_bank").Value & "" & qs & "" & ",")
                    WriteJSON(i9 & qs & "AmtBFUD" & qs & ":" & CStr(Val(rs13.Fields("Amt_recd").Value & "")) & ",")
                    ' The adjustment field name depends on the year: years before 2021 use one
                    ' name, and 2021 onward use the other.
                    If Val(Mid(GlYear, 1, 4)) < 2021 Then
                        WriteJSON(i9 & qs & "AdjustAccTax115BADAmt" & qs & ":" & "0" & ",")
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2021 Then
                        WriteJSON(i9 & qs & "AmtAdjOptTaxUs115BAA" & qs & ":" & "0" & ",")
                    End If
                    WriteJSON(i9 & qs & "AmtDeprSOCY" & qs & ":" & CStr(Val(rs13.Fields("Rate_intt").Value & "")) & ",")
                    WriteJSON(i9 & qs & "BalCFNY" & qs & ":" & CStr(Val(rs13.Fields("Last_amt").Value & "")) & ",")
                    WriteJSON(i9 & qs & "AmtBFUAllow" & qs & ":" & "0" & ",")
                    WriteJSON(i9 & qs & "AmtAllowSOCY" & qs & ":" & "0" & ",")
                    WriteJSON(i9 & qs & "AllowBalCFNY" & qs & ":" & "0")
                    Del = ","
                End If
                rs13.MoveNext()
                ' The brace closes only an entry that was opened. isvalid still describes the row
                ' just written, even though MoveNext has already run.
                If Iscancel = True And isvalid = True Then WriteJSON(i8 & "}")
            Loop
            ' The array closes with a trailing comma because scalar fields follow it.
            If Iscancel = True Then WriteJSON(i7 & "],")
        End If
        WriteJSON(i7 & qs & "CurrAssYr" & qs & ":" & qs & GlYear & "" & qs & ",")
        WriteJSON(i7 & qs & "CurBalCFNY" & qs & ":" & CStr(x) & ",")
        WriteJSON(i7 & qs & "CurAllowBalCFNY" & qs & ":" & "0" & ",")
        WriteJSON(i7 & qs & "TotBFUDepritAmt" & qs & ":" & CStr(rsdep) & ",")
        If Val(Mid(GlYear, 1, 4)) < 2021 Then
            WriteJSON(i7 & qs & "TotAdjustAccTax115BADAmt" & qs & ":" & "0" & ",")
        End If
        WriteJSON(i7 & qs & "TotCurYrdepritSetoffInc" & qs & ":" & CStr(rsInc) & ",")
        ' The format "###0" rounds rsBal to a whole number with no thousands separators.
        WriteJSON(i7 & qs & "TotDepritBalCFNY" & qs & ":" & Format(Val(rsBal), "###0") & ",")
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            WriteJSON(i7 & qs & "TotAmtAdjOptTaxUs115BAA" & qs & ":" & "0" & ",")
        End If
        WriteJSON(i7 & qs & "TotBFUAllowAmt" & qs & ":" & "0" & ",")
        WriteJSON(i7 & qs & "TotCurYrAllowSetoffInc" & qs & ":" & "0" & ",")
        WriteJSON(i7 & qs & "TotalBalCFNY" & qs & ":" & "0")
        ' The closing brace carries a trailing comma.
        WriteJSON(i6 & "},")
        rs13.Close()
        rs13 = Nothing
    End Sub
End Class
