' Writes two JSON fragments through WriteJSON, both read over the shared connection con and
' filtered on the trimmed Glcode with single quotes doubled. DPMJSON groups 'Machinery & Plant'
' rows of ret_fassets by depreciation rate and writes one summed object per rate. FillOIJSON
' builds PARTA_OI row by row from ret_taxauditnew, where each row carries its own key, value and
' punctuation. Each method writes nothing when it finds no rows. Otherwise it ends with "}," so
' the caller must write another member after it.
Imports ADODB
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    Private Sub DPMJSON()

        Dim rsSchDPM As New ADODB.Recordset
        rsSchDPM.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsSchDPMFields As New ADODB.Recordset
        rsSchDPMFields.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsDPMBlockCheck As New ADODB.Recordset
        rsDPMBlockCheck.CursorLocation = CursorLocationEnum.adUseClient

        ' This query only checks that matching rows exist. With none, the sub exits before writing
        ' anything, so no ScheduleDPM key appears.
        rsSchDPM.Open("select * from ret_fassets where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and ret_fassets.desc='Machinery & Plant'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rsSchDPM.RecordCount = 0 Then
            rsSchDPM.Close()
            Exit Sub
        Else
            rsSchDPM.Close()
            ' d visits 15, 30, 40 and 45 in turn via the Select Case at the loop end. Any other
            ' value leaves the loop.
            Dim d As Double = 15

            WriteJSON("""ScheduleDPM"":")
            WriteJSON("{")
            WriteJSON("""PlantMachinery"":")
            WriteJSON("{")
            ' var is the separator written before each rate key. It is empty for the first rate
            ' written and "," after that, so skipped rates leave no stray commas.
            Dim var = ""
            Do While d <= 45
                ' SUM over no rows yields Null. Each Val(field & "") read below turns that into 0.
                rsSchDPMFields.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(d) & " and code = '" & Replace(Trim$(Glcode), "'", "''") & "' and ret_fassets.desc='Machinery & Plant'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                ' Only this recordset decides whether a rate is written. Its first row's f_block
                ' also chooses how CapGainUs50 is computed.
                rsDPMBlockCheck.Open("select f_block from ret_fassets where f_deprate=" & Val(d) & " and code = '" & Replace(Trim$(Glcode), "'", "''") & "' and ret_fassets.desc='Machinery & Plant'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

                If rsDPMBlockCheck.RecordCount > 0 Then
                    WriteJSON(var & """Rate" & d & """:")
                    WriteJSON("{")
                    WriteJSON("""DepreciationDetail"":")
                    WriteJSON("{")
                    WriteJSON("""WDVFirstDay""" & ":" & Val(rsSchDPMFields("opBal").Value & "") & ",")

                    ' GlYear's first four characters are read as a number. AdjustedWDVFirstDay is
                    ' written only when that is below 2021 and the rate is not 45.
                    If Val(Mid$(GlYear, 1, 4)) < 2021 Then
                        If Not d = 45 Then
                            WriteJSON("""AdjustedWDVFirstDay""" & ":" & Val(rsSchDPMFields("opBal").Value & "") & ",")
                        End If
                    End If

                    'APRIL2022
                    If d = 45 And Val(Mid$(GlYear, 1, 4)) >= 2022 Then

                    Else
                        ' From 2022 on, the 45 rate omits this key and the half-period keys below.
                        WriteJSON("""AdditionsGrThan180Days""" & ":" & Val(rsSchDPMFields("pur1").Value & "") & ",")
                    End If

                    WriteJSON("""RealizationTotalPeriod""" & ":" & Val(rsSchDPMFields("sales1").Value & "") & ",")

                    ' opbal + pur1 - sales1, floored at 0. For example, 100 + 20 - 150 = -30
                    ' writes 0.
                    WriteJSON("""FullRateDeprAmt""" & ":" & IIf(Val(rsSchDPMFields("opbal").Value & "") + Val(rsSchDPMFields("pur1").Value & "") - Val(rsSchDPMFields("sales1").Value & "") < 0, 0, Val(rsSchDPMFields("opbal").Value & "") + Val(rsSchDPMFields("pur1").Value & "") - Val(rsSchDPMFields("sales1").Value & "")) & ",")

                    If d = 45 And Val(Mid$(GlYear, 1, 4)) >= 2022 Then

                    Else
                        WriteJSON("""AdditionsLessThan180Days""" & ":" & Val(rsSchDPMFields("pur2").Value & "") & ",")

                        ' Used when the full-rate base is negative but pur2 - sales2 is positive.
                        ' For example, a base of -30 with pur2 50 and sales2 10 gives -30 + 40 =
                        ' 10, and 10 is written.
                        If Val(rsSchDPMFields("opbal").Value & "") + Val(rsSchDPMFields("pur1").Value & "") - Val(rsSchDPMFields("sales1").Value & "") < 0 And Val(rsSchDPMFields("pur2").Value & "") - Val(rsSchDPMFields("sales2").Value & "") > 0 Then
                            If Val(rsSchDPMFields("opbal").Value & "") + Val(rsSchDPMFields("pur1").Value & "") - Val(rsSchDPMFields("sales1").Value & "") + (Val(rsSchDPMFields("pur2").Value & "") - Val(rsSchDPMFields("sales2").Value & "")) > 0 Then
                                WriteJSON("""HalfRateDeprAmt""" & ":" & (Val(rsSchDPMFields("opbal").Value & "") + Val(rsSchDPMFields("pur1").Value & "") - Val(rsSchDPMFields("sales1").Value & "") + (Val(rsSchDPMFields("pur2").Value & "") - Val(rsSchDPMFields("sales2").Value & ""))) & ",")
                            Else
                                WriteJSON("""HalfRateDeprAmt""" & ":" & IIf(Val(rsSchDPMFields("pur2").Value & "") - Val(rsSchDPMFields("sales2").Value & "") < 0, 0, Val(rsSchDPMFields("pur2").Value & "") - Val(rsSchDPMFields("sales2").Value & "")) & ",")
                            End If
                        Else
                            ' The net second-period additions, floored at 0.
                            WriteJSON("""HalfRateDeprAmt""" & ":" & IIf(Val(rsSchDPMFields("pur2").Value & "") - Val(rsSchDPMFields("sales2").Value & "") < 0, 0, Val(rsSchDPMFields("pur2").Value & "") - Val(rsSchDPMFields("sales2").Value & "")) & ",")
                        End If

                        WriteJSON("""RealizationPeriodDuringYear""" & ":" & Val(rsSchDPMFields("sales2").Value & "") & ",")
                    End If

                    WriteJSON("""DepreciationAtFullRate""" & ":" & Val(rsSchDPMFields("dep1").Value & "") & ",")
                    'APRIL2022
                    If d = 45 And Val(Mid$(GlYear, 1, 4)) >= 2022 Then

                    Else
                        WriteJSON("""DepreciationAtHalfRate""" & ":" & Val(rsSchDPMFields("dep2").Value & "") & ",")
                        WriteJSON("""AddlnDeprOnGT180DayAdditions""" & ":" & Val(rsSchDPMFields("add1").Value & "") & ",")
                        WriteJSON("""AddlnDeprOnLessThan180DayAdditions""" & ":" & Val(rsSchDPMFields("add2").Value & "") & ",")
                    End If
                    WriteJSON("""TotalDepreciation""" & ":" & Val(rsSchDPMFields("dep").Value & "") & ",")
                    ' DepDisAllowUs38_2 and ProportionateAggDepreciation are always literal 0.
                    ' NetAggregateDepreciation repeats the summed dep.
                    WriteJSON("""DepDisAllowUs38_2""" & ":" & "0" & ",")
                    WriteJSON("""NetAggregateDepreciation""" & ":" & Val(rsSchDPMFields("dep").Value & "") & ",")
                    WriteJSON("""ProportionateAggDepreciation""" & ":" & "0" & ",")
                    WriteJSON("""ExpdrOnTrforSaleAsset""" & ":" & Val(rsSchDPMFields("exps").Value & "") & ",")

                    ' When f_block is true, the gain is total sales minus opbal, both purchase
                    ' sums and exps, with no floor, so it can be negative. For example, 500 - 300
                    ' - 100 - 20 = 80.
                    If rsDPMBlockCheck("f_block").Value = True Then
                        WriteJSON("""CapGainUs50""" & ":" & Val(rsSchDPMFields("sales1").Value & "") + Val(rsSchDPMFields("sales2").Value & "") - Val(rsSchDPMFields("opbal").Value & "") - Val(rsSchDPMFields("pur1").Value & "") - Val(rsSchDPMFields("pur2").Value & "") - Val(rsSchDPMFields("exps").Value & "") & ",")
                    Else
                        WriteJSON("""CapGainUs50""" & ":" & "0" & ",")
                    End If

                    ' The last member of DepreciationDetail, so no trailing comma.
                    WriteJSON("""WDVLastDay""" & ":" & Val(rsSchDPMFields("clbal").Value & "") & "")

                    WriteJSON("}")
                    WriteJSON("}")

                    var = ","
                End If
                ' Both recordsets are closed on every pass so the same objects can be reopened for
                ' the next rate.
                rsDPMBlockCheck.Close()
                rsSchDPMFields.Close()
                Select Case d
                    Case 15
                        d = 30
                    Case 30
                        d = 40
                    Case 40
                        d = 45
                    Case Else
                        Exit Do
                End Select
            Loop
            rsSchDPM = Nothing
            WriteJSON("}")
            ' Closes PlantMachinery, then ScheduleDPM with a trailing comma.
            WriteJSON("},")

        End If

    End Sub


    ''' <summary>
    ''' Each OI_6 row, in pslno order, describes one member. J_Field is the key, J_Brac the text
    ''' after the colon, J_val_Text the value kind, figure the value and J_comma the text after it,
    ''' so the nesting comes entirely from table data.
    ''' </summary>
    Private Sub FillOIJSON()
        Dim rsOIDB As New ADODB.Recordset
        rsOIDB.CursorLocation = CursorLocationEnum.adUseClient
        rsOIDB.Open("select * from ret_taxauditnew where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and d_type = 'OI_6' order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)


        Dim OI2Brs As String
        If rsOIDB.RecordCount > 0 Then
            rsOIDB.MoveFirst()
            WriteJSON("""PARTA_OI"":")
            WriteJSON("{")
            Do While Not rsOIDB.EOF

                ' These two keys open an extra wrapper object before the row's own member. Nothing
                ' here writes the matching "}", so the braces balance only through J_Brac or
                ' J_comma text in later rows.
                If rsOIDB.Fields("J_Field").Value.ToString = "TaxDutyCesAmt" Then
                    WriteJSON("""AmtUs43B"":")
                    WriteJSON("{")
                ElseIf rsOIDB.Fields("J_Field").Value.ToString = "UnionExciseDuty" Then
                    WriteJSON("""ExciseCustomsVAT"":")
                    WriteJSON("{")
                End If

                ' Rows with an empty J_Field write nothing, not even their J_comma.
                If rsOIDB.Fields("J_Field").Value.ToString = "" Then

                Else
                    ' "V" values pass through Val, so non-numeric text becomes 0; "T" values are
                    ' written quoted and escaped.
                    OI2Brs = IIf(rsOIDB.Fields("J_val_Text").Value.ToString = "V", Val(rsOIDB.Fields("figure").Value.ToString), JsonText(rsOIDB.Fields("figure").Value))
                    ' V and T rows write a value, with quotes only for T. For example, a V row
                    ' with figure "12a" writes 12.
                    If rsOIDB.Fields("J_val_Text").Value.ToString = "V" Or rsOIDB.Fields("J_val_Text").Value.ToString = "T" Then
                        WriteJSON("""" & rsOIDB.Fields("J_Field").Value.ToString & """" & ":" & rsOIDB.Fields("J_Brac").Value.ToString & "" _
                                  & IIf(rsOIDB.Fields("J_val_Text").Value.ToString = "T", """", "") & "" _
                                  & OI2Brs & "" _
                                  & "" _
                                  & IIf(rsOIDB.Fields("J_val_Text").Value.ToString = "T", """", "") & "" _
                                  & rsOIDB.Fields("J_comma").Value.ToString & "" _
                                  & "")
                    Else
                        WriteJSON("""" & rsOIDB.Fields("J_Field").Value.ToString & """" & ":" & rsOIDB.Fields("J_Brac").Value.ToString & "" _
                                  & rsOIDB.Fields("J_comma").Value.ToString & "" _
                                  & "")
                    End If
                End If
                rsOIDB.MoveNext()
            Loop
            ' Always appended as the last member with the fixed value "N". The object then closes
            ' with a trailing comma.
            WriteJSON("""ScheduleTPSAFlg""" & ":" & """N""")
            WriteJSON("},")
        End If

        ' The recordset is closed whether or not any rows were found.
        rsOIDB.Close()
        rsOIDB = Nothing
    End Sub


End Class
