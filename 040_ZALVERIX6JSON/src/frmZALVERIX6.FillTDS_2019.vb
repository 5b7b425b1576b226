' Appends two TDS schedule fragments, in XML form, to the file at ClientPath & "_Dup".
' FillTDS_3_2019 writes ScheduleTDS3 from ret_taxes rows whose nat_payment is 'Sale of Property',
' and FillTDS2019 writes ScheduleTDS2 from the other rows. Each method opens its own append stream
' and a client-side recordset on the shared connection con, filtered by Glcode and D_type 'TDS'.
' It writes one detail block per row, then a total of the claimed amounts. Both methods append, so
' the order in which callers invoke them sets the order of the schedules in the file.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.IO
Partial Public Class frmZALVERIX6
        Inherits System.Windows.Forms.Form
        Private Sub FillTDS_3_2019()
            Dim LastTDS As Double
            Dim RdrTDS1 As ADODB.Recordset
            Dim Filepath As FileStream
            Dim StreamZalverix As StreamWriter
            Dim strWritedtls As String
            Dim StrSql As String
            ' FileMode.Append creates the file if it is missing and writes after any existing
            ' content, so fragments written earlier by other routines to the same path are kept.
            Filepath = New FileStream(ClientPath & "_Dup", FileMode.Append)
            StreamZalverix = New StreamWriter(Filepath)
            LastTDS = 0
            strWritedtls = ""
            RdrTDS1 = New ADODB.Recordset
            ' A client-side static cursor gives a real RecordCount, which the check below relies
            ' on to decide whether to write the schedule at all.
            RdrTDS1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' Concatenating '' turns a Null column into an empty string, so val yields 0 and the
            ' row is kept only if bank_amt or circle is non-zero; single quotes in Glcode are
            ' doubled so the value stays inside the SQL literal.
            StrSql = "select * from ret_taxes where nat_payment='Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'"
            RdrTDS1.Open(StrSql, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' With no matching rows the whole ScheduleTDS3 element is left out rather than written
            ' empty.
            If RdrTDS1.RecordCount > 0 Then
                strWritedtls = "<ScheduleTDS3>"
                StreamZalverix.WriteLine(strWritedtls)
                RdrTDS1.MoveFirst()
                Do While RdrTDS1.EOF = False
                    strWritedtls = "<TDS3onOthThanSalDtls>"
                    StreamZalverix.WriteLine(strWritedtls)
                    strWritedtls = "<TDSCreditName>S</TDSCreditName>"
                    StreamZalverix.WriteLine(strWritedtls)
                    strWritedtls = "<PANOfBuyerTenant>" & RdrTDS1("tan").Value & "</PANOfBuyerTenant>"
                    StreamZalverix.WriteLine(strWritedtls)
                    ' The circle column holds the brought-forward amount, so the year and
                    ' BroughtFwdTDSAmt tags appear only when it is positive.
                    If Val(RdrTDS1("Circle").Value & "") > 0 Then
                        strWritedtls = "<DeductedYr>" & RdrTDS1("year").Value & "" & "</DeductedYr>"
                        StreamZalverix.WriteLine(strWritedtls)
                        strWritedtls = "<BroughtFwdTDSAmt>" & Val(RdrTDS1("Circle").Value & "") & "</BroughtFwdTDSAmt>"
                        StreamZalverix.WriteLine(strWritedtls)
                    End If
                    strWritedtls = "<TaxDeductCreditDtls>"
                    StreamZalverix.WriteLine(strWritedtls)
                    ' TaxDeductedOwnHands is written only for a positive bank_amt, while
                    ' TaxClaimedOwnHands is always written, as 0 when last_amt is empty.
                    If Val(RdrTDS1("bank_amt").Value & "") > 0 Then
                        strWritedtls = "<TaxDeductedOwnHands>" & Val(RdrTDS1("bank_amt").Value & "") & "</TaxDeductedOwnHands>"
                        StreamZalverix.WriteLine(strWritedtls)
                    End If
                    strWritedtls = "<TaxClaimedOwnHands>" & Val(RdrTDS1("last_amt").Value & "") & "</TaxClaimedOwnHands>"
                    StreamZalverix.WriteLine(strWritedtls)
                    ' LastTDS sums the claimed amounts of all rows for the TotalTDS3OnOthThanSal
                    ' tag after the loop.
                    LastTDS = LastTDS + Val(RdrTDS1("last_amt").Value & "")
                    strWritedtls = "</TaxDeductCreditDtls>"
                    StreamZalverix.WriteLine(strWritedtls)
                    strWritedtls = "<GrossAmount>" & Val(RdrTDS1("amt_recd").Value & "") & "</GrossAmount>"
                    StreamZalverix.WriteLine(strWritedtls)
                    ' HeadOfIncome is omitted when s_wift is blank or Null.
                    If Trim(RdrTDS1("s_wift").Value & "") <> "" Then
                        strWritedtls = "<HeadOfIncome>" & RdrTDS1("s_wift").Value & "" & "</HeadOfIncome>"
                        StreamZalverix.WriteLine(strWritedtls)
                    End If
                    ' Because & binds looser than + and -, the arithmetic runs first: circle 500,
                    ' bank_amt 1000 and last_amt 1200 give 300 carried forward.
                    strWritedtls = "<AmtCarriedFwd>" & Val(RdrTDS1("Circle").Value & "") + Val(RdrTDS1("bank_amt").Value & "") - Val(RdrTDS1("last_amt").Value & "") & "</AmtCarriedFwd>"
                    StreamZalverix.WriteLine(strWritedtls)
                    strWritedtls = "</TDS3onOthThanSalDtls>"
                    StreamZalverix.WriteLine(strWritedtls)
                    RdrTDS1.MoveNext()
                Loop
                ' The total uses the default Double-to-string conversion, so 1500 is written as
                ' 1500 with no decimals.
                strWritedtls = "<TotalTDS3OnOthThanSal>" & LastTDS & "</TotalTDS3OnOthThanSal>"
                StreamZalverix.WriteLine(strWritedtls)
                strWritedtls = "</ScheduleTDS3>"
                StreamZalverix.WriteLine(strWritedtls)
            End If
            ' Closing the StreamWriter flushes it and also closes the underlying FileStream.
            RdrTDS1.Close()
            StreamZalverix.Close()
        End Sub


        ''' <summary>
        ''' Mirrors FillTDS_3_2019 for payments other than property sales, writing ScheduleTDS2 with
        ''' its own element names.
        ''' </summary>
        Private Sub FillTDS2019()
            Dim LastTDS As Double
            Dim RdrTDS1 As ADODB.Recordset
            Dim Filepath As FileStream
            Dim StreamZalverix As StreamWriter
            Dim strWritedtls As String
            Dim StrSql As String
            Filepath = New FileStream(ClientPath & "_Dup", FileMode.Append)
            StreamZalverix = New StreamWriter(Filepath)
            LastTDS = 0
            strWritedtls = ""
            RdrTDS1 = New ADODB.Recordset
            RdrTDS1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' The <> filter is the complement of the sale query, although a row whose nat_payment
            ' is Null matches neither comparison and is written by neither method.
            StrSql = "select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'"
            RdrTDS1.Open(StrSql, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RdrTDS1.RecordCount > 0 Then
                strWritedtls = "<ScheduleTDS2>"
                StreamZalverix.WriteLine(strWritedtls)
                RdrTDS1.MoveFirst()
                Do While RdrTDS1.EOF = False
                    strWritedtls = "<TDSOthThanSalaryDtls>"
                    StreamZalverix.WriteLine(strWritedtls)
                    strWritedtls = "<TDSCreditName>S</TDSCreditName>"
                    StreamZalverix.WriteLine(strWritedtls)
                    ' The tan column fills TANOfDeductor here, whereas the property-sale schedule
                    ' puts the same column into PANOfBuyerTenant.
                    strWritedtls = "<TANOfDeductor>" & RdrTDS1("tan").Value & "</TANOfDeductor>"
                    StreamZalverix.WriteLine(strWritedtls)
                    If Val(RdrTDS1("Circle").Value & "") > 0 Then
                        strWritedtls = "<DeductedYr>" & RdrTDS1("year").Value & "" & "</DeductedYr>"
                        StreamZalverix.WriteLine(strWritedtls)
                        'USE THIS TAG FOR 18-19
                        strWritedtls = "<BroughtFwdTDSAmt>" & Val(RdrTDS1("Circle").Value & "") & "</BroughtFwdTDSAmt>"
                        StreamZalverix.WriteLine(strWritedtls)
                    End If
                    strWritedtls = "<TaxDeductCreditDtls>"
                    StreamZalverix.WriteLine(strWritedtls)
                    If Val(RdrTDS1("bank_amt").Value & "") > 0 Then
                        strWritedtls = "<TaxDeductedOwnHands>" & Val(RdrTDS1("bank_amt").Value & "") & "</TaxDeductedOwnHands>"
                        StreamZalverix.WriteLine(strWritedtls)
                    End If
                    strWritedtls = "<TaxClaimedOwnHands>" & Val(RdrTDS1("last_amt").Value & "") & "</TaxClaimedOwnHands>"
                    StreamZalverix.WriteLine(strWritedtls)
                    ' As in the sale schedule, only last_amt is totalled; bank_amt and circle
                    ' affect just the per-row carried-forward value.
                    LastTDS = LastTDS + Val(RdrTDS1("last_amt").Value & "")
                    strWritedtls = "</TaxDeductCreditDtls>"
                    StreamZalverix.WriteLine(strWritedtls)
                    strWritedtls = "<GrossAmount>" & Val(RdrTDS1("amt_recd").Value & "") & "</GrossAmount>"
                    StreamZalverix.WriteLine(strWritedtls)
                    If Trim(RdrTDS1("s_wift").Value & "") <> "" Then
                        strWritedtls = "<HeadOfIncome>" & RdrTDS1("s_wift").Value & "" & "</HeadOfIncome>"
                        StreamZalverix.WriteLine(strWritedtls)
                    End If
                    ' Carried forward is brought forward plus deducted minus claimed, and it can
                    ' come out negative when more is claimed than is available.
                    strWritedtls = "<AmtCarriedFwd>" & Val(RdrTDS1("Circle").Value & "") + Val(RdrTDS1("bank_amt").Value & "") - Val(RdrTDS1("last_amt").Value & "") & "</AmtCarriedFwd>"
                    StreamZalverix.WriteLine(strWritedtls)
                    strWritedtls = "</TDSOthThanSalaryDtls>"
                    StreamZalverix.WriteLine(strWritedtls)
                    RdrTDS1.MoveNext()
                Loop
                ' This total tag is TotalTDSonOthThanSals, spelled differently from the
                ' ScheduleTDS3 total.
                strWritedtls = "<TotalTDSonOthThanSals>" & LastTDS & "</TotalTDSonOthThanSals>"
                StreamZalverix.WriteLine(strWritedtls)
                strWritedtls = "</ScheduleTDS2>"
                StreamZalverix.WriteLine(strWritedtls)
            End If
            RdrTDS1.Close()
            ' Closing here releases the append handle, so a later writer can open the same file
            ' again.
            StreamZalverix.Close()
        End Sub

End Class
