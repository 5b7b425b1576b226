' Builds parts of an XML document by appending lines to the companion file ClientPath & "_Dup".
' Bank account details and Aadhaar or passport identifiers come from ADODB queries on Connection2
' keyed by Glcode, while Schedule HP property blocks are copied from the file at ClientPath with
' some lines moved to new positions. Each writer method opens the _Dup file in append mode and
' closes it before returning, so the output order is simply the order in which callers invoke
' these methods. The year used to choose tags is Val of the first four characters of Glyear.
Imports ADODB
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System
Imports System.Data.SqlClient
Imports System.DBNull
Imports System.IO
Imports SHDocVw.InternetExplorer

Partial Public Class frmZALVERIX3
    Inherits Form

    ''' <summary>
    ''' Writes one BankAccountDtls element covering every NEWBA row for Glcode: rows with descr YES
    ''' come first, then rows with descr NO. If neither query returns a row, nothing at all is
    ''' written, not even the enclosing tags. If Glyear does not start with digits, Val yields 0, so
    ''' every "before 2017" branch is taken.
    ''' </summary>
    Private Sub GenBank_2015()
        ' Counts the accounts written across both queries; it is only output as BankAccounts for
        ' years before 2017.
        Dim TotBank As Integer = 0
        ' Becomes True once the opening BankAccountDtls tag has been written, so the tag is
        ' emitted once across both loops and the closing tag only when it was opened.
        Dim flgb As Boolean = False
        ' Append mode keeps whatever earlier methods already wrote to the _Dup file.
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ts As New StreamWriter(fs)
        Dim TempSTR As String = ""

        Dim gblRecordSet As New ADODB.Recordset
        gblRecordSet.CursorLocation = CLng(CursorLocationEnum.adUseClient)
        ' Single quotes in Glcode are doubled so the code stays inside the SQL string literal. A
        ' client-side static cursor is used so RecordCount holds the real row count for the check
        ' below.
        gblRecordSet.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'YES'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If gblRecordSet.RecordCount > 0 Then
            gblRecordSet.MoveFirst()
            While gblRecordSet.EOF = False
                If flgb = False Then
                    TempSTR = "<BankAccountDtls>"
                    ts.WriteLine(TempSTR)
                    ' And binds tighter than Or, so the flag is written for 2017 and 2018 and for
                    ' 2020 onward. For example, a year of 2019 gets no BankDtlsFlag, and 2016 gets
                    ' none either.
                    If Val(Mid(Glyear, 1, 4)) >= 2017 And Val(Mid(Glyear, 1, 4)) < 2019 Or Val(Mid(Glyear, 1, 4)) >= 2020 Then
                        ts.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                    End If
                End If
                flgb = True
                ' From 2019 on, even the YES (refund) accounts go under AddtnlBankDetails and are
                ' told apart only by UseForRefund true. Earlier years wrap them in PriBankDetails.
                If Val(Mid(Glyear, 1, 4)) < 2019 Then
                    TempSTR = "<PriBankDetails>"
                Else
                    TempSTR = "<AddtnlBankDetails>"
                End If
                ts.WriteLine(TempSTR)

                TempSTR = "<IFSCCode>" & gblRecordSet.Fields("Fig_1").Value & "" & "</IFSCCode>"
                ts.WriteLine(TempSTR)
                ' Escape turns XML special characters such as & and < in the bank name into
                ' entities. The IFSC and account number are written as they are.
                TempSTR = "<BankName>" & System.Security.SecurityElement.Escape(gblRecordSet.Fields("Fig_2").Value & "") & "</BankName>"
                ts.WriteLine(TempSTR)
                ' Only the account number is trimmed; IFSC and bank name are not.
                TempSTR = "<BankAccountNo>" & Trim(gblRecordSet.Fields("Fig_3").Value & "") & "</BankAccountNo>"
                ts.WriteLine(TempSTR)

                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    TempSTR = "<UseForRefund>true</UseForRefund>"
                    ts.WriteLine(TempSTR)
                End If

                ' Cash deposited is reported only for 2017, and only when Fig_5 parses above zero.
                ' A blank or zero Fig_5 omits the tag.
                If Val(Mid(Glyear, 1, 4)) = 2017 And Val(gblRecordSet.Fields("Fig_5").Value & "") > 0 Then
                    TempSTR = "<CashDeposited>" & Val(gblRecordSet.Fields("Fig_5").Value & "") & "</CashDeposited>"
                    ts.WriteLine(TempSTR)
                End If

                If Val(Mid(Glyear, 1, 4)) < 2017 Then
                    ' Only the exact text "Savings" maps to SAV; any other value, including blank
                    ' or "savings" in lower case, becomes CUR.
                    TempSTR = "<BankAccountType>" & IIf(gblRecordSet.Fields("Fig_4").Value & "" = "Savings", "SAV", "CUR") & "</BankAccountType>"
                    ts.WriteLine(TempSTR)
                End If

                If Val(Mid(Glyear, 1, 4)) < 2019 Then
                    TempSTR = "</PriBankDetails>"
                Else
                    TempSTR = "</AddtnlBankDetails>"
                End If
                ts.WriteLine(TempSTR)
                TotBank = TotBank + 1
                gblRecordSet.MoveNext()
            End While
        End If
        gblRecordSet.Close()

        ' The same recordset object is reopened for the non-refund accounts, which is possible
        ' because it was closed just above.
        gblRecordSet.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'NO'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If gblRecordSet.RecordCount > 0 Then
            gblRecordSet.MoveFirst()
            While gblRecordSet.EOF = False
                If flgb = False Then
                    TempSTR = "<BankAccountDtls>"
                    ts.WriteLine(TempSTR)
                    If Val(Mid(Glyear, 1, 4)) >= 2017 And Val(Mid(Glyear, 1, 4)) < 2019 Or Val(Mid(Glyear, 1, 4)) >= 2020 Then
                        ts.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                    End If
                End If
                flgb = True
                ' NO rows are always additional accounts, whatever the year.
                TempSTR = "<AddtnlBankDetails>"
                ts.WriteLine(TempSTR)

                TempSTR = "<IFSCCode>" & gblRecordSet.Fields("Fig_1").Value & "" & "</IFSCCode>"
                ts.WriteLine(TempSTR)
                TempSTR = "<BankName>" & System.Security.SecurityElement.Escape(gblRecordSet.Fields("Fig_2").Value & "") & "</BankName>"
                ts.WriteLine(TempSTR)
                TempSTR = "<BankAccountNo>" & Trim(gblRecordSet.Fields("Fig_3").Value & "") & "</BankAccountNo>"
                ts.WriteLine(TempSTR)

                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    ' From 2019 on, these accounts are marked as not used for refunds.
                    TempSTR = "<UseForRefund>false</UseForRefund>"
                    ts.WriteLine(TempSTR)
                End If

                If Val(Mid(Glyear, 1, 4)) = 2017 And Val(gblRecordSet.Fields("Fig_5").Value & "") > 0 Then
                    TempSTR = "<CashDeposited>" & Val(gblRecordSet.Fields("Fig_5").Value & "") & "</CashDeposited>"
                    ts.WriteLine(TempSTR)
                End If

                If Val(Mid(Glyear, 1, 4)) < 2017 Then
                    TempSTR = "<BankAccountType>" & IIf(gblRecordSet.Fields("Fig_4").Value & "" = "Savings", "SAV", "CUR") & "</BankAccountType>"
                    ts.WriteLine(TempSTR)
                End If

                TempSTR = "</AddtnlBankDetails>"
                ts.WriteLine(TempSTR)
                TotBank = TotBank + 1
                gblRecordSet.MoveNext()
            End While
        End If
        gblRecordSet.Close()


        If flgb = True Then
            ' For years before 2017 the account count goes just before the closing tag. With two
            ' YES rows and one NO row, it reads BankAccounts 3.
            If Val(Mid(Glyear, 1, 4)) < 2017 Then
                TempSTR = "<BankAccounts>" & TotBank & "</BankAccounts>"
                ts.WriteLine(TempSTR)
            End If
            TempSTR = "</BankAccountDtls>"
            ts.WriteLine(TempSTR)
        End If
        ' Closing the writer flushes it and releases the _Dup file for the next method that
        ' appends to it.
        ts.Close()
    End Sub

    ''' <summary>
    ''' Writes the Aadhaar identifier, and for years before 2017 also an Aadhaar flag and passport
    ''' number, all taken from the first ret_1 row for Glcode.
    ''' </summary>
    Private Sub GenAADHAR()
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ts As New StreamWriter(fs)
        Dim TempSTR As String = ""

        Dim gblRecordSet As New ADODB.Recordset
        gblRecordSet.CursorLocation = CLng(CursorLocationEnum.adUseClient)
        Dim flgb As Boolean = False
        ' Only the first row returned is ever read; MoveFirst is used both times below.
        gblRecordSet.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If gblRecordSet.RecordCount > 0 Then
            gblRecordSet.MoveFirst()
            ' A blank or null old_ward means no Aadhaar value, leaving flgb False.
            If gblRecordSet.Fields("old_ward").Value & "" <> "" Then
                If Val(Mid(Glyear, 1, 4)) < 2017 Then
                    TempSTR = "<AadhaarCardFlg>Y</AadhaarCardFlg>"
                    ts.WriteLine(TempSTR)
                End If
                ' Values longer than 20 characters count as an enrolment id only from 2017 on. For
                ' example, a 28-character value is written as AadhaarEnrolmentId in 2018, but as
                ' AadhaarCardNo in 2016. A 12-character value is always written as AadhaarCardNo.
                If Len(gblRecordSet.Fields("old_ward").Value & "") > 20 And Val(Mid(Glyear, 1, 4)) >= 2017 Then
                    TempSTR = "<AadhaarEnrolmentId>" & gblRecordSet.Fields("old_ward").Value & "</AadhaarEnrolmentId>"
                Else
                    TempSTR = "<AadhaarCardNo>" & gblRecordSet.Fields("old_ward").Value & "</AadhaarCardNo>"
                End If
                ts.WriteLine(TempSTR)
                flgb = True
            End If
        End If
        ' Before 2017 the flag is written as N when there is no row or old_ward is blank, so the
        ' flag is always present for those years.
        If flgb = False And Val(Mid(Glyear, 1, 4)) < 2017 Then
            TempSTR = "<AadhaarCardFlg>N</AadhaarCardFlg>"
            ts.WriteLine(TempSTR)
        End If
        ' The recordset is still open here, so it is rewound to read the passport field. For 2017
        ' onward, passport is never written.
        If gblRecordSet.RecordCount > 0 And Val(Mid(Glyear, 1, 4)) < 2017 Then
            gblRecordSet.MoveFirst()
            If gblRecordSet.Fields("old_ass_name").Value & "" <> "" Then
                TempSTR = "<PassportNo>" & gblRecordSet.Fields("old_ass_name").Value & "</PassportNo>"
                ts.WriteLine(TempSTR)
                flgb = True
            End If
        End If

        gblRecordSet.Close()
        ts.Close()
    End Sub

    ''' <summary>
    ''' Appends one line to the _Dup file, opening and closing the file on every call so that it can
    ''' be mixed with the other appending methods.
    ''' </summary>
    Private Sub ADDSTR(ByVal TempSTR As String)
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ts As New StreamWriter(fs)
        Dim t2str As String = ""
        ts.WriteLine(TempSTR)
        ts.Close()
    End Sub

    ''' <summary>
    ''' Copies each block that starts with a line containing StartStr from the ClientPath file into
    ''' the _Dup file, up to the line after Rentdetails. While copying, it moves buffered lines to
    ''' new positions. Lines outside such blocks are not copied, and reading stops at the ScheduleHP
    ''' closing tag.
    ''' </summary>
    Private Sub edfunGeneral_H_2015(ByVal StartStr As String, ByVal EndStr As String)
        ' The source stream is stored in the shared _sourceStream field. Closing the reader at the
        ' end also closes it.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ts2 As New StreamWriter(fs2)
        Dim ts As New StreamReader(_sourceStream)
        Dim TempSTR As String
        Dim k As Integer

        Dim sec80SS As String = ""
        Dim sec80E As String = ""
        Dim sec80EE As String = ""
        Dim Addralse As String = ""
        Dim Tenantde As String = ""
        Dim prAllowu As String = ""
        Dim noprotval = False

        While ts.Peek() > -1
            TempSTR = ts.ReadLine()
            ' Both sides are trimmed, so indentation does not matter; the match is against the
            ' bare closing tag.
            If Trim(TempSTR) = Trim("    </ScheduleHP>") Then
                Exit While
            End If
            ' CompareMethod.Text makes the search ignore case.
            If InStr(TempSTR, StartStr, CompareMethod.Text) <> 0 Then
                sec80SS = ""
                sec80E = ""
                sec80EE = ""
                Addralse = ""
                Tenantde = ""
                prAllowu = ""
                ts2.WriteLine(TempSTR)


                ' The four lines after the start line are held back and written later at other
                ' places: the first before the address, the second and third after it, and the
                ' fourth near the tenant details. This relies on the source always having these
                ' four lines in this order.
                TempSTR = ts.ReadLine()
                sec80SS = TempSTR
                TempSTR = ts.ReadLine()
                sec80E = TempSTR
                TempSTR = ts.ReadLine()
                sec80EE = TempSTR
                TempSTR = ts.ReadLine()
                prAllowu = TempSTR
                TempSTR = ts.ReadLine()
                noprotval = False
                ' When the fifth line is already the address opening tag, it is written inside the
                ' loop below. Otherwise that line is held in Addralse and written just before
                ' Rentdetails.
                If Trim(TempSTR) = "<AddressDetail>" Then
                    noprotval = True
                Else
                    Addralse = TempSTR
                End If

                ' Blank buffered lines are dropped rather than written as empty lines.
                If Trim(sec80SS) <> "" Then
                    ts2.WriteLine(sec80SS)
                End If
                ' The address is copied through its closing tag, which is written because each
                ' read line is written before the test repeats.
                While InStr(TempSTR, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(TempSTR) = "<AddressDetail>" And noprotval = True Then
                        ts2.WriteLine(TempSTR)
                    End If
                    TempSTR = ts.ReadLine()
                    ts2.WriteLine(TempSTR)
                End While
                If Trim(sec80E) <> "" Then
                    ts2.WriteLine(sec80E)
                End If
                If Trim(sec80EE) <> "" Then
                    ts2.WriteLine(sec80EE)
                End If
                ' When prAllowu is exactly the ifLetOut Y line, it is written immediately before
                ' the first TenantDetails opening tag and then cleared.
                TempSTR = ts.ReadLine()
                If Trim(TempSTR) = "<TenantDetails>" And Trim(prAllowu) = "<ifLetOut>Y</ifLetOut>" Then
                    ts2.WriteLine(prAllowu)
                    prAllowu = ""
                End If

                ' Lines up to Rentdetails are copied, except the empty self-closing PAN_CoOwner
                ' tag, which is dropped.
                While InStr(TempSTR, "<Rentdetails>", CompareMethod.Text) = 0
                    If Trim(TempSTR) <> "<PAN_CoOwner />" Then
                        ts2.WriteLine(TempSTR)
                    End If
                    TempSTR = ts.ReadLine()
                    If Trim(TempSTR) = "<TenantDetails>" And Trim(prAllowu) = "<ifLetOut>Y</ifLetOut>" Then
                        ts2.WriteLine(prAllowu)
                        prAllowu = ""
                    End If
                End While
                ' If the ifLetOut line was not placed before TenantDetails, or holds other text,
                ' it is written here, just before the Rentdetails section.
                If Trim(prAllowu) <> "" Then
                    ts2.WriteLine(prAllowu)
                End If

                ' Tenantde is only ever reset to empty, so this test never writes.
                If Trim(Tenantde) <> "" Then
                    ts2.WriteLine(Tenantde)
                End If
                If Trim(Addralse) <> "" Then
                    ts2.WriteLine(Addralse)
                End If
                ' Rentdetails is copied through its closing tag.
                While InStr(TempSTR, "</Rentdetails>", CompareMethod.Text) = 0
                    ts2.WriteLine(TempSTR)
                    TempSTR = ts.ReadLine()
                End While
                ts2.WriteLine(TempSTR)
                TempSTR = ts.ReadLine()
                ' The line after Rentdetails is always consumed. It is written only when it
                ' contains EndStr; otherwise it is neither written nor tested against StartStr.
                If InStr(TempSTR, EndStr, CompareMethod.Text) <> 0 Then
                    ts2.WriteLine(TempSTR)
                End If

                k = 1
            End If
        End While
        ts.Close()
        ts2.Close()
    End Sub


    ''' <summary>
    ''' Same reordering as edfunGeneral_H_2015, except that the address element is
    ''' AddressDetailWithZipCode.
    ''' </summary>
    Private Sub edfunGeneral_H_2017(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ts2 As New StreamWriter(fs2)
        Dim ts As New StreamReader(_sourceStream)
        Dim TempSTR As String
        Dim k As Integer

        Dim sec80SS As String = ""
        Dim sec80E As String = ""
        Dim sec80EE As String = ""
        Dim Addralse As String = ""
        Dim Tenantde As String = ""
        Dim prAllowu As String = ""
        Dim noprotval = False

        While ts.Peek() > -1
            TempSTR = ts.ReadLine()
            If Trim(TempSTR) = Trim("    </ScheduleHP>") Then
                Exit While
            End If
            If InStr(TempSTR, StartStr, CompareMethod.Text) <> 0 Then
                sec80SS = ""
                sec80E = ""
                sec80EE = ""
                Addralse = ""
                Tenantde = ""
                prAllowu = ""
                ts2.WriteLine(TempSTR)


                TempSTR = ts.ReadLine()
                sec80SS = TempSTR
                TempSTR = ts.ReadLine()
                sec80E = TempSTR
                TempSTR = ts.ReadLine()
                sec80EE = TempSTR
                TempSTR = ts.ReadLine()
                prAllowu = TempSTR
                TempSTR = ts.ReadLine()
                noprotval = False
                ' The tag is compared after trimming, so indentation in the source file does not
                ' affect the match.
                If Trim(TempSTR) = "<AddressDetailWithZipCode>" Then
                    noprotval = True
                Else
                    Addralse = TempSTR
                End If

                If Trim(sec80SS) <> "" Then
                    ts2.WriteLine(sec80SS)
                End If
                While InStr(TempSTR, "</AddressDetailWithZipCode>", CompareMethod.Text) = 0
                    If Trim(TempSTR) = "<AddressDetailWithZipCode>" And noprotval = True Then
                        ts2.WriteLine(TempSTR)
                    End If
                    TempSTR = ts.ReadLine()
                    ts2.WriteLine(TempSTR)
                End While
                If Trim(sec80E) <> "" Then
                    ts2.WriteLine(sec80E)
                End If
                If Trim(sec80EE) <> "" Then
                    ts2.WriteLine(sec80EE)
                End If
                TempSTR = ts.ReadLine()
                If Trim(TempSTR) = "<TenantDetails>" And Trim(prAllowu) = "<ifLetOut>Y</ifLetOut>" Then
                    ts2.WriteLine(prAllowu)
                    prAllowu = ""
                End If

                While InStr(TempSTR, "<Rentdetails>", CompareMethod.Text) = 0
                    If Trim(TempSTR) <> "<PAN_CoOwner />" Then
                        ts2.WriteLine(TempSTR)
                    End If
                    TempSTR = ts.ReadLine()
                    If Trim(TempSTR) = "<TenantDetails>" And Trim(prAllowu) = "<ifLetOut>Y</ifLetOut>" Then
                        ts2.WriteLine(prAllowu)
                        prAllowu = ""
                    End If
                End While
                If Trim(prAllowu) <> "" Then
                    ts2.WriteLine(prAllowu)
                End If

                If Trim(Tenantde) <> "" Then
                    ts2.WriteLine(Tenantde)
                End If
                If Trim(Addralse) <> "" Then
                    ts2.WriteLine(Addralse)
                End If
                While InStr(TempSTR, "</Rentdetails>", CompareMethod.Text) = 0
                    ts2.WriteLine(TempSTR)
                    TempSTR = ts.ReadLine()
                End While
                ts2.WriteLine(TempSTR)
                TempSTR = ts.ReadLine()
                If InStr(TempSTR, EndStr, CompareMethod.Text) <> 0 Then
                    ts2.WriteLine(TempSTR)
                End If

                k = 1
            End If
        End While
        ts.Close()
        ts2.Close()
    End Sub

    ''' <summary>
    ''' Same as edfunGeneral_H_2017, with one extra step for a share-of-property line among the
    ''' buffered lines.
    ''' </summary>
    Private Sub edfunGeneral_H_2019(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ts2 As New StreamWriter(fs2)
        Dim ts As New StreamReader(_sourceStream)
        Dim TempSTR As String
        Dim k As Integer

        Dim sec80SS As String = ""
        Dim sec80E As String = ""
        Dim sec80EE As String = ""
        Dim Addralse As String = ""
        Dim Tenantde As String = ""
        Dim prAllowu As String = ""
        Dim noprotval = False

        While ts.Peek() > -1
            TempSTR = ts.ReadLine()
            If Trim(TempSTR) = Trim("    </ScheduleHP>") Then
                Exit While
            End If
            If InStr(TempSTR, StartStr, CompareMethod.Text) <> 0 Then
                sec80SS = ""
                sec80E = ""
                sec80EE = ""
                Addralse = ""
                Tenantde = ""
                prAllowu = ""
                ts2.WriteLine(TempSTR)


                TempSTR = ts.ReadLine()
                sec80SS = TempSTR
                TempSTR = ts.ReadLine()
                sec80E = TempSTR
                TempSTR = ts.ReadLine()
                sec80EE = TempSTR
                TempSTR = ts.ReadLine()
                prAllowu = TempSTR
                TempSTR = ts.ReadLine()
                noprotval = False
                If Trim(TempSTR) = "<AddressDetailWithZipCode>" Then
                    noprotval = True
                Else
                    Addralse = TempSTR
                End If

                If Trim(sec80SS) <> "" Then
                    ts2.WriteLine(sec80SS)
                End If
                While InStr(TempSTR, "</AddressDetailWithZipCode>", CompareMethod.Text) = 0
                    If Trim(TempSTR) = "<AddressDetailWithZipCode>" And noprotval = True Then
                        ts2.WriteLine(TempSTR)
                    End If
                    TempSTR = ts.ReadLine()
                    ts2.WriteLine(TempSTR)
                End While
                If Trim(sec80E) <> "" Then
                    ts2.WriteLine(sec80E)
                End If
                If Trim(sec80EE) <> "" Then
                    ts2.WriteLine(sec80EE)
                End If
                ' When the fourth buffered line contains AsseseeShareProperty, it is written right
                ' after the address and the 80E lines. The fifth line then takes over the prAllowu
                ' slot, so it follows the ifLetOut placement rule below instead of being written
                ' before Rentdetails. For example, if the fifth line is the ifLetOut Y line, it
                ' lands just before TenantDetails.
                If InStr(prAllowu, "<AsseseeShareProperty>", CompareMethod.Text) <> 0 Then
                    ts2.WriteLine(prAllowu)
                    prAllowu = Addralse
                    Addralse = ""
                End If
                TempSTR = ts.ReadLine()
                If Trim(TempSTR) = "<TenantDetails>" And Trim(prAllowu) = "<ifLetOut>Y</ifLetOut>" Then
                    ts2.WriteLine(prAllowu)
                    prAllowu = ""
                End If

                While InStr(TempSTR, "<Rentdetails>", CompareMethod.Text) = 0
                    If Trim(TempSTR) <> "<PAN_CoOwner />" Then
                        ts2.WriteLine(TempSTR)
                    End If
                    TempSTR = ts.ReadLine()
                    If Trim(TempSTR) = "<TenantDetails>" And Trim(prAllowu) = "<ifLetOut>Y</ifLetOut>" Then
                        ts2.WriteLine(prAllowu)
                        prAllowu = ""
                    End If
                End While
                If Trim(prAllowu) <> "" Then
                    ts2.WriteLine(prAllowu)
                End If

                If Trim(Tenantde) <> "" Then
                    ts2.WriteLine(Tenantde)
                End If
                If Trim(Addralse) <> "" Then
                    ts2.WriteLine(Addralse)
                End If
                While InStr(TempSTR, "</Rentdetails>", CompareMethod.Text) = 0
                    ts2.WriteLine(TempSTR)
                    TempSTR = ts.ReadLine()
                End While
                ts2.WriteLine(TempSTR)
                TempSTR = ts.ReadLine()
                If InStr(TempSTR, EndStr, CompareMethod.Text) <> 0 Then
                    ts2.WriteLine(TempSTR)
                End If

                k = 1
            End If
        End While
        ts.Close()
        ts2.Close()
    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs)

    End Sub

    ''' <summary>
    ''' Runs GetGlDrive and then GetGlCode before setting the caption from TempZALVERIX.
    ''' </summary>
    Private Sub frmZALVERIX3_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        GetGlDrive()
        GetGlCode()
        Me.Text = TempZALVERIX
    End Sub


End Class
