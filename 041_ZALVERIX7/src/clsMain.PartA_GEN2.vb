' Builds one general-info row and, when an audit applies, one auditor row for the current Glcode,
' and appends them to the PartA_GEN2 and AuditDetails tables of the caller's DataSet. The ret_1
' row comes first. Only when Q_44AB_A or Q_44AB_c equals 1 is efile queried twice, once for the
' furnish date and once for the audited section, reusing one recordset. Year-dependent choices
' come from the first four characters of GlYear.
Partial Public Class clsMain

    Public Sub PartA_GEN2_Details(ByRef das As DataSet)
        Dim dtrow As DataRow
        Dim dt As New DataTable
        dt = das.Tables("PartA_GEN2")
        Dim dtAud As New DataTable
        Dim dtaRow As DataRow
        dtAud = das.Tables("AuditDetails")
        Dim rs11 As New ADODB.Recordset
        rs11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Doubling single quotes keeps a code containing an apostrophe from ending the SQL literal
        ' early. The client-side cursor makes RecordCount usable.
        rs11.Open("select * from ret_1" & " where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim fnt As Double = 903
        If rs11.RecordCount > 0 Then
            rs11.MoveFirst()
            dtrow = dt.NewRow
            dtrow("PartA_GEN2_ID") = Val("3")
            ' Appending "" turns a DBNull into an empty string, so Val returns 0 and the flag
            ' becomes "N".
            dtrow("LiableSec44ABflg") = IIf(Val(rs11.Fields("Q_44AB_A").Value & "") = 1, "Y", "N")

            ' For example, a GlYear starting "2018" sets both flags to "N", and "2021" sets only
            ' the other-act flag. Before 2017 neither column is written.
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                If Val(Mid(GlYear, 1, 4)) < 2020 Then
                    dtrow("LiableSec92Eflg") = "N"
                End If
                dtrow("LiableAnyOthThnINTActflg") = "N"
            End If
            dtrow("ZALVERIX7_Id") = Val("1")
            dt.Rows.Add(dtrow)
            ' The auditor row is built when either question equals 1, while the liability flag
            ' above looks only at Q_44AB_A.
            If Val(rs11.Fields("Q_44AB_A").Value & "") = 1 Or Val(rs11.Fields("Q_44AB_c").Value & "") = 1 Then
                dtaRow = dtAud.NewRow
                Temp44AB = "Y"
                dtaRow("AuditorName") = rs11.Fields("A_NAME").Value & ""
                dtaRow("AuditorMemNo") = rs11.Fields("A_MEMNO").Value & ""
                dtaRow("AudFrmName") = rs11.Fields("A_FIRM").Value & ""
                dtaRow("AudFrmPAN") = rs11.Fields("A_PAN").Value & ""
                If Not IsDBNull(rs11.Fields("Q_44AB_A_DATE").Value) Then
                    dtaRow("AuditDate") = MdaDate(rs11.Fields("Q_44AB_A_DATE").Value & "")
                End If
                If Not IsDBNull(rs11.Fields("Q_44AB_A_DATE").Value) Then
                    dtaRow("DateOfAudit") = MdaDate(rs11.Fields("Q_44AB_A_DATE").Value & "")
                End If
                ' The furnish date fills AuditDate and DateOfAudit only when ret_1 has no audit
                ' date, so a stored audit date takes precedence.
                rs1.Open("select * from efile" & " where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "D_Furn" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    If rs1.Fields("txt1").Value & "" <> "" Then
                        dtaRow("AuditReportFurnishDate") = rs1.Fields("txt1").Value & ""
                        If IsDBNull(rs11.Fields("Q_44AB_A_DATE").Value) Then
                            dtaRow("AuditDate") = rs1.Fields("txt1").Value & ""
                        End If
                        If IsDBNull(rs11.Fields("Q_44AB_A_DATE").Value) Then
                            dtaRow("DateOfAudit") = rs1.Fields("txt1").Value & ""
                        End If
                    End If
                End If
                ' The recordset must be closed before it is opened again for the next query.
                rs1.Close()
                rs1.Open("select * from efile" & " where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "10SEC" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    ' Before 2014 the section comes from txt1. Later years use txt2, with
                    ' "12(A)(1b)" rewritten as "12A(1)(b)".
                    If Val(Mid(GlYear, 1, 4)) < 2014 Then
                        dtaRow("AuditedSection") = rs1.Fields("txt1").Value & ""
                    Else
                        dtaRow("AuditedSection") = Replace(rs1.Fields("txt2").Value & "", "12(A)(1b)", "12A(1)(b)") & ""
                        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                            dtaRow("AuditFlag") = "Y"
                        End If
                        If dtaRow("AuditedSection") = "Others" And rs1.Fields("txt3").Value & "" <> "" Then
                            dtaRow("OtherSectionDesc") = rs1.Fields("txt3").Value & ""
                        End If
                    End If
                End If
                rs1.Close()
                ' Both rows carry ID 3, which links the auditor row to the general-info row.
                dtaRow("PartA_GEN2_ID") = Val("3")
                dtAud.Rows.Add(dtaRow)
            End If
        End If
        rs11.Close()
        rs11 = Nothing
    End Sub

End Class
