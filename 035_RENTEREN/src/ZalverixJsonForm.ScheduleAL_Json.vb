' Builds the ScheduleAL member of a JSON document from the rows of ret_taxauditnew whose code
' matches Glcode and whose d_type is Sch_AL, sending the text out piece by piece through
' WriteJSON. ScheduleAL_JSON first reads every such row once and parks each figure in a numbered
' slot chosen by the row's slno. It then queries single rows again by slno to fetch address and
' description text for each nonzero slot. The slot values decide which arrays appear and the order
' of their entries. The year prefix of GlYear gates all output, and a fallback writes an object
' with movable assets only, from 2019 on, when the full block was not written.
Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Runs in three phases on the shared connection con. First a load pass reads all Sch_AL rows
    ''' for Glcode. Then a full write runs when some slot is nonzero and the year is at least 2017.
    ''' Last, a minimal write runs when the full write was skipped and the year is at least 2019.
    ''' Every piece that has another member after it ends in a comma, so valid JSON depends on the
    ''' exact order of the WriteJSON calls. Moving, adding or dropping a call shifts the commas and
    ''' braces around it.
    ''' </summary>
    Public Sub ScheduleAL_JSON()
        ' Separator written before each array entry. It is empty before the first entry and
        ' becomes a comma once an entry has been written, so entries come out as {..},{..} with no
        ' leading comma. It also records whether any entry was written, which decides the closing
        ' bracket and, for the firm array, the InterstAOPFlag value.
        Dim mvarval As String = ""
        ' Stays True until the full ScheduleAL block starts. The fallback near the end runs only
        ' while it is still True, so at most one ScheduleAL member is written per call.
        Dim flgScheduleAL As Boolean = True

        Dim mcls As clsMain = New clsMain
        ' Client-side cursors fetch the whole result on Open, so RecordCount gives the row count
        ' the code tests before reading. The same object is reopened many times below, so each
        ' Open must follow a Close.
        Dim rsAL As New ADODB.Recordset : rsAL.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsAL3 As New ADODB.Recordset : rsAL3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsAL2 As New ADODB.Recordset : rsAL2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim mval_a As Double = 0
        Dim mval_b As Double = 0
        Dim mval_c As Double = 0
        Dim mval_d As Double = 0
        ' Slots mval_1 to mval_55 each hold one figure, filled by slno during the load pass. Slots
        ' 1, 2, 13 to 15 and 31 to 55 feed ImmovableDetails. Slots 3 to 10 feed MovableAsset, slot
        ' 12 feeds LiabilityInRelatAssets, and slots 16 to 30 feed InterestHeldInaAsset. A slot
        ' left at zero may mean no row, an empty figure or a figure of zero, and the writers skip
        ' all three alike.
        Dim mval_1 As Double = 0
        Dim mval_2 As Double = 0
        Dim mval_3 As Double = 0
        Dim mval_4 As Double = 0
        Dim mval_5 As Double = 0
        Dim mval_6 As Double = 0
        Dim mval_7 As Double = 0
        Dim mval_8 As Double = 0
        Dim mval_9 As Double = 0
        Dim mval_10 As Double = 0
        Dim mval_11 As Double = 0
        Dim mval_12 As Double = 0
        Dim mval_13 As Double = 0
        Dim mval_14 As Double = 0
        Dim mval_15 As Double = 0
        Dim mval_16 As Double = 0
        Dim mval_17 As Double = 0
        Dim mval_18 As Double = 0
        Dim mval_19 As Double = 0
        Dim mval_20 As Double = 0
        Dim mval_21 As Double = 0
        Dim mval_22 As Double = 0
        Dim mval_23 As Double = 0
        Dim mval_24 As Double = 0
        Dim mval_25 As Double = 0
        Dim mval_26 As Double = 0
        Dim mval_27 As Double = 0
        Dim mval_28 As Double = 0
        Dim mval_29 As Double = 0
        Dim mval_30 As Double = 0
        Dim mval_31 As Double = 0
        Dim mval_32 As Double = 0
        Dim mval_33 As Double = 0
        Dim mval_34 As Double = 0
        Dim mval_35 As Double = 0
        Dim mval_36 As Double = 0
        Dim mval_37 As Double = 0
        Dim mval_38 As Double = 0
        Dim mval_39 As Double = 0
        Dim mval_40 As Double = 0
        Dim mval_41 As Double = 0
        Dim mval_42 As Double = 0
        Dim mval_43 As Double = 0
        Dim mval_44 As Double = 0
        Dim mval_45 As Double = 0
        Dim mval_46 As Double = 0
        Dim mval_47 As Double = 0
        Dim mval_48 As Double = 0
        Dim mval_49 As Double = 0
        Dim mval_50 As Double = 0
        Dim mval_51 As Double = 0
        Dim mval_52 As Double = 0
        Dim mval_53 As Double = 0
        Dim mval_54 As Double = 0
        Dim mval_55 As Double = 0

        ' Loads every Sch_AL row for the current Glcode, ordered by slno. Replace doubles each
        ' single quote in the trimmed code so the value stays inside the SQL string literal; for
        ' example AB'C becomes AB''C.
        rsAL.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no rows, every slot stays zero and the guard below fails. Only the fallback from
        ' 2019 on can then write anything.
        If rsAL.RecordCount > 0 Then
            ' Starts from the first row; the client cursor allows repositioning after the count
            ' was read.
            rsAL.MoveFirst()
            While rsAL.EOF = False
                ' Maps each row's slno to a slot. The & "" turns a Null field into an empty
                ' string, and Val of an empty string is 0, which matches no case, so a row with a
                ' Null slno is ignored. Rows whose slno is not listed are ignored too. If two rows
                ' share an slno, the row read later in this pass overwrites the earlier figure.
                Select Case Val(rsAL.Fields("slno").Value & "")
                    ' Rows with slno 3 and 4 give the first two ImmovableDetails candidates, which
                    ' are written before any other immovable slot. Val reads the leading number of
                    ' the figure text, so "1500.75" gives 1500.75, and a Null figure gives 0.
                    Case 3
                        mval_1 = Val(rsAL.Fields("figure").Value & "")
                    Case 4
                        mval_2 = Val(rsAL.Fields("figure").Value & "")
                    ' Rows with slno 7 to 14 fill mval_3 to mval_10. These are written as the
                    ' eight MovableAsset amounts in the same order, from DepositsInBank through
                    ' VehiclYachtsBoatsAircrafts.
                    Case 7
                        mval_3 = Val(rsAL.Fields("figure").Value & "")
                    Case 8
                        mval_4 = Val(rsAL.Fields("figure").Value & "")
                    Case 9
                        mval_5 = Val(rsAL.Fields("figure").Value & "")
                    Case 10
                        mval_6 = Val(rsAL.Fields("figure").Value & "")
                    Case 11
                        mval_7 = Val(rsAL.Fields("figure").Value & "")
                    Case 12
                        mval_8 = Val(rsAL.Fields("figure").Value & "")
                    Case 13
                        mval_9 = Val(rsAL.Fields("figure").Value & "")
                    Case 14
                        mval_10 = Val(rsAL.Fields("figure").Value & "")
                    Case 15
                        mval_11 = Val(rsAL.Fields("figure").Value & "")
                    ' Rows with slno 16 fill mval_12, which is written as LiabilityInRelatAssets
                    ' in both the full and the fallback block.
                    Case 16
                        mval_12 = Val(rsAL.Fields("figure").Value & "")
                    ' Rows with slno 25 to 27 fill mval_13 to mval_15, the immovable slots written
                    ' right after slno 3 and 4.
                    Case 25
                        mval_13 = Val(rsAL.Fields("figure").Value & "")
                    Case 26
                        mval_14 = Val(rsAL.Fields("figure").Value & "")
                    Case 27
                        mval_15 = Val(rsAL.Fields("figure").Value & "")
                    ' Rows with slno 29 to 33 here, and 60 to 69 below, fill mval_16 to mval_30,
                    ' the fifteen slots of the InterestHeldInaAsset array.
                    Case 29
                        mval_16 = Val(rsAL.Fields("figure").Value & "")
                    Case 30
                        mval_17 = Val(rsAL.Fields("figure").Value & "")
                    Case 31
                        mval_18 = Val(rsAL.Fields("figure").Value & "")
                    Case 32
                        mval_19 = Val(rsAL.Fields("figure").Value & "")
                    Case 33
                        mval_20 = Val(rsAL.Fields("figure").Value & "")
                    Case 60
                        mval_21 = Val(rsAL.Fields("figure").Value & "")
                    Case 61
                        mval_22 = Val(rsAL.Fields("figure").Value & "")
                    Case 62
                        mval_23 = Val(rsAL.Fields("figure").Value & "")
                    Case 63
                        mval_24 = Val(rsAL.Fields("figure").Value & "")
                    Case 64
                        mval_25 = Val(rsAL.Fields("figure").Value & "")
                    Case 65
                        mval_26 = Val(rsAL.Fields("figure").Value & "")
                    Case 66
                        mval_27 = Val(rsAL.Fields("figure").Value & "")
                    Case 67
                        mval_28 = Val(rsAL.Fields("figure").Value & "")
                    Case 68
                        mval_29 = Val(rsAL.Fields("figure").Value & "")
                    Case 69
                        mval_30 = Val(rsAL.Fields("figure").Value & "")
                    ' Rows with slno 50 to 59 fill mval_31 to mval_40. These cases come after 60
                    ' to 69 here, but Select Case matches each value against distinct constants,
                    ' so the order of the cases does not change the result.
                    Case 50
                        mval_31 = Val(rsAL.Fields("figure").Value & "")
                    Case 51
                        mval_32 = Val(rsAL.Fields("figure").Value & "")
                    Case 52
                        mval_33 = Val(rsAL.Fields("figure").Value & "")
                    Case 53
                        mval_34 = Val(rsAL.Fields("figure").Value & "")
                    Case 54
                        mval_35 = Val(rsAL.Fields("figure").Value & "")
                    Case 55
                        mval_36 = Val(rsAL.Fields("figure").Value & "")
                    Case 56
                        mval_37 = Val(rsAL.Fields("figure").Value & "")
                    Case 57
                        mval_38 = Val(rsAL.Fields("figure").Value & "")
                    Case 58
                        mval_39 = Val(rsAL.Fields("figure").Value & "")
                    Case 59
                        mval_40 = Val(rsAL.Fields("figure").Value & "")
                    ' Rows with slno 101 to 115 fill mval_41 to mval_55, the last immovable slots.
                    ' They are also the only slots tested by the second half of the guard below.
                    Case 101
                        mval_41 = Val(rsAL.Fields("figure").Value & "")
                    Case 102
                        mval_42 = Val(rsAL.Fields("figure").Value & "")
                    Case 103
                        mval_43 = Val(rsAL.Fields("figure").Value & "")
                    Case 104
                        mval_44 = Val(rsAL.Fields("figure").Value & "")
                    Case 105
                        mval_45 = Val(rsAL.Fields("figure").Value & "")
                    Case 106
                        mval_46 = Val(rsAL.Fields("figure").Value & "")
                    Case 107
                        mval_47 = Val(rsAL.Fields("figure").Value & "")
                    Case 108
                        mval_48 = Val(rsAL.Fields("figure").Value & "")
                    Case 109
                        mval_49 = Val(rsAL.Fields("figure").Value & "")
                    Case 110
                        mval_50 = Val(rsAL.Fields("figure").Value & "")
                    Case 111
                        mval_51 = Val(rsAL.Fields("figure").Value & "")
                    Case 112
                        mval_52 = Val(rsAL.Fields("figure").Value & "")
                    Case 113
                        mval_53 = Val(rsAL.Fields("figure").Value & "")
                    Case 114
                        mval_54 = Val(rsAL.Fields("figure").Value & "")
                    Case 115
                        mval_55 = Val(rsAL.Fields("figure").Value & "")
                End Select
                ' MoveNext runs on every row, including rows whose slno matched no case, or the
                ' loop would never reach EOF.
                rsAL.MoveNext()
            End While
        End If
        ' Closed here because the same object is reopened for the single-row queries below, and
        ' Open on an open recordset raises an error.
        rsAL.Close()
        ' The full output needs some nonzero slot among mval_1 to mval_40 or among mval_41 to
        ' mval_55, and a year of at least 2017 taken from the first four characters of GlYear. For
        ' example, GlYear "2018-19" gives Val("2018") = 2018, which passes. "2016-17" gives 2016,
        ' which fails both halves even with nonzero slots, so nothing is written, and the fallback
        ' is skipped as well because 2016 is below 2019.
        If ((mval_1 <> 0 Or mval_2 <> 0 Or mval_3 <> 0 Or mval_4 <> 0 Or mval_5 <> 0 Or mval_6 <> 0 Or mval_7 <> 0 Or mval_8 <> 0 Or mval_9 <> 0 Or mval_10 <> 0 Or mval_11 <> 0 Or mval_12 <> 0 Or mval_13 <> 0 Or mval_14 <> 0 Or mval_15 <> 0 Or mval_16 <> 0 Or mval_17 <> 0 Or mval_18 <> 0 Or mval_19 <> 0 Or mval_20 <> 0 Or mval_21 <> 0 Or mval_22 <> 0 Or mval_23 <> 0 Or mval_24 <> 0 Or mval_25 <> 0 Or mval_26 <> 0 Or mval_27 <> 0 Or mval_28 <> 0 Or mval_29 <> 0 Or mval_30 <> 0 Or mval_31 <> 0 Or mval_32 <> 0 Or mval_33 <> 0 Or mval_34 <> 0 Or mval_35 <> 0 Or mval_36 <> 0 Or mval_37 <> 0 Or mval_38 <> 0 Or mval_39 <> 0 Or mval_40 <> 0) And Val(Mid(GlYear, 1, 4)) >= 2017) OrElse ((mval_41 <> 0 Or mval_42 <> 0 Or mval_43 <> 0 Or mval_44 <> 0 Or mval_45 <> 0 Or mval_46 <> 0 Or mval_47 <> 0 Or mval_48 <> 0 Or mval_49 <> 0 Or mval_50 <> 0 Or mval_51 <> 0 Or mval_52 <> 0 Or mval_53 <> 0 Or mval_54 <> 0 Or mval_55 <> 0) And Val(Mid(GlYear, 1, 4)) >= 2017) Then
            ' Cleared as soon as the full block starts, before anything is written, so the
            ' fallback at the end cannot write a second ScheduleAL member.
            flgScheduleAL = False

            ' Amount of the entry being written. It takes the slot's value just before the slot is
            ' zeroed, so the figure survives the reset. It is overwritten on every pass and holds
            ' one entry's figure, never a running sum.
            Dim mval_tot1 As Double = 0
            ' slno of the entry being written. It selects the single row whose address and
            ' description text go into that entry.
            Dim mslno As Integer
            ' Opens the ScheduleAL object. The matching "}," is written at the end of this If
            ' block, after LiabilityInRelatAssets.
            WriteJSON("""ScheduleAL"":")
            WriteJSON("{")
            ' ImmovableDetails is written only when the thirty immovable slots add up to a nonzero
            ' value. For example, mval_2 = 500 and mval_31 = 1200 with the rest zero add up to
            ' 1700, so the key and its opening bracket are written, and the loop below writes two
            ' entries.
            If (mval_1 + mval_2 + mval_13 + mval_14 + mval_15 + mval_31 + mval_32 + mval_33 + mval_34 + mval_35 + mval_36 + mval_37 + mval_38 + mval_39 + mval_40 + mval_41 + mval_42 + mval_43 + mval_44 + mval_45 + mval_46 + mval_47 + mval_48 + mval_49 + mval_50 + mval_51 + mval_52 + mval_53 + mval_54 + mval_55) <> 0 Then
                WriteJSON("""ImmovableDetails"":")
                WriteJSON("[")
                ' Each pass writes at most one entry. The ElseIf chain picks the first nonzero
                ' slot in the fixed order slno 3, 4, 25, 26, 27, 50 to 59, then 101 to 115, zeroes
                ' it and writes it. With mval_2 = 500 and mval_31 = 1200, pass one writes slno 4.
                ' Pass two writes slno 50 with a leading comma. Pass three finds every slot zero
                ' and leaves through Exit While.
                While True
                    ' Highest-priority slot: when it is nonzero, its entry is always written
                    ' before any other immovable entry.
                    If mval_1 <> 0 Then
                        mslno = 3

                        mval_tot1 = mval_1
                        ' Zeroing the slot before the query is what ends the loop. Even if no row
                        ' comes back for this slno, the slot is no longer nonzero, so the next
                        ' pass moves on instead of taking this branch again forever.
                        mval_1 = 0

                        ' Fetches this slno's row again to read its text columns, since the load
                        ' pass kept only the figure. When several rows share the slno, the address
                        ' comes from the first row returned here, while the amount is the figure
                        ' the load pass kept last, so the two can come from different rows.
                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        ' With no row, nothing is written and mvarval is unchanged, so the next
                        ' entry still gets the right separator.
                        If rsAL.RecordCount > 0 Then
                            ' Puts the separator in front of the entry: empty for the first entry
                            ' of the array, a comma for every later one.
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            ' Each address part is optional and left out when empty. Each part
                            ' that is written ends in a comma because PinCode is always written
                            ' last inside AddressAL, so the object never ends on a trailing comma.
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                ' In this entry, field text passes through JsonText before it is
                                ' placed between the quotes.
                                WriteJSON("""ResidenceNo"":""" & JsonText(rsAL.Fields("Add1").Value & "") & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & JsonText(rsAL.Fields("Add2").Value & "") & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & JsonText(rsAL.Fields("Add3").Value & "") & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & JsonText(rsAL.Fields("Add4").Value & "") & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(rsAL.Fields("Add5").Value & "") & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & JsonText(rsAL.Fields("Add6").Value & "") & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & JsonText(rsAL.Fields("Add7").Value & "") & """" & ",")
                            End If
                            ' PinCode is always present and written as a bare number. Val reads
                            ' the leading digits of Add8, so an empty or Null Add8 gives 0. Val
                            ' also skips blanks, so "123 456" gives 123456.
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))

                            ' Closes AddressAL with a comma because Description and Amount follow
                            ' in the same entry.
                            WriteJSON("},")
                            ' Description is the descr2 text of the row just read, written as a
                            ' quoted string followed by a comma.
                            WriteJSON("""Description"":""" & JsonText(rsAL.Fields("descr2").Value & "") & """" & ",")
                            ' Amount is the figure from the load pass, not a column of this row.
                            ' It is written unquoted as the last member of the entry, so no comma
                            ' follows.
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            ' Set only after a complete entry, so both the separator and the
                            ' closing-bracket test reflect entries that were actually written.
                            mvarval = ","
                        End If
                        ' Closed inside the branch so the next pass can reopen the same recordset.
                        ' The firm loop below closes it through a State test instead.
                        rsAL.Close()
                    ElseIf mval_2 <> 0 Then
                        mslno = 4

                        mval_tot1 = mval_2
                        mval_2 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_13 <> 0 Then
                        mslno = 25

                        mval_tot1 = mval_13
                        mval_13 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_14 <> 0 Then
                        mslno = 26

                        mval_tot1 = mval_14
                        mval_14 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_15 <> 0 Then
                        mslno = 27

                        mval_tot1 = mval_15
                        mval_15 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_31 <> 0 Then
                        mslno = 50

                        mval_tot1 = mval_31
                        mval_31 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_32 <> 0 Then
                        mslno = 51

                        mval_tot1 = mval_32
                        mval_32 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_33 <> 0 Then
                        mslno = 52

                        mval_tot1 = mval_33
                        mval_33 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_34 <> 0 Then
                        mslno = 53

                        mval_tot1 = mval_34
                        mval_34 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_35 <> 0 Then
                        mslno = 54

                        mval_tot1 = mval_35
                        mval_35 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_36 <> 0 Then
                        mslno = 55

                        mval_tot1 = mval_36
                        mval_36 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_37 <> 0 Then
                        mslno = 56

                        mval_tot1 = mval_37
                        mval_37 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_38 <> 0 Then
                        mslno = 57

                        mval_tot1 = mval_38
                        mval_38 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_39 <> 0 Then
                        mslno = 58

                        mval_tot1 = mval_39
                        mval_39 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_40 <> 0 Then
                        mslno = 59

                        mval_tot1 = mval_40
                        mval_40 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_41 <> 0 Then
                        mslno = 101

                        mval_tot1 = mval_41
                        mval_41 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_42 <> 0 Then
                        mslno = 102

                        mval_tot1 = mval_42
                        mval_42 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_43 <> 0 Then
                        mslno = 103

                        mval_tot1 = mval_43
                        mval_43 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_44 <> 0 Then
                        mslno = 104

                        mval_tot1 = mval_44
                        mval_44 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_45 <> 0 Then
                        mslno = 105

                        mval_tot1 = mval_45
                        mval_45 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_46 <> 0 Then
                        mslno = 106

                        mval_tot1 = mval_46
                        mval_46 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_47 <> 0 Then
                        mslno = 107

                        mval_tot1 = mval_47
                        mval_47 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_48 <> 0 Then
                        mslno = 108

                        mval_tot1 = mval_48
                        mval_48 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_49 <> 0 Then
                        mslno = 109

                        mval_tot1 = mval_49
                        mval_49 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_50 <> 0 Then
                        mslno = 110

                        mval_tot1 = mval_50
                        mval_50 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_51 <> 0 Then
                        mslno = 111

                        mval_tot1 = mval_51
                        mval_51 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_52 <> 0 Then
                        mslno = 112

                        mval_tot1 = mval_52
                        mval_52 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_53 <> 0 Then
                        mslno = 113

                        mval_tot1 = mval_53
                        mval_53 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_54 <> 0 Then
                        mslno = 114

                        mval_tot1 = mval_54
                        mval_54 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    ElseIf mval_55 <> 0 Then
                        mslno = 115

                        mval_tot1 = mval_55
                        mval_55 = 0

                        rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAL.RecordCount > 0 Then
                            WriteJSON(mvarval & "{")
                            WriteJSON("""AddressAL"":")
                            WriteJSON("{")
                            If (rsAL.Fields("Add1").Value & "") <> "" Then
                                WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add2").Value & "") <> "" Then
                                WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add3").Value & "") <> "" Then
                                WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add4").Value & "") <> "" Then
                                WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add5").Value & "") <> "" Then
                                WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add6").Value & "") <> "" Then
                                WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                            End If
                            If (rsAL.Fields("Add7").Value & "") <> "" Then
                                WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                            End If
                            WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                            WriteJSON("},")
                            WriteJSON("""Description"":""" & rsAL.Fields("descr2").Value & """" & ",")
                            WriteJSON("""Amount"":" & Val(mval_tot1))
                            WriteJSON("}")

                            mvarval = ","
                        End If
                        rsAL.Close()
                    Else
                        ' Reached when every immovable slot is zero, which means each slot that
                        ' was nonzero has either been written or had no row.
                        Exit While
                    End If
                End While
            End If
            ' The closing bracket depends on whether any entry was written. Its trailing comma
            ' separates ImmovableDetails from MovableAsset, which always follows.
            If mvarval <> "" Then
                WriteJSON("],")
            End If
            ' MovableAsset is always written in the full block, even when all its amounts are
            ' zero. The loop above never touches mval_3 to mval_10, so they still hold their
            ' loaded figures.
            WriteJSON("""MovableAsset"":")
            WriteJSON("{")
            ' Each amount is written as a bare number followed by a comma, in the order
            ' DepositsInBank, SharesAndSecurities, InsurancePolicies, LoansAndAdvancesGiven,
            ' CashInHand, JewelleryBullionEtc and ArchCollDrawPaintSulpArt.
            WriteJSON("""DepositsInBank"":" & Val(mval_3) & ",")
            WriteJSON("""SharesAndSecurities"":" & Val(mval_4) & ",")
            WriteJSON("""InsurancePolicies"":" & Val(mval_5) & ",")
            WriteJSON("""LoansAndAdvancesGiven"":" & Val(mval_6) & ",")
            WriteJSON("""CashInHand"":" & Val(mval_7) & ",")
            WriteJSON("""JewelleryBullionEtc"":" & Val(mval_8) & ",")
            WriteJSON("""ArchCollDrawPaintSulpArt"":" & Val(mval_9) & ",")

            ' Last MovableAsset member, so it takes no comma. The object then closes with "},"
            ' because more members of ScheduleAL follow.
            WriteJSON("""VehiclYachtsBoatsAircrafts"":" & Val(mval_10))
            WriteJSON("},")

            ' Reset so the firm array starts with no separator. From here on, mvarval tracks firm
            ' entries only, and its value after the loop decides InterstAOPFlag.
            mvarval = ""
            ' The firm array is opened only when any firm amount is nonzero.
            If (mval_16 <> 0 Or mval_17 <> 0 Or mval_18 <> 0 Or mval_19 <> 0 Or mval_20 <> 0 Or mval_21 <> 0 Or mval_22 <> 0 Or mval_23 <> 0 Or mval_24 <> 0 Or mval_25 <> 0 Or mval_26 <> 0 Or mval_27 <> 0 Or mval_28 <> 0 Or mval_29 <> 0 Or mval_30 <> 0) Then

                ' Key and opening bracket for the firm entries. The bracket is closed below only
                ' when at least one entry was written.
                WriteJSON("""InterestHeldInaAsset"":")
                WriteJSON("[")
            End If

            ' Uses the same one-entry-per-pass scheme as ImmovableDetails, but here the ElseIf
            ' chain only picks mslno and mval_tot1. One shared block after the chain then queries
            ' the row and writes the entry. The order is slno 29 to 33, then 60 to 69.
            While True

                ' Slots are zeroed as they are chosen, so each nonzero slot yields at most one
                ' entry, and the chain finally falls through to Exit While.
                If mval_16 <> 0 Then
                    mslno = 29

                    mval_tot1 = mval_16
                    mval_16 = 0
                ElseIf mval_17 <> 0 Then
                    mslno = 30

                    mval_tot1 = mval_17
                    mval_17 = 0
                ElseIf mval_18 <> 0 Then
                    mslno = 31

                    mval_tot1 = mval_18
                    mval_18 = 0
                ElseIf mval_19 <> 0 Then
                    mslno = 32

                    mval_tot1 = mval_19
                    mval_19 = 0
                ElseIf mval_20 <> 0 Then
                    mslno = 33

                    mval_tot1 = mval_20
                    mval_20 = 0
                ElseIf mval_21 <> 0 Then
                    mslno = 60

                    mval_tot1 = mval_21
                    mval_21 = 0
                ElseIf mval_22 <> 0 Then
                    mslno = 61

                    mval_tot1 = mval_22
                    mval_22 = 0
                ElseIf mval_23 <> 0 Then
                    mslno = 62

                    mval_tot1 = mval_23
                    mval_23 = 0
                ElseIf mval_24 <> 0 Then
                    mslno = 63

                    mval_tot1 = mval_24
                    mval_24 = 0
                ElseIf mval_25 <> 0 Then
                    mslno = 64

                    mval_tot1 = mval_25
                    mval_25 = 0
                ElseIf mval_26 <> 0 Then
                    mslno = 65

                    mval_tot1 = mval_26
                    mval_26 = 0
                ElseIf mval_27 <> 0 Then
                    mslno = 66

                    mval_tot1 = mval_27
                    mval_27 = 0
                ElseIf mval_28 <> 0 Then
                    mslno = 67

                    mval_tot1 = mval_28
                    mval_28 = 0
                ElseIf mval_29 <> 0 Then
                    mslno = 68

                    mval_tot1 = mval_29
                    mval_29 = 0
                ElseIf mval_30 <> 0 Then
                    mslno = 69

                    mval_tot1 = mval_30
                    mval_30 = 0
                Else
                    ' With every firm slot zero, the loop ends before any query. On the very first
                    ' pass this happens when no firm figures were loaded.
                    Exit While
                End If
                ' Reads the row for the chosen slno. This runs only after a branch above has set
                ' mslno and zeroed its slot.
                rsAL.Open("select * from ret_taxauditnew where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' and slno = " & mslno, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ' A missing row writes nothing and leaves mvarval unchanged, so the next firm
                ' entry is still separated correctly.
                If rsAL.RecordCount > 0 Then
                    WriteJSON(mvarval & "{")
                    WriteJSON("""AddressAL"":")
                    WriteJSON("{")
                    If (rsAL.Fields("Add1").Value & "") <> "" Then
                        WriteJSON("""ResidenceNo"":""" & rsAL.Fields("Add1").Value & """" & ",")
                    End If
                    If (rsAL.Fields("Add2").Value & "") <> "" Then
                        WriteJSON("""ResidenceName"":""" & rsAL.Fields("Add2").Value & """" & ",")
                    End If
                    If (rsAL.Fields("Add3").Value & "") <> "" Then
                        WriteJSON("""RoadOrStreet"":""" & rsAL.Fields("Add3").Value & """" & ",")
                    End If
                    If (rsAL.Fields("Add4").Value & "") <> "" Then
                        WriteJSON("""LocalityOrArea"":""" & rsAL.Fields("Add4").Value & """" & ",")
                    End If
                    If (rsAL.Fields("Add5").Value & "") <> "" Then
                        WriteJSON("""CityOrTownOrDistrict"":""" & rsAL.Fields("Add5").Value & """" & ",")
                    End If
                    If (rsAL.Fields("Add6").Value & "") <> "" Then
                        WriteJSON("""StateCode"":""" & rsAL.Fields("Add6").Value & """" & ",")
                    End If
                    If (rsAL.Fields("Add7").Value & "") <> "" Then
                        WriteJSON("""CountryCode"":""" & rsAL.Fields("Add7").Value & """" & ",")
                    End If
                    ' PinCode again closes AddressAL without a comma. The address block here has
                    ' the same layout and the same optional members as in ImmovableDetails.
                    WriteJSON("""PinCode"":" & Val(rsAL.Fields("Add8").Value & ""))
                    WriteJSON("},")
                    ' A firm entry holds NameOfFirm from descr2 and PanOfFirm from descr8 where an
                    ' immovable entry holds Description, then the investment amount.
                    WriteJSON("""NameOfFirm"":""" & rsAL.Fields("descr2").Value & """" & ",")
                    WriteJSON("""PanOfFirm"":""" & rsAL.Fields("descr8").Value & """" & ",")
                    ' Last member of the entry, so it takes no comma. The figure is the slot value
                    ' captured before the slot was zeroed.
                    WriteJSON("""AssesseInvestment"":" & Val(mval_tot1))

                    WriteJSON("}")
                    mvarval = ","
                End If
                ' Closes the recordset before the next pass reopens it. The State test keeps Close
                ' off an object that is not open.
                If rsAL.State = ADODB.ObjectStateEnum.adStateOpen Then rsAL.Close()

            End While

            ' mvarval is a comma only if at least one firm entry was written, so closing the
            ' bracket and the Y flag go together.
            If mvarval <> "" Then

                WriteJSON("],")
                ' Example: one firm slot, mval_16 = 5000, with its row present yields one entry,
                ' then "]," and the flag Y.
                WriteJSON("""InterstAOPFlag"":""Y"",")
            Else
                ' No firm entry was written, so no bracket is closed and the flag is N.
                WriteJSON("""InterstAOPFlag"":""N"",")
            End If
            ' mval_12 comes from slno 16 and is written as a bare number. It is the last member,
            ' so the object closes after it.
            WriteJSON("""LiabilityInRelatAssets"":" & mval_12)
            ' Closes ScheduleAL with a trailing comma, which separates it from the WriteJSON
            ' output that comes next.
            WriteJSON("},")
        End If

        ' Fallback for years from 2019 on when the full block did not run. Any year of 2019 or
        ' later also passes the full block's 2017 test, so reaching here means every slot from
        ' mval_1 to mval_55 is zero, and all amounts below come out as 0. For 2017 or 2018 with no
        ' figures, neither block writes anything.
        If flgScheduleAL = True And Val(Mid(GlYear, 1, 4)) >= 2019 Then
            WriteJSON("""ScheduleAL"":")
            WriteJSON("{")
            ' Same MovableAsset layout as in the full block, but with no ImmovableDetails or
            ' InterestHeldInaAsset array.
            WriteJSON("""MovableAsset"":")
            WriteJSON("{")
            WriteJSON("""DepositsInBank"":" & Val(mval_3) & ",")
            WriteJSON("""SharesAndSecurities"":" & Val(mval_4) & ",")
            WriteJSON("""InsurancePolicies"":" & Val(mval_5) & ",")
            WriteJSON("""LoansAndAdvancesGiven"":" & Val(mval_6) & ",")
            WriteJSON("""CashInHand"":" & Val(mval_7) & ",")
            WriteJSON("""JewelleryBullionEtc"":" & Val(mval_8) & ",")
            WriteJSON("""ArchCollDrawPaintSulpArt"":" & Val(mval_9) & ",")

            WriteJSON("""VehiclYachtsBoatsAircrafts"":" & Val(mval_10))
            WriteJSON("},")
            ' No firm entries can exist on this path, so the flag is fixed at N.
            WriteJSON("""InterstAOPFlag"":""N"",")
            ' Written the same way as in the full block; on this path mval_12 is zero.
            WriteJSON("""LiabilityInRelatAssets"":" & mval_12)
            WriteJSON("},")

        End If
        ' Close runs only on an open recordset, because ADO raises an
        ' error on Close of a closed one.
        rsAL3 = Nothing
        If rsAL2.State = ADODB.ObjectStateEnum.adStateOpen Then rsAL2.Close()
        rsAL2 = Nothing
        ' On the paths above, rsAL is already closed after each use; the check here covers any
        ' path that leaves it open before the reference is dropped.
        If rsAL.State = ADODB.ObjectStateEnum.adStateOpen Then rsAL.Close()
        rsAL = Nothing
    End Sub

End Class
