' Builds the ZALVERIX6 return file for the current client and assessment year, keyed by the first
' four characters of GlYear. It first passes ds through a fixed sequence of clsMain loaders, using
' year-specific variants where layouts differ, and writes ds to ClientPath with WriteXml. It then
' reworks that file in output order, calling the edfunGeneral family and the section writers with
' the tag text of each block; along the way it reads ret_taxauditnew and ret_dep1 rows for the
' trimmed Glcode and changes some ret_taxauditnew rows. From 2015 it runs iTAX_ZALVERIX.exe on the
' finished file, reads a digest back from TempZALVERIX.ini and writes it into the file through a
' temporary copy.
Imports System.IO
Imports ADODB
Partial Public Class frmZALVERIX6
    Inherits Form

    ''' <summary>
    ''' Fills ds for the client's assessment year and writes it to ClientPath. It then reworks the
    ''' file section by section using layouts chosen by year, and from 2015 gets a digest from
    ''' iTAX_ZALVERIX.exe and writes it into the file. It also changes ret_taxauditnew rows for the
    ''' client.
    ''' </summary>
    Private Sub FillMainForm()
        ' One clsMain instance serves every loader call below. The single lRs recordset is reused
        ' for each database read in this method, so it must be closed after each use before it is
        ' opened again.
        Dim lclsMain As New clsMain
        Dim lRs As New ADODB.Recordset
        ' A client-side cursor makes ADO fill RecordCount with the real row count. The checks on
        ' RecordCount further down rely on this; with a server-side forward-only cursor the count
        ' can come back as -1.
        lRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Each loader takes the same ds and runs before the WriteXml call further down. Only what
        ' is in ds at that point reaches ClientPath, so a new loader has to be placed above that
        ' write.
        lclsMain.CreationInfo_Details(ds)
        lclsMain.Form_ZALVERIX6_Details(ds)
        lclsMain.PartA_GEN1_Details(ds)
        lclsMain.PartA_GEN2_Details(ds)
        lclsMain.PartB_QD_Details(ds)
        lclsMain.ScheduleVIA_Details(ds)
        lclsMain.PartB_TI_Details(ds)
        ' The year is the numeric value of the first four characters of GlYear. For example,
        ' "2012-13" gives Mid "2012" and Val 2012, so the 2012 TTI loader runs. A GlYear that does
        ' not start with digits gives Val 0, which sends every year test in this method down its
        ' "before" branch.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            lclsMain.PartB_TTI_Details_2012(ds)
        Else
            lclsMain.PartB_TTI_Details(ds)
        End If
        lclsMain.Verification_Details(ds)
        lclsMain.ScheduleBA_Details(ds)
        ' "2016-17" yields 2016, which is below 2017, so the older HP loader runs. "2017-18" and
        ' every later year use the 2017 loader.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            lclsMain.ScheduleHP_Details(ds)
        Else
            lclsMain.ScheduleHP_Details_2017(ds)
        End If
        lclsMain.CorpScheduleBP_Details(ds)
        lclsMain.ScheduleDPM_Details(ds)
        lclsMain.ScheduleDOA_Details(ds)
        lclsMain.ScheduleDEP_Details(ds)
        lclsMain.ScheduleDCG_Details(ds)
        lclsMain.ScheduleESR_Details(ds)
        ' Capital-gain loading splits three ways: the older loader before 2013, the 2013 loader
        ' for 2013 only, and no loader here from 2014. From 2014 the capital-gain section is
        ' produced later by CapGain_2014.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            lclsMain.ScheduleCG_Details(ds)
        ElseIf Val(Mid(GlYear, 1, 4)) = 2013 Then
            lclsMain.ScheduleCGDetails_2013(ds)
        End If
        lclsMain.ScheduleOS_Details(ds)
        lclsMain.ScheduleCYLA_Details(ds)
        lclsMain.ScheduleBFLA_Details(ds)
        ' This is an exact string comparison, not a year test. Only the text "2007-08" selects the
        ' first CFL loader, and any other GlYear, whatever its format, uses the 2008 variant.
        If GlYear = "2007-08" Then
            lclsMain.ScheduleCFL_Details(ds)
        Else
            lclsMain.ScheduleCFL_Details_2008(ds)
        End If
        ' 80G loading switches at 2012. The output side later makes the same split, where
        ' edfunGeneral_80 is used before 2012 and edfunGeneral_80_2012 from 2012.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            lclsMain.Schedule80G_Details(ds)
        Else
            lclsMain.Schedule80G_Details_2012(ds)
        End If
        lclsMain.Schedule80_IA_Details(ds)
        ' The 80-IB loader runs only before 2014. From 2014 the 80-IA, 80-IB and 80-IC output
        ' comes from the Schedule80I*_2014 writers further down.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            lclsMain.Schedule80_IB_Details(ds)
        End If
        lclsMain.Schedule80_IC_Details(ds)
        lclsMain.ScheduleSTTC_Details(ds)
        ' The special-rate schedule switches to its 2015 loader from 2015 onward; every earlier
        ' year uses the original loader.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            lclsMain.ScheduleSI_Details_2015(ds)
        Else
            lclsMain.ScheduleSI_Details(ds)
        End If
        lclsMain.ScheduleEI_Details(ds)
        lclsMain.ScheduleMAT_Details(ds)
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            lclsMain.ScheduleMATC_Details(ds)
        Else
            lclsMain.ScheduleMATC_Details_2012(ds)
        End If
        lclsMain.ScheduleDDT_Details(ds)
        lclsMain.ScheduleFBI_Details(ds)
        lclsMain.ScheduleFB_Details(ds)
        lclsMain.ScheduleIT_Details(ds)
        lclsMain.ScheduleTDS2_Details(ds)
        '***************************** Added for AY 14-15 ******************************
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' TDS3 and TR1 are loaded only from 2014. This matches the output side, where
            ' ScheduleTDS3 is written from 2014 and ScheduleTR1 is written in the 2014-and-later
            ' branch near the end.
            lclsMain.ScheduleTDS3_Details(ds)
            lclsMain.ScheduleTR1_Details_2014(ds)
        End If
        '********************************************************************************
        lclsMain.ScheduleTCS_Details(ds)
        lclsMain.ScheduleFBT_Details(ds)
        lclsMain.ScheduleDDTP_Details(ds)
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' UD and foreign-asset loaders run only from 2012. Their output blocks are written
            ' further down under matching year tests.
            lclsMain.ScheduleUD(ds)
            lclsMain.ScheduleFA_Details(ds)
        End If

        ''''' For Saving XML File
        ds.WriteXml(ClientPath)

        ' These two calls run after ds has been written to ClientPath and before any section call
        ' below. All later edits work on the file that now exists at that path, so this order has
        ' to stay.
        Call RemoveRows_Xml()

        EditXmlFile()


        ' From here on the calls pass tag text in the order those elements appear in the return
        ' layout. A one-tag call names a single tag, and a two-tag call names the first and last
        ' tag of a block. Inserting or moving a call therefore changes where in the output that
        ' block is handled.
        edfunGeneral_2("<AssesseeName>", "</AssesseeName>")
        edfunGeneral_1("<PAN")
        edfunGeneral_1("<CINissuedByMCA")
        edfunGeneral_2("<Address>", "</PinCode>")
        edfunGeneral_2("<Phone>", "</Phone>")
        '****************************** Added for AY 2018-19 **********************************'
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' CountryCodeMobile is handled only from 2018, and MobileNo only from 2011, because
            ' the contact block differs by year.
            edfunGeneral_1("<CountryCodeMobile>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2011 Then
            edfunGeneral_1("<MobileNo>")
        End If
        edfunGeneral_1("<EmailAddress>")
        edfunGeneral_1("</Address>")
        edfunGeneral_2("<DateOFFormOrIncorp>", "</StatusOrCompanyType>")
        '****************************** Added for AY 2012-13 **********************************'
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' DomesticCompFlg exists in the layout only from 2012, so its block is handled only
            ' for those years.
            edfunGeneral_2("<DomesticCompFlg>", "</DomesticCompFlg>")
        End If
        edfunGeneral_1("</OrgFirmInfo>")
        edfunGeneral_1("<FilingStatus>")
        edfunGeneral_2("<ReturnFileSec>", "</ReturnFileSec>")
        edfunGeneral_2("<DesigTaxOfficeInfo>", "</DesigTaxOfficeInfo>")
        edfunGeneral_2("<ReturnType>", "</AsseseeRepFlg>")
        edfunGeneral_2("<AssesseeRep>", "</AssesseeRep>")
        edfunGeneral_1("</FilingStatus>")
        edfunGeneral_1("</PartA_GEN1>")
        edfunGeneral_2("<PartA_GEN2For6 >", "</LiableSec44ABflg>")
        ' From 2013 the GEN2 part gains the accountant-audit flag and the 92E reporting blocks.
        ' AuditDetails goes through edfunGeneral_2_SI rather than edfunGeneral_2.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            edfunGeneral_2("<AuditedByAccountantFlg>", "</AuditedByAccountantFlg>")
        End If
        edfunGeneral_2("<AuditInfo>", "</AuditInfo>")
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            edfunGeneral_2("<RepSec92EFlag>", "</RepSec92EFlag>")
            edfunGeneral_2("<LiableSec92Eflg>", "</LiableSec92Eflg>")
            edfunGeneral_2("<AuditDetails92E>", "</AuditDetails92E>")
            edfunGeneral_2_SI("<AuditDetails>", "</AuditDetails>")
        End If
        edfunGeneral_2("<HoldingStatus>", "</HoldingStatus>")
        edfunGeneral_2("<BusOrganisation>", "</BusOrganisation>")
        edfunGeneral_Key("<KeyPersons>", "</KeyPersons>")
        edfunGeneral_Share("<ShareHolderInfo>", "</ShareHolderInfo>")

        edfunGeneral_2("<NatureOfComp>", "</NatureOfComp>")
        edfunGeneral_2("<NatOfBus>", "</NatOfBus>")
        edfunGeneral_1("</PartA_GEN2For6>")
        ' Before 2013 the balance sheet is written inside PARTA_BSFor6 by F_BSXML. From 2013 it is
        ' written inside PARTA_BSFor6FrmAY13 by F_BSXML_13. Both receive "BAL".
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            edfunGeneral_WL("   <PARTA_BSFor6 >")
            edfunGeneral_WL("       <FundSrc>")
            F_BSXML("BAL")
            edfunGeneral_WL("       </FundApply>")
            edfunGeneral_WL("   </PARTA_BSFor6>")
        Else
            edfunGeneral_WL("   <PARTA_BSFor6FrmAY13 >")
            edfunGeneral_WL("       <EquityAndLiablities>")
            F_BSXML_13("BAL")
            edfunGeneral_WL("   </PARTA_BSFor6FrmAY13 >")
        End If

        '************************* ADDED FOR INDAS N Balance Sheet **************************
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' This reads any INDBS rows for the client. Replace doubles each apostrophe in the
            ' trimmed code so it stays inside the quoted SQL literal; for example, A'B becomes
            ' A''B.
            lRs.Open("select * from ret_taxauditnew where ((d_type = 'INDBS') and code = '" & Replace(Trim(Glcode), "'", "''") & "')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ' When INDBS rows exist, the Ind AS balance sheet is written from them by
            ' F_INDBSXML("BAL"). Otherwise edfunGeneral_BSInsAS handles the block.
            If lRs.RecordCount > 0 Then
                edfunGeneral_WL("   <PARTA_BSIndAS>")
                edfunGeneral_WL("   <EquityAndLiablities>")
                F_INDBSXML("BAL")
                edfunGeneral_WL("   </PARTA_BSIndAS>")
            Else
                edfunGeneral_BSInsAS()
            End If
            ' The recordset has to be closed here because the same lRs is opened again for INDPL
            ' and for ret_dep1 below.
            lRs.Close()
        End If


        '************************* Profit Loss and OI MAPPING ************************
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then

            Dim lstrSql As String

            ' This permanently deletes the client's PL_6 rows with slno 449 or 520 before the PL
            ' section is produced. Running it again finds nothing left to delete.
            lstrSql = "delete * "
            lstrSql = lstrSql & "from ret_taxauditnew where d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (slno = 449 or slno=520)"
            con.Execute(lstrSql)

            If Val(Mid(GlYear, 1, 4)) < 2018 Then

                ' This update moves the PL_6 serial number 273 to 274.5, so rows at 274 come out
                ' before the rows that were at 273. It changes the stored rows for the client, not
                ' only the output; rows already moved no longer match 273, so repeating it changes
                ' nothing.
                lstrSql = "update ret_taxauditnew set pslno=274.5 where pslno = 273 and d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'"
                con.Execute(lstrSql)

            End If

            ' These four updates renumber the client's OI_6 rows from pslno 201–204 to 34.1–34.4,
            ' so ordering by pslno places them between 34 and 35. They change stored rows, and
            ' they run before the OI section is produced below. Rows already moved no longer
            ' match, so repeating them has no effect.
            lstrSql = "update ret_taxauditnew set pslno=34.1 where pslno = 201 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'"
            con.Execute(lstrSql)

            lstrSql = "update ret_taxauditnew set pslno=34.2 where pslno = 202 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'"
            con.Execute(lstrSql)

            lstrSql = "update ret_taxauditnew set pslno=34.3 where pslno = 203 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'"
            con.Execute(lstrSql)

            lstrSql = "update ret_taxauditnew set pslno=34.4 where pslno = 204 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'"
            con.Execute(lstrSql)

        End If

        ' From 2013 the PL and OI sections both come from F_PLXML_13, with "PL" and "OI" passed
        ' inside their own wrappers. This happens after the row changes above.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            edfunGeneral_WL("   <PARTA_PL >")
            F_PLXML_13("PL")
            edfunGeneral_WL("   </PARTA_PL>")

            '********************************* INDAS Profit Loss *************************************
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' From 2018 the Ind AS profit and loss block is written from INDPL rows through
                ' F_INDBSXML("PL") when such rows exist. Otherwise edfunGeneral_PLIndAS handles
                ' it.
                lRs.Open("select * from ret_taxauditnew where (( d_type = 'INDPL') and code = '" & Replace(Trim(Glcode), "'", "''") & "')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If lRs.RecordCount > 0 Then
                    edfunGeneral_WL("<PARTA_PLIndAS>")
                    edfunGeneral_WL("<CreditsToPL>")
                    F_INDBSXML("PL")
                    edfunGeneral_WL("</NoBooksOfAccPL>")
                    edfunGeneral_WL("</PARTA_PLIndAS>")
                Else
                    edfunGeneral_PLIndAS()
                End If
                lRs.Close()
            End If
            '********************************************************************************************************

            edfunGeneral_WL("   <PARTA_OI >")
            F_PLXML_13("OI")
            edfunGeneral_WL("   </PARTA_OI>")
        Else
            ' Before 2013 the PL and OI sections are both produced by F_BSXML, with "PL" and "OI"
            ' respectively.
            edfunGeneral_WL("   <PARTA_PLFor6 >")
            edfunGeneral_WL("       <CreditsToPL>")
            F_BSXML("PL")
            edfunGeneral_WL("   </PARTA_PLFor6>")
            edfunGeneral_WL("   <PARTA_OI >")
            F_BSXML("OI")
            edfunGeneral_WL("   </PARTA_OI>")
        End If
        ' From 2018, when GLManu is True, the quantitative-details block is handled in two parts
        ' with ADDManu between them. The first part ends at ManfactrConcern and the second starts
        ' at FinishrByProd. In every other case one call covers the whole PARTA_QD block.
        If Val(Mid(GlYear, 1, 4)) >= 2018 And GLManu = True Then
            edfunGeneral_2("<PARTA_QD >", "<ManfactrConcern>")
            ADDManu()
            edfunGeneral_2("<FinishrByProd>", "</PARTA_QD>")
        Else
            edfunGeneral_2("<PARTA_QD >", "</PARTA_QD>")
        End If
        '********************************************************************************'

        edfunGeneral_2("<PartB-TI >", "</IncomeFromHP>")

        edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>")

        edfunGeneral_1("<CapGain>")
        edfunGeneral_2("<ShortTerm>", "</ShortTerm>")
        ' Before 2012 one call runs from LongTerm through TotalCapGains. From 2012 LongTerm and
        ' TotalCapGains are separate blocks.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_2("<LongTerm>", "</TotalCapGains>")
        Else
            edfunGeneral_2("<LongTerm>", "</LongTerm>")
            edfunGeneral_2("<TotalCapGains>", "</TotalCapGains>")
        End If
        edfunGeneral_2("</CapGain>", "</IncFromOS>")

        ' From 2014 the total-income range is split so that DeductionsUndSchVIADtl is handled as
        ' its own block between the two halves.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<TotalTI>", "</DeemedTotIncSec115JB>")
        Else
            edfunGeneral_2("<TotalTI>", "</DeductionsUnder10Aor10AA>")
            edfunGeneral_2("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>")
            edfunGeneral_2("<TotalIncome>", "</DeemedTotIncSec115JB>")
        End If

        edfunGeneral_1("</PartB-TI>")
        edfunGeneral_1("<PartB_TTI >")
        ' The branches below cover four cases. Before 2012 one layout is used. For exactly 2012
        ' the surcharge range ends at TaxPayableAfterCredUs115JAA, because the outer Else already
        ' means 2012 or later. For 2013 it ends at TaxPaidUnderCredit. From 2014 the
        ' GrossTaxPayable range is used instead.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_2("<ComputationOfTaxLiability>", "<TaxOnDeemedTotIncSec115JB>")
            edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>")
            edfunGeneral_2("<GrossTaxPayable>", "</GrossTaxLiability>")
        Else
            edfunGeneral_1("<ComputationOfTaxLiability>")
            edfunGeneral_2("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>")
            edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>")
            If Val(Mid(GlYear, 1, 4)) = 2013 Then
                edfunGeneral_2("<SurchargeOnTaxPayable>", "</TaxPaidUnderCredit>")
            ElseIf Val(Mid(GlYear, 1, 4)) < 2013 Then
                edfunGeneral_2("<SurchargeOnTaxPayable>", "</TaxPayableAfterCredUs115JAA>")
            Else
                edfunGeneral_2("<GrossTaxPayable>", "</CredUs115JAATaxPaid>")
                edfunGeneral_1("<TaxPayableAfterCredUs115JAA>")
            End If
        End If
        edfunGeneral_2("<TaxRelief>", "</TaxRelief>")
        edfunGeneral_1("<NetTaxLiability>")
        edfunGeneral_2("<IntrstPay>", "</IntrstPay>")
        edfunGeneral_1("<AggregateTaxInterestLiability>")
        edfunGeneral_1("</ComputationOfTaxLiability>")
        edfunGeneral_1("<TaxPaid>")
        edfunGeneral_2("<TaxesPaid>", "</TaxesPaid>")

        ' The balance payable is handled by edfunGeneral_BAL, which is given only the closing tag.
        edfunGeneral_BAL("</BalTaxPayable>")

        edfunGeneral_1("</TaxPaid>")
        ' Before 2014 only the RefundsDue closing tag is handled. In 2014 the whole Refund block
        ' is one range. From 2015 bank details come from GenBank_2015 between RefundDue and the
        ' Refund closing tag.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_1("</RefundsDue>")
        Else
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                edfunGeneral_1("<Refund>")
                edfunGeneral_1("<RefundDue>")
                GenBank_2015()
                edfunGeneral_1("</Refund>")
            Else
                edfunGeneral_2("<Refund>", "</Refund>")
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                edfunGeneral_1("<AssetOutsideIndiaFlg>")
            End If
        End If
        edfunGeneral_1("</PartB_TTI>")

        ' The fringe-benefit part PartCAnd8B is processed only for 2009 and earlier.
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            edfunGeneral_1("<PartCAnd8B >")
            edfunGeneral_2("<ValueOfFBT>", "</ValueOfFBT>")
            edfunGeneral_2("<FBTPayable>", "</TotFBTLiability>")
            edfunGeneral_2("<FBTInterestPayable>", "</FBTInterestPayable>")
            edfunGeneral_1("<AggreFBTLiability>")
            edfunGeneral_2("<FBTTaxesPaid>", "</FBTTaxesPaid>")
            edfunGeneral_2("<BalFBTLiability>", "</RefundFBT>")
            edfunGeneral_1("</PartCAnd8B>")
        End If

        edfunGeneral_1("<Verification >")
        edfunGeneral_2("<Declaration>", "</Declaration>")
        edfunGeneral_2("<Place>", "</Date>")
        edfunGeneral_1("</Verification>")

        edfunGeneral_2("<ScheduleBA >", "</ScheduleBA>")

        ' House-property details use one of four writers by year range: before 2012, 2012–2014,
        ' 2015–2016, and 2017 onward. The rest of ScheduleHP is the same in all four cases.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>")
            edfunGeneral_1("</ScheduleHP>")
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2015 Then
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H_2012("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>")
            edfunGeneral_1("</ScheduleHP>")
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2015 And Val(Mid(GlYear, 1, 4)) < 2017 Then
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H_2015("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>")
            edfunGeneral_1("</ScheduleHP>")
        Else
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>")
            edfunGeneral_1("</ScheduleHP>")
        End If
        edfunGeneral_1("<CorpScheduleBP >")
        ' From 2014 the BP income block is split around the exempt-income details. Before 2018
        ' PLUs44sChapXIIG is a single closing tag, while from 2018 it becomes the range from
        ' PLUs44sChapXIIGUs115B to PLUs44sChapXIIGOther.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<BusinessIncOthThanSpec>", "</PLUs44sChapXIIG>")
            edfunGeneral_2("<IncCredPL>", "</IncCredPL>")
        Else
            edfunGeneral_2("<BusinessIncOthThanSpec>", "</NetProfLossSpecifiedBus>")
            edfunGeneral_2("<IncRecCredPLOthHeadDtls>", "</IncRecCredPLOthHeadDtls>")
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                edfunGeneral_1("</PLUs44sChapXIIG>")
            Else
                edfunGeneral_2("<PLUs44sChapXIIGUs115B>", "</PLUs44sChapXIIGOther>")
            End If
            edfunGeneral_2("<IncCredPL>", "</AOPBOISharInc>")
            edfunGeneral_2_SI("<OtherExmptIncDtls>", "</OtherExmptIncDtls>")
            edfunGeneral_2("<OthExempInc>", "</TotExempInc>")
            edfunGeneral_1("</IncCredPL>")
        End If

        ' From 2014 the balance block is opened alone so that ExpDebToPLOthHeadDtls can be handled
        ' as its own block before the range that ends at DepreciationDebPLCosAct.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<BalancePLOthThanSpecBus>", "</DepreciationDebPLCosAct>")
        Else
            edfunGeneral_1("<BalancePLOthThanSpecBus>")
            edfunGeneral_2("<ExpDebToPLOthHeadDtls>", "</ExpDebToPLOthHeadDtls>")
            edfunGeneral_2("<ExpDebToPLExemptInc>", "</DepreciationDebPLCosAct>")
        End If

        edfunGeneral_2("<DepreciationAllowITAct32>", "</DepreciationAllowITAct32>")
        edfunGeneral_2("<AdjustPLAfterDeprOthSpecInc>", "</AmtDisallUs43BNowAllow>")
        edfunGeneral_2("<DeductUs35AC>", "</DeductUs35AC>")
        edfunGeneral_2("<AnyOthAmtAllDeduct>", "</PLAftAdjDedBusOthThanSpec>")
        edfunGeneral_2("<DeemedProfitBusUs>", "</DeemedProfitBusUs>")
        edfunGeneral_1("</ProfitLossBfrDeductUs10s>")
        edfunGeneral_2("<DeductionUs10s>", "</DeductionUs10s>")
        edfunGeneral_2("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>")
        edfunGeneral_1("</BusinessIncOthThanSpec>")
        edfunGeneral_2("<SpecBusinessInc>", "</SpecBusinessInc>")
        '**************************************** Added for 12-13 *********************************************
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' edfunGeneral_New1 runs only from 2012. It sits after SpecBusinessInc and before the
            ' IncChrgUnHdProftGain closing tag.
            edfunGeneral_New1()
        End If
        '********************************************************************************************************
        edfunGeneral_1("</IncChrgUnHdProftGain>")

        ' From 2014 FillBusLoss_2014 runs before CorpScheduleBP is closed.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then FillBusLoss_2014()
        edfunGeneral_1("</CorpScheduleBP>")
        edfunGeneral_2("<ScheduleDPM >", "</ScheduleDPM>")
        edfunGeneral_2("<ScheduleDOA >", "</ScheduleDOA>")


        edfunGeneral_1("<ScheduleDEP >")

        edfunGeneral_1("<SummaryFromDeprSch>")

        edfunGeneral_2("<PlantMachinerySummary>", "</PlantMachinerySummary>")
        edfunGeneral_2("<BuildingSummary>", "</BuildingSummary>")
        edfunGeneral_2("<FurnitureSummary>", "</TotalDepreciation>")
        edfunGeneral_1("</SummaryFromDeprSch>")
        edfunGeneral_1("</ScheduleDEP>")
        edfunGeneral_D("<ScheduleDCG >", "</ScheduleDCG>")
        edfunGeneral_2("<ScheduleESR >", "</ScheduleESR>")
        ' Capital gains use the short-term and long-term writers before 2013, their 2013 variants
        ' for 2013, and CapGain_2014 from 2014 onward. This lines up with which capital-gain
        ' loader ran at the top.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            If Val(Mid(GlYear, 1, 4)) < 2013 Then
                edfunGeneral_1("<ScheduleCG >")
                edfunGeneral_ST("<ShortTermCapGain>", "</ShortTermCapGain>")
                edfunGeneral_LT("<LongTermCapGain>", "</LongTermCapGain>")
                edfunGeneral_2("<AccruOrRecOfCG>", "</ScheduleCG>")
            Else
                edfunGeneral_1("<ScheduleCG >")
                edfunGeneral_ST_2013("<ShortTermCapGain>", "</ShortTermCapGain>")
                edfunGeneral_LT_2013("<LongTermCapGain>", "</LongTermCapGain>")
                edfunGeneral_1("<IncChargeableHeadCapGain>")
                edfunGeneral_2("<AccruOrRecOfCG>", "</ScheduleCG>")
            End If
        Else
            CapGain_2014()
        End If

        edfunGeneral_1("<ScheduleOS >")

        ' From 2013 the other-sources block is split around OthersGrossDtls. From 2014 the
        ' special-rate income block and GrossAmtChargblNormalRate are also handled.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</TotalOSGross>")
        Else
            edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>")
            edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>")
            edfunGeneral_2("<OthersGross>", "</TotalOSGross>")
            '******************* ADDED FOR AY 14-15 ********************
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                edfunGeneral_2("<IncChargblSplRateOS>", "</IncChargblSplRateOS>")
                edfunGeneral_1("<GrossAmtChargblNormalRate>")
            End If
        End If
        '*********************************************************'

        edfunGeneral_2("<Deductions>", "</Deductions>")
        edfunGeneral_1("<BalanceNoRaceHorse>")
        edfunGeneral_1("</IncOthThanOwnRaceHorse>")
        ' Before 2014 the range runs from WinLottRacePuzz to TotOthSrcNoRaceHorse. From 2014 only
        ' TotOthSrcNoRaceHorse is handled.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<WinLottRacePuzz>", "</TotOthSrcNoRaceHorse>")
        Else
            edfunGeneral_1("<TotOthSrcNoRaceHorse>")
        End If
        edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>")
        edfunGeneral_1("<IncChargeableFrmOthSrc>")
        edfunGeneral_1("</ScheduleOS>")

        edfunGeneral_2("<ScheduleCYLA >", "</ScheduleCYLA>")

        edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")
        edfunGeneral_2("<ScheduleCFL >", "</ScheduleCFL>")
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' From 2014 ZALVERIXScheduleUD is handled in parts, with the inner ScheduleUD entries
            ' passed to edfunGeneral_2_SI. For 2012–2013 the whole block is one range, handled
            ' further down.
            edfunGeneral_2("<ZALVERIXScheduleUD >", "</CurAllowBalCFNY>")
            edfunGeneral_2_SI("<ScheduleUD>", "</ScheduleUD>")
            edfunGeneral_2("<TotBFUDepritAmt>", "</TotalBalCFNY>")
            edfunGeneral_1("</ZALVERIXScheduleUD>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then

            ' ICDS runs only from 2016, after the UD block.
            ICDS()

        End If

        ''******************************* 10A Mapping ***************************
        Dim totAmt As Double
        Dim y As String
        totAmt = 0

        ' This adds fig_1 over every 10A row of the client. Appending "" turns a Null field into
        ' an empty string, which Val reads as 0. For example, rows of 1500, Null and 2500 give
        ' totAmt = 4000.
        lRs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If lRs.RecordCount > 0 Then
            lRs.MoveFirst()
            While lRs.EOF = False
                totAmt = totAmt + Val(lRs.Fields("fig_1").Value & "")
                lRs.MoveNext()
            End While
        End If
        lRs.Close()

        ' Schedule10A is written only when the sum is not zero. If a client's rows add up to
        ' exactly 0, for example +100 and -100, the whole schedule is left out.
        If Val(totAmt) <> 0 Then
            edfunGeneral_WL("    <Schedule10A >")

            ' Each group query matches grp by its exact text, so a row whose grp differs in any
            ' character is counted in the total above but is in none of these five blocks.
            y = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Software Technology Park' order by grp"
            edfunGeneral_10GEN2("10A", y, "<DeductSTP>", "</DeductSTP>")

            y = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units in Electronic Hadrware Technology Park' order by grp"
            edfunGeneral_10GEN2("10A", y, "<DeductEHTP>", "</DeductEHTP>")

            y = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Free Trade Zone' order by grp"
            edfunGeneral_10GEN2("10A", y, "<DeductFTZ>", "</DeductFTZ>")

            y = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Export Processing Zone' order by grp"
            edfunGeneral_10GEN2("10A", y, "<DeductEPZ>", "</DeductEPZ>")

            y = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Special Economic Zone' order by grp"
            edfunGeneral_10GEN2("10A", y, "<DeductSEZ>", "</DeductSEZ>")

            ' The total is written as Val(totAmt) turned into text, so 4000 is written as "4000"
            ' with no thousands separator.
            edfunGeneral_WL("          <TotalDedUs10A>" & Val(totAmt) & "</TotalDedUs10A>")
            edfunGeneral_WL("    </Schedule10A>")
        End If


        y = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10AA' and grp='Units located in Special Economic Zone' order by grp"
        ' The 10AA schedule is requested for every year, using the Special Economic Zone group
        ' only.
        edfunGeneral_10GEN("10AA", y, "<Schedule10AA >", "<DeductSEZ>", "</DeductSEZ>", "</Schedule10AA>")

        ' The 10B and 10BA schedules are requested only before 2013.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            y = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10B' and grp = 'Units located in 100  Export Oriented Units' order by grp"
            edfunGeneral_10GEN("10B", y, "<Schedule10B >", "<DeductEOU>", "</DeductEOU>", "</Schedule10B>")

            y = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10BA' and grp='Exports of handmade wooden articles' order by grp"
            edfunGeneral_10GEN("10AB", y, "<Schedule10BA >", "<DeductHandWoodArt>", "</DeductHandWoodArt>", "</Schedule10BA>")
        End If

        ' Before 2012 the two 50% donation blocks use the richer writers only when FLG_NO_50 or
        ' FLG_50 is True. When a flag is False, its block goes through edfunGeneral_2 instead.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_1("<Schedule80G >")
            edfunGeneral_80("<Don100Percent>", "</Don100Percent>")
            If FLG_NO_50 = True Then
                edfunGeneral_80("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            Else
                edfunGeneral_2("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            End If

            If FLG_50 = True Then
                edfunGeneral_80_2("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            Else
                edfunGeneral_2("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            End If
            edfunGeneral_1("</TotalDonationsUs80G>")
            edfunGeneral_1("</Schedule80G>")
        Else
            ' From 2012 all four donation categories go through edfunGeneral_80_2012. The two
            ' totals are then handled as single tags.
            edfunGeneral_1("<Schedule80G")
            edfunGeneral_80_2012("<Don100Percent>", "</Don100Percent>")
            edfunGeneral_80_2012("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            edfunGeneral_80_2012("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
            edfunGeneral_80_2012("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            edfunGeneral_1("<TotalDonationsUs80G>")
            edfunGeneral_1("<TotalEligibleDonationsUs80G>")
            edfunGeneral_1("</Schedule80G>")
        End If

        ' Before 2014 the 80-IA, 80-IB and 80-IC blocks are plain ranges. From 2014 each comes
        ' from its own 2014 writer. The North-East deduction and the closing tags after this are
        ' handled the same way for all years.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<Schedule80_IA >", "</Schedule80_IA>")
            edfunGeneral_2("<Schedule80_IB >", "</Schedule80_IB>")
            edfunGeneral_2("<Schedule80_IC >", "</DeductInUttaranchal>")
        Else
            Schedule80IA_2014()
            Schedule80IB_2014()
            Schedule80IC_2014()
        End If
        edfunGeneral_2("<DeductInNorthEast>", "</DeductInNorthEast>")
        edfunGeneral_1("</TotSchedule80_IC>")
        edfunGeneral_1("</Schedule80_IC>")
        edfunGeneral_2("<ScheduleVIA >", "</ScheduleVIA>")
        edfunGeneral_1("<ScheduleSTTC >")
        edfunGeneral_2("<IncChrgSTT>", "</IncChrgSTT>")
        edfunGeneral_2("<TaxPaySTTAvgRate>", "</RebateUs88E>")
        edfunGeneral_1("</ScheduleSTTC>")
        edfunGeneral_1("<ScheduleSI >")
        edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>")

        edfunGeneral_1("</TotSplRateIncTax>")
        edfunGeneral_1("</ScheduleSI>")
        ' For 2013–2015 ScheduleEI is split so that ShareOfProfitFirmAOPDtls is handled on its
        ' own. Other years treat ScheduleEI as one range.
        If Val(Mid(GlYear, 1, 4)) >= 2013 And Val(Mid(GlYear, 1, 4)) < 2016 Then
            edfunGeneral_2("<ScheduleEI >", "</NetAgriIncOrOthrIncRule7>")
            edfunGeneral_2("<ShareOfProfitFirmAOPDtls>", "</ShareOfProfitFirmAOPDtls>")
            edfunGeneral_2("<TotalShareIncAOP>", "</TotalExemptInc>")
            edfunGeneral_1("</ScheduleEI>")
        Else
            edfunGeneral_2("<ScheduleEI >", "</ScheduleEI>")
        End If
        edfunGeneral_1("<ScheduleMAT >")
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_2("<PLAcntPrepSchedVICompAct>", "</ProfBeforeTaxPLAcnt>")
        Else
            edfunGeneral_2("<PLAcntPrepSchedVICompAct>", "</ProfAfterTaxPLAcnt>")
        End If

        edfunGeneral_2("<Additions>", "</Additions>")
        edfunGeneral_2("<Deducts>", "</Deducts>")

        edfunGeneral_2("<BookProfUs115JB>", "</TaxPayableUs115JB>")
        edfunGeneral_1("</ScheduleMAT>")
        ' From 2013 the MAT credit utilisation entries go through edfunGeneral_2_SI. From 2018 the
        ' range from CurAssYr to BalMATCredCFCurAY is also handled.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            edfunGeneral_2("<ScheduleMATC >", "</ScheduleMATC>")
        Else
            edfunGeneral_2("<ScheduleMATC >", "</AmtOfTaxWithCred>")
            edfunGeneral_2_SI("<UtilMATCredAvl>", "</UtilMATCredAvl>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                edfunGeneral_2("<CurAssYr>", "</BalMATCredCFCurAY>")

            End If
            edfunGeneral_2("<TotMatCredGross>", "</TotMatCredSetOff>")
            edfunGeneral_2("<TotMatCredBF>", "</AmtMATLiabAllAssYrAvailSubseqYr>")
            edfunGeneral_1("</ScheduleMATC>")
        End If

        edfunGeneral_1("<ScheduleDDT >")
        ' Before 2014 DDT entries are followed by a separate paid-and-net range. From 2014
        ' edfunGeneral_DDT_2014 handles the DDT block alone.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_DDT("<DDT>", "</DDT>")
            edfunGeneral_2("<TaxAndInterestPaid>", "</NetDDTPayableOrRefund>")
        Else
            edfunGeneral_DDT_2014("<DDT>", "</DDT>")
        End If
        edfunGeneral_1("</ScheduleDDT>")
        ' The fringe-benefit schedules ScheduleFBI and ScheduleFB are processed only for 2009 and
        ' earlier.
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            edfunGeneral_2("<ScheduleFBI >", "</ScheduleFBI>")
            edfunGeneral_1("<ScheduleFB >")
            edfunGeneral_2("<FreeOrConcTktForEmpl>", "</TourTravelIncludForeign>")
            edfunGeneral_2("<ValueOfFringeBenefit>", "</TotValueOfFB>")
            edfunGeneral_1("</ScheduleFB>")
        End If
        edfunGeneral_IT("<ScheduleIT >", "</ScheduleIT>")
        edfunGeneral_1("<ScheduleTDS2 >")

        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_TDS2("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
        Else
            edfunGeneral_TDS2_2014("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
        End If

        ' The TDS total line is added only from 2015, and only when TDSOTHSAL_2015 is positive or
        ' TempT2 is True. If neither holds, ScheduleTDS2 closes without a total. The same rule
        ' applies to ScheduleTDS3 with TDS3OTHSAL_2015 and TempT3.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDSOTHSAL_2015 > 0 Or TempT2 = True) Then
            ADDSTR("<TotalTDSonOthThanSals>" & TDSOTHSAL_2015 & "</TotalTDSonOthThanSals>")
        End If

        edfunGeneral_1("</ScheduleTDS2>")


        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            edfunGeneral_1("<ScheduleTDS3 >")
            edfunGeneral_TDS2_2014("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2)
            If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDS3OTHSAL_2015 > 0 Or TempT3 = True) Then
                ADDSTR("<TotalTDS3OnOthThanSal>" & TDS3OTHSAL_2015 & "</TotalTDS3OnOthThanSal>")
            End If
            edfunGeneral_1("</ScheduleTDS3>")
        End If

        edfunGeneral_1("<ScheduleTCS >")
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_TDS2("<TCSDetails>", "</TCSDetails>", 2)
        Else
            edfunGeneral_TCS2014("<TCSDetails>", "</TCSDetails>")
        End If

        ' Unlike the TDS totals, the TCS total is added only when TCS_2015 is positive; there is
        ' no flag alternative.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
            ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        End If

        edfunGeneral_1("</ScheduleTCS>")
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            edfunGeneral_FBT("<ScheduleFBT >", "</ScheduleFBT>")
        End If
        edfunGeneral_DDTP("<ScheduleDDTP >", "</ScheduleDDTP>")
        '****************************** Added for AY 2012-13 **********************************'
        If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' For 2012–2013 ZALVERIXScheduleUD is one range. From 2014 it was handled in parts
            ' further up.
            edfunGeneral_2("<ZALVERIXScheduleUD >", "</ZALVERIXScheduleUD>")
        End If

        '****************************** Added for AY 2012-13 **********************************'
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' Before 2014 ScheduleTR, ScheduleFA and ScheduleFSI are produced in that order. From
            ' 2014 ScheduleTR1 is built around the ScheduleTR entries and is followed by
            ' ScheduleFA.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                'Part B TR for ZALVERIX6
                ScheduleTR()
                '************************************************'
                edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>")
                ScheduleFSI()
            Else
                ScheduleFSI_2014_Details(ds)
                edfunGeneral_1("<ScheduleTR1 >")
                edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>")
                edfunGeneral_1("<TotalIncomeOutIndia>")
                edfunGeneral_1("<TotalTaxReliefOutsideIndia>")
                edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>")
                edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>")
                edfunGeneral_1("<TaxPaidOutsideIndFlg>")
                edfunGeneral_1("</ScheduleTR1>")
                edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>")
            End If
        End If
        '************* GST ***********
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' The two GST sections are produced only from 2018, just before the closing tags.
            edfunGeneral_EXPGST()

            edfunGeneral_PRGST()
        End If

        ' Before 2014 one range runs from the ZALVERIX6 closing tag to the ZALVERIX closing tag. From 2014
        ' the ZALVERIX6 closing tag is handled on its own first.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Before 2014 one range runs from the ZALVERIX6 closing tag to the ZALVERIX closing
            ' tag. From 2014 the ZALVERIX6 closing tag is handled on its own first. This is the
            ' only place the optional third argument True is passed.
            edfunGeneral_2("</ZALVERIX6>", "</ZALVERIX>", True)
        Else
            edfunGeneral_1("</ZALVERIX6>")
            edfunGeneral_2("</ZALVERIX>", "</ZALVERIX>", True)
        End If

        ' CorrTrading runs after both closing tags have been handled.
        CorrTrading()
        '-----------------------------------------------------------------------------------------
        If GlYear = "2007-08" Then
            edfunGeneral_ZALVERIX()
        ElseIf GlYear = "2008-09" Then
            edfunGeneral_ZALVERIX_2008()
        ElseIf GlYear = "2009-10" Then
            edfunGeneral_ZALVERIX_2009()
        ElseIf GlYear = "2010-11" Then
            edfunGeneral_ZALVERIX_2010()
        ElseIf GlYear = "2011-12" Then
            edfunGeneral_ZALVERIX_2011()
        ElseIf GlYear = "2012-13" Then
            edfunGeneral_ZALVERIX_2012()
        ElseIf GlYear = "2013-14" Then
            edfunGeneral_ZALVERIX_2013()
        Else
            edfunGeneral_ZALVERIX_2014()
        End If
        edfunGeneral_ZALVERIX1()
        edfunGeneral_PIN()
        Remarks()
        ' "-" is the default digest. The digest line is replaced with "-" again when the utility
        ' is missing, or when the ini lookup returns "-".
        Dim strDigest As String = "-"
        'Start: For inserting into iTax

        If Val(Mid(GlYear, 1, 4)) >= 2015 Then

            ' The utility is looked for next to the application. If it is missing, a message is
            ' shown and the file keeps its digest line unchanged.
            Dim objFI As New FileInfo(Application.StartupPath + "\iTAX_ZALVERIX.exe")
            Dim objPr As Process
            If (objFI.Exists) Then
                ' Every year from 2015 upward matches one of these branches, so objPr is always
                ' set before the polling loop. Each call passes one argument string joined by "^":
                ' a number, ClientPath, and a string that differs by year.
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    objPr = System.Diagnostics.Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "1526^" & ClientPath & "^ITAX_KEY_2015_PLACEHOLDER")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    objPr = System.Diagnostics.Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "1961^" & ClientPath & "^ITAX_KEY_2016_PLACEHOLDER")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    objPr = System.Diagnostics.Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "1624^" & ClientPath & "^ITAX_KEY_2017_PLACEHOLDER")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                    objPr = System.Diagnostics.Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "1405^" & ClientPath & "^ITAX_KEY_2018_PLACEHOLDER")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then
                    objPr = System.Diagnostics.Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "1248^" & ClientPath & "^ITAX_KEY_2019_PLACEHOLDER")
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    objPr = System.Diagnostics.Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "1645^" & ClientPath & "^ITAX_KEY_2020_PLACEHOLDER")
                End If
                Dim fswrite As FileStream
                Dim fswriter As StreamWriter
                Dim fsreader As StreamReader
                Dim txt As String
                Dim objfiinfo As FileInfo
                Dim objfiinfodup As FileInfo

                ' This loop polls the utility with no pause and no timeout, so the form's thread
                ' stays busy until iTAX_ZALVERIX.exe exits. The digest is read from TempZALVERIX.ini only
                ' after that exit.
                Do
                    If objPr.HasExited = True Then
                        Dim objIniFile As New clsIniFile
                        objIniFile.INIFileName = Application.StartupPath + "\TempZALVERIX.ini"
                        ' The ini key is ClientPath with every space removed, under section ZALVERIX;
                        ' for example "C:\My Returns\a.xml" becomes "C:\MyReturns\a.xml". Each
                        ' "###1234###" in the stored value is turned back into "=".
                        strDigest = Replace(CStr(objIniFile.GetValue("ZALVERIX", Replace(ClientPath, " ", ""))), "###1234###", "=")
                        objIniFile = Nothing
                        Exit Do

                    End If
                Loop
                ' The finished file is read line by line and copied to ClientPath & "_Dup", with
                ' the digest line changed on the way. WriteLine ends each line with the writer's
                ' default newline.
                fs = New FileStream(ClientPath, FileMode.Open)
                fswrite = New FileStream(ClientPath & "_Dup", FileMode.Create)
                fswriter = New StreamWriter(fswrite)
                fsreader = New StreamReader(fs)
                ' Peek returns -1 at end of stream, so the loop stops after the last line,
                ' including a last line with no line ending.
                While fsreader.Peek() > -1
                    txt = fsreader.ReadLine()
                    ' Only a line that holds exactly "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>" is
                    ' changed, so the file must carry that text on one line for the digest to
                    ' land. While strDigest keeps its default "-", the line comes out unchanged.
                    txt = Replace(txt, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & strDigest & "</ZALVERIXForm:Digest>")
                    fswriter.WriteLine(txt)
                End While
                ' Closing the reader also closes the underlying file stream on ClientPath. This
                ' has to happen before CopyTo below overwrites that same file.
                fsreader.Close()
                fswriter.Close()
                ' The copy overwrites ClientPath, and the temporary file is then removed.
                objfiinfo = New FileInfo(ClientPath & "_Dup")
                ' CopyTo with overwrite True replaces ClientPath even though the file already
                ' exists.
                objfiinfodup = objfiinfo.CopyTo(ClientPath, True)
                objfiinfo.Delete()
            Else
                ' This message is shown only from 2015, and only when iTAX_ZALVERIX.exe is not
                ' found. The return file is already written by this point and keeps its digest
                ' line unchanged.
                MsgBox("Please update the software to generate the return")
            End If

        End If

    End Sub

End Class
