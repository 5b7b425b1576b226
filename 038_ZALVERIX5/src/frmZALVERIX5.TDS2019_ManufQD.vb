' Appends two XML fragments to the file named by ClientPath & "_Dup", using rows read through the
' shared ADODB connection con. FillTDS2019 writes a ScheduleTDS2 block from TDS rows in ret_taxes
' for the current code, with one entry per row and a closing total of claimed amounts. ADDManu
' writes a RawMaterial block from QD_M rows in ret_dep1, but only for years from 2018 on. Both
' methods open the file in Append mode, so the order in which they are called decides where each
' block sits in the file. Each method closes its own writer before returning.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.IO
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form
    Private Sub FillTDS2019()
        ' Append mode adds to the end of the file and creates it if absent. The writer is closed
        ' even when no rows match.
        Dim d_Fs As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim writeDupData As New StreamWriter(d_Fs)
        ' This sums last_amt over all rows and is written once, after the loop, as
        ' TotalTDSonOthThanSals.
        Dim d_lineLo As Double = 0
        Dim d_str As String
        d_str = ""
        Dim rsTDS As New ADODB.Recordset
        rsTDS.CursorLocation = CursorLocationEnum.adUseClient
        ' Quotes in the code are doubled before it goes into the SQL. The val(x & '') tests treat
        ' a null as zero, so a row qualifies only if bank_amt or circle is nonzero. The client
        ' cursor makes RecordCount reliable.
        rsTDS.Open("select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' When no rows match, not even the empty ScheduleTDS2 wrapper is written.
        If rsTDS.RecordCount > 0 Then
            d_str = "<ScheduleTDS2>"
            writeDupData.WriteLine(d_str)
            rsTDS.MoveFirst()
            Do While rsTDS.EOF = False
                d_str = "<TDSOthThanSalaryDtls>"
                writeDupData.WriteLine(d_str)
                d_str = "<TDSCreditName>S</TDSCreditName>"
                writeDupData.WriteLine(d_str)
                d_str = "<TANOfDeductor>" & rsTDS!tan & "</TANOfDeductor>"
                writeDupData.WriteLine(d_str)
                ' Appending "" turns a null field into an empty string, so Val returns 0 and this
                ' optional pair is skipped.
                If Val(rsTDS!Circle & "") > 0 Then
                    d_str = "<DeductedYr>" & rsTDS!year & "" & "</DeductedYr>"
                    writeDupData.WriteLine(d_str)
                    d_str = "<BroughtFwdTDSAmt>" & Val(rsTDS!Circle & "") & "</BroughtFwdTDSAmt>"
                    writeDupData.WriteLine(d_str)
                End If
                d_str = "<TaxDeductCreditDtls>"
                writeDupData.WriteLine(d_str)
                ' The deducted amount is left out unless it is positive, while TaxClaimedOwnHands
                ' below is always written.
                If Val(rsTDS!bank_amt & "") > 0 Then
                    d_str = "<TaxDeductedOwnHands>" & Val(rsTDS!bank_amt & "") & "</TaxDeductedOwnHands>"
                    writeDupData.WriteLine(d_str)
                End If
                d_str = "<TaxClaimedOwnHands>" & Val(rsTDS!last_amt & "") & "</TaxClaimedOwnHands>"
                writeDupData.WriteLine(d_str)
                d_lineLo = d_lineLo + Val(rsTDS!last_amt & "")
                d_str = "</TaxDeductCreditDtls>"
                writeDupData.WriteLine(d_str)
                d_str = "<GrossAmount>" & Val(rsTDS!amt_recd & "") & "</GrossAmount>"
                writeDupData.WriteLine(d_str)
                If Trim(rsTDS!s_wift & "") <> "" Then
                    d_str = "<HeadOfIncome>" & rsTDS!s_wift & "" & "</HeadOfIncome>"
                    writeDupData.WriteLine(d_str)
                End If
                ' & binds looser than + and -, so the sum is computed first. For example, circle
                ' 500, bank_amt 1200 and last_amt 900 give 800.
                d_str = "<AmtCarriedFwd>" & Val(rsTDS!Circle & "") + Val(rsTDS!bank_amt & "") - Val(rsTDS!last_amt & "") & "</AmtCarriedFwd>"
                writeDupData.WriteLine(d_str)
                d_str = "</TDSOthThanSalaryDtls>"
                writeDupData.WriteLine(d_str)
                rsTDS.MoveNext()
            Loop
            d_str = "<TotalTDSonOthThanSals>" & d_lineLo & "</TotalTDSonOthThanSals>"
            writeDupData.WriteLine(d_str)
            d_str = "</ScheduleTDS2>"
            writeDupData.WriteLine(d_str)
        End If
        rsTDS.Close()
        writeDupData.Close()
    End Sub
    Private Sub ADDManu()
        Dim tot2 As Double
        Dim rs As ADODB.Recordset
        Dim d_Fs As FileStream
        Dim str As String
        Dim writeDupData As StreamWriter
        tot2 = 0
        ' Mid takes the first four characters, so "2019-20" gives 2019 and passes.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then

            rs = New ADODB.Recordset
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and (d_type='QD_M')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                ' The file is opened only when rows exist, which is why the writer is closed
                ' inside this branch while rs.Close runs in both cases.
                d_Fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
                writeDupData = New StreamWriter(d_Fs)
                str = ""
                writeDupData.WriteLine("<RawMaterial>")
                Do While rs.EOF = False
                    writeDupData.WriteLine("<QuantitDet>")
                    ' The description is trimmed, cut to 25 characters and then XML-escaped, so
                    ' the escaped text may be longer than 25. The other fields pass through Val,
                    ' so they are always plain numbers.
                    writeDupData.WriteLine("<ItemName>" & System.Security.SecurityElement.Escape(Mid(Trim(rs("descr") & ""), 1, 25)) & "</ItemName>")
                    writeDupData.WriteLine("<UnitOfMeasure>" & Val(rs("grp") & "") & "</UnitOfMeasure>")
                    writeDupData.WriteLine("<OpeningStock>" & Val(rs("fig_1") & "") & "</OpeningStock>")
                    writeDupData.WriteLine("<PurchaseQty>" & Val(rs("fig_2") & "") & "</PurchaseQty>")
                    writeDupData.WriteLine("<PrevYrConsum>" & Val(rs("name") & "") & "</PrevYrConsum>")
                    writeDupData.WriteLine("<SaleQty>" & Val(rs("fig_3") & "") & "</SaleQty>")
                    writeDupData.WriteLine("<ClgStock>" & Val(rs("fig_4") & "") & "</ClgStock>")
                    writeDupData.WriteLine("<yldFinisProd>" & Val(rs("fig_6") & "") & "</yldFinisProd>")
                    writeDupData.WriteLine("<PercentYld>" & Val(rs("fig_7") & "") & "</PercentYld>")
                    writeDupData.WriteLine("<AnyShortExces>" & Val(rs("fig_5") & "") & "</AnyShortExces>")
                    writeDupData.WriteLine("</QuantitDet>")

                    rs.MoveNext()
                Loop
                writeDupData.WriteLine("</RawMaterial>")
                writeDupData.Close()
            End If
            rs.Close()
        End If
    End Sub
End Class
