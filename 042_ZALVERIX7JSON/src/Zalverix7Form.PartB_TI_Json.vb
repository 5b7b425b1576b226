' Writes the "PartB_TI" member of a JSON document as a sequence of text fragments passed to
' WriteJSON, so the caller must call it at a point where a key is expected and must write another
' key after it. SchTIJSON gathers amounts from VcCorpusSec11, TotIncFromVC and
' AggregateIncomeUs1112, from efile rows picked by the trimmed Glcode and a type tag, and from a
' zalverix_1 row, all through the shared connection con. Running totals are built up while fields
' are written, and TotalTI, GrossIncome and AggregateIncome are derived from them. Which keys
' appear depends on GLSEC and on the year parsed from the first four characters of GlYear. The
' method also adds to the shared GLTI2018 total and may set RefuseXML.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class Zalverix7Form
    Inherits System.Windows.Forms.Form

#Region "Schema Creattion Starts from Here 01 /03/2016"
    ''' <summary>
    ''' Each recordset uses a client-side cursor, which ADO opens as static, so RecordCount gives
    ''' the real row count and every RecordCount &gt; 0 test below works as a row-exists check.
    ''' </summary>
    Private Sub SchTIJSON()
        ' TotNetIncome starts at zero. It sums the three helper results and the TI additions, and
        ' the deductions total is subtracted from it; GLTI is added later to give TotalTI.
        Dim TotNetIncome As Double
        Dim AggregateIncomeUs11 As Double
        Dim GrossIncome As Double
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient

        Dim rs1 As ADODB.Recordset
        rs1 = New ADODB.Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        Dim rs2 As ADODB.Recordset
        rs2 = New ADODB.Recordset
        rs2.CursorLocation = CursorLocationEnum.adUseClient
        Dim rs3 As ADODB.Recordset
        rs3 = New ADODB.Recordset
        rs3.CursorLocation = CursorLocationEnum.adUseClient
        ' The key and opening brace written here are matched by the closing "}," at the end of the
        ' method.
        WriteJSON("""PartB_TI"":")
        WriteJSON("{")

        ' AggregateIncomeUs11 is reused as a scratch holder for each helper's result, and each
        ' result is added to TotNetIncome as soon as it is written.
        AggregateIncomeUs11 = VcCorpusSec11()

        TotNetIncome = TotNetIncome + AggregateIncomeUs11
        WriteJSON("""VcCorpusSec11"":" & AggregateIncomeUs11 & ",")
        ' The year is Val of the first four characters of GlYear, so "2025-26" gives 2025. For
        ' GLSEC 23CIV or 23CVI in 2025 or later, the whole VoluntaryContributions object is left
        ' out, and TotIncFromVC is neither called nor added.
        If (GLSEC = "23CIV" Or GLSEC = "23CVI") And Val(Mid(GlYear, 1, 4)) >= 2025 Then
        Else
            WriteJSON("""VoluntaryContributions"":")
            WriteJSON("{")
            AggregateIncomeUs11 = TotIncFromVC()
            TotNetIncome = TotNetIncome + AggregateIncomeUs11
            ' The two corpus keys appear only from 2022 onward and only when the VC total is
            ' nonzero. The whole amount goes to CorpusOtherThan80G, and the 80G part is fixed at
            ' zero.
            If Val(Mid(GlYear, 1, 4)) >= 2022 And AggregateIncomeUs11 <> 0 Then WriteJSON("""CorpusDonationUS80G"":0,")
            If Val(Mid(GlYear, 1, 4)) >= 2022 And AggregateIncomeUs11 <> 0 Then WriteJSON("""CorpusOtherThan80G"":" & AggregateIncomeUs11 & ",")
            ' This is the last key of the object, so it has no comma; the "}," on the next line
            ' separates it from what follows.
            WriteJSON("""TotIncFromVC"":" & AggregateIncomeUs11 & "")
            WriteJSON("},")
        End If

        AggregateIncomeUs11 = AggregateIncomeUs1112()
        TotNetIncome = TotNetIncome + AggregateIncomeUs11
        WriteJSON("""AggregateIncomeUs1112"":" & AggregateIncomeUs11 & ",")
        WriteJSON("""TIDeductions"":")
        WriteJSON("{")

        ' Glcode is trimmed and its single quotes are doubled so it fits inside the SQL string
        ' literal, and every query in this method builds it the same way. The T_F_1 row supplies
        ' the deduction amounts.
        rs2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs2.RecordCount > 0 Then
            ' When a T_F_2014_1 row exists as well, its txt1, txt2 and txt4 give the applied
            ' amounts. Otherwise only AmtAppliedtForCharitablePurpose is written, taken from T_F_1
            ' txt1.
            rs3.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_2014_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs3.RecordCount > 0 Then
                rs3.MoveFirst()
                WriteJSON("""AmtAppliedtForCharitablePurpose"":" & Val(rs3.Fields("txt1").Value & "") & ",")
                WriteJSON("""AmtAppliedForRelegiousPurposeUs111A"":" & Val(rs3.Fields("txt2").Value & "") & ",")
                WriteJSON("""AmtAppForCharitablePurposeRepayment"":" & Val(rs3.Fields("txt4").Value & "") & ",")
                ' The due-date flag is written only when T_F_1 txt2, the deemed amount written
                ' below, is positive. The flag is "Y" for any nonzero T_F_2014_1 txt3 and "N"
                ' otherwise.
                If Val(rs2.Fields("txt2").Value & "") > 0 Then
                    WriteJSON("""ExercisedBfDueDateFlag"":""" & IIf(Val(rs3.Fields("txt3").Value & "") = 0, "N", "Y") & """" & ",")

                    ' DateOfFurnishing needs a year of 2018 or later, a "Y" flag and a non-empty
                    ' txt5, which is formatted through MdaDate.
                    If Val(Mid(GlYear, 1, 4)) >= 2018 And IIf(Val(rs3.Fields("txt3").Value & "") = 0, "N", "Y") = "Y" And rs3.Fields("txt5").Value & "" <> "" Then
                        WriteJSON("""DateOfFurnishing"":""" & MdaDate(rs3.Fields("txt5").Value & "") & """" & ",")

                    End If
                End If
            Else
                WriteJSON("""AmtAppliedtForCharitablePurpose"":" & Val(rs2.Fields("txt1").Value & "") & ",")
            End If
            rs3.Close()
            WriteJSON("""AmtDeemedForCharitable"":" & Val(rs2.Fields("txt2").Value & "") & ",")
            WriteJSON("""AmtAccumulatedForCharitable"":" & Val(rs2.Fields("txt3").Value & "") & ",")
            WriteJSON("""AmtFulfilledUs11_2"":" & Val(rs2.Fields("num3").Value & "") & ",")
            WriteJSON("""AmtForCharitableUs111"":" & Val(rs2.Fields("num1").Value & "") & ",")
            ' TotalDeductions is T_F_1 txt1 + txt2 + txt3 + num1 + num3, so 100+50+0+20+30 gives
            ' 200. The same sum is subtracted from TotNetIncome on the next line.
            WriteJSON("""TotalDeductions"":" & Val(rs2.Fields("txt1").Value & "") + Val(rs2.Fields("txt2").Value & "") + Val(rs2.Fields("txt3").Value & "") + Val(rs2.Fields("num1").Value & "") + Val(rs2.Fields("num3").Value & "") & "")
            TotNetIncome = TotNetIncome - (Val(rs2.Fields("txt1").Value & "") + Val(rs2.Fields("txt2").Value & "") + Val(rs2.Fields("txt3").Value & "") + Val(rs2.Fields("num1").Value & "") + Val(rs2.Fields("num3").Value & ""))
        Else
            ' With no T_F_1 row, every deduction key is written as zero and TotNetIncome is left
            ' unchanged.
            WriteJSON("""AmtAppliedtForCharitablePurpose"":0,")
            WriteJSON("""AmtAppliedForRelegiousPurposeUs111A"":0,")
            WriteJSON("""AmtAppForCharitablePurposeRepayment"":0,")
            WriteJSON("""AmtDeemedForCharitable"":0,")
            WriteJSON("""AmtAccumulatedForCharitable"":0,")
            WriteJSON("""AmtFulfilledUs11_2"":0,")
            WriteJSON("""AmtForCharitableUs111"":0,")
            WriteJSON("""TotalDeductions"":0")
        End If
        rs2.Close()
        WriteJSON("},")

        ' TotalIncChageble collects the additions from the COR12, T_F_2 and T_F_3 rows.
        Dim TotalIncChageble As Double = 0.0

        'Table TI Additions Begin

        WriteJSON("""TIAdditions"":")
        WriteJSON("{")
        ' COR12 txt1 counts toward the additions total but gets no key of its own. Any positive
        ' value sets the shared RefuseXML flag.
        rs2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='COR12'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs2.RecordCount > 0 Then
            TotalIncChageble = TotalIncChageble + Val(rs2.Fields("txt1").Value & "")
            If Val(rs2.Fields("txt1").Value & "") > 0 Then
                RefuseXML = True
            End If
        End If
        rs2.Close()
        ' T_F_2 num3 is added to the total here but is written separately below as OtherThanAD.
        rs2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs2.RecordCount > 0 Then
            WriteJSON("""IncChargeableUs11_1B"":" & Val(rs2.Fields("num1").Value & "") & ",")
            WriteJSON("""IncChargeableUs11_3"":" & Val(rs2.Fields("num2").Value & "") & ",")
            TotalIncChageble = TotalIncChageble + Val(rs2.Fields("num1").Value & "") + Val(rs2.Fields("num2").Value & "") + Val(rs2.Fields("num3").Value & "")
        Else
            WriteJSON("""IncChargeableUs11_1B"":0,")
            WriteJSON("""IncChargeableUs11_3"":0,")
        End If
        rs2.Close()

        Dim num3 As Double = 0.0
        ' T_F_2 is opened again only to read num3, which stays zero when no row exists.
        rs2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs2.RecordCount > 0 Then
            rs2.MoveFirst()
            num3 = Val(rs2.Fields("num3").Value & "")
        End If
        rs2.Close()
        WriteJSON("""ExemptionUs11_13Dtl"":")
        WriteJSON("{")
        ' AnonymousDonationVC is always written as zero.
        WriteJSON("""AnonymousDonationVC"":0")
        WriteJSON("," & """OtherThanAD"":" & num3 & "")
        WriteJSON("},")

        rs2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs2.RecordCount > 0 Then
            WriteJSON("""IncChargeableUs12_2"":" & Val(rs2.Fields("txt1").Value & "") & ",")
            TotalIncChageble = TotalIncChageble + Val(rs2.Fields("txt1").Value & "")
        Else
            WriteJSON("""IncChargeableUs12_2"":0,")
        End If
        rs2.Close()
        ' GLTI2018 is a shared accumulator that receives this call's additions total, so each call
        ' adds to it again.
        GLTI2018 = GLTI2018 + TotalIncChageble

        ' These two disallowance keys are fixed at zero and are not part of TotalAdditions.
        WriteJSON("""AmtDsllwblUs111RWS40AIA"":0,")
        WriteJSON("""AmtDsllwblUs111RWS40A3"":0,")
        WriteJSON("""TotalAdditions"":" & TotalIncChageble & "")

        WriteJSON("},")
        ' The additions raise TotNetIncome after they have been written.
        TotNetIncome = TotNetIncome + TotalIncChageble
        Dim GLTI As Double = 0.0

        'Table TI Additions End

        rs2.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SEC(11)4'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' When a SEC(11)4 row exists, IncChargeableUs11_4 is fig_3i minus txt1 when txt1 is
        ' positive, so 500 and 120 give 380; a zero or negative txt1 subtracts nothing. GLTI keeps
        ' the same figure for TotalTI.
        If rs2.RecordCount > 0 Then
            WriteJSON("""IncChargeableUs11_4"":" & (Val(rs1.Fields("fig_3i").Value & "") - IIf(Val(rs2.Fields("txt1").Value & "") > 0, Val(rs2.Fields("txt1").Value & ""), 0)) & ",")
            GLTI = Val(rs1.Fields("fig_3i").Value & "") - IIf(Val(rs2.Fields("txt1").Value & "") > 0, Val(rs2.Fields("txt1").Value & ""), 0)

        Else
            WriteJSON("""IncChargeableUs11_4"":0,")
        End If
        rs2.Close()

        ' TotalTI is floored at zero, so a sum of -300 writes 0. GrossIncome starts from that
        ' floored value.
        If TotNetIncome + GLTI > 0 Then
            WriteJSON("""TotalTI"":" & TotNetIncome + GLTI & ",")
            GrossIncome = TotNetIncome + GLTI
        Else
            WriteJSON("""TotalTI"":0,")
            GrossIncome = 0
        End If

        ' In the T_F_2014 row, txt7 picks the exemption key for the txt2 amount and txt8 picks the
        ' detail key for the txt3 amount.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'T_F_2014'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            If rs.Fields("txt7").Value & "" <> "" Then
                ' Before 2022, each case also writes TotExemptionUs10_21to29. The 10(23C)(iv), (v)
                ' and (vi) cases write that total as zero and put txt2 under
                ' ExemptionOtherthenUs10. Unmatched codes use the same key as 10(23C(iva)).
                Select Case rs.Fields("txt7").Value & ""
                    Case "10(21)"
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""TotExemptionUs10_21to29"":" & Val(rs.Fields("txt2").Value & "") & ",")
                        WriteJSON("""ExemptionUs1021"":" & Val(rs.Fields("txt2").Value & "") & ",")
                    Case "10(22B)"
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""TotExemptionUs10_21to29"":" & Val(rs.Fields("txt2").Value & "") & ",")
                        WriteJSON("""ExemptionUs10_22B"":" & Val(rs.Fields("txt2").Value & "") & ",")
                    Case "10(23A)"
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""TotExemptionUs10_21to29"":" & Val(rs.Fields("txt2").Value & "") & ",")
                        WriteJSON("""ExemptionUs10_23A"":" & Val(rs.Fields("txt2").Value & "") & ",")
                    Case "10(23B)"
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""TotExemptionUs10_21to29"":" & Val(rs.Fields("txt2").Value & "") & ",")
                        WriteJSON("""ExemptionUs10_23B"":" & Val(rs.Fields("txt2").Value & "") & ",")
                    Case "10(23C)(iv)"
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""TotExemptionUs10_21to29"":0,")
                        WriteJSON("""ExemptionOtherthenUs10"":" & Val(rs.Fields("txt2").Value & "") & ",")
                    Case "10(23C)(v)"
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""TotExemptionUs10_21to29"":0,")
                        WriteJSON("""ExemptionOtherthenUs10"":" & Val(rs.Fields("txt2").Value & "") & ",")
                    Case "10(23C)(vi)"
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""TotExemptionUs10_21to29"":0,")
                        WriteJSON("""ExemptionOtherthenUs10"":" & Val(rs.Fields("txt2").Value & "") & ",")
                    Case "10(23C(iva))"
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""TotExemptionUs10_21to29"":" & Val(rs.Fields("txt2").Value & "") & ",")
                        WriteJSON("""ExemptionUs10_23Cvia"":" & Val(rs.Fields("txt2").Value & "") & ",")
                    Case Else
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""TotExemptionUs10_21to29"":" & Val(rs.Fields("txt2").Value & "") & ",")
                        WriteJSON("""ExemptionUs10_23Cvia"":" & Val(rs.Fields("txt2").Value & "") & ",")
                End Select

            Else
                ' An empty txt7 writes only the total key with txt2, whatever the year.
                WriteJSON("""TotExemptionUs10_21to29"":" & Val(rs.Fields("txt2").Value & "") & ",")
            End If

            ' TotExemptionUs10_23Cto10_47 is left out only when the year is exactly 2022.
            If Not (Val(Mid(GlYear, 1, 4)) = 2022) Then WriteJSON("""TotExemptionUs10_23Cto10_47"":" & Val(rs.Fields("txt3").Value & "") & ",")

            ' Codes in txt8 that match no case write no detail key. The 10(23C)(iiiab) key appears
            ' only before 2022, and the 10(23C)(iiiad) key is skipped only in 2022.
            If rs.Fields("txt8").Value & "" <> "" Then
                Select Case rs.Fields("txt8").Value & ""
                    Case "10(23C)(iiiab)"
                        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""ExemptionUs10_23Ciiiab"":" & Val(rs.Fields("txt3").Value & "") & ",")
                    Case "10(23C)(iiiac)"
                        WriteJSON("""ExemptionUs10_23Ciiiac"":" & Val(rs.Fields("txt3").Value & "") & ",")
                    Case "10(23C)(iiiad)"
                        If Not (Val(Mid(GlYear, 1, 4)) = 2022) Then WriteJSON("""ExemptionUs10_23Ciiiad"":" & Val(rs.Fields("txt3").Value & "") & ",")
                    Case "10(23C)(iiiae)"
                        WriteJSON("""ExemptionUs10_23Ciiiae"":" & Val(rs.Fields("txt3").Value & "") & ",")
                    Case "10(23D)"
                        WriteJSON("""ExemptionUs10_23CD"":" & Val(rs.Fields("txt3").Value & "") & ",")
                    Case "10(23DA)"
                        WriteJSON("""ExemptionUs10_23CDA"":" & Val(rs.Fields("txt3").Value & "") & ",")
                    Case "10(23FB)"
                        WriteJSON("""ExemptionUs10_23CFB"":" & Val(rs.Fields("txt3").Value & "") & ",")
                    Case "10(24)"
                        WriteJSON("""ExemptionUs10_24"":" & Val(rs.Fields("txt3").Value & "") & ",")
                    Case "10(46)"
                        WriteJSON("""ExemptionUs10_46"":" & Val(rs.Fields("txt3").Value & "") & ",")
                    Case "10(47)"
                        WriteJSON("""ExemptionUs10_47"":" & Val(rs.Fields("txt3").Value & "") & ",")
                End Select
            End If
        Else
            ' With no T_F_2014 row, both exemption totals are written as zero for any year.
            WriteJSON("""TotExemptionUs10_21to29"":0,")
            WriteJSON("""TotExemptionUs10_23Cto10_47"":0,")
        End If
        rs.Close()


        ' ExemptionUs13_B is written only before 2022.
        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""ExemptionUs13_B"":0,")
        ' Every capital gain figure is fixed at zero. From 2022 extra rate buckets appear,
        ' ShortTerm20Per and LongTerm12_5Per are added from 2025, and TotalCapGains is added from
        ' 2023.
        WriteJSON("""CapGain"":")
        WriteJSON("{")
        WriteJSON("""ShortTerm"":")
        WriteJSON("{")
        If Val(Mid(GlYear, 1, 4)) >= 2022 Then
            WriteJSON("""ShortTerm15Per"":0,")
            If Val(Mid(GlYear, 1, 4)) >= 2025 Then
                WriteJSON("""ShortTerm20Per"":0,")
            End If
            WriteJSON("""ShortTerm30Per"":0,")
            WriteJSON("""ShortTermAppRate"":0,")
            WriteJSON("""ShortTermSplRateDTAA"":0,")
            WriteJSON("""TotalShortTerm"":0")
        End If
        WriteJSON("""TotalShortTerm"":0")
        WriteJSON("},")
        WriteJSON("""LongTerm"":")
        WriteJSON("{")
        If Val(Mid(GlYear, 1, 4)) >= 2022 Then
            WriteJSON("""LongTerm10Per"":0,")
            If Val(Mid(GlYear, 1, 4)) >= 2025 Then WriteJSON("""LongTerm12_5Per"":0,")
            WriteJSON("""LongTerm20Per"":0,")
            WriteJSON("""LongTermSplRateDTAA"":0")
        End If
        WriteJSON("""TotalLongTerm"":0")
        WriteJSON("}")
        If Val(Mid(GlYear, 1, 4)) >= 2023 Then WriteJSON(",""TotalCapGains"":0")
        WriteJSON("},")

        ' TotalIncomeOthSrc is used only for AggregateIncome.
        Dim TotalIncomeOthSrc As Double = 0.0

        ' zalverix_1 is looked up by client code, and only the first row is read.
        rs1.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' When the zalverix_1 row exists, fig_hp, fig_3i and fig_other fill the house-property,
        ' business and other-source keys.
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            WriteJSON("""IncomeFromHP"":" & Val(rs1.Fields("fig_hp").Value & "") & ",")
            WriteJSON("""ProfBusGain"":")
            WriteJSON("{")
            WriteJSON("""ProfGainNoSpecBus"":" & Val(rs1.Fields("fig_3i").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""IncFromOS"":")
            WriteJSON("{")
            WriteJSON("""TotIncFromOS"":" & Val(rs1.Fields("fig_other").Value & "") & "")
            WriteJSON("},")
            ' TotIncNotPart7And11Abv is fig_3i + fig_total_cap + fig_s_cap3 + fig_other, without
            ' fig_hp, so 1000+200+50+300 gives 1550. The same sum is added to GrossIncome.
            WriteJSON("""TotIncNotPart7And11Abv"":" & Val(rs1.Fields("fig_3i").Value & "") + Val(rs1.Fields("fig_total_cap").Value & "") + Val(rs1.Fields("fig_s_cap3").Value & "") + Val(rs1.Fields("fig_other").Value & "") & ",")
            GrossIncome = GrossIncome + Val(rs1.Fields("fig_3i").Value & "") + Val(rs1.Fields("fig_total_cap").Value & "") + Val(rs1.Fields("fig_s_cap3").Value & "") + Val(rs1.Fields("fig_other").Value & "")
            ' From 2022 onward only IncChargeableTaxSplRates carries fig_fbt_payable; the older
            ' key name and the agriculture key are written only before 2022.
            If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""IncChargeTaxSplRate111A112"":" & Val(rs1.Fields("fig_fbt_payable").Value & "") & ",")
            WriteJSON("""IncChargeableTaxSplRates"":" & Val(rs1.Fields("fig_fbt_payable").Value & "") & ",")
            If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""NetAgricultureIncomeOrOtherIncomeForRate"":" & Val(rs1.Fields("fig_agri").Value & "") & ",")
            ' TotalIncomeOthSrc is fig_agri minus fig_fbt_payable, so fig_agri 400 and
            ' fig_fbt_payable 150 give 250.
            TotalIncomeOthSrc = (((Val(rs1.Fields("fig_fbt_payable").Value & "") * (-1))) + Val(rs1.Fields("fig_agri").Value & ""))

        Else
            ' With no zalverix_1 row, every income key is written as zero, including the keys that
            ' are otherwise limited to years before 2022. GrossIncome stays at the floored
            ' TotalTI.
            WriteJSON("""IncomeFromHP"":0,")
            WriteJSON("""ProfBusGain"":")
            WriteJSON("{")
            WriteJSON("""ProfGainNoSpecBus"":0")
            WriteJSON("},")
            WriteJSON("""IncFromOS"":")
            WriteJSON("{")
            WriteJSON("""TotIncFromOS"":0,")
            WriteJSON("},")
            WriteJSON("""TotIncNotPart7And11Abv"":0,")
            WriteJSON("""IncChargeTaxSplRate111A112"":0,")
            WriteJSON("""IncChargeableTaxSplRates"":0,")
            WriteJSON("""NetAgricultureIncomeOrOtherIncomeForRate"":0,")
        End If
        rs1.Close()
        ' GrossIncome is written as is. CurrentYearLoss is fixed at zero, so TotalIncome repeats
        ' GrossIncome.
        WriteJSON("""GrossIncome"":" & GrossIncome & ",")
        WriteJSON("""CurrentYearLoss"":0,")
        If Val(Mid(GlYear, 1, 4)) < 2022 Then WriteJSON("""GrossTotalIncome"":" & (GrossIncome) & ",")
        WriteJSON("""TotalIncome"":" & (GrossIncome) & ",")
        ' AggregateIncome is written only before 2023 and is GrossIncome plus TotalIncomeOthSrc,
        ' so 1550 and 250 give 1800.
        If Val(Mid(GlYear, 1, 4)) < 2023 Then WriteJSON("""AggregateIncome"":" & (GrossIncome + TotalIncomeOthSrc) & ",")
        rs2.Open("Select num1,num2,num3 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='ANNDON'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs2.RecordCount > 0 Then
            ' DonationsUs115BBC is ANNDON num1 minus num2, and it is zero when no ANNDON row
            ' exists.
            WriteJSON("""DonationsUs115BBC"":" & Val(rs2.Fields("num1").Value & "") - Val(rs2.Fields("num2").Value & "") & ",")
        Else
            WriteJSON("""DonationsUs115BBC"":0,")
        End If
        rs2.Close()
        rs2.Open("Select num3 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs2.RecordCount > 0 Then
            ' IncChrgbleMaxMarginalRates is the last key of PartB_TI, so it has no comma. It holds
            ' T_F_3 num3, while T_F_3 txt1 was used above for IncChargeableUs12_2.
            WriteJSON("""IncChrgbleMaxMarginalRates"":" & Val(rs2.Fields("num3").Value & "") & "")
        Else
            WriteJSON("""IncChrgbleMaxMarginalRates"":0")
        End If
        rs2.Close()
        ' This closes PartB_TI with a trailing comma, so the caller's next output must be another
        ' key of the enclosing object.
        WriteJSON("},")

    End Sub

#End Region
End Class
