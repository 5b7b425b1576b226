' Turns stored figures for the current code (Glcode) into rows of the DataSet tables that make up
' the business-income and nature-of-business schedules for ZALVERIX4S. Both routines read ret_DEP1
' through the shared ADO connection con and pick fields and tables by the four-digit year at the
' start of GlYear, e.g. "2018-19" gives 2018. ScheduleBP_Details links every row it adds by
' ScheduleBPForZALVERIX4S_ID 102 and sets the shared GLSalary. ScheduleNAT_Details links its rows
' through NatOfBus_Id 902 and, before 2016, through a running Business_Id.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class clsMain



    ''' <summary>
    ''' Adds at most one row to each target table, and nothing at all when no F4S record exists for
    ''' Glcode. Each figure is read as Val(field &amp; ""), so a null or blank field becomes 0.
    ''' </summary>
    Public Sub ScheduleBP_Details(ByRef das As DataSet) ' ZALVERIX4s's BP Schedule
        Dim dtBP As New DataTable
        dtBP = das.Tables("ScheduleBPForZALVERIX4S")
        Dim drBP As DataRow
        Dim dtPresInc44AD As New DataTable
        dtPresInc44AD = das.Tables("PersumptiveInc44AD")
        Dim drPresInc44AD As DataRow
        Dim dtPresInc44AE As New DataTable
        dtPresInc44AE = das.Tables("PersumptiveInc44AE")
        Dim drPresInc44AE As DataRow
        Dim dtNoBooksAcc As New DataTable 'NoBooksOfAccBS
        dtNoBooksAcc = das.Tables("NoBooksOfAccBS")
        Dim drNoBooksAcc As DataRow
        ' Client-side cursors make RecordCount a real count, so the RecordCount > 0 tests below
        ' are meaningful.
        Dim adoRsDep As New Recordset
        adoRsDep.CursorLocation = CursorLocationEnum.adUseClient
        Dim adoRsDep1 As New Recordset
        adoRsDep1.CursorLocation = CursorLocationEnum.adUseClient
        Dim adoRsDep2 As New Recordset
        adoRsDep2.CursorLocation = CursorLocationEnum.adUseClient
        ' Only the current (first) record of this result is read; further matching rows are
        ' ignored.
        adoRsDep.Open("select * from ret_DEP1 where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' AND D_TYPE='F4S'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        ' The F4S18 record is read only for years 2018 and later, to fill the balance-sheet fields
        ' that F4S does not hold.
        adoRsDep1.Open("select * from ret_DEP1 where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' AND D_TYPE='F4S18'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim dtPersumptiveInc44ADA As DataTable
        Dim drPersumptiveInc44ADA As DataRow
        If adoRsDep.RecordCount > 0 Then
            drBP = dtBP.NewRow
            drBP("ScheduleBPForZALVERIX4S_ID") = Val("102")
            drBP("ZALVERIX4S_Id") = Val("1")
            ' Before 2017 the business-income total is FIG_2 + FIG_3 + FIG_4 - FIG_10. From 2017
            ' the same kind of total is written to the 44AE row instead.
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                drBP("IncChargeableUnderBus") = Val(adoRsDep.Fields("FIG_2").Value & "") + Val(adoRsDep.Fields("FIG_3").Value & "") + Val(adoRsDep.Fields("FIG_4").Value & "") - Val(adoRsDep.Fields("FIG_10").Value & "")
            End If
            dtBP.Rows.Add(drBP)

            'Persumptive Income Schedule
            drPresInc44AD = dtPresInc44AD.NewRow
            drPresInc44AD("ScheduleBPForZALVERIX4S_ID") = Val("102")
            ' From 2017 the turnover is split between FIG_12 and FIG_11, and the name and city
            ' fields are read as numbers. Val of non-numeric text gives 0.
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                drPresInc44AD("GrsTrnOverBank") = Val(adoRsDep.Fields("FIG_12").Value & "")
                drPresInc44AD("GrsTrnOverAnyOthMode") = Val(adoRsDep.Fields("FIG_11").Value & "")
                drPresInc44AD("PersumptiveInc44AD6Per") = Val(adoRsDep.Fields("name").Value & "")
                drPresInc44AD("PersumptiveInc44AD8Per") = Val(adoRsDep.Fields("city").Value & "")
            Else
                drPresInc44AD("GrsTrnOverOrReceipt") = Val(adoRsDep.Fields("FIG_1").Value & "")
            End If
            ' FIG_2 is the total in every year, and it is reused in the business-income sums
            ' further down.
            drPresInc44AD("TotPersumptiveInc44AD") = Val(adoRsDep.Fields("FIG_2").Value & "")
            dtPresInc44AD.Rows.Add(drPresInc44AD)

            drPresInc44AE = dtPresInc44AE.NewRow
            drPresInc44AE("ScheduleBPForZALVERIX4S_ID") = Val("102")
            ' The vehicle split is filled only before 2015. The total on the next lines is written
            ' for every year.
            If Val(Mid(GlYear, 1, 4)) < 2015 Then
                drPresInc44AE("PersumptiveIncHeavyVehicle") = Val(adoRsDep.Fields("FIG_3").Value & "")
                drPresInc44AE("PersumptiveIncOtherVehicle") = Val(adoRsDep.Fields("FIG_4").Value & "")
            End If
            ' This FIG_3 + FIG_4 value stays the 44AE total unless the 2019+ block below finds
            ' efile rows and replaces it.
            drPresInc44AE("TotPersumInc44AE") = Val(adoRsDep.Fields("FIG_3").Value & "") + Val(adoRsDep.Fields("FIG_4").Value & "")
            ' For 2016 the total includes FIG_2. GLSalary is set here and in the later branches,
            ' and other code in the class may read it.
            If Val(Mid(GlYear, 1, 4)) = 2016 Then
                drPresInc44AE("TotalPersumptiveInc") = Val(adoRsDep.Fields("FIG_2").Value & "") + Val(adoRsDep.Fields("FIG_3").Value & "") + Val(adoRsDep.Fields("FIG_4").Value & "")
                GLSalary = Val(adoRsDep.Fields("FIG_10").Value & "")
            End If


            ' For 2017 and 2018, FIG_10 is subtracted and the grp field is added to the chargeable
            ' income. With FIG_2=100, FIG_3=50, FIG_4=30, FIG_10=20 and grp=10, the total is 60
            ' and the chargeable income is 170.
            If (Val(Mid(GlYear, 1, 4)) >= 2017) And (Val(Mid(GlYear, 1, 4)) < 2019) Then
                drPresInc44AE("TotalPersumptiveInc") = Val(adoRsDep.Fields("FIG_3").Value & "") + Val(adoRsDep.Fields("FIG_4").Value & "") - Val(adoRsDep.Fields("FIG_10").Value & "")
                GLSalary = Val(adoRsDep.Fields("FIG_10").Value & "")
                drPresInc44AE("IncChargeableUnderBus") = Val(adoRsDep.Fields("FIG_2").Value & "") + Val(adoRsDep.Fields("FIG_3").Value & "") + Val(adoRsDep.Fields("FIG_4").Value & "") - Val(adoRsDep.Fields("FIG_10").Value & "") + Val(adoRsDep.Fields("grp").Value & "")
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2019 Then
                drPresInc44AE("TotalPersumptiveInc") = Val(adoRsDep.Fields("FIG_3").Value & "") + Val(adoRsDep.Fields("FIG_4").Value & "")
                GLSalary = Val(adoRsDep.Fields("FIG_10").Value & "")
                drPresInc44AE("IncChargeableUnderBus") = Val(adoRsDep.Fields("FIG_2").Value & "") + Val(adoRsDep.Fields("grp").Value & "")
            End If
            ' From 2019 the 44AE total comes from the VEHTN rows in efile. Their txt5 values are
            ' summed, so 1000 and 2500 give 3500.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                adoRsDep2.Open("select * from efile where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' AND TYPE='VEHTN'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If adoRsDep2.RecordCount > 0 Then
                    adoRsDep2.MoveFirst()
                    ' The value set earlier from FIG_3 + FIG_4 is cleared so that the sum holds
                    ' only efile amounts.
                    drPresInc44AE("TotPersumInc44AE") = 0
                    Do While Not adoRsDep2.EOF
                        drPresInc44AE("TotPersumInc44AE") = Val(drPresInc44AE("TotPersumInc44AE") & "") + Val(adoRsDep2.Fields("txt5").Value & "")
                        adoRsDep2.MoveNext()
                    Loop
                End If
                ' adoRsDep2 is opened only inside this branch, so it is closed here and not with
                ' the other recordsets at the end.
                adoRsDep2.Close()
                ' With a 3500 total and a GLSalary of 500 this gives 3000. If no efile rows exist,
                ' FIG_3 + FIG_4 is used in place of the sum.
                drPresInc44AE("TotalPersumptiveInc") = drPresInc44AE("TotPersumInc44AE") - GLSalary
                ' The amount is added to the FIG_2 + grp value set in the 2019 branch above, so
                ' the previous step must run first.
                drPresInc44AE("IncChargeableUnderBus") = Val(drPresInc44AE("IncChargeableUnderBus") & "") + Val(drPresInc44AE("TotalPersumptiveInc") & "")
            End If

            dtPresInc44AE.Rows.Add(drPresInc44AE)

            drNoBooksAcc = dtNoBooksAcc.NewRow
            drNoBooksAcc("ScheduleBPForZALVERIX4S_ID") = Val("102")
            ' Before 2018 only four summary amounts are stored. From 2018 the full balance sheet
            ' is built from both F4S and F4S18.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                drNoBooksAcc("TotSundryDbtAmt") = Val(adoRsDep.Fields("FIG_5").Value & "")
                drNoBooksAcc("TotSundryCrdAmt") = Val(adoRsDep.Fields("FIG_6").Value & "")
                drNoBooksAcc("TotStkInTradAmt") = Val(adoRsDep.Fields("FIG_7").Value & "")
                drNoBooksAcc("CashBalAmt") = Val(adoRsDep.Fields("FIG_8").Value & "")
            Else

                ' Zero defaults keep every column filled when there is no F4S18 record. In that
                ' case liabilities are FIG_6 alone and assets are FIG_7 + FIG_5 + FIG_8.
                drNoBooksAcc("PartnerMemberOwnCapital") = 0
                drNoBooksAcc("SecuredLoans") = 0
                drNoBooksAcc("UnSecuredLoans") = 0
                drNoBooksAcc("Advances") = 0
                drNoBooksAcc("SundryCreditors") = Val(adoRsDep.Fields("FIG_6").Value & "")
                drNoBooksAcc("OthrCurrLiab") = 0
                drNoBooksAcc("TotCapLiabilities") = Val(adoRsDep.Fields("FIG_6").Value & "")

                drNoBooksAcc("FixedAssets") = 0
                drNoBooksAcc("Inventories") = Val(adoRsDep.Fields("FIG_7").Value & "")
                drNoBooksAcc("SundryDebtors") = Val(adoRsDep.Fields("FIG_5").Value & "")
                drNoBooksAcc("BalWithBanks") = 0
                drNoBooksAcc("CashInHand") = Val(adoRsDep.Fields("FIG_8").Value & "")

                drNoBooksAcc("LoansAndAdvances") = 0
                drNoBooksAcc("OtherAssets") = 0
                drNoBooksAcc("TotalAssets") = Val(adoRsDep.Fields("FIG_7").Value & "") + Val(adoRsDep.Fields("FIG_5").Value & "") + Val(adoRsDep.Fields("FIG_8").Value & "")
                ' With an F4S18 record, each total adds its F4S18 parts to the F4S amounts, so the
                ' component fields and the totals stay in step.
                If adoRsDep1.RecordCount > 0 Then
                    drNoBooksAcc("PartnerMemberOwnCapital") = Val(adoRsDep1.Fields("FIG_1").Value & "")
                    drNoBooksAcc("SecuredLoans") = Val(adoRsDep1.Fields("FIG_2").Value & "")
                    drNoBooksAcc("UnSecuredLoans") = Val(adoRsDep1.Fields("FIG_3").Value & "")
                    drNoBooksAcc("Advances") = Val(adoRsDep1.Fields("FIG_4").Value & "")
                    drNoBooksAcc("OthrCurrLiab") = Val(adoRsDep1.Fields("FIG_5").Value & "")
                    drNoBooksAcc("TotCapLiabilities") = Val(adoRsDep.Fields("FIG_6").Value & "") + Val(adoRsDep1.Fields("FIG_1").Value & "") + Val(adoRsDep1.Fields("FIG_2").Value & "") + Val(adoRsDep1.Fields("FIG_3").Value & "") + Val(adoRsDep1.Fields("FIG_4").Value & "") + Val(adoRsDep1.Fields("FIG_5").Value & "")

                    drNoBooksAcc("FixedAssets") = Val(adoRsDep1.Fields("FIG_6").Value & "")
                    drNoBooksAcc("BalWithBanks") = Val(adoRsDep1.Fields("FIG_7").Value & "")
                    drNoBooksAcc("LoansAndAdvances") = Val(adoRsDep1.Fields("FIG_8").Value & "")
                    drNoBooksAcc("OtherAssets") = Val(adoRsDep1.Fields("FIG_9").Value & "")
                    drNoBooksAcc("TotalAssets") = Val(adoRsDep.Fields("FIG_7").Value & "") + Val(adoRsDep.Fields("FIG_5").Value & "") + Val(adoRsDep.Fields("FIG_8").Value & "") + Val(adoRsDep1.Fields("FIG_6").Value & "") + Val(adoRsDep1.Fields("FIG_7").Value & "") + Val(adoRsDep1.Fields("FIG_8").Value & "") + Val(adoRsDep1.Fields("FIG_9").Value & "")
                End If
            End If
            dtNoBooksAcc.Rows.Add(drNoBooksAcc)

            ' The 44ADA table is looked up only from 2017. It gets its receipts from descr and its
            ' total from grp.
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                dtPersumptiveInc44ADA = New DataTable
                dtPersumptiveInc44ADA = das.Tables("PersumptiveInc44ADA")
                drPersumptiveInc44ADA = dtPersumptiveInc44ADA.NewRow
                drPersumptiveInc44ADA("ScheduleBPForZALVERIX4S_ID") = Val("102")
                drPersumptiveInc44ADA("GrsReceipt") = Val(adoRsDep.Fields("descr").Value & "")
                drPersumptiveInc44ADA("TotPersumptiveInc44ADA") = Val(adoRsDep.Fields("grp").Value & "")
                dtPersumptiveInc44ADA.Rows.Add(drPersumptiveInc44ADA)

            End If
        End If

        ' Both recordsets opened at the start are closed even when no row was added.
        adoRsDep1.Close() : adoRsDep1 = Nothing
        adoRsDep.Close() : adoRsDep = Nothing
    End Sub

    ''' <summary>
    ''' Adds rows to the nature-of-business tables from the NAT records for Glcode. Nothing is added
    ''' when there are none.
    ''' </summary>
    Public Sub ScheduleNAT_Details(ByRef das As DataSet) ' For Nature of Business Details
        Dim dtNatureOfBus As New DataTable
        Dim drNatureOfBus As DataRow
        Dim dtBusiness As New DataTable
        Dim drBusiness As DataRow
        Dim dtTrade As New DataTable
        Dim drTrade As DataRow

        dtNatureOfBus = das.Tables("NatOfBus")
        ' From 2016 the business rows go to NatureOfBusiness and carry TradeName1. Earlier years
        ' use Business plus a separate Trade table.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            dtBusiness = das.Tables("NatureOfBusiness")
        Else
            dtBusiness = das.Tables("Business")
        End If
        dtTrade = das.Tables("Trade")
        ' Starts at 903 and goes up by one for each row accepted, so the first Business/Trade pair
        ' gets 903, the next 904, and so on.
        Dim busId As Double = 903


        Dim adoRs As New Recordset
        adoRs.CursorLocation = CursorLocationEnum.adUseClient
        ' ORDER BY SLNO sets the order of the rows and so decides which Business_Id each one
        ' receives.
        adoRs.Open("select * from ret_DEP1 where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' ORDER BY SLNO", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If adoRs.RecordCount > 0 Then
            adoRs.MoveFirst()

            ' A single parent row with Id 902 is added, and every business row points back to it.
            drNatureOfBus = dtNatureOfBus.NewRow
            drNatureOfBus("NatOfBus_Id") = Val("902")
            drNatureOfBus("ZALVERIX4S_Id") = Val("1")
            dtNatureOfBus.Rows.Add(drNatureOfBus)

            Do While Not adoRs.EOF
                ' Rows whose FIG_1 code is blank are skipped and do not use up a Business_Id.
                If Trim(adoRs.Fields("FIG_1").Value & "") <> "" Then
                    drBusiness = dtBusiness.NewRow
                    drBusiness("Code") = adoRs.Fields("FIG_1").Value & ""

                    If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                        drBusiness("TradeName1") = adoRs.Fields("DESCR").Value & ""
                    Else
                        drBusiness("Business_Id") = Val(busId)
                    End If
                    drBusiness("NatOfBus_Id") = Val("902")
                    dtBusiness.Rows.Add(drBusiness)
                    ' Before 2016 the trade name goes into its own Trade row, linked to the
                    ' business row by the same busId.
                    If Val(Mid(GlYear, 1, 4)) < 2016 Then
                        drTrade = dtTrade.NewRow
                        drTrade("TradeName") = adoRs.Fields("DESCR").Value & ""
                        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                        Else
                            drTrade("Business_Id") = Val(busId)
                        End If
                        dtTrade.Rows.Add(drTrade)
                    End If
                    ' The counter is raised only inside the non-blank branch, which keeps the
                    ' Business and Trade ids paired.
                    busId = busId + 1
                End If
                adoRs.MoveNext()
            Loop
        End If
        ' The recordset is closed on every path, including when no NAT rows were found.
        adoRs.Close() : adoRs = Nothing
    End Sub

End Class
