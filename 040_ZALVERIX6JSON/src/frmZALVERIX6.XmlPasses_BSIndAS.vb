' Appends a fixed, zero-filled balance-sheet fragment in XML to the file named by ClientPath with
' "_Dup" added to the end. Its one method opens that file in append mode, so text already in the
' file stays ahead of this fragment and anything written later follows it. Every leaf element
' carries the literal value 0, and the element nesting is fixed text rather than built from data.
' The only branch reads the first four characters of GlYear and adds an extra NoAccountCase group
' when they evaluate to 2019.
Imports System.IO

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the fragment one WriteLine call at a time, so each tag sits on its own line. Nothing
    ''' is computed or returned: totals such as TotShareCapital are written as 0 just like the items
    ''' they would sum, so the output has the same shape whatever the form holds.
    ''' </summary>
    Private Sub edfunGeneral_BSInsAS()
        ' FileMode.Append creates the file if it does not exist and positions writes at its end.
        ' If the file cannot be opened, the exception leaves the method before any text is
        ' produced.
        Dim Fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        ' A StreamWriter built on a stream writes UTF-8 without a byte-order mark and buffers its
        ' output, so text reaches the file only when the writer is flushed or closed.
        Dim Sw As New StreamWriter(Fs)
        ' The root element opened here is closed as the last line written, and every group in
        ' between must stay balanced inside it.
        Sw.WriteLine("<PARTA_BSIndAS>")
        ' Tag names are emitted exactly as spelled here, including EquityAndLiablities, Provosions
        ' and OtherCuurLiabilities, so changing a spelling changes what the file's reader
        ' receives.
        Sw.WriteLine("<EquityAndLiablities>")
        Sw.WriteLine("<Equity>")
        ' Share capital group, with its total written alongside its parts rather than derived from
        ' them.
        Sw.WriteLine("<EquityShareCapital>")
        Sw.WriteLine("<Authorised>0</Authorised>")
        Sw.WriteLine("<IssuedSubsPaidUp>0</IssuedSubsPaidUp>")
        Sw.WriteLine("<SubscribedNotFullyPaid>0</SubscribedNotFullyPaid>")
        Sw.WriteLine("<TotShareCapital>0</TotShareCapital>")
        Sw.WriteLine("</EquityShareCapital>")
        ' TotalEquity is written inside OtherEquityReserv, after the reserves and retained
        ' earnings, not directly under Equity.
        Sw.WriteLine("<OtherEquityReserv>")
        Sw.WriteLine("<CapRedempResr>0</CapRedempResr>")
        Sw.WriteLine("<DebunRedResr>0</DebunRedResr>")
        Sw.WriteLine("<ShareOptOSAmount>0</ShareOptOSAmount>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalOtherResrv>0</TotalOtherResrv>")
        Sw.WriteLine("<RetainedEarngs>0</RetainedEarngs>")
        Sw.WriteLine("<TotResrNRetEar>0</TotResrNRetEar>")
        Sw.WriteLine("<TotalEquity>0</TotalEquity>")
        Sw.WriteLine("</OtherEquityReserv>")

        Sw.WriteLine("</Equity>")
        ' Liabilities holds two groups in fixed order: NonCurrLiabilities first, then
        ' CurrentLiabilities.
        Sw.WriteLine("<Liabilities>")

        Sw.WriteLine("<NonCurrLiabilities>")
        Sw.WriteLine("<FinancialLiabilities>")
        ' Child names such as ForeignCurrency, Total and FromBanks repeat under different parents,
        ' so only the enclosing element tells them apart; moving a line across a group boundary
        ' changes its meaning.
        Sw.WriteLine("<BondsDebentures>")
        Sw.WriteLine("<ForeignCurrency>0</ForeignCurrency>")
        Sw.WriteLine("<Rupee>0</Rupee>")
        Sw.WriteLine("<Total>0</Total>")
        Sw.WriteLine("</BondsDebentures>")
        Sw.WriteLine("<TermLoans>")
        Sw.WriteLine("<ForeignCurrency>0</ForeignCurrency>")
        Sw.WriteLine("<RupeeLoans>")
        Sw.WriteLine("<FromBanks>0</FromBanks>")
        Sw.WriteLine("<FromOthers>0</FromOthers>")
        Sw.WriteLine("<Total>0</Total>")
        Sw.WriteLine("</RupeeLoans>")
        Sw.WriteLine("<TotalTermLoans>0</TotalTermLoans>")
        Sw.WriteLine("</TermLoans>")
        Sw.WriteLine("<DeferredPymtLiabilities>0</DeferredPymtLiabilities>")
        Sw.WriteLine("<Deposits>0</Deposits>")
        Sw.WriteLine("<LoansReltdParties>0</LoansReltdParties>")
        Sw.WriteLine("<LongTermMaturities>0</LongTermMaturities>")
        Sw.WriteLine("<LiabilityComp>0</LiabilityComp>")
        Sw.WriteLine("<OtherLoans>0</OtherLoans>")
        Sw.WriteLine("<TotalLTBorrowings>0</TotalLTBorrowings>")
        Sw.WriteLine("<TradePayables>0</TradePayables>")
        Sw.WriteLine("<OtherFinancialLiab>0</OtherFinancialLiab>")
        Sw.WriteLine("</FinancialLiabilities>")

        ' Non-current provisions use the tag Provisions, while the current-liability group further
        ' down uses Provosions; both spellings are part of the output.
        Sw.WriteLine("<Provisions>")
        Sw.WriteLine("<ProvEmpBenefits>0</ProvEmpBenefits>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalProvisions>0</TotalProvisions>")
        Sw.WriteLine("</Provisions>")
        Sw.WriteLine("<DefrdTaxCurrLiabilites>0</DefrdTaxCurrLiabilites>")
        Sw.WriteLine("<OtherNonCurLiabilites>")
        Sw.WriteLine("<Advances>0</Advances>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalOthNonCurrLiab>0</TotalOthNonCurrLiab>")
        Sw.WriteLine("</OtherNonCurLiabilites>")
        Sw.WriteLine("<TotalNonCurrLiab>0</TotalNonCurrLiab>")
        Sw.WriteLine("</NonCurrLiabilities>")
        ' Current liabilities close with CurrTaxLiabilities, TotalCurrentLiab and then
        ' TotalEquityLiab, all three written inside CurrentLiabilities.
        Sw.WriteLine("<CurrentLiabilities>")
        Sw.WriteLine("<FinancialLiabBorrowings>")
        Sw.WriteLine("<LoansRepaybleOnDemand>")
        Sw.WriteLine("<FromBanks>0</FromBanks>")
        Sw.WriteLine("<FrmOtherParties>0</FrmOtherParties>")
        Sw.WriteLine("<TotLoansRepaybleOnDemand>0</TotLoansRepaybleOnDemand>")
        Sw.WriteLine("</LoansRepaybleOnDemand>")
        Sw.WriteLine("<LoansFrmRelatedParties>0</LoansFrmRelatedParties>")
        Sw.WriteLine("<Deposits>0</Deposits>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalBorrowings>0</TotalBorrowings>")
        Sw.WriteLine("<TradePayables>0</TradePayables>")
        Sw.WriteLine("</FinancialLiabBorrowings>")

        Sw.WriteLine("<OthFinancialLiabilities>")
        Sw.WriteLine("<CurrMatOnLTDebt>0</CurrMatOnLTDebt>")
        Sw.WriteLine("<CurrMatFinanceOblg>0</CurrMatFinanceOblg>")
        Sw.WriteLine("<AccrInterest>0</AccrInterest>")
        Sw.WriteLine("<UnpaidDividend>0</UnpaidDividend>")
        Sw.WriteLine("<AppMonyRecvdAllotSecurities>0</AppMonyRecvdAllotSecurities>")
        Sw.WriteLine("<UnpaidMatDeposits>0</UnpaidMatDeposits>")
        Sw.WriteLine("<UnpaidMatureDebenture>0</UnpaidMatureDebenture>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotOthFinancialLiab>0</TotOthFinancialLiab>")
        Sw.WriteLine("</OthFinancialLiabilities>")
        ' TottalFinancialLiab sits directly under CurrentLiabilities, between the
        ' other-financial-liabilities group and the other-current-liabilities group.
        Sw.WriteLine("<TottalFinancialLiab>0</TottalFinancialLiab>")

        Sw.WriteLine("<OtherCuurLiabilities>")
        Sw.WriteLine("<RevenueRecvdAdvance>0</RevenueRecvdAdvance>")
        Sw.WriteLine("<OthersAdvTotal>0</OthersAdvTotal>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalOthCurrLiab>0</TotalOthCurrLiab>")
        Sw.WriteLine("</OtherCuurLiabilities>")

        Sw.WriteLine("<Provosions>")
        Sw.WriteLine("<ProvosionEmpBenft>0</ProvosionEmpBenft>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalProvosions>0</TotalProvosions>")
        Sw.WriteLine("</Provosions>")
        Sw.WriteLine("<CurrTaxLiabilities>0</CurrTaxLiabilities>")
        Sw.WriteLine("<TotalCurrentLiab>0</TotalCurrentLiab>")
        Sw.WriteLine("<TotalEquityLiab>0</TotalEquityLiab>")
        Sw.WriteLine("</CurrentLiabilities>")


        Sw.WriteLine("</Liabilities>")

        Sw.WriteLine("</EquityAndLiablities>")

        ' Assets is a sibling of EquityAndLiablities under the root, opened only after that
        ' element has been closed.
        Sw.WriteLine("<Assets>")
        Sw.WriteLine("<NonCurrAssets>")
        ' PropertyPlantEquip stays open across the whole FinancialAssets group below and closes
        ' only after it, so non-current investments, receivables, loans and other assets are
        ' nested inside it.
        Sw.WriteLine("<PropertyPlantEquip>")
        Sw.WriteLine("<GrossBlock>0</GrossBlock>")
        Sw.WriteLine("<Depreciation>0</Depreciation>")
        Sw.WriteLine("<ImpairmentLosses>0</ImpairmentLosses>")
        Sw.WriteLine("<NetBlock>0</NetBlock>")
        Sw.WriteLine("<CapWrkProg>0</CapWrkProg>")
        Sw.WriteLine("<InvstPropGrossBlock>0</InvstPropGrossBlock>")
        Sw.WriteLine("<InvstPropDepreciation>0</InvstPropDepreciation>")
        Sw.WriteLine("<InvstPropImprLosses>0</InvstPropImprLosses>")
        Sw.WriteLine("<InvstPropNetBlock>0</InvstPropNetBlock>")
        Sw.WriteLine("<GoodWlGrossBlock>0</GoodWlGrossBlock>")
        Sw.WriteLine("<GoodWlImprLosses>0</GoodWlImprLosses>")
        Sw.WriteLine("<GoodWlNetBlock>0</GoodWlNetBlock>")
        Sw.WriteLine("<OthIntAstGrossBlock>0</OthIntAstGrossBlock>")
        Sw.WriteLine("<OthIntAstAmortisation>0</OthIntAstAmortisation>")
        Sw.WriteLine("<OthIntAstImprLosses>0</OthIntAstImprLosses>")
        Sw.WriteLine("<OthIntAstNetBlock>0</OthIntAstNetBlock>")
        Sw.WriteLine("<IntAstUndrDevlpmnt>0</IntAstUndrDevlpmnt>")
        Sw.WriteLine("<BioAstGrossBlock>0</BioAstGrossBlock>")
        Sw.WriteLine("<BioAstImprLosses>0</BioAstImprLosses>")
        Sw.WriteLine("<BioAstNetBlock>0</BioAstNetBlock>")
        ' This FinancialAssets group belongs to the non-current side; its investment total is
        ' TotalNonCurrentInvst.
        Sw.WriteLine("<FinancialAssets>")
        Sw.WriteLine("<Investments>")
        Sw.WriteLine("<ListedEquities>0</ListedEquities>")
        Sw.WriteLine("<UnListedEquities>0</UnListedEquities>")
        Sw.WriteLine("<Total>0</Total>")
        Sw.WriteLine("<InvstPrfShares>0</InvstPrfShares>")
        Sw.WriteLine("<InvstGovtTrust>0</InvstGovtTrust>")
        Sw.WriteLine("<InvstInDebenture>0</InvstInDebenture>")
        Sw.WriteLine("<InvstInMutualFunds>0</InvstInMutualFunds>")
        Sw.WriteLine("<InvstInPartnershpFirm>0</InvstInPartnershpFirm>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalNonCurrentInvst>0</TotalNonCurrentInvst>")
        Sw.WriteLine("</Investments>")

        ' The same receivables group appears again under current assets with identical child
        ' names; only its position separates the two.
        Sw.WriteLine("<TradeReceivables>")
        Sw.WriteLine("<SecuredConsGoods>0</SecuredConsGoods>")
        Sw.WriteLine("<UnSecuredConsGoods>0</UnSecuredConsGoods>")
        Sw.WriteLine("<Doubtful>0</Doubtful>")
        Sw.WriteLine("<TotalTradeReceivbls>0</TotalTradeReceivbls>")
        Sw.WriteLine("</TradeReceivables>")

        ' Loans carries both the total and the BP/not-BP split plus loans to shareholders, all at
        ' the same level.
        Sw.WriteLine("<Loans>")
        Sw.WriteLine("<SecurityDepsts>0</SecurityDepsts>")
        Sw.WriteLine("<LoansRltdParties>0</LoansRltdParties>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalLoans>0</TotalLoans>")
        Sw.WriteLine("<LoansBPPurpose>0</LoansBPPurpose>")
        Sw.WriteLine("<LoansNotBPPurpose>0</LoansNotBPPurpose>")
        Sw.WriteLine("<LoansToShrHolders>0</LoansToShrHolders>")
        Sw.WriteLine("</Loans>")

        ' DefrdTaxAsst is written inside OtherFinacialAssets, after that group's total.
        Sw.WriteLine("<OtherFinacialAssets>")
        Sw.WriteLine("<BankDeposits>0</BankDeposits>")
        Sw.WriteLine("<OtherDeposits>0</OtherDeposits>")
        Sw.WriteLine("<TotalOthFinancialAsst>0</TotalOthFinancialAsst>")
        Sw.WriteLine("<DefrdTaxAsst>0</DefrdTaxAsst>")
        Sw.WriteLine("</OtherFinacialAssets>")

        ' TotalNonCurrAsst and NonCurrAsstDueShrHldr are written inside OtherNonCurrentAssets,
        ' after that group's own OthersTotal.
        Sw.WriteLine("<OtherNonCurrentAssets>")
        Sw.WriteLine("<CapitalAdvanc>0</CapitalAdvanc>")
        Sw.WriteLine("<AdvancOthCapital>0</AdvancOthCapital>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalNonCurrAsst>0</TotalNonCurrAsst>")
        Sw.WriteLine("<NonCurrAsstDueShrHldr>0</NonCurrAsstDueShrHldr>")
        Sw.WriteLine("</OtherNonCurrentAssets>")

        ' TotalNonCurrntAsst closes the non-current financial assets, spelled differently from
        ' TotalNonCurrAsst just above it.
        Sw.WriteLine("<TotalNonCurrntAsst>0</TotalNonCurrntAsst>")
        Sw.WriteLine("</FinancialAssets>")
        Sw.WriteLine("</PropertyPlantEquip>")
        Sw.WriteLine("</NonCurrAssets>")
        ' Current assets open with inventories, then a second FinancialAssets group.
        Sw.WriteLine("<CurrentAssets>")
        Sw.WriteLine("<Inventories>")
        Sw.WriteLine("<RawMaterials>0</RawMaterials>")
        Sw.WriteLine("<WorkInProgress>0</WorkInProgress>")
        Sw.WriteLine("<FinishedGoods>0</FinishedGoods>")
        Sw.WriteLine("<StockInTrade>0</StockInTrade>")
        Sw.WriteLine("<StoresSpares>0</StoresSpares>")
        Sw.WriteLine("<LooseTools>0</LooseTools>")
        Sw.WriteLine("<Others>0</Others>")
        Sw.WriteLine("<TotalInventories>0</TotalInventories>")
        Sw.WriteLine("</Inventories>")

        ' Second FinancialAssets group, under CurrentAssets; it repeats Investments,
        ' TradeReceivables and Loans with the same child names as the non-current side.
        Sw.WriteLine("<FinancialAssets>")

        ' Differs from the non-current investments only in its last two children: OtherInvestment
        ' and TotalCurrentInvst replace OthersTotal and TotalNonCurrentInvst.
        Sw.WriteLine("<Investments>")
        Sw.WriteLine("<ListedEquities>0</ListedEquities>")
        Sw.WriteLine("<UnListedEquities>0</UnListedEquities>")
        Sw.WriteLine("<Total>0</Total>")
        Sw.WriteLine("<InvstPrfShares>0</InvstPrfShares>")
        Sw.WriteLine("<InvstGovtTrust>0</InvstGovtTrust>")
        Sw.WriteLine("<InvstInDebenture>0</InvstInDebenture>")
        Sw.WriteLine("<InvstInMutualFunds>0</InvstInMutualFunds>")
        Sw.WriteLine("<InvstInPartnershpFirm>0</InvstInPartnershpFirm>")
        Sw.WriteLine("<OtherInvestment>0</OtherInvestment>")
        Sw.WriteLine("<TotalCurrentInvst>0</TotalCurrentInvst>")
        Sw.WriteLine("</Investments>")

        Sw.WriteLine("<TradeReceivables>")
        Sw.WriteLine("<SecuredConsGoods>0</SecuredConsGoods>")
        Sw.WriteLine("<UnSecuredConsGoods>0</UnSecuredConsGoods>")
        Sw.WriteLine("<Doubtful>0</Doubtful>")
        Sw.WriteLine("<TotalTradeReceivbls>0</TotalTradeReceivbls>")
        Sw.WriteLine("</TradeReceivables>")

        ' BankBalanceOther is written inside CashEquivalents, after TotalCashEquivalents.
        Sw.WriteLine("<CashEquivalents>")
        Sw.WriteLine("<BalancesWithBanks>0</BalancesWithBanks>")
        Sw.WriteLine("<ChequeDraftsInHand>0</ChequeDraftsInHand>")
        Sw.WriteLine("<CashOnHand>0</CashOnHand>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalCashEquivalents>0</TotalCashEquivalents>")
        Sw.WriteLine("<BankBalanceOther>0</BankBalanceOther>")
        Sw.WriteLine("</CashEquivalents>")

        Sw.WriteLine("<Loans>")
        Sw.WriteLine("<SecurityDepsts>0</SecurityDepsts>")
        Sw.WriteLine("<LoansRltdParties>0</LoansRltdParties>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalLoans>0</TotalLoans>")
        Sw.WriteLine("<LoansBPPurpose>0</LoansBPPurpose>")
        Sw.WriteLine("<LoansNotBPPurpose>0</LoansNotBPPurpose>")
        Sw.WriteLine("<LoansToShrHolders>0</LoansToShrHolders>")
        Sw.WriteLine("</Loans>")

        ' These three values sit directly under the current FinancialAssets group, between Loans
        ' and OtherCurrentAssets.
        Sw.WriteLine("<OtherFinancialAsst>0</OtherFinancialAsst>")
        Sw.WriteLine("<TotalFinancialAsst>0</TotalFinancialAsst>")
        Sw.WriteLine("<CurrentTaxAsst>0</CurrentTaxAsst>")

        ' TotalCurrAsst is written inside OtherCurrentAssets rather than directly under
        ' CurrentAssets.
        Sw.WriteLine("<OtherCurrentAssets>")
        Sw.WriteLine("<AdvancOthCapital>0</AdvancOthCapital>")
        Sw.WriteLine("<OthersTotal>0</OthersTotal>")
        Sw.WriteLine("<TotalOthCurrentAsst>0</TotalOthCurrentAsst>")
        Sw.WriteLine("<TotalCurrAsst>0</TotalCurrAsst>")
        Sw.WriteLine("</OtherCurrentAssets>")

        Sw.WriteLine("</FinancialAssets>")
        Sw.WriteLine("</CurrentAssets>")

        Sw.WriteLine("</Assets>")


        ' TotalAssets is written after Assets has closed, so it lands directly under the root.
        Sw.WriteLine("<TotalAssets>0</TotalAssets>")
        ' Mid takes up to the first four characters and Val reads their leading number. For
        ' example, "2019-20" gives "2019" and then 2019, so the block is written; "2020-21" gives
        ' 2020 and it is skipped; text that does not start with digits gives 0 and is skipped.
        ' Only an exact 2019 matches.
        If Val(Mid(GlYear, 1, 4)) = 2019 Then
            ' Four further zero totals, present only on the 2019 path; the rest of the fragment is
            ' identical either way.
            Sw.WriteLine("<NoAccountCase>")
            Sw.WriteLine("<TotalSundryDebtors>0</TotalSundryDebtors>")
            Sw.WriteLine("<TotalSundryCreditors>0</TotalSundryCreditors>")
            Sw.WriteLine("<TotalStockInTrade>0</TotalStockInTrade>")
            Sw.WriteLine("<AmountCashBalance>0</AmountCashBalance>")
            Sw.WriteLine("</NoAccountCase>")
        End If

        ' The conditional block is written before this closing tag, so it always stays inside the
        ' root element.
        Sw.WriteLine("</PARTA_BSIndAS>")
        ' Closing the writer flushes its buffer and closes the underlying FileStream; until this
        ' runs, the appended text may not be in the file.
        Sw.Close()
    End Sub
End Class
