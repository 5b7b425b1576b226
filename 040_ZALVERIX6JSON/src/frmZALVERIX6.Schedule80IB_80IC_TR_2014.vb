' Builds XML fragments for the 80-IB and 80-IC deduction schedules and for schedule TR, as plain
' text lines. Each method runs a parameterised ADODB query on the shared connection con, filtered
' by the trimmed Glcode. When rows come back, it appends hand-built tags to the file named
' ClientPath plus "_Dup". No method writes an XML declaration or root element, so the order in
' which callers invoke these methods fixes the order of the fragments in that file. Each method
' also opens the form-level stream fs on ClientPath itself and releases it through its reader
' before returning.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Partial Public Class frmZALVERIX6
    Inherits Form

    ''' <summary>
    ''' Emits the 80-IB block from the first matching row of ret_Dep1 only; further rows with the
    ''' same code and type are ignored because the recordset is never advanced. When no row matches,
    ''' nothing is written, but both files are still opened and closed.
    ''' </summary>
    Public Sub Schedule80IB_2014()
        '80 IB
        fs = New FileStream(ClientPath, FileMode.Open)
        ' Append mode creates the _Dup file when it is missing and otherwise adds to its end, so
        ' successive calls stack their output rather than overwrite each other.
        Dim fsd As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fsd)
        Dim sr As New StreamReader(fs)
        Dim rsShed As ADODB.Recordset
        rsShed = New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the test below
        ' relies on; a server-side forward-only cursor could report -1 instead.
        rsShed.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_Dep1 where code = ? and d_type='80IB'"
        ' The code is bound as a parameter rather than joined into the SQL text, and it is trimmed
        ' so leading or trailing blanks in Glcode do not stop it matching the stored key.
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsShed.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Total As Double
        ' This count gates the whole block, so an empty Schedule80_IB element is never written.
        If rsShed.RecordCount > 0 Then
            sw.WriteLine("<Schedule80_IB>")
            sw.WriteLine(" <Sch80SectionCode>80-IB</Sch80SectionCode>")
            sw.WriteLine(" <DeductJKLocUs80_IB_4_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_JK</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            ' Each amount passes the field joined with an empty string to Val: a Null field
            ' becomes an empty string and so 0, and Val keeps only the leading number, so a stored
            ' "1500" gives 1500 while "12,000" gives 12.
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!Fig_2 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductJKLocUs80_IB_4_Und>")
            sw.WriteLine(" <DeductBackStatesUs80_IB_4_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_BCKWRD_ST</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!Fig_3 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductBackStatesUs80_IB_4_Und>")
            sw.WriteLine(" <DeductBackDisttUs80_IB_5_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_BCLWRD_DIST</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!Fig_4 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductBackDisttUs80_IB_5_Und>")
            sw.WriteLine(" <DeductMultiplexUs80_IB_7A_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>MULTPLX_THEATRE</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!Fig_5 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductMultiplexUs80_IB_7A_Und>")
            sw.WriteLine(" <DeductConvCentUs80_IB_7B_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>CONEVNTION_CENTRE</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!Fig_6 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductConvCentUs80_IB_7B_Und>")
            sw.WriteLine(" <DeductCmpnyCarryUs80_IB_8A_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>SCIENCE_RESEARCH</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!Fig_7 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductCmpnyCarryUs80_IB_8A_Und>")
            sw.WriteLine(" <DeductMinOilUs80_IB_9_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>COMM_PROD</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!Fig_8 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductMinOilUs80_IB_9_Und>")
            sw.WriteLine(" <DeductHousUs80_IB_10_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>HOUSING_PROJECT</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!Fig_9 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductHousUs80_IB_10_Und>")
            sw.WriteLine(" <DeductColdChainUs80_IB_11_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>CHAIN_FACILITY</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!Fig_10 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductColdChainUs80_IB_11_Und>")
            sw.WriteLine(" <DeductFruitVegUs80_IB_11A_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>FRIUTS_VEGTBLE</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!Fig_11 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductFruitVegUs80_IB_11A_Und>")
            sw.WriteLine(" <DeductFoodGrainUs80_IB_11A_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>STOR_TRANS</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!Fig_12 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductFoodGrainUs80_IB_11A_Und>")
            sw.WriteLine(" <DeductRurHospUs80_IB_11B_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>RURAL_HOSPTL</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            ' The rural hospital amount comes from the column add and the next one from fig_13,
            ' breaking the Fig_n sequence used by the earlier entries, so any column change here
            ' must follow this mapping.
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!add & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductRurHospUs80_IB_11B_Und>")
            sw.WriteLine(" <DeductHospAnyAreaUs80IB_11C_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>MAINTAIN_HOSP</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!fig_13 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductHospAnyAreaUs80IB_11C_Und>")
            ' The total is read from the stored column city rather than summed from the amounts
            ' above, so the written total matches them only if the table keeps them consistent.
            Total = Val(rsShed!city & "")
            sw.WriteLine(" <TotSchedule80_IB>" & Total & "</TotSchedule80_IB>")
            sw.WriteLine("</Schedule80_IB>")
        End If
        ' Closing the reader also closes fs. Closing the writer flushes its buffered text to the
        ' _Dup file; without it, the lines written above may never reach disk.
        sr.Close()
        sw.Close()
        rsShed.Close()
        rsShed = Nothing
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the 80-IB method and also reads only the first row. The query
    ''' itself keeps only rows whose fig_12, the value later written as the schedule total, is above
    ''' zero, so a zero total writes no 80-IC block.
    ''' </summary>
    Public Sub Schedule80IC_2014()
        '80 IC
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsd As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fsd)
        Dim sr As New StreamReader(fs)
        Dim rsShed As ADODB.Recordset
        rsShed = New ADODB.Recordset
        rsShed.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_Dep1 where code = ? and d_type='80IC' and val(fig_12)>0"
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsShed.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Total As Double
        If rsShed.RecordCount > 0 Then
            sw.WriteLine("<Schedule80_IC>")
            sw.WriteLine(" <Sch80SectionCode>80-IC_IE</Sch80SectionCode>")
            sw.WriteLine(" <DeductInSikkim_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSTRL_SIKKIM</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!fig_1 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductInSikkim_Und>")
            sw.WriteLine(" <DeductInHimachalP_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_HP</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!fig_2 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductInHimachalP_Und>")
            sw.WriteLine(" <DeductInUttaranchal_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_UTTARANCHAL</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!fig_3 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductInUttaranchal_Und>")
            ' The seven state entries from fig_4 to fig_10 are nested inside one DeductInNorthEast
            ' element, which also carries their subtotal before it closes.
            sw.WriteLine(" <DeductInNorthEast>")
            sw.WriteLine(" <Assam_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_ASSAM</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!fig_4 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Assam_Und>")
            sw.WriteLine(" <ArunachalPradesh_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_ARUNPRADESH</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!fig_5 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </ArunachalPradesh_Und>")
            sw.WriteLine(" <Manipur_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_MANIPUR</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!fig_6 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Manipur_Und>")
            sw.WriteLine(" <Mizoram_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_MIZORAM</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!fig_7 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Mizoram_Und>")
            sw.WriteLine(" <Meghalaya_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_MEGHALAYA</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!fig_8 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Meghalaya_Und>")
            sw.WriteLine(" <Nagaland_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_NAGALND</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!fig_9 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Nagaland_Und>")
            sw.WriteLine(" <Tripura_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_TRIPURA</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsShed!fig_10 & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Tripura_Und>")
            ' The north-east subtotal is taken from fig_11 as stored, not added up from the seven
            ' entries above. For instance, fig_4 = 100 and fig_5 = 50 with fig_11 = 0 still writes
            ' 0.
            sw.WriteLine("<TotDeductInNorthEast>" & Val(rsShed!fig_11 & "") & "</TotDeductInNorthEast>")
            sw.WriteLine(" </DeductInNorthEast>")
            ' The schedule total is fig_12, the same column the query filters on, so the written
            ' total is the value that passed that filter.
            Total = Val(rsShed!fig_12 & "")
            sw.WriteLine(" <TotSchedule80_IC>" & Total & "</TotSchedule80_IC>")
            sw.WriteLine("</Schedule80_IC>")
        End If
        sr.Close()
        sw.Close()
        rsShed.Close()
        rsShed = Nothing
    End Sub
    ''' <summary>
    ''' Writes one ScheduleTR element for each Ret_Taxes row of the code with type REB90, then three
    ''' totals gathered in the same loop. Unlike the two schedule methods above, it walks every
    ''' returned row.
    ''' </summary>
    Public Sub ScheduleTR()

        ' The three totals start at zero and are written only after the loop, so they cover
        ' exactly the rows emitted above them.
        Dim TotalIncomeOutIndia As Double = 0
        Dim TotalIncomeOutIndiaDTAA As Double = 0
        Dim TotalIncomeOutIndiaWoDTAA As Double = 0
        Dim TType As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsd As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fsd)
        Dim sr As New StreamReader(fs)
        Dim rsShed As ADODB.Recordset
        rsShed = New ADODB.Recordset
        rsShed.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        ' The name_bank condition drops rows with an empty name, and rows where it is Null too,
        ' since a comparison with Null is not true; every emitted entry therefore has a country
        ' name.
        cmd.CommandText = "Select * from Ret_Taxes where code = ? and d_type = 'REB90' and name_bank <>''"
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsShed.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsShed.RecordCount > 0 Then
            sw.WriteLine(" <ScheduleTR1>")
            While Not rsShed.EOF
                sw.WriteLine("   <ScheduleTR>")
                ' SecurityElement.Escape replaces <, >, &, quotes and apostrophes with XML
                ' entities, so free text such as a name containing & cannot break the surrounding
                ' tags. The numeric fields below go through Val instead.
                sw.WriteLine("     <CountryName>" & System.Security.SecurityElement.Escape(rsShed!name_bank & "") & "</CountryName>")
                sw.WriteLine("     <CountryCode>" & System.Security.SecurityElement.Escape(rsShed!add_bank1 & "") & "</CountryCode>")
                sw.WriteLine("     <TaxIdentificationNo>" & System.Security.SecurityElement.Escape(rsShed!add_bank2 & "") & "</TaxIdentificationNo>")
                ' The year comes from the first four characters of GlYear; if those are not
                ' digits, Val yields 0 and the element is left out. From 2013 on, the element is
                ' written with the fixed text a.
                If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    sw.WriteLine("     <RelavantArticleDTAA>a</RelavantArticleDTAA>")
                End If
                sw.WriteLine("     <TotTaxIncScheduleFSI>" & Val(rsShed!rate_intt & "") & "</TotTaxIncScheduleFSI>")
                sw.WriteLine("     <ReleifClaimedUS9090A>" & Val(rsShed!last_amt & "") & "</ReleifClaimedUS9090A>")
                ' ReleifClaimedUS91 is always written as the literal 0; no column of the row feeds
                ' it.
                sw.WriteLine("     <ReleifClaimedUS91>" & 0 & "</ReleifClaimedUS91>")
                sw.WriteLine("   </ScheduleTR>")
                TotalIncomeOutIndia = TotalIncomeOutIndia + Val(rsShed!rate_INTT & "")
                ' Before 2015, the income is split by PIN: 1 counts toward the DTAA total, and any
                ' other value, including empty, counts toward the without-DTAA total. From 2015,
                ' the DTAA total instead adds last_amt, the value written as ReleifClaimedUS9090A,
                ' and the without-DTAA total stays 0. Example: rows (rate_intt 1000, PIN 1,
                ' last_amt 200) and (rate_intt 500, PIN 0, last_amt 50) give totals 1500, 1000 and
                ' 500 for 2014, but 1500, 250 and 0 for 2015.
                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    If Val(rsShed!PIN & "") = 1 Then
                        TotalIncomeOutIndiaDTAA = TotalIncomeOutIndiaDTAA + Val(rsShed!Rate_intt & "")
                    Else
                        TotalIncomeOutIndiaWoDTAA = TotalIncomeOutIndiaWoDTAA + Val(rsShed!rate_intt & "")
                    End If
                Else
                    TotalIncomeOutIndiaDTAA = TotalIncomeOutIndiaDTAA + Val(rsShed!last_amt & "")
                End If
                ' Advancing the recordset is what lets the loop reach EOF; without it, the first
                ' row would be written endlessly.
                rsShed.MoveNext()
            End While
            ' The totals use the default text form of a Double, so whole amounts appear without
            ' decimals, for example 1500 rather than 1500.00.
            sw.WriteLine("   <TotalIncomeOutIndia>" & TotalIncomeOutIndia & "</TotalIncomeOutIndia>")
            sw.WriteLine("   <TotalIncomeOutIndiaDTAA>" & TotalIncomeOutIndiaDTAA & "</TotalIncomeOutIndiaDTAA>")
            sw.WriteLine("   <TotalIncomeOutIndiaWoDTAA>" & TotalIncomeOutIndiaWoDTAA & "</TotalIncomeOutIndiaWoDTAA>")
            sw.WriteLine(" </ScheduleTR1>")
        End If
        sr.Close()
        sw.Close()
        rsShed.Close()
        rsShed = Nothing
    End Sub
End Class
