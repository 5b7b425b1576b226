' Builds the Schedule IE and Schedule EC sections of a JSON document as text fragments passed to
' WriteJSON, filled from efile rows selected by the current Glcode and a per-section type value. A
' section is written only when its query returns rows, so any section may be absent. Every section
' ends with "},", so whatever the caller writes next must be another member of the enclosing
' object. Both methods depend on shared form state: the open connection con, Glcode, and GlYear,
' whose first four characters switch on extra fields for later years.
Partial Public Class Zalverix7Form
    Inherits System.Windows.Forms.Form

#Region "Declaration of JSON Method"
    ''' <summary>
    ''' Writes up to four objects, ScheduleIE_I through ScheduleIE_IV, from the rows of types
    ''' JSON_E1 to JSON_E4 in that order. One recordset is reused, and it must be closed before each
    ''' new Open.
    ''' </summary>
    Private Sub SchJSON_EI()
        Dim RsE As New ADODB.Recordset

        RsE.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The client-side cursor gives a usable RecordCount. Single quotes in Glcode are doubled
        ' so the code stays inside the SQL string literal.
        RsE.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'JSON_E1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)

        If RsE.RecordCount > 0 Then
            WriteJSON("""" & "ScheduleIE_I" & """:")
            WriteJSON("{")
            ' Appending "" turns a Null field into an empty string, and Val then gives 0, so a
            ' number is always written. Val also keeps only a leading numeric part, so "12abc"
            ' becomes 12.
            WriteJSON("""" & "TotRcptVoluntaryContr" & """:" & Val(RsE!txt1 & "") & ",")
            WriteJSON("""" & "AppIncTwrdsObjInstn" & """:" & Val(RsE!txt2 & "") & ",")
            ' The last member has no trailing comma because JSON does not allow one before the
            ' closing brace. Only the first row of JSON_E1 is read.
            WriteJSON("""" & "AccmltnOfInc" & """:" & Val(RsE!txt3 & "") & "")
            WriteJSON("},")
        End If

        RsE.Close()

        RsE.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'JSON_E2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)

        If RsE.RecordCount > 0 Then
            WriteJSON("""" & "ScheduleIE_II" & """:")
            WriteJSON("{")
            WriteJSON("""" & "TotRcptVoluntaryContr" & """:" & Val(RsE!txt1 & "") & ",")
            WriteJSON("""" & "AppIncTwrdsObjInstn" & """:" & Val(RsE!txt2 & "") & ",")
            WriteJSON("""" & "AccmltnOfInc" & """:" & Val(RsE!txt3 & "") & ",")
            ' AnyIncomeTaxable is always the literal "N" and is not read from the row.
            WriteJSON("""" & "AnyIncomeTaxable" & """:" & """N""")
            WriteJSON("},")
        End If

        RsE.Close()

        RsE.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'JSON_E3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)

        If RsE.RecordCount > 0 Then
            WriteJSON("""" & "ScheduleIE_III" & """:")
            WriteJSON("{")
            WriteJSON("""" & "ScheduleIEIIIDtls" & """:")
            WriteJSON("[")


            ' Each JSON_E3 row becomes one element of the ScheduleIEIIIDtls array.
            Do While RsE.EOF = False

                WriteJSON("{")
                WriteJSON("""" & "ObjectiveOfInstitution" & """:""" & JsonText(RsE!txt1 & "") & """" & ",")
                WriteJSON("""" & "FlatDoorBlockNumber" & """:""" & JsonText(RsE!txt2 & "") & """" & ",")
                WriteJSON("""" & "PremisesBuildingName" & """:""" & JsonText(RsE!txt3 & "") & """" & ",")
                WriteJSON("""" & "RoadStreetPostOffice" & """:""" & JsonText(RsE!txt4 & "") & """" & ",")
                WriteJSON("""" & "AreaLocality" & """:""" & JsonText(RsE!txt5 & "") & """" & ",")
                WriteJSON("""" & "TownCityDistrict" & """:""" & JsonText(RsE!txt6 & "") & """" & ",")
                WriteJSON("""" & "StateCode" & """:""" & RsE!txt7 & "" & """" & ",")
                WriteJSON("""" & "PinCode" & """:" & Val(RsE!txt8 & "") & ",")
                WriteJSON("""" & "TotRcptVoluntaryContr" & """:" & Val(RsE!txt9 & "") & ",")
                WriteJSON("""" & "GovtGrants" & """:" & Val(RsE!txt10 & "") & ",")
                WriteJSON("""" & "AmountAppliedObj" & """:" & Val(RsE!txt11 & "") & ",")
                WriteJSON("""" & "BalanceAccumulated" & """:" & Val(RsE!txt12 & "") & "")

                ' The cursor moves before the EOF test so the code knows whether another element
                ' follows. With three rows, the first two close with "}," and the third with "}".
                RsE.MoveNext()

                If RsE.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop

            WriteJSON("]")
            WriteJSON("},")
        End If

        RsE.Close()
        ' Running total of txt9 (GrossAnnualReceipts) over all JSON_E4 rows. For two rows of 100
        ' and 250 it becomes 350.
        Dim SumGrossAnnualReceipts As Double = 0
        RsE.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'JSON_E4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)

        If RsE.RecordCount > 0 Then
            WriteJSON("""" & "ScheduleIE_IV" & """:")
            WriteJSON("{")
            WriteJSON("""" & "ScheduleIEIVDtls" & """:")
            WriteJSON("[")

            Do While RsE.EOF = False

                WriteJSON("{")
                WriteJSON("""" & "ObjectiveOfInstitution" & """:""" & JsonText(RsE!txt1 & "") & """" & ",")
                WriteJSON("""" & "FlatDoorBlockNumber" & """:""" & JsonText(RsE!txt2 & "") & """" & ",")
                WriteJSON("""" & "PremisesBuildingName" & """:""" & JsonText(RsE!txt3 & "") & """" & ",")
                WriteJSON("""" & "RoadStreetPostOffice" & """:""" & JsonText(RsE!txt4 & "") & """" & ",")
                WriteJSON("""" & "AreaLocality" & """:""" & JsonText(RsE!txt5 & "") & """" & ",")
                WriteJSON("""" & "TownCityDistrict" & """:""" & JsonText(RsE!txt6 & "") & """" & ",")
                WriteJSON("""" & "StateCode" & """:""" & RsE!txt7 & "" & """" & ",")
                WriteJSON("""" & "PinCode" & """:" & Val(RsE!txt8 & "") & ",")
                WriteJSON("""" & "GrossAnnualReceipts" & """:" & Val(RsE!txt9 & "") & ",")
                SumGrossAnnualReceipts = SumGrossAnnualReceipts + Val(RsE!txt9 & "")
                WriteJSON("""" & "AmountAppliedObj" & """:" & Val(RsE!txt10 & "") & ",")
                WriteJSON("""" & "BalanceAccumulated" & """:" & Val(RsE!txt11 & "") & "")

                RsE.MoveNext()

                If RsE.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop

            WriteJSON("]")
            ' The year is the numeric value of the first four characters of GlYear, so "2024-25"
            ' adds the sum and "2023-24" does not. The leading comma is needed because "]" closed
            ' the previous member without one.
            If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                WriteJSON("," & """" & "SumGrossAnnualReceipts" & """:" & SumGrossAnnualReceipts & "")
            End If
            WriteJSON("},")
        End If

        RsE.Close()

    End Sub

    ''' <summary>
    ''' Writes ScheduleEC from the first row of type P_N12_C and, if a row of type N12_CAV_JSON
    ''' exists, adds further income fields from that row into the same object.
    ''' </summary>
    Private Sub SchECJSON()
        Dim RsE As New ADODB.Recordset
        RsE.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim RsC As New ADODB.Recordset
        RsC.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        RsE.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'P_N12_C'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)

        If RsE.RecordCount > 0 Then
            WriteJSON("""" & "ScheduleEC" & """:")
            WriteJSON("{")
            WriteJSON("""" & "AddCapWork" & """:" & Val(RsE!num1 & "") & ",")
            WriteJSON("""" & "AcqtFixAsst" & """:" & Val(RsE!num2 & "") & ",")
            WriteJSON("""" & "Exetnus111A" & """:" & Val(RsE!num3 & "") & ",")

            ' The OtherCapitalExp block is written only for a positive num4. It ends with "},"
            ' because TotofOthCapExp always follows, and that field is written even when it is 0.
            If Val(RsE!num4 & "") > 0 Then
                WriteJSON("""" & "OtherCapitalExp" & """:")
                WriteJSON("{")
                WriteJSON("""" & "OthersIncDtls" & """:")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""" & "OthNatOfInc" & """:""Others"",")
                WriteJSON("""" & "OthAmount" & """:" & Val(RsE!num4 & "") & "")
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If


            WriteJSON("""" & "TotofOthCapExp" & """:" & Val(RsE!num4 & "") & ",")

            ' TotofCapExp has no trailing comma. Each member added from RsC starts with a leading
            ' comma, so the object stays valid whether or not RsC returns a row.
            WriteJSON("""" & "TotofCapExp" & """:" & Val(RsE!num5 & "") & "")


            ' RsC is opened and closed only inside this branch, so it is never opened when no
            ' P_N12_C row exists.
            RsC.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'N12_CAV_JSON'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)

            If RsC.RecordCount > 0 Then
                RsC.MoveFirst()

                WriteJSON("," & """" & "IncDerFrmPrprty" & """:" & Val(RsC!txt1 & "") & ",")
                WriteJSON("""" & "IncDeemdPrcdngYr" & """:" & Val(RsC!txt2 & "") & ",")
                WriteJSON("""" & "EarlierYrIncUpto15Per" & """:" & Val(RsC!txt3 & "") & ",")
                WriteJSON("""" & "BorrowedFund" & """:" & Val(RsC!txt4 & "") & ",")

                ' Unlike the num4 test, any non-zero txt6 adds the OthersInc block, negative
                ' values included. txt5 supplies its description.
                If Val(RsC!txt6 & "") <> 0 Then
                    WriteJSON("""" & "OthersInc" & """:")
                    WriteJSON("{")
                    WriteJSON("""" & "OthersIncDtls" & """:")
                    WriteJSON("[")
                    WriteJSON("{")
                    WriteJSON("""" & "OthNatOfInc" & """:""" & JsonText(RsC!txt5 & "") & """" & ",")
                    WriteJSON("""" & "OthAmount" & """:" & Val(RsC!txt6 & "") & "")
                    WriteJSON("}")
                    WriteJSON("]")
                    WriteJSON("},")
                End If

                ' TotOthInc repeats the txt6 amount and is written even when the OthersInc block
                ' was left out.
                WriteJSON("""" & "TotOthInc" & """:" & Val(RsC!txt6 & "") & ",")

                WriteJSON("""" & "TotAmtAppDrngYrCapAcc" & """:" & Val(RsC!txt7 & "") & "")

                ' From a GlYear starting at 2022 or later, TotAmountAllowedApplication is added
                ' and repeats the txt7 value.
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    WriteJSON("," & """" & "TotAmountAllowedApplication" & """:" & Val(RsC!txt7 & "") & "")
                End If

            End If

            RsC.Close()

            ' Closes ScheduleEC with a trailing comma, matching the Schedule IE sections.
            WriteJSON("},")
        End If

        RsE.Close()
    End Sub
#End Region

End Class
