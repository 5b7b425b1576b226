Imports Newtonsoft.Json.Linq

Partial Public Class Form1
    Inherits Form

    Public Sub XML6_1()
        Dim SH, SA As JObject
        Dim CD, AD, DE As JObject
        Dim TR2 As New JALRIVIATable
        Dim PA, ANE, ANA, PRPF, AOI, OI, MIT As String
        Dim ITP, RES, PUL, PLS, DIV, EEI, DRA, TAD As String
        Dim WRP, IEI, WRR, LBF, PSI, OTH, PPL As String
        'PART-A-GEN2 For 6th
        SA = FITR.SelectToken("PartA_GEN2For6")
        If SA Is Nothing Then
            SA = FITR.SelectToken("PartA_GEN2")
        End If
        If SA IsNot Nothing Then
            'NatureOfComp	
            CD = SA.SelectToken("NatureOfComp")
            If CD IsNot Nothing Then
                PA = CD.SelectToken("PubSectCompUs2_36AFlg")
                ANE = CD.SelectToken("RBICompFlg")
                ANA = CD.SelectToken("CompLes40PercSharGovRBIFlg")
                PRPF = CD.SelectToken("BankCompUs5Flg")
                OI = CD.SelectToken("SchedBankOfRBIActFlg")
                MIT = CD.SelectToken("CompWithIRDARegisterFlg")
                AOI = CD.SelectToken("NonBankFIICompFlg")
                ExecuteSQL(GlDelString & " from mdageneral where code = '" & Trim(GlCode) & "' and type = 'NEW_NAT'", dBalance)
                ExecuteSQL("Insert Into MdaGeneral (Code,Type,amt1,amt2,amt3,amt4,amt5,amt6,amt7) VALUES ( '" & GlCode & "'," & "'NEW_NAT'," & "" & IIf(PA = "N", 0, 1) & "," & "" & IIf(ANE = "N", 0, 1) & "," & "" & IIf(ANA = "N", 0, 1) & "," & "" & IIf(PRPF = "N", 0, 1) & "," & "" & IIf(OI = "N", 0, 1) & "," & "" & IIf(MIT = "N", 0, 1) & "," & "" & IIf(AOI = "N", 0, 1) & ")", dBalance)

            End If
        End If

        'Schedule MAT
        SH = FITR.SelectToken("ScheduleMAT")
        If SH IsNot Nothing Then
            'Additions
            AD = SH.SelectToken("Additions")
            If AD IsNot Nothing Then
                ITP = AD.SelectToken("ITPaidInclDefTax")
                If ITP IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Income tax paid or payable or its provision (other than FBT)", 1, 50) & "'," & Val(ITP) & ",0,'115JBA' )", dCompany)
                End If
                RES = AD.SelectToken("ResvrNo33AC")
                If RES IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Reserve (except resreve under section 33AC)", 1, 50) & "'," & Val(RES) & ",0,'115JBA' )", dCompany)
                End If
                PUL = AD.SelectToken("ProvUncertainLiab")
                If PUL IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Provisions for unascertained liability", 1, 50) & "'," & Val(PUL) & ",0,'115JBA' )", dCompany)
                End If
                PLS = AD.SelectToken("ProvLossOfSubsComp")
                If PLS IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Provisions for losses of subsidiary companies", 1, 50) & "'," & Val(PLS) & ",0,'115JBA' )", dCompany)
                End If
                DIV = AD.SelectToken("DividendPaidOrProposed")
                If DIV IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Dividend paid or proposed", 1, 50) & "'," & Val(DIV) & ",0,'115JBA' )", dCompany)
                End If
                EEI = AD.SelectToken("ExpendExempIncUs10s")
                If EEI IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Expenditure related to exempt income  other than exempt u/s 10(38)", 1, 50) & "'," & Val(EEI) & ",0,'115JBA' )", dCompany)
                End If
                DRA = AD.SelectToken("DepreciatAttribToRevalAsset")
                If DRA IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Depreciation attributable to revaluation of assets", 1, 50) & "'," & Val(DRA) & ",0,'115JBA' )", dCompany)
                End If
                TAD = AD.SelectToken("TotAdditions")
                If TAD IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Total additions", 1, 50) & "'," & Val(TAD) & ",0,'115JBA' )", dCompany)
                End If
            End If
            'Deductions
            DE = SH.SelectToken("Deducts")
            If DE IsNot Nothing Then
                WRP = DE.SelectToken("AmtWithdrawFromResvrIfCredPL")
                If WRP IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Amount withdrawn from reserve or provisions if CR. to P && L", 1, 50) & "'," & Val(WRP) & ",0,'115JBD' )", dCompany)
                End If
                IEI = DE.SelectToken("IncExempIncUs10s")
                If IEI IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Income exempt other than exempt u/s 10(38)", 1, 50) & "'," & Val(IEI) & ",0,'115JBD' )", dCompany)
                End If
                WRR = DE.SelectToken("AmtWithdrawFromResvrIfCredPLNoAttrib")
                If WRR IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Amount withdrawn from revaluation reserve and cr. to P && L A/c to the extent ot does not exceed the amount of depreciation attributable to revaluation of assets", 1, 50) & "'," & Val(WRR) & ",0,'115JBD' )", dCompany)
                End If
                LBF = DE.SelectToken("LossTrnsClauseiif")
                If LBF IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Loss brought forward or unabsorbed depreciation whichever is less", 1, 50) & "'," & Val(LBF) & ",0,'115JBD' )", dCompany)
                End If
                PSI = DE.SelectToken("ProSickIndustryOrExcedAccumLos")
                If PSI IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Profit of sick industrial company till net worth is equal to or exceeds accumulated losses", 1, 50) & "'," & Val(PSI) & ",0,'115JBD' )", dCompany)
                End If
                OTH = DE.SelectToken("Others")
                If OTH IsNot Nothing Then
                    ExecuteSQL("Insert Into business1 (Code,Name1,amt1,amt2,Type) VALUES ( '" & GlCode & "','" & Mid("Others", 1, 50) & "'," & Val(OTH) & ",0,'115JBD' )", dCompany)
                End If
            End If
            'Profit after tax as per P & L account
            PPL = SH.SelectToken("ProfAfterTaxPLAcnt")
            ExecuteSQL("Insert Into business1 (Code,Name1,amt1,Type) VALUES ( '" & GlCode & "','Profit or Loss as per P & L Account'," & Val(PPL & "") & ",'115JBO' )", dCompany)
        End If
    End Sub
    Public Sub Schedule_MATc()
        Dim JU As JObject
        Dim TR3 As New JALRIVIATable
        Dim MN, MO As String
        Dim MQ As String
        Dim MV As String
        'Schedule MAT credit
        JU = FITR.SelectToken("ScheduleMATC")
        If JU IsNot Nothing Then
            'utilisation of MAT credit
            Dim M1 As JArray = JU.SelectToken("UtilMATCredAvl")
            If M1 IsNot Nothing Then
                ExecuteSQL(GlDelString & " from misc_items where code = '" & Trim(GlCode) & "' and type = '115JAA'", dCompany)
                For Each OA As JToken In M1
                    MO = OA.SelectToken("AssYr")
                    MQ = OA.SelectToken("MATCredGross")
                    MV = OA.SelectToken("MATCredSetOff")
                    MN = OA.SelectToken("MATCredBF")
                    ExecuteSQL("Insert Into misc_items (Code,Type,Name1,amt1,Name2,Name3,Name4) VALUES ('" & GlCode & "','115JAA','" & Replace(MO, "'", "''") & "'," & Val(MN & "") & ",'" & Val(MQ & "") & "','" & Val(0) & "','" & Val(MV & "") & "')", dCompany)
                Next
            End If
        End If
    End Sub

    Public Sub Schedule_112A()
        Dim RH As JObject
        Dim TR3 As New JALRIVIATable
        Dim II As String
        Dim OP As String, NJ As String
        Dim FH As String
        Dim CT As String
        Dim ISIN As String
        Dim SO As String
        Dim DT As Object
        Dim IR As String
        Dim CI As Integer = 1
        Dim OM As String
        Dim BU As String
        TR3.OpenTable("Select Max(Sno) as [MSNo] from Capital", dCompany)
        If TR3.Rows.Count > 0 Then
            CI = Val(TR3.Rows(0)("MSno") & "") + 1
        End If
        RH = FITR.SelectToken("Schedule112A")
        If RH IsNot Nothing Then
            Dim P2 As JArray = RH.SelectToken("Schedule112ADtls")
            If P2 IsNot Nothing Then
                For Each P3 As JToken In P2
                    FH = P3.SelectToken("ShareUnitName")
                    OP = "31-Mar-" & Mid(GLYear, 1, 4)
                    IR = P3.SelectToken("TotSaleValue")
                    II = P3.SelectToken("CostAcqWithoutIndx")
                    CT = P3.SelectToken("NumSharesUnits")
                    NJ = P3.SelectToken("ExpExclCnctTransfer")
                    ISIN = P3.SelectToken("ISINCode")
                    BU = P3.SelectToken("AcquisitionCost")
                    OM = P3.SelectToken("TotFairMktValueCapAst")
                    SO = P3.SelectToken("ShareOnOrBefore")


                    ExecuteSQL("Insert Into Capital (Code,Type,name,cate,dos,sale,pur,sno,nos,amount1,amount2,mot,ISIN,u_index) VALUES ('" & GlCode & "'," &
                               "'L','" & Replace(FH, "'", "''") & "','35'," &
                               "'" & OP & "'," & "" & Val(IR & "") & "," & "" & Val(II & "") & "," & "" & Val(CI) & "," & Val(CT & "") & "," & Val(IR & "") + Val(NJ & "") & "," & "" & Val(NJ & "") & ",'Sale','" & Replace(ISIN, "'", "''") & "'," & "" & Val(BU & "") & ")", dCompany)
                    If SO = "BE" Then
                        DT = "31-Mar-2000"
                    Else
                        DT = "31-Mar-2020"
                    End If
                    ExecuteSQL("Insert Into Capital1 (Code,Type,name2,name3,name4,Amt1,Amt2,sno,Date1,Date2) VALUES ('" & GlCode & "'," & "'L','" & Replace(BU, "'", "''") & "','" & Replace(OM, "'", "''") & "','" & Replace(IR, "'", "''") & "'," & "" & Val(II & "") & "," & "" & Val(II & "") & "," & "" & Val(CI) & "," & "'" & DT & "','" & DT & "')", dCompany)
                    CI += 1
                Next

            End If
        End If
    End Sub

End Class
