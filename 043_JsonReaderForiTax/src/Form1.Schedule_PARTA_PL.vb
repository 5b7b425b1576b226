' Imports the PARTA_PL profit-and-loss section of the FITR JSON document into the MDAGeneral
' table, one row per item. The single method first picks a serial number BS from the Business
' table on the dCompany connection. It then walks the nested JSON objects: credits, other income,
' debits, employee compensation, insurance, tax provisions and appropriations, and rates and
' taxes. For each leaf value it reads, it runs one INSERT on the dBalance connection, with a fixed
' numeric item code in Amt1, BS in Amt2, GlCode in Code, the literal type NEWPL, the value as text
' in Name8 and a label in Name9. A section absent from the JSON is skipped along with its
' children, so a partial document still imports whatever sections it has.
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes rows only: it returns nothing and reads none of the inserted rows back. FITR is read
    ''' without a null test, so it must already hold the parsed return before the call. Nothing here
    ''' deletes or updates earlier NEWPL rows, so running it twice with the same BS and GlCode
    ''' leaves two sets of rows. Nothing in this method groups the inserts into one unit either, so
    ''' if a statement fails partway, what remains of the earlier rows depends on how ExecuteSQL
    ''' deals with the error.
    ''' </summary>
    Sub Schedule_PARTA_PL()
        Dim RsSrNo As New JALRIVIATable
        ' Asks for the highest Sno in Business. An aggregate without GROUP BY returns one row even
        ' on an empty table, with a null MSNo in that case. So an empty table is normally handled
        ' by the Val path below, not by the Else branch.
        RsSrNo.OpenTable("Select Max(Sno) as [MSNo] from Business", dCompany)
        ' Declared As Object, so BS holds either the Double that Val(...) + 1 produces or the
        ' Integer 1. Either way it is concatenated into each INSERT as the bare number for Amt2,
        ' for example 42 rather than 42.0.
        Dim BS As Object
        ' The row-count test guards the Rows(0) access on the next line.
        If RsSrNo.Rows.Count > 0 Then
            ' Appending an empty string turns a null MSNo into an empty string, which Val reads as
            ' 0. An empty Business table therefore gives BS = 1, and a highest Sno of 41 gives 42.
            ' Val also stops at the first character it cannot read as a number instead of
            ' throwing.
            BS = Val(RsSrNo.Rows(0)("MSno") & "") + 1
        Else
            ' Reached only when the query returns no row at all. It starts the numbering at 1, the
            ' same value the null-MSNo path yields.
            BS = 1
        End If
        Dim PARTA_PL As JObject
        ' SelectToken with a plain property name looks up a direct child and returns Nothing when
        ' the key is absent; every Is Nothing = False test below relies on that. The result is
        ' converted to JObject, so PARTA_PL must be a JSON object when present, because an array
        ' or a scalar here would make the conversion throw.
        PARTA_PL = FITR.SelectToken("PARTA_PL")
        ' When PARTA_PL is absent, the method ends here having computed BS but written nothing.
        If PARTA_PL Is Nothing = False Then
            ' CreditsToPL holds sales, closing stock and the credit total. OthIncome is also read
            ' from this object, but in a separate block further down.
            Dim Credits As JObject = PARTA_PL.SelectToken("CreditsToPL")
            If Credits Is Nothing = False Then
                ' The JSON values reach these Strings through Newtonsoft's JToken-to-string
                ' conversion. A number such as 125000 becomes the text 125000, and a missing key
                ' becomes Nothing.
                Dim BusinessReceipts, ClosingStock, TotCreditsToPL As String
                BusinessReceipts = Credits.SelectToken("BusinessReceipts")
                ClosingStock = Credits.SelectToken("ClosingStock")
                TotCreditsToPL = Credits.SelectToken("TotCreditsToPL")

                ' Each insert builds its SQL by concatenation. The JSON value is trimmed, and each
                ' single quote inside it is doubled so that it stays within the quoted literal: a
                ' value of 1'000 is written as '1''000' and stored as 1'000. A missing key gives
                ' Trim an empty input, so the row is still written, with an empty Name8. The 167
                ' in Amt1 and the label in Name9 are fixed for this item.
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 167," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(BusinessReceipts), "'", "''") & "','Sales/ Gross receipts of business or profession (Net of returns and refunds and duty or tax, if any)')", dBalance)

                ' The Amt1 codes do not run in sequence here (167, then 186 and 187) and do not
                ' follow the order of the inserts. Each item's code is fixed in its own statement.
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 186," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ClosingStock), "'", "''") & "','Closing Stock')", dBalance)

                ' The total is copied from the JSON as given. Nothing here adds up the parts or
                ' checks them against it, and the formula in the label is only text stored in
                ' Name9.
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 187," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(TotCreditsToPL), "'", "''") & "','Totals of credits to profit and loss account (1+2e+3k+4)')", dBalance)
            End If

            ' OthIncome sits inside CreditsToPL, but this block lies outside the Credits test
            ' above, so the If() guard is needed. It yields Nothing when Credits is missing, which
            ' skips other income instead of calling SelectToken on Nothing.
            Dim OthIncome As JObject = If(Credits Is Nothing, Nothing, Credits.SelectToken("OthIncome"))
            If OthIncome Is Nothing = False Then
                ' All eleven items, including the total, are read before any insert, so a missing
                ' key only empties its own Name8.
                Dim RentInc, Comissions, Dividends, InterestInc, ProfitOnSaleFixedAsset, ProfitOnInvChrSTT, ProfitOnOthInv, ProfitOnCurrFluct, ProfitOnAgriIncome, MiscOthIncome, TotOthIncome As String
                RentInc = OthIncome.SelectToken("RentInc")
                ' The key is spelled Comissions with one m. Property lookup is by exact,
                ' case-sensitive name, so it must match the JSON as written or this value comes
                ' back empty.
                Comissions = OthIncome.SelectToken("Comissions")
                Dividends = OthIncome.SelectToken("Dividends")
                InterestInc = OthIncome.SelectToken("InterestInc")
                ProfitOnSaleFixedAsset = OthIncome.SelectToken("ProfitOnSaleFixedAsset")
                ProfitOnInvChrSTT = OthIncome.SelectToken("ProfitOnInvChrSTT")
                ProfitOnOthInv = OthIncome.SelectToken("ProfitOnOthInv")
                ProfitOnCurrFluct = OthIncome.SelectToken("ProfitOnCurrFluct")
                ProfitOnAgriIncome = OthIncome.SelectToken("ProfitOnAgriIncome")
                MiscOthIncome = OthIncome.SelectToken("MiscOthIncome")
                TotOthIncome = OthIncome.SelectToken("TotOthIncome")

                ' Codes 175 to 185 follow the same order as the items in this group, unlike most
                ' of the other groups.
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 175," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(RentInc), "'", "''") & "','Rent')", dBalance)

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 176," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(Comissions), "'", "''") & "','Comission')", dBalance)

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 177," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(Dividends), "'", "''") & "','Dividend')", dBalance)

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 178," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(InterestInc), "'", "''") & "','Interest')", dBalance)

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 179," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ProfitOnSaleFixedAsset), "'", "''") & "','Profit on sale of fixed assets')", dBalance)

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 180," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ProfitOnInvChrSTT), "'", "''") & "','Profit on sale of investment being securities chargeable to Securities Transaction Tax (STT)')", dBalance)

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 181," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ProfitOnOthInv), "'", "''") & "','Profit on sale of other investment')", dBalance)

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 182," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ProfitOnCurrFluct), "'", "''") & "','Profit on account of currency fluctuation')", dBalance)

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 183," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ProfitOnAgriIncome), "'", "''") & "','Agriculture income')", dBalance)

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 184," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(MiscOthIncome), "'", "''") & "','Any other income')", dBalance)

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 185," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(TotOthIncome), "'", "''") & "','Total of other income (3a to 3j)')", dBalance)
            End If

            ' DebitsToPL is a direct child of PARTA_PL, and everything from here to the end of the
            ' method runs only when it exists.
            Dim Debits As JObject = PARTA_PL.SelectToken("DebitsToPL")
            If Debits Is Nothing = False Then
                ' DebitPlAcnt holds the expense lines and also contains EmployeeComp, Insurances
                ' and RatesTaxesPays, which are handled in separate blocks after this one.
                ' TaxProvAppr instead hangs off Debits itself.
                Dim DebitPlAcnt As JObject = Debits.SelectToken("DebitPlAcnt")
                If DebitPlAcnt Is Nothing = False Then
                    Dim OpeningStock, Purchases, Freight, ConsumptionOfStores, PowerFuel, RentExpdr, RepairsBldg, RepairMach, StaffWelfareExp, Entertainment, Hospitality As String
                    Dim Conference, SalePromoExp, Advertisement, CommissionExpdr, HotelBoardLodge, TravelExp, ConveyanceExp, TelephoneExp, GuestHouseExp, ClubExp, FestivalCelebExp As String
                    Dim Scholarship, Gift, Donation, AuditFee, OtherExpenses, BadDebt, ProvForBadDoubtDebt, OthProvisionsExpdr, PBIDTA, InterestExpdr, DepreciationAmort, PBT As String

                    OpeningStock = DebitPlAcnt.SelectToken("OpeningStock")
                    Purchases = DebitPlAcnt.SelectToken("Purchases")
                    Freight = DebitPlAcnt.SelectToken("Freight")
                    ConsumptionOfStores = DebitPlAcnt.SelectToken("ConsumptionOfStores")
                    PowerFuel = DebitPlAcnt.SelectToken("PowerFuel")
                    RentExpdr = DebitPlAcnt.SelectToken("RentExpdr")
                    RepairsBldg = DebitPlAcnt.SelectToken("RepairsBldg")
                    RepairMach = DebitPlAcnt.SelectToken("RepairMach")
                    StaffWelfareExp = DebitPlAcnt.SelectToken("StaffWelfareExp")
                    Entertainment = DebitPlAcnt.SelectToken("Entertainment")
                    Hospitality = DebitPlAcnt.SelectToken("Hospitality")
                    ' SalePromoExp is read before Conference, yet the inserts below write
                    ' Conference (226) before SalePromoExp (227). Read order has no effect,
                    ' because each value lands in its own variable.
                    SalePromoExp = DebitPlAcnt.SelectToken("SalePromoExp")
                    Conference = DebitPlAcnt.SelectToken("Conference")
                    Advertisement = DebitPlAcnt.SelectToken("Advertisement")
                    CommissionExpdr = DebitPlAcnt.SelectToken("CommissionExpdr")
                    HotelBoardLodge = DebitPlAcnt.SelectToken("HotelBoardLodge")
                    TravelExp = DebitPlAcnt.SelectToken("TravelExp")
                    ConveyanceExp = DebitPlAcnt.SelectToken("ConveyanceExp")
                    TelephoneExp = DebitPlAcnt.SelectToken("TelephoneExp")
                    GuestHouseExp = DebitPlAcnt.SelectToken("GuestHouseExp")
                    ClubExp = DebitPlAcnt.SelectToken("ClubExp")
                    FestivalCelebExp = DebitPlAcnt.SelectToken("FestivalCelebExp")
                    Scholarship = DebitPlAcnt.SelectToken("Scholarship")
                    Gift = DebitPlAcnt.SelectToken("Gift")
                    Donation = DebitPlAcnt.SelectToken("Donation")
                    AuditFee = DebitPlAcnt.SelectToken("AuditFee")
                    OtherExpenses = DebitPlAcnt.SelectToken("OtherExpenses")
                    BadDebt = DebitPlAcnt.SelectToken("BadDebt")
                    ProvForBadDoubtDebt = DebitPlAcnt.SelectToken("ProvForBadDoubtDebt")
                    OthProvisionsExpdr = DebitPlAcnt.SelectToken("OthProvisionsExpdr")
                    PBIDTA = DebitPlAcnt.SelectToken("PBIDTA")
                    InterestExpdr = DebitPlAcnt.SelectToken("InterestExpdr")
                    DepreciationAmort = DebitPlAcnt.SelectToken("DepreciationAmort")
                    PBT = DebitPlAcnt.SelectToken("PBT")

                    ' Opening stock and purchases take codes 188 and 189, and freight jumps to
                    ' 199. Codes 190, 197 and 198 appear nowhere in this method, while 191 to 196
                    ' are written later by the rates-and-taxes block.
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 188," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(OpeningStock), "'", "''") & "','Opening Stock')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 189," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(Purchases), "'", "''") & "','Purchases (net of refunds and duty or tax, if any)')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 199," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(Freight), "'", "''") & "','Freight')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 200," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ConsumptionOfStores), "'", "''") & "','Consumption of stores and spare parts')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 201," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(PowerFuel), "'", "''") & "','Power and fuel')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 202," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(RentExpdr), "'", "''") & "','Rents')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 203," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(RepairsBldg), "'", "''") & "','Repairs to building')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 204," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(RepairMach), "'", "''") & "','Repairs to machinery')", dBalance)

                    ' Staff welfare jumps to code 223. Codes 206 to 216 and 218 to 222 are used
                    ' further down by the employee-compensation and insurance blocks, which fall
                    ' between these items in the numbering but not in the code.
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 223," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(StaffWelfareExp), "'", "''") & "','Workmen and staff welfare expenses')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 224," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(Entertainment), "'", "''") & "','Entertainment')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 225," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(Hospitality), "'", "''") & "','Hospitality')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 226," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(Conference), "'", "''") & "','Conference')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 227," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(SalePromoExp), "'", "''") & "','Sales promotion including publicity (other than advertisement)')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 228," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(Advertisement), "'", "''") & "','Advertisement')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 229," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(CommissionExpdr), "'", "''") & "','Commission')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 230," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(HotelBoardLodge), "'", "''") & "','Hotel , boarding and Lodging')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 231," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(TravelExp), "'", "''") & "','Travelling expenses including foreign travelling')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 232," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ConveyanceExp), "'", "''") & "','Conveyance expenses')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 233," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(TelephoneExp), "'", "''") & "','Telephone expenses')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 234," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(GuestHouseExp), "'", "''") & "','Guest House expenses')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 235," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ClubExp), "'", "''") & "','Club expenses')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 236," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(FestivalCelebExp), "'", "''") & "','Festival celebration expenses')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 237," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(Scholarship), "'", "''") & "','Scholarship')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 238," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(Gift), "'", "''") & "','Gift')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 239," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(Donation), "'", "''") & "','Donation')", dBalance)

                    ' Audit fee is 247. Codes 240 to 243 are unused here, and 244 to 246 belong to
                    ' the rates-and-taxes block.
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 247," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(AuditFee), "'", "''") & "','Audit fee')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 248," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(OtherExpenses), "'", "''") & "','Other expenses')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 249," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(BadDebt), "'", "''") & "','Bad debts')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 250," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ProvForBadDoubtDebt), "'", "''") & "','Provision for bad and doubtful debts')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 251," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(OthProvisionsExpdr), "'", "''") & "','Other provisions')", dBalance)

                    ' PBIDTA, interest, depreciation and PBT are profit figures taken straight
                    ' from the JSON. The bracketed formula in the label is stored as text and
                    ' never evaluated.
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 252," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(PBIDTA), "'", "''") & "','Profit before interest, depreciation and taxes [5 – (6 + 7 + 8h + 9 to 14 + 15l + 16e + 17 to 33 + 34f + 35 to 39)]')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 253," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(InterestExpdr), "'", "''") & "','Interest')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 254," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(DepreciationAmort), "'", "''") & "','Depreciation')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 255," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(PBT), "'", "''") & "','Profit before taxes (40-41-42)')", dBalance)
                End If

                ' This test repeats the one at the start of the expense block because this block
                ' sits after that block's End If. EmployeeComp is a child of DebitPlAcnt, so
                ' without the test a missing DebitPlAcnt would lead to a SelectToken call on
                ' Nothing.
                If DebitPlAcnt Is Nothing = False Then
                    Dim EmployeeComp As JObject = DebitPlAcnt.SelectToken("EmployeeComp")
                    If EmployeeComp Is Nothing = False Then
                        Dim SalsWages, bonus, MedExpReimb, LeaveEncash, LeaveTravelBenft, ContToSuperAnnFund, ContToPF, ContToGratFund, ContToOthFund, OthEmpBenftExpdr, FBTPay, TotEmployeeComp As String

                        SalsWages = EmployeeComp.SelectToken("SalsWages")
                        ' The key bonus is lowercase. With exact-name lookup, a JSON key spelled
                        ' Bonus would not match, and this row would be written with an empty
                        ' Name8.
                        bonus = EmployeeComp.SelectToken("bonus")
                        MedExpReimb = EmployeeComp.SelectToken("MedExpReimb")
                        LeaveEncash = EmployeeComp.SelectToken("LeaveEncash")
                        LeaveTravelBenft = EmployeeComp.SelectToken("LeaveTravelBenft")
                        ContToSuperAnnFund = EmployeeComp.SelectToken("ContToSuperAnnFund")
                        ContToPF = EmployeeComp.SelectToken("ContToPF")
                        ContToGratFund = EmployeeComp.SelectToken("ContToGratFund")
                        ContToOthFund = EmployeeComp.SelectToken("ContToOthFund")
                        OthEmpBenftExpdr = EmployeeComp.SelectToken("OthEmpBenftExpdr")
                        FBTPay = EmployeeComp.SelectToken("FBTPay")
                        TotEmployeeComp = EmployeeComp.SelectToken("TotEmployeeComp")

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 206," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(SalsWages), "'", "''") & "','Salaries and wages')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 207," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(bonus), "'", "''") & "','Bonus')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 208," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(MedExpReimb), "'", "''") & "','Reimbursement of medical expenses')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 209," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(LeaveEncash), "'", "''") & "','Leave encashment')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 210," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(LeaveTravelBenft), "'", "''") & "','Leave travel benefits')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 211," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ContToSuperAnnFund), "'", "''") & "','Contribution to approved superannuation fund')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 212," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ContToPF), "'", "''") & "','Contribution to recognised provident fund')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 213," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ContToGratFund), "'", "''") & "','Contribution to recognised gratuity fund')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 214," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ContToOthFund), "'", "''") & "','Contribution to any other fund')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 215," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(OthEmpBenftExpdr), "'", "''") & "','Any other benefit to employees in respect of which an expenditure has been incurred')", dBalance)

                        ' FBTPay is inserted under code 273 before the total under 216. Within
                        ' this group, code order and insert order therefore differ.
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 273," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(FBTPay), "'", "''") & "','Fringe benefit tax paid or payable')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 216," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(TotEmployeeComp), "'", "''") & "','Total compensation to employees (15a+15b+15c+15d+15e+15f+15g+15h+15i+15j+15k)')", dBalance)
                    End If
                End If

                ' Same outer guard as the employee block, this time for Insurances, which also
                ' lives under DebitPlAcnt.
                If DebitPlAcnt Is Nothing = False Then
                    Dim Insurances As JObject = DebitPlAcnt.SelectToken("Insurances")
                    If Insurances Is Nothing = False Then
                        Dim MedInsur, LifeInsur, KeyManInsur, OthInsur, TotInsurances As String
                        MedInsur = Insurances.SelectToken("MedInsur")
                        LifeInsur = Insurances.SelectToken("LifeInsur")
                        KeyManInsur = Insurances.SelectToken("KeyManInsur")
                        OthInsur = Insurances.SelectToken("OthInsur")
                        TotInsurances = Insurances.SelectToken("TotInsurances")

                        ' Codes 218 to 222 run in item order, with the total last.
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 218," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(MedInsur), "'", "''") & "','Medical Insurance')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 219," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(LifeInsur), "'", "''") & "','Life Insurance')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 220," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(KeyManInsur), "'", "''") & "','Keyman’s Insurance')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 221," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(OthInsur), "'", "''") & "','Other Insurance')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 222," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(TotInsurances), "'", "''") & "','Total expenditure on insurance (16a+16b+16c+16d)')", dBalance)
                    End If
                End If
                ' TaxProvAppr is read from Debits, not DebitPlAcnt. Tax provisions and
                ' appropriations are therefore still imported when the expense account is missing.
                Dim TaxProvAppr As JObject = Debits.SelectToken("TaxProvAppr")
                If TaxProvAppr Is Nothing = False Then
                    Dim ProvForCurrTax, ProvFBT, ProvDefTax, ProfitAfterTax, BalBFPrevYr, AmtAvlAppr, BalToBalSheet As String
                    ProvForCurrTax = TaxProvAppr.SelectToken("ProvForCurrTax")
                    ProvFBT = TaxProvAppr.SelectToken("ProvFBT")
                    ProvDefTax = TaxProvAppr.SelectToken("ProvDefTax")
                    ProfitAfterTax = TaxProvAppr.SelectToken("ProfitAfterTax")
                    BalBFPrevYr = TaxProvAppr.SelectToken("BalBFPrevYr")
                    AmtAvlAppr = TaxProvAppr.SelectToken("AmtAvlAppr")
                    BalToBalSheet = TaxProvAppr.SelectToken("BalToBalSheet")

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 256," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ProvForCurrTax), "'", "''") & "','Provision for current tax')", dBalance)

                    ' ProvFBT gets code 274 although it is inserted between 256 and 257.
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 274," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ProvFBT), "'", "''") & "','Provision for Fringe benefit tax')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 257," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ProvDefTax), "'", "''") & "','Provision for Deferred Tax')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 258," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ProfitAfterTax), "'", "''") & "','Profit after tax (43 – 44 – 45 - 46)')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 259," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(BalBFPrevYr), "'", "''") & "','Balance brought forward from previous year')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 260," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(AmtAvlAppr), "'", "''") & "','Amount available for appropriation (47 + 48)')", dBalance)

                    ' BalToBalSheet takes code 262 and is written before the appropriations, one
                    ' of which uses 261. Here too, insert order and code order differ.
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 262," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(BalToBalSheet), "'", "''") & "','Balance carried to balance sheet (49 – 50e)')", dBalance)

                    ' Appropriations is nested inside TaxProvAppr. Its rows are written only when
                    ' TaxProvAppr exists, and always after the seven tax-and-balance rows above.
                    Dim Appropriations As JObject = TaxProvAppr.SelectToken("Appropriations")
                    If Appropriations Is Nothing = False Then
                        Dim TrfToReserves, ProposedDividend, TaxOnDividend, TotAppropriations As String
                        TrfToReserves = Appropriations.SelectToken("TrfToReserves")
                        ProposedDividend = Appropriations.SelectToken("ProposedDividend")
                        TaxOnDividend = Appropriations.SelectToken("TaxOnDividend")
                        TotAppropriations = Appropriations.SelectToken("TotAppropriations")

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 261," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(TrfToReserves), "'", "''") & "','Transferred to reserves and surplus')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 276," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ProposedDividend), "'", "''") & "','Proposed dividend')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 277," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(TaxOnDividend), "'", "''") & "','Tax on dividend/Tax on dividend for earlier years')", dBalance)

                        ' The appropriations total uses code 279. Codes 275 and 278 are not used
                        ' by this method.
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 279," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(TotAppropriations), "'", "''") & "','Total (50a+50b+50c+50d)')", dBalance)
                    End If
                End If
                ' Third repeat of the DebitPlAcnt guard, here for RatesTaxesPays. This adds one
                ' more level: the values sit two objects down, in RatesTaxesPays then
                ' ExciseCustomsVAT, and both objects must exist for any of these rows to be
                ' written.
                If DebitPlAcnt Is Nothing = False Then
                    Dim RatesTaxesPays As JObject = DebitPlAcnt.SelectToken("RatesTaxesPays")
                    If RatesTaxesPays Is Nothing = False Then
                        Dim ExciseCustomsVAT As JObject = RatesTaxesPays.SelectToken("ExciseCustomsVAT")
                        If ExciseCustomsVAT Is Nothing = False Then
                            ' Nine values covering excise, service tax, VAT, other duties, customs
                            ' and cess. The total is inserted fifth, before the customs and cess
                            ' rows that are read alongside it.
                            Dim UnionExciseDuty, ServiceTax, VATorSaleTax, OthDutyTaxCess, TotExciseCustomsVAT, CustomDuty, CounterVailDuty, SplAddDuty, CEss As String
                            UnionExciseDuty = ExciseCustomsVAT.SelectToken("UnionExciseDuty")
                            ServiceTax = ExciseCustomsVAT.SelectToken("ServiceTax")
                            VATorSaleTax = ExciseCustomsVAT.SelectToken("VATorSaleTax")
                            OthDutyTaxCess = ExciseCustomsVAT.SelectToken("OthDutyTaxCess")
                            TotExciseCustomsVAT = ExciseCustomsVAT.SelectToken("TotExciseCustomsVAT")
                            CustomDuty = ExciseCustomsVAT.SelectToken("CustomDuty")
                            CounterVailDuty = ExciseCustomsVAT.SelectToken("CounterVailDuty")
                            SplAddDuty = ExciseCustomsVAT.SelectToken("SplAddDuty")
                            ' The key is spelled CEss with a capital E. With exact-name lookup, a
                            ' JSON key of Cess would leave this value empty.
                            CEss = ExciseCustomsVAT.SelectToken("CEss")

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 194," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(UnionExciseDuty), "'", "''") & "','Union excise duty')", dBalance)

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 195," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(ServiceTax), "'", "''") & "','ServiceTax')", dBalance)

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 196," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(VATorSaleTax), "'", "''") & "','VAT/ Sales tax')", dBalance)

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 245," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(OthDutyTaxCess), "'", "''") & "','Any other rate, tax, duty or cess')", dBalance)

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 246," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(TotExciseCustomsVAT), "'", "''") & "','Total rates and taxes paid or payable (34a+34b+34c+34d+34e)')", dBalance)

                            ' The customs items use codes 191 to 193 and cess uses 244. Both are
                            ' lower than the total's 246 even though they are written after it.
                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 191," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(CustomDuty), "'", "''") & "','Custom duty')", dBalance)

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 192," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(CounterVailDuty), "'", "''") & "','Counter vailing duty')", dBalance)

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 193," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(SplAddDuty), "'", "''") & "','Special additional duty')", dBalance)

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name8,Name9) VALUES( 244," & BS & ",'" & GlCode & "','NEWPL','" & Replace(Trim(CEss), "'", "''") & "','Cess')", dBalance)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Class
