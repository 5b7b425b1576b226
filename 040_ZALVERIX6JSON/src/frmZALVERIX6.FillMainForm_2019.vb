' Builds one return XML file at ClientPath for the year held in mdMain.GlYear, in several stages.
' First a clsMain object fills the shared dataset ds schedule by schedule, picking year-specific
' fill methods, and ds is then written to ClientPath. A long fixed sequence of calls follows, each
' given tag text whose openings and closings nest across calls, so the order of the calls sets the
' order of the elements. Some steps first query, renumber or delete rows in ret_taxauditnew and
' ret_dep1 through con. After the root tags are closed, year-specific finishing calls run, and
' from start year 2015 an external tool in the startup folder produces a digest that replaces the
' "-" placeholder in the file.
Imports System.IO
Imports ADODB
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every year test below uses Val(Mid(GlYear, 1, 4)), the first four characters read as a
    ''' number, so "2019-20" gives 2019. If those characters are not numeric, Val returns 0, and
    ''' every "&lt; year" branch is taken while every "&gt;= year" branch is skipped.
    ''' </summary>
    Private Sub FillMainForm_2019()
        Dim objMain As New clsMain()
        Dim rs As New Recordset
        ' A client-side cursor is used so that RecordCount gives the real row count. The checks
        ' "RecordCount > 0" below depend on this.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes are doubled because SqlCode is pasted inside quoted SQL literals. For
        ' example, O'Brien becomes O''Brien, which the SQL parser reads back as O'Brien.
        Dim SqlCode As String = Replace(Trim(mdMain.Glcode), "'", "''")
        ' Every fill call receives the same ds. All of them must finish before ds.WriteXml,
        ' because anything added to ds after that point does not reach the written file.
        objMain.CreationInfo_Details(ds)
        objMain.Form_ZALVERIX6_Details(ds)
        objMain.PartA_GEN1_Details(ds)
        objMain.PartA_GEN2_Details(ds)
        objMain.PartB_QD_Details(ds)
        objMain.ScheduleVIA_Details(ds)
        objMain.PartB_TI_Details(ds)
        ' From start year 2012 the _2012 variant of the TTI fill replaces the older one. Exactly
        ' one of the two runs.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2012 Then
            objMain.PartB_TTI_Details_2012(ds)
        Else
            objMain.PartB_TTI_Details(ds)
        End If
        objMain.Verification_Details(ds)
        objMain.ScheduleBA_Details(ds)
        ' Years up to 2016 use the older HP fill, and 2017 onward uses the _2017 variant.
        If (Val(Mid(mdMain.GlYear, 1, 4)) < 2017) Then
            objMain.ScheduleHP_Details(ds)
        Else
            objMain.ScheduleHP_Details_2017(ds)
        End If
        objMain.CorpScheduleBP_Details(ds)
        objMain.ScheduleDPM_Details(ds)
        objMain.ScheduleDOA_Details(ds)
        objMain.ScheduleDEP_Details(ds)
        objMain.ScheduleDCG_Details(ds)
        objMain.ScheduleESR_Details(ds)
        ' Only years before 2014 fill a CG table here. Years before 2013 use the older method, and
        ' 2013 alone uses ScheduleCGDetails_2013. From 2014 on, neither runs, and capital gains
        ' are handled later by CapGain_2019.
        If (Val(Mid(mdMain.GlYear, 1, 4)) < 2013) Then
            objMain.ScheduleCG_Details(ds)
        ElseIf (Val(Mid(mdMain.GlYear, 1, 4)) = 2013) Then
            objMain.ScheduleCGDetails_2013(ds)
        End If
        objMain.ScheduleOS_Details(ds)
        objMain.ScheduleCYLA_Details(ds)
        objMain.ScheduleBFLA_Details(ds)
        ' This CFL fill runs only before 2020. From 2020 the form's own ScheduleCFL_Details_2020
        ' is called further down instead.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2020 Then objMain.ScheduleCFL_Details_2019(ds)

        objMain.Schedule80G_Details_2019(ds)

        objMain.Schedule80_IA_Details(ds)
        ' The IB table is filled only before 2014, which matches the split in the 80-IA/IB/IC
        ' output further down.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2014 Then objMain.Schedule80_IB_Details(ds)
        objMain.Schedule80_IC_Details(ds)

        objMain.ScheduleSTTC_Details(ds)
        objMain.ScheduleSI_Details_2019(ds)
        objMain.ScheduleEI_Details(ds)
        objMain.ScheduleMAT_Details(ds)
        ' The MATC fill switches to the _2012 variant from start year 2012.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2012 Then
            objMain.ScheduleMATC_Details(ds)
        Else
            objMain.ScheduleMATC_Details_2012(ds)
        End If

        objMain.ScheduleDDT_Details(ds)
        objMain.ScheduleFBI_Details(ds)
        objMain.ScheduleFB_Details(ds)
        objMain.ScheduleIT_Details(ds)

        ' TR1 data is added only from 2014. The TR1 output block further down is written for every
        ' year regardless.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then
            objMain.ScheduleTR1_Details_2014(ds)
        End If

        objMain.ScheduleTCS_Details(ds)
        objMain.ScheduleFBT_Details(ds)
        objMain.ScheduleDDTP_Details(ds)
        ' UD and FA tables exist in ds only from start year 2012.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2012 Then
            objMain.ScheduleUD(ds)
            objMain.ScheduleFA_Details(ds)
        End If
        ' This is the only place ds is written. The calls that follow work on the file or on the
        ' database, not on ds.
        ds.WriteXml(ClientPath)

        ' These two calls run right after the write and before any tag-driven step, so every later
        ' step sees the file as they leave it.
        Call RemoveRows_Xml()
        Call EditXmlFile()

        ' From here on, each call is given tag text whose openings and closings pair up across
        ' neighbouring calls. Moving, dropping or reordering a call breaks that nesting.
        Call edfunGeneral_2("<AssesseeName>", "</AssesseeName>", False)
        Call edfunGeneral_1("<PAN")
        Call edfunGeneral_1("<CINissuedByMCA")
        Call edfunGeneral_2("<Address>", "</PinCode>", False)
        Call edfunGeneral_2("<Phone>", "</Phone>", False)
        ' CountryCodeMobile is written only from 2018, and MobileNo only from 2011.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
            Call edfunGeneral_1("<CountryCodeMobile>")
        End If
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2011 Then
            Call edfunGeneral_1("<MobileNo>")
        End If
        Call edfunGeneral_1("<EmailAddress>")
        Call edfunGeneral_1("</Address>")
        Call edfunGeneral_2("<DateOFFormOrIncorp>", "</StatusOrCompanyType>", False)
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2012 Then
            Call edfunGeneral_2("<DomesticCompFlg>", "</DomesticCompFlg>", False)
        End If
        Call edfunGeneral_1("</OrgFirmInfo>")

        Call edfunGeneral_1("<FilingStatus>")
        Call edfunGeneral_2("<ReturnFileSec>", "</ReturnFileSec>", False)
        ' Fill_Ori_2019 sits between the ReturnFileSec range and the ResidentialStatus range, so
        ' its output lands at that point inside FilingStatus.
        Call Fill_Ori_2019()
        Call edfunGeneral_2("<ResidentialStatus>", "</AsseseeRepFlg>", False)
        Call edfunGeneral_2("<AssesseeRep>", "</AssesseeRep>", False)
        ' Fill_SCH is called with a section name. It is called again near the end with "SCH_SH1_2"
        ' and "SCH_SHAL1".
        Call Fill_SCH("STARTUP")
        Call edfunGeneral_1("</FilingStatus>")
        Call edfunGeneral_1("</PartA_GEN1>")
        Call edfunGeneral_2("<PartA_GEN2For6 >", "</LiableSec44ABflg>", False)
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
            Call edfunGeneral_2("<AuditedByAccountantFlg>", "</AuditedByAccountantFlg>", False)
        End If
        Call edfunGeneral_2("<AuditInfo>", "</AuditInfo>", False)

        Call edfunGeneral_2("<RepSec92EFlag>", "</RepSec92EFlag>", False)
        Call edfunGeneral_2("<LiableSec92Eflg>", "</LiableSec92Eflg>", False)
        Call edfunGeneral_2("<AuditDetails92E>", "</AuditDetails92E>", False)
        Call edfunGeneral_2_SI("<AuditDetails>", "</AuditDetails>", False)

        Call ADDOthAudit()
        Call edfunGeneral_2("<HoldingStatus>", "</HoldingStatus>", False)
        Call edfunGeneral_2("<BusOrganisation>", "</BusOrganisation>", False)
        ' Key persons and shareholder information go through their own edfunGeneral_Key and
        ' edfunGeneral_Share routines rather than the generic range call. ADDOwner follows only
        ' from 2019.
        Call edfunGeneral_Key("<KeyPersons>", "</KeyPersons>")
        Call edfunGeneral_Share("<ShareHolderInfo>", "</ShareHolderInfo>")
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
            Call ADDOwner()
        End If

        Call edfunGeneral_2("<NatureOfComp>", "</NatureOfComp>", False)
        Call edfunGeneral_2("<NatOfBus>", "</NatOfBus>", False)
        Call edfunGeneral_1("</PartA_GEN2For6>")
        ' Before 2013 the shown calls open FundSrc and close FundApply, leaving the elements in
        ' between to F_BSXML. From 2013 they open EquityAndLiablities and close only the outer
        ' element, with F_BSXML_13 filling the inside.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2013 Then
            Call edfunGeneral_WL("   <PARTA_BSFor6 >")
            Call edfunGeneral_WL("       <FundSrc>")
            Call F_BSXML("BAL")
            Call edfunGeneral_WL("       </FundApply>")
            Call edfunGeneral_WL("   </PARTA_BSFor6>")
        Else
            Call edfunGeneral_WL("   <PARTA_BSFor6FrmAY13 >")
            Call edfunGeneral_WL("       <EquityAndLiablities>")
            Call F_BSXML_13("BAL")
            Call edfunGeneral_WL("   </PARTA_BSFor6FrmAY13 >")
        End If

        ' The IndAS balance sheet block is chosen by whether any INDBS row exists for this code.
        ' With rows, it is built from F_INDBSXML. With none, edfunGeneral_BSInsAS is used instead.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
            rs.Open("select * from ret_taxauditnew where ((d_type = 'INDBS') and code = '" & SqlCode & "')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                Call edfunGeneral_WL("   <PARTA_BSIndAS>")
                Call edfunGeneral_WL("   <EquityAndLiablities>")
                Call F_INDBSXML("BAL")
                Call edfunGeneral_WL("   </PARTA_BSIndAS>")
            Else
                Call edfunGeneral_BSInsAS()
            End If
            ' The same Recordset is reopened at the next two queries. ADO refuses to open a
            ' Recordset that is already open, so each Close is needed before the next Open.
            rs.Close()
        End If

        Dim Dtotal As Double
        Dim sql As String

        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then
            ' This permanently deletes the PL_6 rows with slno 449 or 520 for this code on every
            ' run from 2014. It must happen before F_BSXML_2019("PL") reads the table.
            con.Execute("delete * from ret_taxauditnew where d_type = 'PL_6' and code = '" & SqlCode & "' and (slno = 449 or slno=520)")

            If Val(Mid(mdMain.GlYear, 1, 4)) < 2018 Then
                ' Rows at pslno 273 move to 274.5, after the rows at 274, so the two sets come out
                ' in swapped order. Rows already moved no longer match 273, so a later run leaves
                ' the order as it is. This runs only for start years 2014 to 2017.
                con.Execute("update ret_taxauditnew set pslno=274.5 where pslno = 273 and d_type = 'PL_6' and code = '" & SqlCode & "'")
            End If


            ' OI_6 rows at pslno 201 to 204 are moved to 34.1 to 34.4, so they sort between 34 and
            ' 35 wherever pslno sets the order. After the first run no rows remain at 201 to 204,
            ' so repeating these updates changes nothing.
            con.Execute("update ret_taxauditnew set pslno=34.1 where pslno = 201 and d_type = 'OI_6' and code = '" & SqlCode & "'")
            con.Execute("update ret_taxauditnew set pslno=34.2 where pslno = 202 and d_type = 'OI_6' and code = '" & SqlCode & "'")
            con.Execute("update ret_taxauditnew set pslno=34.3 where pslno = 203 and d_type = 'OI_6' and code = '" & SqlCode & "'")
            con.Execute("update ret_taxauditnew set pslno=34.4 where pslno = 204 and d_type = 'OI_6' and code = '" & SqlCode & "'")

        End If

        ' This runs after the renumbering above, so the PL output already reflects the moved and
        ' deleted rows.
        Call F_BSXML_2019("PL")
        Call edfunGeneral_WL("   </PARTA_PL>")

        '*************INDAS *************************
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
            ' The IndAS profit and loss block follows the same rule as the balance sheet: INDPL
            ' rows for this code select F_INDBSXML, and no rows selects edfunGeneral_PLIndAS.
            rs.Open("select * from ret_taxauditnew where (( d_type = 'INDPL') and code = '" & SqlCode & "')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                Call edfunGeneral_WL("<PARTA_PLIndAS>")
                Call edfunGeneral_WL("<CreditsToPL>")
                Call F_INDBSXML("PL")
                Call edfunGeneral_WL("</NoBooksOfAccPL>")
                Call edfunGeneral_WL("</PARTA_PLIndAS>")
            Else
                Call edfunGeneral_PLIndAS()
            End If
            rs.Close()
        End If

        Call edfunGeneral_WL("   <PARTA_OI >")
        Call F_PLXML_13("OI")
        ' When OI14A is False at this point, the 14A disallowance element is written with a value
        ' of 0.
        If Not OI14A Then Call edfunGeneral_WL("<AmountOfExpDisAllwUs14A>0</AmountOfExpDisAllwUs14A>")
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
            Call edfunGeneral_WL("<ScheduleTPSAFlg>N</ScheduleTPSAFlg>")
        End If
        Call edfunGeneral_WL("   </PARTA_OI>")
        ' The manufacturing detail is inserted between the two QD ranges only from 2018 and only
        ' when GLManu is True. Otherwise the whole QD range is copied in one call.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 And GLManu = True Then
            Call edfunGeneral_2("<PARTA_QD >", "<ManfactrConcern>", False)
            ADDManu()
            Call edfunGeneral_2("<FinishrByProd>", "</PARTA_QD>", False)
        Else
            Call edfunGeneral_2("<PARTA_QD >", "</PARTA_QD>", False)
        End If

        Call edfunGeneral_1("<ScheduleHP >")
        ' The property details use the _2019 HP routine. The two HP closing tags follow it as
        ' separate calls.
        Call edfunGeneral_H_2019("<PropertyDetails>", "</PropertyDetails>")
        Call edfunGeneral_1("</TotalIncomeChargeableUnHP>")
        Call edfunGeneral_1("</ScheduleHP>")
        Call edfunGeneral_1("<CorpScheduleBP >")

        Call edfunGeneral_2("<BusinessIncOthThanSpec>", "</NetProfLossSpecifiedBus>", False)
        Call edfunGeneral_2("<IncRecCredPLOthHeadDtls>", "</IncRecCredPLOthHeadDtls>", False)
        Call edfunGeneral_1("<PLUs44sChapXIIGOthrUs115B>")
        ' Fill_Bus_2019 runs right after the opening of PLUs44sChapXIIGOthrUs115B, so its output
        ' belongs inside that element.
        Call Fill_Bus_2019()

        Call edfunGeneral_2("<IncCredPL>", "</AOPBOISharInc>", False)

        Call edfunGeneral_2_SI("<OtherExmptIncDtls>", "</OtherExmptIncDtls>", False)
        Call edfunGeneral_2("<OthExempInc>", "</TotExempInc>", False)

        Call edfunGeneral_1("</IncCredPL>")

        Call edfunGeneral_1("<BalancePLOthThanSpecBus>")
        Call edfunGeneral_2("<ExpDebToPLOthHeadDtls>", "</ExpDebToPLOthHeadDtls>", False)
        Call edfunGeneral_2("<ExpDebToPLExemptInc>", "</DepreciationDebPLCosAct>", False)
        Call edfunGeneral_2("<DepreciationAllowITAct32>", "</DepreciationAllowITAct32>", False)
        Call edfunGeneral_2("<AdjustPLAfterDeprOthSpecInc>", "</AmtDisallUs43BNowAllow>", False)
        Call edfunGeneral_2("<DeductUs35AC>", "</DeductUs35AC>", False)
        Call edfunGeneral_2("<AnyOthAmtAllDeduct>", "</PLAftAdjDedBusOthThanSpec>", False)
        Call edfunGeneral_2("<DeemedProfitBusUs>", "</DeemedProfitBusUs>", False)
        Call edfunGeneral_1("</ProfitLossBfrDeductUs10s>")
        Call edfunGeneral_2("<DeductionUs10s>", "</DeductionUs10s>", False)
        Call edfunGeneral_2("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>", False)
        Call edfunGeneral_2("<ChrgblIncUndrRule7>", "</BalIncDeemedFrmAgri>", False)

        Call edfunGeneral_1("</BusinessIncOthThanSpec>")
        Call edfunGeneral_2("<SpecBusinessInc>", "</SpecBusinessInc>", False)
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2012 Then
            ' edfunGeneral_New1 adds an extra part of the business schedule only from 2012.
            ' FillBusLoss_2014 adds another only from 2014.
            Call edfunGeneral_New1()
        End If
        Call edfunGeneral_1("</IncChrgUnHdProftGain>")

        If (Val(Mid(mdMain.GlYear, 1, 4)) >= 2014) Then
            Call FillBusLoss_2014()
        End If
        Call edfunGeneral_1("</CorpScheduleBP>")
        Call edfunGeneral_2("<ScheduleDPM >", "</ScheduleDPM>", False)
        Call edfunGeneral_2("<ScheduleDOA >", "</ScheduleDOA>", False)
        Call edfunGeneral_1("<ScheduleDEP >")
        Call edfunGeneral_1("<SummaryFromDeprSch>")
        Call edfunGeneral_2("<PlantMachinerySummary>", "</PlantMachinerySummary>", False)
        Call edfunGeneral_2("<BuildingSummary>", "</BuildingSummary>", False)
        Call edfunGeneral_2("<FurnitureSummary>", "</TotalDepreciation>", False)

        Call edfunGeneral_1("</SummaryFromDeprSch>")
        Call edfunGeneral_1("</ScheduleDEP>")

        ' DCG goes through its own edfunGeneral_D routine. Capital gains follow from CapGain_2019
        ' after ESR.
        Call edfunGeneral_D("<ScheduleDCG >", "</ScheduleDCG>")
        Call edfunGeneral_2("<ScheduleESR >", "</ScheduleESR>", False)
        Call CapGain_2019()

        Call edfunGeneral_1("<ScheduleOS >")
        Call edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</AnyOtherIncome>", False)
        ' OTH_OTH is placed after the AnyOtherIncome range and before the special-rate range, and
        ' OTH_NewLast closes the other-sources part just before ScheduleOS ends.
        Call OTH_OTH()
        Call edfunGeneral_2("<IncChargeableSpecialRates>", "</PassThrIncOSChrgblSplRate>", False)
        Call edfunGeneral_2("<Deductions>", "</Deductions>", False)
        Call edfunGeneral_1("</AmtNotDeductibleUs58>")
        Call edfunGeneral_1("</ProfitChargTaxUs59>")

        Call edfunGeneral_1("</BalanceNoRaceHorse>")
        Call edfunGeneral_1("</IncOthThanOwnRaceHorse>")

        Call edfunGeneral_1("<TotOthSrcNoRaceHorse>")
        Call edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
        Call edfunGeneral_1("<IncChargeableFrmOthSrc>")

        Call OTH_NewLast()
        Call edfunGeneral_1("</ScheduleOS>")

        Call edfunGeneral_2("<ScheduleCYLA >", "</ScheduleCYLA>", False)
        Call edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")

        ' Before 2020, CFL output comes from edfunGeneral_CFL. From 2020, the form's
        ' ScheduleCFL_Details_2020 is given ds here, after ds has already been written to the
        ' file.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2020 Then
            Call edfunGeneral_CFL("<ScheduleCFL >", "</ScheduleCFL>", False)
        Else
            ScheduleCFL_Details_2020(ds)
        End If

        ' The UD block is written only from 2014, as three ranges and a separate closing tag.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then
            Call edfunGeneral_2("<ZALVERIXScheduleUD >", "</CurAllowBalCFNY>", False)
            Call edfunGeneral_2_SI("<ScheduleUD>", "</ScheduleUD>", False)
            Call edfunGeneral_2("<TotBFUDepritAmt>", "</TotalBalCFNY>", False)
            Call edfunGeneral_1("</ZALVERIXScheduleUD>")
        End If

        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2016 Then
            ' ICDS output is added only from 2016.
            Call ICDS()
        End If
        ' Dtotal sums fig_1 over every 10A row for this code. Appending "" turns a null field into
        ' an empty string, which Val reads as 0. For example, rows 1500, null and 250 give 1750.
        Dtotal = 0
        rs.Open("select * from ret_dep1 where code = '" & SqlCode & "' and d_type='10A' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            While Not rs.EOF
                Dtotal += Val(rs.Fields("fig_1").Value & "")
                rs.MoveNext()
            End While
        End If
        rs.Close()

        ' When the 10A total is 0, including when there are no rows, the whole Schedule10A element
        ' is left out. Otherwise each of the five unit groups is written in turn, and the total
        ' closes the element.
        If Val(Dtotal) <> 0 Then

            Call edfunGeneral_WL("    <Schedule10A >")

            ' grp must equal the stored group text exactly, character for character. A row whose
            ' grp differs in any way is counted in Dtotal above but matched by none of these five
            ' queries.
            sql = "select * from ret_dep1 where code = '" & SqlCode & "' and d_type='10A' and grp='Units located in Software Technology Park' order by grp"
            Call edfunGeneral_10GEN2("10A", sql, "<DeductSTP>", "</DeductSTP>")

            sql = "select * from ret_dep1 where code = '" & SqlCode & "' and d_type='10A' and grp='Units in Electronic Hadrware Technology Park' order by grp"
            Call edfunGeneral_10GEN2("10A", sql, "<DeductEHTP>", "</DeductEHTP>")

            sql = "select * from ret_dep1 where code = '" & SqlCode & "' and d_type='10A' and grp='Units located in Free Trade Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", sql, "<DeductFTZ>", "</DeductFTZ>")

            sql = "select * from ret_dep1 where code = '" & SqlCode & "' and d_type='10A' and grp='Units located in Export Processing Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", sql, "<DeductEPZ>", "</DeductEPZ>")

            sql = "select * from ret_dep1 where code = '" & SqlCode & "' and d_type='10A' and grp='Units located in Special Economic Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", sql, "<DeductSEZ>", "</DeductSEZ>")

            ' The total written here is the sum of all 10A rows, not the sum of the five group
            ' queries.
            Call edfunGeneral_WL("          <TotalDedUs10A>" & Val(Dtotal) & "</TotalDedUs10A>")
            Call edfunGeneral_WL("    </Schedule10A>")

        End If

        ' The 10AA schedule is passed to edfunGeneral_10GEN with its outer opening and closing
        ' tags, so that routine writes the wrapper itself. This differs from the 10A case, where
        ' the wrapper is written here.
        sql = "select * from ret_dep1 where code = '" & SqlCode & "' and d_type='10AA' and grp='Units located in Special Economic Zone' order by grp"
        Call edfunGeneral_10GEN("10AA", sql, "<Schedule10AA >", "<DeductSEZ>", "</DeductSEZ>", "</Schedule10AA>")
        ' The 10B and 10BA schedules are written only for years before 2013.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2013 Then
            sql = "select * from ret_dep1 where code = '" & SqlCode & "'  and d_type='10B' and grp = 'Units located in 100  Export Oriented Units' order by grp"
            Call edfunGeneral_10GEN("10B", sql, "<Schedule10B >", "<DeductEOU>", "</DeductEOU>", "</Schedule10B>")

            sql = "select * from ret_dep1 where code = '" & SqlCode & "'  and d_type='10BA' and grp='Exports of handmade wooden articles' order by grp"
            Call edfunGeneral_10GEN("10AB", sql, "<Schedule10BA >", "<DeductHandWoodArt>", "</DeductHandWoodArt>", "</Schedule10BA>")
        End If

        Call edfunGeneral_1("<Schedule80G")

        ' The four donation categories are written in this fixed order inside Schedule80G,
        ' followed by the totals.
        Call edfunGeneral_80_2019("<Don100Percent>", "</Don100Percent>")
        Call edfunGeneral_80_2019("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
        Call edfunGeneral_80_2019("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
        Call edfunGeneral_80_2019("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")

        Call edfunGeneral_1("<TotalDonationsUs80GCash>")
        Call edfunGeneral_1("<TotalDonationsUs80GOtherMode>")
        Call edfunGeneral_1("<TotalDonationsUs80G>")
        Call edfunGeneral_1("<TotalEligibleDonationsUs80G>")
        Call edfunGeneral_1("</Schedule80G>")
        ' Before 2014 the 80-IA/IB/IC sections are copied as ranges. From 2014 each has its own
        ' routine. Both paths end with the NorthEast range and the two shared closing tags below.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2014 Then
            Call edfunGeneral_2("<Schedule80_IA >", "</Schedule80_IA>", False)
            Call edfunGeneral_2("<Schedule80_IB >", "</Schedule80_IB>", False)
            Call edfunGeneral_2("<Schedule80_IC >", "</DeductInUttaranchal>", False)
        Else
            Call Schedule80IA_2014()
            Call Schedule80IB_2014()
            Call Schedule80IC_2014()
        End If
        Call edfunGeneral_2("<DeductInNorthEast>", "</DeductInNorthEast>", False)
        Call edfunGeneral_1("</TotSchedule80_IC>")
        Call edfunGeneral_1("</Schedule80_IC>")

        Call edfunGeneral_2("<ScheduleVIA >", "</ScheduleVIA>", False)
        Call edfunGeneral_1("<ScheduleSI >")

        Call edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>", False)
        ' The TotSplRateInc closing tag is written only from 2020.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
            Call edfunGeneral_1("</TotSplRateInc>")
        End If
        Call edfunGeneral_1("</TotSplRateIncTax>")
        Call edfunGeneral_1("</ScheduleSI>")
        ' Only start years 2013 to 2015 split ScheduleEI into separate ranges around the
        ' share-of-profit details. Every other year copies ScheduleEI in one range.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 And Val(Mid(mdMain.GlYear, 1, 4)) < 2016 Then
            Call edfunGeneral_2("<ScheduleEI >", "</NetAgriIncOrOthrIncRule7>", False)
            Call edfunGeneral_2("<ShareOfProfitFirmAOPDtls>", "</ShareOfProfitFirmAOPDtls>", False)
            Call edfunGeneral_2("<TotalShareIncAOP>", "</TotalExemptInc>", False)
            Call edfunGeneral_1("</ScheduleEI>")
        Else
            Call edfunGeneral_2("<ScheduleEI >", "</ScheduleEI>", False)
        End If
        Call edfunGeneral_1("<ScheduleMAT >")
        ' The end of the first MAT range moves from ProfBeforeTaxPLAcnt before 2012 to
        ' ProfAfterTaxPLAcnt from 2012.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2012 Then
            Call edfunGeneral_2("<PLAcntPrepSchedVICompAct>", "</ProfBeforeTaxPLAcnt>", False)
        Else
            Call edfunGeneral_2("<PLAcntPrepSchedVICompAct>", "</ProfAfterTaxPLAcnt>", False)
        End If

        Call edfunGeneral_2("<Additions>", "</Additions>", False)
        Call edfunGeneral_2("<Deducts>", "</Deducts>", False)
        ' From 2020 the MAT range is split at FinancialStamentFlag so that ADDMAT2020 can insert
        ' its part before DeemedTotalIncUs115JB.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2020 Then
            Call edfunGeneral_2("<BookProfUs115JB>", "</TaxPayableUs115JB>", False)
        Else
            Call edfunGeneral_2("<BookProfUs115JB>", "</FinancialStamentFlag>", False)
            Call ADDMAT2020()
            Call edfunGeneral_2("<DeemedTotalIncUs115JB>", "</TaxPayableUs115JB>", False)
        End If
        Call edfunGeneral_1("</ScheduleMAT>")

        ' From 2013 MATC is built from several ranges, with the CurAssYr range added only from
        ' 2018.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2013 Then
            Call edfunGeneral_2("<ScheduleMATC >", "</ScheduleMATC>", False)
        Else
            Call edfunGeneral_2("<ScheduleMATC >", "</AmtOfTaxWithCred>", False)
            Call edfunGeneral_2_SI("<UtilMATCredAvl>", "</UtilMATCredAvl>", False)

            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
                Call edfunGeneral_2("<CurAssYr>", "</BalMATCredCFCurAY>", False)
            End If

            Call edfunGeneral_2("<TotMatCredGross>", "</TotMatCredSetOff>", False)
            Call edfunGeneral_2("<TotMatCredBF>", "</AmtMATLiabAllAssYrAvailSubseqYr>", False)
            Call edfunGeneral_1("</ScheduleMATC>")

        End If
        Call edfunGeneral_1("<ScheduleDDT >")
        ' DDT output uses the _2014 routine before 2020 and the _2020 routine from 2020.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2020 Then
            Call edfunGeneral_DDT_2014("<DDT>", "</DDT>")
        Else
            Call edfunGeneral_DDT_2020("<DDT>", "</DDT>")
        End If

        Call edfunGeneral_1("</ScheduleDDT>")

        ' ScheduleFSI_2019_Details is the form's own method, given ds after the file was written.
        ' It runs just before ScheduleTR1 is opened.
        ScheduleFSI_2019_Details(ds)
        Call edfunGeneral_1("<ScheduleTR1 >")
        Call edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>", False)
        Call edfunGeneral_1("<TotalTaxOutsideIndia>")
        Call edfunGeneral_1("<TotalTaxReliefOutsideIndia>")
        Call edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>")
        Call edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>")
        Call edfunGeneral_1("<TaxPaidOutsideIndFlg>")
        Call edfunGeneral_1("</ScheduleTR1>")
        Call edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>", False)
        Call Fill_SCH("SCH_SH1_2")
        Call Fill_SCH("SCH_SHAL1")
        ' GenSchDI runs for start year 2020 only. The two GST routines run from 2018.
        If Val(Mid(mdMain.GlYear, 1, 4)) = 2020 Then Call GenSchDI()
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
            Call edfunGeneral_EXPGST()
            Call edfunGeneral_PRGST()
        End If

        Call edfunGeneral_2("<PartB-TI >", "</IncomeFromHP>", False)
        Call edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>", False)
        Call edfunGeneral_1("<CapGain>")
        Call edfunGeneral_2("<ShortTerm>", "</ShortTerm>", False)
        Call edfunGeneral_2("<LongTerm>", "</LongTerm>", False)
        Call edfunGeneral_2("<TotalCapGains>", "</TotalCapGains>", False)
        ' This range starts at the CapGain closing tag, so it continues after the three capital
        ' gain ranges above and runs through IncFromOS.
        Call edfunGeneral_2("</CapGain>", "</IncFromOS>", False)
        Call edfunGeneral_2("<TotalTI>", "</IncChargeTaxSplRate111A112>", False)
        Call edfunGeneral_2("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>", False)
        Call edfunGeneral_1("<DeductionsUnder10Aor10AA>")
        Call edfunGeneral_2("<TotalIncome>", "</DeemedTotIncSec115JB>", False)

        Call edfunGeneral_1("</PartB-TI>")
        Call edfunGeneral_1("<PartB_TTI >")

        ' Before 2012 the tax computation is copied in three ranges. From 2012 it is assembled
        ' piece by piece, and the surcharge range ends at a different tag for 2013 than for later
        ' years.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2012 Then
            Call edfunGeneral_2("<ComputationOfTaxLiability>", "<TaxOnDeemedTotIncSec115JB>", False)
            Call edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
            Call edfunGeneral_2("<GrossTaxPayable>", "</GrossTaxLiability>", False)
        Else
            Call edfunGeneral_1("<ComputationOfTaxLiability>")
            Call edfunGeneral_2("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>", False)
            Call edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
            If Val(Mid(mdMain.GlYear, 1, 4)) = 2013 Then
                Call edfunGeneral_2("<SurchargeOnTaxPayable>", "</TaxPaidUnderCredit>", False)
            ElseIf Val(Mid(mdMain.GlYear, 1, 4)) < 2013 Then
                Call edfunGeneral_2("<SurchargeOnTaxPayable>", "</TaxPayableAfterCredUs115JAA>", False)
            Else
                Call edfunGeneral_2("<GrossTaxPayable>", "</CredUs115JAATaxPaid>", False)
                Call edfunGeneral_1("<TaxPayableAfterCredUs115JAA>")
            End If
        End If

        Call edfunGeneral_2("<TaxRelief>", "</TaxRelief>", False)
        Call edfunGeneral_1("<NetTaxLiability>")
        Call edfunGeneral_2("<IntrstPay>", "</IntrstPay>", False)

        Call edfunGeneral_1("<AggregateTaxInterestLiability>")
        Call edfunGeneral_1("</ComputationOfTaxLiability>")

        Call edfunGeneral_1("<TaxPaid>")
        Call edfunGeneral_2("<TaxesPaid>", "</TaxesPaid>", False)

        Call edfunGeneral_BAL("</BalTaxPayable>")
        Call edfunGeneral_1("</TaxPaid>")

        ' Before 2014 only the RefundsDue closing tag is written. 2014 copies the Refund range as
        ' it is. From 2015 the refund is rebuilt with bank details from GenBank_2015. From 2014
        ' on, every year adds AssetOutsideIndiaFlg.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2014 Then


            Call edfunGeneral_1("</RefundsDue>")
        Else
            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2015 Then
                Call edfunGeneral_1("<Refund>")
                Call edfunGeneral_1("<RefundDue>")
                GenBank_2015()
                Call edfunGeneral_1("</Refund>")
            Else
                Call edfunGeneral_2("<Refund>", "</Refund>", False)

            End If

            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then

                Call edfunGeneral_1("<AssetOutsideIndiaFlg>")

            End If

        End If

        Call edfunGeneral_1("</PartB_TTI>")

        ' The FBT part is written only for start years up to 2009.
        If Val(Mid(mdMain.GlYear, 1, 4)) <= 2009 Then
            Call edfunGeneral_1("<PartCAnd8B >")
            Call edfunGeneral_2("<ValueOfFBT>", "</ValueOfFBT>", False)
            Call edfunGeneral_2("<FBTPayable>", "</TotFBTLiability>", False)
            Call edfunGeneral_2("<FBTInterestPayable>", "</FBTInterestPayable>", False)
            Call edfunGeneral_1("<AggreFBTLiability>")

            Call edfunGeneral_2("<FBTTaxesPaid>", "</FBTTaxesPaid>", False)
            Call edfunGeneral_2("<BalFBTLiability>", "</RefundFBT>", False)
            Call edfunGeneral_1("</PartCAnd8B>")
        End If

        Call edfunGeneral_2("<ScheduleBA >", "</ScheduleBA>", False)
        Call edfunGeneral_IT("<ScheduleIT >", "</ScheduleIT>")

        ' The two TDS routines run between ScheduleIT and ScheduleTCS, so their output lands
        ' there.
        FillTDS2019()
        FillTDS_3_2019()

        Call edfunGeneral_1("<ScheduleTCS >")
        ' From 2014 TCS details use edfunGeneral_TCS2014. Before 2014, edfunGeneral_TDS2 is used
        ' with 2 as its third argument.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2014 Then
            Call edfunGeneral_TDS2("<TCSDetails>", "</TCSDetails>", 2)
        Else
            Call edfunGeneral_TCS2014("<TCSDetails>", "</TCSDetails>")
        End If


        ' The TCS total is added only from 2015, and only when TCS_2015 is above zero.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then

            Call ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")

        End If

        Call edfunGeneral_1("</ScheduleTCS>")

        Call edfunGeneral_1("<Verification >")
        Call edfunGeneral_2("<Declaration>", "</Declaration>", False)
        Call edfunGeneral_2("<Place>", "</Date>", False)
        Call edfunGeneral_1("</Verification>")
        ' Before 2014 ZALVERIX6 and ZALVERIX are closed in one call; later years close them separately.
        ' These are the only calls here that pass True.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2014 Then
            Call edfunGeneral_2("</ZALVERIX6>", "</ZALVERIX>", True)
        Else
            Call edfunGeneral_1("</ZALVERIX6>")
            Call edfunGeneral_2("</ZALVERIX>", "</ZALVERIX>", True)
        End If

        ' CorrTrading runs after the root tags are closed. Correction2020 follows it only from
        ' 2020.
        Call CorrTrading()

        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
            Call Correction2020()
        End If

        ' This is an exact text compare, so GlYear must be in "YYYY-YY" form to reach a year
        ' branch. Any other value, including every year from 2014-15 on, falls through to
        ' edfunGeneral_ZALVERIX_2014.
        If mdMain.GlYear = "2007-08" Then
            Call edfunGeneral_ZALVERIX()
        ElseIf mdMain.GlYear = "2008-09" Then
            Call edfunGeneral_ZALVERIX_2008()
        ElseIf mdMain.GlYear = "2009-10" Then
            Call edfunGeneral_ZALVERIX_2009()
        ElseIf mdMain.GlYear = "2010-11" Then
            Call edfunGeneral_ZALVERIX_2010()
        ElseIf mdMain.GlYear = "2011-12" Then
            Call edfunGeneral_ZALVERIX_2011()
        ElseIf mdMain.GlYear = "2012-13" Then
            Call edfunGeneral_ZALVERIX_2012()
        ElseIf mdMain.GlYear = "2013-14" Then
            Call edfunGeneral_ZALVERIX_2013()
        Else
            Call edfunGeneral_ZALVERIX_2014()
        End If
        ' These two calls run for every year, after the year-specific call chosen above.
        edfunGeneral_ZALVERIX1()
        Call edfunGeneral_PIN()

        ' Remarks is the last step before signing. For years before 2015, nothing runs after it.
        Call Remarks()
        Dim S1 As String
        ' S1 starts as "-", the same text as the digest placeholder in the file.
        S1 = "-"

        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2015 Then

            Dim fiXML As System.IO.FileInfo
            Dim proc As System.Diagnostics.Process = Nothing

            ' The signing tool is looked for only in the application's startup folder.
            fiXML = New System.IO.FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")
            ' Signing runs only from start year 2015, and only when iTAX_ZALVERIX.exe is in the startup
            ' folder. Otherwise the message is shown and the file written above is left as it is.
            If fiXML.Exists Then
                ' Each year has its own argument string, built as three fields joined by "^": a
                ' year-specific first field, ClientPath, and a key. The branches cover 2015 to
                ' 2019 one by one and 2020 onward together, so proc is always set whenever this
                ' block runs.
                If Val(Mid(mdMain.GlYear, 1, 4)) = 2015 Then
                    proc = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1526^" & ClientPath & "^YOUR_ZALVERIX_KEY_2015")
                ElseIf Val(Mid(mdMain.GlYear, 1, 4)) = 2016 Then
                    proc = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1961^" & ClientPath & "^YOUR_ZALVERIX_KEY_2016")
                ElseIf Val(Mid(mdMain.GlYear, 1, 4)) = 2017 Then
                    proc = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1624^" & ClientPath & "^YOUR_ZALVERIX_KEY_2017")
                ElseIf Val(Mid(mdMain.GlYear, 1, 4)) = 2018 Then
                    proc = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1405^" & ClientPath & "^YOUR_ZALVERIX_KEY_2018")
                ElseIf Val(Mid(mdMain.GlYear, 1, 4)) = 2019 Then
                    proc = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1248^" & ClientPath & "^YOUR_ZALVERIX_KEY_2019")
                ElseIf Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
                    proc = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1645^" & ClientPath & "^YOUR_ZALVERIX_KEY_2020")
                End If
                ' The digest is read from TempZALVERIX.ini only after the tool has exited, so this wait
                ' must come before the lookup.
                Do Until proc.HasExited
                Loop
                Dim str As String
                Dim objINI As New clsIniFile
                objINI.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
                ' The digest is looked up in section "ZALVERIX" under the file path with every space
                ' removed, e.g. "C:\My Returns\a.xml" gives key "C:\MyReturns\a.xml". Each
                ' "###1234###" in the stored value is turned back into "=".
                S1 = Replace(objINI.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
                objINI = Nothing
                ' When INDAS is True the digest is emptied, so the placeholder is replaced by an
                ' empty Digest element.
                If INDAS = True Then
                    S1 = ""
                End If
                ' The file is copied line by line to ClientPath & "_Dup" with the placeholder
                ' replaced. A line matches only if it holds the whole
                ' "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>" text exactly.
                fs = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
                Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Create)
                Dim t1 As New System.IO.StreamWriter(fs1)
                Dim t2 As New System.IO.StreamReader(fs)

                ' Peek returns -1 at end of file, so the loop stops after the last line.
                While t2.Peek > -1
                    str = t2.ReadLine

                    str = Replace(str, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & S1 & "</ZALVERIXForm:Digest>")

                    t1.WriteLine(str)
                End While
                ' Both streams are closed before the copy. Closing the reader releases ClientPath
                ' so it can be overwritten, and closing the writer flushes the last lines into
                ' _Dup.
                t2.Close()

                t1.Close()
                Dim fiXML1 As System.IO.FileInfo
                fiXML1 = New System.IO.FileInfo(ClientPath & "_Dup")
                Dim fiXML2 As System.IO.FileInfo
                ' CopyTo with overwrite True replaces the original file with the updated copy, and
                ' the temporary _Dup file is then deleted.
                fiXML2 = fiXML1.CopyTo(ClientPath, True)

                fiXML1.Delete()
            Else
                ' This message is shown when the signing tool is missing. The XML written above
                ' stays in place with the placeholder unchanged.
                MsgBox("Please update the software to generate the return")

            End If
        End If

    End Sub

End Class
