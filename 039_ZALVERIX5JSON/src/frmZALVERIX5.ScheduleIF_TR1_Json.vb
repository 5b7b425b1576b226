' Writes two income-tax return schedules as JSON fragments through WriteJSON. Each is built from
' rows for the client code in Glcode, read over the shared connection con. SCHIFJSON lists partner
' firms and their totals. SchTR1JSON lists foreign tax relief rows, splits the relief by section,
' and leaves that split in GL90 and GL91. Both end with "}," after a named member, so the caller
' must place them inside an open object with another member after them.
Imports Microsoft.VisualBasic.ApplicationServices
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form


    Private Sub SCHIFJSON()
        Dim rs_dep As ADODB.Recordset
        rs_dep = New ADODB.Recordset
        rs_dep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and its single quotes are doubled so it fits inside the SQL literal.
        ' The client-side cursor gives a real RecordCount for the empty check below.
        rs_dep.Open("select * from zalverix_firm where code = '" & Replace(Trim(Glcode), "'", "''") & "' and name_f <> '' order by srno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs_dep.RecordCount = 0 Then
            rs_dep.Close()
            rs_dep = Nothing
            Exit Sub
        End If
        ' Totals come from a first pass over all rows so they can be written after the array in
        ' the second pass. Val on a field & "" turns Null or blank into 0.
        Dim profitShareAmt As Double, totalFirmCap As Double, TotalFirms As Double
        profitShareAmt = 0
        totalFirmCap = 0
        TotalFirms = 0
        rs_dep.MoveFirst()
        Do While rs_dep.EOF = False
            profitShareAmt = profitShareAmt + Val(rs_dep!amt_pro & "")
            totalFirmCap = totalFirmCap + Val(rs_dep!amt_cap & "")
            rs_dep.MoveNext()
        Loop
        WriteJSON("""ScheduleIF"":")
        WriteJSON("{")
        WriteJSON("""PartnerFirmDetails"":")
        WriteJSON("[")
        rs_dep.MoveFirst()
        Do While rs_dep.EOF = False
            If rs_dep!name_f & "" <> "" Then
                ' TotalFirms counts only the rows that have a firm name, and it becomes
                ' PartnerInNumberOfFirms.
                TotalFirms = TotalFirms + 1
                WriteJSON("{")
                WriteJSON("""FirmName"":""" & JsonText(rs_dep!name_f & "") & """" & ",")
                WriteJSON("""FirmPAN"":""" & JsonText(rs_dep!pan & "") & """" & ",")
                WriteJSON("""IsLiableToAudit"":""" & JsonText(rs_dep!audit & "") & """" & ",")
                WriteJSON("""Sec92EFirmFlag"":""" & "N" & """,")
                WriteJSON("""ProfitSharePercent"":" & Val(rs_dep!per_share & "") & ",")
                WriteJSON("""ProfitShareAmt"":" & Val(rs_dep!amt_pro & "") & ",")
                WriteJSON("""FirmCapBalOn31Mar"":" & Val(rs_dep!amt_cap & "") & "")
            End If
            ' The separator is chosen after advancing, so the last row closes with "}" and the
            ' array gets no trailing comma.
            rs_dep.MoveNext()
            If rs_dep.EOF = True Then
                WriteJSON("}")
            Else
                WriteJSON("},")
            End If
        Loop
        WriteJSON("],")
        WriteJSON("""PartnerInNumberOfFirms"":" & TotalFirms & ",")
        WriteJSON("""TotalProfitShareAmt"":" & Val(profitShareAmt & "") & ",")
        WriteJSON("""TotalFirmCapBalOn31Mar"":" & Val(totalFirmCap & "") & "")

        WriteJSON("},")

        rs_dep.Close()
        rs_dep = Nothing
    End Sub

    Private Sub SchTR1JSON()

        ' GL90 and GL91 are cleared first, so they read 0 when no REB90 rows exist.
        GL90 = 0
        GL91 = 0
        Dim taxReliefOutsideIndia As Double, i As Double, rs_dep As ADODB.Recordset, taxPaidOutsideIndia As Double
        Dim taxReliefOutsideIndiaDTAA As Double, taxReliefOutsideIndiaNotDTAA As Double
        taxReliefOutsideIndia = 0
        i = 1
        rs_dep = New ADODB.Recordset
        taxPaidOutsideIndia = 0
        taxReliefOutsideIndiaDTAA = 0
        taxReliefOutsideIndiaNotDTAA = 0
        rs_dep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs_dep.Open("select * from ret_taxes where rate_intt <> '0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_dep.RecordCount > 0 Then
            rs_dep.MoveFirst()
            WriteJSON("""ScheduleTR1"":")
            WriteJSON("{")
            WriteJSON("""ScheduleTR"":")
            WriteJSON("[")
            Do While rs_dep.EOF = False
                WriteJSON("{")
                If Val(rs_dep!rate_intt & "") <> 0 Then
                    WriteJSON("""CountryName"":""" & JsonText(rs_dep!name_bank & "") & """" & ",")
                    ' The first four characters of GlYear are read as a year. For 2021 the key is
                    ' CountryCode; for 2022 and later it is CountryCodeExcludingIndia.
                    If Val(Mid(GlYear, 1, 4)) < 2022 Then
                        WriteJSON("""CountryCode"":""" & rs_dep!add_bank1 & "" & """" & ",")
                    Else
                        WriteJSON("""CountryCodeExcludingIndia"":""" & rs_dep!add_bank1 & "" & """" & ",")
                    End If
                    WriteJSON("""TaxIdentificationNo"":""" & rs_dep!add_bank2 & "" & """" & ",")

                    WriteJSON("""TaxPaidOutsideIndia"":" & Val(rs_dep!rate_intt & "") & ",")
                    WriteJSON("""TaxReliefOutsideIndia"":" & Val(rs_dep!last_amt & "") & ",")
                    ' Before 2024 every row claims section 90. From 2024 on, a state that is
                    ' neither blank nor NA gives section 90, and any other state gives 91.
                    If Val(Mid(GlYear, 1, 4)) < 2024 Then
                        WriteJSON("""ReliefClaimedUsSection"":""" & "90" & """")
                    Else
                        If rs_dep!state & "" <> "" And rs_dep!state & "" <> "NA" Then
                            WriteJSON("""ReliefClaimedUsSection"":""" & "90" & """")
                        Else
                            WriteJSON("""ReliefClaimedUsSection"":""" & "91" & """")
                        End If
                    End If

                End If
                ' A row is written when it has tax paid abroad, as the query asks, also with zero
                ' relief (TaxReliefOutsideIndia 0), so the totals count only rows the array holds.
                taxPaidOutsideIndia += Val(rs_dep!rate_intt & "")
                taxReliefOutsideIndia += Val(rs_dep!last_amt & "")
                ' This split follows the section chosen above. For example, in year 2024 a row
                ' with state NA and last_amt 500 adds 500 to the NotDTAA total, while in year 2023
                ' the same row adds it to DTAA.
                If (rs_dep!state & "" <> "" And rs_dep!state & "" <> "NA") Or Val(Mid(GlYear, 1, 4)) < 2024 Then
                    taxReliefOutsideIndiaDTAA += Val(rs_dep!last_amt & "")
                Else
                    taxReliefOutsideIndiaNotDTAA += Val(rs_dep!last_amt & "")
                End If
                rs_dep.MoveNext()
                If rs_dep.EOF = False Then
                    WriteJSON("},")
                Else
                    WriteJSON("}")
                End If
            Loop
            WriteJSON("],")
            WriteJSON("""TotalTaxOutsideIndia"":" & taxPaidOutsideIndia & ",")
            WriteJSON("""TotalTaxReliefOutsideIndia"":" & taxReliefOutsideIndia & ",")
            WriteJSON("""TaxReliefOutsideIndiaDTAA"":" & taxReliefOutsideIndiaDTAA & ",")
            WriteJSON("""TaxReliefOutsideIndiaNotDTAA"":" & taxReliefOutsideIndiaNotDTAA & ",")
            WriteJSON("""TaxPaidOutsideIndFlg"":""" & "NO" & """")
            WriteJSON("},") 'ScheduleTR1
            ' These are set only once the schedule has been written, so they hold the same DTAA
            ' and NotDTAA totals that appear in the JSON.
            GL90 = taxReliefOutsideIndiaDTAA
            GL91 = taxReliefOutsideIndiaNotDTAA
        End If
        rs_dep.Close()
        rs_dep = Nothing
    End Sub

    Private Function JsonText(ByVal s As String) As String
        ' Backslashes are doubled first so that the backslashes added by the later replacements
        ' are not escaped again. For example, a"b becomes a\"b and a line break becomes \r\n.
        Return s.Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")
    End Function

End Class
