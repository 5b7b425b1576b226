' Reads the carry-forward loss schedule from the return JSON held in FITR and writes one row per
' reported year into the Losses table through ExecuteSQL on dCompany. Schedule_CFL walks up to
' nine fixed sections of the ScheduleCFL object, and each section is tied to a hard-coded
' assessment-year label. For each section that is present, it pulls amounts from that section's
' CarryFwdLossDetail object. Val turns the amounts into numbers, and the filing date is rewritten
' as day, month name and year; both are then spliced into an SQL insert string. FITR and GlCode
' must be set before the call, since the schedule comes from FITR and every row takes its Code
' from GlCode.
Imports System
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.OleDb

Partial Public Class Form1
    Inherits Form

#Region "Schedule CFL"

    ''' <summary>
    ''' Each section is handled on its own, so a missing section skips only its own row and the
    ''' later sections are still read. The order of the blocks fixes the order of the inserts,
    ''' oldest year first. Nothing here removes earlier rows for GlCode, so running this twice for
    ''' the same return issues the same inserts again. Whether Losses accepts the repeats depends on
    ''' the table itself.
    ''' </summary>
    Public Sub Schedule_CFL()
        Dim T As New JALRIVIATable
        ' SelectToken returns Nothing when the key is absent, and the check below uses that to
        ' skip the whole schedule. If the key holds a value that is not a JSON object, the
        ' assignment to JObject throws instead of skipping.
        Dim vJson_SCHCFL As JObject = FITR.SelectToken("ScheduleCFL")
        If vJson_SCHCFL IsNot Nothing Then
            ' This is the oldest section, and its row is stored under the assessment year 2014-15.
            ' The same read, convert and insert pattern repeats for each newer section below, each
            ' with its own year label.
            Dim vLossCFFromPrev5thYearFromAY As JObject = vJson_SCHCFL.SelectToken("LossCFFromPrev5thYearFromAY")
            If vLossCFFromPrev5thYearFromAY IsNot Nothing Then
                ' Amounts live one level down in CarryFwdLossDetail. If the section exists but
                ' lacks this object, no row is written for that year.
                Dim vCarryFwdLossDetail As JObject = vLossCFFromPrev5thYearFromAY.SelectToken("CarryFwdLossDetail")
                If vCarryFwdLossDetail IsNot Nothing Then
                    ' Assigning a JToken to a String takes the token's text. An absent key leaves
                    ' the variable Nothing, which VB string comparison treats as equal to an empty
                    ' string, so a missing date and an empty date take the same path below.
                    Dim vDateOfFiling As String = vCarryFwdLossDetail.SelectToken("DateOfFiling")
                    ' Amounts are held as text whatever their JSON type. A numeric token becomes
                    ' its text form, which Val reads back into a number when the insert is built.
                    Dim vTotalHPPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalHPPTILossCF")
                    Dim vBrtFwdBusLoss As String = vCarryFwdLossDetail.SelectToken("BrtFwdBusLoss")
                    Dim vAmtAdjAccOptTaxUs115BAA_115BA As String = vCarryFwdLossDetail.SelectToken("AmtAdjAccOptTaxUs115BAA_115BA")
                    Dim vBroughtFrwdBusLossSetOffDrYr As String = vCarryFwdLossDetail.SelectToken("BroughtFrwdBusLossSetOffDrYr")
                    Dim vLossFrmSpecifiedBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecifiedBusCF")
                    Dim vBusLossOthThanSpecLossCF As String = vCarryFwdLossDetail.SelectToken("BusLossOthThanSpecLossCF")
                    Dim vLossFrmLifeInsBusUs115B As String = vCarryFwdLossDetail.SelectToken("LossFrmLifeInsBusUs115B")
                    Dim vTotalSTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalSTCGPTILossCF")
                    Dim vTotalLTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalLTCGPTILossCF")
                    ' The date is assumed to be laid out as YYYY-MM-DD. Characters 9-10 give the
                    ' day, 6-7 give the month number handed to Monthname, and 1-4 give the year,
                    ' so YYYY-MM-DD becomes DD-<month name>-YYYY. A value in any other layout is
                    ' cut at the same fixed positions without a check.
                    If vDateOfFiling <> "" Then vDateOfFiling = Mid(vDateOfFiling, 9, 2) & "-" & Monthname(Mid(vDateOfFiling, 6, 2)) & "-" & Mid(vDateOfFiling, 1, 4)
                    ' H_loss takes TotalHPPTILossCF, B_loss takes BrtFwdBusLoss, S_loss takes
                    ' BusLossOthThanSpecLossCF, C_loss takes TotalSTCGPTILossCF, A_35 takes
                    ' LossFrmSpecifiedBusCF and C_Loss1 takes TotalLTCGPTILossCF, while Type and
                    ' U_loss are written as 0. Quotes in GlCode and in the date are doubled, so
                    ' A'B is written as 'A''B' and stays one literal. An empty date becomes the
                    ' bare keyword NULL rather than a quoted string. Joining an amount with empty
                    ' strings turns Nothing into "", which Val reads as 0. Val also keeps only a
                    ' leading number, so 2500 stays 2500 and 12x becomes 12.
                    ExecuteSQL("Insert Into Losses (Code,Ass_year,Type,Return_date,H_loss,B_loss,S_loss,U_loss,C_loss,A_35,C_Loss1) VALUES " &
                               "('" & Replace(GlCode, "'", "''") & "'," & _
                               "'" & "2014-15" & "'," & _
                               "" & 0 & "," & _
                               "" & IIf(vDateOfFiling <> "", "'" & Replace(vDateOfFiling, "'", "''") & "'", "NULL") & "," & _
                               "" & Val("" & vTotalHPPTILossCF & "") & "," & _
                               "" & Val("" & vBrtFwdBusLoss & "") & "," & _
                               "" & Val(vBusLossOthThanSpecLossCF) & "," & _
                               "" & 0 & "," & _
                               "" & Val("" & vTotalSTCGPTILossCF & "") & "," & _
                               "" & Val("" & vLossFrmSpecifiedBusCF & "") & "," & _
                               "" & Val("" & vTotalLTCGPTILossCF & "") & ")", dCompany)
                End If
            End If
            ' This section is handled like the oldest one and stored under 2015-16. The field
            ' reads come in a different order here but feed the same columns.
            Dim vLossCFFromPrev4thYearFromAY As JObject = vJson_SCHCFL.SelectToken("LossCFFromPrev4thYearFromAY")
            If vLossCFFromPrev4thYearFromAY IsNot Nothing Then
                Dim vCarryFwdLossDetail As JObject = vLossCFFromPrev4thYearFromAY.SelectToken("CarryFwdLossDetail")
                If vCarryFwdLossDetail IsNot Nothing Then
                    Dim vDateOfFiling As String = vCarryFwdLossDetail.SelectToken("DateOfFiling")
                    Dim vTotalHPPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalHPPTILossCF")
                    Dim vBrtFwdBusLoss As String = vCarryFwdLossDetail.SelectToken("BrtFwdBusLoss")
                    Dim vAmtAdjAccOptTaxUs115BAA_115BA As String = vCarryFwdLossDetail.SelectToken("AmtAdjAccOptTaxUs115BAA_115BA")
                    Dim vBroughtFrwdBusLossSetOffDrYr As String = vCarryFwdLossDetail.SelectToken("BroughtFrwdBusLossSetOffDrYr")
                    Dim vLossFrmSpecifiedBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecifiedBusCF")
                    Dim vLossFrmLifeInsBusUs115B As String = vCarryFwdLossDetail.SelectToken("LossFrmLifeInsBusUs115B")
                    Dim vTotalSTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalSTCGPTILossCF")
                    Dim vTotalLTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalLTCGPTILossCF")
                    Dim vBusLossOthThanSpecLossCF As String = vCarryFwdLossDetail.SelectToken("BusLossOthThanSpecLossCF")
                    If vDateOfFiling <> "" Then vDateOfFiling = Mid(vDateOfFiling, 9, 2) & "-" & Monthname(Mid(vDateOfFiling, 6, 2)) & "-" & Mid(vDateOfFiling, 1, 4)
                    ' Return_date gets this section's own reformatted filing date, because each
                    ' block declares fresh local variables inside its own If.
                    ExecuteSQL("Insert Into Losses (Code,Ass_year,Type,Return_date,H_loss,B_loss,S_loss,U_loss,C_loss,A_35,C_Loss1) VALUES " &
                               "('" & Replace(GlCode, "'", "''") & "'," & _
                               "'" & "2015-16" & "'," & _
                               "" & 0 & "," & _
                               "" & IIf(vDateOfFiling <> "", "'" & Replace(vDateOfFiling, "'", "''") & "'", "NULL") & "," & _
                               "" & Val("" & vTotalHPPTILossCF & "") & "," & _
                               "" & Val("" & vBrtFwdBusLoss & "") & "," & _
                               "" & Val(vBusLossOthThanSpecLossCF) & "," & _
                               "" & 0 & "," & _
                               "" & Val("" & vTotalSTCGPTILossCF & "") & "," & _
                               "" & Val("" & vLossFrmSpecifiedBusCF & "") & "," & _
                               "" & Val("" & vTotalLTCGPTILossCF & "") & ")", dCompany)
                End If
            End If
            ' This section is stored under 2016-17 and has the same shape as the two above. A
            ' change to the column list has to be repeated in every block, or the rows for
            ' different years will be filled differently.
            Dim vLossCFFromPrev3rdYearFromAY As JObject = vJson_SCHCFL.SelectToken("LossCFFromPrev3rdYearFromAY")
            If vLossCFFromPrev3rdYearFromAY IsNot Nothing Then
                Dim vCarryFwdLossDetail As JObject = vLossCFFromPrev3rdYearFromAY.SelectToken("CarryFwdLossDetail")
                If vCarryFwdLossDetail IsNot Nothing Then
                    Dim vDateOfFiling As String = vCarryFwdLossDetail.SelectToken("DateOfFiling")
                    Dim vTotalHPPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalHPPTILossCF")
                    Dim vBrtFwdBusLoss As String = vCarryFwdLossDetail.SelectToken("BrtFwdBusLoss")
                    Dim vAmtAdjAccOptTaxUs115BAA_115BA As String = vCarryFwdLossDetail.SelectToken("AmtAdjAccOptTaxUs115BAA_115BA")
                    Dim vBroughtFrwdBusLossSetOffDrYr As String = vCarryFwdLossDetail.SelectToken("BroughtFrwdBusLossSetOffDrYr")
                    Dim vLossFrmSpecifiedBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecifiedBusCF")
                    Dim vLossFrmLifeInsBusUs115B As String = vCarryFwdLossDetail.SelectToken("LossFrmLifeInsBusUs115B")
                    Dim vTotalSTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalSTCGPTILossCF")
                    Dim vTotalLTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalLTCGPTILossCF")
                    Dim vBusLossOthThanSpecLossCF As String = vCarryFwdLossDetail.SelectToken("BusLossOthThanSpecLossCF")
                    If vDateOfFiling <> "" Then vDateOfFiling = Mid(vDateOfFiling, 9, 2) & "-" & Monthname(Mid(vDateOfFiling, 6, 2)) & "-" & Mid(vDateOfFiling, 1, 4)
                    ' This row for 2016-17 has Type fixed at 0 and U_loss fixed at 0, like every
                    ' other row this method writes.
                    ExecuteSQL("Insert Into Losses (Code,Ass_year,Type,Return_date,H_loss,B_loss,S_loss,U_loss,C_loss,A_35,C_Loss1) VALUES " &
                               "('" & Replace(GlCode, "'", "''") & "'," & _
                               "'" & "2016-17" & "'," & _
                               "" & 0 & "," & _
                               "" & IIf(vDateOfFiling <> "", "'" & Replace(vDateOfFiling, "'", "''") & "'", "NULL") & "," & _
                               "" & Val("" & vTotalHPPTILossCF & "") & "," & _
                               "" & Val("" & vBrtFwdBusLoss & "") & "," & _
                               "" & Val(vBusLossOthThanSpecLossCF) & "," & _
                               "" & 0 & "," & _
                               "" & Val("" & vTotalSTCGPTILossCF & "") & "," & _
                               "" & Val("" & vLossFrmSpecifiedBusCF & "") & "," & _
                               "" & Val("" & vTotalLTCGPTILossCF & "") & ")", dCompany)
                End If
            End If
            ' This section is stored under 2017-18. It is the last one whose S_loss comes from
            ' BusLossOthThanSpecLossCF.
            Dim vLossCFFromPrev2ndYearFromAY As JObject = vJson_SCHCFL.SelectToken("LossCFFromPrev2ndYearFromAY")
            If vLossCFFromPrev2ndYearFromAY IsNot Nothing Then
                Dim vCarryFwdLossDetail As JObject = vLossCFFromPrev2ndYearFromAY.SelectToken("CarryFwdLossDetail")
                If vCarryFwdLossDetail IsNot Nothing Then
                    Dim vDateOfFiling As String = vCarryFwdLossDetail.SelectToken("DateOfFiling")
                    Dim vTotalHPPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalHPPTILossCF")
                    Dim vBrtFwdBusLoss As String = vCarryFwdLossDetail.SelectToken("BrtFwdBusLoss")
                    Dim vAmtAdjAccOptTaxUs115BAA_115BA As String = vCarryFwdLossDetail.SelectToken("AmtAdjAccOptTaxUs115BAA_115BA")
                    Dim vBroughtFrwdBusLossSetOffDrYr As String = vCarryFwdLossDetail.SelectToken("BroughtFrwdBusLossSetOffDrYr")
                    Dim vLossFrmSpecifiedBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecifiedBusCF")
                    Dim vLossFrmLifeInsBusUs115B As String = vCarryFwdLossDetail.SelectToken("LossFrmLifeInsBusUs115B")
                    Dim vTotalSTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalSTCGPTILossCF")
                    Dim vTotalLTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalLTCGPTILossCF")
                    Dim vBusLossOthThanSpecLossCF As String = vCarryFwdLossDetail.SelectToken("BusLossOthThanSpecLossCF")
                    If vDateOfFiling <> "" Then vDateOfFiling = Mid(vDateOfFiling, 9, 2) & "-" & Monthname(Mid(vDateOfFiling, 6, 2)) & "-" & Mid(vDateOfFiling, 1, 4)
                    ' In this row for 2017-18, as in the three older rows, S_loss is built from
                    ' BusLossOthThanSpecLossCF passed straight to Val.
                    ExecuteSQL("Insert Into Losses (Code,Ass_year,Type,Return_date,H_loss,B_loss,S_loss,U_loss,C_loss,A_35,C_Loss1) VALUES " &
                               "('" & Replace(GlCode, "'", "''") & "'," & _
                               "'" & "2017-18" & "'," & _
                               "" & 0 & "," & _
                               "" & IIf(vDateOfFiling <> "", "'" & Replace(vDateOfFiling, "'", "''") & "'", "NULL") & "," & _
                               "" & Val("" & vTotalHPPTILossCF & "") & "," & _
                               "" & Val("" & vBrtFwdBusLoss & "") & "," & _
                               "" & Val(vBusLossOthThanSpecLossCF) & "," & _
                               "" & 0 & "," & _
                               "" & Val("" & vTotalSTCGPTILossCF & "") & "," & _
                               "" & Val("" & vLossFrmSpecifiedBusCF & "") & "," & _
                               "" & Val("" & vTotalLTCGPTILossCF & "") & ")", dCompany)
                End If
            End If
            ' This section is stored under 2018-19. From here on, S_loss is filled from
            ' LossFrmSpecBusCF. That key differs from LossFrmSpecifiedBusCF, which still feeds
            ' A_35, so the two must be kept apart when editing.
            Dim vLossCFFromPrevYrToAY As JObject = vJson_SCHCFL.SelectToken("LossCFFromPrevYrToAY")
            If vLossCFFromPrevYrToAY IsNot Nothing Then
                Dim vCarryFwdLossDetail As JObject = vLossCFFromPrevYrToAY.SelectToken("CarryFwdLossDetail")
                If vCarryFwdLossDetail IsNot Nothing Then
                    Dim vDateOfFiling As String = vCarryFwdLossDetail.SelectToken("DateOfFiling")
                    Dim vTotalHPPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalHPPTILossCF")
                    Dim vBrtFwdBusLoss As String = vCarryFwdLossDetail.SelectToken("BrtFwdBusLoss")
                    Dim vAmtAdjAccOptTaxUs115BAA_115BA As String = vCarryFwdLossDetail.SelectToken("AmtAdjAccOptTaxUs115BAA_115BA")
                    Dim vBroughtFrwdBusLossSetOffDrYr As String = vCarryFwdLossDetail.SelectToken("BroughtFrwdBusLossSetOffDrYr")
                    Dim vLossFrmSpecifiedBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecifiedBusCF")
                    Dim vLossFrmLifeInsBusUs115B As String = vCarryFwdLossDetail.SelectToken("LossFrmLifeInsBusUs115B")
                    Dim vTotalSTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalSTCGPTILossCF")
                    Dim vTotalLTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalLTCGPTILossCF")
                    ' This key is read only in this section and the later ones. It is the source
                    ' of S_loss in the insert below, and a missing key gives 0.
                    Dim vLossFrmSpecBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecBusCF")
                    Dim vBusLossOthThanSpecLossCF As String = vCarryFwdLossDetail.SelectToken("BusLossOthThanSpecLossCF")
                    If vDateOfFiling <> "" Then vDateOfFiling = Mid(vDateOfFiling, 9, 2) & "-" & Monthname(Mid(vDateOfFiling, 6, 2)) & "-" & Mid(vDateOfFiling, 1, 4)
                    ' In this row for 2018-19, S_loss is the only column whose source differs from
                    ' the four older rows. Every other column is built exactly as before.
                    ExecuteSQL("Insert Into Losses (Code,Ass_year,Type,Return_date,H_loss,B_loss,S_loss,U_loss,C_loss,A_35,C_Loss1) VALUES " &
                               "('" & Replace(GlCode, "'", "''") & "'," & _
                               "'" & "2018-19" & "'," & _
                               "" & 0 & "," & _
                               "" & IIf(vDateOfFiling <> "", "'" & Replace(vDateOfFiling, "'", "''") & "'", "NULL") & "," & _
                               "" & Val("" & vTotalHPPTILossCF & "") & "," & _
                               "" & Val("" & vBrtFwdBusLoss & "") & "," & _
                               "" & Val("" & vLossFrmSpecBusCF & "") & "," & _
                               "" & 0 & "," & _
                               "" & Val("" & vTotalSTCGPTILossCF & "") & "," & _
                               "" & Val("" & vLossFrmSpecifiedBusCF & "") & "," & _
                               "" & Val("" & vTotalLTCGPTILossCF & "") & ")", dCompany)
                End If
            End If
            ' This section's key has no year suffix and is stored as 2019-20. The sections after
            ' it carry the suffixes 2021, 2022 and 2023 but are stored one year earlier, as
            ' 2020-21, 2021-22 and 2022-23.
            Dim vLossCFCurrentAssmntYear As JObject = vJson_SCHCFL.SelectToken("LossCFCurrentAssmntYear")
            If vLossCFCurrentAssmntYear IsNot Nothing Then
                ' As in every block, an absent CarryFwdLossDetail means no row for 2019-20, with
                ' no default row written in its place.
                Dim vCarryFwdLossDetail As JObject = vLossCFCurrentAssmntYear.SelectToken("CarryFwdLossDetail")
                If vCarryFwdLossDetail IsNot Nothing Then
                    Dim vDateOfFiling As String = vCarryFwdLossDetail.SelectToken("DateOfFiling")
                    Dim vTotalHPPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalHPPTILossCF")
                    Dim vBrtFwdBusLoss As String = vCarryFwdLossDetail.SelectToken("BrtFwdBusLoss")
                    Dim vAmtAdjAccOptTaxUs115BAA_115BA As String = vCarryFwdLossDetail.SelectToken("AmtAdjAccOptTaxUs115BAA_115BA")
                    Dim vBroughtFrwdBusLossSetOffDrYr As String = vCarryFwdLossDetail.SelectToken("BroughtFrwdBusLossSetOffDrYr")
                    Dim vLossFrmSpecifiedBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecifiedBusCF")
                    Dim vLossFrmLifeInsBusUs115B As String = vCarryFwdLossDetail.SelectToken("LossFrmLifeInsBusUs115B")
                    Dim vTotalSTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalSTCGPTILossCF")
                    Dim vTotalLTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalLTCGPTILossCF")
                    Dim vLossFrmSpecBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecBusCF")
                    ' Mid returns an empty piece when the date is shorter than the start position,
                    ' so a date shorter than ten characters reaches Monthname with fewer than two
                    ' month digits.
                    If vDateOfFiling <> "" Then vDateOfFiling = Mid(vDateOfFiling, 9, 2) & "-" & Monthname(Mid(vDateOfFiling, 6, 2)) & "-" & Mid(vDateOfFiling, 1, 4)
                    ' In this row for 2019-20, S_loss takes LossFrmSpecBusCF, and the other
                    ' amounts follow the same columns as the older rows.
                    ExecuteSQL("Insert Into Losses (Code,Ass_year,Type,Return_date,H_loss,B_loss,S_loss,U_loss,C_loss,A_35,C_Loss1) VALUES " &
                               "('" & Replace(GlCode, "'", "''") & "'," & _
                               "'" & "2019-20" & "'," & _
                               "" & 0 & "," & _
                               "" & IIf(vDateOfFiling <> "", "'" & Replace(vDateOfFiling, "'", "''") & "'", "NULL") & "," & _
                               "" & Val("" & vTotalHPPTILossCF & "") & "," & _
                               "" & Val("" & vBrtFwdBusLoss & "") & "," & _
                               "" & Val("" & vLossFrmSpecBusCF & "") & "," & _
                               "" & 0 & "," & _
                               "" & Val("" & vTotalSTCGPTILossCF & "") & "," & _
                               "" & Val("" & vLossFrmSpecifiedBusCF & "") & "," & _
                               "" & Val("" & vTotalLTCGPTILossCF & "") & ")", dCompany)
                End If
            End If
            ' The key suffix 2021 maps to the year label 2020-21 in the insert below.
            Dim vLossCFCurrentAssmntYear2021 As JObject = vJson_SCHCFL.SelectToken("LossCFCurrentAssmntYear2021")
            If vLossCFCurrentAssmntYear2021 IsNot Nothing Then
                Dim vCarryFwdLossDetail As JObject = vLossCFCurrentAssmntYear2021.SelectToken("CarryFwdLossDetail")
                If vCarryFwdLossDetail IsNot Nothing Then
                    Dim vDateOfFiling As String = vCarryFwdLossDetail.SelectToken("DateOfFiling")
                    Dim vTotalHPPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalHPPTILossCF")
                    Dim vBrtFwdBusLoss As String = vCarryFwdLossDetail.SelectToken("BrtFwdBusLoss")
                    Dim vAmtAdjAccOptTaxUs115BAA_115BA As String = vCarryFwdLossDetail.SelectToken("AmtAdjAccOptTaxUs115BAA_115BA")
                    Dim vBroughtFrwdBusLossSetOffDrYr As String = vCarryFwdLossDetail.SelectToken("BroughtFrwdBusLossSetOffDrYr")
                    Dim vLossFrmSpecifiedBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecifiedBusCF")
                    Dim vLossFrmLifeInsBusUs115B As String = vCarryFwdLossDetail.SelectToken("LossFrmLifeInsBusUs115B")
                    Dim vTotalSTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalSTCGPTILossCF")
                    Dim vTotalLTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalLTCGPTILossCF")
                    Dim vLossFrmSpecBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecBusCF")
                    If vDateOfFiling <> "" Then vDateOfFiling = Mid(vDateOfFiling, 9, 2) & "-" & Monthname(Mid(vDateOfFiling, 6, 2)) & "-" & Mid(vDateOfFiling, 1, 4)
                    ' This row for 2020-21 is built like the 2019-20 row: a doubled-quote Code,
                    ' the year label, a zero Type, and the date or NULL, followed by the Val
                    ' amounts.
                    ExecuteSQL("Insert Into Losses (Code,Ass_year,Type,Return_date,H_loss,B_loss,S_loss,U_loss,C_loss,A_35,C_Loss1) VALUES " &
                               "('" & Replace(GlCode, "'", "''") & "'," & _
                               "'" & "2020-21" & "'," & _
                               "" & 0 & "," & _
                               "" & IIf(vDateOfFiling <> "", "'" & Replace(vDateOfFiling, "'", "''") & "'", "NULL") & "," & _
                               "" & Val("" & vTotalHPPTILossCF & "") & "," & _
                               "" & Val("" & vBrtFwdBusLoss & "") & "," & _
                               "" & Val("" & vLossFrmSpecBusCF & "") & "," & _
                               "" & 0 & "," & _
                               "" & Val("" & vTotalSTCGPTILossCF & "") & "," & _
                               "" & Val("" & vLossFrmSpecifiedBusCF & "") & "," & _
                               "" & Val("" & vTotalLTCGPTILossCF & "") & ")", dCompany)
                End If
            End If
            ' The key suffix 2022 is stored as 2021-22. Apart from the key and the label, this
            ' block matches the 2021 block.
            Dim vLossCFCurrentAssmntYear2022 As JObject = vJson_SCHCFL.SelectToken("LossCFCurrentAssmntYear2022")
            If vLossCFCurrentAssmntYear2022 IsNot Nothing Then
                Dim vCarryFwdLossDetail As JObject = vLossCFCurrentAssmntYear2022.SelectToken("CarryFwdLossDetail")
                If vCarryFwdLossDetail IsNot Nothing Then
                    Dim vDateOfFiling As String = vCarryFwdLossDetail.SelectToken("DateOfFiling")
                    Dim vTotalHPPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalHPPTILossCF")
                    Dim vBrtFwdBusLoss As String = vCarryFwdLossDetail.SelectToken("BrtFwdBusLoss")
                    Dim vAmtAdjAccOptTaxUs115BAA_115BA As String = vCarryFwdLossDetail.SelectToken("AmtAdjAccOptTaxUs115BAA_115BA")
                    Dim vBroughtFrwdBusLossSetOffDrYr As String = vCarryFwdLossDetail.SelectToken("BroughtFrwdBusLossSetOffDrYr")
                    Dim vLossFrmSpecifiedBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecifiedBusCF")
                    Dim vLossFrmLifeInsBusUs115B As String = vCarryFwdLossDetail.SelectToken("LossFrmLifeInsBusUs115B")
                    Dim vTotalSTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalSTCGPTILossCF")
                    Dim vTotalLTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalLTCGPTILossCF")
                    Dim vLossFrmSpecBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecBusCF")
                    If vDateOfFiling <> "" Then vDateOfFiling = Mid(vDateOfFiling, 9, 2) & "-" & Monthname(Mid(vDateOfFiling, 6, 2)) & "-" & Mid(vDateOfFiling, 1, 4)
                    ' This row for 2021-22 has the same columns and sources as the 2019-20 and
                    ' 2020-21 rows.
                    ExecuteSQL("Insert Into Losses (Code,Ass_year,Type,Return_date,H_loss,B_loss,S_loss,U_loss,C_loss,A_35,C_Loss1) VALUES " &
                               "('" & Replace(GlCode, "'", "''") & "'," & _
                               "'" & "2021-22" & "'," & _
                               "" & 0 & "," & _
                               "" & IIf(vDateOfFiling <> "", "'" & Replace(vDateOfFiling, "'", "''") & "'", "NULL") & "," & _
                               "" & Val("" & vTotalHPPTILossCF & "") & "," & _
                               "" & Val("" & vBrtFwdBusLoss & "") & "," & _
                               "" & Val("" & vLossFrmSpecBusCF & "") & "," & _
                               "" & 0 & "," & _
                               "" & Val("" & vTotalSTCGPTILossCF & "") & "," & _
                               "" & Val("" & vLossFrmSpecifiedBusCF & "") & "," & _
                               "" & Val("" & vTotalLTCGPTILossCF & "") & ")", dCompany)
                End If
            End If

            ' This is the newest section handled. Any ScheduleCFL key not named in these nine
            ' blocks is ignored.
            Dim vLossCFCurrentAssmntYear2023 As JObject = vJson_SCHCFL.SelectToken("LossCFCurrentAssmntYear2023")
            If vLossCFCurrentAssmntYear2023 IsNot Nothing Then
                Dim vCarryFwdLossDetail As JObject = vLossCFCurrentAssmntYear2023.SelectToken("CarryFwdLossDetail")
                If vCarryFwdLossDetail IsNot Nothing Then
                    Dim vDateOfFiling As String = vCarryFwdLossDetail.SelectToken("DateOfFiling")
                    Dim vTotalHPPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalHPPTILossCF")
                    Dim vBrtFwdBusLoss As String = vCarryFwdLossDetail.SelectToken("BrtFwdBusLoss")
                    Dim vAmtAdjAccOptTaxUs115BAA_115BA As String = vCarryFwdLossDetail.SelectToken("AmtAdjAccOptTaxUs115BAA_115BA")
                    Dim vBroughtFrwdBusLossSetOffDrYr As String = vCarryFwdLossDetail.SelectToken("BroughtFrwdBusLossSetOffDrYr")
                    Dim vLossFrmSpecifiedBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecifiedBusCF")
                    Dim vLossFrmLifeInsBusUs115B As String = vCarryFwdLossDetail.SelectToken("LossFrmLifeInsBusUs115B")
                    Dim vTotalSTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalSTCGPTILossCF")
                    Dim vTotalLTCGPTILossCF As String = vCarryFwdLossDetail.SelectToken("TotalLTCGPTILossCF")
                    Dim vLossFrmSpecBusCF As String = vCarryFwdLossDetail.SelectToken("LossFrmSpecBusCF")
                    If vDateOfFiling <> "" Then vDateOfFiling = Mid(vDateOfFiling, 9, 2) & "-" & Monthname(Mid(vDateOfFiling, 6, 2)) & "-" & Mid(vDateOfFiling, 1, 4)
                    ' This is the last insert. The Sub returns nothing, so a caller cannot tell
                    ' from it which of the nine sections produced rows.
                    ExecuteSQL("Insert Into Losses (Code,Ass_year,Type,Return_date,H_loss,B_loss,S_loss,U_loss,C_loss,A_35,C_Loss1) VALUES " &
                               "('" & Replace(GlCode, "'", "''") & "'," & _
                               "'" & "2022-23" & "'," & _
                               "" & 0 & "," & _
                               "" & IIf(vDateOfFiling <> "", "'" & Replace(vDateOfFiling, "'", "''") & "'", "NULL") & "," & _
                               "" & Val("" & vTotalHPPTILossCF & "") & "," & _
                               "" & Val("" & vBrtFwdBusLoss & "") & "," & _
                               "" & Val("" & vLossFrmSpecBusCF & "") & "," & _
                               "" & 0 & "," & _
                               "" & Val("" & vTotalSTCGPTILossCF & "") & "," & _
                               "" & Val("" & vLossFrmSpecifiedBusCF & "") & "," & _
                               "" & Val("" & vTotalLTCGPTILossCF & "") & ")", dCompany)
                End If
            End If
        End If
    End Sub

#End Region

End Class
