' Writes the ScheduleEI object of the JSON output through WriteJSON, using the ret_misc row and
' the efile rows for the current Glcode. It first reads the pass-through amount (EXE_PTI) and
' whether any DTAA_IE rows exist. Then, only if ret_misc has a row, it writes the agricultural
' land list, the DTAA income list, an itemised OthersInc list and the summary totals, in that
' order. The running totals IncNotChrgblDTAA and OthersTDS are built while the lists are written
' and are used by later fields, so the lists must come before the totals.
Option Strict Off
Option Explicit On

Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    Private Sub SchEIJSON()
        Dim SplitTDS As Boolean = False
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsEFlng As New ADODB.Recordset
        rsEFlng.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim IncChrgeTaxSplRatePTI As Double = 0
        Dim OthersTDS As Double = 0
        Dim IncNotChrgblDTAA As Double = 0
        Dim SplitIncDTAA As Boolean = False


        ' Single quotes in Glcode are doubled so that the code cannot end the SQL literal early.
        ' Only txt1 of the first matching row is read, and "& """ turns a Null into an empty
        ' string, so Val returns 0 when the field is blank.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EXE_PTI'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            IncChrgeTaxSplRatePTI = Val(rs.Fields("txt1").Value & "")
        End If
        rs.Close()


        ' Only the presence of DTAA_IE rows is recorded here; the rows themselves are read again
        ' when the DTAA list is written.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DTAA_IE'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            SplitIncDTAA = True
        End If
        rs.Close()

        ' This row stays open until the end of the method because its Fig_ and num_ fields feed
        ' the OthersInc list and the totals; with no row, nothing at all is written for
        ' ScheduleEI.
        rs.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            WriteJSON(Chr(34) & "ScheduleEI" & Chr(34) & ":")
            WriteJSON("{")
            rsEFlng.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'AGRI_LAND'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsEFlng.RecordCount > 0 Then
                rsEFlng.MoveFirst()
                WriteJSON(Chr(34) & "ExcNetAgriInc" & Chr(34) & ":")
                WriteJSON("{")
                WriteJSON(Chr(34) & "ExcNetAgriIncDtls" & Chr(34) & ":")
                WriteJSON("[")
                Do While Not rsEFlng.EOF
                    WriteJSON("{")
                    WriteJSON(Chr(34) & "NameOfDistrict" & Chr(34) & ":" & Chr(34) & rsEFlng.Fields("txt1").Value & "" & Chr(34) & ",")
                    WriteJSON(Chr(34) & "PinCode" & Chr(34) & ":" & Val(rsEFlng.Fields("txt2").Value & "") & ",")
                    WriteJSON(Chr(34) & "MeasurementOfLand" & Chr(34) & ":" & Val(rsEFlng.Fields("txt3").Value & "") & ",")
                    ' Only the exact text "False" gives "H"; any other value, including an empty
                    ' field, gives "O". The irrigation flag below follows the same rule with "RF"
                    ' and "IRG".
                    If rsEFlng.Fields("txt4").Value & "" = "False" Then
                        WriteJSON(Chr(34) & "AgriLandOwnedFlag" & Chr(34) & ":" & Chr(34) & "H" & Chr(34) & ",")
                    Else
                        WriteJSON(Chr(34) & "AgriLandOwnedFlag" & Chr(34) & ":" & Chr(34) & "O" & Chr(34) & ",")
                    End If
                    If rsEFlng.Fields("txt5").Value & "" = "False" Then
                        WriteJSON(Chr(34) & "AgriLandIrrigatedFlag" & Chr(34) & ":" & Chr(34) & "RF" & Chr(34))
                    Else
                        WriteJSON(Chr(34) & "AgriLandIrrigatedFlag" & Chr(34) & ":" & Chr(34) & "IRG" & Chr(34))
                    End If
                    ' The cursor moves to the next row before the element is closed, so the code
                    ' knows whether this was the last row and writes a comma only between
                    ' elements, since JSON does not allow a trailing comma.
                    rsEFlng.MoveNext()
                    If rsEFlng.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("]")
                ' The trailing comma is valid because InterestInc and the other summary fields are
                ' always written after this block.
                WriteJSON("},")
            End If
            rsEFlng.Close()

            If SplitIncDTAA = True Then
                rsEFlng.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DTAA_IE'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsEFlng.RecordCount > 0 Then
                    rsEFlng.MoveFirst()
                    WriteJSON(Chr(34) & "IncNotChrgblAsPerDTAA" & Chr(34) & ":")
                    WriteJSON("{")
                    WriteJSON(Chr(34) & "IncNotChrgblAsPerDTAADtls" & Chr(34) & ":")
                    WriteJSON("[")
                    Do While Not rsEFlng.EOF
                        WriteJSON("{")
                        WriteJSON(Chr(34) & "AmountOfIncome" & Chr(34) & ":" & Val(rsEFlng.Fields("num1").Value & "") & ",")
                        WriteJSON(Chr(34) & "CountryName" & Chr(34) & ":" & Chr(34) & rsEFlng.Fields("txt2").Value & "" & Chr(34) & ",")
                        ' The first four characters of Glyear are compared as a number. For
                        ' example, a year starting 2023 is at least 2022, so the key becomes
                        ' CountryCodeExcludingIndia and txt6 is passed through Val but still
                        ' quoted; earlier years write txt6 unchanged under CountryCode.
                        If Val(Mid$(Glyear, 1, 4)) >= 2022 Then
                            WriteJSON(Chr(34) & "CountryCodeExcludingIndia" & Chr(34) & ":" & Chr(34) & Val(rsEFlng.Fields("txt6").Value & "") & Chr(34) & ",")
                        Else
                            WriteJSON(Chr(34) & "CountryCode" & Chr(34) & ":" & Chr(34) & rsEFlng.Fields("txt6").Value & "" & Chr(34) & ",")
                        End If
                        WriteJSON(Chr(34) & "ArticleOfDTAA" & Chr(34) & ":" & Chr(34) & rsEFlng.Fields("txt3").Value & "" & Chr(34) & ",")
                        WriteJSON(Chr(34) & "HeadOfIncome" & Chr(34) & ":" & Chr(34) & rsEFlng.Fields("txt4").Value & "" & Chr(34) & ",")
                        ' From 2024 on, NatureOfIncome is added and takes the same txt4 value as
                        ' HeadOfIncome.
                        If Val(Mid$(Glyear, 1, 4)) >= 2024 Then
                            WriteJSON(Chr(34) & "NatureOfIncome" & Chr(34) & ":" & Chr(34) & rsEFlng.Fields("txt4").Value & "" & Chr(34) & ",")
                        End If
                        WriteJSON(Chr(34) & "TRCFlag" & Chr(34) & ":" & Chr(34) & rsEFlng.Fields("txt5").Value & "" & Chr(34) & "")
                        ' This sum is written later as IncNotChrgblToTax and is also added into
                        ' TotalExemptInc.
                        IncNotChrgblDTAA = IncNotChrgblDTAA + Val(rsEFlng.Fields("num1").Value & "")
                        rsEFlng.MoveNext()
                        If rsEFlng.EOF Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If
                    Loop
                    WriteJSON("]")
                    WriteJSON("},")
                End If
                rsEFlng.Close()
            End If

            ' The OthersInc list splits up the same Fig_5504 + Fig_5502 total that is later
            ' written as Others.
            If Val(rs.Fields("Fig_5504").Value & "") + Val(rs.Fields("Fig_5502").Value & "") > 0 Then
                WriteJSON(Chr(34) & "OthersInc" & Chr(34) & ":")
                WriteJSON("{")
                WriteJSON(Chr(34) & "OthersIncDtls" & Chr(34) & ":")
                WriteJSON("[")
                ' Only EXEMSPE rows whose txt1 is one of the listed section codes are itemised,
                ' and their txt2 amounts are subtracted from Fig_5504 to give the remaining
                ' "Others" entry.
                rsEFlng.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EXEMSPE' and (txt1='10(10D)' or txt1='10(11)' or txt1='10(12)' or txt1='10(12C)' or txt1='10(13)' or txt1='10(16)' or txt1='10(17)' or txt1='10(18)' or txt1='10(19)' or txt1='10(26)')", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsEFlng.RecordCount > 0 Then
                    rsEFlng.MoveFirst()
                    Do While Not rsEFlng.EOF
                        WriteJSON("{")
                        WriteJSON(Chr(34) & "NatureDesc" & Chr(34) & ":" & Chr(34) & rsEFlng.Fields("txt1").Value & "" & Chr(34) & ",")
                        ' The "###0" format rounds the amount to a whole number without group
                        ' separators.
                        WriteJSON(Chr(34) & "OthAmount" & Chr(34) & ":" & Format(Val(rsEFlng.Fields("txt2").Value & ""), "###0") & "")
                        WriteJSON("}")
                        OthersTDS = OthersTDS + Val(rsEFlng.Fields("txt2").Value & "")
                        rsEFlng.MoveNext()
                        If Not rsEFlng.EOF Then
                            WriteJSON(",")
                        End If
                    Loop
                    ' This uses the same test as the remainder block below, so a comma is written
                    ' only when that entry will follow. For example, if Fig_5504 is 50000 and the
                    ' itemised amounts total 30000, a remainder of 20000 follows; if they total
                    ' 50000, no remainder or comma is written.
                    If Val(rs.Fields("Fig_5504").Value & "") - OthersTDS > 0 Then
                        WriteJSON(",")
                    End If
                    ' SplitTDS records that the array already holds an element, so the dividend
                    ' entry needs a leading comma.
                    SplitTDS = True
                End If
                rsEFlng.Close()
                If Val(rs.Fields("Fig_5504").Value & "") - OthersTDS > 0 Then
                    WriteJSON("{")
                    WriteJSON(Chr(34) & "NatureDesc" & Chr(34) & ":" & Chr(34) & "OTH" & Chr(34) & ",")
                    WriteJSON(Chr(34) & "OthNatOfInc" & Chr(34) & ":" & Chr(34) & "Others" & Chr(34) & ",")
                    ' Arithmetic binds more tightly than &, so the subtraction happens before the
                    ' result is turned into text.
                    WriteJSON(Chr(34) & "OthAmount" & Chr(34) & ":" & Val(rs.Fields("Fig_5504").Value & "") - OthersTDS & "")
                    WriteJSON("}")
                    SplitTDS = True
                End If
                ' Fig_5502 is always written as one separate "Dividend" entry and is never
                ' itemised from efile rows.
                If Val(rs.Fields("Fig_5502").Value & "") > 0 Then
                    If SplitTDS = True Then
                        WriteJSON(",")
                    End If
                    WriteJSON("{")
                    WriteJSON(Chr(34) & "NatureDesc" & Chr(34) & ":" & Chr(34) & "OTH" & Chr(34) & ",")
                    WriteJSON(Chr(34) & "OthNatOfInc" & Chr(34) & ":" & Chr(34) & "Dividend" & Chr(34) & ",")
                    WriteJSON(Chr(34) & "OthAmount" & Chr(34) & ":" & Val(rs.Fields("Fig_5502").Value & "") & "")
                    WriteJSON("}")
                End If
                WriteJSON("]")
                WriteJSON("},")
            End If

            WriteJSON(Chr(34) & "InterestInc" & Chr(34) & ":" & Val(rs.Fields("Fig_5501").Value & "") & ",")
            WriteJSON(Chr(34) & "GrossAgriRecpt" & Chr(34) & ":" & Val(rs.Fields("num_10b_8").Value & "") & ",")
            WriteJSON(Chr(34) & "ExpIncAgri" & Chr(34) & ":" & Val(rs.Fields("num_10ba_8").Value & "") & ",")
            ' The unabsorbed agricultural loss is always written as 0.
            WriteJSON(Chr(34) & "UnabAgriLossPrev8" & Chr(34) & ":" & "0" & ",")
            WriteJSON(Chr(34) & "NetAgriIncOrOthrIncRule7" & Chr(34) & ":" & Val(rs.Fields("Fig_5505").Value & "") & ",")
            WriteJSON(Chr(34) & "Others" & Chr(34) & ":" & Val(rs.Fields("Fig_5504").Value & "") + Val(rs.Fields("Fig_5502").Value & "") & ",")
            WriteJSON(Chr(34) & "IncNotChrgblToTax" & Chr(34) & ":" & IncNotChrgblDTAA & ",")
            WriteJSON(Chr(34) & "PassThrIncNotChrgblTax" & Chr(34) & ":" & IncChrgeTaxSplRatePTI & ",")
            ' The total is Fig_5520 plus the DTAA and pass-through amounts; for example, 100000 +
            ' 20000 + 5000 gives 125000. As the last property, it has no trailing comma.
            WriteJSON(Chr(34) & "TotalExemptInc" & Chr(34) & ":" & Val(rs.Fields("Fig_5520").Value & "") + IncNotChrgblDTAA + IncChrgeTaxSplRatePTI & "")
            ' The trailing comma assumes that the code writing the enclosing object adds another
            ' key after ScheduleEI.
            WriteJSON("},")
        End If
        ' rs is closed only here, after its last use in the totals, while rsEFlng is closed after
        ' each list.
        rs.Close()
        rs = Nothing
        rsEFlng = Nothing
    End Sub
End Class
