' Builds the capital-gains schedule of a return as XML text and appends it to the file named by
' ClientPath plus "_Dup", using efile, ret_cgain and cgain_e rows that the ADODB connection con
' returns for the client code in Glcode. CapGain_2014 writes the sections in a fixed order:
' short-term gains, long-term gains, the chargeable total, deductions claimed, current-year loss
' set-off, and quarterly accrual figures. The first four characters of GlYear, read as a year,
' decide which tags appear and where they go, with breaks at 2015, 2016 and 2018. As the gain
' sections are written, their gains are also added into per-rate running totals, and the loss
' set-off tables later read those totals, so the sections must run in this order. The Finally
' block closes the writer whether the Try body ends normally or throws.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.IO
Partial Public Class frmZALVERIX6
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Takes no arguments and reads the form-level Glcode, GlYear, ClientPath and con. It assigns
	''' CFIG1 to CFIG5, which are not declared here, so their values outlive the call. Every number
	''' goes through Val("" &amp; field): concatenation turns a DBNull field into an empty string,
	''' and Val of an empty string is 0, so a missing value is written as 0.
	''' </summary>
	Private Sub CapGain_2014()
		' Running totals, one per tax rate, built up while the gain sections are written and read
		' only in the CurrYrLosses block. A negative total there is treated as a current-year loss
		' to set off.
		Dim STCG_CurrYr_15Per As Double
		Dim STCG_CurrYr_30Per As Double
		Dim STCG_CurrYr_AppRate As Double
		Dim LTCG_CurrYr_10Per As Double
		Dim LTCG_CurrYr_20Per As Double
		' Sums of the deemed long-term and short-term amounts from the 2015-and-later deemed rows.
		' They stay 0 for earlier years. They are subtracted from the other-asset figures and
		' added to the deemed totals.
		Dim ltcg_112 As Double
		Dim stcg_111A As Double
		Dim recCapGain As New Recordset
		' A client-side cursor makes RecordCount an actual row count, and every "RecordCount > 0"
		' test below relies on that.
		recCapGain.CursorLocation = CursorLocationEnum.adUseClient
		Dim rec1 As New Recordset
		' rec1 is a second recordset for lookups made while recCapGain is still open, such as the
		' SHR_OTH rows read inside the ret_cgain sections.
		rec1.CursorLocation = CursorLocationEnum.adUseClient
		' FileMode.Append creates the file if it does not exist and otherwise writes at its end,
		' so each run adds a new ScheduleCG block after whatever the file already holds.
		Dim fb As New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sw As New StreamWriter(fb)
		Try
		Dim codeSql As String
		' Doubling each single quote stops a quote in the client code from ending the SQL string
		' literal early. This applies to every query below that embeds codeSql.
		codeSql = Replace(Trim(Glcode), "'", "''")
		
		' Val of the first four characters gives the year: text starting "2016" yields 2016. Text
		' that does not start with digits yields 0, which sends it down every "before 2015" path.
		If Val(Mid(GlYear, 1, 4)) >= 2015 Then
			' A SUM query returns one row even when nothing matches. In that case the sum is NULL,
			' and Val("" & value) turns it into 0, so ltcg_112 stays 0.
			rec1.Open("select sum(num3) as [TTT] from efile where code = '" & codeSql & "' and type = 'L_2015_DEEM'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
			If rec1.RecordCount > 0 Then
				rec1.MoveLast()
				ltcg_112 = Val("" & rec1.Fields("ttt").Value)
			End If
			rec1.Close()
			
			rec1.Open("select sum(num3) as [TTT] from efile where code = '" & codeSql & "' and type = 'S_2015_DEEM'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
			If rec1.RecordCount > 0 Then
				rec1.MoveLast()
				stcg_111A = Val("" & rec1.Fields("ttt").Value)
			End If
			rec1.Close()
		End If
		sw.WriteLine("<ScheduleCG>")
		sw.WriteLine("<ShortTermCapGain>")
		'****************************************************
		
		' STCG otherthan above 111A but us 115AD or 50C
		recCapGain.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		' Only the first Cap2014_1 row is read. With no row, the whole SaleofLandBuild element is
		' left out, whereas the slump-sale element below is written with zeros instead.
		If recCapGain.RecordCount > 0 Then
			sw.WriteLine("<SaleofLandBuild>")
			sw.WriteLine("<FullConsideration>" & Val("" & recCapGain.Fields("num1").Value) & "</FullConsideration>")
			sw.WriteLine("<PropertyValuation>" & Val("" & recCapGain.Fields("num2").Value) & "</PropertyValuation>")
			sw.WriteLine("<FullConsideration50C>" & Val("" & recCapGain.Fields("num3").Value) & "</FullConsideration50C>")
			sw.WriteLine("<DeductSec48>")
			sw.WriteLine("<AquisitCost>" & Val("" & recCapGain.Fields("num4").Value) & "</AquisitCost>")
			sw.WriteLine("<ImproveCost>" & Val("" & recCapGain.Fields("num5").Value) & "</ImproveCost>")
			sw.WriteLine("<ExpOnTrans>" & Val("" & recCapGain.Fields("num6").Value) & "</ExpOnTrans>")
			sw.WriteLine("<TotalDedn>" & Val("" & recCapGain.Fields("num7").Value) & "</TotalDedn>")
			sw.WriteLine("</DeductSec48>")
			sw.WriteLine("<BalanceCG>" & Val("" & recCapGain.Fields("num8").Value) & "</BalanceCG>")
			sw.WriteLine("<ExemptionOrDednUs54>")
			' FillExDet receives section number 1 and the same writer. It is called after the
			' opening ExemptionOrDednUs54 tag and before the grand total, so anything it writes
			' ends up inside that element.
			FillExDet(1, sw) '51
			sw.WriteLine("<ExemptionGrandTotal>" & Val("" & recCapGain.Fields("num9").Value) & "</ExemptionGrandTotal>")
			sw.WriteLine("</ExemptionOrDednUs54>")
			sw.WriteLine("<CapgainonAssets>" & Val("" & recCapGain.Fields("num10").Value) & "</CapgainonAssets>")
			' The land and building gain counts toward the applicable-rate short-term total, so a
			' negative num10 later appears as an applicable-rate loss.
			STCG_CurrYr_AppRate = STCG_CurrYr_AppRate + Val("" & recCapGain.Fields("num10").Value)
			sw.WriteLine("</SaleofLandBuild>")
		End If
		recCapGain.Close()
		' slump sale
		'MULTI RECORDS IN FEW FIELDS
		recCapGain.Open("select * from efile where code = '" & codeSql & "' and type = 'CG_2014_A'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		' CG_2014_A keeps its figures in the text columns txt17 to txt19. Val reads only the
		' leading numeric part of each, so "1500 rs" becomes 1500.
		If recCapGain.RecordCount > 0 Then
			sw.WriteLine("<SlumpSaleInStcg>")
			sw.WriteLine("<FullConsideration>" & Val("" & recCapGain.Fields("txt17").Value) & "</FullConsideration>")
			sw.WriteLine("<NetWorthOfDivision>" & Val("" & recCapGain.Fields("txt18").Value) & "</NetWorthOfDivision>")
			sw.WriteLine("<CapgainonAssets>" & Val("" & recCapGain.Fields("txt19").Value) & "</CapgainonAssets>")
			sw.WriteLine("</SlumpSaleInStcg>")
			
			STCG_CurrYr_AppRate = STCG_CurrYr_AppRate + Val("" & recCapGain.Fields("txt19").Value)
		Else
			' With no CG_2014_A row the element is still written, with every value set to 0.
			sw.WriteLine("<SlumpSaleInStcg>")
			sw.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
			sw.WriteLine("<NetWorthOfDivision>" & 0 & "</NetWorthOfDivision>")
			sw.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
			sw.WriteLine("</SlumpSaleInStcg>")
		End If
		With recCapGain
			.Close()
		End With
		
		
		' NCAP1 supplies the consideration and the first three deductions. The same recordset is
		' then reopened on NCAP2 partway through writing the element, so the two rows must be read
		' in exactly this order.
		recCapGain.Open("select * from efile where code = '" & codeSql & "' and type = 'NCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If recCapGain.RecordCount > 0 Then
			sw.WriteLine("<EquityMFonSTT>")
			sw.WriteLine("<MFSectionCode>1A</MFSectionCode>")
			sw.WriteLine("<EquityMFonSTTDtls>")
			sw.WriteLine("<FullConsideration>" & Val("" & recCapGain.Fields("txt1").Value) & "</FullConsideration>")
			sw.WriteLine("<DeductSec48>")
			sw.WriteLine("<AquisitCost>" & Val("" & recCapGain.Fields("txt2").Value) & "</AquisitCost>")
			sw.WriteLine("<ImproveCost>" & Val("" & recCapGain.Fields("txt3").Value) & "</ImproveCost>")
			sw.WriteLine("<ExpOnTrans>" & Val("" & recCapGain.Fields("num1").Value) & "</ExpOnTrans>")
			recCapGain.Close()
			recCapGain.Open("select * from efile where code = '" & codeSql & "' and type = 'NCAP2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
			sw.WriteLine("<TotalDedn>" & Val("" & recCapGain.Fields("txt1").Value) & "</TotalDedn>")
			sw.WriteLine("</DeductSec48>")
			sw.WriteLine("<BalanceCG>" & Val("" & recCapGain.Fields("txt2").Value) & "</BalanceCG>")
			sw.WriteLine("<LossSec94of7Or94of8>" & Val("" & recCapGain.Fields("txt3").Value) & "</LossSec94of7Or94of8>")
			sw.WriteLine("<CapgainonAssets>" & Val("" & recCapGain.Fields("num1").Value) & "</CapgainonAssets>")
			' The NCAP2 num1 gain is the only amount this method adds to the 15 percent short-term
			' total.
			STCG_CurrYr_15Per = STCG_CurrYr_15Per + Val("" & recCapGain.Fields("num1").Value)
			sw.WriteLine("</EquityMFonSTTDtls>")
			sw.WriteLine("</EquityMFonSTT>")
		End If
		recCapGain.Close()
		
		' Both NRI blocks are written with fixed zero values and read no client data.
		sw.WriteLine("<NRITransacSec48Dtl>")
		sw.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
		sw.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
		sw.WriteLine("</NRITransacSec48Dtl>")
		
		sw.WriteLine("<NRISecur115AD>")
		' From 2018 onward, four unquoted-share tags come before FullConsideration in this block.
		' Earlier years leave them out.
		If Val(Mid(GlYear, 1, 4)) >= 2018 Then
			sw.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
			sw.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
			sw.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
			sw.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
		End If
		sw.WriteLine("<FullConsideration>0</FullConsideration>")
		sw.WriteLine("<DeductSec48>")
		sw.WriteLine("<AquisitCost>0</AquisitCost>")
		sw.WriteLine("<ImproveCost>0</ImproveCost>")
		sw.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
		sw.WriteLine("<TotalDedn>0</TotalDedn>")
		sw.WriteLine("</DeductSec48>")
		sw.WriteLine("<BalanceCG>0</BalanceCG>")
		sw.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")
		sw.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
		sw.WriteLine("</NRISecur115AD>")
		
		
		' The first ret_cgain row supplies the other-assets section. This recordset stays open
		' through the deemed-gain part and is closed only after TotalSTCG.
		recCapGain.Open("select * from ret_cgain where code = '" & codeSql & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		sw.WriteLine("<SaleOnOtherAssets>")
		If Val(Mid(GlYear, 1, 4)) >= 2018 Then
			' A SHR_OTH row supplies txt1 for the first three unquoted-share tags and txt2 for the
			' fourth. With no row, all four are written as 0.
			rec1.Open("select * from efile  where code  = '" & codeSql & "' and  type  = 'SHR_OTH'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
			If rec1.RecordCount > 0 Then
				sw.WriteLine("<FullValueConsdRecvUnqshr>" & Val("" & rec1.Fields("txt1").Value) & "</FullValueConsdRecvUnqshr>")
				sw.WriteLine("<FairMrktValueUnqshr>" & Val("" & rec1.Fields("txt1").Value) & "</FairMrktValueUnqshr>")
				sw.WriteLine("<FullValueConsdSec50CA>" & Val("" & rec1.Fields("txt1").Value) & "</FullValueConsdSec50CA>")
				sw.WriteLine("<FullValueConsdOthUnqshr>" & Val("" & rec1.Fields("txt2").Value) & "</FullValueConsdOthUnqshr>")
			Else
				sw.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
				sw.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
				sw.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
				sw.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
			End If
			rec1.Close()
		End If
		
		' Subtraction binds tighter than &, so stcg_111A is taken off the number before it is
		' joined to the tag text. With fig_607 = 500000 and stcg_111A = 20000, the tag holds
		' 480000.
		sw.WriteLine("<FullConsideration>" & Val("" & recCapGain.Fields("fig_607").Value & "") - stcg_111A & "</FullConsideration>")
		sw.WriteLine("<DeductSec48>")
		sw.WriteLine("<AquisitCost>" & Val("" & recCapGain.Fields("fig_609").Value) & "</AquisitCost>")
		sw.WriteLine("<ImproveCost>" & Val("" & recCapGain.Fields("fig_610").Value) & "</ImproveCost>")
		sw.WriteLine("<ExpOnTrans>" & Val("" & recCapGain.Fields("fig_611").Value) & "</ExpOnTrans>")
		sw.WriteLine("<TotalDedn>" & Val("" & recCapGain.Fields("fig_biv").Value) & "</TotalDedn>")
		sw.WriteLine("</DeductSec48>")
		sw.WriteLine("<BalanceCG>" & Val("" & recCapGain.Fields("fig_616").Value & "") - stcg_111A & "</BalanceCG>")
		sw.WriteLine("<LossSec94of7Or94of8>" & Val("" & recCapGain.Fields("fig_947").Value) & "</LossSec94of7Or94of8>")
		' From 2016 the deemed gain on depreciable assets is written inside SaleOnOtherAssets.
		' Before 2016 it is written after the deemed-gain block instead, so each year writes the
		' tag exactly once.
		If Val(Mid(GlYear, 1, 4)) >= 2016 Then
			sw.WriteLine("<DeemedSTCGDeprAsset>" & Val("" & recCapGain.Fields("fig_643").Value) & "</DeemedSTCGDeprAsset>")
		End If
		sw.WriteLine("<ExemptionOrDednUs54>")
		' Section 6 goes to FillExDet for the other-assets exemption details. The grand total then
		' comes from fig_3250 of the same ret_cgain row.
		FillExDet(6, sw) ' schedule cg,sale of other ass
		sw.WriteLine("<ExemptionGrandTotal>" & Val("" & recCapGain.Fields("fig_3250").Value) & "</ExemptionGrandTotal>")
		sw.WriteLine("</ExemptionOrDednUs54>")
		' From 2018 onward, fig_643 is added back into the written gain. With fig_2f = 100000,
		' stcg_111A = 20000 and fig_643 = 5000, the tag holds 85000; before 2018 the same figures
		' give 80000.
		sw.WriteLine("<CapgainonAssets>" & Val("" & recCapGain.Fields("fig_2f").Value & "") - stcg_111A + IIf(Val(Mid(GlYear, 1, 4)) >= 2018, Val("" & recCapGain.Fields("fig_643").Value & ""), 0) & "</CapgainonAssets>")
		sw.WriteLine("</SaleOnOtherAssets>")
		
		' The running total receives the raw fig_2f, without the stcg_111A deduction or fig_643
		' adjustment applied to the written tag.
		STCG_CurrYr_AppRate = STCG_CurrYr_AppRate + Val("" & recCapGain.Fields("fig_2f").Value)
		
		' Before 2015, only a zero deemed amount under section 54 is written out; the tag holds
		' fig_3255, which is 0 in that branch.
		If Val(Mid(GlYear, 1, 4)) < 2015 Then
			
			If Val("" & recCapGain.Fields("fig_3255").Value) = 0 Then
				sw.WriteLine("<AmtDeemedCGSec54Dtls>")
				sw.WriteLine("<ExemptionOrDednUs54>")
				sw.WriteLine("<ExemptionGrandTotal>" & Val("" & recCapGain.Fields("fig_3255").Value) & "</ExemptionGrandTotal>")
				sw.WriteLine("</ExemptionOrDednUs54>")
				sw.WriteLine("</AmtDeemedCGSec54Dtls>")
			Else
				' For those years a nonzero fig_3255 shows a message, and End then stops the whole
				' program at this point.
				MsgBox("Please contact JALRIVIA for Deemed gain u/s 54", MsgBoxStyle.OkOnly)
				End
			End If
		Else
			' This first query only checks whether any S_2015_DEEM row exists. The rows are then
			' read again split by txt2: non-54B rows, ordered by num1, go into UnutilizedCg, and
			' 54B rows go into UnutilizedCgConst.
			rec1.Open("select * from efile where code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
			If rec1.RecordCount > 0 Then
				rec1.Close()
				rec1.Open("select * from efile where txt2<>'54B' and code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
				' If every deemed row is 54B, the loop body never runs. The flag is still Y and
				' UnutilizedCg is written with no detail elements.
				If rec1.RecordCount > 0 Then rec1.MoveFirst()
				sw.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
				sw.WriteLine("<UnutilizedCg>")
				
				While Not rec1.EOF
					sw.WriteLine("<UnutilizedCgPrvYrDtls>")
					sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rec1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
					sw.WriteLine("<SectionClmd>" & rec1.Fields("txt2").Value & "" & "</SectionClmd>")
					' Only the first four characters of txt3 are kept, so "2013-14" becomes
					' "2013". The amounts in num2 and num3 are written as stored, not passed
					' through Val.
					sw.WriteLine("<YrInWhichAssetAcq>" & Mid("" & rec1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
					sw.WriteLine("<AmtUtilized>" & rec1.Fields("num2").Value & "" & "</AmtUtilized>")
					sw.WriteLine("<AmtUnutilized>" & rec1.Fields("num3").Value & "" & "</AmtUnutilized>")
					sw.WriteLine("</UnutilizedCgPrvYrDtls>")
					rec1.MoveNext()
				End While
				sw.WriteLine("</UnutilizedCg>")
				rec1.Close()
				
				rec1.Open("select * from efile where txt2='54B' and code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
				' Only the first 54B row is written; any later 54B rows are not read.
				If rec1.RecordCount > 0 Then
					rec1.MoveFirst()
					sw.WriteLine("<UnutilizedCgConst>")
					sw.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
					sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rec1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
					sw.WriteLine("<SectionClmd>" & rec1.Fields("txt2").Value & "" & "</SectionClmd>")
					sw.WriteLine("<YrInWhichAssetAcq>" & Mid("" & rec1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
					sw.WriteLine("<AmtUtilized>" & rec1.Fields("num2").Value & "" & "</AmtUtilized>")
					sw.WriteLine("<AmtUnutilized>" & rec1.Fields("num3").Value & "" & "</AmtUnutilized>")
					sw.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
					sw.WriteLine("</UnutilizedCgConst>")
				End If
			Else
				sw.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
			End If
			' Closes whichever query is open at this point: the 54B query, or the existence check
			' when it found no rows.
			rec1.Close()
			
			' AmtDeemedStcg appears only when fig_3255 is nonzero. The total below is always
			' written and adds stcg_111A: with fig_3255 = 3000 and stcg_111A = 20000 it holds
			' 23000.
			If Val("" & recCapGain.Fields("fig_3255").Value) <> 0 Then
				sw.WriteLine("<AmtDeemedStcg>" & Val("" & recCapGain.Fields("fig_3255").Value) & "</AmtDeemedStcg>")
			End If
			
			sw.WriteLine("<TotalAmtDeemedStcg>" & (Val("" & recCapGain.Fields("fig_3255").Value) + stcg_111A) & "</TotalAmtDeemedStcg>")
			If Val(Mid(GlYear, 1, 4)) >= 2018 Then
				sw.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")
			End If
			sw.WriteLine("<TotalAmtTaxUsDTAAStcg>0</TotalAmtTaxUsDTAAStcg>")
		End If
		' fig_3255 is added to the applicable-rate total for every year, after either branch above
		' has run.
		STCG_CurrYr_AppRate = STCG_CurrYr_AppRate + Val("" & recCapGain.Fields("fig_3255").Value)
		
		If Val(Mid(GlYear, 1, 4)) < 2016 Then
			sw.WriteLine("<DeemedSTCGDeprAsset>" & Val("" & recCapGain.Fields("fig_643").Value) & "</DeemedSTCGDeprAsset>")
		End If
		' fig_643 is added to the applicable-rate total for every year, whichever of the two
		' places its tag was written in.
		STCG_CurrYr_AppRate = STCG_CurrYr_AppRate + Val("" & recCapGain.Fields("fig_643").Value)
		sw.WriteLine("<TotalSTCG>" & Val("" & recCapGain.Fields("fig_3260").Value) & "</TotalSTCG>")
		recCapGain.Close()
		sw.WriteLine("</ShortTermCapGain>")
		
		sw.WriteLine("<LongTermCapGain>")
		
		
		' The long-term land and building block matches the short-term one, but passes section 2
		' to FillExDet and adds its gain to the 20 percent total.
		recCapGain.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If recCapGain.RecordCount > 0 Then
			sw.WriteLine("<SaleofLandBuild>")
			sw.WriteLine("<FullConsideration>" & Val("" & recCapGain.Fields("num1").Value) & "</FullConsideration>")
			sw.WriteLine("<PropertyValuation>" & Val("" & recCapGain.Fields("num2").Value) & "</PropertyValuation>")
			sw.WriteLine("<FullConsideration50C>" & Val("" & recCapGain.Fields("num3").Value) & "</FullConsideration50C>")
			sw.WriteLine("<DeductSec48>")
			sw.WriteLine("<AquisitCost>" & Val("" & recCapGain.Fields("num4").Value) & "</AquisitCost>")
			sw.WriteLine("<ImproveCost>" & Val("" & recCapGain.Fields("num5").Value) & "</ImproveCost>")
			sw.WriteLine("<ExpOnTrans>" & Val("" & recCapGain.Fields("num6").Value) & "</ExpOnTrans>")
			sw.WriteLine("<TotalDedn>" & Val("" & recCapGain.Fields("num7").Value) & "</TotalDedn>")
			sw.WriteLine("</DeductSec48>")
			sw.WriteLine("<BalanceCG>" & Val("" & recCapGain.Fields("num8").Value) & "</BalanceCG>")
			sw.WriteLine("<ExemptionOrDednUs54>")
			FillExDet(2, sw) '51
			sw.WriteLine("<ExemptionGrandTotal>" & Val("" & recCapGain.Fields("num9").Value) & "</ExemptionGrandTotal>")
			sw.WriteLine("</ExemptionOrDednUs54>")
			sw.WriteLine("<CapgainonAssets>" & Val("" & recCapGain.Fields("num10").Value) & "</CapgainonAssets>")
			LTCG_CurrYr_20Per = LTCG_CurrYr_20Per + Val("" & recCapGain.Fields("num10").Value)
			sw.WriteLine("</SaleofLandBuild>")
		End If
		recCapGain.Close()
		' slump sale
		
		recCapGain.Open("select * from efile where code = '" & codeSql & "' and type = 'CG_2014_B'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		' The long-term slump sale adds SlumpBalance and an exemption grand total to the
		' short-term layout. Its CapgainonAssets value comes from Val of the date1 column.
		If recCapGain.RecordCount > 0 Then
		sw.WriteLine("<SlumpSaleInLtcg>")
		sw.WriteLine("<FullConsideration>" & Val("" & recCapGain.Fields("txt17").Value) & "</FullConsideration>")
		sw.WriteLine("<NetWorthOfDivision>" & Val("" & recCapGain.Fields("txt18").Value) & "</NetWorthOfDivision>")
		sw.WriteLine("<SlumpBalance>" & Val("" & recCapGain.Fields("txt19").Value) & "</SlumpBalance>")
		sw.WriteLine("<ExemptionOrDednUs54>")
		sw.WriteLine("<ExemptionGrandTotal>" & Val("" & recCapGain.Fields("txt20").Value) & "</ExemptionGrandTotal>")
		sw.WriteLine("</ExemptionOrDednUs54>")
		sw.WriteLine("<CapgainonAssets>" & Val("" & recCapGain.Fields("date1").Value) & "</CapgainonAssets>")
		sw.WriteLine("</SlumpSaleInLtcg>")
		Else
			sw.WriteLine("<SlumpSaleInLtcg>")
			sw.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
			sw.WriteLine("<NetWorthOfDivision>" & 0 & "</NetWorthOfDivision>")
			sw.WriteLine("<SlumpBalance>" & 0 & "</SlumpBalance>")
			sw.WriteLine("<ExemptionOrDednUs54>")
			sw.WriteLine("<ExemptionGrandTotal>" & 0 & "</ExemptionGrandTotal>")
			sw.WriteLine("</ExemptionOrDednUs54>")
			sw.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
			sw.WriteLine("</SlumpSaleInLtcg>")
		End If
		recCapGain.Close()
		' For bonds and debentures, num1 to num8 map in order to consideration, the four deduction
		' figures, balance, exemption total and gain. The gain goes to the 20 percent total, and
		' section 3 is passed to FillExDet.
		recCapGain.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If recCapGain.RecordCount > 0 Then
			sw.WriteLine("<SaleofBondsDebntr>")
			sw.WriteLine("<FullConsideration>" & Val("" & recCapGain.Fields("num1").Value) & "</FullConsideration>")
			sw.WriteLine("<DeductSec48>")
			sw.WriteLine("<AquisitCost>" & Val("" & recCapGain.Fields("num2").Value) & "</AquisitCost>")
			sw.WriteLine("<ImproveCost>" & Val("" & recCapGain.Fields("num3").Value) & "</ImproveCost>")
			sw.WriteLine("<ExpOnTrans>" & Val("" & recCapGain.Fields("num4").Value) & "</ExpOnTrans>")
			sw.WriteLine("<TotalDedn>" & Val("" & recCapGain.Fields("num5").Value) & "</TotalDedn>")
			sw.WriteLine("</DeductSec48>")
			sw.WriteLine("<BalanceCG>" & Val("" & recCapGain.Fields("num6").Value) & "</BalanceCG>")
			sw.WriteLine("<ExemptionOrDednUs54>")
			FillExDet(3, sw) '51
			sw.WriteLine("<ExemptionGrandTotal>" & Val("" & recCapGain.Fields("num7").Value) & "</ExemptionGrandTotal>")
			sw.WriteLine("</ExemptionOrDednUs54>")
			sw.WriteLine("<CapgainonAssets>" & Val("" & recCapGain.Fields("num8").Value) & "</CapgainonAssets>")
			LTCG_CurrYr_20Per = LTCG_CurrYr_20Per + Val("" & recCapGain.Fields("num8").Value)
			sw.WriteLine("</SaleofBondsDebntr>")
		End If
		recCapGain.Close()
		
		' The ret_cgain row is reopened for the proviso-112 block, written with section code 22.
		' Its fig_3e gain is the only amount this method adds to the 10 percent long-term total.
		recCapGain.Open("select * from ret_cgain where code = '" & codeSql & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		
		If recCapGain.RecordCount > 0 Then
			sw.WriteLine("<Proviso112Applicable>")
			sw.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
			sw.WriteLine("<Proviso112Applicabledtls>")
			sw.WriteLine("<FullConsideration>" & Val("" & recCapGain.Fields("fig_3355").Value) & "</FullConsideration>")
			sw.WriteLine("<DeductSec48>")
			sw.WriteLine("<AquisitCost>" & Val("" & recCapGain.Fields("fig_bi").Value) & "</AquisitCost>")
			sw.WriteLine("<ImproveCost>" & Val("" & recCapGain.Fields("fig_bii").Value) & "</ImproveCost>")
			sw.WriteLine("<ExpOnTrans>" & Val("" & recCapGain.Fields("fig_biii").Value) & "</ExpOnTrans>")
			sw.WriteLine("<TotalDedn>" & Val("" & recCapGain.Fields("fig_3360").Value) & "</TotalDedn>")
			sw.WriteLine("</DeductSec48>")
			sw.WriteLine("<BalanceCG>" & Val("" & recCapGain.Fields("fig_3365").Value) & "</BalanceCG>")
			sw.WriteLine("<ExemptionOrDednUs54>")
			FillExDet(4, sw) ' schedule cg, proviso 112
			sw.WriteLine("<ExemptionGrandTotal>" & Val("" & recCapGain.Fields("fig_3d").Value) & "</ExemptionGrandTotal>")
			sw.WriteLine("</ExemptionOrDednUs54>")
			sw.WriteLine("<CapgainonAssets>" & Val("" & recCapGain.Fields("fig_3e").Value) & "</CapgainonAssets>")
			LTCG_CurrYr_10Per = LTCG_CurrYr_10Per + Val("" & recCapGain.Fields("fig_3e").Value)
			sw.WriteLine("</Proviso112Applicabledtls>")
			sw.WriteLine("</Proviso112Applicable>")
		End If
		recCapGain.Close()
		
		' The NRI proviso block holds fixed zeros. The listed and unlisted security tags are
		' written only before 2015.
		sw.WriteLine("<NRIProvisoSec48>")
		sw.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
		sw.WriteLine("<ExemptionOrDednUs54>")
		sw.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
		sw.WriteLine("</ExemptionOrDednUs54>")
		sw.WriteLine("<BalanceCG>0</BalanceCG>")
		If Val(Mid(GlYear, 1, 4)) < 2015 Then
			sw.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
			sw.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
		End If
		sw.WriteLine("</NRIProvisoSec48>")
		
		' The ret_cgain row is opened again here and stays open through TotalLTCG and
		' IncChargeableHeadCapGain, which read it after the other-assets block.
		recCapGain.Open("select * from ret_cgain where code = '" & codeSql & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If recCapGain.RecordCount > 0 Then
			sw.WriteLine("<SaleofAssetNA>")
			If Val(Mid(GlYear, 1, 4)) >= 2018 Then
				' From 2018 onward, the SHR_OTH row supplies its long-term pair: txt3 for the
				' first three unquoted-share tags and txt4 for the fourth. With no row, all four
				' are 0.
				rec1.Open("select * from efile  where code  = '" & codeSql & "' and  type  = 'SHR_OTH'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
				If rec1.RecordCount > 0 Then
					sw.WriteLine("<FullValueConsdRecvUnqshr>" & Val("" & rec1.Fields("txt3").Value) & "</FullValueConsdRecvUnqshr>")
					sw.WriteLine("<FairMrktValueUnqshr>" & Val("" & rec1.Fields("txt3").Value) & "</FairMrktValueUnqshr>")
					sw.WriteLine("<FullValueConsdSec50CA>" & Val("" & rec1.Fields("txt3").Value) & "</FullValueConsdSec50CA>")
					sw.WriteLine("<FullValueConsdOthUnqshr>" & Val("" & rec1.Fields("txt4").Value) & "</FullValueConsdOthUnqshr>")
				Else
					sw.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
					sw.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
					sw.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
					sw.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
				End If
				rec1.Close()
			End If
			' ltcg_112 is taken off consideration, balance and gain, in the same way stcg_111A is
			' in the short-term other-assets block.
			sw.WriteLine("<FullConsideration>" & Val("" & recCapGain.Fields("fig_657").Value & "") - ltcg_112 & "</FullConsideration>")
			sw.WriteLine("<DeductSec48>")
			sw.WriteLine("<AquisitCost>" & Val("" & recCapGain.Fields("fig_659").Value) & "</AquisitCost>")
			sw.WriteLine("<ImproveCost>" & Val("" & recCapGain.Fields("fig_660").Value) & "</ImproveCost>")
			sw.WriteLine("<ExpOnTrans>" & Val("" & recCapGain.Fields("fig_661").Value) & "</ExpOnTrans>")
			sw.WriteLine("<TotalDedn>" & Val("" & recCapGain.Fields("fig_2biv").Value) & "</TotalDedn>")
			sw.WriteLine("</DeductSec48>")
			sw.WriteLine("<BalanceCG>" & Val("" & recCapGain.Fields("fig_666").Value & "") - ltcg_112 & "</BalanceCG>")
			sw.WriteLine("<ExemptionOrDednUs54>")
			FillExDet(5, sw) ' schedule cg, 112 low sale
			sw.WriteLine("<ExemptionGrandTotal>" & Val("" & recCapGain.Fields("fig_2d").Value) & "</ExemptionGrandTotal>")
			sw.WriteLine("</ExemptionOrDednUs54>")
			sw.WriteLine("<CapgainonAssets>" & Val("" & recCapGain.Fields("fig_2e").Value & "") - ltcg_112 & "</CapgainonAssets>")
			' The 20 percent running total receives the raw fig_2e, before ltcg_112 is subtracted.
			LTCG_CurrYr_20Per = LTCG_CurrYr_20Per + Val("" & recCapGain.Fields("fig_2e").Value)
			sw.WriteLine("</SaleofAssetNA>")
		End If
		' Before 2015, the deemed long-term figure is written as a plain exemption total. From
		' 2015 onward, the unutilized block repeats the short-term logic using L_2015_DEEM rows.
		If Val(Mid(GlYear, 1, 4)) < 2015 Then
			sw.WriteLine("<ExemptionOrDednUs54>")
			sw.WriteLine("<ExemptionGrandTotal>" & Val("" & recCapGain.Fields("fig_3385").Value) & "</ExemptionGrandTotal>")
			sw.WriteLine("</ExemptionOrDednUs54>")
		Else
			rec1.Open("select * from efile where code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
			If rec1.RecordCount > 0 Then
				rec1.Close()
				rec1.Open("select * from efile where txt2<>'54B' and code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
				If rec1.RecordCount > 0 Then rec1.MoveFirst()
				sw.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")
				sw.WriteLine("<UnutilizedCg>")
				While Not rec1.EOF
					sw.WriteLine("<UnutilizedCgPrvYrDtls>")
					sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rec1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
					sw.WriteLine("<SectionClmd>" & rec1.Fields("txt2").Value & "" & "</SectionClmd>")
					sw.WriteLine("<YrInWhichAssetAcq>" & Mid("" & rec1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
					sw.WriteLine("<AmtUtilized>" & rec1.Fields("num2").Value & "" & "</AmtUtilized>")
					sw.WriteLine("<AmtUnutilized>" & rec1.Fields("num3").Value & "" & "</AmtUnutilized>")
					sw.WriteLine("</UnutilizedCgPrvYrDtls>")
					rec1.MoveNext()
				End While
				sw.WriteLine("</UnutilizedCg>")
				rec1.Close()
				
				rec1.Open("select * from efile where txt2='54B' and code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
				If rec1.RecordCount > 0 Then
					rec1.MoveFirst()
					sw.WriteLine("<UnutilizedCgConst>")
					sw.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
					sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rec1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
					sw.WriteLine("<SectionClmd>" & rec1.Fields("txt2").Value & "" & "</SectionClmd>")
					sw.WriteLine("<YrInWhichAssetAcq>" & Mid("" & rec1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
					sw.WriteLine("<AmtUtilized>" & rec1.Fields("num2").Value & "" & "</AmtUtilized>")
					sw.WriteLine("<AmtUnutilized>" & rec1.Fields("num3").Value & "" & "</AmtUnutilized>")
					sw.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
					sw.WriteLine("</UnutilizedCgConst>")
				End If
			Else
				sw.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
			End If
			rec1.Close()
			
			If Val("" & recCapGain.Fields("fig_3385").Value) <> 0 Then
				sw.WriteLine("<AmtDeemedLtcg>" & Val("" & recCapGain.Fields("fig_3385").Value) & "</AmtDeemedLtcg>")
			End If
			' The long-term deemed total is fig_3385 plus ltcg_112. It is written even when both
			' are 0.
			sw.WriteLine("<TotalAmtDeemedLtcg>" & (Val("" & recCapGain.Fields("fig_3385").Value) + ltcg_112) & "</TotalAmtDeemedLtcg>")
			If Val(Mid(GlYear, 1, 4)) >= 2018 Then
				sw.WriteLine("<TotalAmtNotTaxUsDTAALtcg>0</TotalAmtNotTaxUsDTAALtcg>")
			End If
			sw.WriteLine("<TotalAmtTaxUsDTAALtcg>" & 0 & "</TotalAmtTaxUsDTAALtcg>")
		End If
		
		' fig_3385 is added to the 20 percent total for every year.
		LTCG_CurrYr_20Per = LTCG_CurrYr_20Per + Val("" & recCapGain.Fields("fig_3385").Value)
		
		sw.WriteLine("<TotalLTCG>" & Val("" & recCapGain.Fields("fig_3390").Value) & "</TotalLTCG>")
		sw.WriteLine("</LongTermCapGain>")
		
		' The head total and the two section totals are copied from ret_cgain as stored. They are
		' not recomputed from the figures written above.
		sw.WriteLine("<IncChargeableHeadCapGain>" & Val("" & recCapGain.Fields("fig_3400").Value) & "</IncChargeableHeadCapGain>")
		recCapGain.Close()
		
		' sum1 adds up num1 of every Cap2014_4 row written, giving TotDeductClaim. It is 0 when
		' there are no rows.
		Dim sum1 As Double
		sum1 = 0
		sw.WriteLine("<" & "DeducClaimInfo" & ">")
		' Before 2018, each Cap2014_4 row becomes a generic DeducClaimDtls, with any section code
		' from txt1 written in upper case.
		If Val(Mid(GlYear, 1, 4)) < 2018 Then
			recCapGain.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
			If recCapGain.RecordCount > 0 Then
				recCapGain.MoveFirst()
				
				While Not recCapGain.EOF
					sw.WriteLine("<" & "DeducClaimDtls" & ">")
					sw.WriteLine("<" & "DeductedSecCode" & ">" & UCase("" & recCapGain.Fields("txt1").Value & "") & "</" & "DeductedSecCode" & ">")
					sw.WriteLine("<AmtDeducted>" & Val("" & recCapGain.Fields("num1").Value) & "</AmtDeducted>")
					sw.WriteLine("<CostofAsset>" & Val("" & recCapGain.Fields("num2").Value) & "</CostofAsset>")
					sw.WriteLine("<DateofAcquist>" & JalriviaDate("" & recCapGain.Fields("txt2").Value & "") & "</DateofAcquist>")
					sw.WriteLine("<AmtDeposited>" & Val("" & recCapGain.Fields("num3").Value) & "</AmtDeposited>")
					sw.WriteLine("</" & "DeducClaimDtls" & ">")
					sum1 = sum1 + Val("" & recCapGain.Fields("num1").Value & "")
					recCapGain.MoveNext()
				End While
			End If
			recCapGain.Close()
		Else
			' From 2018 onward, rows are ordered by txt1 and only an upper-cased code of 54EC is
			' accepted. Any other code shows a message and ends the program, so no TotDeductClaim
			' is written.
			recCapGain.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
			If recCapGain.RecordCount > 0 Then
				recCapGain.MoveFirst()
				
				While Not recCapGain.EOF
					' on deducted type
					Select Case UCase("" & recCapGain.Fields("txt1").Value & "")
						Case "54EC"
							sw.WriteLine("<" & "DeducClaimDtlsUs54EC" & ">")
							' The two date tags use txt4 for the transfer and txt2 for the
							' investment. Both are converted by the same helper used for the
							' pre-2018 acquisition date.
							sw.WriteLine("<DateofTransfer>" & JalriviaDate("" & recCapGain.Fields("txt4").Value & "") & "</DateofTransfer>")
							sw.WriteLine("<AmtInvested>" & Val("" & recCapGain.Fields("num2").Value) & "</AmtInvested>")
							sw.WriteLine("<DateofInvestment>" & JalriviaDate("" & recCapGain.Fields("txt2").Value & "") & "</DateofInvestment>")
							sw.WriteLine("<AmtDeducted>" & Val("" & recCapGain.Fields("num1").Value) & "</AmtDeducted>")
							sw.WriteLine("</DeducClaimDtlsUs54EC>")
						Case Else
							MsgBox("Please contact JALRIVIA for Capital Gain Ded.", MsgBoxStyle.OkOnly)
							End
					End Select
					sum1 = sum1 + Val("" & recCapGain.Fields("num1").Value & "")
					recCapGain.MoveNext()
				End While
			End If
			recCapGain.Close()
		End If
		sw.WriteLine("<" & "TotDeductClaim" & ">" & sum1 & "</" & "TotDeductClaim" & ">")
		sw.WriteLine("</" & "DeducClaimInfo" & ">")
		
		sw.WriteLine("<CurrYrLosses>")
		' Each negative running total becomes a positive loss here: -5000 is written as 5000. A
		' total of zero or more is written as 0.
		sw.WriteLine("<InLossSetOff>")
		sw.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")
		sw.WriteLine("<StclSetoff15Per>" & IIf(STCG_CurrYr_15Per < 0, STCG_CurrYr_15Per * -1, 0) & "</StclSetoff15Per>")
		sw.WriteLine("<StclSetoff30Per>" & IIf(STCG_CurrYr_30Per < 0, STCG_CurrYr_30Per * -1, 0) & "</StclSetoff30Per>")
		sw.WriteLine("<StclSetoffAppRate>" & IIf(STCG_CurrYr_AppRate < 0, STCG_CurrYr_AppRate * -1, 0) & "</StclSetoffAppRate>")
		sw.WriteLine("<LtclSetOff10Per>" & IIf(LTCG_CurrYr_10Per < 0, LTCG_CurrYr_10Per * -1, 0) & "</LtclSetOff10Per>")
		sw.WriteLine("<LtclSetOff20Per>" & IIf(LTCG_CurrYr_20Per < 0, LTCG_CurrYr_20Per * -1, 0) & "</LtclSetOff20Per>")
		sw.WriteLine("</InLossSetOff>")
		' These totals collect the set-off amounts used in the per-rate rows below. They are
		' written as TotLossSetOff and then deducted in LossRemainSetOff.
		Dim TLsstcg_15 As Double
		Dim TLstcg_30 As Double
		Dim TLStcg_AppRate As Double
		Dim TLLtcg_10 As Double
		Dim TLLtcg_20 As Double
		TLsstcg_15 = 0
		TLstcg_30 = 0
		TLStcg_AppRate = 0
		TLLtcg_10 = 0
		TLLtcg_20 = 0
		sw.WriteLine("<InStcg15Per>")
		sw.WriteLine("<TypeOfCapGain>" & "STCG_PER_15" & "</TypeOfCapGain>")
		' Only a positive 15 percent total counts as income. The set-off against it comes from the
		' first BCap2014_1 row.
		sw.WriteLine("<CurrYearIncome>" & IIf(STCG_CurrYr_15Per > 0, STCG_CurrYr_15Per, 0) & "</CurrYearIncome>")
		sw.WriteLine("<StclSetoff30Per>" & 0 & "</StclSetoff30Per>")
		recCapGain.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If recCapGain.RecordCount > 0 Then
			' num3 is written exactly as stored, but is added to the running total through Val.
			sw.WriteLine("<StclSetoffAppRate>" & recCapGain.Fields("num3").Value & "</StclSetoffAppRate>")
			TLStcg_AppRate = TLStcg_AppRate + Val("" & recCapGain.Fields("num3").Value & "")
			' The gain left after set-off is the positive 15 percent total minus num3: 10000 -
			' 4000 = 6000. The same figure is also stored in CFIG1.
			sw.WriteLine("<CurrYrCapGain>" & (IIf(STCG_CurrYr_15Per > 0, STCG_CurrYr_15Per, 0) - Val(recCapGain.Fields("num3").Value)) & "</CurrYrCapGain>")
			CFIG1 = IIf(STCG_CurrYr_15Per > 0, STCG_CurrYr_15Per, 0) - Val(recCapGain.Fields("num3").Value)
		Else
			sw.WriteLine("<StclSetoffAppRate>" & 0 & "</StclSetoffAppRate>")
			sw.WriteLine("<CurrYrCapGain>" & 0 & "</CurrYrCapGain>")
		End If
		recCapGain.Close()
		sw.WriteLine("</InStcg15Per>")
		sw.WriteLine("<InStcg30Per>")
		sw.WriteLine("<TypeOfCapGain>" & "STCG_PER_30" & "</TypeOfCapGain>")
		sw.WriteLine("<CurrYearIncome>" & IIf(STCG_CurrYr_30Per > 0, STCG_CurrYr_30Per, 0) & "</CurrYearIncome>")
		sw.WriteLine("<StclSetoff15Per>" & 0 & "</StclSetoff15Per>")
		sw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
		' With no set-off source for the 30 percent row, income and remaining gain are the same
		' positive total, which is also stored in CFIG2.
		sw.WriteLine("<CurrYrCapGain>" & IIf(STCG_CurrYr_30Per > 0, STCG_CurrYr_30Per, 0) & "</CurrYrCapGain>")
		CFIG2 = IIf(STCG_CurrYr_30Per > 0, STCG_CurrYr_30Per, 0)
		sw.WriteLine("</InStcg30Per>")
		sw.WriteLine("<InStcgAppRate>")
		sw.WriteLine("<TypeOfCapGain>" & "STCG_PER_APP_RATE" & "</TypeOfCapGain>")
		' When a cgain_e row exists, its precomputed num4 columns are written directly and CFIG3
		' takes num4_7. Otherwise the positive applicable-rate total is written as income, with
		' zero set-offs and a zero remaining gain.
		recCapGain.Open("select * from cgain_e where code = '" & codeSql & "' and type = 'CGAIN_E'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If recCapGain.RecordCount > 0 Then
			sw.WriteLine("<CurrYearIncome>" & recCapGain.Fields("num4_1").Value & "</CurrYearIncome>")
			sw.WriteLine("<StclSetoff15Per>" & recCapGain.Fields("num4_2").Value & "</StclSetoff15Per>")
			sw.WriteLine("<StclSetoff30Per>" & recCapGain.Fields("num4_3").Value & "</StclSetoff30Per>")
			sw.WriteLine("<CurrYrCapGain>" & recCapGain.Fields("num4_7").Value & "</CurrYrCapGain>")
			CFIG3 = CDbl(recCapGain.Fields("num4_7").Value)
			TLsstcg_15 = TLsstcg_15 + Val("" & recCapGain.Fields("num4_2").Value & "")
			TLstcg_30 = TLstcg_30 + Val("" & recCapGain.Fields("num4_3").Value & "")
		Else
			sw.WriteLine("<CurrYearIncome>" & IIf(STCG_CurrYr_AppRate > 0, STCG_CurrYr_AppRate, 0) & "</CurrYearIncome>")
			sw.WriteLine("<StclSetoff15Per>" & 0 & "</StclSetoff15Per>")
			sw.WriteLine("<StclSetoff30Per>" & 0 & "</StclSetoff30Per>")
			sw.WriteLine("<CurrYrCapGain>" & 0 & "</CurrYrCapGain>")
		End If
		recCapGain.Close()
		sw.WriteLine("</InStcgAppRate>")
		sw.WriteLine("<InLtcg10Per>")
		sw.WriteLine("<TypeOfCapGain>" & "LTCG_PER_10" & "</TypeOfCapGain>")
		sw.WriteLine("<CurrYearIncome>" & IIf(LTCG_CurrYr_10Per > 0, LTCG_CurrYr_10Per, 0) & "</CurrYearIncome>")
		' A BCap2014_4 row supplies four set-offs against the 10 percent gain, all subtracted from
		' it. For example, 50000 - 10000 - 0 - 5000 - 2000 = 33000, which is also stored in CFIG4.
		recCapGain.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_4'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If recCapGain.RecordCount > 0 Then
			sw.WriteLine("<StclSetoff15Per>" & recCapGain.Fields("num1").Value & "</StclSetoff15Per>")
			sw.WriteLine("<StclSetoff30Per>" & recCapGain.Fields("num2").Value & "</StclSetoff30Per>")
			sw.WriteLine("<StclSetoffAppRate>" & recCapGain.Fields("num3").Value & "</StclSetoffAppRate>")
			sw.WriteLine("<LtclSetOff20Per>" & recCapGain.Fields("num5").Value & "</LtclSetOff20Per>")
			
			TLsstcg_15 = TLsstcg_15 + Val("" & recCapGain.Fields("num1").Value & "")
			TLstcg_30 = TLstcg_30 + Val("" & recCapGain.Fields("num2").Value & "")
			TLStcg_AppRate = TLStcg_AppRate + Val("" & recCapGain.Fields("num3").Value & "")
			TLLtcg_20 = TLLtcg_20 + Val("" & recCapGain.Fields("num5").Value & "")
			
			sw.WriteLine("<CurrYrCapGain>" & (IIf(LTCG_CurrYr_10Per > 0, LTCG_CurrYr_10Per, 0) - Val("" & recCapGain.Fields("num1").Value) - Val("" & recCapGain.Fields("num2").Value) - Val("" & recCapGain.Fields("num3").Value) - Val("" & recCapGain.Fields("num5").Value)) & "</CurrYrCapGain>")
			CFIG4 = (IIf(LTCG_CurrYr_10Per > 0, LTCG_CurrYr_10Per, 0) - Val("" & recCapGain.Fields("num1").Value) - Val("" & recCapGain.Fields("num2").Value) - Val("" & recCapGain.Fields("num3").Value) - Val("" & recCapGain.Fields("num5").Value))
		Else
			sw.WriteLine("<StclSetoff15Per>" & 0 & "</StclSetoff15Per>")
			sw.WriteLine("<StclSetoff30Per>" & 0 & "</StclSetoff30Per>")
			sw.WriteLine("<StclSetoffAppRate>" & 0 & "</StclSetoffAppRate>")
			sw.WriteLine("<LtclSetOff20Per>" & 0 & "</LtclSetOff20Per>")
			sw.WriteLine("<CurrYrCapGain>" & 0 & "</CurrYrCapGain>")
		End If
		recCapGain.Close()
		sw.WriteLine("</InLtcg10Per>")
		sw.WriteLine("<InLtcg20Per>")
		sw.WriteLine("<TypeOfCapGain>" & "LTCG_PER_20" & "</TypeOfCapGain>")
		' A cgain_e row supplies the Num6 columns for the 20 percent row, and CFIG5 takes Num6_7.
		' Without one, the positive 20 percent total is written as both income and remaining gain.
		recCapGain.Open("select * from cgain_e where code = '" & codeSql & "' and type = 'CGAIN_E'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If recCapGain.RecordCount > 0 Then
			sw.WriteLine("<CurrYearIncome>" & recCapGain.Fields("Num6_1").Value & "</CurrYearIncome>")
			sw.WriteLine("<StclSetoff15Per>" & recCapGain.Fields("Num6_2").Value & "</StclSetoff15Per>")
			sw.WriteLine("<StclSetoff30Per>" & recCapGain.Fields("Num6_3").Value & "</StclSetoff30Per>")
			sw.WriteLine("<StclSetoffAppRate>" & recCapGain.Fields("Num6_4").Value & "</StclSetoffAppRate>")
			sw.WriteLine("<LtclSetOff10Per>" & recCapGain.Fields("Num6_5").Value & "</LtclSetOff10Per>")
			sw.WriteLine("<CurrYrCapGain>" & recCapGain.Fields("Num6_7").Value & "</CurrYrCapGain>")
			CFIG5 = CDbl(recCapGain.Fields("Num6_7").Value)
			TLsstcg_15 = TLsstcg_15 + Val("" & recCapGain.Fields("num6_2").Value & "")
			TLstcg_30 = TLstcg_30 + Val("" & recCapGain.Fields("num6_3").Value & "")
			TLStcg_AppRate = TLStcg_AppRate + Val("" & recCapGain.Fields("num6_4").Value & "")
			TLLtcg_10 = TLLtcg_10 + Val("" & recCapGain.Fields("num6_5").Value & "")
		Else
			sw.WriteLine("<CurrYearIncome>" & IIf(LTCG_CurrYr_20Per > 0, LTCG_CurrYr_20Per, 0) & "</CurrYearIncome>")
			sw.WriteLine("<StclSetoff15Per>" & 0 & "</StclSetoff15Per>")
			sw.WriteLine("<StclSetoff30Per>" & 0 & "</StclSetoff30Per>")
			sw.WriteLine("<StclSetoffAppRate>" & 0 & "</StclSetoffAppRate>")
			sw.WriteLine("<LtclSetOff10Per>" & 0 & "</LtclSetOff10Per>")
			sw.WriteLine("<CurrYrCapGain>" & IIf(LTCG_CurrYr_20Per > 0, LTCG_CurrYr_20Per, 0) & "</CurrYrCapGain>")
		End If
		recCapGain.Close()
		sw.WriteLine("</InLtcg20Per>")
		' The totals here are the sums of the set-offs taken in the per-rate rows above, not
		' values read from a table.
		sw.WriteLine("<TotLossSetOff>")
		sw.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")
		sw.WriteLine("<StclSetoff15Per>" & TLsstcg_15 & "</StclSetoff15Per>")
		sw.WriteLine("<StclSetoff30Per>" & TLstcg_30 & "</StclSetoff30Per>")
		sw.WriteLine("<StclSetoffAppRate>" & TLStcg_AppRate & "</StclSetoffAppRate>")
		sw.WriteLine("<LtclSetOff10Per>" & TLLtcg_10 & "</LtclSetOff10Per>")
		sw.WriteLine("<LtclSetOff20Per>" & TLLtcg_20 & "</LtclSetOff20Per>")
		sw.WriteLine("</TotLossSetOff>")
		' The remaining loss is the loss minus what was set off. An applicable-rate total of -8000
		' with 3000 set off leaves 5000; a total of zero or more gives 0.
		sw.WriteLine("<LossRemainSetOff>")
		sw.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")
		sw.WriteLine("<StclSetoff15Per>" & IIf(STCG_CurrYr_15Per < 0, (STCG_CurrYr_15Per * -1) - TLsstcg_15, 0) & "</StclSetoff15Per>")
		sw.WriteLine("<StclSetoff30Per>" & IIf(STCG_CurrYr_30Per < 0, (STCG_CurrYr_30Per * -1) - TLstcg_30, 0) & "</StclSetoff30Per>")
		sw.WriteLine("<StclSetoffAppRate>" & IIf(STCG_CurrYr_AppRate < 0, (STCG_CurrYr_AppRate * -1) - TLStcg_AppRate, 0) & "</StclSetoffAppRate>")
		sw.WriteLine("<LtclSetOff10Per>" & IIf(LTCG_CurrYr_10Per < 0, (LTCG_CurrYr_10Per * -1) - TLLtcg_10, 0) & "</LtclSetOff10Per>")
		sw.WriteLine("<LtclSetOff20Per>" & IIf(LTCG_CurrYr_20Per < 0, (LTCG_CurrYr_20Per * -1) - TLLtcg_20, 0) & "</LtclSetOff20Per>")
		sw.WriteLine("</LossRemainSetOff>")
		sw.WriteLine("</CurrYrLosses>")
		
		
		' The quarterly accrual ranges come from the first ret_cgain row. In each filled category
		' the first range is written only when Val gives a positive value, otherwise 0. The later
		' ranges use ToString as stored, so a DBNull leaves the tag empty.
		recCapGain.Open("select * from ret_cgain where code = '" & codeSql & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		sw.WriteLine("<" & "AccruOrRecOfCG" & ">")
		sw.WriteLine("<" & "ShortTermUnder15Per" & ">")
		sw.WriteLine("<" & "DateRange" & ">")
		sw.WriteLine("<" & "Upto15Of6" & ">" & IIf(Val(recCapGain.Fields("Fig_s1_5").Value.ToString & "") > 0, recCapGain.Fields("Fig_s1_5").Value.ToString, 0) & "</" & "Upto15Of6" & "> ")
		sw.WriteLine("<" & "Up16Of6To15Of9" & ">" & recCapGain.Fields("Fig_s1_1").Value.ToString & "</" & "Up16Of6To15Of9" & "> ")
		sw.WriteLine("<" & "Up16Of9To15Of12" & ">" & recCapGain.Fields("Fig_s1_2").Value.ToString & "</" & "Up16Of9To15Of12" & "> ")
		sw.WriteLine("<" & "Up16Of12To15Of3" & ">" & recCapGain.Fields("Fig_s1_3").Value.ToString & "</" & "Up16Of12To15Of3" & "> ")
		sw.WriteLine("<" & "Up16Of3To31Of3" & ">" & recCapGain.Fields("Fig_s1_4").Value.ToString & "</" & "Up16Of3To31Of3" & "> ")
		sw.WriteLine("</" & "DateRange" & ">")
		sw.WriteLine("</" & "ShortTermUnder15Per" & ">")
		sw.WriteLine(" <" & "ShortTermUnder30Per" & ">")
		sw.WriteLine(" <" & "DateRange" & ">")
		' The 30 percent short-term accruals are written as zeros for every range.
		sw.WriteLine("<" & "Upto15Of6" & ">" & 0 & "</" & "Upto15Of6" & "> ")
		sw.WriteLine("<" & "Up16Of6To15Of9" & ">" & 0 & "</" & "Up16Of6To15Of9" & ">")
		sw.WriteLine("<" & "Up16Of9To15Of12" & ">" & 0 & "</" & "Up16Of9To15Of12" & "> ")
		sw.WriteLine("<" & "Up16Of12To15Of3" & ">" & 0 & "</" & "Up16Of12To15Of3" & "> ")
		sw.WriteLine("<" & "Up16Of3To31Of3" & ">" & 0 & "</" & "Up16Of3To31Of3" & "> ")
		sw.WriteLine("</" & "DateRange" & ">")
		sw.WriteLine("</" & "ShortTermUnder30Per" & ">")
		sw.WriteLine(" <" & "ShortTermUnderAppRate" & ">")
		sw.WriteLine(" <" & "DateRange" & ">")
		sw.WriteLine("<" & "Upto15Of6" & ">" & IIf(Val(recCapGain.Fields("Fig_s1_c").Value.ToString & "") > 0, recCapGain.Fields("Fig_s1_c").Value.ToString, 0) & "</" & "Upto15Of6" & "> ")
		sw.WriteLine("<" & "Up16Of6To15Of9" & ">" & recCapGain.Fields("Fig_s1").Value.ToString & "</" & "Up16Of6To15Of9" & "> ")
		sw.WriteLine("<" & "Up16Of9To15Of12" & ">" & recCapGain.Fields("Fig_s2").Value.ToString & "</" & "Up16Of9To15Of12" & "> ")
		sw.WriteLine("<" & "Up16Of12To15Of3" & ">" & recCapGain.Fields("Fig_s3").Value.ToString & "</" & "Up16Of12To15Of3" & "> ")
		sw.WriteLine("<" & "Up16Of3To31Of3" & ">" & recCapGain.Fields("Fig_s4").Value.ToString & " </" & "Up16Of3To31Of3" & "> ")
		sw.WriteLine("</" & "DateRange" & ">")
		sw.WriteLine("</" & "ShortTermUnderAppRate" & ">")
		sw.WriteLine(" <" & "LongTermUnder10Per" & ">")
		sw.WriteLine(" <" & "DateRange" & ">")
		sw.WriteLine("<" & "Upto15Of6" & ">" & IIf(Val(recCapGain.Fields("Fig_l1_5").Value.ToString & "") > 0, recCapGain.Fields("Fig_l1_5").Value.ToString, 0) & "</" & "Upto15Of6" & "> ")
		sw.WriteLine("<" & "Up16Of6To15Of9" & ">" & recCapGain.Fields("Fig_l1_1").Value.ToString & "</" & "Up16Of6To15Of9" & "> ")
		sw.WriteLine("<" & "Up16Of9To15Of12" & ">" & recCapGain.Fields("Fig_l1_2").Value.ToString & "</" & "Up16Of9To15Of12" & "> ")
		sw.WriteLine("<" & "Up16Of12To15Of3" & ">" & recCapGain.Fields("Fig_l1_3").Value.ToString & "</" & "Up16Of12To15Of3" & "> ")
		sw.WriteLine("<" & "Up16Of3To31Of3" & ">" & recCapGain.Fields("Fig_l1_4").Value.ToString & "</" & "Up16Of3To31Of3" & "> ")
		sw.WriteLine("</" & "DateRange" & ">")
		sw.WriteLine("</" & "LongTermUnder10Per" & ">")
		sw.WriteLine(" <" & "LongTermUnder20Per" & ">")
		sw.WriteLine(" <" & "DateRange" & ">")
		sw.WriteLine("<" & "Upto15Of6" & ">" & IIf(Val(recCapGain.Fields("Fig_l1_c").Value.ToString & "") > 0, recCapGain.Fields("Fig_l1_c").Value.ToString, 0) & "</" & "Upto15Of6" & "> ")
		sw.WriteLine("<" & "Up16Of6To15Of9" & ">" & recCapGain.Fields("Fig_l1").Value.ToString & "</" & "Up16Of6To15Of9" & "> ")
		sw.WriteLine("<" & "Up16Of9To15Of12" & ">" & recCapGain.Fields("Fig_l2").Value.ToString & "</" & "Up16Of9To15Of12" & "> ")
		sw.WriteLine("<" & "Up16Of12To15Of3" & ">" & recCapGain.Fields("Fig_l3").Value.ToString & "</" & "Up16Of12To15Of3" & "> ")
		sw.WriteLine("<" & "Up16Of3To31Of3" & ">" & recCapGain.Fields("Fig_l4").Value.ToString & "</" & "Up16Of3To31Of3" & "> ")
		sw.WriteLine("</" & "DateRange" & ">")
		sw.WriteLine("</" & "LongTermUnder20Per" & ">")
		sw.WriteLine("</" & "AccruOrRecOfCG" & ">")
		sw.WriteLine("</" & "ScheduleCG" & ">")
		Finally
			' Closing the writer flushes the XML and also closes the FileStream under it. This
			' happens when the Try body finishes and when a query or field read throws.
			sw.Close()
		End Try
	End Sub
End Class
