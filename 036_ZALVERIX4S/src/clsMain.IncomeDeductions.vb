' Copies one client's stored income and deduction figures into three tables of the passed DataSet:
' an income row, an other-sources row for years before 2010, and a deduction-sections row. It
' relies on the shared connection con and on Glcode and GlYear being set before the call. The
' recordset on ZALVERIX_1 stays open for the whole method as the main source. rs1 and rs2 are
' reused for side lookups in ret_sal, ret_house and efile, and each is closed before it is opened
' again. The later lookups add to, or override, the main figures depending on the four-digit year.
Partial Public Class clsMain

    ''' <summary>
    ''' Loads the ZALVERIX_1 row for Glcode and adds at most one row to each of the three tables. When
    ''' that row is missing, nothing is added. It also sets the globals GL80COld, GL80D, GL80D_CAT,
    ''' GL80DD, GL80DDB, GL80U and GLTOT6A. Years are gated on Val of the first four characters of
    ''' GlYear, so a non-numeric year reads as 0 and only the "&lt; 2010" branches run.
    ''' </summary>
    Public Sub IncomeDeductions_Details(ByRef das As DataSet)
        Dim dtrow As DataRow
        Dim oth_row As DataRow
        Dim dtitem As New DataTable
        Dim oth_item As New DataTable
        Dim chapVIA_row As DataRow
        Dim chapVIA_item As New DataTable
        Dim rs As New ADODB.Recordset
        Dim rs1 As New ADODB.Recordset
        Dim rs2 As New ADODB.Recordset

        dtitem = das.Tables("ZALVERIX4S_IncomeDeductions")
        oth_item = das.Tables("IncomeOthSrc")
        chapVIA_item = das.Tables("DeductUndChapVIA")
        ' Client-side cursors make RecordCount a real count. The "RecordCount > 0" tests below
        ' depend on this; a server-side cursor can report -1 instead.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The code is trimmed and any single quote is doubled before it goes into the SQL, so a
        ' code AB'1 is sent as 'AB''1'. The same escaping is repeated in every lookup below.
        rs.Open("select * from ZALVERIX_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first matching ZALVERIX_1 row is used, even if the code matches several.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            dtrow = dtitem.NewRow()
            ' Prefixing and suffixing "" turns a DBNull field into an empty string, so Val returns
            ' 0 rather than failing. Val also keeps only a leading number, so "12ab" reads as 12.
            dtrow("IncomeFromBusinessProf") = Val("" & rs.Fields("fig_pgbp").Value & "") 'department
            dtrow("IncomeFromSal") = Val("" & rs.Fields("fig_sal").Value & "") 'department
            '2019
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                dtrow("Salary") = 0   '"16(ia)+4(b)+4(b)"
                dtrow("grossSalary") = 0
                dtrow("NetSalary") = 0
                dtrow("DeductionUs16ia") = 0
                dtrow("EntertainmntalwncUs16ii") = 0
                dtrow("ProfessionalTaxUs16iii") = 0
                dtrow("PerquisitesValue") = 0
                dtrow("ProfitsInSalary") = 0
                dtrow("DeductionUs16") = 0 '"16"
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                rs1.Open("Select * from ret_sal where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    ' For 2018 only Salary and AlwnsNotExempt come from ret_sal. grossSalary,
                    ' NetSalary and the three deduction fields are left unassigned for that year.
                    If Val(Mid(GlYear, 1, 4)) = 2018 Then
                        dtrow("Salary") = Val("" & rs1.Fields("fig_201").Value & "") '"16(ia)+4(b)+4(b)"
                        dtrow("AlwnsNotExempt") = Val("" & rs1.Fields("fig_208").Value & "") '"16(ia)+4(b)+4(b)"
                    Else
                        ' bb totals txt3 over efile rows of type SCHS_2018 whose txt1 is one of
                        ' the four listed sections and whose txt4 is not 'Exempt'. It is added
                        ' into Salary and grossSalary and taken back out of NetSalary.
                        Dim bb As Double = 0
                        rs2.Open("select txt3 from efile where txt4<>'Exempt' and (txt1='10(10)' or txt1='10(10A)' or  txt1='10(10C)' or  txt1='10(10AA)' ) and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHS_2018'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rs2.RecordCount > 0 Then
                            Do While Not rs2.EOF
                                bb = bb + Val("" & rs2.Fields("txt3").Value & "")
                                rs2.MoveNext()
                            Loop

                        End If
                        rs2.Close()
                        ' Example: fig_201 = 500000, fig_202 = 20000, fig_208 = 10000 and bb =
                        ' 5000 give Salary = 535000.
                        dtrow("Salary") = Val("" & rs1.Fields("fig_201").Value & "") + Val("" & rs1.Fields("fig_202").Value & "") + Val("" & rs1.Fields("fig_208").Value & "") + bb '"16(ia)+4(b)+4(b)"
                        ' Continuing the example with fig_204 = 3000 and profi = 2000, grossSalary
                        ' = 540000.
                        dtrow("grossSalary") = Val("" & rs1.Fields("fig_201").Value & "") + Val("" & rs1.Fields("fig_202").Value & "") + Val("" & rs1.Fields("fig_208").Value & "") + Val("" & rs1.Fields("fig_204").Value & "") + Val("" & rs1.Fields("profi").Value & "") + bb
                        ' NetSalary reads grossSalary back from the row, so the line above must
                        ' run first. In the example, 540000 - 20000 - 5000 = 515000.
                        dtrow("NetSalary") = Val(dtrow("grossSalary") & "") - Val("" & rs1.Fields("fig_202").Value & "") - bb
                        dtrow("DeductionUs16ia") = Val("" & rs1.Fields("ded1").Value & "") '"16(ia)+4(b)+4(b)"
                        dtrow("EntertainmntalwncUs16ii") = Val("" & rs1.Fields("ded2").Value & "") '"16(ia)+4(b)+4(b)"
                        dtrow("ProfessionalTaxUs16iii") = Val("" & rs1.Fields("ded3").Value & "") '"16(ia)+4(b)+4(b)"
                    End If
                    ' These three fields are set for 2018 and for every later year, as long as
                    ' ret_sal has a row.
                    dtrow("PerquisitesValue") = Val("" & rs1.Fields("fig_204").Value & "") '"16(ia)+4(b)+4(b)"
                    dtrow("ProfitsInSalary") = Val("" & rs1.Fields("profi").Value & "") '"16(ia)+4(b)+4(b)"
                    dtrow("DeductionUs16") = Val("" & rs1.Fields("sal4").Value & "") '"16"
                End If
                rs1.Close()
            End If

            '2013
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                ' From 2015, a zero house-property figure skips the house-type and rent lookups by
                ' jumping to HPNIL. TypeofHP and the rent fields are then not assigned.
                If Val("" & rs.Fields("fig_hp").Value & "") = 0 And Val(Mid(GlYear, 1, 4)) >= 2015 Then GoTo HPNIL
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='COUN'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    ' txt2 = 2 maps to "L" and 1 maps to "S"; any other value gives an empty
                    ' string. With no COUN row, TypeofHP is not assigned.
                    If Val("" & rs1.Fields("txt2").Value & "") = 2 Then
                        dtrow("TypeofHP") = "L" '"L)	2	Let Out For Self Occupation\"
                    ElseIf Val("" & rs1.Fields("txt2").Value & "") = 1 Then
                        dtrow("TypeofHP") = "S" '"S)	1	For Self Occupation\"
                    Else
                        dtrow("TypeofHP") = ""
                    End If

                End If
                rs1.Close()

                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    rs1.Open("Select * from ret_house where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs1.RecordCount > 0 Then
                        dtrow("GrossRentReceived") = Val("" & rs1.Fields("fig_3_h1").Value & "") '"19. Gross Rent Received or Receivable or Lettable value"
                        dtrow("TaxPaidlocalAuth") = Val("" & rs1.Fields("fig_5_h1").Value & "")
                        dtrow("AnnualValue") = Val("" & rs1.Fields("fig_7_h1").Value & "") '""Lettable value of property (I) - Taxes paid to local authority (II)	43
                        dtrow("AnnualValue30Percent") = Val("" & rs1.Fields("fig_8_h1").Value & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                            ' For 2020 and later, arrears are the sum of v25a and v25b.
                            dtrow("ArrearsUnrealizedRentRcvd") = Val("" & rs1.Fields("v25a").Value & "") + Val("" & rs1.Fields("v25b").Value & "")
                        End If
                        dtrow("InterestPayable") = Val("" & rs1.Fields("fig_9_h1").Value & "")
                    End If
                    rs1.Close()
                End If
            End If
HPNIL:
            ' For 2019 and later, a zero house-property figure forces these three fields to "0".
            ' Between 2015 and 2018 the jump leaves them unassigned instead.
            If Val("" & rs.Fields("fig_hp").Value & "") = 0 And Val(Mid(GlYear, 1, 4)) >= 2019 Then
                dtrow("AnnualValue") = "0" '""Lettable value of property (I) - Taxes paid to local authority (II)	43
                dtrow("AnnualValue30Percent") = "0"
                dtrow("InterestPayable") = "0"
            End If
            dtrow("TotalIncomeOfHP") = Val("" & rs.Fields("fig_hp").Value & "") '"1.	Income	15
            dtrow("IncomeOthSrc") = Val("" & rs.Fields("fig_other").Value & "") '"3.	Deductions under sec 57(iia)	25
            dtrow("GrossTotIncome") = Val("" & rs.Fields("fig_gti").Value & "") 'department

            dtrow("TotalIncome") = Val("" & rs.Fields("fig_ti").Value & "") '''33. Total
            ' These two fields are filled only for years before 2010. That includes a GlYear that
            ' reads as 0.
            If Val(Mid(GlYear, 1, 4)) < 2010 Then
                dtrow("NetAgriculturalIncome") = Val("" & rs.Fields("fig_agri").Value & "") 'department
                dtrow("AggregateIncome") = Val("" & rs.Fields("fig_total").Value & "") 'department
            End If

            ' The fixed id 47 is also written into the other-sources row and the deduction row
            ' below.
            dtrow("ZALVERIX4S_IncomeDeductions_Id") = Val("47")
            dtrow("ZALVERIX4S_Id") = Val("1")

            ' The income row is added before any deduction lookup runs. If a later lookup throws,
            ' the income row is already in the table.
            dtitem.Rows.Add(dtrow)
            If Val(Mid(GlYear, 1, 4)) < 2010 Then
                oth_row = oth_item.NewRow()
                oth_row("FamPension") = Val("" & rs.Fields("fig_fp").Value & "") 'Family pension
                oth_row("IndInterest") = Val("" & rs.Fields("fig_int").Value & "") 'Interest
                oth_row("IncomeFromOS") = Val("" & rs.Fields("fig_other").Value & "") 'Other
                oth_row("ZALVERIX4S_IncomeDeductions_Id") = Val(47)
                oth_item.Rows.Add(oth_row)

            End If

            ' GL80D_CAT is cleared on every call. GL80DD, GL80DDB and GL80U are not, so they keep
            ' their earlier values whenever the matching figure is 0.
            GL80D_CAT = ""
            chapVIA_row = chapVIA_item.NewRow()
            chapVIA_row("Section80C") = Val("" & rs.Fields("fig_ded_80c").Value & "") '80C
            GL80COld = Val("" & rs.Fields("fig_ded_80c").Value & "") '80C
            chapVIA_row("Section80CCC") = Val("" & rs.Fields("fig_ded_80ccc").Value & "") '80CCC
            ' 80CCD is read from this row only before 2013. From 2013 the split 80CCD fields below
            ' are used instead.
            If Val(Mid(GlYear, 1, 4)) < 2013 Then
                chapVIA_row("Section80CCD") = Val("" & rs.Fields("fig_ded_80ccd").Value & "") '80CCD
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2011 And Val(Mid(GlYear, 1, 4)) < 2013 Then
                chapVIA_row("Section80CCF") = Val("" & rs.Fields("fig_ded_80ccf").Value & "") '80CCF
            End If
            chapVIA_row("Section80D") = Val("" & rs.Fields("fig_ded_80d").Value & "") '80D
            GL80D = Val("" & rs.Fields("fig_ded_80d").Value & "") '80D
            ' The 80D category is looked up only when 80D is positive and the year is 2017 or
            ' later. A non-zero txt1 is stored as its raw text.
            If Val("" & rs.Fields("fig_ded_80d").Value & "") > 0 And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                rs1.Open("select txt1 from efile where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '80D_CAT'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    If Not Val("" & rs1.Fields("txt1").Value & "") = 0 Then GL80D_CAT = "" & rs1.Fields("txt1").Value & ""
                End If
                rs1.Close()
            End If
            chapVIA_row("Section80DD") = Val("" & rs.Fields("fig_ded_80dd").Value & "") '80DD
            chapVIA_row("Section80DDB") = Val("" & rs.Fields("fig_ded_80ddb").Value & "") '80DDB
            ' GL80DD is "1" below 100000 and "2" at 100000 or more; for example, 75000 gives "1".
            If Val("" & rs.Fields("fig_ded_80dd").Value & "") > 0 Then
                If Val("" & rs.Fields("fig_ded_80dd").Value & "") < 100000 Then
                    GL80DD = "1"
                Else
                    GL80DD = "2"
                End If
            End If
            If Val("" & rs.Fields("fig_ded_80ddb").Value & "") > 0 Then
                ' Before 2019 there are three bands: up to 40000, up to 60000, and above. From
                ' 2019 there are two: up to 40000, and above. For example, 70000 gives "3" before
                ' 2019 and "2" from 2019.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    If Val("" & rs.Fields("fig_ded_80ddb").Value & "") <= 40000 Then
                        GL80DDB = "1"
                    ElseIf Val("" & rs.Fields("fig_ded_80ddb").Value & "") <= 60000 Then
                        GL80DDB = "2"
                    ElseIf Val("" & rs.Fields("fig_ded_80ddb").Value & "") > 0 Then
                        GL80DDB = "3"
                    End If
                Else
                    If Val("" & rs.Fields("fig_ded_80ddb").Value & "") <= 40000 Then
                        GL80DDB = "1"
                    Else
                        GL80DDB = "2"
                    End If
                End If
            End If
            chapVIA_row("Section80E") = Val("" & rs.Fields("fig_ded_80e").Value & "") '80E
            ' 80EE is filled for 2014 and 2015 and again from 2017; 2016 is skipped. The 0 default
            ' covers a missing efile row.
            If (Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2016) Or Val(Mid(GlYear, 1, 4)) >= 2017 Then
                chapVIA_row("Section80EE") = 0
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80EE'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    ' The "###0" format gives a whole number with no grouping, so 1234.6 becomes
                    ' "1235".
                    chapVIA_row("Section80EE") = Format(Val("" & rs1.Fields("txt1").Value & ""), "###0")
                End If
                rs1.Close()
            End If
            chapVIA_row("Section80G") = Val("" & rs.Fields("fig_ded_80g").Value & "") '80G
            chapVIA_row("Section80GG") = Val("" & rs.Fields("fig_ded_80gg").Value & "") '80GG
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                chapVIA_row("Section80GGA") = Val("" & rs.Fields("fig_ded_80gga").Value & "") '80GGA
            End If
            chapVIA_row("Section80GGC") = Val("" & rs.Fields("fig_ded_80ggc").Value & "") '80GGC
            chapVIA_row("Section80U") = Val("" & rs.Fields("fig_ded_80u").Value & "") '80U
            If Val("" & rs.Fields("fig_ded_80u").Value & "") > 0 Then
                ' GL80U is "1" only for exactly 75000. Any other positive amount gives "2".
                If Val("" & rs.Fields("fig_ded_80u").Value & "") = 75000 Then
                    GL80U = "1"
                Else
                    GL80U = "2"
                End If
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                ' From 2013 the fig_fbtvalue, fig_fbt, fig_fbt_adv, fig_fbt_intt and fig_fbt_self
                ' columns supply the 80CCD, 80QQB, 80CCG and 80TTA amounts.
                chapVIA_row("Section80CCDEmployeeOrSE") = Val("" & rs.Fields("fig_fbtvalue").Value & "") '80CCDEmployeeOrSE
                chapVIA_row("Section80CCDEmployer") = Val("" & rs.Fields("fig_fbt").Value & "") '80CCDEmployer
                If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                    ' 80CCD1B defaults to 0 and is replaced by the efile 80CCD1B txt1 when that
                    ' row exists, for 2016 and later.
                    chapVIA_row("Section80CCD1B") = 0
                    rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80CCD1B'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs1.RecordCount > 0 Then
                        chapVIA_row("Section80CCD1B") = Format(Val("" & rs1.Fields("txt1").Value & ""), "###0")
                    End If
                    rs1.Close()
                End If

                ' 80RRB and 80QQB stop after 2018, and 80CCG stops after 2019.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    chapVIA_row("Section80RRB") = Val("" & rs.Fields("fig_ded_80rrb").Value & "") '80RRB
                    chapVIA_row("Section80QQB") = Val("" & rs.Fields("fig_fbt_adv").Value & "") '80QQB
                End If
                If Val(Mid(GlYear, 1, 4)) < 2020 Then
                    chapVIA_row("Section80CCG") = Val("" & rs.Fields("fig_fbt_intt").Value & "") '80CCG
                End If
                chapVIA_row("Section80TTA") = Val("" & rs.Fields("fig_fbt_self").Value & "") '80TTA
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                ' From 2019, 80TTB comes only from the efile 80TTB row and is 0 without one.
                chapVIA_row("Section80TTB") = 0
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80TTB'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    chapVIA_row("Section80TTB") = Format(Val("" & rs1.Fields("txt1").Value & ""), "###0")
                End If
                rs1.Close()
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                ' From 2020, 80EEA and 80EEB each come from their own efile row and default to 0
                ' without one.
                chapVIA_row("Section80EEA") = 0
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80EEA'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    chapVIA_row("Section80EEA") = Format(Val("" & rs1.Fields("txt1").Value & ""), "###0")
                End If
                rs1.Close()

                chapVIA_row("Section80EEB") = 0
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80EEB'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    chapVIA_row("Section80EEB") = Format(Val("" & rs1.Fields("txt1").Value & ""), "###0")
                End If
                rs1.Close()
            End If

            ' The total and GLTOT6A come straight from fig_ded. They are not summed from the
            ' section fields above, so the two can differ.
            chapVIA_row("TotalChapVIADeductions") = Val("" & rs.Fields("fig_ded").Value & "") 'department
            GLTOT6A = Val("" & rs.Fields("fig_ded").Value & "")
            chapVIA_row("ZALVERIX4S_IncomeDeductions_Id") = Val("47")
            chapVIA_item.Rows.Add(chapVIA_row)

        End If
        ' rs is closed whether or not a ZALVERIX_1 row was found.
        rs.Close()
        rs = Nothing
    End Sub

End Class
