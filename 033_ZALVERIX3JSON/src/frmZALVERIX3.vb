' Builds the ScheduleAL section of a JSON document from the rows stored under Sch_AL for the
' current Glcode, and sends it out piece by piece through WriteJSON. A first query loads every
' row's figure into a local amount keyed by slno. A year and non-zero test then decides whether
' the full schedule is written. When it is, a second query per non-zero immovable amount fetches
' that row's address and description, followed by the movable asset totals. When it is not, a flag
' leads to a zero-filled fallback schedule for years from 2019 on. Rs1 is reused for every query,
' so each open must be matched by a close before the next.
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Requires Glcode, Glyear and an open Connection2, and writes nothing when the Sch_AL rows are
    ''' missing or all zero and the year is before 2019. Emitted fragments end in "}," so the
    ''' surrounding output must follow this schedule with another member.
    ''' </summary>
    Public Sub ScheduleAL_JSON()
        ' Separator placed before each immovable item: empty before the first and "," after it. It
        ' also records whether any item was written, which decides if the array is closed.
        Dim lastcomma1 As String = ""
        ' Stays True only when the full schedule is skipped, and then selects the fallback block
        ' after the check label.
        Dim al As Boolean = True
        Dim objMain As New clsMain
        Dim Rs1 As New ADODB.Recordset
        ' A client-side static cursor gives a real RecordCount, and the RecordCount > 0 tests
        ' below depend on it.
        Rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs2 As New ADODB.Recordset
        rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs3 As New ADODB.Recordset
        rs3.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Each variable holds the figure of one slno and stays 0 when no row with that slno
        ' exists. The ones with descriptive names feed the MovableAsset and liability members. The
        ' numbered ones feed the gating test, and the immovable items where they are listed below.
        Dim amount3 As Double = 0
        Dim amount4 As Double = 0
        Dim depositsInBank As Double = 0
        Dim sharesAndSecurities As Double = 0
        Dim insurancePolicies As Double = 0
        Dim loansAndAdvancesGiven As Double = 0
        Dim cashInHand As Double = 0
        Dim jewelleryBullion As Double = 0
        Dim artCollection As Double = 0
        Dim vehicles As Double = 0
        Dim amount15 As Double = 0
        Dim liabilityInRelatAssets As Double = 0
        Dim amount25 As Double = 0
        Dim amount26 As Double = 0
        Dim amount27 As Double = 0
        Dim amount29 As Double = 0
        Dim amount30 As Double = 0
        Dim amount31 As Double = 0
        Dim amount32 As Double = 0
        Dim amount33 As Double = 0
        Dim amount60 As Double = 0
        Dim amount61 As Double = 0
        Dim amount62 As Double = 0
        Dim amount63 As Double = 0
        Dim amount64 As Double = 0
        Dim amount65 As Double = 0
        Dim amount66 As Double = 0
        Dim amount67 As Double = 0
        Dim amount68 As Double = 0
        Dim amount69 As Double = 0
        Dim amount50 As Double = 0
        Dim amount51 As Double = 0
        Dim amount52 As Double = 0
        Dim amount53 As Double = 0
        Dim amount54 As Double = 0
        Dim amount55 As Double = 0
        Dim amount56 As Double = 0
        Dim amount57 As Double = 0
        Dim amount58 As Double = 0
        Dim amount59 As Double = 0
        Dim amount101 As Double = 0
        Dim amount102 As Double = 0
        Dim amount103 As Double = 0
        Dim amount104 As Double = 0
        Dim amount105 As Double = 0
        Dim amount106 As Double = 0
        Dim amount107 As Double = 0
        Dim amount108 As Double = 0
        Dim amount109 As Double = 0
        Dim amount110 As Double = 0
        Dim amount111 As Double = 0
        Dim amount112 As Double = 0
        Dim amount113 As Double = 0
        Dim amount114 As Double = 0
        Dim amount115 As Double = 0

        ' Single quotes in the code are doubled so the value stays inside the SQL string literal.
        ' Rows come in slno order, so if two rows share a slno, the later row's figure is the one
        ' kept.
        Rs1.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' order by slno", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim r As Integer
        Dim sno As Double
        ' With no rows every amount stays 0, and the test below jumps to the check label.
        If Rs1.RecordCount > 0 Then
            Rs1.MoveFirst()
            Do While Not Rs1.EOF
                ' Appending "" turns a null slno into an empty string, which Val reads as 0. Since
                ' no Case is 0, such a row is ignored, and so is any slno not listed here.
                Select Case Val(Rs1.Fields("slno").Value & "")
                    Case 3
                        ' Val reads a null or non-numeric figure as 0, so such a row counts the
                        ' same as having no row.
                        amount3 = Val(Rs1.Fields("figure").Value & "")
                    Case 4
                        amount4 = Val(Rs1.Fields("figure").Value & "")
                    Case 7
                        depositsInBank = Val(Rs1.Fields("figure").Value & "")
                    Case 8
                        sharesAndSecurities = Val(Rs1.Fields("figure").Value & "")
                    Case 9
                        insurancePolicies = Val(Rs1.Fields("figure").Value & "")
                    Case 10
                        loansAndAdvancesGiven = Val(Rs1.Fields("figure").Value & "")
                    Case 11
                        cashInHand = Val(Rs1.Fields("figure").Value & "")
                    Case 12
                        jewelleryBullion = Val(Rs1.Fields("figure").Value & "")
                    Case 13
                        artCollection = Val(Rs1.Fields("figure").Value & "")
                    Case 14
                        vehicles = Val(Rs1.Fields("figure").Value & "")
                    Case 15
                        amount15 = Val(Rs1.Fields("figure").Value & "")
                    Case 16
                        liabilityInRelatAssets = Val(Rs1.Fields("figure").Value & "")
                    Case 25
                        amount25 = Val(Rs1.Fields("figure").Value & "")
                    Case 26
                        amount26 = Val(Rs1.Fields("figure").Value & "")
                    Case 27
                        amount27 = Val(Rs1.Fields("figure").Value & "")
                    Case 29
                        amount29 = Val(Rs1.Fields("figure").Value & "")
                    Case 30
                        amount30 = Val(Rs1.Fields("figure").Value & "")
                    Case 31
                        amount31 = Val(Rs1.Fields("figure").Value & "")
                    Case 32
                        amount32 = Val(Rs1.Fields("figure").Value & "")
                    Case 33
                        amount33 = Val(Rs1.Fields("figure").Value & "")
                    Case 60
                        amount60 = Val(Rs1.Fields("figure").Value & "")
                    Case 61
                        amount61 = Val(Rs1.Fields("figure").Value & "")
                    Case 62
                        amount62 = Val(Rs1.Fields("figure").Value & "")
                    Case 63
                        amount63 = Val(Rs1.Fields("figure").Value & "")
                    Case 64
                        amount64 = Val(Rs1.Fields("figure").Value & "")
                    Case 65
                        amount65 = Val(Rs1.Fields("figure").Value & "")
                    Case 66
                        amount66 = Val(Rs1.Fields("figure").Value & "")
                    Case 67
                        amount67 = Val(Rs1.Fields("figure").Value & "")
                    Case 68
                        amount68 = Val(Rs1.Fields("figure").Value & "")
                    Case 69
                        amount69 = Val(Rs1.Fields("figure").Value & "")
                    Case 50
                        amount50 = Val(Rs1.Fields("figure").Value & "")
                    Case 51
                        amount51 = Val(Rs1.Fields("figure").Value & "")
                    Case 52
                        amount52 = Val(Rs1.Fields("figure").Value & "")
                    Case 53
                        amount53 = Val(Rs1.Fields("figure").Value & "")
                    Case 54
                        amount54 = Val(Rs1.Fields("figure").Value & "")
                    Case 55
                        amount55 = Val(Rs1.Fields("figure").Value & "")
                    Case 56
                        amount56 = Val(Rs1.Fields("figure").Value & "")
                    Case 57
                        amount57 = Val(Rs1.Fields("figure").Value & "")
                    Case 58
                        amount58 = Val(Rs1.Fields("figure").Value & "")
                    Case 59
                        amount59 = Val(Rs1.Fields("figure").Value & "")
                    Case 101
                        amount101 = Val(Rs1.Fields("figure").Value & "")
                    Case 102
                        amount102 = Val(Rs1.Fields("figure").Value & "")
                    Case 103
                        amount103 = Val(Rs1.Fields("figure").Value & "")
                    Case 104
                        amount104 = Val(Rs1.Fields("figure").Value & "")
                    Case 105
                        amount105 = Val(Rs1.Fields("figure").Value & "")
                    Case 106
                        amount106 = Val(Rs1.Fields("figure").Value & "")
                    Case 107
                        amount107 = Val(Rs1.Fields("figure").Value & "")
                    Case 108
                        amount108 = Val(Rs1.Fields("figure").Value & "")
                    Case 109
                        amount109 = Val(Rs1.Fields("figure").Value & "")
                    Case 110
                        amount110 = Val(Rs1.Fields("figure").Value & "")
                    Case 111
                        amount111 = Val(Rs1.Fields("figure").Value & "")
                    Case 112
                        amount112 = Val(Rs1.Fields("figure").Value & "")
                    Case 113
                        amount113 = Val(Rs1.Fields("figure").Value & "")
                    Case 114
                        amount114 = Val(Rs1.Fields("figure").Value & "")
                    Case 115
                        amount115 = Val(Rs1.Fields("figure").Value & "")
                End Select
                Rs1.MoveNext()
            Loop
        End If
        ' Rs1 is closed here so it can be reopened for each slno in the immovable loop.
        Rs1.Close()

        ' The two branches have empty bodies and only serve to bypass the GoTo. The first covers
        ' slno 3 to 16, 25 to 33 and 50 to 69, and the second covers 101 to 115. Both need the
        ' first four characters of Glyear to read as 2017 or later. For example, with only
        ' amount105 = 50000 and a Glyear starting "2018", the first test fails, the second passes,
        ' and the schedule is written. With a Glyear starting "2016", control goes to check.
        If (amount3 <> 0 Or amount4 <> 0 Or depositsInBank <> 0 Or sharesAndSecurities <> 0 Or insurancePolicies <> 0 Or
            loansAndAdvancesGiven <> 0 Or cashInHand <> 0 Or jewelleryBullion <> 0 Or artCollection <> 0 Or vehicles <> 0 Or
            amount15 <> 0 Or liabilityInRelatAssets <> 0 Or amount25 <> 0 Or amount26 <> 0 Or amount27 <> 0 Or amount29 <> 0 Or
            amount30 <> 0 Or amount31 <> 0 Or amount32 <> 0 Or amount33 <> 0 Or amount60 <> 0 Or amount61 <> 0 Or amount62 <> 0 Or
            amount63 <> 0 Or amount64 <> 0 Or amount65 <> 0 Or amount66 <> 0 Or amount67 <> 0 Or amount68 <> 0 Or amount69 <> 0 Or
            amount50 <> 0 Or amount51 <> 0 Or amount52 <> 0 Or amount53 <> 0 Or amount54 <> 0 Or amount55 <> 0 Or amount56 <> 0 Or
            amount57 <> 0 Or amount58 <> 0 Or amount59 <> 0) And Val(Mid(Glyear, 1, 4)) >= 2017 Then
        ElseIf (amount101 <> 0 Or amount102 <> 0 Or amount103 <> 0 Or amount104 <> 0 Or amount105 <> 0 Or amount106 <> 0 Or
            amount107 <> 0 Or amount108 <> 0 Or amount109 <> 0 Or amount110 <> 0 Or amount111 <> 0 Or amount112 <> 0 Or
            amount113 <> 0 Or amount114 <> 0 Or amount115 <> 0) And Val(Mid(Glyear, 1, 4)) >= 2017 Then
        Else
            ' Skipping here leaves al True, so the fallback decides whether anything is written at
            ' all.
            GoTo check
        End If

        ' Cleared before writing so the fallback after check cannot emit a second ScheduleAL
        ' object.
        al = False
        sno = 0
        WriteJSON(Chr(34) & "ScheduleAL" & Chr(34) & ":")
        WriteJSON("{")
        ' The test uses the sum, so amounts that cancel, such as 5 and -5, leave out the whole
        ' ImmovableDetails array even though each one is non-zero.
        If amount3 + amount4 + amount25 + amount26 + amount27 + amount50 + amount51 + amount52 + amount53 + amount54 + amount55 +
            amount56 + amount57 + amount58 + amount59 + amount101 + amount102 + amount103 + amount104 + amount105 + amount106 +
            amount107 + amount108 + amount109 + amount110 + amount111 + amount112 + amount113 + amount114 + amount115 <> 0 Then
            WriteJSON(Chr(34) & "ImmovableDetails" & Chr(34) & ":")
            WriteJSON("[")
            ' Each pass takes the first non-zero amount in the fixed order 3, 4, 25, 26, 27, 50 to
            ' 59, 101 to 115. It stores its slno in r and its value in sno, then zeroes it so the
            ' next pass moves on. For example, with amount4 = 200000 and amount51 = 350000, pass
            ' one handles slno 4, pass two handles slno 51, and pass three reaches Exit Do.
            Do While True
                If amount3 <> 0 Then
                    r = 3
                    sno = amount3
                    amount3 = 0
                ElseIf amount4 <> 0 Then
                    r = 4
                    sno = amount4
                    amount4 = 0
                ElseIf amount25 <> 0 Then
                    r = 25
                    sno = amount25
                    amount25 = 0
                ElseIf amount26 <> 0 Then
                    r = 26
                    sno = amount26
                    amount26 = 0
                ElseIf amount27 <> 0 Then
                    r = 27
                    sno = amount27
                    amount27 = 0
                ElseIf amount50 <> 0 Then
                    r = 50
                    sno = amount50
                    amount50 = 0
                ElseIf amount51 <> 0 Then
                    r = 51
                    sno = amount51
                    amount51 = 0
                ElseIf amount52 <> 0 Then
                    r = 52
                    sno = amount52
                    amount52 = 0
                ElseIf amount53 <> 0 Then
                    r = 53
                    sno = amount53
                    amount53 = 0
                ElseIf amount54 <> 0 Then
                    r = 54
                    sno = amount54
                    amount54 = 0
                ElseIf amount55 <> 0 Then
                    r = 55
                    sno = amount55
                    amount55 = 0
                ElseIf amount56 <> 0 Then
                    r = 56
                    sno = amount56
                    amount56 = 0
                ElseIf amount57 <> 0 Then
                    r = 57
                    sno = amount57
                    amount57 = 0
                ElseIf amount58 <> 0 Then
                    r = 58
                    sno = amount58
                    amount58 = 0
                ElseIf amount59 <> 0 Then
                    r = 59
                    sno = amount59
                    amount59 = 0
                ElseIf amount101 <> 0 Then
                    r = 101
                    sno = amount101
                    amount101 = 0
                ElseIf amount102 <> 0 Then
                    r = 102
                    sno = amount102
                    amount102 = 0
                ElseIf amount103 <> 0 Then
                    r = 103
                    sno = amount103
                    amount103 = 0
                ElseIf amount104 <> 0 Then
                    r = 104
                    sno = amount104
                    amount104 = 0
                ElseIf amount105 <> 0 Then
                    r = 105
                    sno = amount105
                    amount105 = 0
                ElseIf amount106 <> 0 Then
                    r = 106
                    sno = amount106
                    amount106 = 0
                ElseIf amount107 <> 0 Then
                    r = 107
                    sno = amount107
                    amount107 = 0
                ElseIf amount108 <> 0 Then
                    r = 108
                    sno = amount108
                    amount108 = 0
                ElseIf amount109 <> 0 Then
                    r = 109
                    sno = amount109
                    amount109 = 0
                ElseIf amount110 <> 0 Then
                    r = 110
                    sno = amount110
                    amount110 = 0
                ElseIf amount111 <> 0 Then
                    r = 111
                    sno = amount111
                    amount111 = 0
                ElseIf amount112 <> 0 Then
                    r = 112
                    sno = amount112
                    amount112 = 0
                ElseIf amount113 <> 0 Then
                    r = 113
                    sno = amount113
                    amount113 = 0
                ElseIf amount114 <> 0 Then
                    r = 114
                    sno = amount114
                    amount114 = 0
                ElseIf amount115 <> 0 Then
                    r = 115
                    sno = amount115
                    amount115 = 0
                Else
                    ' Reached once every listed amount has been zeroed, which ends the loop after
                    ' one pass per non-zero amount.
                    Exit Do
                End If
                ' Fetches the address and description for the chosen slno only. When several rows
                ' share that slno, the fields come from whichever row is current after opening,
                ' while the amount is the figure kept by the first pass.
                Rs1.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & r, Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ' If the row is gone, nothing is written for this amount and lastcomma1 is
                ' unchanged, so separators stay correct.
                If Rs1.RecordCount > 0 Then
                    WriteJSON(lastcomma1 & "{")
                    WriteJSON(Chr(34) & "AddressAL" & Chr(34) & ":")
                    WriteJSON("{")
                    ' Each optional address member carries a trailing comma. This is valid because
                    ' PinCode is always written last inside AddressAL.
                    If ((Rs1.Fields("Add1").Value & "") <> "") Then
                        WriteJSON(Chr(34) & "ResidenceNo" & Chr(34) & ":" & Chr(34) & JsonText(Rs1.Fields("Add1").Value & "") & Chr(34) & ",")
                    End If
                    If ((Rs1.Fields("Add2").Value & "") <> "") Then
                        WriteJSON(Chr(34) & "ResidenceName" & Chr(34) & ":" & Chr(34) & JsonText(Rs1.Fields("Add2").Value & "") & Chr(34) & ",")
                    End If
                    If ((Rs1.Fields("Add3").Value & "") <> "") Then
                        WriteJSON(Chr(34) & "RoadOrStreet" & Chr(34) & ":" & Chr(34) & JsonText(Rs1.Fields("Add3").Value & "") & Chr(34) & ",")
                    End If
                    If ((Rs1.Fields("Add4").Value & "") <> "") Then
                        WriteJSON(Chr(34) & "LocalityOrArea" & Chr(34) & ":" & Chr(34) & JsonText(Rs1.Fields("Add4").Value & "") & Chr(34) & ",")
                    End If
                    If ((Rs1.Fields("Add5").Value & "") <> "") Then
                        WriteJSON(Chr(34) & "CityOrTownOrDistrict" & Chr(34) & ":" & Chr(34) & JsonText(Rs1.Fields("Add5").Value & "") & Chr(34) & ",")
                    End If
                    If ((Rs1.Fields("Add6").Value & "") <> "") Then
                        WriteJSON(Chr(34) & "StateCode" & Chr(34) & ":" & Chr(34) & JsonText(Rs1.Fields("Add6").Value & "") & Chr(34) & ",")
                    End If
                    If ((Rs1.Fields("Add7").Value & "") <> "") Then
                        WriteJSON(Chr(34) & "CountryCode" & Chr(34) & ":" & Chr(34) & JsonText(Rs1.Fields("Add7").Value & "") & Chr(34) & ",")
                    End If
                    ' PinCode is written unquoted as a number through Val, so an empty or null
                    ' Add8 comes out as 0 instead of an empty string.
                    WriteJSON(Chr(34) & "PinCode" & Chr(34) & ":" & Val(Rs1.Fields("Add8").Value & "") & "")
                    WriteJSON("},")
                    ' Description is always present, and a null descr2 becomes an empty quoted
                    ' string.
                    WriteJSON(Chr(34) & "Description" & Chr(34) & ":" & Chr(34) & JsonText(Rs1.Fields("descr2").Value & "") & Chr(34) & ",")
                    ' Uses the amount saved from the first pass, not a figure from the row just
                    ' read, and adds no trailing comma because the item closes next.
                    WriteJSON(Chr(34) & "Amount" & Chr(34) & ":" & Val(sno) & "")
                    WriteJSON("}")
                    ' From now on every further item is prefixed with a comma, keeping the array
                    ' valid JSON.
                    lastcomma1 = ","
                End If
                ' Closed on every pass, whether or not a row was found, so the next Open on Rs1
                ' succeeds.
                Rs1.Close()
            Loop
        End If

        ' The array is closed only when at least one item was written. The comma is there because
        ' MovableAsset always follows.
        If lastcomma1 <> "" Then
            WriteJSON("],")
        End If
        ' MovableAsset is written whenever the full schedule is, even if every movable figure is
        ' 0, for example when only immovable amounts are non-zero.
        WriteJSON(Chr(34) & "MovableAsset" & Chr(34) & ":")
        WriteJSON("{")
        WriteJSON(Chr(34) & "DepositsInBank" & Chr(34) & ":" & Val(depositsInBank) & ",")
        WriteJSON(Chr(34) & "SharesAndSecurities" & Chr(34) & ":" & Val(sharesAndSecurities) & ",")
        WriteJSON(Chr(34) & "InsurancePolicies" & Chr(34) & ":" & Val(insurancePolicies) & ",")
        WriteJSON(Chr(34) & "LoansAndAdvancesGiven" & Chr(34) & ":" & Val(loansAndAdvancesGiven) & ",")
        WriteJSON(Chr(34) & "CashInHand" & Chr(34) & ":" & Val(cashInHand) & ",")
        WriteJSON(Chr(34) & "JewelleryBullionEtc" & Chr(34) & ":" & Val(jewelleryBullion) & ",")
        WriteJSON(Chr(34) & "ArchCollDrawPaintSulpArt" & Chr(34) & ":" & Val(artCollection) & ",")
        ' Last member of MovableAsset, so it has no trailing comma.
        WriteJSON(Chr(34) & "VehiclYachtsBoatsAircrafts" & Chr(34) & ":" & Val(vehicles) & "")
        WriteJSON("},")
        ' Written directly from the Double without Val, and as the last member of ScheduleAL it
        ' has no comma.
        WriteJSON(Chr(34) & "LiabilityInRelatAssets" & Chr(34) & ":" & liabilityInRelatAssets & "")
        ' Closes ScheduleAL with a trailing comma, so whatever follows in the output must supply
        ' another member.
        WriteJSON("},")
' Reached either by the GoTo, with al still True, or by falling through after the full schedule,
' with al False.
check:

        ' Here al is True only when the gating test failed. If Glyear reads as 2019 or later, that
        ' failure means every movable and liability figure is 0. So this block writes a schedule
        ' of zeros with no ImmovableDetails, and a Glyear starting "2018" writes nothing.
        If al And Val(Mid(Glyear, 1, 4)) >= 2019 Then
            WriteJSON(Chr(34) & "ScheduleAL" & Chr(34) & ":")
            WriteJSON("{")
            WriteJSON(Chr(34) & "MovableAsset" & Chr(34) & ":")
            WriteJSON("{")
            WriteJSON(Chr(34) & "DepositsInBank" & Chr(34) & ":" & Val(depositsInBank) & ",")
            WriteJSON(Chr(34) & "SharesAndSecurities" & Chr(34) & ":" & Val(sharesAndSecurities) & ",")
            WriteJSON(Chr(34) & "InsurancePolicies" & Chr(34) & ":" & Val(insurancePolicies) & ",")
            WriteJSON(Chr(34) & "LoansAndAdvancesGiven" & Chr(34) & ":" & Val(loansAndAdvancesGiven) & ",")
            WriteJSON(Chr(34) & "CashInHand" & Chr(34) & ":" & Val(cashInHand) & ",")
            WriteJSON(Chr(34) & "JewelleryBullionEtc" & Chr(34) & ":" & Val(jewelleryBullion) & ",")
            WriteJSON(Chr(34) & "ArchCollDrawPaintSulpArt" & Chr(34) & ":" & Val(artCollection) & ",")
            WriteJSON(Chr(34) & "VehiclYachtsBoatsAircrafts" & Chr(34) & ":" & Val(vehicles) & "")
            WriteJSON("},")
            WriteJSON(Chr(34) & "LiabilityInRelatAssets" & Chr(34) & ":" & liabilityInRelatAssets & "")
            ' Same closing "}," as the full schedule, so callers see the same trailing-comma shape
            ' whichever path emitted ScheduleAL.
            WriteJSON("},")
        End If

        ' Drops the reference to rs2, which is not opened anywhere in this method.
        rs2 = Nothing
        ' Rs1 was already closed inside the loop, so closing it
        ' again without this check would fail.
        If rs3.State = ADODB.ObjectStateEnum.adStateOpen Then rs3.Close()
        rs3 = Nothing
        If Rs1.State = ADODB.ObjectStateEnum.adStateOpen Then Rs1.Close()
        ' Rs1 was closed after the first query and at the end of each loop pass, so the state
        ' check above leaves it untouched before the reference is released.
        Rs1 = Nothing
    End Sub

End Class
