' Builds the "PartA_GEN2" JSON object for the current Glcode by streaming text fragments through
' WriteJSON in a fixed order, so key order, nesting and every comma depend on the order of the
' steps below. Flag values come from ret_1 and ret_PGBP, audit details from efile rows of several
' types, and partner and business lists from ret_DEP1. rsAudDeta is reused for one query after
' another and must be closed before each reopen; rsFigCount serves as a scratch recordset for
' lookups nested inside other reads. The object ends with "}," so the caller's next section can
' follow directly.
Partial Public Class frmZALVERIX5
    Inherits Form

    Private Sub FillGen2()
        Dim clsMain As New clsMain

        Dim rsAudDeta As New ADODB.Recordset
        ' Client-side cursors with static opens give RecordCount an exact value, and every
        ' "RecordCount > 0" test below relies on that to detect an empty result.
        rsAudDeta.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rsPartnerMemberInfo As New ADODB.Recordset
        rsPartnerMemberInfo.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rsFigCount As New ADODB.Recordset
        rsFigCount.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rsMainBusiness As New ADODB.Recordset
        rsMainBusiness.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim tAudFlg As String
        Dim CardinalBII As String
        Dim tAud92Flg As String
        Dim tAudOthFlg As String

        ' Only the key and the opening brace go out here; the closing "}," is written at the very
        ' end, after all nested sections.
        WriteJSON("""PartA_GEN2"":")
        WriteJSON("{")

        ' Each single quote in Glcode is doubled so the code stays inside the SQL string literal,
        ' e.g. O'X becomes O''X; every query in this method builds its key this way.
        rsAudDeta.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsAudDeta.RecordCount > 0 Then
            ' Appending "" turns a Null field into an empty string, so Val yields 0 and the flag
            ' becomes "N" instead of raising an error.
            WriteJSON("""LiableSec44AAflg"":""" & IIf(Val(rsAudDeta.Fields("Q_44AA").Value & "") = 1, "Y", "N") & """" & ",")
        Else
            WriteJSON("""LiableSec44AAflg"":""N"",")
        End If
        rsAudDeta.Close()

        ' These defaults hold when ret_PGBP has no row for the code; then IncDclrdUs and
        ' TotalSalesExcOneCr are both written as "N".
        tAudFlg = "N"
        CardinalBII = "N"
        tAud92Flg = "Y"

        tAudOthFlg = "Y"

        rsAudDeta.Open("select * from ret_PGBP where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsAudDeta.RecordCount > 0 Then
            ' The three FIG_253x figures are compared with FIG_A37; for example 100 + 50 + 0
            ' against 150 matches, so IncDclrdUs becomes "Y" and the efile lookup is skipped.
            If (Val(rsAudDeta.Fields("FIG_2535").Value & "") + Val(rsAudDeta.Fields("FIG_2536").Value & "") + Val(rsAudDeta.Fields("FIG_2537").Value & "")) <> Val(rsAudDeta.Fields("FIG_A37").Value & "") Then
                tAudFlg = "N"
                rsAudDeta.Close()
                ' rsAudDeta is closed and reopened on efile inside the branch; the Close after the
                ' If block then closes whichever query is open at that point.
                rsAudDeta.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type = 'R44AB_2020'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsAudDeta.RecordCount > 0 Then
                    CardinalBII = rsAudDeta.Fields("txt1").Value & ""
                    ' txt1 is copied to CardinalBII as stored, so any value other than "Y" still
                    ' reaches TotalSalesExcOneCr, but only "Y" lets txt2 and txt3 override the "Y"
                    ' defaults for the two agreement flags.
                    If (rsAudDeta.Fields("txt1").Value & "") = "Y" Then
                        tAud92Flg = "Y"
                        tAudOthFlg = "Y"
                        If (rsAudDeta.Fields("txt2").Value & "") <> "" Then
                            tAud92Flg = (rsAudDeta.Fields("txt2").Value & "")
                        End If
                        If (rsAudDeta.Fields("txt3").Value & "") <> "" Then
                            tAudOthFlg = (rsAudDeta.Fields("txt3").Value & "")
                        End If
                    End If
                End If
            Else
                tAudFlg = "Y"
            End If
        End If
        rsAudDeta.Close()

        WriteJSON("""IncDclrdUs"":""" & tAudFlg & """,")
        WriteJSON("""TotalSalesExcOneCr"":""" & CardinalBII & """,")

        ' Both agreement flags are emitted only when TotalSalesExcOneCr is "Y"; otherwise the keys
        ' are left out entirely.
        If CardinalBII = "Y" Then
            WriteJSON("""AgrOFAllAmtsRcvd"":""" & tAud92Flg & """,")
            WriteJSON("""AgrOFAllPayMade"":""" & tAudOthFlg & """,")
        End If

        ' This ret_1 recordset stays open until the audit-info block finishes, because
        ' AuditedByAccountantFlg and AuditInfo read its A_NAME, A_MEMNO, A_FIRM, nat_oth, A_PAN
        ' and date fields.
        rsAudDeta.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        WriteJSON("""LiableSec44ABflg"":""" & IIf(Val(rsAudDeta.Fields("Q_44AB_A").Value & "") = 1, "Y", "N") & """" & ",")

        ' The year test parses the first four characters of GlYear, so "2024-25" gives 2024 and
        ' enables the R_TA condition block.
        If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rsAudDeta.Fields("Q_44AB_A").Value & "") = 1 Then
            rsFigCount.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'R_TA'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsFigCount.RecordCount > 0 Then
                ' Num1 to Num3 are compared with the text "True", which is what ToString gives for
                ' a Boolean field value; each one that is true writes its own Cndnfor44AB entry.
                If rsFigCount.Fields("Num1").Value.ToString = "True" Then
                    WriteJSON("""Cndnfor44AB"":""bi""" & ",")
                End If
                If rsFigCount.Fields("Num2").Value.ToString = "True" Then
                    WriteJSON("""Cndnfor44AB"":""bii""" & ",")

                    WriteJSON("""BiiDetails"":")
                    WriteJSON("{")

                    ' Each key after the first is prefixed with a comma only when an earlier key
                    ' was written, so if only Num5 and Num7 are "1" the body reads
                    ' "44ADA":"Y","44BB":"Y"; if none is "1" the object is empty.
                    Dim writtenComma As Boolean = False

                    If rsFigCount.Fields("Num4").Value.ToString = "1" Then
                        WriteJSON("""44AD"":""Y""")
                        writtenComma = True
                    End If

                    If rsFigCount.Fields("Num5").Value.ToString = "1" Then
                        WriteJSON(IIf(writtenComma, ",", "") & """" & "44ADA" & """" & ":" & """" & "Y" & """")
                        writtenComma = True
                    End If

                    If rsFigCount.Fields("Num6").Value.ToString = "1" Then
                        WriteJSON(IIf(writtenComma, ",", "") & """" & "44AE" & """" & ":" & """" & "Y" & """")
                        writtenComma = True
                    End If

                    If rsFigCount.Fields("Num7").Value.ToString = "1" Then
                        ' 44BB is the last possible key, so the flag is not set again here.
                        WriteJSON(IIf(writtenComma, ",", "") & """" & "44BB" & """" & ":" & """" & "Y" & """")
                    End If

                    WriteJSON("},")
                Else
                    ' When Num2 is not true, the BiiDetails object is still written, with all four
                    ' keys set to "N".
                    WriteJSON("""BiiDetails"":")
                    WriteJSON("{")
                    WriteJSON("""44AD"":""" & "N" & """" & ",")
                    WriteJSON("""44ADA"":""" & "N" & """" & ",")
                    WriteJSON("""44AE"":""" & "N" & """" & ",")
                    WriteJSON("""44BB"":""" & "N" & """")
                    WriteJSON("},")
                End If
                If rsFigCount.Fields("Num3").Value.ToString = "True" Then
                    WriteJSON("""Cndnfor44AB"":""biii""" & ",")
                End If
            End If
            rsFigCount.Close()
        End If

        tAudFlg = "N"
        CardinalBII = "N"
        tAud92Flg = "N"
        tAudOthFlg = "N"

        ' All four flags are reset first; AuditedByAccountantFlg becomes "Y" only when Q_44AB_A is
        ' 1 and an auditor name is present.
        If Val(rsAudDeta.Fields("Q_44AB_A").Value & "") = 1 Then
            tAudFlg = "N"
        End If

        If Val(rsAudDeta.Fields("Q_44AB_A").Value & "") = 1 And rsAudDeta.Fields("A_NAME").Value & "" <> "" Then
            tAudFlg = "Y"
        End If

        WriteJSON("""AuditedByAccountantFlg"":""" & tAudFlg & """,")

        tAudFlg = "N"
        ' AuditInfo uses the same condition as the flag above, so the object appears exactly when
        ' AuditedByAccountantFlg is "Y".
        If (Val(rsAudDeta.Fields("Q_44AB_A").Value & "") = 1 And rsAudDeta.Fields("A_NAME").Value & "" <> "") Then


            WriteJSON("""AuditInfo"":")
            WriteJSON("{")

            rsFigCount.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_Furn'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsFigCount.RecordCount > 0 Then

                WriteJSON("""AuditReportFurnishDate"":""" & rsFigCount.Fields("txt1").Value & "" & """" & ",")

            End If
            rsFigCount.Close()

            If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                rsFigCount.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'TA_ACK'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsFigCount.RecordCount > 0 Then
                    If (rsFigCount.Fields("num1").Value & "") <> "" Then
                        ' num1 is written without quotes, so the stored acknowledgement value goes
                        ' out as a JSON number.
                        WriteJSON("""AckNum44AB"":" & rsFigCount.Fields("num1").Value & "" & ",")
                    End If
                    If (rsFigCount.Fields("num2").Value & "") <> "" Then
                        WriteJSON("""UDIN"":""" & rsFigCount.Fields("num2").Value & "" & """" & ",")
                    End If
                End If
                rsFigCount.Close()
            End If

            WriteJSON("""AuditorName"":""" & JsonText(rsAudDeta.Fields("A_NAME").Value & "") & """" & ",")
            WriteJSON("""AuditorMemNo"":""" & rsAudDeta.Fields("A_MEMNO").Value & "" & """" & ",")

            If (rsAudDeta.Fields("A_FIRM").Value & "") <> "" Then
                WriteJSON("""AudFrmName"":""" & JsonText(rsAudDeta.Fields("A_FIRM").Value & "") & """" & ",")
            End If

            If (rsAudDeta.Fields("nat_oth").Value & "") <> "" Then
                ' A seven-character registration number gets a leading zero, e.g. "1234567"
                ' becomes "01234567"; other lengths pass through unchanged.
                WriteJSON("""AudFrmRegNo"":""" & IIf(Len(rsAudDeta.Fields("nat_oth").Value & "") = 7, "0", "") & rsAudDeta.Fields("nat_oth").Value & """" & ",")
            End If

            WriteJSON("""AudFrmPAN"":""" & rsAudDeta.Fields("A_PAN").Value & "" & """" & ",")

            ' AuditDate is the last key of AuditInfo and so has no trailing comma; the date text
            ' is converted by MdaDate.
            WriteJSON("""AuditDate"":""" & MdaDate(rsAudDeta.Fields("Q_44AB_A_DATE").Value & "") & """" & "")

            WriteJSON("},")

        End If
        rsAudDeta.Close()

        ' An existing D_92E row both sets LiableSec92Eflg to "Y" and supplies the AuditDetails92E
        ' block; with no row only the "N" flag is written.
        rsAudDeta.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (type = 'D_92E')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsAudDeta.RecordCount > 0 Then
            WriteJSON("""LiableSec92Eflg"":""Y"",")
            rsAudDeta.MoveFirst()
            WriteJSON("""AuditDetails92E"":")
            WriteJSON("{")
            If Val(Mid(GlYear, 1, 4)) >= 2024 And (rsAudDeta.Fields("txt2").Value & "") <> "" Then
                WriteJSON("""AckNum92E"":" & rsAudDeta.Fields("txt2").Value & "" & ",")
            End If
            ' txt1 is read as day, month and year by position, so "15/07/2024" becomes
            ' "2024-07-15"; the separator characters at positions 3 and 6 are skipped.
            WriteJSON("""DateOfAudit"":""" & Mid(rsAudDeta.Fields("txt1").Value, 7, 4) & "-" & Mid(rsAudDeta.Fields("txt1").Value, 4, 2) & "-" & Mid(rsAudDeta.Fields("txt1").Value, 1, 2) & """" & "")
            WriteJSON("},")

        Else
            WriteJSON("""LiableSec92Eflg"":""N"",")
        End If
        rsAudDeta.Close()

        ' This query takes D_MAT rows plus D_M6 rows whose txt1 is not one of the four act names;
        ' those four names are picked up by the AuditReportDetails query below, so each D_M6 row
        ' lands in only one of the two lists.
        rsAudDeta.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (type = 'D_MAT' or (type = 'D_M6' and (txt1 <> 'LLP Act' and txt1 <> 'MPT Act' and txt1 <> 'MCS Act' and txt1 <> 'Others')))", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsAudDeta.RecordCount > 0 Then
            WriteJSON("""AccountAuditFlag"":""Y"",")
            rsAudDeta.MoveFirst()
            WriteJSON("""AuditDetails"":")
            WriteJSON("[")
            Do While Not rsAudDeta.EOF
                WriteJSON("{")
                ' D_MAT rows always report section "115JC", while D_M6 rows report the section
                ' stored in txt1.
                Select Case (rsAudDeta.Fields("Type").Value)
                    Case "D_MAT"
                        WriteJSON("""AuditedSection"":""115JC"",")
                    Case "D_M6"
                        WriteJSON("""AuditedSection"":""" & rsAudDeta.Fields("txt1").Value & """" & ",")
                End Select

                WriteJSON("""AuditFlag"":""Y"",")
                Select Case (rsAudDeta.Fields("Type").Value)
                    Case "D_MAT"
                        If Val(Mid(GlYear, 1, 4)) >= 2024 And (rsAudDeta.Fields("txt2").Value & "") <> "" Then
                            WriteJSON("""AckNumOth"":" & rsAudDeta.Fields("txt2").Value & "" & ",")
                        End If
                        ' For D_MAT the audit date is held in txt1 and the acknowledgement in
                        ' txt2; D_M6 keeps its date in txt2 instead.
                        WriteJSON("""DateOfAudit"":""" & Mid(rsAudDeta.Fields("txt1").Value, 7, 4) & "-" & Mid(rsAudDeta.Fields("txt1").Value, 4, 2) & "-" & Mid(rsAudDeta.Fields("txt1").Value, 1, 2) & """" & "")
                    Case "D_M6"
                        WriteJSON("""DateOfAudit"":""" & Mid(rsAudDeta.Fields("txt2").Value, 7, 4) & "-" & Mid(rsAudDeta.Fields("txt2").Value, 4, 2) & "-" & Mid(rsAudDeta.Fields("txt2").Value, 1, 2) & """" & "")
                End Select

                ' The cursor moves before the object is closed, so EOF shows whether this was the
                ' last element and whether a comma must follow it.
                rsAudDeta.MoveNext()
                If rsAudDeta.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        Else
            WriteJSON("""AccountAuditFlag"":""N"",")
        End If

        rsAudDeta.Close()

        ' Only D_M6 rows naming one of the four acts are read here, and no AuditReportDetails key
        ' is written when none exist.
        rsAudDeta.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_M6' and (txt1 = 'LLP Act' or txt1 = 'MPT Act' or txt1 = 'MCS Act' or txt1 = 'Others')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsAudDeta.RecordCount > 0 Then
            WriteJSON("""AuditReportDetails"":")
            WriteJSON("[")
            Do While Not rsAudDeta.EOF
                WriteJSON("{")
                ' txt1 is upper-cased before matching, so a stored "others" or "OTHERS" still
                ' reaches the last case.
                Select Case UCase(rsAudDeta.Fields("txt1").Value.ToString)
                    Case UCase("LLP Act")
                        WriteJSON("""AuditReportAct"":""13"",")
                        WriteJSON("""AuditReportSection"":""34(4)"",")
                        WriteJSON("""OtherITActFlag"":""Y"",")
                    Case UCase("MPT Act")
                        WriteJSON("""AuditReportAct"":""19"",")
                        WriteJSON("""AuditReportSection"":""33"",")
                        WriteJSON("""AuditReportActOthers"":""Maharashtra Public Trust Act - 1950"",")
                        WriteJSON("""OtherITActFlag"":""Y"",")
                    Case UCase("MCS Act")
                        WriteJSON("""AuditReportAct"":""19"",")
                        WriteJSON("""AuditReportSection"":""81"",")
                        WriteJSON("""AuditReportActOthers"":""Maharashtra Co-Operative Societies Act, 1960"",")
                        WriteJSON("""OtherITActFlag"":""Y"",")
                    ' For "Others" the section number comes from txt4 and the act's name from
                    ' txt3, instead of the fixed values used in the cases above.
                    Case Is = "OTHERS"
                        WriteJSON("""AuditReportAct"":""19"",")
                        WriteJSON("""AuditReportSection"":""" & rsAudDeta.Fields("txt4").Value & """" & ",")
                        WriteJSON("""AuditReportActOthers"":""" & JsonText(rsAudDeta.Fields("txt3").Value & "") & """" & ",")
                        WriteJSON("""OtherITActFlag"":""Y"",")
                End Select
                WriteJSON("""AuditReportDate"":""" & Mid(rsAudDeta.Fields("txt2").Value, 7, 4) & "-" & Mid(rsAudDeta.Fields("txt2").Value, 4, 2) & "-" & Mid(rsAudDeta.Fields("txt2").Value, 1, 2) & """" & "")
                rsAudDeta.MoveNext()
                If rsAudDeta.EOF = False Then
                    WriteJSON("},")
                Else
                    WriteJSON("}")
                End If
            Loop
            WriteJSON("],")
        End If
        rsAudDeta.Close()

        ' Partner rows come in SLNO order; the first row's fig_2 alone decides
        ' PrevYrMemPartChange.
        rsPartnerMemberInfo.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='PART' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsPartnerMemberInfo.RecordCount > 0 Then
            WriteJSON("""PrevYrMemPartChange"":""" & IIf(Val(rsPartnerMemberInfo.Fields("fig_2").Value & "") = 1, "Y", "N") & """" & ",")
        Else
            WriteJSON("""PrevYrMemPartChange"":""N""")
        End If
        ' ttPart marks that an element object was opened for the current row, so the advance step
        ' below knows whether it must close one.
        Dim ttPart = False
        If rsPartnerMemberInfo.RecordCount > 0 Then
            rsPartnerMemberInfo.MoveFirst()
            WriteJSON("""PartnerOrMemberInfo"":")
            WriteJSON("[")
            Do While Not rsPartnerMemberInfo.EOF
                ' Rows with a blank name produce no element.
                If Trim(rsPartnerMemberInfo.Fields("name").Value & "") <> "" Then
                    ttPart = True
                    WriteJSON("{")
                    WriteJSON("""PartnerOrMemberName"":""" & JsonText(Trim(rsPartnerMemberInfo.Fields("name").Value & "")) & """" & ",")
                    WriteJSON("""AddressDetailWithZipCode"":")
                    WriteJSON("{")
                    WriteJSON("""AddrDetail"":""" & JsonText(rsPartnerMemberInfo.Fields("add").Value & "") & """" & ",")
                    WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(rsPartnerMemberInfo.Fields("city").Value & "") & """" & ",")
                    WriteJSON("""StateCode"":""" & clsMain.GetStateCode(rsPartnerMemberInfo.Fields("state").Value & "") & """" & ",")
                    ' The pin code goes through Val, so it is written as a bare number and a blank
                    ' or non-numeric pin becomes 0.
                    WriteJSON("""PinCode"":" & Val(rsPartnerMemberInfo.Fields("pin").Value & "") & ",")
                    ' From a GlYear starting with 2021 onward CountryCode is the string "91";
                    ' earlier years write it as the number 91.
                    If Val(Mid(GlYear, 1, 4)) >= 2021 Then
                        WriteJSON("""CountryCode"":""91""")
                    Else
                        WriteJSON("""CountryCode"":91")
                    End If
                    WriteJSON("},")
                    If Trim(rsPartnerMemberInfo.Fields("descr").Value & "") <> "" Then
                        WriteJSON("""PAN"":""" & Trim(rsPartnerMemberInfo.Fields("descr").Value & "") & """" & ",")
                    End If
                    If Trim(rsPartnerMemberInfo.Fields("fig_8").Value & "") <> "" Then
                        WriteJSON("""LLPIdentificationNo"":""" & Trim(rsPartnerMemberInfo.Fields("fig_8").Value & "") & """" & ",")
                    End If
                    If Trim(rsPartnerMemberInfo.Fields("fig_13").Value & "") <> "" Then
                        WriteJSON("""AadhaarCardNo"":""" & Trim(rsPartnerMemberInfo.Fields("fig_13").Value & "") & """" & ",")
                    End If
                    WriteJSON("""SharePercentage"":" & Val(rsPartnerMemberInfo.Fields("fig_1").Value & "") & ",")
                    ' tt sums fig_1 over every partner row of this code with fig_10 = 'f', not
                    ' just the current row, so each partner gets the same total; for example 30
                    ' and 20 give 50 and the flag "YES".
                    Dim tt As Double = 0
                    rsFigCount.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='PART' and fig_10 = 'f'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsFigCount.RecordCount > 0 Then
                        rsFigCount.MoveFirst()
                        Do While rsFigCount.EOF = False
                            tt = tt + Val(rsFigCount.Fields("fig_1").Value & "")
                            rsFigCount.MoveNext()
                        Loop
                    End If
                    rsFigCount.Close()
                    ' With a zero total, PartnerForeignCompFlg "NO" is written only when GLSTATUS
                    ' is not 1 or the year is 2023 or later, but the percentage of 0 is always
                    ' written.
                    If tt = 0 Then
                        If GLSTATUS <> 1 Or Val(Mid(GlYear, 1, 4)) >= 2023 Then
                            WriteJSON("""PartnerForeignCompFlg"":""NO"",")
                        End If
                        WriteJSON("""PercentageOfShareForeignComp"":" & 0 & ",")
                    Else
                        WriteJSON("""PartnerForeignCompFlg"":""YES"",")
                        WriteJSON("""PercentageOfShareForeignComp"":" & tt & ",")
                    End If

                    ' fig_9 is read from the first partner row after MoveFirst, so every partner
                    ' element carries the same TotIncFrmMemberOfAop value.
                    rsFigCount.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='PART'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsFigCount.RecordCount > 0 Then
                        rsFigCount.MoveFirst()
                        If (rsFigCount.Fields("fig_9").Value & "") = "1" Then
                            WriteJSON("""TotIncFrmMemberOfAop"":""Y"",")
                        Else
                            If GLSTATUS <> 1 Or Val(Mid(GlYear, 1, 4)) >= 2023 Then
                                WriteJSON("""TotIncFrmMemberOfAop"":""N"",")
                            End If
                        End If
                    End If
                    rsFigCount.Close()

                    If (rsPartnerMemberInfo.Fields("Fig_11").Value & "") = "" Then
                        WriteJSON("""Status"":""INDIVIDUAL"",")
                    Else
                        ' Fig_11 and Fig_12 are joined and spaces and hyphens become underscores,
                        ' so "A B-C" is written as "A_B_C".
                        WriteJSON("""Status"":""" & Replace(Replace(rsPartnerMemberInfo.Fields("Fig_11").Value & rsPartnerMemberInfo.Fields("Fig_12").Value, " ", "_"), "-", "_") & """" & ",")
                    End If

                    ' "###0.00" keeps two decimals, so 12 becomes 12.00, while "###0" rounds
                    ' remuneration to a whole number, so 1500.6 becomes 1501.
                    WriteJSON("""RateOfInterest"":" & Format(Val(rsPartnerMemberInfo.Fields("Fig_6").Value & ""), "###0.00") & ",")
                    WriteJSON("""RemunerationPaid"":" & Format(Val(rsPartnerMemberInfo.Fields("Fig_7").Value & ""), "###0") & "")

                End If
                ' After advancing, the step closes the open element and writes a comma only when
                ' another named row follows. Blank-named rows are passed over with Continue Do, so
                ' for rows A, blank, B the step lands on B before writing "},". Once the element
                ' is closed, Exit Do returns control to the outer loop.
                Do
                    rsPartnerMemberInfo.MoveNext()
                    If ttPart Then
                        If rsPartnerMemberInfo.EOF Then
                            WriteJSON("}")
                        Else
                            If Trim(rsPartnerMemberInfo.Fields("name").Value & "") = "" Then
                                Continue Do
                            End If
                            WriteJSON("},")
                        End If
                        ttPart = False
                    End If
                    Exit Do
                Loop
            Loop
            WriteJSON("]")
        End If
        rsPartnerMemberInfo.Close()

        ' Rows whose fig_1 code is empty are excluded by the query, so every NatureOfBusiness
        ' element has a Code value.
        rsMainBusiness.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and fig_1 <>'' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsMainBusiness.RecordCount > 0 Then
            ' NatOfBus begins with its own comma because the partner array and the
            ' PrevYrMemPartChange line above it end without one.
            WriteJSON("," & """NatOfBus"":")
            WriteJSON("{")
            WriteJSON("""NatureOfBusiness"":")
            WriteJSON("[")

            Do While rsMainBusiness.EOF = False

                WriteJSON("{")
                WriteJSON("""Code"":""" & rsMainBusiness.Fields("FIG_1").Value & "" & """" & ",")
                WriteJSON("""TradeName1"":""" & JsonText(rsMainBusiness.Fields("DESCR").Value & "") & """" & "")

                rsMainBusiness.MoveNext()
                If rsMainBusiness.EOF = False Then
                    WriteJSON("},")
                Else
                    WriteJSON("}")
                End If
            Loop

            WriteJSON("]")
            WriteJSON("}")
        End If
        rsMainBusiness.Close()

        ' This closes PartA_GEN2; the trailing comma leaves room for the section the caller writes
        ' next.
        WriteJSON("},")

        rsAudDeta = Nothing
        rsMainBusiness = Nothing
        rsPartnerMemberInfo = Nothing
    End Sub

End Class
