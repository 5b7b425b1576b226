Imports Newtonsoft.Json.Linq

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Sub TDSonSalaries()
        Dim BF_Schedule_TDS As JObject
        BF_Schedule_TDS = FITR.SelectToken("ScheduleTDS1")
        If Not BF_Schedule_TDS Is Nothing Then

            Dim BFScheduleTDS As JArray
            BFScheduleTDS = BF_Schedule_TDS.SelectToken("ScheduleTDS1")
            If Not BFScheduleTDS Is Nothing Then

                ExecuteSQL(GlDelString & " from misc_items where code = '" & Trim(GlCode) & "' and type = 'F16I'", dBalance)
                For Each itm In BFScheduleTDS

                    Dim IncChrgSal As String = itm.SelectToken("IncChrgSal")
                    Dim TotalTDSSal As String = itm.SelectToken("TotalTDSSal")
                    Dim DeductUnderChapVIA As String = itm.SelectToken("DeductUnderChapVIA")
                    Dim TaxPayIncluSurchEdnCes As String = itm.SelectToken("TaxPayIncluSurchEdnCes")
                    Dim TaxPayRefund As String = itm.SelectToken("TaxPayRefund")

                    Dim ERDetails As JObject = itm.SelectToken("EmployerOrDeductorOrCollectDetl")

                    Dim eTAN As String = ERDetails.SelectToken("TAN")
                    Dim ERName As String = ERDetails.SelectToken("EmployerOrDeductorOrCollecterName")

                    ExecuteSQL("Insert Into Misc_Items (Code,Type,Name1,Name2,Name3,Name4,Add1, Name6,Name7,Name8,Name9,Name10,Name11,amt2,amt3) " & _
                   "VALUES( '" & GlCode & "','F16I','" & Replace(Mid(ERName & "", 1, 50), "'", "''") & "','Address','City','State','Pin','" & _
                   Replace(eTAN, "'", "''") & "','" & Replace(IncChrgSal, "'", "''") & "','" & Replace(IncChrgSal, "'", "''") & "','" & Replace(DeductUnderChapVIA, "'", "''") & "','" & Val(IncChrgSal & "") - Val(DeductUnderChapVIA & "") & _
                   "','" & Replace(TaxPayIncluSurchEdnCes, "'", "''") & "'," & Val(TotalTDSSal & "") & "," & Val(TaxPayRefund & "") & ")", dBalance)
                Next

            End If
        End If
    End Sub

    Sub XMLHouse4()
        Dim BFScheduleHP1 As JObject
        Dim BFPropertyDetails As JArray
        Dim PC As Integer
        Dim tx As JALRIVIATable
        tx = New JALRIVIATable

        BFScheduleHP1 = FITR.SelectToken("ScheduleHP")
        If Not BFScheduleHP1 Is Nothing Then
            BFPropertyDetails = BFScheduleHP1.SelectToken("PropertyDetails")

            If Not BFPropertyDetails Is Nothing Then

                PC = 1
                For Each itm In BFPropertyDetails

                    Dim AddressDetailWithZipCode As JObject = itm.SelectToken("AddressDetailWithZipCode")

                    Dim AddrDetail As String = AddressDetailWithZipCode.SelectToken("AddrDetail")

                    Dim CityOrTownOrDistrict As String = AddressDetailWithZipCode.SelectToken("CityOrTownOrDistrict")
                    Dim StateCode As String = AddressDetailWithZipCode.SelectToken("StateCode")
                    Dim CountryCode As String = AddressDetailWithZipCode.SelectToken("CountryCode")
                    Dim PinCode As String = AddressDetailWithZipCode.SelectToken("PinCode")

                    Dim TenantDetails As JObject = itm.SelectToken("TenantDetails")
                    Dim PANofTenant, NameofTenant
                    Dim TenantSNo
                    If Not TenantDetails Is Nothing Then
                        TenantSNo = CStr(TenantDetails.SelectToken("TenantSNo"))
                        PANofTenant = CStr(TenantDetails.SelectToken("PANofTenant"))
                        NameofTenant = CStr(TenantDetails.SelectToken("NameofTenant"))
                    End If

                    Dim Rentdetails As JObject = itm.SelectToken("Rentdetails")

                    Dim AnualLetableValue, RentNotRealized, LocalTaxes, AnualValue, UnRealized, Intt1, PercntofNV, Deductions, Income
                    If Not Rentdetails Is Nothing Then
                        AnualLetableValue = CStr(Rentdetails.SelectToken("AnualLetableValue"))
                        RentNotRealized = CStr(Rentdetails.SelectToken("RentNotRealized"))
                        LocalTaxes = CStr(Rentdetails.SelectToken("LocalTaxes"))
                        AnualValue = CStr(Rentdetails.SelectToken("TotalunRealizedAndTax"))
                        UnRealized = CStr(Rentdetails.SelectToken("BalanceALV"))
                        PercntofNV = CStr(Rentdetails.SelectToken("ThirtyPercentofBalance"))
                        Intt1 = CStr(Rentdetails.SelectToken("IntOnBorwCap"))
                        Deductions = CStr(Rentdetails.SelectToken("TotalDeduct"))
                        Income = CStr(Rentdetails.SelectToken("IncomeOfHP"))
                    End If
                    Dim SName As String = ""

                    tx.OpenTable("Select * from StateCode where Code='" & Replace(Trim(StateCode), "'", "''") & "'", DiTax)
                    If tx.Rows.Count > 0 Then
                        SName = Trim(tx.Rows(0)!Nm)
                    End If

                    ExecuteSQL("Insert Into House (Code,Name,Add1,Add2,Add3,Pin,Ten_Name,Ten_Pan,MV,Gross,MT,NV,REP2,Intt1,Intt2,DED,Income" & _
                               ",Type,Sno,vacancy1,vacancy2,Area1) " & _
                               "VALUES ( '" & GlCode & "'," & "'HOUSE" & PC + 1 & "'," & "'" & Replace(AddrDetail, "'", "''") & "'," & "'" & Replace(CityOrTownOrDistrict, "'", "''") & "'," & "'" & Replace(SName, "'", "''") & _
                               "'," & "'" & Replace(PinCode, "'", "''") & "'," & "'" & Replace(NameofTenant, "'", "''") & "'," & "'" & Replace(PANofTenant, "'", "''") & "'," & "" & Val(AnualLetableValue) & "," & "" & Val(AnualLetableValue) & "," & "" & Val(LocalTaxes) & "," & "" & Val(UnRealized) _
                               & "," & "" & Val(PercntofNV) & "," & "" & Val(Intt1) & "," & "" & Val(Intt1) & "," & "" & Val(Deductions) & "," & "" & Val(Income) & _
                               "," & "'" & IIf(Val(AnualLetableValue) = 0, 1, 2) & "'," & "" & PC + 1 & ",0,0,'0')", dCompany)

                    If Val(Intt1) > 0 Then
                        ExecuteSQL("Insert Into House1 (Code,SNo,DOC,DOB,Type,amount) " & _
                                   "VALUES ( '" & GlCode & "'," & "" & PC + 1 & "," & "'" & FunACCDate2(GLYear) & "'," & "'" & FunACCDate2(GLYear) & "'," & _
                                   "" & "0," & "" & Val(Intt1) & ")", dCompany)
                    End If
                    PC = PC + 1
                Next

            End If
        End If
    End Sub
End Class
