Imports ADODB
Imports System.IO
Imports VB = Microsoft.VisualBasic

' Form routines that FillMainForm/FillMainForm_2019 call and this part lacks, ported from the sibling
' programs' namesakes (033_ZALVERIX3JSON: GenAADHAR, GenAL17, GenBank_2015, ADDSTR, edfunGeneral_H_2015/2017,
' GenSchDI with GenSchDI1/2/3, FillScheduleD2020, ScheduleFSI_2014_Details; 038_ZALVERIX5: ADDManu, NoBooks_2018, Pres_2019,
' ICDS, CorrTrading, Schedule80IA_2014, Schedule80IC_2014, F_BSXML_2019), with this
' program's connection `con` and its ITR-4/ITR-3 rows (d_type BS_4/PL_4/OI_4).
Partial Public Class ZalverixJsonForm

    ''' <summary>
    ''' Writes the Aadhaar and passport lines from the first ret_1 row for Glcode. Years are read
    ''' from the first four characters of Glyear; Val gives 0 for non-digits, so a blank year counts
    ''' as before 2017.
    ''' </summary>
    Private Sub GenAADHAR()
        Dim _sourceStream As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ts As New StreamWriter(_sourceStream)
        Dim TempSTR As String = ""

        Dim gblRecordSet As New ADODB.Recordset
        gblRecordSet.CursorLocation = CLng(CursorLocationEnum.adUseClient)
        Dim flgb As Boolean = False
        gblRecordSet.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If gblRecordSet.RecordCount > 0 Then
            gblRecordSet.MoveFirst()
            If gblRecordSet.Fields("old_ward").Value & "" <> "" Then
                If Val(Mid(Glyear, 1, 4)) < 2017 Then
                    TempSTR = "<AadhaarCardFlg>Y</AadhaarCardFlg>"
                    ts.WriteLine(TempSTR)
                End If
                ' From 2017, a value longer than 20 characters is written as an enrolment ID. For
                ' example, a 28-character value in 2018 becomes AadhaarEnrolmentId, while a
                ' 12-digit value stays AadhaarCardNo. Before 2017 it is always AadhaarCardNo.
                If Len(gblRecordSet.Fields("old_ward").Value & "") > 20 And Val(Mid(Glyear, 1, 4)) >= 2017 Then
                    TempSTR = "<AadhaarEnrolmentId>" & gblRecordSet.Fields("old_ward").Value & "</AadhaarEnrolmentId>"
                Else
                    TempSTR = "<AadhaarCardNo>" & gblRecordSet.Fields("old_ward").Value & "</AadhaarCardNo>"
                End If
                ts.WriteLine(TempSTR)
                flgb = True
            End If
        End If
        ' Flag N is written only when no Aadhaar value was written.
        If flgb = False And Val(Mid(Glyear, 1, 4)) < 2017 Then
            TempSTR = "<AadhaarCardFlg>N</AadhaarCardFlg>"
            ts.WriteLine(TempSTR)
        End If
        ' The passport number is written only before 2017, and only when the field is not empty.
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
    ''' Reads the client's Sch_AL figures keyed by slno and appends the ScheduleAL XML fragment to
    ''' the output file. Immovable slots are 3, 4, 25–27, 50–59 and 101–115. Movable slots are 7–14,
    ''' interest-in-firm slots are 29–33 and 60–69, and the liability slot is 16.
    ''' </summary>
    Private Sub GenAL17()

        ' Append mode adds this schedule after whatever the file already holds. No XML declaration
        ' or root element is written here, so the enclosing document is produced elsewhere.
        Dim fs1 As FileStream = New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw1 As StreamWriter = New StreamWriter(fs1)
        Dim strin As String = ""

        'Schedule AL start

        Dim rs4 As New ADODB.Recordset
        ' This holds the slno of the slot being emitted and is reused as the key of the per-slot
        ' query in both loops.
        Dim imtype As Integer
        Dim schf1 As Double = 0
        Dim schf2 As Double = 0
        Dim schf7 As Double = 0
        Dim schf8 As Double = 0
        Dim schf9 As Double = 0
        Dim schf10 As Double = 0
        Dim schf11 As Double = 0
        Dim schf12 As Double = 0
        Dim schf13 As Double = 0
        Dim schf14 As Double = 0
        Dim schf15 As Double = 0
        Dim schf16 As Double = 0
        Dim schf25 As Double = 0
        Dim schf26 As Double = 0
        Dim schf27 As Double = 0
        Dim schf29 As Double = 0
        Dim schf30 As Double = 0
        Dim schf31 As Double = 0
        Dim schf32 As Double = 0
        Dim schf33 As Double = 0
        Dim schf60 As Double = 0
        Dim schf61 As Double = 0
        Dim schf62 As Double = 0
        Dim schf63 As Double = 0
        Dim schf64 As Double = 0
        Dim schf65 As Double = 0
        Dim schf66 As Double = 0
        Dim schf67 As Double = 0
        Dim schf68 As Double = 0
        Dim schf69 As Double = 0

        Dim schf50 As Double = 0
        Dim schf51 As Double = 0
        Dim schf52 As Double = 0
        Dim schf53 As Double = 0
        Dim schf54 As Double = 0
        Dim schf55 As Double = 0
        Dim schf56 As Double = 0
        Dim schf57 As Double = 0
        Dim schf58 As Double = 0
        Dim schf59 As Double = 0


        Dim schf101 As Double = 0
        Dim schf102 As Double = 0
        Dim schf103 As Double = 0
        Dim schf104 As Double = 0
        Dim schf105 As Double = 0
        Dim schf106 As Double = 0
        Dim schf107 As Double = 0
        Dim schf108 As Double = 0
        Dim schf109 As Double = 0
        Dim schf110 As Double = 0
        Dim schf111 As Double = 0
        Dim schf112 As Double = 0
        Dim schf113 As Double = 0
        Dim schf114 As Double = 0
        Dim schf115 As Double = 0

        ' A client-side cursor makes RecordCount return the real row count that the test below
        ' relies on.
        rs4.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only this client's Sch_AL rows are read. Glcode is trimmed and its quotes are doubled so
        ' it stays inside the SQL literal. The mode arguments are a static cursor with
        ' optimistic locking.
        rs4.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(Glcode), "'", "''") + "' and d_type='Sch_AL'" + " order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs4.RecordCount > 0 Then
            rs4.MoveFirst()
            While (rs4.EOF <> True)
                ' A null or non-numeric slno becomes 0 through Val, which matches no branch, so
                ' the row is ignored. If two rows share a slno, the later one read overwrites the
                ' earlier figure.
                Dim slnum As Double = Val(rs4.Fields("slno").Value & "")
                If slnum = 3 Then
                    schf1 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 4 Then
                    schf2 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 7 Then
                    schf7 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 8 Then
                    schf8 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 9 Then
                    schf9 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 10 Then
                    schf10 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 11 Then
                    schf11 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 12 Then
                    schf12 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 13 Then
                    schf13 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 14 Then
                    schf14 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 15 Then
                    schf15 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 16 Then
                    schf16 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 25 Then
                    schf25 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 26 Then
                    schf26 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 27 Then
                    schf27 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 29 Then
                    schf29 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 30 Then
                    schf30 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 31 Then
                    schf31 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 32 Then
                    schf32 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 33 Then
                    schf33 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 60 Then
                    schf60 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 61 Then
                    schf61 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 62 Then
                    schf62 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 63 Then
                    schf63 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 64 Then
                    schf64 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 65 Then
                    schf65 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 66 Then
                    schf66 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 67 Then
                    schf67 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 68 Then
                    schf68 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 69 Then
                    schf69 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 50 Then
                    schf50 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 51 Then
                    schf51 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 52 Then
                    schf52 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 53 Then
                    schf53 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 54 Then
                    schf54 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 55 Then
                    schf55 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 56 Then
                    schf56 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 57 Then
                    schf57 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 58 Then
                    schf58 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 59 Then
                    schf59 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 101 Then
                    schf101 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 102 Then
                    schf102 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 103 Then
                    schf103 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 104 Then
                    schf104 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 105 Then
                    schf105 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 106 Then
                    schf106 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 107 Then
                    schf107 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 108 Then
                    schf108 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 109 Then
                    schf109 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 110 Then
                    schf110 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 111 Then
                    schf111 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 112 Then
                    schf112 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 113 Then
                    schf113 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 114 Then
                    schf114 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 115 Then
                    schf115 = Val(rs4.Fields("figure").Value & "")
                End If
                rs4.MoveNext()
            End While

        End If
        ' The recordset must be closed before the loops reopen it for each slot.
        rs4.Close()

        ' The schedule is written only when some read slot is nonzero and the first four
        ' characters of Glyear give a year of 2017 or later. Otherwise control jumps to L2 and the
        ' file only gets closed. A nonzero liability in slot 16 alone does not start the schedule.
        If (schf1 <> 0 Or schf2 <> 0 Or schf7 <> 0 Or schf8 <> 0 Or schf9 <> 0 Or schf10 <> 0 Or schf11 <> 0 Or schf12 <> 0 Or schf13 <> 0 Or schf14 <> 0 Or schf15 <> 0 Or schf16 <> 0 Or schf25 <> 0 Or schf26 <> 0 Or schf27 <> 0 Or schf29 <> 0 Or schf30 <> 0 Or schf31 <> 0 Or schf32 <> 0 Or schf33 <> 0 Or schf60 <> 0 Or schf61 <> 0 Or schf62 <> 0 Or schf63 <> 0 Or schf64 <> 0 Or schf65 <> 0 Or schf66 <> 0 Or schf67 <> 0 Or schf68 <> 0 Or schf69 <> 0 Or schf50 <> 0 Or schf51 <> 0 Or schf52 <> 0 Or schf53 <> 0 Or schf54 <> 0 Or schf55 <> 0 Or schf56 <> 0 Or schf57 <> 0 Or schf58 <> 0 Or schf59 <> 0) And Val(Mid(Glyear, 1, 4)) >= 2017 Then
        ElseIf (schf101 <> 0 Or schf102 <> 0 Or schf103 <> 0 Or schf104 <> 0 Or schf105 <> 0 Or schf106 <> 0 Or schf107 <> 0 Or schf108 <> 0 Or schf109 <> 0 Or schf110 <> 0 Or schf111 <> 0 Or schf112 <> 0 Or schf113 <> 0 Or schf114 <> 0 Or schf115 <> 0) And Val(Mid(Glyear, 1, 4)) >= 2017 Then
        Else
            GoTo L2
        End If

        ' ScheduleAL must be opened only after the check above, because the early exit skips the
        ' closing tag at the end.
        strin = "<ScheduleAL>"
        sw1.WriteLine(strin)

        Dim immest As Double = 0
        ' This tests the sum of the immovable slots. A single nonzero slot, such as 3 = 2500000,
        ' makes the sum nonzero and selects this branch.
        If (schf1 + schf2 + schf25 + schf26 + schf27 + schf50 + schf51 + schf52 + schf53 + schf54 + schf55 + schf56 + schf57 + schf58 + schf59 + schf101 + schf102 + schf103 + schf104 + schf105 + schf106 + schf107 + schf108 + schf109 + schf110 + schf111 + schf112 + schf113 + schf114 + schf115) <> 0 Then
            ' Only years before 2019 carry ImmovableFlag. From 2019 on, only the detail blocks are
            ' written.
            If Val(Mid(Glyear, 1, 4)) < 2019 Then
                strin = "<ImmovableFlag>Y</ImmovableFlag>"
                sw1.WriteLine(strin)
            End If

            ' Each pass takes the first nonzero slot in the fixed order 3, 4, 25, 26, 27, 50–59,
            ' 101–115 and zeroes it, so the next pass moves on and the loop ends once all are
            ' zero. Skipping the reset would repeat one slot forever. Output follows this order,
            ' not database order.
            While (1 = 1)
                If schf1 <> 0 Then
                    imtype = 3
                    immest = schf1
                    schf1 = 0
                ElseIf schf2 <> 0 Then
                    imtype = 4
                    immest = schf2
                    schf2 = 0
                ElseIf schf25 <> 0 Then
                    imtype = 25
                    immest = schf25
                    schf25 = 0
                ElseIf schf26 <> 0 Then
                    imtype = 26
                    immest = schf26
                    schf26 = 0
                ElseIf schf27 <> 0 Then
                    imtype = 27
                    immest = schf27
                    schf27 = 0
                ElseIf schf50 <> 0 Then
                    imtype = 50
                    immest = schf50
                    schf50 = 0
                ElseIf schf51 <> 0 Then
                    imtype = 51
                    immest = schf51
                    schf51 = 0
                ElseIf schf52 <> 0 Then
                    imtype = 52
                    immest = schf52
                    schf52 = 0
                ElseIf schf53 <> 0 Then
                    imtype = 53
                    immest = schf53
                    schf53 = 0
                ElseIf schf54 <> 0 Then
                    imtype = 54
                    immest = schf54
                    schf54 = 0
                ElseIf schf55 <> 0 Then
                    imtype = 55
                    immest = schf55
                    schf55 = 0
                ElseIf schf56 <> 0 Then
                    imtype = 56
                    immest = schf56
                    schf56 = 0
                ElseIf schf57 <> 0 Then
                    imtype = 57
                    immest = schf57
                    schf57 = 0
                ElseIf schf58 <> 0 Then
                    imtype = 58
                    immest = schf58
                    schf58 = 0
                ElseIf schf59 <> 0 Then
                    imtype = 59
                    immest = schf59
                    schf59 = 0
                ElseIf schf101 <> 0 Then
                    imtype = 101
                    immest = schf101
                    schf101 = 0
                ElseIf schf102 <> 0 Then
                    imtype = 102
                    immest = schf102
                    schf102 = 0
                ElseIf schf103 <> 0 Then
                    imtype = 103
                    immest = schf103
                    schf103 = 0
                ElseIf schf104 <> 0 Then
                    imtype = 104
                    immest = schf104
                    schf104 = 0
                ElseIf schf105 <> 0 Then
                    imtype = 105
                    immest = schf105
                    schf105 = 0
                ElseIf schf106 <> 0 Then
                    imtype = 106
                    immest = schf106
                    schf106 = 0
                ElseIf schf107 <> 0 Then
                    imtype = 107
                    immest = schf107
                    schf107 = 0
                ElseIf schf108 <> 0 Then
                    imtype = 108
                    immest = schf108
                    schf108 = 0
                ElseIf schf109 <> 0 Then
                    imtype = 109
                    immest = schf109
                    schf109 = 0
                ElseIf schf110 <> 0 Then
                    imtype = 110
                    immest = schf110
                    schf110 = 0
                ElseIf schf111 <> 0 Then
                    imtype = 111
                    immest = schf111
                    schf111 = 0
                ElseIf schf112 <> 0 Then
                    imtype = 112
                    immest = schf112
                    schf112 = 0
                ElseIf schf113 <> 0 Then
                    imtype = 113
                    immest = schf113
                    schf113 = 0
                ElseIf schf114 <> 0 Then
                    imtype = 114
                    immest = schf114
                    schf114 = 0
                ElseIf schf115 <> 0 Then
                    imtype = 115
                    immest = schf115
                    schf115 = 0
                Else
                    Exit While
                End If

                'Schedule AL assets

                rs4.Open("select * from ret_taxauditnew where code  = '" + Replace(Trim(Glcode), "'", "''") + "' and d_type='Sch_AL' and slno = " & imtype, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ' The slot's row is fetched again for its description and address. If it is gone,
                ' nothing is written for the slot and its amount is dropped. If several rows share
                ' the slno, the text comes from the first row, while the amount came from the last
                ' row read in the first pass.
                If rs4.RecordCount > 0 Then

                    sw1.WriteLine("<ImmovableDetails>")
                    ' A null descr2 yields an empty Description element rather than an error,
                    ' because of the join with "".
                    sw1.WriteLine("<Description>" & rs4.Fields("descr2").Value & "" & "</Description>")

                    sw1.WriteLine("<AddressAL>")
                    ' Each address element is omitted when its field is empty or null, since a
                    ' null joined with "" becomes "". A row with no address fields still produces
                    ' an empty AddressAL element.
                    If (rs4.Fields("Add1").Value & "") <> "" Then
                        sw1.WriteLine("<ResidenceNo>" & rs4.Fields("Add1").Value & "</ResidenceNo>")
                    End If
                    If (rs4.Fields("Add2").Value & "") <> "" Then
                        sw1.WriteLine("<ResidenceName>" & rs4.Fields("Add2").Value & "</ResidenceName>")
                    End If
                    If (rs4.Fields("Add3").Value & "") <> "" Then
                        sw1.WriteLine("<RoadOrStreet>" & rs4.Fields("Add3").Value & "</RoadOrStreet>")
                    End If
                    If (rs4.Fields("Add4").Value & "") <> "" Then
                        sw1.WriteLine("<LocalityOrArea>" & rs4.Fields("Add4").Value & "</LocalityOrArea>")
                    End If
                    If (rs4.Fields("Add5").Value & "") <> "" Then
                        sw1.WriteLine("<CityOrTownOrDistrict>" & rs4.Fields("Add5").Value & "</CityOrTownOrDistrict>")
                    End If
                    If (rs4.Fields("Add6").Value & "") <> "" Then
                        sw1.WriteLine("<StateCode>" & rs4.Fields("Add6").Value & "</StateCode>")
                    End If
                    If (rs4.Fields("Add7").Value & "") <> "" Then
                        sw1.WriteLine("<CountryCode>" & rs4.Fields("Add7").Value & "</CountryCode>")
                    End If
                    If (rs4.Fields("Add8").Value & "") <> "" Then
                        sw1.WriteLine("<PinCode>" & rs4.Fields("Add8").Value & "</PinCode>")
                    End If
                    sw1.WriteLine("</AddressAL>")
                    ' The amount comes from the first pass, not from the re-fetched row.
                    sw1.WriteLine("<Amount>" & immest & "</Amount>")

                    sw1.WriteLine("</ImmovableDetails>")
                End If
                rs4.Close()
            End While

        Else
            If Val(Mid(Glyear, 1, 4)) < 2019 Then
                strin = "<ImmovableFlag>N</ImmovableFlag>"
                sw1.WriteLine(strin)
            End If
        End If

        ' All eight movable elements are always written, with 0 for any slot that had no row.
        strin = "<MovableAsset>"
        sw1.WriteLine(strin)

        strin = "<DepositsInBank>" & schf7 & "</DepositsInBank>"
        sw1.WriteLine(strin)

        strin = "<SharesAndSecurities>" & schf8 & "</SharesAndSecurities>"
        sw1.WriteLine(strin)

        strin = "<InsurancePolicies>" & schf9 & "</InsurancePolicies>"
        sw1.WriteLine(strin)

        strin = "<LoansAndAdvancesGiven>" & schf10 & "</LoansAndAdvancesGiven>"
        sw1.WriteLine(strin)

        strin = "<CashInHand>" & schf11 & "</CashInHand>"
        sw1.WriteLine(strin)

        strin = "<JewelleryBullionEtc>" & schf12 & "</JewelleryBullionEtc>"
        sw1.WriteLine(strin)

        strin = "<ArchCollDrawPaintSulpArt>" & schf13 & "</ArchCollDrawPaintSulpArt>"
        sw1.WriteLine(strin)

        strin = "<VehiclYachtsBoatsAircrafts>" & schf14 & "</VehiclYachtsBoatsAircrafts>"
        sw1.WriteLine(strin)

        strin = "</MovableAsset>"
        sw1.WriteLine(strin)

        Dim intrsgo As Double = 0
        ' This branch is taken only if the interest slots sum to nonzero.
        If (schf29 + schf30 + schf31 + schf32 + schf33 + schf60 + schf61 + schf62 + schf63 + schf64 + schf65 + schf66 + schf67 + schf68 + schf69) <> 0 Then
            strin = "<InterstAOPFlag>Y</InterstAOPFlag>"
            sw1.WriteLine(strin)

            While (1 = 1)
                If schf29 <> 0 Then
                    imtype = 29
                    intrsgo = schf29
                    schf29 = 0
                ElseIf schf30 <> 0 Then
                    imtype = 30
                    intrsgo = schf30
                    schf30 = 0
                ElseIf schf31 <> 0 Then
                    imtype = 31
                    intrsgo = schf31
                    schf31 = 0
                ElseIf schf32 <> 0 Then
                    imtype = 32
                    intrsgo = schf32
                    schf32 = 0
                ElseIf schf33 <> 0 Then
                    imtype = 33
                    intrsgo = schf33
                    schf33 = 0
                ElseIf schf60 <> 0 Then
                    imtype = 60
                    intrsgo = schf60
                    schf60 = 0
                ElseIf schf61 <> 0 Then
                    imtype = 61
                    intrsgo = schf61
                    schf61 = 0
                ElseIf schf62 <> 0 Then
                    imtype = 62
                    intrsgo = schf62
                    schf62 = 0
                ElseIf schf63 <> 0 Then
                    imtype = 63
                    intrsgo = schf63
                    schf63 = 0
                ElseIf schf64 <> 0 Then
                    imtype = 64
                    intrsgo = schf64
                    schf64 = 0
                ElseIf schf65 <> 0 Then
                    imtype = 65
                    intrsgo = schf65
                    schf65 = 0
                ElseIf schf66 <> 0 Then
                    imtype = 66
                    intrsgo = schf66
                    schf66 = 0
                ElseIf schf67 <> 0 Then
                    imtype = 67
                    intrsgo = schf67
                    schf67 = 0
                ElseIf schf68 <> 0 Then
                    imtype = 68
                    intrsgo = schf68
                    schf68 = 0
                ElseIf schf69 <> 0 Then
                    imtype = 69
                    intrsgo = schf69
                    schf69 = 0
                Else
                    Exit While
                End If

                ' This works like the immovable loop. A slot whose row cannot be re-fetched is
                ' skipped, together with its investment figure.
                rs4.Open("select * from ret_taxauditnew where code  = '" + Replace(Trim(Glcode), "'", "''") + "' and d_type='Sch_AL' and slno = " & imtype, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs4.RecordCount > 0 Then
                    sw1.WriteLine("<InterestHeldInaAsset>")
                    sw1.WriteLine("<NameOfFirm>" & rs4.Fields("descr2").Value & "</NameOfFirm>")


                    sw1.WriteLine("<AddressAL>")
                    If (rs4.Fields("Add1").Value & "") <> "" Then
                        sw1.WriteLine("<ResidenceNo>" & rs4.Fields("Add1").Value & "</ResidenceNo>")
                    End If
                    If (rs4.Fields("Add2").Value & "") <> "" Then
                        sw1.WriteLine("<ResidenceName>" & rs4.Fields("Add2").Value & "</ResidenceName>")
                    End If
                    If (rs4.Fields("Add3").Value & "") <> "" Then
                        sw1.WriteLine("<RoadOrStreet>" & rs4.Fields("Add3").Value & "</RoadOrStreet>")
                    End If
                    If (rs4.Fields("Add4").Value & "") <> "" Then
                        sw1.WriteLine("<LocalityOrArea>" & rs4.Fields("Add4").Value & "</LocalityOrArea>")
                    End If
                    If (rs4.Fields("Add5").Value & "") <> "" Then
                        sw1.WriteLine("<CityOrTownOrDistrict>" & rs4.Fields("Add5").Value & "</CityOrTownOrDistrict>")
                    End If
                    If (rs4.Fields("Add6").Value & "") <> "" Then
                        sw1.WriteLine("<StateCode>" & rs4.Fields("Add6").Value & "</StateCode>")
                    End If
                    If (rs4.Fields("Add7").Value & "") <> "" Then
                        sw1.WriteLine("<CountryCode>" & rs4.Fields("Add7").Value & "</CountryCode>")
                    End If
                    If (rs4.Fields("Add8").Value & "") <> "" Then
                        sw1.WriteLine("<PinCode>" & rs4.Fields("Add8").Value & "</PinCode>")
                    End If
                    sw1.WriteLine("</AddressAL>")
                    ' PanOfFirm is written only when descr8 has a value, so a firm without one
                    ' still gets its name, address and investment.
                    If (rs4.Fields("descr8").Value & "") <> "" Then
                        sw1.WriteLine("<PanOfFirm>" & rs4.Fields("descr8").Value & "" & "</PanOfFirm>")

                    End If
                    sw1.WriteLine("<AssesseInvestment>" & intrsgo & "</AssesseInvestment>")
                    sw1.WriteLine("</InterestHeldInaAsset>")
                End If
                rs4.Close()
            End While
        Else
            ' The N flag is written only before 2018, one year earlier than the ImmovableFlag
            ' cutoff. The Y flag above is written for every year.
            If Val(Mid(Glyear, 1, 4)) < 2018 Then
                strin = "<InterstAOPFlag>N</InterstAOPFlag>"
                sw1.WriteLine(strin)
            End If
        End If

        ' The liability is always written, as 0 when slot 16 had no row.
        strin = "<LiabilityInRelatAssets>" & schf16 & "</LiabilityInRelatAssets>"
        sw1.WriteLine(strin)
        strin = "</ScheduleAL>"
        sw1.WriteLine(strin)
' Both the normal path and the early exit end here, so the writer is always closed. Closing it
' flushes the text and also closes fs1 underneath.
L2:
        sw1.Close()

    End Sub

    ''' <summary>
    ''' Writes the BankAccountDtls section: rows with descr 'YES' first, then 'NO'. Output is
    ''' appended to ClientPath &amp; "_Dup", so this must run at the point where the section belongs
    ''' in the file.
    ''' </summary>
    Private Sub GenBank_2015()
        Dim TotBank As Integer = 0
        Dim flgb As Boolean = False
        Dim _sourceStream As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ts As New StreamWriter(_sourceStream)
        Dim TempSTR As String = ""

        Dim gblRecordSet As New ADODB.Recordset
        ' A client-side cursor is used so RecordCount holds the real row count that the checks
        ' below rely on.
        gblRecordSet.CursorLocation = CLng(CursorLocationEnum.adUseClient)
        ' Single quotes in Glcode are doubled so the value stays inside the SQL string literal.
        gblRecordSet.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'YES'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If gblRecordSet.RecordCount > 0 Then
            gblRecordSet.MoveFirst()
            While gblRecordSet.EOF = False
                ' flgb is shared by both queries, so the opening tag is written once, with the
                ' first row of either set.
                If flgb = False Then
                    TempSTR = "<BankAccountDtls>"
                    ts.WriteLine(TempSTR)
                    ' And binds tighter than Or, so this reads as (2017 to 2018) Or (2020 and
                    ' later). A year starting 2019 gets no BankDtlsFlag. For example, Glyear
                    ' "2019-20" gives Val("2019") = 2019, which fails both sides.
                    If Val(Mid(Glyear, 1, 4)) >= 2017 And Val(Mid(Glyear, 1, 4)) < 2019 Or Val(Mid(Glyear, 1, 4)) >= 2020 Then
                        ts.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                    End If
                End If
                flgb = True
                ' Before 2019 the 'YES' accounts are primary. From 2019 every account is
                ' AddtnlBankDetails, and UseForRefund tells them apart.
                If Val(Mid(Glyear, 1, 4)) < 2019 Then
                    TempSTR = "<PriBankDetails>"
                Else
                    TempSTR = "<AddtnlBankDetails>"
                End If
                ts.WriteLine(TempSTR)

                ' Appending "" turns the field value into a string before it is written.
                TempSTR = "<IFSCCode>" & gblRecordSet.Fields("Fig_1").Value & "" & "</IFSCCode>"
                ts.WriteLine(TempSTR)
                TempSTR = "<BankName>" & System.Security.SecurityElement.Escape(gblRecordSet.Fields("Fig_2").Value & "") & "</BankName>"
                ts.WriteLine(TempSTR)
                ' Only the account number is trimmed; IFSC and bank name are written untrimmed.
                TempSTR = "<BankAccountNo>" & Trim(gblRecordSet.Fields("Fig_3").Value & "") & "</BankAccountNo>"
                ts.WriteLine(TempSTR)

                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    TempSTR = "<UseForRefund>true</UseForRefund>"
                    ts.WriteLine(TempSTR)
                End If

                ' CashDeposited appears only for 2017 and only when the amount is above 0.
                If Val(Mid(Glyear, 1, 4)) = 2017 And Val(gblRecordSet.Fields("Fig_5").Value & "") > 0 Then
                    TempSTR = "<CashDeposited>" & Val(gblRecordSet.Fields("Fig_5").Value & "") & "</CashDeposited>"
                    ts.WriteLine(TempSTR)
                End If

                If Val(Mid(Glyear, 1, 4)) < 2017 Then
                    ' Only the exact text "Savings" gives SAV. Anything else, including empty,
                    ' gives CUR.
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

        gblRecordSet.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'NO'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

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
                TempSTR = "<AddtnlBankDetails>"
                ts.WriteLine(TempSTR)

                TempSTR = "<IFSCCode>" & gblRecordSet.Fields("Fig_1").Value & "" & "</IFSCCode>"
                ts.WriteLine(TempSTR)
                TempSTR = "<BankName>" & System.Security.SecurityElement.Escape(gblRecordSet.Fields("Fig_2").Value & "") & "</BankName>"
                ts.WriteLine(TempSTR)
                TempSTR = "<BankAccountNo>" & Trim(gblRecordSet.Fields("Fig_3").Value & "") & "</BankAccountNo>"
                ts.WriteLine(TempSTR)

                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    ' Accounts from the 'NO' query are never marked for refund.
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


        ' With no rows in either query, nothing is written, not even the wrapper tags.
        If flgb = True Then
            If Val(Mid(Glyear, 1, 4)) < 2017 Then
                ' The count covers both the 'YES' and 'NO' accounts.
                TempSTR = "<BankAccounts>" & TotBank & "</BankAccounts>"
                ts.WriteLine(TempSTR)
            End If
            TempSTR = "</BankAccountDtls>"
            ts.WriteLine(TempSTR)
        End If
        ' Closing the writer also closes _sourceStream and flushes the appended lines.
        ts.Close()
    End Sub

    ''' <summary>
    ''' Appends one line to ClientPath &amp; "_Dup", opening and closing the file on each call.
    ''' </summary>
    Private Sub ADDSTR(ByVal TempSTR As String)
        Dim _sourceStream As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ts As New StreamWriter(_sourceStream)
        Dim t2str As String = ""
        ts.WriteLine(TempSTR)
        ts.Close()
    End Sub

    ''' <summary>
    ''' Copies each house-property block that starts with StartStr from ClientPath into ClientPath
    ''' &amp; "_Dup", reordering its leading lines for this layout. Reading stops at the first
    ''' &lt;/ScheduleHP&gt; line, so blocks after it are not copied.
    ''' </summary>
    Private Sub edfunGeneral_H_2015(ByVal StartStr As String, ByVal EndStr As String)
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
            ' Trim on the literal leaves "</ScheduleHP>", so leading spaces in the file line do
            ' not matter.
            If Trim(TempSTR) = Trim("    </ScheduleHP>") Then
                Exit While
            End If
            ' The match is case-insensitive and may fall anywhere in the line.
            If InStr(TempSTR, StartStr, CompareMethod.Text) <> 0 Then
                sec80SS = ""
                sec80E = ""
                sec80EE = ""
                Addralse = ""
                Tenantde = ""
                prAllowu = ""
                ts2.WriteLine(TempSTR)


                ' The block must have a fixed layout: the StartStr line is followed by exactly
                ' four lines, held here in order as sec80SS, sec80E, sec80EE and prAllowu. These
                ' are written back further down at their new positions.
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
                ' The fifth line is either the address opening tag or one more held line. If it is
                ' the tag, it is written inside the loop below. Otherwise it is kept in Addralse,
                ' and the tag that follows is written by the loop's read-then-write step.
                If Trim(TempSTR) = "<AddressDetail>" Then
                    noprotval = True
                Else
                    Addralse = TempSTR
                End If

                If Trim(sec80SS) <> "" Then
                    ts2.WriteLine(sec80SS)
                End If
                ' This loop stops only on the closing address tag, not at end of file, so that tag
                ' must appear in the source.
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
                TempSTR = ts.ReadLine()
                ' An exact "<ifLetOut>Y</ifLetOut>" line is placed just before <TenantDetails>.
                ' Any other held fourth line is written after the loop, just before <Rentdetails>.
                If Trim(TempSTR) = "<TenantDetails>" And Trim(prAllowu) = "<ifLetOut>Y</ifLetOut>" Then
                    ts2.WriteLine(prAllowu)
                    prAllowu = ""
                End If

                While InStr(TempSTR, "<Rentdetails>", CompareMethod.Text) = 0
                    ' "<PAN_CoOwner />" lines are dropped from the copy.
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
                ' The line after </Rentdetails> is consumed either way. It is copied only when it
                ' contains EndStr.
                TempSTR = ts.ReadLine()
                If InStr(TempSTR, EndStr, CompareMethod.Text) <> 0 Then
                    ts2.WriteLine(TempSTR)
                End If

                k = 1
            End If
        End While
        ' Closing the reader also closes _sourceStream.
        ts.Close()
        ts2.Close()
    End Sub

    ''' <summary>
    ''' Same reordering as edfunGeneral_H_2015, but the address is wrapped in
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
    ''' Builds ScheduleDI from the first SCHDI row for the client, or from zeros when there is no
    ''' row, so the schedule always has the same sections in the same order.
    ''' </summary>
    Private Sub GenSchDI()
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim TemStr As String = ""
        Dim rallrecord As New ADODB.Recordset
        rallrecord.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim GenYes As Boolean : GenYes = False


        sw.WriteLine("<ScheduleDI>")
        ' Closed at once because each helper below opens ClientPath_Dup again for append. A second
        ' stream for writing cannot open while this one is still open.
        sw.Close() : fs1.Close()

        rallrecord.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "" + "' and type = 'SCHDI'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rallrecord.RecordCount > 0 Then
            ' A null field gives an empty string from ToString, so Val writes 0 for it.
            GenSchDI1("80C", Val(rallrecord.Fields("num1").Value.ToString), Val(rallrecord.Fields("num2").Value.ToString))
            GenSchDI1("80CCC", Val(rallrecord.Fields("num3").Value.ToString), Val(rallrecord.Fields("num4").Value.ToString))
            GenSchDI1("80CCD_SE", Val(rallrecord.Fields("num5").Value.ToString), Val(rallrecord.Fields("num6").Value.ToString))
            GenSchDI1("80CCD1B", Val(rallrecord.Fields("num7").Value.ToString), Val(rallrecord.Fields("num8").Value.ToString))
            GenSchDI1("80CCDEmp", Val(rallrecord.Fields("num9").Value.ToString), Val(rallrecord.Fields("num10").Value.ToString))
            GenSchDI1("80D", Val(rallrecord.Fields("num11").Value.ToString), Val(rallrecord.Fields("num12").Value.ToString))
            GenSchDI1("80DD", Val(rallrecord.Fields("num13").Value.ToString), Val(rallrecord.Fields("num14").Value.ToString)) 'Added 14032017
            GenSchDI1("80DDB", Val(rallrecord.Fields("num17").Value.ToString), Val(rallrecord.Fields("num18").Value.ToString))
            GenSchDI1("80E", Val(rallrecord.Fields("num19").Value.ToString), Val(rallrecord.Fields("num20").Value.ToString))
            GenSchDI1("80EE", Val(rallrecord.Fields("txt1").Value.ToString), Val(rallrecord.Fields("txt2").Value.ToString))
            GenSchDI1("80EEA", Val(rallrecord.Fields("txt3").Value.ToString), Val(rallrecord.Fields("txt4").Value.ToString))
            GenSchDI1("80EEB", Val(rallrecord.Fields("txt5").Value.ToString), Val(rallrecord.Fields("txt6").Value.ToString))
            GenSchDI1("80G", Val(rallrecord.Fields("txt7").Value.ToString), Val(rallrecord.Fields("txt8").Value.ToString))
            GenSchDI1("80GG", Val(rallrecord.Fields("txt9").Value.ToString), Val(rallrecord.Fields("txt10").Value.ToString))
            GenSchDI1("80GGA", Val(rallrecord.Fields("txt11").Value.ToString), Val(rallrecord.Fields("txt12").Value.ToString))
            GenSchDI1("80GGC", Val(rallrecord.Fields("txt13").Value.ToString), Val(rallrecord.Fields("txt14").Value.ToString))
            Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw2 As New StreamWriter(fs2)
            ' Totals are taken from the stored txt21 and txt22 fields. They are not summed from
            ' the rows above.
            sw2.WriteLine("<TotalEligibleAmount>" & Val(rallrecord.Fields("txt21").Value.ToString) & "</TotalEligibleAmount>")
            sw2.WriteLine("<TotalDeductionAttribute>" & Val(rallrecord.Fields("txt22").Value.ToString) & "</TotalDeductionAttribute>")
            sw2.Close() : fs2.Close()
            GenSchDI2("54", Val(rallrecord.Fields("new1").Value.ToString), Val(rallrecord.Fields("txt15").Value.ToString))
            GenSchDI2("54B", Val(rallrecord.Fields("new2").Value.ToString), Val(rallrecord.Fields("txt16").Value.ToString))
            GenSchDI2("54F", Val(rallrecord.Fields("new3").Value.ToString), Val(rallrecord.Fields("txt17").Value.ToString))
            GenSchDI2("54GB", Val(rallrecord.Fields("new4").Value.ToString), Val(rallrecord.Fields("txt18").Value.ToString))
            Dim fs4 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw4 As New StreamWriter(fs4)
            sw4.WriteLine("<TotalAmountUtilizedCGLTCG>" & Val(rallrecord.Fields("new5").Value.ToString) & "</TotalAmountUtilizedCGLTCG>")
            sw4.WriteLine("<TotalAmountUtilizedLTCG>" & Val(rallrecord.Fields("new6").Value.ToString) & "</TotalAmountUtilizedLTCG>")
            sw4.Close() : fs4.Close()
            GenSchDI3("54B", Val(rallrecord.Fields("a1").Value.ToString), Val(rallrecord.Fields("txt19").Value.ToString))
            Dim fs6 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw6 As New StreamWriter(fs6)
            sw6.WriteLine("<TotalAmountUtilizedCGSTCG>" & Val(rallrecord.Fields("a2").Value.ToString) & "</TotalAmountUtilizedCGSTCG>")
            sw6.WriteLine("<TotalAmountUtilizedSTCG>" & Val(rallrecord.Fields("a3").Value.ToString) & "</TotalAmountUtilizedSTCG>")
            sw6.Close() : fs6.Close()
        Else
            ' With no SCHDI row, every section is still written with zero amounts.
            GenSchDI1("80C", "0", "0")
            GenSchDI1("80CCC", "0", "0")
            GenSchDI1("80CCD_SE", "0", "0")
            GenSchDI1("80CCD1B", "0", "0")
            GenSchDI1("80CCDEmp", "0", "0")
            GenSchDI1("80D", "0", "0")
            GenSchDI1("80DD", "0", "0") 'Added 14032017
            GenSchDI1("80DDB", "0", "0")
            GenSchDI1("80E", "0", "0")
            GenSchDI1("80EE", "0", "0")
            GenSchDI1("80EEA", "0", "0")
            GenSchDI1("80EEB", "0", "0")
            GenSchDI1("80G", "0", "0")
            GenSchDI1("80GG", "0", "0")
            GenSchDI1("80GGA", "0", "0")
            GenSchDI1("80GGC", "0", "0")
            Dim fs2 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw2 As New StreamWriter(fs2)
            sw2.WriteLine("<TotalEligibleAmount>0</TotalEligibleAmount>")
            sw2.WriteLine("<TotalDeductionAttribute>0</TotalDeductionAttribute>")
            sw2.Close() : fs2.Close()
            GenSchDI2("54", "0", "0")
            GenSchDI2("54B", "0", "0")
            GenSchDI2("54F", "0", "0")
            GenSchDI2("54GB", "0", "0")
            Dim fs4 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw4 As New StreamWriter(fs4)
            sw4.WriteLine("<TotalAmountUtilizedCGLTCG>0</TotalAmountUtilizedCGLTCG>")
            sw4.WriteLine("<TotalAmountUtilizedLTCG>0</TotalAmountUtilizedLTCG>")
            sw4.Close() : fs4.Close()
            GenSchDI3("54B", "0", "0")
            Dim fs6 As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw6 As New StreamWriter(fs6)
            sw6.WriteLine("<TotalAmountUtilizedCGSTCG>0</TotalAmountUtilizedCGSTCG>")
            sw6.WriteLine("<TotalAmountUtilizedSTCG>0</TotalAmountUtilizedSTCG>")
            sw6.Close() : fs6.Close()
        End If

        rallrecord.Close()
        Dim fs3 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw3 As New StreamWriter(fs3)
        ' The closing tag is written from a new stream only after all helpers have closed theirs,
        ' so it lands last.
        sw3.WriteLine("</ScheduleDI>")
        sw3.Close() : fs3.Close()

    End Sub

    Private Sub FillScheduleD2020()
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim CheckWord As String = ""
        Dim rs As New Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim ExpPresent As Boolean = False
        ' Stored rows are written whole in txt1 order; no template lines are read.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCH.D' order by val(txt1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While Not rs.EOF
                sw.WriteLine(rs.Fields("txtmem").Value.ToString())
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        sw.Close()
    End Sub

    Private Sub ADDManu()
        Dim tot2 As Double
        Dim rs As ADODB.Recordset
        Dim d_Fs As FileStream
        Dim str As String
        Dim writeDupData As StreamWriter
        tot2 = 0
        ' The first four characters of GlYear are read as the year, e.g. "2018-19" gives 2018.
        ' Earlier years write nothing.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then

            rs = New ADODB.Recordset
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and (d_type='QD_M')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                ' The file is opened only when there are rows, so nothing is appended for a client
                ' without them.
                d_Fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
                writeDupData = New StreamWriter(d_Fs)
                str = ""
                writeDupData.WriteLine("<RawMaterial>")
                Do While rs.EOF = False
                    writeDupData.WriteLine("<QuantitDet>")
                    ' Item names are cut to their first 25 characters.
                    writeDupData.WriteLine("<ItemName>" & Mid(Trim(rs("descr") & ""), 1, 25) & "</ItemName>")
                    writeDupData.WriteLine("<UnitOfMeasure>" & Val(rs("grp") & "") & "</UnitOfMeasure>")
                    writeDupData.WriteLine("<OpeningStock>" & Val(rs("fig_1") & "") & "</OpeningStock>")
                    writeDupData.WriteLine("<PurchaseQty>" & Val(rs("fig_2") & "") & "</PurchaseQty>")
                    ' Previous-year consumption is read from the name column. Val gives 0 for text
                    ' that doesn't start with a number.
                    writeDupData.WriteLine("<PrevYrConsum>" & Val(rs("name") & "") & "</PrevYrConsum>")
                    writeDupData.WriteLine("<SaleQty>" & Val(rs("fig_3") & "") & "</SaleQty>")
                    writeDupData.WriteLine("<ClgStock>" & Val(rs("fig_4") & "") & "</ClgStock>")
                    writeDupData.WriteLine("<yldFinisProd>" & Val(rs("fig_6") & "") & "</yldFinisProd>")
                    writeDupData.WriteLine("<PercentYld>" & Val(rs("fig_7") & "") & "</PercentYld>")
                    writeDupData.WriteLine("<AnyShortExces>" & Val(rs("fig_5") & "") & "</AnyShortExces>")
                    writeDupData.WriteLine("</QuantitDet>")

                    rs.MoveNext()
                Loop
                writeDupData.WriteLine("</RawMaterial>")
                writeDupData.Close()
            End If
            rs.Close()
        End If
    End Sub

    ''' <summary>
    ''' Same rewrite as NoBooks_2019_Prof, but it uses the PL_5 row 269 total and the GrossReceipt
    ''' tags.
    ''' </summary>
    Private Sub NoBooks_2018()
        Dim BusTotInc As Double = 0
        Dim No1, No2 As Double
        Dim finaldata As String
        Dim rs As New ADODB.Recordset

        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_4' and slno = 269", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            BusTotInc = Val(rs.Fields("figure").Value & "")
        End If
        rs.Close()
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NO_2018'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 0 Then
        Else
            No1 = Val(rs.Fields("txt1").Value & "")
            No2 = Val(rs.Fields("txt2").Value & "")
        End If
        rs.Close()
        No2 = BusTotInc - No1

        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs3 As FileStream
        fs3 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim write_op As StreamWriter
        write_op = New StreamWriter(fs3)
        Dim sr As StreamReader
        sr = New StreamReader(_sourceStream)
        Do While sr.Peek() > -1
            finaldata = sr.ReadLine
            If InStr(finaldata, "<NoBooksOfAccPL>", CompareMethod.Text) Then
                Do Until finaldata Is Nothing
                    If InStr(finaldata, "<GrossReceipt>", CompareMethod.Text) Then
                        write_op.WriteLine(finaldata)
                        write_op.WriteLine("<GrsRcptAccPayeeOrBankMode>" & No1 & "</GrsRcptAccPayeeOrBankMode>")
                        write_op.WriteLine("<GrsRcptOtherMode>" & No2 & "</GrsRcptOtherMode>")
                        Exit Do
                    Else
                        write_op.WriteLine(finaldata)
                    End If
                    finaldata = sr.ReadLine

                Loop
            Else
                write_op.WriteLine(finaldata)
            End If
        Loop

        'Close the files
        sr.Close()
        write_op.Close()

        Dim fs1 As FileInfo
        fs1 = New FileInfo(ClientPath & "_Dup")
        Dim fi As FileInfo
        fi = fs1.CopyTo(ClientPath, True)
        fs1.Delete()
    End Sub

    ''' <summary>
    ''' Copies the return to ClientPath_Dup line by line and inserts the presumptive-income sections
    ''' just before the line containing &lt;NoBooksOfAccPL&gt;. That marker line is then written
    ''' after them. The copy then replaces the return.
    ''' </summary>
    Private Sub Pres_2019()
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        ' Append mode adds to any _Dup file already present rather than starting a new one.
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim rs As New ADODB.Recordset
        Dim rs1 As New ADODB.Recordset
        Dim rsMV As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsMV.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim str As String
        Dim str1 As String
        Dim CreditOnReceipt As Double = 0
        ' The sections appear in this order: 44AD natures, 44AD receipts, 44ADA natures, 44ADA
        ' receipts, 44AE natures, then vehicles and their totals.
        While sr.Peek > -1
            str = sr.ReadLine
            If InStr(str, "<NoBooksOfAccPL>") Then
                ' Doubling single quotes keeps a quote in Glcode inside the SQL string literal.
                rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and fig_2='44AD' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                    While Not rs.EOF
                        str1 = "<NatOfBus44AD>"
                        sw.WriteLine(str1)

                        str1 = "<NameOfBusiness>" & System.Security.SecurityElement.Escape(rs.Fields("descr").Value & "") & "</NameOfBusiness>"
                        sw.WriteLine(str1)

                        str1 = "<CodeAD>" & rs.Fields("fig_1").Value & "</CodeAD>"
                        sw.WriteLine(str1)

                        str1 = "</NatOfBus44AD>"
                        sw.WriteLine(str1)
                        rs.MoveNext()
                    End While
                End If
                rs.Close()

                ' Only the first F4S row is read. It holds both the 44AD figures here and the
                ' 44ADA figures below.
                rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='F4S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then

                    str1 = "<PersumptiveInc44AD>"
                    sw.WriteLine(str1)

                    ' Appending "" turns a Null field into an empty string, which Val reads as 0.
                    str1 = "<GrsTrnOverOrReceipt>" & Val(rs.Fields("FIG_1").Value & "") & "</GrsTrnOverOrReceipt>"
                    sw.WriteLine(str1)

                    ' The bank and other-mode splits are written only when non-zero.
                    If Val(rs.Fields("FIG_12").Value & "") <> 0 Then
                        str1 = "<GrsTrnOverBank>" & Val(rs.Fields("FIG_12").Value & "") & "</GrsTrnOverBank>"
                        sw.WriteLine(str1)
                    End If

                    If Val(rs.Fields("FIG_11").Value & "") <> 0 Then
                        str1 = "<GrsTrnOverAnyOthMode>" & Val(rs.Fields("FIG_11").Value & "") & "</GrsTrnOverAnyOthMode>"
                        sw.WriteLine(str1)
                    End If

                    str1 = "<TotPersumptiveInc44AD>" & Val(rs.Fields("FIG_2").Value & "") & "</TotPersumptiveInc44AD>"
                    sw.WriteLine(str1)

                    If Val(rs.Fields("name").Value & "") <> 0 Then
                        str1 = "<PersumptiveInc44AD6Per>" & Val(rs.Fields("name").Value & "") & "</PersumptiveInc44AD6Per>"
                        sw.WriteLine(str1)
                    End If

                    If Val(rs.Fields("city").Value & "") <> 0 Then
                        str1 = "<PersumptiveInc44AD8Per>" & Val(rs.Fields("city").Value & "") & "</PersumptiveInc44AD8Per>"
                        sw.WriteLine(str1)
                    End If

                    str1 = "</PersumptiveInc44AD>"
                    sw.WriteLine(str1)
                End If
                rs.Close()

                rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and fig_2='44ADA' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                    While Not rs.EOF
                        str1 = "<NatOfBus44ADA>"
                        sw.WriteLine(str1)

                        str1 = "<NameOfBusiness>" & System.Security.SecurityElement.Escape(rs.Fields("descr").Value & "") & "</NameOfBusiness>"
                        sw.WriteLine(str1)

                        str1 = "<CodeADA>" & rs.Fields("fig_1").Value & "</CodeADA>"
                        sw.WriteLine(str1)

                        str1 = "</NatOfBus44ADA>"
                        sw.WriteLine(str1)
                        rs.MoveNext()
                    End While
                End If
                rs.Close()

                rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='F4S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    ' Kept for the 44AE totals. It stays 0 when there is no F4S row.
                    CreditOnReceipt = Val(rs.Fields("fig_10").Value & "")
                    str1 = "<PersumptiveInc44ADA>"
                    sw.WriteLine(str1)

                    str1 = "<GrsReceipt>" & Val(rs.Fields("descr").Value & "") & "</GrsReceipt>"
                    sw.WriteLine(str1)

                    str1 = "<TotPersumptiveInc44ADA>" & Val(rs.Fields("grp").Value & "") & "</TotPersumptiveInc44ADA>"
                    sw.WriteLine(str1)

                    str1 = "</PersumptiveInc44ADA>"
                    sw.WriteLine(str1)
                End If
                rs.Close()

                rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and fig_2='44AE' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                    While Not rs.EOF
                        str1 = "<NatOfBus44AE>"
                        sw.WriteLine(str1)

                        str1 = "<NameOfBusiness>" & System.Security.SecurityElement.Escape(rs.Fields("descr").Value & "") & "</NameOfBusiness>"
                        sw.WriteLine(str1)

                        str1 = "<CodeAE>" & rs.Fields("fig_1").Value & "</CodeAE>"
                        sw.WriteLine(str1)

                        str1 = "</NatOfBus44AE>"
                        sw.WriteLine(str1)
                        rs.MoveNext()
                    End While
                End If
                rs.Close()

                Dim TotMonths As Double = 0
                Dim GoodsCarrige As Double = 0
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND TYPE='VEHTN'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                    While Not rs.EOF
                        str1 = "<GoodsDtlsUs44AE>"
                        sw.WriteLine(str1)

                        str1 = "<RegNumberGoodsCarriage>" & System.Security.SecurityElement.Escape(rs.Fields("txt1").Value & "") & "</RegNumberGoodsCarriage>"
                        sw.WriteLine(str1)

                        str1 = "<OwnedLeasedHiredFlag>" & UCase(rs.Fields("txt2").Value & "") & "</OwnedLeasedHiredFlag>"
                        sw.WriteLine(str1)

                        str1 = "<TonnageCapacity>" & UCase(rs.Fields("txt3").Value & "") & "</TonnageCapacity>"
                        sw.WriteLine(str1)

                        str1 = "<HoldingPeriod>" & UCase(rs.Fields("txt4").Value & "") & "</HoldingPeriod>"
                        sw.WriteLine(str1)

                        ' txt4 and txt5 are added as numbers. Val reads a blank value as 0.
                        TotMonths += Val(rs.Fields("txt4").Value & "")

                        str1 = "<PresumptiveIncome>" & UCase(rs.Fields("txt5").Value & "") & "</PresumptiveIncome>"
                        sw.WriteLine(str1)

                        GoodsCarrige += Val(rs.Fields("txt5").Value & "")

                        str1 = "</GoodsDtlsUs44AE>"
                        sw.WriteLine(str1)
                        rs.MoveNext()
                    End While

                    ' These totals are written only when at least one vehicle row exists.
                    sw.WriteLine("<TotalNumOfMonths>" & TotMonths & "</TotalNumOfMonths>")
                    sw.WriteLine("<TotalPrsumptvIncUs44EGoods>" & GoodsCarrige & "</TotalPrsumptvIncUs44EGoods>")
                    sw.WriteLine("<TotalPrsumptvIncGCUs44E>" & GoodsCarrige & "</TotalPrsumptvIncGCUs44E>")
                    sw.WriteLine("<SalRemrtnToPartnerFirm>" & CreditOnReceipt & "</SalRemrtnToPartnerFirm>")
                    ' Example: vehicle incomes 90000 and 60000 with a credit of 20000 give 150000
                    ' - 20000 = 130000.
                    sw.WriteLine("<TotalPrsumptvIncUs44E>" & GoodsCarrige - CreditOnReceipt & "</TotalPrsumptvIncUs44E>")
                End If
                rs.Close()
                sw.WriteLine(str)
            Else
                sw.WriteLine(str)
            End If
        End While
        sr.Close()
        sw.Close()
        Dim objfiles As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim returnedfiles As System.IO.FileInfo = objfiles.CopyTo(ClientPath, True)
        objfiles.Delete()

    End Sub

    Private Sub ICDS()
        Dim fsr As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New IO.StreamWriter(fsr)

        Dim LStr As String
        LStr = ""
        Dim MyRS As ADODB.Recordset
        MyRS = New ADODB.Recordset
        MyRS.CursorLocation = CursorLocationEnum.adUseClient


        ' Only the first ICDS row is read. The column names do not match the tags, so the pairing
        ' written below is the only record of which column holds which adjustment.
        MyRS.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'ICDS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If MyRS.RecordCount > 0 Then
            MyRS.MoveFirst()
            sw.WriteLine("<ScheduleICDS>")
            sw.WriteLine("<AccPolicyAmt>" & Val(MyRS.Fields("name_bank").Value & "") & "</AccPolicyAmt>")
            sw.WriteLine("<InventoriesValue>" & Val(MyRS.Fields("add_bank1").Value & "") & "</InventoriesValue>")
            sw.WriteLine("<ConstContractsAmt>" & Val(MyRS.Fields("add_bank2").Value & "") & "</ConstContractsAmt>")
            sw.WriteLine("<RevenueRcgAmt>" & Val(MyRS.Fields("bank_amt").Value & "") & "</RevenueRcgAmt>")
            sw.WriteLine("<TangibleFixedAsset>" & Val(MyRS.Fields("circle").Value & "") & "</TangibleFixedAsset>")
            sw.WriteLine("<ForeignExgRates>" & Val(MyRS.Fields("tan").Value & "") & "</ForeignExgRates>")
            sw.WriteLine("<GovtGrants>" & Val(MyRS.Fields("amt_recd").Value & "") & "</GovtGrants>")
            sw.WriteLine("<Securities>" & Val(MyRS.Fields("rate_intt").Value & "") & "</Securities>")
            sw.WriteLine("<BorrowingCosts>" & Val(MyRS.Fields("last_amt").Value & "") & "</BorrowingCosts>")
            sw.WriteLine("<ProvAssets>" & Val(MyRS.Fields("nat_payment").Value & "") & "</ProvAssets>")
            ' Before 2018 the net total is written with its sign. From 2018 on, a negative total
            ' goes into TotalNetAmtNegative as a positive amount, so -2500 is written as 2500.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                sw.WriteLine("<TotalNetAmt>" & Val(MyRS.Fields("fig_tot1").Value & "") & "</TotalNetAmt>")
            Else
                If Val(MyRS.Fields("fig_tot1").Value & "") >= 0 Then
                    sw.WriteLine("<TotalNetAmt>" & Val(MyRS.Fields("fig_tot1").Value & "") & "</TotalNetAmt>")
                Else
                    sw.WriteLine("<TotalNetAmtNegative>" & Val(MyRS.Fields("fig_tot1").Value & "") * -1 & "</TotalNetAmtNegative>")
                End If
            End If
            sw.WriteLine("</ScheduleICDS>")

        End If

        MyRS.Close()
        ' The writer must be closed to flush its lines before another method appends to the same
        ' file.
        sw.Close()
    End Sub

    Private Sub CorrTrading()
        ' Returns for years whose first four characters are before 2013 are left unchanged.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            Exit Sub
        End If
        _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(_sourceStream)
        Dim str As String
        While sr.Peek > -1
            str = sr.ReadLine
            ' Inside the TradingConcern block, lines naming any of the four fields are dropped and
            ' every other line is copied. The closing line containing /TradingConcern is kept and
            ' ends the block.
            If InStr(str, "TradingConcern") Then
                While sr.Peek > -1
                    If InStr(str, "PrevYrConsum") Or InStr(str, "PrevyrManfact") Or InStr(str, "yldFinisProd") Or InStr(str, "PercentYld") Then
                    Else
                        sw.WriteLine(str)
                    End If
                    If InStr(str, "/TradingConcern") Then
                        Exit While
                    End If
                    str = sr.ReadLine
                End While
            Else
                sw.WriteLine(str)
            End If
        End While
        sr.Close()
        sw.Close()
        Dim objfiles As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim returnedfiles As System.IO.FileInfo = objfiles.CopyTo(ClientPath, True)
        objfiles.Delete()
    End Sub

	Public Sub Schedule80IA_2014()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(fsDup)
        Dim sr As New StreamReader(_sourceStream)

        Dim rst As New ADODB.Recordset
        ' A client-side cursor gives an exact RecordCount, which the check below relies on.
        rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rst.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IA'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim income As Double
        ' With no 80IA row the whole Schedule80_IA element is omitted; only the first row's
        ' figures are used.
        If rst.RecordCount > 0 Then
            SW.WriteLine("<Schedule80_IA>")
            SW.WriteLine(" <Sch80SectionCode>80-IA</Sch80SectionCode>")
            SW.WriteLine(" <DeductUs80_IA_4_i>")
            SW.WriteLine("  <Sch80LocOrDescCode>INFRAFAC</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            ' Appending "" turns a null field into an empty string, which Val reads as 0, so a
            ' blank amount is written as 0.
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("fig_1").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductUs80_IA_4_i>")
            SW.WriteLine(" <DeductUs80_IA_4_ii>")
            SW.WriteLine("  <Sch80LocOrDescCode>TEECOM</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("fig_2").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductUs80_IA_4_ii>")
            SW.WriteLine(" <DeductUs80_IA_4_iii>")
            SW.WriteLine("  <Sch80LocOrDescCode>INDSTRL_PARK_SEZ</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("fig_3").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductUs80_IA_4_iii>")
            SW.WriteLine(" <DeductUs80_IA_4_iv>")
            SW.WriteLine("  <Sch80LocOrDescCode>POWER</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("fig_4").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductUs80_IA_4_iv>")
            SW.WriteLine(" <DeductUs80_IA_4_v>")
            SW.WriteLine("  <Sch80LocOrDescCode>REVIVAL_POWER_PLNT</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("fig_5").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductUs80_IA_4_v>")
            ' The total is read as stored in fig_6, not summed from fig_1 to fig_5, so it must be
            ' kept in step with them in the data.
            income = Val(rst.Fields("fig_6").Value & "")
            SW.WriteLine(" <TotSchedule80_IA>" & income & "</TotSchedule80_IA>")
            SW.WriteLine("</Schedule80_IA>")
        End If
        ' Closing the reader also closes the shared field _sourceStream and releases ClientPath.
        ' FileMode.Open fails if the file is missing, and a handle left open would stop the next
        ' schedule from opening it.
        sr.Close()
        SW.Close()
        rst.Close()
        rst = Nothing
	End Sub

    Public Sub Schedule80IC_2014()
        Dim MyRS As ADODB.Recordset

        ' FileMode.Open throws when ClientPath does not exist, and that happens before any output
        ' is appended.
        _sourceStream = New IO.FileStream(ClientPath, IO.FileMode.Open)

        ' Every section is appended to the "_Dup" file. The order of calls therefore sets the
        ' order of the sections in the file.
        Dim fsr As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New IO.StreamWriter(fsr)

        Dim sr As New IO.StreamReader(_sourceStream)
        MyRS = New ADODB.Recordset
        MyRS.CursorLocation = CursorLocationEnum.adUseClient

        ' Quotes in Glcode are doubled so the code stays inside the SQL literal. Only rows whose
        ' fig_12 total is above zero are returned, so a zero total skips the whole schedule.
        MyRS.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IC' and val(fig_12)>0", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Only the first returned row is read. Each Val turns an empty or null field into 0.
        If MyRS.RecordCount > 0 Then

            sw.WriteLine("<Schedule80_IC>")
            sw.WriteLine(" <Sch80SectionCode>80-IC_IE</Sch80SectionCode>")
            sw.WriteLine(" <DeductInSikkim_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSTRL_SIKKIM</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_1").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductInSikkim_Und>")

            sw.WriteLine(" <DeductInHimachalP_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_HP</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_2").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductInHimachalP_Und>")

            sw.WriteLine(" <DeductInUttaranchal_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_UTTARANCHAL</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_3").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductInUttaranchal_Und>")

            sw.WriteLine(" <DeductInNorthEast>")
            sw.WriteLine(" <Assam_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_ASSAM</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_4").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Assam_Und>")

            sw.WriteLine(" <ArunachalPradesh_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_ARUNPRADESH</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_5").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </ArunachalPradesh_Und>")

            sw.WriteLine(" <Manipur_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_MANIPUR</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_6").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Manipur_Und>")

            sw.WriteLine(" <Mizoram_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_MIZORAM</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_7").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Mizoram_Und>")

            sw.WriteLine(" <Meghalaya_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_MEGHALAYA</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_8").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Meghalaya_Und>")

            sw.WriteLine(" <Nagaland_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_NAGALND</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_9").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Nagaland_Und>")

            sw.WriteLine(" <Tripura_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_TRIPURA</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_10").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Tripura_Und>")

            ' The north-east total and the overall total are copied from fig_11 and fig_12 as
            ' stored. They are not summed from the figures above.
            sw.WriteLine("<TotDeductInNorthEast>" & Val(MyRS.Fields("fig_11").Value & "") & "</TotDeductInNorthEast>")
            sw.WriteLine(" </DeductInNorthEast>")

            Dim TotFig_80IC As Double
            TotFig_80IC = Val(MyRS.Fields("fig_12").Value & "")
            sw.WriteLine(" <TotSchedule80_IC>" & TotFig_80IC & "</TotSchedule80_IC>")
            sw.WriteLine("</Schedule80_IC>")

        End If

        ' Closing the reader also closes _sourceStream. Closing the writer flushes the buffered lines into
        ' the "_Dup" file.
        sr.Close()
        sw.Close()
        MyRS.Close()
        MyRS = Nothing

    End Sub

    Public Sub F_BSXML_2019(ByVal TempType As String)
        Dim Fs As System.IO.FileStream
        Dim L1 As Integer
        Dim L2 As Integer
        Dim IsMA As Boolean = False
        Dim IsGrossProfFBP As Boolean
        Dim IsTA As Boolean = False
        IsGrossProfFBP = False
        Dim rsBSXML As ADODB.Recordset
        Dim rsRepMSB As ADODB.Recordset
        Dim F2 As System.IO.StreamWriter
        Dim EndLine2 As String
        Dim EndLine3 As String
        Dim EndLine4 As String
        Dim EndLine5 As String
        Dim SpaceIs As Double
        Dim EndLine As String
        Dim PVISA As Boolean
        Dim AmtUs43B As Boolean
        Dim AmtExciseCustoms As Boolean
        Dim PvtMoney As Boolean
        Dim BankInt As Boolean
        Dim Indent As String
        Dim ExciseCustomsVATWritten As Boolean = False
        Dim rsitr5 As ADODB.Recordset
        Dim SlNo As Double

        L1 = 0
        L2 = 0

        ' The file is opened for append, so each call adds its section after whatever earlier
        ' calls wrote.
        Fs = New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        F2 = New System.IO.StreamWriter(Fs)

        EndLine2 = ""
        EndLine3 = ""
        EndLine4 = ""
        EndLine5 = ""
        Indent = ""
        PVISA = False
        AmtUs43B = False
        AmtExciseCustoms = False
        PvtMoney = False
        BankInt = False
        EndLine = ""

        rsBSXML = New ADODB.Recordset
        rsBSXML.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsRepMSB = New ADODB.Recordset
        rsRepMSB.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Only BAL, PL and OI are handled. Each section is read in pslno order because tags are
        ' written as rows arrive.
        Select Case TempType
            Case "BAL" 'IF BS
                rsBSXML.Open(CodeCommand("select * from ret_taxauditnew where (d_type = 'BS_4' and code = ?) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            Case "PL"
                rsBSXML.Open(CodeCommand("select * from ret_taxauditnew where (d_type = 'PL_4' and code = ?) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            Case "OI"
                rsBSXML.Open(CodeCommand("select * from ret_taxauditnew where (d_type = 'OI_4' and code = ? and (xmlhead <>'')) order by pslno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End Select

        If rsBSXML.RecordCount > 0 Then
            rsBSXML.MoveFirst()

            Do While Not rsBSXML.EOF

                ' Rows with a blank xmlhead write nothing and leave the open group state
                ' untouched.
                If Trim(rsBSXML.Fields("xmlhead").Value & "") = "" Then GoTo ExitLoopOfBS

                ' Only one of these mode flags is ever True at a time, and each stays set until
                ' another of these headings appears.
                If Trim(rsBSXML.Fields("xmlhead").Value & "") = "ManufacturingAccount" Then
                    IsMA = True
                    IsTA = False
                    IsGrossProfFBP = False
                ElseIf Trim(rsBSXML.Fields("xmlhead").Value & "") = "TradingAccount" Then
                    IsMA = False
                    IsTA = True
                    IsGrossProfFBP = False
                ElseIf Trim(rsBSXML.Fields("xmlhead").Value & "") = "GrossProfitFrmBusProf" Then
                    IsMA = False
                    IsTA = False
                    IsGrossProfFBP = True
                End If

                SlNo = Val(rsBSXML.Fields("slno").Value & "")
                ' These fixed serial numbers open and close wrappers, without indentation, before
                ' the row's own line is written.
                If SlNo = 190 Then
                    F2.WriteLine("<DutyTaxPay>")
                ElseIf SlNo = 8028 Then
                    F2.WriteLine("</DutyTaxPay>")
                ElseIf SlNo = 241 Then
                    F2.WriteLine("<ExciseCustomsVAT>")
                    ExciseCustomsVATWritten = True
                End If

                EndLine = ""
                ' Depth comes from the first non-empty descr column: descr1 gives 11 spaces,
                ' descr2 13, descr3 15 and descr4 17. A row with none of them gets no indentation.
                SpaceIS = 0
                If rsBSXML.Fields("descr1").Value & "" <> "" Then
                    SpaceIS = 11
                ElseIf rsBSXML.Fields("descr2").Value & "" <> "" Then
                    SpaceIS = 13
                ElseIf rsBSXML.Fields("descr3").Value & "" <> "" Then
                    SpaceIS = 15
                ElseIf rsBSXML.Fields("descr4").Value & "" <> "" Then
                    SpaceIS = 17
                End If

                EndLine = Space(SpaceIS) & "<" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                If Trim(EndLine) = "<OthersWherePANNotAvlble>" Then
                    ' A zero figure omits this element entirely. Otherwise the stored BD1 lines,
                    ' ordered numerically by txt1, are written verbatim in its place. Clearing
                    ' EndLine stops the tag itself from being written or matched below.
                    If Val(rsBSXML.Fields("figure").Value & "") = 0 Then
                        EndLine = ""
                    Else
                        rsRepMSB.Open(CodeCommand("select * from efile where code = ? and type = 'BD1' order  by val(txt1)"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsRepMSB.RecordCount > 0 Then
                            rsRepMSB.MoveFirst()

                            While Not rsRepMSB.EOF
                                F2.WriteLine(rsRepMSB.Fields("txtmem").Value)
                                rsRepMSB.MoveNext()
                            End While
                        End If
                        rsRepMSB.Close()
                        EndLine = ""
                    End If
                End If

                ' Rows whose fig flag is False, or whose xmlhead is in this list or starts with
                ' BusinessReceipts, MiscOthIncome or TOT, are value lines that get their figure
                ' inside the tag. Every other row opens a group, and its closing tag is kept by
                ' depth until a headbreak row closes it.
                If rsBSXML.Fields("fig").Value & "" = False Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("OperatingRevenueTotal") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("GrossProfitTrnsfFrmTrdAcc") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("GrossProfitFrmBusProf") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("GoodsCostPrdcdFrmMA") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("TardingAccTotCred") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("SalesGrossReceiptsTotal") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("CostOfGoodsPrdcd") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("ClsngStckTotal") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("DirectExpenses") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("OpngInvntryTotal") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("InterestExpdr") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("BadDebt") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("OtherExpenses") Or UCase(Strings.Left(Trim(rsBSXML.Fields("xmlhead").Value & ""), 16)) = UCase("BusinessReceipts") Or UCase(Strings.Left(Trim(rsBSXML.Fields("xmlhead").Value & ""), 13)) = UCase("MiscOthIncome") Or UCase(Strings.Left(Trim(rsBSXML.Fields("xmlhead").Value & ""), 3)) = "TOT" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = "NETBLOCK" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = "PBT" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = "PBIDTA" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = "AMTAVLAPPR" Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim(rsBSXML.Fields("xmlhead").Value & "")) = UCase("NetProfit") Then
                    If Trim(EndLine) = "<AnyCompPaidToNonRes>" Then
                        ' This figure is kept as text, without Val, so a non-numeric answer passes
                        ' through unchanged. Other value lines go through Val, which turns a blank
                        ' or NULL figure into 0.
                        EndLine = EndLine & rsBSXML.Fields("figure").Value & "" & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    ElseIf EndLine <> "" Then
                        EndLine = EndLine & Val(rsBSXML.Fields("figure").Value & "") & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    End If
                Else
                    If Trim(rsBSXML.Fields("descr1").Value & "") <> "" And Trim(rsBSXML.Fields("xmlhead").Value & "") <> "" Then
                        EndLine2 = Space(11) & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rsBSXML.Fields("descr2").Value & "") <> "" Then
                        EndLine3 = Space(13) & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rsBSXML.Fields("descr3").Value & "") <> "" Then
                        EndLine4 = Space(15) & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rsBSXML.Fields("descr4").Value & "") <> "" Then
                        EndLine5 = Space(17) & "</" & Trim(rsBSXML.Fields("xmlhead").Value & "") & ">"
                    End If
                End If

                ' Before 2013, MiscAdjust wraps the balance sheet miscellaneous expenditure rows
                ' and is closed at TotMiscAdjust.
                If Val(Mid(mdMain.GlYear, 1, 4)) < 2013 Then
                    If (InStr(1, EndLine, "<MiscExpndr>", CompareMethod.Text) And TempType = "BAL") Then
                        F2.WriteLine(Space(11) & "<MiscAdjust>")
                    End If
                End If
                If PVISA = True Then
                    If (InStr(1, EndLine, "<AmtDisallUs40PyNowAll>", CompareMethod.Text) And TempType = "OI") Then
                        F2.WriteLine(EndLine)
                    Else
                        ' Drops the first two characters of the line, which is two spaces of
                        ' indentation.
                        F2.WriteLine(Mid(EndLine, 3))
                    End If
                Else
                    If (InStr(1, EndLine, "<MethodOfAcct>", CompareMethod.Text) And TempType = "OI") Then

                        rsitr5 = New ADODB.Recordset
                        ' The first row by slno gives the accounting method and the second gives
                        ' the change flag. Only "Cash System" maps to CASH; any other value or
                        ' NULL gives MERC.
                        rsitr5.Open(CodeCommand("select * from ret_taxauditnew where code = ? and d_type = 'OI_4' and slno < 3 order by slno"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                        If rsitr5.RecordCount > 0 Then
                            rsitr5.MoveFirst()
                            If IsDBNull(rsitr5.Fields("Figure").Value) = False Then
                                If rsitr5.Fields("Figure").Value = "Cash System" Then
                                    F2.WriteLine(Space(11) & "<MethodOfAcct>CASH</MethodOfAcct>")
                                Else
                                    F2.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                            Else
                                F2.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                            End If
                            ' The change flag is "Y" only for the exact text "Yes"; NULL or any
                            ' other value gives "N".
                            rsitr5.MoveNext()
                            If Not rsitr5.EOF AndAlso IsDBNull(rsitr5.Fields("Figure").Value) = False Then
                                If rsitr5.Fields("Figure").Value = "Yes" Then
                                    F2.WriteLine(Space(11) & "<ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                Else
                                    F2.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                F2.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If

                        Else
                            ' When no rows are found, the defaults are mercantile with no change
                            ' of method.
                            F2.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                            F2.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                        End If
                        rsitr5.Close()
                        rsitr5 = Nothing
                        ' This MoveNext, together with the one at the loop end, skips the row that
                        ' follows MethodOfAcct.
                        rsBSXML.MoveNext()
                    ElseIf Mid(Trim(EndLine), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                        L1 = 21
                        L2 = InStr(Trim(EndLine), "</OperatingRevenueAmt>", CompareMethod.Text)
                        ' When there is no closing tag (L2 not beyond L1), the row was a group
                        ' opener and nothing is written for it.
                        If L2 > L1 Then
                            If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                F2.WriteLine(Indent & "<OtherOperatingRevenueDtls>")

                                ' A blank name or the "__" placeholder in descr3 is written as
                                ' "Others".
                                If Trim(rsBSXML.Fields("descr3").Value & "") = "" Or Trim(rsBSXML.Fields("descr3").Value & "") = "__" Then
                                    F2.WriteLine(Indent & "<OperatingRevenueName>Others</OperatingRevenueName>")
                                Else
                                    F2.WriteLine(Indent & "<OperatingRevenueName>" & Trim(rsBSXML.Fields("descr3").Value & "") & "</OperatingRevenueName>")
                                End If

                                F2.WriteLine(Indent & EndLine)
                                F2.WriteLine(Indent & "</OtherOperatingRevenueDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(EndLine), 1, Len("<OtherIncDtlsAmt>")) = "<OtherIncDtlsAmt>" Then
                        ' L1 = 17 is the length of "<OtherIncDtlsAmt>". Inside a trading account
                        ' the same amount is written as an other direct expense instead of other
                        ' income. Unlike its neighbours, this branch has no year check.
                        L1 = 17

                        If IsTA = True Then
                            L2 = InStr(Trim(EndLine), "</OtherIncDtlsAmt>", CompareMethod.Text)
                            If L2 > L1 Then
                                If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                    F2.WriteLine(Indent & "<OtherDirectExpenses>")
                                    F2.WriteLine(Indent & "<NatureOfDirectExpense>Others</NatureOfDirectExpense>")
                                    F2.WriteLine(Indent & Replace(EndLine, "OtherIncDtlsAmt", "Amount"))
                                    F2.WriteLine(Indent & "</OtherDirectExpenses>")
                                    ' The tag names, angle brackets and slashes are stripped so
                                    ' that only the number is left. For example, "
                                    ' <OtherIncDtlsAmt>75</OtherIncDtlsAmt>" gives 75.
                                    mdMain.TotDirectExps2020 = Val(Trim(Replace(Replace(Replace(Replace(EndLine, "OtherIncDtlsAmt", ""), "<", ""), ">", ""), "/", "")))
                                End If
                            Else
                                EndLine = ""
                            End If
                        Else
                            L2 = InStr(Trim(EndLine), "</OtherIncDtlsAmt>", CompareMethod.Text)
                            If L2 > L1 Then
                                If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                    F2.WriteLine(Indent & "<OtherIncDtls>")
                                    F2.WriteLine(Indent & "<NatureOfIncome>Others</NatureOfIncome>")
                                    F2.WriteLine(Indent & Replace(EndLine, "OtherIncDtlsAmt", "Amount"))
                                    F2.WriteLine(Indent & "</OtherIncDtls>")
                                End If
                            Else
                                EndLine = ""
                            End If
                        End If
                    ElseIf Mid(Trim(EndLine), 1, Len("<Amount1>")) = "<Amount1>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                        ' L1 = 9 is the length of "<Amount1>", and the same holds for Amount2 and
                        ' Amount3. Each numbered tag is renamed to <Amount> inside its own
                        ' wrapper.
                        L1 = 9
                        L2 = InStr(Trim(EndLine), "</Amount1>", CompareMethod.Text)
                        If L2 > L1 Then
                            If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                F2.WriteLine(Indent & "<OtherIncDtls>")
                                If Trim(rsBSXML.Fields("descr3").Value & "") = "" Or Trim(rsBSXML.Fields("descr3").Value & "") = "__" Then
                                    F2.WriteLine(Indent & "<NatureOfIncome>Others</NatureOfIncome>")
                                Else
                                    F2.WriteLine(Indent & "<NatureOfIncome>" & Trim(rsBSXML.Fields("descr3").Value & "") & "</NatureOfIncome>")
                                End If
                                F2.WriteLine(Indent & Replace(EndLine, "Amount1", "Amount"))
                                F2.WriteLine(Indent & "</OtherIncDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(EndLine), 1, Len("<Amount2>")) = "<Amount2>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                        L1 = 9
                        L2 = InStr(Trim(EndLine), "</Amount2>", CompareMethod.Text)
                        If L2 > L1 Then
                            If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                F2.WriteLine(Indent & "<OtherExpensesDtls>")
                                If Trim(rsBSXML.Fields("descr2").Value & "") = "" Or Trim(rsBSXML.Fields("descr2").Value & "") = "__" Then
                                    F2.WriteLine(Indent & "<ExpenseNature>Other Expenses</ExpenseNature>")
                                Else
                                    F2.WriteLine(Indent & "<ExpenseNature>" & Trim(rsBSXML.Fields("descr2").Value & "") & "</ExpenseNature>")
                                End If
                                F2.WriteLine(Indent & Replace(EndLine, "Amount2", "Amount"))
                                F2.WriteLine(Indent & "</OtherExpensesDtls>")
                            End If
                        End If

                    ElseIf Mid(Trim(EndLine), 1, Len("<Amount3>")) = "<Amount3>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                        L1 = 9
                        L2 = InStr(Trim(EndLine), "</Amount3>", CompareMethod.Text)
                        If L2 > L1 Then
                            If Val(Mid(Trim(EndLine), L1 + 1, L2 - L1 - 1)) <> 0 Then
                                F2.WriteLine(Indent & "<BadDebtAmtDtls>")
                                ' A blank descr2 or "__" gives the PANNOTAVBL marker in place of a
                                ' PAN.
                                If Trim(rsBSXML.Fields("descr2").Value & "") = "" Or Trim(rsBSXML.Fields("descr2").Value & "") = "__" Then
                                    F2.WriteLine(Indent & "<PAN>PANNOTAVBL</PAN>")
                                Else
                                    F2.WriteLine(Indent & "<PAN>" & Trim(rsBSXML.Fields("descr2").Value & "") & "</PAN>")
                                End If
                                F2.WriteLine(Indent & Replace(EndLine, "Amount3", "Amount"))
                                F2.WriteLine(Indent & "</BadDebtAmtDtls>")
                            End If
                        End If

                    Else
                        ' These wrapper openers are skipped here because each non-zero child row
                        ' writes its own wrapper.
                        If Trim(EndLine) <> "<OtherExpensesDtls>" And Trim(EndLine) <> "<OtherOperatingRevenueDtls>" And Trim(EndLine) <> "<OtherIncDtls>" Then
                            F2.WriteLine(Indent & EndLine)
                        End If

                    End If

                End If

                ' The AmtUs43B wrapper opens after this row, and the following rows are indented
                ' two extra spaces. The next headbreak at depth 13 closes it.
                If InStr(1, EndLine, "<AmtDisallUs43BPyNowAll>", CompareMethod.Text) And TempType = "OI" Then
                    F2.WriteLine(Space(SpaceIS) & "  <AmtUs43B>")

                    AmtUs43B = True
                    Indent = "  "

                End If

                If InStr(1, EndLine, "<AmtDisall43B>", CompareMethod.Text) And TempType = "OI" Then
                    F2.WriteLine(Space(SpaceIS) & "  <AmtUs43B>")

                    AmtUs43B = True
                    Indent = "  "

                End If

                ' ExciseCustomsVAT is opened here for the OI section and is closed at the next
                ' depth-13 headbreak.
                If InStr(1, EndLine, "<AmtExciseCustomsVATOutstanding>", CompareMethod.Text) And TempType = "OI" Then
                    F2.WriteLine(Space(SpaceIS) & "  <ExciseCustomsVAT>")

                    AmtExciseCustoms = True
                    Indent = "  "

                End If

                If InStr(1, EndLine, "<TotExciseCustomsVAT>", CompareMethod.Text) And TempType = "PL" And BankInt = True Then
                    F2.WriteLine("             </ExciseCustomsVAT>")
                    BankInt = False
                    Indent = ""
                End If

                ' The fund-sources total ends FundSrc and begins FundApply.
                If InStr(1, EndLine, "<TotFundSrc>", CompareMethod.Text) And TempType = "BAL" Then
                    F2.WriteLine("       </FundSrc>")
                    F2.WriteLine("       <FundApply>")
                End If

                If InStr(1, EndLine, "<TotFundApply>", CompareMethod.Text) And TempType = "BAL" Then
                    F2.WriteLine("       </FundApply>")
                    F2.WriteLine("       <NoBooksOfAccBS>")
                    ' The extra MoveNext means the row after TotFundApply is never read.
                    rsBSXML.MoveNext()

                End If

                If InStr(1, EndLine, "<TotMiscAdjust>", CompareMethod.Text) And TempType = "BAL" And Val(Mid(mdMain.GlYear, 1, 4)) < 2013 Then
                    F2.WriteLine("           </MiscAdjust>")
                End If

                ' The credits total ends CreditsToPL and opens the debit side.
                If InStr(1, EndLine, "<TotCreditsToPL>", CompareMethod.Text) And TempType = "PL" Then
                    F2.WriteLine("       </CreditsToPL>")
                    F2.WriteLine("       <DebitsToPL>")
                    F2.WriteLine("       <DebitPlAcnt>")
                End If

                ' This matches the closing tag, so it fires only once the PBT value line is
                ' complete.
                If InStr(1, EndLine, "</PBT>", CompareMethod.Text) And TempType = "PL" Then

                    F2.WriteLine("       </DebitPlAcnt>")
                    F2.WriteLine("       <TaxProvAppr>")

                End If
                If InStr(1, EndLine, "<AmtAvlAppr>", CompareMethod.Text) And TempType = "PL" Then
                    F2.WriteLine("       <Appropriations>")
                End If

                If InStr(1, EndLine, "<TrfToReserves>", CompareMethod.Text) And TempType = "PL" Then
                    F2.WriteLine("       </Appropriations>")
                End If

                If InStr(1, EndLine, "<PartnerAccBalTrf>", CompareMethod.Text) And TempType = "PL" Then
                    F2.WriteLine("       </TaxProvAppr>")
                    F2.WriteLine("       </DebitsToPL>")
                    F2.WriteLine("       <NoBooksOfAccPL>")
                    ' The extra MoveNext means the row after PartnerAccBalTrf is never read.
                    rsBSXML.MoveNext()

                End If

                ' Before 2017, NoBooksOfAccPL ends at NetProfit; from 2017 it ends at
                ' TotBusinessProfession.
                If InStr(1, EndLine, "<NetProfit>", CompareMethod.Text) And TempType = "PL" And Val(Mid(mdMain.GlYear, 1, 4)) < 2017 Then

                    F2.WriteLine("       </NoBooksOfAccPL>")
                End If
                If InStr(1, EndLine, "<TotBusinessProfession>", CompareMethod.Text) And TempType = "PL" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 Then

                    F2.WriteLine("       </NoBooksOfAccPL>")
                End If

                ' A headbreak row closes the group one level above its own depth. A depth-13 row
                ' writes the depth-11 closer from EndLine2, 15 writes EndLine3 and 17 writes
                ' EndLine4. Because of this, rows must arrive in pslno order exactly as they nest.
                If rsBSXML.Fields("headbreak").Value & "" = True Then

                    If SpaceIS = 13 Then
                        If PVISA = True Then
                            PVISA = False

                            F2.WriteLine("           </AmtDisallUs40>")
                        ElseIf AmtUs43B = True Then
                            AmtUs43B = False
                            F2.WriteLine(Space(SpaceIS) & "  </AmtUs43B>")

                            F2.WriteLine(EndLine2)
                            Indent = ""

                        ElseIf AmtExciseCustoms = True Then
                            AmtExciseCustoms = False
                            F2.WriteLine(Space(SpaceIS) & "  </ExciseCustomsVAT>")

                            F2.WriteLine(EndLine2)
                            Indent = ""

                        Else
                            If PvtMoney = True Or BankInt = True Then

                                F2.WriteLine("  " & EndLine2)
                            Else
                                ' For 2013 and later, a BadDebt headbreak closes BadDebtDtls
                                ' instead of the stored group closer.
                                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 And Mid(Trim(EndLine), 1, Len("<BadDebt>")) = "<BadDebt>" Then
                                    F2.WriteLine("             </BadDebtDtls>")
                                Else
                                    ' This closes the ExciseCustomsVAT wrapper opened at slno 241,
                                    ' but only when that wrapper was actually written.
                                    If InStr(EndLine, "TotExciseCustomsVAT", CompareMethod.Text) > 0 And ExciseCustomsVATWritten = True Then
                                        F2.WriteLine("</ExciseCustomsVAT>")
                                        ExciseCustomsVATWritten = False
                                    End If
                                    F2.WriteLine(EndLine2)
                                End If
                            End If
                        End If
                    ElseIf SpaceIS = 15 Then
                        If Trim(EndLine3) <> "</OtherIncDtls>" And Trim(EndLine3) <> "</OtherOperatingRevenueDtls>" Then
                            F2.WriteLine(EndLine3)
                            ' For 2013 and later, the employee count is the last element of
                            ' AmtDisallUs36, so that group is closed right after it.
                            If Trim(EndLine3) = "</NoOfEmployeesEmployed>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                                F2.WriteLine("           </AmtDisallUs36>")
                            End If
                        End If
                    ElseIf SpaceIS = 17 Then
                        ' For 2013 and later, the sundry creditor total closes SundryCreditorDtls
                        ' instead of the stored depth-15 closer.
                        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 And Mid(Trim(EndLine), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                            F2.WriteLine("                 </SundryCreditorDtls>")

                        ElseIf Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 And Mid(Trim(EndLine), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                            'new head added in which more than one instance
                            F2.WriteLine(EndLine4)
                            ' LoanAdv can repeat, so each NotForPurposeOFBusOrProf closer also
                            ' ends its LoanAdv.
                            F2.WriteLine("             </LoanAdv>")
                        Else
                            F2.WriteLine(EndLine4)
                        End If
                    End If
                End If
                ' From 2019, P&L rows are skipped from CreditsToPL through
                ' TotRevenueFrmOperations. That last row is also passed over by the MoveNext at
                ' the loop end, and a zero gross profit is written in their place.
                If (TempType = "PL" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 And Trim(EndLine) = "<CreditsToPL>") Then
                    While rsBSXML.EOF <> True
                        If Trim(rsBSXML.Fields("xmlhead").Value & "") = "TotRevenueFrmOperations" Then
                            Exit While
                        End If
                        rsBSXML.MoveNext()
                    End While

                    F2.WriteLine("<GrossProfitTrnsfFrmTrdAcc>0</GrossProfitTrnsfFrmTrdAcc>")
                End If
                ' These closers are written after the row itself, so each named total is the last
                ' element of its section.
                If InStr(EndLine, "TotalDebtsManfctrngAcc", CompareMethod.Text) > 0 Then
                    F2.WriteLine("</OpeningInventory>")
                ElseIf InStr(EndLine, "ClsngStckTotal", CompareMethod.Text) > 0 Then
                    F2.WriteLine("</ClosingStock>")
                ElseIf InStr(EndLine, "CostOfGoodsPrdcd", CompareMethod.Text) > 0 Then
                    F2.WriteLine("</ManufacturingAccount>")
                ElseIf InStr(EndLine, "GrossProfitFrmBusProf", CompareMethod.Text) > 0 Then
                    F2.WriteLine("</TradingAccount>")
                    F2.WriteLine("<PARTA_PL>")
                    F2.WriteLine("<CreditsToPL>")
                End If

ExitLoopOfBS:
                rsBSXML.MoveNext()
            Loop
        End If
        rsBSXML.Close()
        rsBSXML = Nothing
        ' Closing the writer flushes the buffered lines and also closes the file stream.
        F2.Close()

    End Sub

    ''' <summary>
    ''' Appends one ScheduleFsiAy2014 element per foreign-income row saved for the current client.
    ''' Columns feed the heads as: year to salary, nat_payment to house property, fig_tot2 to
    ''' capital gains, and circle to other sources.
    ''' </summary>
    Public Sub ScheduleFSI_2014_Details(ByRef das As DataSet)
        ' Append mode creates the file if it is missing. Each routine opens and closes its own
        ' stream, so sections land in the file in the order the routines are called.
        Dim gfile As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim oSW As New System.IO.StreamWriter(gfile)
        Dim rs As Recordset
        Dim Typ As String
        Typ = ""
        Dim SLNo As Double = 1
        Dim TaxAsses As Double
        rs = New Recordset
        TaxAsses = 0
        Dim TaxPaid As Double = 0
        ' A client-side static cursor makes RecordCount return the real row count rather than -1,
        ' and the If below depends on that.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' For years from 2013 on, rows whose rate_intt is stored as '0' are skipped entirely.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then 'changed for A.Y.2014-15
            rs.Open(CodeCommand("select * from ret_taxes where rate_intt <> '0' and code = ? and d_type = '" & "REB90" & "'"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Else
            rs.Open(CodeCommand("select * from ret_taxes where code = ? and d_type = '" & "REB90" & "'"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        End If
        ' With no rows, not even the ZalverixScheduleFsiAy2014 wrapper is written.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            oSW.WriteLine("<ZalverixScheduleFsiAy2014>")

            Do While rs.EOF = False
                oSW.WriteLine("<ScheduleFsiAy2014>")
                oSW.WriteLine("<CountryName>" & System.Security.SecurityElement.Escape(rs.Fields("name_bank").Value & "") & "</CountryName>")
                oSW.WriteLine("<CountryCode>" & rs.Fields("add_bank1").Value & "" & "</CountryCode>")
                oSW.WriteLine("<TaxIdentificationNo>" & rs.Fields("add_bank2").Value & "" & "</TaxIdentificationNo>")
                oSW.WriteLine("<IncFromSal>")
                ' Appending "" turns a Null field into "" so Val returns 0; non-numeric text also
                ' gives 0. A zero or negative amount writes four zeros and omits
                ' DTAAReliefUs90or90A for this head.
                If Val(rs.Fields("year").Value & "") > 0 Then
                    oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("year").Value & "") & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    ' TaxPayableinInd is the smaller of rate_intt and last_amt. For example,
                    ' rate_intt 1200 and last_amt 1500 give 1200; when they are equal, last_amt is
                    ' written.
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    oSW.WriteLine("<TaxReliefinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    ' A blank state writes the literal "a" instead.
                    If (rs.Fields("state").Value & "") <> "" Then
                        oSW.WriteLine("<DTAAReliefUs90or90A>" & rs.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        oSW.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    oSW.WriteLine("<IncFrmOutsideInd>" & "0" & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & "0" & "</TaxPaidOutsideInd>")
                    oSW.WriteLine("<TaxPayableinInd>" & "0" & "</TaxPayableinInd>")
                    oSW.WriteLine("<TaxReliefinInd>" & "0" & "</TaxReliefinInd>")
                End If
                oSW.WriteLine("</IncFromSal>")
                oSW.WriteLine("<IncFromHP>")
                If Val(rs.Fields("nat_payment").Value & "") > 0 Then
                    oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("nat_payment").Value & "") & "</IncFrmOutsideInd>")
                    ' The same country-wide rate_intt and last_amt are repeated under every head
                    ' that has positive income; they are not split between heads.
                    oSW.WriteLine("<TaxPaidOutsideInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    oSW.WriteLine("<TaxReliefinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If (rs.Fields("state").Value & "") <> "" Then
                        oSW.WriteLine("<DTAAReliefUs90or90A>" & rs.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        oSW.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    oSW.WriteLine("<IncFrmOutsideInd>" & "0" & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & "0" & "</TaxPaidOutsideInd>")
                    oSW.WriteLine("<TaxPayableinInd>" & "0" & "</TaxPayableinInd>")
                    oSW.WriteLine("<TaxReliefinInd>" & "0" & "</TaxReliefinInd>")
                End If
                oSW.WriteLine("</IncFromHP>")
                oSW.WriteLine("<IncCapGain>")
                If Val(rs.Fields("fig_tot2").Value & "") > 0 Then
                    oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("fig_tot2").Value & "") & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    oSW.WriteLine("<TaxReliefinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If (rs.Fields("state").Value & "") <> "" Then
                        oSW.WriteLine("<DTAAReliefUs90or90A>" & rs.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        oSW.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    oSW.WriteLine("<IncFrmOutsideInd>" & "0" & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & "0" & "</TaxPaidOutsideInd>")
                    oSW.WriteLine("<TaxPayableinInd>" & "0" & "</TaxPayableinInd>")
                    oSW.WriteLine("<TaxReliefinInd>" & "0" & "</TaxReliefinInd>")
                End If
                oSW.WriteLine("</IncCapGain>")
                oSW.WriteLine("<IncOthSrc>")
                If Val(rs.Fields("circle").Value & "") > 0 Then
                    oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("circle").Value & "") & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    oSW.WriteLine("<TaxReliefinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If (rs.Fields("state").Value & "") <> "" Then
                        oSW.WriteLine("<DTAAReliefUs90or90A>" & rs.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        oSW.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    oSW.WriteLine("<IncFrmOutsideInd>" & "0" & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & "0" & "</TaxPaidOutsideInd>")
                    oSW.WriteLine("<TaxPayableinInd>" & "0" & "</TaxPayableinInd>")
                    oSW.WriteLine("<TaxReliefinInd>" & "0" & "</TaxReliefinInd>")
                End If
                oSW.WriteLine("</IncOthSrc>")
                oSW.WriteLine("<TotalCountryWise>")
                ' The total income comes straight from amt_recd and is not recomputed from the
                ' four heads. It is written even when every head is zero.
                oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("amt_recd").Value & "") & "</IncFrmOutsideInd>")
                oSW.WriteLine("<TaxPaidOutsideInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                    oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                Else
                    oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                End If
                oSW.WriteLine("<TaxReliefinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                oSW.WriteLine("</TotalCountryWise>")
                oSW.WriteLine("</ScheduleFsiAy2014>")
                rs.MoveNext()
            Loop
            oSW.WriteLine("</ZalverixScheduleFsiAy2014>")
        End If
        rs.Close()
        rs = Nothing
        oSW.Close()
    End Sub


    ''' <summary>
    ''' Writes one Chapter VI-A deduction entry. Each helper opens and closes its own append stream,
    ''' so the caller must have closed any other writer on ClientPath_Dup first.
    ''' </summary>
    Private Sub GenSchDI1(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim TemStr As String = ""

        sw.WriteLine("<DeductionUndChapVIA>")
        sw.WriteLine("<Section>" & TempSec & "</Section>")
        sw.WriteLine("<EligibleAmount>" & TempFig1 & "</EligibleAmount>")
        sw.WriteLine("<DeductionAttribute>" & TempFig2 & "</DeductionAttribute>")
        sw.WriteLine("</DeductionUndChapVIA>")

        sw.Close()
    End Sub

    ''' <summary>
    ''' Writes one long-term capital gain exemption entry.
    ''' </summary>
    Private Sub GenSchDI2(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim TemStr As String = ""

        sw.WriteLine("<LongTermCapitalGain>")
        sw.WriteLine("<Section>" & TempSec & "</Section>")
        sw.WriteLine("<AmountUtilizedCG>" & TempFig1 & "</AmountUtilizedCG>")
        sw.WriteLine("<AmountUtilized>" & TempFig2 & "</AmountUtilized>")
        sw.WriteLine("</LongTermCapitalGain>")
        sw.Close()
    End Sub

    ''' <summary>
    ''' Writes one short-term capital gain exemption entry.
    ''' </summary>
    Private Sub GenSchDI3(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim TemStr As String = ""

        sw.WriteLine("<ShortTermCapitalGain>")
        sw.WriteLine("<Section>" & TempSec & "</Section>")
        sw.WriteLine("<AmountUtilizedCG>" & TempFig1 & "</AmountUtilizedCG>")
        sw.WriteLine("<AmountUtilized>" & TempFig2 & "</AmountUtilized>")
        sw.WriteLine("</ShortTermCapitalGain>")
        sw.Close()
    End Sub

End Class
