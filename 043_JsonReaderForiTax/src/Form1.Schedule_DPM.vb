' Imports the depreciation schedules from the parsed return held in FITR into two tables: one row
' per asset block and rate in fassets (dBalance), and one summary row in business (dCompany). It
' first picks a serial number from business and then uses it for every row written in the call.
' The PlantMachinery rates are read from ScheduleDPM, and the Land, Building, FurnitureFittings,
' IntangibleAssets and Ships rates from ScheduleDOA. Each rate's DepreciationDetail is copied
' field by field into one fassets row, and its TotalDepreciation is added to a running total. At
' the end, that total becomes a business row, but only if no business row already existed for
' GlCode.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub Schedule_DPM()


        ' Two separate result holders: RSCount1 holds the lookup scoped to GlCode, and RSPM holds
        ' the fallback lookup across the whole business table.
        Dim RSPM As New JALRIVIATable
        Dim RSCount1 As New JALRIVIATable
        ' The serial number shared by every fassets row and by the business row written in this
        ' call. It starts at 1 and stays 1 when neither lookup below changes it.
        Dim VallavexSNO As Double = 1
        ' Set True only when a business row with a positive Sno already exists for GlCode. It then
        ' stops the final business insert, while the fassets rows still reuse that row's Sno.
        Dim DoUpdate As Boolean = False
        Dim ScheduleDPM As Newtonsoft.Json.Linq.JObject
        Dim ScheduleDOA As Newtonsoft.Json.Linq.JObject
        Dim PlantMachObj As Newtonsoft.Json.Linq.JObject
        Dim PlantMachrateObj As Newtonsoft.Json.Linq.JObject
        Dim Depreciation As Newtonsoft.Json.Linq.JObject
        Dim LandObj As Newtonsoft.Json.Linq.JObject
        Dim BuildingObj As Newtonsoft.Json.Linq.JObject
        Dim FurnitureObj As Newtonsoft.Json.Linq.JObject
        Dim IntangibleObj As Newtonsoft.Json.Linq.JObject
        Dim ShipsObj As Newtonsoft.Json.Linq.JObject
        Dim AssetRateObj As Newtonsoft.Json.Linq.JObject

        ' Each asset block reassigns this to its own list of rates. Every entry n is looked up as
        ' a child object named "Rate" followed by n, and a rate missing from the JSON is skipped.
        Dim RateArr As Integer()
        Dim RateStr As String
        Dim ELoop As Integer
        Dim WDVFirstDay As String
        Dim AdditionsGrThan180 As String
        Dim AdditionsLessThan180 As String
        Dim RealizationTotalPeriod As String
        Dim RealizationPeriodDuringYear As String
        Dim FullRateDeprAmt As String
        Dim HalfRateDeprAmt As String
        Dim DepreciationAtFullRate As String
        Dim DepreciationAtHalfRate As String
        Dim AddlnDeprOnGT180 As String
        Dim AddlnDeprOnLess180 As String
        Dim TotalDepreciation As String
        Dim DepnDisAllow As String
        Dim NetAggDepreciation As String
        Dim PropAggDepreciation As String
        Dim ExpTrfSaleAsset As String
        Dim CapGainUs50 As String
        Dim WDVLastDay As String
        Dim BlockName As String
        ' Sum of TotalDepreciation over every rate object found, in every block. It is only read
        ' by the final business insert.
        Dim AssetBlockTotal As Double


        ' Finds the highest Sno among Type=1 business rows for the current GlCode. GlCode is
        ' concatenated straight into the SQL text, inside single quotes.
        RSCount1.OpenTable("Select Max(Sno) as [MSno] from business where code='" & GlCode & "' and Type=1", dCompany)
        If RSCount1.Rows.Count > 0 Then
            ' Concatenating with "" before Val turns a null MSno into an empty string, so Val
            ' gives 0. A null or zero result therefore leaves VallavexSNO at 1 and DoUpdate False.
            If Val(RSCount1.Rows(0).Item("MSno") & "") > 0 Then
                VallavexSNO = Val(RSCount1.Rows(0).Item("MSno") & "")
                ' Reuses the existing Sno, so the fassets rows below attach to the business row
                ' already present for this code.
                DoUpdate = True
            End If
        Else
            ' Reached only when the scoped query returns no rows at all. In that case the highest
            ' Sno across the whole business table is used instead.
            RSPM.OpenTable("Select Max(Sno) as [MSno] from business", dCompany)
            If RSPM.Rows.Count > 0 Then
                If RSPM.Rows(0).Item("MSno") > 0 Then
                    ' One past the table-wide maximum. For example, a maximum of 41 gives a new
                    ' serial of 42 for this code.
                    VallavexSNO = Val(RSPM.Rows(0).Item("MSno") & "") + 1
                End If
            End If
        End If

        ' Starts the sum at zero before any block is read, so the total reflects only this call.
        AssetBlockTotal = 0

        ' Looks up the ScheduleDPM section of FITR. The result is assigned to a JObject, so the
        ' section has to be an object for this assignment to work.
        ScheduleDPM = FITR.SelectToken("ScheduleDPM")
        If ScheduleDPM Is Nothing Then
            ScheduleDPM = FITR.SelectToken("ScheduleDPM")

        End If

        ' Without ScheduleDPM, no PlantMachinery row is written, and processing goes on to
        ' ScheduleDOA.
        If Not ScheduleDPM Is Nothing Then

            ' PlantMachinery is the only block read from ScheduleDPM; every other block comes from
            ' ScheduleDOA.
            PlantMachObj = ScheduleDPM.SelectToken("PlantMachinery")
            If Not PlantMachObj Is Nothing Then
                ' Rates tried for plant and machinery, in this order, which is also the order the
                ' fassets rows are inserted.
                RateArr = New Integer() {100, 15, 30, 40, 45, 50, 60, 80}
                For ELoop = 0 To RateArr.Length - 1
                    ' For example, ELoop = 1 picks 15, so the child looked up is "Rate15". The
                    ' same text later appears in F_Name as "PlantMachinery - Rate15".
                    RateStr = "Rate" & RateArr(ELoop)
                    PlantMachrateObj = PlantMachObj.SelectToken(RateStr)
                    If Not PlantMachrateObj Is Nothing Then
                        ' All amounts for one rate come from its DepreciationDetail object. The
                        ' reads below assume that object is present.
                        Depreciation = PlantMachrateObj.SelectToken("DepreciationDetail")
                        ' Each token is converted to a String. A key missing from
                        ' DepreciationDetail yields Nothing, which Val later treats as 0, so an
                        ' absent amount is stored as 0.
                        WDVFirstDay = Depreciation.SelectToken("WDVFirstDay")
                        AdditionsGrThan180 = Depreciation.SelectToken("AdditionsGrThan180Days")
                        RealizationTotalPeriod = Depreciation.SelectToken("RealizationTotalPeriod")
                        FullRateDeprAmt = Depreciation.SelectToken("FullRateDeprAmt")
                        AdditionsLessThan180 = Depreciation.SelectToken("AdditionsLessThan180Days")
                        RealizationPeriodDuringYear = Depreciation.SelectToken("RealizationPeriodDuringYear")
                        HalfRateDeprAmt = Depreciation.SelectToken("HalfRateDeprAmt")
                        DepreciationAtFullRate = Depreciation.SelectToken("DepreciationAtFullRate")
                        DepreciationAtHalfRate = Depreciation.SelectToken("DepreciationAtHalfRate")
                        AddlnDeprOnGT180 = Depreciation.SelectToken("AddlnDeprOnGT180DayAdditions")
                        AddlnDeprOnLess180 = Depreciation.SelectToken("AddlnDeprOnLessThan180DayAdditions")
                        TotalDepreciation = Depreciation.SelectToken("TotalDepreciation")
                        DepnDisAllow = Depreciation.SelectToken("DepDisAllowUs38_2")
                        NetAggDepreciation = Depreciation.SelectToken("NetAggregateDepreciation")
                        PropAggDepreciation = Depreciation.SelectToken("ProportionateAggDepreciation")
                        ExpTrfSaleAsset = Depreciation.SelectToken("ExpdrOnTrforSaleAsset")
                        CapGainUs50 = Depreciation.SelectToken("CapGainUs50")
                        WDVLastDay = Depreciation.SelectToken("WDVLastDay")

                        ' Block label stored in U_Desc. F_Name, built from the JSON key and rate,
                        ' tells rates within one block apart.
                        BlockName = "Machinery & Plant"

                        ' Added before the WDV check below, so a rate whose row is skipped still
                        ' counts toward the business total.
                        AssetBlockTotal = AssetBlockTotal + Val(TotalDepreciation)

                        ' A row is written only if the opening or the closing written-down value
                        ' is positive. A rate with both values at zero or missing leaves no
                        ' fassets row.
                        If Val(WDVFirstDay) > 0 Or Val(WDVLastDay) > 0 Then
                            ' Columns in order: code, type 'P', serial, block, name, rate, opening
                            ' WDV, additions over and under 180 days, the two realization amounts
                            ' and their sum, full-rate and half-rate depreciation, the two
                            ' additional-depreciation amounts, total depreciation, and expenditure
                            ' on transfer. When CapGainUs50 is positive, the closing balance
                            ' becomes 0, F_Block becomes 1 and F_Date is filled; otherwise the
                            ' closing WDV, 0 and NULL are stored. For example, realizations of
                            ' 1000 and 250 put 1250 in F_Sales.
                            ExecuteSQL("Insert Into fassets (Code,Type,Sno,U_Desc,F_Name,F_DepRate,F_OpBal,F_Pur1,F_Pur2,F_Sales1,F_Sales2,F_Sales,F_Dep1,F_Dep2,F_Add1,F_Add2,F_Dep,F_Exps,F_CLBal,F_Block,F_Date) VALUES ( '" & GlCode _
                                            & "','" & "P" & "'," & "" & VallavexSNO & "" _
                                            & "," & "'" & BlockName & "'" & "," _
                                            & "'" & "PlantMachinery - " & RateStr & "'" _
                                            & "," & "" & RateArr(ELoop) & "" & "," _
                                            & "" & Val(WDVFirstDay) & "" & "," _
                                            & "" & Val(AdditionsGrThan180) & "" & "," _
                                            & "" & Val(AdditionsLessThan180) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) & "" & "," _
                                            & "" & Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) + Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(DepreciationAtFullRate) & "" & "," _
                                            & "" & Val(DepreciationAtHalfRate) & "" & "," _
                                            & "" & Val(AddlnDeprOnGT180) & "" & "," _
                                            & "" & Val(AddlnDeprOnLess180) & "" & "," _
                                            & "" & Val(TotalDepreciation) & "" & "," _
                                            & "" & Val(ExpTrfSaleAsset) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 0, Val(WDVLastDay)) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 1, 0) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, "'31-Mar-" & Mid(GLYear, 1, 4) & "'", "NULL") & ")", dBalance)

                        End If

                    End If


                Next
            End If
        End If


        ' Looks up the ScheduleDOA section, which holds every remaining asset block. Its absence
        ' skips all five of them.
        ScheduleDOA = FITR.SelectToken("ScheduleDOA")
        If ScheduleDOA Is Nothing Then
            ScheduleDOA = FITR.SelectToken("ScheduleDOA")

        End If


        ' Each block below is checked on its own, so any subset of Land, Building,
        ' FurnitureFittings, IntangibleAssets and Ships may be present.
        If Not ScheduleDOA Is Nothing Then

            ' Land rows go through the same read, sum and insert steps as plant and machinery.
            ' Only the block label and the name prefix differ.
            LandObj = ScheduleDOA.SelectToken("Land")
            If Not LandObj Is Nothing Then
                ' Land tries four rates, including 0. A "Rate0" object found in the JSON is stored
                ' with F_DepRate 0.
                RateArr = New Integer() {5, 10, 40, 0}
                For ELoop = 0 To RateArr.Length - 1
                    RateStr = "Rate" & RateArr(ELoop)
                    AssetRateObj = LandObj.SelectToken(RateStr)
                    If Not AssetRateObj Is Nothing Then
                        Depreciation = AssetRateObj.SelectToken("DepreciationDetail")
                        WDVFirstDay = Depreciation.SelectToken("WDVFirstDay")
                        AdditionsGrThan180 = Depreciation.SelectToken("AdditionsGrThan180Days")
                        RealizationTotalPeriod = Depreciation.SelectToken("RealizationTotalPeriod")
                        FullRateDeprAmt = Depreciation.SelectToken("FullRateDeprAmt")
                        AdditionsLessThan180 = Depreciation.SelectToken("AdditionsLessThan180Days")
                        RealizationPeriodDuringYear = Depreciation.SelectToken("RealizationPeriodDuringYear")
                        HalfRateDeprAmt = Depreciation.SelectToken("HalfRateDeprAmt")
                        DepreciationAtFullRate = Depreciation.SelectToken("DepreciationAtFullRate")
                        DepreciationAtHalfRate = Depreciation.SelectToken("DepreciationAtHalfRate")
                        AddlnDeprOnGT180 = Depreciation.SelectToken("AddlnDeprOnGT180DayAdditions")
                        AddlnDeprOnLess180 = Depreciation.SelectToken("AddlnDeprOnLessThan180DayAdditions")
                        TotalDepreciation = Depreciation.SelectToken("TotalDepreciation")
                        DepnDisAllow = Depreciation.SelectToken("DepDisAllowUs38_2")
                        NetAggDepreciation = Depreciation.SelectToken("NetAggregateDepreciation")
                        PropAggDepreciation = Depreciation.SelectToken("ProportionateAggDepreciation")
                        ExpTrfSaleAsset = Depreciation.SelectToken("ExpdrOnTrforSaleAsset")
                        CapGainUs50 = Depreciation.SelectToken("CapGainUs50")
                        WDVLastDay = Depreciation.SelectToken("WDVLastDay")

                        ' Land rows use the same U_Desc as Building rows. The two are told apart
                        ' only by the "Land - " or "Building - " prefix in F_Name.
                        BlockName = "Buildings"

                        AssetBlockTotal = AssetBlockTotal + Val(TotalDepreciation)

                        ' The same rule applies here: the row is inserted only if the opening or
                        ' the closing WDV is positive, although its TotalDepreciation has already
                        ' been added to the sum.
                        If Val(WDVFirstDay) > 0 Or Val(WDVLastDay) > 0 Then
                            ' The F_Date value takes the first four characters of GLYear after
                            ' "31-Mar-", so the year part of the date depends on how GLYear
                            ' begins.
                            ExecuteSQL("Insert Into fassets (Code,Type,Sno,U_Desc,F_Name,F_DepRate,F_OpBal,F_Pur1,F_Pur2,F_Sales1,F_Sales2,F_Sales,F_Dep1,F_Dep2,F_Add1,F_Add2,F_Dep,F_Exps,F_CLBal,F_Block,F_Date) VALUES ( '" & GlCode _
                                            & "','" & "P" & "'," & "" & VallavexSNO & "" _
                                            & "," & "'" & BlockName & "'" & "," _
                                            & "'" & "Land - " & RateStr & "'" _
                                            & "," & "" & RateArr(ELoop) & "" & "," _
                                            & "" & Val(WDVFirstDay) & "" & "," _
                                            & "" & Val(AdditionsGrThan180) & "" & "," _
                                            & "" & Val(AdditionsLessThan180) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) & "" & "," _
                                            & "" & Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) + Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(DepreciationAtFullRate) & "" & "," _
                                            & "" & Val(DepreciationAtHalfRate) & "" & "," _
                                            & "" & Val(AddlnDeprOnGT180) & "" & "," _
                                            & "" & Val(AddlnDeprOnLess180) & "" & "," _
                                            & "" & Val(TotalDepreciation) & "" & "," _
                                            & "" & Val(ExpTrfSaleAsset) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 0, Val(WDVLastDay)) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 1, 0) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, "'31-Mar-" & Mid(GLYear, 1, 4) & "'", "NULL") & ")", dBalance)

                        End If

                    End If


                Next
            End If

            ' Building rates are read from the Building object under ScheduleDOA, separately from
            ' Land.
            BuildingObj = ScheduleDOA.SelectToken("Building")
            If Not BuildingObj Is Nothing Then
                ' Building tries the same rates as Land except 0.
                RateArr = New Integer() {5, 10, 40}
                For ELoop = 0 To RateArr.Length - 1
                    RateStr = "Rate" & RateArr(ELoop)
                    AssetRateObj = BuildingObj.SelectToken(RateStr)
                    If Not AssetRateObj Is Nothing Then
                        Depreciation = AssetRateObj.SelectToken("DepreciationDetail")
                        WDVFirstDay = Depreciation.SelectToken("WDVFirstDay")
                        AdditionsGrThan180 = Depreciation.SelectToken("AdditionsGrThan180Days")
                        RealizationTotalPeriod = Depreciation.SelectToken("RealizationTotalPeriod")
                        FullRateDeprAmt = Depreciation.SelectToken("FullRateDeprAmt")
                        AdditionsLessThan180 = Depreciation.SelectToken("AdditionsLessThan180Days")
                        RealizationPeriodDuringYear = Depreciation.SelectToken("RealizationPeriodDuringYear")
                        HalfRateDeprAmt = Depreciation.SelectToken("HalfRateDeprAmt")
                        DepreciationAtFullRate = Depreciation.SelectToken("DepreciationAtFullRate")
                        DepreciationAtHalfRate = Depreciation.SelectToken("DepreciationAtHalfRate")
                        AddlnDeprOnGT180 = Depreciation.SelectToken("AddlnDeprOnGT180DayAdditions")
                        AddlnDeprOnLess180 = Depreciation.SelectToken("AddlnDeprOnLessThan180DayAdditions")
                        TotalDepreciation = Depreciation.SelectToken("TotalDepreciation")
                        DepnDisAllow = Depreciation.SelectToken("DepDisAllowUs38_2")
                        NetAggDepreciation = Depreciation.SelectToken("NetAggregateDepreciation")
                        PropAggDepreciation = Depreciation.SelectToken("ProportionateAggDepreciation")
                        ExpTrfSaleAsset = Depreciation.SelectToken("ExpdrOnTrforSaleAsset")
                        CapGainUs50 = Depreciation.SelectToken("CapGainUs50")
                        WDVLastDay = Depreciation.SelectToken("WDVLastDay")

                        BlockName = "Buildings"

                        AssetBlockTotal = AssetBlockTotal + Val(TotalDepreciation)

                        If Val(WDVFirstDay) > 0 Or Val(WDVLastDay) > 0 Then
                            ExecuteSQL("Insert Into fassets (Code,Type,Sno,U_Desc,F_Name,F_DepRate,F_OpBal,F_Pur1,F_Pur2,F_Sales1,F_Sales2,F_Sales,F_Dep1,F_Dep2,F_Add1,F_Add2,F_Dep,F_Exps,F_CLBal,F_Block,F_Date) VALUES ( '" & GlCode _
                                            & "','" & "P" & "'," & "" & VallavexSNO & "" _
                                            & "," & "'" & BlockName & "'" & "," _
                                            & "'" & "Building - " & RateStr & "'" _
                                            & "," & "" & RateArr(ELoop) & "" & "," _
                                            & "" & Val(WDVFirstDay) & "" & "," _
                                            & "" & Val(AdditionsGrThan180) & "" & "," _
                                            & "" & Val(AdditionsLessThan180) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) & "" & "," _
                                            & "" & Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) + Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(DepreciationAtFullRate) & "" & "," _
                                            & "" & Val(DepreciationAtHalfRate) & "" & "," _
                                            & "" & Val(AddlnDeprOnGT180) & "" & "," _
                                            & "" & Val(AddlnDeprOnLess180) & "" & "," _
                                            & "" & Val(TotalDepreciation) & "" & "," _
                                            & "" & Val(ExpTrfSaleAsset) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 0, Val(WDVLastDay)) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 1, 0) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, "'31-Mar-" & Mid(GLYear, 1, 4) & "'", "NULL") & ")", dBalance)

                        End If

                    End If


                Next
            End If

            ' FurnitureFittings has one rate. The loop is kept so every block follows the same
            ' steps.
            FurnitureObj = ScheduleDOA.SelectToken("FurnitureFittings")
            If Not FurnitureObj Is Nothing Then
                ' Only "Rate10" is looked up for furniture; any other rate key under
                ' FurnitureFittings is ignored.
                RateArr = New Integer() {10}
                For ELoop = 0 To RateArr.Length - 1
                    RateStr = "Rate" & RateArr(ELoop)
                    AssetRateObj = FurnitureObj.SelectToken(RateStr)
                    If Not AssetRateObj Is Nothing Then
                        Depreciation = AssetRateObj.SelectToken("DepreciationDetail")
                        WDVFirstDay = Depreciation.SelectToken("WDVFirstDay")
                        AdditionsGrThan180 = Depreciation.SelectToken("AdditionsGrThan180Days")
                        RealizationTotalPeriod = Depreciation.SelectToken("RealizationTotalPeriod")
                        FullRateDeprAmt = Depreciation.SelectToken("FullRateDeprAmt")
                        AdditionsLessThan180 = Depreciation.SelectToken("AdditionsLessThan180Days")
                        RealizationPeriodDuringYear = Depreciation.SelectToken("RealizationPeriodDuringYear")
                        HalfRateDeprAmt = Depreciation.SelectToken("HalfRateDeprAmt")
                        DepreciationAtFullRate = Depreciation.SelectToken("DepreciationAtFullRate")
                        DepreciationAtHalfRate = Depreciation.SelectToken("DepreciationAtHalfRate")
                        AddlnDeprOnGT180 = Depreciation.SelectToken("AddlnDeprOnGT180DayAdditions")
                        AddlnDeprOnLess180 = Depreciation.SelectToken("AddlnDeprOnLessThan180DayAdditions")
                        TotalDepreciation = Depreciation.SelectToken("TotalDepreciation")
                        DepnDisAllow = Depreciation.SelectToken("DepDisAllowUs38_2")
                        NetAggDepreciation = Depreciation.SelectToken("NetAggregateDepreciation")
                        PropAggDepreciation = Depreciation.SelectToken("ProportionateAggDepreciation")
                        ExpTrfSaleAsset = Depreciation.SelectToken("ExpdrOnTrforSaleAsset")
                        CapGainUs50 = Depreciation.SelectToken("CapGainUs50")
                        WDVLastDay = Depreciation.SelectToken("WDVLastDay")

                        ' Block label for furniture rows. The name prefix "FurnitureFittings - "
                        ' comes from the JSON key rather than from this label.
                        BlockName = "Furniture & Fittings"

                        AssetBlockTotal = AssetBlockTotal + Val(TotalDepreciation)

                        If Val(WDVFirstDay) > 0 Or Val(WDVLastDay) > 0 Then
                            ExecuteSQL("Insert Into fassets (Code,Type,Sno,U_Desc,F_Name,F_DepRate,F_OpBal,F_Pur1,F_Pur2,F_Sales1,F_Sales2,F_Sales,F_Dep1,F_Dep2,F_Add1,F_Add2,F_Dep,F_Exps,F_CLBal,F_Block,F_Date) VALUES ( '" & GlCode _
                                            & "','" & "P" & "'," & "" & VallavexSNO & "" _
                                            & "," & "'" & BlockName & "'" & "," _
                                            & "'" & "FurnitureFittings - " & RateStr & "'" _
                                            & "," & "" & RateArr(ELoop) & "" & "," _
                                            & "" & Val(WDVFirstDay) & "" & "," _
                                            & "" & Val(AdditionsGrThan180) & "" & "," _
                                            & "" & Val(AdditionsLessThan180) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) & "" & "," _
                                            & "" & Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) + Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(DepreciationAtFullRate) & "" & "," _
                                            & "" & Val(DepreciationAtHalfRate) & "" & "," _
                                            & "" & Val(AddlnDeprOnGT180) & "" & "," _
                                            & "" & Val(AddlnDeprOnLess180) & "" & "," _
                                            & "" & Val(TotalDepreciation) & "" & "," _
                                            & "" & Val(ExpTrfSaleAsset) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 0, Val(WDVLastDay)) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 1, 0) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, "'31-Mar-" & Mid(GLYear, 1, 4) & "'", "NULL") & ")", dBalance)

                        End If

                    End If


                Next
            End If

            ' IntangibleAssets is read with a single rate, following the same field mapping as the
            ' other blocks.
            IntangibleObj = ScheduleDOA.SelectToken("IntangibleAssets")
            If Not IntangibleObj Is Nothing Then
                ' Only "Rate25" is looked up for intangible assets.
                RateArr = New Integer() {25}
                For ELoop = 0 To RateArr.Length - 1
                    RateStr = "Rate" & RateArr(ELoop)
                    AssetRateObj = IntangibleObj.SelectToken(RateStr)
                    If Not AssetRateObj Is Nothing Then
                        Depreciation = AssetRateObj.SelectToken("DepreciationDetail")
                        WDVFirstDay = Depreciation.SelectToken("WDVFirstDay")
                        AdditionsGrThan180 = Depreciation.SelectToken("AdditionsGrThan180Days")
                        RealizationTotalPeriod = Depreciation.SelectToken("RealizationTotalPeriod")
                        FullRateDeprAmt = Depreciation.SelectToken("FullRateDeprAmt")
                        AdditionsLessThan180 = Depreciation.SelectToken("AdditionsLessThan180Days")
                        RealizationPeriodDuringYear = Depreciation.SelectToken("RealizationPeriodDuringYear")
                        HalfRateDeprAmt = Depreciation.SelectToken("HalfRateDeprAmt")
                        DepreciationAtFullRate = Depreciation.SelectToken("DepreciationAtFullRate")
                        DepreciationAtHalfRate = Depreciation.SelectToken("DepreciationAtHalfRate")
                        AddlnDeprOnGT180 = Depreciation.SelectToken("AddlnDeprOnGT180DayAdditions")
                        AddlnDeprOnLess180 = Depreciation.SelectToken("AddlnDeprOnLessThan180DayAdditions")
                        TotalDepreciation = Depreciation.SelectToken("TotalDepreciation")
                        DepnDisAllow = Depreciation.SelectToken("DepDisAllowUs38_2")
                        NetAggDepreciation = Depreciation.SelectToken("NetAggregateDepreciation")
                        PropAggDepreciation = Depreciation.SelectToken("ProportionateAggDepreciation")
                        ExpTrfSaleAsset = Depreciation.SelectToken("ExpdrOnTrforSaleAsset")
                        CapGainUs50 = Depreciation.SelectToken("CapGainUs50")
                        WDVLastDay = Depreciation.SelectToken("WDVLastDay")

                        ' Block label for intangible rows, stored in U_Desc beside the name
                        ' "IntangibleAssets - Rate25".
                        BlockName = "Intangible Assets"

                        AssetBlockTotal = AssetBlockTotal + Val(TotalDepreciation)

                        If Val(WDVFirstDay) > 0 Or Val(WDVLastDay) > 0 Then
                            ExecuteSQL("Insert Into fassets (Code,Type,Sno,U_Desc,F_Name,F_DepRate,F_OpBal,F_Pur1,F_Pur2,F_Sales1,F_Sales2,F_Sales,F_Dep1,F_Dep2,F_Add1,F_Add2,F_Dep,F_Exps,F_CLBal,F_Block,F_Date) VALUES ( '" & GlCode _
                                            & "','" & "P" & "'," & "" & VallavexSNO & "" _
                                            & "," & "'" & BlockName & "'" & "," _
                                            & "'" & "IntangibleAssets - " & RateStr & "'" _
                                            & "," & "" & RateArr(ELoop) & "" & "," _
                                            & "" & Val(WDVFirstDay) & "" & "," _
                                            & "" & Val(AdditionsGrThan180) & "" & "," _
                                            & "" & Val(AdditionsLessThan180) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) & "" & "," _
                                            & "" & Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) + Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(DepreciationAtFullRate) & "" & "," _
                                            & "" & Val(DepreciationAtHalfRate) & "" & "," _
                                            & "" & Val(AddlnDeprOnGT180) & "" & "," _
                                            & "" & Val(AddlnDeprOnLess180) & "" & "," _
                                            & "" & Val(TotalDepreciation) & "" & "," _
                                            & "" & Val(ExpTrfSaleAsset) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 0, Val(WDVLastDay)) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 1, 0) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, "'31-Mar-" & Mid(GLYear, 1, 4) & "'", "NULL") & ")", dBalance)

                        End If

                    End If


                Next
            End If

            ' Ships is the last block read from ScheduleDOA.
            ShipsObj = ScheduleDOA.SelectToken("Ships")
            If Not ShipsObj Is Nothing Then
                ' Only "Rate20" is looked up for ships.
                RateArr = New Integer() {20}
                For ELoop = 0 To RateArr.Length - 1
                    RateStr = "Rate" & RateArr(ELoop)
                    AssetRateObj = ShipsObj.SelectToken(RateStr)
                    If Not AssetRateObj Is Nothing Then
                        Depreciation = AssetRateObj.SelectToken("DepreciationDetail")
                        WDVFirstDay = Depreciation.SelectToken("WDVFirstDay")
                        AdditionsGrThan180 = Depreciation.SelectToken("AdditionsGrThan180Days")
                        RealizationTotalPeriod = Depreciation.SelectToken("RealizationTotalPeriod")
                        FullRateDeprAmt = Depreciation.SelectToken("FullRateDeprAmt")
                        AdditionsLessThan180 = Depreciation.SelectToken("AdditionsLessThan180Days")
                        RealizationPeriodDuringYear = Depreciation.SelectToken("RealizationPeriodDuringYear")
                        HalfRateDeprAmt = Depreciation.SelectToken("HalfRateDeprAmt")
                        DepreciationAtFullRate = Depreciation.SelectToken("DepreciationAtFullRate")
                        DepreciationAtHalfRate = Depreciation.SelectToken("DepreciationAtHalfRate")
                        AddlnDeprOnGT180 = Depreciation.SelectToken("AddlnDeprOnGT180DayAdditions")
                        AddlnDeprOnLess180 = Depreciation.SelectToken("AddlnDeprOnLessThan180DayAdditions")
                        TotalDepreciation = Depreciation.SelectToken("TotalDepreciation")
                        DepnDisAllow = Depreciation.SelectToken("DepDisAllowUs38_2")
                        NetAggDepreciation = Depreciation.SelectToken("NetAggregateDepreciation")
                        PropAggDepreciation = Depreciation.SelectToken("ProportionateAggDepreciation")
                        ExpTrfSaleAsset = Depreciation.SelectToken("ExpdrOnTrforSaleAsset")
                        CapGainUs50 = Depreciation.SelectToken("CapGainUs50")
                        WDVLastDay = Depreciation.SelectToken("WDVLastDay")

                        BlockName = "Ships"

                        ' Last addition to the total. After this, AssetBlockTotal covers every
                        ' rate object found in both schedules.
                        AssetBlockTotal = AssetBlockTotal + Val(TotalDepreciation)

                        If Val(WDVFirstDay) > 0 Or Val(WDVLastDay) > 0 Then
                            ExecuteSQL("Insert Into fassets (Code,Type,Sno,U_Desc,F_Name,F_DepRate,F_OpBal,F_Pur1,F_Pur2,F_Sales1,F_Sales2,F_Sales,F_Dep1,F_Dep2,F_Add1,F_Add2,F_Dep,F_Exps,F_CLBal,F_Block,F_Date) VALUES ( '" & GlCode _
                                            & "','" & "P" & "'," & "" & VallavexSNO & "" _
                                            & "," & "'" & BlockName & "'" & "," _
                                            & "'" & "Ships - " & RateStr & "'" _
                                            & "," & "" & RateArr(ELoop) & "" & "," _
                                            & "" & Val(WDVFirstDay) & "" & "," _
                                            & "" & Val(AdditionsGrThan180) & "" & "," _
                                            & "" & Val(AdditionsLessThan180) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) & "" & "," _
                                            & "" & Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(RealizationTotalPeriod) + Val(RealizationPeriodDuringYear) & "" & "," _
                                            & "" & Val(DepreciationAtFullRate) & "" & "," _
                                            & "" & Val(DepreciationAtHalfRate) & "" & "," _
                                            & "" & Val(AddlnDeprOnGT180) & "" & "," _
                                            & "" & Val(AddlnDeprOnLess180) & "" & "," _
                                            & "" & Val(TotalDepreciation) & "" & "," _
                                            & "" & Val(ExpTrfSaleAsset) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 0, Val(WDVLastDay)) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, 1, 0) & "" & "," _
                                            & "" & IIf(CapGainUs50 > 0, "'31-Mar-" & Mid(GLYear, 1, 4) & "'", "NULL") & ")", dBalance)

                        End If

                    End If


                Next
            End If


        End If


        ' The business row is written only when no existing row was found for GlCode and the
        ' summed depreciation is not zero. For example, if every TotalDepreciation is missing, the
        ' sum stays 0 and nothing is inserted.
        If DoUpdate = False And AssetBlockTotal <> 0 Then


            ' Writes a Type 1 row with the shared serial, a fixed profit-and-loss caption, PNL and
            ' Dep1 set to 0, the total in Dep2 and its negation in Net. For example, a total of
            ' 12500 stores Dep2 = 12500 and Net = -12500.
            ExecuteSQL("Insert Into business (Code,Type,Sno,Name1,PNL,Dep1,Dep2,Net) VALUES ( '" & GlCode _
                                            & "','" & "1" & "'," & "" & VallavexSNO & "," & "'" & "Net Profit/Loss as per Profit & Loss Account" _
                                            & "',0" & "," & "0," _
                                             & "" & Val(AssetBlockTotal) & "," _
                                             & "" & Val(AssetBlockTotal) * -1 & ")", dCompany)

        End If


    End Sub


End Class
