' Writes XML fragments of an income-tax return into a side file named ClientPath plus "_Dup". Each
' writer opens that file in append mode, so fragments land in the order the callers invoke these
' methods. Each method reads the current client's rows from the ADO connection con, filtering on
' Glcode with its single quotes doubled, and turns stored columns into element text, mostly
' through Val. FillExDet writes to a writer it is handed, while the other three open and close
' their own writer. The CYLA writer closes SpeculativeInc and opens SpecifiedInc without closing
' it, so it depends on its caller for the surrounding tags.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.IO
Partial Public Class frmZALVERIX5
	Inherits System.Windows.Forms.Form
	
	'------------------ CHAPTER VI
	
	Private Sub FillExDet(ByVal TempNO As Double, ByVal SW As StreamWriter)
        Dim RsEx As New ADODB.Recordset

        ' Rows are picked by client code and by a type built from TempNO, so a TempNO of 3 matches
        ' type 'EX_3'. TempNO is numeric, which is why only Glcode has its quotes doubled.
        RsEx.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		
		' One ExemptionOrDednUs54Dtls block is written for each matching row, in recordset order.
		' With no rows nothing is written and the caller's stream is left as it was.
		If RsEx.RecordCount > 0 Then
            RsEx.MoveFirst()
            Do While Not RsEx.EOF
                SW.WriteLine("<ExemptionOrDednUs54Dtls>")
                ' txt1 is upper-cased to form the section code. txt2 is not passed through Val, so
                ' its stored text goes into the amount element as it is.
                SW.WriteLine("<ExemptionSecCode>" & UCase(RsEx.Fields("txt1").Value.ToString & "") & "</ExemptionSecCode>")
                SW.WriteLine("<ExemptionAmount>" & RsEx.Fields("txt2").Value.ToString & "</ExemptionAmount>")
                SW.WriteLine("</ExemptionOrDednUs54Dtls>")
                RsEx.MoveNext()
            Loop
		End If
        ' Only the recordset is closed here, because SW belongs to the caller, which keeps it open
        ' and closes it.
        RsEx.Close()
        RsEx = Nothing
	End Sub
	
	''' <summary>
	''' Writes two IncCYLA blocks from the first ret_curloss row: one for the speculative head,
	''' then, after closing SpeculativeInc and opening SpecifiedInc, one for the specified head.
	''' SpecifiedInc is left open for the caller to close.
	''' </summary>
	Private Sub FillCYLA_2014()
		' Append mode creates the duplicate file if it is missing and adds text after whatever
		' earlier writers put there.
		Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim SW As New StreamWriter(fs)
		Dim Temp As String
		Dim rsretloss As ADODB.Recordset

        Try
        Temp = ""
        rsretloss = New ADODB.Recordset
        rsretloss.CursorLocation = CursorLocationEnum.adUseClient
        ' A row for the client is expected. RecordCount is not checked, so with no row the first
        ' Fields read throws and only the Finally block's closes run.
        rsretloss.Open("select * from ret_curloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)


        SW.WriteLine("<IncCYLA>")
        ' Income under the head is column 1 minus column 3, so Fig_sp_1 = 50000 and Fig_sp_3 =
        ' 12000 give 38000. Appending an empty string turns a null into text that Val reads as 0.
        SW.WriteLine("<IncOfCurYrUnderThatHead>" & Val(rsretloss.Fields("Fig_sp_1").Value & "") - Val(rsretloss.Fields("Fig_sp_3").Value & "") & "</IncOfCurYrUnderThatHead>")
        SW.WriteLine("<HPlossCurYrSetoff>" & Val(rsretloss.Fields("Fig_sp_2").Value & "") & "</HPlossCurYrSetoff>")
        SW.WriteLine("<OthSrcLossNoRaceHorseSetoff>" & Val(rsretloss.Fields("Fig_sp_4").Value & "") & "</OthSrcLossNoRaceHorseSetoff>")
        SW.WriteLine("<IncOfCurYrAfterSetOff>" & Val(rsretloss.Fields("Fig_sp_5").Value & "") & "</IncOfCurYrAfterSetOff>")
        SW.WriteLine("</IncCYLA>")
        SW.WriteLine("</SpeculativeInc>")
        SW.WriteLine("<SpecifiedInc>")
        SW.WriteLine("<IncCYLA>")
        ' The same four figures for the specified head come from the Fig_sp35_ columns, so
        ' Fig_sp35_1 = 20000 and Fig_sp35_3 = 0 give 20000.
        SW.WriteLine("<IncOfCurYrUnderThatHead>" & Val(rsretloss.Fields("Fig_sp35_1").Value & "") - Val(rsretloss.Fields("Fig_sp35_3").Value & "") & "</IncOfCurYrUnderThatHead>")
        SW.WriteLine("<HPlossCurYrSetoff>" & Val(rsretloss.Fields("Fig_sp35_2").Value & "") & "</HPlossCurYrSetoff>")
        SW.WriteLine("<OthSrcLossNoRaceHorseSetoff>" & Val(rsretloss.Fields("Fig_sp35_4").Value & "") & "</OthSrcLossNoRaceHorseSetoff>")
        SW.WriteLine("<IncOfCurYrAfterSetOff>" & Val(rsretloss.Fields("Fig_sp35_5").Value & "") & "</IncOfCurYrAfterSetOff>")
        SW.WriteLine("</IncCYLA>")

        rsretloss.Close()
        Finally
        ' Closing the writer flushes its buffered text, and the Finally makes this happen even
        ' when the query or a field read fails.
        SW.Close()
		fs.Close()
        End Try
	End Sub
	
	''' <summary>
	''' Writes the Schedule80_IA block only when the client has a ret_Dep1 row of type 80IA, and
	''' reads the first such row.
	''' </summary>
	Public Sub Schedule80IA_2014()
        ' fs is a form-level field. FileMode.Open needs ClientPath to exist and throws if it does
        ' not. The reader over it is never read from and is used only to close that stream at the
        ' end.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(fsDup)
        Dim sr As New StreamReader(fs)

        Dim rst As New ADODB.Recordset
        rst.CursorLocation = CursorLocationEnum.adUseClient
        rst.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IA'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim income As Double
        If rst.RecordCount > 0 Then
            SW.WriteLine("<Schedule80_IA>")
            SW.WriteLine(" <Sch80SectionCode>80-IA</Sch80SectionCode>")
            SW.WriteLine(" <DeductUs80_IA_4_i>")
            SW.WriteLine("  <Sch80LocOrDescCode>INFRAFAC</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            ' Each of the five sub-sections maps one column, fig_1 through fig_5, to a fixed
            ' location code. Zero amounts are still written.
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
            ' The total comes straight from fig_6 and is not recomputed from fig_1 to fig_5, so it
            ' is whatever the table holds.
            income = Val(rst.Fields("fig_6").Value & "")
            SW.WriteLine(" <TotSchedule80_IA>" & income & "</TotSchedule80_IA>")
            SW.WriteLine("</Schedule80_IA>")
        End If
        ' Closing sr releases ClientPath, and closing SW flushes the appended text. With no
        ' matching row these closes still run and the duplicate file gains nothing.
        sr.Close()
        SW.Close()
        rst.Close()
        rst = Nothing
	End Sub
    ''' <summary>
    ''' Writes the Schedule80_IB block from the first ret_Dep1 row of type 80IB. Two groups of
    ''' elements in it depend on the return year.
    ''' </summary>
    Public Sub Schedule80IB_2014()
        ' Opens ClientPath and the duplicate file the same way as Schedule80IA_2014, so the same
        ' existence rule and closing order apply.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fsDup As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As New StreamWriter(fsDup)
        Dim sr As New StreamReader(fs)

        Dim rst As New ADODB.Recordset
        rst.CursorLocation = CursorLocationEnum.adUseClient
        rst.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IB'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim income As Double
        If rst.RecordCount > 0 Then
            SW.WriteLine("<Schedule80_IB>")
            SW.WriteLine(" <Sch80SectionCode>80-IB</Sch80SectionCode>")
            SW.WriteLine(" <DeductJKLocUs80_IB_4_Und>")
            SW.WriteLine("  <Sch80LocOrDescCode>INDSRTL_JK</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            ' Columns map to elements in order: Fig_2 here, then Fig_3, Fig_4, Fig_5, Fig_6,
            ' Fig_8, Fig_9, Fig_10, Fig_11 and Fig_12. Fig_1 and Fig_7 are not read.
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("Fig_2").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductJKLocUs80_IB_4_Und>")
            ' The year is the leading number of GlYear. For '2019-20' it is 2019, so both
            ' backward-area blocks are written even with zero amounts. For '2021-22' they appear
            ' only if Fig_3 or Fig_4 is non-zero. VB Or evaluates every operand, so both fields
            ' are read either way.
            If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(rst.Fields("Fig_3").Value & "") <> 0 Or Val(rst.Fields("Fig_4").Value & "") <> 0 Then
                SW.WriteLine(" <DeductBackStatesUs80_IB_4_Und>")
                SW.WriteLine("  <Sch80LocOrDescCode>INDSRTL_BCKWRD_ST</Sch80LocOrDescCode>")
                SW.WriteLine("  <Sch80DeductAmtDtls>")
                SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("Fig_3").Value & "") & "</DeductAmountSec80>")
                SW.WriteLine("  </Sch80DeductAmtDtls>")
                SW.WriteLine(" </DeductBackStatesUs80_IB_4_Und>")
                SW.WriteLine(" <DeductBackDisttUs80_IB_5_Und>")
                SW.WriteLine("  <Sch80LocOrDescCode>INDSRTL_BCLWRD_DIST</Sch80LocOrDescCode>")
                SW.WriteLine("  <Sch80DeductAmtDtls>")
                SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("Fig_4").Value & "") & "</DeductAmountSec80>")
                SW.WriteLine("  </Sch80DeductAmtDtls>")
                SW.WriteLine(" </DeductBackDisttUs80_IB_5_Und>")
            End If
            SW.WriteLine(" <DeductMultiplexUs80_IB_7A_Und>")
            SW.WriteLine("  <Sch80LocOrDescCode>MULTPLX_THEATRE</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("Fig_5").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductMultiplexUs80_IB_7A_Und>")
            SW.WriteLine(" <DeductConvCentUs80_IB_7B_Und>")
            SW.WriteLine("  <Sch80LocOrDescCode>CONEVNTION_CENTRE</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("Fig_6").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductConvCentUs80_IB_7B_Und>")
            SW.WriteLine(" <DeductMinOilUs80_IB_9_Und>")
            SW.WriteLine("  <Sch80LocOrDescCode>COMM_PROD</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("Fig_8").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductMinOilUs80_IB_9_Und>")
            SW.WriteLine(" <DeductHousUs80_IB_10_Und>")
            SW.WriteLine("  <Sch80LocOrDescCode>HOUSING_PROJECT</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("Fig_9").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductHousUs80_IB_10_Und>")
            ' The cold-chain block follows the same year rule: from 2020 on it is written only
            ' when Fig_10 is non-zero.
            If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(rst.Fields("Fig_10").Value & "") <> 0 Then
                SW.WriteLine(" <DeductColdChainUs80_IB_11_Und>")
                SW.WriteLine("  <Sch80LocOrDescCode>CHAIN_FACILITY</Sch80LocOrDescCode>")
                SW.WriteLine("  <Sch80DeductAmtDtls>")
                SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("Fig_10").Value & "") & "</DeductAmountSec80>")
                SW.WriteLine("  </Sch80DeductAmtDtls>")
                SW.WriteLine(" </DeductColdChainUs80_IB_11_Und>")
            End If
            SW.WriteLine(" <DeductFruitVegUs80_IB_11A_Und>")
            SW.WriteLine("  <Sch80LocOrDescCode>FRIUTS_VEGTBLE</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("Fig_11").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductFruitVegUs80_IB_11A_Und>")
            SW.WriteLine(" <DeductFoodGrainUs80_IB_11A_Und>")
            SW.WriteLine("  <Sch80LocOrDescCode>STOR_TRANS</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("Fig_12").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductFoodGrainUs80_IB_11A_Und>")
            SW.WriteLine(" <DeductRurHospUs80_IB_11B_Und>")
            SW.WriteLine("  <Sch80LocOrDescCode>RURAL_HOSPTL</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            ' The rural hospital amount comes from the column named add, and the any-area hospital
            ' amount below comes from fig_13.
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("add").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductRurHospUs80_IB_11B_Und>")
            SW.WriteLine(" <DeductHospAnyAreaUs80IB_11C_Und>")
            SW.WriteLine("  <Sch80LocOrDescCode>MAINTAIN_HOSP</Sch80LocOrDescCode>")
            SW.WriteLine("  <Sch80DeductAmtDtls>")
            SW.WriteLine("  <DeductAmountSec80>" & Val(rst.Fields("fig_13").Value & "") & "</DeductAmountSec80>")
            SW.WriteLine("  </Sch80DeductAmtDtls>")
            SW.WriteLine(" </DeductHospAnyAreaUs80IB_11C_Und>")
            ' The total is taken from the column named city rather than summed from the amounts
            ' above. It is written whether or not the year-dependent blocks were.
            income = Val(rst.Fields("city").Value & "")
            SW.WriteLine(" <TotSchedule80_IB>" & income & "</TotSchedule80_IB>")
            SW.WriteLine("</Schedule80_IB>")
        End If
        ' Closes both streams and the recordset in the same order as Schedule80IA_2014, which
        ' releases ClientPath and flushes the appended block.
        sr.Close()
        SW.Close()
        rst.Close()
        rst = Nothing
    End Sub

End Class
