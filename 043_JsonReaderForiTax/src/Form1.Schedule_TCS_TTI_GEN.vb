Imports JsonReaderFor_iTax
Imports Newtonsoft.Json.Linq

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Sub Schedule_TCS()
        Dim GEN As JObject = FITR.SelectToken("ScheduleTCS")
        If GEN IsNot Nothing Then
            Dim Details = CType(GEN.SelectToken("TCSDetails"), JArray)
            If Details IsNot Nothing Then
                Dim i As Integer = 1
                For Each His In Details
                    Dim Y_TDS = CType(His.SelectToken("TotalTCS"), String)
                    Dim Claimed = CType(His.SelectToken("AmtTCSClaimedThisYear"), String)
                    Dim Tan = CType(His.SelectToken("EmployerOrDeductorOrCollectDetl"), JObject)
                    Dim TAN_NO = CType(Tan.SelectToken("TAN"), String)
                    Dim Nme = CType(Tan.SelectToken("EmployerOrDeductorOrCollecterName"), String)
                    ExecuteSQL("Insert Into Misc_Items(Code,Type,Name1,Amt1,Sno,Date1,TDS,Cess,Na3) Values ('" & GlCode & "','27D','" & Replace(Nme, "'", "''") & "'," & Val(Y_TDS & "") & "," & i & ",'31-Mar-" & Mid(GLYear, 1, 4) & "'," & Val(Y_TDS & "") & "," & Val(Claimed & "") & ",'" & Replace(TAN_NO, "'", "''") & "')", dCompany)
                    i += 1
                Next
            End If
        End If
    End Sub


    Sub Schedule_PartB_TTI()
        Dim GEN As JObject = FITR.SelectToken("PartB_TTI")
        If GEN IsNot Nothing Then
            Dim Details = CType(GEN.SelectToken("ComputationOfTaxLiability"), JObject)
            If Details IsNot Nothing Then
                Dim Int_Ch = CType(Details.SelectToken("IntrstPay"), JObject)
                If Int_Ch IsNot Nothing Then
                    Dim A_234 = CType(Int_Ch.SelectToken("IntrstPayUs234A"), String)
                    Dim B_234 = CType(Int_Ch.SelectToken("IntrstPayUs234B"), String)
                    Dim C_234 = CType(Int_Ch.SelectToken("IntrstPayUs234C"), String)
                    Dim FEE_234 = CType(Int_Ch.SelectToken("LateFilingFee234F"), String)
                    ExecuteSQL("Insert Into Misc_Items(Code,Type,Amt1) Values ('" & GlCode & "','234A'," & Val(A_234 & "") & ")", dCompany)
                    ExecuteSQL("Insert Into Misc_Items(Code,Type,Amt1) Values ('" & GlCode & "','234B'," & Val(B_234 & "") & ")", dCompany)
                    ExecuteSQL("Insert Into Misc_Items(Code,Type,Amt1) Values ('" & GlCode & "','234C'," & Val(C_234 & "") & ")", dCompany)
                    ExecuteSQL("Insert Into MdaGeneral (Code,Type,amt1) VALUES ( '" & GlCode & "','L_FEE'," & Val(FEE_234 & "") & ")", dBalance)
                End If
            End If
        End If
    End Sub

    Sub Schedule_PPartA_GEN1_SeventhProviso()
        Dim GEN As JObject = FITR.SelectToken("PartA_GEN1")
        If GEN IsNot Nothing Then
            Dim DTL = CType(GEN.SelectToken("FilingStatus"), JObject)
            If DTL IsNot Nothing Then
                Dim DTL1 = CType(DTL.SelectToken("CompDirectorPrvYr"), JObject)
                If DTL1 IsNot Nothing Then
                    Dim BrDTLs_DIRPrYr = CType(DTL1.SelectToken("CompDirectorPrvYrDtls"), JArray)
                    If BrDTLs_DIRPrYr IsNot Nothing Then
                        For Each His In BrDTLs_DIRPrYr
                            Dim CompName As String = CType(His.SelectToken("NameOfCompany"), String)
                            Dim CompanyTYpe As String = CType(His.SelectToken("CompanyType"), String)
                            Dim PAN As String = CType(His.SelectToken("PAN"), String)
                            Dim SharesTYpe As String = CType(His.SelectToken("SharesTypes"), String)
                            Dim DIN As String = CType(His.SelectToken("DIN"), String)
                            ExecuteSQL("Insert Into Misc_Items (Code,Type,linking,Name4,Name1,Name2,Name3) VALUES ( " & "'" & GlCode & "'," & "'DIR_PRYR'," & "'" & Replace(CompName, "'", "''") & "'," & "'" & Replace(CompanyTYpe, "'", "''") & "'," & "'" & Replace(PAN, "'", "''") & "'," & "'" & IIf(SharesTYpe = "U", "Unlisted", "Listed") & "'," & "'" & Replace(DIN, "'", "''") & "')", dCompany)
                        Next
                    End If
                End If

                Dim BRDtL As JObject = CType(DTL.SelectToken("HeldUnlistedEqShrPrYr"), JObject)
                If BRDtL IsNot Nothing Then
                    Dim BrDTLs = CType(BRDtL.SelectToken("HeldUnlistedEqShrPrYrDtls"), JArray)
                    If BrDTLs IsNot Nothing Then
                        For Each His In BrDTLs
                            Dim cMPname As String = CType(His.SelectToken("NameOfCompany"), String)
                            Dim CompanyTYpe As String = CType(His.SelectToken("CompanyType"), String)
                            Dim PAN As String = CType(His.SelectToken("PAN"), String)
                            Dim OpngBalNumberOfShares As String = CType(His.SelectToken("OpngBalNumberOfShares"), String)
                            Dim OpngBalCostOfAcquisition As String = CType(His.SelectToken("OpngBalCostOfAcquisition"), String)
                            Dim ShrAcqDurYrNumberOfShares As String = CType(His.SelectToken("ShrAcqDurYrNumberOfShares"), String)
                            Dim DateOfSubscrPurchase As String = CType(His.SelectToken("DateOfSubscrPurchase"), String)
                            Dim FaceValuePerShare As String = CType(His.SelectToken("FaceValuePerShare"), String)
                            Dim IssuePricePerShare As String = CType(His.SelectToken("IssuePricePerShare"), String)
                            Dim PurchasePricePerShare As String = CType(His.SelectToken("PurchasePricePerShare"), String)
                            Dim ShrTrnfNumberOfShares As String = CType(His.SelectToken("ShrTrnfNumberOfShares"), String)
                            Dim ShrTrnfSaleConsideration As String = CType(His.SelectToken("ShrTrnfSaleConsideration"), String)
                            Dim ClsngBalNumberOfShares As String = CType(His.SelectToken("ClsngBalNumberOfShares"), String)
                            Dim ClsngBalCostOfAcquisition As String = CType(His.SelectToken("ClsngBalCostOfAcquisition"), String)
                            If DateOfSubscrPurchase <> "" Then DateOfSubscrPurchase = Mid(DateOfSubscrPurchase, 9, 2) & "-" & Monthname(Mid(DateOfSubscrPurchase, 6, 2)) & "-" & Mid(DateOfSubscrPurchase, 1, 4)
                            ExecuteSQL("Insert Into Misc_Items (Code,Type,Name1,Name2,Add1,Amt1,Amt2,Am3,Date1,Am4,TDS,Sur,CESS,Intt,Penal,Sno) VALUES ( " & "'" & GlCode & "'," & "'UnLstEshPY'," & "'" & Replace(cMPname, "'", "''") & "'," & "'" & Replace(PAN, "'", "''") & "'," & "'" & Replace(CompanyTYpe, "'", "''") & "'," &
                                       "" & Val(OpngBalNumberOfShares) & "," & "" & Val(OpngBalCostOfAcquisition) & "," &
                                       "" & Val(ShrAcqDurYrNumberOfShares) & "," & IIf(DateOfSubscrPurchase <> "", "'" & Replace(DateOfSubscrPurchase, "'", "''") & "'", "NULL") & "," & "" & Val(FaceValuePerShare) & "," & "" & Val(IssuePricePerShare) & "," & "" & Val(PurchasePricePerShare) & "," & "" & Val(ShrTrnfNumberOfShares) & "," & "" & Val(ShrTrnfSaleConsideration) & "," & "" & Val(ClsngBalNumberOfShares) & "," & "" & Val(ClsngBalCostOfAcquisition) & ")", dCompany)
                        Next
                    End If
                End If

                Dim Proviso_1391_i As String = CType(DTL.SelectToken("SeventhProvisio139"), String)
                ExecuteSQL("Insert Into Misc_Items(Code,Type,Name1) Values ('" & GlCode & "','R139_1_M'," & "'" & IIf(Proviso_1391_i = "Y", "Yes", "No") & "" & "')", dCompany)

                Dim AmtSeventhProvisio139_i As String = CType(DTL.SelectToken("DepAmtAggAmtExcd1CrPrYrFlg"), String)
                Dim AmtSeventhProvisio139i As String = CType(DTL.SelectToken("AmtSeventhProvisio139i"), String)
                ExecuteSQL("Insert Into Misc_Items(Code,Type,Name1,Amt1) Values ('" & GlCode & "','R139_1_M_1'," & "'" & IIf(AmtSeventhProvisio139_i = "Y", "Yes", "No") & "" & "'," & Val(AmtSeventhProvisio139i & "") & ")", dCompany)

                Dim AmtSeventhProvisio139_ii As String = CType(DTL.SelectToken("IncrExpAggAmt2LkTrvFrgnCntryFlg"), String)
                Dim AmtSeventhProvisio139ii As String = CType(DTL.SelectToken("AmtSeventhProvisio139ii"), String)
                ExecuteSQL("Insert Into Misc_Items(Code,Type,Name1,Amt1) Values ('" & GlCode & "','R139_1_M_2'," & "'" & IIf(AmtSeventhProvisio139_ii = "Y", "Yes", "No") & "" & "'," & Val(AmtSeventhProvisio139ii & "") & ")", dCompany)

                Dim AmtSeventhProvisio139_iii As String = CType(DTL.SelectToken("IncrExpAggAmt1LkElctrctyPrYrFlg"), String)
                Dim AmtSeventhProvisio139iii As String = CType(DTL.SelectToken("AmtSeventhProvisio139iii"), String)
                ExecuteSQL("Insert Into Misc_Items(Code,Type,Name1,Amt1) Values ('" & GlCode & "','R139_1_M_3'," & "'" & IIf(AmtSeventhProvisio139_iii = "Y", "Yes", "No") & "" & "'," & Val(AmtSeventhProvisio139iii & "") & ")", dCompany)
            End If
        End If
    End Sub

    Sub Schedule_PartA_GEN2_CashReceipt44AB()
        Dim GEN As JObject = FITR.SelectToken("PartA_GEN2")
        If GEN IsNot Nothing Then
            Dim DTL = CType(GEN.SelectToken("AuditInfo"), JObject)
            If DTL IsNot Nothing Then
                Dim ExcdOneCrFlag As String = CType(DTL.SelectToken("TotalSalesExcOneCr"), String)
                Dim AgrOFAllAmtsRcvd As String = CType(DTL.SelectToken("AgrOFAllAmtsRcvd"), String)
                Dim AgrOFAllPayMade As String = CType(DTL.SelectToken("AgrOFAllPayMade"), String)

                If (ExcdOneCrFlag & "") = "Y" Or (ExcdOneCrFlag & "") = "N" Then
                    ExecuteSQL("Insert Into Misc_Items(Code,Type,Name1,Name2,Name3) Values ('" & GlCode & "','R44AB_1_M'," & "'" & IIf(ExcdOneCrFlag = "Y", "Yes", "No") & "" & "','" & IIf(AgrOFAllAmtsRcvd = "Y", "Yes", "No") & "" & "','" & IIf(AgrOFAllPayMade = "Y", "Yes", "No") & "" & "')", dCompany)
                ElseIf (ExcdOneCrFlag & "") = "M" Then
                    ExecuteSQL("Insert Into Misc_Items(Code,Type,Name1,Name2,Name3) Values ('" & GlCode & "','R44AB_1_M_1','2','N','N')", dCompany)
                End If
            End If
        End If
    End Sub
End Class
