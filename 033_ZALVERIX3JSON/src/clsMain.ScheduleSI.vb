' Fills the ScheduleSI and SplCodeRateTax tables of the caller's DataSet with one schedule row and
' a fixed sequence of section-code rate rows for the client in Glcode and the year in Glyear.
' Amounts come from three efile rows (types DIV17, PF111 and PTIINC) and one ret_misc row holding
' four slots of section, rate, income and tax, all read through one ADODB recordset on
' Connection2. A chain of labelled steps visits section categories in a fixed order. At each step,
' the first ret_misc slot that matches jumps to a shared addrow block, and the counter i tells
' exitrow where to resume; an unmatched category usually gets a zero row. When ret_misc has no
' qualifying amounts, years from 2016 get an all-zero schedule instead, and every path ends by
' closing the recordset and appending separate PTI rows.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports ADODB
Imports System.Data.OleDb

Partial Public Class clsMain
    ''' <summary>
    ''' Rows are only appended, never cleared, so calling this twice on the same DataSet adds a
    ''' second schedule and a second set of rate rows; both named tables must already exist in das
    ''' with the columns written below.
    ''' </summary>
    Sub ScheduleSI_Details(ByRef das As DataSet)

        ' The new DataTable is replaced at once by the DataSet's own table, so every row added
        ' below lands in das; if das has no table of that name the lookup gives Nothing and the
        ' first NewRow call fails.
        Dim tblSchSI As New DataTable

        tblSchSI = das.Tables("ScheduleSI")
        Dim dtrSI As DataRow

        Dim tblSplRate As New DataTable
        tblSplRate = das.Tables("SplCodeRateTax")
        Dim dtrSplRate As DataRow

        Dim rs As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count, which each RecordCount
        ' > 0 test below relies on.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim DI17INC As Double = 0
        Dim DI17TAX As Double = 0

        ' Glcode is trimmed and each single quote doubled so the value stays inside the SQL
        ' literal; only the first matching row is read, its txt1 and txt2 giving the DIV17 income
        ' and tax.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'DIV17'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Appending "" turns a DBNull field into an empty string, which Val reads as 0, so a
            ' missing value counts as zero here and in every Val(... & "") below.
            DI17INC = Val(rs("txt1").Value & "")
            DI17TAX = Val(rs("txt2").Value & "")

        End If
        rs.Close()

        Dim ltcgs112a111 As Double = 0
        Dim ltcgs112a111tax As Double = 0
        ' The PF111 num1 and num2 amounts feed the totals and the SecCode "1" row written when the
        ' schedule qualifies.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'PF111'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ltcgs112a111 = Val(rs("num1").Value & "")
            ltcgs112a111tax = Val(rs("num2").Value & "")
        End If
        rs.Close()

        Dim ltcg20In As Double = 0, ltcg15In As Double = 0, ltcg20inTax As Double = 0, ltcg15inTax As Double = 0, ltcg20PropertyInc As Double = 0
        ' Of these, ltcg20PropertyInc and ltcg15In are later split out of matching slot rows and
        ' written as their own PTI rows after nextrow19.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PTIINC'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ltcg20In = Val(rs("num1").Value & "")
            ltcg15In = Val(rs("num2").Value & "")
            ltcg20inTax = Val(rs("num3").Value & "")
            ltcg15inTax = Val(rs("num4").Value & "")
            ltcg20PropertyInc = Val(rs("num5").Value & "")
        End If
        rs.Close()

        Dim str1 As String = ""
        Dim str2 As String = ""

        ' This recordset is not closed inside the branches; it stays open until nextrow19, which
        ' every path reaches.
        rs.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' And binds tighter than Or, so the test is (tax sum <> 0) Or (year >= 2019 And income
            ' sum > 0), and both sides are always evaluated. Example: all taxes 0 and income 50000
            ' fails for 2018 and falls to the ElseIf zero schedule, but passes for 2019.
            If Val(rs("amttax_1").Value & "") + Val(rs("amttax_2").Value & "") + Val(rs("amttax_3").Value & "") + Val(rs("amttax_4").Value & "") + DI17TAX + ltcgs112a111tax <> 0 Or Val(Mid(Glyear, 1, 4)) >= 2019 And Val(rs("amtin_1").Value & "") + Val(rs("amtin_2").Value & "") + Val(rs("amtin_3").Value & "") + Val(rs("amtin_4").Value & "") + ltcgs112a111 > 0 Then
                dtrSI = tblSchSI.NewRow
                ' TotSplRateInc is set only from 2020 and includes DI17INC, although the income
                ' test above does not count DI17INC.
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    dtrSI("TotSplRateInc") = Val(rs("amtin_1").Value & "") + Val(rs("amtin_2").Value & "") + Val(rs("amtin_3").Value & "") + Val(rs("amtin_4").Value & "") + DI17INC + ltcgs112a111
                End If
                ' The tax total adds the four slot taxes, the DIV17 tax and the PF111 tax,
                ' matching the left side of the test above.
                dtrSI("TotSplRateIncTax") = Val(rs("amttax_1").Value & "") + Val(rs("amttax_2").Value & "") + Val(rs("amttax_3").Value & "") + Val(rs("amttax_4").Value & "") + DI17TAX + ltcgs112a111tax
                ' ScheduleSI_Id 49 is the same value written on every SplCodeRateTax row below.
                dtrSI("ScheduleSI_Id") = Val("49")
                ' The foreign-key column name depends on ITRNO, for example "ZALVERIX3_Id" when ITRNO
                ' is "ZALVERIX3".
                dtrSI(ITRNO & "_Id") = Val("1")
                tblSchSI.Rows.Add(dtrSI)



                ' The "1" row is always added in this branch with the PF111 amounts, even when
                ' both are zero.
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = "1"
                dtrSplRate("SplRatePercent") = "1"
                dtrSplRate("SplRateInc") = ltcgs112a111
                dtrSplRate("SplRateIncTax") = ltcgs112a111tax
                dtrSplRate("ScheduleSI_Id") = Val("49")
                tblSplRate.Rows.Add(dtrSplRate)

                ' i is a Double so that step 4.5 can sit between 4 and 5; each step sets i before
                ' its checks so exitrow can resume at the following step.
                Dim i As Double
                i = 1
                ' Before 2019, DTAA and DTAAOS slots are handled first; from 2019 they are checked
                ' at step 14 instead.
                If Val(Mid(Glyear, 1, 4)) < 2019 Then
                    If rs("sec_1").Value & "" = "DTAA" Or rs("sec_1").Value & "" = "DTAAOS" Then GoTo addrow1
                    If rs("sec_2").Value & "" = "DTAA" Or rs("sec_2").Value & "" = "DTAAOS" Then GoTo addrow2
                    If rs("sec_3").Value & "" = "DTAA" Or rs("sec_3").Value & "" = "DTAAOS" Then GoTo addrow3
                    If rs("sec_4").Value & "" = "DTAA" Or rs("sec_4").Value & "" = "DTAAOS" Then GoTo addrow4

                    ' The zero DTAAOS row is reached only when no slot matched, and only for 2017
                    ' and 2018.
                    If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                        dtrSplRate = tblSplRate.NewRow
                        dtrSplRate("SecCode") = "DTAAOS"
                        dtrSplRate("SplRatePercent") = "1"
                        dtrSplRate("SplRateInc") = 0
                        dtrSplRate("SplRateIncTax") = 0
                        dtrSplRate("ScheduleSI_Id") = Val("49")
                        tblSplRate.Rows.Add(dtrSplRate)
                    End If
                End If
' A DTAA match at step 1 resumes here, so the zero DTAAOS row above is skipped.
nextrow0:
                i = 2
                ' Each step writes only the first matching slot from sec_1 to sec_4; if sec_2 and
                ' sec_3 both hold 111A, only slot 2 produces a row, because exitrow moves on to
                ' the next step.
                If rs("sec_1").Value & "" = "111A" Then GoTo addrow1
                If rs("sec_2").Value & "" = "111A" Then GoTo addrow2
                If rs("sec_3").Value & "" = "111A" Then GoTo addrow3
                If rs("sec_4").Value & "" = "111A" Then GoTo addrow4

                ' This zero 1A row is added only when no slot holds 111A; a matched slot's SecCode
                ' comes from ChkSecCode, not from this literal.
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = "1A"
                dtrSplRate("SplRatePercent") = "15"
                dtrSplRate("SplRateInc") = 0
                dtrSplRate("SplRateIncTax") = 0
                dtrSplRate("ScheduleSI_Id") = Val("49")
                tblSplRate.Rows.Add(dtrSplRate)
nextrow1:
                i = 3
                ' Section 112 is split by rate: 20 at this step and 10 at the next, so a 112 slot
                ' at any other rate is not written by either step.
                If rs("sec_1").Value & "" = "112" And Val(rs("rate_1").Value & "") = 20 Then GoTo addrow1
                If rs("sec_2").Value & "" = "112" And Val(rs("rate_2").Value & "") = 20 Then GoTo addrow2
                If rs("sec_3").Value & "" = "112" And Val(rs("rate_3").Value & "") = 20 Then GoTo addrow3
                If rs("sec_4").Value & "" = "112" And Val(rs("rate_4").Value & "") = 20 Then GoTo addrow4

                ' Added only when no 112 slot at rate 20 exists; a match resumes at nextrow2 and
                ' skips it.
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = "21"
                dtrSplRate("SplRatePercent") = "20"
                dtrSplRate("SplRateInc") = 0
                dtrSplRate("SplRateIncTax") = 0
                dtrSplRate("ScheduleSI_Id") = Val("49")
                tblSplRate.Rows.Add(dtrSplRate)
nextrow2:
                i = 4
                If rs("sec_1").Value & "" = "112" And Val(rs("rate_1").Value & "") = 10 Then GoTo addrow1
                If rs("sec_2").Value & "" = "112" And Val(rs("rate_2").Value & "") = 10 Then GoTo addrow2
                If rs("sec_3").Value & "" = "112" And Val(rs("rate_3").Value & "") = 10 Then GoTo addrow3
                If rs("sec_4").Value & "" = "112" And Val(rs("rate_4").Value & "") = 10 Then GoTo addrow4

                ' A match at this step resumes at nextrow3, so the zero 22 row below is not added.
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = "22"
                dtrSplRate("SplRatePercent") = "10"
                dtrSplRate("SplRateInc") = 0
                dtrSplRate("SplRateIncTax") = 0
                dtrSplRate("ScheduleSI_Id") = Val("49")
                tblSplRate.Rows.Add(dtrSplRate)

nextrow3:
                ' Because nextrow3 lies above this block, the 21ciii zero row is added whether or
                ' not step 4 matched.
                If Val(Mid(Glyear, 1, 4)) >= 2014 Then
                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "21ciii"
                    dtrSplRate("SplRatePercent") = "10"
                    dtrSplRate("SplRateInc") = "0"
                    dtrSplRate("SplRateIncTax") = "0"
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)
                End If
                i = 4.5
                ' 112A is checked only from 2019, so before 2019 a slot holding 112A is not
                ' written by any step.
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    If rs("sec_1").Value & "" = "112A" And Val(rs("rate_1").Value & "") = 10 Then GoTo addrow1
                    If rs("sec_2").Value & "" = "112A" And Val(rs("rate_2").Value & "") = 10 Then GoTo addrow2
                    If rs("sec_3").Value & "" = "112A" And Val(rs("rate_3").Value & "") = 10 Then GoTo addrow3
                    If rs("sec_4").Value & "" = "112A" And Val(rs("rate_4").Value & "") = 10 Then GoTo addrow4

                    ' Added only when no 112A slot at rate 10 exists; a match resumes at nextrow4
                    ' and skips it.
                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "2A"
                    dtrSplRate("SplRatePercent") = "10"
                    dtrSplRate("SplRateInc") = 0
                    dtrSplRate("SplRateIncTax") = 0
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)
                End If
nextrow4:
                i = 5
                ' A 115BB match resumes at nextrow5, which lies after the 5ADii and 5ADiiiP
                ' blocks, so those zero rows are added only when no slot matched.
                If rs("sec_1").Value & "" = "115BB" And Val(rs("rate_1").Value & "") = 30 Then GoTo addrow1
                If rs("sec_2").Value & "" = "115BB" And Val(rs("rate_2").Value & "") = 30 Then GoTo addrow2
                If rs("sec_3").Value & "" = "115BB" And Val(rs("rate_3").Value & "") = 30 Then GoTo addrow3
                If rs("sec_4").Value & "" = "115BB" And Val(rs("rate_4").Value & "") = 30 Then GoTo addrow4

                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = "5BB"
                dtrSplRate("SplRatePercent") = "30"
                dtrSplRate("SplRateInc") = 0
                dtrSplRate("SplRateIncTax") = 0
                dtrSplRate("ScheduleSI_Id") = Val("49")
                tblSplRate.Rows.Add(dtrSplRate)

                If Val(Mid(Glyear, 1, 4)) >= 2014 Then
                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "5ADii"
                    dtrSplRate("SplRatePercent") = "30"
                    dtrSplRate("SplRateInc") = "0"
                    dtrSplRate("SplRateIncTax") = "0"
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)
                End If

                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "5ADiiiP"
                    dtrSplRate("SplRatePercent") = "10"
                    dtrSplRate("SplRateInc") = "0"
                    dtrSplRate("SplRateIncTax") = "0"
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)
                End If
nextrow5:


                ' For 2017 to 2019 the 5BBDA row comes from the DIV17 efile amounts, or zeros when
                ' the income is 0; from 2020 the same row is written after nextrow14, and before
                ' 2017 none is written.
                If Val(Mid(Glyear, 1, 4)) >= 2017 And Val(Mid(Glyear, 1, 4)) < 2020 Then
                    i = 6
                    If DI17INC <> 0 Then
                        dtrSplRate = tblSplRate.NewRow
                        dtrSplRate("SecCode") = "5BBDA"
                        dtrSplRate("SplRatePercent") = "10"
                        dtrSplRate("SplRateInc") = DI17INC
                        dtrSplRate("SplRateIncTax") = DI17TAX
                        dtrSplRate("ScheduleSI_Id") = Val("49")
                        tblSplRate.Rows.Add(dtrSplRate)
                    Else
                        dtrSplRate = tblSplRate.NewRow
                        dtrSplRate("SecCode") = "5BBDA"
                        dtrSplRate("SplRatePercent") = "10"
                        dtrSplRate("SplRateInc") = 0
                        dtrSplRate("SplRateIncTax") = 0
                        dtrSplRate("ScheduleSI_Id") = Val("49")
                        tblSplRate.Rows.Add(dtrSplRate)
                    End If
                End If
nextrow6:
                i = 7
                ' Steps 7 to 13 add no zero row when nothing matches; only a matching slot
                ' produces a row.
                If rs("sec_1").Value & "" = "5BBD" And Val(rs("rate_1").Value & "") = 15 Then GoTo addrow1
                If rs("sec_2").Value & "" = "5BBD" And Val(rs("rate_2").Value & "") = 15 Then GoTo addrow2
                If rs("sec_3").Value & "" = "5BBD" And Val(rs("rate_3").Value & "") = 15 Then GoTo addrow3
                If rs("sec_4").Value & "" = "5BBD" And Val(rs("rate_4").Value & "") = 15 Then GoTo addrow4
nextrow7:
                i = 8
                If rs("sec_1").Value & "" = "115BBE" And Val(rs("rate_1").Value & "") = 30 Then GoTo addrow1
                If rs("sec_2").Value & "" = "115BBE" And Val(rs("rate_2").Value & "") = 30 Then GoTo addrow2
                If rs("sec_3").Value & "" = "115BBE" And Val(rs("rate_3").Value & "") = 30 Then GoTo addrow3
                If rs("sec_4").Value & "" = "115BBE" And Val(rs("rate_4").Value & "") = 30 Then GoTo addrow4
nextrow8:
                i = 9
                If rs("sec_1").Value & "" = "4A1" Then GoTo addrow1
                If rs("sec_2").Value & "" = "4A1" Then GoTo addrow2
                If rs("sec_3").Value & "" = "4A1" Then GoTo addrow3
                If rs("sec_4").Value & "" = "4A1" Then GoTo addrow4
nextrow9:
                i = 10
                If rs("sec_1").Value & "" = "5A1b2" Then GoTo addrow1
                If rs("sec_2").Value & "" = "5A1b2" Then GoTo addrow2
                If rs("sec_3").Value & "" = "5A1b2" Then GoTo addrow3
                If rs("sec_4").Value & "" = "5A1b2" Then GoTo addrow4
nextrow10:
                i = 11
                If rs("sec_1").Value & "" = "7A" Then GoTo addrow1
                If rs("sec_2").Value & "" = "7A" Then GoTo addrow2
                If rs("sec_3").Value & "" = "7A" Then GoTo addrow3
                If rs("sec_4").Value & "" = "7A" Then GoTo addrow4
nextrow11:
                i = 12
                If rs("sec_1").Value & "" = "5A1b1" Then GoTo addrow1
                If rs("sec_2").Value & "" = "5A1b1" Then GoTo addrow2
                If rs("sec_3").Value & "" = "5A1b1" Then GoTo addrow3
                If rs("sec_4").Value & "" = "5A1b1" Then GoTo addrow4
nextrow12:
                i = 13
                If rs("sec_1").Value & "" = "5A1a" Then GoTo addrow1
                If rs("sec_2").Value & "" = "5A1a" Then GoTo addrow2
                If rs("sec_3").Value & "" = "5A1a" Then GoTo addrow3
                If rs("sec_4").Value & "" = "5A1a" Then GoTo addrow4
nextrow13:
                ' A DTAA/DTAAOS match at i = 14 adds its row and resumes at nextrow14, so the 2020+
                ' 5BBDA row below is still added in that case.
                i = 14

                ' From 2019 the DTAASTCG and DTAALTCG zero rows are added before the DTAA check,
                ' so they appear even when a slot matches.
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "DTAASTCG"
                    dtrSplRate("SplRatePercent") = "1"
                    dtrSplRate("SplRateInc") = 0
                    dtrSplRate("SplRateIncTax") = 0
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)

                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "DTAALTCG"
                    dtrSplRate("SplRatePercent") = "1"
                    dtrSplRate("SplRateInc") = 0
                    dtrSplRate("SplRateIncTax") = 0
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)

                    If rs("sec_1").Value & "" = "DTAA" Or rs("sec_1").Value & "" = "DTAAOS" Then GoTo addrow1
                    If rs("sec_2").Value & "" = "DTAA" Or rs("sec_2").Value & "" = "DTAAOS" Then GoTo addrow2
                    If rs("sec_3").Value & "" = "DTAA" Or rs("sec_3").Value & "" = "DTAAOS" Then GoTo addrow3
                    If rs("sec_4").Value & "" = "DTAA" Or rs("sec_4").Value & "" = "DTAAOS" Then GoTo addrow4
                    ' This zero DTAAOS row is added only when no slot holds DTAA or DTAAOS.
                    dtrSplRate = tblSplRate.NewRow
                    dtrSplRate("SecCode") = "DTAAOS"
                    dtrSplRate("SplRatePercent") = "1"
                    dtrSplRate("SplRateInc") = 0
                    dtrSplRate("SplRateIncTax") = 0
                    dtrSplRate("ScheduleSI_Id") = Val("49")
                    tblSplRate.Rows.Add(dtrSplRate)
                End If


nextrow14:
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    If DI17INC <> 0 Then
                        dtrSplRate = tblSplRate.NewRow
                        dtrSplRate("SecCode") = "5BBDA"
                        dtrSplRate("SplRatePercent") = "10"
                        dtrSplRate("SplRateInc") = DI17INC
                        dtrSplRate("SplRateIncTax") = DI17TAX
                        dtrSplRate("ScheduleSI_Id") = Val("49")
                        tblSplRate.Rows.Add(dtrSplRate)
                    Else
                        dtrSplRate = tblSplRate.NewRow
                        dtrSplRate("SecCode") = "5BBDA"
                        dtrSplRate("SplRatePercent") = "10"
                        dtrSplRate("SplRateInc") = 0
                        dtrSplRate("SplRateIncTax") = 0
                        dtrSplRate("ScheduleSI_Id") = Val("49")
                        tblSplRate.Rows.Add(dtrSplRate)
                    End If
                End If
                ' The addrow blocks below are entered only by jumps; this skips them once all
                ' steps are done.
                GoTo endrow
' The row is built from slot 1: ChkSecCode maps the section text and rate to the SecCode, and the
' numeric rate becomes SplRatePercent.
addrow1:
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = ChkSecCode(rs("sec_1").Value, Val(rs("rate_1").Value & ""))
                dtrSplRate("SplRatePercent") = Val(rs("rate_1").Value & "")
                dtrSplRate("SplRateInc") = Val(rs("amtin_1").Value & "")
                dtrSplRate("SplRateIncTax") = Val(rs("amttax_1").Value & "")
                dtrSplRate("ScheduleSI_Id") = Val("49")

                ' Only a 20% "21" row with positive income is reduced. Example: income 500000, tax
                ' 100000 and ltcg20PropertyInc 120000 leave income 380000 and tax 76000, and the
                ' 120000 and 24000 reappear in the PTI_LTCG20P row after nextrow19.
                If (dtrSplRate("SecCode") = "21" And dtrSplRate("SplRatePercent") = 20 And ltcg20PropertyInc > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    ' Format with "###0" rounds the property share to a whole number before
                    ' subtracting; for 12347 the share 2469.4 becomes 2469, the same figure
                    ' written as PTI_LTCG20P tax.
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg20PropertyInc * 20 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg20PropertyInc

                ElseIf (dtrSplRate("SecCode") = "1A" And dtrSplRate("SplRatePercent") = 15 And ltcg15In > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg15In * 15 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg15In
                End If
                tblSplRate.Rows.Add(dtrSplRate)
                ' Skips the other addrow blocks so that only one slot row is added per match.
                GoTo exitrow
' Same as addrow1, using slot 2.
addrow2:
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = ChkSecCode(rs("sec_2").Value, Val(rs("rate_2").Value & ""))
                dtrSplRate("SplRatePercent") = Val(rs("rate_2").Value & "")
                dtrSplRate("SplRateInc") = Val(rs("amtin_2").Value & "")
                dtrSplRate("SplRateIncTax") = Val(rs("amttax_2").Value & "")
                dtrSplRate("ScheduleSI_Id") = Val("49")
                If (dtrSplRate("SecCode") = "21" And dtrSplRate("SplRatePercent") = 20 And ltcg20PropertyInc > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg20PropertyInc * 20 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg20PropertyInc

                ElseIf (dtrSplRate("SecCode") = "1A" And dtrSplRate("SplRatePercent") = 15 And ltcg15In > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg15In * 15 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg15In
                End If
                tblSplRate.Rows.Add(dtrSplRate)
                GoTo exitrow
' Same as addrow1, using slot 3.
addrow3:
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = ChkSecCode(rs("sec_3").Value, Val(rs("rate_3").Value & ""))
                dtrSplRate("SplRatePercent") = Val(rs("rate_3").Value & "")
                dtrSplRate("SplRateInc") = Val(rs("amtin_3").Value & "")
                dtrSplRate("SplRateIncTax") = Val(rs("amttax_3").Value & "")
                dtrSplRate("ScheduleSI_Id") = Val("49")
                If (dtrSplRate("SecCode") = "21" And dtrSplRate("SplRatePercent") = 20 And ltcg20PropertyInc > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg20PropertyInc * 20 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg20PropertyInc

                ElseIf (dtrSplRate("SecCode") = "1A" And dtrSplRate("SplRatePercent") = 15 And ltcg15In > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg15In * 15 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg15In
                End If
                tblSplRate.Rows.Add(dtrSplRate)
                GoTo exitrow
' Same as addrow1, using slot 4.
addrow4:
                dtrSplRate = tblSplRate.NewRow
                dtrSplRate("SecCode") = ChkSecCode(rs("sec_4").Value, Val(rs("rate_4").Value & ""))
                dtrSplRate("SplRatePercent") = Val(rs("rate_4").Value & "")
                dtrSplRate("SplRateInc") = Val(rs("amtin_4").Value & "")
                dtrSplRate("SplRateIncTax") = Val(rs("amttax_4").Value & "")
                dtrSplRate("ScheduleSI_Id") = Val("49")
                If (dtrSplRate("SecCode") = "21" And dtrSplRate("SplRatePercent") = 20 And ltcg20PropertyInc > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg20PropertyInc * 20 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg20PropertyInc

                ElseIf (dtrSplRate("SecCode") = "1A" And dtrSplRate("SplRatePercent") = 15 And ltcg15In > 0 And Val(dtrSplRate("SplRateInc") & "") > 0) Then
                    dtrSplRate("SplRateIncTax") = Val(dtrSplRate("SplRateIncTax") & "") - Val(Format(ltcg15In * 15 / 100, "###0"))
                    dtrSplRate("SplRateInc") = Val(dtrSplRate("SplRateInc") & "") - ltcg15In
                End If
                tblSplRate.Rows.Add(dtrSplRate)
exitrow:
                ' The current step's i picks the label that starts the next step; for example,
                ' after a match at i = 3, control goes to nextrow2, the start of step 4. The
                ' comparison with 4.5 is exact because i only ever holds the literals assigned
                ' above.
                Select Case i
                    Case 1
                        GoTo nextrow0
                    Case 2
                        GoTo nextrow1
                    Case 3
                        GoTo nextrow2
                    Case 4
                        GoTo nextrow3
                    Case 4.5
                        GoTo nextrow4
                    Case 5
                        GoTo nextrow5
                    Case 6
                        GoTo nextrow6
                    Case 7
                        GoTo nextrow7
                    Case 8
                        GoTo nextrow8
                    Case 9
                        GoTo nextrow9
                    Case 10
                        GoTo nextrow10
                    Case 11
                        GoTo nextrow11
                    Case 12
                        GoTo nextrow12
                    Case 13
                        GoTo nextrow13
                    Case 14
                        GoTo nextrow14

                End Select
endrow:
            ElseIf Val(Mid(Glyear, 1, 4)) >= 2016 Then
                GoTo nextrowA1
            End If
        Else

            ' No ret_misc row: from 2016 an all-zero schedule is still written.
            If Val(Mid(Glyear, 1, 4)) >= 2016 Then
                GoTo nextrowA1
            End If
        End If


        ' Years before 2016 without qualifying amounts skip the zero schedule, so ScheduleSI gets
        ' no row, though PTI rows can still be added after nextrow19.
        GoTo nextrow19
' The zero schedule sets no TotSplRateInc; it is reached only for 2016 or later, so the 2014
' conditions used in the main branch hold here without tests.
nextrowA1:
        dtrSI = tblSchSI.NewRow
        dtrSI("TotSplRateIncTax") = 0
        dtrSI("ScheduleSI_Id") = Val("49")
        dtrSI(ITRNO & "_Id") = Val("1")
        tblSchSI.Rows.Add(dtrSI)

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "1"
        dtrSplRate("SplRatePercent") = "1"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        ' Unlike the main branch, this path adds no DTAASTCG, DTAALTCG or 5BBDA rows; DTAAOS
        ' appears only before 2019.
        If Val(Mid(Glyear, 1, 4)) < 2019 Then
            dtrSplRate = tblSplRate.NewRow
            dtrSplRate("SecCode") = "DTAAOS"
            dtrSplRate("SplRatePercent") = "1"
            dtrSplRate("SplRateInc") = 0
            dtrSplRate("SplRateIncTax") = 0
            dtrSplRate("ScheduleSI_Id") = Val("49")
            tblSplRate.Rows.Add(dtrSplRate)
        End If

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "1A"
        dtrSplRate("SplRatePercent") = "15"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "21"
        dtrSplRate("SplRatePercent") = "20"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "22"
        dtrSplRate("SplRatePercent") = "10"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "21ciii"
        dtrSplRate("SplRatePercent") = "10"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
            dtrSplRate = tblSplRate.NewRow
            dtrSplRate("SecCode") = "2A"
            dtrSplRate("SplRatePercent") = "10"
            dtrSplRate("SplRateInc") = 0
            dtrSplRate("SplRateIncTax") = 0
            dtrSplRate("ScheduleSI_Id") = Val("49")
            tblSplRate.Rows.Add(dtrSplRate)
        End If

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "5BB"
        dtrSplRate("SplRatePercent") = "30"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        dtrSplRate = tblSplRate.NewRow
        dtrSplRate("SecCode") = "5ADii"
        dtrSplRate("SplRatePercent") = "30"
        dtrSplRate("SplRateInc") = 0
        dtrSplRate("SplRateIncTax") = 0
        dtrSplRate("ScheduleSI_Id") = Val("49")
        tblSplRate.Rows.Add(dtrSplRate)

        If Val(Mid(Glyear, 1, 4)) >= 2020 Then
            dtrSplRate = tblSplRate.NewRow
            dtrSplRate("SecCode") = "5ADiiiP"
            dtrSplRate("SplRatePercent") = "10"
            dtrSplRate("SplRateInc") = "0"
            dtrSplRate("SplRateIncTax") = "0"
            dtrSplRate("ScheduleSI_Id") = Val("49")
            tblSplRate.Rows.Add(dtrSplRate)
        End If
nextrow19:
        ' This closes the ret_misc recordset opened before the branches, which is still open on
        ' every path that reaches here.
        rs.Close()
        rs = Nothing
        ' PTI rows are added on every path, whether or not a schedule row was written. The tax is
        ' the same rounded 20% share subtracted in the addrow blocks; for example, 120000 gives
        ' 24000.
        If ltcg20PropertyInc > 0 Then
            dtrSplRate = tblSplRate.NewRow
            dtrSplRate("SecCode") = "PTI_LTCG20P"
            dtrSplRate("SplRatePercent") = "20"
            dtrSplRate("SplRateInc") = ltcg20PropertyInc
            dtrSplRate("SplRateIncTax") = Format(ltcg20PropertyInc * 20 / 100, "###0")
            dtrSplRate("ScheduleSI_Id") = Val("49")
            tblSplRate.Rows.Add(dtrSplRate)
        End If

        ' Mirrors the block above at 15%; for example, ltcg15In 40000 gives tax 6000.
        If ltcg15In > 0 Then
            dtrSplRate = tblSplRate.NewRow
            dtrSplRate("SecCode") = "PTI_STCG15P"
            dtrSplRate("SplRatePercent") = "15"
            dtrSplRate("SplRateInc") = ltcg15In
            dtrSplRate("SplRateIncTax") = Format(ltcg15In * 15 / 100, "###0")
            dtrSplRate("ScheduleSI_Id") = Val("49")
            tblSplRate.Rows.Add(dtrSplRate)
        End If

    End Sub
End Class
