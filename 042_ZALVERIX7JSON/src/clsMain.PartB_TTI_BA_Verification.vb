' Fills a return's Part B tax computation, bank account and verification tables in a DataSet. The
' data comes from the database behind con, and every query selects by the trimmed Glcode. Each
' routine looks up its DataTables by name in das and opens client-side static ADODB recordsets.
' Only when the main query returns a row does it append one new row per table, built from the
' first record. The four-digit year at the start of GlYear decides which columns are filled, and
' for some tables whether a row is written at all. Parent and child rows are tied together by
' repeating fixed id values, such as PartB_TTI_Id 8 and ComputationOfTaxLiability_Id 9.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Data

Partial Public Class clsMain
    ''' <summary>
    ''' Builds the tax computation rows from one zalverix_1 row, plus efile rows of types MATT,
    ''' ANNDON, T_F_4 and L_FEE. Every number is read as Val(field &amp; ""), so a null field turns
    ''' into an empty string and is stored as 0.
    ''' </summary>
    Public Sub PartB_TTI_Details_2012(ByRef das As DataSet)

        ' das must already hold every named table. DataSet.Tables returns Nothing for an unknown
        ' name, and the NewRow calls below would then throw.
        Dim FPartB_TTI As New DataTable
        FPartB_TTI = das.Tables("PartB_TTI")
        Dim FRPartB_TTI As DataRow

        Dim FComputationOfTaxLiability As New DataTable
        FComputationOfTaxLiability = das.Tables("ComputationOfTaxLiability")
        Dim FRComputationOfTaxLiability As DataRow

        Dim FTaxPayableOnDeemedTI As New DataTable
        FTaxPayableOnDeemedTI = das.Tables("TaxPayableOnDeemedTI")
        Dim FRTaxPayableOnDeemedTI As DataRow

        Dim FTaxPayableOnTI As New DataTable
        FTaxPayableOnTI = das.Tables("TaxPayableOnTI")
        Dim FRTaxPayableOnTI As DataRow

        Dim FTaxRelief As New DataTable
        FTaxRelief = das.Tables("TaxRelief")
        Dim FRTaxRelief As DataRow

        Dim FIntrstPay As New DataTable
        FIntrstPay = das.Tables("IntrstPay")
        Dim FRIntrstPay As DataRow

        Dim FTaxPaid As New DataTable
        FTaxPaid = das.Tables("TaxPaid")
        Dim FRTaxPaid As DataRow

        Dim FTaxesPaid As New DataTable
        FTaxesPaid = das.Tables("TaxesPaid")
        Dim FRTaxesPaid As DataRow


        Dim Rs As New ADODB.Recordset
        ' A client-side cursor opened static gives a real RecordCount; the checks below depend
        ' on it.
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Rs1 As New ADODB.Recordset
        Rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Rs2 As New ADODB.Recordset
        Rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Doubling each single quote keeps a quote inside Glcode within the SQL string literal.
        ' The MATT recordset is opened before the main check even though it is read only before
        ' 2019, and it is closed at the end together with Rs.
        Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATT'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first zalverix_1 row is used; with no row, none of these tables get a row.
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()
            FRPartB_TTI = FPartB_TTI.NewRow
            ' The year is Val of the first four characters of GlYear. For example, "2013-14" gives
            ' 2013, which is below 2014, so RefundsDue is filled; from 2014 on the column stays
            ' null.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then FRPartB_TTI("RefundsDue") = Val(Rs.Fields("fig_refund").Value & "")
            ' The value 8 is repeated as PartB_TTI_Id in the ComputationOfTaxLiability and TaxPaid
            ' rows, which links them to this row.
            FRPartB_TTI("PartB_TTI_Id") = Val("8")
            FRPartB_TTI("ZALVERIX7_Id") = Val("1")
            FPartB_TTI.Rows.Add(FRPartB_TTI)

            FRComputationOfTaxLiability = FComputationOfTaxLiability.NewRow
            ' Before 2019 the credit is fixed at 0, so GrossTaxPayable and
            ' TaxPayableAfterCredUs115JAA both take fig_totaltax.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                FRComputationOfTaxLiability("TaxOnDeemedTotIncSec115JB") = Val(Rs.Fields("fig_mattax").Value & "")
                FRComputationOfTaxLiability("GrossTaxPayable") = Val(Rs.Fields("fig_totaltax").Value & "")
                FRComputationOfTaxLiability("CredUs115JAATaxPaid") = 0
                FRComputationOfTaxLiability("TaxPayableAfterCredUs115JAA") = Val(Rs.Fields("fig_totaltax").Value & "")
            End If
            FRComputationOfTaxLiability("SurchargeOnTaxPayable") = Val(Rs.Fields("fig_sur").Value & "")
            ' From 2017 TotalSurcharge repeats the same fig_sur value that was stored in
            ' SurchargeOnTaxPayable.
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                FRComputationOfTaxLiability("TotalSurcharge") = Val(Rs.Fields("fig_sur").Value & "")
                FRComputationOfTaxLiability("Surcharge25ofSI") = 0
            End If
            FRComputationOfTaxLiability("EducationCess") = Val(Rs.Fields("fig_cess").Value & "")
            FRComputationOfTaxLiability("GrossTaxLiability") = Val(Rs.Fields("fig_totaltax").Value & "")
            FRComputationOfTaxLiability("NetTaxLiability") = Val(Rs.Fields("fig_bal_tax").Value & "")
            FRComputationOfTaxLiability("AggregateTaxInterestLiability") = Val(Rs.Fields("fig_totaltax_intt").Value & "")
            FRComputationOfTaxLiability("ComputationOfTaxLiability_Id") = Val("9")
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then FRComputationOfTaxLiability("Surcharge25ofSI") = "0"

            FRComputationOfTaxLiability("PartB_TTI_Id") = Val("8")
            FComputationOfTaxLiability.Rows.Add(FRComputationOfTaxLiability)

            ' From 2019 TaxPayableOnDeemedTI gets no row at all.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                FRTaxPayableOnDeemedTI = FTaxPayableOnDeemedTI.NewRow
                ' Rs1 is not moved, because a freshly opened recordset with rows sits on its first
                ' record. With no MATT row, Surcharge and EducationCess stay null and count as 0
                ' in the sums below.
                If Rs1.RecordCount > 0 Then
                    FRTaxPayableOnDeemedTI("Surcharge") = Val(Rs1.Fields("num1").Value & "")
                    FRTaxPayableOnDeemedTI("EducationCess") = Val(Rs1.Fields("num2").Value & "")
                End If
                ' Before 2014, as from 2016, the total is the MAT tax fig_mattax plus surcharge and
                ' cess; for 2014 and 2015 TotalTaxSec115JB stays unset.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then FRTaxPayableOnDeemedTI("TotalTaxSec115JB") = Val(Rs.Fields("fig_mattax").Value & "") + Val(FRTaxPayableOnDeemedTI("Surcharge") & "") + Val(FRTaxPayableOnDeemedTI("EducationCess") & "")
                If Val(Mid(GlYear, 1, 4)) >= 2016 Then FRTaxPayableOnDeemedTI("TotalTaxSec115JB") = Val(Rs.Fields("fig_mattax").Value & "") + Val(FRTaxPayableOnDeemedTI("Surcharge") & "") + Val(FRTaxPayableOnDeemedTI("EducationCess") & "")
                FRTaxPayableOnDeemedTI("ComputationOfTaxLiability_Id") = Val("9")
                FTaxPayableOnDeemedTI.Rows.Add(FRTaxPayableOnDeemedTI)
            End If

            ' The six columns start at 0 so they hold 0 rather than null when no ANNDON or T_F_4
            ' row exists.
            FRTaxPayableOnTI = FTaxPayableOnTI.NewRow
            FRTaxPayableOnTI("TaxAtNormalRates") = 0
            FRTaxPayableOnTI("TaxAtSpecialRates") = 0
            FRTaxPayableOnTI("DonationUs115BC") = 0
            FRTaxPayableOnTI("TaxAtMarginalRate") = 0
            FRTaxPayableOnTI("RebateOnAgricultureInc") = 0
            FRTaxPayableOnTI("TaxPayableOnTotInc") = 0
            ' Rs2 is reused for two queries. It has to be closed before each reopen, because an
            ' open Recordset cannot be opened again.
            Rs2.Open("Select num1,num2,num3 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='ANNDON'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Rs2.RecordCount > 0 Then
                FRTaxPayableOnTI("DonationUs115BC") = Val(Rs2.Fields("num3").Value & "")
            End If
            Rs2.Close()
            Rs2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Rs2.RecordCount > 0 Then

                FRTaxPayableOnTI("TaxAtNormalRates") = Val(Rs2.Fields("txt1").Value & "")
                FRTaxPayableOnTI("TaxAtSpecialRates") = Val(Rs2.Fields("txt2").Value & "")
                FRTaxPayableOnTI("TaxAtMarginalRate") = Val(Rs2.Fields("txt3").Value & "")
                ' The total is the three tax figures plus the donation already stored. For
                ' example, txt1 100, txt2 50, txt3 0 and num3 10 give 160. Without a T_F_4 row the
                ' total stays 0 even if a donation was found.
                FRTaxPayableOnTI("TaxPayableOnTotInc") = Val(Rs2.Fields("txt1").Value & "") + Val(Rs2.Fields("txt2").Value & "") + Val(Rs2.Fields("txt3").Value & "") + Val(FRTaxPayableOnTI("DonationUs115BC") & "")
            End If
            Rs2.Close()
            FRTaxPayableOnTI("ComputationOfTaxLiability_Id") = Val("9")
            FTaxPayableOnTI.Rows.Add(FRTaxPayableOnTI)

            FRTaxRelief = FTaxRelief.NewRow
            ' Section91 is always 0. TotTaxRelief is taken from fig_tot_relief as it stands, not
            ' summed from the two sections.
            FRTaxRelief("Section90") = Val(Rs.Fields("fig_90").Value & "")
            FRTaxRelief("Section91") = Val("0")
            FRTaxRelief("TotTaxRelief") = Val(Rs.Fields("fig_tot_relief").Value & "")
            FRTaxRelief("ComputationOfTaxLiability_Id") = Val("9")
            FTaxRelief.Rows.Add(FRTaxRelief)

            FRIntrstPay = FIntrstPay.NewRow
            FRIntrstPay("IntrstPayUs234A") = Val(Rs.Fields("fig_234a").Value & "")
            FRIntrstPay("IntrstPayUs234B") = Val(Rs.Fields("fig_234b").Value & "")
            FRIntrstPay("IntrstPayUs234C") = Val(Rs.Fields("fig_234c").Value & "")
            ' From 2018 the late filing fee comes from the txt1 field of the L_FEE row, using a
            ' local recordset that is closed straight after. Before 2018, or with no L_FEE row,
            ' the column stays null.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                Dim Rs4 As New ADODB.Recordset
                Rs4.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                Rs4.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_FEE'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If Rs4.RecordCount > 0 Then
                    FRIntrstPay("LateFilingFee234F") = Val(Rs4.Fields("txt1").Value & "")
                End If
                Rs4.Close() : Rs4 = Nothing
            End If
            ' TotalIntrstPay is read from fig_234intt, not added up from the 234A to 234C figures
            ' or the fee.
            FRIntrstPay("TotalIntrstPay") = Val(Rs.Fields("fig_234intt").Value & "")
            FRIntrstPay("ComputationOfTaxLiability_Id") = Val("9")
            FIntrstPay.Rows.Add(FRIntrstPay)

            FRTaxPaid = FTaxPaid.NewRow
            ' The TaxPaid row takes id 11. The TaxesPaid row repeats that id to link itself to
            ' this row.
            FRTaxPaid("BalTaxPayable") = Val(Rs.Fields("fig_taxpayable").Value & "")
            FRTaxPaid("TaxPaid_Id") = Val("11")
            FRTaxPaid("PartB_TTI_Id") = Val("8")
            FTaxPaid.Rows.Add(FRTaxPaid)

            FRTaxesPaid = FTaxesPaid.NewRow
            FRTaxesPaid("AdvanceTax") = Val(Rs.Fields("fig_adv").Value & "")
            FRTaxesPaid("TDS") = Val(Rs.Fields("fig_tds").Value & "")
            FRTaxesPaid("TCS") = Val(Rs.Fields("fig_tcs").Value & "")
            FRTaxesPaid("SelfAssessmentTax") = Val(Rs.Fields("fig_self").Value & "")
            FRTaxesPaid("TotalTaxesPaid") = Val(Rs.Fields("fig_taxpaid").Value & "")
            FRTaxesPaid("TaxPaid_Id") = Val("11")
            FTaxesPaid.Rows.Add(FRTaxesPaid)

        End If
        ' Rs and Rs1 were both opened before the record check, so they are closed whether or not
        ' any rows were added.
        Rs1.Close()
        Rs1 = Nothing
        Rs.Close()
        Rs = Nothing

    End Sub

    Public Sub TRP_Details(ByRef das As DataSet)
        Dim FTRP As DataTable
        Dim FRTRP As DataRow

    End Sub
    ''' <summary>
    ''' Writes the bank details rows only for years before 2014. From 2014 it returns before opening
    ''' anything, leaving both tables unchanged.
    ''' </summary>
    Public Sub ScheduleBA_Details(ByRef das As DataSet)

        If Val(Mid(GlYear, 1, 4)) >= 2014 Then Return

        Dim FScheduleBA As New DataTable
        FScheduleBA = das.Tables("ScheduleBA")
        Dim FRScheduleBA As DataRow

        Dim FDepositToBankAccount As New DataTable
        FDepositToBankAccount = das.Tables("DepositToBankAccount")
        Dim FRDepositToBankAccount As DataRow

        Dim Rs As New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            FRScheduleBA = FScheduleBA.NewRow
            FRScheduleBA("BankAccountNumber") = Rs.Fields("bank_acc_no").Value & ""
            ' A ch_direct value of 2 gives "Y". Any other value, including a null read as 0, gives
            ' "N". AssetOutsideIndiaFlg is always "NO".
            FRScheduleBA("EcsRequired") = IIf(Val(Rs.Fields("ch_direct").Value & "") = 2, "Y", "N")
            FRScheduleBA("AssetOutsideIndiaFlg") = "NO"
            FRScheduleBA("ScheduleBA_Id") = Val("14")
            FRScheduleBA("ZALVERIX7_Id") = Val("1")
            FScheduleBA.Rows.Add(FRScheduleBA)

            FRDepositToBankAccount = FDepositToBankAccount.NewRow
            FRDepositToBankAccount("IFSCCode") = Rs.Fields("bank_micr").Value & ""
            ' A bank_acc_type of 1 maps to "SAV". Every other value, null included, maps to "CUR".
            FRDepositToBankAccount("BankAccountType") = IIf(Val(Rs.Fields("bank_acc_type").Value & "") = 1, "SAV", "CUR")
            FRDepositToBankAccount("ScheduleBA_Id") = Val("14")
            FDepositToBankAccount.Rows.Add(FRDepositToBankAccount)

        End If
        Rs.Close()
        Rs = Nothing
    End Sub
    ''' <summary>
    ''' Fills one Verification row and one Declaration row from the first ret_1 row for Glcode. Both
    ''' share Verification_Id 13, and nothing is added when no row matches.
    ''' </summary>
    Public Sub Verification_Details(ByRef das As DataSet)
        Dim FVerification As New DataTable
        FVerification = das.Tables("Verification")
        Dim FRVerification As DataRow

        Dim FDeclaration As New DataTable
        FDeclaration = das.Tables("Declaration")
        Dim FRDeclaration As DataRow

        Dim Rs As New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()
            FRVerification = FVerification.NewRow
            FRVerification("Place") = Rs.Fields("ver_place").Value & ""
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                ' Before 2019 the date goes through MdaDate. From 2019 the Date column stays null.
                FRVerification("Date") = MdaDate(Rs.Fields("ver_date").Value & "")
            End If
            FRVerification("Verification_Id") = Val("13")
            FRVerification("ZALVERIX7_Id") = Val("1")
            FVerification.Rows.Add(FRVerification)

            FRDeclaration = FDeclaration.NewRow
            FRDeclaration("AssesseeVerName") = Rs.Fields("ver_name").Value & ""
            ' Left cuts FatherName to at most 25 characters; shorter names pass through unchanged.
            FRDeclaration("FatherName") = Left(Rs.Fields("ver_fname").Value & "", 25)
            ' A blank or whitespace-only PAN leaves AssesseeVerPan null instead of storing an
            ' empty string.
            If Trim(Rs.Fields("ver_pan").Value & "") <> "" Then
                FRDeclaration("AssesseeVerPan") = Left(Rs.Fields("ver_pan").Value & "", 25)
            End If
            FRDeclaration("Capacity") = Left(Rs.Fields("ver_capa").Value & "", 25)
            ' From 2019 the stored ver_capa value is replaced by the fixed code "OT".
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                FRDeclaration("Capacity") = "OT"
            End If
            FRDeclaration("Verification_Id") = Val("13")
            FDeclaration.Rows.Add(FRDeclaration)
        End If
        Rs.Close()
        Rs = Nothing
    End Sub

End Class
