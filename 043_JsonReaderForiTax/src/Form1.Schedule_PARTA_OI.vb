' Copies the PARTA_OI section of a parsed return held in FITR into rows of the MDAGeneral table in
' the dBalance database. Each reported item becomes one row, and every row is tagged with type
' NEWTA and the current GlCode. Schedule_PARTA_OI first works out a batch number one above the
' highest Amt2 already stored for that code and type. It then reads the top-level scalars and each
' optional sub-object of PARTA_OI and issues one insert per value through ExecuteSQL. Every row of
' one call shares that batch number in Amt2 and the caption in Name7, and carries a fixed item
' number in Amt1, the value in Name8 and a descriptive label in Name9.
Imports System.Data.OleDb
Imports System.Math
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one new batch per call. Nothing here deletes or updates existing NEWTA rows, so
    ''' calling it again for the same GlCode adds a second batch under the next Amt2 and leaves the
    ''' first one in place. GlCode, FITR and dBalance must already be set when this runs.
    ''' </summary>
    Public Sub Schedule_PARTA_OI()

        ' Rst is only used to read the current highest batch number before the first insert.
        ' VallavexID starts at 0 and keeps that value if the query returns no row at all.
        Dim Rst As New JALRIVIATable
        ' Val returns a Double, and the value is later concatenated into every insert as plain
        ' text, for example 5 becomes the literal 5 in the VALUES list.
        Dim VallavexID As Double = 0
        ' GlCode is trimmed and single quotes are doubled, so a code such as AB'C becomes 'AB''C'
        ' inside the literal. MAX over Amt2 for this code and type returns a single row, whose
        ' value is null when no NEWTA rows exist yet for the code.
        Rst.OpenTable("select max(amt2) as [MAXX] from mdageneral where code = '" & Replace(Trim(GlCode), "'", "''") & "' and type = 'NEWTA'", dBalance)
        If Rst.Rows.Count > 0 Then
            ' Appending an empty string turns a null MAX into empty text, and Val of empty text is
            ' 0, so the first batch for a code gets 1. If the highest stored Amt2 is 4, this batch
            ' becomes 5.
            VallavexID = Val(Rst.Rows(0).Item("MAXX") & "") + 1
        End If
        Dim PartA_OI As JObject
        ' SelectToken returns Nothing when PARTA_OI is absent, and then every insert below is
        ' skipped. If PARTA_OI is present but is not a JSON object, the conversion to JObject
        ' fails with an invalid cast.
        PartA_OI = FITR.SelectToken("PARTA_OI")
        If Not PartA_OI Is Nothing Then
            Dim MethodOfAcct As String
            Dim ChangeInAcctMethFlg As String
            Dim ProfDeviatDueAcctMeth As String
            Dim DeemedProfUs33ABs As String
            Dim ProfTaxAmtUs41 As String
            Dim PriorAmtIncCrDrPL As String
            ' Each token is converted to a String. A missing key leaves Nothing, and a JSON number
            ' such as 1500 becomes the text 1500, so Name8 always receives quoted text whatever
            ' the JSON type was.
            MethodOfAcct = PartA_OI.SelectToken("MethodOfAcct")
            ChangeInAcctMethFlg = PartA_OI.SelectToken("ChangeInAcctMethFlg")
            ProfDeviatDueAcctMeth = PartA_OI.SelectToken("ProfDeviatDueAcctMeth")
            DeemedProfUs33ABs = PartA_OI.SelectToken("DeemedProfUs33ABs")
            ProfTaxAmtUs41 = PartA_OI.SelectToken("ProfTaxAmtUs41")
            PriorAmtIncCrDrPL = PartA_OI.SelectToken("PriorAmtIncCrDrPL")
            ' Only the exact code MERC, after trimming, is written as Mercantile System. Any other
            ' value, an empty one or a missing key is written as Cash System. Unlike every other
            ' row this one stores a translated label instead of the raw value. Amt1 is the fixed
            ' item number of the row, and the top-level fields use 1, 2, 3 and 82 to 84.
            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 1," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & IIf(Trim(MethodOfAcct) = "MERC", "Mercantile System", "Cash System") & "','" & "Method of accounting employed in the previous year" & "')", dBalance)
            ' Trim of Nothing gives an empty string, so a missing flag is stored as an empty Name8
            ' rather than stopping the import. Quotes inside the value are doubled the same way as
            ' in GlCode.
            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 2," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(ChangeInAcctMethFlg), "'", "''") & "','" & "Is there any change in method of accounting" & "')", dBalance)
            ' The Name9 label is concatenated without escaping. Any label edited here or below
            ' must not contain a single quote, or the statement text becomes invalid SQL.
            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 3," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(ProfDeviatDueAcctMeth), "'", "''") & "','" & "Effect on the profit because of deviation, if any, in the method of accounting employed in the previous year from accounting standards prescribed under section 145A" & "')", dBalance)
            ' Item numbers jump from 3 to 82 here. These three amounts are filed under 82, 83 and
            ' 84, so rows read in Amt1 order put them after the 43B items (61 to 67) rather than
            ' next to items 1 to 3.
            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 82," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(DeemedProfUs33ABs), "'", "''") & "','" & "Amounts deemed to be profits and gains under section 33AB or 33ABA or 33AC" & "')", dBalance)
            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 83," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(ProfTaxAmtUs41), "'", "''") & "','" & "Any amount of profit chargeable to tax under section 41" & "')", dBalance)
            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 84," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(PriorAmtIncCrDrPL), "'", "''") & "','" & "Amount of income or expenditure of prior period credited or debited to the profit and loss account (net)" & "')", dBalance)

            ' NoCredToPLAmt is optional. When it is absent, items 10 to 15 are not written, while
            ' the six rows already inserted above for this batch stay in the table.
            Dim NoCredToPLAmt As JObject = PartA_OI.SelectToken("NoCredToPLAmt")
            If Not NoCredToPLAmt Is Nothing Then
                Dim Section28Items As String
                Dim ProformaCreditsDue As String
                Dim PrevYrEscalClaim As String
                Dim OthItemInc As String
                Dim CapReceipt As String
                Dim TotNoCredToPLAmt As String
                ' A missing key inside the sub-object becomes Nothing and is stored as an empty
                ' value. A section that is present but only partly filled therefore still produces
                ' all six rows, some of them empty.
                Section28Items = NoCredToPLAmt.SelectToken("Section28Items")
                ProformaCreditsDue = NoCredToPLAmt.SelectToken("ProformaCreditsDue")
                PrevYrEscalClaim = NoCredToPLAmt.SelectToken("PrevYrEscalClaim")
                OthItemInc = NoCredToPLAmt.SelectToken("OthItemInc")
                CapReceipt = NoCredToPLAmt.SelectToken("CapReceipt")
                TotNoCredToPLAmt = NoCredToPLAmt.SelectToken("TotNoCredToPLAmt")

                ' Every insert in this section repeats VallavexID in Amt2 and the same GlCode, so
                ' these rows join the batch started by the top-level items.
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 10," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(Section28Items), "'", "''") & "','" & "The items falling within the scope of section 28" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 11," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(ProformaCreditsDue), "'", "''") & "','" & "The proforma credits, drawbacks, refund of duty of customs or excise or service tax, or refund of sales tax or value added tax, where such credits, drawbacks or refunds are admitted as due by the authorities concerned" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 12," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(PrevYrEscalClaim), "'", "''") & "','" & "Escalation claims accepted during the previous year" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 13," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(OthItemInc), "'", "''") & "','" & "Any other item of income" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 14," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(CapReceipt), "'", "''") & "','" & "Capital receipt, if any" & "')", dBalance)
                ' The total is stored exactly as reported in the JSON. The code does not add items
                ' 10 to 14 or check that they match this figure.
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 15," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(TotNoCredToPLAmt), "'", "''") & "','" & "Total of amounts not credited to profit & loss account (5a+5b+5c+5d+5e)" & "')", dBalance)
            End If

            ' Section 36 uses items 17 to 32, written in the order the values are read, with the
            ' reported total last at 32.
            Dim AmtDisallUs36 As JObject = PartA_OI.SelectToken("AmtDisallUs36")
            If Not AmtDisallUs36 Is Nothing Then
                Dim StkInsurPrem As String
                Dim EmpHealthInsurPrem As String
                Dim EmpBonusCommSum As String
                Dim IntOnBorrCap As String
                Dim ZeroCoupBondDisc As String
                Dim RecogPFContribAmt As String
                Dim AppSuperAnnFundAmt As String
                Dim AppGratFundAmt As String
                Dim OthFundAmt As String
                Dim BadDebtDoubtAmt As String
                Dim BadDebtDoubtProvn As String
                Dim SpecResrvTranfr As String
                Dim FamPlanPromoExp As String
                Dim EmpContributionCredits As String
                ' AnyOthDisallowance is also declared in the section 40 and 40A blocks. Each
                ' declaration is scoped to its own If block, so each one holds only its own
                ' section's value, and item numbers 31, 50 and 58 keep the three rows apart.
                Dim AnyOthDisallowance As String
                Dim TotAmtDisallUs36 As String
                ' As in the other sections, every key is read even when absent, which gives
                ' Nothing and an empty stored value rather than an error.
                StkInsurPrem = AmtDisallUs36.SelectToken("StkInsurPrem")
                EmpHealthInsurPrem = AmtDisallUs36.SelectToken("EmpHealthInsurPrem")
                EmpBonusCommSum = AmtDisallUs36.SelectToken("EmpBonusCommSum")
                IntOnBorrCap = AmtDisallUs36.SelectToken("IntOnBorrCap")
                ZeroCoupBondDisc = AmtDisallUs36.SelectToken("ZeroCoupBondDisc")
                RecogPFContribAmt = AmtDisallUs36.SelectToken("RecogPFContribAmt")
                AppSuperAnnFundAmt = AmtDisallUs36.SelectToken("AppSuperAnnFundAmt")
                AppGratFundAmt = AmtDisallUs36.SelectToken("AppGratFundAmt")
                OthFundAmt = AmtDisallUs36.SelectToken("OthFundAmt")
                BadDebtDoubtAmt = AmtDisallUs36.SelectToken("BadDebtDoubtAmt")
                BadDebtDoubtProvn = AmtDisallUs36.SelectToken("BadDebtDoubtProvn")
                SpecResrvTranfr = AmtDisallUs36.SelectToken("SpecResrvTranfr")
                FamPlanPromoExp = AmtDisallUs36.SelectToken("FamPlanPromoExp")
                EmpContributionCredits = AmtDisallUs36.SelectToken("EmpContributionCredits")
                AnyOthDisallowance = AmtDisallUs36.SelectToken("AnyOthDisallowance")
                TotAmtDisallUs36 = AmtDisallUs36.SelectToken("TotAmtDisallUs36")

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 17," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(StkInsurPrem), "'", "''") & "','" & "Premium paid for insurance against risk  of damage or destruction of stocks or store" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 18," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(EmpHealthInsurPrem), "'", "''") & "','" & "Premium paid for insurance on the health of employees" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 19," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(EmpBonusCommSum), "'", "''") & "','" & "Any sum paid to an employee as bonus or commission for services rendered, where such sum was otherwise payable to him as profits or dividend" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 20," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(IntOnBorrCap), "'", "''") & "','" & "Any amount of interest paid in respect of borrowed capital" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 21," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(ZeroCoupBondDisc), "'", "''") & "','" & "Amount of discount on a zero-coupon bond" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 22," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(RecogPFContribAmt), "'", "''") & "','" & "Amount of contributions to a recognized provident fund" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 23," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(AppSuperAnnFundAmt), "'", "''") & "','" & "Amount of contributions to an approved superannuation fund" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 24," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(AppGratFundAmt), "'", "''") & "','" & "Amount of contributions to an approved gratuity fund" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 25," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(OthFundAmt), "'", "''") & "','" & "Amount of contributions to any other fund" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 26," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(BadDebtDoubtAmt), "'", "''") & "','" & "Amount of bad and doubtful debts" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 27," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(BadDebtDoubtProvn), "'", "''") & "','" & "Provisions for bad and doubtful debts" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 28," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(SpecResrvTranfr), "'", "''") & "','" & "Amount transferred to any special reserve" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 29," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(FamPlanPromoExp), "'", "''") & "','" & "Expenditure due for the purposes of promoting family planning amongst employees" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 30," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(EmpContributionCredits), "'", "''") & "','" & "Any sum received from employees as contributions to any provident fund or superannuation fund or any fund set up under ESI Act or any other fund for the welfare of employees to the extent credited to the employees account on or before the due date" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 31," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(AnyOthDisallowance), "'", "''") & "','" & "Any other disallowance" & "')", dBalance)
                ' Amt1 values 17 to 32 are all taken by this section. A new item added anywhere in
                ' this method needs a number that no other insert here already uses.
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 32," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(TotAmtDisallUs36), "'", "''") & "','" & "Total amount disallowable under section 36 (total of 6a to 6o)" & "')", dBalance)
            End If

            ' Section 37 is numbered 34 to 42, with the reported total at 42. If the section is
            ' absent, none of those rows are written.
            Dim AmtDisallUs37 As JObject = PartA_OI.SelectToken("AmtDisallUs37")
            If Not AmtDisallUs37 Is Nothing Then
                Dim PersonalExp As String
                Dim PoliticPartyExp As String
                Dim LawVoilatPenalExp As String
                Dim OthPenalFineExp As String
                Dim OffenceExp As String
                Dim ContigentLiability As String
                Dim AmtNotPartTotInc As String
                Dim OthAmtNotAllowUs37 As String
                Dim TotAmtDisallUs37 As String
                PersonalExp = AmtDisallUs37.SelectToken("PersonalExp")
                PoliticPartyExp = AmtDisallUs37.SelectToken("PoliticPartyExp")
                LawVoilatPenalExp = AmtDisallUs37.SelectToken("LawVoilatPenalExp")
                OthPenalFineExp = AmtDisallUs37.SelectToken("OthPenalFineExp")
                OffenceExp = AmtDisallUs37.SelectToken("OffenceExp")
                ContigentLiability = AmtDisallUs37.SelectToken("ContigentLiability")
                AmtNotPartTotInc = AmtDisallUs37.SelectToken("AmtNotPartTotInc")
                OthAmtNotAllowUs37 = AmtDisallUs37.SelectToken("OthAmtNotAllowUs37")
                TotAmtDisallUs37 = AmtDisallUs37.SelectToken("TotAmtDisallUs37")

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 34," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(PersonalExp), "'", "''") & "','" & "Expenditure of personal nature" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 35," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(PoliticPartyExp), "'", "''") & "','" & "Expenditure on advertisement in any souvenir, brochure, tract, pamphlet or the like, published by a political party" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 36," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(LawVoilatPenalExp), "'", "''") & "','" & "Expenditure by way of penality or fine for violation of any law for the time being in force" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 37," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(OthPenalFineExp), "'", "''") & "','" & "Any other penality or fine" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 38," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(OffenceExp), "'", "''") & "','" & "Expenditure incurred for any purpose which is an offence or which is prohibited by law" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 39," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(ContigentLiability), "'", "''") & "','" & "Amount of any liability of a contingent nature" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 40," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(AmtNotPartTotInc), "'", "''") & "','" & "Amount of expenditure in relation to income which does not form part of total income" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 41," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(OthAmtNotAllowUs37), "'", "''") & "','" & "Any other amount not allowable under section 37" & "')", dBalance)
                ' The section 37 total is taken from the JSON as given and is not recomputed from
                ' items 34 to 41.
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 42," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(TotAmtDisallUs37), "'", "''") & "','" & "Total amount disallowable under section 37 (total of 7a to 7h)" & "')", dBalance)
            End If

            ' Section 40 uses 44 to 52. Unlike the other sections, one more item follows its
            ' total: the total goes to 51 and the prior-year item goes to 52.
            Dim AmtDisallUs40 As JObject = PartA_OI.SelectToken("AmtDisallUs40")
            If Not AmtDisallUs40 Is Nothing Then
                Dim NonCompChapXVIIBAmt As String
                Dim STTAmt As String
                Dim FBTAmt As String
                Dim TaxAmtOnProfits As String
                Dim WTAmt As String
                Dim IntSalBonPartner As String
                Dim AnyOthDisallowance As String
                Dim TotAmtDisallUs40 As String
                Dim AnyAmtOfSec40AllowPrevYr As String
                NonCompChapXVIIBAmt = AmtDisallUs40.SelectToken("NonCompChapXVIIBAmt")
                STTAmt = AmtDisallUs40.SelectToken("STTAmt")
                FBTAmt = AmtDisallUs40.SelectToken("FBTAmt")
                TaxAmtOnProfits = AmtDisallUs40.SelectToken("TaxAmtOnProfits")
                WTAmt = AmtDisallUs40.SelectToken("WTAmt")
                IntSalBonPartner = AmtDisallUs40.SelectToken("IntSalBonPartner")
                AnyOthDisallowance = AmtDisallUs40.SelectToken("AnyOthDisallowance")
                TotAmtDisallUs40 = AmtDisallUs40.SelectToken("TotAmtDisallUs40")
                ' This value is read last and written after the total, so it is not among the
                ' items covered by the total's label in row 51.
                AnyAmtOfSec40AllowPrevYr = AmtDisallUs40.SelectToken("AnyAmtOfSec40AllowPrevYr")

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 44," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(NonCompChapXVIIBAmt), "'", "''") & "','" & "Amount disallowable under section 40 (a)(i), 40(a)(ia) and 40(a)(iii) on account of non-compliance with the provisions of Chapter XVII-B" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 45," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(STTAmt), "'", "''") & "','" & "Amount paid as securities transaction tax" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 46," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(FBTAmt), "'", "''") & "','" & "Amount paid as fringe benefit tax" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 47," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(TaxAmtOnProfits), "'", "''") & "','" & "Amount of tax or rate levied or assessed on the basis of profits" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 48," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(WTAmt), "'", "''") & "','" & "Amount paid as wealth tax" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 49," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(IntSalBonPartner), "'", "''") & "','" & "Amount of interest, salary, bonus, commission or remuneration paid to any partner or member" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 50," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(AnyOthDisallowance), "'", "''") & "','" & "Any other disallowance" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 51," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(TotAmtDisallUs40), "'", "''") & "','" & "Total amount disallowable under section 40 (total of Aa to Ag)" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 52," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(AnyAmtOfSec40AllowPrevYr), "'", "''") & "','" & "Any amount disallowable under section 40 in any preceeding previous year but allowable during the previous year" & "')", dBalance)
            End If

            ' Section 40A uses 54 to 59, with the total at 59. Each value keeps its own item
            ' number even though the same variable name appears in the section 40 block.
            Dim AmtDisallUs40A As JObject = PartA_OI.SelectToken("AmtDisallUs40A")
            If Not AmtDisallUs40A Is Nothing Then
                Dim AmtPaidUs40A2b As String
                Dim AmtGT20kCash As String
                Dim ProvPmtGrat As String
                Dim ContToSetupTrust As String
                Dim AnyOthDisallowance As String
                Dim TotAmtDisallUs40A As String
                AmtPaidUs40A2b = AmtDisallUs40A.SelectToken("AmtPaidUs40A2b")
                AmtGT20kCash = AmtDisallUs40A.SelectToken("AmtGT20kCash")
                ProvPmtGrat = AmtDisallUs40A.SelectToken("ProvPmtGrat")
                ContToSetupTrust = AmtDisallUs40A.SelectToken("ContToSetupTrust")
                AnyOthDisallowance = AmtDisallUs40A.SelectToken("AnyOthDisallowance")
                TotAmtDisallUs40A = AmtDisallUs40A.SelectToken("TotAmtDisallUs40A")

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 54," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(AmtPaidUs40A2b), "'", "''") & "','" & "Amounts paid to persons specified in section 40A(2)(b)" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 55," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(AmtGT20kCash), "'", "''") & "','" & "Amount in excess of twenty thousand rupees, paid otherwise than by account payee cheque or account payee bank draft" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 56," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(ProvPmtGrat), "'", "''") & "','" & "Provision for payment of gratuity" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 57," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(ContToSetupTrust), "'", "''") & "','" & "Any sum paid by the assessee as an employer for setting up or as contribution to any fund, trust, company, AOP, or BOI or society or any other institution" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 58," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(AnyOthDisallowance), "'", "''") & "','" & "Any other disallowance" & "')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 59," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(TotAmtDisallUs40A), "'", "''") & "','" & "Total amount disallowable under section 40A" & "')", dBalance)
            End If

            ' Section 43B has two levels. Both AmtDisall43B and its child AmtUs43B must be
            ' present, otherwise items 61 to 67 are all skipped.
            Dim AmtDisall43B As JObject = PartA_OI.SelectToken("AmtDisall43B")
            If Not AmtDisall43B Is Nothing Then
                ' A child that is present but not a JSON object fails the conversion to JObject,
                ' just as PARTA_OI does above.
                Dim AmtUs43B As JObject = AmtDisall43B.SelectToken("AmtUs43B")
                If Not AmtUs43B Is Nothing Then

                    Dim ContToEmpPFSFGF As String
                    Dim EmpBonusComm As String
                    Dim IntPayaleToFI As String
                    Dim IntPayaleToFISchBank As String
                    Dim LeaveEncashPayable As String
                    Dim TaxDutyCesAmt As String
                    Dim TotAmtUs43b As String
                    ' TaxDutyCesAmt is read before the others, but read order has no effect on the
                    ' result. Only the Amt1 written in each insert decides where a value lands, so
                    ' the tax, duty and cess item stays at 61.
                    TaxDutyCesAmt = AmtUs43B.SelectToken("TaxDutyCesAmt")
                    ContToEmpPFSFGF = AmtUs43B.SelectToken("ContToEmpPFSFGF")
                    EmpBonusComm = AmtUs43B.SelectToken("EmpBonusComm")
                    IntPayaleToFI = AmtUs43B.SelectToken("IntPayaleToFI")
                    IntPayaleToFISchBank = AmtUs43B.SelectToken("IntPayaleToFISchBank")
                    LeaveEncashPayable = AmtUs43B.SelectToken("LeaveEncashPayable")
                    TotAmtUs43b = AmtUs43B.SelectToken("TotAmtUs43b")

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 61," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(TaxDutyCesAmt), "'", "''") & "','" & "Any sum in the nature of tax, duty, cess or fee under any law" & "')", dBalance)
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 62," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(ContToEmpPFSFGF), "'", "''") & "','" & "Any sum payable by way of contribution to any providend fund or superannuation fund or gratuity fund or any other fund for the welfare of employees" & "')", dBalance)
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 63," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(EmpBonusComm), "'", "''") & "','" & "Any sum payable to an employee as bonus or commission for services rendered" & "')", dBalance)
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 64," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(IntPayaleToFI), "'", "''") & "','" & "Any sum payable as interest on any loan or borrowing from any public financial institution or a State financial corporation or a State Industrial investment corporation" & "')", dBalance)
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 65," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(IntPayaleToFISchBank), "'", "''") & "','" & "Any sum payable as interest on any loan or borrowing from any scheduled bank" & "')", dBalance)
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 66," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(LeaveEncashPayable), "'", "''") & "','" & "Any sum payable towards leave encashment" & "')", dBalance)
                    ' Row 67 stores the reported 43B total as given and closes the last block this
                    ' method writes. The highest Amt1 used by any insert here is 84, from the
                    ' top-level items.
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) VALUES( 67," & VallavexID & ",'" & Replace(GlCode, "'", "''") & "','NEWTA','" & "Tax Audit - 1" & "','" & Replace(Trim(TotAmtUs43b), "'", "''") & "','" & "Total amount allowable under section 43B (total of 10a to 10f)" & "')", dBalance)

                End If

            End If
        End If

    End Sub

End Class
