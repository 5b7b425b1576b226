' Builds income-tax return schedules for the client identified by Glcode, reading rows through the
' shared ADODB connection con. The 80-IB routine writes XML tags line by line and appends them to
' a companion file whose path is ClientPath followed by "_Dup". The SPI and 80-IA routines pass
' JSON fragments to WriteJSON. A four-digit year taken from the start of GlYear decides which
' sub-blocks are written. Each JSON schedule ends with "}," so that another property can follow it
' inside an enclosing object.
Imports System.Math
Imports ADODB
Imports System.IO

Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Must point at an existing file before Schedule80IB_2014 runs, because that routine opens it
    ''' with FileMode.Open, which throws when the file is missing; the same path plus "_Dup" names
    ''' the output file.
    ''' </summary>
    Private ClientPath As String
    ''' <summary>
    ''' Opened by Schedule80IB_2014 and released when the StreamReader wrapping it is closed at the
    ''' end of that routine.
    ''' </summary>
    Private _sourceStream As FileStream

    ''' <summary>
    ''' Writes one Schedule80_IB XML element from the first ret_Dep1 row of type 80IB for the
    ''' client; nothing is written when no such row exists.
    ''' </summary>
    Public Sub Schedule80IB_2014()
        'Schedule 80-IB
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        ' FileMode.Append creates the file if needed and positions at its end, so each call adds
        ' its output after anything written earlier.
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(_sourceStream)
        Dim rsEmployee As New Recordset
        ' A client-side cursor makes RecordCount return the real row count rather than -1, which
        ' the test below relies on.
        rsEmployee.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the code stays one SQL string literal.
        rsEmployee.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IB'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' Only the current (first) row is read; the routine never calls MoveNext.
        If rsEmployee.RecordCount > 0 Then
            sw.WriteLine("<Schedule80_IB>")
            sw.WriteLine(" <Sch80SectionCode>80-IB</Sch80SectionCode>")
            sw.WriteLine(" <DeductJKLocUs80_IB_4_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_JK</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            ' Appending "" turns a Null field into an empty string, and Val("") gives 0; Val also
            ' stops at the first non-numeric character, so "12abc" yields 12.
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("Fig_2").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductJKLocUs80_IB_4_Und>")
            ' For GlYear "2019-20", Mid gives "2019", which is below 2020, so both backward-area
            ' blocks are written even with zero amounts; for "2021-22" they appear only when Fig_3
            ' or Fig_4 is non-zero.
            If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(rsEmployee.Fields("Fig_3").Value & "") <> 0 Or Val(rsEmployee.Fields("Fig_4").Value & "") <> 0 Then
                sw.WriteLine(" <DeductBackStatesUs80_IB_4_Und>")
                sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_BCKWRD_ST</Sch80LocOrDescCode>")
                sw.WriteLine("  <Sch80DeductAmtDtls>")
                sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("Fig_3").Value & "") & "</DeductAmountSec80>")
                sw.WriteLine("  </Sch80DeductAmtDtls>")
                sw.WriteLine(" </DeductBackStatesUs80_IB_4_Und>")
                sw.WriteLine(" <DeductBackDisttUs80_IB_5_Und>")
                sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_BCLWRD_DIST</Sch80LocOrDescCode>")
                sw.WriteLine("  <Sch80DeductAmtDtls>")
                sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("Fig_4").Value & "") & "</DeductAmountSec80>")
                sw.WriteLine("  </Sch80DeductAmtDtls>")
                sw.WriteLine(" </DeductBackDisttUs80_IB_5_Und>")
            End If
            sw.WriteLine(" <DeductMultiplexUs80_IB_7A_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>MULTPLX_THEATRE</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("Fig_5").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductMultiplexUs80_IB_7A_Und>")
            sw.WriteLine(" <DeductConvCentUs80_IB_7B_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>CONEVNTION_CENTRE</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("Fig_6").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductConvCentUs80_IB_7B_Und>")
            sw.WriteLine(" <DeductMinOilUs80_IB_9_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>COMM_PROD</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("Fig_8").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductMinOilUs80_IB_9_Und>")
            sw.WriteLine(" <DeductHousUs80_IB_10_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>HOUSING_PROJECT</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("Fig_9").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductHousUs80_IB_10_Und>")
            ' The test also checks Fig_11, so a non-zero fruit-and-vegetable amount keeps this
            ' cold-chain block in the output even when Fig_10 is zero; the Fig_11 block itself is
            ' written in every case.
            If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(rsEmployee.Fields("Fig_10").Value & "") <> 0 Or Val(rsEmployee.Fields("Fig_11").Value & "") <> 0 Then
                sw.WriteLine(" <DeductColdChainUs80_IB_11_Und>")
                sw.WriteLine("  <Sch80LocOrDescCode>CHAIN_FACILITY</Sch80LocOrDescCode>")
                sw.WriteLine("  <Sch80DeductAmtDtls>")
                sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("Fig_10").Value & "") & "</DeductAmountSec80>")
                sw.WriteLine("  </Sch80DeductAmtDtls>")
                sw.WriteLine(" </DeductColdChainUs80_IB_11_Und>")
            End If
            sw.WriteLine(" <DeductFruitVegUs80_IB_11A_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>FRIUTS_VEGTBLE</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("Fig_11").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductFruitVegUs80_IB_11A_Und>")
            sw.WriteLine(" <DeductFoodGrainUs80_IB_11A_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>STOR_TRANS</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("Fig_12").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductFoodGrainUs80_IB_11A_Und>")
            sw.WriteLine(" <DeductRurHospUs80_IB_11B_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>RURAL_HOSPTL</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            ' The rural hospital amount comes from the column named add, not from a Fig column.
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("add").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductRurHospUs80_IB_11B_Und>")
            sw.WriteLine(" <DeductHospAnyAreaUs80IB_11C_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>MAINTAIN_HOSP</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(rsEmployee.Fields("fig_13").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductHospAnyAreaUs80IB_11C_Und>")
            ' The total is read as stored in the city column, not summed from the amounts written
            ' above, so it can differ from their sum.
            Dim val1 As Double = Val(rsEmployee.Fields("city").Value & "")
            sw.WriteLine(" <TotSchedule80_IB>" & val1 & "</TotSchedule80_IB>")
            sw.WriteLine("</Schedule80_IB>")
        End If
        ' Closing sr also closes _sourceStream, and closing sw flushes its buffered lines into the
        ' _Dup file before closing fs1.
        sr.Close()
        sw.Close()
        rsEmployee.Close()
        rsEmployee = Nothing
    End Sub

    ''' <summary>
    ''' Emits a ScheduleSPI object holding a SpecifiedPerson array, with one entry for each CLUB row
    ''' of the client that has a non-blank name_bank.
    ''' </summary>
    Public Sub ScheduleSPIJSON()
        Dim rst As New ADODB.Recordset
        rst.CursorLocation = CursorLocationEnum.adUseClient
        ' The SQL excludes empty names, but names made only of spaces still pass and are filtered
        ' by the Trim checks below.
        rst.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'CLUB' and name_bank<>''", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rst.RecordCount > 0 Then
            rst.MoveFirst()
            ' Only the first row decides whether the schedule is opened at all; if that name is
            ' all spaces, the whole schedule is skipped even when later rows have names.
            If Trim(rst.Fields("name_bank").Value & "") <> "" Then
                WriteJSON("""ScheduleSPI"":")
                WriteJSON("{")
                WriteJSON("""SpecifiedPerson"":")
                WriteJSON("[")
                Dim firstEntry As Boolean = True
                While rst.EOF = False

                    ' Rows with blank names are skipped, and firstEntry stays unchanged, so the
                    ' separator logic still puts commas only between written entries.
                    If Trim(rst.Fields("name_bank").Value & "") <> "" Then
                        ' A comma goes before every entry but the first, so the array closes
                        ' without a trailing comma.
                        If Not firstEntry Then WriteJSON(",")
                        firstEntry = False
                        WriteJSON("{")
                        WriteJSON("""SpecifiedPersonName"":""" & JsonText(rst.Fields("name_bank").Value & "") & """,")
                        ' The PAN key is left out when TAN is empty; the value is not trimmed, so
                        ' a TAN of spaces is still written.
                        If rst.Fields("TAN").Value & "" <> "" Then WriteJSON("""PANofSpecPerson"":""" & JsonText(rst.Fields("TAN").Value & "") & """,")
                        WriteJSON("""ReltnShip"":""" & JsonText(rst.Fields("add_bank1").Value & "") & """,")
                        ' Written as a bare JSON number; a Null or non-numeric amount becomes 0.
                        WriteJSON("""AmtIncluded"":" & Val(rst.Fields("bank_amt").Value & "") & ",")
                        ' The match is exact and case-sensitive, so any other text, including an
                        ' empty field, falls to Case Else and is reported as OS.
                        Select Case rst.Fields("add_bank2").Value & ""
                            Case "Other Sources"
                                WriteJSON("""HeadIncIncluded"":""" & "OS" + """")
                            Case "House Property Income"
                                WriteJSON("""HeadIncIncluded"":""" & "HP" + """")
                            Case "Business Income"
                                WriteJSON("""HeadIncIncluded"":""" & "BP" + """")
                            Case "Capital Gain"
                                WriteJSON("""HeadIncIncluded"":""" & "CG" + """")
                            Case Else
                                WriteJSON("""HeadIncIncluded"":""" & "OS" + """")
                        End Select
                        WriteJSON("}")
                    End If
                    rst.MoveNext()
                End While
                WriteJSON("]")
                ' The trailing comma expects another property to follow in the enclosing object.
                WriteJSON("},")
            End If
        End If
        rst.Close()
        rst = Nothing
    End Sub

    ''' <summary>
    ''' Emits the Schedule80_IA object from the client's first 80IA row in ret_Dep1, and only when
    ''' the total in fig_6 is non-zero.
    ''' </summary>
    Public Sub Schedule80IAJSON()
        Dim rsEmployee As New Recordset
        rsEmployee.CursorLocation = CursorLocationEnum.adUseClient
        rsEmployee.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IA'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rsEmployee.RecordCount > 0 Then
            ' A zero or missing total skips all output and jumps straight to closing the
            ' recordset.
            If Val(rsEmployee.Fields("fig_6").Value & "") = 0 Then GoTo DP3
            WriteJSON("""Schedule80_IA"":")
            WriteJSON("{")
            WriteJSON("""Sch80SectionCode"":""" & "80-IA" + """,")
            ' For GlYear "2022-23" the year is 2022, so the 4(ii) and 4(iii) blocks, and later
            ' 4(v), are left out; the 4(iv) power block is written for every year.
            If Val(Mid(GlYear, 1, 4)) < 2022 Then

                WriteJSON("""DeductUs80_IA_4_ii"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""" & "TEECOM" + """,")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                ' Each amount array always holds a single object, even when its amount is 0.
                WriteJSON("""DeductAmountSec80"":" & (Val(rsEmployee.Fields("fig_2").Value & "") & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")

                WriteJSON("""DeductUs80_IA_4_iii"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""" & "INDSTRL_PARK_SEZ" + """,")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & (Val(rsEmployee.Fields("fig_3").Value & "") & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If

            WriteJSON("""DeductUs80_IA_4_iv"":")
            WriteJSON("{")
            WriteJSON("""Sch80LocOrDescCode"":""" & "POWER" + """,")
            WriteJSON("""Sch80DeductAmtDtls"":")
            WriteJSON("[")
            WriteJSON("{")
            WriteJSON("""DeductAmountSec80"":" & (Val(rsEmployee.Fields("fig_4").Value & "") & ""))
            WriteJSON("}")
            WriteJSON("]")
            WriteJSON("},")

            If Val(Mid(GlYear, 1, 4)) < 2022 Then
                WriteJSON("""DeductUs80_IA_4_v"":")
                WriteJSON("{")
                WriteJSON("""Sch80LocOrDescCode"":""" & "REVIVAL_POWER_PLNT" + """,")
                WriteJSON("""Sch80DeductAmtDtls"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DeductAmountSec80"":" & (Val(rsEmployee.Fields("fig_5").Value & "") & ""))
                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If

            Dim val1 As Double = Val(rsEmployee.Fields("fig_6").Value & "")
            ' The total repeats fig_6, the same value tested at the top, rather than a sum of the
            ' blocks above.
            WriteJSON("""TotSchedule80_IA"":" & (val1 & ""))
            WriteJSON("},")
        End If
' Reached both by the GoTo and by normal fall-through, including when no row was found, so the
' recordset is closed on each of these paths.
DP3:
        rsEmployee.Close()
        rsEmployee = Nothing
    End Sub
End Class
