' Copies stored return figures for the client in Glcode into a caller-supplied DataSet, reading
' through the shared Connection2. ScheduleVIA_Details reads the first ret_misc row and several
' typed efile rows into one DeductUndChapVIA row. ScheduleSPI_Details turns ret_taxes rows of type
' CLUB into SpecifiedPerson rows. Both add a parent row and give their detail rows the same fixed
' Id to link them, and which columns are filled depends on the year taken from the first four
' characters of Glyear. ScheduleVIA_Details also sets shared globals (GLTOT6A, GL80COld, GL80D,
' GL80D_CAT, GL80DD, GL80DDB, GL80U).
Imports ADODB
Partial Public Class clsMain
    ''' <summary>
    ''' The DataSet must already hold ScheduleVIA and DeductUndChapVIA tables with the named
    ''' columns; when no ret_misc row exists, neither table gets a row and GLTOT6A stays 0.
    ''' </summary>
    Sub ScheduleVIA_Details(ByRef das As DataSet)
        Dim dtX As New DataTable
        Dim drWX As DataRow
        Dim dtX1 As New DataTable
        Dim drWX1 As DataRow
        ' GLTOT6A is a running total that is reset on each call and then built up as each amount
        ' is written below.
        GLTOT6A = 0
        dtX = das.Tables("ScheduleVIA")
        dtX1 = das.Tables("DeductUndChapVIA")
        Dim RsRetMisc As New ADODB.Recordset
        ' Rs80G is reused for every efile lookup, so each Open below is paired with a Close before
        ' the next Open on the same recordset.
        Dim Rs80G As New ADODB.Recordset

        RsRetMisc.CursorLocation = CursorLocationEnum.adUseClient
        Rs80G.CursorLocation = CursorLocationEnum.adUseClient

        ' Single quotes in the code are doubled so the value stays inside the SQL literal; a
        ' client-side static cursor gives a usable RecordCount.
        RsRetMisc.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' Only the first ret_misc row is read; any further rows are ignored.
        If RsRetMisc.RecordCount > 0 Then
            RsRetMisc.MoveFirst()
            drWX = dtX.NewRow()
            ' The value 47 written here and again on the detail row links the detail row to this
            ' parent row.
            drWX("ScheduleVIA_Id") = Val("47")
            drWX(ITRNO & "_Id") = Val("1")
            dtX.Rows.Add(drWX)
            drWX1 = dtX1.NewRow()
            ' Val on the field concatenated with an empty string turns a null or non-numeric field
            ' into 0 rather than failing.
            drWX1("Section80C") = Val(RsRetMisc.Fields("fig_262").Value & "")
            GL80COld = Val(RsRetMisc.Fields("fig_262").Value & "")
            GLTOT6A = GLTOT6A + Val(RsRetMisc.Fields("fig_262").Value & "")
            drWX1("Section80CCC") = Val(RsRetMisc.Fields("fig_235").Value & "")
            GLTOT6A = GLTOT6A + Val(RsRetMisc.Fields("fig_235").Value & "")

            ' Before 2012 one combined column comes from ret_misc and is not added to GLTOT6A;
            ' from 2012 the employee and employer parts come from the efile row of type 80CCD and
            ' are both added.
            If Val(Mid(Glyear, 1, 4)) < 2012 Then
                drWX1("Section80CCD") = Val(RsRetMisc.Fields("num_933").Value & "")
            Else
                Rs80G.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80CCD'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs80G.RecordCount > 0 Then
                    drWX1("Section80CCDEmployeeOrSE") = Val(Rs80G.Fields("num2").Value & "")
                    drWX1("Section80CCDEmployer") = Val(Rs80G.Fields("num1").Value & "")
                    GLTOT6A = GLTOT6A + Val(Rs80G.Fields("num2").Value & "") + Val(Rs80G.Fields("num1").Value & "")
                Else
                    drWX1("Section80CCDEmployeeOrSE") = 0
                    drWX1("Section80CCDEmployer") = 0
                End If
                Rs80G.Close()
            End If

            If Val(Mid(Glyear, 1, 4)) >= 2016 Then
                ' The column is set to 0 first so it holds 0 when no efile row exists; Format with
                ' "###0" writes the amount as a plain number string with no separators.
                drWX1("Section80CCD1B") = 0
                Rs80G.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80CCD1B'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs80G.RecordCount > 0 Then
                    drWX1("Section80CCD1B") = Format(Val(Rs80G.Fields("txt1").Value & ""), "###0")
                    GLTOT6A = GLTOT6A + Val(Rs80G.Fields("txt1").Value & "")
                End If
                Rs80G.Close()
            End If
            GL80D_CAT = ""
            ' Year 2011 or 2012 only; for other years the column is left unset.
            If Val(Mid(Glyear, 1, 4)) >= 2011 And Val(Mid(Glyear, 1, 4)) < 2013 Then
                drWX1("Section80CCF") = Val(RsRetMisc.Fields("fig_80CCF").Value & "")
            End If
            drWX1("Section80D") = Val(RsRetMisc.Fields("fig_236").Value & "")
            GL80D = Val(RsRetMisc.Fields("fig_236").Value & "")
            GLTOT6A = GLTOT6A + Val(RsRetMisc.Fields("fig_236").Value & "")
            ' The efile lookup is made only when the amount is positive and the year is 2017 or
            ' later; its txt1 value is kept only when it reads as a nonzero number, otherwise
            ' GL80D_CAT stays empty.
            If Val(RsRetMisc.Fields("fig_236").Value & "") > 0 And Val(Mid(Glyear, 1, 4)) >= 2017 Then
                Rs80G.Open("select txt1 from efile where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '80D_CAT'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs80G.RecordCount > 0 Then
                    If Not Val(Rs80G.Fields("txt1").Value & "") = 0 Then
                        GL80D_CAT = Rs80G.Fields("txt1").Value & ""
                    End If
                End If
                Rs80G.Close()
            End If
            drWX1("Section80DD") = Val(RsRetMisc.Fields("fig_237").Value & "")
            drWX1("Section80DDB") = Val(RsRetMisc.Fields("fig_240").Value & "")

            GLTOT6A = GLTOT6A + Val(RsRetMisc.Fields("fig_237").Value & "") + Val(RsRetMisc.Fields("fig_240").Value & "")
            ' A positive amount below 100000 gives "1", 100000 or more gives "2"; a zero amount
            ' leaves GL80DD as it was before the call.
            If Val(RsRetMisc.Fields("fig_237").Value & "") > 0 Then
                If Val(RsRetMisc.Fields("fig_237").Value & "") < 100000 Then
                    GL80DD = "1"
                Else
                    GL80DD = "2"
                End If
            End If
            If Val(RsRetMisc.Fields("fig_240").Value & "") > 0 Then
                ' Before 2019 only the exact amounts 40000, 60000 and 80000 set GL80DDB, so for
                ' example 50000 leaves it unchanged; from 2019 any amount up to 40000 gives "1"
                ' and anything above gives "2".
                If Val(Mid(Glyear, 1, 4)) < 2019 Then
                    If Val(RsRetMisc.Fields("fig_240").Value & "") = 40000 Then
                        GL80DDB = "1"
                    ElseIf Val(RsRetMisc.Fields("fig_240").Value & "") = 60000 Then
                        GL80DDB = "2"
                    ElseIf Val(RsRetMisc.Fields("fig_240").Value & "") = 80000 Then
                        GL80DDB = "3"
                    End If
                Else
                    If Val(RsRetMisc.Fields("fig_240").Value & "") <= 40000 Then
                        GL80DDB = "1"
                    Else
                        GL80DDB = "2"
                    End If
                End If
            End If
            drWX1("Section80E") = Val(RsRetMisc.Fields("fig_239").Value & "")
            GLTOT6A = GLTOT6A + Val(RsRetMisc.Fields("fig_239").Value & "")

            ' And binds tighter than Or, so this means 2014 to 2015 or any year from 2017; for
            ' example 2016 skips the lookup and leaves the column unset.
            If Val(Mid(Glyear, 1, 4)) >= 2014 And Val(Mid(Glyear, 1, 4)) < 2016 Or Val(Mid(Glyear, 1, 4)) >= 2017 Then
                drWX1("Section80EE") = 0
                Rs80G.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80EE'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs80G.RecordCount > 0 Then
                    drWX1("Section80EE") = Format(Val(Rs80G.Fields("txt1").Value & ""), "###0")
                    GLTOT6A = GLTOT6A + Val(Rs80G.Fields("txt1").Value & "")
                End If
                Rs80G.Close()
            End If
            drWX1("Section80G") = Val(RsRetMisc.Fields("fig_242").Value & "")
            drWX1("Section80GG") = Val(RsRetMisc.Fields("fig_243").Value & "")
            drWX1("Section80GGA") = Val(RsRetMisc.Fields("fig_248").Value & "")
            drWX1("Section80GGC") = Val(RsRetMisc.Fields("fig_264").Value & "")
            drWX1("Section80U") = Val(RsRetMisc.Fields("fig_283").Value & "")

            GLTOT6A = GLTOT6A + Val(RsRetMisc.Fields("fig_242").Value & "") + Val(RsRetMisc.Fields("fig_243").Value & "") + Val(RsRetMisc.Fields("fig_248").Value & "") + Val(RsRetMisc.Fields("fig_264").Value & "") + Val(RsRetMisc.Fields("fig_283").Value & "")

            ' The amount is read back from the new row; exactly 75000 gives "1", any other
            ' positive amount gives "2", and zero leaves GL80U unchanged.
            If Val(drWX1("Section80U") & "") > 0 Then
                If Val(drWX1("Section80U") & "") = 75000 Then
                    GL80U = "1"
                Else
                    GL80U = "2"
                End If
            End If
            drWX1("Section80RRB") = Val(RsRetMisc.Fields("fig_282").Value & "")
            drWX1("Section80QQB") = Val(RsRetMisc.Fields("fig_275").Value & "")

            ' From 2013 both columns are filled, but from 2020 the first is left unset while the
            ' second is still written.
            If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                If Val(Mid(Glyear, 1, 4)) < 2020 Then
                    drWX1("Section80CCG") = Val(RsRetMisc.Fields("fig_8810").Value & "")
                End If
                drWX1("Section80TTA") = Val(RsRetMisc.Fields("fig_8815").Value & "")
            End If

            If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                drWX1("Section80TTB") = 0
                Rs80G.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80TTB'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs80G.RecordCount > 0 Then
                    drWX1("Section80TTB") = Format(Val(Rs80G.Fields("txt1").Value & ""), "###0")
                    GLTOT6A = GLTOT6A + Val(Rs80G.Fields("txt1").Value & "")
                End If
                Rs80G.Close()
            End If

            If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                drWX1("Section80EEA") = 0
                Rs80G.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80EEA'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs80G.RecordCount > 0 Then
                    drWX1("Section80EEA") = Format(Val(Rs80G.Fields("txt1").Value & ""), "###0")
                    GLTOT6A = GLTOT6A + Val(Rs80G.Fields("txt1").Value & "")
                End If
                Rs80G.Close()
                drWX1("Section80EEB") = 0
                Rs80G.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80EEB'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Rs80G.RecordCount > 0 Then
                    drWX1("Section80EEB") = Format(Val(Rs80G.Fields("txt1").Value & ""), "###0")
                    GLTOT6A = GLTOT6A + Val(Rs80G.Fields("txt1").Value & "")
                End If
                Rs80G.Close()
            End If
            ' These four fields are added to the total here regardless of the year checks that
            ' decided whether they were written to the row.
            GLTOT6A = GLTOT6A + Val(RsRetMisc.Fields("fig_282").Value & "") + Val(RsRetMisc.Fields("fig_275").Value & "") + Val(RsRetMisc.Fields("fig_8810").Value & "") + Val(RsRetMisc.Fields("fig_8815").Value & "")
            ' The total column is taken directly from the stored field, not from GLTOT6A, so the
            ' two can differ.
            drWX1("TotalChapVIADeductions") = Val(RsRetMisc.Fields("fig_747").Value & "")

            drWX1("ScheduleVIA_Id") = Val("47")
            dtX1.Rows.Add(drWX1)
        End If
        RsRetMisc.Close()
        RsRetMisc = Nothing
    End Sub
    ''' <summary>
    ''' The DataSet must hold ScheduleSPI and SpecifiedPerson tables; the parent row is added only
    ''' when the first CLUB record has a nonblank name.
    ''' </summary>
    Sub ScheduleSPI_Details(ByRef das As DataSet)
        Dim dtX As New DataTable
        Dim drWX As DataRow
        Dim dtX1 As New DataTable
        Dim drWX1 As DataRow
        dtX = das.Tables("ScheduleSPI")
        dtX1 = das.Tables("SpecifiedPerson")
        Dim RsRetTaxes As New ADODB.Recordset
        RsRetTaxes.CursorLocation = CursorLocationEnum.adUseClient
        RsRetTaxes.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'CLUB'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsRetTaxes.RecordCount > 0 Then
            RsRetTaxes.MoveFirst()
            If Trim((RsRetTaxes.Fields("name_bank").Value & "")) <> "" Then
                drWX = dtX.NewRow()
                drWX("ScheduleSPI_Id") = Val("48")
                drWX(ITRNO & "_Id") = Val("1")
                dtX.Rows.Add(drWX)
                ' Every record is visited, but those with a blank name are skipped, so the detail
                ' count can be lower than RecordCount.
                While Not RsRetTaxes.EOF
                    If Trim((RsRetTaxes.Fields("name_bank").Value & "")) <> "" Then
                        drWX1 = dtX1.NewRow()
                        drWX1("SpecifiedPersonName") = (RsRetTaxes.Fields("name_bank").Value & "")
                        If (RsRetTaxes.Fields("TAN").Value & "") <> "" Then
                            ' Before 2020 any nonblank TAN value goes to the PAN column; from 2020
                            ' a value exactly 10 characters long is treated as a PAN and any other
                            ' length goes to the Aadhaar column, for example a 12-character value.
                            If Val(Mid(Glyear, 1, 4)) < 2020 Then
                                drWX1("PANofSpecPerson") = (RsRetTaxes.Fields("TAN").Value & "")
                            Else
                                If Len(RsRetTaxes.Fields("TAN").Value & "") = 10 Then
                                    drWX1("PANofSpecPerson") = (RsRetTaxes.Fields("TAN").Value & "")
                                Else
                                    drWX1("AaadhaarOfSpecPerson") = (RsRetTaxes.Fields("TAN").Value & "")
                                End If
                            End If
                        End If
                        ' Only the first 20 characters of the relationship text are kept.
                        drWX1("ReltnShip") = Mid((RsRetTaxes.Fields("add_bank1").Value & ""), 1, 20)
                        If Val(Mid(Glyear, 1, 4)) < 2019 Then
                            drWX1("NatureOfInc") = (RsRetTaxes.Fields("add_bank2").Value & "")
                        End If
                        drWX1("AmtIncluded") = Val(RsRetTaxes.Fields("bank_amt").Value & "")
                        drWX1("ScheduleSPI_Id") = Val("48")
                        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            ' Exact text matching maps the stored income description to a
                            ' two-letter code; any other text, including an empty field, falls
                            ' back to "OS".
                            Select Case (RsRetTaxes.Fields("add_bank2").Value & "")
                                Case "Other Sources"
                                    drWX1("HeadIncIncluded") = "OS"
                                Case "House Property Income"
                                    drWX1("HeadIncIncluded") = "HP"
                                Case "Business Income"
                                    drWX1("HeadIncIncluded") = "BP"
                                Case "Capital Gain"
                                    drWX1("HeadIncIncluded") = "CG"
                                Case Else
                                    drWX1("HeadIncIncluded") = "OS"
                            End Select
                        End If
                        dtX1.Rows.Add(drWX1)
                    End If
                    RsRetTaxes.MoveNext()
                End While
            End If
        End If
        RsRetTaxes.Close()
        RsRetTaxes = Nothing
    End Sub
End Class
