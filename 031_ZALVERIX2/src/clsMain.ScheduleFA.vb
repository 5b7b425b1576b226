' Copies a client's foreign-asset records from the ret_taxes table into a DataSet the caller has
' already built, adding one ScheduleFA parent row and child rows in the detail tables. Records are
' grouped by d_type, and each of FA1 to FA7 feeds its own detail table. Each group is read by a
' separate query through one reused ADO Recordset, which is closed before each reopen. Every child
' row links to the parent through ScheduleFA_Id = 1. The four-digit year at the start of GlYear
' decides which columns are filled, using thresholds of 2013 and 2015, and whether the FA6 and FA7
' groups are read at all.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Partial Public Class clsMain

    ''' <summary>
    ''' Fills das in place. The named tables must already exist with the columns written below,
    ''' because das.Tables returns Nothing for an unknown name and the first NewRow on it then
    ''' fails. Glcode, con and GlYear are read from outside the method.
    ''' </summary>
    Public Sub ScheduleFA_Details(ByRef das As DataSet)
        Dim reclocal As New ADODB.Recordset
        ' A client-side static cursor makes RecordCount return the real row count, and every
        ' RecordCount test below depends on that. A forward-only server cursor may report -1
        ' instead.
        reclocal.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim dataTab As New DataTable
        Dim dataRow As DataRow
        '///Creating Selected Part Datatable and DataRow
        dataTab = das.Tables("ScheduleFA")
        ' Doubling each single quote in the trimmed Glcode keeps a code such as AB'C inside the
        ' SQL string literal. This first query only checks whether any FA1 to FA7 record exists.
        reclocal.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'FA1' or d_type = 'FA2' or d_type = 'FA3' or d_type = 'FA4' or d_type = 'FA5' or d_type = 'FA6' or d_type = 'FA7')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' If the client has no foreign-asset records, das is left untouched and not even the
        ' ScheduleFA parent row is added.
        If reclocal.RecordCount = 0 Then
            reclocal.Close()
            Exit Sub
        End If

        ' A single parent row with ScheduleFA_Id 1 and ZALVERIX2_Id 1 is added. Every child row
        ' below uses the same id 1 to link to it.
        dataRow = dataTab.NewRow()
        '///Adding Data to the Selected Part DataRow
        dataRow.Item("ScheduleFA_Id") = Val("1")
        dataRow.Item("ZALVERIX2_Id") = Val("1")
        dataTab.Rows.Add(dataRow)


        Dim dtAcc As New DataTable
        Dim dtAcc1 As New DataTable
        Dim dtAcc2 As New DataTable
        Dim dtAcc3 As New DataTable
        Dim dtAcc4 As New DataTable
        Dim dtAcc5 As New DataTable
        Dim rowAcc As DataRow

        ' das.Tables returns the DataSet's own table objects, so adding rows to these variables
        ' fills das directly.
        dtAcc = das.Tables("DetailsForiegnBank")
        dtAcc1 = das.Tables("DetailsFinancialInterest")
        dtAcc2 = das.Tables("DetailsImmovableProperty")
        dtAcc3 = das.Tables("DetailsOthAssets")
        dtAcc4 = das.Tables("DetailsOfAccntsHvngSigningAuth")
        dtAcc5 = das.Tables("DetailsOfTrustOutIndiaTrustee")
        ' Str, addStr and aL are scratch values shared by all the groups. They hold a multi-line
        ' field split into its first line and the rest.
        Dim Str As String
        Dim addStr As String
        Dim aL As Double
        Str = ""
        addStr = ""
        aL = 0
        Dim idCnt As Double = 1
        ' The existence query must be closed before reopening, because ADO raises an error when
        ' Open is called on a Recordset that is already open. The same Close-then-Open pattern
        ' comes before each later query.
        reclocal.Close()
        ' FA1 records become rows of the foreign bank account table.
        reclocal.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If reclocal.RecordCount > 0 Then
            reclocal.MoveFirst()
            Do While Not reclocal.EOF
                ' A record with an empty name_bank is skipped in every group. Concatenating ""
                ' turns a database Null into an empty string, so neither this test nor the field
                ' copies fail on Null.
                If reclocal.Fields("name_bank").Value & "" <> "" Then
                    rowAcc = dtAcc.NewRow()
                    rowAcc.Item("CountryName") = reclocal.Fields("name_bank").Value & ""
                    rowAcc.Item("CountryCode") = reclocal.Fields("sno_chal").Value & ""
                    ' notes holds two values separated by the first CRLF. For example, "ABC Bank"
                    ' & vbCrLf & "London" gives aL = 9, so Mid(…, 1, 8) is "ABC Bank" and Mid(…,
                    ' 11) is "London", skipping both the CR and the LF. Without a CRLF, aL is 0,
                    ' the whole text becomes the name and the address stays empty.
                    aL = InStr(reclocal.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If aL <> 0 Then
                        Str = Mid(reclocal.Fields("notes").Value & "", 1, aL - 1)
                        addStr = Mid(reclocal.Fields("notes").Value & "", aL + 2)
                    Else
                        Str = reclocal.Fields("notes").Value & ""
                        addStr = ""
                    End If
                    rowAcc.Item("Bankname") = Str
                    rowAcc.Item("AddressOfBank") = addStr

                    rowAcc.Item("NameAsInAccount") = reclocal.Fields("add_bank1").Value & ""
                    ' Val reads the leading number of the text and returns 0 for empty or
                    ' non-numeric input, so a blank bank_amt stores 0 instead of failing.
                    rowAcc.Item("PeakBalanceDuringYear") = Val(reclocal.Fields("bank_amt").Value & "")

                    ' The first four characters of GlYear are read as a year. For "2015-16", Val
                    ' gives 2015, which passes both this test and the 2015 test below. Text
                    ' without a leading number gives 0 and skips every year-gated column.
                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        rowAcc.Item("ForeignAccountNumber") = reclocal.Fields("state").Value & ""
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        ' Owner status is upper-cased with spaces turned into underscores, so
                        ' "joint owner" becomes "JOINT_OWNER".
                        rowAcc.Item("OwnerStatus") = Replace(UCase(reclocal.Fields("add_bank2").Value & ""), " ", "_")
                        ' The same record columns carry different meanings per d_type. Here circle
                        ' goes through MdaDate as a date, while in FA5 only its first character is
                        ' used as a flag.
                        rowAcc.Item("AccOpenDate") = MdaDate(reclocal.Fields("circle").Value & "")
                        rowAcc.Item("IntrstAccured") = reclocal.Fields("nat_payment").Value & ""
                        rowAcc.Item("IntrstTaxAmt") = reclocal.Fields("fig_tot1").Value & ""
                        rowAcc.Item("IntrstTaxSch") = reclocal.Fields("fig_tot2").Value & ""
                        rowAcc.Item("IntrstTaxSchNo") = reclocal.Fields("tds_sec").Value & ""
                    End If

                    ' All child rows carry ScheduleFA_Id 1, matching the single parent row added
                    ' above.
                    rowAcc.Item("ScheduleFA_Id") = Val("1")
                    idCnt = idCnt + 1
                    dtAcc.Rows.Add(rowAcc)
                End If
                reclocal.MoveNext()
            Loop
        End If

        reclocal.Close()
        ' FA2 records become rows of the financial interest table. They read the same columns as
        ' FA1 but write them to different target names.
        reclocal.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If reclocal.RecordCount > 0 Then
            reclocal.MoveFirst()
            Do While Not reclocal.EOF
                If reclocal.Fields("name_bank").Value & "" <> "" Then
                    rowAcc = dtAcc1.NewRow()
                    rowAcc.Item("CountryName") = reclocal.Fields("name_bank").Value & ""
                    rowAcc.Item("CountryCode") = reclocal.Fields("sno_chal").Value & ""
                    aL = InStr(reclocal.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If aL <> 0 Then
                        Str = Mid(reclocal.Fields("notes").Value & "", 1, aL - 1)
                        addStr = Mid(reclocal.Fields("notes").Value & "", aL + 2)
                    Else
                        Str = reclocal.Fields("notes").Value & ""
                        addStr = ""
                    End If
                    rowAcc.Item("NameOfEntity") = Str
                    rowAcc.Item("AddressOfEntity") = addStr

                    rowAcc.Item("NatureOfEntity") = reclocal.Fields("add_bank1").Value & ""
                    rowAcc.Item("TotalInvestment") = Val(reclocal.Fields("bank_amt").Value & "")

                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        ' Nature of interest gets the same upper-case and underscore treatment as
                        ' the FA1 owner status.
                        rowAcc.Item("NatureOfInt") = UCase(Replace(UCase(reclocal.Fields("nat_payment").Value & ""), " ", "_"))
                        rowAcc.Item("DateHeld") = MdaDate(reclocal.Fields("circle").Value & "")
                        rowAcc.Item("IncFromInt") = Val(reclocal.Fields("amt_recd").Value & "")
                        rowAcc.Item("NatureOfInc") = reclocal.Fields("state").Value & ""
                        rowAcc.Item("IncTaxAmt") = Val(reclocal.Fields("fig_tot1").Value & "")
                        rowAcc.Item("IncTaxSch") = reclocal.Fields("fig_tot2").Value & ""
                        rowAcc.Item("IncTaxSchNo") = reclocal.Fields("tds_sec").Value & ""
                    End If

                    rowAcc.Item("ScheduleFA_Id") = Val("1")
                    idCnt = idCnt + 1
                    dtAcc1.Rows.Add(rowAcc)
                End If
                reclocal.MoveNext()
            Loop
        End If

        reclocal.Close()
        ' FA3 records describe immovable property. Here notes is copied whole as the address,
        ' without any CRLF split.
        reclocal.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If reclocal.RecordCount > 0 Then
            reclocal.MoveFirst()
            Do While Not reclocal.EOF
                If reclocal.Fields("name_bank").Value & "" <> "" Then
                    rowAcc = dtAcc2.NewRow()
                    rowAcc.Item("CountryName") = reclocal.Fields("name_bank").Value & ""
                    rowAcc.Item("CountryCode") = reclocal.Fields("sno_chal").Value & ""

                    rowAcc.Item("AddressOfProperty") = reclocal.Fields("notes").Value & ""
                    rowAcc.Item("TotalInvestment") = Val(reclocal.Fields("bank_amt").Value & "")

                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        rowAcc.Item("Ownership") = Replace(UCase(reclocal.Fields("nat_payment").Value & ""), " ", "_")
                        rowAcc.Item("DateOfAcq") = MdaDate(reclocal.Fields("circle").Value & "")
                        rowAcc.Item("IncDrvProperty") = Val(reclocal.Fields("amt_recd").Value & "")
                        rowAcc.Item("NatureOfInc") = reclocal.Fields("state").Value & ""
                        rowAcc.Item("IncTaxAmt") = Val(reclocal.Fields("fig_tot1").Value & "")
                        rowAcc.Item("IncTaxSch") = reclocal.Fields("fig_tot2").Value & ""
                        rowAcc.Item("IncTaxSchNo") = reclocal.Fields("tds_sec").Value & ""
                    End If

                    rowAcc.Item("ScheduleFA_Id") = Val("1")
                    idCnt = idCnt + 1
                    dtAcc2.Rows.Add(rowAcc)
                End If
                reclocal.MoveNext()
            Loop
        End If

        reclocal.Close()
        ' FA4 records describe other assets and, like FA3, copy notes whole.
        reclocal.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If reclocal.RecordCount > 0 Then
            reclocal.MoveFirst()
            Do While Not reclocal.EOF
                If reclocal.Fields("name_bank").Value & "" <> "" Then
                    rowAcc = dtAcc3.NewRow()
                    rowAcc.Item("CountryName") = reclocal.Fields("name_bank").Value & ""
                    rowAcc.Item("CountryCode") = reclocal.Fields("sno_chal").Value & ""

                    rowAcc.Item("NatureOfAsset") = reclocal.Fields("notes").Value & ""
                    rowAcc.Item("TotalInvestment") = Val(reclocal.Fields("bank_amt").Value & "")

                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        rowAcc.Item("Ownership") = Replace(UCase(reclocal.Fields("nat_payment").Value & ""), " ", "_")
                        rowAcc.Item("DateOfAcq") = MdaDate(reclocal.Fields("circle").Value & "")
                        rowAcc.Item("IncDrvAsset") = Val(reclocal.Fields("amt_recd").Value & "")
                        rowAcc.Item("NatureOfInc") = reclocal.Fields("state").Value & ""
                        rowAcc.Item("IncTaxAmt") = Val(reclocal.Fields("fig_tot1").Value & "")
                        rowAcc.Item("IncTaxSch") = reclocal.Fields("fig_tot2").Value & ""
                        rowAcc.Item("IncTaxSchNo") = reclocal.Fields("tds_sec").Value & ""
                    End If
                    rowAcc.Item("ScheduleFA_Id") = Val("1")
                    idCnt = idCnt + 1
                    dtAcc3.Rows.Add(rowAcc)
                End If
                reclocal.MoveNext()
            Loop
        End If

        reclocal.Close()
        ' FA5 records describe accounts with signing authority. They have no country columns, and
        ' name_bank holds the institution name.
        reclocal.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA5'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If reclocal.RecordCount > 0 Then
            reclocal.MoveFirst()
            Do While Not reclocal.EOF
                If reclocal.Fields("name_bank").Value & "" <> "" Then
                    rowAcc = dtAcc4.NewRow()
                    rowAcc.Item("NameOfInstitution") = reclocal.Fields("name_bank").Value & ""
                    rowAcc.Item("AddressOfInstitution") = reclocal.Fields("notes").Value & ""
                    rowAcc.Item("NameMentionedInAccnt") = reclocal.Fields("add_bank1").Value & ""
                    rowAcc.Item("PeakBalanceOrInvestment") = Val(reclocal.Fields("bank_amt").Value & "")

                    ' For this group the account number comes from the state column, and only for
                    ' years from 2013 onward.
                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        rowAcc.Item("InstitutionAccountNumber") = reclocal.Fields("state").Value & ""
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        ' Only the first character of circle is kept, upper-cased. So "yes", "Y"
                        ' and "Yes" all give "Y", "no" gives "N", and an empty value gives an
                        ' empty flag.
                        rowAcc.Item("IncAccuredTaxFlag") = UCase(Mid(reclocal.Fields("circle").Value & "", 1, 1))
                        If UCase(Mid(reclocal.Fields("circle").Value & "", 1, 1)) = "Y" Then
                            ' The income columns are filled only when that flag is "Y". Format
                            ' with "###0" writes a whole number with no grouping and rounds
                            ' fractions, so "1234.6" becomes "1235" and an empty value becomes
                            ' "0".
                            rowAcc.Item("IncAccuredInAcc") = Format(Val(reclocal.Fields("amt_recd").Value & "" & ""), "###0")
                            rowAcc.Item("IncOfferedAmt") = Format(Val(reclocal.Fields("fig_tot1").Value & "" & ""), "###0")
                            rowAcc.Item("IncOfferedSch") = reclocal.Fields("fig_tot2").Value & ""
                            rowAcc.Item("IncOfferedSchNo") = reclocal.Fields("tds_sec").Value & ""
                        End If
                    End If

                    rowAcc.Item("ScheduleFA_Id") = Val("1")
                    idCnt = idCnt + 1
                    dtAcc4.Rows.Add(rowAcc)
                End If
                reclocal.MoveNext()
            Loop
        End If

        ' Closing here leaves the Recordset closed whether or not the FA6 block runs, so the FA7
        ' Open further down works either way.
        reclocal.Close()
        ' Trust records (FA6) are read only for years from 2013. For earlier years the trust table
        ' gets no rows.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            reclocal.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA6'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If reclocal.RecordCount > 0 Then
                reclocal.MoveFirst()
                Do While Not reclocal.EOF
                    If reclocal.Fields("name_bank").Value & "" <> "" Then
                        rowAcc = dtAcc5.NewRow()
                        rowAcc.Item("CountryName") = reclocal.Fields("name_bank").Value & ""
                        rowAcc.Item("CountryCode") = reclocal.Fields("sno_chal").Value & ""

                        ' Each of the four trust fields below (notes, state, bank_amt and
                        ' add_bank1) is split on its first CRLF into a name and an address, the
                        ' same way as the FA1 notes field. The scratch values are reset before
                        ' each split.
                        Str = ""
                        addStr = ""
                        aL = InStr(reclocal.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                        If aL <> 0 Then
                            Str = Mid(reclocal.Fields("notes").Value & "", 1, aL - 1)
                            addStr = Mid(reclocal.Fields("notes").Value & "", aL + 2)
                        Else
                            Str = reclocal.Fields("notes").Value & ""
                            addStr = ""
                        End If
                        rowAcc.Item("NameOfTrust") = Str
                        rowAcc.Item("AddressOfTrust") = addStr

                        Str = ""
                        addStr = ""
                        aL = InStr(reclocal.Fields("state").Value & "", vbCrLf, CompareMethod.Text)
                        If aL <> 0 Then
                            Str = Mid(reclocal.Fields("state").Value & "", 1, aL - 1)
                            addStr = Mid(reclocal.Fields("state").Value & "", aL + 2)
                        Else
                            Str = reclocal.Fields("state").Value & ""
                            addStr = ""
                        End If
                        rowAcc.Item("NameOfOtherTrustees") = Str
                        rowAcc.Item("AddressOfOtherTrustees") = addStr

                        Str = ""
                        addStr = ""
                        ' In this group bank_amt is treated as text and split into name and
                        ' address. In every other group it is read as an amount through Val.
                        aL = InStr(reclocal.Fields("bank_amt").Value & "", vbCrLf, CompareMethod.Text)
                        If aL <> 0 Then
                            Str = Mid(reclocal.Fields("bank_amt").Value & "", 1, aL - 1)
                            addStr = Mid(reclocal.Fields("bank_amt").Value & "", aL + 2)
                        Else
                            Str = reclocal.Fields("bank_amt").Value & ""
                            addStr = ""
                        End If
                        rowAcc.Item("NameOfSettlor") = Str
                        rowAcc.Item("AddressOfSettlor") = addStr

                        Str = ""
                        addStr = ""
                        aL = InStr(reclocal.Fields("add_bank1").Value & "", vbCrLf, CompareMethod.Text)
                        If aL <> 0 Then
                            Str = Mid(reclocal.Fields("add_bank1").Value & "", 1, aL - 1)
                            addStr = Mid(reclocal.Fields("add_bank1").Value & "", aL + 2)
                        Else
                            Str = reclocal.Fields("add_bank1").Value & ""
                            addStr = ""
                        End If
                        rowAcc.Item("NameOfBeneficiaries") = Str
                        rowAcc.Item("AddressOfBeneficiaries") = addStr
                        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                            rowAcc.Item("DateHeld") = MdaDate(reclocal.Fields("circle").Value & "")
                            ' Here the flag is "Y" only when the whole circle value, upper-cased,
                            ' equals "YES". Values such as "Y" or "yes." give "N". The same circle
                            ' value is also passed to MdaDate on the line above.
                            rowAcc.Item("IncDrvTaxFlag") = IIf(UCase(reclocal.Fields("circle").Value & "") = "YES", "Y", "N")
                            ' With Option Strict Off, the stored object is compared to "Y"
                            ' late-bound. The income amounts are written only when the flag is
                            ' "Y".
                            If rowAcc.Item("IncDrvTaxFlag") = "Y" Then
                                rowAcc.Item("IncDrvFromTrust") = Format(Val(reclocal.Fields("amt_recd").Value & "" & ""), "###0")
                                rowAcc.Item("IncOfferedAmt") = Format(Val(reclocal.Fields("fig_tot1").Value & "" & ""), "###0")
                                rowAcc.Item("IncOfferedSch") = reclocal.Fields("fig_tot2").Value & ""
                                rowAcc.Item("IncOfferedSchNo") = reclocal.Fields("tds_sec").Value & ""
                            End If
                        End If
                        rowAcc.Item("ScheduleFA_Id") = Val("1")
                        idCnt = idCnt + 1
                        dtAcc5.Rows.Add(rowAcc)
                    End If
                    reclocal.MoveNext()
                Loop
            End If

            ' This Close sits inside the year test because the FA6 query was opened only there.
            reclocal.Close()
        End If

        ' Other-source income records (FA7) are read only for years from 2015. They go into their
        ' own table through their own row variable.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            Dim dtAcc6 As New DataTable
            Dim rowAcc1 As DataRow
            ' This table is looked up only inside the 2015 branch, so the DataSet needs it only
            ' for those years.
            dtAcc6 = das.Tables("DetailsOfOthSourcesIncOutsideIndia")
            reclocal.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA7'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If reclocal.RecordCount > 0 Then
                reclocal.MoveFirst()
                Do While Not reclocal.EOF
                    If reclocal.Fields("name_bank").Value & "" <> "" Then
                        rowAcc1 = dtAcc6.NewRow()
                        rowAcc1.Item("CountryName") = reclocal.Fields("name_bank").Value & ""
                        rowAcc1.Item("CountryCode") = reclocal.Fields("sno_chal").Value & ""

                        Str = ""
                        addStr = ""
                        aL = InStr(reclocal.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                        If aL <> 0 Then
                            Str = Mid(reclocal.Fields("notes").Value & "", 1, aL - 1)
                            addStr = Mid(reclocal.Fields("notes").Value & "", aL + 2)
                        Else
                            Str = reclocal.Fields("notes").Value & ""
                            addStr = ""
                        End If
                        rowAcc1.Item("NameOfPerson") = Str
                        rowAcc1.Item("AddressOfPerson") = addStr

                        ' The derived income is always written as a rounded whole number, or "0"
                        ' when empty. It does not depend on the tax flag below.
                        rowAcc1.Item("IncDerived") = Format(Val(reclocal.Fields("amt_recd").Value & "" & ""), "###0")
                        rowAcc1.Item("NatureOfInc") = reclocal.Fields("nat_payment").Value & ""
                        ' The tax flag comes from state, using the same exact "YES" test as the
                        ' trust flag. Any other value, including "Y", stores "N".
                        rowAcc1.Item("IncDrvTaxFlag") = IIf(UCase(reclocal.Fields("state").Value & "") = "YES", "Y", "N")
                        ' The offered amount and schedule columns are written only when that flag
                        ' is "Y"; otherwise they stay unset in the row.
                        If rowAcc1.Item("IncDrvTaxFlag") = "Y" Then
                            rowAcc1.Item("IncOfferedAmt") = Format(Val(reclocal.Fields("fig_tot1").Value & "" & ""), "###0")
                            rowAcc1.Item("IncOfferedSch") = reclocal.Fields("fig_tot2").Value & ""
                            rowAcc1.Item("IncOfferedSchNo") = reclocal.Fields("tds_sec").Value & ""
                        End If

                        rowAcc1.Item("ScheduleFA_Id") = Val("1")
                        idCnt = idCnt + 1
                        dtAcc6.Rows.Add(rowAcc1)
                    End If
                    reclocal.MoveNext()
                Loop
            End If

            ' This Close happens only here because the FA7 query was opened only inside this
            ' branch. For earlier years the Recordset was already closed by the FA6 step or by the
            ' Close before it.
            reclocal.Close()
        End If
        ' On every path that reaches this line the Recordset is already closed, so only the
        ' reference is released.
        reclocal = Nothing
    End Sub
End Class
