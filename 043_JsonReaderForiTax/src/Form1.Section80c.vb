' Reads deduction amounts from the ScheduleVIA.DeductUndChapVIA object of the parsed FITR JSON and
' stores each nonzero one through ExecuteSQL against dCompany. Every row is keyed by
' ModMain.GlCode plus a fixed Sno per section, so the caller must load FITR and set GlCode before
' calling XMLSection80c. Each section writes a pair of rows: Deduction gets the amount as both
' paid and allowed, while Deduction1 gets only the paid amount. This method deletes nothing first,
' so calling it twice for the same code inserts the rows again.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Xml

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Handles eleven sections with at most two inserts each, so one call runs up to 22 statements
    ''' and possibly none.
    ''' </summary>
    Public Sub XMLSection80c()
        Dim t As New JALRIVIATable()
        ' If FITR has no ScheduleVIA token, the method writes no rows and raises no message.
        Dim ScheduleVIA As Newtonsoft.Json.Linq.JObject = FITR.SelectToken("ScheduleVIA")
        If ScheduleVIA IsNot Nothing Then
            ' A missing DeductUndChapVIA object is likewise skipped silently.
            Dim DeductUndChapVIA As Newtonsoft.Json.Linq.JObject = ScheduleVIA.SelectToken("DeductUndChapVIA")

            If DeductUndChapVIA IsNot Nothing Then

                ' Each token is converted to a string so that Val can parse it. A key absent from
                ' the JSON gives Nothing, which Val reads as zero, so that section is skipped.
                Dim Section80C As String = DeductUndChapVIA.SelectToken("Section80C")
                Dim Section80CCC As String = DeductUndChapVIA.SelectToken("Section80CCC")
                Dim Section80D As String = DeductUndChapVIA.SelectToken("Section80D")
                Dim Section80DDB As String = DeductUndChapVIA.SelectToken("Section80DDB")
                Dim Section80E As String = DeductUndChapVIA.SelectToken("Section80E")
                Dim Section80DD As String = DeductUndChapVIA.SelectToken("Section80DD")
                Dim Section80G As String = DeductUndChapVIA.SelectToken("Section80G")
                Dim Section80GG As String = DeductUndChapVIA.SelectToken("Section80GG")
                Dim Section80U As String = DeductUndChapVIA.SelectToken("Section80U")
                Dim Section80RRB As String = DeductUndChapVIA.SelectToken("Section80RRB")

                Dim Section80QQB As String = DeductUndChapVIA.SelectToken("Section80QQB")


                ' Val reads the leading numeric part of the string, so "150000" yields 150000, and
                ' that number is concatenated into both statements. A value of 0 or text with no
                ' leading digits writes nothing for the section.
                If Val(Section80C) <> 0 Then
                    ' Sno values are fixed per section, not sequential: 80C 0, 80CCC 1, 80D 2,
                    ' 80DD 3, 80DDB 4, 80E 5, 80G 6, 80GG 7, 80U 26, 80QQB 28, 80RRB 29.
                    ExecuteSQL("Insert Into Deduction (Code,Sno,Paid_Amt,Allow_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',0," & Val(Section80C) & "," & Val(Section80C) & ",'Investment')", dCompany)
                    ' The Deduction1 row repeats the Code, Sno and description of the Deduction
                    ' row but has no Allow_Amt column in its insert.
                    ExecuteSQL("Insert Into Deduction1 (Code,Sno,Paid_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',0," & Val(Section80C) & ",'Investment')", dCompany)


                End If
                If Val(Section80CCC) <> 0 Then
                    ExecuteSQL("Insert Into Deduction (Code,Sno,Paid_Amt,Allow_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',1," & Val(Section80CCC) & "," & Val(Section80CCC) & ",'Contribution to Pension Fund')", dCompany)
                    ExecuteSQL("Insert Into Deduction1 (Code,Sno,Paid_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',1," & Val(Section80CCC) & ",'Contribution to Pension Fund')", dCompany)


                End If
                If Val(Section80D) <> 0 Then
                    ExecuteSQL("Insert Into Deduction (Code,Sno,Paid_Amt,Allow_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',2," & Val(Section80D) & "," & Val(Section80D) & ",'Mediclaim')", dCompany)
                    ExecuteSQL("Insert Into Deduction1 (Code,Sno,Paid_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',2," & Val(Section80D) & ",'Mediclaim')", dCompany)


                End If
                If Val(Section80DDB) <> 0 Then
                    ExecuteSQL("Insert Into Deduction (Code,Sno,Paid_Amt,Allow_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',4," & Val(Section80DDB) & "," & Val(Section80DDB) & ",'Medical Treatment Specified Decease')", dCompany)
                    ExecuteSQL("Insert Into Deduction1 (Code,Sno,Paid_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',4," & Val(Section80DDB) & ",'Medical Treatment Specified Decease')", dCompany)


                End If
                If Val(Section80E) <> 0 Then
                    ExecuteSQL("Insert Into Deduction (Code,Sno,Paid_Amt,Allow_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',5," & Val(Section80E) & "," & Val(Section80E) & ",'Intrest on Loan For Heigher Education')", dCompany)
                    ExecuteSQL("Insert Into Deduction1 (Code,Sno,Paid_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',5," & Val(Section80E) & ",'Intrest on Loan For Heigher Education')", dCompany)


                End If
                ' Checked after 80E yet given Sno 3, so the Sno does not follow the order of these
                ' blocks.
                If Val(Section80DD) <> 0 Then
                    ExecuteSQL("Insert Into Deduction (Code,Sno,Paid_Amt,Allow_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',3," & Val(Section80DD) & "," & Val(Section80DD) & ",'Medical Treatment of Handicapt Dependent')", dCompany)
                    ExecuteSQL("Insert Into Deduction1 (Code,Sno,Paid_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',3," & Val(Section80DD) & ",'Medical Treatment of Handicapt Dependent')", dCompany)


                End If
                If Val(Section80G) <> 0 Then
                    ExecuteSQL("Insert Into Deduction (Code,Sno,Paid_Amt,Allow_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',6," & Val(Section80G) & "," & Val(Section80G) & ",'Donation')", dCompany)
                    ExecuteSQL("Insert Into Deduction1 (Code,Sno,Paid_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',6," & Val(Section80G) & ",'Donation')", dCompany)


                End If
                If Val(Section80GG) <> 0 Then
                    ExecuteSQL("Insert Into Deduction (Code,Sno,Paid_Amt,Allow_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',7," & Val(Section80GG) & "," & Val(Section80GG) & ",'80GG')", dCompany)
                    ExecuteSQL("Insert Into Deduction1 (Code,Sno,Paid_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',7," & Val(Section80GG) & ",'80GG')", dCompany)


                End If
                ' The Sno jumps from 7 to 26 here, leaving a gap between the earlier sections and
                ' the last three.
                If Val(Section80U) <> 0 Then
                    ExecuteSQL("Insert Into Deduction (Code,Sno,Paid_Amt,Allow_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',26," & Val(Section80U) & "," & Val(Section80U) & ",'Permanent Physical Disability')", dCompany)
                    ' Among all the sections, only the 80U Deduction1 insert also sets Flag1 to
                    ' True.
                    ExecuteSQL("Insert Into Deduction1 (Code,Sno,Paid_Amt,Descr,Flag1) VALUES ( '" & ModMain.GlCode & "',26," & Val(Section80U) & ",'Permanent Physical Disability',True)", dCompany)


                End If
                ' 80RRB takes Sno 29 although it is checked before 80QQB, which takes 28.
                If Val(Section80RRB) <> 0 Then
                    ExecuteSQL("Insert Into Deduction (Code,Sno,Paid_Amt,Allow_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',29," & Val(Section80RRB) & "," & Val(Section80RRB) & ",'Royalty income of Authors')", dCompany)
                    ExecuteSQL("Insert Into Deduction1 (Code,Sno,Paid_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',29," & Val(Section80RRB) & ",'Royalty income of Authors')", dCompany)


                End If
                If Val(Section80QQB) <> 0 Then
                    ' This is the last section. After it the method returns without reporting how
                    ' many rows were written.
                    ExecuteSQL("Insert Into Deduction (Code,Sno,Paid_Amt,Allow_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',28," & Val(Section80QQB) & "," & Val(Section80QQB) & ",'Royalty on Patent')", dCompany)
                    ExecuteSQL("Insert Into Deduction1 (Code,Sno,Paid_Amt,Descr) VALUES ( '" & ModMain.GlCode & "',28," & Val(Section80QQB) & ",'Royalty on Patent')", dCompany)


                End If

            End If


        End If
    End Sub

End Class
