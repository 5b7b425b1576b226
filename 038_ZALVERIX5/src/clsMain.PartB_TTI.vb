' Reads one code's figures from the zalverix_1, efile, ret_taxes and ret_fbt tables through the
' shared ADO connection and copies them into rows of the caller's DataSet tables for the PartB_TTI
' section. The single method takes the first zalverix_1 row for Glcode and spreads its fields over
' the computation, tax payable, relief, interest, tax paid, taxes paid and refund tables. The
' four-digit year at the start of GlYear decides which columns are filled. For later years, efile
' rows of type MATT and L_FEE and a ret_taxes lookup add cess, surcharge, late fee and the
' foreign-asset flag. For years up to 2009 the same recordset is reopened on ret_fbt to fill the
' FBT tables, and child rows carry fixed Id values matching their parent rows.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Public Class clsMain
    ' Params Dataset
    Public Sub PartB_TTI_Details(ByRef das As DataSet)
        ' Each table is fetched from das by name and rows are appended to it, so every named table
        ' must already exist with the columns used below. A missing name yields Nothing and the
        ' later NewRow call fails.
        Dim objZalverix1 As System.Data.DataTable = New System.Data.DataTable
        objZalverix1 = das.Tables("PartB_TTI")
        Dim objZalverix1Row As System.Data.DataRow
        Dim objZalverix1Table As System.Data.DataTable
        Dim objZalverix1TableRow As System.Data.DataRow
        Dim objZalverix1TableRow1 As System.Data.DataRow
        Dim objZalverix1Table1 As System.Data.DataTable
        Dim objZalverix1Table2 As System.Data.DataTable
        Dim objZalverix1TableRow2 As System.Data.DataRow
        Dim objZalverix1Table102 As System.Data.DataTable
        Dim objZalverix1TableRow102 As System.Data.DataRow

        objZalverix1Table = New System.Data.DataTable
        objZalverix1Table = das.Tables("ComputationOfTaxLiability")
        Dim objZalverix1Table8 As System.Data.DataTable
        Dim objZalverix1TableRow8 As System.Data.DataRow
        Dim objZalverix1Table9 As System.Data.DataTable
        Dim objZalverix1TableRow9 As System.Data.DataRow
        Dim rs As ADODB.Recordset
        Dim rso2 As ADODB.Recordset
        Dim objZalverix1Tablenewrow As System.Data.DataRow
        Dim objZalverix1Tablenewrow1 As System.Data.DataRow
        Dim objZalverix1Table1newrow As System.Data.DataTable = New System.Data.DataTable
        objZalverix1Table1newrow = das.Tables("TaxPayableOnTI")
        Dim objZalverix1Table1newrow1 As System.Data.DataRow
        Dim objZalverix1Table11 As System.Data.DataTable = New System.Data.DataTable
        objZalverix1Table11 = das.Tables("TaxRelief")

        objZalverix1Table2 = New System.Data.DataTable
        objZalverix1Table2 = das.Tables("IntrstPay")
        objZalverix1Table102 = New System.Data.DataTable
        objZalverix1Table102 = das.Tables("TaxPaid")

        Dim objZalverix1Table14 As System.Data.DataTable = New System.Data.DataTable
        objZalverix1Table14 = das.Tables("TaxesPaid")

        objZalverix1Table8 = New System.Data.DataTable
        objZalverix1Table8 = das.Tables("PartCAnd8B")

        Dim objZalverix1Table20 As System.Data.DataTable = New System.Data.DataTable
        objZalverix1Table20 = das.Tables("ValueOfFBT")
        objZalverix1Table1 = New System.Data.DataTable
        objZalverix1Table1 = das.Tables("FBTInterestPayable")
        Dim objZalverix1Table6 As System.Data.DataTable
        objZalverix1Table6 = New System.Data.DataTable
        objZalverix1Table6 = das.Tables("FBTTaxesPaid")

        objZalverix1Table9 = New System.Data.DataTable
        objZalverix1Table9 = das.Tables("Refund")

        Dim objZalverix1Table11newrow As System.Data.DataTable = New System.Data.DataTable
        objZalverix1Table11newrow = das.Tables("DepositToBankAccount")

        ' Client-side static cursors are used throughout so that RecordCount holds the real row
        ' count, which every branch below tests before reading fields.
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rso2 = New ADODB.Recordset
        rso2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' rso2 stays open for the whole method and its first row, if any, supplies txt1 and num3
        ' for years 2012 onward. With no MATT row those values fall back to 0 wherever they are
        ' used.
        rso2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATT'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim rillsmatt2 As ADODB.Recordset
        rillsmatt2 = New ADODB.Recordset
        rillsmatt2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only the first zalverix_1 row for the code is used.
        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' When zalverix_1 has no row for the code, no PartB_TTI, computation, tax payable, relief,
        ' interest, tax paid or taxes paid row is added, and the refund block below adds nothing
        ' either.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            objZalverix1Row = objZalverix1.NewRow
            ' The year is Val of the first four characters of GlYear, so "2013-14" gives 2013.
            ' Fields are read as Val(value & ""), so a DBNull or empty field becomes 0 instead of
            ' raising an error.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                objZalverix1Row("RefundsDue") = Val(rs.Fields("fig_refund").Value & "")
            End If
            ' PartB_TTI_Id 8 is also written into the computation, tax paid and refund rows, tying
            ' them to this parent row. Ids 9, 11, 12 and 802 below link their child tables the
            ' same way.
            objZalverix1Row("PartB_TTI_Id") = Val("8")
            objZalverix1Row("ZALVERIX5_Id") = Val("1")
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                ' Only existence matters here: any ret_taxes row with d_type FA1 through FA8 gives
                ' YES, and no such row gives NO.
                rillsmatt2.Open("select top 1 * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'FA1' or d_type = 'FA2' or d_type = 'FA3' or d_type = 'FA4' or d_type = 'FA5' or d_type = 'FA6' or d_type = 'FA7' or d_type = 'FA8')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rillsmatt2.RecordCount > 0 Then
                    objZalverix1Row("AssetOutsideIndiaFlg") = "YES"
                Else
                    objZalverix1Row("AssetOutsideIndiaFlg") = "NO"
                End If
                rillsmatt2.Close()
            End If
            objZalverix1.Rows.Add(objZalverix1Row)
            objZalverix1TableRow = objZalverix1Table.NewRow
            ' Year bands for the computation row: before 2012 the 88E, balance, surcharge, cess
            ' and total figures all come from zalverix_1. For 2012 and 2013 cess comes from the
            ' MATT efile row. From 2014 neither cess nor gross liability is set here, because they
            ' are filled on the tax payable row instead.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                objZalverix1TableRow("RebateUs88E") = Val(rs.Fields("fig_88e").Value & "")
                objZalverix1TableRow("BalTaxPayable") = Val(rs.Fields("fig_after88e").Value & "")
                objZalverix1TableRow("SurchargeOnTaxPayable") = Val(rs.Fields("fig_sur").Value & "")
            End If
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                objZalverix1TableRow("EducationCess") = Val(rs.Fields("fig_cess").Value & "")
                objZalverix1TableRow("GrossTaxLiability") = Val(rs.Fields("fig_totaltax").Value & "")
            Else
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    If rso2.RecordCount > 0 Then
                        objZalverix1TableRow("EducationCess") = Val(rso2.Fields("txt1").Value & "")
                    Else
                        objZalverix1TableRow("EducationCess") = 0
                    End If
                    ' Example: fig_tax3 1000 and MATT txt1 40 give 1040; with no MATT row the
                    ' result is just 1000.
                    objZalverix1TableRow("GrossTaxLiability") = Val(rs.Fields("fig_tax3").Value & "") + If(rso2.RecordCount > 0, Val(rso2.Fields("txt1").Value & ""), 0)
                End If
            End If
            ' From 2012 the MAT fields are filled, and fig_totaltax goes to TaxPaidUnderCredit;
            ' before 2012 the same field went to GrossTaxLiability.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                objZalverix1TableRow("GrossTaxPayable") = Val(rs.Fields("fig_mat1").Value & "")
                objZalverix1TableRow("CreditUS115JD") = Val(rs.Fields("fig_mat2").Value & "")
                objZalverix1TableRow("TaxPaidUnderCredit") = Val(rs.Fields("fig_totaltax").Value & "")
            End If
            objZalverix1TableRow("NetTaxLiability") = Val(rs.Fields("fig_bal_tax").Value & "")
            objZalverix1TableRow("AggregateTaxInterestLiability") = Val(rs.Fields("fig_totaltax_intt").Value & "")
            objZalverix1TableRow("ComputationOfTaxLiability_Id") = Val("9")
            objZalverix1TableRow("PartB_TTI_Id") = Val("8")
            objZalverix1Table.Rows.Add(objZalverix1TableRow)
            objZalverix1Tablenewrow1 = objZalverix1Table1newrow.NewRow
            ' From 2013 fig_tax2 is added into normal-rate tax and is also reported alone as
            ' RebateOnAgriInc. For example, fig_nortax 5000 and fig_tax2 300 give 5300.
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                objZalverix1Tablenewrow1("TaxAtNormalRates") = Val(rs.Fields("fig_nortax").Value & "") + Val(rs.Fields("fig_tax2").Value & "")
            Else
                objZalverix1Tablenewrow1("TaxAtNormalRates") = Val(rs.Fields("fig_nortax").Value & "")
            End If
            objZalverix1Tablenewrow1("TaxAtSpecialRates") = Val(rs.Fields("fig_sptax").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                objZalverix1Tablenewrow1("RebateOnAgriInc") = Val(rs.Fields("fig_tax2").Value & "")
            End If
            objZalverix1Tablenewrow1("TaxPayableOnTotInc") = Val(rs.Fields("fig_tax3").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                ' The branch below sets SurchargeOnTaxPayable again, so the value kept is num3
                ' from the MATT row, or 0 when no MATT row exists.
                objZalverix1Tablenewrow1("SurchargeOnTaxPayable") = Val(rs.Fields("fig_sur").Value & "")
                If rso2.RecordCount > 0 Then
                    objZalverix1Tablenewrow1("SurchargeOnTaxPayable") = Val(rso2.Fields("num3").Value & "")
                    objZalverix1Tablenewrow1("EducationCess") = Val(rso2.Fields("txt1").Value & "")
                Else
                    objZalverix1Tablenewrow1("SurchargeOnTaxPayable") = 0
                    objZalverix1Tablenewrow1("EducationCess") = 0
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                    ' TotalSurcharge copies the value already stored in this row, so it must come
                    ' after the surcharge assignment above.
                    objZalverix1Tablenewrow1("TotalSurcharge") = Val(objZalverix1Tablenewrow1("SurchargeOnTaxPayable") & "")
                End If
                ' From 2014 gross liability adds MATT cess and surcharge to fig_tax3, for example
                ' 1000 + 40 + 100 = 1140. With no MATT row both added terms are 0.
                objZalverix1Tablenewrow1("GrossTaxLiability") = Val(rs.Fields("fig_tax3").Value & "") + If(rso2.RecordCount > 0, Val(rso2.Fields("txt1").Value & ""), 0) + If(rso2.RecordCount > 0, Val(rso2.Fields("num3").Value & ""), 0)
            End If
            objZalverix1Tablenewrow1("ComputationOfTaxLiability_Id") = Val("9")
            objZalverix1Table1newrow.Rows.Add(objZalverix1Tablenewrow1)
            objZalverix1TableRow1 = objZalverix1Table11.NewRow
            objZalverix1TableRow1("Section90") = Val(rs.Fields("fig_90").Value & "")
            ' Section 91 relief is always written as 0, and the total relief comes straight from
            ' fig_tot_relief instead of being summed from the parts.
            objZalverix1TableRow1("Section91") = Val("0")
            objZalverix1TableRow1("TotTaxRelief") = Val(rs.Fields("fig_tot_relief").Value & "")
            objZalverix1TableRow1("ComputationOfTaxLiability_Id") = Val("9")
            objZalverix1Table11.Rows.Add(objZalverix1TableRow1)

            objZalverix1TableRow102 = objZalverix1Table2.NewRow
            objZalverix1TableRow102("IntrstPayUs234A") = Val(rs.Fields("fig_234a").Value & "")
            objZalverix1TableRow102("IntrstPayUs234B") = Val(rs.Fields("fig_234b").Value & "")
            objZalverix1TableRow102("IntrstPayUs234C") = Val(rs.Fields("fig_234c").Value & "")
            ' From 2018 the late filing fee comes from a separate L_FEE efile row; when none
            ' exists the column is left unset. This recordset is opened and closed entirely within
            ' the block.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                Dim rstseepujjf As ADODB.Recordset
                rstseepujjf = New ADODB.Recordset
                rstseepujjf.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                rstseepujjf.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_FEE'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rstseepujjf.RecordCount > 0 Then
                    objZalverix1TableRow102("LateFilingFee234F") = Val(rstseepujjf.Fields("txt1").Value & "")
                End If
                rstseepujjf.Close()
                rstseepujjf = Nothing
            End If

            ' TotalIntrstPay is read directly from fig_234intt, not summed from the 234A, 234B and
            ' 234C values above.
            objZalverix1TableRow102("TotalIntrstPay") = Val(rs.Fields("fig_234intt").Value & "")
            objZalverix1TableRow102("ComputationOfTaxLiability_Id") = Val("9")
            objZalverix1Table2.Rows.Add(objZalverix1TableRow102)
            objZalverix1TableRow2 = objZalverix1Table102.NewRow
            objZalverix1TableRow2("BalTaxPayable") = Val(rs.Fields("fig_taxpayable").Value & "")
            objZalverix1TableRow2("TaxPaid_Id") = Val("11")
            objZalverix1TableRow2("PartB_TTI_Id") = Val("8")
            objZalverix1Table102.Rows.Add(objZalverix1TableRow2)
            objZalverix1TableRow8 = objZalverix1Table14.NewRow
            objZalverix1TableRow8("AdvanceTax") = Val(rs.Fields("fig_adv").Value & "")
            objZalverix1TableRow8("TDS") = Val(rs.Fields("fig_tds").Value & "")
            objZalverix1TableRow8("TCS") = Val(rs.Fields("fig_tcs").Value & "")
            objZalverix1TableRow8("SelfAssessmentTax") = Val(rs.Fields("fig_self").Value & "")
            objZalverix1TableRow8("TotalTaxesPaid") = Val(rs.Fields("fig_taxpaid").Value & "")
            objZalverix1TableRow8("TaxPaid_Id") = Val("11")
            objZalverix1Table14.Rows.Add(objZalverix1TableRow8)
        End If
        ' The refund block reads rs, so it must stay before rs.Close. It re-tests RecordCount
        ' because it sits outside the block above.
        If Val(Mid(GlYear, 1, 4)) >= 2014 AndAlso rs.RecordCount > 0 Then
            objZalverix1TableRow9 = objZalverix1Table9.NewRow
            objZalverix1TableRow9("RefundDue") = rs.Fields("fig_refund").Value & ""
            ' Bank details are written only for 2014, the one year that is both at least 2014 and
            ' below 2015. Later years get only the refund amount.
            If Val(Mid(GlYear, 1, 4)) < 2015 Then
                objZalverix1TableRow9("BankAccountNumber") = rs.Fields("bank_acc_no").Value & ""
            End If
            objZalverix1TableRow9("Refund_Id") = Val("12")
            objZalverix1TableRow9("PartB_TTI_Id") = Val("8")
            objZalverix1Table9.Rows.Add(objZalverix1TableRow9)
            If Val(Mid(GlYear, 1, 4)) < 2015 Then
                objZalverix1Tablenewrow1 = objZalverix1Table11newrow.NewRow
                objZalverix1Tablenewrow1("IFSCCode") = rs.Fields("bank_micr").Value & ""
                ' An account type of 1 maps to SAV. Any other value, including an empty field that
                ' Val turns into 0, maps to CUR.
                objZalverix1Tablenewrow1("BankAccountType") = IIf(Val(rs.Fields("bank_acc_type").Value & "") = 1, "SAV", "CUR")
                objZalverix1Tablenewrow1("Refund_Id") = Val("12")
                objZalverix1Table11newrow.Rows.Add(objZalverix1Tablenewrow1)
            End If
        End If
        ' rs is closed here because it is reopened on ret_fbt below, and an ADO recordset must be
        ' closed before it can be opened again.
        rs.Close()
        ' FBT figures are filled only for years up to 2009, so "2009-10" qualifies and "2010-11"
        ' does not. For later years rs simply stays closed.
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            rs.Open("select * from ret_fbt where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                objZalverix1TableRow8 = objZalverix1Table8.NewRow
                objZalverix1TableRow8("FBTPayable") = Val(rs.Fields("fig_8505").Value & "")
                objZalverix1TableRow8("SurchargeOnFBT") = Val(rs.Fields("fig_8506").Value & "")
                objZalverix1TableRow8("EducationCess") = Val(rs.Fields("fig_8507").Value & "")
                objZalverix1TableRow8("TotFBTLiability") = Val(rs.Fields("fig_8508").Value & "")
                ' Aggregate FBT liability adds the two interest figures, fig_8511 and fig_8512, to
                ' total liability fig_8508. The same two figures make up TotFBTInterestPayable
                ' below.
                objZalverix1TableRow8("AggreFBTLiability") = Val(rs.Fields("fig_8508").Value & "") + Val(rs.Fields("fig_8511").Value & "") + Val(rs.Fields("fig_8512").Value & "")
                ' fig_8550 is split by sign. 300 gives a balance of 300 and a refund of 0, -500
                ' gives a balance of 0 and a refund of 500, and 0 gives 0 for both.
                objZalverix1TableRow8("BalFBTLiability") = IIf(Val(rs.Fields("fig_8550").Value & "") >= 0, Val(rs.Fields("fig_8550").Value & ""), 0)
                objZalverix1TableRow8("RefundFBT") = IIf(Val(rs.Fields("fig_8550").Value & "") < 0, Val(rs.Fields("fig_8550").Value & "") * -1, 0)
                objZalverix1TableRow8("PartCAnd8B_Id") = Val("802")
                objZalverix1TableRow8("ZALVERIX5_Id") = Val("1")
                objZalverix1Table8.Rows.Add(objZalverix1TableRow8)
                objZalverix1Tablenewrow = objZalverix1Table20.NewRow
                objZalverix1Tablenewrow("FirstQuarter") = Val(rs.Fields("fig_8500").Value & "")
                objZalverix1Tablenewrow("SecondQuarter") = Val(rs.Fields("fig_8501").Value & "")
                objZalverix1Tablenewrow("ThirdQuarter") = Val(rs.Fields("fig_8502").Value & "")
                objZalverix1Tablenewrow("FourthQuarter") = Val(rs.Fields("fig_8503").Value & "")
                objZalverix1Tablenewrow("TotValueOfFBT") = Val(rs.Fields("fig_8504").Value & "")
                objZalverix1Tablenewrow("PartCAnd8B_Id") = Val("802")
                objZalverix1Table20.Rows.Add(objZalverix1Tablenewrow)
                objZalverix1Table1newrow1 = objZalverix1Table1.NewRow
                objZalverix1Table1newrow1("DefaultPayUs115WJ3") = Val(rs.Fields("fig_8511").Value & "")
                objZalverix1Table1newrow1("DefaultFileUs115WK") = Val(rs.Fields("fig_8512").Value & "")
                objZalverix1Table1newrow1("TotFBTInterestPayable") = Val(rs.Fields("fig_8511").Value & "") + Val(rs.Fields("fig_8512").Value & "")
                objZalverix1Table1newrow1("PartCAnd8B_Id") = Val("802")
                objZalverix1Table1.Rows.Add(objZalverix1Table1newrow1)
                objZalverix1TableRow = objZalverix1Table6.NewRow
                objZalverix1TableRow("AdvanceFBT") = Val(rs.Fields("fig_8509").Value & "")
                objZalverix1TableRow("SelfAssessmentFBT") = Val(rs.Fields("fig_8513").Value & "")
                ' Total taxes paid is computed as fig_8509 plus fig_8513, not read from a stored
                ' total.
                objZalverix1TableRow("TotalTaxesPaid") = Val(rs.Fields("fig_8509").Value & "") + Val(rs.Fields("fig_8513").Value & "")
                objZalverix1TableRow("PartCAnd8B_Id") = Val("802")
                objZalverix1Table6.Rows.Add(objZalverix1TableRow)
            End If
            rs.Close()

        End If
        ' rso2 was opened before any branch ran and is closed here unconditionally, so it stays
        ' open on every path that reads its fields.
        rs = Nothing
        rso2.Close()
        rso2 = Nothing
    End Sub

End Class
