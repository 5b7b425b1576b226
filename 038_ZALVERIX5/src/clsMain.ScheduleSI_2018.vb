' Builds the special-rate income rows for the current client and appends them to the passed
' DataSet. It reads two treaty amounts from the efile table, then up to four section slots (sec_n,
' rate_n, amtin_n, amttax_n) from ret_misc. From these it adds one summary row to the ScheduleSI
' table and a series of per-section rows to the SplCodeRateTax table. The class's Glcode selects
' the rows, GlYear switches year-dependent rows on, and con is the connection both queries use.
' The section rows follow a fixed order of categories; each category is written from its first
' matching slot or, for the early categories, as zero default rows.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class clsMain


    ''' <summary>
    ''' The DataSet must already hold tables named ScheduleSI and SplCodeRateTax with the columns
    ''' written here. Rows are only appended, never replaced, so a second call on the same DataSet
    ''' adds every row again.
    ''' </summary>
    Public Sub ScheduleSI_Details_2018(ByRef das As DataSet)

        ' Part A and Part B amounts from the DIV17 efile row: Part B is added to the tax total and
        ' Part A to the income total. Both stay 0 when that row does not exist.
        Dim dPartADTAA, dPartBDTAA As Double
        Dim SpltaxRatesTable As DataTable
        Dim dr As DataRow
        ' Number of the category being searched. After a slot row is written, SecReturn uses it to
        ' jump back to the label that follows that category's default rows.
        Dim iSecCase As Double

        Dim ScheduleSITable As New DataTable
        ' These are the DataSet's own tables, so rows added here reach the caller through das.
        ScheduleSITable = das.Tables("ScheduleSI")

        SpltaxRatesTable = New DataTable
        SpltaxRatesTable = das.Tables("SplCodeRateTax")


        Dim rs As Recordset
        rs = New Recordset
        dPartADTAA = 0
        dPartBDTAA = 0

        ' Single quotes in the code are doubled so the value can sit inside the SQL string
        ' literal. Only the first returned row is read.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'DIV17'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Appending "" turns a DBNull field into an empty string, which Val reads as 0; text
            ' such as "12.5abc" gives 12.5.
            dPartADTAA = Val(rs.Fields("txt1").Value & "")
            dPartBDTAA = Val(rs.Fields("txt2").Value & "")
        End If
        rs.Close()


        ' The same Recordset is reused, so it must be closed before the second Open. The
        ' client-side cursor is set before that Open so RecordCount is filled.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            '-------------Sec89 DTAA-----------
            If (Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "") + dPartBDTAA) = 0 Then
            Else

                ' This branch runs only when the four slot taxes plus Part B are non-zero. With a
                ' zero sum neither table gets any row for this client, not even the zero defaults
                ' below.
                dr = ScheduleSITable.NewRow
                ' The income total is filled only when GlYear begins with 2020 or later; a year
                ' starting 2019 leaves that column unset. The tax total is always filled.
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    dr("TotSplRateInc") = Val(rs.Fields("amtin_1").Value & "") + Val(rs.Fields("amtin_2").Value & "") + Val(rs.Fields("amtin_3").Value & "") + Val(rs.Fields("amtin_4").Value & "") + dPartADTAA
                End If
                ' Example: slot taxes 100, 0, 50, 0 with Part B 25 give 175. Slots whose code
                ' matches none of the categories below still count in this sum but get no section
                ' row of their own.
                dr("TotSplRateIncTax") = Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "") + dPartBDTAA
                dr("ScheduleSI_Id") = Val("49")
                dr("ZALVERIX5_Id") = Val("1")
                ScheduleSITable.Rows.Add(dr)

                ' This row (code "1", rate 1, zero amounts) is written whenever the summary row
                ' is, before any category search.
                dr = SpltaxRatesTable.NewRow
                dr("SecCode") = "1"
                dr("SplRatePercent") = "1"
                dr("SplRateInc") = "0"
                dr("SplRateIncTax") = "0"
                dr("ScheduleSI_Id") = Val("49")
                SpltaxRatesTable.Rows.Add(dr)

                ' Each category uses the same pattern. The slots are tested in order sec_1 to
                ' sec_4, and the first match jumps to its Sec_1_n writer, so a later slot with the
                ' same code gets no row. With no match, the category's default zero rows are
                ' written. Because Ret_k sits after those defaults, a match replaces them.
                iSecCase = 1
                If (rs.Fields("sec_1").Value & "" = "DTAA" Or rs.Fields("sec_1").Value & "" = "DTAAOS") Then GoTo Sec_1_1
                If (rs.Fields("sec_2").Value & "" = "DTAA" Or rs.Fields("sec_2").Value & "" = "DTAAOS") Then GoTo Sec_1_2
                If (rs.Fields("sec_3").Value & "" = "DTAA" Or rs.Fields("sec_3").Value & "" = "DTAAOS") Then GoTo Sec_1_3
                If (rs.Fields("sec_4").Value & "" = "DTAA" Or rs.Fields("sec_4").Value & "" = "DTAAOS") Then GoTo Sec_1_4
                ' Two defaults are written here, DTAAOS at rate 1 and 5B at 12.5. When any slot
                ' holds DTAA or DTAAOS, both are skipped, so no 5B row appears in that case.
                dr = SpltaxRatesTable.NewRow
                dr("SecCode") = "DTAAOS"
                dr("SplRatePercent") = "1"
                dr("SplRateInc") = 0
                dr("SplRateIncTax") = 0
                dr("ScheduleSI_Id") = Val("49")
                SpltaxRatesTable.Rows.Add(dr)
                dr = SpltaxRatesTable.NewRow
                dr("SecCode") = "5B"
                dr("SplRatePercent") = "12.5"
                dr("SplRateInc") = 0
                dr("SplRateIncTax") = 0
                dr("ScheduleSI_Id") = Val("49")
                SpltaxRatesTable.Rows.Add(dr)
Ret_1:
                iSecCase = 2
                If rs.Fields("sec_1").Value & "" = "111A" Then GoTo Sec_1_1
                If rs.Fields("sec_2").Value & "" = "111A" Then GoTo Sec_1_2
                If rs.Fields("sec_3").Value & "" = "111A" Then GoTo Sec_1_3
                If rs.Fields("sec_4").Value & "" = "111A" Then GoTo Sec_1_4
                dr = SpltaxRatesTable.NewRow
                dr("SecCode") = "1A"
                dr("SplRatePercent") = "15"
                dr("SplRateInc") = 0
                dr("SplRateIncTax") = 0
                dr("ScheduleSI_Id") = Val("49")
                SpltaxRatesTable.Rows.Add(dr)
Ret_2:
                iSecCase = 3
                ' Categories 3 and 4 both look for section 112 and split it by rate. A 112 slot at
                ' 20 is written here, and one at 10 in the next category. A 112 slot at any other
                ' rate matches neither and gets no row.
                If (rs.Fields("sec_1").Value & "" = "112" And (Val(rs.Fields("rate_1").Value & "") = 20)) Then GoTo Sec_1_1
                If (rs.Fields("sec_2").Value & "" = "112" And (Val(rs.Fields("rate_2").Value & "") = 20)) Then GoTo Sec_1_2
                If (rs.Fields("sec_3").Value & "" = "112" And (Val(rs.Fields("rate_3").Value & "") = 20)) Then GoTo Sec_1_3
                If (rs.Fields("sec_4").Value & "" = "112" And (Val(rs.Fields("rate_4").Value & "") = 20)) Then GoTo Sec_1_4
                dr = SpltaxRatesTable.NewRow
                dr("SecCode") = "21"
                dr("SplRatePercent") = "20"
                dr("SplRateInc") = 0
                dr("SplRateIncTax") = 0
                dr("ScheduleSI_Id") = Val("49")
                SpltaxRatesTable.Rows.Add(dr)
Ret_3:
                iSecCase = 4
                If (rs.Fields("sec_1").Value & "" = "112" And (Val(rs.Fields("rate_1").Value & "") = 10)) Then GoTo Sec_1_1
                If (rs.Fields("sec_2").Value & "" = "112" And (Val(rs.Fields("rate_2").Value & "") = 10)) Then GoTo Sec_1_2
                If (rs.Fields("sec_3").Value & "" = "112" And (Val(rs.Fields("rate_3").Value & "") = 10)) Then GoTo Sec_1_3
                If (rs.Fields("sec_4").Value & "" = "112" And (Val(rs.Fields("rate_4").Value & "") = 10)) Then GoTo Sec_1_4
                dr = SpltaxRatesTable.NewRow
                dr("SecCode") = "22"
                dr("SplRatePercent") = "10"
                dr("SplRateInc") = 0
                dr("SplRateIncTax") = 0
                dr("ScheduleSI_Id") = Val("49")
                SpltaxRatesTable.Rows.Add(dr)

                ' 21ciii has no lookup: from 2014 it is always a zero row, written after the 22
                ' default or, as SecReturn returns a 112 slot at 10% to Ret_4, after that row.
Ret_4:
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    dr = SpltaxRatesTable.NewRow
                    dr("SecCode") = "21ciii"
                    dr("SplRatePercent") = "10"
                    dr("SplRateInc") = "0"
                    dr("SplRateIncTax") = "0"
                    dr("ScheduleSI_Id") = Val("49")
                    SpltaxRatesTable.Rows.Add(dr)
                End If
                iSecCase = 5
                ' A 115BB slot at rate 30 returns to Ret_5, which lies after both the 5BB default
                ' and the 5ADii row. A match therefore drops the 5ADii row as well as the default.
                If (rs.Fields("sec_1").Value & "" = "115BB" And (Val(rs.Fields("rate_1").Value & "") = 30)) Then GoTo Sec_1_1
                If (rs.Fields("sec_2").Value & "" = "115BB" And (Val(rs.Fields("rate_2").Value & "") = 30)) Then GoTo Sec_1_2
                If (rs.Fields("sec_3").Value & "" = "115BB" And (Val(rs.Fields("rate_3").Value & "") = 30)) Then GoTo Sec_1_3
                If (rs.Fields("sec_4").Value & "" = "115BB" And (Val(rs.Fields("rate_4").Value & "") = 30)) Then GoTo Sec_1_4
                dr = SpltaxRatesTable.NewRow
                dr("SecCode") = "5BB"
                dr("SplRatePercent") = "30"
                dr("SplRateInc") = 0
                dr("SplRateIncTax") = 0
                dr("ScheduleSI_Id") = Val("49")
                SpltaxRatesTable.Rows.Add(dr)

                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    dr = SpltaxRatesTable.NewRow
                    dr("SecCode") = "5ADii"
                    dr("SplRatePercent") = "30"
                    dr("SplRateInc") = "0"
                    dr("SplRateIncTax") = "0"
                    dr("ScheduleSI_Id") = Val("49")
                    SpltaxRatesTable.Rows.Add(dr)
                End If
Ret_5:
Ret_6:
                ' From here on the categories have no default rows. With no matching slot, control
                ' falls into the next test, so these sections appear only when a slot carries
                ' their code, and for 5BBD and 115BBE also the stated rate.
                iSecCase = 7
                If (rs.Fields("sec_1").Value & "" = "5BBD" And (Val(rs.Fields("rate_1").Value & "") = 15)) Then GoTo Sec_1_1
                If (rs.Fields("sec_2").Value & "" = "5BBD" And (Val(rs.Fields("rate_2").Value & "") = 15)) Then GoTo Sec_1_2
                If (rs.Fields("sec_3").Value & "" = "5BBD" And (Val(rs.Fields("rate_3").Value & "") = 15)) Then GoTo Sec_1_3
                If (rs.Fields("sec_4").Value & "" = "5BBD" And (Val(rs.Fields("rate_4").Value & "") = 15)) Then GoTo Sec_1_4
Ret_7:
                iSecCase = 8
                If (rs.Fields("sec_1").Value & "" = "115BBE" And (Val(rs.Fields("rate_1").Value & "") = 30)) Then GoTo Sec_1_1
                If (rs.Fields("sec_2").Value & "" = "115BBE" And (Val(rs.Fields("rate_2").Value & "") = 30)) Then GoTo Sec_1_2
                If (rs.Fields("sec_3").Value & "" = "115BBE" And (Val(rs.Fields("rate_3").Value & "") = 30)) Then GoTo Sec_1_3
                If (rs.Fields("sec_4").Value & "" = "115BBE" And (Val(rs.Fields("rate_4").Value & "") = 30)) Then GoTo Sec_1_4
Ret_8:
                iSecCase = 9
                If rs.Fields("sec_1").Value & "" = "4A1" Then GoTo Sec_1_1
                If rs.Fields("sec_2").Value & "" = "4A1" Then GoTo Sec_1_2
                If rs.Fields("sec_3").Value & "" = "4A1" Then GoTo Sec_1_3
                If rs.Fields("sec_4").Value & "" = "4A1" Then GoTo Sec_1_4
Ret_9:
                iSecCase = 10
                If rs.Fields("sec_1").Value & "" = "5A1b2" Then GoTo Sec_1_1
                If rs.Fields("sec_2").Value & "" = "5A1b2" Then GoTo Sec_1_2
                If rs.Fields("sec_3").Value & "" = "5A1b2" Then GoTo Sec_1_3
                If rs.Fields("sec_4").Value & "" = "5A1b2" Then GoTo Sec_1_4
Ret_10:
                iSecCase = 11
                If rs.Fields("sec_1").Value & "" = "7A" Then GoTo Sec_1_1
                If rs.Fields("sec_2").Value & "" = "7A" Then GoTo Sec_1_2
                If rs.Fields("sec_3").Value & "" = "7A" Then GoTo Sec_1_3
                If rs.Fields("sec_4").Value & "" = "7A" Then GoTo Sec_1_4
Ret_11:
                iSecCase = 12
                If rs.Fields("sec_1").Value & "" = "5A1b1" Then GoTo Sec_1_1
                If rs.Fields("sec_2").Value & "" = "5A1b1" Then GoTo Sec_1_2
                If rs.Fields("sec_3").Value & "" = "5A1b1" Then GoTo Sec_1_3
                If rs.Fields("sec_4").Value & "" = "5A1b1" Then GoTo Sec_1_4
Ret_12:
                iSecCase = 13
                If rs.Fields("sec_1").Value & "" = "5A1a" Then GoTo Sec_1_1
                If rs.Fields("sec_2").Value & "" = "5A1a" Then GoTo Sec_1_2
                If rs.Fields("sec_3").Value & "" = "5A1a" Then GoTo Sec_1_3
                If rs.Fields("sec_4").Value & "" = "5A1a" Then GoTo Sec_1_4
                ' Reached when no slot is 5A1a, and it skips the writers. When a 5A1a slot does
                ' match, its row is written, and because SecReturn has no case 13, control leaves
                ' the Select and also ends at SkipSec.
                GoTo SkipSec
' Each writer copies one slot. The code comes from ChkSecCode, given the slot's raw section text
' and numeric rate; rate, income and tax come from the slot's own fields, 0 when empty. The
' section value cannot be DBNull here, since the slot reached this writer by matching a code.
Sec_1_1:
                dr = SpltaxRatesTable.NewRow
                dr("SecCode") = ChkSecCode(rs.Fields("sec_1").Value, Val(rs.Fields("rate_1").Value & ""))
                dr("SplRatePercent") = Val(rs.Fields("rate_1").Value & "")
                dr("SplRateInc") = Val(rs.Fields("amtin_1").Value & "")
                dr("SplRateIncTax") = Val(rs.Fields("amttax_1").Value & "")
                dr("ScheduleSI_Id") = Val("49")
                SpltaxRatesTable.Rows.Add(dr)
                GoTo SecReturn
Sec_1_2:
                dr = SpltaxRatesTable.NewRow
                dr("SecCode") = ChkSecCode(rs.Fields("sec_2").Value, Val(rs.Fields("rate_2").Value & ""))
                dr("SplRatePercent") = Val(rs.Fields("rate_2").Value & "")
                dr("SplRateInc") = Val(rs.Fields("amtin_2").Value & "")
                dr("SplRateIncTax") = Val(rs.Fields("amttax_2").Value & "")
                dr("ScheduleSI_Id") = Val("49")
                SpltaxRatesTable.Rows.Add(dr)
                GoTo SecReturn
Sec_1_3:
                dr = SpltaxRatesTable.NewRow
                dr("SecCode") = ChkSecCode(rs.Fields("sec_3").Value, Val(rs.Fields("rate_3").Value & ""))
                dr("SplRatePercent") = Val(rs.Fields("rate_3").Value & "")
                dr("SplRateInc") = Val(rs.Fields("amtin_3").Value & "")
                dr("SplRateIncTax") = Val(rs.Fields("amttax_3").Value & "")
                dr("ScheduleSI_Id") = Val("49")
                SpltaxRatesTable.Rows.Add(dr)
                GoTo SecReturn
Sec_1_4:
                dr = SpltaxRatesTable.NewRow
                dr("SecCode") = ChkSecCode(rs.Fields("sec_4").Value, Val(rs.Fields("rate_4").Value & ""))
                dr("SplRatePercent") = Val(rs.Fields("rate_4").Value & "")
                dr("SplRateInc") = Val(rs.Fields("amtin_4").Value & "")
                dr("SplRateIncTax") = Val(rs.Fields("amttax_4").Value & "")
                dr("ScheduleSI_Id") = Val("49")
                SpltaxRatesTable.Rows.Add(dr)
' Sends control back to the label after the category that made the match. Each category's
' code-and-rate test is distinct, so any one slot is written at most once.
SecReturn:
                Select Case iSecCase
                    Case 1
                        GoTo Ret_1
                    Case 2
                        GoTo Ret_2
                    Case 3
                        GoTo Ret_3
                    Case 4
                        GoTo Ret_4
                    Case 5
                        GoTo Ret_5
                    Case 6
                        GoTo Ret_6
                    Case 7
                        GoTo Ret_7
                    Case 8
                        GoTo Ret_8
                    Case 9
                        GoTo Ret_9
                    Case 10
                        GoTo Ret_10
                    Case 11
                        GoTo Ret_11
                    Case 12
                        GoTo Ret_12
                End Select
SkipSec:

            End If
        End If
        ' Runs whether or not a ret_misc row was found, so the Recordset is always closed before
        ' it is released.
        rs.Close()

        rs = Nothing
    End Sub

End Class
