' Reads the assessee's ret_1 record for the current Glcode through ADODB and copies it into tables
' that already exist in the caller's DataSet. It adds one row each to PersonalInfo, AssesseeName,
' Address and FilingStatus, and may add a Phone row and an AssesseeRep row. The year in the first
' four characters of GlYear decides which columns are filled and how stored codes are translated.
' A second recordset, rs2, is reused for lookups in the efile table (country, DATE21), and rs3 is
' used for the NewRetSec lookup. The method also assigns MainFlag, TempDOB, GLSTatus, GLStatus1,
' GLName and TempRetFileSec, none of which are declared in it.
Imports ADODB
Partial Public Class clsMain

    ''' <summary>
    ''' Does nothing when no ret_1 row matches Glcode, and only the first matching row is read. das
    ''' must already hold the six named tables with the columns written below.
    ''' </summary>
    Sub PartA_GEN1_Details(ByRef das As DataSet)


        ' Each New DataTable is replaced at once by the table from das, so every row added here
        ' lands in the caller's DataSet.
        Dim dt1 As New DataTable
        Dim newRow1 As DataRow
        dt1 = das.Tables("PersonalInfo")

        Dim dt2 As New DataTable
        Dim newRow2 As DataRow
        dt2 = das.Tables("AssesseeName")

        Dim dt3 As New DataTable
        Dim newRow3 As DataRow
        dt3 = das.Tables("Address")

        Dim dt4 As New DataTable
        Dim newRow4 As DataRow
        dt4 = das.Tables("Phone")

        Dim dt5 As New DataTable
        Dim newRow5 As DataRow
        dt5 = das.Tables("FilingStatus")

        Dim dt6 As New DataTable
        Dim newRow6 As DataRow
        dt6 = das.Tables("AssesseeRep")

        Dim rs1 As New Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        ' Quotes in Glcode are doubled so the value stays one SQL literal. The client-side cursor
        ' is what makes RecordCount usable for the checks that follow.
        rs1.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim rs2 As New Recordset
        rs2.CursorLocation = CursorLocationEnum.adUseClient

        If rs1.RecordCount > 0 Then
            MainFlag = True
            rs1.MoveFirst()
            newRow1 = dt1.NewRow
            newRow1("PAN") = rs1.Fields("pan").Value
            newRow1("DOB") = MdaDate(rs1.Fields("dob").Value & "")
            TempDOB = rs1.Fields("dob").Value & ""
            ' The year is Val of GlYear's first four characters, so "2016-17" gives 2016 and
            ' leaves this default unset for 2015 to 2018.
            If Val(Mid(GlYear, 1, 4)) < 2015 Or Val(Mid(GlYear, 1, 4)) >= 2019 Then
                newRow1("EmployerCategory") = "NA"
            End If
            ' The individual check compares against "01", while the firm check below compares
            ' against "1". Any other status becomes H.
            If rs1.Fields("status").Value & "" = "01" Then
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    newRow1("Gender") = IIf(Val(rs1.Fields("gender").Value) = 1, "M", "F")
                End If
                newRow1("Status") = "I"
                If Val(Mid(GlYear, 1, 4)) < 2015 Or Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    rs2.Open("select emp_cate from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rs2.RecordCount > 0 Then
                        rs2.MoveFirst()
                        ' The mapping depends on the year. From 2020, codes 1 to 5 give CGOV,
                        ' SGOV, PSU, PE and OTH, and anything else gives NA. For 2019 and years
                        ' before 2015, 1 gives GOV, 2 gives PSU, 3 gives OTH and 4 gives PE, and
                        ' other codes keep the NA set earlier. For example, GlYear "2019-20" with
                        ' emp_cate "3" gives OTH.
                        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                            If rs2.Fields("emp_cate").Value & "" = "1" Then
                                newRow1("EmployerCategory") = "CGOV"
                            ElseIf rs2.Fields("emp_cate").Value & "" = "2" Then
                                newRow1("EmployerCategory") = "SGOV"
                            ElseIf rs2.Fields("emp_cate").Value & "" = "3" Then
                                newRow1("EmployerCategory") = "PSU"
                            ElseIf rs2.Fields("emp_cate").Value & "" = "4" Then
                                newRow1("EmployerCategory") = "PE"
                            ElseIf rs2.Fields("emp_cate").Value & "" = "5" Then
                                newRow1("EmployerCategory") = "OTH"
                            Else
                                newRow1("EmployerCategory") = "NA"
                            End If
                        Else
                            If rs2.Fields("emp_cate").Value & "" = "1" Then
                                newRow1("EmployerCategory") = "GOV"
                            ElseIf rs2.Fields("emp_cate").Value & "" = "3" Then
                                newRow1("EmployerCategory") = "OTH"
                            ElseIf rs2.Fields("emp_cate").Value & "" = "2" Then
                                newRow1("EmployerCategory") = "PSU"
                            ElseIf rs2.Fields("emp_cate").Value & "" = "4" Then
                                newRow1("EmployerCategory") = "PE"
                            End If
                        End If
                        ' rs2 is closed only when the query returned rows. The open-state check
                        ' before the country lookup closes it in the other case.
                        rs2.Close()
                    End If
                End If
            Else
                ' Non-individuals get gender X for years before 2018.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    newRow1("Gender") = "X"
                End If
                If rs1.Fields("status").Value & "" = "1" Then
                    newRow1("Status") = "F"
                    GLSTatus = "F"
                Else
                    newRow1("Status") = "H"
                End If
                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    newRow1("EmployerCategory") = "NA"
                End If
            End If
            ' Fixed ids link the rows: AssesseeName and Address point to PersonalInfo 3, Phone
            ' points to Address 4, and PersonalInfo and FilingStatus point to ZALVERIX4S 1.
            newRow1("PersonalInfo_Id") = Val("3")
            newRow1("ZALVERIX4S_Id") = Val("1")
            dt1.Rows.Add(newRow1)
            newRow2 = dt2.NewRow
            GLStatus1 = rs1.Fields("status").Value & ""
            If rs1.Fields("status").Value & "" = "01" Then
                newRow2("FirstName") = rs1.Fields("f_name1").Value
                newRow2("MiddleName") = rs1.Fields("f_name2").Value
                newRow2("SurNameOrOrgName") = rs1.Fields("f_name3").Value
                ' The nested Trims collapse a missing middle name. For example, "A", "" and "B"
                ' give "A " trimmed to "A", then "A B".
                GLName = Trim(Trim(Trim(rs1.Fields("f_name1").Value & "") & " " & rs1.Fields("f_name2").Value & "") & " " & rs1.Fields("f_name3").Value & "")
            Else
                newRow2("SurNameOrOrgName") = rs1.Fields("ass_name").Value
                GLName = rs1.Fields("ass_name").Value & ""
            End If
            newRow2("PersonalInfo_Id") = Val("3")
            dt2.Rows.Add(newRow2)
            newRow3 = dt3.NewRow
            newRow3("ResidenceNo") = rs1.Fields("add1").Value
            newRow3("ResidenceName") = rs1.Fields("add2").Value
            newRow3("RoadOrStreet") = rs1.Fields("add3").Value
            newRow3("LocalityOrArea") = rs1.Fields("add4").Value
            newRow3("CityOrTownOrDistrict") = rs1.Fields("add5").Value
            ' GetStateCode is called twice, and a numeric value of zero stops the whole program
            ' through End. The PersonalInfo and AssesseeName rows already added stay in das.
            If Val(GetStateCode(rs1.Fields("add6").Value & "")) <> 0 Then
                newRow3("StateCode") = GetStateCode(rs1.Fields("add6").Value)
            Else
                MsgBox("Please fill the State of Assessee Address correctly...", MsgBoxStyle.Information, "XML Generator Error")
                End
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                If rs2.State = ObjectStateEnum.adStateOpen Then rs2.Close()
                ' From 2013, the country code comes from the efile row of type COUN. The column
                ' stays unset when no such row exists.
                rs2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='COUN'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs2.RecordCount > 0 Then
                    newRow3("CountryCode") = rs2.Fields("txt3").Value
                End If
                rs2.Close()
            End If

            ' Val stores a non-numeric pincode as 0.
            newRow3("PinCode") = Val(rs1.Fields("pincode").Value)
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                newRow3("CountryCodeMobile") = "91"
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2011 Then
                newRow3("MobileNo") = rs1.Fields("Mobile").Value
            End If
            newRow3("EmailAddress") = rs1.Fields("email").Value
            newRow3("Address_Id") = Val("4")
            newRow3("PersonalInfo_Id") = Val("3")
            dt3.Rows.Add(newRow3)

            ' The Phone row is added only when the STD code or the phone number is non-empty.
            If Len(rs1.Fields("tel_std").Value & "") > 0 Or Len(rs1.Fields("tel_no").Value & "") > 0 Then
                newRow4 = dt4.NewRow
                newRow4("STDcode") = rs1.Fields("tel_std").Value & ""
                newRow4("PhoneNo") = rs1.Fields("tel_no").Value & ""
                newRow4("Address_Id") = Val("4")
                dt4.Rows.Add(newRow4)
            End If
            newRow5 = dt5.NewRow
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                newRow5("DesigOfficerWardorCircle") = rs1.Fields("ward").Value
            End If
            ' Before 2011, r_sec is used as stored. Afterwards only original returns (ori_rev "1")
            ' use r_sec, and other returns get "17" from 2012 or "16" for 2011.
            If Val(Mid(GlYear, 1, 4)) < 2011 Then
                newRow5("ReturnFileSec") = rs1.Fields("r_sec").Value
            Else
                If rs1.Fields("ori_rev").Value = "1" Then
                    newRow5("ReturnFileSec") = rs1.Fields("r_sec").Value
                Else
                    If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                        newRow5("ReturnFileSec") = "17"
                    Else
                        newRow5("ReturnFileSec") = "16"
                    End If
                End If
            End If
            ' TempRetFileSec keeps the raw r_sec, even when a different section was written above.
            TempRetFileSec = rs1.Fields("r_sec").Value
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                newRow5("ReturnType") = IIf(rs1.Fields("ori_rev").Value = "1", "O", "R")
            End If
            ' For section 21, the receipt number and original filing date come from the efile
            ' DATE21 row.
            If TempRetFileSec = "21" Then
                rs2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE21'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs2.RecordCount > 0 Then
                    newRow5("ReceiptNo") = rs2.Fields("txt1").Value & ""
                    newRow5("OrigRetFiledDate") = MdaDate(rs2.Fields("date3").Value & "")
                End If
                rs2.Close()
            End If
            ' For 2018 only, ReturnType is overwritten with NewRetSec's txt1. A value of T also
            ' copies the receipt and date of the return being revised.
            If Val(Mid(GlYear, 1, 4)) = 2018 Then
                Dim rs3 As New Recordset
                rs3.CursorLocation = CursorLocationEnum.adUseClient
                rs3.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='NewRetSec'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs3.RecordCount > 0 Then
                    newRow5("ReturnType") = rs3.Fields("txt1").Value & ""
                    If rs3.Fields("txt1").Value & "" = "T" Then
                        newRow5("ReceiptNo") = rs1.Fields("rev_rect").Value
                        newRow5("OrigRetFiledDate") = MdaDate(rs1.Fields("rev_date").Value & "")
                    End If
                End If
                rs3.Close()
            End If
            ' This step runs after the efile lookups, so for any return that is not original,
            ' rev_rect and rev_date replace receipt values set from DATE21 or NewRetSec.
            If rs1.Fields("ori_rev").Value <> "1" Then
                newRow5("ReceiptNo") = rs1.Fields("rev_rect").Value
                newRow5("OrigRetFiledDate") = MdaDate(rs1.Fields("rev_date").Value & "")
            End If
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                If rs1.Fields("Q_ResidenT").Value = "1" Then
                    newRow5("ResidentialStatus") = "RES"
                ElseIf rs1.Fields("Q_ResidenT").Value = "2" Then
                    newRow5("ResidentialStatus") = "NRI"
                ElseIf rs1.Fields("Q_ResidenT").Value = "3" Then
                    newRow5("ResidentialStatus") = "NOR"
                End If
            End If
            ' From 2019, the representative flag is filled, while residential status, ward and
            ' return type are left unset.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                newRow5("AsseseeRepFlg") = IIf(rs1.Fields("q_rep").Value = "1", "Y", "N")
            End If
            newRow5("ZALVERIX4S_Id") = Val("1")
            dt5.Rows.Add(newRow5)
            ' The AssesseeRep row exists only from 2019 when q_rep is "1". RepName is taken from
            ' q_rep_capa, and the capacity is always O.
            If rs1.Fields("q_rep").Value = "1" And Val(Mid(GlYear, 1, 4)) >= 2019 Then
                newRow6 = dt6.NewRow
                newRow6("RepName") = rs1.Fields("q_rep_capa").Value
                newRow6("RepCapacity") = "O"
                newRow6("RepAddress") = rs1.Fields("q_rep_add1").Value
                newRow6("RepPAN") = rs1.Fields("q_rep_pan").Value
                newRow6("FilingStatus_Id") = Val("0")
                dt6.Rows.Add(newRow6)
            End If
        End If
        ' rs1 is closed on every path, including when no row matched. rs2 is closed only inside
        ' its own branches.
        rs1.Close()
        rs1 = Nothing
    End Sub


End Class
