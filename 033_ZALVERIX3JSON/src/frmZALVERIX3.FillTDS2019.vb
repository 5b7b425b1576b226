' Appends TDS schedule tags for a return to the file named by ClientPath plus "_Dup", one schedule
' per method, read from the ret_taxes rows of the current Glcode with D_type 'TDS'. FillTDS_3_2019
' covers rows whose nat_payment is 'Sale of Property' and writes ScheduleTDS3, while FillTDS2019
' covers every other row and writes ScheduleTDS2. Both open, append and close the file themselves,
' so their output lands in the file in whatever order they are called. Each row becomes one detail
' block, and a closing total sums the claimed amounts.
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports ADODB
Imports System
Imports System.IO
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Drawing.Printing
Imports ZALVERIX_3JSON.clsGeneratePDF
Imports System.Drawing.Imaging
Imports ZALVERIX_3JSON.XMLValidate
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form
#Region "Generate Json Code"
    ''' <summary>
    ''' Writes ScheduleTDS3 for property-sale rows; the row loop is the same as in FillTDS2019,
    ''' apart from the tag names and the buyer PAN tag.
    ''' </summary>
    Private Sub FillTDS_3_2019()
        Dim ttdsonsal As Double = 0
        ' Append mode creates the file if it is missing and keeps any earlier content, so the
        ' schedule is added after whatever was written before this call.
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs)
        Dim Str As String = ""

        Dim rs As New Recordset
        ' A client-side cursor is used so that RecordCount holds the real row count, which the
        ' check before the loop depends on.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Try
        ' Quotes in Glcode are doubled to keep the literal intact; the filter keeps only rows
        ' where bank_amt or circle is not zero.
        rs.Open("select * from ret_taxes where nat_payment='Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            Str = "<ScheduleTDS3>"
            sw.WriteLine(Str)
            rs.MoveFirst()
            While rs.EOF = False
                Str = "<TDS3onOthThanSalDtls>"
                sw.WriteLine(Str)
                Str = "<TDSCreditName>S</TDSCreditName>"
                sw.WriteLine(Str)
                Str = "<PANOfBuyerTenant>" & rs.Fields("tan").Value & "</PANOfBuyerTenant>"
                sw.WriteLine(Str)
                ' Null fields become an empty string, which Val reads as 0, so a missing Circle
                ' skips the brought-forward tags.
                If Val(rs.Fields("Circle").Value & "") > 0 Then
                    Str = "<DeductedYr>" & rs.Fields("year").Value & "" & "</DeductedYr>"
                    sw.WriteLine(Str)
                    Str = "<BroughtFwdTDSAmt>" & Val(rs.Fields("Circle").Value & "") & "</BroughtFwdTDSAmt>"
                    sw.WriteLine(Str)
                End If
                Str = "<TaxDeductCreditDtls>"
                sw.WriteLine(Str)
                If Val(rs.Fields("bank_amt").Value & "") > 0 Then
                    Str = "<TaxDeductedOwnHands>" & Val(rs.Fields("bank_amt").Value & "") & "</TaxDeductedOwnHands>"
                    sw.WriteLine(Str)
                End If
                Str = "<TaxClaimedOwnHands>" & Val(rs.Fields("last_amt").Value & "") & "</TaxClaimedOwnHands>"
                sw.WriteLine(Str)
                ' TaxClaimedOwnHands is written for every row, even when it is 0, and the same
                ' value feeds the schedule total.
                ttdsonsal = ttdsonsal + Val(rs.Fields("last_amt").Value & "")
                Str = "</TaxDeductCreditDtls>"
                sw.WriteLine(Str)
                Str = "<GrossAmount>" & Val(rs.Fields("amt_recd").Value & "") & "</GrossAmount>"
                sw.WriteLine(Str)

                If Trim(rs.Fields("s_wift").Value & "") <> "" Then
                    Str = "<HeadOfIncome>" & rs.Fields("s_wift").Value & "" & "</HeadOfIncome>"
                    sw.WriteLine(Str)
                End If

                ' The arithmetic runs before the concatenation, so the number itself goes into the
                ' tag. For example, Circle 500 plus bank_amt 1000 minus last_amt 1200 gives 300.
                Str = "<AmtCarriedFwd>" & Val(rs.Fields("Circle").Value & "") + Val(rs.Fields("bank_amt").Value & "") - Val(rs.Fields("last_amt").Value & "") & "</AmtCarriedFwd>"
                sw.WriteLine(Str)
                Str = "</TDS3onOthThanSalDtls>"
                sw.WriteLine(Str)
                rs.MoveNext()
            End While
            Str = "<TotalTDS3OnOthThanSal>" & ttdsonsal & "</TotalTDS3OnOthThanSal>"
            sw.WriteLine(Str)
            Str = "</ScheduleTDS3>"
            sw.WriteLine(Str)
        End If
        Finally
            If rs.State = ObjectStateEnum.adStateOpen Then rs.Close()
            ' Closing the writer also closes the FileStream under it. This runs even when no rows
            ' matched, which leaves the file unchanged.
            sw.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Writes ScheduleTDS2 for every non-property row, using TANOfDeductor and TDSOthThanSalaryDtls
    ''' in place of the property-sale tags.
    ''' </summary>
    Private Sub FillTDS2019()
        Dim ttdsonsal As Double = 0
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs)
        Dim Str As String = ""

        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Try
        ' This nat_payment filter is the complement of the one in FillTDS_3_2019, so each
        ' qualifying row goes to exactly one of the two schedules.
        rs.Open("select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            Str = "<ScheduleTDS2>"
            sw.WriteLine(Str)
            rs.MoveFirst()
            While rs.EOF = False
                Str = "<TDSOthThanSalaryDtls>"
                sw.WriteLine(Str)
                Str = "<TDSCreditName>S</TDSCreditName>"
                sw.WriteLine(Str)
                Str = "<TANOfDeductor>" & rs.Fields("tan").Value & "</TANOfDeductor>"
                sw.WriteLine(Str)
                If Val(rs.Fields("Circle").Value & "") > 0 Then
                    Str = "<DeductedYr>" & rs.Fields("year").Value & "" & "</DeductedYr>"
                    sw.WriteLine(Str)
                    Str = "<BroughtFwdTDSAmt>" & Val(rs.Fields("Circle").Value & "") & "</BroughtFwdTDSAmt>"
                    sw.WriteLine(Str)
                End If
                Str = "<TaxDeductCreditDtls>"
                sw.WriteLine(Str)
                If Val(rs.Fields("bank_amt").Value & "") > 0 Then
                    Str = "<TaxDeductedOwnHands>" & Val(rs.Fields("bank_amt").Value & "") & "</TaxDeductedOwnHands>"
                    sw.WriteLine(Str)
                End If
                Str = "<TaxClaimedOwnHands>" & Val(rs.Fields("last_amt").Value & "") & "</TaxClaimedOwnHands>"
                sw.WriteLine(Str)
                ttdsonsal = ttdsonsal + Val(rs.Fields("last_amt").Value & "")
                Str = "</TaxDeductCreditDtls>"
                sw.WriteLine(Str)
                Str = "<GrossAmount>" & Val(rs.Fields("amt_recd").Value & "") & "</GrossAmount>"
                sw.WriteLine(Str)

                If Trim(rs.Fields("s_wift").Value & "") <> "" Then
                    Str = "<HeadOfIncome>" & rs.Fields("s_wift").Value & "" & "</HeadOfIncome>"
                    sw.WriteLine(Str)
                End If

                Str = "<AmtCarriedFwd>" & Val(rs.Fields("Circle").Value & "") + Val(rs.Fields("bank_amt").Value & "") - Val(rs.Fields("last_amt").Value & "") & "</AmtCarriedFwd>"
                sw.WriteLine(Str)
                Str = "</TDSOthThanSalaryDtls>"
                sw.WriteLine(Str)
                rs.MoveNext()
            End While
            ' The total uses last_amt summed over all rows in this schedule and only covers rows
            ' that passed this method's filter.
            Str = "<TotalTDSonOthThanSals>" & ttdsonsal & "</TotalTDSonOthThanSals>"
            sw.WriteLine(Str)
            Str = "</ScheduleTDS2>"
            sw.WriteLine(Str)
        End If
        Finally
            If rs.State = ObjectStateEnum.adStateOpen Then rs.Close()
            sw.Close()
        End Try
    End Sub

#End Region
End Class
