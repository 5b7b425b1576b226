' Appends fixed XML fragments for the Ind AS profit and loss schedule and the GST schedule to the
' working file named by ClientPath plus "_Dup". Which elements are written depends on the
' assessment year in GlYear. Both routines read the year as the numeric value of the first four
' characters of GlYear, so "2019-20" gives 2019, while an empty or non-numeric value gives 0 and
' falls on the pre-2019 side of every test. The profit and loss routine writes only zero
' placeholders, while the GST routine fills its elements from rows of the efile table read over
' the shared connection con. Each routine opens the file for appending and closes its writer at
' the end, so output lands after whatever is already in the file, in the order the routines are
' called.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form
	''' <summary>
	''' Writes the Ind AS profit and loss block with every amount set to 0. The set of elements
	''' depends on whether the year prefix is below 2019, at least 2019, or exactly 2019.
	''' </summary>
	Private Sub edfunGeneral_PLIndAS()
        ' FileMode.Append creates the file if it is absent and positions writes at its end, so
        ' nothing already in the file is overwritten.
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs)
		'Freight,OthDutyTaxCess,Insurances,Purchase changes
		If Val(Mid(GlYear, 1, 4)) >= "2019" Then
			' Every tag opened in this branch is also closed in it, so the two accounts form
			' complete sibling elements ahead of the profit and loss part.
			sw.WriteLine("<ManufacturingAccountIndAS>")
			sw.WriteLine("<OpeningInventory>")
			sw.WriteLine("<OpngInvntryTotal>0</OpngInvntryTotal>")
			sw.WriteLine("<DeprctnOfFactoryMachinery>0</DeprctnOfFactoryMachinery>")
			sw.WriteLine("<TotalFactoryOverheads>0</TotalFactoryOverheads>")
			sw.WriteLine("<TotalDebtsManfctrngAcc>0</TotalDebtsManfctrngAcc>")
			sw.WriteLine("</OpeningInventory>")
			sw.WriteLine("<ClosingStock>")
			sw.WriteLine("<ClsngStckTotal>0</ClsngStckTotal>")
			sw.WriteLine("</ClosingStock>")
			sw.WriteLine("<CostOfGoodsPrdcd>0</CostOfGoodsPrdcd>")
			sw.WriteLine("</ManufacturingAccountIndAS>")
			sw.WriteLine("<TradingAccountIndAS>")
			sw.WriteLine("<SaleOfGoods>0</SaleOfGoods>")
			sw.WriteLine("<SaleOfServices>0</SaleOfServices>")
			sw.WriteLine("<OperatingRevenueTotal>0</OperatingRevenueTotal>")
			sw.WriteLine("<SalesGrossReceiptsTotal>0</SalesGrossReceiptsTotal>")
			sw.WriteLine("<GrossRcptFromProfession>0</GrossRcptFromProfession>")
			sw.WriteLine("<ExciseCustomsVAT>")
			sw.WriteLine("<CentralGoodServiceTax>0</CentralGoodServiceTax>")
			sw.WriteLine("<StateGoodServiceTax>0</StateGoodServiceTax>")
			sw.WriteLine("<IntegratedGoodServiceTax>0</IntegratedGoodServiceTax>")
			sw.WriteLine("<UnionTerrGoodServiceTax>0</UnionTerrGoodServiceTax>")
			sw.WriteLine("<TotExciseCustomsVAT>0</TotExciseCustomsVAT>")
			sw.WriteLine("</ExciseCustomsVAT>")
			sw.WriteLine("<TotRevenueFrmOperations>0</TotRevenueFrmOperations>")
			sw.WriteLine("<ClsngStckOfFinishedStcks>0</ClsngStckOfFinishedStcks>")
			sw.WriteLine("<TardingAccTotCred>0</TardingAccTotCred>")
			sw.WriteLine("<OpngStckOfFinishedStcks>0</OpngStckOfFinishedStcks>")
			sw.WriteLine("<Purchases>0</Purchases>")
			sw.WriteLine("<DirectExpenses>0</DirectExpenses>")
			sw.WriteLine("<CarriageInward>0</CarriageInward>")
			sw.WriteLine("<PowerAndFuel>0</PowerAndFuel>")
			sw.WriteLine("<TotOthDirectExpenses>0</TotOthDirectExpenses>")
			sw.WriteLine("<DutyTaxPay>")
			sw.WriteLine("<ExciseCustomsVAT>")
			sw.WriteLine("<TotExciseCustomsVAT>0</TotExciseCustomsVAT>")
			sw.WriteLine("</ExciseCustomsVAT>")
			sw.WriteLine("</DutyTaxPay>")
			sw.WriteLine("<GoodsCostPrdcdFrmMA>0</GoodsCostPrdcdFrmMA>")
			sw.WriteLine("<GrossProfitFrmBusProf>0</GrossProfitFrmBusProf>")
			sw.WriteLine("<IntradayTradingTurnOver>0</IntradayTradingTurnOver>")
			sw.WriteLine("<IntradayTradingIncome>0</IntradayTradingIncome>")
			sw.WriteLine("</TradingAccountIndAS>")
			
		End If
		
		' PARTA_PLIndAS and CreditsToPL are opened for both year ranges. The branch below fills
		' the credits and is responsible for closing CreditsToPL.
		sw.WriteLine("<PARTA_PLIndAS>")
		sw.WriteLine("<CreditsToPL>")
		' Both branches end by closing CreditsToPL and leaving DebitsToPL and DebitPlAcnt open,
		' because the shared expense lines after the branch must land inside DebitPlAcnt. Any
		' change to either branch has to keep that nesting, or the opening and closing tags no
		' longer match.
		If Val(Mid(GlYear, 1, 4)) >= 2019 Then
			' From 2019 the credits start from gross profit carried over from the trading account
			' written above, instead of listing sales and stock figures here.
			sw.WriteLine("<GrossProfitTrnsfFrmTrdAcc>0</GrossProfitTrnsfFrmTrdAcc>")
			sw.WriteLine("<OthIncome>")
			sw.WriteLine("<RentInc>0</RentInc>")
			sw.WriteLine("<Comissions>0</Comissions>")
			sw.WriteLine("<Dividends>0</Dividends>")
			sw.WriteLine("<InterestInc>0</InterestInc>")
			sw.WriteLine("<ProfitOnSaleFixedAsset>0</ProfitOnSaleFixedAsset>")
			sw.WriteLine("<ProfitOnInvChrSTT>0</ProfitOnInvChrSTT>")
			sw.WriteLine("<ProfitOnOthInv>0</ProfitOnOthInv>")
			sw.WriteLine("<ProfitOnCurrFluct>0</ProfitOnCurrFluct>")
			sw.WriteLine("<ProfitOnCnvInvntryToCapAsst>0</ProfitOnCnvInvntryToCapAsst>")
			sw.WriteLine("<ProfitOnAgriIncome>0</ProfitOnAgriIncome>")
			sw.WriteLine("<MiscOthIncome>0</MiscOthIncome>")
			sw.WriteLine("<TotOthIncome>0</TotOthIncome>")
			sw.WriteLine("</OthIncome>")
			sw.WriteLine("<TotCreditsToPL>0</TotCreditsToPL>")
			sw.WriteLine("</CreditsToPL>")
			sw.WriteLine("<DebitsToPL>")
			sw.WriteLine("<DebitPlAcnt>")
		Else
			' Before 2019 no separate trading account is written, so revenue, taxes on revenue and
			' closing stock go directly into the credits.
			sw.WriteLine("<SaleOfGoods>0</SaleOfGoods>")
			sw.WriteLine("<SaleOfServices>0</SaleOfServices>")
			sw.WriteLine("<OperatingRevenueTotAmt>0</OperatingRevenueTotAmt>")
			sw.WriteLine("<IntrstIncaseOfFinanceComp>0</IntrstIncaseOfFinanceComp>")
			sw.WriteLine("<OtherFinanceServices>0</OtherFinanceServices>")
			sw.WriteLine("<BusinessReceipts>0</BusinessReceipts>")
			sw.WriteLine("<ExciseCustomsVAT>")
			sw.WriteLine("<UnionExciseDuty>0</UnionExciseDuty>")
			sw.WriteLine("<ServiceTax>0</ServiceTax>")
			sw.WriteLine("<VATorSaleTax>0</VATorSaleTax>")
			sw.WriteLine("<CentralGoodServiceTax>0</CentralGoodServiceTax>")
			sw.WriteLine("<StateGoodServiceTax>0</StateGoodServiceTax>")
			sw.WriteLine("<IntegratedGoodServiceTax>0</IntegratedGoodServiceTax>")
			sw.WriteLine("<UnionTerrGoodServiceTax>0</UnionTerrGoodServiceTax>")
			sw.WriteLine("<OthDutyTaxCess>0</OthDutyTaxCess>")
			sw.WriteLine("<TotExciseCustomsVAT>0</TotExciseCustomsVAT>")
			sw.WriteLine("</ExciseCustomsVAT>")
			sw.WriteLine("<TotRevenueFrmOperations>0</TotRevenueFrmOperations>")
			sw.WriteLine("<OthIncome>")
			sw.WriteLine("<InterestInc>0</InterestInc>")
			sw.WriteLine("<Dividends>0</Dividends>")
			sw.WriteLine("<ProfitOnSaleFixedAsset>0</ProfitOnSaleFixedAsset>")
			sw.WriteLine("<ProfitOnInvChrSTT>0</ProfitOnInvChrSTT>")
			sw.WriteLine("<ProfitOnOthInv>0</ProfitOnOthInv>")
			sw.WriteLine("<RentInc>0</RentInc>")
			sw.WriteLine("<Comissions>0</Comissions>")
			sw.WriteLine("<ProfitOnCurrFluct>0</ProfitOnCurrFluct>")
			sw.WriteLine("<ProfitOnAgriIncome>0</ProfitOnAgriIncome>")
			sw.WriteLine("<MiscOthIncome>0</MiscOthIncome>")
			sw.WriteLine("<TotOthIncome>0</TotOthIncome>")
			sw.WriteLine("</OthIncome>")
			sw.WriteLine("<ClosingStockDtls>")
			sw.WriteLine("<RawMaterial>0</RawMaterial>")
			sw.WriteLine("<WorkInProgress>0</WorkInProgress>")
			sw.WriteLine("<FinishedGoods>0</FinishedGoods>")
			sw.WriteLine("<ClosingStock>0</ClosingStock>")
			sw.WriteLine("</ClosingStockDtls>")
			sw.WriteLine("<TotCreditsToPL>0</TotCreditsToPL>")
			sw.WriteLine("</CreditsToPL>")
			' Opening stock, purchases and duties on purchases are written into the debits only in
			' this older layout; from 2019 the trading account carries them instead.
			sw.WriteLine("<DebitsToPL>")
			sw.WriteLine("<DebitPlAcnt>")
			sw.WriteLine("<OpeningStockDtls>")
			sw.WriteLine("<RawMaterial>0</RawMaterial>")
			sw.WriteLine("<WorkInProgress>0</WorkInProgress>")
			sw.WriteLine("<FinishedGoods>0</FinishedGoods>")
			sw.WriteLine("<OpeningStock>0</OpeningStock>")
			sw.WriteLine("</OpeningStockDtls>")
			
			sw.WriteLine("<Purchases>0</Purchases>")
			sw.WriteLine("<DutyTaxPay>")
			sw.WriteLine("<ExciseCustomsVAT>")
			sw.WriteLine("<CustomDuty>0</CustomDuty>")
			sw.WriteLine("<CounterVailDuty>0</CounterVailDuty>")
			sw.WriteLine("<SplAddDuty>0</SplAddDuty>")
			sw.WriteLine("<UnionExciseDuty>0</UnionExciseDuty>")
			sw.WriteLine("<ServiceTax>0</ServiceTax>")
			sw.WriteLine("<VATorSaleTax>0</VATorSaleTax>")
			sw.WriteLine("<CentralGoodServiceTax>0</CentralGoodServiceTax>")
			sw.WriteLine("<StateGoodServiceTax>0</StateGoodServiceTax>")
			sw.WriteLine("<IntegratedGoodServiceTax>0</IntegratedGoodServiceTax>")
			sw.WriteLine("<UnionTerrGoodServiceTax>0</UnionTerrGoodServiceTax>")
			sw.WriteLine("<OthDutyTaxCess>0</OthDutyTaxCess>")
			sw.WriteLine("<TotExciseCustomsVAT>0</TotExciseCustomsVAT>")
			sw.WriteLine("</ExciseCustomsVAT>")
			sw.WriteLine("</DutyTaxPay>")
		End If
		' Expense lines from here down to PBT are common to both layouts and are written inside
		' the DebitPlAcnt element opened by whichever branch ran.
		sw.WriteLine("<Freight>0</Freight>")
		sw.WriteLine("<ConsumptionOfStores>0</ConsumptionOfStores>")
		sw.WriteLine("<PowerFuel>0</PowerFuel>")
		sw.WriteLine("<RentExpdr>0</RentExpdr>")
		sw.WriteLine("<RepairsBldg>0</RepairsBldg>")
		sw.WriteLine("<RepairMach>0</RepairMach>")
		sw.WriteLine("<EmployeeComp>")
		sw.WriteLine("<SalsWages>0</SalsWages>")
		sw.WriteLine("<Bonus>0</Bonus>")
		sw.WriteLine("<MedExpReimb>0</MedExpReimb>")
		sw.WriteLine("<LeaveEncash>0</LeaveEncash>")
		sw.WriteLine("<LeaveTravelBenft>0</LeaveTravelBenft>")
		sw.WriteLine("<ContToSuperAnnFund>0</ContToSuperAnnFund>")
		sw.WriteLine("<ContToPF>0</ContToPF>")
		sw.WriteLine("<ContToGratFund>0</ContToGratFund>")
		sw.WriteLine("<ContToOthFund>0</ContToOthFund>")
		sw.WriteLine("<OthEmpBenftExpdr>0</OthEmpBenftExpdr>")
		sw.WriteLine("<TotEmployeeComp>0</TotEmployeeComp>")
		sw.WriteLine("<AmtPaidToNonRes>0</AmtPaidToNonRes>")
		sw.WriteLine("</EmployeeComp>")
		sw.WriteLine("<Insurances>")
		sw.WriteLine("<MedInsur>0</MedInsur>")
		sw.WriteLine("<LifeInsur>0</LifeInsur>")
		sw.WriteLine("<KeyManInsur>0</KeyManInsur>")
		sw.WriteLine("<OthInsur>0</OthInsur>")
		sw.WriteLine("<TotInsurances>0</TotInsurances>")
		sw.WriteLine("</Insurances>")
		sw.WriteLine("<StaffWelfareExp>0</StaffWelfareExp>")
		sw.WriteLine("<Entertainment>0</Entertainment>")
		sw.WriteLine("<Hospitality>0</Hospitality>")
		sw.WriteLine("<Conference>0</Conference>")
		sw.WriteLine("<SalePromoExp>0</SalePromoExp>")
		sw.WriteLine("<Advertisement>0</Advertisement>")
		sw.WriteLine("<CommissionExpdrDtls>")
		sw.WriteLine("<NonResOtherCompany>0</NonResOtherCompany>")
		sw.WriteLine("<Others>0</Others>")
		sw.WriteLine("<Total>0</Total>")
		sw.WriteLine("</CommissionExpdrDtls>")
		sw.WriteLine("<RoyalityDtls>")
		sw.WriteLine("<NonResOtherCompany>0</NonResOtherCompany>")
		sw.WriteLine("<Others>0</Others>")
		sw.WriteLine("<Total>0</Total>")
		sw.WriteLine("</RoyalityDtls>")
		sw.WriteLine("<ProfessionalConstDtls>")
		sw.WriteLine("<NonResOtherCompany>0</NonResOtherCompany>")
		sw.WriteLine("<Others>0</Others>")
		sw.WriteLine("<Total>0</Total>")
		sw.WriteLine("</ProfessionalConstDtls>")
		sw.WriteLine("<HotelBoardLodge>0</HotelBoardLodge>")
		sw.WriteLine("<TravelExp>0</TravelExp>")
		sw.WriteLine("<ForeignTravelExp>0</ForeignTravelExp>")
		sw.WriteLine("<ConveyanceExp>0</ConveyanceExp>")
		sw.WriteLine("<TelephoneExp>0</TelephoneExp>")
		sw.WriteLine("<GuestHouseExp>0</GuestHouseExp>")
		sw.WriteLine("<ClubExp>0</ClubExp>")
		sw.WriteLine("<FestivalCelebExp>0</FestivalCelebExp>")
		sw.WriteLine("<Scholarship>0</Scholarship>")
		sw.WriteLine("<Gift>0</Gift>")
		sw.WriteLine("<Donation>0</Donation>")
		sw.WriteLine("<RatesTaxesPays>")
		sw.WriteLine("<ExciseCustomsVAT>")
		sw.WriteLine("<UnionExciseDuty>0</UnionExciseDuty>")
		sw.WriteLine("<ServiceTax>0</ServiceTax>")
		sw.WriteLine("<VATorSaleTax>0</VATorSaleTax>")
		sw.WriteLine("<Cess>0</Cess>")
		sw.WriteLine("<CentralGoodServiceTax>0</CentralGoodServiceTax>")
		sw.WriteLine("<StateGoodServiceTax>0</StateGoodServiceTax>")
		sw.WriteLine("<IntegratedGoodServiceTax>0</IntegratedGoodServiceTax>")
		sw.WriteLine("<UnionTerrGoodServiceTax>0</UnionTerrGoodServiceTax>")
		sw.WriteLine("<OthDutyTaxCess>0</OthDutyTaxCess>")
		sw.WriteLine("<TotExciseCustomsVAT>0</TotExciseCustomsVAT>")
		sw.WriteLine("</ExciseCustomsVAT>")
		sw.WriteLine("</RatesTaxesPays>")
		sw.WriteLine("<AuditFee>0</AuditFee>")
		sw.WriteLine("<OtherExpenses>0</OtherExpenses>")
		sw.WriteLine("<BadDebtDtls>")
		' OthersWherePANNotAvlble appears only for years before 2019. From 2019 the bad debt
		' details hold just the two remaining elements.
		If Val(Mid(GlYear, 1, 4)) < 2019 Then
			sw.WriteLine("<OthersWherePANNotAvlble>0</OthersWherePANNotAvlble>")
		End If
		sw.WriteLine("<OthersAmtLt1Lakh>0</OthersAmtLt1Lakh>")
		sw.WriteLine("<BadDebt>0</BadDebt>")
		sw.WriteLine("</BadDebtDtls>")
		sw.WriteLine("<ProvForBadDoubtDebt>0</ProvForBadDoubtDebt>")
		sw.WriteLine("<OthProvisionsExpdr>0</OthProvisionsExpdr>")
		sw.WriteLine("<PBIDTA>0</PBIDTA>")
		sw.WriteLine("<InterestExpdrtDtls>")
		sw.WriteLine("<NonResOtherCompany>0</NonResOtherCompany>")
		sw.WriteLine("<Others>0</Others>")
		sw.WriteLine("<InterestExpdr>0</InterestExpdr>")
		sw.WriteLine("</InterestExpdrtDtls>")
		sw.WriteLine("<DepreciationAmort>0</DepreciationAmort>")
		sw.WriteLine("<PBT>0</PBT>")
		' DebitPlAcnt closes after profit before tax. Tax provisions and appropriations follow as
		' a sibling element inside DebitsToPL.
		sw.WriteLine("</DebitPlAcnt>")
		sw.WriteLine("<TaxProvAppr>")
		sw.WriteLine("<ProvForCurrTax>0</ProvForCurrTax>")
		sw.WriteLine("<ProvDefTax>0</ProvDefTax>")
		sw.WriteLine("<ProfitAfterTax>0</ProfitAfterTax>")
		sw.WriteLine("<BalBFPrevYr>0</BalBFPrevYr>")
		sw.WriteLine("<AmtAvlAppr>0</AmtAvlAppr>")
		sw.WriteLine("<Appropriations>")
		sw.WriteLine("<TrfToReserves>0</TrfToReserves>")
		sw.WriteLine("<ProposedDividend>0</ProposedDividend>")
		sw.WriteLine("<TaxOnDividend>0</TaxOnDividend>")
		sw.WriteLine("<AppropriationsCSR>0</AppropriationsCSR>")
		sw.WriteLine("<AnyOtherAppr>0</AnyOtherAppr>")
		sw.WriteLine("<TotAppropriations>0</TotAppropriations>")
		sw.WriteLine("</Appropriations>")
		sw.WriteLine("<PartnerAccBalTrf>0</PartnerAccBalTrf>")
		sw.WriteLine("</TaxProvAppr>")
		sw.WriteLine("</DebitsToPL>")
		' Other comprehensive income is written after DebitsToPL closes, directly inside
		' PARTA_PLIndAS, for every year.
		sw.WriteLine("<OtherComprnsvInc>")
		sw.WriteLine("<ItemsNotReclsfdPnL>")
		sw.WriteLine("<ChangesInSurplus>0</ChangesInSurplus>")
		sw.WriteLine("<ReMesDefinedBenftPlans>0</ReMesDefinedBenftPlans>")
		sw.WriteLine("<EquityOCI>0</EquityOCI>")
		sw.WriteLine("<FairValFVTPl>0</FairValFVTPl>")
		sw.WriteLine("<ShareOfOtherComprInc>0</ShareOfOtherComprInc>")
		sw.WriteLine("<OthersTotal>0</OthersTotal>")
		sw.WriteLine("<IncomeTaxNotPnL>0</IncomeTaxNotPnL>")
		sw.WriteLine("<TotalNotPnL>0</TotalNotPnL>")
		sw.WriteLine("</ItemsNotReclsfdPnL>")
		sw.WriteLine("<ItemsReclsfdPnL>")
		sw.WriteLine("<ExchangeDiff>0</ExchangeDiff>")
		sw.WriteLine("<DebtsOCI>0</DebtsOCI>")
		sw.WriteLine("<EffecPortionGainnLoss>0</EffecPortionGainnLoss>")
		sw.WriteLine("<ShareOCI>0</ShareOCI>")
		sw.WriteLine("<OthersTotal>0</OthersTotal>")
		sw.WriteLine("<IncomeTaxReclsPnL>0</IncomeTaxReclsPnL>")
		sw.WriteLine("<TotalPnL>0</TotalPnL>")
		sw.WriteLine("</ItemsReclsfdPnL>")
		sw.WriteLine("<TotalComprIncome>0</TotalComprIncome>")
		sw.WriteLine("</OtherComprnsvInc>")
		' The equality test limits the presumptive income totals and the NoBooksOfAccPL block to a
		' year prefix of exactly 2019. A prefix of 2020 or later writes neither, and neither does
		' any year before 2019.
		If Val(Mid(GlYear, 1, 4)) = 2019 Then
			If Val(Mid(GlYear, 1, 4)) >= 2019 Then
				sw.WriteLine("<TotalNumOfMonths>0</TotalNumOfMonths>")
				sw.WriteLine("<TotalPrsumptvIncUs44EGoods>0</TotalPrsumptvIncUs44EGoods>")
				sw.WriteLine("<TotalPrsumptvIncUs44E>0</TotalPrsumptvIncUs44E>")
			End If
			sw.WriteLine("<NoBooksOfAccPL>")
			sw.WriteLine("<GrossReceipt>0</GrossReceipt>")
			If Val(Mid(GlYear, 1, 4)) >= 2019 Then
				sw.WriteLine("<GrsRcptAccPayeeOrBankMode>0</GrsRcptAccPayeeOrBankMode>")
				sw.WriteLine("<GrsRcptOtherMode>0</GrsRcptOtherMode>")
			End If
			sw.WriteLine("<GrossProfit>0</GrossProfit>")
			sw.WriteLine("<Expenses>0</Expenses>")
			sw.WriteLine("<NetProfit>0</NetProfit>")
			If Val(Mid(GlYear, 1, 4)) >= 2019 Then
				sw.WriteLine("<GrossReceiptPrf>0</GrossReceiptPrf>")
				sw.WriteLine("<GrsRcptAccPayeeOrBankModePrf>0</GrsRcptAccPayeeOrBankModePrf>")
				sw.WriteLine("<GrsRcptOtherModePrf>0</GrsRcptOtherModePrf>")
				sw.WriteLine("<GrossProfitPrf>0</GrossProfitPrf>")
				sw.WriteLine("<ExpensesPrf>0</ExpensesPrf>")
				sw.WriteLine("<NetProfitPrf>0</NetProfitPrf>")
				sw.WriteLine("<TotBusinessProfession>0</TotBusinessProfession>")
			End If
			sw.WriteLine("</NoBooksOfAccPL>")
		End If
		sw.WriteLine("</PARTA_PLIndAS>")
		' Closing the writer flushes its buffer and also closes the underlying FileStream, which
		' releases the file for the next routine that appends to it.
		sw.Close()
	End Sub
	
	''' <summary>
	''' Writes the ScheduleGST block. Before 2019 it comes from the EXPGST row for the current code,
	''' and from 2019 onward from that code's GSTR rows.
	''' </summary>
	Private Sub edfunGeneral_EXPGST()
		
		Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sw As New StreamWriter(fs)
		Dim mStr As String = ""
		Dim rsZALVERIX As New ADODB.Recordset
		Dim rsGSTR As New ADODB.Recordset
		' Client-side cursors make RecordCount return the actual number of rows. The tests below
		' rely on that count to choose between real data and defaults.
		rsZALVERIX.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		rsGSTR.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		
		If Val(Mid(GlYear, 1, 4)) < 2019 Then 'written ScheduleGST table in OLD code for AY 2018-19
			
			sw.WriteLine("<ScheduleGST>")
			
			' Glcode is trimmed and each single quote in it is doubled so it fits inside the SQL
			' string literal; for example, A'B becomes A''B.
			rsZALVERIX.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EXPGST'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
			' Only the first matching row is read, because the recordset sits on it after opening
			' and is never moved. Any further EXPGST rows for the same code are ignored.
			If rsZALVERIX.RecordCount > 0 Then
				' The generic columns map in order: txt1 to txt3 feed the first three elements and
				' num1 to num3 the last three. Values are written as stored, with no formatting.
				sw.WriteLine("<TotAmtExpenditure>" & rsZALVERIX.Fields("txt1").Value & "</TotAmtExpenditure>")
				sw.WriteLine("<RelGoodsServExemptFrmGST>" & rsZALVERIX.Fields("txt2").Value & "</RelGoodsServExemptFrmGST>")
				sw.WriteLine("<EntitiesFallUndCompScheme>" & rsZALVERIX.Fields("txt3").Value & "</EntitiesFallUndCompScheme>")
				sw.WriteLine("<OthRegisteredEntities>" & rsZALVERIX.Fields("num1").Value & "</OthRegisteredEntities>")
				sw.WriteLine("<TotPaymntRegEntities>" & rsZALVERIX.Fields("num2").Value & "</TotPaymntRegEntities>")
				sw.WriteLine("<PaymntMadeNotRegUndGST>" & rsZALVERIX.Fields("num3").Value & "</PaymntMadeNotRegUndGST>")
			Else
				' With no EXPGST row the schedule is still written with six zero elements, so the
				' pre-2019 output always contains ScheduleGST.
				sw.WriteLine("<TotAmtExpenditure>0</TotAmtExpenditure>")
				sw.WriteLine("<RelGoodsServExemptFrmGST>0</RelGoodsServExemptFrmGST>")
				sw.WriteLine("<EntitiesFallUndCompScheme>0</EntitiesFallUndCompScheme>")
				sw.WriteLine("<OthRegisteredEntities>0</OthRegisteredEntities>")
				sw.WriteLine("<TotPaymntRegEntities>0</TotPaymntRegEntities>")
				sw.WriteLine("<PaymntMadeNotRegUndGST>0</PaymntMadeNotRegUndGST>")
			End If
			rsZALVERIX.Close()
			sw.WriteLine("</ScheduleGST>")
		Else '	written ScheduleGST table based on GST Excel for AY 2019-20
			rsGSTR.CursorLocation = ADODB.CursorLocationEnum.adUseClient
			rsGSTR.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'GSTR'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
			' From 2019, ScheduleGST is written only when at least one GSTR row exists. With no
			' rows, the output has no ScheduleGST element at all.
			If rsGSTR.RecordCount > 0 Then
				rsGSTR.MoveFirst
				sw.WriteLine("<ScheduleGST>")
				Do While Not rsGSTR.EOF
					' Rows with an empty txt1 are skipped, so if every row lacks a GSTIN the
					' result is an empty ScheduleGST element. Each kept row yields one
					' TurnoverGrsRcptForGSTIN entry that pairs the GSTIN in txt1 with the amount
					' in txt2.
					If rsGSTR.Fields("txt1").Value <> "" Then
						sw.WriteLine("<TurnoverGrsRcptForGSTIN>")
						sw.WriteLine("<GSTINNo>" & rsGSTR.Fields("txt1").Value & "" & "</GSTINNo>")
						sw.WriteLine("<AmtTurnGrossRcptGSTIN>" & rsGSTR.Fields("txt2").Value & "" & "</AmtTurnGrossRcptGSTIN>")
						sw.WriteLine("</TurnoverGrsRcptForGSTIN>")
					End If
					' MoveNext has to run for every row, skipped ones included, or the loop would
					' never reach EOF.
					rsGSTR.MoveNext
				Loop
				sw.WriteLine("</ScheduleGST>")
			End If
			' Each recordset is opened and closed within its own branch, so at most one is open
			' during a call.
			rsGSTR.Close
		End If
		sw.Close()
	End Sub
End Class
