' Copies one client's capital-gains figures from the ret_cgain table into a set of linked tables
' in the supplied DataSet. The single Sub runs a parameterized query over Connection2 using Glcode
' and reads only the first matching record. It adds rows only if at least one of three headline
' amounts is non-zero. The rows form a parent-child chain through fixed literal Id values 18 to
' 28, each child copying its parent's Id into a matching column. The class-level Glyear and ITRNO
' decide which extra rows are added and what the root link column is named.
Partial Public Class clsMain
    ''' <summary>
    ''' Every named table must already exist in das with the columns written below.
    ''' DataTableCollection returns Nothing for an unknown name, so NewRow would then throw. The
    ''' method only appends rows and never clears. A second call on the same DataSet therefore adds
    ''' another full set of rows that reuse the same Id values.
    ''' </summary>
    Public Sub ScheduleCGFor23_Details(ByRef das As DataSet)
        Dim dt1 As New DataTable

        dt1 = das.Tables("ScheduleCGFor23")
        Dim dr1 As DataRow
        Dim dt2 As New DataTable

        dt2 = das.Tables("ShortTermCapGainFor23")
        Dim dr2 As DataRow
        Dim dt3 As New DataTable

        dt3 = das.Tables("OtherAsset")
        Dim dr3 As DataRow
        Dim dt4 As New DataTable

        dt4 = das.Tables("DeductSec48")
        Dim dr4 As DataRow
        Dim dt5 As New DataTable

        dt5 = das.Tables("LongTermCapGain23")
        Dim dr5 As DataRow
        Dim dt6 As New DataTable

        dt6 = das.Tables("OtherAssetNoProviso112")
        Dim dr6 As DataRow
        Dim dt7 As New DataTable

        dt7 = das.Tables("OtherAssetProviso112")
        Dim dr7 As DataRow
        Dim dt8 As New DataTable

        dt8 = das.Tables("AccruOrRecOfCG")
        Dim dr8 As DataRow
        Dim dt9 As New DataTable

        dt9 = das.Tables("Long-Term")
        Dim dr9 As DataRow
        Dim dt11 As New DataTable

        dt11 = das.Tables("DateRange")
        Dim dr11 As DataRow
        Dim dt17 As New DataTable

        dt17 = das.Tables("Short-Term")
        Dim dr17 As DataRow

        Dim dt18 As New DataTable

        dt18 = das.Tables("Long-Term-112_1_Applicable")
        Dim dr18 As DataRow
        Dim dt19 As New DataTable

        dt19 = das.Tables("Short-Term-Under-111A")
        Dim dr19 As DataRow
        Dim rsc As New ADODB.Recordset

        ' A client-side static cursor makes RecordCount return the true row count instead of -1,
        ' which the test after Open relies on.
        rsc.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = Connection2
        cmd.CommandText = "select * from ret_cgain where code = ?"
        ' Glcode is trimmed and sent as a bound varchar parameter of up to 255 characters, not
        ' concatenated into the SQL text.
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsc.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' When several records share the code, only the first is read and the rest are ignored.
        If rsc.RecordCount > 0 Then
            rsc.MoveFirst()

            ' Appending "" turns a Null field into an empty string, so Val returns 0 instead of
            ' failing. Val also reads only a leading number, so "1500" gives 1500 and "abc" gives
            ' 0. For example, if fig_3400 is Null and fig_607 is "1500", the rows are still built.
            If Val(rsc.Fields("fig_3400").Value & "") <> 0 Or Val(rsc.Fields("fig_607").Value & "") <> 0 Or Val(rsc.Fields("fig_657").Value & "") <> 0 Then
                dr1 = dt1.NewRow()
                dr1("TotScheduleCGFor23") = Val(rsc.Fields("fig_3400").Value & "")
                ' The Ids are constants rather than generated keys. Here 18 is the root, and the
                ' children 19, 21 and 24 point back to it through ScheduleCGFor23_Id.
                dr1("ScheduleCGFor23_Id") = Val("18")
                ' The link column name is built at run time, so an ITRNO value of "ITR2" writes to
                ' "ITR2_Id". The table must have that exact column.
                dr1(ITRNO & "_Id") = Val("1")
                dt1.Rows.Add(dr1)

                dr2 = dt2.NewRow()
                ' The NRI amount is always written as zero; no field of the record is read for it.
                dr2("NRIAssetSec48") = Val("0")
                dr2("AmtDeemedCGSec54") = Val(rsc.Fields("fig_3255").Value & "")
                dr2("TotalSTCG") = Val(rsc.Fields("fig_3260").Value & "")
                dr2("STCGSec111A") = Val(rsc.Fields("fig_650").Value & "")
                dr2("STCGNotSec111A") = Val(rsc.Fields("fig_649").Value & "")
                dr2("ShortTermCapGainFor23_Id") = Val("19")
                dr2("ScheduleCGFor23_Id") = Val("18")
                dt2.Rows.Add(dr2)

                dr3 = dt3.NewRow()
                dr3("FullConsideration") = Val(rsc.Fields("fig_607").Value & "")
                dr3("BalanceCG") = Val(rsc.Fields("fig_616").Value & "")
                dr3("LossSec94of7Or94of8") = Val(rsc.Fields("fig_947").Value & "")
                dr3("ExemptionOrDednUs54s") = Val(rsc.Fields("fig_3250").Value & "")
                dr3("BalCG") = Val(rsc.Fields("fig_2f").Value & "")
                dr3("OtherAsset_Id") = Val("20")
                dr3("ShortTermCapGainFor23_Id") = Val("19")
                dt3.Rows.Add(dr3)

                ' DeductSec48 gets three rows in this method. Each one links to a different parent
                ' through a different column: OtherAsset_Id, OtherAssetNoProviso112_Id or
                ' OtherAssetProviso112_Id. The other two link columns in each row are left unset.
                dr4 = dt4.NewRow()
                dr4("AquisitCost") = Val(rsc.Fields("fig_609").Value & "")
                dr4("ImproveCost") = Val(rsc.Fields("fig_610").Value & "")
                dr4("ExpOnTrans") = Val(rsc.Fields("fig_611").Value & "")
                dr4("TotalDedn") = Val(rsc.Fields("fig_biv").Value & "")
                dr4("OtherAsset_Id") = Val("20")
                dt4.Rows.Add(dr4)

                dr5 = dt5.NewRow()
                dr5("NRIAssetSec48") = Val("0")
                dr5("AmtDeemedCGSec54") = Val(rsc.Fields("fig_3385").Value & "")
                dr5("TotalLTCG") = Val(rsc.Fields("fig_3390").Value & "")
                dr5("LongTermCapGain23_Id") = Val("21")
                dr5("ScheduleCGFor23_Id") = Val("18")
                dt5.Rows.Add(dr5)

                dr6 = dt6.NewRow()
                dr6("FullConsideration") = Val(rsc.Fields("fig_657").Value & "")
                dr6("BalanceCG") = Val(rsc.Fields("fig_666").Value & "")
                dr6("ExemptionOrDednUs54s") = Val(rsc.Fields("fig_2d").Value & "")
                dr6("BalLTCGNo112") = Val(rsc.Fields("fig_2e").Value & "")
                dr6("OtherAssetNoProviso112_Id") = Val("22")
                dr6("LongTermCapGain23_Id") = Val("21")
                dt6.Rows.Add(dr6)

                ' This is the second deduction row, holding the cost figures for the Id 22 branch.
                dr4 = dt4.NewRow()
                dr4("AquisitCost") = Val(rsc.Fields("fig_659").Value & "")
                dr4("ImproveCost") = Val(rsc.Fields("fig_660").Value & "")
                dr4("ExpOnTrans") = Val(rsc.Fields("fig_661").Value & "")
                dr4("TotalDedn") = Val(rsc.Fields("fig_2biv").Value & "")
                dr4("OtherAssetNoProviso112_Id") = Val("22")
                dt4.Rows.Add(dr4)

                dr7 = dt7.NewRow()
                dr7("FullConsideration") = Val(rsc.Fields("fig_3355").Value & "")
                dr7("BalanceCG") = Val(rsc.Fields("fig_3365").Value & "")
                dr7("ExemptionOrDednUs54s") = Val(rsc.Fields("fig_3d").Value & "")
                dr7("BalLTCG112") = Val(rsc.Fields("fig_3e").Value & "")
                dr7("OtherAssetProviso112_Id") = Val("23")
                dr7("LongTermCapGain23_Id") = Val("21")
                dt7.Rows.Add(dr7)

                ' This is the third deduction row, for the Id 23 branch. Its total comes from
                ' fig_3360 while its three parts come from the fig_bi fields.
                dr4 = dt4.NewRow()
                dr4("AquisitCost") = Val(rsc.Fields("fig_bi").Value & "")
                dr4("ImproveCost") = Val(rsc.Fields("fig_bii").Value & "")
                dr4("ExpOnTrans") = Val(rsc.Fields("fig_biii").Value & "")
                dr4("TotalDedn") = Val(rsc.Fields("fig_3360").Value & "")
                dr4("OtherAssetProviso112_Id") = Val("23")
                dt4.Rows.Add(dr4)

                ' This row holds no amounts. It only creates Id 24, under which the period-wise
                ' rows below (Ids 25 to 28) are attached.
                dr8 = dt8.NewRow()
                dr8("AccruOrRecOfCG_Id") = Val("24")
                dr8("ScheduleCGFor23_Id") = Val("18")
                dt8.Rows.Add(dr8)


                ' Only the first four characters of Glyear are read. "2010-11" gives 2010, so the
                ' section-112 rows are added, while "2009-10" or an empty Glyear (Val gives 0)
                ' skips them.
                If Val(Mid(Glyear, 1, 4)) >= 2010 Then
                    dr18 = dt18.NewRow()
                    dr18("Long-Term-112_1_Applicable_Id") = Val("27")
                    dr18("AccruOrRecOfCG_Id") = Val("24")
                    dt18.Rows.Add(dr18)

                    dr11 = dt11.NewRow()
                    ' Each amount is clamped at zero, so a stored -500 is written as 0 and 1200
                    ' stays 1200. IIf evaluates both branches, so the field is read twice either
                    ' way.
                    dr11("Upto15Of9") = IIf(Val(rsc.Fields("fig_l1_1").Value & "") > 0, Val(rsc.Fields("fig_l1_1").Value & ""), 0)
                    dr11("Up16Of9To15Of12") = IIf(Val(rsc.Fields("fig_l1_2").Value & "") > 0, Val(rsc.Fields("fig_l1_2").Value & ""), 0)
                    dr11("Up16Of12To15Of3") = IIf(Val(rsc.Fields("fig_l1_3").Value & "") > 0, Val(rsc.Fields("fig_l1_3").Value & ""), 0)
                    dr11("Up16Of3To31Of3") = IIf(Val(rsc.Fields("fig_l1_4").Value & "") > 0, Val(rsc.Fields("fig_l1_4").Value & ""), 0)
                    dr11("Long-Term-112_1_Applicable_Id") = Val("27")
                    dt11.Rows.Add(dr11)
                End If

                ' The Long-Term group (Id 25) is added for every year, unlike the year-gated
                ' groups around it.
                dr9 = dt9.NewRow()
                dr9("Long-Term_Id") = Val("25")
                dr9("AccruOrRecOfCG_Id") = Val("24")
                dt9.Rows.Add(dr9)

                ' DateRange receives up to four rows, one per period group. Each row fills only
                ' the one link column of its own group (25, 26, 27 or 28) and leaves the others
                ' unset.
                dr11 = dt11.NewRow()
                dr11("Upto15Of9") = IIf(Val(rsc.Fields("fig_l1").Value & "") > 0, Val(rsc.Fields("fig_l1").Value & ""), 0)
                dr11("Up16Of9To15Of12") = IIf(Val(rsc.Fields("fig_l2").Value & "") > 0, Val(rsc.Fields("fig_l2").Value & ""), 0)
                dr11("Up16Of12To15Of3") = IIf(Val(rsc.Fields("fig_l3").Value & "") > 0, Val(rsc.Fields("fig_l3").Value & ""), 0)
                dr11("Up16Of3To31Of3") = IIf(Val(rsc.Fields("fig_l4").Value & "") > 0, Val(rsc.Fields("fig_l4").Value & ""), 0)
                dr11("Long-Term_Id") = Val("25")
                dt11.Rows.Add(dr11)

                ' This uses the same year test as the earlier gated block, so the under-111A
                ' short-term group (Id 28) appears only for years from 2010 on.
                If Val(Mid(Glyear, 1, 4)) >= 2010 Then
                    dr19 = dt19.NewRow()
                    dr19("Short-Term-Under-111A_Id") = Val("28")
                    dr19("AccruOrRecOfCG_Id") = Val("24")
                    dt19.Rows.Add(dr19)

                    dr11 = dt11.NewRow()
                    dr11("Upto15Of9") = IIf(Val(rsc.Fields("fig_s1_1").Value & "") > 0, Val(rsc.Fields("fig_s1_1").Value & ""), 0)
                    dr11("Up16Of9To15Of12") = IIf(Val(rsc.Fields("fig_s1_2").Value & "") > 0, Val(rsc.Fields("fig_s1_2").Value & ""), 0)
                    dr11("Up16Of12To15Of3") = IIf(Val(rsc.Fields("fig_s1_3").Value & "") > 0, Val(rsc.Fields("fig_s1_3").Value & ""), 0)
                    dr11("Up16Of3To31Of3") = IIf(Val(rsc.Fields("fig_s1_4").Value & "") > 0, Val(rsc.Fields("fig_s1_4").Value & ""), 0)
                    dr11("Short-Term-Under-111A_Id") = Val("28")
                    dt11.Rows.Add(dr11)
                End If

                ' The Short-Term group (Id 26) is always added once the headline test passes.
                dr17 = dt17.NewRow()
                dr17("Short-Term_Id") = Val("26")
                dr17("AccruOrRecOfCG_Id") = Val("24")
                dt17.Rows.Add(dr17)

                ' The fig_s1 to fig_s4 fields fill the same four period columns, with negatives
                ' clamped to zero as in the other DateRange rows.
                dr11 = dt11.NewRow()
                dr11("Upto15Of9") = IIf(Val(rsc.Fields("fig_s1").Value & "") > 0, Val(rsc.Fields("fig_s1").Value & ""), 0)
                dr11("Up16Of9To15Of12") = IIf(Val(rsc.Fields("fig_s2").Value & "") > 0, Val(rsc.Fields("fig_s2").Value & ""), 0)
                dr11("Up16Of12To15Of3") = IIf(Val(rsc.Fields("fig_s3").Value & "") > 0, Val(rsc.Fields("fig_s3").Value & ""), 0)
                dr11("Up16Of3To31Of3") = IIf(Val(rsc.Fields("fig_s4").Value & "") > 0, Val(rsc.Fields("fig_s4").Value & ""), 0)
                dr11("Short-Term_Id") = Val("26")
                dt11.Rows.Add(dr11)
            End If
        End If
        ' The recordset is closed whether or not a record matched or any rows were added.
        rsc.Close()
        rsc = Nothing


    End Sub
End Class
