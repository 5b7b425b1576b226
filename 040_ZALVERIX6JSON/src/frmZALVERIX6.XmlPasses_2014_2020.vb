' Builds a tax-return XML document line by line in a companion file named ClientPath plus "_Dup".
' Each routine opens that file in append mode, so the output grows in the order the routines are
' called. Some routines read rows from database tables through the shared connection con, keyed by
' Glcode with its spaces trimmed and single quotes doubled. The property-schedule routines instead
' copy and reorder lines from the existing file at ClientPath. Year-dependent choices use the
' first four characters of mdMain.GlYear read as a number, and several routines open or close
' elements that other routines must close or open.
Imports System.IO

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one ExemptionOrDednUs54Dtls block for each efile row whose type is "EX_" followed by
    ''' TempNO, so TempNO 3 matches "EX_3". It writes to the caller's writer and leaves that writer
    ''' open, and it writes nothing when no rows match.
    ''' </summary>
    Private Sub FillExDet(ByVal TempNO As Double, ByVal SW As StreamWriter)
        Dim RSEX As New ADODB.Recordset

        ' Single quotes in Glcode are doubled so the code stays inside the SQL literal; TempNO is
        ' concatenated as is.
        RSEX.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RSEX.RecordCount > 0 Then
            RSEX.MoveFirst()
            While Not RSEX.EOF
                SW.WriteLine("<ExemptionOrDednUs54Dtls>")
                ' The section code is upper-cased. The amount is written exactly as stored and is
                ' not passed through Val, so a blank value gives an empty element.
                SW.WriteLine("<ExemptionSecCode>" & UCase(RSEX!txt1.Value.ToString & "") & "</ExemptionSecCode>")
                SW.WriteLine("<ExemptionAmount>" & RSEX!txt2.Value.ToString & "</ExemptionAmount>")
                SW.WriteLine("</ExemptionOrDednUs54Dtls>")
                RSEX.MoveNext()
            End While
        End If
        RSEX.Close()
        RSEX = Nothing

    End Sub

#Region "ZALVERIX-6-JSON"

    ''' <summary>
    ''' Expects a ret_curloss row for Glcode and reads its fields without checking EOF. It closes a
    ''' SpeculativeInc element and opens SpecifiedInc without closing it, so the caller must write
    ''' the opening and closing tags around this call.
    ''' </summary>
    Private Sub FillCYLA_2014()

        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(fs)
        Dim tempstr As String = ""

        Dim RSCO As New ADODB.Recordset
        RSCO.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        RSCO.Open("select * from ret_curloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SW.WriteLine("<IncCYLA>")
        ' Because & binds more loosely than -, the difference is what gets written: Fig_sp_1 50000
        ' and Fig_sp_3 12000 give 38000. Val treats blank text as 0.
        SW.WriteLine("<IncOfCurYrUnderThatHead>" & Val(RSCO.Fields("Fig_sp_1").Value) - Val(RSCO.Fields("Fig_sp_3").Value) & "</IncOfCurYrUnderThatHead>")
        SW.WriteLine("<HPlossCurYrSetoff>" & Val(RSCO.Fields("Fig_sp_2").Value) & "</HPlossCurYrSetoff>")
        SW.WriteLine("<OthSrcLossNoRaceHorseSetoff>" & Val(RSCO.Fields("Fig_sp_4").Value) & "</OthSrcLossNoRaceHorseSetoff>")
        SW.WriteLine("<IncOfCurYrAfterSetOff>" & Val(RSCO.Fields("Fig_sp_5").Value) & "</IncOfCurYrAfterSetOff>")
        SW.WriteLine("</IncCYLA>")
        ' Closes the speculative-income element that the caller opened, then opens the
        ' specified-income element that the caller must close.
        SW.WriteLine("</SpeculativeInc>")
        SW.WriteLine("<SpecifiedInc>")
        SW.WriteLine("<IncCYLA>")
        ' Same calculation for the Fig_sp35 columns, placed under SpecifiedInc.
        SW.WriteLine("<IncOfCurYrUnderThatHead>" & Val(RSCO.Fields("Fig_sp35_1").Value) - Val(RSCO.Fields("Fig_sp35_3").Value) & "</IncOfCurYrUnderThatHead>")
        SW.WriteLine("<HPlossCurYrSetoff>" & Val(RSCO.Fields("Fig_sp35_2").Value) & "</HPlossCurYrSetoff>")
        SW.WriteLine("<OthSrcLossNoRaceHorseSetoff>" & Val(RSCO.Fields("Fig_sp35_4").Value) & "</OthSrcLossNoRaceHorseSetoff>")
        SW.WriteLine("<IncOfCurYrAfterSetOff>" & Val(RSCO.Fields("Fig_sp35_5").Value) & "</IncOfCurYrAfterSetOff>")
        SW.WriteLine("</IncCYLA>")
        RSCO.Close()

        ' The writer is closed before its stream so that buffered lines are flushed into the file.
        SW.Close()
        fs.Close()

    End Sub

#End Region


#Region "ZALVERIX-6 AY 2015-16"

    ''' <summary>
    ''' Writes the BankAccountDtls section from ret_Dep1 rows with d_type NEWBA, taking the rows
    ''' with descr YES first and then those with descr NO. TempB1 makes sure the opening tag is
    ''' written once, by whichever row comes first, and that the closing tag is written only if at
    ''' least one row was found. BAL counts the rows from both passes.
    ''' </summary>
    Private Sub GenBank_2015()

        Dim temptype As String = ""
        Dim BAL As Integer = 0
        Dim TempB1 As Boolean = False

        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(fs)
        Dim tempstr As String = ""

        Dim RSDEP As New ADODB.Recordset
        RSDEP.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RSDEP.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'YES'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RSDEP.RecordCount > 0 Then
            RSDEP.MoveFirst()
            While Not RSDEP.EOF
                If TempB1 = False Then
                    tempstr = "<BankAccountDtls>"
                    SW.WriteLine(tempstr)
                    ' And binds tighter than Or, so the flag is written for 2017 and 2018 and for
                    ' 2020 onward. A year starting 2019 or earlier than 2017 gets no flag from
                    ' this pass.
                    If Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 And Val(Mid(mdMain.GlYear, 1, 4)) < 2019 Or Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
                        SW.WriteLine("<BankDtlsFlag>" & "Y" & "</BankDtlsFlag>")
                    End If

                End If
                TempB1 = True
                ' Before 2019, YES rows go under PriBankDetails, and from 2019 under
                ' AddtnlBankDetails. The closing tag further down repeats the same test, so the
                ' two must stay in step.
                If Val(Mid(mdMain.GlYear, 1, 4)) < 2019 Then
                    tempstr = "<PriBankDetails>"
                Else
                    tempstr = "<AddtnlBankDetails>"
                End If
                SW.WriteLine(tempstr)
                tempstr = "<IFSCCode>" & Trim(RSDEP!Fig_1.Value & "") & "</IFSCCode>"
                SW.WriteLine(tempstr)
                ' SecurityElement.Escape turns characters such as & and < in the bank name into
                ' entities; the IFSC code and the account number are written without escaping.
                tempstr = "<BankName>" & System.Security.SecurityElement.Escape(RSDEP!Fig_2.Value & "") & "</BankName>"
                SW.WriteLine(tempstr)
                tempstr = "<BankAccountNo>" & RSDEP!Fig_3.Value & "" & "</BankAccountNo>"
                SW.WriteLine(tempstr)
                ' From 2019 on, YES rows are marked for refund with true and NO rows with false.
                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
                    tempstr = "<UseForRefund>" & "true" & "</UseForRefund>"
                    SW.WriteLine(tempstr)
                End If


                ' CashDeposited is written only for the year 2017, and only when Fig_5 is above
                ' zero.
                If Val(Mid(mdMain.GlYear, 1, 4)) = 2017 And Val(RSDEP!Fig_5.Value & "") > 0 Then
                    tempstr = "<CashDeposited>" & Val(RSDEP!Fig_5.Value & "") & "</CashDeposited>"
                    SW.WriteLine(tempstr)
                End If
                ' Before 2017 the account type is mapped from Fig_4: "Savings" gives SAV, "Cash
                ' Credit" gives CCT, and any other value, including blank, gives CUR.
                If Val(Mid(mdMain.GlYear, 1, 4)) < 2017 Then
                    If RSDEP!Fig_4.Value & "" = "Savings" Then
                        temptype = "SAV"
                    ElseIf RSDEP!Fig_4.Value & "" = "Cash Credit" Then
                        temptype = "CCT"
                    Else
                        temptype = "CUR"
                    End If
                    tempstr = "<BankAccountType>" & temptype & "</BankAccountType>"
                    SW.WriteLine(tempstr)


                End If
                If Val(Mid(mdMain.GlYear, 1, 4)) < 2019 Then
                    tempstr = "</PriBankDetails>"
                Else
                    tempstr = "</AddtnlBankDetails>"
                End If
                SW.WriteLine(tempstr)
                BAL = BAL + 1

                RSDEP.MoveNext()
            End While
        End If
        RSDEP.Close()
        ' The same recordset is reopened for the descr NO rows after being closed.
        RSDEP.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'NO'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RSDEP.RecordCount > 0 Then
            RSDEP.MoveFirst()
            While Not RSDEP.EOF
                If TempB1 = False Then
                    tempstr = "<BankAccountDtls>"
                    SW.WriteLine(tempstr)
                    ' This pass tests only for 2017 or later. So when no YES row came first, the
                    ' flag is also written for 2019, unlike in the first pass.
                    If Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 Then
                        SW.WriteLine("<BankDtlsFlag>" & "Y" & "</BankDtlsFlag>")
                    End If
                End If
                TempB1 = True
                ' NO rows always go under AddtnlBankDetails, whatever the year.
                tempstr = "<AddtnlBankDetails>"

                SW.WriteLine(tempstr)
                tempstr = "<IFSCCode>" & Trim(RSDEP!Fig_1.Value & "") & "</IFSCCode>"
                SW.WriteLine(tempstr)
                tempstr = "<BankName>" & System.Security.SecurityElement.Escape(RSDEP!Fig_2.Value & "") & "</BankName>"
                SW.WriteLine(tempstr)
                tempstr = "<BankAccountNo>" & RSDEP!Fig_3.Value & "" & "</BankAccountNo>"
                SW.WriteLine(tempstr)
                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
                    tempstr = "<UseForRefund>" & "false" & "</UseForRefund>"
                    SW.WriteLine(tempstr)
                End If

                If Val(Mid(mdMain.GlYear, 1, 4)) = 2017 And Val(RSDEP!Fig_5.Value & "") > 0 Then
                    tempstr = "<CashDeposited>" & Val(RSDEP!Fig_5.Value & "") & "</CashDeposited>"
                    SW.WriteLine(tempstr)
                End If
                If Val(Mid(mdMain.GlYear, 1, 4)) < 2017 Then
                    If RSDEP!Fig_4.Value & "" = "Savings" Then
                        temptype = "SAV"
                    ElseIf RSDEP!Fig_4.Value & "" = "Cash Credit" Then
                        temptype = "CCT"
                    Else
                        temptype = "CUR"
                    End If
                    tempstr = "<BankAccountType>" & temptype & "</BankAccountType>"
                    SW.WriteLine(tempstr)
                End If


                tempstr = "</AddtnlBankDetails>"
                SW.WriteLine(tempstr)
                BAL = BAL + 1
                RSDEP.MoveNext()
            End While
        End If
        RSDEP.Close()


        ' The account count is written only before 2017; for example, two YES rows and one NO row
        ' give 3.
        If TempB1 = True Then
            If Val(Mid(mdMain.GlYear, 1, 4)) < 2017 Then
                tempstr = "<BankAccounts>" & BAL & "</BankAccounts>"
                SW.WriteLine(tempstr)
            End If
            tempstr = "</BankAccountDtls>"
            SW.WriteLine(tempstr)
        End If

        ' Closing the writer also closes the file stream underneath it.
        SW.Close()

    End Sub

#End Region


#Region "ITRH 2015"

    ''' <summary>
    ''' Copies each property block that begins with a line containing StartStr from the file at
    ''' ClientPath into _Dup, with some lines reordered. Scanning stops at a line that trims to
    ''' &lt;/ScheduleHP&gt;. Output order: the start line, the first buffered line, the address
    ''' block, buffered lines two and three, the lines up to Rentdetails with let-out placement, the
    ''' fifth line if it was not an address tag, the rent block, and the end line if it matches.
    ''' </summary>
    Private Sub edfunGeneral_H_2015(ByVal StartStr As String, ByVal EndStr As String)

        Dim tempstr As String
        ' fs is not declared here; the reader built on it is closed at the end, which also closes
        ' this stream.
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(fs1)

        Dim SR As New StreamReader(fs)
        Dim i As Integer
        Dim TenDet1 As String = ""
        Dim TenDet2 As String = ""
        Dim TenDet3 As String = ""
        Dim TenDet4 As String = ""
        Dim TenDet5 As String = ""
        Dim TenDet6 As String = ""

        Dim FlagAddr As Boolean = False
        While SR.Peek > -1

            tempstr = SR.ReadLine()
            If Trim(tempstr) = Trim("    </ScheduleHP>") Then
                Exit While
            End If
            ' CompareMethod.Text makes this a case-insensitive match anywhere in the line.
            If InStr(tempstr, StartStr, CompareMethod.Text) <> 0 Then
                TenDet1 = ""
                TenDet2 = ""
                TenDet3 = ""
                TenDet4 = ""
                TenDet5 = ""
                TenDet6 = ""
                SW.WriteLine(tempstr)
                ' The four lines after the start line are held back so they can be written at
                ' different positions.
                tempstr = SR.ReadLine()
                TenDet1 = tempstr
                tempstr = SR.ReadLine()
                TenDet2 = tempstr
                tempstr = SR.ReadLine()
                TenDet3 = tempstr
                tempstr = SR.ReadLine()
                TenDet4 = tempstr
                tempstr = SR.ReadLine()
                FlagAddr = False
                ' If the fifth line is not the address opening tag, it is kept in TenDet6 and
                ' written just before the rent block.
                If Trim(tempstr) = "<AddressDetail>" Then
                    FlagAddr = True
                Else
                    TenDet6 = tempstr
                End If
                '---------TenDet1-----------
                If Trim(TenDet1) <> "" Then
                    SW.WriteLine(TenDet1)
                End If
                ' Writes each line it reads until it reaches the closing address tag, which is
                ' included. The opening tag itself is written only when it was the fifth line.
                Do Until InStr(tempstr, "</AddressDetail>", CompareMethod.Text) <> 0
                    If Trim(tempstr) = "<AddressDetail>" And FlagAddr = True Then
                        SW.WriteLine(tempstr)
                    End If
                    tempstr = SR.ReadLine()
                    SW.WriteLine(tempstr)
                Loop
                '---------TenDet2-----------
                If Trim(TenDet2) <> "" Then
                    SW.WriteLine(TenDet2)
                End If
                '---------TenDet3-----------
                If Trim(TenDet3) <> "" Then
                    SW.WriteLine(TenDet3)
                End If
                tempstr = SR.ReadLine()
                ' A fourth line that trims to exactly <ifLetOut>Y</ifLetOut> is moved to just
                ' before the first TenantDetails. It is then cleared so that it is not written
                ' again below.
                If Trim(tempstr) = "<TenantDetails>" And Trim(TenDet4) = "<ifLetOut>Y</ifLetOut>" Then
                    SW.WriteLine(TenDet4)
                    TenDet4 = ""

                End If
                Do Until InStr(tempstr, "<Rentdetails>", CompareMethod.Text) <> 0
                    ' Self-closed PAN_CoOwner lines are left out of the copy.
                    If Trim(tempstr) <> "<PAN_CoOwner />" Then
                        SW.WriteLine(tempstr)
                    End If
                    tempstr = SR.ReadLine()
                    If Trim(tempstr) = "<TenantDetails>" And Trim(TenDet4) = "<ifLetOut>Y</ifLetOut>" Then
                        SW.WriteLine(TenDet4)
                        TenDet4 = ""

                    End If
                Loop
                '---------TenDet4-----------
                If Trim(TenDet4) <> "" Then
                    SW.WriteLine(TenDet4)

                End If
                '---------TenDet5-----------
                If Trim(TenDet5) <> "" Then
                    SW.WriteLine(TenDet5)
                End If
                '---------TenDet6-----------
                If Trim(TenDet6) <> "" Then
                    SW.WriteLine(TenDet6)
                End If
                ' Copies from the Rentdetails opening line through its closing line.
                Do Until InStr(tempstr, "</Rentdetails>", CompareMethod.Text) <> 0
                    SW.WriteLine(tempstr)
                    tempstr = SR.ReadLine()
                Loop
                SW.WriteLine(tempstr)

                ' The line after the rent block is written only if it contains EndStr. Otherwise
                ' it is dropped and is not checked against StartStr.
                tempstr = SR.ReadLine()
                If InStr(tempstr, EndStr, CompareMethod.Text) <> 0 Then
                    SW.WriteLine(tempstr)

                End If
                i = 1
            End If
        End While

        SR.Close()
        SW.Close()

    End Sub

    ''' <summary>
    ''' Same reordering as edfunGeneral_H_2015, except that the address element is
    ''' AddressDetailWithZipCode.
    ''' </summary>
    Private Sub edfunGeneral_H_2017(ByVal StartStr As String, ByVal EndStr As String)

        Dim tempstr As String
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(fs1)

        Dim SR As New StreamReader(fs)
        Dim i As Integer
        Dim TenDet1 As String = ""
        Dim TenDet2 As String = ""
        Dim TenDet3 As String = ""
        Dim TenDet4 As String = ""
        Dim TenDet5 As String = ""
        Dim TenDet6 As String = ""

        Dim FlagAddr As Boolean = False
        While SR.Peek > -1

            tempstr = SR.ReadLine()
            If Trim(tempstr) = Trim("    </ScheduleHP>") Then
                Exit While
            End If
            If InStr(tempstr, StartStr, CompareMethod.Text) <> 0 Then
                TenDet1 = ""
                TenDet2 = ""
                TenDet3 = ""
                TenDet4 = ""
                TenDet5 = ""
                TenDet6 = ""
                SW.WriteLine(tempstr)
                tempstr = SR.ReadLine()
                TenDet1 = tempstr
                tempstr = SR.ReadLine()
                TenDet2 = tempstr
                tempstr = SR.ReadLine()
                TenDet3 = tempstr
                tempstr = SR.ReadLine()
                TenDet4 = tempstr
                tempstr = SR.ReadLine()
                FlagAddr = False
                ' Here the fifth line is compared with the zip-code address tag instead.
                If Trim(tempstr) = "<AddressDetailWithZipCode>" Then
                    FlagAddr = True
                Else
                    TenDet6 = tempstr
                End If
                '---------TenDet1-----------
                If Trim(TenDet1) <> "" Then
                    SW.WriteLine(TenDet1)
                End If
                Do Until InStr(tempstr, "</AddressDetailWithZipCode>", CompareMethod.Text) <> 0
                    If Trim(tempstr) = "<AddressDetailWithZipCode>" And FlagAddr = True Then
                        SW.WriteLine(tempstr)
                    End If
                    tempstr = SR.ReadLine()
                    SW.WriteLine(tempstr)
                Loop
                '---------TenDet2-----------
                If Trim(TenDet2) <> "" Then
                    SW.WriteLine(TenDet2)
                End If
                '---------TenDet3-----------
                If Trim(TenDet3) <> "" Then
                    SW.WriteLine(TenDet3)
                End If
                tempstr = SR.ReadLine()
                ' The let-out placement works exactly as in the 2015 routine.
                If Trim(tempstr) = "<TenantDetails>" And Trim(TenDet4) = "<ifLetOut>Y</ifLetOut>" Then
                    SW.WriteLine(TenDet4)
                    TenDet4 = ""

                End If
                Do Until InStr(tempstr, "<Rentdetails>", CompareMethod.Text) <> 0
                    If Trim(tempstr) <> "<PAN_CoOwner />" Then
                        SW.WriteLine(tempstr)
                    End If
                    tempstr = SR.ReadLine()
                    If Trim(tempstr) = "<TenantDetails>" And Trim(TenDet4) = "<ifLetOut>Y</ifLetOut>" Then
                        SW.WriteLine(TenDet4)
                        TenDet4 = ""

                    End If
                Loop
                '---------TenDet4-----------
                If Trim(TenDet4) <> "" Then
                    SW.WriteLine(TenDet4)

                End If
                '---------TenDet5-----------
                If Trim(TenDet5) <> "" Then
                    SW.WriteLine(TenDet5)
                End If
                '---------TenDet6-----------
                If Trim(TenDet6) <> "" Then
                    SW.WriteLine(TenDet6)
                End If
                Do Until InStr(tempstr, "</Rentdetails>", CompareMethod.Text) <> 0
                    SW.WriteLine(tempstr)
                    tempstr = SR.ReadLine()
                Loop
                SW.WriteLine(tempstr)

                tempstr = SR.ReadLine()
                If InStr(tempstr, EndStr, CompareMethod.Text) <> 0 Then
                    SW.WriteLine(tempstr)

                End If
                i = 1
            End If
        End While

        SR.Close()
        SW.Close()

    End Sub


    ''' <summary>
    ''' Appends a single line to _Dup, opening and closing the file on each call. This lets it be
    ''' mixed in with the other routines that also append.
    ''' </summary>
    Private Sub ADDSTR(ByVal TempSTR As String)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(fs1)
        Dim lineText As String = ""

        SW.WriteLine(TempSTR)
        SW.Close()

    End Sub

#End Region


#Region "ITRV"

    ''' <summary>
    ''' Writes fixed AdditionsProfUs115JB and DeductionsProfUs115JB blocks in which every amount is
    ''' 0.
    ''' </summary>
    Private Sub ADDMAT2020()

        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(fs)
        Dim tempstr As String = ""


        SW.WriteLine("<AdditionsProfUs115JB>")
        SW.WriteLine("<AmountsCredited>0</AmountsCredited>")
        SW.WriteLine("<AmountsDebited>0</AmountsDebited>")
        SW.WriteLine("<OneFifthTransitionAmt>0</OneFifthTransitionAmt>")
        SW.WriteLine("<OthersInclResidualAdjust>0</OthersInclResidualAdjust>")
        SW.WriteLine("<TotalAdditions>0</TotalAdditions>")
        SW.WriteLine("</AdditionsProfUs115JB>")
        SW.WriteLine("<DeductionsProfUs115JB>")
        SW.WriteLine("<AmountsCredited>0</AmountsCredited>")
        SW.WriteLine("<AmountsDebited>0</AmountsDebited>")
        SW.WriteLine("<OneFifthTransitionAmt>0</OneFifthTransitionAmt>")
        SW.WriteLine("<OthersInclResidualAdjust>0</OthersInclResidualAdjust>")
        SW.WriteLine("<TotalDeductions>0</TotalDeductions>")
        SW.WriteLine("</DeductionsProfUs115JB>")
        ' Closing the writer flushes the lines and closes fs along with it.
        SW.Close()
        fs = Nothing


    End Sub

#End Region


End Class
