''' <summary>
''' Declares plain data classes made only of fields with no methods, so their values are set and
''' read entirely by other code. JsonItaxData is the root: it links personal data, an array of bank
''' account groups, verification details and a nested group of prior-year schedules. Each class that
''' holds a class-typed field creates the next level of nesting, and each array field stands for a
''' list of repeated entries. Many classes here declare no fields at all, so an instance of one of
''' them carries no values.
''' </summary>
Public Class JsonItaxData
    Public partAGEN2 As String
    Public personalInfo As PersData
    ''' <summary>
    ''' Each BankAccDetails holds its own AddBankDetails array, so account entries sit two array
    ''' levels below the root.
    ''' </summary>
    Public bankAccountDtls As BankAccDetails()
    Public verification As verification
    Public lastFiledZALVERIX As LstFilZALVERIXDet

End Class

Public Class LstFilZALVERIXDet
    ''' <summary>
    ''' This flag is a String rather than a Boolean and is separate from the compDirectorPrvYr
    ''' object below, so any text is accepted and nothing makes the two agree.
    ''' </summary>
    Public compDirectorPrvYrFlg As String
    Public compDirectorPrvYr As compDirectorPrvYr
    Public heldUnlistedEqShrPrYr As heldUnlistedEqShrPrYr
    Public natOfBus As natOfBus
    Public scheduleIF As scheduleIF
End Class

Public Class scheduleIF
    Public partnerFirmDetails As partnerFirmDetails()
End Class
Public Class partnerFirmDetails
    ''' <summary>
    ''' Both the amount and the percent are Double, while partnerFirmDetDetails types profitShareAmt
    ''' as Integer, so only this class can keep a fractional amount.
    ''' </summary>
    Public profitShareAmt As Double
    Public isLiableToAudit As String
    Public sec92EFirmFlag As String
    Public firmName As String
    Public profitSharePercent As Double
    Public firmPAN As String

End Class
Public Class natOfBus44AE
End Class
Public Class natOfBus44AD
    ''' <summary>
    ''' The field has the same name as its element type; the parentheses after the name make it an
    ''' array, just like NatureOfBusiness44AD().
    ''' </summary>
    Public NatureOfBusiness44AD() As NatureOfBusiness44AD
End Class
Public Class NatureOfBusiness44AD
    Public TradeName1 As String
    Public Code As String

End Class

Public Class natOfBus
    Public NatureOfBusiness() As NatureOfBusiness
End Class
''' <summary>
''' Same shape as NatureOfBusiness44AD, but it is a separate type, so instances of one cannot be
''' assigned where the other is expected.
''' </summary>
Public Class NatureOfBusiness
    Public TradeName1 As String
    Public Code As String
End Class

Public Class heldUnlistedEqShrPrYr
    Public heldUnlistedEqShrPrYrDtls As heldUnlistedEqShrPrYrDtls()
End Class
Public Class heldUnlistedEqShrPrYrDtls
    ''' <summary>
    ''' The share count is held as a Double, so fractional counts are allowed.
    ''' </summary>
    Public opngBalNumberOfShares As Double
    Public companyType As String
    Public opngBalCostOfAcquisition As Double
    Public nameOfCompany As String
    Public pan As String

End Class
Public Class compDirectorPrvYr
    Public compDirectorPrvYrDtls As compDirectorPrvYrDtls()
End Class
Public Class compDirectorPrvYrDtls
    Public sharesTypes As String
    Public companyType As String
    Public nameOfCompany As String
    Public din As String
    Public pan As String

End Class

Public Class scheduleDOADetail
    Public ships As shipsDetails()
    Public intangibleAssets As intangibleAssetsDetails()
    ''' <summary>
    ''' Land refers to DepreciationDetailDetails directly, while ships and intangibleAssets reach it
    ''' through a rate-level wrapper class.
    ''' </summary>
    Public land As DepreciationDetailDetails()

End Class

Public Class intangibleAssetsDetails
    Public Rate25 As Rate25Details()

End Class
Public Class Rate25Details
    Public DepreciationDetail As DepreciationDetailDetails()

End Class
''' <summary>
''' Declares no fields, so every depreciation array in this file can only record how many entries it
''' has.
''' </summary>
Public Class DepreciationDetailDetails

End Class

Public Class shipsDetails
    Public Rate20 As Rate20Details()
End Class

Public Class Rate20Details
    Public DepreciationDetail As DepreciationDetailDetails()

End Class

Public Class AuditInfoDetail
    Public LiableSec44AAflg As String
    Public AuditReportDetails As AuditReportDetailsDet()

End Class
Public Class AuditReportDetailsDet

End Class

Public Class addtnlBankDetails
    ''' <summary>
    ''' Both fields are Private, unlike every other field in this file, so no code outside this
    ''' class can set or read them.
    ''' </summary>
    Private addtnlBankDetails() As addtnlBankDetailsDet
    Private bankDtlsFlag As String

End Class
''' <summary>
''' Has the same four String fields as AddBankDetails, but the two types are distinct and cannot be
''' swapped.
''' </summary>
Public Class addtnlBankDetailsDet
    Public useForRefund As String
    Public bankAccountNo As String
    Public bankName As String
    Public ifsccode As String

End Class

Public Class scheduleFADetails
    ''' <summary>
    ''' Every element type used in this class declares no fields, so each array can only record a
    ''' count of entries.
    ''' </summary>
    Public detailsImmovableProperty As detailsImmovablePropertyDetails()
    Public detailsForiegnBank As detailsForiegnBankDetails()
    Public detailsOfTrustOutIndiaTrustee As detailsOfTrustOutIndiaTrusteeDetails()
    Public detailsFinancialInterest As detailsFinancialInterestDetails()
    Public detailsOfAccntsHvngSigningAuth As detailsOfAccntsHvngSigningAuthDetails()
    Public dtlsForeignCashValueInsurance As dtlsForeignCashValueInsuranceDetails()
    Public detailsOfOthSourcesIncOutsideIndia As detailsOfOthSourcesIncOutsideIndiaDetails()
    Public dtlsForeignCustodialAcc As dtlsForeignCustodialAccDetails()
    Public dtlsForeignEquityDebtInterest As dtlsForeignEquityDebtInterestDetails()
    Public detailsOthAssets As detailsOthAssetsDetails()
End Class

Public Class detailsOthAssetsDetails

End Class
Public Class dtlsForeignEquityDebtInterestDetails

End Class
Public Class dtlsForeignCustodialAccDetails

End Class
Public Class detailsOfOthSourcesIncOutsideIndiaDetails

End Class
Public Class dtlsForeignCashValueInsuranceDetails

End Class
Public Class detailsOfAccntsHvngSigningAuthDetails

End Class
Public Class detailsFinancialInterestDetails

End Class
Public Class detailsOfTrustOutIndiaTrusteeDetails

End Class
Public Class detailsForiegnBankDetails

End Class

Public Class detailsImmovablePropertyDetails

End Class

Public Class propertyDetails

End Class

Public Class natOfBus44ADADetails

End Class

Public Class scheduleAMTCDtls
    Public assYr As String
    ''' <summary>
    ''' Credit amounts are Integer, so only whole numbers up to 2,147,483,647 fit.
    ''' </summary>
    Public amtCreditSetOfEy As Integer
    Public amtCreditFwd As Integer

End Class

Public Class partnerFirmDetDetails
    Public profitShareAmt As Integer

End Class
Public Class foreignBankDetDetails

End Class

Public Class jurisdictionResPrevYrDtls
End Class

Public Class schCFLDetails
    Public CarryFwdLossDetail As CFLDetails()
End Class
Public Class CFLDetails
    Public AssessmentYear As String
    ''' <summary>
    ''' The filing date stays a String and is never parsed or checked here.
    ''' </summary>
    Public DateOfFiling As String
End Class
Public Class BankAccDetails
    Public addtnlBankDetails As AddBankDetails()
End Class

Public Class AddBankDetails
    Public useForRefund As String
    Public bankAccountNo As String
    Public bankName As String
    Public ifsccode As String
End Class
Public Class verification
    Public declaration As declaration
    Public capacity As String

End Class
Public Class declaration
    Public fatherName As String
    Public assesseeVerPAN As String
    Public assesseeVerName As String

End Class

Public Class form26asDetail
    Public tdsOnOthThanSals As String
    Public scheduleOS As String
    Public persumptiveInc44ADA As String

End Class

Public Class PersData
    Public fatherName As String
    Public orgFirmInfo As OrgFInfoDetail
    Public address As AddDetail
    Public assesseeName As AssDetail
    Public portugeseCC5A As String
    ''' <summary>
    ''' The verifier name, capacity and PAN also appear in verification and declaration, where the
    ''' PAN field is spelled assesseeVerPAN, and nothing links the two copies.
    ''' </summary>
    Public assesseeVerName As String
    Public capacity As String
    Public filingStatus As FillStatusDetail
    Public assesseVerPan As String
    Public dob As String
    Public aadhaarCardNo As String
    Public pan As String
    Public status As String
End Class
Public Class FillStatusDetail
    Public FS As String
End Class

Public Class AssDetail
    Public firstName As String
    Public surNameOrOrgName As String
    Public middleName As String
End Class
Public Class OrgFInfoDetail
    Public DateOFFormOrIncorp As String
End Class

Public Class AddDetail
    Public emailAddress As String
    Public localityOrArea As String
    Public cityOrTownOrDistrict As String
    ''' <summary>
    ''' Phone is a nested PhData object holding a String, separate from the numeric mobileNo.
    ''' </summary>
    Public phone As PhData
    Public roadOrStreet As String
    ''' <summary>
    ''' Because pinCode is an Integer and mobileNo is a Double, leading zeros are not kept. A Double
    ''' stores whole numbers exactly only up to 2^53.
    ''' </summary>
    Public pinCode As Integer
    Public residenceNo As String
    Public stateCode As String
    Public mobileNo As Double
End Class
Public Class PhData
    Public Phone As String
End Class
