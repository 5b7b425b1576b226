Option Strict Off
Option Explicit On

' VB rendering of three clsMain members that exist only in the C# copy 034_ZALVERIX4 (which stays out
' of the build): ScheduleS_DetailsMulti with SqlText (034 clsMain.ScheduleS.cs), ScheduleHP_Details with
' CreateScheduleHPCommand (034 clsMain.ScheduleHP.cs) and ScheduleHP_Details_2017 (034 clsMain.ScheduleHP_2017.cs),
' statement for statement. One file, compiled into the clsMain of 035_RENTEREN and of
' 033_ZALVERIX3JSON; `con` is the program's connection (035: mdMain.con; 033: the clsMain member
' over mdMain.Connection2), GetStateCode the program's own.
Partial Public Class clsMain

    ''' <summary>
    ''' Doubling single quotes lets names and codes be placed inside the quoted SQL literals. A
    ''' null becomes an empty string.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    Public Sub ScheduleS_DetailsMulti(ByRef das As DataSet)
        Dim s_dt As New DataTable
        s_dt = If(das.Tables.Contains("ScheduleS"), das.Tables("ScheduleS"), Nothing)

        Dim a_dt As New DataTable
        a_dt = If(das.Tables.Contains("AddressDetail"), das.Tables("AddressDetail"), Nothing)

        Dim g_dt As New DataTable
        g_dt = If(das.Tables.Contains("Salarys"), das.Tables("Salarys"), Nothing)

        Dim e_dt As New DataTable
        e_dt = If(das.Tables.Contains("Salaries"), das.Tables("Salaries"), Nothing)

        ' Start of the Salaries_Id sequence. The per-employer IDs rely on this fixed base.
        Dim e_ct As Double = 15

        Dim o_dt As New DataTable
        o_dt = If(das.Tables.Contains("OtherAllowances"), das.Tables("OtherAllowances"), Nothing)

        Dim p_dt As New DataTable
        p_dt = If(das.Tables.Contains("OthersIncDtls"), das.Tables("OthersIncDtls"), Nothing)

        Dim o_ct As Double = 1

        Dim oRs As New ADODB.Recordset
        oRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim oRs1 As New ADODB.Recordset
        oRs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The whole schedule is written only when a summary row exists and either fig_220 or
        ' fig_201 is non-zero; otherwise no table gets a row.
        oRs.Open("select * from ret_sal where code = '" & SqlText(Trim(Glcode)) & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If oRs.RecordCount > 0 Then
            If Val(oRs.Fields("fig_220").Value & "") <> 0 Or Val(oRs.Fields("fig_201").Value & "") <> 0 Then
                ' The row keyed by the plain code holds return-wide totals and deductions; rows
                ' keyed by the code plus "A" hold one employer each.
                Dim dr As DataRow = s_dt.NewRow()
                dr("TotIncUnderHeadSalaries") = Val(oRs.Fields("fig_220").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    oRs1.Open("select * from ret_sal where code = '" & SqlText(Trim(Glcode)) & "A'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If oRs1.RecordCount > 0 Then
                        While Not oRs1.EOF
                            ' Gross salary sums fig_201, fig_204 and profi over every employer row.
                            dr("TotalGrossSalary") = Val(dr("TotalGrossSalary") & "") + Val(oRs1.Fields("fig_201").Value & "") + Val(oRs1.Fields("fig_204").Value & "") + Val(oRs1.Fields("profi").Value & "")
                            dr("AllwncExtentExemptUs10") = Val(dr("AllwncExtentExemptUs10") & "") + Val(oRs1.Fields("fig_202").Value & "")
                            oRs1.MoveNext()
                        End While
                    End If
                    dr("NetSalary") = Val(dr("TotalGrossSalary") & "") - Val(dr("AllwncExtentExemptUs10") & "")
                    dr("DeductionUS16") = Val(oRs.Fields("sal4").Value & "")
                    dr("DeductionUnderSection16ia") = Val(oRs.Fields("ded1").Value & "")
                    dr("EntertainmntalwncUs16ii") = Val(oRs.Fields("ded2").Value & "")
                    dr("ProfessionalTaxUs16iii") = Val(oRs.Fields("ded3").Value & "")
                    oRs1.Close()
                End If
                dr("ScheduleS_Id") = Val("14")
                dr(ITRNO & "_Id") = Val("1")
                s_dt.Rows.Add(dr)
                oRs.Close()
                oRs.Open("select * from ret_sal where code = '" & SqlText(Trim(Glcode)) & "A'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                While Not oRs.EOF
                    Dim dr1 As DataRow = e_dt.NewRow()
                    dr1("NameOfEmployer") = oRs.Fields("name").Value & ""
                    If Val(Mid(GlYear, 1, 4)) < 2019 Then
                        dr1("PANofEmployer") = oRs.Fields("pan").Value & ""
                    Else
                        ' The same "pan" column goes to TANofEmployer from 2019 on.
                        dr1("TANofEmployer") = oRs.Fields("pan").Value & ""
                    End If

                    ' e_ct (from 15) links the Salaries, AddressDetail, Salarys and OtherAllowances
                    ' rows of one employer (Salarys_Id = e_ct * 100).
                    dr1("Salaries_Id") = e_ct
                    dr1("ScheduleS_Id") = Val("14")
                    If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                        dr1("NatureOfEmployment") = oRs.Fields("emp_cate").Value & ""
                    End If
                    e_dt.Rows.Add(dr1)
                    Dim dr2 As DataRow = a_dt.NewRow()
                    dr2("AddrDetail") = oRs.Fields("add1").Value & ""
                    dr2("CityOrTownOrDistrict") = oRs.Fields("city").Value & ""
                    ' A state whose code has Val 0 stops the whole application.
                    If Val(GetStateCode(oRs.Fields("state").Value & "")) <> 0 Then
                        dr2("StateCode") = GetStateCode(oRs.Fields("state").Value & "")
                    Else
                        MsgBox("Please fill the State in Employer Address in Salary Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                        End
                    End If

                    ' ZipCode replaces PinCode only for state code 99, year 2018 or later and a
                    ' 5-digit pin.
                    If Val(dr2("StateCode") & "") = 99 And Val(Mid(GlYear, 1, 4)) >= 2018 And Len(Format(Val(oRs.Fields("pin").Value & ""), "###0")) = 5 Then
                        dr2("ZipCode") = Val(oRs.Fields("pin").Value & "")
                    Else
                        dr2("PinCode") = Val(oRs.Fields("pin").Value & "")
                    End If

                    dr2("Salaries_Id") = e_ct
                    a_dt.Rows.Add(dr2)
                    Dim dr3 As DataRow = g_dt.NewRow()
                    If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                        dr3("GrossSalary") = Val(oRs.Fields("fig_201").Value & "") + Val(oRs.Fields("fig_204").Value & "") + Val(oRs.Fields("profi").Value & "")
                    End If
                    dr3("Salary") = Val(oRs.Fields("fig_201").Value & "")
                    ' Section 10 exemptions change with the year; from 2019 only the summed total.
                    If Val(Mid(GlYear, 1, 4)) < 2014 Then
                        dr3("AllowancesExemptUSection10") = Val(oRs.Fields("fig_202").Value & "")
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                        If Val(Mid(GlYear, 1, 4)) < 2019 Then
                            dr3("ExemptUSection10HouseRent") = Val(oRs.Fields("oth3").Value & "")
                            dr3("ExemptUSection10Travel") = Val(oRs.Fields("oth2").Value & "")
                        End If

                        If Val(Mid(GlYear, 1, 4)) < 2018 Then
                            dr3("ExemptUSection10Oth") = Val(oRs.Fields("fig_202").Value & "")
                        End If
                    End If

                    If Val(Mid(GlYear, 1, 4)) < 2019 Then
                        ' A negative fig_208 ends the application. Zero is accepted.
                        If Val(oRs.Fields("fig_208").Value & "") >= 0 Then
                            dr3("AllowancesNotExempt") = Val(oRs.Fields("fig_208").Value & "")
                        Else
                            MsgBox("Please fill the allowance recd. details in salary to generate the return..", MsgBoxStyle.Information)
                            End
                        End If
                    End If

                    dr3("ValueOfPerquisites") = Val(oRs.Fields("fig_204").Value & "")
                    dr3("ProfitsinLieuOfSalary") = Val(oRs.Fields("profi").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2013 And Val(Mid(GlYear, 1, 4)) < 2019 Then
                        dr3("DeductionUnderSection16") = Val(oRs.Fields("sal4").Value & "")
                    End If
                    If Val(Mid(GlYear, 1, 4)) < 2019 Then
                        dr3("IncomeFromSalary") = Val(oRs.Fields("fig_220").Value & "")
                    End If
                    dr3("Salaries_Id") = e_ct
                    ' Salarys_Id is written only from 2018, the key of the 2018 OtherAllowances row.
                    If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                        dr3("Salarys_Id") = e_ct * 100
                    End If
                    g_dt.Rows.Add(dr3)
                    If Val(Mid(GlYear, 1, 4)) = 2018 Then
                        ' Other-allowance rows are matched to this employer by name through txt4.
                        oRs1.Open("select * from efile where code = '" & SqlText(Trim(Glcode)) & "' and type = 'SCHS_2018' and txt4 = '" & SqlText(oRs.Fields("name").Value & "") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If oRs1.RecordCount > 0 Then
                            Dim otinv As Double = 0
                            Dim dr5 As DataRow = o_dt.NewRow()
                            dr5("OtherAllowances_Id") = o_ct
                            dr5("Salarys_Id") = e_ct * 100
                            While Not oRs1.EOF
                                ' The first pass only totals txt3 for OthersIncTotal.
                                otinv += Val(oRs1.Fields("txt3").Value & "")
                                oRs1.MoveNext()
                            End While

                            oRs1.MoveFirst()
                            dr5("OthersIncTotal") = otinv
                            o_dt.Rows.Add(dr5)
                            While Not oRs1.EOF
                                Dim dr6 As DataRow = p_dt.NewRow()
                                dr6("NatureDesc") = oRs1.Fields("txt1").Value & ""
                                ' The free-text nature (txt2) only for the nature code "OTH".
                                If oRs1.Fields("txt1").Value & "" = "OTH" Then
                                    dr6("OthNatOfInc") = oRs1.Fields("txt2").Value & ""
                                End If
                                ' OthAmount is copied as text.
                                dr6("OthAmount") = oRs1.Fields("txt3").Value & ""
                                dr6("OtherAllowances_Id") = o_ct
                                p_dt.Rows.Add(dr6)
                                oRs1.MoveNext()
                            End While
                        End If

                        oRs1.Close()
                    End If

                    oRs.MoveNext()
                    e_ct += 1
                    ' o_ct goes up for every employer, so OtherAllowances_Id values can skip numbers.
                    o_ct += 1
                End While
            End If
        End If

        ' Both branches reach this point with oRs open.
        oRs.Close()
        oRs = Nothing
    End Sub

    Public Sub ScheduleHP_Details(ByRef das As DataSet)
        Dim dt As DataTable
        Dim dr As DataRow
        Dim dt1 As DataTable
        Dim dr1 As DataRow
        Dim dr2 As DataRow
        Dim dt2 As DataTable
        Dim dr3 As DataRow
        Dim dt3 As DataTable
        Dim dr4 As DataRow
        Dim dt4 As DataTable
        Dim dr5 As DataRow
        Dim dt5 As DataTable
        Dim rsL As New ADODB.Recordset
        rsL.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsL1 As New ADODB.Recordset
        rsL1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsL.Open(CreateScheduleHPCommand("select * from ret_house where code = ?", Trim(Glcode)), Type.Missing, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsL.RecordCount = 0 Then
            rsL.Close()
            Exit Sub
        End If
        Dim Id As Double = 117
        dt = New DataTable
        dt = das.Tables("ScheduleHP")
        dt1 = New DataTable
        dt1 = das.Tables("PropertyDetails")
        dt2 = New DataTable
        dt2 = das.Tables("Rentdetails")
        dt3 = New DataTable
        dt3 = das.Tables("AddressDetail")
        dt4 = New DataTable
        dt4 = das.Tables("CoOwners")
        dt5 = New DataTable
        dt5 = das.Tables("TenantDetails")
        rsL.MoveLast()
        Dim addSchedule As Boolean = Val(rsL.Fields("fig_347").Value & "") <> 0
        If Not addSchedule AndAlso Val(Mid(GlYear, 1, 4)) >= 2012 Then
            rsL.MoveFirst()
            While Not rsL.EOF
                If rsL.Fields("add_H1").Value & "" <> "" Then
                    addSchedule = True
                    Exit While
                End If
                rsL.MoveNext()
            End While
        End If

        If addSchedule Then
            rsL.MoveLast()
            dr = dt.NewRow()
            dr("RentOfEarlierYrSec25AandAA") = Val(rsL.Fields("fig_335").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                dr("RentArearsSec25BAfter30pcDeduct") = Val(rsL.Fields("fig_338").Value & "")
            End If
            dr("TotalIncomeChargeableUnHP") = Val(rsL.Fields("fig_347").Value & "")
            dr("ScheduleHP_Id") = Val("16")
            dr(ITRNO & "_Id") = Val("1")
            dt.Rows.Add(dr)
            rsL.MoveFirst()
            While Not rsL.EOF
                If Val(rsL.Fields("fig_11_h1").Value & "") <> 0 Or Val(rsL.Fields("fig_7_h1").Value & "") <> 0 Or rsL.Fields("add_H1").Value & "" <> "" Then
                    dr1 = dt1.NewRow()
                    If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                        dr1("HPSNO") = Id - 16
                        If Val(rsL.Fields("Co_Owner_Share").Value & "") <> 0 Then
                            dr1("PropCoOwnedFlg") = "YES"
                            dr1("AsseseeShareProperty") = Val(rsL.Fields("Co_Owner_Share").Value & "")
                        Else
                            dr1("PropCoOwnedFlg") = "NO"
                            dr1("AsseseeShareProperty") = "100"
                        End If
                    End If
                    If Trim(rsL.Fields("add_h2").Value & "") = "1" Then
                        dr1("ifLetOut") = "Y"
                    Else
                        dr1("ifLetOut") = "N"
                    End If
                    If Val(Mid(GlYear, 1, 4)) < 2015 Then
                        dr1("NameofTenant") = rsL.Fields("ten_name").Value & ""
                        If Trim(rsL.Fields("ten_pan").Value & "") <> "" Then
                            dr1("PANofTenant") = rsL.Fields("ten_pan").Value & ""
                        End If
                    End If

                    dr1("PropertyDetails_Id") = Val(Id)
                    dr1("ScheduleHP_Id") = Val("16")
                    If rsL.Fields("ten_name").Value & "" = "" And Val(Mid(GlYear, 1, 4)) >= 2018 Then
                        dr1("ifLetOut") = "D"
                    End If
                    dt1.Rows.Add(dr1)
                    If rsL.Fields("ten_name").Value & "" <> "" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        dr5 = dt5.NewRow()
                        dr5("TenantSNo") = "1"
                        dr5("NameofTenant") = rsL.Fields("ten_name").Value & ""
                        If Trim(rsL.Fields("ten_pan").Value & "") <> "" Then
                            dr5("PANofTenant") = rsL.Fields("ten_pan").Value & ""
                        End If
                        dr5("PropertyDetails_Id") = Val(Id)
                        dt5.Rows.Add(dr5)
                    End If

                    dr2 = dt2.NewRow()
                    dr2("AnnualLetableValue") = Val(rsL.Fields("fig_3_h1").Value & "")
                    dr2("RentNotRealized") = Val(rsL.Fields("fig_4_h1").Value & "")
                    dr2("LocalTaxes") = Val(rsL.Fields("fig_5_h1").Value & "")
                    dr2("TotalUnrealizedAndTax") = Val(rsL.Fields("fig_6_h1").Value & "")
                    dr2("BalanceALV") = Val(rsL.Fields("fig_7_h1").Value & "")
                    If Val(Mid(GlYear, 1, 4)) = 2014 Then
                        dr2("AnnualOfPropOwned") = Val(rsL.Fields("fig_7_h1").Value & "")
                    ElseIf Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        dr2("AnnualOfPropOwned") = Val(rsL.Fields("fig_3_h2").Value & "")
                    End If
                    dr2("ThirtyPercentOfBalance") = Val(rsL.Fields("fig_8_h1").Value & "")
                    dr2("IntOnBorwCap") = Val(rsL.Fields("fig_9_h1").Value & "")
                    dr2("TotalDeduct") = Val(rsL.Fields("fig_10_h1").Value & "")
                    dr2("IncomeOfHP") = Val(rsL.Fields("fig_11_h1").Value & "")
                    dr2("PropertyDetails_Id") = Val(Id)
                    dt2.Rows.Add(dr2)
                    dr3 = dt3.NewRow()
                    dr3("AddrDetail") = rsL.Fields("add_H1").Value & ""
                    dr3("CityOrTownOrDistrict") = rsL.Fields("City").Value & ""
                    dr3("StateCode") = GetStateCode(rsL.Fields("state").Value & "")
                    dr3("PinCode") = IIf(Trim(rsL.Fields("pin").Value & "") <> "", Trim(rsL.Fields("pin").Value & ""), "0")
                    dr3("PropertyDetails_Id") = Val(Id)
                    dt3.Rows.Add(dr3)
                    If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                        ' One
                        If rsL.Fields("Co1_1").Value & "" <> "" Then
                            dr4 = dt4.NewRow()
                            dr4("CoOwnersSNo") = "1"
                            dr4("NameCoOwner") = rsL.Fields("Co1_1").Value & ""
                            dr4("PAN_CoOwner") = rsL.Fields("Co1_2").Value & ""
                            dr4("PercentShareProperty") = rsL.Fields("Co1_3").Value & ""
                            dr4("PropertyDetails_Id") = Val(Id)
                            dt4.Rows.Add(dr4)
                        End If

                        ' Two
                        If rsL.Fields("Co2_1").Value & "" <> "" Then
                            dr4 = dt4.NewRow()
                            dr4("CoOwnersSNo") = "2"
                            dr4("NameCoOwner") = rsL.Fields("Co2_1").Value & ""
                            dr4("PAN_CoOwner") = rsL.Fields("Co2_2").Value & ""
                            dr4("PercentShareProperty") = rsL.Fields("Co2_3").Value & ""
                            dr4("PropertyDetails_Id") = Val(Id)
                            dt4.Rows.Add(dr4)
                        End If

                        ' Three
                        If rsL.Fields("Co3_1").Value & "" <> "" Then
                            dr4 = dt4.NewRow()
                            dr4("CoOwnersSNo") = "3"
                            dr4("NameCoOwner") = rsL.Fields("Co3_1").Value & ""
                            dr4("PAN_CoOwner") = rsL.Fields("Co3_2").Value & ""
                            dr4("PercentShareProperty") = rsL.Fields("Co3_3").Value & ""
                            dr4("PropertyDetails_Id") = Val(Id)
                            dt4.Rows.Add(dr4)
                        End If

                        ' Four
                        If rsL.Fields("Co4_1").Value & "" <> "" Then
                            dr4 = dt4.NewRow()
                            dr4("CoOwnersSNo") = "4"
                            dr4("NameCoOwner") = rsL.Fields("Co4_1").Value & ""
                            dr4("PAN_CoOwner") = rsL.Fields("Co4_2").Value & ""
                            dr4("PercentShareProperty") = rsL.Fields("Co4_3").Value & ""
                            dr4("PropertyDetails_Id") = Val(Id)
                            dt4.Rows.Add(dr4)
                        End If
                    End If

                    ' Five
                    rsL1.Open(CreateScheduleHPCommand("select * from efile where code = ? and type = 'CO5' and txt22 = ?", Trim(Glcode), rsL.Fields("add_H1").Value & ""), Type.Missing, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsL1.RecordCount > 0 Then
                        dr4 = dt4.NewRow()
                        dr4("CoOwnersSNo") = "5"
                        dr4("NameCoOwner") = rsL1.Fields("txt1").Value & ""
                        dr4("PAN_CoOwner") = rsL1.Fields("txt2").Value & ""
                        dr4("PercentShareProperty") = rsL1.Fields("txt3").Value & ""
                        dr4("PropertyDetails_Id") = Val(Id)
                        dt4.Rows.Add(dr4)
                    End If

                    rsL1.Close()
                    ' Six
                    rsL1.Open(CreateScheduleHPCommand("select * from efile where code = ? and type = 'CO6' and txt22 = ?", Trim(Glcode), rsL.Fields("add_H1").Value & ""), Type.Missing, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsL1.RecordCount > 0 Then
                        dr4 = dt4.NewRow()
                        dr4("CoOwnersSNo") = "6"
                        dr4("NameCoOwner") = rsL1.Fields("txt1").Value & ""
                        dr4("PAN_CoOwner") = rsL1.Fields("txt2").Value & ""
                        dr4("PercentShareProperty") = rsL1.Fields("txt3").Value & ""
                        dr4("PropertyDetails_Id") = Val(Id)
                        dt4.Rows.Add(dr4)
                    End If

                    rsL1.Close()
                    Id = Val(CStr(Id)) + 1
                End If

                rsL.MoveNext()
            End While
        End If

        rsL.Close()
        rsL = Nothing
    End Sub

    Private Function CreateScheduleHPCommand(ByVal sql As String, ByVal ParamArray values() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = sql
        For Each value As String In values
            Dim text As String = If(value, "")
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, text.Length), text))
        Next
        Return cmd
    End Function

    Public Sub ScheduleHP_Details_2017(ByRef das As DataSet)
        Dim TblScheduleHP, TblTenantDetails As DataTable
        Dim TblAddressDetailWithZipCode, TblRentdetails, TblCoOwners As DataTable
        Dim TblPropertyDetails As DataTable
        Dim dr, dr_171, dr_Co As DataRow
        Dim rsh As ADODB.Recordset = New ADODB.RecordsetClass()
        rsh.CursorLocation = ADODB.CursorLocationEnum.adUseServer
        Dim rsh1 As ADODB.Recordset = New ADODB.RecordsetClass()
        rsh1.CursorLocation = ADODB.CursorLocationEnum.adUseServer

        ' Apostrophes in the client code are doubled so the value stays inside the SQL literal.
        rsh.Open("select * from ret_house where code = '" & Trim(Glcode).Replace("'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If rsh.RecordCount = 0 Then
        Else
            ' DHPS links each property's child rows; HPSNO is DHPS - 16 (first property 101, key 117).
            Dim DHPS As Double = 117
            TblScheduleHP = New DataTable
            TblScheduleHP = das.Tables("ScheduleHP")
            TblPropertyDetails = New DataTable
            TblPropertyDetails = das.Tables("PropertyDetails")
            TblRentdetails = New DataTable
            TblRentdetails = das.Tables("Rentdetails") : TblAddressDetailWithZipCode = New DataTable
            TblAddressDetailWithZipCode = das.Tables("AddressDetailWithZipCode")
            TblCoOwners = New DataTable
            TblCoOwners = das.Tables("CoOwners")
            TblTenantDetails = New DataTable
            TblTenantDetails = das.Tables("TenantDetails")

            ' The schedule-level figures are read from the last record.
            rsh.MoveLast()
            Dim hasHouseProperty As Boolean = Val(Convert.ToString(rsh.Fields("fig_347").Value) & "") <> 0
            ' From 2012, a property counts as present if any record has an address.
            If Not hasHouseProperty AndAlso Val(Mid(GlYear, 1, 4)) >= 2012 Then
                rsh.MoveFirst()
                While Not (rsh.EOF)
                    If Convert.ToString(rsh.Fields("add_H1").Value) & "" <> "" Then
                        hasHouseProperty = True
                        Exit While
                    End If
                    rsh.MoveNext()
                End While
            End If
            If hasHouseProperty Then
                rsh.MoveLast()
                ' Only one schedule row is ever created.
                dr_171 = TblScheduleHP.NewRow()
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    dr_171("RentOfEarlierYrSec25AandAA") = Val(Convert.ToString(rsh.Fields("fig_335").Value) & "")
                End If
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    dr_171("RentArearsSec25BAfter30pcDeduct") = Val(Convert.ToString(rsh.Fields("fig_338").Value) & "")
                End If
                dr_171("TotalIncomeChargeableUnHP") = Val(Convert.ToString(rsh.Fields("fig_347").Value) & "")
                dr_171("ScheduleHP_Id") = Val("16")
                dr_171(ITRNO & "_Id") = Val("1")
                TblScheduleHP.Rows.Add(dr_171)
                rsh.MoveFirst()

                While Not (rsh.EOF)
                    ' A record is written only if it has income, a balance value, an address, or,
                    ' from 2019, arrears or unrealised rent received.
                    If Val(Convert.ToString(rsh.Fields("fig_11_h1").Value) & "") <> 0 OrElse
                        Val(Convert.ToString(rsh.Fields("fig_7_h1").Value) & "") <> 0 OrElse
                        Convert.ToString(rsh.Fields("add_H1").Value) & "" <> "" OrElse
                        (Val(Convert.ToString(rsh.Fields("v25a").Value) & "") +
                         Val(Convert.ToString(rsh.Fields("v25b").Value) & "") <> 0 AndAlso
                         Val(Mid(GlYear, 1, 4)) >= 2019) Then
                        dr = TblPropertyDetails.NewRow()
                        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                            dr("HPSNO") = DHPS - 16
                            ' A zero or blank co-owner share means sole ownership (100).
                            If Val(Convert.ToString(rsh.Fields("Co_Owner_Share").Value) & "") <> 0 Then
                                dr("PropCoOwnedFlg") = "YES"
                                dr("AsseseeShareProperty") = Val(Convert.ToString(rsh.Fields("Co_Owner_Share").Value) & "")
                            Else
                                dr("PropCoOwnedFlg") = "NO"
                                dr("AsseseeShareProperty") = "100"
                            End If
                        End If
                        ' Only the exact value "1" marks the property as not let out.
                        If Trim(Convert.ToString(rsh.Fields("add_h2").Value) & "") <> "1" Then
                            dr("ifLetOut") = "Y"
                        Else
                            dr("ifLetOut") = "N"
                        End If
                        If Val(Mid(GlYear, 1, 4)) < 2015 Then
                            dr("NameofTenant") = rsh.Fields("ten_name").Value & ""
                            If Trim(Convert.ToString(rsh.Fields("ten_pan").Value) & "") <> "" Then
                                dr("PANofTenant") = rsh.Fields("ten_pan").Value & ""
                            End If
                        End If
                        dr("PropertyDetails_Id") = Val(DHPS)
                        dr("ScheduleHP_Id") = Val("16")
                        ' The last matching rule wins: from 2018 no tenant gives "D"; from 2019
                        ' with no balance value either, "N".
                        If rsh.Fields("ten_name").Value & "" = "" AndAlso Val(Mid(GlYear, 1, 4)) >= 2018 Then
                            dr("ifLetOut") = "D"
                        End If
                        If rsh.Fields("ten_name").Value & "" = "" AndAlso Val(rsh.Fields("fig_7_h1").Value & "") = 0 AndAlso Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            dr("ifLetOut") = "N"
                        End If
                        ' From 2019 every property is reported with owner type "SE".
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            dr("PropertyOwner") = "SE"
                        End If

                        TblPropertyDetails.Rows.Add(dr)
                        ' From 2015 the tenant goes in its own table (one tenant, serial 1).
                        If rsh.Fields("ten_name").Value & "" <> "" AndAlso Val(Mid(GlYear, 1, 4)) >= 2015 Then
                            Dim drTen As DataRow = TblTenantDetails.NewRow()
                            drTen("TenantSNo") = "1"
                            drTen("NameofTenant") = rsh.Fields("ten_name").Value & ""
                            If Trim(Convert.ToString(rsh.Fields("ten_pan").Value) & "") <> "" Then
                                drTen("PANofTenant") = rsh.Fields("ten_pan").Value & ""
                            End If
                            drTen("PropertyDetails_Id") = Val(DHPS)
                            TblTenantDetails.Rows.Add(drTen)
                        End If
                        dr = TblRentdetails.NewRow()
                        dr("AnnualLetableValue") = Val(Convert.ToString(rsh.Fields("fig_3_h1").Value) & "")
                        dr("RentNotRealized") = Val(Convert.ToString(rsh.Fields("fig_4_h1").Value) & "")
                        dr("LocalTaxes") = Val(Convert.ToString(rsh.Fields("fig_5_h1").Value) & "")
                        dr("TotalUnrealizedAndTax") = Val(Convert.ToString(rsh.Fields("fig_6_h1").Value) & "")
                        dr("BalanceALV") = Val(Convert.ToString(rsh.Fields("fig_7_h1").Value) & "")
                        ' AnnualOfPropOwned: 2014 the balance value; from 2015 fig_3_h2.
                        If Val(Mid(GlYear, 1, 4)) = 2014 Then
                            dr("AnnualOfPropOwned") = Val(Convert.ToString(rsh.Fields("fig_7_h1").Value) & "")
                        ElseIf Val(Mid(GlYear, 1, 4)) >= 2015 Then
                            dr("AnnualOfPropOwned") = Val(Convert.ToString(rsh.Fields("fig_3_h2").Value) & "")
                        End If
                        dr("ThirtyPercentOfBalance") = Val(Convert.ToString(rsh.Fields("fig_8_h1").Value) & "")
                        dr("IntOnBorwCap") = Val(Convert.ToString(rsh.Fields("fig_9_h1").Value) & "")
                        dr("TotalDeduct") = Val(Convert.ToString(rsh.Fields("fig_10_h1").Value) & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            ' From 2019, arrears and unrealised rent received are added to income.
                            dr("ArrearsUnrealizedRentRcvd") = Val(Convert.ToString(rsh.Fields("v25a").Value) & "") + Val(Convert.ToString(rsh.Fields("v25b").Value) & "")
                            dr("IncomeOfHP") = Val(Convert.ToString(rsh.Fields("fig_11_h1").Value) & "") + Val(Convert.ToString(rsh.Fields("v25a").Value) & "") + Val(Convert.ToString(rsh.Fields("v25b").Value) & "")
                        Else
                            dr("IncomeOfHP") = Val(Convert.ToString(rsh.Fields("fig_11_h1").Value) & "")
                        End If
                        dr("PropertyDetails_Id") = Val(DHPS)
                        TblRentdetails.Rows.Add(dr)
                        dr = TblAddressDetailWithZipCode.NewRow()
                        dr("AddrDetail") = Convert.ToString(rsh.Fields("add_H1").Value) & ""
                        dr("CityOrTownOrDistrict") = Convert.ToString(rsh.Fields("City").Value) & ""
                        dr("StateCode") = GetStateCode(Convert.ToString(rsh.Fields("state").Value) & "")
                        ' State code "99": an address outside the country (country and zip code).
                        If Convert.ToString(dr("StateCode")) = "99" Then
                            dr("CountryCode") = Convert.ToString(rsh.Fields("country").Value) & ""
                            dr("zipcode") = Convert.ToString(rsh.Fields("zipcode").Value) & ""
                        Else
                            ' A blank PIN is sent as "0".
                            dr("PinCode") = If(Trim(Convert.ToString(rsh.Fields("pin").Value) & "") <> "", Trim(Convert.ToString(rsh.Fields("pin").Value) & ""), "0")

                            dr("CountryCode") = "91"
                        End If
                        dr("PropertyDetails_Id") = Val(DHPS)
                        TblAddressDetailWithZipCode.Rows.Add(dr)
                        ' Co-owners 1 to 4 keep their fixed serial numbers.
                        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                            If Convert.ToString(rsh.Fields("Co1_1").Value) & "" <> "" Then
                                dr_Co = TblCoOwners.NewRow()
                                dr_Co("CoOwnersSNo") = "1"
                                dr_Co("NameCoOwner") = Convert.ToString(rsh.Fields("Co1_1").Value) & ""
                                dr_Co("PAN_CoOwner") = Convert.ToString(rsh.Fields("Co1_2").Value) & ""
                                dr_Co("PercentShareProperty") = Convert.ToString(rsh.Fields("Co1_3").Value) & ""
                                dr_Co("PropertyDetails_Id") = Val(DHPS)
                                TblCoOwners.Rows.Add(dr_Co)
                            End If

                            If Convert.ToString(rsh.Fields("Co2_1").Value) & "" <> "" Then
                                dr_Co = TblCoOwners.NewRow()
                                dr_Co("CoOwnersSNo") = "2"
                                dr_Co("NameCoOwner") = Convert.ToString(rsh.Fields("Co2_1").Value) & ""
                                dr_Co("PAN_CoOwner") = Convert.ToString(rsh.Fields("Co2_2").Value) & ""
                                dr_Co("PercentShareProperty") = Convert.ToString(rsh.Fields("Co2_3").Value) & ""
                                dr_Co("PropertyDetails_Id") = Val(DHPS)
                                TblCoOwners.Rows.Add(dr_Co)
                            End If

                            If Convert.ToString(rsh.Fields("Co3_1").Value) & "" <> "" Then
                                dr_Co = TblCoOwners.NewRow()
                                dr_Co("CoOwnersSNo") = "3"
                                dr_Co("NameCoOwner") = Convert.ToString(rsh.Fields("Co3_1").Value) & ""
                                dr_Co("PAN_CoOwner") = Convert.ToString(rsh.Fields("Co3_2").Value) & ""
                                dr_Co("PercentShareProperty") = Convert.ToString(rsh.Fields("Co3_3").Value) & ""
                                dr_Co("PropertyDetails_Id") = Val(DHPS)
                                TblCoOwners.Rows.Add(dr_Co)
                            End If

                            If Convert.ToString(rsh.Fields("Co4_1").Value) & "" <> "" Then
                                dr_Co = TblCoOwners.NewRow()
                                dr_Co("CoOwnersSNo") = "4"
                                dr_Co("NameCoOwner") = Convert.ToString(rsh.Fields("Co4_1").Value) & ""
                                dr_Co("PAN_CoOwner") = Convert.ToString(rsh.Fields("Co4_2").Value) & ""
                                dr_Co("PercentShareProperty") = Convert.ToString(rsh.Fields("Co4_3").Value) & ""
                                dr_Co("PropertyDetails_Id") = Val(DHPS)
                                TblCoOwners.Rows.Add(dr_Co)
                            End If
                        End If
                        ' Co-owners 5 and 6 are matched to the property by its exact address text.
                        rsh1.Open("select * from efile where code = '" & Trim(Glcode).Replace("'", "''") & "' and type = 'CO5' and txt22 = '" & (Convert.ToString(rsh.Fields("add_H1").Value) & "").Replace("'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)
                        If rsh1.RecordCount > 0 Then
                            dr_Co = TblCoOwners.NewRow()
                            dr_Co("CoOwnersSNo") = "5"
                            dr_Co("NameCoOwner") = Convert.ToString(rsh1.Fields("txt1").Value) & ""
                            dr_Co("PAN_CoOwner") = Convert.ToString(rsh1.Fields("txt2").Value) & ""
                            dr_Co("PercentShareProperty") = Convert.ToString(rsh1.Fields("txt3").Value) & ""
                            dr_Co("PropertyDetails_Id") = Val(DHPS)
                            TblCoOwners.Rows.Add(dr_Co)
                        End If
                        rsh1.Close()
                        rsh1.Open("select * from efile where code = '" & Trim(Glcode).Replace("'", "''") & "' and type = 'CO6' and txt22 = '" & (Convert.ToString(rsh.Fields("add_H1").Value) & "").Replace("'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)
                        If rsh1.RecordCount > 0 Then
                            dr_Co = TblCoOwners.NewRow()
                            dr_Co("CoOwnersSNo") = "6"
                            dr_Co("NameCoOwner") = Convert.ToString(rsh1.Fields("txt1").Value) & ""
                            dr_Co("PAN_CoOwner") = Convert.ToString(rsh1.Fields("txt2").Value) & ""
                            dr_Co("PercentShareProperty") = Convert.ToString(rsh1.Fields("txt3").Value) & ""
                            dr_Co("PropertyDetails_Id") = Val(DHPS)
                            TblCoOwners.Rows.Add(dr_Co)
                        End If
                        rsh1.Close()
                        ' Only properties written out advance the counter.
                        DHPS += 1
                    End If
                    rsh.MoveNext()
                End While
            End If
            rsh.Close()
            rsh = Nothing
        End If

    End Sub

End Class
