' Builds the "ScheduleSH" JSON member for the current code (Glcode) from ret_dep1 rows and streams
' it piece by piece through WriteJSON. SchSHJSON first checks an efile RMCHK flag and writes
' nothing when that flag is "Yes". Otherwise, one combined query confirms that at least one
' SCH_SH1A, SCH_SH1B or SCH_SH1C row exists, and the opening braces and flag are written. Then one
' array is written per d_type, each from its own query ordered by slno. The two closing braces are
' written only after all three sections, so the output ends with a trailing comma for whatever the
' caller writes next.
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

#Region "Transaction Schedule"
    Private Sub SchSHJSON()
        Dim l_OK As Boolean : Dim sno As Integer
        Dim mCode As String
        Dim Comma As String = ""
        Dim mStr As String = ""
        Dim Comma1 As String = ""
        Dim mKarta As String
        Dim mKartaFlag As Boolean : Dim mman As Double
        Dim gstr As String : Dim c_code As String
        Dim rsDepn As New ADODB.Recordset
        ' A client-side static cursor makes RecordCount reliable, and every existence check below
        ' depends on that count.
        rsDepn.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Single quotes in Glcode are doubled so the SQL literal stays intact. Only an exact "Yes"
        ' in txt10 suppresses the schedule; an empty value, any other value, or no RMCHK row at
        ' all lets it proceed.
        rsDepn.Open("select txt10 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'RMCHK'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsDepn.RecordCount > 0 Then
            If rsDepn.Fields("txt10").Value & "" = "Yes" Then
                rsDepn.Close() : Exit Sub
            End If
        End If
        rsDepn.Close()


        ' This query only decides whether the schedule is written at all. Because at least one of
        ' the three sections must then have rows, the trailing comma after SHUnlistedCompanyFlag
        ' is always followed by an array.
        rsDepn.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'SCH_SH1A' or d_type = 'SCH_SH1B' or d_type = 'SCH_SH1C') order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsDepn.RecordCount > 0 Then
            WriteJSON("""ScheduleSH"":")
            WriteJSON("{")
            ' l_OK is set only on this path; the Else branch exits, so the closing braces below
            ' pair with the braces opened here.
            l_OK = True
            rsDepn.MoveFirst()
            WriteJSON("""ShrhldngUnlistedCompany"":")
            WriteJSON("{")
            WriteJSON("""SHUnlistedCompanyFlag"":""N"",")
        Else
            rsDepn.Close() : Exit Sub
        End If

        rsDepn.Close()
        ' Each section reopens rsDepn with a narrower d_type filter, so the recordset must be
        ' closed first.
        rsDepn.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'SCH_SH1A' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsDepn.RecordCount > 0 Then
            WriteJSON("""DtlsSHEndPreviousYearUC"":")
            WriteJSON("[")
            ' Each element ends with "}," or "}". Whether a comma is added is decided after
            ' MoveNext, so only the last row is written without one.
            While rsDepn.EOF = False
                WriteJSON("{")
                WriteJSON("""ShareholderName"":""" & JsonText(rsDepn.Fields("name").Value & "") & """" & ",")
                ' Only the first three characters of fig_2 are compared, case-insensitively. For
                ' example, "Non-Resident" gives "NON" and maps to NRI, "Not Ordinarily Resident"
                ' gives "NOT" and maps to NOR, and anything else, including empty, maps to RES.
                If UCase(Mid$(rsDepn.Fields("fig_2").Value & "", 1, 3)) = "NON" Then
                    WriteJSON("""ResidentialStatus"":""NRI"",")
                ElseIf UCase(Mid$(rsDepn.Fields("fig_2").Value & "", 1, 3)) = "NOT" Then
                    WriteJSON("""ResidentialStatus"":""NOR"",")
                Else
                    WriteJSON("""ResidentialStatus"":""RES"",")
                End If
                ' The match is exact and case-sensitive; a fig_3 value not listed below writes no
                ' ShareType. Only "Others" also writes the free text in fig_4 as ShareTypeOthers.
                Select Case rsDepn.Fields("fig_3").Value & ""
                    Case "Equity Shares"
                        WriteJSON("""ShareType"":""ES"",")
                    Case "Preference Shares"
                        WriteJSON("""ShareType"":""PS"",")
                    Case "Others"
                        WriteJSON("""ShareType"":""OT"",")
                        WriteJSON("""ShareTypeOthers"":""" & JsonText(rsDepn.Fields("fig_4").Value) & """" & ",")
                    Case "Right Shares"
                        WriteJSON("""ShareType"":""RS"",")
                    Case "Sweat Equity Shares"
                        ' The first four characters of GlYear select the code. For example,
                        ' "2021-22" gives Val 2021, so SES is written, while "2022-23" gives SS.
                        If Val(Mid$(GlYear, 1, 4)) < 2022 Then
                            WriteJSON("""ShareType"":""SES"",")
                        Else
                            WriteJSON("""ShareType"":""SS"",")
                        End If
                    Case "Bonus Shares"
                        WriteJSON("""ShareType"":""BS"",")
                End Select
                ' In this section PAN is always written, even when descr is empty, unlike the two
                ' later sections.
                WriteJSON("""PAN"":""" & rsDepn.Fields("descr").Value & "" & "" & """" & ",")
                ' AllotmentDate is omitted when fig_5 is empty; numeric fields use Val, so blank
                ' or non-numeric text becomes 0.
                If rsDepn.Fields("fig_5").Value & "" <> "" Then WriteJSON("""AllotmentDate"":""" & MdaDate(rsDepn.Fields("fig_5").Value & "") & """" & ",")
                WriteJSON("""NumberOfSharesHeld"":" & Val(rsDepn.Fields("fig_6").Value & "") & ",")
                WriteJSON("""FaceValuePerShare"":" & Val(rsDepn.Fields("fig_7").Value & "") & ",")
                WriteJSON("""IssuePricePerShare"":" & Val(rsDepn.Fields("fig_8").Value & "") & ",")
                ' AmountReceived is the last member of the element, so it carries no comma.
                WriteJSON("""AmountReceived"":" & Val(rsDepn.Fields("fig_9").Value & "") & "")
                rsDepn.MoveNext()
                If rsDepn.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            ' Comma records that an array has already been written, so the next section prefixes
            ' its member name with a separator.
            Comma = ","
        End If

        rsDepn.Close()
        rsDepn.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'SCH_SH1B' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsDepn.RecordCount > 0 Then
            ' If SCH_SH1A had no rows, Comma is still empty here, and this array follows the
            ' flag's own trailing comma directly.
            WriteJSON(Comma & """DtlsEquityShareEndPrvYr"":")
            WriteJSON("[")
            While rsDepn.EOF = False
                WriteJSON("{")
                WriteJSON("""ApplicantName"":""" & JsonText(rsDepn.Fields("name").Value & "") & """" & ",")
                If UCase(Mid$(rsDepn.Fields("fig_2").Value & "", 1, 3)) = "NON" Then
                    WriteJSON("""ResidentialStatus"":""NRI"",")
                ElseIf UCase(Mid$(rsDepn.Fields("fig_2").Value & "", 1, 3)) = "NOT" Then
                    WriteJSON("""ResidentialStatus"":""NOR"",")
                Else
                    WriteJSON("""ResidentialStatus"":""RES"",")
                End If
                Select Case rsDepn.Fields("fig_3").Value & ""
                    Case "Equity Shares"
                        WriteJSON("""ShareType"":""ES"",")
                    Case "Preference Shares"
                        WriteJSON("""ShareType"":""PS"",")
                    Case "Others"
                        WriteJSON("""ShareType"":""OT"",")
                        WriteJSON("""ShareTypeOthers"":""" & JsonText(rsDepn.Fields("fig_4").Value) & """" & ",")
                    Case "Right Shares"
                        WriteJSON("""ShareType"":""RS"",")
                    Case "Sweat Equity Shares"
                        If Val(Mid$(GlYear, 1, 4)) < 2022 Then
                            WriteJSON("""ShareType"":""SES"",")
                        Else
                            WriteJSON("""ShareType"":""SS"",")
                        End If
                    Case "Bonus Shares"
                        WriteJSON("""ShareType"":""BS"",")
                End Select
                If rsDepn.Fields("descr").Value & "" <> "" Then WriteJSON("""PAN"":""" & rsDepn.Fields("descr").Value & "" & "" & """" & ",")
                ' Unlike AllotmentDate above, ApplicationDate is written even when fig_5 is empty.
                WriteJSON("""ApplicationDate"":""" & MdaDate(rsDepn.Fields("fig_5").Value & "") & """" & ",")
                WriteJSON("""NumberOfSharesApplied"":" & Val(rsDepn.Fields("fig_6").Value & "") & ",")
                ' In this section fig_7 to fig_9 hold different members than in the first section,
                ' so the same column names map to other JSON keys.
                WriteJSON("""ApplicationMoneyReceived"":" & Val(rsDepn.Fields("fig_7").Value & "") & ",")
                WriteJSON("""FaceValuePerShare"":" & Val(rsDepn.Fields("fig_8").Value & "") & ",")
                WriteJSON("""ProposedIssuePrice"":" & Val(rsDepn.Fields("fig_9").Value & "") & "")
                rsDepn.MoveNext()
                If rsDepn.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            Comma = ","
        End If

        rsDepn.Close()
        rsDepn.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'SCH_SH1C' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsDepn.RecordCount > 0 Then
            WriteJSON(Comma & """SHDtlsAnyTimePrevYearUC"":")
            WriteJSON("[")
            While rsDepn.EOF = False
                WriteJSON("{")
                WriteJSON("""ShareholderName"":""" & JsonText(rsDepn.Fields("name").Value & "") & """" & ",")
                If UCase(Mid$(rsDepn.Fields("fig_2").Value & "", 1, 3)) = "NON" Then
                    WriteJSON("""ResidentialStatus"":""NRI"",")
                ElseIf UCase(Mid$(rsDepn.Fields("fig_2").Value & "", 1, 3)) = "NOT" Then
                    WriteJSON("""ResidentialStatus"":""NOR"",")
                Else
                    WriteJSON("""ResidentialStatus"":""RES"",")
                End If
                Select Case rsDepn.Fields("fig_3").Value & ""
                    Case "Equity Shares"
                        WriteJSON("""ShareType"":""ES"",")
                    Case "Preference Shares"
                        WriteJSON("""ShareType"":""PS"",")
                    Case "Others"
                        WriteJSON("""ShareType"":""OT"",")
                        WriteJSON("""ShareTypeOthers"":""" & JsonText(rsDepn.Fields("fig_4").Value) & """" & ",")
                    Case "Right Shares"
                        WriteJSON("""ShareType"":""RS"",")
                    Case "Sweat Equity Shares"
                        If Val(Mid$(GlYear, 1, 4)) < 2022 Then
                            WriteJSON("""ShareType"":""SES"",")
                        Else
                            WriteJSON("""ShareType"":""SS"",")
                        End If
                    Case "Bonus Shares"
                        WriteJSON("""ShareType"":""BS"",")
                End Select
                If rsDepn.Fields("descr").Value & "" <> "" Then WriteJSON("""PAN"":""" & rsDepn.Fields("descr").Value & "" & "" & """" & ",")
                WriteJSON("""NumberOfSharesHeld"":" & Val(rsDepn.Fields("fig_6").Value & "") & ",")
                WriteJSON("""FaceValuePerShare"":" & Val(rsDepn.Fields("fig_7").Value & "") & ",")
                WriteJSON("""IssuePricePerShare"":" & Val(rsDepn.Fields("fig_8").Value & "") & ",")
                WriteJSON("""AmountReceived"":" & Val(rsDepn.Fields("fig_9").Value & "") & ",")
                ' AllotmentDate here follows the amounts and is always written;
                ' CeaseShareholderDate is added only when fig_10 has a value.
                WriteJSON("""AllotmentDate"":""" & MdaDate(rsDepn.Fields("fig_5").Value & "") & """" & ",")
                If rsDepn.Fields("fig_10").Value & "" <> "" Then WriteJSON("""CeaseShareholderDate"":""" & MdaDate(rsDepn.Fields("fig_10").Value & "") & """" & ",")
                ' Only the exact text "Transfer/Sale" gives TS; any other fig_11 value, including
                ' empty, gives RR.
                If rsDepn.Fields("fig_11").Value & "" = "Transfer/Sale" Then
                    WriteJSON("""CessationMode"":""TS""")
                Else
                    WriteJSON("""CessationMode"":""RR""")
                End If
                ' CessationMode carries no trailing comma, so the optional NewShareholderPAN
                ' brings its own leading comma. A fig_13 value that is only blanks is treated as
                ' empty.
                If Trim(rsDepn.Fields("fig_13").Value & "") <> "" Then WriteJSON("," & """NewShareholderPAN"":""" & rsDepn.Fields("fig_13").Value & "" & "" & """")
                rsDepn.MoveNext()
                If rsDepn.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While
            WriteJSON("]")
            Comma = ","
        End If
        rsDepn.Close()
        ' The first brace closes ShrhldngUnlistedCompany and the second closes ScheduleSH.
        If l_OK = True Then
            WriteJSON("}")
            WriteJSON("},")
        End If
    End Sub
#End Region
End Class
