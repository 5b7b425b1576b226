' Builds the ScheduleSI object of the return JSON for the client in mdMain.Glcode. It loads
' capital gain, special income and pass-through figures from efile rows and reads the four section
' slots of the client's ret_misc row. It then emits a SplCodeRateTax array of section-code rows,
' followed by TotSplRateInc and TotSplRateIncTax. Rows go out in a fixed order of stages joined by
' GoTo labels: at each stage, a matching slot is written through SEC1 to SEC4 in place of a zero
' default row, and the counter i tells NEXTSEC where to resume. Which stages and rows appear
' depends on the first four characters of GlYear, and Comma carries the separator between array
' elements across every path.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

#Region "Schedule SI"
    ''' <summary>
    ''' Expects con to be open and the JSON being built to be inside an object. It writes a property
    ''' name first and ends with "}," so another property has to follow it.
    ''' </summary>
    Private Sub SchSIJSON25()
        ' Running income total for TotSplRateInc. It is seeded from the slot or capital gain sums,
        ' raised by the SIBBJ row and by generic slot rows, and later decides whether the
        ' pass-through rows are written at all.
        Dim ColValue1 As Double
        ' Running tax total for TotSplRateIncTax; it also caps the tax on the PTI_LTCG10P112A row.
        Dim ColDollar1 As Double
        ' Set only on the 2025-or-later 2A path. It makes SEC1 write the 2A pair instead of
        ' reading slot 1, and SEC1 clears it again.
        Dim LearnBit As Boolean = False
        ' Stays 0 throughout this method; it is only added to the PTI_LTCG10P112A tax.
        Dim SplIncTax As Double = 0
        ' Separator put before the next array element. It is empty until the first row goes out
        ' and "," after that, so rows stay comma-separated whichever path wrote them.
        Dim Comma As String = ""
        ' Supplies ChkSecCode, whose result picks the branch taken in SEC1 to SEC4 and names the
        ' generic rows.
        Dim rObject As New clsMain
        Dim Rs As New ADODB.Recordset
        ' Client-side cursors give a real RecordCount, which every lookup below tests before
        ' reading a field.
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim Rs1 As New ADODB.Recordset
        Rs1.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsNew As New ADODB.Recordset
        rsNew.CursorLocation = CursorLocationEnum.adUseClient
        Dim tCG As Double = 0
        Dim TotCGTax As Double = 0
        Dim SPSSTaxCredit As Double = 0
        Dim EquityCG As Double = 0
        Dim EquityCGaveaibleForLt As Double = 0
        Dim OtherCG As Double = 0
        Dim OtherLTCG As Double = 0
        Dim VDALtcgTax As Double = 0
        Dim EquityStcgTax As Double = 0
        Dim EquityLTCGTax As Double = 0
        Dim OtherSTCGTax As Double = 0
        Dim OtherLTCGTax As Double = 0
        Dim PTILTCGTax As Double = 0
        ' Resume point for NEXTSEC. It is a Double so the value 4.5 can sit between the stages
        ' that set 4 and 14.
        Dim i As Double
        Dim SecCode2 As String
        Dim SecCode3 As String
        Dim SecCode4 As String

        Comma = ""

        With Rs
            ' Each efile lookup filters on the client code, with single quotes doubled, and on one
            ' type. Only the first row found is read, and a missing row leaves the variables at 0.
            ' Val also turns an empty or null field into 0.
            .Open("select * from efile where code = " &
                "'" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and  type  = 'SP_STCG1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                .MoveFirst()
                ' SP_STCG1 supplies the income and tax of the 1A_BE row.
                EquityCG = Val(.Fields("txt1").Value & "")
                EquityStcgTax = Val(.Fields("txt2").Value & "")
            End If
            .Close()

            .Open("select * from efile where code = " &
                "'" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and  type  = 'SP_STCG2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                .MoveFirst()
                ' SP_STCG2 supplies the income and tax of the 1A row.
                EquityCGaveaibleForLt = Val(.Fields("txt1").Value & "")
                EquityLTCGTax = Val(.Fields("txt2").Value & "")
            End If
            .Close()

            .Open("select * from efile where code = " &
                "'" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and  type  = 'SP_LTCG1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                .MoveFirst()
                ' SP_LTCG1 supplies the income and tax of the 2A_BE row.
                OtherCG = Val(.Fields("txt1").Value & "")
                OtherSTCGTax = Val(.Fields("txt2").Value & "")
            End If
            .Close()

            .Open("select * from efile where code = " &
                "'" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and  type  = 'SP_LTCG2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                .MoveFirst()
                ' SP_LTCG2 supplies the income and tax of the 2A row, and also drives the 2025 2A
                ' path.
                OtherLTCG = Val(.Fields("txt1").Value & "")
                OtherLTCGTax = Val(.Fields("txt2").Value & "")
            End If
            .Close()

            .Open("select * from efile where code = " &
                "'" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and  type  = 'SP_LTCG3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                .MoveFirst()
                ' SP_LTCG3 supplies the income and tax of the 21_BE row.
                VDALtcgTax = Val(.Fields("txt1").Value & "")
                PTILTCGTax = Val(.Fields("txt2").Value & "")
            End If
            .Close()

            .Open("select * from efile where code = " &
                "'" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and  type  = 'DIV17'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                .MoveFirst()
                ' DIV17 supplies the 5BBDA row and is added into both running totals from the
                ' start.
                tCG = Val(.Fields("txt1").Value & "")
                TotCGTax = Val(.Fields("txt2").Value & "")
            End If
            .Close()

            .Open("select * from efile where code = " &
                "'" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'SIBBJ'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                .MoveFirst()
                ' Here SIBBJ txt5 only joins the entry test below; the full SIBBJ row is read
                ' again when its JSON row is written.
                SPSSTaxCredit = Val(.Fields("txt5").Value & "")
            End If
            .Close()

            Dim Pf111A As Double = 0
            Dim Pf111B As Double = 0
            .Open("select * from efile where code = " &
                "'" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and  type  = 'PF111'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                .MoveFirst()
                ' PF111 num1 goes into the income total and num2 into the tax total and the entry
                ' test.
                Pf111A = Val(.Fields("num1").Value & "")
                Pf111B = Val(.Fields("num2").Value & "")
            End If
            .Close()

            Dim AppIn As Double = 0
            Dim AppTx1 As Double = 0
            Dim AppTx2 As Double = 0
            Dim AppTx3 As Double = 0
            Dim AppTx4 As Double = 0
            .Open("select * from efile where code = " &
                "'" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'APTIINC'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                .MoveFirst()
                ' From APTIINC, num5, num4 and num2 feed the PTI_LTCG20P, PTI_LTCG10P112A and
                ' PTI_STCG15P rows after the walk.
                AppIn = Val(.Fields("num1").Value & "")
                AppTx1 = Val(.Fields("num2").Value & "")
                AppTx2 = Val(.Fields("num3").Value & "")
                AppTx3 = Val(.Fields("num4").Value & "")
                AppTx4 = Val(.Fields("num5").Value & "")
            End If
            .Close()

            ' Opens the ScheduleSI object, which is closed with "}," at the end of the method.
            WriteJSON("""ScheduleSI"":")
            WriteJSON("{")

            ' ret_misc holds the slots sec_n, rate_n, amtin_n and amttax_n for n from 1 to 4. The
            ' recordset stays open until CONTI15 because every stage reads these slots through the
            ' With block.
            .Open("select * from ret_misc where code = " &
                "'" & Replace(Trim(mdMain.Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            WriteJSON("""SplCodeRateTax"":")
            WriteJSON("[")
            ' With no ret_misc row, or with nothing to report, years from 2016 get the fixed zero
            ' rows at CONTI14 and earlier years get an empty array.
            If .RecordCount > 0 Then
                .MoveFirst()
                ' The stages are walked when any tax is nonzero, when from 2019 the income side is
                ' positive, or when the capital gain figures sum above 0. Example: all slot
                ' amounts 0 but OtherLTCG = 5000 passes on the last clause. Val(Mid(GlYear, 1, 4))
                ' reads the first four characters of GlYear as a number, so an empty or
                ' non-numeric GlYear gives 0 and fails every year test.
                If Val(.Fields("amttax_1").Value & "") + Val(.Fields("amttax_2").Value & "") + Val(.Fields("amttax_3").Value & "") + Val(.Fields("amttax_4").Value & "") + TotCGTax + Pf111B <> 0 Or (Val(Mid(GlYear, 1, 4)) >= 2019 And Val(.Fields("amtin_1").Value & "") + Val(.Fields("amtin_2").Value & "") + Val(.Fields("amtin_3").Value & "") + Val(.Fields("amtin_4").Value & "") + Pf111A + SPSSTaxCredit > 0) Or EquityCG + EquityCGaveaibleForLt + OtherCG + OtherLTCG + VDALtcgTax > 0 Then
                    ' Years 2020 to 2024 take income from the slot amounts, and other years take
                    ' it from the capital gain figures. Example: 2022 with amtin_1 = 1000, other
                    ' slots 0, tCG = 200 and Pf111A = 0 gives ColValue1 = 1200.
                    If Val(Mid(GlYear, 1, 4)) >= 2020 And Val(Mid(GlYear, 1, 4)) < 2025 Then
                        ColValue1 = Val(.Fields("amtin_1").Value & "") + Val(.Fields("amtin_2").Value & "") + Val(.Fields("amtin_3").Value & "") + Val(.Fields("amtin_4").Value & "") + tCG + Pf111A
                    Else
                        ColValue1 = EquityCG + EquityCGaveaibleForLt + OtherCG + OtherLTCG + VDALtcgTax + tCG + Pf111A
                    End If
                    ' Tax is the slot tax sum in every year. Example: amttax_1 = 300, TotCGTax =
                    ' 50 and Pf111B = 20 give ColDollar1 = 370.
                    ColDollar1 = Val(.Fields("amttax_1").Value & "") + Val(.Fields("amttax_2").Value & "") + Val(.Fields("amttax_3").Value & "") + Val(.Fields("amttax_4").Value & "") + TotCGTax + Pf111B
                    i = 1
LOOP1:
                    i = 2
                    ' Each stage checks slots 1 to 4 in order and takes only the first match, so a
                    ' second slot with the same section at the same stage is never written.
                    If .Fields("sec_1").Value & "" = "111A" Then
                        GoTo SEC1
                    ElseIf .Fields("sec_2").Value & "" = "111A" Then
                        GoTo SEC2
                    ElseIf .Fields("sec_3").Value & "" = "111A" Then
                        GoTo SEC3
                    ElseIf .Fields("sec_4").Value & "" = "111A" Then
                        GoTo SEC4
                    End If
                    ' With no 111A slot, a zero 1A row at 20 percent stands in its place.
                    WriteJSON(Comma & "{")
                    WriteJSON("""SecCode"":""1A"",")
                    WriteJSON("""SplRatePercent"":20,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    Comma = ","
CONTI:
                    i = 3
                    ' Section 112 is split by rate: 20 selects this stage and the zero 21 row, and
                    ' 10 selects the next stage and the zero 22 row. A 112 slot at any other rate
                    ' matches neither.
                    If .Fields("sec_1").Value & "" = "112" And Val(.Fields("rate_1").Value & "") = 20 Then
                        GoTo SEC1
                    ElseIf .Fields("sec_2").Value & "" = "112" And Val(.Fields("rate_2").Value & "") = 20 Then
                        GoTo SEC2
                    ElseIf .Fields("sec_3").Value & "" = "112" And Val(.Fields("rate_3").Value & "") = 20 Then
                        GoTo SEC3
                    ElseIf .Fields("sec_4").Value & "" = "112" And Val(.Fields("rate_4").Value & "") = 20 Then
                        GoTo SEC4
                    End If
                    WriteJSON(Comma & "{")
                    WriteJSON("""SecCode"":""21"",")
                    WriteJSON("""SplRatePercent"":12.5,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    Comma = ","
CONTI1:
                    i = 4
                    ' A 112 slot at 10 percent replaces the zero 22 row; i = 4 resumes at CONTI2.
                    If .Fields("sec_1").Value & "" = "112" And Val(.Fields("rate_1").Value & "") = 10 Then
                        GoTo SEC1
                    ElseIf .Fields("sec_2").Value & "" = "112" And Val(.Fields("rate_2").Value & "") = 10 Then
                        GoTo SEC2
                    ElseIf .Fields("sec_3").Value & "" = "112" And Val(.Fields("rate_3").Value & "") = 10 Then
                        GoTo SEC3
                    ElseIf .Fields("sec_4").Value & "" = "112" And Val(.Fields("rate_4").Value & "") = 10 Then
                        GoTo SEC4
                    End If
                    WriteJSON(Comma & "{")
                    WriteJSON("""SecCode"":""22"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    Comma = ","

CONTI2:
                    ' From 2014 a zero 21ciii row is always written; no slot check can replace it.
                    If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                        WriteJSON(Comma & "{")
                        WriteJSON("""SecCode"":""21ciii"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")
                        Comma = ","
                    End If
                    ' i = 4.5 makes NEXTSEC resume at CONTI3. The 112A stage exists only from
                    ' 2019.
                    i = 4.5
                    If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                        ' A 112A slot at 10 percent replaces the zero 2A row.
                        If .Fields("sec_1").Value & "" = "112A" And Val(.Fields("rate_1").Value & "") = 10 Then
                            GoTo SEC1
                        ElseIf .Fields("sec_2").Value & "" = "112A" And Val(.Fields("rate_2").Value & "") = 10 Then
                            GoTo SEC2
                        ElseIf .Fields("sec_3").Value & "" = "112A" And Val(.Fields("rate_3").Value & "") = 10 Then
                            GoTo SEC3
                        ElseIf .Fields("sec_4").Value & "" = "112A" And Val(.Fields("rate_4").Value & "") = 10 Then
                            GoTo SEC4
                        ElseIf Val(Mid(GlYear, 1, 4)) >= 2025 And OtherLTCGTax = 0 And OtherLTCG > 0 Then
                            LearnBit = True
                            GoTo SEC1
                        End If
                        WriteJSON(Comma & "{")
                        WriteJSON("""SecCode"":""2A"",")
                        WriteJSON("""SplRatePercent"":12.5,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")
                        Comma = ","
                    End If
CONTI3:
                    i = 14

                    ' A 115BB slot at 30 percent replaces the zero 5BB row; i = 14 resumes at
                    ' CONTI16.
                    If .Fields("sec_1").Value & "" = "115BB" And Val(.Fields("rate_1").Value & "") = 30 Then
                        GoTo SEC1
                    ElseIf .Fields("sec_2").Value & "" = "115BB" And Val(.Fields("rate_2").Value & "") = 30 Then
                        GoTo SEC2
                    ElseIf .Fields("sec_3").Value & "" = "115BB" And Val(.Fields("rate_3").Value & "") = 30 Then
                        GoTo SEC3
                    ElseIf .Fields("sec_4").Value & "" = "115BB" And Val(.Fields("rate_4").Value & "") = 30 Then
                        GoTo SEC4
                    End If
                    WriteJSON(Comma & "{")
                    WriteJSON("""SecCode"":""5BB"",")
                    WriteJSON("""SplRatePercent"":30,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    Comma = ","

CONTI16:
                    i = 5
                    ' From 2024 the stored SIBBJ text fields are copied into the JSON: txt2 as
                    ' the code as it stands, and txt3 to txt5 as numbers read by Val. Its income
                    ' and tax are added to the totals. With no SIBBJ row, a zero 5BBJ row is
                    ' written.
                    If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                        ' Second read of SIBBJ for the full row. The static cursor opens on its
                        ' first record, so no MoveFirst is needed before the fields are read.
                        Rs1.Open("select * from efile where code = " &
                            "'" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'SIBBJ'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        If Rs1.RecordCount > 0 Then
                            WriteJSON(Comma & "{")
                            WriteJSON("""SecCode"":""" & Rs1.Fields("txt2").Value & "" & """" & ",")
                            WriteJSON("""SplRatePercent"":" & Val(Rs1.Fields("txt3").Value & "") & ",")
                            WriteJSON("""SplRateInc"":" & Val(Rs1.Fields("txt4").Value & "") & ",")
                            WriteJSON("""SplRateIncTax"":" & Val(Rs1.Fields("txt5").Value & "") & "")
                            ColValue1 = ColValue1 + Val(Rs1.Fields("txt4").Value & "")
                            ColDollar1 = ColDollar1 + Val(Rs1.Fields("txt5").Value & "")
                            WriteJSON("}")
                            Comma = ","
                        Else
                            WriteJSON(Comma & "{")
                            WriteJSON("""SecCode"":""5BBJ"",")
                            WriteJSON("""SplRatePercent"":30,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")
                            Comma = ","
                        End If
                        Rs1.Close()
                    End If
                    ' 5ADii from 2014 and 5ADiiiP from 2020 are always zero rows, with no slot
                    ' check.
                    If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                        WriteJSON(Comma & "{")
                        WriteJSON("""SecCode"":""5ADii"",")
                        WriteJSON("""SplRatePercent"":30,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")

                        Comma = ","
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                        WriteJSON(Comma & "{")
                        WriteJSON("""SecCode"":""5ADiiiP"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")

                        Comma = ","
                    End If

CONTI4:
                    ' Years 2017 to 2019 put 5BBDA here; from 2020 it moves after the DTAA rows at
                    ' CONTI17. Inside this range the year test below is always true, so a zero
                    ' 5BBDA row is written when tCG is 0.
                    If Val(Mid(GlYear, 1, 4)) >= 2017 And Val(Mid(GlYear, 1, 4)) < 2020 Then
                        i = 6
                        If tCG <> 0 Then
                            WriteJSON(Comma & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            ' tCG and TotCGTax already sit in the totals from the start, so this
                            ' row adds nothing to them.
                            WriteJSON("""SplRateInc"":" & tCG & ",")
                            WriteJSON("""SplRateIncTax"":" & TotCGTax & "")
                            WriteJSON("}")

                            Comma = ","
                        ElseIf Val(Mid(GlYear, 1, 4)) < 2021 Then
                            WriteJSON(Comma & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")

                            Comma = ","
                        End If
                    End If

CONTI5:
                    ' From here to CONTI11 the stages have no default row: a matching slot is
                    ' written, otherwise nothing. Example: with no 7A slot, no 7A element appears.
                    i = 7
                    ' 5BBD matches only at 15 percent and, at the next stage, 115BBE only at 30;
                    ' other rates for these sections are not written.
                    If .Fields("sec_1").Value & "" = "5BBD" And Val(.Fields("rate_1").Value & "") = 15 Then
                        GoTo SEC1
                    ElseIf .Fields("sec_2").Value & "" = "5BBD" And Val(.Fields("rate_2").Value & "") = 15 Then
                        GoTo SEC2
                    ElseIf .Fields("sec_3").Value & "" = "5BBD" And Val(.Fields("rate_3").Value & "") = 15 Then
                        GoTo SEC3
                    ElseIf .Fields("sec_4").Value & "" = "5BBD" And Val(.Fields("rate_4").Value & "") = 15 Then
                        GoTo SEC4
                    End If
CONTI6:

                    i = 8

                    If .Fields("sec_1").Value & "" = "115BBE" And Val(.Fields("rate_1").Value & "") = 30 Then
                        GoTo SEC1
                    ElseIf .Fields("sec_2").Value & "" = "115BBE" And Val(.Fields("rate_2").Value & "") = 30 Then
                        GoTo SEC2
                    ElseIf .Fields("sec_3").Value & "" = "115BBE" And Val(.Fields("rate_3").Value & "") = 30 Then
                        GoTo SEC3
                    ElseIf .Fields("sec_4").Value & "" = "115BBE" And Val(.Fields("rate_4").Value & "") = 30 Then
                        GoTo SEC4
                    End If
CONTI7:

                    ' Sections 4A1, 5A1b2, 7A, 5A1b1 and 5A1a in the stages below match on the
                    ' section alone, at any rate.
                    i = 9
                    If .Fields("sec_1").Value & "" = "4A1" Then
                        GoTo SEC1
                    ElseIf .Fields("sec_2").Value & "" = "4A1" Then
                        GoTo SEC2
                    ElseIf .Fields("sec_3").Value & "" = "4A1" Then
                        GoTo SEC3
                    ElseIf .Fields("sec_4").Value & "" = "4A1" Then
                        GoTo SEC4
                    End If

CONTI8:

                    i = 10
                    If .Fields("sec_1").Value & "" = "5A1b2" Then
                        GoTo SEC1
                    ElseIf .Fields("sec_2").Value & "" = "5A1b2" Then
                        GoTo SEC2
                    ElseIf .Fields("sec_3").Value & "" = "5A1b2" Then
                        GoTo SEC3
                    ElseIf .Fields("sec_4").Value & "" = "5A1b2" Then
                        GoTo SEC4
                    End If
CONTI9:

                    i = 11
                    If .Fields("sec_1").Value & "" = "7A" Then
                        GoTo SEC1
                    ElseIf .Fields("sec_2").Value & "" = "7A" Then
                        GoTo SEC2
                    ElseIf .Fields("sec_3").Value & "" = "7A" Then
                        GoTo SEC3
                    ElseIf .Fields("sec_4").Value & "" = "7A" Then
                        GoTo SEC4
                    End If
CONTI10:

                    i = 12

                    If .Fields("sec_1").Value & "" = "5A1b1" Then
                        GoTo SEC1
                    ElseIf .Fields("sec_2").Value & "" = "5A1b1" Then
                        GoTo SEC2
                    ElseIf .Fields("sec_3").Value & "" = "5A1b1" Then
                        GoTo SEC3
                    ElseIf .Fields("sec_4").Value & "" = "5A1b1" Then
                        GoTo SEC4
                    End If
CONTI11:

                    i = 13

                    If .Fields("sec_1").Value & "" = "5A1a" Then
                        GoTo SEC1
                    ElseIf .Fields("sec_2").Value & "" = "5A1a" Then
                        GoTo SEC2
                    ElseIf .Fields("sec_3").Value & "" = "5A1a" Then
                        GoTo SEC3
                    ElseIf .Fields("sec_4").Value & "" = "5A1a" Then
                        GoTo SEC4
                    End If

CONTI12:

                    ' i = 15 makes a DTAA or DTAAOS slot resume at CONTI17.
                    i = 15
                    If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                        WriteJSON(Comma & "{")
                        ' From 2019, DTAASTCG and DTAALTCG are always zero rows at 1 percent, with
                        ' no slot check.
                        WriteJSON("""SecCode"":""DTAASTCG"",")
                        WriteJSON("""SplRatePercent"":1,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")
                        Comma = ","
                        WriteJSON(Comma & "{")
                        WriteJSON("""SecCode"":""DTAALTCG"",")
                        WriteJSON("""SplRatePercent"":1,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")
                        Comma = ","

                        ' A slot marked DTAA or DTAAOS replaces the zero DTAAOS row. With i
                        ' = 15, NEXTSEC then resumes at CONTI17 for the 5BBDA row below.
                        If .Fields("sec_1").Value & "" = "DTAA" Or .Fields("sec_1").Value & "" = "DTAAOS" Then
                            GoTo SEC1
                        ElseIf .Fields("sec_2").Value & "" = "DTAA" Or .Fields("sec_2").Value & "" = "DTAAOS" Then
                            GoTo SEC2
                        ElseIf .Fields("sec_3").Value & "" = "DTAA" Or .Fields("sec_3").Value & "" = "DTAAOS" Then
                            GoTo SEC3
                        ElseIf .Fields("sec_4").Value & "" = "DTAA" Or .Fields("sec_4").Value & "" = "DTAAOS" Then
                            GoTo SEC4
                        End If
                        WriteJSON(Comma & "{")
                        WriteJSON("""SecCode"":""DTAAOS"",")
                        WriteJSON("""SplRatePercent"":1,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")

                        Comma = ","
                    End If
CONTI17:
                    ' From 2020, 5BBDA appears with its amounts when tCG is nonzero. With tCG at
                    ' 0, only 2020 itself gets a zero row; later years omit the row.
                    If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                        If tCG <> 0 Then
                            WriteJSON(Comma & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":" & tCG & ",")
                            WriteJSON("""SplRateIncTax"":" & TotCGTax & "")
                            WriteJSON("}")

                            Comma = ","
                        ElseIf Val(Mid(GlYear, 1, 4)) < 2021 Then
                            WriteJSON(Comma & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")

                            Comma = ","
                        End If
                    End If
                    ' End of the walk: jump past the SEC blocks and the dispatcher to CONTI13,
                    ' then on to CONTI15.
                    GoTo CONTI13

SEC1:
                    ' Writes the row for slot 1. All four SEC blocks have the same shape:
                    ' ChkSecCode's result picks a fixed pair of rows fed by the efile figures for
                    ' 21, 1A and 2A, or else a generic row built from the slot's own fields.
                    Dim SecCode1 As String = ""
                    ' With LearnBit set, slot 1 is not read at all. LearnBit is only set from
                    ' 2025, so the year test here always holds when it is reached.
                    If Not LearnBit Then
                        SecCode1 = rObject.ChkSecCode(.Fields("sec_1").Value & "", Val(.Fields("rate_1").Value & ""))
                    ElseIf Val(Mid(GlYear, 1, 4)) >= 2025 Then
                        SecCode1 = "2A"
                        LearnBit = False
                    End If
                    Select Case SecCode1
                        ' Code 21 writes a zero 21 row at 12.5 percent and a 21_BE row at 20
                        ' percent carrying the SP_LTCG3 figures; the running totals are not
                        ' changed here.
                        Case "21"
                            WriteSPI("21", "12.5", "0", "0", Comma)
                            Comma = ","
                            WriteSPI("21_BE", "20", VDALtcgTax, PTILTCGTax, Comma)
                        ' Code 1A pairs the SP_STCG2 figures at 20 percent with the SP_STCG1
                        ' figures as 1A_BE at 15 percent.
                        Case "1A"
                            WriteSPI("1A", "20", EquityCGaveaibleForLt, EquityLTCGTax, Comma)
                            Comma = ","
                            WriteSPI("1A_BE", "15", EquityCG, EquityStcgTax, Comma)
                        ' Code 2A pairs the SP_LTCG2 figures at 12.5 percent with the SP_LTCG1
                        ' figures as 2A_BE at 10 percent.
                        Case "2A"
                            WriteSPI("2A", "12.5", OtherLTCG, OtherLTCGTax, Comma)
                            Comma = ","
                            WriteSPI("2A_BE", "10", OtherCG, OtherSTCGTax, Comma)
                        ' A negative stored tax is written as 0, but ColDollar1 already holds
                        ' the raw amttax sum. Income is added to ColValue1 here outside 2020 to
                        ' 2024, where the amtin sum already holds it; tax is not.
                        Case Else
                            ' Example: rate_1 = 30, amtin_1 = 4000 and amttax_1 = -50 write rate
                            ' 30, income 4000 and tax 0.
                            Dim Rate1 As Double = Val(.Fields("rate_1").Value & "")
                            Dim Amt1 As Double = Val(.Fields("amtin_1").Value & "")
                            Dim Tax1 As Double = Val(.Fields("amttax_1").Value & "")
                            WriteJSON(Comma & "{")
                            WriteJSON("""SecCode"":""" & rObject.ChkSecCode(.Fields("sec_1").Value, Val(.Fields("rate_1").Value & "")) & """,")
                            WriteJSON("""SplRatePercent"":" & Val(.Fields("rate_1").Value & "") & ",")
                            WriteJSON("""SplRateInc"":" & Amt1 & ",")
                            WriteJSON("""SplRateIncTax"":" & IIf(Tax1 > 0, Tax1, 0) & "")
                            WriteJSON("}")
                            If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then ColValue1 = ColValue1 + Amt1
                    End Select
                    ' Whichever branch ran, the next row is preceded by a comma.
                    Comma = ","
                    GoTo NEXTSEC

SEC2:
                    ' SEC2 differs from the other SEC blocks. Its 21 row carries OtherLTCG and
                    ' OtherLTCGTax instead of zeros, and its 21 and 2A cases then clear both. A 2A
                    ' pair written later through another slot therefore reports 0 there, while the
                    ' running totals keep the amounts.
                    SecCode2 = rObject.ChkSecCode(.Fields("sec_2").Value, Val(.Fields("rate_2").Value & ""))
                    Select Case SecCode2
                        Case "21"
                            WriteSPI("21", "12.5", OtherLTCG, OtherLTCGTax, Comma)
                            Comma = ","
                            OtherLTCG = 0
                            OtherLTCGTax = 0
                            WriteSPI("21_BE", "20", VDALtcgTax, PTILTCGTax, Comma)
                        Case "1A"
                            WriteSPI("1A", "20", EquityCGaveaibleForLt, EquityLTCGTax, Comma)
                            Comma = ","
                            WriteSPI("1A_BE", "15", EquityCG, EquityStcgTax, Comma)
                        Case "2A"
                            WriteSPI("2A", "12.5", OtherLTCG, OtherLTCGTax, Comma)
                            Comma = ","
                            OtherLTCG = 0
                            OtherLTCGTax = 0
                            WriteSPI("2A_BE", "10", OtherCG, OtherSTCGTax, Comma)
                        Case Else
                            Dim Rate2 As Double = Val(.Fields("rate_2").Value & "")
                            Dim Amt2 As Double = Val(.Fields("amtin_2").Value & "")
                            Dim Tax2 As Double = Val(.Fields("amttax_2").Value & "")
                            WriteJSON(Comma & "{")
                            WriteJSON("""SecCode"":""" & rObject.ChkSecCode(.Fields("sec_2").Value, Val(.Fields("rate_2").Value & "")) & """,")
                            WriteJSON("""SplRatePercent"":" & Val(.Fields("rate_2").Value & "") & ",")
                            WriteJSON("""SplRateInc"":" & Amt2 & ",")
                            WriteJSON("""SplRateIncTax"":" & IIf(Tax2 > 0, Tax2, 0) & "")
                            WriteJSON("}")
                            Comma = ","
                            If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then ColValue1 = ColValue1 + Amt2
                    End Select
                    Comma = ","
                    GoTo NEXTSEC

SEC3:
                    ' Same as SEC1 for slot 3, except that the LearnBit path never reaches it.
                    SecCode3 = rObject.ChkSecCode(.Fields("sec_3").Value, Val(.Fields("rate_3").Value & ""))
                    Select Case SecCode3
                        Case "21"
                            WriteSPI("21", "12.5", "0", "0", Comma)
                            Comma = ","
                            WriteSPI("21_BE", "20", VDALtcgTax, PTILTCGTax, Comma)
                        Case "1A"
                            WriteSPI("1A", "20", EquityCGaveaibleForLt, EquityLTCGTax, Comma)
                            Comma = ","
                            WriteSPI("1A_BE", "15", EquityCG, EquityStcgTax, Comma)
                        Case "2A"
                            WriteSPI("2A", "12.5", OtherLTCG, OtherLTCGTax, Comma)
                            Comma = ","
                            WriteSPI("2A_BE", "10", OtherCG, OtherSTCGTax, Comma)
                        Case Else
                            Dim Rate3 As Double = Val(.Fields("rate_3").Value & "")
                            Dim Amt3 As Double = Val(.Fields("amtin_3").Value & "")
                            Dim Tax3 As Double = Val(.Fields("amttax_3").Value & "")
                            WriteJSON(Comma & "{")
                            WriteJSON("""SecCode"":""" & rObject.ChkSecCode(.Fields("sec_3").Value, Val(.Fields("rate_3").Value & "")) & """,")
                            WriteJSON("""SplRatePercent"":" & Val(.Fields("rate_3").Value & "") & ",")
                            WriteJSON("""SplRateInc"":" & Amt3 & ",")
                            WriteJSON("""SplRateIncTax"":" & IIf(Tax3 > 0, Tax3, 0) & "")
                            WriteJSON("}")
                            If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then ColValue1 = ColValue1 + Amt3
                    End Select
                    Comma = ","
                    GoTo NEXTSEC

SEC4:
                    ' Same as SEC3 for slot 4.
                    SecCode4 = rObject.ChkSecCode(.Fields("sec_4").Value, Val(.Fields("rate_4").Value & ""))
                    Select Case SecCode4
                        Case "21"
                            WriteSPI("21", "12.5", "0", "0", Comma)
                            Comma = ","
                            WriteSPI("21_BE", "20", VDALtcgTax, PTILTCGTax, Comma)
                        Case "1A"
                            WriteSPI("1A", "20", EquityCGaveaibleForLt, EquityLTCGTax, Comma)
                            Comma = ","
                            WriteSPI("1A_BE", "15", EquityCG, EquityStcgTax, Comma)
                        Case "2A"
                            WriteSPI("2A", "12.5", OtherLTCG, OtherLTCGTax, Comma)
                            Comma = ","
                            WriteSPI("2A_BE", "10", OtherCG, OtherSTCGTax, Comma)
                        Case Else
                            Dim Rate4 As Double = Val(.Fields("rate_4").Value & "")
                            Dim Amt4 As Double = Val(.Fields("amtin_4").Value & "")
                            Dim Tax4 As Double = Val(.Fields("amttax_4").Value & "")
                            WriteJSON(Comma & "{")
                            WriteJSON("""SecCode"":""" & rObject.ChkSecCode(.Fields("sec_4").Value, Val(.Fields("rate_4").Value & "")) & """,")
                            WriteJSON("""SplRatePercent"":" & Val(.Fields("rate_4").Value & "") & ",")
                            WriteJSON("""SplRateInc"":" & Amt4 & ",")
                            WriteJSON("""SplRateIncTax"":" & IIf(Tax4 > 0, Tax4, 0) & "")
                            WriteJSON("}")
                            If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then ColValue1 = ColValue1 + Amt4
                    End Select
                    Comma = ","
' Dispatcher for the section walk. Before jumping to SEC1 to SEC4, each stage sets i to the number
' of the stage that follows it, and this Select sends control back there once the row is written.
' Example: a 111A match at LOOP1 leaves i = 2, so control resumes at CONTI.
NEXTSEC:
                    Select Case i
                        Case 1
                            GoTo LOOP1
                        Case 2
                            GoTo CONTI
                        Case 3
                            GoTo CONTI1
                        Case 4
                            GoTo CONTI2
                        Case 4.5
                            GoTo CONTI3
                        Case 5
                            GoTo CONTI4
                        Case 6
                            GoTo CONTI5
                        Case 7
                            GoTo CONTI6
                        Case 8
                            GoTo CONTI7
                        Case 9
                            GoTo CONTI8
                        Case 10
                            GoTo CONTI9
                        Case 11
                            GoTo CONTI10
                        Case 12
                            GoTo CONTI11
                        Case 13
                            GoTo CONTI12
                        Case 14
                            GoTo CONTI16
                        Case 15
                            GoTo CONTI17
                    End Select
' Landing point after CONTI17. Falling past the outer End If reaches the GoTo CONTI15 below, which
' skips the default rows.
CONTI13:
                Else
                    ' A ret_misc row exists but the entry test failed, so the array gets only the
                    ' default rows from 2016.
                    If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                        GoTo CONTI14
                    End If
                End If

            Else
                ' No ret_misc row for this client.
                If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                    GoTo CONTI14
                End If
            End If ''COUNT > 0

            ' When reached without data, ColValue1 is still 0, so the PTI rows are suppressed and
            ' only a 5BBH row can follow.
            GoTo CONTI15
CONTI14:

            ' Default rows for years from 2016 when there is nothing to report. The first row has
            ' no leading separator because nothing has been written yet. The last row ends without
            ' a comma and Comma is set afterwards, so later rows still join correctly. ColValue1
            ' and ColDollar1 stay 0 on this path.
            WriteJSON("{")
            WriteJSON("""SecCode"":""1A"",")
            WriteJSON("""SplRatePercent"":20,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""21"",")
            WriteJSON("""SplRatePercent"":12.5,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")

            WriteJSON("{")
            WriteJSON("""SecCode"":""22"",")
            WriteJSON("""SplRatePercent"":10,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")

            WriteJSON("{")
            WriteJSON("""SecCode"":""21ciii"",")
            WriteJSON("""SplRatePercent"":10,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")

            WriteJSON("{")
            WriteJSON("""SecCode"":""2A"",")
            WriteJSON("""SplRatePercent"":12.5,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")

            WriteJSON("{")
            WriteJSON("""SecCode"":""5BB"",")
            WriteJSON("""SplRatePercent"":30,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""5ADii"",")
            WriteJSON("""SplRatePercent"":30,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")

            WriteJSON("{")
            WriteJSON("""SecCode"":""5ADiiiP"",")
            WriteJSON("""SplRatePercent"":10,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("}")

            Comma = ","


CONTI15:
            ' The ret_misc slots are not needed from here on; everything below uses the local
            ' totals and mdMain values.
            .Close()
            Rs = Nothing
            ' With no special-rate income, the pass-through rows are suppressed.
            If ColValue1 = 0 Then
                AppTx4 = 0
                AppTx3 = 0
                AppTx1 = 0
            End If
            If AppTx4 > 0 Then
                WriteJSON(Comma & "{")
                WriteJSON("""SecCode"":""PTI_LTCG20P"",")
                WriteJSON("""SplRatePercent"":20,")
                WriteJSON("""SplRateInc"":" & AppTx4 & ",")
                ' Tax is 20 percent, rounded to a whole number with no separators by the ###0
                ' format. Example: AppTx4 = 12345 gives 2469.
                WriteJSON("""SplRateIncTax"":" & Format(AppTx4 * 20 / 100, "###0"))
                WriteJSON("}")
                Comma = ","
            End If

            If AppTx3 > 0 Then
                WriteJSON(Comma & "{")
                WriteJSON("""SecCode"":""PTI_LTCG10P112A"",")
                WriteJSON("""SplRatePercent"":10,")
                WriteJSON("""SplRateInc"":" & AppTx3 & ",")
                ' The 10 percent tax is capped at the running tax total. Example: AppTx3 = 50000
                ' gives 5000, but if ColDollar1 is 3000, then 3000 is written.
                If ColDollar1 >= AppTx3 * 10 / 100 Then
                    WriteJSON("""SplRateIncTax"":" & Format(AppTx3 * 10 / 100 + SplIncTax, "###0") & "")
                Else
                    WriteJSON("""SplRateIncTax"":" & Format(ColDollar1 + SplIncTax, "###0"))
                End If
                WriteJSON("}")
                Comma = ","
            End If
            If AppTx1 > 0 Then
                WriteJSON(Comma & "{")
                WriteJSON("""SecCode"":""PTI_STCG15P"",")
                WriteJSON("""SplRatePercent"":15,")
                WriteJSON("""SplRateInc"":" & AppTx1 & ",")
                ' Example: AppTx1 = 10000 gives 1500.
                WriteJSON("""SplRateIncTax"":" & Format(AppTx1 * 15 / 100, "###0") & "")
                WriteJSON("}")
                Comma = ","
            End If
            ' The 5BBH row appears when any of three mdMain VDA values is positive. It shows
            ' GLVDAC and GLVDACTax, while GLVDAP and GLVDAPTax appear only in the totals.
            If mdMain.GLVDAPTax > 0 Or mdMain.GLVDACTax > 0 Or mdMain.GLVDAC > 0 Then
                WriteJSON(Comma & "{")
                WriteJSON("""SecCode"":""5BBH"",")
                WriteJSON("""SplRatePercent"":30,")
                WriteJSON("""SplRateInc"":" & mdMain.GLVDAC & ",")
                WriteJSON("""SplRateIncTax"":" & Format(mdMain.GLVDACTax, "###0") & "")
                WriteJSON("}")
                Comma = ","
            End If
            ' Closes the array. The PTI rows above are not added to either total.
            WriteJSON("],")
            ' + binds tighter than &, so the amounts are summed before the text is joined.
            ' Example: ColValue1 = 1200, GLVDAP = 0 and GLVDAC = 500 give TotSplRateInc 1700.
            WriteJSON("""TotSplRateInc"":" & Val(ColValue1) + mdMain.GLVDAP + mdMain.GLVDAC & ",")
            WriteJSON("""TotSplRateIncTax"":" & Val(ColDollar1) + mdMain.GLVDAPTax + mdMain.GLVDACTax & "")
            ' Ends ScheduleSI with a trailing comma, so the caller writes another property after
            ' it.
            WriteJSON("},")
            Rs = Nothing
            rsNew = Nothing
        End With
    End Sub
#End Region

End Class
