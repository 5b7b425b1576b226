' Copies one client's house-property records from the ret_house table into the ScheduleHP,
' PropertyDetails, Rentdetails, AddressDetail, TenantDetails and CoOwners tables of the caller's
' DataSet. The last record's fig_347 total decides whether anything is written, and each record
' with property income then becomes one property. A running serial number ties that property's
' child rows to it through PropertyDetails_Id. The four-digit year at the start of GlYear picks
' which columns and child rows are filled.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System
Imports Microsoft.Win32


Partial Public Class clsMain

    ''' <summary>
    ''' Every named table must already exist in das, because the DataTable variables are taken from
    ''' it and rows are added without checks.
    ''' </summary>
    Public Sub ScheduleHP_Details(ByRef das As DataSet)

        Dim dt11 As DataTable
        Dim dt2 As DataTable
        Dim dt1a As DataTable
        Dim rstGen As New Recordset
        Dim rstGen1 As New Recordset
        Dim drHP As DataRow
        Dim drproA As DataRow
        Dim drproperty As DataRow
        Dim RentdetailTable As DataTable
        Dim CoOwnerTable As DataTable
        Dim Rentdetailrow As DataRow
        Dim CoOwnerRow As DataRow
        Dim TenantTable As DataTable
        Dim drTenant As DataRow

        ' Client-side static cursors let RecordCount give the real row count, which the empty
        ' check and the CO5/CO6 checks depend on.
        rstGen.CursorLocation = CursorLocationEnum.adUseClient
        rstGen1.CursorLocation = CursorLocationEnum.adUseClient
        ' Doubling any single quote keeps Glcode inside the SQL string literal.
        rstGen.Open("select * from ret_house where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' With no rows for this code, das is left untouched.
        If rstGen.RecordCount = 0 Then
            rstGen.Close()
            Exit Sub
        End If
        Dim serialNo As Double

        ' Property ids start at 17 so the first property gets HPSNO 17 - 16 = 1, the second 2, and
        ' so on.
        serialNo = 17
        dt11 = New DataTable
        ' The new DataTable above is discarded; if das has no table by this name, the variable
        ' ends up Nothing and NewRow fails later.
        dt11 = das.Tables("ScheduleHP")
        dt2 = New DataTable
        dt2 = das.Tables("PropertyDetails")
        RentdetailTable = New DataTable
        RentdetailTable = das.Tables("Rentdetails")
        dt1a = New DataTable
        dt1a = das.Tables("AddressDetail")
        CoOwnerTable = New DataTable
        CoOwnerTable = das.Tables("CoOwners")

        TenantTable = New DataTable
        TenantTable = das.Tables("TenantDetails")

        ' The schedule-level totals are read from the last record only.
        rstGen.MoveLast()
        ' A zero or empty fig_347 skips the whole schedule, including every property row.
        If Val(rstGen.Fields("fig_347").Value & "") <> 0 Then
            drHP = dt11.NewRow()
            drHP("RentOfEarlierYrSec25AandAA") = Val(rstGen.Fields("fig_335").Value & "")
            ' The arrears figure is written only for years before 2017; from 2017 on that column
            ' stays unset.
            If Val(Mid(GlYear, 1, 4)) < 2017 Then drHP("RentArearsSec25BAfter30pcDeduct") = Val(rstGen.Fields("fig_338").Value & "")
            drHP("TotalIncomeChargeableUnHP") = Val(rstGen.Fields("fig_347").Value & "")
            drHP("ScheduleHP_Id") = Val("16")
            drHP("ZALVERIX5_Id") = Val("1")
            dt11.Rows.Add(drHP)

            ' Rewinds after MoveLast so the loop visits every record.
            rstGen.MoveFirst()
            Do While Not rstGen.EOF
                ' Only records with nonzero fig_11_h1 or fig_7_h1 become properties; others are
                ' skipped without using a serial number.
                If Val(rstGen.Fields("fig_11_h1").Value & "") <> 0 Or Val(rstGen.Fields("fig_7_h1").Value & "") <> 0 Then
                    drproperty = dt2.NewRow
                    If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                        ' Before 2012, neither HPSNO nor the co-ownership columns are set.
                        drproperty("HPSNO") = serialNo - 16
                        If Val(rstGen.Fields("Co_Owner_Share").Value & "") <> 0 Then
                            drproperty("PropCoOwnedFlg") = "YES"
                            ' A nonzero Co_Owner_Share marks the property as co-owned with that
                            ' percentage; otherwise the assessee is given 100.
                            drproperty("AssessePercentShareProp") = Val(rstGen.Fields("Co_Owner_Share").Value & "")
                        Else
                            drproperty("PropCoOwnedFlg") = "NO"
                            drproperty("AssessePercentShareProp") = "100"
                        End If
                    End If

                    ' Whitespace around the tenant name is ignored here, so a blank-only name
                    ' counts as not let out.
                    If Trim((rstGen.Fields("ten_name").Value & "")) <> "" Then
                        drproperty("ifLetOut") = "Y"
                    Else
                        drproperty("ifLetOut") = "N"
                    End If

                    ' Before 2015 the tenant goes on the property row itself; from 2015 a separate
                    ' TenantDetails row is used instead.
                    If Val(Mid(GlYear, 1, 4)) < 2015 Then
                        drproperty("NameofTenant") = rstGen.Fields("ten_name").Value & ""
                        If Trim((rstGen.Fields("ten_pan").Value & "")) <> "" Then drproperty("PANofTenant") = rstGen.Fields("ten_pan").Value & ""
                    End If
                    drproperty("PropertyDetails_Id") = Val(serialNo)
                    drproperty("ScheduleHP_Id") = Val("16")
                    ' From 2018 an empty tenant name changes the flag from N to D. This test
                    ' compares the untrimmed name, so a name of only spaces keeps N.
                    If (rstGen.Fields("ten_name").Value & "" = "") And Val(Mid(GlYear, 1, 4)) >= 2018 Then drproperty("ifLetOut") = "D"
                    dt2.Rows.Add(drproperty)

                    ' Only one tenant per property is written, always numbered 1, and it is linked
                    ' to the property through the same serial id.
                    If (rstGen.Fields("ten_name").Value & "" <> "") And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        drTenant = TenantTable.NewRow
                        drTenant("TenantSNo") = "1"
                        drTenant("NameofTenant") = rstGen.Fields("ten_name").Value & ""
                        If Trim((rstGen.Fields("ten_pan").Value & "")) <> "" Then drTenant("PANofTenant") = rstGen.Fields("ten_pan").Value & ""
                        drTenant("PropertyDetails_Id") = Val(serialNo)
                        TenantTable.Rows.Add(drTenant)
                    End If


                    ' The rent figures come straight from the h1 columns; no totals are recomputed
                    ' here.
                    Rentdetailrow = RentdetailTable.NewRow
                    Rentdetailrow("AnnualLetableValue") = Val(rstGen.Fields("fig_3_h1").Value & "")
                    Rentdetailrow("RentNotRealized") = Val(rstGen.Fields("fig_4_h1").Value & "")
                    Rentdetailrow("LocalTaxes") = Val(rstGen.Fields("fig_5_h1").Value & "")
                    Rentdetailrow("TotalUnrealizedAndTax") = Val(rstGen.Fields("fig_6_h1").Value & "")
                    Rentdetailrow("BalanceALV") = Val(rstGen.Fields("fig_7_h1").Value & "")
                    ' For 2014, AnnualOfPropOwned repeats the balance fig_7_h1; from 2015 it takes
                    ' fig_3_h2; before 2014 it is left unset.
                    If Val(Mid(GlYear, 1, 4)) = 2014 Then
                        Rentdetailrow("AnnualOfPropOwned") = Val(rstGen.Fields("fig_7_h1").Value & "")
                    ElseIf Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        Rentdetailrow("AnnualOfPropOwned") = Val(rstGen.Fields("fig_3_h2").Value & "")
                    End If
                    Rentdetailrow("ThirtyPercentOfBalance") = Val(rstGen.Fields("fig_8_h1").Value & "")
                    Rentdetailrow("IntOnBorwCap") = Val(rstGen.Fields("fig_9_h1").Value & "")
                    Rentdetailrow("TotalDeduct") = Val(rstGen.Fields("fig_10_h1").Value & "")
                    Rentdetailrow("IncomeOfHP") = Val(rstGen.Fields("fig_11_h1").Value & "")
                    Rentdetailrow("PropertyDetails_Id") = Val(serialNo)
                    RentdetailTable.Rows.Add(Rentdetailrow)

                    drproA = dt1a.NewRow()
                    drproA("AddrDetail") = rstGen.Fields("add_H1").Value & ""
                    drproA("CityOrTownOrDistrict") = rstGen.Fields("City").Value & ""
                    ' The stored state text is passed through GetStateCode before it is written.
                    drproA("StateCode") = GetStateCode((rstGen.Fields("state").Value & ""))
                    ' PinCode is written only when the trimmed pin is not empty.
                    If Trim((rstGen.Fields("pin").Value & "")) <> "" Then drproA("PinCode") = Trim((rstGen.Fields("pin").Value & ""))
                    drproA("PropertyDetails_Id") = Val(serialNo)
                    dt1a.Rows.Add(drproA)

                    If Val(Mid(GlYear, 1, 4)) >= 2012 Then

                        ' Co-owners 1 to 4 come from column groups Co1 to Co4 of the same record,
                        ' where _1 is the name, _2 the PAN and _3 the share. A group is written
                        ' only when its name is not empty.
                        If (rstGen.Fields("Co1_1").Value & "") <> "" Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "1"
                            CoOwnerRow("NameCoOwner") = rstGen.Fields("Co1_1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen.Fields("Co1_2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen.Fields("Co1_3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If

                        If (rstGen.Fields("Co2_1").Value & "") <> "" Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "2"
                            CoOwnerRow("NameCoOwner") = rstGen.Fields("Co2_1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen.Fields("Co2_2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen.Fields("Co2_3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If

                        If (rstGen.Fields("Co3_1").Value & "") <> "" Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "3"
                            CoOwnerRow("NameCoOwner") = rstGen.Fields("Co3_1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen.Fields("Co3_2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen.Fields("Co3_3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If

                        If (rstGen.Fields("Co4_1").Value & "") <> "" Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "4"
                            CoOwnerRow("NameCoOwner") = rstGen.Fields("Co4_1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen.Fields("Co4_2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen.Fields("Co4_3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If

                        'CO5
                        rstGen1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CO5'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        ' Co-owner 5 comes from an efile row of type CO5. The query filters only
                        ' by Glcode and type, so every included property in this run receives the
                        ' same fifth co-owner.
                        If rstGen1.RecordCount > 0 Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "5"
                            CoOwnerRow("NameCoOwner") = rstGen1.Fields("txt1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen1.Fields("txt2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen1.Fields("txt3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If
                        ' The recordset must be closed before it is opened again for CO6, because
                        ' ADO does not allow Open on a Recordset that is already open.
                        rstGen1.Close()

                        'CO6
                        rstGen1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CO6'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        ' Co-owner 6 follows the same rule with type CO6, so it is also repeated
                        ' for each included property.
                        If rstGen1.RecordCount > 0 Then
                            CoOwnerRow = CoOwnerTable.NewRow
                            CoOwnerRow("CoOwnersSNo") = "6"
                            CoOwnerRow("NameCoOwner") = rstGen1.Fields("txt1").Value & ""
                            CoOwnerRow("PAN_CoOwner") = rstGen1.Fields("txt2").Value & ""
                            CoOwnerRow("PercentShareProperty") = rstGen1.Fields("txt3").Value & ""
                            CoOwnerRow("PropertyDetails_Id") = Val(serialNo)
                            CoOwnerTable.Rows.Add(CoOwnerRow)
                        End If
                        rstGen1.Close()

                    End If
                    ' The serial number grows only for included properties, so their ids stay
                    ' consecutive; for example, with records A (included), B (skipped) and C
                    ' (included), the ids are 17 and 18.
                    serialNo += 1
                End If
                ' The move to the next record sits outside the filter, so skipped records still
                ' advance the loop.
                rstGen.MoveNext()
            Loop
        End If

        ' Runs on both paths where rstGen was opened with data, whether or not the schedule was
        ' written.
        rstGen.Close()
        rstGen = Nothing
    End Sub

End Class
