' Each method here appends one XML fragment for the current client to the file named ClientPath &
' "_Dup", reading that client's rows by Glcode through the shared con connection. Each one opens
' ClientPath into the shared _sourceStream field, writes its block, and closes its readers and
' writers before returning, so calls must run one after another. Because the _Dup file is opened
' for append, the order in which callers invoke these methods is the order of the blocks in the
' output. Several elements appear or are left out depending on the four-digit year at the start of
' GlYear, and missing figures are written as 0.
Imports System.IO

Partial Public Class ZALVERIX5Form
    Inherits Form

    ''' <summary>
    ''' Writes the TaxPayableOnDeemedTI block from zalverix_1 and the MATT row in efile. It emits zeros
    ''' when either is absent.
    ''' </summary>
    Private Sub edfunGeneral_New()
        ' FileMode.Open needs ClientPath to exist already, otherwise an exception is raised before
        ' anything is written. The _Dup file is created if absent and appended to otherwise, so
        ' repeated runs accumulate blocks.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs_Dup As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim stwrite As StreamWriter = New StreamWriter(fs_Dup)
        Dim stRead As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim edurec As New ADODB.Recordset
        ' tot1 holds the MAT tax figure and tot holds the cess. Both start at 0, so TotalTax
        ' counts only the values actually found.
        Dim tot1, tot As Double
        tot1 = 0
        tot = 0
        Dim RSMIN As New ADODB.Recordset
        ' Doubling each single quote keeps a code that contains an apostrophe inside the SQL
        ' string literal. A static cursor gives a real RecordCount instead of -1.
        RSMIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATT'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        edurec.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        stwrite.WriteLine(" <TaxPayableOnDeemedTI>")
        ' Only the first zalverix_1 row is read. Val(value & "") turns a Null field into "" and
        ' then into 0, and it stops at the first non-numeric character, so "12,500" becomes 12.
        If edurec.RecordCount > 0 Then
            stwrite.WriteLine("   <TaxDeemedTISec115JC>" & Val(edurec.Fields("fig_mattax").Value & "") & "</TaxDeemedTISec115JC>")
            tot1 = Val(edurec.Fields("fig_mattax").Value & "")
        Else
            stwrite.WriteLine("   <TaxDeemedTISec115JC>" & 0 & "</TaxDeemedTISec115JC>")
        End If

        ' Mid(GlYear, 1, 4) takes the leading four characters. "2015-16" gives 2015, so Surcharge
        ' is written. "2013-14" gives 2013, so it is omitted. A non-numeric prefix gives 0.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            stwrite.WriteLine("   <Surcharge>" & 0 & "</Surcharge>")
        End If

        If RSMIN.RecordCount > 0 Then
            ' The cess is written only when the MAT tax is positive. For example, fig_mattax 0
            ' with num2 500 writes EducationCess 0 and TotalTax 0.
            If tot1 > 0 Then
                stwrite.WriteLine("   <EducationCess>" & Val(RSMIN.Fields("num2").Value & "") & "</EducationCess>")
                tot = Val(RSMIN.Fields("num2").Value & "")
            Else
                stwrite.WriteLine("   <EducationCess>" & 0 & "</EducationCess>")
            End If
        Else
            stwrite.WriteLine("   <EducationCess>" & 0 & "</EducationCess>")
        End If

        ' + binds tighter than &, so the two figures are added before concatenation. 1000 and 30
        ' give 1030, not "100030".
        stwrite.WriteLine("   <TotalTax>" & tot1 + tot & "</TotalTax>")

        stwrite.WriteLine(" </TaxPayableOnDeemedTI>")
        RSMIN.Close()
        edurec.Close()

        stRead.Close()
        stwrite.Close()
    End Sub
    ''' <summary>
    ''' Writes the ZALVERIXScheduleAMT block from ret_mat, with every figure 0 when the client has no
    ''' row.
    ''' </summary>
    Private Sub edfunGeneral_AMT()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs_Dup As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim stwrite As StreamWriter = New StreamWriter(fs_Dup)

        Dim stRead As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim RS11 As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the branch below
        ' relies on.
        RS11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim tottdspro, tottdspr As Double
        tottdspro = 0
        tottdspr = 0
        RS11.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        stwrite.WriteLine("  <ZALVERIXScheduleAMT>")
        ' Both branches emit the same element sequence, so the block has the same shape whether or
        ' not a ret_mat row exists.
        If RS11.RecordCount > 0 Then
            stwrite.WriteLine("    <TotalIncItem11>" & Val(RS11.Fields("fig_3").Value & "") & "</TotalIncItem11>")
            stwrite.WriteLine("    <AdjustmentSec115JC>")
            stwrite.WriteLine("        <DeductClaimSec6A>" & Val(RS11.Fields("fig_4a").Value & "") & "</DeductClaimSec6A>")
            stwrite.WriteLine("        <DeductClaimSec10AA>" & Val(RS11.Fields("fig_4b").Value & "") & "</DeductClaimSec10AA>")

            ' From 2015 on, a fixed zero DeductClaimSec35AD is placed between DeductClaimSec10AA
            ' and Total.
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                str = "<DeductClaimSec35AD>0</DeductClaimSec35AD>"
                stwrite.WriteLine(str)
            End If
            ' Total is copied from fig_4i as stored, not computed from the deductions written
            ' above it.
            stwrite.WriteLine("        <Total>" & Val(RS11.Fields("fig_4i").Value & "") & "</Total>")
            stwrite.WriteLine("    </AdjustmentSec115JC>")
            stwrite.WriteLine("    <AdjustedUnderSec115JC>" & Val(RS11.Fields("fig_6").Value & "") & "</AdjustedUnderSec115JC>")
            stwrite.WriteLine("    <TaxPayableUnderSec115JC>" & Val(RS11.Fields("fig_7").Value & "") & "</TaxPayableUnderSec115JC>")
        Else
            stwrite.WriteLine("    <TotalIncItem11>" & 0 & "</TotalIncItem11>")
            stwrite.WriteLine("    <AdjustmentSec115JC>")
            stwrite.WriteLine("        <DeductClaimSec6A>" & 0 & "</DeductClaimSec6A>")
            stwrite.WriteLine("        <DeductClaimSec10AA>" & 0 & "</DeductClaimSec10AA>")

            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                str = "<DeductClaimSec35AD>0</DeductClaimSec35AD>"
                stwrite.WriteLine(str)
            End If
            stwrite.WriteLine("        <Total>" & 0 & "</Total>")
            stwrite.WriteLine("    </AdjustmentSec115JC>")
            stwrite.WriteLine("    <AdjustedUnderSec115JC>" & 0 & "</AdjustedUnderSec115JC>")
            stwrite.WriteLine("    <TaxPayableUnderSec115JC>" & 0 & "</TaxPayableUnderSec115JC>")
        End If
        stwrite.WriteLine("  </ZALVERIXScheduleAMT>")
        RS11.Close()
        stRead.Close()
        stwrite.Close()

    End Sub
    ''' <summary>
    ''' Writes the ScheduleAMT block from ret_mat with the same figures and year rules as
    ''' edfunGeneral_AMT. The root element differs, and from 2020 on the income figure is named
    ''' TotalIncItem13 instead of TotalIncItem11. Every figure is 0 when the client has no row.
    ''' </summary>
    Private Sub edfunGeneral_AMT_2019()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs_Dup As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim stwrite As StreamWriter = New StreamWriter(fs_Dup)

        Dim stRead As StreamReader = New StreamReader(_sourceStream)
        Dim str As String
        Dim RS11 As New ADODB.Recordset
        RS11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim tottdspro, tottdspr As Double
        tottdspro = 0
        tottdspr = 0
        RS11.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        stwrite.WriteLine("  <ScheduleAMT>")
        If RS11.RecordCount > 0 Then
            ' The same fig_3 value is written under either name. A GlYear starting 2019 gives
            ' TotalIncItem11, and one starting 2020 gives TotalIncItem13.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                stwrite.WriteLine("    <TotalIncItem11>" & Val(RS11.Fields("fig_3").Value & "") & "</TotalIncItem11>")
            Else
                stwrite.WriteLine("    <TotalIncItem13>" & Val(RS11.Fields("fig_3").Value & "") & "</TotalIncItem13>")
            End If
            stwrite.WriteLine("    <AdjustmentSec115JC>")
            stwrite.WriteLine("        <DeductClaimSec6A>" & Val(RS11.Fields("fig_4a").Value & "") & "</DeductClaimSec6A>")
            stwrite.WriteLine("        <DeductClaimSec10AA>" & Val(RS11.Fields("fig_4b").Value & "") & "</DeductClaimSec10AA>")

            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                str = "<DeductClaimSec35AD>0</DeductClaimSec35AD>"
                stwrite.WriteLine(str)
            End If
            stwrite.WriteLine("        <Total>" & Val(RS11.Fields("fig_4i").Value & "") & "</Total>")
            stwrite.WriteLine("    </AdjustmentSec115JC>")
            stwrite.WriteLine("    <AdjustedUnderSec115JC>" & Val(RS11.Fields("fig_6").Value & "") & "</AdjustedUnderSec115JC>")
            stwrite.WriteLine("    <TaxPayableUnderSec115JC>" & Val(RS11.Fields("fig_7").Value & "") & "</TaxPayableUnderSec115JC>")
        Else
            ' The zero branch repeats the year switch, so the element name matches the year even
            ' when no row exists.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                stwrite.WriteLine("    <TotalIncItem11>" & 0 & "</TotalIncItem11>")
            Else
                stwrite.WriteLine("    <TotalIncItem13>" & 0 & "</TotalIncItem13>")
            End If
            stwrite.WriteLine("    <AdjustmentSec115JC>")
            stwrite.WriteLine("        <DeductClaimSec6A>" & 0 & "</DeductClaimSec6A>")
            stwrite.WriteLine("        <DeductClaimSec10AA>" & 0 & "</DeductClaimSec10AA>")

            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                str = "<DeductClaimSec35AD>0</DeductClaimSec35AD>"
                stwrite.WriteLine(str)
            End If
            stwrite.WriteLine("        <Total>" & 0 & "</Total>")
            stwrite.WriteLine("    </AdjustmentSec115JC>")
            stwrite.WriteLine("    <AdjustedUnderSec115JC>" & 0 & "</AdjustedUnderSec115JC>")
            stwrite.WriteLine("    <TaxPayableUnderSec115JC>" & 0 & "</TaxPayableUnderSec115JC>")
        End If
        stwrite.WriteLine("  </ScheduleAMT>")
        RS11.Close()
        stRead.Close()
        stwrite.Close()
    End Sub
    ''' <summary>
    ''' Writes ZALVERIXScheduleAMTC from ret_mat, with one ScheduleAMTC entry per MATC row in efile.
    ''' </summary>
    Private Sub edfunGeneral_AMTC()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs_Dup As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim stwrite As StreamWriter = New StreamWriter(fs_Dup)

        Dim stRead As StreamReader = New StreamReader(_sourceStream)
        ' The Finally block closes both stream objects whether the queries and writes succeed or
        ' raise an exception.
        Try
        Dim str As String
        Dim RS10, rs11 As New ADODB.Recordset
        RS10.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim tot1, tot2, tot3, tot4, tot5 As Double

        RS10.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Sorting by num1 fixes the order of the ScheduleAMTC entries and decides which row
        ' MoveLast reaches below.
        rs11.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATC' order by num1 ASC", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        tot1 = 0
        tot2 = 0
        tot3 = 0
        tot4 = 0
        tot5 = 0

        ' With no ret_mat row, the whole ZALVERIXScheduleAMTC block is omitted. The AMT schedules write
        ' zeros instead.
        If RS10.RecordCount > 0 Then
            stwrite.WriteLine("  <ZALVERIXScheduleAMTC>")
            stwrite.WriteLine("    <TaxSection115JC>" & Val(RS10.Fields("Fig_matc_4").Value & "") & "</TaxSection115JC>")
            stwrite.WriteLine("    <TaxOthProvisions>" & Val(RS10.Fields("Fig_matc_5").Value & "") & "</TaxOthProvisions>")
            stwrite.WriteLine("    <AmtTaxCreditAvailable>" & Val(RS10.Fields("Fig_matc_7").Value & "") & "</AmtTaxCreditAvailable>")

            If rs11.RecordCount > 0 Then
                rs11.MoveFirst()
                While Not rs11.EOF
                    ' From 2014 on, a row whose txt1 equals GlYear gets no ScheduleAMTC entry. Its
                    ' figures still reach the totals below, because the accumulation runs for
                    ' every row. VB's And evaluates both sides.
                    If Val(Mid(GlYear, 1, 4)) >= 2014 And rs11.Fields("txt1").Value & "" = GlYear Then

                    Else
                        stwrite.WriteLine("      <ScheduleAMTC>")
                        ' These fields are written raw, not through Val. A Null becomes an empty
                        ' element, and text appears exactly as stored.
                        stwrite.WriteLine("          <AssYr>" & rs11.Fields("txt1").Value & "" & "</AssYr>")
                        stwrite.WriteLine("          <AmtCreditFwd>" & rs11.Fields("num2").Value & "" & "</AmtCreditFwd>")
                        ' From 2013 on, each entry carries a zero set-off and repeats num2 as the
                        ' balance brought forward.
                        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            stwrite.WriteLine("          <AmtCreditSetOfEy>" & 0 & "</AmtCreditSetOfEy>")
                            stwrite.WriteLine("          <AmtCreditBalBroughtFwd>" & rs11.Fields("num2").Value & "" & "</AmtCreditBalBroughtFwd>")
                        End If
                        stwrite.WriteLine("          <AmtCreditUtilized>" & rs11.Fields("num3").Value & "" & "</AmtCreditUtilized>")
                        If Val(Mid(GlYear, 1, 4)) < 2013 Then
                            stwrite.WriteLine("          <AmtCredit>" & rs11.Fields("txt2").Value & "" & "</AmtCredit>")
                        End If
                        stwrite.WriteLine("          <BalAmtCreditCarryFwd>" & rs11.Fields("txt3").Value & "" & "</BalAmtCreditCarryFwd>")
                        If Val(Mid(GlYear, 1, 4)) < 2013 Then
                            stwrite.WriteLine("          <AmtCreditAvailable>" & 0 & "</AmtCreditAvailable>")
                            stwrite.WriteLine("          <TotalAmt>" & 0 & "</TotalAmt>")
                        End If
                        stwrite.WriteLine("      </ScheduleAMTC>")
                    End If
                    ' The sums run for every row, including skipped ones. For example, rows with
                    ' num2 100 (txt1 2012-13) and 50 (txt1 equal to GlYear) give one entry and
                    ' TotAMTGross 150. tot1 and tot3 both sum num2, and tot2 is reset to 0 each
                    ' pass, matching the zero set-off per entry.
                    tot1 = tot1 + Val(rs11.Fields("num2").Value & "")
                    tot2 = 0
                    tot3 = tot3 + Val(rs11.Fields("num2").Value & "")
                    tot4 = tot4 + Val(rs11.Fields("num3").Value & "")
                    tot5 = tot5 + Val(rs11.Fields("txt3").Value & "")
                    rs11.MoveNext()
                End While
            End If

            ' After the loop the cursor sits at EOF, where reading fields would fail, so MoveLast
            ' positions on the highest-num1 row. These current-year values come from that row
            ' whether or not its txt1 equals GlYear.
            If Val(Mid(GlYear, 1, 4)) >= 2014 And rs11.RecordCount > 0 Then
                rs11.MoveLast()

                stwrite.WriteLine("<CurrAssYr>" & GlYear & "</CurrAssYr>")
                stwrite.WriteLine("<CurrYrAmtCreditFwd>" & rs11.Fields("num2").Value & "" & "</CurrYrAmtCreditFwd>")
                stwrite.WriteLine("<CurrYrCreditBalBF>" & rs11.Fields("num2").Value & "" & "</CurrYrCreditBalBF>")
                stwrite.WriteLine("<CurrYrCreditCarryFwd>" & rs11.Fields("txt3").Value & "" & "</CurrYrCreditCarryFwd>")

            End If

            ' The five totals are written only from 2013 on. Earlier years get AmtCreditAvailable
            ' and TotalAmt zeros inside each entry instead.
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                stwrite.WriteLine("    <TotAMTGross>" & tot1 & "</TotAMTGross>")
                stwrite.WriteLine("    <TotSetOffEys>" & tot2 & "</TotSetOffEys>")
                stwrite.WriteLine("    <TotBalBF>" & tot3 & "</TotBalBF>")
                stwrite.WriteLine("    <TotAmtCreditUtilisedCY>" & tot4 & "</TotAmtCreditUtilisedCY>")
                stwrite.WriteLine("    <TotBalAMTCreditCF>" & tot5 & "</TotBalAMTCreditCF>")
            End If
            ' TaxSection115JD repeats Fig_matc_7, the same value written as AmtTaxCreditAvailable
            ' above.
            stwrite.WriteLine("    <TaxSection115JD>" & Val(RS10.Fields("Fig_matc_7").Value & "") & "</TaxSection115JD>")
            ' The two figures are added before concatenation. For example, 200 and 300 are written
            ' as 500.
            stwrite.WriteLine("    <AmtLiabilityAvailable>" & Val(RS10.Fields("Fig_matc_8").Value & "") + Val(RS10.Fields("Fig_matc_9").Value & "") & "</AmtLiabilityAvailable>")
            stwrite.WriteLine("  </ZALVERIXScheduleAMTC>")
        End If
        ' These closes run only on the normal path. The streams are closed in Finally either way.
        RS10.Close()
        rs11.Close()
        Finally
            stRead.Close()
            stwrite.Close()
        End Try
    End Sub
End Class
