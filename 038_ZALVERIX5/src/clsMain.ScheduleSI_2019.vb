' Builds the special-rate tax part of a return for the current Glcode by reading two efile records
' and one ret_misc record over the ADO connection con, then appending rows to the dataset's
' ScheduleSI and SplCodeRateTax tables. One ScheduleSI row holds the total special-rate tax. The
' sections are then visited in a fixed order: the four sec_n/rate_n column sets of the ret_misc
' record are searched for each section, and a matching column becomes a row with its own amounts.
' Control moves between section labels with GoTo, and the variable i tells ENDCASE which label
' comes next. Two PTIINC amounts are subtracted from matching rows and then written as their own
' PTI rows. Late-bound comparisons on DataRow items and string-to-number assignments depend on
' Option Strict Off.
Option Strict Off
Option Explicit On

Imports ADODB
Imports Microsoft.VisualBasic
Partial Public Class clsMain


    ''' <summary>
    ''' Fills das in place by appending rows and never removing any, so calling it twice on the same
    ''' dataset adds every row twice. Glcode, GlYear and con are not declared in this method; the
    ''' record found for Glcode supplies every amount.
    ''' </summary>
    Public Sub ScheduleSI_Details_2019(ByRef das As DataSet)
        Dim dtSFT As DataTable
        Dim drSFT As DataRow
        Dim dtSplR As DataTable
        Dim drSplR As DataRow
        Dim adoRs As ADODB.Recordset
        Dim DividendInc_115A As Double, DividendInc_115BBF As Double

        dtSFT = New DataTable
        ' dtSFT and dtSplR end up as the dataset's own table objects, so each Rows.Add below lands
        ' directly in das.
        dtSFT = das.Tables("ScheduleSI")

        dtSplR = New DataTable
        dtSplR = das.Tables("SplCodeRateTax")

        ' One Recordset serves all three queries in turn, so each Open must follow the Close of
        ' the previous query; ADO raises an error when Open is called on a recordset that is
        ' already open.
        adoRs = New ADODB.Recordset

        DividendInc_115A = 0
        DividendInc_115BBF = 0

        ' Glcode is trimmed and every single quote is doubled so the value stays inside the SQL
        ' string literal, e.g. A'B is sent as 'A''B'. The static cursor makes RecordCount a real
        ' count, so the > 0 test is reliable.
        adoRs.Open("select * from efile where code = '" & Microsoft.VisualBasic.Replace(Microsoft.VisualBasic.Trim(Glcode), "'", "''") & "' and  type  = 'DIV17'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If adoRs.RecordCount > 0 Then
            adoRs.MoveFirst()
            ' Only the first matching record is read. Appending "" turns a Null field into an
            ' empty string, and Val of that gives 0. Val also stops at the first character that
            ' cannot be part of a number, so "1500abc" gives 1500.
            DividendInc_115A = Val(adoRs.Fields("txt1").Value & "")
            DividendInc_115BBF = Val(adoRs.Fields("txt2").Value & "")
        End If
        adoRs.Close()


        ' These stay 0 when no PTIINC record exists. LTCG10P112_AMT and STCG30P115BB_AMT drive the
        ' deductions in the CASE blocks and the PTI rows at the end.
        Dim Dividend111_AMT As Double = 0
        Dim LTCG10P112_AMT As Double = 0
        Dim LTCG20P112_AMT As Double = 0
        Dim STCG15P111A_AMT As Double = 0
        Dim STCG30P115BB_AMT As Double = 0

        ' Fields num1 to num5 map by position onto the five amounts declared above.
        adoRs.Open("select * from efile where code = '" & Microsoft.VisualBasic.Replace(Microsoft.VisualBasic.Trim(Glcode), "'", "''") & "' and type = 'PTIINC'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If adoRs.RecordCount > 0 Then
            adoRs.MoveFirst()
            Dividend111_AMT = Val(adoRs.Fields("num1").Value & "")

            LTCG10P112_AMT = Val(adoRs.Fields("num2").Value & "")
            LTCG20P112_AMT = Val(adoRs.Fields("num3").Value & "")

            STCG15P111A_AMT = Val(adoRs.Fields("num4").Value & "")
            STCG30P115BB_AMT = Val(adoRs.Fields("num5").Value & "")
        End If
        adoRs.Close()

        ' CursorLocation may only be set while the recordset is closed, which is why it is set
        ' between the Close above and this Open.
        adoRs.CursorLocation = CursorLocationEnum.adUseClient
        adoRs.Open("select * from ret_misc where code = '" & Microsoft.VisualBasic.Replace(Microsoft.VisualBasic.Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If adoRs.RecordCount > 0 Then
            adoRs.MoveFirst()
            ' Section rows are written only when the tax total, including the DIV17 amount, is
            ' non-zero (a negative total counts) or when the income total is positive. Example:
            ' amttax 0,0,0,0, DividendInc_115BBF 0 and amtin 0,0,0,-5 fail both tests, so no
            ' ScheduleSI row and no section rows are written. The PTI rows at the end are still
            ' added.
            If (Val(adoRs.Fields("amttax_1").Value & "") + Val(adoRs.Fields("amttax_2").Value & "") + Val(adoRs.Fields("amttax_3").Value & "") + Val(adoRs.Fields("amttax_4").Value & "") + DividendInc_115BBF <> 0 Or Val(adoRs.Fields("amtin_1").Value & "") + Val(adoRs.Fields("amtin_2").Value & "") + Val(adoRs.Fields("amtin_3").Value & "") + Val(adoRs.Fields("amtin_4").Value & "") > 0) Then
                drSFT = dtSFT.NewRow
                ' Example: amttax_1 to amttax_4 of 1000, 2500, 0 and 0 with DividendInc_115BBF 300
                ' give TotSplRateIncTax 3800.
                drSFT.Item("TotSplRateIncTax") = Val(adoRs.Fields("amttax_1").Value & "") + Val(adoRs.Fields("amttax_2").Value & "") + Val(adoRs.Fields("amttax_3").Value & "") + Val(adoRs.Fields("amttax_4").Value & "") + DividendInc_115BBF
                ' Every row this method writes to either table carries ScheduleSI_Id 49, the same
                ' value as this ScheduleSI row.
                drSFT.Item("ScheduleSI_Id") = Val("49")
                drSFT.Item("ZALVERIX5_Id") = Val("1")
                dtSFT.Rows.Add(drSFT)

                ' The first four characters of GlYear are read as a year, so a GlYear starting
                ' "2019" gives 2019 and these two zero rows are added. An empty or non-numeric
                ' GlYear gives 0, which also passes this test but fails the >= 2014 tests further
                ' down.
                If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2020 Then
                    drSplR = dtSplR.NewRow
                    drSplR.Item("SecCode") = "1"
                    drSplR.Item("SplRatePercent") = "1"
                    drSplR.Item("SplRateInc") = "0"
                    drSplR.Item("SplRateIncTax") = "0"
                    drSplR.Item("ScheduleSI_Id") = Val("49")
                    dtSplR.Rows.Add(drSplR)

                    drSplR = dtSplR.NewRow
                    drSplR.Item("SecCode") = "5B"
                    drSplR.Item("SplRatePercent") = "12.5"
                    drSplR.Item("SplRateInc") = 0
                    drSplR.Item("SplRateIncTax") = 0
                    drSplR.Item("ScheduleSI_Id") = Val("49")
                    dtSplR.Rows.Add(drSplR)
                End If

                ' i is a Double so that a step such as 4.5 can sit between 4 and 5. Each section
                ' label first sets i to the step whose Case in ENDCASE jumps to the following
                ' label. A match jumps to CASE1 through CASE4, which writes one row, and ENDCASE
                ' then uses i to resume at the next section. A new section needs both a label that
                ' sets a fresh value of i and a matching Case.
                Dim i As Double
                i = 1
SEC111A:
                i = 2
                ' Columns are tried in order from sec_1 to sec_4, and only the first match is
                ' written. If two columns hold the same section, only the lower-numbered one
                ' becomes a row. Section 111A matches at any rate; its rate is passed on to
                ' ChkSecCode in the CASE block.
                If ((adoRs.Fields("sec_1").Value & "") = "111A") Then
                    GoTo CASE1
                ElseIf ((adoRs.Fields("sec_2").Value & "") = "111A") Then
                    GoTo CASE2
                ElseIf ((adoRs.Fields("sec_3").Value & "") = "111A") Then
                    GoTo CASE3
                ElseIf ((adoRs.Fields("sec_4").Value & "") = "111A") Then
                    GoTo CASE4
                Else
                    ' When no column holds 111A, a zero-amount row for code 1A at 15% is written
                    ' instead, so this section is never left without a row.
                    drSplR = dtSplR.NewRow
                    drSplR.Item("SecCode") = "1A"
                    drSplR.Item("SplRatePercent") = "15"
                    drSplR.Item("SplRateInc") = 0
                    drSplR.Item("SplRateIncTax") = 0
                    drSplR.Item("ScheduleSI_Id") = Val("49")
                    dtSplR.Rows.Add(drSplR)
                End If
SEC112_20:
                i = 3
                ' Section 112 is split by its rate column: only rate 20 matches here, and rate 10
                ' is taken by the next label. A 112 column at any other rate, e.g. 15, matches
                ' neither label, so only the two default rows are written for it.
                If (((adoRs.Fields("sec_1").Value & "") = "112") And (Val(adoRs.Fields("rate_1").Value & "") = 20)) Then
                    GoTo CASE1
                ElseIf (((adoRs.Fields("sec_2").Value & "") = "112") And (Val(adoRs.Fields("rate_2").Value & "") = 20)) Then
                    GoTo CASE2
                ElseIf (((adoRs.Fields("sec_3").Value & "") = "112") And (Val(adoRs.Fields("rate_3").Value & "") = 20)) Then
                    GoTo CASE3
                ElseIf (((adoRs.Fields("sec_4").Value & "") = "112") And (Val(adoRs.Fields("rate_4").Value & "") = 20)) Then
                    GoTo CASE4
                Else
                    drSplR = dtSplR.NewRow
                    drSplR.Item("SecCode") = "21"
                    drSplR.Item("SplRatePercent") = "20"
                    drSplR.Item("SplRateInc") = 0
                    drSplR.Item("SplRateIncTax") = 0
                    drSplR.Item("ScheduleSI_Id") = Val("49")
                    dtSplR.Rows.Add(drSplR)
                End If
SEC112_10:
                i = 4
                If ((adoRs.Fields("sec_1").Value & "") = "112") And (Val(adoRs.Fields("rate_1").Value & "") = 10) Then
                    GoTo CASE1
                ElseIf (((adoRs.Fields("sec_2").Value & "") = "112") And (Val(adoRs.Fields("rate_2").Value & "") = 10)) Then
                    GoTo CASE2
                ElseIf (((adoRs.Fields("sec_3").Value & "") = "112") And (Val(adoRs.Fields("rate_3").Value & "") = 10)) Then
                    GoTo CASE3
                ElseIf (((adoRs.Fields("sec_4").Value & "") = "112") And (Val(adoRs.Fields("rate_4").Value & "") = 10)) Then
                    GoTo CASE4
                Else
                    drSplR = dtSplR.NewRow
                    drSplR.Item("SecCode") = "22"
                    drSplR.Item("SplRatePercent") = "10"
                    drSplR.Item("SplRateInc") = 0
                    drSplR.Item("SplRateIncTax") = 0
                    drSplR.Item("ScheduleSI_Id") = Val("49")
                    dtSplR.Rows.Add(drSplR)

                    ' "21ciii" has no lookup: from 2014 it is always a zero row, added after the
                    ' default "22" row or, as ENDCASE returns a column of section 112 at 10% here,
                    ' after that row.
SEC21ciii:
                    If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) >= 2014 Then
                        drSplR = dtSplR.NewRow
                        drSplR.Item("SecCode") = "21ciii"
                        drSplR.Item("SplRatePercent") = "10"
                        drSplR.Item("SplRateInc") = "0"
                        drSplR.Item("SplRateIncTax") = "0"
                        drSplR.Item("ScheduleSI_Id") = Val("49")
                        dtSplR.Rows.Add(drSplR)
                    End If
                End If
SEC112A:
                ' Case 4.5 in ENDCASE sends a match found here on to SEC115BB. The exact Double
                ' comparison holds because 4.5 is stored exactly.
                i = 4.5
                If (((adoRs.Fields("sec_1").Value & "") = "112A") And (Val(adoRs.Fields("rate_1").Value & "") = 10)) Then
                    GoTo CASE1
                ElseIf (((adoRs.Fields("sec_2").Value & "") = "112A") And (Val(adoRs.Fields("rate_2").Value & "") = 10)) Then
                    GoTo CASE2
                ElseIf (((adoRs.Fields("sec_3").Value & "") = "112A") And (Val(adoRs.Fields("rate_3").Value & "") = 10)) Then
                    GoTo CASE3
                ElseIf (((adoRs.Fields("sec_4").Value & "") = "112A") And (Val(adoRs.Fields("rate_4").Value & "") = 10)) Then
                    GoTo CASE4
                Else
                    drSplR = dtSplR.NewRow
                    drSplR.Item("SecCode") = "2A"
                    drSplR.Item("SplRatePercent") = "10"
                    drSplR.Item("SplRateInc") = 0
                    drSplR.Item("SplRateIncTax") = 0
                    drSplR.Item("ScheduleSI_Id") = Val("49")
                    dtSplR.Rows.Add(drSplR)
                End If
SEC115BB:
                i = 5
                If ((adoRs.Fields("sec_1").Value & "") = "115BB") And (Val(adoRs.Fields("rate_1").Value & "") = 30) Then
                    GoTo CASE1
                ElseIf (((adoRs.Fields("sec_2").Value & "") = "115BB") And (Val(adoRs.Fields("rate_2").Value & "") = 30)) Then
                    GoTo CASE2
                ElseIf (((adoRs.Fields("sec_3").Value & "") = "115BB") And (Val(adoRs.Fields("rate_3").Value & "") = 30)) Then
                    GoTo CASE3
                ElseIf (((adoRs.Fields("sec_4").Value & "") = "115BB") And (Val(adoRs.Fields("rate_4").Value & "") = 30)) Then
                    GoTo CASE4
                Else
                    drSplR = dtSplR.NewRow
                    drSplR.Item("SecCode") = "5BB"
                    drSplR.Item("SplRatePercent") = "30"
                    drSplR.Item("SplRateInc") = 0
                    drSplR.Item("SplRateIncTax") = 0
                    drSplR.Item("ScheduleSI_Id") = Val("49")
                    dtSplR.Rows.Add(drSplR)

                    ' The 5ADii zero row is written only in the no-match branch, unlike 21ciii.
                    ' When a 115BB column at 30% exists, ENDCASE jumps from step 5 straight to
                    ' SECBP, and 5ADii is not written.
                    If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) >= 2014 Then
                        drSplR = dtSplR.NewRow
                        drSplR.Item("SecCode") = "5ADii"
                        drSplR.Item("SplRatePercent") = "30"
                        drSplR.Item("SplRateInc") = "0"
                        drSplR.Item("SplRateIncTax") = "0"
                        drSplR.Item("ScheduleSI_Id") = Val("49")
                        dtSplR.Rows.Add(drSplR)
                    End If
                End If
' SECBP is reached either by falling through from SEC115BB or through ENDCASE step 5. These six
' zero rows are written on every pass, whatever the sec_n columns hold, and this block leaves i
' unchanged.
SECBP:
                drSplR = dtSplR.NewRow
                drSplR.Item("SecCode") = "5BBF_BP"
                drSplR.Item("SplRatePercent") = "10"
                drSplR.Item("SplRateInc") = "0"
                drSplR.Item("SplRateIncTax") = "0"
                drSplR.Item("ScheduleSI_Id") = Val("49")
                dtSplR.Rows.Add(drSplR)
                drSplR = dtSplR.NewRow
                drSplR.Item("SecCode") = "5BBG_BP"
                drSplR.Item("SplRatePercent") = "10"
                drSplR.Item("SplRateInc") = "0"
                drSplR.Item("SplRateIncTax") = "0"
                drSplR.Item("ScheduleSI_Id") = Val("49")
                dtSplR.Rows.Add(drSplR)
                drSplR = dtSplR.NewRow
                drSplR.Item("SecCode") = "5ADiiiP"
                drSplR.Item("SplRatePercent") = "10"
                drSplR.Item("SplRateInc") = "0"
                drSplR.Item("SplRateIncTax") = "0"
                drSplR.Item("ScheduleSI_Id") = Val("49")
                dtSplR.Rows.Add(drSplR)

                drSplR = dtSplR.NewRow
                drSplR.Item("SecCode") = "DTAASTCG"
                drSplR.Item("SplRatePercent") = "1"
                drSplR.Item("SplRateInc") = "0"
                drSplR.Item("SplRateIncTax") = "0"
                drSplR.Item("ScheduleSI_Id") = Val("49")
                dtSplR.Rows.Add(drSplR)
                drSplR = dtSplR.NewRow
                drSplR.Item("SecCode") = "DTAALTCG"
                drSplR.Item("SplRatePercent") = "1"
                drSplR.Item("SplRateInc") = "0"
                drSplR.Item("SplRateIncTax") = "0"
                drSplR.Item("ScheduleSI_Id") = Val("49")
                dtSplR.Rows.Add(drSplR)
                drSplR = dtSplR.NewRow
                drSplR.Item("SecCode") = "DTAAOS"
                drSplR.Item("SplRatePercent") = "1"
                drSplR.Item("SplRateInc") = "0"
                drSplR.Item("SplRateIncTax") = "0"
                drSplR.Item("ScheduleSI_Id") = Val("49")
                dtSplR.Rows.Add(drSplR)
' From here on, a section with no matching column adds no row at all; there is no default row.
SEC5BBD:
                i = 7
                ' A match needs both section 5BBD and rate 15. A 5BBD column at any other rate
                ' matches none of the labels and produces no row.
                If ((adoRs.Fields("sec_1").Value & "") = "5BBD") And (Val(adoRs.Fields("rate_1").Value & "") = 15) Then
                    GoTo CASE1
                ElseIf (((adoRs.Fields("sec_2").Value & "") = "5BBD") And (Val(adoRs.Fields("rate_2").Value & "") = 15)) Then
                    GoTo CASE2
                ElseIf (((adoRs.Fields("sec_3").Value & "") = "5BBD") And (Val(adoRs.Fields("rate_3").Value & "") = 15)) Then
                    GoTo CASE3
                ElseIf (((adoRs.Fields("sec_4").Value & "") = "5BBD") And (Val(adoRs.Fields("rate_4").Value & "") = 15)) Then
                    GoTo CASE4
                End If
SEC115BBE:
                i = 8
                If ((adoRs.Fields("sec_1").Value & "") = "115BBE") And (Val(adoRs.Fields("rate_1").Value & "") = 30) Then
                    GoTo CASE1
                ElseIf (((adoRs.Fields("sec_2").Value & "") = "115BBE") And (Val(adoRs.Fields("rate_2").Value & "") = 30)) Then
                    GoTo CASE2
                ElseIf (((adoRs.Fields("sec_3").Value & "") = "115BBE") And (Val(adoRs.Fields("rate_3").Value & "") = 30)) Then
                    GoTo CASE3
                ElseIf (((adoRs.Fields("sec_4").Value & "") = "115BBE") And (Val(adoRs.Fields("rate_4").Value & "") = 30)) Then
                    GoTo CASE4
                End If
SEC4A1:
                i = 9
                ' Sections 4A1, 5A1b2, 7A, 5A1b1 and 5A1a match on the section text alone, at any
                ' rate.
                If ((adoRs.Fields("sec_1").Value & "") = "4A1") Then
                    GoTo CASE1
                ElseIf ((adoRs.Fields("sec_2").Value & "") = "4A1") Then
                    GoTo CASE2
                ElseIf ((adoRs.Fields("sec_3").Value & "") = "4A1") Then
                    GoTo CASE3
                ElseIf ((adoRs.Fields("sec_4").Value & "") = "4A1") Then
                    GoTo CASE4
                End If
SEC5A1b2:
                i = 10
                If ((adoRs.Fields("sec_1").Value & "") = "5A1b2") Then
                    GoTo CASE1
                ElseIf ((adoRs.Fields("sec_2").Value & "") = "5A1b2") Then
                    GoTo CASE2
                ElseIf ((adoRs.Fields("sec_3").Value & "") = "5A1b2") Then
                    GoTo CASE3
                ElseIf ((adoRs.Fields("sec_4").Value & "") = "5A1b2") Then
                    GoTo CASE4
                End If
SEC7A:
                i = 11
                If ((adoRs.Fields("sec_1").Value & "") = "7A") Then
                    GoTo CASE1
                ElseIf ((adoRs.Fields("sec_2").Value & "") = "7A") Then
                    GoTo CASE2
                ElseIf ((adoRs.Fields("sec_3").Value & "") = "7A") Then
                    GoTo CASE3
                ElseIf ((adoRs.Fields("sec_4").Value & "") = "7A") Then
                    GoTo CASE4
                End If
SEC5A1b1:
                i = 12
                If ((adoRs.Fields("sec_1").Value & "") = "5A1b1") Then
                    GoTo CASE1
                ElseIf ((adoRs.Fields("sec_2").Value & "") = "5A1b1") Then
                    GoTo CASE2
                ElseIf ((adoRs.Fields("sec_3").Value & "") = "5A1b1") Then
                    GoTo CASE3
                ElseIf ((adoRs.Fields("sec_4").Value & "") = "5A1b1") Then
                    GoTo CASE4
                End If
' This is the last section. i becomes 13, which has no Case in ENDCASE, so after this label the
' Select falls through and the walk ends whether or not a row was written.
SEC5A1a:
                i = 13
                If ((adoRs.Fields("sec_1").Value & "") = "5A1a") Then
' CASE1 to CASE4 sit inside the 5A1a branches but are also entered by GoTo from every matching
' label above. Each one writes a single row from sec_n, rate_n, amtin_n and amttax_n of the same
' n. CASE1 to CASE3 end with GoTo ENDCASE, while CASE4 reaches ENDCASE by falling out of the If.
CASE1:
                    drSplR = dtSplR.NewRow
                    ' The tests below compare the code returned by ChkSecCode, not the raw sec_1
                    ' text.
                    drSplR.Item("SecCode") = ChkSecCode(adoRs.Fields("sec_1").Value, Val(adoRs.Fields("rate_1").Value & ""))
                    drSplR.Item("SplRatePercent") = Val(adoRs.Fields("rate_1").Value & "")
                    drSplR.Item("SplRateInc") = Val(adoRs.Fields("amtin_1").Value & "")
                    drSplR.Item("SplRateIncTax") = Val(adoRs.Fields("amttax_1").Value & "")
                    drSplR.Item("ScheduleSI_Id") = Val("49")

                    ' For a code 21 row at 20%, the PTIINC amount STCG30P115BB_AMT and 20% of it
                    ' come off the row, provided both the amount and the row's income are
                    ' positive. Example: amtin 500000, amttax 100000 and STCG30P115BB_AMT 120000
                    ' give tax 100000 - 24000 = 76000 and income 380000. Format "###0" rounds the
                    ' tax part to a whole number before Val reads it back. Nothing caps the
                    ' result, so an amount larger than the row's income leaves a negative income.
                    If drSplR.Item("SecCode") = "21" And drSplR.Item("SplRatePercent") = 20 And STCG30P115BB_AMT > 0 And Val(drSplR.Item("SplRateInc") & "") > 0 Then
                        drSplR.Item("SplRateIncTax") = Val(drSplR.Item("SplRateIncTax") & "") - Val(Format((STCG30P115BB_AMT * 20) / 100, "###0"))
                        drSplR.Item("SplRateInc") = Val(drSplR.Item("SplRateInc") & "") - STCG30P115BB_AMT
                    ElseIf drSplR.Item("SecCode") = "1A" And drSplR.Item("SplRatePercent") = 15 And LTCG10P112_AMT > 0 And Val(drSplR.Item("SplRateInc") & "") > 0 Then
                        drSplR.Item("SplRateIncTax") = Val(drSplR.Item("SplRateIncTax") & "") - Val(Format((LTCG10P112_AMT * 15) / 100, "###0"))
                        drSplR.Item("SplRateInc") = Val(drSplR.Item("SplRateInc") & "") - LTCG10P112_AMT
                    End If

                    ' The row is added only after the adjustment, so the table never holds the
                    ' unadjusted figures.
                    dtSplR.Rows.Add(drSplR)
                    GoTo ENDCASE

                ElseIf ((adoRs.Fields("sec_2").Value & "") = "5A1a") Then
' CASE2, CASE3 and CASE4 repeat CASE1 for columns 2, 3 and 4. Any change to the row layout or to
' the deductions has to be made in all four blocks.
CASE2:
                    drSplR = dtSplR.NewRow
                    drSplR.Item("SecCode") = ChkSecCode(adoRs.Fields("sec_2").Value, Val(adoRs.Fields("rate_2").Value & ""))
                    drSplR.Item("SplRatePercent") = Val(adoRs.Fields("rate_2").Value & "")
                    drSplR.Item("SplRateInc") = Val(adoRs.Fields("amtin_2").Value & "")
                    drSplR.Item("SplRateIncTax") = Val(adoRs.Fields("amttax_2").Value & "")
                    drSplR.Item("ScheduleSI_Id") = Val("49")

                    If drSplR.Item("SecCode") = "21" And drSplR.Item("SplRatePercent") = 20 And STCG30P115BB_AMT > 0 And Val(drSplR.Item("SplRateInc") & "") > 0 Then
                        drSplR.Item("SplRateIncTax") = Val(drSplR.Item("SplRateIncTax") & "") - Val(Format((STCG30P115BB_AMT * 20) / 100, "###0"))
                        drSplR.Item("SplRateInc") = Val(drSplR.Item("SplRateInc") & "") - STCG30P115BB_AMT
                    ElseIf drSplR.Item("SecCode") = "1A" And drSplR.Item("SplRatePercent") = 15 And LTCG10P112_AMT > 0 And Val(drSplR.Item("SplRateInc") & "") > 0 Then
                        drSplR.Item("SplRateIncTax") = Val(drSplR.Item("SplRateIncTax") & "") - Val(Format((LTCG10P112_AMT * 15) / 100, "###0"))
                        drSplR.Item("SplRateInc") = Val(drSplR.Item("SplRateInc") & "") - LTCG10P112_AMT
                    End If

                    dtSplR.Rows.Add(drSplR)
                    GoTo ENDCASE
                ElseIf ((adoRs.Fields("sec_3").Value & "") = "5A1a") Then
CASE3:
                    drSplR = dtSplR.NewRow
                    drSplR.Item("SecCode") = ChkSecCode(adoRs.Fields("sec_3").Value, Val(adoRs.Fields("rate_3").Value & ""))
                    drSplR.Item("SplRatePercent") = Val(adoRs.Fields("rate_3").Value & "")
                    drSplR.Item("SplRateInc") = Val(adoRs.Fields("amtin_3").Value & "")
                    drSplR.Item("SplRateIncTax") = Val(adoRs.Fields("amttax_3").Value & "")
                    drSplR.Item("ScheduleSI_Id") = Val("49")

                    If drSplR.Item("SecCode") = "21" And drSplR.Item("SplRatePercent") = 20 And STCG30P115BB_AMT > 0 And Val(drSplR.Item("SplRateInc") & "") > 0 Then
                        drSplR.Item("SplRateIncTax") = Val(drSplR.Item("SplRateIncTax") & "") - Val(Format((STCG30P115BB_AMT * 20) / 100, "###0"))
                        drSplR.Item("SplRateInc") = Val(drSplR.Item("SplRateInc") & "") - STCG30P115BB_AMT
                    ElseIf drSplR.Item("SecCode") = "1A" And drSplR.Item("SplRatePercent") = 15 And LTCG10P112_AMT > 0 And Val(drSplR.Item("SplRateInc") & "") > 0 Then
                        drSplR.Item("SplRateIncTax") = Val(drSplR.Item("SplRateIncTax") & "") - Val(Format((LTCG10P112_AMT * 15) / 100, "###0"))
                        drSplR.Item("SplRateInc") = Val(drSplR.Item("SplRateInc") & "") - LTCG10P112_AMT
                    End If

                    dtSplR.Rows.Add(drSplR)
                    GoTo ENDCASE
                ElseIf ((adoRs.Fields("sec_4").Value & "") = "5A1a") Then
CASE4:
                    drSplR = dtSplR.NewRow
                    drSplR.Item("SecCode") = ChkSecCode(adoRs.Fields("sec_4").Value, Val(adoRs.Fields("rate_4").Value & ""))
                    drSplR.Item("SplRatePercent") = Val(adoRs.Fields("rate_4").Value & "")
                    drSplR.Item("SplRateInc") = Val(adoRs.Fields("amtin_4").Value & "")
                    drSplR.Item("SplRateIncTax") = Val(adoRs.Fields("amttax_4").Value & "")
                    drSplR.Item("ScheduleSI_Id") = Val("49")

                    If drSplR.Item("SecCode") = "21" And drSplR.Item("SplRatePercent") = 20 And STCG30P115BB_AMT > 0 And Val(drSplR.Item("SplRateInc") & "") > 0 Then
                        drSplR.Item("SplRateIncTax") = Val(drSplR.Item("SplRateIncTax") & "") - Val(Format((STCG30P115BB_AMT * 20) / 100, "###0"))
                        drSplR.Item("SplRateInc") = Val(drSplR.Item("SplRateInc") & "") - STCG30P115BB_AMT
                    ElseIf drSplR.Item("SecCode") = "1A" And drSplR.Item("SplRatePercent") = 15 And LTCG10P112_AMT > 0 And Val(drSplR.Item("SplRateInc") & "") > 0 Then
                        drSplR.Item("SplRateIncTax") = Val(drSplR.Item("SplRateIncTax") & "") - Val(Format((LTCG10P112_AMT * 15) / 100, "###0"))
                        drSplR.Item("SplRateInc") = Val(drSplR.Item("SplRateInc") & "") - LTCG10P112_AMT
                    End If

                    dtSplR.Rows.Add(drSplR)
                End If
ENDCASE:
                ' Maps the step stored in i to the next section label. For example, a match at
                ' SEC112_10 leaves i = 4, so control goes to SEC21ciii and then falls through to
                ' SEC112A; i = 5 goes to SECBP. A value with no Case, such as the 13 set by
                ' SEC5A1a, ends the walk.
                Select Case i
                    Case 1
                        GoTo SEC111A
                    Case 2
                        GoTo SEC112_20
                    Case 3
                        GoTo SEC112_10
                    Case 4
                        GoTo SEC21ciii
                    Case 4.5
                        GoTo SEC115BB
                    Case 5
                        GoTo SECBP
                    Case 6
                        GoTo SEC5BBD
                    Case 7
                        GoTo SEC115BBE
                    Case 8
                        GoTo SEC4A1
                    Case 9
                        GoTo SEC5A1b2
                    Case 10
                        GoTo SEC7A
                    Case 11
                        GoTo SEC5A1b1
                    Case 12
                        GoTo SEC5A1a
                End Select
            End If
        End If
        ' This Close runs whether or not a ret_misc record was found, because an empty static
        ' recordset is still open.
        adoRs.Close()

        adoRs = Nothing


        'ADD PTI Code to add missing amount in PTIINC if any
        If STCG30P115BB_AMT > 0 Then
            ' These rows lie outside the ret_misc test, so they are added whenever the PTIINC
            ' amount is positive, even if no ScheduleSI row was written. They use the same amount
            ' and rounded tax as the code 21 deduction. With STCG30P115BB_AMT 120000, this row has
            ' income 120000 and tax "24000", stored as the formatted string.
            drSplR = dtSplR.NewRow
            drSplR.Item("SecCode") = "PTI_LTCG20P"
            drSplR.Item("SplRatePercent") = "20"
            drSplR.Item("SplRateInc") = STCG30P115BB_AMT
            drSplR.Item("SplRateIncTax") = Format((STCG30P115BB_AMT * 20) / 100, "###0")
            drSplR.Item("ScheduleSI_Id") = Val("49")
            dtSplR.Rows.Add(drSplR)
        End If

        If LTCG10P112_AMT > 0 Then
            ' This is the counterpart of the code 1A deduction at 15%: LTCG10P112_AMT 10001 gives
            ' income 10001 and tax "1500".
            drSplR = dtSplR.NewRow
            drSplR.Item("SecCode") = "PTI_STCG15P"
            drSplR.Item("SplRatePercent") = "15"
            drSplR.Item("SplRateInc") = LTCG10P112_AMT
            drSplR.Item("SplRateIncTax") = Format((LTCG10P112_AMT * 15) / 100, "###0")
            drSplR.Item("ScheduleSI_Id") = Val("49")
            dtSplR.Rows.Add(drSplR)
        End If
    End Sub

End Class
