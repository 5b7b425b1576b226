' Builds and edits an XML return file on disk for the client identified by Glcode. The schedule
' writers read rows from the efile, ret_dep1 and ret_taxauditnew tables through the shared
' connection con and append XML lines to a working file named ClientPath plus "_Dup". Most
' rewriting methods instead stream ClientPath line by line into that working file with edits, copy
' it over ClientPath and delete it. Because the working file is opened in append mode, any lines
' already in it come first. Fill_SCH and Fill_SCH_CHK set the shared flag GLSec12, which
' AggregateIncomeUs1112 reads, and that function adds its result to the shared total GLTI2018.
Imports System.IO
Partial Public Class Zalverix7Form
    Inherits Form

    ''' <summary>
    ''' Returns num9 of the first N12 row in numeric num1 order. Only when no N12 row exists does it
    ''' fall back to the figure built up in POIQ from the T_F_1, D_CONTR and zalverix_1 rows. Either
    ''' way the returned amount is also added to GLTI2018, so a second call counts it twice.
    ''' </summary>
    Private Function AggregateIncomeUs1112() As Double
        Dim NetTaxLiab As String = ""
        Dim POIQ As Double = 0
        Dim rstTemp As New ADODB.Recordset
        rstTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        POIQ = 0
        ' Single quotes in Glcode are doubled so the code fits inside the SQL string literal, and
        ' every query in this file escapes it the same way. Only the first matching row is read.
        rstTemp.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstTemp.RecordCount > 0 Then
            rstTemp.MoveFirst()
            POIQ = Val(rstTemp.Fields("num2").Value & "")
        End If
        rstTemp.Close()

        ' The D_CONTR amount comes from txt2, a text column, and Val turns it into a number. Text
        ' that does not start with digits gives 0.
        rstTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstTemp.RecordCount > 0 Then
            rstTemp.MoveFirst()
            POIQ = POIQ + Val(rstTemp.Fields("txt2").Value & "")
        End If
        rstTemp.Close()

        rstTemp.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstTemp.RecordCount > 0 Then
            rstTemp.MoveFirst()
            ' The net amount is fig_tot_heads minus the T_F_1 num2 and D_CONTR txt2 amounts added
            ' above. Example: 500000 - (100000 + 50000) = 350000. If there is no zalverix_1 row, POIQ
            ' keeps just that sum.
            POIQ = Val(rstTemp.Fields("fig_tot_heads").Value & "") - POIQ

        End If
        rstTemp.Close()

        ' The computed fallback survives only when GLSec12 is True. That happens only after
        ' Fill_SCH or Fill_SCH_CHK met the RegUs12A_12AA line with value Y; otherwise the fallback
        ' becomes 0.
        If Not GLSec12 Then POIQ = 0

        rstTemp.Open("select num9 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'N12' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstTemp.RecordCount > 0 Then
            ' Example: N12 rows with num1 of 2 and 10 are ordered numerically, so num9 of the num1
            ' = 2 row is returned whatever POIQ holds.
            AggregateIncomeUs1112 = Val(rstTemp.Fields("num9").Value & "")
            GLTI2018 = GLTI2018 + Val(rstTemp.Fields("num9").Value & "")
        Else
            AggregateIncomeUs1112 = POIQ
            GLTI2018 = GLTI2018 + POIQ
        End If
        rstTemp.Close()

    End Function
    ''' <summary>
    ''' Appends the txtmem text of every efile row of the given type to the working file, one row
    ''' per line and unchanged, in numeric num1 order. It also raises GLSec12 when a row's text is
    ''' exactly the Y form of the RegUs12A_12AA element; nothing here ever lowers the flag.
    ''' </summary>
    Private Sub Fill_SCH(ByVal TempType As String)
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs)
        Dim WriteStr As String = ""

        Dim rstZALVERIX As New ADODB.Recordset
        rstZALVERIX.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rstZALVERIX.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & Replace(TempType, "'", "''") & "' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstZALVERIX.RecordCount > 0 Then
            rstZALVERIX.MoveFirst()
            Do While Not rstZALVERIX.EOF
                sw.WriteLine(rstZALVERIX.Fields("txtmem").Value)
                ' The whole field is compared, so surrounding spaces or any value other than Y
                ' leave GLSec12 as it was.
                If rstZALVERIX.Fields("txtmem").Value = "<RegUs12A_12AA>Y</RegUs12A_12AA>" Then GLSec12 = True
                rstZALVERIX.MoveNext()
            Loop
        End If
        rstZALVERIX.Close()

        sw.Close()
    End Sub
    ''' <summary>
    ''' Runs the same query and flag test as Fill_SCH but writes nothing to the working file.
    ''' </summary>
    Private Sub Fill_SCH_CHK(ByVal TempType As String)
        Dim WriteStr As String = ""

        Dim rstZALVERIX As New ADODB.Recordset
        rstZALVERIX.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rstZALVERIX.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & Replace(TempType, "'", "''") & "' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstZALVERIX.RecordCount > 0 Then
            rstZALVERIX.MoveFirst()
            Do While Not rstZALVERIX.EOF
                If rstZALVERIX.Fields("txtmem").Value = "<RegUs12A_12AA>Y</RegUs12A_12AA>" Then GLSec12 = True
                rstZALVERIX.MoveNext()
            Loop
        End If
        rstZALVERIX.Close()


    End Sub
    ''' <summary>
    ''' Writes two blocks to the working file. ScheduleAMT uses fig_1 to fig_6 of the DAMT row of
    ''' ret_dep1, and ScheduleAMTC uses fig_1 to fig_5 of the DAMTC row. A missing row leaves its
    ''' figures at 0. Tags that depend on the assessment year are chosen from the first four
    ''' characters of GlYear.
    ''' </summary>
    Private Sub GenAMT()
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs)
        Dim WriteStr As String = ""
        Dim rsZALVERIX As New ADODB.Recordset
        rsZALVERIX.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim Filling1 As Double = 0
        Dim Filling2 As Double = 0
        Dim Filling3 As Double = 0
        Dim Filling4 As Double = 0
        Dim Filling5 As Double = 0
        Dim Filling6 As Double = 0

        ' Only the first matching row is used; further DAMT rows are ignored.
        rsZALVERIX.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DAMT'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsZALVERIX.RecordCount > 0 Then
            rsZALVERIX.MoveFirst()
            Filling1 = Val(rsZALVERIX.Fields("fig_1").Value & "")
            Filling2 = Val(rsZALVERIX.Fields("fig_2").Value & "")
            Filling3 = Val(rsZALVERIX.Fields("fig_3").Value & "")
            Filling4 = Val(rsZALVERIX.Fields("fig_4").Value & "")
            Filling5 = Val(rsZALVERIX.Fields("fig_5").Value & "")
            Filling6 = Val(rsZALVERIX.Fields("fig_6").Value & "")

        End If
        rsZALVERIX.Close()

        WriteStr = "<ZALVERIXScheduleAMT>"
        sw.WriteLine(WriteStr)
        WriteStr = "<TotalIncItem11>" & Filling1 & "</TotalIncItem11>"
        sw.WriteLine(WriteStr)
        WriteStr = "<AdjustmentSec115JC>"
        sw.WriteLine(WriteStr)
        WriteStr = "<DeductClaimSec6A>" & Filling2 & "</DeductClaimSec6A>"
        sw.WriteLine(WriteStr)
        WriteStr = "<DeductClaimSec10AA>" & Filling3 & "</DeductClaimSec10AA>"
        sw.WriteLine(WriteStr)
        ' Example: GlYear "2016-17" gives Val("2016") = 2016, so the DeductClaimSec35AD element is
        ' written, while "2014-15" gives 2014 and omits it. A GlYear not starting with digits
        ' gives 0, and every year test in this method then takes its lower-year branch.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            WriteStr = "<DeductClaimSec35AD>0</DeductClaimSec35AD>"
            sw.WriteLine(WriteStr)
        End If
        WriteStr = "<Total>" & Filling4 & "</Total>"
        sw.WriteLine(WriteStr)
        WriteStr = "</AdjustmentSec115JC>"
        sw.WriteLine(WriteStr)
        WriteStr = "<AdjustedUnderSec115JC>" & Filling5 & "</AdjustedUnderSec115JC>"
        sw.WriteLine(WriteStr)
        WriteStr = "<TaxPayableUnderSec115JC>" & Filling6 & "</TaxPayableUnderSec115JC>"
        sw.WriteLine(WriteStr)
        WriteStr = "</ZALVERIXScheduleAMT>"
        sw.WriteLine(WriteStr)

        ' The figures are cleared before the second query so that a missing DAMTC row writes zeros
        ' rather than repeating the DAMT values. Filling6 is not cleared, and nothing below uses
        ' it.
        Filling1 = 0
        Filling2 = 0
        Filling3 = 0
        Filling4 = 0
        Filling5 = 0
        rsZALVERIX.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DAMTC'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsZALVERIX.RecordCount > 0 Then
            rsZALVERIX.MoveFirst()
            Filling1 = Val(rsZALVERIX.Fields("fig_1").Value & "")
            Filling2 = Val(rsZALVERIX.Fields("fig_2").Value & "")
            Filling3 = Val(rsZALVERIX.Fields("fig_3").Value & "")
            Filling4 = Val(rsZALVERIX.Fields("fig_4").Value & "")
            Filling5 = Val(rsZALVERIX.Fields("fig_5").Value & "")
        End If
        rsZALVERIX.Close()
        rsZALVERIX = Nothing

        WriteStr = "<ZALVERIXScheduleAMTC>"
        sw.WriteLine(WriteStr)
        WriteStr = "<TaxSection115JC>" & Filling1 & "</TaxSection115JC>"
        sw.WriteLine(WriteStr)
        WriteStr = "<TaxOthProvisions>" & Filling2 & "</TaxOthProvisions>"
        sw.WriteLine(WriteStr)
        WriteStr = "<AmtTaxCreditAvailable>" & Filling3 & "</AmtTaxCreditAvailable>"
        sw.WriteLine(WriteStr)
        WriteStr = "<ScheduleAMTC>"
        sw.WriteLine(WriteStr)
        WriteStr = "<AssYr>2013-14</AssYr>"
        sw.WriteLine(WriteStr)
        ' The credit element name depends on the year: before 2018 it is AmtCreditFwd, and from
        ' 2018 on it is AmtCreditGross. The current-year element further down follows the same
        ' split.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            WriteStr = "<AmtCreditFwd>0</AmtCreditFwd>"
        Else
            WriteStr = "<AmtCreditGross>0</AmtCreditGross>"
        End If
        sw.WriteLine(WriteStr)
        WriteStr = "<AmtCreditSetOfEy>0</AmtCreditSetOfEy>"
        sw.WriteLine(WriteStr)
        WriteStr = "<AmtCreditBalBroughtFwd>0</AmtCreditBalBroughtFwd>"
        sw.WriteLine(WriteStr)
        WriteStr = "<AmtCreditUtilized>0</AmtCreditUtilized>"
        sw.WriteLine(WriteStr)
        WriteStr = "<BalAmtCreditCarryFwd>0</BalAmtCreditCarryFwd>"
        sw.WriteLine(WriteStr)
        WriteStr = "</ScheduleAMTC>"
        sw.WriteLine(WriteStr)

        ' The current-year block appears only from 2014. For example, "2019-20" writes CurrAssYr
        ' 2019-20 with CurrYrAmtCreditGross, while "2013-14" writes none of it.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then

            sw.WriteLine("<CurrAssYr>" & GlYear & "</CurrAssYr>")
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                sw.WriteLine("<CurrYrAmtCreditFwd>0</CurrYrAmtCreditFwd>")
            Else
                sw.WriteLine("<CurrYrAmtCreditGross>0</CurrYrAmtCreditGross>")
            End If
            sw.WriteLine("<CurrYrCreditBalBF>0</CurrYrCreditBalBF>")
            sw.WriteLine("<CurrYrCreditCarryFwd>0</CurrYrCreditCarryFwd>")

        End If

        WriteStr = "<TotAMTGross>" & 0 & "</TotAMTGross>"
        sw.WriteLine(WriteStr)

        WriteStr = "<TotSetOffEys>" & 0 & "</TotSetOffEys>"
        sw.WriteLine(WriteStr)

        WriteStr = "<TotBalBF>" & 0 & "</TotBalBF>"
        sw.WriteLine(WriteStr)

        WriteStr = "<TotAmtCreditUtilisedCY>" & 0 & "</TotAmtCreditUtilisedCY>"
        sw.WriteLine(WriteStr)

        WriteStr = "<TotBalAMTCreditCF>" & 0 & "</TotBalAMTCreditCF>"
        sw.WriteLine(WriteStr)

        ' Filling4 and Filling5 here hold fig_4 and fig_5 of the DAMTC row.
        WriteStr = "<TaxSection115JD>" & Filling4 & "</TaxSection115JD>"
        sw.WriteLine(WriteStr)
        WriteStr = "<AmtLiabilityAvailable>" & Filling5 & "</AmtLiabilityAvailable>"
        sw.WriteLine(WriteStr)
        WriteStr = "</ZALVERIXScheduleAMTC>"
        sw.WriteLine(WriteStr)

        sw.Close()

    End Sub
    ''' <summary>
    ''' Writes the ScheduleAL block from the Sch_AL rows of ret_taxauditnew, choosing each figure by
    ''' its slno. Rows come in slno order, and a later row with the same slno overwrites the earlier
    ''' value.
    ''' </summary>
    Private Sub GenAL()
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs)
        Dim WriteStr As String = ""
        Dim rsZALVERIX As New ADODB.Recordset
        rsZALVERIX.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim Filling1 As Double = 0
        Dim Filling2 As Double = 0
        Dim Filling3 As Double = 0
        Dim Filling4 As Double = 0
        Dim Filling5 As Double = 0
        Dim Filling6 As Double = 0

        Dim Filling7 As Double = 0
        Dim Filling8 As Double = 0
        Dim Filling9 As Double = 0
        Dim Filling10 As Double = 0
        Dim Filling11 As Double = 0
        Dim Filling12 As Double = 0

        rsZALVERIX.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' order by slno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsZALVERIX.RecordCount > 0 Then
            rsZALVERIX.MoveFirst()
            Do While Not rsZALVERIX.EOF
                ' Only slno 3, 4 and 7 to 16 are used, so any other slno, including 5 and 6, is
                ' skipped. A missing slno leaves its element at 0. The total at slno 15 is written
                ' as stored and is not recomputed from the other figures.
                Select Case Val(rsZALVERIX.Fields("slno").Value & "")
                    Case 3
                        Filling1 = Val(rsZALVERIX.Fields("figure").Value & "")
                    Case 4
                        Filling2 = Val(rsZALVERIX.Fields("figure").Value & "")
                    Case 7
                        Filling3 = Val(rsZALVERIX.Fields("figure").Value & "")
                    Case 8
                        Filling4 = Val(rsZALVERIX.Fields("figure").Value & "")
                    Case 9
                        Filling5 = Val(rsZALVERIX.Fields("figure").Value & "")
                    Case 10
                        Filling6 = Val(rsZALVERIX.Fields("figure").Value & "")
                    Case 11
                        Filling7 = Val(rsZALVERIX.Fields("figure").Value & "")
                    Case 12
                        Filling8 = Val(rsZALVERIX.Fields("figure").Value & "")
                    Case 13
                        Filling9 = Val(rsZALVERIX.Fields("figure").Value & "")
                    Case 14
                        Filling10 = Val(rsZALVERIX.Fields("figure").Value & "")
                    Case 15
                        Filling11 = Val(rsZALVERIX.Fields("figure").Value & "")
                    Case 16
                        Filling12 = Val(rsZALVERIX.Fields("figure").Value & "")
                End Select

                rsZALVERIX.MoveNext()
            Loop
        End If
        rsZALVERIX.Close()
        rsZALVERIX = Nothing

        WriteStr = "<ScheduleAL>"
        sw.WriteLine(WriteStr)
        WriteStr = "<ImmovableAssetLand>" & Filling1 & "</ImmovableAssetLand>"
        sw.WriteLine(WriteStr)

        WriteStr = "<ImmovableAssetBuilding>" & Filling2 & "</ImmovableAssetBuilding>"
        sw.WriteLine(WriteStr)

        WriteStr = "<MovableAsset>"
        sw.WriteLine(WriteStr)

        WriteStr = "<DepositsInBank>" & Filling3 & "</DepositsInBank>"
        sw.WriteLine(WriteStr)

        WriteStr = "<SharesAndSecurities>" & Filling4 & "</SharesAndSecurities>"
        sw.WriteLine(WriteStr)
        WriteStr = "<InsurancePolicies>" & Filling5 & "</InsurancePolicies>"
        sw.WriteLine(WriteStr)
        WriteStr = "<LoansAndAdvancesGiven>" & Filling6 & "</LoansAndAdvancesGiven>"
        sw.WriteLine(WriteStr)
        WriteStr = "<CashInHand>" & Filling7 & "</CashInHand>"
        sw.WriteLine(WriteStr)
        WriteStr = "<JewelleryBullionEtc>" & Filling8 & "</JewelleryBullionEtc>"
        sw.WriteLine(WriteStr)
        WriteStr = "<ArchCollDrawPaintSulpArt>" & Filling9 & "</ArchCollDrawPaintSulpArt>"
        sw.WriteLine(WriteStr)
        WriteStr = "<VehiclYachtsBoatsAircrafts>" & Filling10 & "</VehiclYachtsBoatsAircrafts>"
        sw.WriteLine(WriteStr)
        WriteStr = "<TotalImmovablMovablAssets>" & Filling11 & "</TotalImmovablMovablAssets>"
        sw.WriteLine(WriteStr)

        WriteStr = "</MovableAsset>"
        sw.WriteLine(WriteStr)

        WriteStr = "<LiabilityInRelatAssets>" & Filling12 & "</LiabilityInRelatAssets>"
        sw.WriteLine(WriteStr)
        WriteStr = "</ScheduleAL>"
        sw.WriteLine(WriteStr)


        sw.Close()

    End Sub
    ''' <summary>
    ''' Appends the return notes to the end of the file as an XML comment. When a non-blank NOTES
    ''' row exists, every line of ClientPath is copied into the working file, the notes follow, and
    ''' the working file then replaces ClientPath. With no row or blank notes the file is left
    ''' untouched.
    ''' </summary>
    Private Sub Remarks()
        Dim TempRstRemarks As New ADODB.Recordset
        TempRstRemarks.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        TempRstRemarks.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='NOTES'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If TempRstRemarks.RecordCount > 0 Then
            TempRstRemarks.MoveFirst()
            If Trim(TempRstRemarks.Fields("Notes").Value & "") <> "" Then
                _sourceStream = New FileStream(ClientPath, FileMode.Open)
                Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
                Dim sw As New StreamWriter(fs1)
                Dim srd As New StreamReader(_sourceStream)
                Dim sRead As String
                ' Peek returns -1 at the end of the stream, so the loop stops after the last line,
                ' including a final line with no line break.
                Do While srd.Peek() > -1
                    sRead = srd.ReadLine()
                    sw.WriteLine(sRead)
                Loop
                sw.WriteLine("<!-- NOTES ON RETURN")
                ' XML comments may not contain "--", so dashes are split apart. The replace runs
                ' twice because one pass leaves a pair behind in a run of three: "a---b" becomes
                ' "a- --b" after the first pass and "a- - -b" after the second.
                sw.WriteLine("Notes: " & Replace(Replace(Trim(TempRstRemarks.Fields("Notes").Value & ""), "--", "- -"), "--", "- -") & " -->")
                srd.Close()
                sw.Close()
                Dim ss As New FileInfo(ClientPath & "_dup")
                Dim mSS As FileInfo
                ' CopyTo with overwrite True replaces the original file with the edited copy. The
                ' working file is then deleted, so the next step starts without it.
                mSS = ss.CopyTo(ClientPath, True)
                ss.Delete()
            End If
        End If
        TempRstRemarks.Close()
        TempRstRemarks = Nothing
    End Sub


    ''' <summary>
    ''' Rewrites ClientPath so that a PinCode element holding just 0 holds 000000 instead. Every
    ''' other line is copied unchanged, and the result then replaces ClientPath.
    ''' </summary>
    Private Sub edfunGeneral_PIN()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim srd As New StreamReader(_sourceStream)
        Dim sRead As String
        Do While srd.Peek() > -1
            sRead = srd.ReadLine()
            ' The test trims the line, but Replace works on the untrimmed text, so indentation
            ' survives. A line with four leading spaces before the 0 PinCode element keeps those
            ' four spaces with 000000.
            If Trim(sRead) = "<ZALVERIXForm:PinCode>0</ZALVERIXForm:PinCode>" Then
                sw.WriteLine(Replace(sRead, "<ZALVERIXForm:PinCode>0</ZALVERIXForm:PinCode>", "<ZALVERIXForm:PinCode>000000</ZALVERIXForm:PinCode>"))
            Else
                sw.WriteLine(sRead)
            End If
        Loop
        srd.Close()
        sw.Close()
        Dim ss As New FileInfo(ClientPath & "_dup")
        Dim mSS As FileInfo
        mSS = ss.CopyTo(ClientPath, True)
        ss.Delete()
    End Sub
    ''' <summary>
    ''' Searches ClientPath, ignoring case, for the first line containing "&lt;TaxPaid&gt;" whose
    ''' next line contains StartStr, and appends only that next line to the working file. Unlike the
    ''' other rewriting methods, it does not copy the working file back over ClientPath.
    ''' </summary>
    Private Sub edfunGeneral_BAL(ByVal StartStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim srd As New StreamReader(_sourceStream)
        Dim sRead As String
        Do While srd.Peek() > -1
            sRead = srd.ReadLine()
            ' InStr returns the 1-based position of the match or 0, and any nonzero position
            ' counts as True.
            If InStr(sRead, "<TaxPaid>", CompareMethod.Text) Then
                ' The line after a TaxPaid line is consumed here. If it lacks StartStr, the loop
                ' resumes with the line after it, so this consumed line is never itself tested for
                ' "<TaxPaid>".
                sRead = srd.ReadLine()
                If InStr(sRead, StartStr, CompareMethod.Text) Then
                    sw.WriteLine(sRead)
                    Exit Do
                End If
            End If
        Loop
        srd.Close()
        sw.Close()

    End Sub
    ''' <summary>
    ''' Corrects closing tags written as "&lt;ZALVERIXForm:/X&gt;" into "&lt;/ZALVERIXForm:X&gt;" and renames
    ''' the ZALVERIX and ZALVERIX7 root tags.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX1()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim srd As New StreamReader(_sourceStream)
        Dim sRead As String
        Do While srd.Peek() > -1
            sRead = srd.ReadLine()

            ' These exact-match renames must run before the general Replace below. Otherwise "
            ' <ZALVERIXForm:/ZALVERIX7>" would already become "  </ZALVERIXForm:ZALVERIX7>" and never match. The
            ' leading two spaces are part of the match.
            If sRead = "<ZALVERIXForm:/ZALVERIX>" Then
                sRead = "</ITRETURN:ZALVERIX>"
            End If
            If sRead = "  <ZALVERIXForm:ZALVERIX7>" Then
                sRead = "  <ZALVERIX7FORM:ZALVERIX7>"
            End If
            If sRead = "  <ZALVERIXForm:/ZALVERIX7>" Then
                sRead = "  </ZALVERIX7FORM:ZALVERIX7>"
            End If
            ' Lines already handled by the exact renames no longer contain "<ZALVERIXForm:/", so
            ' this replace leaves them alone. On any other line it changes every occurrence, not
            ' only the first.
            sw.WriteLine(Replace(sRead, "<ZALVERIXForm:/", "</ZALVERIXForm:"))
        Loop
        srd.Close()
        sw.Close()
        Dim ss As New FileInfo(ClientPath & "_dup")
        Dim mSS As FileInfo
        mSS = ss.CopyTo(ClientPath, True)
        ss.Delete()
    End Sub
End Class
