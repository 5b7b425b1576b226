' Copies one client's return data, selected by Glcode, from ADODB recordsets read over con into
' named tables of a caller-supplied DataSet. Rows are linked by fixed numeric ids: 1 for the root,
' 13 for verification, 14 for Schedule S, and 15 upward for each employer's salary group. Each
' method opens a client-side static recordset and adds rows only when the query returns data. It
' then closes the recordset. ScheduleS_Details takes the employer from the base code's row, while
' ScheduleS_DetailsMulti takes one employer per row stored under the code plus "A". Fields that
' depend on the year are chosen from the first four characters of GlYear, and bad input shows a
' message and ends the application.
Option Strict Off
Option Explicit On

Partial Public Class clsMain
#Region "ZALVERIX2 Details"
    ''' <summary>
    ''' Fills one Verification row and one Declaration row from the first ret_1 row for the current
    ''' code; when no row matches, both tables are left unchanged.
    ''' </summary>
    Public Sub Verification_Details(ByRef das As DataSet)

        Dim dt1, dt As New DataTable
        Dim rdr As DataRow
        Dim rst As ADODB.Recordset

        dt1 = das.Tables("Verification")
        dt = New DataTable
        dt = das.Tables("Declaration")

        rst = New ADODB.Recordset
        rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Doubling single quotes keeps a code that contains an apostrophe inside the SQL literal,
        ' so O'NEIL is sent as O''NEIL.
        rst.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rst.RecordCount > 0 Then
            rst.MoveFirst()

            rdr = dt1.NewRow
            rdr("Place") = rst.Fields("ver_place").Value & ""
            ' Appending "" turns a Null field into an empty string before MdaDate receives it.
            rdr("Date") = MdaDate(rst.Fields("ver_date").Value & "")
            ' Verification_Id 13 links this row to the Declaration row below. ZALVERIX2_Id 1 links it
            ' to the return's root row.
            rdr("Verification_Id") = Val("13")
            rdr("ZALVERIX2_Id") = Val("1")
            dt1.Rows.Add(rdr)

            rdr = dt.NewRow
            rdr("AssesseeVerName") = rst.Fields("ver_name").Value & ""
            ' Left keeps at most the first 25 characters and returns shorter names whole.
            rdr("FatherName") = Left(rst.Fields("ver_fname").Value & "", 25)

            ' For GlYear "2010-11", Mid gives "2010" and Val gives 2010, so the PAN is written if
            ' it is not blank; for earlier years the column stays unset.
            If Val(Mid(GlYear, 1, 4)) >= 2009 And Trim(rst.Fields("ver_pan").Value & "") <> "" Then
                rdr("AssesseeVerPAN") = rst.Fields("ver_pan").Value
            End If
            rdr("Verification_Id") = Val("13")
            dt.Rows.Add(rdr)
        End If
        rst.Close()
        rst = Nothing
    End Sub
    ''' <summary>
    ''' Adds a single TaxReturnPreparer row from the ret_taxes row marked d_type 'TRP': the
    ''' identification number comes from name_bank, the name from add_bank1 and the reimbursement
    ''' from add_bank2.
    ''' </summary>
    Public Sub TRP_Details(ByRef das As DataSet)
        Dim rdr As DataRow
        Dim rst As ADODB.Recordset
        Dim dt As New DataTable

        rst = New ADODB.Recordset
        rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rst.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'TRP'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rst.RecordCount > 0 Then
            dt = New DataTable
            dt = das.Tables("TaxReturnPreparer")
            rdr = dt.NewRow

            rdr("IdentificationNoOfTRP") = rst.Fields("name_bank").Value & ""
            rdr("NameOfTRP") = rst.Fields("add_bank1").Value & ""
            ' Val turns an empty or non-numeric value into 0 rather than failing.
            rdr("ReImbFrmGov") = Val(rst.Fields("add_bank2").Value & "")
            rdr("ZALVERIX2_Id") = Val("1")
            dt.Rows.Add(rdr)
        End If
        rst.Close()
        rst = Nothing
    End Sub
    ''' <summary>
    ''' Handles a single employer. Rows are added only when fig_220 or fig_201 is nonzero; when both
    ''' are zero, all four tables stay untouched. The ScheduleS row hangs under root 1, the Salaries
    ''' row under 14, and the address and salary detail rows under 15.
    ''' </summary>
    Public Sub ScheduleS_Details(ByRef das As DataSet)
        Dim dt, dt1, dt2 As DataTable
        Dim rdr, rdr1, rdr2 As DataRow
        Dim rst As ADODB.Recordset

        dt = New DataTable
        dt = das.Tables("ScheduleS")

        dt1 = New DataTable
        dt1 = das.Tables("Salaries")

        dt2 = New DataTable
        dt2 = das.Tables("AddressDetail")

        Dim dt3 As New DataTable
        dt3 = das.Tables("Salarys")

        rst = New ADODB.Recordset
        rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rst.Open("select * from ret_sal where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rst.RecordCount > 0 Then
            If Val(rst.Fields("fig_220").Value & "") <> 0 Or Val(rst.Fields("fig_201").Value & "") <> 0 Then
                rdr = dt.NewRow
                rdr("TotIncUnderHeadSalaries") = Val(rst.Fields("fig_220").Value & "")
                rdr("ScheduleS_Id") = Val("14")
                rdr("ZALVERIX2_Id") = Val("1")
                dt.Rows.Add(rdr)

                rdr1 = dt1.NewRow
                rdr1("NameOfEmployer") = rst.Fields("name").Value & ""
                rdr1("PANofEmployer") = rst.Fields("pan").Value & ""

                rdr1("Salaries_Id") = Val("15")
                rdr1("ScheduleS_Id") = Val("14")
                dt1.Rows.Add(rdr1)

                rdr2 = dt2.NewRow()
                rdr2("AddrDetail") = rst.Fields("add1").Value & ""
                rdr2("CityOrTownOrDistrict") = rst.Fields("city").Value & ""
                ' A state that GetStateCode maps to 0 or to non-numeric text stops the program;
                ' End exits at once, so the Close further down never runs.
                If Val(GetStateCode(rst.Fields("state").Value & "")) <> 0 Then
                    rdr2("StateCode") = GetStateCode(rst.Fields("state").Value & "")
                Else
                    MsgBox("Please fill the State in Employer Address in Salary Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                    End
                End If
                rdr2("PinCode") = Val(rst.Fields("pin").Value & "")
                rdr2("Salaries_Id") = Val("15")
                dt2.Rows.Add(rdr2)

                ' rdr2 is reused for the Salarys row because the address row has already been
                ' added.
                rdr2 = dt3.NewRow
                rdr2("Salary") = Val(rst.Fields("fig_201").Value & "")

                ' For years before 2014, fig_202 goes to AllowancesExemptUSection10; from 2014 on
                ' it goes to ExemptUSection10Oth and oth3 supplies house rent, so "2013" fills
                ' only the first and "2014" only the pair.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    rdr2("AllowancesExemptUSection10") = Val(rst.Fields("fig_202").Value & "")
                End If

                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    rdr2("ExemptUSection10HouseRent") = Val(rst.Fields("oth3").Value & "")
                    rdr2("ExemptUSection10Oth") = Val(rst.Fields("fig_202").Value & "")
                End If

                ' A blank fig_208 becomes 0 and passes; only a negative value halts generation.
                If Val(rst.Fields("fig_208").Value & "") >= 0 Then
                    rdr2("AllowancesNotExempt") = Val(rst.Fields("fig_208").Value & "")
                Else
                    MsgBox("Please fill the allowance recd. details in salary to generate the return..", MsgBoxStyle.Information)
                    End
                End If
                rdr2("ValueOfPerquisites") = Val(rst.Fields("fig_204").Value & "")
                rdr2("ProfitsinLieuOfSalary") = Val(rst.Fields("profi").Value & "")
                ' DeductionUnderSection16 is written only from 2013, so for earlier years the
                ' column keeps its default.
                If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    rdr2("DeductionUnderSection16") = Val(rst.Fields("sal4").Value & "")
                End If
                rdr2("IncomeFromSalary") = Val(rst.Fields("fig_220").Value & "")
                rdr2("Salaries_Id") = Val("15")
                dt3.Rows.Add(rdr2)
            End If
        End If
        rst.Close()
        rst = Nothing
    End Sub
    ''' <summary>
    ''' Same mapping as ScheduleS_Details, but the ScheduleS total comes from the base code's row,
    ''' and each employer comes from a separate row under the code with "A" appended.
    ''' </summary>
    Public Sub ScheduleS_DetailsMulti(ByRef das As DataSet)
        Dim dt, dt1, dt2 As DataTable
        Dim rdr, rdr1, rdr2 As DataRow
        Dim rst As ADODB.Recordset

        dt = New DataTable
        dt = das.Tables("ScheduleS")

        dt1 = New DataTable
        dt1 = das.Tables("Salaries")

        dt2 = New DataTable
        dt2 = das.Tables("AddressDetail")

        Dim dt3 As New DataTable
        dt3 = das.Tables("Salarys")


        'Assigning id no. to add if employer are more than 1
        Dim SalId As Double
        ' SalId gives each employer its own group: the first gets 15, the second 16, and so on,
        ' and its Salaries, AddressDetail and Salarys rows all carry the same value.
        SalId = 15

        rst = New ADODB.Recordset
        rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rst.Open("select * from ret_sal where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rst.RecordCount > 0 Then
            If Val(rst.Fields("fig_220").Value & "") <> 0 Or Val(rst.Fields("fig_201").Value & "") <> 0 Then
                rdr = dt.NewRow
                rdr("TotIncUnderHeadSalaries") = Val(rst.Fields("fig_220").Value & "")
                rdr("ScheduleS_Id") = Val("14")
                rdr("ZALVERIX2_Id") = Val("1")
                dt.Rows.Add(rdr)
                rst.Close()
                ' The same Recordset object is reopened after Close, keeping its client cursor, so
                ' Glcode "ABC" now selects code 'ABCA'.
                rst.Open("select * from ret_sal where code = '" & Replace(Trim(Glcode), "'", "''") & "A'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


                ' When no suffixed rows exist, the loop body never runs, and the ScheduleS row is
                ' left with no Salaries rows under it.
                While (Not rst.EOF)
                    rdr1 = dt1.NewRow
                    rdr1("NameOfEmployer") = rst.Fields("name").Value & ""
                    rdr1("PANofEmployer") = rst.Fields("pan").Value & ""

                    rdr1("Salaries_Id") = SalId
                    rdr1("ScheduleS_Id") = Val("14")
                    dt1.Rows.Add(rdr1)

                    rdr2 = dt2.NewRow()
                    rdr2("AddrDetail") = rst.Fields("add1").Value & ""
                    rdr2("CityOrTownOrDistrict") = rst.Fields("city").Value & ""
                    If Val(GetStateCode(rst.Fields("state").Value & "")) <> 0 Then
                        rdr2("StateCode") = GetStateCode(rst.Fields("state").Value & "")
                    Else
                        MsgBox("Please fill the State in Employer Address in Salary Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                        End
                    End If
                    rdr2("PinCode") = Val(rst.Fields("pin").Value & "")
                    rdr2("Salaries_Id") = SalId
                    dt2.Rows.Add(rdr2)

                    rdr2 = dt3.NewRow
                    rdr2("Salary") = Val(rst.Fields("fig_201").Value & "")

                    If Val(Mid(GlYear, 1, 4)) < 2014 Then
                        rdr2("AllowancesExemptUSection10") = Val(rst.Fields("fig_202").Value & "")
                    End If

                    If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                        rdr2("ExemptUSection10HouseRent") = Val(rst.Fields("oth3").Value & "")
                        rdr2("ExemptUSection10Oth") = Val(rst.Fields("fig_202").Value & "")
                    End If

                    If Val(rst.Fields("fig_208").Value & "") >= 0 Then
                        rdr2("AllowancesNotExempt") = Val(rst.Fields("fig_208").Value & "")
                    Else
                        MsgBox("Please fill the allowance recd. details in salary to generate the return..", MsgBoxStyle.Information)
                        End
                    End If
                    rdr2("ValueOfPerquisites") = Val(rst.Fields("fig_204").Value & "")
                    rdr2("ProfitsinLieuOfSalary") = Val(rst.Fields("profi").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        rdr2("DeductionUnderSection16") = Val(rst.Fields("sal4").Value & "")
                    End If
                    rdr2("IncomeFromSalary") = Val(rst.Fields("fig_220").Value & "")
                    rdr2("Salaries_Id") = SalId
                    dt3.Rows.Add(rdr2)
                    ' Without MoveNext, EOF never turns true and the loop would repeat the same
                    ' row forever; SalId is advanced afterward so the next employer gets the
                    ' following id.
                    rst.MoveNext()
                    SalId += 1

                End While
            End If
        End If
        ' Closes whichever query is open at this point: the suffixed one if it was reached,
        ' otherwise the first.
        rst.Close()
        rst = Nothing
    End Sub
#End Region
End Class
