' Writes the ScheduleEI exempt-income object of the JSON return from efile and ret_misc rows for
' the current Glcode, passing each fragment to WriteJSON. It first checks whether DTAA rows exist,
' then opens ret_misc, and writes the schedule only when either source has rows. Inside, it writes
' the agricultural land list, then the DTAA list, whose amounts are summed into TotAmtIncDTAA. It
' then writes OthersInc and the summary figures, which depend on that total and on the year read
' from the first four characters of GlYear. Commas are written by hand, so the order of writes
' decides whether the JSON is valid.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form
    Private Sub SchEIJSON()
        ' Set once an OthersInc entry has been written, so the later demerger entry knows it must
        ' write a separating comma first.
        Dim GrosAgriRecp As Boolean
        Dim TT As ADODB.Recordset
        TT = New ADODB.Recordset
        TT.CursorLocation = CursorLocationEnum.adUseClient
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Holds the 10(10D) amount that is taken off Fig_5504 before the Others entry is sized; it
        ' stays 0 when there is no 10(10D) row.
        Dim AmtIncDTAA As Double
        Dim TotAmtIncDTAA As Double
        Dim IncDTAA As Boolean
        IncDTAA = False
        ' Single quotes in Glcode are doubled so the code stays inside the SQL literal. Only the
        ' presence of DTAA rows is tested here; the rows are read again further down.
        TT.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DTAA_IE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If TT.RecordCount > 0 Then
            IncDTAA = True
        End If
        TT.Close()
        ' TT stays open until the end, and its first row supplies every Fig_ and num_ figure
        ' below. RecordCount is usable because the cursor is client-side.
        TT.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If TT.RecordCount > 0 Or IncDTAA Then
            WriteJSON(Chr(34) & "ScheduleEI" & Chr(34) + ":")
            WriteJSON("{")
            ' Each agricultural land row becomes one object in ExcNetAgriIncDtls; with no rows,
            ' the key is left out entirely.
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'AGRI_LAND'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON(Chr(34) & "ExcNetAgriInc" & Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) & "ExcNetAgriIncDtls" & Chr(34) + ":")
                WriteJSON("[")
                Do While Not rs.EOF
                    WriteJSON("{")
                    WriteJSON(Chr(34) & "NameOfDistrict" & Chr(34) + ":" & Chr(34) & JsonText(rs.Fields("txt1").Value) & Chr(34) & ",")
                    ' Val turns a blank or non-numeric pin code or area into 0, so the JSON number
                    ' stays valid.
                    WriteJSON(Chr(34) & "PinCode" & Chr(34) + ":" & Val(rs.Fields("txt2").Value & "") & ",")
                    WriteJSON(Chr(34) & "MeasurementOfLand" & Chr(34) + ":" & Val(rs.Fields("txt3").Value & "") & ",")
                    ' Only the exact text "False" gives H; any other value, including an empty
                    ' field, gives O. The irrigation flag below follows the same rule with RF and
                    ' IRG.
                    If rs.Fields("txt4").Value & "" = "False" Then
                        WriteJSON(Chr(34) & "AgriLandOwnedFlag" & Chr(34) + ":" & Chr(34) & "H" & Chr(34) & ",")
                    Else
                        WriteJSON(Chr(34) & "AgriLandOwnedFlag" & Chr(34) + ":" & Chr(34) & "O" & Chr(34) & ",")
                    End If
                    If rs.Fields("txt5").Value & "" = "False" Then
                        WriteJSON(Chr(34) & "AgriLandIrrigatedFlag" & Chr(34) + ":" & Chr(34) & "RF" & Chr(34))
                    Else
                        WriteJSON(Chr(34) & "AgriLandIrrigatedFlag" & Chr(34) + ":" & Chr(34) & "IRG" & Chr(34))
                    End If
                    ' The cursor moves before the brace is closed so the EOF test can leave the
                    ' comma off the last element.
                    rs.MoveNext()
                    If rs.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("]")
                ' The trailing comma is safe because the InterestInc to TotalExemptInc keys are
                ' always written after this block in both branches.
                WriteJSON("},")
            End If
            rs.Close()
            If IncDTAA Then
                ' The rows are read into rs because TT now holds the ret_misc row needed later.
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DTAA_IE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                    WriteJSON(Chr(34) & "IncNotChrgblAsPerDTAA" & Chr(34) + ":")
                    WriteJSON("{")
                    WriteJSON(Chr(34) & "IncNotChrgblAsPerDTAADtls" & Chr(34) & ":")
                    WriteJSON("[")
                    Do While Not rs.EOF
                        WriteJSON("{")
                        WriteJSON(Chr(34) & "AmountOfIncome" & Chr(34) & ":" & Val(rs.Fields("num1").Value & "") & ",")
                        WriteJSON(Chr(34) & "CountryName" & Chr(34) & ":" & Chr(34) & JsonText(rs.Fields("txt2").Value) & Chr(34) & ",")
                        ' Country code, article, head and TRC flag are written raw, without
                        ' JsonText, unlike the country name.
                        WriteJSON(Chr(34) & "CountryCode" & Chr(34) & ":" & Chr(34) & rs.Fields("txt6").Value & "" & Chr(34) & ",")
                        WriteJSON(Chr(34) & "ArticleOfDTAA" & Chr(34) & ":" & Chr(34) & rs.Fields("txt3").Value & "" & Chr(34) & ",")
                        WriteJSON(Chr(34) & "HeadOfIncome" & Chr(34) & ":" & Chr(34) & rs.Fields("txt4").Value & "" & Chr(34) & ",")
                        WriteJSON(Chr(34) & "TRCFlag" & Chr(34) & ":" & Chr(34) & rs.Fields("txt5").Value & "" & Chr(34) & "")
                        ' Running DTAA total. For example, rows of 3000 and 2000 give 5000, which
                        ' goes into OthersInc before 2023 and into IncChrgblAsPerDTAA from 2023.
                        TotAmtIncDTAA = TotAmtIncDTAA + Val(rs.Fields("num1").Value & "")
                        rs.MoveNext()
                        If rs.EOF Then
                            WriteJSON("}")
                        Else
                            WriteJSON("},")
                        End If
                    Loop
                    WriteJSON("]")
                    WriteJSON("},")
                End If
                rs.Close()
            End If
            If TT.RecordCount > 0 Then
                ' OthersInc is written only when Fig_5504 plus Fig_5502 (plus the DTAA total before
                ' 2023) is positive.
                If Val(TT.Fields("Fig_5504").Value & "") + Val(TT.Fields("Fig_5502").Value & "") + IIf(Val(Mid(GlYear, 1, 4)) < 2023, TotAmtIncDTAA, 0) > 0 Then
                    WriteJSON(Chr(34) & "OthersInc" & Chr(34) + ":")
                    WriteJSON("{")
                    WriteJSON(Chr(34) & "OthersIncDtls" & Chr(34) + ":")
                    WriteJSON("[")
                    ' Only the first 10(10D) exemption row is used, even if several match.
                    rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EXEMSPE' and txt1='10(10D)'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rs.RecordCount > 0 Then
                        WriteJSON("{")
                        ' Years up to 2021 use the key OthNatOfInc; later years use NatureExempt
                        ' with the code OTH in place of Others.
                        If Val(Mid(GlYear, 1, 4)) <= 2021 Then
                            WriteJSON(Chr(34) & "OthNatOfInc" & Chr(34) & ":" & Chr(34) & "10(10D)" & Chr(34) & ",")
                        Else
                            WriteJSON(Chr(34) & "NatureExempt" & Chr(34) & ":" & Chr(34) & "10(10D)" & Chr(34) & ",")
                        End If
                        WriteJSON(Chr(34) & "OthAmount" & Chr(34) & ":" & (Format(Val(rs.Fields("txt2").Value & ""), "###0") & ""))
                        WriteJSON("}")
                        ' The comma is written only when the Others entry below will follow,
                        ' because that entry tests the same difference. For example, Fig_5504 =
                        ' 50000 and 10(10D) = 20000 give 30000, so a comma is written and then an
                        ' Others entry of 30000.
                        If Val(TT.Fields("Fig_5504").Value & "") - Val(rs.Fields("txt2").Value & "") > 0 Then
                            WriteJSON(",")
                        End If
                        AmtIncDTAA = Val(rs.Fields("txt2").Value & "")
                        GrosAgriRecp = True
                    End If
                    rs.Close()
                    ' Without a 10(10D) row, AmtIncDTAA is still 0, so all of Fig_5504 goes into
                    ' this entry.
                    If Val(TT.Fields("Fig_5504").Value & "") - AmtIncDTAA > 0 Then
                        WriteJSON("{")
                        If Val(Mid(GlYear, 1, 4)) <= 2021 Then
                            WriteJSON(Chr(34) & "OthNatOfInc" & Chr(34) & ":" & Chr(34) & "Others" & Chr(34) & ",")
                        Else
                            WriteJSON(Chr(34) & "NatureExempt" & Chr(34) & ":" & Chr(34) & "OTH" & Chr(34) & ",")
                        End If
                        WriteJSON(Chr(34) & "OthAmount" & Chr(34) & ":" & (Val(TT.Fields("Fig_5504").Value & "") - AmtIncDTAA & ""))
                        WriteJSON("}")
                        GrosAgriRecp = True
                    End If
                    '//Other Exempt income Demerger
                    If Val(TT.Fields("Fig_5502").Value & "") + IIf(Val(Mid(GlYear, 1, 4)) < 2023, TotAmtIncDTAA, 0) > 0 And Val(Mid(GlYear, 1, 4)) < 2024 Then
                        If GrosAgriRecp Then
                            WriteJSON(",")
                        End If
                        WriteJSON("{")
                        If Val(Mid(GlYear, 1, 4)) <= 2021 Then
                            WriteJSON(Chr(34) & "OthNatOfInc" & Chr(34) & ":" & Chr(34) & "Others" & Chr(34) & ",")
                        Else
                            WriteJSON(Chr(34) & "NatureExempt" & Chr(34) & ":" & Chr(34) & "OTH" & Chr(34) & ",")
                        End If
                        ' Example for 2022: Fig_5502 = 10000 and a DTAA total of 5000 give 15000;
                        ' with Fig_5502 = 0 the entry holds the DTAA total alone.
                        WriteJSON(Chr(34) & "OthAmount" & Chr(34) & ":" & (Val(TT.Fields("Fig_5502").Value & "") + IIf(Val(Mid(GlYear, 1, 4)) < 2023, TotAmtIncDTAA, 0) & ""))
                        WriteJSON("}")
                    End If
                    WriteJSON("]")
                    ' The leading comma separates the dividend keys from the closed OthersIncDtls
                    ' array.
                    If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                        WriteJSON("," & Chr(34) & "NatureofDescDivName" & Chr(34) + ":" & Chr(34) & "Dividend" & Chr(34) & ",")
                        WriteJSON(Chr(34) & "OthDividendAmt" & Chr(34) + ":" + (Val(TT.Fields("Fig_5502").Value & "") & ""))
                    End If
                    WriteJSON("},")
                End If
                WriteJSON(Chr(34) & "InterestInc" & Chr(34) & ":" & (Val(TT.Fields("Fig_5501").Value & "") & ","))
                WriteJSON(Chr(34) & "GrossAgriRecpt" & Chr(34) + ":" + (Val(TT.Fields("num_10b_8").Value & "") & ","))
                WriteJSON(Chr(34) & "ExpIncAgri" & Chr(34) + ":" + (Val(TT.Fields("num_10ba_8").Value & "") & ","))
                ' The previous-years agricultural loss is always reported as zero.
                WriteJSON(Chr(34) & "UnabAgriLossPrev8" + Chr(34) + ":" + "0" + ",")
                WriteJSON(Chr(34) & "NetAgriIncOrOthrIncRule7" & Chr(34) + ":" + (Val(TT.Fields("Fig_5505").Value & "") & ","))
                ' Others adds Fig_5504 and Fig_5502 but never the DTAA total, even in years when
                ' OthersInc includes it.
                WriteJSON(Chr(34) & "Others" & Chr(34) & ":" & ((Val(TT.Fields("Fig_5504").Value & "") + Val(TT.Fields("Fig_5502").Value & "")) & ","))
                If Val(Mid(GlYear, 1, 4)) >= 2023 Then
                    WriteJSON(Chr(34) & "IncChrgblAsPerDTAA" & Chr(34) & ":" & (TotAmtIncDTAA & "") & ",")
                End If
                WriteJSON(Chr(34) & "PassThrIncNotChrgblTax" & Chr(34) & ":0" & ",")

                ' TotalExemptInc is copied from Fig_5520 rather than summed from the figures
                ' above, and it is the last key, so it has no comma.
                WriteJSON(Chr(34) & "TotalExemptInc" & Chr(34) & ":" & (Val(TT.Fields("Fig_5520").Value & "") & ""))
            Else
                ' There is no ret_misc row, so the schedule exists only because of DTAA rows:
                ' every figure is zero except the DTAA total.
                WriteJSON(Chr(34) & "InterestInc" & Chr(34) & ":0" & ",")
                WriteJSON(Chr(34) & "GrossAgriRecpt" & Chr(34) & ":0" & ",")
                WriteJSON(Chr(34) & "ExpIncAgri" & Chr(34) & ":0" & ",")
                WriteJSON(Chr(34) & "UnabAgriLossPrev8" + Chr(34) + ":0" + ",")
                WriteJSON(Chr(34) & "NetAgriIncOrOthrIncRule7" + Chr(34) + ":0" + ",")
                WriteJSON(Chr(34) & "Others" + Chr(34) & ":0" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2023 Then
                    WriteJSON(Chr(34) & "IncChrgblAsPerDTAA" & Chr(34) & ":" & (TotAmtIncDTAA & "") & ",")
                End If
                WriteJSON(Chr(34) & "PassThrIncNotChrgblTax" + Chr(34) & ":0" + ",")
                ' With no ret_misc figures, the exempt total is just the DTAA total.
                WriteJSON(Chr(34) & "TotalExemptInc" & Chr(34) & ":" & (TotAmtIncDTAA & "") & "")
            End If
            ' The trailing comma assumes further keys follow ScheduleEI in the enclosing object.
            WriteJSON("},")
        End If
        ' TT is closed only here, since it is opened in every path at the ret_misc query.
        TT.Close()
        TT = Nothing
        rs = Nothing
    End Sub
End Class
