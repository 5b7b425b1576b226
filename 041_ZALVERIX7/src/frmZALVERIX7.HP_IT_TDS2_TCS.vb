' Members this form calls but lacks. edfunGeneral_H_2012, edfunGeneral_H_2017, edfunGeneral_IT and the
' field _sourceStream are joined from 042_ZALVERIX7JSON (Zalverix7Form.FilterReturnSection_HP2012.vb:304-420,
' .HP2017_80_10_IT_FBT.vb:8-174, .HP2017_80_10_IT_FBT.vb:821-901, .FillMainForm.vb:10), whose files also
' repeat this part's XML code and stay out of the build.
' edfunGeneral_TDS2 (3 arguments), edfunGeneral_TCS2014 and edfunGeneral_TCS2018 exist nowhere for
' ITR-7 and are written here for its TCSDetails/TDSonOthThanSal layout.
Imports System.IO
Partial Public Class frmZALVERIX7
    Dim _sourceStream As System.IO.FileStream

    ''' <summary>
    ''' Copies each house property block starting with StartStr into _Dup, reordering its leading
    ''' lines around the address and rent details. Lines outside these blocks are not written.
    ''' Reading stops at the exact line "    &lt;/ScheduleHP&gt;".
    ''' </summary>
    Private Sub edfunGeneral_H_2012(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fw As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fw)
        Dim sr As New StreamReader(_sourceStream)
        Dim CheStr As String
        Dim PointerFlg As Integer
        Dim Varheadline As String = ""
        Dim VarFirstline As String = ""
        Dim VarSecondline As String = ""
        Dim VarThirdline As String = ""
        Dim Varfivthline As String = ""
        Dim VarSixthline As String = ""
        Dim chflg As Boolean = False

        While sr.Peek > -1
            CheStr = sr.ReadLine()
            If CheStr = "    </ScheduleHP>" Then
                Exit While
            End If
            If (InStr(CheStr, StartStr, CompareMethod.Text) <> 0) Then
                Varheadline = ""
                VarFirstline = ""
                VarSecondline = ""
                VarThirdline = ""
                Varfivthline = ""
                VarSixthline = ""
                sw.WriteLine(CheStr)
                ' The head line and the next three are buffered; before 2015 one more is buffered.
                CheStr = sr.ReadLine()
                Varheadline = CheStr
                CheStr = sr.ReadLine()
                VarFirstline = CheStr
                CheStr = sr.ReadLine()
                VarSecondline = CheStr
                CheStr = sr.ReadLine()
                VarThirdline = CheStr
                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    CheStr = sr.ReadLine()
                    Varfivthline = CheStr
                End If

                CheStr = sr.ReadLine()
                chflg = False
                ' A line other than <AddressDetail> here is held and written just before
                ' <Rentdetails>.
                If Trim(CheStr) = "<AddressDetail>" Then
                    chflg = True
                Else
                    VarSixthline = CheStr
                End If
                If Trim(Varheadline) <> "" Then
                    sw.WriteLine(Varheadline)
                End If
                While InStr(CheStr, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(CheStr) = "<AddressDetail>" And chflg = True Then
                        sw.WriteLine(CheStr)
                    End If
                    CheStr = sr.ReadLine()
                    sw.WriteLine(CheStr)
                End While
                If Trim(VarFirstline) <> "" Then
                    sw.WriteLine(VarFirstline)
                End If
                If Trim(VarSecondline) <> "" Then
                    sw.WriteLine(VarSecondline)
                End If
                CheStr = sr.ReadLine()
                ' From 2015, an ifLetOut of Y is moved to just before <TenantDetails>; otherwise
                ' it goes before <Rentdetails> with the other held lines.
                If Trim(CheStr) = "<TenantDetails>" And Trim(VarThirdline) = "<ifLetOut>Y</ifLetOut>" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                    sw.WriteLine(VarThirdline)
                    VarThirdline = ""
                End If
                While InStr(CheStr, "<Rentdetails>", CompareMethod.Text) = 0
                    ' Empty PAN_CoOwner elements are dropped.
                    If Trim(CheStr) <> "<PAN_CoOwner />" Then
                        sw.WriteLine(CheStr)
                    End If
                    CheStr = sr.ReadLine()
                    If Trim(CheStr) = "<TenantDetails>" And Trim(VarThirdline) = "<ifLetOut>Y</ifLetOut>" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        sw.WriteLine(VarThirdline)
                        VarThirdline = ""
                    End If
                End While
                If Trim(VarThirdline) <> "" Then
                    sw.WriteLine(VarThirdline)
                End If
                If Trim(Varfivthline) <> "" Then
                    sw.WriteLine(Varfivthline)
                End If
                If Trim(VarSixthline) <> "" Then
                    sw.WriteLine(VarSixthline)
                End If
                While InStr(CheStr, "</Rentdetails>", CompareMethod.Text) = 0
                    sw.WriteLine(CheStr)
                    CheStr = sr.ReadLine()
                End While
                sw.WriteLine(CheStr)
                ' This line is written only if it carries EndStr; otherwise it is read and not
                ' written.
                CheStr = sr.ReadLine()

                If InStr(CheStr, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(CheStr)
                End If
                PointerFlg = 1
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Reorders one co-owner block of the house property schedule in the 2015-and-later layout.
    ''' Lines are taken by fixed position after StartStr, so the source must keep that exact line
    ''' order.
    ''' </summary>
    Private Sub edfunGeneral_H_2017(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter

        ' Append mode adds this block after whatever earlier calls wrote to the _Dup file. The
        ' order of calls therefore fixes the order of blocks in the output.
        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String
        Dim IsText As Integer
        Dim strSingleCoOwnerName As String = ""
        Dim strSingleCoOwnerPAN As String = ""
        Dim strSingleCoOwnerAadhaar As String = ""
        Dim strSingleCoOwnerAddress As String = ""
        Dim strSingleCoOwnerLOUr As String = ""
        Dim strSingleCoOwnerShare As String = ""
        Dim AddressDetailWithZipCode As Boolean

        Do While sr.Peek() > -1
            strLine = sr.ReadLine
            ' The exact match, leading four spaces included, ends the scan at the end of the house
            ' property schedule. A different indent would not stop it.
            If strLine = "    </ScheduleHP>" Then
                Exit Do
            End If

            ' InStr with text comparison is a case-insensitive substring test; any nonzero
            ' position counts as a match.
            If InStr(strLine, StartStr, CompareMethod.Text) Then
                strSingleCoOwnerName = ""
                strSingleCoOwnerPAN = ""
                strSingleCoOwnerAadhaar = ""
                strSingleCoOwnerAddress = ""
                strSingleCoOwnerLOUr = ""
                strSingleCoOwnerShare = ""

                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine
                strSingleCoOwnerName = strLine

                strLine = sr.ReadLine
                strSingleCoOwnerPAN = strLine

                strLine = sr.ReadLine
                strSingleCoOwnerAadhaar = strLine

                strLine = sr.ReadLine
                strSingleCoOwnerLOUr = strLine

                ' Before 2015 a share line follows the let-out flag, so one more line is read. Val
                ' of the first four characters of GlYear gives 2014 for "2014-15". From 2015 on
                ' this line is absent and the share stays empty.
                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    strLine = sr.ReadLine
                    strSingleCoOwnerShare = strLine
                End If

                strLine = sr.ReadLine
                AddressDetailWithZipCode = False
                If Trim(strLine) = "<AddressDetailWithZipCode>" Then
                    AddressDetailWithZipCode = True
                Else
                    strSingleCoOwnerAddress = strLine
                End If

                If Trim(strSingleCoOwnerName) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerName)
                End If

                ' When the opening tag was seen, the first pass writes it, and every later line is
                ' written up to and including the closing tag. A plain address line is not written
                ' here; it is kept for after the rent details.
                Do While InStr(strLine, "</AddressDetailWithZipCode>", CompareMethod.Text) = 0

                    If Trim(strLine) = "<AddressDetailWithZipCode>" And AddressDetailWithZipCode = True Then
                        swSingleCoOwner.WriteLine(strLine)
                    End If

                    strLine = sr.ReadLine
                    swSingleCoOwner.WriteLine(strLine)
                Loop

                If Trim(strSingleCoOwnerPAN) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerPAN)
                End If
                If Trim(strSingleCoOwnerAadhaar) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerAadhaar)
                End If

                strLine = sr.ReadLine

                ' From 2015 a let-out flag of Y must sit directly before the tenant block.
                ' Clearing it stops the later write from putting it out a second time.
                If Trim(strLine) = "<TenantDetails>" And Trim(strSingleCoOwnerLOUr) = "<ifLetOut>Y</ifLetOut>" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerLOUr)
                    strSingleCoOwnerLOUr = ""
                End If

                Do While InStr(strLine, "<Rentdetails>", CompareMethod.Text) = 0

                    ' An empty self-closing co-owner PAN element is dropped from the output.
                    If Trim(strLine) <> "<PAN_CoOwner />" Then
                        swSingleCoOwner.WriteLine(strLine)
                    End If

                    strLine = sr.ReadLine
                    If Trim(strLine) = "<TenantDetails>" And Trim(strSingleCoOwnerLOUr) = "<ifLetOut>Y</ifLetOut>" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        swSingleCoOwner.WriteLine(strSingleCoOwnerLOUr)
                        strSingleCoOwnerLOUr = ""
                    End If
                Loop

                ' A flag not yet placed before a tenant block is written after the co-owner lines.
                ' This covers every case before 2015 and any flag other than Y.
                If Trim(strSingleCoOwnerLOUr) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerLOUr)
                End If

                If Trim(strSingleCoOwnerShare) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerShare)
                End If

                If Trim(strSingleCoOwnerAddress) <> "" Then
                    swSingleCoOwner.WriteLine(strSingleCoOwnerAddress)
                End If

                ' The first pass writes the line holding the opening Rentdetails tag. Copying
                ' continues up to the closing tag, which the next write adds.
                Do While InStr(strLine, "</Rentdetails>", CompareMethod.Text) = 0
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                Loop

                swSingleCoOwner.WriteLine(strLine)

                strLine = sr.ReadLine

                ' The line after the rent details is written only when it carries EndStr;
                ' otherwise it is dropped and scanning goes on.
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    swSingleCoOwner.WriteLine(strLine)
                Else

                End If

                IsText = 1
            End If
        Loop

        sr.Close()
        swSingleCoOwner.Close()


    End Sub

    ''' <summary>
    ''' Older house property layout: name and PAN come first, then either the address opening tag or
    ''' one more line. The address block is moved ahead of those lines.

    ''' <summary>
    ''' Tax payments: in each payment, four lines are held. Before 2011 the lines through the bank
    ''' name are copied first; from 2011 the held lines are written straight away in their original
    ''' order.
    ''' </summary>
    Private Sub edfunGeneral_IT(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim fsSingleCoOwner As FileStream
        Dim swSingleCoOwner As StreamWriter
        Dim EdIT_isText As Boolean = False

        fsSingleCoOwner = New FileStream(ClientPath & "_Dup", FileMode.Append)
        swSingleCoOwner = New StreamWriter(fsSingleCoOwner)

        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Dim strLine As String

        Do While sr.Peek() > -1
            strLine = sr.ReadLine
            ' The source closing tag is never copied; it is written once after the loop, and only
            ' if a payment was found.
            If strLine = "    </ScheduleIT>" Then
                Exit Do
            End If

            If InStr(strLine, StartStr, CompareMethod.Text) Then
                EdIT_isText = True
                ' Only a StartStr of the schedule opening tag with its trailing space writes that
                ' tag and moves on to the following line.
                If StartStr = "<ScheduleIT >" Then
                    swSingleCoOwner.WriteLine(strLine)
                    strLine = sr.ReadLine
                End If
                ' A zero total line is skipped. From 2015 a positive total is written again before
                ' the closing tag.
                If Trim(strLine) = "<TotalTaxPayments>0</TotalTaxPayments>" Then
                    strLine = sr.ReadLine
                End If
                swSingleCoOwner.WriteLine(strLine)
                strLine = sr.ReadLine
                Dim strSingleCoOwner As String = strLine
                strLine = sr.ReadLine
                Dim strSingleCoOwner1 As String = strLine
                strLine = sr.ReadLine
                Dim strSingleCoOwner2 As String = strLine
                strLine = sr.ReadLine
                Dim strSingleCoOwner3 As String = strLine
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    Do While InStr(strLine, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                        strLine = sr.ReadLine
                        swSingleCoOwner.WriteLine(strLine)
                    Loop
                End If
                swSingleCoOwner.WriteLine(strSingleCoOwner)
                swSingleCoOwner.WriteLine(strSingleCoOwner1)
                swSingleCoOwner.WriteLine(strSingleCoOwner2)
                swSingleCoOwner.WriteLine(strSingleCoOwner3)
                strLine = sr.ReadLine
                swSingleCoOwner.WriteLine(strLine)
                ' StartStr is passed ByVal, so switching it to TaxPayment affects only this call
                ' and lets later payments match.
                StartStr = "<TaxPayment>"
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    swSingleCoOwner.WriteLine(strLine)
                    Exit Do
                End If
            End If
        Loop

        If EdIT_isText = True Then
            If Val(Mid(GlYear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then
                swSingleCoOwner.WriteLine("<TotalTaxPayments>" & TAXPay_2015 & "</TotalTaxPayments>")
            End If
            swSingleCoOwner.WriteLine("    </ScheduleIT>")
        End If

        sr.Close()
        swSingleCoOwner.Close()
    End Sub

    ''' <summary>
    ''' AY 2013-14: moves the deductor block of each StartStr entry ahead of the entry's two amount
    ''' lines. TempSEC 1 reads ScheduleTDS2, 2 ScheduleTCS (as edfunGeneral_TDS2_2014 chooses).
    ''' </summary>
    Private Sub edfunGeneral_TDS2(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)
        Dim LineStr, Held1, Held2 As String
        Dim StopStr As String = IIf(TempSEC = 1, "    </ScheduleTDS2>", "    </ScheduleTCS>")
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim sw As New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim sr As New StreamReader(_sourceStream)
        Do While sr.Peek > -1
            LineStr = sr.ReadLine
            If LineStr = StopStr Then Exit Do
            If InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(LineStr)
                Held1 = sr.ReadLine
                Held2 = sr.ReadLine
                LineStr = Held2
                If TempSEC = 1 Then
                    Held1 = Held1 & vbCrLf & Held2
                    Held2 = sr.ReadLine & vbCrLf & sr.ReadLine
                    LineStr = Held2
                End If
                Do While InStr(LineStr, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    LineStr = sr.ReadLine
                    sw.WriteLine(LineStr)
                Loop
                sw.WriteLine(Held1)
                sw.WriteLine(Held2)
                LineStr = sr.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then sw.WriteLine(LineStr)
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' ScheduleTCS from AY 2014-15: each TCSDetails entry gets its collector block first, then its
    ''' two amount lines (TotalTCS, AmtTCSClaimedThisYear).
    ''' </summary>
    Private Sub edfunGeneral_TCS2014(ByVal StartStr As String, ByVal EndStr As String)
        edfunGeneral_TDS2(StartStr, EndStr, 2)
    End Sub

    ''' <summary>
    ''' ScheduleTCS from AY 2018-19: the TCSDetails entry keeps the 2014 layout.
    ''' </summary>
    Private Sub edfunGeneral_TCS2018(ByVal StartStr As String, ByVal EndStr As String)
        edfunGeneral_TCS2014(StartStr, EndStr)
    End Sub
End Class
