' Writes the ScheduleSI member of a JSON document through WriteJSON and WriteSPI, using figures
' stored for the current Glcode. SchSIJSON25 first loads single efile rows (the SP_STCG and
' SP_LTCG amounts with their taxes, DIV17, PF111, SIBBJ and APTIINC figures) and then the ret_misc
' row, whose four slots each hold a section code, rate, income and tax. It then walks a fixed
' chain of labelled checks. Each check either writes a default row or jumps to the WriteSec
' handler for the first matching slot, which returns to the next check through ResumeChecks by the
' value of ReturnStep. The year at the start of Glyear decides which rows appear and how the
' income total is built, and sec12 supplies the comma between array elements throughout.
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Needs Glcode, Glyear and an open Connection2 before the call. The text it writes starts with
    ''' a member name and ends with a comma, so it must be written inside an object and another
    ''' member must follow it.
    ''' </summary>
    Private Sub SchSIJSON25()
        ' Despite the names, TotalTaxPayable accumulates income and TaxPayable accumulates tax;
        ' they become TotSplRateInc and TotSplRateIncTax at the end.
        Dim TotalTaxPayable As Double, TaxPayable As Double
        ' The sa values are upper limits for the tax shown in the PTI_ rows near the end; saSplTAX
        ' is reused for each of those rows in turn.
        Dim saLTCG20p As Double = 0, saLTCG10p As Double = 0, saLTCG12_5p As Double = 0, saSTCG15p As Double = 0, saSTCG20p As Double = 0, saSplTAX As Double = 0
        ' Set only by the 112A check when SP_LTCG2 has income but no stored tax; it makes
        ' WriteSec1 write the 2A pair instead of reading slot 1.
        Dim Cap20pSTCG As Boolean = False
        ' sec12 is empty until the first array element is written and a comma afterwards, so every
        ' row is written as sec12 & "{" to keep the separators correct.
        Dim VDASIAMT As Double = 0, sec12 As String = ""
        ' ChkSecCode on k supplies the code that picks the branch in each WriteSec handler and the
        ' SecCode text of its default branch.
        Dim k As New clsMain
        ' rs1 is reused for every single-row lookup below and then holds the ret_misc row until
        ' CloseSI, because the check chain and all four handlers read its slot columns.
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' rs2 is opened and closed inside one block at a time, for the SPTAXNIL and SIBBJ lookups
        ' made while rs1 stays open.
        Dim rs2 As New ADODB.Recordset
        rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim NRIcode As String = "", Splcode As String = ""
        ' The SI_ values are incomes and the paired values on the next line are the stored taxes
        ' from the same efile rows; each stays 0 when its row is absent.
        Dim SI_DIV As Double = 0, SI_DIVTAX As Double = 0, SIBBJTAX As Double = 0, SI_STCG1 As Double = 0, SI_STCG2 As Double = 0, SI_LTCG1 As Double = 0, SI_LTCG2 As Double = 0, SI_LTCG3 As Double = 0
        ' ABSL, ABSI, ABCL, ABCA and ABKR hold txt2 of SP_STCG1, SP_STCG2, SP_LTCG1, SP_LTCG2 and
        ' SP_LTCG3, in that order.
        Dim ABSL As Double = 0, ABSI As Double = 0, ABCL As Double = 0, ABCA As Double = 0, ABKR As Double = 0

        ' Each lookup takes the first efile row of one type for this code. Appending "" before Val
        ' turns a Null column into 0, so a missing row or empty field leaves the zero defaults.
        ' Quotes in Glcode are doubled before it goes into the SQL text.
        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG1'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            SI_STCG1 = Val(rs1("txt1").Value & "")
            ABSL = Val(rs1("txt2").Value & "")
        End If
        rs1.Close()

        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG2'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            SI_STCG2 = Val(rs1("txt1").Value & "")
            ABSI = Val(rs1("txt2").Value & "")
        End If
        rs1.Close()

        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG1'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            SI_LTCG1 = Val(rs1("txt1").Value & "")
            ABCL = Val(rs1("txt2").Value & "")
        End If
        rs1.Close()

        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG2'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            SI_LTCG2 = Val(rs1("txt1").Value & "")
            ABCA = Val(rs1("txt2").Value & "")
        End If
        rs1.Close()

        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG3'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            SI_LTCG3 = Val(rs1("txt1").Value & "")
            ABKR = Val(rs1("txt2").Value & "")
        End If
        rs1.Close()

        ' DIV17 feeds the 5BBDA row, the income base and the tax base.
        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'DIV17'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            SI_DIV = Val(rs1("txt1").Value & "")
            SI_DIVTAX = Val(rs1("txt2").Value & "")
        End If
        rs1.Close()


        ' Only txt5 of SIBBJ is kept here, for the gate at the start of the list; the whole SIBBJ
        ' row is read again at Chk5BBJ.
        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SIBBJ'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            SIBBJTAX = Val(rs1("txt5").Value & "")
        End If
        rs1.Close()

        Dim varVDIA As Double = 0, varVDAC As Double = 0
        ' PF111 gives the income and tax for the SecCode 1 row, and both are also added into the
        ' two totals.
        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'PF111'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            varVDIA = Val(rs1("num1").Value & "")
            varVDAC = Val(rs1("num2").Value & "")
        End If
        rs1.Close()

        Dim cgop1 As Double = 0
        Dim TaxSTCG15 As Double = 0
        Dim TAXLTCGt As Double = 0
        Dim TAXLTCG10 As Double = 0
        Dim TAXLTCGto20 As Double = 0
        Dim TAXSTCGto20 As Double = 0
        Dim TAXLTCG12_5A As Double = 0
        Dim TAXLTCG12_5 As Double = 0
        ' num2 and num4 to num8 hold pass-through amounts. Handler rows subtract them from their
        ' income, and each becomes its own PTI_ row after CloseSI.
        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'APTIINC'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            cgop1 = Val(rs1("num1").Value & "")
            TaxSTCG15 = Val(rs1("num2").Value & "")
            TAXLTCGt = Val(rs1("num3").Value & "")
            TAXLTCG10 = Val(rs1("num4").Value & "")
            TAXLTCGto20 = Val(rs1("num5").Value & "")
            TAXSTCGto20 = Val(rs1("num6").Value & "")
            TAXLTCG12_5A = Val(rs1("num7").Value & "")
            TAXLTCG12_5 = Val(rs1("num8").Value & "")
        End If
        rs1.Close()


        ' These are copied before the handlers run, because the 22 case and the slot-2 21 case set
        ' ABCA to 0. The PTI_ caps therefore still see the stored tax.
        saLTCG10p = ABCL
        saLTCG20p = ABKR
        saLTCG12_5p = ABCA
        saSTCG15p = ABSL
        saSTCG20p = ABSI

        WriteJSON("""ScheduleSI"":")
        WriteJSON("{")
        ' ret_misc supplies four slots: sec_n code, rate_n, amtin_n income and amttax_n tax. Only
        ' its first row is used. With no row, the Else branch still opens the SplCodeRateTax
        ' array.
        rs1.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            WriteJSON("""SplCodeRateTax"":")
            WriteJSON("[")
            rs1.MoveFirst()
            ' And binds tighter than Or. The full list is built when any of these holds: slot tax
            ' plus DIV17 and PF111 tax is nonzero; the year is 2019 or later and slot income plus
            ' PF111 income plus SIBBJ tax is positive; the five SP_ incomes sum above zero.
            If Val(rs1("amttax_1").Value & "") + Val(rs1("amttax_2").Value & "") + Val(rs1("amttax_3").Value & "") + Val(rs1("amttax_4").Value & "") + SI_DIVTAX + varVDAC <> 0 Or Val(Mid(Glyear, 1, 4)) >= 2019 And Val(rs1("amtin_1").Value & "") + Val(rs1("amtin_2").Value & "") + Val(rs1("amtin_3").Value & "") + Val(rs1("amtin_4").Value & "") + varVDIA + SIBBJTAX > 0 Or SI_STCG1 + SI_STCG2 + SI_LTCG1 + SI_LTCG2 + SI_LTCG3 > 0 Then
                ' For 2020 to 2024 the income base is the slot incomes; other years use the five
                ' SP_ incomes, which is why the Case Else handlers add slot income only outside
                ' that range. Example: year 2025, SI_LTCG2 = 50000, SI_DIV = 2000 and the rest 0
                ' give a base of 52000.
                If Val(Mid(Glyear, 1, 4)) >= 2020 And Val(Mid(Glyear, 1, 4)) < 2025 Then
                    TotalTaxPayable = Val(rs1("amtin_1").Value & "") + Val(rs1("amtin_2").Value & "") + Val(rs1("amtin_3").Value & "") + Val(rs1("amtin_4").Value & "") + SI_DIV + varVDIA
                Else
                    TotalTaxPayable = SI_STCG1 + SI_STCG2 + SI_LTCG1 + SI_LTCG2 + SI_LTCG3 + SI_DIV + varVDIA
                End If
                ' The tax base is the same in every year: the four slot taxes plus DIV17 tax and
                ' PF111 tax.
                TaxPayable = Val(rs1("amttax_1").Value & "") + Val(rs1("amttax_2").Value & "") + Val(rs1("amttax_3").Value & "") + Val(rs1("amttax_4").Value & "") + SI_DIVTAX + varVDAC
                ' The SecCode 1 row is always the first element of the full list and carries the
                ' PF111 figures.
                WriteJSON("{")
                WriteJSON("""SecCode"":""1"",")
                WriteJSON("""SplRatePercent"":1,")
                WriteJSON("""SplRateInc"":" & varVDIA & ",")
                WriteJSON("""SplRateIncTax"":" & varVDAC & "")
                WriteJSON("}")
                sec12 = ","
                ' ReturnStep records where to resume after a slot handler. Each check sets it
                ' before scanning, so ResumeChecks continues past that check's default row. It is
                ' a Double because one step is 4.5.
                Dim ReturnStep As Double = 1
' A 111A slot matches at any rate. Slots are scanned from 1 to 4 and only the first match is
' written; with none, a zero 1A row is written instead.
Chk111A:
                ReturnStep = 2
                If rs1("sec_1").Value & "" = "111A" Then GoTo WriteSec1
                If rs1("sec_2").Value & "" = "111A" Then GoTo WriteSec2
                If rs1("sec_3").Value & "" = "111A" Then GoTo WriteSec3
                If rs1("sec_4").Value & "" = "111A" Then GoTo WriteSec4
                WriteJSON(sec12 & "{")
                WriteJSON("""SecCode"":""1A"",")
                WriteJSON("""SplRatePercent"":20,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                sec12 = ","
' Example: sec_2 = 112 with rate_2 = 20 jumps to WriteSec2 with ReturnStep 3, whose case resumes
' at Chk112Rate10, so neither SecCode 21 default below is written.
Chk112Rate20:
                ReturnStep = 3
                If rs1("sec_1").Value & "" = "112" And Val(rs1("rate_1").Value & "") = 20 Then GoTo WriteSec1
                If rs1("sec_2").Value & "" = "112" And Val(rs1("rate_2").Value & "") = 20 Then GoTo WriteSec2
                If rs1("sec_3").Value & "" = "112" And Val(rs1("rate_3").Value & "") = 20 Then GoTo WriteSec3
                If rs1("sec_4").Value & "" = "112" And Val(rs1("rate_4").Value & "") = 20 Then GoTo WriteSec4
                ' With no matching slot, a SPTAXNIL row, if present, supplies txt1 as the income
                ' of the 21 row with tax 0; otherwise the 21 row is all zero.
                rs2.Open("select * from efile where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SPTAXNIL'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs2.RecordCount > 0 Then
                    WriteJSON(sec12 & "{")
                    WriteJSON("""SecCode"":""21"",")
                    WriteJSON("""SplRatePercent"":12.5,")
                    WriteJSON("""SplRateInc"":" & Val(rs2("txt1").Value & "") & ",")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                Else
                    WriteJSON(sec12 & "{")
                    WriteJSON("""SecCode"":""21"",")
                    WriteJSON("""SplRatePercent"":12.5,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                End If
                rs2.Close()
                sec12 = ","
' A slot match here resumes at Chk112A, so the default 22 row below is not written.
Chk112Rate10:
                ReturnStep = 4
                If rs1("sec_1").Value & "" = "112" And Val(rs1("rate_1").Value & "") = 10 Then GoTo WriteSec1
                If rs1("sec_2").Value & "" = "112" And Val(rs1("rate_2").Value & "") = 10 Then GoTo WriteSec2
                If rs1("sec_3").Value & "" = "112" And Val(rs1("rate_3").Value & "") = 10 Then GoTo WriteSec3
                If rs1("sec_4").Value & "" = "112" And Val(rs1("rate_4").Value & "") = 10 Then GoTo WriteSec4
                WriteJSON(sec12 & "{")
                WriteJSON("""SecCode"":""22"",")
                WriteJSON("""SplRatePercent"":10,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                sec12 = ","

' Reached directly or after a 112 rate-10 slot. The zero 21ciii row for 2014 onward is written on
' both paths, before the 112A scan.
Chk112A:
                If Val(Mid(Glyear, 1, 4)) >= 2014 Then
                    WriteJSON(sec12 & "{")
                    WriteJSON("""SecCode"":""21ciii"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    sec12 = ","
                End If
                ReturnStep = 4.5
                ' Only for 2019 onward. A 112A slot at rate 10 is written and the walk resumes at
                ' Chk115BB, which skips the zero 2A row.
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    If rs1("sec_1").Value & "" = "112A" And Val(rs1("rate_1").Value & "") = 10 Then GoTo WriteSec1
                    If rs1("sec_2").Value & "" = "112A" And Val(rs1("rate_2").Value & "") = 10 Then GoTo WriteSec2
                    If rs1("sec_3").Value & "" = "112A" And Val(rs1("rate_3").Value & "") = 10 Then GoTo WriteSec3
                    If rs1("sec_4").Value & "" = "112A" And Val(rs1("rate_4").Value & "") = 10 Then GoTo WriteSec4
                    ' For 2025 onward, SP_LTCG2 income with no stored tax goes to WriteSec1 with
                    ' the flag set, so the 2A pair is built from the efile amounts rather than
                    ' slot 1. If the 22 case already ran, it zeroed SI_LTCG2 and this path is not
                    ' taken.
                    If Val(Mid(Glyear, 1, 4)) >= 2025 And ABCA = 0 And SI_LTCG2 > 0 Then
                        Cap20pSTCG = True
                        GoTo WriteSec1
                    End If
                    WriteJSON(sec12 & "{")
                    WriteJSON("""SecCode"":""2A"",")
                    WriteJSON("""SplRatePercent"":12.5,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    sec12 = ","
                End If
' A 115BB slot at rate 30 returns with ReturnStep 14, which resumes at Chk5BBJ and skips the zero
' 5BB row.
Chk115BB:
                ReturnStep = 14
                If rs1("sec_1").Value & "" = "115BB" And Val(rs1("rate_1").Value & "") = 30 Then GoTo WriteSec1
                If rs1("sec_2").Value & "" = "115BB" And Val(rs1("rate_2").Value & "") = 30 Then GoTo WriteSec2
                If rs1("sec_3").Value & "" = "115BB" And Val(rs1("rate_3").Value & "") = 30 Then GoTo WriteSec3
                If rs1("sec_4").Value & "" = "115BB" And Val(rs1("rate_4").Value & "") = 30 Then GoTo WriteSec4
                WriteJSON(sec12 & "{")
                WriteJSON("""SecCode"":""5BB"",")
                WriteJSON("""SplRatePercent"":30,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                sec12 = ","
Chk5BBJ:
                ReturnStep = 5
                ' From 2024 an SIBBJ row is written from its own columns, and its txt4 income and
                ' txt5 tax are added to the totals. A txt5 of 0.1 or less counts as 0 in both the
                ' row and TaxPayable. Without the row, a zero 5BBJ row is written.
                If Val(Mid(Glyear, 1, 4)) >= 2024 Then
                    rs2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SIBBJ'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs2.RecordCount > 0 Then
                        WriteJSON(sec12 & "{")
                        ' txt2 goes into the JSON as stored and must already be the section
                        ' code text; txt3 and txt4 are read by Val.
                        WriteJSON("""SecCode""" & ":" & """" & rs2("txt2").Value & "" & """" & ",")
                        WriteJSON("""SplRatePercent""" & ":" & Val(rs2("txt3").Value & "") & ",")
                        WriteJSON("""SplRateInc""" & ":" & Val(rs2("txt4").Value & "") & ",")
                        WriteJSON("""SplRateIncTax""" & ":" & IIf(Val(rs2("txt5").Value & "") > 0.1, Val(rs2("txt5").Value & ""), 0) & "")
                        TotalTaxPayable = TotalTaxPayable + Val(rs2("txt4").Value & "")
                        TaxPayable = TaxPayable + IIf(Val(rs2("txt5").Value & "") > 0.1, Val(rs2("txt5").Value & ""), 0)
                        WriteJSON("}")
                        sec12 = ","
                    Else
                        WriteJSON(sec12 & "{")
                        WriteJSON("""SecCode"":""5BBJ"",")
                        WriteJSON("""SplRatePercent"":30,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")
                        sec12 = ","
                    End If
                    rs2.Close()
                End If

                ' 5ADii from 2014 and 5ADiiiP from 2020 are always zero rows; no slot is checked
                ' for them.
                If Val(Mid(Glyear, 1, 4)) >= 2014 Then
                    WriteJSON(sec12 & "{")
                    WriteJSON("""SecCode"":""5ADii"",")
                    WriteJSON("""SplRatePercent"":30,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    sec12 = ","
                End If

                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    WriteJSON(sec12 & "{")
                    WriteJSON("""SecCode"":""5ADiiiP"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    sec12 = ","
                End If
Chk5BBDA:
                ' Years 2017 to 2019 write the 5BBDA row here and ChkDiv writes it from 2020, so
                ' at most one of the two blocks applies in a year. A nonzero dividend fills it
                ' from DIV17; otherwise it is zero.
                If Val(Mid(Glyear, 1, 4)) >= 2017 And Val(Mid(Glyear, 1, 4)) < 2020 Then
                    ReturnStep = 6
                    If SI_DIV <> 0 Then
                        WriteJSON(sec12 & "{")
                        WriteJSON("""SecCode"":""5BBDA"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":" & SI_DIV & ",")
                        WriteJSON("""SplRateIncTax"":" & SI_DIVTAX & "")
                        WriteJSON("}")
                        sec12 = ","
                    Else
                        If Val(Mid(Glyear, 1, 4)) < 2021 Then
                            WriteJSON(sec12 & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")
                            sec12 = ","
                        End If
                    End If
                End If
' From here to Chk5A1a there is no default row, so a section with no matching slot writes nothing.
' 5BBD and 115BBE need a set rate; 4A1, 5A1b2, 7A, 5A1b1 and 5A1a match at any rate.
Chk5BBD:
                ReturnStep = 7
                If rs1("sec_1").Value & "" = "5BBD" And Val(rs1("rate_1").Value & "") = 15 Then GoTo WriteSec1
                If rs1("sec_2").Value & "" = "5BBD" And Val(rs1("rate_2").Value & "") = 15 Then GoTo WriteSec2
                If rs1("sec_3").Value & "" = "5BBD" And Val(rs1("rate_3").Value & "") = 15 Then GoTo WriteSec3
                If rs1("sec_4").Value & "" = "5BBD" And Val(rs1("rate_4").Value & "") = 15 Then GoTo WriteSec4
Chk115BBE:
                ReturnStep = 8
                If rs1("sec_1").Value & "" = "115BBE" And Val(rs1("rate_1").Value & "") = 30 Then GoTo WriteSec1
                If rs1("sec_2").Value & "" = "115BBE" And Val(rs1("rate_2").Value & "") = 30 Then GoTo WriteSec2
                If rs1("sec_3").Value & "" = "115BBE" And Val(rs1("rate_3").Value & "") = 30 Then GoTo WriteSec3
                If rs1("sec_4").Value & "" = "115BBE" And Val(rs1("rate_4").Value & "") = 30 Then GoTo WriteSec4
Chk4A1:
                ' Each check in this run sets ReturnStep so that the matching ResumeChecks case
                ' continues with the next label in the sequence.
                ReturnStep = 9
                If rs1("sec_1").Value & "" = "4A1" Then GoTo WriteSec1
                If rs1("sec_2").Value & "" = "4A1" Then GoTo WriteSec2
                If rs1("sec_3").Value & "" = "4A1" Then GoTo WriteSec3
                If rs1("sec_4").Value & "" = "4A1" Then GoTo WriteSec4
Chk5A1b2:
                ReturnStep = 10
                If rs1("sec_1").Value & "" = "5A1b2" Then GoTo WriteSec1
                If rs1("sec_2").Value & "" = "5A1b2" Then GoTo WriteSec2
                If rs1("sec_3").Value & "" = "5A1b2" Then GoTo WriteSec3
                If rs1("sec_4").Value & "" = "5A1b2" Then GoTo WriteSec4
Chk7A:
                ReturnStep = 11
                If rs1("sec_1").Value & "" = "7A" Then GoTo WriteSec1
                If rs1("sec_2").Value & "" = "7A" Then GoTo WriteSec2
                If rs1("sec_3").Value & "" = "7A" Then GoTo WriteSec3
                If rs1("sec_4").Value & "" = "7A" Then GoTo WriteSec4
Chk5A1b1:
                ReturnStep = 12
                If rs1("sec_1").Value & "" = "5A1b1" Then GoTo WriteSec1
                If rs1("sec_2").Value & "" = "5A1b1" Then GoTo WriteSec2
                If rs1("sec_3").Value & "" = "5A1b1" Then GoTo WriteSec3
                If rs1("sec_4").Value & "" = "5A1b1" Then GoTo WriteSec4
Chk5A1a:
                ReturnStep = 13
                If rs1("sec_1").Value & "" = "5A1a" Then GoTo WriteSec1
                If rs1("sec_2").Value & "" = "5A1a" Then GoTo WriteSec2
                If rs1("sec_3").Value & "" = "5A1a" Then GoTo WriteSec3
                If rs1("sec_4").Value & "" = "5A1a" Then GoTo WriteSec4
' From 2019 the DTAASTCG and DTAALTCG zero rows are always written. A DTAA or DTAAOS slot then
' resumes at ChkDiv and takes the place of the zero DTAAOS row. Before 2019 no slot is checked
' here.
ChkDTAA:
                ReturnStep = 15
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then

                    WriteJSON(sec12 & "{")
                    WriteJSON("""SecCode"":""DTAASTCG"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    sec12 = ","

                    WriteJSON(sec12 & "{")
                    WriteJSON("""SecCode"":""DTAALTCG"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    sec12 = ","

                    If rs1("sec_1").Value & "" = "DTAA" Or rs1("sec_1").Value & "" = "DTAAOS" Then GoTo WriteSec1
                    If rs1("sec_2").Value & "" = "DTAA" Or rs1("sec_2").Value & "" = "DTAAOS" Then GoTo WriteSec2
                    If rs1("sec_3").Value & "" = "DTAA" Or rs1("sec_3").Value & "" = "DTAAOS" Then GoTo WriteSec3
                    If rs1("sec_4").Value & "" = "DTAA" Or rs1("sec_4").Value & "" = "DTAAOS" Then GoTo WriteSec4

                    WriteJSON(sec12 & "{")
                    WriteJSON("""SecCode"":""DTAAOS"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    sec12 = ","
                End If
ChkDiv:
                ' From 2020 the 5BBDA row uses the DIV17 figures when the dividend is nonzero.
                ' With a zero dividend only 2020 still writes a zero row; later years leave it
                ' out.
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    If SI_DIV <> 0 Then
                        WriteJSON(sec12 & "{")
                        WriteJSON("""SecCode"":""5BBDA"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":" & SI_DIV & ",")
                        WriteJSON("""SplRateIncTax"":" & SI_DIVTAX & "")
                        WriteJSON("}")
                        sec12 = ","
                    Else
                        If Val(Mid(Glyear, 1, 4)) < 2021 Then
                            WriteJSON(sec12 & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")
                            sec12 = ","
                        End If
                    End If
                End If
                ' Ends the walk so that the handlers below run only when a check jumps to them.
                GoTo SplCodeDone

' Mapped codes write fixed pairs from the efile amounts, net of the APTIINC amounts. The tax is
' cut by the pass-through amount at the row's rate, rounded to a whole number.
WriteSec1:
                Dim chk111 As String = ""
                ' With Cap20pSTCG set, slot 1 is ignored and 2A is forced. The flag is cleared so
                ' that a later real slot-1 match reads the slot again.
                If Cap20pSTCG = False Then
                    chk111 = k.ChkSecCode(rs1("sec_1").Value & "", Val(rs1("rate_1").Value & ""))
                ElseIf Val(Mid(Glyear, 1, 4)) >= 2025 Then
                    chk111 = "2A"
                    Cap20pSTCG = False
                End If

                Select Case chk111
                    ' Slot 1 under 21 writes a zero 21 row and only 21_BE carries figures.
                    ' Example: SI_LTCG3 = 100000, TAXLTCGto20 = 30000 and ABKR = 20000 give income
                    ' 70000 and tax 20000 - 6000 = 14000.
                    Case "21"
                        WriteSPI("21", "12.5", "0", "0")
                        WriteSPI("21_BE", "20", SI_LTCG3 - TAXLTCGto20, ABKR - Val(Format(TAXLTCGto20 * 0.2, "###0")))
                    ' The 22 row takes SP_LTCG2 income less both 12.5 percent pass-through
                    ' amounts, with the full stored tax. It then zeroes both, so neither a later
                    ' 2A row nor the 2025 Cap20pSTCG path repeats them.
                    Case "22"
                        WriteSPI("22", "12.5", SI_LTCG2 - TAXLTCG12_5A - TAXLTCG12_5, ABCA)
                        SI_LTCG2 = 0
                        ABCA = 0
                    ' Format with ###0 rounds to a whole number before Val reads it back. Example:
                    ' TaxSTCG15 = 10003 gives 1500.45, rounded to 1500, so with ABSL = 5000 the
                    ' 1A_BE tax is 3500.
                    Case "1A"
                        WriteSPI("1A", "20", SI_STCG2 - TAXSTCGto20, ABSI - Val(Format(TAXSTCGto20 * 0.2, "###0")))
                        WriteSPI("1A_BE", "15", SI_STCG1 - TaxSTCG15, ABSL - Val(Format(TaxSTCG15 * 0.15, "###0")))
                    ' 2A keeps the stored SP_LTCG2 tax unreduced, while 2A_BE deducts 10 percent
                    ' of TAXLTCG10 from the SP_LTCG1 tax.
                    Case "2A"
                        WriteSPI("2A", "12.5", SI_LTCG2 - TAXLTCG12_5A - TAXLTCG12_5, ABCA)
                        WriteSPI("2A_BE", "10", SI_LTCG1 - TAXLTCG10, ABCL - Val(Format(TAXLTCG10 * 0.1, "###0")))
                    ' Any code that ChkSecCode does not map to a fixed pair is written from
                    ' the slot itself, and a negative stored tax is shown as 0. Only the
                    ' income is added here, since the slot tax is already in TaxPayable,
                    ' and not for 2020 to 2024, whose base already holds the slot income.
                    Case Else
                        Dim SchSICG1Rate As Double = Val(rs1("rate_1").Value & "")
                        Dim SchSICG1amtin As Double = Val(rs1("amtin_1").Value & "")
                        Dim SchSICG1amttax As Double = Val(rs1("amttax_1").Value & "")
                        WriteJSON(sec12 & "{")
                        WriteJSON("""SecCode"":""" & k.ChkSecCode(CStr(rs1("sec_1").Value), Val(rs1("rate_1").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rs1("rate_1").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & SchSICG1amtin & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(SchSICG1amttax > 0, SchSICG1amttax, 0) & "")
                        WriteJSON("}")
                        If Val(Mid(Glyear, 1, 4)) < 2020 Or Val(Mid(Glyear, 1, 4)) >= 2025 Then TotalTaxPayable = TotalTaxPayable + SchSICG1amtin
                End Select
                sec12 = ","
                GoTo ResumeChecks

' Reached only after sec_2 matched a listed code, so CStr sees text rather than Null. The cases
' match WriteSec1 except 21.
WriteSec2:
                Dim chkSec2 As String = k.ChkSecCode(CStr(rs1("sec_2").Value), Val(rs1("rate_2").Value & ""))

                Select Case chkSec2
                    ' Unlike the other slots, slot 2 under 21 writes the SP_LTCG2 income and tax
                    ' on the 21 row and then zeroes them, as the 22 case does.
                    Case "21"
                        WriteSPI("21", "12.5", SI_LTCG2, ABCA)
                        SI_LTCG2 = 0
                        ABCA = 0
                        WriteSPI("21_BE", "20", SI_LTCG3 - TAXLTCGto20, ABKR - Val(Format(TAXLTCGto20 * 0.2, "###0")))
                    Case "22"
                        WriteSPI("22", "12.5", SI_LTCG2 - TAXLTCG12_5A - TAXLTCG12_5, ABCA)
                        SI_LTCG2 = 0
                        ABCA = 0
                    Case "1A"
                        WriteSPI("1A", "20", SI_STCG2 - TAXSTCGto20, ABSI - Val(Format(TAXSTCGto20 * 0.2, "###0")))
                        WriteSPI("1A_BE", "15", SI_STCG1 - TaxSTCG15, ABSL - Val(Format(TaxSTCG15 * 0.15, "###0")))
                    Case "2A"
                        WriteSPI("2A", "12.5", SI_LTCG2 - TAXLTCG12_5A - TAXLTCG12_5, ABCA)
                        WriteSPI("2A_BE", "10", SI_LTCG1 - TAXLTCG10, ABCL - Val(Format(TAXLTCG10 * 0.1, "###0")))
                    Case Else
                        Dim SchSICG2Rate As Double = Val(rs1("rate_2").Value & "")
                        Dim SchSICG2amtin As Double = Val(rs1("amtin_2").Value & "")
                        Dim SchSICG2amttax As Double = Val(rs1("amttax_2").Value & "")
                        WriteJSON(sec12 & "{")
                        WriteJSON("""SecCode"":""" & k.ChkSecCode(CStr(rs1("sec_2").Value), Val(rs1("rate_2").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rs1("rate_2").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & SchSICG2amtin & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(SchSICG2amttax > 0, SchSICG2amttax, 0) & "")
                        WriteJSON("}")
                        sec12 = ","

                        If Val(Mid(Glyear, 1, 4)) < 2020 Or Val(Mid(Glyear, 1, 4)) >= 2025 Then TotalTaxPayable = TotalTaxPayable + SchSICG2amtin
                End Select
                sec12 = ","
                GoTo ResumeChecks

' WriteSec3 and WriteSec4 repeat the WriteSec1 cases with their own slot columns, without the
' Cap20pSTCG override.
WriteSec3:
                Dim chkSec3 As String = k.ChkSecCode(CStr(rs1("sec_3").Value), Val(rs1("rate_3").Value & ""))

                Select Case chkSec3
                    Case "21"
                        WriteSPI("21", "12.5", "0", "0")
                        WriteSPI("21_BE", "20", SI_LTCG3 - TAXLTCGto20, ABKR - Val(Format(TAXLTCGto20 * 0.2, "###0")))
                    Case "22"
                        WriteSPI("22", "12.5", SI_LTCG2 - TAXLTCG12_5A - TAXLTCG12_5, ABCA)
                        SI_LTCG2 = 0
                        ABCA = 0
                    Case "1A"
                        WriteSPI("1A", "20", SI_STCG2 - TAXSTCGto20, ABSI - Val(Format(TAXSTCGto20 * 0.2, "###0")))
                        WriteSPI("1A_BE", "15", SI_STCG1 - TaxSTCG15, ABSL - Val(Format(TaxSTCG15 * 0.15, "###0")))
                    Case "2A"
                        WriteSPI("2A", "12.5", SI_LTCG2 - TAXLTCG12_5A - TAXLTCG12_5, ABCA)
                        WriteSPI("2A_BE", "10", SI_LTCG1 - TAXLTCG10, ABCL - Val(Format(TAXLTCG10 * 0.1, "###0")))
                    Case Else
                        Dim SchSICG3Rate As Double = Val(rs1("rate_3").Value & "")
                        Dim SchSICG3amtin As Double = Val(rs1("amtin_3").Value & "")
                        Dim SchSICG3amttax As Double = Val(rs1("amttax_3").Value & "")

                        WriteJSON(sec12 & "{")
                        WriteJSON("""SecCode"":""" & k.ChkSecCode(CStr(rs1("sec_3").Value), Val(rs1("rate_3").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rs1("rate_3").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & SchSICG3amtin & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(SchSICG3amttax > 0, SchSICG3amttax, 0) & "")
                        WriteJSON("}")
                        If Val(Mid(Glyear, 1, 4)) < 2020 Or Val(Mid(Glyear, 1, 4)) >= 2025 Then TotalTaxPayable = TotalTaxPayable + SchSICG3amtin
                End Select
                sec12 = ","
                GoTo ResumeChecks

' Ends without a GoTo because ResumeChecks follows directly.
WriteSec4:
                Dim chkSec4 As String = k.ChkSecCode(CStr(rs1("sec_4").Value), Val(rs1("rate_4").Value & ""))

                Select Case chkSec4
                    Case "21"
                        WriteSPI("21", "12.5", "0", "0")
                        WriteSPI("21_BE", "20", SI_LTCG3 - TAXLTCGto20, ABKR - Val(Format(TAXLTCGto20 * 0.2, "###0")))
                    Case "22"
                        WriteSPI("22", "12.5", SI_LTCG2 - TAXLTCG12_5A - TAXLTCG12_5, ABCA)
                        SI_LTCG2 = 0
                        ABCA = 0
                    Case "1A"
                        WriteSPI("1A", "20", SI_STCG2 - TAXSTCGto20, ABSI - Val(Format(TAXSTCGto20 * 0.2, "###0")))
                        WriteSPI("1A_BE", "15", SI_STCG1 - TaxSTCG15, ABSL - Val(Format(TaxSTCG15 * 0.15, "###0")))
                    Case "2A"
                        WriteSPI("2A", "12.5", SI_LTCG2 - TAXLTCG12_5A - TAXLTCG12_5, ABCA)
                        WriteSPI("2A_BE", "10", SI_LTCG1 - TAXLTCG10, ABCL - Val(Format(TAXLTCG10 * 0.1, "###0")))
                    Case Else
                        Dim SchSICG4Rate As Double = Val(rs1("rate_4").Value & "")
                        Dim SchSICG4amtin As Double = Val(rs1("amtin_4").Value & "")
                        Dim SchSICG4amttax As Double = Val(rs1("amttax_4").Value & "")

                        WriteJSON(sec12 & "{")
                        WriteJSON("""SecCode"":""" & k.ChkSecCode(CStr(rs1("sec_4").Value), Val(rs1("rate_4").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rs1("rate_4").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & SchSICG4amtin & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(SchSICG4amttax > 0, SchSICG4amttax, 0) & "")
                        WriteJSON("}")
                        If Val(Mid(Glyear, 1, 4)) < 2020 Or Val(Mid(Glyear, 1, 4)) >= 2025 Then TotalTaxPayable = TotalTaxPayable + SchSICG4amtin
                End Select
                sec12 = ","

' Sends control to the label after the check that jumped. Every ReturnStep value is set as a
' literal, so the Double cases compare exactly.
ResumeChecks:
                Select Case ReturnStep
                    Case 1
                        GoTo Chk111A
                    Case 2
                        GoTo Chk112Rate20
                    Case 3
                        GoTo Chk112Rate10
                    Case 4
                        GoTo Chk112A
                    Case 4.5
                        GoTo Chk115BB
                    Case 5
                        GoTo Chk5BBDA
                    Case 6
                        GoTo Chk5BBD
                    Case 7
                        GoTo Chk115BBE
                    Case 8
                        GoTo Chk4A1
                    Case 9
                        GoTo Chk5A1b2
                    Case 10
                        GoTo Chk7A
                    Case 11
                        GoTo Chk5A1b1
                    Case 12
                        GoTo Chk5A1a
                    Case 13
                        GoTo ChkDTAA
                    Case 14
                        GoTo Chk5BBJ
                    Case 15
                        GoTo ChkDiv
                End Select
SplCodeDone:
            ElseIf Val(Mid(Glyear, 1, 4)) >= 2016 Then
                GoTo WriteNilCodes

            End If
        Else
            ' With no ret_misc row the array is still opened, so the bracket written after CloseSI
            ' has a match.
            WriteJSON("""SplCodeRateTax"":")
            WriteJSON("[")
            If Val(Mid(Glyear, 1, 4)) >= 2016 Then GoTo WriteNilCodes
        End If

        ' Skips the zero list after a full list or an empty pre-2016 array.
        GoTo CloseSI

' Writes nine fixed zero rows, each but the last ending in a comma. sec12 is still empty on both
' paths here, since it is set only inside the full-list branch.
WriteNilCodes:
        WriteJSON(sec12 & "{")
        WriteJSON("""SecCode"":""1"",")
        WriteJSON("""SplRatePercent"":1,")
        WriteJSON("""SplRateInc"":0,")
        WriteJSON("""SplRateIncTax"":0")
        WriteJSON("},")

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
        sec12 = ","

' rs1 has been open since the ret_misc query on every path into this label, so it is closed once
' here.
CloseSI:
        rs1.Close()
        rs1 = Nothing

        ' With a zero income total only these three pass-through amounts are suppressed;
        ' TAXLTCG12_5, TAXLTCG12_5A and TAXSTCGto20 still produce their rows.
        If TotalTaxPayable = 0 Then
            TAXLTCGto20 = 0
            TAXLTCG10 = 0
            TaxSTCG15 = 0
        End If


        ' Each PTI_ row shows its pass-through amount and its tax at the row's rate, rounded and
        ' capped at the stored tax copied earlier. Example: TAXLTCGto20 = 12345 gives 2469, so
        ' with saLTCG20p = 2000 the row shows 2000.
        If TAXLTCGto20 > 0 Then
            WriteJSON(sec12 & "{")
            WriteJSON("""SecCode"":""PTI_LTCG20P"",")
            WriteJSON("""SplRatePercent"":20,")
            WriteJSON("""SplRateInc"":" & TAXLTCGto20 & ",")
            saSplTAX = Val(Format(((TAXLTCGto20 * 20) / 100), "###0"))
            If saSplTAX > saLTCG20p Then saSplTAX = saLTCG20p
            WriteJSON("""SplRateIncTax"":" & saSplTAX & "")
            WriteJSON("}")
            sec12 = ","
        End If

        ' Both 12.5 percent rows share saLTCG12_5p, the SP_LTCG2 tax, as their cap.
        If TAXLTCG12_5 > 0 Then
            WriteJSON(sec12 & "{")
            WriteJSON("""SecCode"":""PTI_LTCG12_5P"",")
            WriteJSON("""SplRatePercent"":12.5,")
            WriteJSON("""SplRateInc"":" & TAXLTCG12_5 & ",")
            saSplTAX = Val(Format(((TAXLTCG12_5 * 12.5) / 100), "###0"))
            If saSplTAX > saLTCG12_5p Then saSplTAX = saLTCG12_5p
            WriteJSON("""SplRateIncTax"":" & saSplTAX & "")
            WriteJSON("}")
            sec12 = ","
        End If

        If TAXLTCG10 > 0 Then
            WriteJSON(sec12 & "{")
            WriteJSON("""SecCode"":""PTI_LTCG10P112A"",")
            WriteJSON("""SplRatePercent"":10,")
            WriteJSON("""SplRateInc"":" & TAXLTCG10 & ",")
            saSplTAX = Val(Format(((TAXLTCG10 * 10) / 100), "###0"))
            If saSplTAX > saLTCG10p Then saSplTAX = saLTCG10p
            WriteJSON("""SplRateIncTax"":" & saSplTAX & "")
            WriteJSON("}")
            sec12 = ","
        End If

        If TAXLTCG12_5A > 0 Then
            WriteJSON(sec12 & "{")
            WriteJSON("""SecCode"":""PTI_LTCG12_5P112A"",")
            WriteJSON("""SplRatePercent"":12.5,")
            WriteJSON("""SplRateInc"":" & TAXLTCG12_5A & ",")
            saSplTAX = Val(Format(((TAXLTCG12_5A * 12.5) / 100), "###0"))
            If saSplTAX > saLTCG12_5p Then saSplTAX = saLTCG12_5p
            WriteJSON("""SplRateIncTax"":" & saSplTAX & "")
            WriteJSON("}")
            sec12 = ","
        End If

        ' The short-term caps come from SP_STCG1 for the 15 percent row and from SP_STCG2 for the
        ' 20 percent row.
        If TaxSTCG15 > 0 Then
            WriteJSON(sec12 & "{")
            WriteJSON("""SecCode"":""PTI_STCG15P"",")
            WriteJSON("""SplRatePercent"":15,")
            WriteJSON("""SplRateInc"":" & TaxSTCG15 & ",")
            saSplTAX = Val(Format(((TaxSTCG15 * 15) / 100), "###0"))
            If saSplTAX > saSTCG15p Then saSplTAX = saSTCG15p
            WriteJSON("""SplRateIncTax"":" & saSplTAX & "")
            WriteJSON("}")
            sec12 = ","
        End If

        If TAXSTCGto20 > 0 Then
            WriteJSON(sec12 & "{")
            WriteJSON("""SecCode"":""PTI_STCG20P"",")
            WriteJSON("""SplRatePercent"":20,")
            WriteJSON("""SplRateInc"":" & TAXSTCGto20 & ",")
            saSplTAX = Val(Format(((TAXSTCGto20 * 20) / 100), "###0"))
            If saSplTAX > saSTCG20p Then saSplTAX = saSTCG20p
            WriteJSON("""SplRateIncTax"":" & saSplTAX & "")
            WriteJSON("}")
            sec12 = ","
        End If

        ' The 5BBH row uses the GLVDA values rather than efile rows and is written when any of the
        ' three is positive; its tax is rounded to a whole number.
        If GLVDAPTax > 0 Or GLVDACTax > 0 Or GLVDAC > 0 Then
            WriteJSON(sec12 & "{")
            WriteJSON("""SecCode"":""5BBH"",")
            WriteJSON("""SplRatePercent"":30,")
            WriteJSON("""SplRateInc"":" & GLVDAC & ",")
            WriteJSON("""SplRateIncTax"":" & Format(GLVDACTax, "###0") & "")
            WriteJSON("}")
            sec12 = ","
        End If

        ' Closes the array. The totals add GLVDAP, GLVDAC and their taxes to the two accumulators,
        ' which never included them.
        WriteJSON("],")
        WriteJSON("""TotSplRateInc"":" & Val(TotalTaxPayable) + GLVDAP + GLVDAC & ",")
        WriteJSON("""TotSplRateIncTax"":" & Val(TaxPayable) + GLVDAPTax + GLVDACTax & "")
        WriteJSON("},") 'end Sch Schedule SI

        rs1 = Nothing
        rs = Nothing

    End Sub
End Class
