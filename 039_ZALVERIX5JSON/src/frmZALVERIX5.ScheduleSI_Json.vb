' Builds the ScheduleSI part of a JSON return: a "SplCodeRateTax" array of objects holding
' SecCode, SplRatePercent, SplRateInc and SplRateIncTax, then two totals, with every fragment
' passed to WriteJSON in order. SchSIJSON first reads client amounts from efile rows of types
' DIV17, PF111 and APTIINC. It then reads the ret_misc row, whose four slots (sec_n, rate_n,
' amtin_n, amttax_n) hold income and tax by section. A chain of stages, driven by GoTo and the
' CmbPart8ehead counter, writes for each fixed section either a matching slot's figures or a zero
' row, and several rows depend on the first four characters of mdMain.GlYear. APTIINC amounts are
' taken out of matching slots into separate PTI_ rows, and the mdMain GLVDAP/GLVDAC figures are
' added as rows and into the totals.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class frmZALVERIX5
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Needs mdMain.con open and mdMain.Glcode and mdMain.GlYear set. Output starts with a bare
	''' property name and ends with "},", so the caller must already be inside a JSON object and
	''' must write another property after it.
	''' </summary>
	Sub SchSIJSON()
		
		
		' Stays 0 unless the ret_misc path runs with a year of 2020 or later. It then becomes the
		' income part of TotSplRateInc.
		Dim DTAAINC As Double
		' Tax total from the ret_misc slots plus stccb and ltccg10p112. It stays 0 when the
		' ret_misc path is not taken.
		Dim AmtTot As Double
		' Set once the stage chain has written the DTAASTCG and DTAALTCG rows. The 2021+ block
		' after the array checks it so those rows are not written twice.
		Dim lblnDTAA As Boolean
		' Unset until the first array element is written, then ",". Each later element is prefixed
		' with it so that elements are separated by commas.
		Dim lcomma As String
		Dim clsZalverix5 As New clsMain
		Dim RSEF As ADODB.Recordset
		RSEF = New ADODB.Recordset
		' A client-side cursor makes RecordCount report the actual row count, which the "> 0"
		' tests below rely on.
		RSEF.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		
		Dim rs As ADODB.Recordset
		rs = New ADODB.Recordset
		rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		
		' Never read again after being cleared below.
		Dim DTAAOSC1 As String
		Dim DTAAOSC2 As String
		' DIV17 txt1 and txt2 feed the 5BBDA row's income and tax, and also DTAAINC and AmtTot.
		Dim stcca As Double
		Dim stccb As Double
		' PF111 num1 and num2 are added into the income and tax totals, and into the test for
		' taking the ret_misc path.
		Dim ltccg30p As Double
		Dim ltccg10p112 As Double
		
		DTAAOSC1 = ""
		DTAAOSC2 = ""
		stcca = 0
		stccb = 0
		
		' One command serves every query in this method. Its single "code" parameter is bound
		' once, so each CommandText must contain exactly one "?".
		Dim cmdCode As New ADODB.Command
		cmdCode.ActiveConnection = mdMain.con
		cmdCode.Parameters.Append(cmdCode.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(mdMain.Glcode)))
		
		cmdCode.CommandText = "select * from efile where code = ? and  type  = 'DIV17'"
		RSEF.Open(cmdCode, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
		If RSEF.RecordCount > 0 Then
			RSEF.MoveFirst()
			' Val of text with no leading number gives 0, so a blank or missing field counts as 0.
			stcca = Val(RSEF.Fields("txt1").Value & "")
			stccb = Val(RSEF.Fields("txt2").Value & "")
		End If
		RSEF.Close()
		
		ltccg30p = 0
		ltccg10p112 = 0
		cmdCode.CommandText = "select * from efile where code = ? and  type  = 'PF111'"
		RSEF.Open(cmdCode, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
		If RSEF.RecordCount > 0 Then
			RSEF.MoveFirst()
			ltccg30p = Val(RSEF.Fields("num1").Value & "")
			ltccg10p112 = Val(RSEF.Fields("num2").Value & "")
		End If
		RSEF.Close()
		' From APTIINC: num2, num4 and num5 are amounts taken out of matching ret_misc slots and
		' written as PTI_ rows. num1 and num3 are read but not written anywhere.
		Dim stcg111a As Double
		Dim stcg111atax As Double
		Dim stcgotherrate As Double
		Dim stcgotherratetax As Double
		Dim ltcg As Double
		' Holds a negative tax left over from a 2A slot. It is added to the PTI_LTCG10P112A tax
		' near the end.
		Dim ltcg112ashort As Double
		
		stcg111a = 0
		stcg111atax = 0
		stcgotherrate = 0
		stcgotherratetax = 0
		ltcg = 0
		ltcg112ashort = 0
		cmdCode.CommandText = "select * from efile where code = ? and type = 'APTIINC'"
		RSEF.Open(cmdCode, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
		If RSEF.RecordCount > 0 Then
			RSEF.MoveFirst()
			stcg111a = Val(RSEF.Fields("num1").Value & "")
			stcg111atax = Val(RSEF.Fields("num2").Value & "")
			stcgotherrate = Val(RSEF.Fields("num3").Value & "")
			stcgotherratetax = Val(RSEF.Fields("num4").Value & "")
			ltcg = Val(RSEF.Fields("num5").Value & "")
		End If
		RSEF.Close()
		
		' Opens the ScheduleSI object. The matching close is the "}," written at the end of the
		' method.
		WriteJSON("""ScheduleSI"":")
		WriteJSON("{")
		'8E of ZALVERIX5
		cmdCode.CommandText = "select * from ret_misc where code = ?"
		' Only the first ret_misc row for the code is read. Its four slots are what the stages
		' below search.
		RSEF.Open(cmdCode, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
		WriteJSON("""SplCodeRateTax"":")
		WriteJSON("[")
		If RSEF.RecordCount > 0 Then
			RSEF.MoveFirst()
			' And binds tighter than Or here. The path runs if the tax total is nonzero, or if the
			' year is 2019 or later and the income total is positive. Example: all taxes 0,
			' amtin_1 = 5000, year 2019 → taken. The same figures in 2018 → not taken, so the zero
			' defaults are written instead.
			If Val(RSEF.Fields("amttax_1").Value & "") + Val(RSEF.Fields("amttax_2").Value & "") + Val(RSEF.Fields("amttax_3").Value & "") + Val(RSEF.Fields("amttax_4").Value & "") + stccb + ltccg10p112 <> 0 Or Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 And Val(RSEF.Fields("amtin_1").Value & "") + Val(RSEF.Fields("amtin_2").Value & "") + Val(RSEF.Fields("amtin_3").Value & "") + Val(RSEF.Fields("amtin_4").Value & "") + ltccg30p > 0 Then
				
				If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
					' The income total also counts stcca and ltccg30p, but only from 2020. Before
					' that DTAAINC stays 0.
					DTAAINC = Val(RSEF.Fields("amtin_1").Value & "") + Val(RSEF.Fields("amtin_2").Value & "") + Val(RSEF.Fields("amtin_3").Value & "") + Val(RSEF.Fields("amtin_4").Value & "") + stcca + ltccg30p
				End If
				AmtTot = Val(RSEF.Fields("amttax_1").Value & "") + Val(RSEF.Fields("amttax_2").Value & "") + Val(RSEF.Fields("amttax_3").Value & "") + Val(RSEF.Fields("amttax_4").Value & "") + stccb + ltccg10p112
				'Phase III point 4
				'Return of Income
				'Phase IV page 8
				If Val(Mid(mdMain.GlYear, 1, 4)) < 2021 Then
					' Section "1" is written as a zero row only before 2021. It is also the first
					' element, so lcomma becomes "," here.
					WriteJSON("{")
					WriteJSON("""SecCode"":""1"",")
					WriteJSON("""SplRatePercent"":1,")
					WriteJSON("""SplRateInc"":0,")
					WriteJSON("""SplRateIncTax"":0")
					WriteJSON("}")
					lcomma = ","
				End If
				
				Dim CmbPart8ehead As Double
				' Each stage sets the counter to the next value before testing the slots. If a
				' slot is written, the Select at NextPt8ERowDone uses the counter to jump to the
				' following stage label. Example: a 112 slot at rate 20 leaves the counter at 3,
				' so after writing it, Case 3 resumes at Pt8EStage2.
				CmbPart8ehead = 1
Pt8EStage0: 
				CmbPart8ehead = 2
				If rs Is Nothing Then
				End If
				' Slots are tested in order sec_1 to sec_4 and only the first match is written. A
				' matching slot replaces the zero 1A row that follows.
				If RSEF.Fields("sec_1").Value & "" = "111A" Then
					GoTo NextP8ERow
				ElseIf RSEF.Fields("sec_2").Value & "" = "111A" Then 
					GoTo NextP8ERow1
				ElseIf RSEF.Fields("sec_3").Value & "" = "111A" Then 
					GoTo NextP8ERow2
				ElseIf RSEF.Fields("sec_4").Value & "" = "111A" Then 
					GoTo NextP8ERow3
				End If
				
				'Row 12
				WriteJSON(lcomma & "{")
				WriteJSON("""SecCode"":""1A"",")
				WriteJSON("""SplRatePercent"":15,")
				WriteJSON("""SplRateInc"":0,")
				WriteJSON("""SplRateIncTax"":0")
				WriteJSON("}")
				lcomma = ","
Pt8EStage1: 
				CmbPart8ehead = 3
				' Section 112 is split by rate: rate 20 stands for row "21" here, and rate 10 for
				' row "22" in the next stage.
				If (RSEF.Fields("sec_1").Value & "" = "112" And Val(RSEF.Fields("rate_1").Value & "") = 20) Then
					GoTo NextP8ERow
				ElseIf (RSEF.Fields("sec_2").Value & "" = "112" And Val(RSEF.Fields("rate_2").Value & "") = 20) Then 
					GoTo NextP8ERow1
				ElseIf (RSEF.Fields("sec_3").Value & "" = "112" And Val(RSEF.Fields("rate_3").Value & "") = 20) Then 
					GoTo NextP8ERow2
				ElseIf (RSEF.Fields("sec_4").Value & "" = "112" And Val(RSEF.Fields("rate_4").Value & "") = 20) Then 
					GoTo NextP8ERow3
				End If
				'Row 13
				WriteJSON(lcomma & "{")
				WriteJSON("""SecCode"":""21"",")
				WriteJSON("""SplRatePercent"":20,")
				WriteJSON("""SplRateInc"":0,")
				WriteJSON("""SplRateIncTax"":0")
				WriteJSON("}")
				lcomma = ","
Pt8EStage2: 
				CmbPart8ehead = 4
				If (RSEF.Fields("sec_1").Value & "" = "112" And Val(RSEF.Fields("rate_1").Value & "") = 10) Then
					GoTo NextP8ERow
				ElseIf (RSEF.Fields("sec_2").Value & "" = "112" And Val(RSEF.Fields("rate_2").Value & "") = 10) Then 
					GoTo NextP8ERow1
				ElseIf (RSEF.Fields("sec_3").Value & "" = "112" And Val(RSEF.Fields("rate_3").Value & "") = 10) Then 
					GoTo NextP8ERow2
				ElseIf (RSEF.Fields("sec_4").Value & "" = "112" And Val(RSEF.Fields("rate_4").Value & "") = 10) Then 
					GoTo NextP8ERow3
				End If
				'Row 14
				WriteJSON(lcomma & "{")
				WriteJSON("""SecCode"":""22"",")
				WriteJSON("""SplRatePercent"":10,")
				WriteJSON("""SplRateInc"":0,")
				WriteJSON("""SplRateIncTax"":0")
				WriteJSON("}")
				lcomma = ","
Pt8EStage3: 
				' 21ciii is never taken from a slot. From 2014 it is always written as a zero row.
				If Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then
					WriteJSON(lcomma & "{")
					WriteJSON("""SecCode"":""21ciii"",")
					WriteJSON("""SplRatePercent"":10,")
					WriteJSON("""SplRateInc"":0,")
					WriteJSON("""SplRateIncTax"":0")
					WriteJSON("}")
					lcomma = ","
				End If
				CmbPart8ehead = 4.5
				' Before 2019 no slot is searched for 112A and no 2A row is written here. The
				' counter still moves to 4.5 so that a later dispatch lands on Pt8EStage4.
				If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
					If (RSEF.Fields("sec_1").Value & "" = "112A" And Val(RSEF.Fields("rate_1").Value & "") = 10) Then
						GoTo NextP8ERow
					ElseIf (RSEF.Fields("sec_2").Value & "" = "112A" And Val(RSEF.Fields("rate_2").Value & "") = 10) Then 
						GoTo NextP8ERow1
					ElseIf (RSEF.Fields("sec_3").Value & "" = "112A" And Val(RSEF.Fields("rate_3").Value & "") = 10) Then 
						GoTo NextP8ERow2
					ElseIf (RSEF.Fields("sec_4").Value & "" = "112A" And Val(RSEF.Fields("rate_4").Value & "") = 10) Then 
						GoTo NextP8ERow3
					End If
					'Row 15
					WriteJSON(lcomma & "{")
					WriteJSON("""SecCode"":""2A"",")
					WriteJSON("""SplRatePercent"":10,")
					WriteJSON("""SplRateInc"":0,")
					WriteJSON("""SplRateIncTax"":0")
					WriteJSON("}")
					lcomma = ","
				End If
Pt8EStage4: 
				CmbPart8ehead = 5
				' A 115BB slot at rate 30 replaces the zero 5BB row. After writing it, dispatch
				' goes to Pt8EStage5.
				If (RSEF.Fields("sec_1").Value & "" = "115BB" And Val(RSEF.Fields("rate_1").Value & "") = 30) Then
					GoTo NextP8ERow
				ElseIf (RSEF.Fields("sec_2").Value & "" = "115BB" And Val(RSEF.Fields("rate_2").Value & "") = 30) Then 
					GoTo NextP8ERow1
				ElseIf (RSEF.Fields("sec_3").Value & "" = "115BB" And Val(RSEF.Fields("rate_3").Value & "") = 30) Then 
					GoTo NextP8ERow2
				ElseIf (RSEF.Fields("sec_4").Value & "" = "115BB" And Val(RSEF.Fields("rate_4").Value & "") = 30) Then 
					GoTo NextP8ERow3
				End If
				WriteJSON(lcomma & "{")
				WriteJSON("""SecCode"":""5BB"",")
				WriteJSON("""SplRatePercent"":30,")
				WriteJSON("""SplRateInc"":0,")
				WriteJSON("""SplRateIncTax"":0")
				WriteJSON("}")
				lcomma = ","
				' These zero rows come right after the 5BB default and are gated by year only.
				If Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then
					WriteJSON(lcomma & "{")
					WriteJSON("""SecCode"":""5ADii"",")
					WriteJSON("""SplRatePercent"":30,")
					WriteJSON("""SplRateInc"":0,")
					WriteJSON("""SplRateIncTax"":0")
					WriteJSON("}")
					lcomma = ","
				End If
				If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
					WriteJSON(lcomma & "{")
					WriteJSON("""SecCode"":""5ADiiiP"",")
					WriteJSON("""SplRatePercent"":10,")
					WriteJSON("""SplRateInc"":0,")
					WriteJSON("""SplRateIncTax"":0")
					WriteJSON("}")
					lcomma = ","
				End If
Pt8EStage5: 
				'Row 18
				If Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 And Val(Mid(mdMain.GlYear, 1, 4)) < 2020 Then
					CmbPart8ehead = 6
					If stcca <> 0 Then
						WriteJSON(lcomma & "{")
						WriteJSON("""SecCode"":""5BBDA"",")
						WriteJSON("""SplRatePercent"":10,")
						WriteJSON("""SplRateInc"":" & stcca & ",")
						WriteJSON("""SplRateIncTax"":" & stccb & "")
						WriteJSON("}")
						lcomma = ","
					Else
						If Val(Mid(mdMain.GlYear, 1, 4)) < 2021 Then
							WriteJSON(lcomma & "{")
							WriteJSON("""SecCode"":""5BBDA"",")
							WriteJSON("""SplRatePercent"":10,")
							WriteJSON("""SplRateInc"":0,")
							WriteJSON("""SplRateIncTax"":0")
							WriteJSON("}")
							lcomma = ","
						End If
					End If
				End If
CmbPart8ehead1: 
				CmbPart8ehead = 7
				' From here on, a stage writes nothing when no slot matches. A row appears only
				' for a slot holding that section.
				If (RSEF.Fields("sec_1").Value & "" = "5BBD" And Val(RSEF.Fields("rate_1").Value & "") = 15) Then
					GoTo NextP8ERow
				ElseIf (RSEF.Fields("sec_2").Value & "" = "5BBD" And Val(RSEF.Fields("rate_2").Value & "") = 15) Then 
					GoTo NextP8ERow1
				ElseIf (RSEF.Fields("sec_3").Value & "" = "5BBD" And Val(RSEF.Fields("rate_3").Value & "") = 15) Then 
					GoTo NextP8ERow2
				ElseIf (RSEF.Fields("sec_4").Value & "" = "5BBD" And Val(RSEF.Fields("rate_4").Value & "") = 15) Then 
					GoTo NextP8ERow3
				End If
				
CmbPart8ehead2: 
				CmbPart8ehead = 8
				If (RSEF.Fields("sec_1").Value & "" = "115BBE" And Val(RSEF.Fields("rate_1").Value & "") = 30) Then
					GoTo NextP8ERow
				ElseIf (RSEF.Fields("sec_2").Value & "" = "115BBE" And Val(RSEF.Fields("rate_2").Value & "") = 30) Then 
					GoTo NextP8ERow1
				ElseIf (RSEF.Fields("sec_3").Value & "" = "115BBE" And Val(RSEF.Fields("rate_3").Value & "") = 30) Then 
					GoTo NextP8ERow2
				ElseIf (RSEF.Fields("sec_4").Value & "" = "115BBE" And Val(RSEF.Fields("rate_4").Value & "") = 30) Then 
					GoTo NextP8ERow3
				End If
				'Row 20
CmbPart8ehead3: 
				CmbPart8ehead = 9
				' Sections 4A1, 5A1b2, 7A, 5A1b1 and 5A1a match on the section alone, whatever the
				' rate.
				If (RSEF.Fields("sec_1").Value & "" = "4A1") Then
					GoTo NextP8ERow
				ElseIf (RSEF.Fields("sec_2").Value & "" = "4A1") Then 
					GoTo NextP8ERow1
				ElseIf (RSEF.Fields("sec_3").Value & "" = "4A1") Then 
					GoTo NextP8ERow2
				ElseIf (RSEF.Fields("sec_4").Value & "" = "4A1") Then 
					GoTo NextP8ERow3
				End If
				'Row 22
CmbPart8ehead4: 
				CmbPart8ehead = 10
				If (RSEF.Fields("sec_1").Value & "" = "5A1b2") Then
					GoTo NextP8ERow
				ElseIf (RSEF.Fields("sec_2").Value & "" = "5A1b2") Then 
					GoTo NextP8ERow1
				ElseIf (RSEF.Fields("sec_3").Value & "" = "5A1b2") Then 
					GoTo NextP8ERow2
				ElseIf (RSEF.Fields("sec_4").Value & "" = "5A1b2") Then 
					GoTo NextP8ERow3
				End If
				'Row 23
CmbPart8ehead5: 
				CmbPart8ehead = 11
				If (RSEF.Fields("sec_1").Value & "" = "7A") Then
					GoTo NextP8ERow
				ElseIf (RSEF.Fields("sec_2").Value & "" = "7A") Then 
					GoTo NextP8ERow1
				ElseIf (RSEF.Fields("sec_3").Value & "" = "7A") Then 
					GoTo NextP8ERow2
				ElseIf (RSEF.Fields("sec_4").Value & "" = "7A") Then 
					GoTo NextP8ERow3
				End If
				
CmbPart8ehead6: 
				'Row 24
				CmbPart8ehead = 12
				If (RSEF.Fields("sec_1").Value & "" = "5A1b1") Then
					GoTo NextP8ERow
				ElseIf (RSEF.Fields("sec_2").Value & "" = "5A1b1") Then 
					GoTo NextP8ERow1
				ElseIf (RSEF.Fields("sec_3").Value & "" = "5A1b1") Then 
					GoTo NextP8ERow2
				ElseIf (RSEF.Fields("sec_4").Value & "" = "5A1b1") Then 
					GoTo NextP8ERow3
				End If
				'Row 25
CmbPart8ehead7: 
				CmbPart8ehead = 13
				If (RSEF.Fields("sec_1").Value & "" = "5A1a") Then
					GoTo NextP8ERow
				ElseIf (RSEF.Fields("sec_2").Value & "" = "5A1a") Then 
					GoTo NextP8ERow1
				ElseIf (RSEF.Fields("sec_3").Value & "" = "5A1a") Then 
					GoTo NextP8ERow2
				ElseIf (RSEF.Fields("sec_4").Value & "" = "5A1a") Then 
					GoTo NextP8ERow3
				End If
CmbPart8ehead8: 
				CmbPart8ehead = 14
				' From 2019 the DTAASTCG and DTAALTCG zero rows are always written, and lblnDTAA
				' records this.
				If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
					lblnDTAA = True
					WriteJSON(lcomma & "{")
					WriteJSON("""SecCode"":""DTAASTCG"",")
					WriteJSON("""SplRatePercent"":1,")
					WriteJSON("""SplRateInc"":0,")
					WriteJSON("""SplRateIncTax"":0")
					WriteJSON("}")
					lcomma = ","
					
					WriteJSON(lcomma & "{")
					WriteJSON("""SecCode"":""DTAALTCG"",")
					WriteJSON("""SplRatePercent"":1,")
					WriteJSON("""SplRateInc"":0,")
					WriteJSON("""SplRateIncTax"":0")
					WriteJSON("}")
					lcomma = ","
					
					' A slot holding DTAA or DTAAOS is written in place of the zero DTAAOS row
					' that follows.
					If (RSEF.Fields("sec_1").Value & "" = "DTAA" Or RSEF.Fields("sec_1").Value & "" = "DTAAOS") Then
						GoTo NextP8ERow
					ElseIf (RSEF.Fields("sec_2").Value & "" = "DTAA" Or RSEF.Fields("sec_2").Value & "" = "DTAAOS") Then 
						GoTo NextP8ERow1
					ElseIf (RSEF.Fields("sec_3").Value & "" = "DTAA" Or RSEF.Fields("sec_3").Value & "" = "DTAAOS") Then 
						GoTo NextP8ERow2
					ElseIf (RSEF.Fields("sec_4").Value & "" = "DTAA" Or RSEF.Fields("sec_4").Value & "" = "DTAAOS") Then 
						GoTo NextP8ERow3
					End If
					
					WriteJSON(lcomma & "{")
					WriteJSON("""SecCode"":""DTAAOS"",")
					WriteJSON("""SplRatePercent"":1,")
					WriteJSON("""SplRateInc"":0,")
					WriteJSON("""SplRateIncTax"":0")
					WriteJSON("}")
					lcomma = ","
				End If
CmbPart8ehead9: 
				' From 2020, 5BBDA carries stcca and stccb when stcca is nonzero. With stcca at 0,
				' a zero row is written only for 2020.
				If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
					If (stcca <> 0) Then
						WriteJSON(lcomma & "{")
						WriteJSON("""SecCode"":""5BBDA"",")
						WriteJSON("""SplRatePercent"":10,")
						WriteJSON("""SplRateInc"":" & stcca & ",")
						WriteJSON("""SplRateIncTax"":" & stccb & "")
						WriteJSON("}")
						lcomma = ","
					ElseIf Val(Mid(mdMain.GlYear, 1, 4)) < 2021 Then 
						WriteJSON(lcomma & "{")
						WriteJSON("""SecCode"":""5BBDA"",")
						WriteJSON("""SplRatePercent"":10,")
						WriteJSON("""SplRateInc"":0,")
						WriteJSON("""SplRateIncTax"":0")
						WriteJSON("}")
						lcomma = ","
					End If
				End If
				' The normal end of the chain. It skips the slot writers and jumps past the
				' default block.
				GoTo Pt8EEnd
' Writes slot 1. The three blocks after it repeat the same steps for slots 2, 3 and 4, and each
' ends at NextPt8ERowDone.
NextP8ERow: 
				Dim stcg_secaa As String
				' ChkSecCode turns the stored section and rate into the code that is compared
				' below and written as SecCode.
				stcg_secaa = clsZalverix5.ChkSecCode(RSEF.Fields("sec_1").Value, Val(RSEF.Fields("rate_1").Value & ""))
				
				Dim stcg_raterec As Double
				stcg_raterec = Val(RSEF.Fields("rate_1").Value & "")
				
				Dim stcg_amtinrec As Double
				stcg_amtinrec = Val(RSEF.Fields("amtin_1").Value & "")
				
				Dim stcg_amttaxrec As Double
				stcg_amttaxrec = Val(RSEF.Fields("amttax_1").Value & "")
				
				' Removes the APTIINC amount from the slot so that it is reported only in the
				' PTI_LTCG20P row. Example: ltcg 1234 → 1234 × 20 / 100 = 246.8, which "###0"
				' rounds to 247. Slot tax 5000 becomes 4753 and income 20000 becomes 18766.
				If stcg_secaa = "21" And stcg_raterec = 20 And ltcg > 0 And stcg_amtinrec > 0 Then
					stcg_amttaxrec = Val(stcg_amttaxrec) - Val(Format(ltcg * 20 / 100, "###0"))
					stcg_amtinrec = Val(stcg_amtinrec) - ltcg
				ElseIf stcg_secaa = "1A" And stcg_raterec = 15 And stcg111atax > 0 And stcg_amtinrec > 0 Then 
					stcg_amttaxrec = Val(stcg_amttaxrec) - Val(Format(stcg111atax * 15 / 100, "###0"))
					stcg_amtinrec = Val(stcg_amtinrec) - stcg111atax
				ElseIf stcg_secaa = "2A" And stcg_raterec = 10 And stcgotherratetax > 0 And stcg_amtinrec > 0 Then 
					stcg_amttaxrec = Val(stcg_amttaxrec) - Val(Format(stcgotherratetax * 10 / 100, "###0"))
					stcg_amtinrec = Val(stcg_amtinrec) - stcgotherratetax
					' A negative tax is written as 0 and the shortfall is carried to the PTI_LTCG10P112A
					' row's tax: tax 500 less 10% of 10000 gives 0 here and 1000 - 500 = 500 there.
					If stcg_amttaxrec < 0 Then
						ltcg112ashort = Val(stcg_amttaxrec)
						stcg_amttaxrec = 0
					End If
				End If
				WriteJSON(lcomma & "{")
				' The JSON number fields use the default string form of the Double values.
				WriteJSON("""SecCode"":""" & clsZalverix5.ChkSecCode(RSEF.Fields("sec_1").Value, Val(RSEF.Fields("rate_1").Value & "")) & """,")
				WriteJSON("""SplRatePercent"":" & Val(RSEF.Fields("rate_1").Value & "") & ",")
				WriteJSON("""SplRateInc"":" & stcg_amtinrec & ",")
				WriteJSON("""SplRateIncTax"":" & stcg_amttaxrec & "")
				WriteJSON("}")
				lcomma = ","
				' Skips the other slot writers and goes straight to the dispatch.
				GoTo NextPt8ERowDone
' Same as the slot 1 writer, using the _2 fields.
NextP8ERow1: 
				Dim stcg_secac As String
				stcg_secac = clsZalverix5.ChkSecCode(RSEF.Fields("sec_2").Value, Val(RSEF.Fields("rate_2").Value & ""))
				
				Dim stcg_raterec1 As Double
				stcg_raterec1 = Val(RSEF.Fields("rate_2").Value & "")
				
				Dim stcg_amtinrec1 As Double
				stcg_amtinrec1 = Val(RSEF.Fields("amtin_2").Value & "")
				
				Dim stcg_amttaxrec1 As Double
				stcg_amttaxrec1 = Val(RSEF.Fields("amttax_2").Value & "")
				
				If stcg_secac = "21" And stcg_raterec1 = 20 And ltcg > 0 And stcg_amtinrec1 > 0 Then
					stcg_amttaxrec1 = Val(stcg_amttaxrec1) - Val(Format(ltcg * 20 / 100, "###0"))
					stcg_amtinrec1 = Val(stcg_amtinrec1) - ltcg
				ElseIf stcg_secac = "1A" And stcg_raterec1 = 15 And stcg111atax > 0 And stcg_amtinrec1 > 0 Then 
					stcg_amttaxrec1 = Val(stcg_amttaxrec1) - Val(Format(stcg111atax * 15 / 100, "###0"))
					stcg_amtinrec1 = Val(stcg_amtinrec1) - stcg111atax
				ElseIf stcg_secac = "2A" And stcg_raterec1 = 10 And stcgotherratetax > 0 And stcg_amtinrec1 > 0 Then 
					stcg_amttaxrec1 = Val(stcg_amttaxrec1) - Val(Format(stcgotherratetax * 10 / 100, "###0"))
					stcg_amtinrec1 = Val(stcg_amtinrec1) - stcgotherratetax
					If stcg_amttaxrec1 < 0 Then
						ltcg112ashort = Val(stcg_amttaxrec1)
						stcg_amttaxrec1 = 0
					End If
				End If
				WriteJSON(lcomma & "{")
				WriteJSON("""SecCode"":""" & clsZalverix5.ChkSecCode(RSEF.Fields("sec_2").Value, Val(RSEF.Fields("rate_2").Value & "")) & """,")
				WriteJSON("""SplRatePercent"":" & Val(RSEF.Fields("rate_2").Value & "") & ",")
				WriteJSON("""SplRateInc"":" & stcg_amtinrec1 & ",")
				WriteJSON("""SplRateIncTax"":" & stcg_amttaxrec1 & "")
				WriteJSON("}")
				lcomma = ","
				GoTo NextPt8ERowDone
' Same as the slot 1 writer, using the _3 fields.
NextP8ERow2: 
				Dim stcg_secad As String
				stcg_secad = clsZalverix5.ChkSecCode(RSEF.Fields("sec_3").Value, Val(RSEF.Fields("rate_3").Value & ""))
				
				Dim stcg_raterec2 As Double
				stcg_raterec2 = Val(RSEF.Fields("rate_3").Value & "")
				
				Dim stcg_amtinrec2 As Double
				stcg_amtinrec2 = Val(RSEF.Fields("amtin_3").Value & "")
				
				Dim stcg_amttaxrec2 As Double
				stcg_amttaxrec2 = Val(RSEF.Fields("amttax_3").Value & "")
				
				If stcg_secad = "21" And stcg_raterec2 = 20 And ltcg > 0 And stcg_amtinrec2 > 0 Then
					stcg_amttaxrec2 = Val(stcg_amttaxrec2) - Val(Format(ltcg * 20 / 100, "###0"))
					stcg_amtinrec2 = Val(stcg_amtinrec2) - ltcg
				ElseIf stcg_secad = "1A" And stcg_raterec2 = 15 And stcg111atax > 0 And stcg_amtinrec2 > 0 Then 
					stcg_amttaxrec2 = Val(stcg_amttaxrec2) - Val(Format(stcg111atax * 15 / 100, "###0"))
					stcg_amtinrec2 = Val(stcg_amtinrec2) - stcg111atax
				ElseIf stcg_secad = "2A" And stcg_raterec2 = 10 And stcgotherratetax > 0 And stcg_amtinrec2 > 0 Then 
					stcg_amttaxrec2 = Val(stcg_amttaxrec2) - Val(Format(stcgotherratetax * 10 / 100, "###0"))
					stcg_amtinrec2 = Val(stcg_amtinrec2) - stcgotherratetax
					If stcg_amttaxrec2 < 0 Then
						ltcg112ashort = Val(stcg_amttaxrec2)
						stcg_amttaxrec2 = 0
					End If
				End If
				WriteJSON(lcomma & "{")
				WriteJSON("""SecCode"":""" & clsZalverix5.ChkSecCode(RSEF.Fields("sec_3").Value, Val(RSEF.Fields("rate_3").Value & "")) & """,")
				WriteJSON("""SplRatePercent"":" & Val(RSEF.Fields("rate_3").Value & "") & ",")
				WriteJSON("""SplRateInc"":" & stcg_amtinrec2 & ",")
				WriteJSON("""SplRateIncTax"":" & stcg_amttaxrec2 & "")
				WriteJSON("}")
				lcomma = ","
				GoTo NextPt8ERowDone
' Same as the slot 1 writer, using the _4 fields. It falls through into the dispatch below.
NextP8ERow3: 
				Dim stcg_secae As String
				stcg_secae = clsZalverix5.ChkSecCode(RSEF.Fields("sec_4").Value, Val(RSEF.Fields("rate_4").Value & ""))
				
				Dim stcg_raterec3 As Double
				stcg_raterec3 = Val(RSEF.Fields("rate_4").Value & "")
				
				Dim stcg_amtinrec3 As Double
				stcg_amtinrec3 = Val(RSEF.Fields("amtin_4").Value & "")
				
				Dim stcg_amttaxrec3 As Double
				stcg_amttaxrec3 = Val(RSEF.Fields("amttax_4").Value & "")
				
				If stcg_secae = "21" And stcg_raterec3 = 20 And ltcg > 0 And stcg_amtinrec3 > 0 Then
					stcg_amttaxrec3 = Val(stcg_amttaxrec3) - Val(Format(ltcg * 20 / 100, "###0"))
					stcg_amtinrec3 = Val(stcg_amtinrec3) - ltcg
				ElseIf stcg_secae = "1A" And stcg_raterec3 = 15 And stcg111atax > 0 And stcg_amtinrec3 > 0 Then 
					stcg_amttaxrec3 = Val(stcg_amttaxrec3) - Val(Format(stcg111atax * 15 / 100, "###0"))
					stcg_amtinrec3 = Val(stcg_amtinrec3) - stcg111atax
				ElseIf stcg_secae = "2A" And stcg_raterec3 = 10 And stcgotherratetax > 0 And stcg_amtinrec3 > 0 Then 
					stcg_amttaxrec3 = Val(stcg_amttaxrec3) - Val(Format(stcgotherratetax * 10 / 100, "###0"))
					stcg_amtinrec3 = Val(stcg_amtinrec3) - stcgotherratetax
					If stcg_amttaxrec3 < 0 Then
						ltcg112ashort = Val(stcg_amttaxrec3)
						stcg_amttaxrec3 = 0
					End If
				End If
				
				WriteJSON(lcomma & "{")
				WriteJSON("""SecCode"":""" & clsZalverix5.ChkSecCode(RSEF.Fields("sec_4").Value, Val(RSEF.Fields("rate_4").Value & "")) & """,")
				WriteJSON("""SplRatePercent"":" & Val(RSEF.Fields("rate_4").Value & "") & ",")
				WriteJSON("""SplRateInc"":" & stcg_amtinrec3 & ",")
				WriteJSON("""SplRateIncTax"":" & stcg_amttaxrec3 & "")
				WriteJSON("}")
				lcomma = ","
NextPt8ERowDone: 
				' Resumes the chain at the stage after the one whose match caused the jump. 4.5 is
				' an exact Double, so Case 4.5 matches the value set before the 112A check.
				Select Case CmbPart8ehead
					Case 1
						GoTo Pt8EStage0
					Case 2
						GoTo Pt8EStage1
					Case 3
						GoTo Pt8EStage2
					Case 4
						GoTo Pt8EStage3
					Case 4.5
						GoTo Pt8EStage4
					Case 5
						GoTo Pt8EStage5
					Case 6
						GoTo CmbPart8ehead1
					Case 7
						GoTo CmbPart8ehead2
					Case 8
						GoTo CmbPart8ehead3
					Case 9
						GoTo CmbPart8ehead4
					Case 10
						GoTo CmbPart8ehead5
					Case 11
						GoTo CmbPart8ehead6
					Case 12
						GoTo CmbPart8ehead7
					Case 13
						GoTo CmbPart8ehead8
					Case 14
						GoTo CmbPart8ehead9
				End Select
Pt8EEnd: 
			ElseIf Val(Mid(mdMain.GlYear, 1, 4)) >= 2016 Then 
				GoTo AddDefaultPt8E
			End If
		ElseIf (Val(Mid(mdMain.GlYear, 1, 4)) >= 2016) Then 
' Also reached directly when no ret_misc row exists and the year is 2016 or later. Before 2016,
' nothing from ret_misc is written.
AddDefaultPt8E: 
			' Each default row ends with "}," except the last, so the block writes its own
			' separators and sets lcomma only at the end.
			If Val(Mid(mdMain.GlYear, 1, 4)) < 2021 Then
				WriteJSON(lcomma & "{")
				WriteJSON("""SecCode"":""1"",")
				WriteJSON("""SplRatePercent"":1,")
				WriteJSON("""SplRateInc"":0,")
				WriteJSON("""SplRateIncTax"":0")
				WriteJSON("},")
			End If
			WriteJSON("{")
			WriteJSON("""SecCode"":""1A"",")
			WriteJSON("""SplRatePercent"":15,")
			WriteJSON("""SplRateInc"":0,")
			WriteJSON("""SplRateIncTax"":0")
			WriteJSON("},")
			
			WriteJSON("{")
			WriteJSON("""SecCode"":""21"",")
			WriteJSON("""SplRatePercent"":20,")
			WriteJSON("""SplRateInc"":0,")
			WriteJSON("""SplRateIncTax"":0")
			WriteJSON("},")
			
			WriteJSON("{")
			WriteJSON("""SecCode"":""22"",")
			WriteJSON("""SplRatePercent"":10,")
			WriteJSON("""SplRateInc"":0,")
			WriteJSON("""SplRateIncTax"":0")
			WriteJSON("},")

			WriteJSON("{")
			WriteJSON("""SecCode"":""21ciii"",")
			WriteJSON("""SplRatePercent"":10,")
			WriteJSON("""SplRateInc"":0,")
			WriteJSON("""SplRateIncTax"":0")
			WriteJSON("},")

			WriteJSON("{")
			WriteJSON("""SecCode"":""2A"",")
			WriteJSON("""SplRatePercent"":10,")
			WriteJSON("""SplRateInc"":0,")
			WriteJSON("""SplRateIncTax"":0")
			WriteJSON("},")

			WriteJSON("{")
			WriteJSON("""SecCode"":""5BB"",")
			WriteJSON("""SplRatePercent"":30,")
			WriteJSON("""SplRateInc"":0,")
			WriteJSON("""SplRateIncTax"":0")
			WriteJSON("},")

			WriteJSON("{")
			WriteJSON("""SecCode"":""5ADii"",")
			WriteJSON("""SplRatePercent"":30,")
			WriteJSON("""SplRateInc"":0,")
			WriteJSON("""SplRateIncTax"":0")
			WriteJSON("},")

			WriteJSON("{")
			WriteJSON("""SecCode"":""5ADiiiP"",")
			WriteJSON("""SplRatePercent"":10,")
			WriteJSON("""SplRateInc"":0,")
			WriteJSON("""SplRateIncTax"":0")
			WriteJSON("}")
			lcomma = ","
		End If
		' Closed on every path: the ret_misc recordset was opened whether or not it had a row.
		RSEF.Close()
		RSEF = Nothing
		
		' From 2021 the three DTAA zero rows are added here only if the stage chain did not
		' already write them.
		If Val(Mid(mdMain.GlYear, 1, 4)) >= 2021 And lblnDTAA = False Then
			WriteJSON(lcomma & "{")
			WriteJSON("""SecCode"":""DTAASTCG"",")
			WriteJSON("""SplRatePercent"":1,")
			WriteJSON("""SplRateInc"":0,")
			WriteJSON("""SplRateIncTax"":0")
			WriteJSON("}")
			lcomma = ","
			
			WriteJSON(lcomma & "{")
			WriteJSON("""SecCode"":""DTAALTCG"",")
			WriteJSON("""SplRatePercent"":1,")
			WriteJSON("""SplRateInc"":0,")
			WriteJSON("""SplRateIncTax"":0")
			WriteJSON("}")
			lcomma = ","
			
			WriteJSON(lcomma & "{")
			WriteJSON("""SecCode"":""DTAAOS"",")
			WriteJSON("""SplRatePercent"":1,")
			WriteJSON("""SplRateInc"":0,")
			WriteJSON("""SplRateIncTax"":0")
			WriteJSON("}")
			lcomma = ","

		End If
		
		' Written whenever ltcg is positive, at 20%, rounded the same way as the amount taken from
		' a "21" slot. The two entries therefore add back to the original figures.
		If ltcg > 0 Then
			WriteJSON(lcomma & "{")
			WriteJSON("""SecCode"":""PTI_LTCG20P"",")
			WriteJSON("""SplRatePercent"":20,")
			WriteJSON("""SplRateInc"":" & ltcg & ",")
			WriteJSON("""SplRateIncTax"":" & Format(ltcg * 20 / 100, "###0") & "")
			WriteJSON("}")
			lcomma = ","
		End If
		' Income is stcgotherratetax. The tax is its 10% plus any negative left in ltcg112ashort.
		If stcgotherratetax > 0 Then
			WriteJSON(lcomma & "{")
			WriteJSON("""SecCode"":""PTI_LTCG10P112A"",")
			WriteJSON("""SplRatePercent"":10,")
			WriteJSON("""SplRateInc"":" & stcgotherratetax & ",")
			' ltcg112ashort stays 0 unless a 2A slot above left a negative tax.
			WriteJSON("""SplRateIncTax"":" & CDbl(Format(stcgotherratetax * 10 / 100, "###0")) + ltcg112ashort & "")
			WriteJSON("}")
			lcomma = ","
		End If

		' The 15% PTI row, paired with the deduction made from a 1A slot.
		If stcg111atax > 0 Then
			WriteJSON(lcomma & "{")
			WriteJSON("""SecCode"":""PTI_STCG15P"",")
			WriteJSON("""SplRatePercent"":15,")
			WriteJSON("""SplRateInc"":" & stcg111atax & ",")
			WriteJSON("""SplRateIncTax"":" & Format(stcg111atax * 15 / 100, "###0") & "")
			WriteJSON("}")
			lcomma = ","
		End If
		'Row 18 of Phase IV page 8 start
		If (mdMain.GLVDAPTax > 0 Or mdMain.GLVDACTax > 0) Then
			WriteJSON(lcomma & "{")
			WriteJSON("""SecCode"":""5BBH_BP"",")
			WriteJSON("""SplRatePercent"":30,")
			WriteJSON("""SplRateInc"":" & mdMain.GLVDAP & ",")
			WriteJSON("""SplRateIncTax"":" & Format(mdMain.GLVDAPTax, "###0") & "")
			WriteJSON("}")
			lcomma = ","
			
			WriteJSON(lcomma & "{")
			WriteJSON("""SecCode"":""5BBH"",")
			WriteJSON("""SplRatePercent"":30,")
			WriteJSON("""SplRateInc"":" & mdMain.GLVDAC & ",")
			WriteJSON("""SplRateIncTax"":" & Format(mdMain.GLVDACTax, "###0") & "")
			WriteJSON("}")
			lcomma = ","
		End If
		' Closes the array with a comma because the two total properties follow.
		WriteJSON("],")
		' The totals add the GLVDAP/GLVDAC figures to DTAAINC and AmtTot. They are not sums of the
		' rows written above.
		WriteJSON("""TotSplRateInc"":" & Val(DTAAINC) + mdMain.GLVDAP + mdMain.GLVDAC & ",")
		WriteJSON("""TotSplRateIncTax"":" & Val(AmtTot) + mdMain.GLVDAPTax + mdMain.GLVDACTax & "")
		' The trailing comma leaves the enclosing object open for the caller's next property.
		WriteJSON("},")
		
		RSEF = Nothing
		rs = Nothing
	End Sub
	
End Class
