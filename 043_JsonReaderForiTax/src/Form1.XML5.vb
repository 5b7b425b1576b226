Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports System.Data.Odbc
Imports Newtonsoft.Json.Linq
Partial Public Class Form1
    Inherits Form

    Public Sub XML5()

        Dim Srno As Integer = 1, BSNO As String = "", mJobj As JObject

        Dim RsBalance As New JALRIVIATable

        RsBalance.OpenTable("select max(amt2) as [MAXX] from mdageneral " & _
                            "where code = '" & Trim(GlCode) & "' and type = 'NEWBAL'", dBalance)
        If RsBalance.Rows.Count > 0 Then
            Srno = Val(RsBalance.Rows(0)("MAXX") & "") + 1
            BSNO = "Balance Sheet - " & Val(RsBalance.Rows(0)("MAXX") & "") + 1
        End If

        mJobj = FITR.SelectToken("PARTA_BS")

        If Not mJobj Is Nothing Then
            Dim FundSrc As JObject = mJobj.SelectToken("FundSrc")
            If Not FundSrc Is Nothing Then
                Dim TotFundSrc, DeferredTaxLiability, SubscribedNotFullyPaid As String
                TotFundSrc = FundSrc.SelectToken("TotFundSrc")
                DeferredTaxLiability = FundSrc.SelectToken("DeferredTaxLiability")
                SubscribedNotFullyPaid = FundSrc.SelectToken("SubscribedNotFullyPaid")

                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                    "VALUES( 108," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                    Trim$(TotFundSrc).Replace("'", "''") & "'," & _
               "'Sources of funds (1c + 2c +3)')", dBalance)
                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                   "VALUES( 107," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                   Trim$(DeferredTaxLiability).Replace("'", "''") & "'," & _
              "'Deferred tax liability')", dBalance)

                Dim PartnerOrMemberFund As JObject = FundSrc.SelectToken("PartnerOrMemberFund")
                If Not PartnerOrMemberFund Is Nothing Then
                    Dim PartnerOrMemberCap, TotPartnerOrMemberFund As String
                    PartnerOrMemberCap = PartnerOrMemberFund.SelectToken("PartnerOrMemberCap")
                    TotPartnerOrMemberFund = PartnerOrMemberFund.SelectToken("TotPartnerOrMemberFund")
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                          "VALUES( 86," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                          Trim$(PartnerOrMemberCap).Replace("'", "''") & "'," & _
                     "'Partners / members capital')", dBalance)
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                   "VALUES( 93," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                   Trim$(TotPartnerOrMemberFund).Replace("'", "''") & "'," & _
              "'Total Partners / members fund (a + bv)')", dBalance)


                    Dim ResrNSurp As JObject = PartnerOrMemberFund.SelectToken("ResrNSurp")
                    If Not ResrNSurp Is Nothing Then
                        Dim RevResr, CapResr, CapRedempResr, DebunRedResr, StatResr, GenResr, OthResr, SecurPremResr, TotResrNSurp As String
                        RevResr = ResrNSurp.SelectToken("RevResr")
                        CapResr = ResrNSurp.SelectToken("CapResr")
                        CapRedempResr = ResrNSurp.SelectToken("CapRedempResr")
                        SecurPremResr = ResrNSurp.SelectToken("SecurPremResr")
                        DebunRedResr = ResrNSurp.SelectToken("DebunRedResr")
                        StatResr = ResrNSurp.SelectToken("StatResr")
                        GenResr = ResrNSurp.SelectToken("GenResr")
                        OthResr = ResrNSurp.SelectToken("OthResr")
                        TotResrNSurp = ResrNSurp.SelectToken("TotResrNSurp")

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                            "VALUES( 88," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                            Trim$(RevResr).Replace("'", "''") & "'," & _
                       "'Revaluation Reserve')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                            "VALUES( 89," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                            Trim$(CapResr).Replace("'", "''") & "'," & _
                       "'Capital Reserve')", dBalance)


                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                            "VALUES( 90," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                            Trim$(StatResr).Replace("'", "''") & "'," & _
                       "'Statutory Reserve')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                         "VALUES( 91," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                         Trim$(OthResr).Replace("'", "''") & "'," & _
                    "'Any other Reserve')", dBalance)
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                            "VALUES( 92," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                            Trim$(TotResrNSurp).Replace("'", "''") & "'," & _
                       "'Total (bi + bii + biii + biv + bv + bvi + bvii + bviii)')", dBalance)


                    End If

                End If

                If Not FundSrc Is Nothing Then
                    Dim LoanFunds As JObject = FundSrc.SelectToken("LoanFunds")
                    If Not LoanFunds Is Nothing Then
                        Dim TotLoanFund As String
                        TotLoanFund = LoanFunds.SelectToken("TotLoanFund")
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                          "VALUES( 106," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                          Trim$(TotLoanFund).Replace("'", "''") & "'," & _
                     "'Total Loan Funds (aiii + biii)')", dBalance)

                        Dim SecrLoan As JObject = LoanFunds.SelectToken("SecrLoan")
                        If Not SecrLoan Is Nothing Then
                            Dim ForeignCurrLoan, TotSecrLoan As String
                            ForeignCurrLoan = SecrLoan.SelectToken("ForeignCurrLoan")
                            TotSecrLoan = SecrLoan.SelectToken("TotSecrLoan")
                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                               "VALUES( 96," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                               Trim$(ForeignCurrLoan).Replace("'", "''") & "'," & _
                          "'Foreign Currency Loans')", dBalance)
                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                          "VALUES( 101," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                          Trim$(TotSecrLoan).Replace("'", "''") & "'," & _
                     "'Total (ai + iiC)')", dBalance)
                            Dim RupeeLoan As JObject = SecrLoan.SelectToken("RupeeLoan")
                            If Not RupeeLoan Is Nothing Then
                                Dim FrmBank, FrmOthrs, TotRupeeLoan As String
                                FrmBank = RupeeLoan.SelectToken("FrmBank")
                                FrmOthrs = RupeeLoan.SelectToken("FrmOthrs")
                                TotRupeeLoan = RupeeLoan.SelectToken("TotRupeeLoan")
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                       "VALUES( 98," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                       Trim$(FrmBank).Replace("'", "''") & "'," & _
                                  "'From Banks')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                      "VALUES( 99," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                      Trim$(FrmOthrs).Replace("'", "''") & "'," & _
                                 "'From others')", dBalance)

                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                     "VALUES( 100," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                     Trim$(TotRupeeLoan).Replace("'", "''") & "'," & _
                                "'Total ( iiA + iiB)')", dBalance)
                            End If

                        End If

                        Dim UnsecrLoan As JObject = LoanFunds.SelectToken("UnsecrLoan")
                        If Not UnsecrLoan Is Nothing Then
                            Dim TotUnSecrLoan As String
                            TotUnSecrLoan = UnsecrLoan.SelectToken("TotUnSecrLoan")

                            Dim RupeeLoan As JObject = UnsecrLoan.SelectToken("RupeeLoan")
                            If Not RupeeLoan Is Nothing Then

                                Dim FrmBank, FrmOthrs, TotRupeeLoan As String
                                FrmBank = RupeeLoan.SelectToken("FrmBank")
                                FrmOthrs = RupeeLoan.SelectToken("FrmOthrs")
                                TotRupeeLoan = RupeeLoan.SelectToken("TotRupeeLoan")
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                       "VALUES( 103," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                       Trim$(FrmBank).Replace("'", "''") & "'," & _
                                  "'From Banks')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                      "VALUES( 104," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                      Trim$(FrmOthrs).Replace("'", "''") & "'," & _
                                 "'From others')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                     "VALUES( 105," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                     Trim$(TotUnSecrLoan).Replace("'", "''") & "'," & _
                                "'Total (bi + bii)')", dBalance)

                            End If
                        End If
                    End If
                End If

                Dim FundApply As JObject = mJobj.SelectToken("FundApply")
                If Not FundApply Is Nothing Then
                    Dim TotFundApply As String
                    TotFundApply = FundApply.SelectToken("TotFundApply")
                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                          "VALUES( 166," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                          Trim$(TotFundApply).Replace("'", "''") & "'," & _
                     "'Total, application of funds (1e + 2c + 3e +4d)')", dBalance)


                    Dim FixedAsset As JObject = FundApply.SelectToken("FixedAsset")
                    If Not FixedAsset Is Nothing Then
                        Dim GrossBlock, Depreciation, NetBlock, CapWrkProg, TotFixedAsset As String
                        GrossBlock = FixedAsset.SelectToken("GrossBlock")
                        Depreciation = FixedAsset.SelectToken("Depreciation")
                        NetBlock = FixedAsset.SelectToken("NetBlock")
                        CapWrkProg = FixedAsset.SelectToken("CapWrkProg")
                        TotFixedAsset = FixedAsset.SelectToken("TotFixedAsset")

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                           "VALUES( 110," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                           Trim$(GrossBlock).Replace("'", "''") & "'," & _
                      "'Gross Block')", dBalance)
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                          "VALUES( 111," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                          Trim$(Depreciation).Replace("'", "''") & "'," & _
                     "'Depreciation')", dBalance)
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                          "VALUES( 112," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                          Trim$(NetBlock).Replace("'", "''") & "'," & _
                     "'Net Block (a – b)')", dBalance)
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                          "VALUES( 113," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                          Trim$(CapWrkProg).Replace("'", "''") & "'," & _
                     "'Capital work-in-progress')", dBalance)
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                   "VALUES( 114," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                   Trim$(TotFixedAsset).Replace("'", "''") & "'," & _
                   "'Total (1c + 1d)')", dBalance)

                    End If
                    Dim Investments As JObject = FundApply.SelectToken("Investments")
                    If Not Investments Is Nothing Then
                        Dim TotInvestments As String
                        TotInvestments = Investments.SelectToken("TotInvestments")
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                          "VALUES( 125," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                          Trim$(TotInvestments).Replace("'", "''") & "'," & _
                     "'Total investments (aiii + biv)')", dBalance)

                        Dim LongTermInv As JObject = Investments.SelectToken("LongTermInv")
                        If Not LongTermInv Is Nothing Then
                            Dim GovOthSecUnQoted, GovtOthSecQuoted, TotLongTermInv As String
                            GovtOthSecQuoted = LongTermInv.SelectToken("GovtOthSecQuoted")
                            GovOthSecUnQoted = LongTermInv.SelectToken("GovOthSecUnQoted")
                            TotLongTermInv = LongTermInv.SelectToken("TotLongTermInv")
                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                             "VALUES( 117," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                             Trim$(GovtOthSecQuoted).Replace("'", "''") & "'," & _
                        "'Government and other Securities - Quoted')", dBalance)
                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                            "VALUES( 118," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                            Trim$(GovOthSecUnQoted).Replace("'", "''") & "'," & _
                       "'Government and other Securities – Unquoted')", dBalance)
                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                            "VALUES( 119," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                            Trim$(TotLongTermInv).Replace("'", "''") & "'," & _
                       "'Total (ai + aii)')", dBalance)

                        End If

                        Dim TradeInv As JObject = Investments.SelectToken("TradeInv")
                        If Not TradeInv Is Nothing Then
                            Dim EquityShares, PreferShares, Debenture, TotTradeInv As String
                            EquityShares = TradeInv.SelectToken("EquityShares")
                            PreferShares = TradeInv.SelectToken("PreferShares")
                            Debenture = TradeInv.SelectToken("Debenture")
                            TotTradeInv = TradeInv.SelectToken("TotTradeInv")

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                            "VALUES( 121," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                            Trim$(EquityShares).Replace("'", "''") & "'," & _
                       "'Equity Shares')", dBalance)
                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                          "VALUES( 122," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                          Trim$(PreferShares).Replace("'", "''") & "'," & _
                     "'Preference Shares')", dBalance)
                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                         "VALUES( 123," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                         Trim$(Debenture).Replace("'", "''") & "'," & _
                    "'Debenture')", dBalance)

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                           "VALUES( 124," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                           Trim$(TotTradeInv).Replace("'", "''") & "'," & _
                      "'Total (bi + bii + biii)')", dBalance)

                        End If

                    End If

                    Dim CurrAssetLoanAdv As JObject = FundApply.SelectToken("CurrAssetLoanAdv")
                    If Not CurrAssetLoanAdv Is Nothing Then
                        Dim TotCurrAssetLoanAdv, NetCurrAsset As String
                        TotCurrAssetLoanAdv = CurrAssetLoanAdv.SelectToken("TotCurrAssetLoanAdv")
                        NetCurrAsset = CurrAssetLoanAdv.SelectToken("NetCurrAsset")
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                         "VALUES( 146," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                         Trim$(TotCurrAssetLoanAdv).Replace("'", "''") & "'," & _
                    "'Total (av + biv)')", dBalance)

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                        "VALUES( 161," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                        Trim$(NetCurrAsset).Replace("'", "''") & "'," & _
                   "'Net current assets (3c – diii)')", dBalance)

                        Dim CurrAsset As JObject = CurrAssetLoanAdv.SelectToken("CurrAsset")
                        If Not CurrAsset Is Nothing Then
                            Dim SundryDebtorDtls As JObject = CurrAsset.SelectToken("SundryDebtorDtls")
                            Dim TotalSundryDebtors
                            Dim OthCurrAsset, TotCurrAsset As String
                            If Not SundryDebtorDtls Is Nothing Then
                                TotalSundryDebtors = CStr(SundryDebtorDtls.SelectToken("TotalSundryDebtors"))
                            End If
                            OthCurrAsset = CurrAsset.SelectToken("OthCurrAsset")
                            TotCurrAsset = CurrAsset.SelectToken("TotCurrAsset")

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                         "VALUES( 134," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                         Trim$(TotalSundryDebtors).Replace("'", "''") & "'," & _
                    "'Sundry Debtors')", dBalance)
                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                      "VALUES( 139," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                      Trim$(OthCurrAsset).Replace("'", "''") & "'," & _
                 "'Other Current Assets')", dBalance)
                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                      "VALUES( 140," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                      Trim$(TotCurrAsset).Replace("'", "''") & "'," & _
                 "'Total current assets (iE + aii + iiiC + aiv)')", dBalance)

                            Dim Inventories As JObject = CurrAsset.SelectToken("Inventories")
                            If Not Inventories Is Nothing Then
                                Dim StoresConsumables, RawMatl, StkInProcess, FinOrTradGood, TotInventries As String
                                StoresConsumables = Inventories.SelectToken("StoresConsumables")
                                RawMatl = Inventories.SelectToken("RawMatl")
                                StkInProcess = Inventories.SelectToken("StkInProcess")
                                FinOrTradGood = Inventories.SelectToken("FinOrTradGood")
                                TotInventries = Inventories.SelectToken("TotInventries")

                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                "VALUES( 129," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                Trim$(StoresConsumables).Replace("'", "''") & "'," & _
                           "'Stores/consumables including packing material')", dBalance)

                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                    "VALUES( 130," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                    Trim$(RawMatl).Replace("'", "''") & "'," & _
                               "'Raw materials')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                    "VALUES( 131," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                    Trim$(StkInProcess).Replace("'", "''") & "'," & _
                               "'Stock-in-process')", dBalance)

                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                     "VALUES( 132," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                     Trim$(FinOrTradGood).Replace("'", "''") & "'," & _
                                "'Finished Goods/Traded Goods')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                    "VALUES( 133," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                    Trim$(TotInventries).Replace("'", "''") & "'," & _
                               "'Total (iA + iB + iC + iD)')", dBalance)

                            End If

                            Dim CashOrBankBal As JObject = CurrAsset.SelectToken("CashOrBankBal")
                            If Not CashOrBankBal Is Nothing Then
                                Dim CashinHand, BankBal, TotCashOrBankBal As String
                                CashinHand = CashOrBankBal.SelectToken("CashinHand")
                                BankBal = CashOrBankBal.SelectToken("BankBal")
                                TotCashOrBankBal = CashOrBankBal.SelectToken("TotCashOrBankBal")

                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                "VALUES( 136," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                Trim$(CashinHand).Replace("'", "''") & "'," & _
                           "'Cash and Bank Balances')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                               "VALUES( 137," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                               Trim$(BankBal).Replace("'", "''") & "'," & _
                          "'Balance with banks')", dBalance)


                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                               "VALUES( 138," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                               Trim$(TotCashOrBankBal).Replace("'", "''") & "'," & _
                          "'Total (iiiA + iiiB)')", dBalance)

                            End If

                        End If

                        Dim LoanAdv As JObject = CurrAssetLoanAdv.SelectToken("LoanAdv")
                        If Not LoanAdv Is Nothing Then
                            Dim AdvRecoverable, Deposits, BalWithRevAuth, TotLoanAdv As String
                            AdvRecoverable = LoanAdv.SelectToken("AdvRecoverable")
                            Deposits = LoanAdv.SelectToken("Deposits")
                            BalWithRevAuth = LoanAdv.SelectToken("BalWithRevAuth")
                            TotLoanAdv = LoanAdv.SelectToken("TotLoanAdv")

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                            "VALUES( 142," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                            Trim$(AdvRecoverable).Replace("'", "''") & "'," & _
                       "'Advances recoverable in cash or in kind or for value to be received')", dBalance)

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                 "VALUES( 143," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                 Trim$(Deposits).Replace("'", "''") & "'," & _
                            "'Deposits')", dBalance)

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                 "VALUES( 144," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                 Trim$(BalWithRevAuth).Replace("'", "''") & "'," & _
                            "'Balance with Revenue Authorities')", dBalance)

                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                 "VALUES( 145," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                 Trim$(TotLoanAdv).Replace("'", "''") & "'," & _
                            "'Total (bi + bii + biii )')", dBalance)


                        End If


                        Dim CurrLiabilitiesProv As JObject = CurrAssetLoanAdv.SelectToken("CurrLiabilitiesProv")
                        If Not CurrLiabilitiesProv Is Nothing Then
                            Dim TotCurrLiabilitiesProvision As String
                            TotCurrLiabilitiesProvision = CurrLiabilitiesProv.SelectToken("TotCurrLiabilitiesProvision")
                            ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                        "VALUES( 160," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                        Trim$(TotCurrLiabilitiesProvision).Replace("'", "''") & "'," & _
                   "'Total (iE + iiH)')", dBalance)

                            Dim CurrLiabilities As JObject = CurrLiabilitiesProv.SelectToken("CurrLiabilities")
                            If Not CurrLiabilities Is Nothing Then
                                Dim SundryCred, LiabForLeasedAsset, AccrIntonLeasedAsset, AccrIntNotDue, TotCurrLiabilities As String
                                SundryCred = CurrLiabilities.SelectToken("SundryCred")
                                LiabForLeasedAsset = CurrLiabilities.SelectToken("LiabForLeasedAsset")
                                AccrIntonLeasedAsset = CurrLiabilities.SelectToken("AccrIntonLeasedAsset")
                                AccrIntNotDue = CurrLiabilities.SelectToken("AccrIntNotDue")
                                TotCurrLiabilities = CurrLiabilities.SelectToken("TotCurrLiabilities")

                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                "VALUES( 149," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                Trim$(SundryCred).Replace("'", "''") & "'," & _
                           "'Sundry Creditors')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                 "VALUES( 150," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                 Trim$(LiabForLeasedAsset).Replace("'", "''") & "'," & _
                            "'Liability for Leased Assets')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                 "VALUES( 151," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                 Trim$(AccrIntonLeasedAsset).Replace("'", "''") & "'," & _
                            "'Interest Accrued on above')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                              "VALUES( 152," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                              Trim$(AccrIntNotDue).Replace("'", "''") & "'," & _
                         "'Interest accrued but not due on loans')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                           "VALUES( 153," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                           Trim$(TotCurrLiabilities).Replace("'", "''") & "'," & _
                      "'Total (iA + iB + iC + iD)')", dBalance)

                            End If

                            Dim Provisions As JObject = CurrLiabilitiesProv.SelectToken("Provisions")
                            If Not Provisions Is Nothing Then
                                Dim ITProvision, FBTProvision, ELSuperAnnGratProvision, WTProvision, OthProvision, TotProvisions As String
                                ITProvision = Provisions.SelectToken("ITProvision")
                                FBTProvision = Provisions.SelectToken("FBTProvision")
                                WTProvision = Provisions.SelectToken("WTProvision")
                                ELSuperAnnGratProvision = Provisions.SelectToken("ELSuperAnnGratProvision")
                                OthProvision = Provisions.SelectToken("OthProvision")
                                TotProvisions = Provisions.SelectToken("TotProvisions")

                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                               "VALUES( 155," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                               Trim$(ITProvision).Replace("'", "''") & "'," & _
                          "'Provision for Income Tax')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                "VALUES( 280," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                Trim$(FBTProvision).Replace("'", "''") & "'," & _
                           "'Provision for Fringe Benefit Tax')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                                "VALUES( 156," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                                Trim$(WTProvision).Replace("'", "''") & "'," & _
                           "'Provision for Wealth Tax')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                               "VALUES( 157," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                               Trim$(ELSuperAnnGratProvision).Replace("'", "''") & "'," & _
                          "'Provision for Leave encashment/Superannuation/Gratuity')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                               "VALUES( 158," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                               Trim$(OthProvision).Replace("'", "''") & "'," & _
                          "'Other Provisions')", dBalance)
                                ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                              "VALUES( 159," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                              Trim$(TotProvisions).Replace("'", "''") & "'," & _
                         "'Total (iiA + iiB + iiC + iiD + iiE + iiF + iiG)')", dBalance)

                            End If
                        End If

                    End If

                    Dim MiscAdjust As JObject = FundApply.SelectToken("MiscAdjust")
                    If Not MiscAdjust Is Nothing Then
                        Dim MiscExpndr, DefTaxAsset, AccumultedLosses, TotMiscAdjust As String
                        MiscExpndr = MiscAdjust.SelectToken("MiscExpndr")
                        DefTaxAsset = MiscAdjust.SelectToken("DefTaxAsset")
                        AccumultedLosses = MiscAdjust.SelectToken("AccumultedLosses")
                        TotMiscAdjust = MiscAdjust.SelectToken("TotMiscAdjust")

                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                              "VALUES( 162," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                              Trim$(MiscExpndr).Replace("'", "''") & "'," & _
                         "'Miscellaneous expenditure not written off or adjusted')", dBalance)
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                               "VALUES( 163," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                               Trim$(DefTaxAsset).Replace("'", "''") & "'," & _
                          "'Deferred tax asset')", dBalance)
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                               "VALUES( 164," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                               Trim$(AccumultedLosses).Replace("'", "''") & "'," & _
                          "'Profit and loss account')", dBalance)
                        ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                               "VALUES( 165," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                               Trim$(TotMiscAdjust).Replace("'", "''") & "'," & _
                          "'Total (4a + 4b + 4c)')", dBalance)
                    End If


                End If


                Dim NoBooksOfAccBS As JObject = mJobj.SelectToken("NoBooksOfAccBS")
                If Not NoBooksOfAccBS Is Nothing Then
                    Dim TotStkInTradAmt, TotSundryCrdAmt, TotSundryDbtAmt, CashBalAmt As String
                    TotSundryDbtAmt = NoBooksOfAccBS.SelectToken("TotSundryDbtAmt")
                    TotSundryCrdAmt = NoBooksOfAccBS.SelectToken("TotSundryCrdAmt")
                    TotStkInTradAmt = NoBooksOfAccBS.SelectToken("TotStkInTradAmt")
                    CashBalAmt = NoBooksOfAccBS.SelectToken("CashBalAmt")

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                             "VALUES( 264," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                             Trim$(TotSundryDbtAmt).Replace("'", "''") & "'," & _
                        "'Amount of total sundry debtors')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                             "VALUES( 265," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                             Trim$(TotSundryCrdAmt).Replace("'", "''") & "'," & _
                        "'Amount of total sundry creditors')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                             "VALUES( 266," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                             Trim$(TotStkInTradAmt).Replace("'", "''") & "'," & _
                        "'Amount of total stock-in-trade')", dBalance)

                    ExecuteSQL("Insert Into  MDAGeneral ( Amt1,Amt2,Code,Type,Name7,Name8,Name9) " & _
                             "VALUES( 267," & Srno & ",'" & GlCode & "','NEWBAL','Balance Sheet - 1','" & _
                             Trim$(CashBalAmt).Replace("'", "''") & "'," & _
                        "'Amount of the cash balance')", dBalance)

                End If


            End If
        End If

        Schedule_PARTA_PL()

        Schedule_PARTA_OI()

        Schedule_TCS()

        Dim mJobj5 As JObject
        Dim SBank() As String
        mJobj5 = FITR.SelectToken("PartB_TTI")


        If Not mJobj5 Is Nothing Then
            Dim Refund As JObject = mJobj5.SelectToken("Refund")
            If Not Refund Is Nothing Then
                Dim BankAccountDtls As JObject = Refund.SelectToken("BankAccountDtls")

                If Not BankAccountDtls Is Nothing Then
                    Dim AddtnlBankDetails As JArray = BankAccountDtls.SelectToken("AddtnlBankDetails")
                    Dim i As Integer = 0
                    If Not AddtnlBankDetails Is Nothing Then
                        ExecuteSQL(GlDelString & " from ginfo_trans where code='" & Trim$(GlCode) & _
                          "' and (bank1 is not null)", dBalance)
                        ReDim SBank(AddtnlBankDetails.Count)
                        For Each Item As JToken In AddtnlBankDetails


                            SBank(i) = Item.SelectToken("BankName")
                            Dim BIFSC As String = Item.SelectToken("IFSCCode")
                            Dim BAC As String = Item.SelectToken("BankAccountNo")
                            Dim RefundFlag As String = Item.SelectToken("UseForRefund")
                            Dim UseForRefund
                            If RefundFlag = "true" Then
                                UseForRefund = "YES"
                            Else
                                UseForRefund = "NO"
                            End If

                            ExecuteSQL("INSERT INTO GINFO_TRANS (ISSUEDBY,SNO,CODE,BANK1,acc_no,MICR,ECS) " & _
                              "values ('" & (BIFSC & "").Replace("'", "''") & "',2,'" & GlCode & "','" & _
                              (SBank(i) & "").Replace("'", "''") & "','" & (BAC & "").Replace("'", "''") & "','" & _
                              (BIFSC & "").Replace("'", "''") & "','" & UseForRefund & "') ", dBalance)

                            i += 1
                        Next

                        RsBalance.OpenTable("select * from ginfo_mast where code = '" & Trim$(GlCode) & "'", dBalance)
                        If RsBalance.Rows.Count = 0 Then
                            ExecuteSQL("Insert Into ginfo_mast(Sno,Code,Status,Bank,Credit) " & _
                            "VALUES (1,'" & GlCode & "','COMPANY'," & IIf(GlPackage, "1", "True") & "," & IIf(GlPackage, "1", "True") & ")", dBalance)
                        Else
                            ExecuteSQL("update ginfo_mast set bank = " & IIf(GlPackage, "1", "True") & _
                                ", credit = " & IIf(GlPackage, "1", "True") & _
                                " where code = '" & Trim$(GlCode) & "'", dBalance)
                        End If
                    End If
                End If

            End If
        End If

        Dim mJobj6 As JObject

        mJobj6 = FITR.SelectToken("ScheduleIT")


        If Not mJobj6 Is Nothing Then
            Dim TaxPayment As JArray = mJobj6.SelectToken("TaxPayment")
            If Not TaxPayment Is Nothing Then
                Dim i As Integer = 0, BName As String = ""
                For Each Itm As JToken In TaxPayment
                    Dim BSRCode As String = Itm.SelectToken("BSRCode")
                    Dim DateDep As String = Itm.SelectToken("DateDep")
                    Dim SrlNoOfChaln As String = Itm.SelectToken("SrlNoOfChaln")
                    Dim Amt As String = Itm.SelectToken("Amt")
                    Dim AmtValue As String = Val(Amt & "").ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Dim DateDeposited As String = "31-Mar-" & Mid(GLYear, 1, 4)
                    Dim AdvSelf As String = ""
                    If CDate(DateDep) < CDate(DateDeposited) Then
                        AdvSelf = "ADVTAX"
                    Else
                        AdvSelf = "SELFTAX"
                    End If
                    If Not SBank Is Nothing AndAlso SBank(i) & "" <> "" Then
                        BName = SBank(i)
                        ExecuteSQL("Insert Into Misc(Type,Name) VALUES ('TAX','" & BName.Replace("'", "''") & "')", dCompany)
                        i += 1
                    End If
                    If GlPackage Then
                        ExecuteSQL("Insert Into Misc_Items(Code,Type,Name1,Name4,Date1,Sno,Amt1) " & _
                                 "VALUES ('" & GlCode & "','" & AdvSelf & "','" & BName.Replace("'", "''") & "','" & _
                                 (BSRCode & "").Replace("'", "''") & "','" & (Format(CDate(DateDep), "dd-MMM-yyyy") & "").Replace("'", "''") & "','" & _
                                 (SrlNoOfChaln & "").Replace("'", "''") & "'," & AmtValue & ")", dCompany)

                    Else
                        ExecuteSQL("Insert Into Misc_Items(Code,Type,Name1,Name4,Date1,Sno,Amt1) " & _
                                 "VALUES ('" & GlCode & "','" & AdvSelf & "','" & BName.Replace("'", "''") & "','" & _
                                 (BSRCode & "").Replace("'", "''") & "','" & (DateDep & "").Replace("'", "''") & "','" & _
                                 (SrlNoOfChaln & "").Replace("'", "''") & "'," & AmtValue & ")", dCompany)

                    End If


                Next

            End If
        End If

        XMLHouse4()

        Schedule_PartA_GEN2_NatureOfBuss()
        Schedule_PartA_GEN2_PartnerOrMemberInfo()
        Schedule_PartB_TTI()
        Schedule_PartA_GEN2_CashReceipt44AB()
        Schedule_PPartA_GEN1_SeventhProviso()
        XMLSchBP4_ScheduleBP()
        XMLSection80c()
        NewXML4_5_6()
        XMLSalary1_2_3_4()
        TDSonSalaries()
        XML6_1()


        Schedule_MATc()

        Schedule_CFL()
        Schedule_UD()

        Schedule_DPM()

        Schedule_112A()
        Update_GINFO_TRANS()
    End Sub


End Class
