' Builds the general-information section of a return inside a DataSet from the ret_1 record for
' the current Glcode, plus extra efile rows looked up by their type column. One PartA_GEN1 row is
' always added; only when ret_1 has a matching row are child rows added to OrgFirmInfo,
' AssesseeName, Address, Phone, FilingStatus, ReturnFileSec and DesigTaxOfficeInfo. Many fields
' are written or skipped depending on the year taken from GlYear. Child rows point to their parent
' through fixed ids instead of generated ones, so a second call on the same DataSet adds rows with
' the same ids. MainFlag, TempDOB, GLStatus, GLRetType and TempRetSec are also set along the way.
Imports ZALVERIX_7.mdMain
Imports System.Security.Cryptography

Partial Public Class clsMain

    ''' <summary>
    ''' The caller must pass a DataSet that already holds tables with these names and columns; a
    ''' missing table name returns Nothing and the first NewRow call on it throws.
    ''' </summary>
    Public Sub PartA_GEN1_Details(ByRef das As DataSet)
        Dim tbl1 As New DataTable
        tbl1 = das.Tables("PartA_GEN1")
        Dim rowPartA_GEN1 As DataRow
        Dim OrgFirmInfo As New DataTable
        OrgFirmInfo = das.Tables("OrgFirmInfo")
        Dim AssesseeName As New DataTable
        AssesseeName = das.Tables("AssesseeName")
        Dim Address As New DataTable
        Address = das.Tables("Address")
        Dim Phone As New DataTable
        Phone = das.Tables("Phone")
        Dim FilingStatus As New DataTable
        FilingStatus = das.Tables("FilingStatus")
        Dim ReturnFileSec As New DataTable
        ReturnFileSec = das.Tables("ReturnFileSec")

        Dim DesigTaxOfficeInfo As New DataTable
        DesigTaxOfficeInfo = das.Tables("DesigTaxOfficeInfo")
        Dim AssesseeRep As New DataTable
        AssesseeRep = das.Tables("AssesseeRep")

        Dim rowOrgFirmInfo As DataRow
        Dim rowAssesseeName As DataRow
        Dim rowAddress As DataRow
        Dim rowPhone As DataRow
        Dim rowFilingStatus As DataRow
        Dim rowReturnFileSec As DataRow
        Dim rowDesigTaxOfficeInfo As DataRow
        Dim rowAssesseeRep As DataRow

        rowPartA_GEN1 = tbl1.NewRow
        ' Fixed ids: PartA_GEN1 is 2, OrgFirmInfo 3, Address 4 and FilingStatus 5. Each child row
        ' stores its parent's id in the matching column.
        rowPartA_GEN1.Item("PartA_GEN1_Id") = Val("2")
        rowPartA_GEN1.Item("ZALVERIX7_Id") = Val("1")
        ' The year test used throughout is Val of the first four characters of GlYear, so
        ' "2019-20" gives 2019 and sets this flag. A blank or non-numeric year gives 0 and fails
        ' every >= test.
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            rowPartA_GEN1.Item("ProjectOrInstDtlsFlg") = ("Y")
        End If
        tbl1.Rows.Add(rowPartA_GEN1)
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and its single quotes are doubled so it fits inside the SQL string
        ' literal. The same pattern is repeated in every efile query below.
        rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Try
        ' With no ret_1 row, only the PartA_GEN1 row exists and none of the shared values set
        ' below change.
        If rs.RecordCount > 0 Then
            MainFlag = True
            rs.MoveFirst()
            rowOrgFirmInfo = OrgFirmInfo.NewRow
            rowOrgFirmInfo.Item("PAN") = rs.Fields("pan").Value & ""
            rowOrgFirmInfo.Item("DateOFFormOrIncorp") = MdaDate(rs.Fields("dob").Value & "")
            TempDOB = rs.Fields("dob").Value & ""
            ' The raw status is stored first. From 2016, codes 1 to 10 are remapped and any other
            ' code keeps the raw number. For example, status 4 becomes "7" with SubStatus "7ii".
            rowOrgFirmInfo.Item("StatusOrCompanyType") = Val(rs.Fields("status").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                Select Case Val(rs.Fields("status").Value & "")
                    Case 1
                        rowOrgFirmInfo.Item("StatusOrCompanyType") = "1"
                    Case 2
                        rowOrgFirmInfo.Item("StatusOrCompanyType") = "2"
                    Case 3
                        rowOrgFirmInfo.Item("StatusOrCompanyType") = "7"
                        rowOrgFirmInfo.Item("SubStatus") = "7i"
                    Case 4
                        rowOrgFirmInfo.Item("StatusOrCompanyType") = "7"
                        rowOrgFirmInfo.Item("SubStatus") = "7ii"
                    Case 5
                        rowOrgFirmInfo.Item("StatusOrCompanyType") = "3"
                    Case 6
                        rowOrgFirmInfo.Item("StatusOrCompanyType") = "5"
                        rowOrgFirmInfo.Item("SubStatus") = "5vi"
                    Case 7
                        rowOrgFirmInfo.Item("StatusOrCompanyType") = "5"
                        rowOrgFirmInfo.Item("SubStatus") = "5v"
                    Case 8
                        rowOrgFirmInfo.Item("StatusOrCompanyType") = "5"
                        rowOrgFirmInfo.Item("SubStatus") = "5vii"
                    Case 9
                        rowOrgFirmInfo.Item("StatusOrCompanyType") = "4"
                    Case 10
                        rowOrgFirmInfo.Item("StatusOrCompanyType") = "6"
                End Select
            End If
            ' GLStatus keeps the raw ret_1 code, not the remapped value.
            GLStatus = Val(rs.Fields("status").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                rowOrgFirmInfo.Item("DomesticCompFlg") = IIf(Val(rs.Fields("ASS_Status").Value & "") = 1, "Y", "N")
            End If
            rowOrgFirmInfo.Item("OrgFirmInfo_Id") = Val("3")
            rowOrgFirmInfo.Item("PartA_GEN1_Id") = Val("2")

            OrgFirmInfo.Rows.Add(rowOrgFirmInfo)

            rowAssesseeName = AssesseeName.NewRow
            rowAssesseeName.Item("SurNameOrOrgName") = rs.Fields("ass_name").Value & ""
            If Trim(rs.Fields("old_ass_name").Value & "") <> "" Then
                rowAssesseeName.Item("OrgOldName") = Trim(rs.Fields("old_ass_name").Value & "")
            End If

            rowAssesseeName.Item("OrgFirmInfo_Id") = Val("3")

            AssesseeName.Rows.Add(rowAssesseeName)

            rowAddress = Address.NewRow
            rowAddress.Item("ResidenceNo") = rs.Fields("add1").Value & ""
            rowAddress.Item("ResidenceName") = rs.Fields("add2").Value & ""
            rowAddress.Item("RoadOrStreet") = rs.Fields("add3").Value & ""
            rowAddress.Item("LocalityOrArea") = rs.Fields("add4").Value & ""
            rowAddress.Item("CityOrTownOrDistrict") = rs.Fields("add5").Value & ""
            rowAddress.Item("StateCode") = GetStateCode(rs.Fields("add6").Value & "")
            ' rs1 is reused for every efile lookup, so each block closes it before the next Open.
            ' This guard covers the first use.
            If rs1.State = ADODB.ObjectStateEnum.adStateOpen Then rs1.Close()
            If Val(Mid(GlYear, 1, 4)) < 2016 Then
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='COUN'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    rowAddress.Item("CountryCode") = rs1.Fields("txt3").Value
                End If
                rs1.Close()
            End If
            rowAddress.Item("PinCode") = Val(rs.Fields("pincode").Value & "")
            rowAddress.Item("MobileNo") = rs.Fields("mobile").Value
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                rowAddress.Item("CountryCodeMobile") = "91"
            End If
            rowAddress.Item("EmailAddress") = rs.Fields("email").Value & ""
            rowAddress.Item("Address_Id") = Val("4")
            rowAddress.Item("OrgFirmInfo_Id") = Val("3")
            Address.Rows.Add(rowAddress)

            ' A Phone row is added if either part is non-empty. A blank STD code with number "123"
            ' still adds a row with an empty STDcode.
            If Len(rs.Fields("tel_std").Value & "") > 0 Or Len(rs.Fields("tel_no").Value & "") > 0 Then
                rowPhone = Phone.NewRow
                rowPhone.Item("STDcode") = rs.Fields("tel_std").Value & ""
                rowPhone.Item("PhoneNo") = rs.Fields("tel_no").Value & ""
                rowPhone.Item("Address_Id") = Val("4")
                Phone.Rows.Add(rowPhone)
            End If

            rowFilingStatus = FilingStatus.NewRow
            ' GLRetType defaults from ori_rev: "1" gives "O" and anything else gives "R". From
            ' 2018, a NewRetSec row's txt1 replaces it.
            GLRetType = IIf(rs.Fields("ori_rev").Value = "1", "O", "R")
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                rowFilingStatus.Item("ReturnType") = IIf(rs.Fields("ori_rev").Value = "1", "O", "R")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then

                Dim rs2 As New ADODB.Recordset
                rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                rs2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='NewRetSec'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                Try
                If rs2.RecordCount > 0 Then
                    ' For 2018, the NewRetSec value overwrites the ReturnType set just above. From
                    ' 2019, ReturnType is never written and only GLRetType receives txt1.
                    If Val(Mid(GlYear, 1, 4)) < 2019 Then
                        rowFilingStatus.Item("ReturnType") = rs2.Fields("txt1").Value & ""
                    End If
                    GLRetType = rs2.Fields("txt1").Value & ""
                End If
                Finally
                    ' rs2 is closed in its own Finally because the outer Finally only handles rs
                    ' and rs1.
                    rs2.Close()
                End Try
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='I7_E_SEC'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    rowFilingStatus.Item("SecExemptionClaimed") = rs1.Fields("txt1").Value & ""
                End If
                rs1.Close()
            End If
            ' Any ori_rev other than "1" is treated as revised, and then the receipt number and
            ' date come from ret_1.
            If rs.Fields("ori_rev").Value <> "1" Then
                rowFilingStatus.Item("ReceiptNo") = rs.Fields("rev_rect").Value
                rowFilingStatus.Item("OrigRetFiledDate") = MdaDate(rs.Fields("rev_date").Value & "")
            End If
            ' A Q_ResidenT value other than "1", "2" or "3" leaves ResidentialStatus unset.
            If rs.Fields("Q_ResidenT").Value = "1" Then
                rowFilingStatus.Item("ResidentialStatus") = "RES"
            ElseIf rs.Fields("Q_ResidenT").Value = "2" Then
                rowFilingStatus.Item("ResidentialStatus") = "NRI"
            ElseIf rs.Fields("Q_ResidenT").Value = "3" Then
                rowFilingStatus.Item("ResidentialStatus") = "NOR"
            End If
            If Val(Mid(GlYear, 1, 4)) < 2016 Then
                If rs.Fields("Q_Resi_pe").Value = "1" Then
                    rowFilingStatus.Item("NRI_PE") = "Y"
                Else
                    rowFilingStatus.Item("NRI_PE") = "N"
                End If
            End If
            ' The existence of any REB91 row alone decides the flag.
            rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'REB91'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rowFilingStatus.Item("ClaimUS9090A91Flg") = "YES"
            Else
                rowFilingStatus.Item("ClaimUS9090A91Flg") = "NO"
            End If
            rs1.Close()
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            End If
            rowFilingStatus.Item("FilingStatus_Id") = Val("5")
            rowFilingStatus.Item("PartA_GEN1_Id") = Val("2")
            ' Only years 2014 to 2018 take this block. A missing TAXS row gives taxstatus "NT".
            If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2019 Then
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    rowFilingStatus.Item("NotifiedUs94AFlg") = "N"
                End If
                rowFilingStatus.Item("AsseseeRepFlg") = "N"
                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='TAXS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    rowFilingStatus.Item("taxstatus") = rs1.Fields("txt1").Value & ""
                Else
                    rowFilingStatus.Item("taxstatus") = "NT"
                End If
                rs1.Close()
            End If
            ' From 2019, these two flags are always "N" and are not read from any table.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                rowFilingStatus.Item("PartnerInFirmFlg") = "N"
                rowFilingStatus.Item("HeldUnlistedEqShrPrYrFlg") = "N"
            End If
            rowReturnFileSec = ReturnFileSec.NewRow
            ' Original returns copy r_sec into IncomeTaxSec, while any other ori_rev gets the
            ' fixed "17". TempRetSec keeps the raw r_sec either way.
            If rs.Fields("ori_rev").Value = "1" Then
                rowReturnFileSec.Item("IncomeTaxSec") = rs.Fields("r_sec").Value & ""
            Else
                rowReturnFileSec.Item("IncomeTaxSec") = "17"
            End If
            TempRetSec = rs.Fields("r_sec").Value & ""
            ' Notice details are read only when r_sec is exactly "14". The unique number is also
            ' limited to 2019 and later and to a non-blank txt2, and a blank date1 leaves the
            ' notice date unset.
            If rs.Fields("r_sec").Value & "" = "14" Then
                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    If Val(Mid(GlYear, 1, 4)) >= 2019 And (rs1.Fields("txt2").Value & "") <> "" Then
                        rowFilingStatus.Item("UniqueNumNoticeUs") = rs1.Fields("txt2").Value & ""
                    End If
                    If rs1.Fields("date1").Value & "" <> "" Then
                        rowFilingStatus.Item("NoticeDateUnderSec") = MdaDate(rs1.Fields("date1").Value & "")
                    End If
                End If
                rs1.Close()
            End If
        ' The FilingStatus row is complete at this point. The ReturnFileSec row, created earlier,
        ' is still filled after it.
        FilingStatus.Rows.Add(rowFilingStatus)

        rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='D_SECN'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            ' Only these four exact spellings are rewritten, so "139 (4A)" becomes "139-4A". Any
            ' other text is stored as it is. With no D_SECN row, ReturnFurnishedSec stays unset.
            Select Case (rs1.Fields("txt1").Value)
                Case "139 (4A)"
                    rowReturnFileSec.Item("ReturnFurnishedSec") = "139-4A"
                Case "139 (4B)"
                    rowReturnFileSec.Item("ReturnFurnishedSec") = "139-4B"
                Case "139 (4C)"
                    rowReturnFileSec.Item("ReturnFurnishedSec") = "139-4C"
                Case "139 (4D)"
                    rowReturnFileSec.Item("ReturnFurnishedSec") = "139-4D"
                Case Else
                    rowReturnFileSec.Item("ReturnFurnishedSec") = rs1.Fields("txt1").Value
            End Select
        End If
        rs1.Close()

        ' ReturnFileSec links to the FilingStatus row through id 5, as DesigTaxOfficeInfo does
        ' below.
        rowReturnFileSec.Item("FilingStatus_Id") = Val("5")
        ReturnFileSec.Rows.Add(rowReturnFileSec)

        ' A designated tax office row is added only before 2019, using the ward field of ret_1.
        If Val(Mid(GlYear, 1, 4)) < 2019 Then
            rowDesigTaxOfficeInfo = DesigTaxOfficeInfo.NewRow
            rowDesigTaxOfficeInfo.Item("DesigOfficerWardorCircle") = rs.Fields("ward").Value & ""
            rowDesigTaxOfficeInfo.Item("FilingStatus_Id") = Val("5")
            DesigTaxOfficeInfo.Rows.Add(rowDesigTaxOfficeInfo)
        End If
        End If

        rs.Close()
        ' rs is set to Nothing after a normal close, which is why the Finally block checks for
        ' Nothing before using it.
        rs = Nothing
        Finally
            ' If an exception stops the method partway, whichever recordset is still open is
            ' closed here, and the exception then continues to the caller.
            If rs IsNot Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            If rs1.State = ADODB.ObjectStateEnum.adStateOpen Then rs1.Close()
        End Try

    End Sub

End Class
