Imports ADODB

' What CreateForm5JSON calls and no other file holds: the top writer ReadDataFromTableForJSON
' (written on the shape of 042's ITR-7 one, Zalverix7Form.vb:13) and PresJSON (FillPLJSON; the member
' of 035_RENTEREN/src/ZalverixJsonForm.Presumptive_Json.vb:12, class ZalverixJsonForm there, copied unchanged).
Partial Public Class frmZALVERIX5

    ''' <summary>
    ''' Writes {"ZALVERIX":{"ZALVERIX5":{…}}}: CreationInfo (its "Digest" alone on a line, which
    ''' CreateForm5JSON replaces), Form_ZALVERIX5, PartA_GEN1 from ret_1, then the existing writers in
    ''' return order with their AY variants, each of which writes one member ending "}," or nothing.
    ''' Verification, last as in 042's shape, closes the object without a comma. Sets GLSTATUS and,
    ''' through clsMain.ScheduleVIA_Details on the form's data set, DedTot1-3 before SchTIJSON.
    ''' </summary>
    Private Sub ReadDataFromTableForJSON()
        Dim Ay As Double = Val(Mid(GlYear, 1, 4))
        Dim Obj As New clsMain
        Dim RSa As New Recordset
        RSa.CursorLocation = CursorLocationEnum.adUseClient
        Dim Cmd As New ADODB.Command
        Cmd.ActiveConnection = con
        Cmd.CommandText = "select * from ret_1 where code = ?"
        Cmd.Parameters.Append(Cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 50, Trim(Glcode)))
        RSa.Open(Cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        WriteJSON("{")
        WriteJSON("""ZALVERIX"":{")
        WriteJSON("""ZALVERIX5"":{")
        WriteJSON("""CreationInfo"":{")
        WriteJSON("""SWVersionNo"":""1.0"",")
        WriteJSON("""SWCreatedBy"":""YOUR_SW_ID"",")
        WriteJSON("""JSONCreatedBy"":""YOUR_SW_ID"",")
        WriteJSON("""JSONCreationDate"":""" & Format(Date.Today, "yyyy-MM-dd") & """,")
        WriteJSON("""Digest"":""-"",")
        WriteJSON("""IntermediaryCity"":""Delhi""")
        WriteJSON("},")
        WriteJSON("""Form_ZALVERIX5"":{")
        WriteJSON("""FormName"":""ZALVERIX-5"",")
        WriteJSON("""AssessmentYear"":""" & Mid(GlYear, 1, 4) & """,")
        WriteJSON("""SchemaVer"":""Ver1.0"",")
        WriteJSON("""FormVer"":""Ver1.0""")
        WriteJSON("},")

        If RSa.RecordCount > 0 Then
            GLSTATUS = Val(RSa.Fields("status").Value & "")
            WriteJSON("""PartA_GEN1"":{")
            WriteJSON("""OrgFirmInfo"":{")
            WriteJSON("""AssesseeName"":{""SurNameOrOrgName"":""" & JsonText(RSa.Fields("ass_name").Value & "") & """},")
            WriteJSON("""PAN"":""" & RSa.Fields("pan").Value & """,")
            WriteJSON("""Address"":{")
            WriteJSON("""ResidenceNo"":""" & JsonText(Replace(RSa.Fields("add1").Value & "", "\", "/")) & """,")
            WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(RSa.Fields("add5").Value & "") & """,")
            WriteJSON("""StateCode"":""" & Obj.GetStateCode(RSa.Fields("add6").Value & "") & """,")
            WriteJSON("""CountryCode"":""91"",")
            WriteJSON("""PinCode"":" & Val(RSa.Fields("pincode").Value & "") & ",")
            WriteJSON("""EmailAddress"":""" & RSa.Fields("email").Value & """")
            WriteJSON("},")
            WriteJSON("""DateOFFormOrIncorp"":""" & MdaDate(RSa.Fields("dob").Value & "") & """,")
            WriteJSON("""StatusOrCompanyType"":""" & GLSTATUS & """")
            WriteJSON("},")
            WriteJSON("""FilingStatus"":{")
            WriteJSON("""ReturnFileSec"":" & Val(RSa.Fields("r_sec").Value & "") & ",")
            WriteJSON("""ResidentialStatus"":""" & IIf(RSa.Fields("q_resident").Value & "" = "2", "NRI", "RES") & """")
            WriteJSON("}")
            WriteJSON("},")
        End If

        FillGen2()
        FillBSJSON()
        FillPLJSON()
        FillOIJSON()
        PartA_QD_JSON()
        DPMJSON()
        DOAJSON()
        If Ay >= 2025 Then SchCGJSON25() Else SchCGJSON()
        SchOSJSON()
        SchCYLAJSON()
        SchBFLAJSON()
        If Ay >= 2025 Then
            SchCFLJSON2526()
        ElseIf Ay = 2024 Then
            SchCFLJSON2425()
        ElseIf Ay = 2023 Then
            SchCFLJSON2324()
        ElseIf Ay = 2022 Then
            SchCFLJSON2223()
        Else
            SchCFLJSON()
        End If
        ScheduleUD_JSON()
        If Ay >= 2024 Then ICDSJSON2024() Else ICDSJSON()
        Schedule80IAJSON()
        Schedule80IBJSON()
        Schedule80ICJSON()
        Schedule80PJSON()
        SchAMTJson()
        If Ay >= 2025 Then SchSIJSON25() Else SchSIJSON()
        SchEIJSON()
        SCHIFJSON()
        SchFSIJSON()
        SchTR1JSON()
        If ds.Tables.Count = 0 Then
            ' The schema of the later years, with the root row its rows hang on (as CreateForm2Xml).
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-5_2020.xsd")
            ds.Tables("ZALVERIX5").Rows.Add(1)
        End If
        Obj.ScheduleVIA_Details(ds)
        SchTIJSON()

        WriteJSON("""Verification"":{")
        If RSa.RecordCount > 0 Then
            WriteJSON("""Declaration"":{""AssesseeVerName"":""" & JsonText(RSa.Fields("ver_name").Value & "") & """},")
            WriteJSON("""Place"":""" & JsonText(RSa.Fields("ver_place").Value & "") & """,")
            WriteJSON("""Date"":""" & MdaDate(RSa.Fields("ver_date").Value & "") & """")
        End If
        WriteJSON("}")
        RSa.Close()
        WriteJSON("}")
        WriteJSON("}")
        WriteJSON("}")
    End Sub

    ''' <summary>
    ''' Writes the presumptive-income properties as a JSON fragment with no enclosing braces. Most
    ''' properties end with a comma, so the caller must write further properties after this one.
    ''' </summary>
    Private Sub PresJSON()
        Dim RsJSON As New ADODB.Recordset
        Dim RsTd As New ADODB.Recordset
        RsJSON.CursorLocation = CursorLocationEnum.adUseClient
        RsTd.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in the client code are doubled so the code stays inside the SQL string
        ' literal.
        RsJSON.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and fig_2='44AD' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsJSON.RecordCount > 0 Then RsJSON.MoveFirst()
        If RsJSON.RecordCount > 0 Then
            WriteJSON("""NatOfBus44AD"":")
            WriteJSON("[")
            Do While Not RsJSON.EOF
                WriteJSON("{")
                WriteJSON("""NameOfBusiness"":""" & JsonText(RsJSON.Fields("descr").Value & "") & """" & ",")
                WriteJSON("""CodeAD"":""" & RsJSON.Fields("fig_1").Value & """")
                RsJSON.MoveNext()
                ' The separator is chosen after MoveNext, so the last object gets no trailing
                ' comma.
                If (RsJSON.EOF) Then WriteJSON("}") Else WriteJSON("},")
            Loop
            WriteJSON("]" & ",")
        End If
        RsJSON.Close()
        ' The 4S_AD_OTH amount is read before the F4S block because the 2024-onward 44AD totals
        ' need it.
        Dim TrnoverINAnyOther As Double = 0.0
        RsJSON.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND TYPE='4S_AD_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsJSON.RecordCount > 0 Then RsJSON.MoveFirst()
        If RsJSON.RecordCount > 0 Then
            TrnoverINAnyOther = Val(RsJSON.Fields("txt1").Value & "")

        End If
        RsJSON.Close()
        RsJSON.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='F4S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsJSON.RecordCount > 0 Then
            WriteJSON("""PersumptiveInc44AD"":")
            WriteJSON("{")

            ' The year is taken from the first four characters of GlYear. An empty or non-numeric
            ' year gives Val = 0, which takes the pre-2024 layout.
            If (Val(Mid(GlYear, 1, 4)) < 2024) Then
                WriteJSON("""GrsTrnOverBank"":" & Val(RsJSON.Fields("FIG_12").Value & "") & ",")
                WriteJSON("""GrsTrnOverAnyOthMode"":" & Val(RsJSON.Fields("FIG_11").Value & "") & ",")
                WriteJSON("""GrsTrnOverOrReceipt"":" & Val(RsJSON.Fields("FIG_1").Value & "") & ",")
            Else
                ' In VB, + binds tighter than &, so the sum is worked out before it is joined to
                ' the text. For example, bank 500000 + cash 200000 + other 50000 writes 750000.
                WriteJSON("""GrsTrnOverOrReceipt"":" & Val(RsJSON.Fields("FIG_12").Value & "") + Val(RsJSON.Fields("FIG_11").Value & "") + TrnoverINAnyOther & ",")
                WriteJSON("""GrsTrnOverBank"":" & Val(RsJSON.Fields("FIG_12").Value & "") & ",")
                WriteJSON("""GrsTotalTrnOverInCash"":" & Val(RsJSON.Fields("FIG_11").Value & "") & ",")
                WriteJSON("""GrsTrnOverAnyOthMode"":" & TrnoverINAnyOther & ",")
            End If

            WriteJSON("""TotPersumptiveInc44AD"":" & Val(RsJSON.Fields("FIG_2").Value & "") & ",")
            WriteJSON("""PersumptiveInc44AD6Per"":" & Val(RsJSON.Fields("name").Value & "") & ",")
            WriteJSON("""PersumptiveInc44AD8Per"":" & Val(RsJSON.Fields("city").Value & "") & "")
            WriteJSON("},")
        End If
        RsJSON.Close()
        RsJSON.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and fig_2='44ADA' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsJSON.RecordCount > 0 Then RsJSON.MoveFirst()
        If RsJSON.RecordCount > 0 Then
            WriteJSON("""NatOfBus44ADA"":")
            WriteJSON("[")
            Do While Not RsJSON.EOF
                WriteJSON("{")
                WriteJSON("""NameOfBusiness"":""" & JsonText(RsJSON.Fields("descr").Value & "") & """" & ",")
                WriteJSON("""CodeADA"":""" & RsJSON.Fields("fig_1").Value & """")
                RsJSON.MoveNext()
                If (RsJSON.EOF) Then WriteJSON("}") Else WriteJSON("},")
            Loop
            WriteJSON("]" & ",")

        End If
        RsJSON.Close()
        ' The same F4S row is opened again, this time for the 44ADA fields.
        RsJSON.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='F4S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsJSON.RecordCount > 0 Then
            WriteJSON("""PersumptiveInc44ADA"":")
            WriteJSON("{")
            If (Val(Mid(GlYear, 1, 4)) >= 2024) Then
                ' From 2024 onward, the PGBPA row supplies the bank, cash and other-mode split.
                ' Without that row, the whole receipt in descr is reported as bank, with cash and
                ' other mode set to 0.
                RsTd.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND TYPE='PGBPA'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsTd.RecordCount > 0 Then
                    WriteJSON("""GrsTrnOverBank44ADA"":" & Val(RsTd.Fields("txt2").Value & "") & ",")
                    WriteJSON("""GrsTotalTrnOverInCash44ADA"":" & Val(RsTd.Fields("txt1").Value & "") & ",")
                    WriteJSON("""GrsTrnOverAnyOthMode44ADA"":" & Val(RsTd.Fields("txt3").Value & "") & ",")

                Else
                    WriteJSON("""GrsTrnOverBank44ADA"":" & Val(RsJSON.Fields("descr").Value & "") & ",")
                    WriteJSON("""GrsTotalTrnOverInCash44ADA"":" & 0 & ",")
                    WriteJSON("""GrsTrnOverAnyOthMode44ADA"":" & 0 & ",")
                End If
                ' RsTd is closed only here because it is opened only in this year branch.
                RsTd.Close()
            End If
            WriteJSON("""GrsReceipt"":" & Val(RsJSON.Fields("descr").Value & "") & ",")
            WriteJSON("""TotPersumptiveInc44ADA"":" & Val(RsJSON.Fields("grp").Value & "") & "")
            WriteJSON("},")
        End If
        RsJSON.Close()
        RsJSON.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and fig_2='44AE' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsJSON.RecordCount > 0 Then RsJSON.MoveFirst()
        If RsJSON.RecordCount > 0 Then
            WriteJSON("""NatOfBus44AE"":")
            WriteJSON("[")
            Do While Not RsJSON.EOF
                WriteJSON("{")
                WriteJSON("""NameOfBusiness"":""" & JsonText(RsJSON.Fields("descr").Value & "") & """" & ",")
                WriteJSON("""CodeAE"":""" & RsJSON.Fields("fig_1").Value & """")
                RsJSON.MoveNext()
                If (RsJSON.EOF) Then WriteJSON("}") Else WriteJSON("},")
            Loop
            WriteJSON("]" & ",")

        End If
        RsJSON.Close()
        Dim NoOfMnth As Double = 0.0
        Dim TotPresImcVehcl As Double = 0.0
        RsJSON.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND TYPE='VEHTN'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsJSON.RecordCount > 0 Then
            RsJSON.MoveFirst()
            WriteJSON("""GoodsDtlsUs44AE"":")
            WriteJSON("[")
            Do While Not RsJSON.EOF
                WriteJSON("{")
                WriteJSON("""RegNumberGoodsCarriage"":""" & RsJSON.Fields("txt1").Value & """" & ",")
                ' The flag is upper-cased so the value matches whatever case was entered.
                WriteJSON("""OwnedLeasedHiredFlag"":""" & UCase((RsJSON.Fields("txt2").Value & "")) & """" & ",")
                WriteJSON("""TonnageCapacity"":" & Val(RsJSON.Fields("txt3").Value & "") & ",")
                WriteJSON("""HoldingPeriod"":" & Val(RsJSON.Fields("txt4").Value & "") & ",")
                WriteJSON("""PresumptiveIncome"":" & Val(RsJSON.Fields("txt5").Value & "") & "")
                ' Holding periods are added across all vehicles. For example, 12 and 6 months give
                ' TotalNumOfMonths 18.
                NoOfMnth += Val(RsJSON.Fields("txt4").Value & "")
                TotPresImcVehcl += Val(RsJSON.Fields("txt5").Value & "")
                RsJSON.MoveNext()
                If (RsJSON.EOF) Then WriteJSON("}") Else WriteJSON("},")
            Loop
            WriteJSON("],")
        End If
        ' The totals are written even when there are no VEHTN rows, so they appear as 0.
        WriteJSON("""TotalNumOfMonths"":" & NoOfMnth & ",")
        WriteJSON("""TotalPrsumptvIncUs44EGoods"":" & TotPresImcVehcl & ",")
        ' The goods-carriage total is written to both the goods key and the overall 44AE key.
        WriteJSON("""TotalPrsumptvIncUs44E"":" & TotPresImcVehcl & ",")
        RsJSON.Close()
        RsJSON.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SPEC19'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no SPEC19 row, only turnover and net income are written, as 0. GrossProfit and
        ' Expenditure are left out.
        If RsJSON.RecordCount = 0 Then
            WriteJSON("""TurnverFrmSpecActivity"":0,")
            WriteJSON("""NetIncomeFrmSpecActivity"":0,")
        Else
            WriteJSON("""TurnverFrmSpecActivity"":" & Val(RsJSON.Fields("txt1").Value & "") & ",")
            WriteJSON("""GrossProfit"":" & Val(RsJSON.Fields("txt2").Value & "") & ",")
            WriteJSON("""Expenditure"":" & Val(RsJSON.Fields("txt3").Value & "") & ",")
            WriteJSON("""NetIncomeFrmSpecActivity"":" & Val(RsJSON.Fields("txt4").Value & "") & ",")
        End If
        RsJSON.Close()
        RsJSON = Nothing
    End Sub
End Class
