' Writes one JSON object, keyed "PartA_GEN2For6", for the current record code by reading ret_1,
' ret_PGBP, ret_dep1, ret_md_be and typed efile rows over the shared connection con. The JSON is
' built by hand through WriteJSON, so each field carries its own comma or a leading one, and every
' block must be emitted in the order shown for the text to stay valid. One recordset, RsRet2, is
' closed and reopened for each query. The ret_1 row opened for HoldingStatus stays open until the
' NatureOfComp flags have been read from it. GetStateCode, JsonText and MdaDate convert state
' names, escape free text and format the audit date.
Imports ADODB
Imports System.Data.OleDb
Imports System.Xml.Serialization
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends the section as a property of an enclosing object that the caller has already opened.
    ''' It ends with "}," so the caller must write at least one more property after it. It reads the
    ''' module values Glcode and GlYear and uses the open connection con.
    ''' </summary>
    Private Sub FillGen2JSON()
        Dim ObjMain As New clsMain
        Dim ZALVERIXForm_ As String = ""
        Dim RsRet2 As New ADODB.Recordset
        RsRet2.CursorLocation = CursorLocationEnum.adUseClient
        Dim Rs44AB As New ADODB.Recordset
        Rs44AB.CursorLocation = CursorLocationEnum.adUseClient
        Dim RsNew As New ADODB.Recordset
        RsNew.CursorLocation = CursorLocationEnum.adUseClient

        Dim RsNew2 As New ADODB.Recordset
        RsNew2.CursorLocation = CursorLocationEnum.adUseClient
        Dim RsDep1 As New ADODB.Recordset
        RsDep1.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes are doubled so the code can sit inside the quoted literal of every query
        ' below, for example O'Neil becomes O''Neil.
        Dim SqlCode As String = Replace(Trim(Glcode), "'", "''")
        WriteJSON("""PartA_GEN2For6"":")
        WriteJSON("{")
        ' Opened static with optimistic locking. Together with the client-side
        ' cursor set above, RecordCount returns a real count, which every "RecordCount > 0" test
        ' here relies on.
        RsRet2.Open("select * from ret_1 where code = '" & SqlCode & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' When ret_1 has no row for the code, the 44AA flag falls back to "N" instead of reading a
        ' field.
        If RsRet2.RecordCount > 0 Then
            WriteJSON("""LiableSec44AAflg"":""" & IIf(Val(RsRet2.Fields("Q_44AA").Value & "") = 1, "Y", "N") & """" & ",")
        Else
            WriteJSON("""LiableSec44AAflg"":""" & "N" & """,")
        End If
        RsRet2.Close()
        ' These defaults are written as they stand when ret_PGBP has no row or the R44AB_2020
        ' efile row is missing. The two agreement flags keep "Y" unless that row says otherwise.
        Dim IncDllaraimUndSec44AEflg As String = "N"
        Dim TotalSalesExcOneCr As String = "N"
        Dim AgrOFAllAmtRcvd As String = "Y"
        Dim AgrOFAllPayMade As String = "Y"

        RsRet2.Open("select * from ret_PGBP where code = '" & SqlCode & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsRet2.RecordCount > 0 Then
            ' The flag is "Y" only when FIG_2535 + FIG_2536 + FIG_2537 equals FIG_A37. For
            ' example, 100 + 50 + 0 against 150 gives "Y", while 100 + 50 + 0 against 140 gives
            ' "N" and triggers the efile lookup. Blank fields count as 0 through Val.
            If Val(RsRet2.Fields("FIG_2535").Value & "") + Val(RsRet2.Fields("FIG_2536").Value & "") + Val(RsRet2.Fields("FIG_2537").Value & "") <> Val(RsRet2.Fields("FIG_A37").Value & "") Then
                IncDllaraimUndSec44AEflg = "N"

                ' RsRet2 is closed here and reopened on efile. The Close after the outer If
                ' therefore closes whichever recordset is open at that point.
                RsRet2.Close()
                RsRet2.Open("select * from efile where code = '" & SqlCode & "' and  type = 'R44AB_2020'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If RsRet2.RecordCount > 0 Then
                    ' txt1 is copied verbatim, so any value other than "Y" is passed through. Only
                    ' a "Y" lets the non-blank txt2 and txt3 values replace the "Y" defaults of
                    ' the two agreement flags.
                    TotalSalesExcOneCr = RsRet2.Fields("txt1").Value & ""
                    If (RsRet2.Fields("txt1").Value & "") = "Y" Then
                        AgrOFAllAmtRcvd = "Y"
                        AgrOFAllPayMade = "Y"
                        If (RsRet2.Fields("txt2").Value & "") <> "" Then AgrOFAllAmtRcvd = RsRet2.Fields("txt2").Value & ""
                        If (RsRet2.Fields("txt3").Value & "") <> "" Then AgrOFAllPayMade = RsRet2.Fields("txt3").Value & ""

                    End If
                End If
            Else
                IncDllaraimUndSec44AEflg = "Y"
            End If
        End If
        RsRet2.Close()
        WriteJSON("""IncDclrdUs"":""" & IncDllaraimUndSec44AEflg & """" & ",")
        WriteJSON("""TotalSalesExcOneCr"":""" & TotalSalesExcOneCr & """" & ",")
        WriteJSON("""AgrOFAllAmtsRcvd"":""" & AgrOFAllAmtRcvd & """" & ",")
        WriteJSON("""AgrOFAllPayMade"":""" & AgrOFAllPayMade & """" & ",")
        '44ab
        RsRet2.Open("select * from ret_1 where code = '" & SqlCode & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' Reads fields straight away without a RecordCount test, so this query expects ret_1 to
        ' hold a row for the code.
        WriteJSON("""LiableSec44ABflg"":""" & IIf(Val(RsRet2.Fields("Q_44AB_A").Value & "") = 1, "Y", "N") & """" & ",")
        Dim AuditedByAccountantFlg As String = "N"
        Dim LiableSec44AB As String = "N"
        Dim AuditInformatn As String = "N"
        Dim TaxAud As String = "N"
        If Val(RsRet2.Fields("Q_44AB_A").Value & "") = 1 Then AuditedByAccountantFlg = "N"
        ' Both the flag and the AuditInfo block need Q_44AB_A = 1 and a non-blank auditor name. A
        ' ticked 44AB with no name gives "N" and no audit details.
        If Val(RsRet2.Fields("Q_44AB_A").Value & "") = 1 And (RsRet2.Fields("A_NAME").Value & "") <> "" Then
            AuditedByAccountantFlg = "Y"

        End If
        WriteJSON("""AuditedByAccountantFlg"":""" & AuditedByAccountantFlg & """" & ",")
        AuditInformatn = "N"
        If Val(RsRet2.Fields("Q_44AB_A").Value & "") = 1 And (RsRet2.Fields("A_NAME").Value & "") <> "" Then

            WriteJSON("""AuditInfo"":")
            WriteJSON("{")
            RsNew.Open("select * from efile where code = '" & SqlCode & "' and type = 'D_Furn'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RsNew.RecordCount > 0 Then

                WriteJSON("""AuditReportFurnishDate"":""" & RsNew.Fields("txt1").Value & "" & """" & ",")
            End If
            RsNew.Close()
            ' The acknowledgement fields are written only when the year in the first four
            ' characters of GlYear reaches the cutoff. AckNum44AB is emitted unquoted as a JSON
            ' number, while UDIN is quoted. Each field is skipped when blank.
            If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                RsNew.Open("select * from efile where code = '" & SqlCode & "' and type = 'TA_ACK'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If RsNew.RecordCount > 0 Then

                    If (RsNew.Fields("num1").Value & "") <> "" Then WriteJSON("""AckNum44AB"":" & RsNew.Fields("num1").Value & "" & ",")
                    If (RsNew.Fields("num2").Value & "") <> "" Then WriteJSON("""UDIN""" & ":" & """" & RsNew.Fields("num2").Value & """" & ",")
                End If
                RsNew.Close()
            End If
            WriteJSON("""AuditorName"":""" & JsonText(RsRet2.Fields("A_NAME").Value & "") & """" & ",")
            WriteJSON("""AuditorMemNo"":""" & RsRet2.Fields("A_MEMNO").Value & "" & """" & ",")
            WriteJSON("""AudFrmName"":""" & JsonText(RsRet2.Fields("A_FIRM").Value & "") & """" & ",")
            ' A seven-character registration number is left-padded with one zero, so "1234567"
            ' becomes "01234567". Any other length passes unchanged, and a blank value omits the
            ' field.
            If (RsRet2.Fields("nat_oth").Value & "") <> "" Then WriteJSON("""AudFrmRegNo"":""" & IIf(Len(RsRet2.Fields("nat_oth").Value & "") = 7, "0", "") & RsRet2.Fields("nat_oth").Value & """" & ",")
            WriteJSON("""AudFrmPAN"":""" & RsRet2.Fields("A_PAN").Value & "" & """" & ",")
            ' AuditDate is the last field of AuditInfo, so it has no comma. The block closes with
            ' "}," because the 92E flag always follows.
            WriteJSON("""AuditDate"":""" & MdaDate(RsRet2.Fields("Q_44AB_A_DATE").Value & "") & """" & "")
            WriteJSON("},")
        End If
        RsRet2.Close()

        'start 92e
        RsRet2.Open("select * from efile where code = '" & SqlCode & "' and (type = 'D_92E')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' Only the first D_92E row is used. Its txt1 holds the audit date and its txt2 the
        ' acknowledgement number, which is written unquoted and only from the cutoff year on.
        If RsRet2.RecordCount > 0 Then
            WriteJSON("""LiableSec92Eflg"":""" & "Y" & """,")
            RsRet2.MoveFirst()
            WriteJSON("""AuditDetails92E"":")
            WriteJSON("{")
            If Val(Mid(GlYear, 1, 4)) >= 2024 Then

                WriteJSON("""AckNum92E"":" & RsRet2.Fields("txt2").Value & "" & ",")
            End If
            ' Rebuilds a DD/MM/YYYY text as YYYY-MM-DD by taking characters 7–10, then 4–5, then
            ' 1–2. Any other stored layout produces a garbled date.
            WriteJSON("""DateOfAudit"":""" & Mid(RsRet2.Fields("txt1").Value, 7, 4) & "-" & Mid(RsRet2.Fields("txt1").Value, 4, 2) & "-" & Mid(RsRet2.Fields("txt1").Value, 1, 2) & """" & "")
            WriteJSON("},")
        Else : WriteJSON("""LiableSec92Eflg"":""" & "N" & """,")
        End If
        RsRet2.Close()
        'end 92e
        'start mat and other
        RsRet2.Open("select * from efile where code = '" & SqlCode & "' and (type = 'D_MAT' or (type = 'D_M6' and (txt1 <> 'LLP Act' and txt1 <> 'MPT Act' and txt1 <> 'MCS Act' and txt1 <> 'Others' and txt1 <> 'Companies Act' )))", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        ' The query takes D_MAT rows plus D_M6 rows whose txt1 is not one of the five act names.
        ' Those five act names are routed separately into AuditReportDetails below, so each D_M6
        ' row lands in exactly one of the two arrays.
        If RsRet2.RecordCount > 0 Then
            WriteJSON("""AccountAuditFlag"":""" & "Y" & """" & ",")
            RsRet2.MoveFirst()
            WriteJSON("""AuditDetails"":")
            WriteJSON("[")

            While Not RsRet2.EOF
                WriteJSON("{")
                ' Field layout depends on the row type. D_MAT keeps the date in txt1 and the
                ' acknowledgement in txt2. D_M6 keeps the section name in txt1 and the date in
                ' txt2.
                Select Case RsRet2.Fields("Type").Value
                    Case "D_MAT"
                        WriteJSON("""AuditedSection"":" & """" & "115JB" & """" & ",")
                        If Val(Mid(GlYear, 1, 4)) >= 2024 Then

                            WriteJSON("""AckNumOth"":" & RsRet2.Fields("txt2").Value & "" & ",")
                        End If
                        WriteJSON("""DateOfAudit"":""" & Mid(RsRet2.Fields("txt1").Value, 7, 4) & "-" & Mid(RsRet2.Fields("txt1").Value, 4, 2) & "-" & Mid(RsRet2.Fields("txt1").Value, 1, 2) & """" & ",")
                    Case "D_M6"
                        WriteJSON("""AuditedSection"":""" & RsRet2.Fields("txt1").Value & """" & ",")
                        WriteJSON("""DateOfAudit"":""" & Mid(RsRet2.Fields("txt2").Value, 7, 4) & "-" & Mid(RsRet2.Fields("txt2").Value, 4, 2) & "-" & Mid(RsRet2.Fields("txt2").Value, 1, 2) & """" & ",")

                End Select
                ' AuditFlag closes every entry without a comma. The separator after the object is
                ' decided by peeking at EOF after MoveNext, so the last element gets "}" and the
                ' others get "},".
                WriteJSON("""AuditFlag"":""" & "Y" & """")
                RsRet2.MoveNext()
                If RsRet2.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("],")
        Else
            WriteJSON("""AccountAuditFlag"":""" & "N" & """" & ",")
        End If
        RsRet2.Close()
        RsRet2.Open("select * from efile where code = '" & SqlCode & "' and type = 'D_M6' and (txt1 = 'LLP Act' or txt1 = 'MPT Act' or txt1 = 'MCS Act' or txt1 = 'Others' or txt1 = 'Companies Act')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' When no named-act rows exist, nothing at all is written for AuditReportDetails, not even
        ' an empty array.
        If RsRet2.RecordCount > 0 Then
            WriteJSON("""AuditReportDetails"":")
            WriteJSON("[")
            While Not RsRet2.EOF
                WriteJSON("{")
                ' Matching is case-insensitive because both sides are upper-cased. The "OTHERS"
                ' literal catches the stored "Others" text. Values not matched by any Case still
                ' get the AuditReportDate field.
                Select Case UCase(RsRet2.Fields("txt1").Value.ToString)
                    Case UCase("Companies Act")
                        WriteJSON("""AuditReportAct"":""" & "6" & """" & ",")
                        WriteJSON("""AuditReportSection"":""" & "143" & """" & ",")
                        WriteJSON("""OtherITActFlag"":""" & "Y" & """" & ",")
                    Case UCase("LLP Act")
                        WriteJSON("""AuditReportAct"":""" & "13" & """" & ",")
                        WriteJSON("""AuditReportSection"":""" & "34(4)" & """" & ",")
                        WriteJSON("""OtherITActFlag"":""" & "Y" & """" & ",")
                    Case UCase("MPT Act")
                        WriteJSON("""AuditReportAct"":""" & "19" & """" & ",")
                        WriteJSON("""AuditReportSection"":""" & "33" & """" & ",")
                        WriteJSON("""AuditReportActOthers"":""" & "Maharashtra Public Trust Act - 1950" & """" & ",")
                        WriteJSON("""OtherITActFlag"":""" & "Y" & """" & ",")
                    Case UCase("MCS Act")
                        WriteJSON("""AuditReportAct"":""" & "19" & """" & ",")
                        WriteJSON("""AuditReportSection"":""" & "81" & """" & ",")
                        WriteJSON("""AuditReportActOthers"":""" & "Maharashtra Co-Operative Societies Act, 1960" & """" & ",")
                        WriteJSON("""OtherITActFlag"":""" & "Y" & """" & ",")

                    Case "OTHERS"
                        WriteJSON("""AuditReportAct"":""" & "19" & """" & ",")
                        ' For free-form acts, the section comes from txt4 and the act name from
                        ' txt3. Only the act name goes through JsonText.
                        WriteJSON("""AuditReportSection"":""" & RsRet2.Fields("txt4").Value & """" & ",")
                        WriteJSON("""AuditReportActOthers"":""" & JsonText(RsRet2.Fields("txt3").Value & "") & """" & ",")
                        WriteJSON("""OtherITActFlag"":""" & "Y" & """" & ",")
                End Select
                WriteJSON("""AuditReportDate"":""" & Mid(RsRet2.Fields("txt2").Value, 7, 4) & "-" & Mid(RsRet2.Fields("txt2").Value, 4, 2) & "-" & Mid(RsRet2.Fields("txt2").Value, 1, 2) & """" & "")
                RsRet2.MoveNext()
                If Not RsRet2.EOF Then
                    WriteJSON("},")
                Else
                    WriteJSON("}")
                End If
            End While
            WriteJSON("],")
        End If
        RsRet2.Close()
        '-------------------------end others
        Dim PinCode As String = ""
        WriteJSON("""HoldingStatus"":")
        WriteJSON("{")
        Dim NatOfComp As Int16 = 0
        RsRet2.Open("select * from ret_1 where code = '" & SqlCode & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' NatOfCompFlg has no trailing comma. Each optional block inside HoldingStatus therefore
        ' starts by writing its own leading ",".
        WriteJSON("""NatOfCompFlg"":""" & RsRet2.Fields("n_company").Value & "" & """" & "")

        ' Selects the blocks from the code value: 2 writes only the holding company, 1 writes only
        ' subsidiaries, 3 writes both, and 4 or any other value writes just the flag.
        NatOfComp = CShort(Val(RsRet2.Fields("n_company").Value & ""))
        If NatOfComp <> 4 Then
            If NatOfComp = 2 Or NatOfComp = 3 Then
                WriteJSON(",")
                WriteJSON("""HoldingCompDetail"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""CompDetails"":")
                WriteJSON("{")
                WriteJSON("""CompName"":""" & JsonText(RsRet2.Fields("hold_comp_name").Value & "") & """" & ",")
                If Trim(RsRet2.Fields("hold_comp_pan").Value & "") <> "" Then WriteJSON("""CompPAN"":""" & RsRet2.Fields("hold_comp_pan").Value & "" & """" & ",")
                Dim Rs80GCode As New ADODB.Recordset
                Rs80GCode.CursorLocation = CursorLocationEnum.adUseClient
                Rs80GCode.Open("select * from efile where code = '" & SqlCode & "' and type = 'HOLD1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                ' CompSharePercent is written as a bare number and is omitted when no HOLD1 row
                ' exists. The pin is taken from the same row's txt1.
                If Rs80GCode.RecordCount > 0 Then
                    Rs80GCode.MoveFirst()
                    WriteJSON("""CompSharePercent"":" & Val(Rs80GCode.Fields("txt2").Value & "") & ",")
                    PinCode = Rs80GCode.Fields("txt1").Value & ""
                End If
                Rs80GCode.Close()
                WriteJSON("""AddressDetailWithZipCode"":")
                WriteJSON("{")
                WriteJSON("""AddrDetail"":""" & JsonText(RsRet2.Fields("Hold_Comp_Add1").Value & "") & """" & ",")
                WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(RsRet2.Fields("Hold_Comp_Add2").Value & "") & """" & ",")
                WriteJSON("""StateCode"":""" & GetStateCode(RsRet2.Fields("Hold_Comp_Add3").Value & "") & """" & ",")
                ' A holding company without a HOLD1 pin still gets the numeric placeholder 999999,
                ' so PinCode is always present in this address.
                If PinCode <> "" Then
                    WriteJSON("""PinCode"":" & Val(PinCode & "") & ",")
                Else
                    WriteJSON("""PinCode"":" & "999999" & ",")
                End If
                WriteJSON("""CountryCode"":" & """" & "91" & """")
                WriteJSON("}")
                WriteJSON("}")
                ' Three closings end, in turn, the address, CompDetails and the single array
                ' element opened before CompDetails.
                WriteJSON("}")

                WriteJSON("]")
            End If
            If NatOfComp = 1 Or NatOfComp = 3 Then
                RsNew.Open("select * from ret_md_be where code = '" & SqlCode & "' AND D_TYPE='SUB'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                ' With no SUB rows, the leading comma and array are skipped entirely. The
                ' recordset is still closed after the If.
                If RsNew.RecordCount > 0 Then

                    WriteJSON(",")
                    WriteJSON("""SubsidiaryCompDetail"":")
                    WriteJSON("[")
                    While Not RsNew.EOF
                        WriteJSON("{")
                        WriteJSON("""CompDetails"":")
                        WriteJSON("{")
                        WriteJSON("""CompName"":""" & JsonText(RsNew.Fields("name").Value & "") & """" & ",")
                        If Trim(RsNew.Fields("pan").Value & "") <> "" Then WriteJSON("""CompPAN"":""" & RsNew.Fields("PAN").Value & "" & """" & ",")
                        WriteJSON("""CompSharePercent"":" & Val(RsNew.Fields("ownership").Value & "") & ",")
                        WriteJSON("""AddressDetailWithZipCode"":")
                        WriteJSON("{")
                        WriteJSON("""AddrDetail"":""" & JsonText(RsNew.Fields("add1").Value & "") & """" & ",")
                        WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(RsNew.Fields("city").Value & "") & """" & ",")
                        WriteJSON("""StateCode"":""" & GetStateCode(Trim(RsNew.Fields("state").Value & "")) & """" & ",")
                        ' PinCode is emitted raw, without Val, so the stored text must already be
                        ' a valid JSON number. A blank pin omits the field, and CountryCode then
                        ' closes the address.
                        If Trim(RsNew.Fields("pin").Value & "") <> "" Then WriteJSON("""PinCode"":" & RsNew.Fields("pin").Value & "" & ",")

                        WriteJSON("""CountryCode"":" & """" & "91" & """")
                        WriteJSON("}")
                        WriteJSON("}")
                        RsNew.MoveNext()
                        If RsNew.EOF Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If
                    End While
                    WriteJSON("]")

                End If
                RsNew.Close()


            End If

        End If


        ' Closes HoldingStatus. The trailing comma relies on NatureOfComp always being emitted
        ' later from the still-open ret_1 row.
        WriteJSON("},")
        RsDep1.Open("select * from ret_dep1 where code = '" & SqlCode & "' and (d_type = 'AMG1' or d_type = 'AMG2' or d_type = 'AMG3' or d_type = 'AMG4')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsDep1.RecordCount > 0 Then
            WriteJSON("""BusOrganisation"":")
            WriteJSON("[")
            RsDep1.MoveFirst()
            While Not RsDep1.EOF
                WriteJSON("{")
                ' Each of the four ret_dep1 row types AMG1 to AMG4 maps to one organisation-type
                ' word. Unlike the other address blocks, StateCode is written as stored, without
                ' GetStateCode.
                Select Case RsDep1.Fields("d_type").Value
                    Case "AMG1"
                        WriteJSON("""BusOrgType"":""" & "AMALGAMATING" & """,")
                    Case "AMG2"
                        WriteJSON("""BusOrgType"":""" & "AMALGAMATED" & """,")
                    Case "AMG3"
                        WriteJSON("""BusOrgType"":""" & "DEMERGED" & """,")
                    Case "AMG4"
                        WriteJSON("""BusOrgType"":""" & "RESULTING" & """,")
                End Select
                WriteJSON("""CompName"":""" & JsonText(RsDep1.Fields("name").Value & "") & """" & ",")
                WriteJSON("""BusOrgPAN"":""" & RsDep1.Fields("fig_1").Value & "" & """" & ",")
                WriteJSON("""AddressDetailWithZipCode"":")
                WriteJSON("{")
                WriteJSON("""AddrDetail"":""" & JsonText(RsDep1.Fields("descr").Value & "") & """" & ",")
                WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(RsDep1.Fields("city").Value & "") & """" & ",")
                WriteJSON("""StateCode"":""" & RsDep1.Fields("state").Value & "" & """" & ",")
                WriteJSON("""CountryCode"":" & """" & "91" & """,")
                WriteJSON("""PinCode"":" & Val(RsDep1.Fields("pin").Value & "") & "")
                WriteJSON("}")
                RsDep1.MoveNext()
                If RsDep1.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("],")
        End If
        RsDep1.Close()
        RsNew.Open("select * from ret_md_be where code = '" & SqlCode & "' AND D_TYPE='MD' and name is not null", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsNew.RecordCount > 0 Then

            WriteJSON("""KeyPersons"":")
            WriteJSON("[")
            RsNew.MoveFirst()
            While Not RsNew.EOF
                WriteJSON("{")
                WriteJSON("""PersonName"":""" & JsonText(RsNew.Fields("name").Value & "") & """" & ",")
                ' Designations are compared case-insensitively. Any unlisted or blank designation
                ' is reported as "DIR".
                Select Case UCase(RsNew.Fields("desig").Value & "")
                    Case UCase("Managing Director")
                        WriteJSON("""Designation"":""" & "MD" & """" & ",")
                    Case UCase("Director")
                        WriteJSON("""Designation"":""" & "DIR" & """" & ",")
                    Case UCase("Secretary")
                        WriteJSON("""Designation"":""" & "SEC" & """" & ",")
                    Case UCase("Chief Executive Officer")
                        WriteJSON("""Designation"":""" & "CEO" & """" & ",")
                    Case UCase("Chief Financial Officer")
                        WriteJSON("""Designation"":""" & "CFO" & """" & ",")
                    Case UCase("Manager")
                        WriteJSON("""Designation"":""" & "MGR" & """" & ",")
                    Case UCase("Any Other Principal Officer")
                        WriteJSON("""Designation"":""" & "OPO" & """" & ",")
                    Case Else
                        WriteJSON("""Designation"":""" & "DIR" & """" & ",")


                End Select
                If Trim(RsNew.Fields("pan").Value & "") <> "" Then WriteJSON("""KeyPerPAN"":""" & RsNew.Fields("pan").Value & "" & """" & ",")
                ' The DIN is stored in the ownership column of MD rows, while BE and BE1 rows use
                ' that column for a share percentage.
                If Trim(RsNew.Fields("ownership").Value & "") <> "" Then WriteJSON("""DirectorIdNo"":""" & RsNew.Fields("ownership").Value & "" & """" & ",")
                WriteJSON("""AddressDetailWithZipCode"":")
                WriteJSON("{")
                WriteJSON("""AddrDetail"":" & """" & JsonText(RsNew.Fields("add1").Value & "") & """" & ",")
                WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(RsNew.Fields("city").Value & "") & """" & ",")
                ' StateCode ends without a comma, so the country and postal fields bring a leading
                ' one. A domestic pin wins over a foreign zip. A foreign zip of "0" or blank is
                ' ignored, and then the address carries no country or postal code.
                WriteJSON("""StateCode"":""" & GetStateCode(Trim(RsNew.Fields("state").Value & "")) & """")
                If Trim(RsNew.Fields("pin").Value & "") <> "" Then
                    WriteJSON(",""CountryCode"":""" & "91" & """,")
                    WriteJSON("""PinCode"":" & Val(RsNew.Fields("pin").Value & "") & "")
                ElseIf Trim(RsNew.Fields("foreign_zip").Value & "") <> "0" And Trim(RsNew.Fields("foreign_zip").Value & "") <> "" Then
                    WriteJSON(",""CountryCode"":""" & RsNew.Fields("foreign_country").Value & "" & """" & ",")
                    WriteJSON("""ZipCode"":""" & RsNew.Fields("foreign_zip").Value & "" & """")
                End If
                WriteJSON("}")
                RsNew.MoveNext()
                If RsNew.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("],")
        End If
        RsNew.Close()
        RsNew.Open("select * from ret_md_be where code = '" & SqlCode & "' and D_TYPE='BE' and name is not null", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsNew.RecordCount > 0 Then
            WriteJSON("""ShareHolderInfo"":")
            WriteJSON("[")
            RsNew.MoveFirst()
            While Not RsNew.EOF
                WriteJSON("{")
                WriteJSON("""ShareHolderInfoName"":""" & JsonText(RsNew.Fields("name").Value & "") & """" & ",")
                ' PercentageOfShare is copied raw into an unquoted JSON number, so a blank
                ' ownership value would leave the property with no value.
                WriteJSON("""PercentageOfShare"":" & RsNew.Fields("ownership").Value & "" & ",")

                If Trim(RsNew.Fields("pan").Value & "") <> "" Then WriteJSON("""ShareHolderPAN"":""" & RsNew.Fields("pan").Value & "" & """" & ",")
                WriteJSON("""AddressDetailWithZipCode"":")
                WriteJSON("{")
                WriteJSON("""AddrDetail"":""" & JsonText(RsNew.Fields("add1").Value & "") & """" & ",")
                WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(RsNew.Fields("city").Value & "") & """" & ",")
                WriteJSON("""StateCode"":""" & GetStateCode(Trim(RsNew.Fields("state").Value & "")) & """")
                If Trim(RsNew.Fields("pin").Value & "") <> "" Then
                    WriteJSON(",""CountryCode"":""" & "91" & """,")
                    WriteJSON("""PinCode"":" & Val(RsNew.Fields("pin").Value & "") & "")
                ElseIf Trim(RsNew.Fields("foreign_zip").Value & "") <> "0" And Trim(RsNew.Fields("foreign_zip").Value & "") <> "" Then
                    WriteJSON(",""CountryCode"":""" & RsNew.Fields("foreign_country").Value & "" & """" & ",")
                    WriteJSON("""ZipCode"":""" & RsNew.Fields("foreign_zip").Value & "" & """")
                End If
                WriteJSON("}")
                RsNew.MoveNext()
                If RsNew.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("],")
        End If
        RsNew.Close()
        RsNew.Open("select * from ret_md_be where code = '" & SqlCode & "' and D_TYPE='BE1' and name is not null", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsNew.RecordCount > 0 Then
            WriteJSON("""OwnershipInfo"":")
            WriteJSON("[")
            While Not RsNew.EOF
                WriteJSON("{")
                WriteJSON("""OwnerName"":""" & JsonText(RsNew.Fields("name").Value & "") & """" & ",")
                WriteJSON("""AddressDetailWithZipCode"":")
                WriteJSON("{")
                WriteJSON("""AddrDetail"":""" & JsonText(RsNew.Fields("add1").Value & "") & """" & ",")
                WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(RsNew.Fields("city").Value & "") & """" & ",")
                WriteJSON("""StateCode"":""" & GetStateCode(Trim(RsNew.Fields("state").Value & "")) & """")
                If Trim(RsNew.Fields("pin").Value & "") <> "" Then
                    WriteJSON(",""CountryCode"":""" & "91" & """,")
                    WriteJSON("""PinCode"":" & Val(RsNew.Fields("pin").Value & "") & "")
                ElseIf Trim(RsNew.Fields("foreign_zip").Value & "") <> "0" And Trim(RsNew.Fields("foreign_zip").Value & "") <> "" Then
                    WriteJSON(",""CountryCode"":""" & RsNew.Fields("foreign_country").Value & "" & """" & ",")
                    WriteJSON("""ZipCode"":""" & RsNew.Fields("foreign_zip").Value & "" & """")
                End If

                ' Here the address closes with "}," because PercentageOfShare follows inside the
                ' same owner object. OwnerPAN then needs a leading comma, since the percentage has
                ' none.
                WriteJSON("},")
                WriteJSON("""PercentageOfShare"":" & RsNew.Fields("ownership").Value & "")

                If Trim(RsNew.Fields("pan").Value & "") <> "" Then WriteJSON(",""OwnerPAN"":""" & RsNew.Fields("pan").Value & "" & """" & "")

                RsNew.MoveNext()
                If RsNew.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("],")
        End If
        RsNew.Close()
        Dim CompUnlister As String = "Y"
        RsNew.Open("select * from efile where code = '" & SqlCode & "' and type = 'RMCHK2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' The unlisted flag defaults to "Y". Any RMCHK2 efile row turns it to "N", but only from
        ' its own year cutoff onward.
        If RsNew.RecordCount > 0 And Val(Mid(GlYear, 1, 4)) >= 2023 Then
            CompUnlister = "N"
        End If
        RsNew.Close()
        ' RsRet2 still holds the ret_1 row opened for HoldingStatus, so these seven NB_ flags come
        ' from that row. A flag is "Y" only when its field parses to exactly 1.
        If RsRet2.RecordCount > 0 Then
            WriteJSON("""NatureOfComp"":")
            WriteJSON("{")
            WriteJSON("""PubSectCompUs2_36AFlg"":""" & IIf(Val(RsRet2.Fields("NB_1").Value & "") = 1, "Y", "N") & """,")
            WriteJSON("""RBICompFlg"":""" & IIf(Val(RsRet2.Fields("NB_2").Value & "") = 1, "Y", "N") & """,")
            WriteJSON("""CompLes40PercSharGovRBIFlg"":""" & IIf(Val(RsRet2.Fields("NB_3").Value & "") = 1, "Y", "N") & """,")

            WriteJSON("""BankCompUs5Flg"":""" & IIf(Val(RsRet2.Fields("NB_4").Value & "") = 1, "Y", "N") & """,")
            WriteJSON("""SchedBankOfRBIActFlg"":""" & IIf(Val(RsRet2.Fields("NB_5").Value & "") = 1, "Y", "N") & """,")
            WriteJSON("""CompWithIRDARegisterFlg"":""" & IIf(Val(RsRet2.Fields("NB_6").Value & "") = 1, "Y", "N") & """,")
            WriteJSON("""NonBankFIICompFlg"":""" & IIf(Val(RsRet2.Fields("NB_7").Value & "") = 1, "Y", "N") & """,")
            ' CompanyUnlistedFlag ends NatureOfComp without a trailing comma. That is why NatOfBus
            ' below opens with a leading comma, and why the section may end right here when no NAT
            ' rows exist.
            WriteJSON("""CompanyUnlistedFlag"":""" & CompUnlister & """" & "")
            WriteJSON("}")
        End If
        RsRet2.Close()

        '-------NAT-BUS--AND TRADE----------
        RsDep1.Open("select * from ret_DEP1 where code = '" & SqlCode & "' AND D_TYPE='NAT' and fig_1 <>'' ORDER BY SLNO", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsDep1.RecordCount > 0 Then
            WriteJSON("," & """NatOfBus"":")
            WriteJSON("{")
            WriteJSON("""NatureOfBusiness"":")
            WriteJSON("[")

            While Not RsDep1.EOF
                WriteJSON("{")
                WriteJSON("""Code"":""" & RsDep1.Fields("FIG_1").Value & "" & """" & ",")
                WriteJSON("""TradeName1"":""" & JsonText(RsDep1.Fields("DESCR").Value & "") & """")
                RsDep1.MoveNext()
                If RsDep1.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            End While
            WriteJSON("]")
            WriteJSON("}")


        End If
        RsDep1.Close()

        ' Closes the object opened at the top of the method. The trailing comma hands the
        ' separator to whatever the caller writes next.
        WriteJSON("},")
        RsRet2 = Nothing
        RsDep1 = Nothing
        Rs44AB = Nothing

    End Sub


End Class
