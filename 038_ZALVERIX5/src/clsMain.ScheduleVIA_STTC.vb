' Builds the Chapter VI-A deduction rows and the securities transaction tax rows of a dataset, and
' maps tax sections to short codes. Values come from ret_misc, efile and ret_eret records looked
' up by Glcode through the shared connection con. The year is taken from the first four characters
' of GlYear and decides which fields are filled. ScheduleVIA_Details adds a ScheduleVIA row and a
' DeductUndChapVIA row linked by id 953. It also writes its totals to DedTot1, DedTot2 and
' DedTot3. ScheduleSTTC_Details does the same for ScheduleSTTC and IncChrgSTT with id 954, but
' only for years before 2014.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ADODB
Partial Public Class clsMain
	
    ''' <summary>
    ''' Only the first ret_misc row for Glcode is used. If there is none, no rows are added and all
    ''' three DedTot fields become zero.
    ''' </summary>
    Public Sub ScheduleVIA_Details(ByRef das As DataSet)
        Dim dt2Row As DataRow
        Dim dt2 As DataTable
        Dim Rsdata, Rsdata2 As ADODB.Recordset


        Dim TmpTot1 As Double
        Dim TmpTot2 As Double
        Dim TmpTot3 As Double
        Dim ScDt As DataTable
        Dim ScDr As DataRow
        ' Starting at zero means DedTot1-3 end up 0 when no record exists or the year is before
        ' 2014.
        TmpTot1 = 0
        TmpTot2 = 0
        TmpTot3 = 0
        ScDt = New DataTable
        ScDt = das.Tables("ScheduleVIA")
        dt2 = New DataTable
        dt2 = das.Tables("DeductUndChapVIA")

        Rsdata = New ADODB.Recordset
        ' A client-side cursor makes RecordCount give a real count, which the checks below rely
        ' on.
        Rsdata.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Rsdata2 = New ADODB.Recordset
        Rsdata2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Doubling any apostrophe keeps a Glcode such as O'Neil inside the SQL string literal.
        Rsdata.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rsdata.RecordCount > 0 Then
            Rsdata.MoveFirst()
            ScDr = ScDt.NewRow
            ' Id 953 links this parent row to the DeductUndChapVIA row, which gets the same id
            ' below.
            ScDr.Item("ScheduleVIA_Id") = Val("953")
            ScDr.Item("ZALVERIX5_Id") = Val("1")

            ScDt.Rows.Add(ScDr)

            dt2Row = dt2.NewRow
            dt2Row.Item("Section80G") = Val(Rsdata.Fields("fig_242").Value & "")
            ' Val on the first four characters turns "2015-16" into 2015, so 80GGA is left unset
            ' for 2014 to 2019. A non-numeric year gives 0, which counts as before 2014.
            If Val(Mid(GlYear, 1, 4)) < 2014 Or Val(Mid(GlYear, 1, 4)) >= 2020 Then
                dt2Row.Item("Section80GGA") = Val(Rsdata.Fields("fig_248").Value & "")
            End If
            dt2Row.Item("Section80GGC") = Val(Rsdata.Fields("fig_264").Value & "")
            dt2Row.Item("Section80IA") = Val(Rsdata.Fields("fig_292").Value & "")
            dt2Row.Item("Section80IB") = Val(Rsdata.Fields("fig_295").Value & "")
            dt2Row.Item("Section80IC") = Val(Rsdata.Fields("fig_252").Value & "")
            ' Before 2012, 80JJA comes from fig_256. From 2012 on it defaults to 0 and is replaced
            ' by efile num1 when a row exists, and fig_256 goes to 80ID instead, but only up to
            ' 2016.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                dt2Row.Item("Section80JJA") = Val(Rsdata.Fields("fig_256").Value & "")
            Else
                dt2Row.Item("Section80JJA") = Val("0")
                ' Rsdata2 is reused for a second query, so it must be closed before it is opened
                ' again.
                Rsdata2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '80JJA'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If Rsdata2.RecordCount > 0 Then
                    Rsdata2.MoveFirst()
                    dt2Row.Item("Section80JJA") = Val(Rsdata2.Fields("num1").Value & "")
                End If
                Rsdata2.Close()

                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    dt2Row.Item("Section80ID") = Val(Rsdata.Fields("fig_256").Value & "")
                End If

            End If
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                dt2Row.Item("Section80JJAA") = Val(Rsdata.Fields("fig_257").Value & "")

            End If
            dt2Row.Item("Section80LA") = Val("0")
            dt2Row.Item("Section80P") = Val(Rsdata.Fields("fig_283").Value & "")
            ' The reported total is taken straight from fig_747 and is not the sum of the section
            ' columns.
            dt2Row.Item("TotalChapVIADeductions") = Val(Rsdata.Fields("fig_747").Value & "")
            dt2Row.Item("ScheduleVIA_Id") = Val("953")
            Rsdata2.Open("select * from ret_eret where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Rsdata2.RecordCount > 0 Then
                Rsdata2.MoveFirst()
                dt2Row.Item("Section80IAB") = Val(Rsdata2.Fields("f_80iab").Value & "")
            Else
                dt2Row.Item("Section80IAB") = Val("0")
            End If
            Rsdata2.Close()
            ' The part B and C totals are only computed from 2014 on. Before that,
            ' totpartbchaptervia and totpartcchaptervia are left unset.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                ' TmpTot1 adds thirteen ret_misc fields. fig_248 is counted here even in years
                ' where Section80GGA was left unset.
                TmpTot1 = Val(Rsdata.Fields("fig_264").Value & "") + Val(Rsdata.Fields("fig_248").Value & "") + Val(Rsdata.Fields("fig_243").Value & "") + Val(Rsdata.Fields("fig_242").Value & "")
                TmpTot1 = TmpTot1 + Val(Rsdata.Fields("fig_239").Value & "") + Val(Rsdata.Fields("fig_240").Value & "") + Val(Rsdata.Fields("fig_237").Value & "") + Val(Rsdata.Fields("fig_236").Value & "") + Val(Rsdata.Fields("fig_80CCF").Value & "") + Val(Rsdata.Fields("fig_235").Value & "") + Val(Rsdata.Fields("fig_262").Value & "")
                TmpTot1 = TmpTot1 + Val(Rsdata.Fields("num_933").Value & "") + Val(Rsdata.Fields("fig_8810").Value & "")
                '   80IA,80IB,80IC,80JJA
                TmpTot2 = Val(Rsdata.Fields("fig_292").Value & "") + Val(Rsdata.Fields("fig_295").Value & "") + Val(Rsdata.Fields("fig_252").Value & "") + Val(Rsdata.Fields("fig_256").Value & "") + Val(dt2Row.Item("Section80JJA") & "") + Val(Rsdata.Fields("fig_282").Value & "") + Val(Rsdata.Fields("fig_275").Value & "") + Val(dt2Row.Item("Section80IAB") & "")
                ' This uses the same year test as the one that filled Section80JJAA, so the value
                ' is only read back when it was set.
                If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                    TmpTot2 = TmpTot2 + Val(dt2Row.Item("Section80JJAA") & "")
                End If
                TmpTot2 = TmpTot2 + Val(Rsdata.Fields("fig_283").Value & "")

                ' TmpTot3 goes only to DedTot3 and is never stored in a row.
                TmpTot3 = Val(Rsdata.Fields("fig_8815").Value & "")

                dt2Row.Item("totpartbchaptervia") = TmpTot1
                dt2Row.Item("totpartcchaptervia") = TmpTot2
            End If
            dt2.Rows.Add(dt2Row)
        End If

        Rsdata.Close()
        Rsdata = Nothing


        ' These class-level fields are overwritten on every call, with zeros if no data was found.
        DedTot1 = TmpTot1
        DedTot2 = TmpTot2
        DedTot3 = TmpTot3
    End Sub

    Public Sub ScheduleSTTC_Details(ByRef das As DataSet)
        Dim dt2 As DataTable
        Dim dr1 As DataRow
        Dim Rsdata As ADODB.Recordset
        Dim dt1 As DataTable
        Dim dt2Row As DataRow
        ' From 2014 on this does nothing: no STTC rows are added and no query runs.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then

        Else
            dt1 = New DataTable
            dt1 = das.Tables("ScheduleSTTC")
            dt2 = New DataTable
            dt2 = das.Tables("IncChrgSTT")
            Rsdata = New ADODB.Recordset
            Rsdata.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Rsdata.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Rsdata.RecordCount > 0 Then
                Rsdata.MoveFirst()
                dt2Row = dt1.NewRow
                dt2Row.Item("TaxPaySTTAvgRate") = Val(Rsdata.Fields("fig_8915").Value & "")
                dt2Row.Item("STTPaid") = Val(Rsdata.Fields("fig_8920").Value & "")
                dt2Row.Item("RebateUs88E") = Val(Rsdata.Fields("fig_8930").Value & "")
                ' Id 954 links this row to the IncChrgSTT row built next.
                dt2Row.Item("ScheduleSTTC_Id") = Val("954")
                dt2Row.Item("ZALVERIX5_Id") = Val("1")
                dt1.Rows.Add(dt2Row)

                dr1 = dt2.NewRow
                dr1.Item("STTNonSpecBusUsA34") = Val(Rsdata.Fields("fig_8900").Value & "")
                dr1.Item("STTSpecBusUsB38") = Val(Rsdata.Fields("fig_8905").Value & "")
                dr1.Item("TotChrgAmtSTT") = Val(Rsdata.Fields("fig_8910").Value & "")
                dr1.Item("ScheduleSTTC_Id") = Val("954")
                dt2.Rows.Add(dr1)

            End If
            Rsdata.Close()
            Rsdata = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns "1A" for any pair not matched below. For example, "112" with rate 15, or "5BBD" with
    ''' rate 10, both give "1A". String matches are exact and case-sensitive, and rates must be
    ''' equal exactly.
    ''' </summary>
    Public Function ChkSecCode(ByVal TempSec As String, ByVal TempRate As Double) As String
        ChkSecCode = "1A"
        If TempSec = "111A" Then
            ChkSecCode = "1A"
        Else
            If TempSec = "112" And TempRate = 20 Then
                ChkSecCode = "21"
            Else
                If TempSec = "112" And TempRate = 10 Then
                    ChkSecCode = "22"
                Else
                    If TempSec = "115BB" And TempRate = 30 Then
                        ChkSecCode = "5BB"
                    Else
                        If TempSec = "5BBD" And TempRate = 15 Then
                            ChkSecCode = "5BBD"
                        Else
                            If TempSec = "115BBE" And TempRate = 30 Then
                                ChkSecCode = "5BBE"
                            Else
                                If TempSec = "112A" And TempRate = 10 Then
                                    ChkSecCode = "2A"
                                Else
                                    ' These section codes are returned unchanged whatever the rate
                                    ' is.
                                    If TempSec = "DTAA" Or TempSec = "4A1" Or TempSec = "5A1b2" Or TempSec = "7A" Or TempSec = "5A1b1" Or TempSec = "5A1a" Then
                                        ChkSecCode = TempSec
                                    Else

                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            End If
        End If

    End Function

End Class
