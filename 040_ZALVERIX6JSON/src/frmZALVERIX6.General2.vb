' Rewrites one tagged section of the client's line-based XML return file into a companion "_Dup"
' file, adjusting it for the assessment year whose first four characters are in GlYear.
' edfunGeneral_2 skips lines until one contains StartStr, then passes each line through year- and
' section-gated rules. These rules drop, reorder, hold back or insert lines, or add values read
' from the efile and ret_dep1 tables through con, until the line containing EndStr has been
' handled. The duplicate file is opened for append, so each call adds its section to what is
' already there, and a call with flg True copies the result over ClientPath and deletes the
' duplicate.
Imports System.IO

Partial Public Class frmZALVERIX6
    Inherits Form

    ''' <summary>
    ''' StartStr and EndStr are found case-insensitively anywhere in a line, so a section tag with a
    ''' trailing space such as "&lt;ScheduleCYLA &gt;" picks which rules apply. Lines before the
    ''' StartStr line are never copied, and reading stops once a line containing EndStr has been
    ''' processed.
    ''' </summary>
    Private Sub edfunGeneral_2(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        ' Afin stays 0 until the first processed line does not contain EndStr; from then on the
        ' StartStr search is skipped and every line is processed.
        Dim Afin As Integer
        Dim Strin As String
        ' These four flags record which earlier-year loss block of ScheduleCFL has been opened;
        ' they are set in the Select Case below and cleared once their Loss string is written.
        Dim CreditftbAmountHeld As Boolean = False
        Dim CreditftbClaimedAmount As Boolean = False
        Dim CreditftbTaxCredited As Boolean = False
        Dim CreditftbAckNo As Boolean = False
        Dim CreditftbName As Boolean = False
        ' The savestr values carry lines that are emitted later than they were read; every rule
        ' using them is gated on StartStr, so within one call only one section's rules touch them.
        Dim savestr1 As String
        Dim savestr2 As String
        Dim savestr3 As String
        Dim flgSpecbus As Boolean = False
        Dim Flg43CProviso As Boolean = False
        Dim FlgOthSrcExclRaceHorseLottery As Boolean = False
        Dim Flg31a1 As Boolean = False
        Dim BusOrgTypeString As String = ""

        ' fs is a form-level field; closing myStreamReader at the end also closes it.
        fs = New FileStream(ClientPath, FileMode.Open)
        ' Append mode keeps whatever earlier calls wrote, so sections accumulate in the duplicate
        ' file.
        Dim myFileStream As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim fsWriter As New StreamWriter(myFileStream)

        Dim myStreamReader As New StreamReader(fs)
        Strin = ""
        savestr1 = ""
        savestr2 = ""
        savestr3 = ""
        flgSpecbus = False
        FlgOthSrcExclRaceHorseLottery = False

        ' Flg31a1 is fixed for the whole call; it turns on the depreciation-tag removal further
        ' down.
        If StartStr = "<ScheduleDOA >" And Val(Mid(GlYear, 1, 4)) >= 2018 Then
            Flg31a1 = True
        End If

        Dim RetFile As New ADODB.Recordset
        RetFile.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim BusOrg As New ADODB.Recordset
        BusOrg.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Do While myStreamReader.Peek() > -1
            Strin = myStreamReader.ReadLine()

            ' The empty branch lets every line through once Afin is 1; before that, non-matching
            ' lines are skipped without being written.
            If Afin = 1 Then
            ElseIf InStr(Strin, StartStr, vbTextCompare) = 0 Then
                Continue Do
            End If

            ' From 2019, a zeroed wrapper block is written before four ScheduleCYLA heads. For
            ' example "<SpeculationIncome>" gets <ProfGainUs115B>, an <IncCYLA> block of zero
            ' amounts and </ProfGainUs115B> ahead of it, and the original line is still written
            ' later by the general write.
            If Val(Mid(GlYear, 1, 4)) >= 2019 And StartStr = "<ScheduleCYLA >" And (Trim(Strin) = "<SpeculationIncome>" Or Trim(Strin) = "<LTCG10Per>" Or Trim(Strin) = "<OthSrcExclRaceHorseLottery>" Or Trim(Strin) = "<TotalLossSetOff>") Then
                If Trim(Strin) = "<SpeculationIncome>" Then
                    fsWriter.WriteLine("<ProfGainUs115B>")
                End If
                If Trim(Strin) = "<LTCG10Per>" Then
                    fsWriter.WriteLine("<STCGDTAARate>")
                End If
                If Trim(Strin) = "<OthSrcExclRaceHorseLottery>" Then
                    fsWriter.WriteLine("<LTCGDTAARate>")
                End If
                If Trim(Strin) = "<TotalLossSetOff>" Then
                    fsWriter.WriteLine("<IncOSDTAA>")
                End If

                fsWriter.WriteLine("<IncCYLA>")
                fsWriter.WriteLine("<IncOfCurYrUnderThatHead>" & "0" & "</IncOfCurYrUnderThatHead>")
                fsWriter.WriteLine("<HPlossCurYrSetoff>" & "0" & "</HPlossCurYrSetoff>")
                ' BusLossSetoff is included in the inserted block for three of the four heads but
                ' not for SpeculationIncome.
                If Trim(Strin) = "<LTCG10Per>" Or Trim(Strin) = "<OthSrcExclRaceHorseLottery>" Or Trim(Strin) = "<TotalLossSetOff>" Then
                    fsWriter.WriteLine("<BusLossSetoff>" & "0" & "</BusLossSetoff>")
                End If
                fsWriter.WriteLine("<OthSrcLossNoRaceHorseSetoff>" & "0" & "</OthSrcLossNoRaceHorseSetoff>")
                fsWriter.WriteLine("<IncOfCurYrAfterSetOff>" & "0" & "</IncOfCurYrAfterSetOff>")
                fsWriter.WriteLine("</IncCYLA>")
                If Trim(Strin) = "<SpeculationIncome>" Then
                    fsWriter.WriteLine("</ProfGainUs115B>")
                End If
                If Trim(Strin) = "<LTCG10Per>" Then
                    fsWriter.WriteLine("</STCGDTAARate>")
                End If
                If Trim(Strin) = "<OthSrcExclRaceHorseLottery>" Then
                    fsWriter.WriteLine("</LTCGDTAARate>")
                End If
                If Trim(Strin) = "<TotalLossSetOff>" Then
                    fsWriter.WriteLine("</IncOSDTAA>")
                End If
            End If

            ' flgSpecbus marks that a business-income head was opened, so the next zero
            ' BusLossSetoff line is treated below.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And (Trim(Strin) = "<BusProfExclSpecProf>" Or Trim(Strin) = "<SpeculationIncome>" Or Trim(Strin) = "<SpecifiedBusIncome>") Then
                flgSpecbus = True
            End If
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' The exact zero line is dropped and the next three lines are reordered. Lines A,
                ' B, C following it are written as C, A, B, and Strin is cleared so nothing more
                ' is written for this pass.
                If Trim(Strin) = "<BusLossSetoff>0</BusLossSetoff>" And flgSpecbus = True Then
                    Strin = ""
                    flgSpecbus = False
                    Strin = myStreamReader.ReadLine()
                    savestr1 = Strin
                    Strin = myStreamReader.ReadLine()
                    savestr2 = Strin
                    Strin = myStreamReader.ReadLine()
                    fsWriter.WriteLine(Strin)
                    fsWriter.WriteLine(savestr1)
                    fsWriter.WriteLine(savestr2)
                    savestr1 = ""
                    savestr2 = ""
                    Strin = ""
                End If
            End If

            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' Flg43CProviso marks a capital-gain or race-horse head; it stays set until a
                ' BusLossSetoff line is met.
                If (Trim(Strin) = "<STCG15Per>" Or Trim(Strin) = "<STCG30Per>" Or Trim(Strin) = "<STCGAppRate>" Or Trim(Strin) = "<LTCG10Per>" Or Trim(Strin) = "<LTCG20Per>" Or Trim(Strin) = "<ProfitFrmRaceHorse>") Then
                    Flg43CProviso = True
                End If
                ' InStr returns a position, and any nonzero value makes the condition true. For
                ' lines B (the BusLossSetoff line), X, Y, Z the output is Z, B, X, Y. The lines
                ' read here are written directly, without passing through the other rules or the
                ' EndStr test.
                If ((StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018) And InStr(Strin, "<BusLossSetoff>", vbTextCompare) And Flg43CProviso = True) Then
                    savestr1 = Strin
                    Flg43CProviso = False
                    Strin = myStreamReader.ReadLine()
                    savestr2 = Strin
                    Strin = myStreamReader.ReadLine()
                    savestr3 = Strin
                    Strin = myStreamReader.ReadLine()
                    fsWriter.WriteLine(Strin)
                    fsWriter.WriteLine(savestr1)
                    fsWriter.WriteLine(savestr2)
                    fsWriter.WriteLine(savestr3)
                    savestr1 = ""
                    savestr2 = ""
                    savestr3 = ""
                    Strin = ""
                End If
            End If

            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(Strin) = "<OthSrcExclRaceHorseLottery>" Then
                FlgOthSrcExclRaceHorseLottery = True
            End If
            ' For BusLossSetoff line B followed by X, Y, Z the output is Z, B, Y: X is read and
            ' discarded. This runs only if the previous rule did not already clear Strin.
            If ((StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018) And InStr(Strin, "<BusLossSetoff>", vbTextCompare) And FlgOthSrcExclRaceHorseLottery = True) Then
                savestr1 = Strin

                FlgOthSrcExclRaceHorseLottery = False
                Strin = myStreamReader.ReadLine()
                Strin = myStreamReader.ReadLine()
                savestr2 = Strin

                Strin = myStreamReader.ReadLine()
                fsWriter.WriteLine(Strin)
                fsWriter.WriteLine(savestr1)
                fsWriter.WriteLine(savestr2)

                savestr1 = ""
                savestr2 = ""
                savestr3 = ""
                Strin = ""
            End If

            'Notice Number Section 92CD
            If (((Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) <= 2014) Or Sec1399 = True) And StartStr = "<ReturnFileSec>" And InStr(Strin, "</ReturnFileSec>", vbTextCompare)) Then 'Notice Number Section 92CD
                ' Quotes in Glcode are doubled for the SQL literal. The static client-side cursor
                ' gives a usable RecordCount, only the first row's fields are read, and the lines
                ' written here come before the </ReturnFileSec> line, which the general write
                ' emits afterwards.
                RetFile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RetFile.RecordCount > 0 Then
                    If ((RetFile.Fields("txt1").Value & "" <> "") And Val(Mid(GlYear, 1, 4)) < 2014) Then
                        fsWriter.WriteLine("      <AckNoOriginalReturn>" & RetFile.Fields("txt1").Value & "" & "</AckNoOriginalReturn>")
                    End If
                    If RetFile.Fields("txt2").Value & "" <> "" Then
                        If (Val(Mid(GlYear, 1, 4)) >= 2019 And Sec1399 = True) Then
                            'Do Nothing
                        Else
                            fsWriter.WriteLine("      <NoticeNo>" & RetFile.Fields("txt2").Value & "" & "</NoticeNo>")
                        End If
                    End If
                    ' Of the years reaching this block, NoticeDate is written only for 2012 to
                    ' 2015, and 2015 gets here only when Sec1399 is True.
                    If (Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) <= 2014) Or Val(Mid(GlYear, 1, 4)) = 2015 Then
                        fsWriter.WriteLine("      <NoticeDate>" & MdaDate(RetFile.Fields("date1").Value & "") & "</NoticeDate>")
                    End If
                End If
                RetFile.Close()
            End If

            'Notice Number Section 92CD
            If (Val(Mid(GlYear, 1, 4)) = 2015 And Sec1399 = False And StartStr = "<ReturnFileSec>") And InStr(Strin, "</ReturnFileSec>", vbTextCompare) Then 'Notice Number Section 92CD
                ' For 2015 without Sec1399 the previous block is skipped, so this one supplies
                ' only the notice date before </ReturnFileSec>.
                RetFile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RetFile.RecordCount > 0 Then
                    fsWriter.WriteLine("      <NoticeDate>" & MdaDate(RetFile.Fields("date1").Value & "") & "</NoticeDate>")
                End If
                RetFile.Close()
            End If

            If (Val(Mid(GlYear, 1, 4)) > 2015 And StartStr = "<ReturnType>") And InStr(Strin, "</ReturnType>", vbTextCompare) Then
                RetFile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RetFile.RecordCount > 0 Then
                    ' When txt1 holds a receipt number, the original ReturnType line is replaced
                    ' by a fresh one built from GLRetType plus receipt and filing-date lines.
                    ' Otherwise only a notice date is added, if date1 has one.
                    If RetFile.Fields("txt1").Value & "" <> "" Then
                        fsWriter.WriteLine("      <ReturnType>" & GLRetType & "" & "</ReturnType>")
                        fsWriter.WriteLine("      <ReceiptNo>" & RetFile.Fields("txt1").Value & "" & "</ReceiptNo>")
                        fsWriter.WriteLine("      <OrigRetFiledDate>" & MdaDate(RetFile.Fields("date3").Value & "") & "</OrigRetFiledDate>")
                        'For 2015 AY there is no condition of section 92CD of income tax
                        If ((Sec1399 Or Sec92CD) And Val(Mid(GlYear, 1, 4)) <> 2015) Then
                            fsWriter.WriteLine("      <NoticeDateUnderSec>" & MdaDate(RetFile.Fields("date1").Value & "") & "</NoticeDateUnderSec>")
                        End If
                        ' Clearing Strin stops the original </ReturnType> line from also being
                        ' written by the general write.
                        Strin = ""
                    Else
                        If RetFile.Fields("date1").Value & "" <> "" Then
                            ' With Sec153 the original line is written first, so the notice date
                            ' follows it. Without Sec153 the notice date is written first and the
                            ' original line comes after it through the general write.
                            If Sec153 = True And Val(Mid(GlYear, 1, 4)) >= 2016 Then
                                fsWriter.WriteLine(Strin)
                                Strin = ""
                            End If
                            fsWriter.WriteLine("      <NoticeDateUnderSec>" & MdaDate(RetFile.Fields("date1").Value & "") & "</NoticeDateUnderSec>")
                        End If
                    End If
                End If
                RetFile.Close()
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2018 And StartStr = "<ScheduleCFL >" Then

                ' The comparison is on the trimmed line, so only a line holding exactly the
                ' opening tag sets a flag.
                Select Case Trim(Strin)
                    Case "<LossCFFromPrev4thYearFromAY>"
                        CreditftbAmountHeld = True
                    Case "<LossCFFromPrev3rdYearFromAY>"
                        CreditftbClaimedAmount = True
                    Case "<LossCFFromPrev2ndYearFromAY>"
                        CreditftbTaxCredited = True
                    Case "<LossCFFromPrevYrToAY>"
                        CreditftbAckNo = True
                End Select

                ' The search text lacks "<", so both the opening and closing LossFrmSpecifiedBusCF
                ' tags match. The ElseIf chain writes at most one Loss string per matching line,
                ' checking the flag set by LossCFFromPrevYrToAY first and
                ' LossCFFromPrev4thYearFromAY last. A flag whose Loss string is empty stays set.
                If InStr(Strin, "LossFrmSpecifiedBusCF>", vbTextCompare) Then
                    If CreditftbAckNo = True And Loss1 <> "" Then
                        fsWriter.WriteLine(Loss1)
                        CreditftbAckNo = False
                    ElseIf CreditftbTaxCredited = True And Loss2 <> "" Then
                        fsWriter.WriteLine(Loss2)
                        CreditftbTaxCredited = False
                    ElseIf CreditftbClaimedAmount = True And Loss3 <> "" Then
                        fsWriter.WriteLine(Loss3)
                        CreditftbClaimedAmount = False
                    ElseIf CreditftbAmountHeld = True And Loss4 <> "" Then
                        fsWriter.WriteLine(Loss4)
                        CreditftbAmountHeld = False

                    End If

                End If

            End If

            'omit the additional depreciation tags
            If Flg31a1 = True And (InStr(Strin, "WDVFirstDayOfPrevYr>", vbTextCompare) Or InStr(Strin, "AddlnDeprOnGT180DayAdditions>", vbTextCompare) Or InStr(Strin, "AddlnDeprOnLessThan180DayAdditions>", vbTextCompare) Or InStr(Strin, "AddlnDeprOnAssetLessThan180Days>", vbTextCompare) Or InStr(Strin, "<AddlnDeprDuringYearAdditions>", vbTextCompare)) Then
                ' The cleared line is then skipped by the non-empty check before the general
                ' write, which removes these tags from the output.
                Strin = ""

            End If
            ' These are the two lines held back after </AmtOfTaxWithCred>, so they end up just
            ' before the schedule's closing line.
            If ((Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = "<ScheduleMATC >") And InStr(Strin, "</ScheduleMATC>", vbTextCompare)) Then
                fsWriter.WriteLine(savestr1)
                fsWriter.WriteLine(savestr2)
            End If

            ' Because this branch bypasses the general write, the CompSharePercent line is not
            ' written here. It is emitted after the address block's closing tag further down.
            If (Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<HoldingStatus>") And InStr(Strin, "<CompSharePercent>", vbTextCompare) Then
                savestr1 = Strin
            ElseIf (Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<ScheduleBA >") And InStr(Strin, "</AssetOutsideIndiaFlg>", vbTextCompare) Then
                savestr1 = Strin
            Else
                If (Val(Mid(GlYear, 1, 4)) >= 2012 And (StartStr = "<ScheduleBA >" And InStr(Strin, "</ScheduleBA>", vbTextCompare) Or StartStr = "<ZALVERIXScheduleUD >" And InStr(Strin, "</ZALVERIXScheduleUD>", vbTextCompare))) Then
                    fsWriter.WriteLine(savestr1)
                End If
                ' Only a line equal to EndStr after trimming starts this; BusOrgTypeString was
                ' captured from an earlier BusOrgType line in the same section.
                If Val(Mid(GlYear, 1, 4)) >= 2012 And EndStr = "</BusOrganisation>" And Trim(Strin) = Trim(EndStr) Then
                    If Trim(BusOrgTypeString) = "<BusOrgType>AMALGAMATING</BusOrgType>" Then
                        BusOrg.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(BusOrgTypeString) = "<BusOrgType>AMALGAMATED</BusOrgType>" Then
                        BusOrg.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(BusOrgTypeString) = "<BusOrgType>DEMERGED</BusOrgType>" Then
                        BusOrg.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(BusOrgTypeString) = "<BusOrgType>RESULTING</BusOrgType>" Then
                        BusOrg.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    End If
                    ' If the saved type matches none of the four values, no query runs, the
                    ' recordset stays closed and nothing is added.
                    If BusOrg.State = ADODB.ObjectStateEnum.adStateOpen Then
                        If BusOrg.RecordCount > 0 Then
                            BusOrg.MoveFirst()
                            Do While Not BusOrg.EOF
                                fsWriter.WriteLine("        <BusOrgPAN>" & BusOrg.Fields("fig_1").Value & "" & "</BusOrgPAN>")
                                If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                                    fsWriter.WriteLine("        <AddressDetailWithZipCode>")
                                Else
                                    fsWriter.WriteLine("        <AddressDetail>")
                                End If

                                fsWriter.WriteLine("            <AddrDetail>" & BusOrg.Fields("descr").Value & "" & "</AddrDetail>")
                                fsWriter.WriteLine("            <CityOrTownOrDistrict>" & BusOrg.Fields("city").Value & "" & "</CityOrTownOrDistrict>")
                                fsWriter.WriteLine("            <StateCode>" & BusOrg.Fields("state").Value & "" & "</StateCode>")
                                fsWriter.WriteLine("            <CountryCode>91</CountryCode>")
                                fsWriter.WriteLine("            <PinCode>" & BusOrg.Fields("pin").Value & "" & "</PinCode>")
                                If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                                    fsWriter.WriteLine("        </AddressDetailWithZipCode>")
                                Else
                                    fsWriter.WriteLine("        </AddressDetail>")
                                End If
                                ' With two rows the output is PAN1 and address1, then
                                ' "</BusOrganisation>", "<BusOrganisation>", the type line and
                                ' CompName2, then PAN2 and address2. The closing line written
                                ' later by the general write ends the last block, and the first
                                ' row's name is not written here.
                                If BusOrg.RecordCount > 1 Then
                                    BusOrg.MoveNext()
                                    If Not BusOrg.EOF Then
                                        fsWriter.WriteLine(Strin)
                                        ' Removing the slash turns the closing tag into the
                                        ' matching opening tag.
                                        fsWriter.WriteLine(Replace(Strin, "/", ""))
                                        fsWriter.WriteLine(BusOrgTypeString)

                                        fsWriter.WriteLine("<CompName>" & BusOrg.Fields("name").Value & "" & "</CompName>")
                                    End If
                                Else
                                    BusOrg.MoveNext()

                                End If
                            Loop
                        End If
                        BusOrg.Close()

                    End If
                End If
                ' The type line is captured and is still written by the general write just below.
                If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<BusOrganisation>" And InStr(Strin, "BusOrgType", vbTextCompare) Then
                    BusOrgTypeString = Strin
                End If

                ' Lines cleared by the rules above are dropped here.
                If Strin <> "" Then
                    fsWriter.WriteLine(Strin)
                End If
            End If
            ' The withheld CompSharePercent line follows the address closing tag, which the
            ' general write has already emitted; 2017 onward uses the zip-code element instead.
            If savestr1 <> "" And Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2017 And StartStr = "<HoldingStatus>" And InStr(Strin, "</AddressDetail>", vbTextCompare) Then
                fsWriter.WriteLine(savestr1)
                savestr1 = ""
            End If
            If savestr1 <> "" And Val(Mid(GlYear, 1, 4)) >= 2017 And StartStr = "<HoldingStatus>" And InStr(Strin, "</AddressDetailWithZipCode>", vbTextCompare) Then
                fsWriter.WriteLine(savestr1)
                savestr1 = ""
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = Trim(Strin) And Trim(Strin) = "<ZALVERIXScheduleUD >" And Val(Mid(GlYear, 1, 4)) < 2014 Then
                ' Before 2014, the line after the opening ZALVERIXScheduleUD tag is held back and
                ' written just before </ZALVERIXScheduleUD>.
                savestr1 = myStreamReader.ReadLine()
            End If

            ' The two lines after </AmtOfTaxWithCred> are read without any rules applied and are
            ' written just before </ScheduleMATC>.
            If ((Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = "<ScheduleMATC >") And InStr(Strin, "</AmtOfTaxWithCred>", vbTextCompare)) Then
                savestr1 = myStreamReader.ReadLine()
                savestr2 = myStreamReader.ReadLine()
            End If
            If ((Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<EducationCess>") And InStr(Strin, "</GrossTaxLiability>", vbTextCompare)) Then
                ' Both tag names in the line are replaced, so
                ' "<GrossTaxLiability>500</GrossTaxLiability>" yields a GrossTaxPayable line, a
                ' zero CreditUS115JD line and a TaxPaidUnderCredit line, all after the original
                ' line.
                fsWriter.WriteLine(Replace(Strin, "GrossTaxLiability", "GrossTaxPayable"))
                fsWriter.WriteLine(" <CreditUS115JD>0</CreditUS115JD>")
                fsWriter.WriteLine(Replace(Strin, "GrossTaxLiability", "TaxPaidUnderCredit"))
            End If

            ' The test uses Strin after all the rules above, so a line cleared or consumed by them
            ' does not end the loop here.
            If InStr(Strin, EndStr, vbTextCompare) Then
                Exit Do
            Else
                Afin = 1
            End If
        Loop

        myStreamReader.Close()
        fsWriter.Close()
        ' The duplicate, holding every section appended so far, overwrites ClientPath and is then
        ' deleted.
        If flg Then
            Dim fileCopy As New FileInfo(ClientPath & "_Dup")

            Dim fileMain As FileInfo = fileCopy.CopyTo(ClientPath, True)
            fileCopy.Delete()

        End If
    End Sub
End Class
