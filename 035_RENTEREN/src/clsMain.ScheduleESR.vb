' Fills the Schedule ESR part of a caller-supplied DataSet from the ret_DEP1 rows stored for the
' current code. ScheduleESR_Details reads the matching records once to build a grand total, then
' again to add one section row and one amount row per recognised DESCR label. The added rows are
' tied together only by fixed Id values, so ScheduleESR 926 owns DeductionUs35 927, which owns
' TotUs35 934 and each section row, and each DeductUs35 amount row points back at one of these.
' The shared con connection, Glcode, ITRNO and GlYear must be set before the call.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data.OleDb
Partial Public Class clsMain

    ''' <summary>
    ''' Rows are appended to the tables already present in das; each table is looked up by name, and
    ''' a missing name yields Nothing from DataTableCollection, so the first NewRow on it would
    ''' throw.
    ''' </summary>
    Public Sub ScheduleESR_Details(ByRef das As System.Data.DataSet)
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        ' A client-side cursor makes RecordCount exact, which the empty check below relies on.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_DEP1 where code = ? AND D_TYPE='ESR' ORDER BY SLNO"
        ' The parameter size is at least 1 so a blank Glcode still gives a valid varchar length
        ' and simply matches no rows.
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(Trim(Glcode))), Trim(Glcode)))
        rs.Open(cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        ' With no ESR records nothing is added at all, not even the 926 and 927 parent rows.
        If rs.RecordCount = 0 Then rs.Close() : Exit Sub
        Dim Id As Double = 17
        Dim TblESR As New DataTable
        TblESR = das.Tables("ScheduleESR")
        Dim rowESR As DataRow

        Dim TblDeductionUs35 As New DataTable
        TblDeductionUs35 = das.Tables("DeductionUs35")
        Dim rowDeductionUs35 As DataRow

        Dim TblSection35_1_i As New DataTable
        TblSection35_1_i = das.Tables("Section35_1_i")
        Dim rowSection35_1_i As DataRow

        Dim TblDeductUs35 As New DataTable
        TblDeductUs35 = das.Tables("DeductUs35")
        Dim rowDeductUs35 As DataRow

        Dim TblSection35_1_ii As New DataTable
        TblSection35_1_ii = das.Tables("Section35_1_ii")
        Dim rowSection35_1_ii As DataRow

        Dim TblSection35_1_iia As New DataTable
        TblSection35_1_iia = das.Tables("Section35_1_iia")
        Dim rowSection35_1_iia As DataRow

        Dim TblSection35_1_iiaCCC As New DataTable
        TblSection35_1_iiaCCC = das.Tables("Section35_CCC")
        Dim rowSection35_1_iiaCCC As DataRow

        Dim TblSection35_1_iiaCCD As New DataTable
        TblSection35_1_iiaCCD = das.Tables("Section35_CCD")
        Dim rowSection35_1_iiaCCD As DataRow

        Dim TblSection35_1_iii As New DataTable
        TblSection35_1_iii = das.Tables("Section35_1_iii")
        Dim rowSection35_1_iii As DataRow

        Dim TblSection35_1_iv As New DataTable
        TblSection35_1_iv = das.Tables("Section35_1_iv")
        Dim rowSection35_1_iv As DataRow

        Dim TblSection35_2AA As New DataTable
        TblSection35_2AA = das.Tables("Section35_2AA")
        Dim rowSection35_2AA As DataRow

        Dim TblSection35_2AB As New DataTable
        TblSection35_2AB = das.Tables("Section35_2AB")
        Dim rowSection35_2AB As DataRow


        Dim TblTotUs35 As New DataTable
        TblTotUs35 = das.Tables("TotUs35")
        Dim rowtotUs35 As DataRow

        ' The column name is built from ITRNO, so the schedule row links to whichever return table
        ' ITRNO names, always with Id 1.
        rowESR = TblESR.NewRow
        rowESR("ScheduleESR_Id") = Val("926")
        rowESR(ITRNO + "_Id") = Val("1")
        TblESR.Rows.Add(rowESR)

        rowDeductionUs35 = TblDeductionUs35.NewRow
        ' 927 is the key every section row below uses as its DeductionUs35_Id, so this value must
        ' stay in step with them.
        rowDeductionUs35("DeductionUs35_Id") = Val("927")
        rowDeductionUs35("ScheduleESR_Id") = Val("926")
        TblDeductionUs35.Rows.Add(rowDeductionUs35)


        rs.MoveFirst()
        ' The totals cover every ESR record, including ones whose DESCR matches no case below.
        Dim AmtDebPL As Double = 0
        Dim AmtUs35Allowable As Double = 0
        Dim ExcessAmtOverDebPL As Double = 0
        Do While rs.EOF = False
            ' Appending "" turns a Null field into an empty string, which Val reads as 0; for
            ' example FIG_1 values "1200", Null and "300" sum to 1500.
            AmtDebPL = AmtDebPL + Val(rs.Fields("FIG_1").Value & "")
            AmtUs35Allowable = AmtUs35Allowable + Val(rs.Fields("FIG_2").Value & "")
            ExcessAmtOverDebPL = ExcessAmtOverDebPL + Val(rs.Fields("FIG_3").Value & "")
            rs.MoveNext()
        Loop

        ' The grand-total amount row hangs off TotUs35 934 rather than a section, which is how it
        ' is told apart from the per-section rows.
        rowtotUs35 = TblTotUs35.NewRow
        rowtotUs35("TotUs35_Id") = Val("934")
        rowtotUs35("DeductionUs35_Id") = Val("927")
        TblTotUs35.Rows.Add(rowtotUs35)

        rowDeductUs35 = TblDeductUs35.NewRow
        rowDeductUs35("AmtDebPL") = Val(AmtDebPL)
        rowDeductUs35("AmtUs35Allowable") = Val(AmtUs35Allowable)
        rowDeductUs35("ExcessAmtOverDebPL") = Val(ExcessAmtOverDebPL)
        rowDeductUs35("TotUs35_Id") = Val("934")
        TblDeductUs35.Rows.Add(rowDeductUs35)

        ' The first loop left the cursor at EOF, so it must be rewound before the second pass.
        rs.MoveFirst()
        Do While rs.EOF = False
            ' Trimming and upper-casing lets " 35(1)(i) " match "35(1)(I)"; a label matching no
            ' case adds nothing here, though its figures are already in the total.
            Select Case UCase(Trim(rs.Fields("DESCR").Value & ""))
                Case "35(1)(I)"
                    ' If two records carry the same label, two section rows with the same Id 928
                    ' are added, each with its own amount row.
                    rowSection35_1_i = TblSection35_1_i.NewRow
                    rowSection35_1_i("Section35_1_i_Id") = Val("928")
                    rowSection35_1_i("DeductionUs35_Id") = Val("927")
                    TblSection35_1_i.Rows.Add(rowSection35_1_i)

                    ' Each per-section amount row copies that record's three figures unchanged and
                    ' points to its section through the section Id column only.
                    rowDeductUs35 = TblDeductUs35.NewRow
                    rowDeductUs35("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    rowDeductUs35("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    rowDeductUs35("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    rowDeductUs35("Section35_1_i_Id") = Val("928")
                    TblDeductUs35.Rows.Add(rowDeductUs35)

                ' The remaining cases repeat the same pattern, differing only in the target table
                ' and their fixed Ids 929 to 933.
                Case "35(1)(II)"
                    rowSection35_1_ii = TblSection35_1_ii.NewRow
                    rowSection35_1_ii("Section35_1_ii_Id") = Val("929")
                    rowSection35_1_ii("DeductionUs35_Id") = Val("927")
                    TblSection35_1_ii.Rows.Add(rowSection35_1_ii)

                    rowDeductUs35 = TblDeductUs35.NewRow
                    rowDeductUs35("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    rowDeductUs35("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    rowDeductUs35("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    rowDeductUs35("Section35_1_ii_Id") = Val("929")
                    TblDeductUs35.Rows.Add(rowDeductUs35)

                Case "35(1)(III)"
                    rowSection35_1_iii = TblSection35_1_iii.NewRow
                    rowSection35_1_iii("Section35_1_iii_Id") = Val("930")
                    rowSection35_1_iii("DeductionUs35_Id") = Val("927")
                    TblSection35_1_iii.Rows.Add(rowSection35_1_iii)

                    rowDeductUs35 = TblDeductUs35.NewRow
                    rowDeductUs35("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    rowDeductUs35("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    rowDeductUs35("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    rowDeductUs35("Section35_1_iii_Id") = Val("930")
                    TblDeductUs35.Rows.Add(rowDeductUs35)

                Case "35(1)(IV)"
                    rowSection35_1_iv = TblSection35_1_iv.NewRow
                    rowSection35_1_iv("Section35_1_iv_Id") = Val("931")
                    rowSection35_1_iv("DeductionUs35_Id") = Val("927")
                    TblSection35_1_iv.Rows.Add(rowSection35_1_iv)

                    rowDeductUs35 = TblDeductUs35.NewRow
                    rowDeductUs35("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    rowDeductUs35("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    rowDeductUs35("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    rowDeductUs35("Section35_1_iv_Id") = Val("931")
                    TblDeductUs35.Rows.Add(rowDeductUs35)

                Case "35(2AA)"
                    rowSection35_2AA = TblSection35_2AA.NewRow
                    rowSection35_2AA("Section35_2AA_Id") = Val("932")
                    rowSection35_2AA("DeductionUs35_Id") = Val("927")
                    TblSection35_2AA.Rows.Add(rowSection35_2AA)

                    rowDeductUs35 = TblDeductUs35.NewRow
                    rowDeductUs35("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    rowDeductUs35("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    rowDeductUs35("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    rowDeductUs35("Section35_2AA_Id") = Val("932")
                    TblDeductUs35.Rows.Add(rowDeductUs35)

                Case "35(2AB)"
                    rowSection35_2AB = TblSection35_2AB.NewRow
                    rowSection35_2AB("Section35_2AB_Id") = Val("933")
                    rowSection35_2AB("DeductionUs35_Id") = Val("927")
                    TblSection35_2AB.Rows.Add(rowSection35_2AB)

                    rowDeductUs35 = TblDeductUs35.NewRow
                    rowDeductUs35("AmtDebPL") = Val(rs.Fields("FIG_1").Value & "")
                    rowDeductUs35("AmtUs35Allowable") = Val(rs.Fields("FIG_2").Value & "")
                    rowDeductUs35("ExcessAmtOverDebPL") = Val(rs.Fields("FIG_3").Value & "")
                    rowDeductUs35("Section35_2AB_Id") = Val("933")
                    TblDeductUs35.Rows.Add(rowDeductUs35)
            End Select

            rs.MoveNext()
            Id = Id + 1
        Loop

        ' The recordset is closed before the year test so the early exit below does not leave it
        ' open.
        rs.Close()
        rs = Nothing

        ' Only the first four characters of GlYear are read; "2013-14" gives 2013 and stops here,
        ' while "2014-15" gives 2014 and goes on to add the three sections below.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Exit Sub
        End If

        ' These sections are never matched by the DESCR cases above, so for later years they are
        ' always present and always carry zero amounts, whatever the records hold.
        rowSection35_1_iia = TblSection35_1_iia.NewRow
        rowSection35_1_iia("Section35_1_iia_Id") = Val("950")
        rowSection35_1_iia("DeductionUs35_Id") = Val("927")
        TblSection35_1_iia.Rows.Add(rowSection35_1_iia)

        ' Each zero amount row is linked to its section by the same fixed Id, 950, 951 or 952, as
        ' the section row just added.
        rowDeductUs35 = TblDeductUs35.NewRow
        rowDeductUs35("AmtDebPL") = 0
        rowDeductUs35("AmtUs35Allowable") = 0
        rowDeductUs35("ExcessAmtOverDebPL") = 0
        rowDeductUs35("Section35_1_iia_Id") = Val("950")
        TblDeductUs35.Rows.Add(rowDeductUs35)

        ' The Id column here is spelt Section35_ccc_Id in lower case; DataTable column lookup by
        ' name falls back to a case-insensitive match when no exact match exists.
        rowSection35_1_iiaCCC = TblSection35_1_iiaCCC.NewRow
        rowSection35_1_iiaCCC("Section35_ccc_Id") = Val("951")
        rowSection35_1_iiaCCC("DeductionUs35_Id") = Val("927")
        TblSection35_1_iiaCCC.Rows.Add(rowSection35_1_iiaCCC)

        rowDeductUs35 = TblDeductUs35.NewRow
        rowDeductUs35("AmtDebPL") = 0
        rowDeductUs35("AmtUs35Allowable") = 0
        rowDeductUs35("ExcessAmtOverDebPL") = 0
        rowDeductUs35("Section35_ccc_Id") = Val("951")
        TblDeductUs35.Rows.Add(rowDeductUs35)

        rowSection35_1_iiaCCD = TblSection35_1_iiaCCD.NewRow
        rowSection35_1_iiaCCD("Section35_ccd_Id") = Val("952")
        rowSection35_1_iiaCCD("DeductionUs35_Id") = Val("927")
        TblSection35_1_iiaCCD.Rows.Add(rowSection35_1_iiaCCD)

        rowDeductUs35 = TblDeductUs35.NewRow
        rowDeductUs35("AmtDebPL") = 0
        rowDeductUs35("AmtUs35Allowable") = 0
        rowDeductUs35("ExcessAmtOverDebPL") = 0
        rowDeductUs35("Section35_ccd_Id") = Val("952")
        TblDeductUs35.Rows.Add(rowDeductUs35)

    End Sub

End Class
