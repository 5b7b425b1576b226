' Reads sections of the parsed return held in FITR and turns them into rows in local tables. Each
' insert is built as an SQL string with single quotes doubled and passed to ExecuteSQL along with
' a target such as dMisc, dBalance, DiTax or dCompany. Business entries are enriched from the
' suggest table before landing in Ginfo_Trans, and partner details are enriched with a state name
' before landing in Business1. Other-source income and deductions become typed rows in Other1.
' Every row is keyed by GlCode, and Other1 dates come from FunACCDate2 applied to GLYear, so both
' must be set before these routines run.
Imports Newtonsoft.Json.Linq

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Collects business codes and trade names from PartA_GEN2, from PartA_GEN2For6 and from the
    ''' NatOfBus44AD, NatOfBus44AE and NatOfBus44ADA arrays under PARTA_PL. It writes one
    ''' Ginfo_Trans row per entry, with branch_code set to Other, 44AD, 44AE or 44ADA so each row's
    ''' source can still be told apart after insert.
    ''' </summary>
    Sub Schedule_PartA_GEN2_NatureOfBuss()

        ' One table object serves every status lookup in this method, and each loop iteration
        ' reopens it with a new query before reading Rows.
        Dim rs As New JALRIVIATable
        ' Shared by all five loops. Lstatus is reset to empty for each entry, so a code with no
        ' suggest match never inherits the previous entry's status.
        Dim LName, LCode, Lstatus As String

        Dim getNatureOfBusiness As JObject
        Dim getNatureOfBusinessForS6C As JObject
        Dim getPARTA_PL As JObject

        ' A return without PartA_GEN2, NatOfBus or NatureOfBusiness yields no rows from this first
        ' block, because each level is checked for Nothing.
        getNatureOfBusiness = FITR.SelectToken("PartA_GEN2")
        If getNatureOfBusiness IsNot Nothing Then
            Dim getScheduleSalaries As JObject = getNatureOfBusiness.SelectToken("NatOfBus")

            If getScheduleSalaries IsNot Nothing Then
                Dim scheduleSalariesList As JArray = getScheduleSalaries.SelectToken("NatureOfBusiness")

                If scheduleSalariesList IsNot Nothing Then
                    For Each scheduleSalaries As JToken In scheduleSalariesList

                        LCode = scheduleSalaries.SelectToken("Code")
                        LName = scheduleSalaries.SelectToken("TradeName1")

                        Lstatus = ""
                        ' Val turns the code into a number before it is placed unquoted in the
                        ' query. For Code "01001" the query uses Sno=1001, and a code with no
                        ' leading digits gives Sno=0.
                        rs.OpenTable("Select * from suggest where type = '3CD_B' and Sno=" & Val(LCode), dMisc)
                        If rs.Rows.Count > 0 Then
                            ' Only the first matching suggest row is used, and its status and ans
                            ' are joined, so status A and ans B give "A - B".
                            Lstatus = rs.Rows(0).Item("status") & " - " & rs.Rows(0).Item("ans")
                        End If

                        ' The trade name goes to bank1_add, the raw code to busi_code and the
                        ' looked-up text to busi_descr, while Status is always the literal
                        ' COMPANY. Doubling single quotes keeps a name containing an apostrophe
                        ' from ending the SQL literal early.
                        ExecuteSQL("Insert Into Ginfo_Trans (Code,branch_code,bank1_add,busi_code,busi_descr,Status) " &
                               "VALUES ( '" & GlCode & "','" & "Other" & "','" & Replace(LName, "'", "''") & "','" & Replace(LCode, "'", "''") & "','" & Replace(Lstatus, "'", "''") & "','" & "COMPANY')", dBalance)
                    Next
                End If
            End If
        End If


        ' Same walk over PartA_GEN2For6. When both sections are present, entries from both are
        ' inserted and each is tagged Other.
        getNatureOfBusinessForS6C = FITR.SelectToken("PartA_GEN2For6")

        If getNatureOfBusinessForS6C IsNot Nothing Then
            Dim getScheduleSalaries As JObject = getNatureOfBusinessForS6C.SelectToken("NatOfBus")

            If getScheduleSalaries IsNot Nothing Then
                Dim scheduleSalariesList As JArray = getScheduleSalaries.SelectToken("NatureOfBusiness")

                If scheduleSalariesList IsNot Nothing Then
                    For Each scheduleSalaries As JToken In scheduleSalariesList

                        LCode = scheduleSalaries.SelectToken("Code")
                        LName = scheduleSalaries.SelectToken("TradeName1")

                        Lstatus = ""
                        rs.OpenTable("Select * from suggest where type = '3CD_B' and Sno=" & Val(LCode), dMisc)
                        If rs.Rows.Count > 0 Then
                            Lstatus = rs.Rows(0).Item("status") & " - " & rs.Rows(0).Item("ans")
                        End If

                        ExecuteSQL("Insert Into Ginfo_Trans (Code,branch_code,bank1_add,busi_code,busi_descr,Status) " &
                               "VALUES ( '" & GlCode & "','" & "Other" & "','" & Replace(LName, "'", "''") & "','" & Replace(LCode, "'", "''") & "','" & Replace(Lstatus, "'", "''") & "','" & "COMPANY')", dBalance)
                    Next
                End If
            End If
        End If


        ' PARTA_PL holds its three arrays directly, with no NatOfBus wrapper, and each array names
        ' its code field differently (CodeAD, CodeAE, CodeADA).
        getPARTA_PL = FITR.SelectToken("PARTA_PL")
        If getPARTA_PL IsNot Nothing Then
            Dim getNatureOfBusiness44AD As JArray = getPARTA_PL.SelectToken("NatOfBus44AD")

            If getNatureOfBusiness44AD IsNot Nothing Then
                For Each NBusi As JToken In getNatureOfBusiness44AD

                    LCode = NBusi.SelectToken("CodeAD")
                    LName = NBusi.SelectToken("NameOfBusiness")

                    Lstatus = ""
                    rs.OpenTable("Select * from suggest where type = '3CD_B' and Sno=" & Val(LCode), dMisc)
                    If rs.Rows.Count > 0 Then
                        Lstatus = rs.Rows(0).Item("status") & " - " & rs.Rows(0).Item("ans")
                    End If

                    ExecuteSQL("Insert Into Ginfo_Trans (Code,branch_code,bank1_add,busi_code,busi_descr,Status) " &
                           "VALUES ( '" & GlCode & "','" & "44AD" & "','" & Replace(LName, "'", "''") & "','" & Replace(LCode, "'", "''") & "','" & Replace(Lstatus, "'", "''") & "','" & "COMPANY')", dBalance)
                Next
            End If

            ' Same pattern as the 44AD loop, reading CodeAE and tagging rows 44AE.
            Dim getNatureOfBusiness44AE As JArray = getPARTA_PL.SelectToken("NatOfBus44AE")

            If getNatureOfBusiness44AE IsNot Nothing Then
                For Each NBusi As JToken In getNatureOfBusiness44AE

                    LCode = NBusi.SelectToken("CodeAE")
                    LName = NBusi.SelectToken("NameOfBusiness")

                    Lstatus = ""
                    rs.OpenTable("Select * from suggest where type = '3CD_B' and Sno=" & Val(LCode), dMisc)
                    If rs.Rows.Count > 0 Then
                        Lstatus = rs.Rows(0).Item("status") & " - " & rs.Rows(0).Item("ans")
                    End If

                    ExecuteSQL("Insert Into Ginfo_Trans (Code,branch_code,bank1_add,busi_code,busi_descr,Status) " &
                           "VALUES ( '" & GlCode & "','" & "44AE" & "','" & Replace(LName, "'", "''") & "','" & Replace(LCode, "'", "''") & "','" & Replace(Lstatus, "'", "''") & "','" & "COMPANY')", dBalance)
                Next
            End If


            ' Same pattern again, reading CodeADA and tagging rows 44ADA.
            Dim getNatureOfBusiness44ADA As JArray = getPARTA_PL.SelectToken("NatOfBus44ADA")

            If getNatureOfBusiness44ADA IsNot Nothing Then
                For Each NBusi As JToken In getNatureOfBusiness44ADA

                    LCode = NBusi.SelectToken("CodeADA")
                    LName = NBusi.SelectToken("NameOfBusiness")

                    Lstatus = ""
                    rs.OpenTable("Select * from suggest where type = '3CD_B' and Sno=" & Val(LCode), dMisc)
                    If rs.Rows.Count > 0 Then
                        Lstatus = rs.Rows(0).Item("status") & " - " & rs.Rows(0).Item("ans")
                    End If

                    ExecuteSQL("Insert Into Ginfo_Trans (Code,branch_code,bank1_add,busi_code,busi_descr,Status) " &
                           "VALUES ( '" & GlCode & "','" & "44ADA" & "','" & Replace(LName, "'", "''") & "','" & Replace(LCode, "'", "''") & "','" & Replace(Lstatus, "'", "''") & "','" & "COMPANY')", dBalance)
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes one Business1 row per partner or member under PartA_GEN2, numbering the rows from 1
    ''' in Sno in array order.
    ''' </summary>
    Sub Schedule_PartA_GEN2_PartnerOrMemberInfo()

        Dim rs As New JALRIVIATable
        Dim LName, LAdd, LCity, LState, LPin As String
        Dim LPanCode, LArea, lCode As String

        Dim GGenPartAGEN2Info As JObject


        GGenPartAGEN2Info = FITR.SelectToken("PartA_GEN2")

        If GGenPartAGEN2Info IsNot Nothing Then
            Dim getPartnerOrMemberInfo As JArray = GGenPartAGEN2Info.SelectToken("PartnerOrMemberInfo")
            ' j is the running Sno and starts at 1 on every call, so running again for the same
            ' GlCode repeats the same sequence numbers.
            Dim j As Integer = 1

            If getPartnerOrMemberInfo IsNot Nothing Then

                For Each GSchedule5AList As JToken In getPartnerOrMemberInfo

                    LName = GSchedule5AList.SelectToken("PartnerOrMemberName")
                    LPanCode = GSchedule5AList.SelectToken("PAN")
                    LArea = GSchedule5AList.SelectToken("SharePercentage")

                    ' Address fields come from the nested AddressDetailWithZipCode object of each
                    ' entry.
                    Dim getAddressDetailWithZipCode As JObject = GSchedule5AList.SelectToken("AddressDetailWithZipCode")
                    LAdd = getAddressDetailWithZipCode.SelectToken("AddrDetail")
                    LCity = getAddressDetailWithZipCode.SelectToken("CityOrTownOrDistrict")
                    lCode = getAddressDetailWithZipCode.SelectToken("StateCode")
                    LPin = getAddressDetailWithZipCode.SelectToken("PinCode")

                    LState = ""
                    ' The state code is trimmed, quote-doubled and matched against StateCode in
                    ' DiTax. The stored State is the trimmed Nm column, or empty when no row
                    ' matches.
                    rs.OpenTable("Select * from StateCode where Code='" & Replace(Trim(lCode), "'", "''") & "'", DiTax)
                    If rs.Rows.Count > 0 Then LState = Trim(rs.Rows(0).Item("Nm"))

                    ' The PAN is stored in Name2 and the share percentage in Amt2 via Val, so
                    ' "33.5" becomes 33.5 and a non-numeric share becomes 0. Amt1 and Amt4 are
                    ' fixed at 0 and Type is PARTREMU.
                    ExecuteSQL("Insert Into Business1 (Code,Sno,Name1,Ad1,City,State,Pin,Name2,Amt1,Amt2,Amt4,Type) " &
                           "VALUES ( '" & GlCode & "'," & j & ",'" & Replace(LName, "'", "''") & "','" & Replace(LAdd, "'", "''") & "','" & Replace(LCity, "'", "''") & "','" & Replace(LState, "'", "''") & "','" & Replace(LPin, "'", "''") & "','" & Replace(LPanCode, "'", "''") & "',0," & Val(LArea) & ",0,'PARTREMU')", dCompany)
                    j += 1

                Next

            End If
        End If



    End Sub

    ''' <summary>
    ''' Builds a 31 March date from the first four characters of the year text, so "2024-25" gives
    ''' "31-Mar-2024". Non-digit leading characters make Val return 0, giving "31-Mar-0". With no As
    ''' clause the function returns Object holding the string.
    ''' </summary>
    Function FunACCDate2(TempAssYear As String)

        Dim St As String
        St = "31-Mar-" & Val(Mid(TempAssYear, 1, 4))

        FunACCDate2 = St

    End Function

    ''' <summary>
    ''' Maps ScheduleOS into Other1 rows, each with its own Name1 and Type: interest, rent and other
    ''' gross income, race-horse figures, and expense and depreciation deductions. A row is written
    ''' only when its amount, or for race horses any of its amounts, is positive.
    ''' </summary>
    Sub NewXML4_5_6()

        Dim getSectionOSA As JObject
        Dim OthSoruceGross As JObject
        Dim DeductionsOth As JObject

        Dim ReceiptsIncHorceRace As JObject

        Dim LInterestIncOthThanOwnRaceHorse, LRentFromMachBldg, LOtherIncGross, LReceiptsIncHorceRace, LDeductSec57IncHorceRace, LBalToWorkingFundInc As String
        Dim LExpensesDeductIncome, LDeprecDeductIncome As String


        '2. Income Other Than From Owning & Maintaining of Race Horse  For Old and New XML

        getSectionOSA = FITR.SelectToken("ScheduleOS")
        If getSectionOSA IsNot Nothing Then

            OthSoruceGross = getSectionOSA.SelectToken("IncOthThanOwnRaceHorse")
            ' Amounts stay as strings and are tested through Val, so a missing, zero or
            ' non-numeric value writes no row.
            LInterestIncOthThanOwnRaceHorse = OthSoruceGross.SelectToken("InterestGross")
            LRentFromMachBldg = OthSoruceGross.SelectToken("RentFromMachPlantBldgs")
            LOtherIncGross = OthSoruceGross.SelectToken("OthersGross")

            If Val(LInterestIncOthThanOwnRaceHorse) > 0 Then
                ' IIf evaluates both arms and returns Object. When GlPackage is True the flags are
                ' written as 1, 0, 0; otherwise the Boolean text True, False, False is placed in
                ' the SQL.
                If GlPackage = True Then
                    ExecuteSQL("Insert Into Other1 (Date1,Amt2,Amt3,Flag1,Flag2,Flag3,Name1,Code,Type,Am3,Am4,Loss ) " &
                  "VALUES ( '" & FunACCDate2(GLYear) & "'," & "" & Val(LInterestIncOthThanOwnRaceHorse) & "," & "0," & IIf(GlPackage = True, 1, True) & "," & IIf(GlPackage = True, 0, False) & "," & IIf(GlPackage = True, 0, False) & ",'Intrest','" & GlCode & "','INT'," & Val(LInterestIncOthThanOwnRaceHorse) & ",0,0)", dCompany)
                Else
                    ExecuteSQL("Insert Into Other1 (Date1,Amt2,Amt3,Flag1,Flag2,Flag3,Name1,Code,Type,Am3,Am4,Loss ) " &
                 "VALUES ( '" & FunACCDate2(GLYear) & "'," & "" & Val(LInterestIncOthThanOwnRaceHorse) & "," & "0," & IIf(GlPackage = True, 1, True) & "," & IIf(GlPackage = True, 0, False) & "," & IIf(GlPackage = True, 0, False) & ",'Intrest','" & GlCode & "','INT'," & Val(LInterestIncOthThanOwnRaceHorse) & ",0,0)", dCompany)
                End If

            End If

            If Val(LRentFromMachBldg) > 0 Then
                ' Rent stores the amount in both Amt1 and Am3, with Date1 and Date2 both set to 31
                ' March of the year taken from GLYear. Its flags are the literal True, False,
                ' False whatever GlPackage holds.
                ExecuteSQL("Insert Into Other1 (Date1,Date2,Amt1,Amt3,Flag1,Flag2,Flag3,Name1,Code,Type,Am3,Am4,Loss ) " &
              "VALUES ( '" & FunACCDate2(GLYear) & "'," & "'" & FunACCDate2(GLYear) & "'," & "" & Val(LRentFromMachBldg) & "," & "0,True,False,False," & "'RENT','" & GlCode & "','RENT'," & Val(LRentFromMachBldg) & ",0,0)", dCompany)
            End If

            If Val(LOtherIncGross) > 0 Then
                ' Other income carries no dates and is typed WFO, with Amt1 and Am3 both holding
                ' the amount.
                ExecuteSQL("Insert Into Other1 (Amt1,Amt3,Flag1,Flag2,Flag3,Name1,Code,Type,Am3,Am4,Loss ) " &
          "VALUES ( " & Val(LOtherIncGross) & "," & "0," & IIf(GlPackage = True, 0, False) & "," & IIf(GlPackage = True, 0, False) & "," & IIf(GlPackage = True, 0, False) & ",'Other','" & GlCode & "','WFO'," & Val(LOtherIncGross) & ",0,0)", dCompany)
            End If
        End If


        'IncFromOwnHorse For Old and New
        If getSectionOSA IsNot Nothing AndAlso getSectionOSA.SelectToken("IncFromOwnHorse") IsNot Nothing Then

            ' Read only when ScheduleOS has IncFromOwnHorse: a return without race horse income skips it.
            ReceiptsIncHorceRace = getSectionOSA.SelectToken("IncFromOwnHorse")
            ' Receipts, DeductSec57 and BalanceOwnRaceHorse go into Amt1, Amt2 and Amt3 of a
            ' single HORSE row.
            LReceiptsIncHorceRace = ReceiptsIncHorceRace.SelectToken("Receipts")
            LDeductSec57IncHorceRace = ReceiptsIncHorceRace.SelectToken("DeductSec57")
            LBalToWorkingFundInc = ReceiptsIncHorceRace.SelectToken("BalanceOwnRaceHorse")

            ' The row is written when any of the three values is positive. For example, receipts
            ' of 500 with zero deduction and zero balance still produce a row, with the other two
            ' columns stored as 0.
            If Val(LReceiptsIncHorceRace) > 0 Or Val(LDeductSec57IncHorceRace) > 0 Or Val(LBalToWorkingFundInc) > 0 Then
                ExecuteSQL("Insert Into Other1 (Amt1,Amt2,Amt3,Flag1,Flag2,Flag3,Name1,Code,Type) " &
      "VALUES ( " & Val(LReceiptsIncHorceRace) & "," & Val(LDeductSec57IncHorceRace) & "," & Val(LBalToWorkingFundInc) & ",False,False,False,'BalanceOwnRaceHorse','" & GlCode & "','HORSE')", dCompany)
            End If

        End If


        'Income Other Than From Owning & Maintaining of Race Horse  For Old and New XML
        If getSectionOSA IsNot Nothing Then

            ' IncOthThanOwnRaceHorse is fetched again here to reach its Deductions object, and
            ' each level is checked for Nothing before use.
            OthSoruceGross = getSectionOSA.SelectToken("IncOthThanOwnRaceHorse")
            If OthSoruceGross IsNot Nothing Then

                DeductionsOth = OthSoruceGross.SelectToken("Deductions")

                If DeductionsOth IsNot Nothing Then


                    LExpensesDeductIncome = DeductionsOth.SelectToken("Expenses")
                    LDeprecDeductIncome = DeductionsOth.SelectToken("Depreciation")


                    ' Expenses and depreciation each become their own OTH row, told apart only by
                    ' Name1, with the same date pair and flags as the rent row.
                    If Val(LExpensesDeductIncome) > 0 Then
                        ExecuteSQL("Insert Into Other1 (Date1,Date2,Amt1,Amt3,Flag1,Flag2,Flag3,Name1,Code,Type,Am3,Am4,Loss ) " &
          "VALUES ( '" & FunACCDate2(GLYear) & "'," & "'" & FunACCDate2(GLYear) & "'," & "" & Val(LExpensesDeductIncome) & "," & "0,True,False,False," & "'Expenses','" & GlCode & "','OTH'," & Val(LExpensesDeductIncome) & ",0,0)", dCompany)
                    End If


                    If Val(LDeprecDeductIncome) > 0 Then
                        ExecuteSQL("Insert Into Other1 (Date1,Date2,Amt1,Amt3,Flag1,Flag2,Flag3,Name1,Code,Type,Am3,Am4,Loss ) " &
              "VALUES ( '" & FunACCDate2(GLYear) & "'," & "'" & FunACCDate2(GLYear) & "'," & "" & Val(LDeprecDeductIncome) & "," & "0,True,False,False," & "'Depreciation','" & GlCode & "','OTH'," & Val(LDeprecDeductIncome) & ",0,0)", dCompany)
                    End If

                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Salary import is handed entirely to TDSonSalaries.
    ''' </summary>
    Sub XMLSalary1_2_3_4()
        TDSonSalaries()
    End Sub

End Class
