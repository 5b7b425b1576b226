' ScheduleHP for ITR-7 (exists nowhere for this form): one PropertyDetails row per ret_house row with an
' address, with the columns the JSON writer reads (042 Zalverix7Form.vb ScheduleHP block), laid out in the
' line order edfunGeneral_H_2012 / edfunGeneral_H_2017 read back: four (before 2015 five) value lines,
' the address, co-owners and tenant, then Rentdetails.
Partial Public Class clsMain

    Public Sub ScheduleHP_Details(ByRef das As DataSet)
        HP_Details(das, "AddressDetail")
    End Sub

    Public Sub ScheduleHP_Details_2017(ByRef das As DataSet)
        HP_Details(das, "AddressDetailWithZipCode")
    End Sub

    Private Sub HP_Details(ByRef das As DataSet, ByVal AddrTable As String)
        Dim rs As ADODB.Recordset = Rows("select * from ret_house where code = ? and add_H1 <>''", Trim(Glcode))
        Dim r As DataRow, n As Integer = 0, Total As Double = 0, Arrears As Double = 0
        If rs.RecordCount = 0 Then rs.Close() : Exit Sub
        Dim hp As DataRow = das.Tables("ScheduleHP").NewRow
        hp("ScheduleHP_Id") = 1
        hp("ZALVERIX7_Id") = 1
        das.Tables("ScheduleHP").Rows.Add(hp)
        Do While Not rs.EOF
            n += 1
            r = das.Tables("PropertyDetails").NewRow
            r("HPSNo") = n
            r("PropertyOwner") = "SE"
            r("PropCoOwnedFlg") = IIf(Val(rs.Fields("co_owner_share").Value & "") <> 0, "YES", "NO")
            r("ifLetOut") = IIf(Trim(rs.Fields("add_h2").Value & "") = "1", "N", IIf(rs.Fields("ten_name").Value & "" = "", "D", "Y"))
            If Val(Mid(GlYear, 1, 4)) < 2015 Then r("AssessePercentShareProp") = IIf(Val(rs.Fields("co_owner_share").Value & "") <> 0, Val(rs.Fields("co_owner_share").Value & ""), 100)
            r("PropertyDetails_Id") = n
            r("ScheduleHP_Id") = 1
            das.Tables("PropertyDetails").Rows.Add(r)

            r = das.Tables(AddrTable).NewRow
            r("AddrDetail") = rs.Fields("add_h1").Value & ""
            r("CityOrTownOrDistrict") = rs.Fields("city").Value & ""
            r("StateCode") = GetStateCode(rs.Fields("state").Value & "")
            r("PinCode") = Val(rs.Fields("pin").Value & "")
            r("PropertyDetails_Id") = n
            das.Tables(AddrTable).Rows.Add(r)

            For i As Integer = 1 To 4
                If Val(rs.Fields("co_owner_share").Value & "") <> 0 And rs.Fields("co" & i & "_1").Value & "" <> "" Then
                    r = das.Tables("CoOwners").NewRow
                    r("NameCoOwner") = rs.Fields("co" & i & "_1").Value & ""
                    r("PAN_CoOwner") = rs.Fields("co" & i & "_2").Value & ""
                    r("PercentShareProperty") = Val(rs.Fields("co" & i & "_3").Value & "")
                    r("PropertyDetails_Id") = n
                    das.Tables("CoOwners").Rows.Add(r)
                End If
            Next
            If rs.Fields("ten_name").Value & "" <> "" Then
                r = das.Tables("TenantDetails").NewRow
                r("NameofTenant") = rs.Fields("ten_name").Value & ""
                r("PANofTenant") = rs.Fields("ten_pan").Value & ""
                r("PropertyDetails_Id") = n
                das.Tables("TenantDetails").Rows.Add(r)
            End If

            r = das.Tables("Rentdetails").NewRow
            r("AnnualLetableValue") = Val(rs.Fields("fig_3_h1").Value & "")
            r("RentNotRealized") = Val(rs.Fields("fig_4_h1").Value & "")
            r("LocalTaxes") = Val(rs.Fields("fig_5_h1").Value & "")
            r("TotalUnrealizedAndTax") = Val(rs.Fields("fig_6_h1").Value & "")
            r("BalanceALV") = Val(rs.Fields("fig_7_h1").Value & "")
            r("ThirtyPercentOfBalance") = Val(rs.Fields("fig_8_h1").Value & "")
            r("IntOnBorwCap") = Val(rs.Fields("fig_9_h1").Value & "")
            r("TotalDeduct") = Val(rs.Fields("fig_10_h1").Value & "")
            r("IncomeOfHP") = Val(rs.Fields("fig_11_h1").Value & "")
            r("PropertyDetails_Id") = n
            das.Tables("Rentdetails").Rows.Add(r)
            Arrears += Val(rs.Fields("v25a").Value & "") + Val(rs.Fields("v25b").Value & "")
            Total = Val(rs.Fields("fig_347").Value & "")
            rs.MoveNext()
        Loop
        rs.Close()
        hp("RentOfEarlierYrSec25AandAA") = Arrears
        hp("TotalIncomeChargeableUnHP") = Total
    End Sub
End Class
