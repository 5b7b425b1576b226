' Fills tables of a passed-in DataSet with verification, declaration and bank-deposit rows from
' ADO queries on the shared connection con, keyed by the trimmed Glcode. The tax year is the
' numeric value of the first four characters of GlYear, and it decides which columns are filled
' and whether the bank schedule is written at all. Verification_Details and ScheduleBA_Details
' each read only the first matching record and add at most one row per target table. Matching Id
' values are set so that child rows point to the parent rows added in the same call.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class clsMain

    Public Sub Verification_Details(ByRef das As DataSet)

        Dim Vtb1 As DataTable
        Dim Vtr1 As DataRow
        Dim Vrs As Recordset
        Dim Vtb As New DataTable
        Dim Vtr As DataRow
        Dim Vcmd As Command

        Vtb = das.Tables("Verification")

        Vtb1 = New DataTable
        Vtb1 = das.Tables("Declaration")

        Vrs = New Recordset
        ' A client-side cursor makes RecordCount an exact count rather than -1, so the empty check
        ' below works. With no matching record, no rows are added.
        Vrs.CursorLocation = CursorLocationEnum.adUseClient
        Vcmd = New Command
        Vcmd.ActiveConnection = con
        Vcmd.CommandText = "select * from ret_1 where code = ?"
        Vcmd.Parameters.Append(Vcmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        Vrs.Open(Vcmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Vrs.RecordCount > 0 Then

            Vrs.MoveFirst()

            Vtr = Vtb.NewRow()
            ' If GlYear starts with "2018", Mid gives "2018" and Val gives 2018, so place and date
            ' are written. From 2019 on they are left unset.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                Vtr("Place") = "" & Vrs.Fields("ver_place").Value & ""
                Vtr("Date") = MdaDate("" & Vrs.Fields("ver_date").Value & "")
            End If
            ' The Declaration row gets the same Verification_Id value further down, which ties the
            ' two rows together.
            Vtr("Verification_Id") = Val("13")
            Vtr("ZALVERIX5_Id") = Val("1")
            Vtb.Rows.Add(Vtr)

            Vtr1 = Vtb1.NewRow

            Vtr1("AssesseeVerName") = "" & Vrs.Fields("ver_name").Value & ""
            Vtr1("FatherName") = Left("" & Vrs.Fields("ver_fname").Value & "", 25)

            ' PAN is written only from 2009 and only when it is not blank. It is cut to 25
            ' characters.
            If Val(Mid(GlYear, 1, 4)) >= 2009 And Trim("" & Vrs.Fields("ver_pan").Value & "") <> "" Then
                Vtr1("AssesseeVerPan") = Left("" & Vrs.Fields("ver_pan").Value & "", 25)
            End If

            ' A blank capacity defaults to PARTNER. From 2019 that value reaches Case Else and
            ' becomes PA.
            If Left("" & Vrs.Fields("ver_capa").Value & "", 25) <> "" Then
                Vtr1("Capacity") = Left("" & Vrs.Fields("ver_capa").Value & "", 25)
            Else
                Vtr1("Capacity") = "PARTNER"
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                ' Matching ignores case but needs the full text. Any capacity not listed, PARTNER
                ' included, is coded PA.
                Select Case UCase(Vtr1("Capacity"))
                    Case UCase("Authorised Signatory")
                        Vtr1("Capacity") = "AS"
                    Case UCase("Representative assessee")
                        Vtr1("Capacity") = "RA"
                    Case UCase("Executor")
                        Vtr1("Capacity") = "EX"
                    Case UCase("Liquidator")
                        Vtr1("Capacity") = "LQ"
                    Case UCase("Principal Officer")
                        Vtr1("Capacity") = "PO"
                    Case UCase("Designated partner")
                        Vtr1("Capacity") = "DP"
                    Case UCase("Managing Partner")
                        Vtr1("Capacity") = "MP"

                    Case "MEMBER"
                        Vtr1("Capacity") = "ME"

                    Case "TRUSTEE"
                        Vtr1("Capacity") = "TR"

                    Case Else
                        Vtr1("Capacity") = "PA"

                End Select
            End If

            Vtr1("Verification_Id") = Val("13")

            Vtb1.Rows.Add(Vtr1)

        End If
        Vrs.Close()

        Vrs = Nothing

    End Sub

    Public Sub TRP_Details(ByRef das As DataSet)

    End Sub

    Public Sub ScheduleBA_Details(ByRef das As DataSet)

        Dim Vtb1 As DataTable
        Dim Vtr1 As DataRow
        Dim Vrs As Recordset
        Dim Vrs1 As Recordset
        Dim Vtb As DataTable
        Dim Vtr As DataRow
        Dim Vcmd As Command
        Dim Vcmd1 As Command

        ' From 2015 on this routine writes nothing.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then Exit Sub

        Vtb = New DataTable
        Vtb = das.Tables("ScheduleBA")

        Vtb1 = New DataTable
        Vtb1 = das.Tables("DepositToBankAccount")

        Vrs = New Recordset
        Vrs.CursorLocation = CursorLocationEnum.adUseClient

        Vrs1 = New Recordset
        Vrs1.CursorLocation = CursorLocationEnum.adUseClient

        Vcmd = New Command
        Vcmd.ActiveConnection = con
        Vcmd.CommandText = "select * from zalverix_1 where code = ?"
        Vcmd.Parameters.Append(Vcmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        Vrs.Open(Vcmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Vrs.RecordCount > 0 Then

            ' The ScheduleBA parent row is built only before 2014. From 2014 only the deposit row
            ' is added.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                Vtr = Vtb.NewRow()
                Vtr("BankAccountNumber") = "" & Vrs.Fields("bank_acc_no").Value & ""
                ' A ch_direct of 2 gives Y. Any other value gives N, including a blank, which Val
                ' reads as 0.
                Vtr("EcsRequired") = IIf(Val("" & Vrs.Fields("ch_direct").Value & "") = 2, "Y", "N")

                'Check Assets Outside India Or Have Signing Authority
                Vcmd1 = New Command
                Vcmd1.ActiveConnection = con
                ' Any ret_taxes row for this code with a d_type from FA1 to FA8 counts. Top 1
                ' stops the query at the first one found.
                Vcmd1.CommandText = "select top 1 * from ret_taxes where code = ? and (d_type = 'FA1' or d_type = 'FA2' or d_type = 'FA3' or d_type = 'FA4' or d_type = 'FA5' or d_type = 'FA6' or d_type = 'FA7' or d_type = 'FA8')"
                Vcmd1.Parameters.Append(Vcmd1.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
                Vrs1.Open(Vcmd1, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Vrs1.RecordCount > 0 Then
                    ' Before 2012 the flag stays unset whatever the query finds.
                    If Val(Mid(GlYear, 1, 4)) >= 2012 Then Vtr("AssetOutsideIndiaFlg") = "YES"
                Else
                    If Val(Mid(GlYear, 1, 4)) >= 2012 Then Vtr("AssetOutsideIndiaFlg") = "NO"
                End If
                Vrs1.Close()

                Vtr("ScheduleBA_Id") = Val("14")
                Vtr("ZALVERIX5_Id") = Val("1")

                Vtb.Rows.Add(Vtr)
            End If

            Vtr1 = Vtb1.NewRow

            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                ' The same bank_micr field feeds IFSCCode from 2013 and MICRCode before that.
                Vtr1("IFSCCode") = "" & Vrs.Fields("bank_micr").Value & ""
            Else
                Vtr1("MICRCode") = "" & Vrs.Fields("bank_micr").Value & ""
            End If
            ' A bank_acc_type of 1 gives SAV. Any other value gives CUR.
            Vtr1("BankAccountType") = IIf(Val("" & Vrs.Fields("bank_acc_type").Value & "") = 1, "SAV", "CUR")

            ' This repeats the year test above, so the link Id is set only when a ScheduleBA row
            ' was added.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                Vtr1("ScheduleBA_Id") = Val("14")
            End If

            Vtb1.Rows.Add(Vtr1)

        End If
        Vrs.Close()

        Vrs = Nothing

    End Sub

End Class
