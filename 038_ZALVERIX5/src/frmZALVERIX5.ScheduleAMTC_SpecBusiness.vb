' Appends XML fragments to a companion file named ClientPath plus "_Dup". Two of the routines
' write a credit schedule built from the single ret_mat row and the MATC rows of efile for the
' current Glcode; the third writes a specified-business income block from efile SP35 rows. Each
' routine opens its own streams, writes and closes them, so calling them one after another leaves
' their fragments in call order. The assessment year comes from the leading four characters of
' GlYear, and it decides which tags are written. All three rely on the shared Glcode, GlYear, con,
' ClientPath and fs.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.IO
Imports System.Security.Cryptography
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form
#Region "Declaration"
#End Region

    ''' <summary>
    ''' Appends the minimum-alternate-tax credit schedule in the older layout, with per-year
    ''' ScheduleAMTC rows inside ZALVERIXScheduleAMTC. Which tags appear depends on whether the
    ''' assessment year is before 2013, from 2013, or from 2014.
    ''' </summary>
    Private Sub edfunGeneral_AMTC()
 
        ' FileMode.Open throws if ClientPath does not exist. FileMode.Append creates the _Dup file
        ' when it is missing and always writes at its end.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim rs As ADODB.Recordset
        Dim rs1 As ADODB.Recordset
        Dim sr As StreamReader
        Dim ua As String
        Dim sw As New StreamWriter(fs1)
        sr = New StreamReader(fs)
        Try
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and its single quotes are doubled, so a code containing a quote stays
        ' inside the SQL literal. The client-side cursor gives a real RecordCount, which the
        ' checks below depend on.
        rs.Open("select * from ret_mat where code = '" & Replace(Trim$(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rs1 = New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The MATC rows are sorted by ascending num1. Each row can become one per-year entry, and
        ' the last row in this order feeds the current-year tags.
        rs1.Open("Select * from efile where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and type = 'MATC' order by num1 ASC", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' These totals grow on every MATC row, including a row the loop leaves out of the output,
        ' because the additions come after the If/Else.
        Dim TotAMTGross As Double = 0
        Dim TotSetOffEys As Double = 0
        Dim TotBalBF As Double = 0
        Dim TotAmtCreditUtilisedCY As Double = 0
        Dim TotBalAMTCreditCF As Double = 0
        ' Without a ret_mat row nothing is written, not even an empty parent element.
        If (rs.RecordCount > 0) Then
            sw.WriteLine("  <ZALVERIXScheduleAMTC>")
            sw.WriteLine("    <TaxSection115JC>" & Val(rs.Fields("Fig_matc_4").Value & "") & "</TaxSection115JC>")
            sw.WriteLine("    <TaxOthProvisions>" & Val(rs.Fields("Fig_matc_5").Value & "") & "</TaxOthProvisions>")
            sw.WriteLine("    <AmtTaxCreditAvailable>" & Val(rs.Fields("Fig_matc_7").Value & "") & "</AmtTaxCreditAvailable>")
            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
                While Not rs1.EOF
                    ' Val(Mid(GlYear, 1, 4)) turns the leading year into a number; a GlYear
                    ' beginning "2014" gives 2014. From 2014 on, the empty Then branch skips
                    ' output for a row whose txt1 equals GlYear exactly. Every other row gets a
                    ' per-year entry.
                    If (Val(Mid(GlYear, 1, 4)) >= 2014 And (rs1.Fields("txt1").Value & "") = GlYear) Then
                    Else
                        sw.WriteLine("      <ScheduleAMTC>")
                        ' Per-row values are concatenated raw, so a null field gives an empty
                        ' element. The totals use Val and count the same null as 0.
                        sw.WriteLine("          <AssYr>" & rs1.Fields("txt1").Value & "" & "</AssYr>")
                        sw.WriteLine("          <AmtCreditFwd>" & rs1.Fields("num2").Value & "" & "</AmtCreditFwd>")
                        ' From 2013 on, the set-off is always written as 0 and the brought-forward
                        ' amount repeats num2.
                        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            sw.WriteLine("          <AmtCreditSetOfEy>" & 0 & "</AmtCreditSetOfEy>")
                            sw.WriteLine("          <AmtCreditBalBroughtFwd>" & rs1.Fields("num2").Value & "" & "</AmtCreditBalBroughtFwd>")
                        End If
                        sw.WriteLine("          <AmtCreditUtilized>" & rs1.Fields("num3").Value & "" & "</AmtCreditUtilized>")
                        ' Before 2013, txt2 goes into AmtCredit. The available and total amounts
                        ' are then written as fixed zeros after the carry-forward.
                        If Val(Mid(GlYear, 1, 4)) < 2013 Then
                            sw.WriteLine("          <AmtCredit>" & rs1.Fields("txt2").Value & "" & "</AmtCredit>")
                        End If
                        sw.WriteLine("          <BalAmtCreditCarryFwd>" & rs1.Fields("txt3").Value & "" & "</BalAmtCreditCarryFwd>")
                        If Val(Mid(GlYear, 1, 4)) < 2013 Then
                            sw.WriteLine("          <AmtCreditAvailable>" & 0 & "</AmtCreditAvailable>")
                            sw.WriteLine("          <TotalAmt>" & 0 & "</TotalAmt>")
                        End If
                        sw.WriteLine("      </ScheduleAMTC>")
                    End If
                    TotAMTGross = TotAMTGross + Val(rs1.Fields("num2").Value & "")
                    ' TotSetOffEys is reset on every pass, so it is always written as 0. Example:
                    ' two rows with num2 500 and 300 and num3 200 and 0 give TotAMTGross 800,
                    ' TotBalBF 800 and TotAmtCreditUtilisedCY 200.
                    TotSetOffEys = 0
                    TotBalBF = TotBalBF + Val(rs1.Fields("num2").Value & "")
                    TotAmtCreditUtilisedCY = TotAmtCreditUtilisedCY + Val(rs1.Fields("num3").Value & "")
                    TotBalAMTCreditCF = TotBalAMTCreditCF + Val(rs1.Fields("txt3").Value & "")
                    rs1.MoveNext()
                End While
            End If
            ' MoveLast lands on the row with the highest num1, whatever its txt1. The current-year
            ' tags take num2 and txt3 from that row and take the year from GlYear itself.
            If Val(Mid(GlYear, 1, 4)) >= 2014 AndAlso rs1.RecordCount > 0 Then
                rs1.MoveLast()
                sw.WriteLine("<CurrAssYr>" & GlYear & "</CurrAssYr>")
                sw.WriteLine("<CurrYrAmtCreditFwd>" & rs1.Fields("num2").Value & "" & "</CurrYrAmtCreditFwd>")
                sw.WriteLine("<CurrYrCreditBalBF>" & rs1.Fields("num2").Value & "" & "</CurrYrCreditBalBF>")
                sw.WriteLine("<CurrYrCreditCarryFwd>" & rs1.Fields("txt3").Value & "" & "</CurrYrCreditCarryFwd>")
            End If
            ' Totals appear only from 2013 on, after any current-year tags.
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                sw.WriteLine("    <TotAMTGross>" & TotAMTGross & "</TotAMTGross>")
                sw.WriteLine("    <TotSetOffEys>" & TotSetOffEys & "</TotSetOffEys>")
                sw.WriteLine("    <TotBalBF>" & TotBalBF & "</TotBalBF>")
                sw.WriteLine("    <TotAmtCreditUtilisedCY>" & TotAmtCreditUtilisedCY & "</TotAmtCreditUtilisedCY>")
                sw.WriteLine("    <TotBalAMTCreditCF>" & TotBalAMTCreditCF & "</TotBalAMTCreditCF>")
            End If
            ' Fig_matc_7 is written here and also as AmtTaxCreditAvailable earlier in this layout.
            sw.WriteLine("    <TaxSection115JD>" & Val(rs.Fields("Fig_matc_7").Value & "") & "</TaxSection115JD>")
            ' In VB, + binds tighter than &, so the two Val results are added before
            ' concatenation. For example, 100 and 50 give 150.
            sw.WriteLine("    <AmtLiabilityAvailable>" & Val(rs.Fields("Fig_matc_8").Value & "") + Val(rs.Fields("Fig_matc_9").Value & "") & "</AmtLiabilityAvailable>")
            sw.WriteLine("  </ZALVERIXScheduleAMTC>")
        End If
        Finally
        ' The recordsets are closed only if they are open. Closing sr also closes fs on
        ' ClientPath, and closing sw flushes the buffered lines into the _Dup file.
        If rs1 IsNot Nothing AndAlso rs1.State = ADODB.ObjectStateEnum.adStateOpen Then rs1.Close()
        If rs IsNot Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
        sr.Close()
        sw.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Writes the same credit schedule in a newer layout. ScheduleAMTC is the parent, each year is
    ''' a ScheduleAMTCDtls entry, and AmtTaxCreditAvailable is computed instead of read. There is no
    ''' Try here, so the closing calls at the end run only when every step above succeeds.
    ''' </summary>
    Private Sub edfunGeneral_AMTC_2019()

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim rs As ADODB.Recordset
        Dim rs1 As ADODB.Recordset
        Dim sr As StreamReader
        Dim ua As String
        Dim sw As New StreamWriter(fs1)
        sr = New StreamReader(fs)
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_mat where code = '" & Replace(Trim$(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rs1 = New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.Open("Select * from efile where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and type = 'MATC' order by num1 ASC", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TotAMTGross As Double = 0
        Dim TotSetOffEys As Double = 0
        Dim TotBalBF As Double = 0
        Dim TotAmtCreditUtilisedCY As Double = 0
        Dim TotBalAMTCreditCF As Double = 0
        If (rs.RecordCount > 0) Then
            sw.WriteLine("  <ScheduleAMTC>")
            sw.WriteLine("    <TaxSection115JC>" & Val(rs.Fields("Fig_matc_4").Value & "") & "</TaxSection115JC>")
            sw.WriteLine("    <TaxOthProvisions>" & Val(rs.Fields("Fig_matc_5").Value & "") & "</TaxOthProvisions>")
            ' Subtraction binds tighter than &, so the tag holds a number. For example, Fig_matc_5
            ' of 1000 and Fig_matc_4 of 600 give 400, while 600 and 1000 give 0 because a negative
            ' difference is written as 0.
            If Val(rs.Fields("Fig_matc_5").Value & "") - Val(rs.Fields("Fig_matc_4").Value & "") > 0 Then
                sw.WriteLine("    <AmtTaxCreditAvailable>" & Val(rs.Fields("Fig_matc_5").Value & "") - Val(rs.Fields("Fig_matc_4").Value & "") & "</AmtTaxCreditAvailable>")
            Else
                sw.WriteLine("    <AmtTaxCreditAvailable>0</AmtTaxCreditAvailable>")
            End If

            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
                While Not rs1.EOF
                    ' This uses the same rule as the older layout. From 2014 on, the row whose
                    ' txt1 equals GlYear gets no ScheduleAMTCDtls entry, but its amounts still
                    ' reach the totals.
                    If (Val(Mid(GlYear, 1, 4)) >= 2014 And (rs1.Fields("txt1").Value & "") = GlYear) Then
                    Else
                        sw.WriteLine("      <ScheduleAMTCDtls>")
                        sw.WriteLine("          <AssYr>" & rs1.Fields("txt1").Value & "" & "</AssYr>")
                        sw.WriteLine("          <AmtCreditFwd>" & rs1.Fields("num2").Value & "" & "</AmtCreditFwd>")
                        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            sw.WriteLine("          <AmtCreditSetOfEy>" & 0 & "</AmtCreditSetOfEy>")
                            sw.WriteLine("          <AmtCreditBalBroughtFwd>" & rs1.Fields("num2").Value & "" & "</AmtCreditBalBroughtFwd>")
                        End If
                        sw.WriteLine("          <AmtCreditUtilized>" & rs1.Fields("num3").Value & "" & "</AmtCreditUtilized>")
                        If Val(Mid(GlYear, 1, 4)) < 2013 Then
                            sw.WriteLine("          <AmtCredit>" & rs1.Fields("txt2").Value & "" & "</AmtCredit>")
                        End If
                        sw.WriteLine("          <BalAmtCreditCarryFwd>" & rs1.Fields("txt3").Value & "" & "</BalAmtCreditCarryFwd>")
                        If Val(Mid(GlYear, 1, 4)) < 2013 Then
                            sw.WriteLine("          <AmtCreditAvailable>" & 0 & "</AmtCreditAvailable>")
                            sw.WriteLine("          <TotalAmt>" & 0 & "</TotalAmt>")
                        End If
                        sw.WriteLine("      </ScheduleAMTCDtls>")
                    End If
                    ' This accumulates over all MATC rows, as in the older layout; TotSetOffEys
                    ' stays 0.
                    TotAMTGross = TotAMTGross + Val(rs1.Fields("num2").Value & "")
                    TotSetOffEys = 0
                    TotBalBF = TotBalBF + Val(rs1.Fields("num2").Value & "")
                    TotAmtCreditUtilisedCY = TotAmtCreditUtilisedCY + Val(rs1.Fields("num3").Value & "")
                    TotBalAMTCreditCF = TotBalAMTCreditCF + Val(rs1.Fields("txt3").Value & "")
                    rs1.MoveNext()
                End While
            End If
            ' The current-year tags again come from the row with the highest num1.
            If Val(Mid(GlYear, 1, 4)) >= 2014 AndAlso rs1.RecordCount > 0 Then
                rs1.MoveLast()
                sw.WriteLine("<CurrAssYr>" & GlYear & "</CurrAssYr>")
                sw.WriteLine("<CurrYrAmtCreditFwd>" & rs1.Fields("num2").Value & "" & "</CurrYrAmtCreditFwd>")
                sw.WriteLine("<CurrYrCreditBalBF>" & rs1.Fields("num2").Value & "" & "</CurrYrCreditBalBF>")
                sw.WriteLine("<CurrYrCreditCarryFwd>" & rs1.Fields("txt3").Value & "" & "</CurrYrCreditCarryFwd>")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                sw.WriteLine("    <TotAMTGross>" & TotAMTGross & "</TotAMTGross>")
                sw.WriteLine("    <TotSetOffEys>" & TotSetOffEys & "</TotSetOffEys>")
                sw.WriteLine("    <TotBalBF>" & TotBalBF & "</TotBalBF>")
                sw.WriteLine("    <TotAmtCreditUtilisedCY>" & TotAmtCreditUtilisedCY & "</TotAmtCreditUtilisedCY>")
                sw.WriteLine("    <TotBalAMTCreditCF>" & TotBalAMTCreditCF & "</TotBalAMTCreditCF>")
            End If
            sw.WriteLine("    <TaxSection115JD>" & Val(rs.Fields("Fig_matc_7").Value & "") & "</TaxSection115JD>")
            sw.WriteLine("    <AmtLiabilityAvailable>" & Val(rs.Fields("Fig_matc_8").Value & "") + Val(rs.Fields("Fig_matc_9").Value & "") & "</AmtLiabilityAvailable>")
            sw.WriteLine("  </ScheduleAMTC>")
        End If
        ' Closing sw flushes the schedule into the _Dup file. Closing sr releases ClientPath.
        sr.Close()
        sw.Close()
        rs1.Close()
        rs.Close()

    End Sub
    ''' <summary>
    ''' Writes the IncSpecifiedBusiness block from the SP35 row of efile. The block is always
    ''' written; without a row, every element holds 0, so its shape is the same in both cases.
    ''' </summary>
    Private Sub edfunGeneral_New1()
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only the record the cursor opens on is read, because this routine never moves the
        ' cursor. Any other SP35 rows for the code are ignored.
        rs.Open("select * from efile where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and type = 'SP35'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim ua As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sr As StreamReader
        Dim sw As New StreamWriter(fs1)
        sr = New StreamReader(fs)
        sw.WriteLine(" <IncSpecifiedBusiness>")
        If rs.RecordCount > 0 Then
            sw.WriteLine("        <NetPLFrmSpecifiedBus>" & Val((rs.Fields("Txt1").Value & "")) & "</NetPLFrmSpecifiedBus>")
            ' From 2019 on, Txt2 and Txt3 go into the 44DB-named tags; earlier years use the
            ' 44DA-named tags for the same two fields.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                sw.WriteLine("        <AddSec28to44DB>" & Val(rs.Fields("Txt2").Value & "") & "</AddSec28to44DB>")
                sw.WriteLine("        <DedSec28to44DBOTDedSec35AD>" & Val(rs.Fields("Txt3").Value & "") & "</DedSec28to44DBOTDedSec35AD>")
            Else
                sw.WriteLine("        <AddSec28to44DA>" & Val(rs.Fields("Txt2").Value & "") & "</AddSec28to44DA>")
                sw.WriteLine("        <DedSec28to44DAOTDedSec35AD>" & Val(rs.Fields("Txt3").Value & "") & "</DedSec28to44DAOTDedSec35AD>")
            End If
            ' num1, num2 and num3 are each written as they are through Val; no value here is
            ' derived from another.
            sw.WriteLine("        <ProfitLossSpecifiedBusiness>" & Val(rs.Fields("num1").Value & "") & "</ProfitLossSpecifiedBusiness>")
            sw.WriteLine("        <DedSec35AD>" & Val((rs.Fields("num2").Value & "")) & "</DedSec35AD>")
            sw.WriteLine("        <ProfitLossSpecifiedBusFinal>" & Val(rs.Fields("num3").Value & "") & "</ProfitLossSpecifiedBusFinal>")
        Else
            sw.WriteLine("        <NetPLFrmSpecifiedBus>0</NetPLFrmSpecifiedBus>")
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                sw.WriteLine("        <AddSec28to44DB>0</AddSec28to44DB>")
                sw.WriteLine("        <DedSec28to44DBOTDedSec35AD>0</DedSec28to44DBOTDedSec35AD>")
            Else
                sw.WriteLine("        <AddSec28to44DA>0</AddSec28to44DA>")
                sw.WriteLine("        <DedSec28to44DAOTDedSec35AD>0</DedSec28to44DAOTDedSec35AD>")
            End If
            sw.WriteLine("        <ProfitLossSpecifiedBusiness>0</ProfitLossSpecifiedBusiness>")
            sw.WriteLine("        <DedSec35AD>0</DedSec35AD>")
            sw.WriteLine("        <ProfitLossSpecifiedBusFinal>0</ProfitLossSpecifiedBusFinal>")
        End If
        sw.WriteLine(" </IncSpecifiedBusiness>")
        ' Both streams and the recordset are released here. Setting rs to Nothing drops the
        ' reference once it is closed.
        sr.Close()
        sw.Close()
        rs.Close()
        rs = Nothing
    End Sub

End Class
