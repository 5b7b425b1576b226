' Writes parts of an XML return for the client in Glcode, reading figures through ADO recordsets
' on con and appending tags to the text file named by ClientPath with "_Dup" added. FillCYLA_2014
' and the two Schedule 80 routines each open, append to and close that file themselves, so each
' call adds its block after whatever was appended before. FillExDet instead writes into a
' StreamWriter the caller supplies. Figures pass through Value & "" and Val, so a null or
' non-numeric field is written as 0. FillCYLA_2014 closes a SpeculativeInc element and opens a
' SpecifiedInc one, so it must run between the caller's opening and closing tags for those
' elements.
Imports System.IO
Imports System.Security.Cryptography
Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one ExemptionOrDednUs54Dtls block per efile row whose type is EX_ followed by TempNO.
    ''' For example, TempNO = 2 becomes "2" through CStr and selects type 'EX_2'. txt1 is
    ''' upper-cased as the section code, and txt2 is copied as text without Val. The caller owns SW:
    ''' it is written to but not closed here, so several calls can fill one stream.
    ''' </summary>
    Private Sub FillExDet(ByVal TempNO As Double, ByVal SW As StreamWriter)
        Dim rs As New ADODB.Recordset
        ' Single quotes in the trimmed Glcode are doubled so the value stays inside one SQL string
        ' literal.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & CStr(TempNO) & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With a static cursor, RecordCount is an actual count rather than -1. With no rows,
        ' nothing is written for this exemption.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF = False
                SW.WriteLine("<ExemptionOrDednUs54Dtls>")
                SW.WriteLine("<ExemptionSecCode>" & UCase(rs.Fields("txt1").Value.ToString) & "</ExemptionSecCode>")
                SW.WriteLine("<ExemptionAmount>" & rs.Fields("txt2").Value.ToString & "</ExemptionAmount>")
                SW.WriteLine("</ExemptionOrDednUs54Dtls>")
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        rs = Nothing
    End Sub
    Private Sub FillCYLA_2014()
        ' FileMode.Append creates the _Dup file if it is missing and starts at its end, so these
        ' tags follow whatever earlier routines appended.
        Dim fs16 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw16 As New StreamWriter(fs16)
        Dim TempName As String = ""
        '----------------------------------------------------------------------------------------------------------sch.CYLA------------------------------------------------------------------------------------
        Dim rs_curloss As New ADODB.Recordset
        rs_curloss.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only the first matching row is read. A client with no ret_curloss row gets no IncCYLA
        ' blocks, though the SpeculativeInc and SpecifiedInc tags below are still written.
        rs_curloss.Open("select * from ret_curloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' The same open row serves both heads: the Fig_sp_ fields feed the speculative block and
        ' the Fig_sp35_ fields feed the specified one.
        If Not rs_curloss.EOF Then
        sw16.WriteLine("<IncCYLA>")
        ' Subtraction binds tighter than &, so the difference is computed before it is
        ' concatenated. For example, Fig_sp_1 = 50000 and Fig_sp_3 = 12000 write 38000. Val reads
        ' only the leading numeric part of the text.
        sw16.WriteLine("<IncOfCurYrUnderThatHead>" & Val(rs_curloss.Fields("Fig_sp_1").Value & "") - Val(rs_curloss.Fields("Fig_sp_3").Value & "") & "</IncOfCurYrUnderThatHead>")
        sw16.WriteLine("<HPlossCurYrSetoff>" & Val(rs_curloss.Fields("Fig_sp_2").Value & "") & "</HPlossCurYrSetoff>")
        sw16.WriteLine("<OthSrcLossNoRaceHorseSetoff>" & Val(rs_curloss.Fields("Fig_sp_4").Value & "") & "</OthSrcLossNoRaceHorseSetoff>")
        ' The after-set-off figure is taken from Fig_sp_5 as stored. It is not derived here from
        ' the figures above.
        sw16.WriteLine("<IncOfCurYrAfterSetOff>" & Val(rs_curloss.Fields("Fig_sp_5").Value & "") & "</IncOfCurYrAfterSetOff>")
        sw16.WriteLine("</IncCYLA>")
        End If
        ' The caller must have written <SpeculativeInc> before this call and must write
        ' </SpecifiedInc> after it, since this method only closes the one and opens the other.
        sw16.WriteLine("</SpeculativeInc>")
        sw16.WriteLine("<SpecifiedInc>")
        If Not rs_curloss.EOF Then
        sw16.WriteLine("<IncCYLA>")
        ' This uses the same layout as the speculative block. For example, Fig_sp35_1 = 20000 and
        ' Fig_sp35_3 = 5000 give 15000.
        sw16.WriteLine("<IncOfCurYrUnderThatHead>" & Val(rs_curloss.Fields("Fig_sp35_1").Value & "") - Val(rs_curloss.Fields("Fig_sp35_3").Value & "") & "</IncOfCurYrUnderThatHead>")
        sw16.WriteLine("<HPlossCurYrSetoff>" & Val(rs_curloss.Fields("Fig_sp35_2").Value & "") & "</HPlossCurYrSetoff>")
        sw16.WriteLine("<OthSrcLossNoRaceHorseSetoff>" & Val(rs_curloss.Fields("Fig_sp35_4").Value & "") & "</OthSrcLossNoRaceHorseSetoff>")
        sw16.WriteLine("<IncOfCurYrAfterSetOff>" & Val(rs_curloss.Fields("Fig_sp35_5").Value & "") & "</IncOfCurYrAfterSetOff>")
        sw16.WriteLine("</IncCYLA>")
        End If
        rs_curloss.Close()
        ' Closing the writer flushes the buffered tags and also closes fs16, so the next Close has
        ' nothing left to release.
        sw16.Close()
        fs16.Close()
    End Sub
    ''' <summary>
    ''' Writes a Schedule80_IA element from the ret_Dep1 row of type 80IA, mapping fig_1 to fig_5
    ''' onto five fixed deduction codes and fig_6 onto the total. When there is no such row, nothing
    ''' is written.
    ''' </summary>
    Sub Schedule80IA_2014()
        ' ClientPath must already exist, because FileMode.Open throws when the file is missing.
        ' The stream is kept in the shared _sourceStream field and is released through sr11.Close
        ' below.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs11 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw11 As New StreamWriter(fs11)
        Dim sr11 As New StreamReader(_sourceStream)
        '----------------------------------------------------------------------------------------------------------------------
        Dim RS_ret_dep As New ADODB.Recordset
        ' With a client-side static cursor, RecordCount is an actual count, so the test below can
        ' tell an empty result from a non-empty one.
        RS_ret_dep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RS_ret_dep.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IA'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Field reads use the current record, which is the first one after Open. Any further 80IA
        ' rows for the code are not read.
        If RS_ret_dep.RecordCount > 0 Then
            sw11.WriteLine("<Schedule80_IA>")
            sw11.WriteLine(" <Sch80SectionCode>80-IA</Sch80SectionCode>")
            sw11.WriteLine(" <DeductUs80_IA_4_i>")
            sw11.WriteLine("  <Sch80LocOrDescCode>INFRAFAC</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("fig_1").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductUs80_IA_4_i>")
            sw11.WriteLine(" <DeductUs80_IA_4_ii>")
            sw11.WriteLine("  <Sch80LocOrDescCode>TEECOM</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("fig_2").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductUs80_IA_4_ii>")
            sw11.WriteLine(" <DeductUs80_IA_4_iii>")
            sw11.WriteLine("  <Sch80LocOrDescCode>INDSTRL_PARK_SEZ</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("fig_3").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductUs80_IA_4_iii>")
            sw11.WriteLine(" <DeductUs80_IA_4_iv>")
            sw11.WriteLine("  <Sch80LocOrDescCode>POWER</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("fig_4").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductUs80_IA_4_iv>")
            sw11.WriteLine(" <DeductUs80_IA_4_v>")
            sw11.WriteLine("  <Sch80LocOrDescCode>REVIVAL_POWER_PLNT</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("fig_5").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductUs80_IA_4_v>")
            ' The total is fig_6 as stored, not a sum of fig_1 to fig_5. For example, fig_1 = 1000
            ' and fig_2 = 500 with fig_6 = 0 still write a total of 0.
            Dim TEMPI As Double = Val(RS_ret_dep.Fields("fig_6").Value & "")
            sw11.WriteLine(" <TotSchedule80_IA>" & TEMPI & "</TotSchedule80_IA>")
            sw11.WriteLine("</Schedule80_IA>")
        End If

        ' Closing the reader also closes _sourceStream, and closing sw11 flushes and closes fs11.
        ' The field still refers to the closed stream afterwards.
        sr11.Close()
        sw11.Close()
        RS_ret_dep.Close()
        RS_ret_dep = Nothing
    End Sub
    ''' <summary>
    ''' Writes a Schedule80_IB element from the ret_Dep1 row of type 80IB, opening and closing the
    ''' same files as Schedule80IA_2014. Most sub-blocks are always written, two groups depend on
    ''' the year and their amounts, and the total is read rather than summed.
    ''' </summary>
    Sub Schedule80IB_2014()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fs11 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw11 As New StreamWriter(fs11)
        Dim sr11 As New StreamReader(_sourceStream)
        '----------------------------------------------------------------------------------------------------------------------
        Dim RS_ret_dep As New ADODB.Recordset
        RS_ret_dep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RS_ret_dep.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IB'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS_ret_dep.RecordCount > 0 Then
            sw11.WriteLine("<Schedule80_IB>")
            sw11.WriteLine(" <Sch80SectionCode>80-IB</Sch80SectionCode>")
            sw11.WriteLine(" <DeductJKLocUs80_IB_4_Und>")
            sw11.WriteLine("  <Sch80LocOrDescCode>INDSRTL_JK</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("Fig_2").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductJKLocUs80_IB_4_Und>")
            ' The first four characters of GlYear are read as a year. Before 2020, both
            ' backward-area blocks are always written. From 2020 on, they appear only when Fig_3
            ' or Fig_4 is non-zero, and then they appear together. For example, a GlYear starting
            ' 2021 with Fig_3 = 500 and Fig_4 = 0 writes both blocks, the second with 0; with both
            ' at 0, neither is written.
            If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(RS_ret_dep.Fields("Fig_3").Value & "") <> 0 Or Val(RS_ret_dep.Fields("Fig_4").Value & "") <> 0 Then
                sw11.WriteLine(" <DeductBackStatesUs80_IB_4_Und>")
                sw11.WriteLine("  <Sch80LocOrDescCode>INDSRTL_BCKWRD_ST</Sch80LocOrDescCode>")
                sw11.WriteLine("  <Sch80DeductAmtDtls>")
                sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("Fig_3").Value & "") & "</DeductAmountSec80>")
                sw11.WriteLine("  </Sch80DeductAmtDtls>")
                sw11.WriteLine(" </DeductBackStatesUs80_IB_4_Und>")
                sw11.WriteLine(" <DeductBackDisttUs80_IB_5_Und>")
                sw11.WriteLine("  <Sch80LocOrDescCode>INDSRTL_BCLWRD_DIST</Sch80LocOrDescCode>")
                sw11.WriteLine("  <Sch80DeductAmtDtls>")
                sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("Fig_4").Value & "") & "</DeductAmountSec80>")
                sw11.WriteLine("  </Sch80DeductAmtDtls>")
                sw11.WriteLine(" </DeductBackDisttUs80_IB_5_Und>")
            End If
            ' The multiplex and convention centre amounts come from Fig_5 and Fig_6, and are
            ' written whatever the year.
            sw11.WriteLine(" <DeductMultiplexUs80_IB_7A_Und>")
            sw11.WriteLine("  <Sch80LocOrDescCode>MULTPLX_THEATRE</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("Fig_5").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductMultiplexUs80_IB_7A_Und>")
            sw11.WriteLine(" <DeductConvCentUs80_IB_7B_Und>")
            sw11.WriteLine("  <Sch80LocOrDescCode>CONEVNTION_CENTRE</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("Fig_6").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductConvCentUs80_IB_7B_Und>")
            sw11.WriteLine(" <DeductMinOilUs80_IB_9_Und>")
            sw11.WriteLine("  <Sch80LocOrDescCode>COMM_PROD</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("Fig_8").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductMinOilUs80_IB_9_Und>")
            sw11.WriteLine(" <DeductHousUs80_IB_10_Und>")
            sw11.WriteLine("  <Sch80LocOrDescCode>HOUSING_PROJECT</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("Fig_9").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductHousUs80_IB_10_Und>")
            ' The cold chain block follows the same year rule, depending only on Fig_10. From 2020
            ' on, a zero Fig_10 drops the whole block rather than writing 0.
            If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(RS_ret_dep.Fields("Fig_10").Value & "") <> 0 Then
                sw11.WriteLine(" <DeductColdChainUs80_IB_11_Und>")
                sw11.WriteLine("  <Sch80LocOrDescCode>CHAIN_FACILITY</Sch80LocOrDescCode>")
                sw11.WriteLine("  <Sch80DeductAmtDtls>")
                sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("Fig_10").Value & "") & "</DeductAmountSec80>")
                sw11.WriteLine("  </Sch80DeductAmtDtls>")
                sw11.WriteLine(" </DeductColdChainUs80_IB_11_Und>")
            End If
            sw11.WriteLine(" <DeductFruitVegUs80_IB_11A_Und>")
            sw11.WriteLine("  <Sch80LocOrDescCode>FRIUTS_VEGTBLE</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("Fig_11").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductFruitVegUs80_IB_11A_Und>")
            sw11.WriteLine(" <DeductFoodGrainUs80_IB_11A_Und>")
            sw11.WriteLine("  <Sch80LocOrDescCode>STOR_TRANS</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("Fig_12").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductFoodGrainUs80_IB_11A_Und>")
            sw11.WriteLine(" <DeductRurHospUs80_IB_11B_Und>")
            sw11.WriteLine("  <Sch80LocOrDescCode>RURAL_HOSPTL</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            ' The rural hospital amount comes from the field named add, while the next hospital
            ' block reads fig_13.
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("add").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductRurHospUs80_IB_11B_Und>")
            sw11.WriteLine(" <DeductHospAnyAreaUs80IB_11C_Und>")
            sw11.WriteLine("  <Sch80LocOrDescCode>MAINTAIN_HOSP</Sch80LocOrDescCode>")
            sw11.WriteLine("  <Sch80DeductAmtDtls>")
            sw11.WriteLine("  <DeductAmountSec80>" & Val(RS_ret_dep.Fields("fig_13").Value & "") & "</DeductAmountSec80>")
            sw11.WriteLine("  </Sch80DeductAmtDtls>")
            sw11.WriteLine(" </DeductHospAnyAreaUs80IB_11C_Und>")
            ' The total is the city field as stored, independent of the amounts written above.
            Dim TempI As Double = Val(RS_ret_dep.Fields("city").Value & "")
            sw11.WriteLine(" <TotSchedule80_IB>" & TempI & "</TotSchedule80_IB>")
            sw11.WriteLine("</Schedule80_IB>")
        End If

        ' As in Schedule80IA_2014, closing sr11 releases the ClientPath stream, and closing sw11
        ' flushes the appended schedule to the _Dup file.
        sr11.Close()
        sw11.Close()
        RS_ret_dep.Close()
        RS_ret_dep = Nothing
    End Sub
End Class
