' Copies figures from the local database into the DataSet tables used to build the return, one
' method per schedule. Both methods query Connection2 for the record code in Glcode. They use the
' first four characters of Glyear as a year to decide which rows and columns to fill, and they
' read ITRNO to name the parent-link column. Each child row is linked by writing its parent's
' numeric id into a matching "_Id" column, so a parent row is always added before its children.
' ScheduleBFLA_Details_2014 adds three columns to IncCYLA, so it can run only once per DataSet.
' ScheduleTDS3_Details also updates the class fields TDS3OTHSAL_2015 and TDS3OTHSAL_Count.
Partial Public Class clsMain

    ''' <summary>
    ''' Reads at most one ret_prevloss record for Glcode. It adds one ScheduleBFLA row with id 32,
    ''' then one parent row per income head, each carrying ScheduleBFLA_Id 32, and after each parent
    ''' one IncCYLA row carrying that head's id. If no record exists, no rows are added to any
    ''' table.
    ''' </summary>
    Public Sub ScheduleBFLA_Details_2014(ByRef das As DataSet)
        ' The three added columns must not exist yet: a second call on the same DataSet makes
        ' Columns.Add throw DuplicateNameException. Because they are UInt64, a negative figure
        ' cannot be stored in them.
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrUndHeadFromCYLA", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("BFlossPrevYrUndSameHeadSetoff", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrAfterSetOffBFLosses", Type.GetType("System.UInt64"))
        ' The new DataTable is replaced at once by the DataSet's own table, so every row added
        ' below lands in das itself; the same holds for each table fetched after this.
        Dim dtScheduleBFLA As New DataTable
        dtScheduleBFLA = das.Tables("ScheduleBFLA")
        Dim daScheduleBFLA As DataRow

        Dim dtSalary As New DataTable
        dtSalary = das.Tables("Salary")
        Dim daSalary As DataRow

        Dim dtHP As New DataTable
        dtHP = das.Tables("HP")
        Dim daHP As DataRow

        Dim dtBusProfExclSpecProf As New DataTable
        dtBusProfExclSpecProf = das.Tables("BusProfExclSpecProf")
        Dim daBusProfExclSpecProf As DataRow

        Dim dtOthSrcInclRaceHorse As New DataTable
        dtOthSrcInclRaceHorse = das.Tables("OthSrcInclRaceHorse")
        Dim daOthSrcInclRaceHorse As DataRow

        Dim dtOthSrcExclRaceHorse As New DataTable
        dtOthSrcExclRaceHorse = das.Tables("OthSrcExclRaceHorse")
        Dim daOthSrcExclRaceHorse As DataRow

        Dim dtOthSrcRaceHorse As New DataTable
        dtOthSrcRaceHorse = das.Tables("OthSrcRaceHorse")
        Dim daOthSrcRaceHorse As DataRow

        Dim dtTotalBFLossSetOff As New DataTable
        dtTotalBFLossSetOff = das.Tables("TotalBFLossSetOff")
        Dim daTotalBFLossSetOff As DataRow

        Dim dtSTCG15Per As New DataTable
        dtSTCG15Per = das.Tables("STCG15Per")
        Dim daSTCG15Per As DataRow

        Dim dtSTCG30Per As New DataTable
        dtSTCG30Per = das.Tables("STCG30Per")
        Dim daSTCG30Per As DataRow

        Dim dtSTCGAppRate As New DataTable
        dtSTCGAppRate = das.Tables("STCGAppRate")
        Dim daSTCGAppRate As DataRow

        Dim dtLTCG10Per As New DataTable
        dtLTCG10Per = das.Tables("LTCG10Per")
        Dim daLTCG10Per As DataRow

        Dim dtLTCG20Per As New DataTable
        dtLTCG20Per = das.Tables("LTCG20Per")
        Dim daLTCG20Per As DataRow

        Dim dtIncCYLA As New DataTable
        dtIncCYLA = das.Tables("IncCYLA")
        Dim daIncCYLA As DataRow

        Dim ASSTSSSS As New ADODB.Recordset
        ASSTSSSS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A client-side static cursor gives a real RecordCount for the check below. Single quotes
        ' in Glcode are doubled, so a code such as O'K is sent as O''K. This Open sits outside the
        ' Try, so if it throws, the Finally that closes the recordset does not run.
        ASSTSSSS.Open("select * from ret_prevloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Try
        ' Only the first matching record is read; any further records are ignored.
        If ASSTSSSS.RecordCount > 0 Then
            ASSTSSSS.MoveFirst()
            daScheduleBFLA = dtScheduleBFLA.NewRow
            daScheduleBFLA("IncomeOfCurrYrAftCYLABFLA") = Val(ASSTSSSS!Fig_8730.Value)
            daScheduleBFLA("ScheduleBFLA_Id") = Val("32")
            ' The column name depends on ITRNO, so the link to the return's root row follows
            ' whichever form ITRNO names.
            daScheduleBFLA(ITRNO & "_Id") = Val("1")
            dtScheduleBFLA.Rows.Add(daScheduleBFLA)
            ' Glyear "2015-16" gives 2015 and adds the salary head; "2014-15" gives 2014 and skips
            ' it. A non-numeric prefix gives Val 0 and also skips it.
            If Val(Mid(Glyear, 1, 4)) >= 2015 Then
                daSalary = dtSalary.NewRow
                daSalary("Salary_Id") = Val("301")
                daSalary("ScheduleBFLA_Id") = Val("32")
                dtSalary.Rows.Add(daSalary)

                daIncCYLA = dtIncCYLA.NewRow
                daIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(ASSTSSSS!Fig_sal_1.Value)
                daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(ASSTSSSS!Fig_sal_5.Value)
                ' Written as the string "0"; the DataTable converts it to the column's type when
                ' the value is assigned.
                daIncCYLA("IncOfCurYrUnderThatHead") = "0"
                daIncCYLA("Salary_Id") = Val("301")
                dtIncCYLA.Rows.Add(daIncCYLA)
            End If
            ' The house-property head (id 302) is added in every year, using the Fig_1_* and
            ' Fig_tot_1 figures.
            daHP = dtHP.NewRow
            daHP("HP_Id") = Val("302")
            daHP("ScheduleBFLA_Id") = Val("32")
            dtHP.Rows.Add(daHP)

            daIncCYLA = dtIncCYLA.NewRow
            daIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(ASSTSSSS!Fig_1_1.Value)
            daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(ASSTSSSS!Fig_tot_1.Value)
            daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(ASSTSSSS!Fig_1_5.Value)
            daIncCYLA("IncOfCurYrUnderThatHead") = "0"
            daIncCYLA("HP_Id") = Val("302")
            dtIncCYLA.Rows.Add(daIncCYLA)
            ' The business head (id 303) is added only for years 2016 and 2017; for example,
            ' "2018-19" gives 2018 and is skipped. This IncCYLA row leaves IncOfCurYrUnderThatHead
            ' unset.
            If Val(Mid(Glyear, 1, 4)) >= 2016 And Val(Mid(Glyear, 1, 4)) < 2018 Then
                daBusProfExclSpecProf = dtBusProfExclSpecProf.NewRow
                daBusProfExclSpecProf("BusProfExclSpecProf_Id") = Val("303")
                daBusProfExclSpecProf("ScheduleBFLA_Id") = Val("32")
                dtBusProfExclSpecProf.Rows.Add(daBusProfExclSpecProf)

                daIncCYLA = dtIncCYLA.NewRow
                daIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(ASSTSSSS!Fig_2_1.Value)
                If Val(Mid(Glyear, 1, 4)) >= 2012 Then daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(ASSTSSSS!Fig_tot_2.Value)
                daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(ASSTSSSS!Fig_2_5.Value)
                daIncCYLA("BusProfExclSpecProf_Id") = Val("303")
                dtIncCYLA.Rows.Add(daIncCYLA)
            End If
            ' Other sources excluding race horses (id 306) take the Fig_5_* and Fig_tot_5 figures.
            daOthSrcExclRaceHorse = dtOthSrcExclRaceHorse.NewRow
            daOthSrcExclRaceHorse("OthSrcExclRaceHorse_Id") = Val("306")
            daOthSrcExclRaceHorse("ScheduleBFLA_Id") = Val("32")
            dtOthSrcExclRaceHorse.Rows.Add(daOthSrcExclRaceHorse)

            daIncCYLA = dtIncCYLA.NewRow
            daIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(ASSTSSSS!Fig_5_1.Value)
            daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(ASSTSSSS!Fig_tot_5.Value)
            daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(ASSTSSSS!Fig_5_5.Value)
            daIncCYLA("OthSrcExclRaceHorse_ID") = Val("306")
            daIncCYLA("IncOfCurYrUnderThatHead") = "0"
            dtIncCYLA.Rows.Add(daIncCYLA)

            daOthSrcRaceHorse = dtOthSrcRaceHorse.NewRow
            daOthSrcRaceHorse("OthSrcRaceHorse_Id") = Val("307")
            daOthSrcRaceHorse("ScheduleBFLA_Id") = Val("32")
            dtOthSrcRaceHorse.Rows.Add(daOthSrcRaceHorse)
            ' The race-horse head (id 307) has no source figures and is written with all zeros.
            daIncCYLA = dtIncCYLA.NewRow
            daIncCYLA("IncOfCurYrUndHeadFromCYLA") = 0
            daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = 0
            daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = 0
            daIncCYLA("OthSrcRaceHorse_Id") = Val("307")
            daIncCYLA("IncOfCurYrUnderThatHead") = "0"
            dtIncCYLA.Rows.Add(daIncCYLA)

            daSTCG15Per = dtSTCG15Per.NewRow
            daSTCG15Per("STCG15Per_Id") = Val("310")
            daSTCG15Per("ScheduleBFLA_Id") = Val("32")
            dtSTCG15Per.Rows.Add(daSTCG15Per)

            ' One recordset is reused for four efile queries. Each Open is paired with a Close
            ' before the next Open, because an ADODB recordset that is already open cannot be
            ' opened again.
            Dim ASSTSSSSsP As New ADODB.Recordset
            ASSTSSSSsP.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Try
            ' The num6 letter picks the capital-gains category: A feeds the 15% row, C the
            ' applicable-rate row, D the 10% row and E the 20% row. Without a matching efile row
            ' the figures are zero.
            ASSTSSSSsP.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'A'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Only the first matching efile row is used. num1, num2 and num5 fill the three
            ' amounts, and appending "" turns a Null field into "" so that Val returns 0.
            daIncCYLA = dtIncCYLA.NewRow
            If ASSTSSSSsP.EOF Then
                daIncCYLA("IncOfCurYrUndHeadFromCYLA") = 0 : daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = 0 : daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = 0
            Else
                daIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(ASSTSSSSsP!num1.Value & "")
                daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(ASSTSSSSsP!num2.Value & "")
                daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(ASSTSSSSsP!num5.Value & "")
            End If
            daIncCYLA("STCG15Per_Id") = Val("310")
            daIncCYLA("IncOfCurYrUnderThatHead") = "0"
            dtIncCYLA.Rows.Add(daIncCYLA)
            ASSTSSSSsP.Close()

            ' The 30% short-term head (id 311) is always written with zeros and has no efile
            ' lookup.
            daSTCG30Per = dtSTCG30Per.NewRow
            daSTCG30Per("STCG30Per_Id") = Val("311")
            daSTCG30Per("ScheduleBFLA_Id") = Val("32")
            dtSTCG30Per.Rows.Add(daSTCG30Per)
            daIncCYLA = dtIncCYLA.NewRow
            daIncCYLA("IncOfCurYrUndHeadFromCYLA") = 0
            daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = 0
            daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = 0
            daIncCYLA("STCG30Per_Id") = Val("311")
            daIncCYLA("IncOfCurYrUnderThatHead") = "0"
            dtIncCYLA.Rows.Add(daIncCYLA)

            ' The applicable-rate short-term head (id 312) is filled from the efile row whose num6
            ' is C.
            daSTCGAppRate = dtSTCGAppRate.NewRow
            daSTCGAppRate("STCGAppRate_Id") = Val("312")
            daSTCGAppRate("ScheduleBFLA_Id") = Val("32")
            dtSTCGAppRate.Rows.Add(daSTCGAppRate)

            ASSTSSSSsP.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'C'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            daIncCYLA = dtIncCYLA.NewRow
            If ASSTSSSSsP.EOF Then
                daIncCYLA("IncOfCurYrUndHeadFromCYLA") = 0 : daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = 0 : daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = 0
            Else
                daIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(ASSTSSSSsP!num1.Value & "")
                daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(ASSTSSSSsP!num2.Value & "")
                daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(ASSTSSSSsP!num5.Value & "")
            End If
            daIncCYLA("STCGAppRate_Id") = Val("312")
            daIncCYLA("IncOfCurYrUnderThatHead") = "0"
            dtIncCYLA.Rows.Add(daIncCYLA)
            ASSTSSSSsP.Close()

            ' The 10% long-term head (id 313) is filled from the efile row whose num6 is D.
            daLTCG10Per = dtLTCG10Per.NewRow
            daLTCG10Per("LTCG10Per_Id") = Val("313")
            daLTCG10Per("ScheduleBFLA_Id") = Val("32")
            dtLTCG10Per.Rows.Add(daLTCG10Per)

            ASSTSSSSsP.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'D'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            daIncCYLA = dtIncCYLA.NewRow
            If ASSTSSSSsP.EOF Then
                daIncCYLA("IncOfCurYrUndHeadFromCYLA") = 0 : daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = 0 : daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = 0
            Else
                daIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(ASSTSSSSsP!num1.Value & "")
                daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(ASSTSSSSsP!num2.Value & "")
                daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(ASSTSSSSsP!num5.Value & "")
            End If
            daIncCYLA("LTCG10Per_Id") = Val("313")
            daIncCYLA("IncOfCurYrUnderThatHead") = "0"
            dtIncCYLA.Rows.Add(daIncCYLA)
            ASSTSSSSsP.Close()

            ' The 20% long-term head (id 314) is filled from the efile row whose num6 is E.
            daLTCG20Per = dtLTCG20Per.NewRow
            daLTCG20Per("LTCG20Per_Id") = Val("314")
            daLTCG20Per("ScheduleBFLA_Id") = Val("32")
            dtLTCG20Per.Rows.Add(daLTCG20Per)

            ASSTSSSSsP.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'E'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            daIncCYLA = dtIncCYLA.NewRow
            If ASSTSSSSsP.EOF Then
                daIncCYLA("IncOfCurYrUndHeadFromCYLA") = 0 : daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = 0 : daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = 0
            Else
                daIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(ASSTSSSSsP!num1.Value & "")
                daIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(ASSTSSSSsP!num2.Value & "")
                daIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(ASSTSSSSsP!num5.Value & "")
            End If
            daIncCYLA("LTCG20Per_Id") = Val("314")
            daIncCYLA("IncOfCurYrUnderThatHead") = "0"
            dtIncCYLA.Rows.Add(daIncCYLA)
            ASSTSSSSsP.Close()
            ' The total row takes Fig_tot_tot. For a year before 2014, for example "2013-14", the
            ' two extra totals are set to 0; from 2014 onward they are left unset.
            daTotalBFLossSetOff = dtTotalBFLossSetOff.NewRow
            daTotalBFLossSetOff("TotBFLossSetoff") = Val(ASSTSSSS!Fig_tot_tot.Value)
            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                daTotalBFLossSetOff("TotUnabsorbedDeprSetoff") = Val("0")
                daTotalBFLossSetOff("TotAllUs35cl4Setoff") = Val("0")
            End If
            daTotalBFLossSetOff("ScheduleBFLA_Id") = Val("32")
            dtTotalBFLossSetOff.Rows.Add(daTotalBFLossSetOff)
            Finally
                ' This runs if any step in the head-building block throws, and closes the efile
                ' recordset only if it was left open between an Open and its Close.
                If ASSTSSSSsP.State = ADODB.ObjectStateEnum.adStateOpen Then ASSTSSSSsP.Close()
            End Try
        End If
        Finally
        ' This closes the ret_prevloss recordset whether or not a record was found.
        ASSTSSSS.Close()
        ASSTSSSS = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds Schedule TDS3 from TDS entries in ret_taxes marked 'Sale of Property'. It writes one
    ''' header row with id 5700, then three linked rows for each qualifying record. TDS3OTHSAL_2015
    ''' is reset here, but TDS3OTHSAL_Count is not, so the count keeps growing across calls.
    ''' </summary>
    Public Sub ScheduleTDS3_Details(ByRef das As DataSet)
        TDS3OTHSAL_2015 = 0
        ' ScTDS3New is the id shared by each record's TDS3onOthThanSal, TaxDeductCreditDtls and
        ' deductor rows. Three records get 5800, 5801 and 5802.
        Dim ScTDS3New As Double = 5800
        Dim ASCnew As Double = 7900
        Dim dtScheduleTDS3 As New DataTable
        dtScheduleTDS3 = das.Tables("ScheduleTDS3")
        Dim daScheduleTDS3 As DataRow

        Dim dtTDS3onOthThanSal As New DataTable
        dtTDS3onOthThanSal = das.Tables("TDS3onOthThanSal")
        Dim daTDS3onOthThanSal As DataRow

        Dim dtEmployerOrDeductorOrCollectDetlTds3 As New DataTable
        dtEmployerOrDeductorOrCollectDetlTds3 = das.Tables("EmployerOrDeductorOrCollectDetlTds3")
        Dim daEmployerOrDeductorOrCollectDetlTds3 As DataRow

        Dim dtAddressDetail As New DataTable
        dtAddressDetail = das.Tables("AddressDetail")
        Dim daAddressDetail As DataRow

        Dim dtTaxDeductCreditDtls As New DataTable
        dtTaxDeductCreditDtls = das.Tables("TaxDeductCreditDtls")
        Dim daTaxDeductCreditDtls As DataRow
        Dim TDSSSs As New ADODB.Recordset
        TDSSSs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The SQL already drops records where both bank_amt and circle are zero. Appending '' to
        ' each field makes Val read a Null field as zero.
        TDSSSs.Open("select * from ret_taxes where nat_payment='Sale of Property' and (val(bank_amt & '')<>0 or val(circle & '')<>0) and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' When there are no records, no header row is added and the schedule stays empty.
        If TDSSSs.RecordCount > 0 Then
            TDSSSs.MoveFirst()
            ' This tests only the first record, so the header row with id 5700 is added once,
            ' before any child rows that point to it.
            If Not (Val(TDSSSs!bank_amt.Value & "") = 0) Or Not (Val(TDSSSs!circle.Value & "") = 0) Then
                daScheduleTDS3 = dtScheduleTDS3.NewRow
                daScheduleTDS3("ScheduleTDS3_Id") = Val("5700")
                daScheduleTDS3(ITRNO & "_Id") = Val("1")
                dtScheduleTDS3.Rows.Add(daScheduleTDS3)

                While TDSSSs.EOF = False
                    If Not (Val(TDSSSs!bank_amt.Value & "") = 0) Or Not (Val(TDSSSs!circle.Value & "") = 0) Then
                        daTDS3onOthThanSal = dtTDS3onOthThanSal.NewRow
                        daTDS3onOthThanSal("UniqueTDSCerNo") = TDSSSs!UTN.Value & ""
                        daTDS3onOthThanSal("DeductedYr") = TDSSSs!year.Value & ""
                        ' circle holds the TDS brought forward, bank_amt the TDS for the current
                        ' year, and last_amt the amount claimed now.
                        daTDS3onOthThanSal("BroughtFwdTDSAmt") = Val(TDSSSs!circle.Value & "")
                        ' Before 2018 the current-year and claimed amounts go on this row. From
                        ' 2018 they go on a TaxDeductCreditDtls child row instead, and this row is
                        ' marked "S".
                        If Val(Mid(Glyear, 1, 4)) < 2018 Then
                            daTDS3onOthThanSal("TotTDSOnAmtPaidCY") = Val(TDSSSs!bank_amt.Value & "")
                            daTDS3onOthThanSal("AmtClaimedOnOwnHands") = Val(TDSSSs!last_amt.Value & "")
                        End If
                        ' The claimed amounts are summed across all emitted records in every year;
                        ' for example, claims of 200 and 300 leave TDS3OTHSAL_2015 at 500.
                        TDS3OTHSAL_2015 = TDS3OTHSAL_2015 + Val(TDSSSs!last_amt.Value & "")
                        TDS3OTHSAL_Count += 1
                        ' The amount carried forward is brought forward plus current minus
                        ' claimed; for example, circle 1000, bank_amt 500 and last_amt 1200 give
                        ' 300.
                        daTDS3onOthThanSal("AmtCarriedFwd") = Val(TDSSSs!circle.Value & "") + Val(TDSSSs!bank_amt.Value & "") - Val(TDSSSs!last_amt.Value & "")
                        daTDS3onOthThanSal("TDS3onOthThanSal_Id") = Val(ScTDS3New)
                        daTDS3onOthThanSal("ScheduleTDS3_Id") = Val("5700")
                        If Val(Mid(Glyear, 1, 4)) >= 2018 Then daTDS3onOthThanSal("TDSCreditName") = "S"
                        dtTDS3onOthThanSal.Rows.Add(daTDS3onOthThanSal)
                        If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                            daTaxDeductCreditDtls = dtTaxDeductCreditDtls.NewRow
                            daTaxDeductCreditDtls("TDS3onOthThanSal_Id") = Val(ScTDS3New)
                            daTaxDeductCreditDtls("TaxDeductedOwnHands") = Val(TDSSSs!bank_amt.Value & "")
                            daTaxDeductCreditDtls("TaxClaimedOwnHands") = Val(TDSSSs!last_amt.Value & "")
                            dtTaxDeductCreditDtls.Rows.Add(daTaxDeductCreditDtls)
                        End If
                        daEmployerOrDeductorOrCollectDetlTds3 = dtEmployerOrDeductorOrCollectDetlTds3.NewRow
                        ' The tan field is copied without appending "", so a Null tan is stored as
                        ' DBNull.
                        daEmployerOrDeductorOrCollectDetlTds3("PAN") = TDSSSs!tan.Value
                        daEmployerOrDeductorOrCollectDetlTds3("EmployerOrDeductorOrCollecterName") = TDSSSs!name_bank.Value & ""
                        daEmployerOrDeductorOrCollectDetlTds3("TDS3onOthThanSal_Id") = Val(ScTDS3New)
                        dtEmployerOrDeductorOrCollectDetlTds3.Rows.Add(daEmployerOrDeductorOrCollectDetlTds3)

                        ' The id is advanced only after all of this record's rows have used it, so
                        ' the rows for one record share a single id.
                        ScTDS3New += 1
                        ASCnew += 1
                    End If
                    ' MoveNext sits outside the If, so a skipped record still moves the cursor
                    ' forward and the loop ends at EOF.
                    TDSSSs.MoveNext()
                End While
            End If
        End If
        ' The recordset is closed after the loop whether or not any records were found.
        TDSSSs.Close()
        TDSSSs = Nothing
    End Sub

End Class
