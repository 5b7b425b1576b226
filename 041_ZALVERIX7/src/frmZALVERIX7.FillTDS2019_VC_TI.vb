' Appends XML fragments for three return schedules to the file named by ClientPath plus "_Dup",
' reading the client selected by Glcode through the shared ADODB connection con. FillTDS2019 loops
' over rows from ret_taxes and writes one detail block per row plus a total, while Fill_VC_2014
' and Fill_TI_2014 read the first D_CONTR row from efile. Each method opens the file in Append
' mode and closes its writer, so fragments land in the order the methods are called. Year checks
' use the first four characters of GlYear, and Fill_TI_2014 also adds to the shared GLTI2018
' accumulator, so calling it twice adds twice.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.IO
Imports System
Partial Public Class frmZALVERIX7
	Inherits System.Windows.Forms.Form

    Private Sub FillTDS2019()
        ' Append mode creates the file if it is absent and keeps earlier output; closing Sw at the
        ' end also closes Dfs.
        Dim Dfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As New StreamWriter(Dfs)
        Dim Str As String = ""
        Dim TDS1Total As Double = 0
        Dim Rs As Recordset = New Recordset
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Rows for 'Sale of Property' are skipped, and so are rows where both bank_amt and circle
        ' evaluate to zero; appending '' turns Null into an empty string, which val reads as 0.
        ' Quotes in Glcode are doubled so the literal stays intact.
        Rs.Open("select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' With no matching rows nothing at all is written, not even the ScheduleTDS2 wrapper; the
        ' client-side cursor gives an accurate RecordCount.
        If Rs.RecordCount > 0 Then
            Str = "<ScheduleTDS2>"
            Sw.WriteLine(Str)
            Rs.MoveFirst()
            Do While Not Rs.EOF
                Str = "<TDSOthThanSalaryDtls>"
                Sw.WriteLine(Str)
                Str = "<TDSCreditName>S</TDSCreditName>"
                Sw.WriteLine(Str)
                Str = "<TANOfDeductor>" & Rs.Fields("tan").Value & "</TANOfDeductor>"
                Sw.WriteLine(Str)
                ' The brought-forward year and amount are written only when Circle is positive.
                If Val(Rs.Fields("Circle").Value & "") > 0 Then
                    Str = "<DeductedYr>" & Rs.Fields("year").Value & "" & "</DeductedYr>"
                    Sw.WriteLine(Str)
                    Str = "<BroughtFwdTDSAmt>" & Val(Rs.Fields("Circle").Value & "") & "</BroughtFwdTDSAmt>"
                    Sw.WriteLine(Str)
                End If
                Str = "<TaxDeductCreditDtls>"
                Sw.WriteLine(Str)
                If Val(Rs.Fields("bank_amt").Value & "") > 0 Then
                    Str = "<TaxDeductedOwnHands>" & Val(Rs.Fields("bank_amt").Value & "") & "</TaxDeductedOwnHands>"
                    Sw.WriteLine(Str)
                End If
                Str = "<TaxClaimedOwnHands>" & Val(Rs.Fields("last_amt").Value & "") & "</TaxClaimedOwnHands>"
                Sw.WriteLine(Str)
                ' The schedule total sums the claimed amounts (last_amt), not the deducted ones.
                TDS1Total = TDS1Total + Val(Rs.Fields("last_amt").Value & "")
                Str = "</TaxDeductCreditDtls>"
                Sw.WriteLine(Str)
                Str = "<GrossAmount>" & Val(Rs.Fields("amt_recd").Value & "") & "</GrossAmount>"
                Sw.WriteLine(Str)

                ' HeadOfIncome is left out when s_wift is blank or Null.
                If Not Trim(Rs.Fields("s_wift").Value & "") = "" Then
                    Str = "<HeadOfIncome>" & Rs.Fields("s_wift").Value & "" & "</HeadOfIncome>"
                    Sw.WriteLine(Str)
                End If

                ' The arithmetic is done before & concatenates, giving brought forward plus
                ' deducted minus claimed; for example, Circle 500, bank_amt 1000 and last_amt 1200
                ' give 300.
                Str = "<AmtCarriedFwd>" & Val(Rs.Fields("Circle").Value & "") + Val(Rs.Fields("bank_amt").Value & "") - Val(Rs.Fields("last_amt").Value & "") & "</AmtCarriedFwd>"
                Sw.WriteLine(Str)
                Str = "</TDSOthThanSalaryDtls>"
                Sw.WriteLine(Str)
                Rs.MoveNext()
            Loop
            Str = "<TotalTDSonOthThanSals>" & TDS1Total & "</TotalTDSonOthThanSals>"
            Sw.WriteLine(Str)
            Str = "</ScheduleTDS2>"
            Sw.WriteLine(Str)
        End If
        Rs.Close()
        Sw.Close()
    End Sub
    Private Sub Fill_VC_2014()
        Dim Dfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As New StreamWriter(Dfs)
        Dim Str As String = ""
        Dim GlVC1, GlVC2, GlVC3, GLVC4, GlVC5, GlVC6, GlVC7 As Double
        GlVC1 = 0 : GlVC2 = 0 : GlVC3 = 0 : GLVC4 = 0 : GlVC5 = 0 : GlVC6 = 0 : GlVC7 = 0
        Dim Rs As Recordset = New Recordset
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Only the first D_CONTR row is read; if there is none, all seven values stay 0 and the
        ' schedule is still written with zeros.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()

            GlVC1 = Val(Rs.Fields("txt1").Value & "")
            GlVC2 = Val(Rs.Fields("txt2").Value & "")
            GlVC3 = Val(Rs.Fields("txt3").Value & "")
            GLVC4 = Val(Rs.Fields("txt4").Value & "")
            GlVC5 = Val(Rs.Fields("txt5").Value & "")
            GlVC6 = Val(Rs.Fields("txt6").Value & "")
            GlVC7 = Val(Rs.Fields("txt7").Value & "")

        End If
        Rs.Close()
        Sw.WriteLine("<ScheduleVC>")
        Sw.WriteLine("<Local>")
        ' Local figures are totals minus the foreign parts, GlVC3 and GLVC4; for example, GlVC1
        ' 1000 and GlVC3 200 give local corpus 800 and foreign corpus 200, and the full 1000
        ' counts in TotalContribution.
        Sw.WriteLine("<CorpusFundDonation>" & GlVC1 - GlVC3 & "</CorpusFundDonation>")
        ' From 2017 the local non-corpus amount is split into government grants, company grants
        ' and a remainder; the GlVC7 grant line is added only from 2018.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            Sw.WriteLine("<GrantsReceivedFormGovt>" & GlVC5 & "</GrantsReceivedFormGovt>")
            Sw.WriteLine("<GrantsReceivedFromCompanie>" & GlVC6 & "</GrantsReceivedFromCompanie>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                Sw.WriteLine("<OtherSpecificGrants>" & GlVC7 & "</OtherSpecificGrants>")
            End If
            Sw.WriteLine("<OtherDonation>" & GlVC2 - GLVC4 - GlVC5 - GlVC6 - GlVC7 & "</OtherDonation>")
        End If

        ' From 2018 the tag name changes to TotalOtherThanCorpusFund, but the value is the same.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            Sw.WriteLine("<TotalOtherThanCorpusFund>" & GlVC2 - GLVC4 & "</TotalOtherThanCorpusFund>")
        Else
            Sw.WriteLine("<OtherThanCorpusFund>" & GlVC2 - GLVC4 & "</OtherThanCorpusFund>")
        End If
        Sw.WriteLine("<VoluntaryContribution>" & GlVC1 + GlVC2 - GlVC3 - GLVC4 & "</VoluntaryContribution>")
        Sw.WriteLine("</Local>")
        Sw.WriteLine("<Foreign>")
        Sw.WriteLine("<CorpusFundDonation>" & GlVC3 & "</CorpusFundDonation>")

        Sw.WriteLine("<OtherThanCorpusFund>" & GLVC4 & "</OtherThanCorpusFund>")

        Sw.WriteLine("<ForeignContribution>" & GlVC3 + GLVC4 & "</ForeignContribution>")
        Sw.WriteLine("</Foreign>")
        ' This equals local VoluntaryContribution plus ForeignContribution, since the GlVC3 and
        ' GLVC4 amounts cancel.
        Sw.WriteLine("<TotalContribution>" & GlVC1 + GlVC2 & "</TotalContribution>")
        Sw.WriteLine("<AnonymousDonations>")
        ' The recordset is reopened after closing and keeps its client-side cursor; without an
        ' ANNDON row all three values are written as 0.
        Rs.Open("Select num1,num2,num3 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='ANNDON'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Sw.WriteLine("<AggregateAnonymousDonations>" & Val(Rs.Fields("num1").Value & "") & "</AggregateAnonymousDonations>")
            Sw.WriteLine("<TotalDonationsReceived>" & Val(Rs.Fields("num2").Value & "") & "</TotalDonationsReceived>")
            ' For example, num1 300 and num2 100 give 200.
            Sw.WriteLine("<AnonymousDonations115BBC>" & Val(Rs.Fields("num1").Value & "") - Val(Rs.Fields("num2").Value & "") & "</AnonymousDonations115BBC>")
        Else
            Sw.WriteLine("<AggregateAnonymousDonations>" & 0 & "</AggregateAnonymousDonations>")
            Sw.WriteLine("<TotalDonationsReceived>" & 0 & "</TotalDonationsReceived>")
            Sw.WriteLine("<AnonymousDonations115BBC>" & 0 & "</AnonymousDonations115BBC>")
        End If
        Rs.Close()
        Sw.WriteLine("</AnonymousDonations>")
        Sw.WriteLine("</ScheduleVC>")
        Sw.Close()
    End Sub
    Private Sub Fill_TI_2014()
        Dim Dfs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As New StreamWriter(Dfs)
        Dim Str As String = ""
        Dim Total As Double = 0
        Dim Rs As Recordset = New Recordset
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()

            ' The year decides which fields count. For txt1 400 and txt2 600: from 2019 it writes
            ' 400 and adds 600 to GLTI2018; for 2017–2018 it writes and adds 600; earlier it
            ' writes and adds 1000.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                Total = Val(Rs.Fields("txt1").Value & "")
                GLTI2018 = GLTI2018 + Val(Rs.Fields("txt2").Value & "")
            Else
                If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                    Total = Val(Rs.Fields("txt2").Value & "")
                    GLTI2018 = GLTI2018 + Total
                Else
                    Total = Val(Rs.Fields("txt1").Value & "") + Val(Rs.Fields("txt2").Value & "")
                    GLTI2018 = GLTI2018 + Total
                End If
            End If


        End If
        ' With no D_CONTR row, Total stays 0 and GLTI2018 is unchanged, but the element is still
        ' written.
        Rs.Close()
        Sw.WriteLine("<VoluntaryContributions>")
        Sw.WriteLine("<TotIncFromVC>" & Total & "</TotIncFromVC>")
        Sw.WriteLine("</VoluntaryContributions>")
        Sw.Close()
    End Sub
End Class
