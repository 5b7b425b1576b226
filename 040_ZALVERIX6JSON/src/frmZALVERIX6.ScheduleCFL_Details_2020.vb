' Reads the carry-forward loss row for the current Glcode from the ret_cfloss table and appends it
' as a ScheduleCFL XML fragment to the file named by ClientPath plus "_Dup". Each of the eight
' year blocks, oldest first, reads the columns whose names end in one suffix (0, 7, 6, 5, 4, 3, 2,
' then 1), and each is written only when at least one of its amounts is nonzero. Six summary
' blocks follow and are always written; they read the tot, SET, 8 and cf columns or write fixed
' zeros. The method relies on the form's ClientPath, Glcode and con members and on its MdaDate
' helper. Because the output file is opened in append mode, whatever the caller wrote before this
' call stays in place and the fragment lands after it.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports ADODB
Imports System.Security.Cryptography
Imports System.Data.OleDb
Imports System.Runtime.CompilerServices
Partial Public Class frmZALVERIX6
    ''' <summary>
    ''' Output goes only to the appended file; the passed dataset is neither read nor changed here.
    ''' </summary>
    Sub ScheduleCFL_Details_2020(ByRef das As System.Data.DataSet)
        ' FileMode.Append creates the file when it does not exist and otherwise positions the
        ' stream at its end, so repeated calls add one ScheduleCFL fragment each and never
        ' overwrite earlier output.
        Dim outFile As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        ' The writer wraps the FileStream, so closing it at the end also closes the stream and
        ' flushes the buffered lines to disk.
        Dim R As StreamWriter = New StreamWriter(outFile)
        Dim rsCFLSch As New Recordset

        With rsCFLSch
            ' A client-side cursor makes RecordCount return the real row count, which the
            ' following test relies on; with a server cursor the count can come back as -1.
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' Trim removes outer spaces from the code, and Replace doubles each apostrophe so the
            ' value stays inside the SQL literal; for example, a code of A'B becomes 'A''B' in the
            ' query.
            .Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' With no matching row, nothing at all is written, not even an empty ScheduleCFL
            ' element, although the output file has still been opened (and created if absent) and
            ' is closed below.
            If .RecordCount > 0 Then
                ' Only the first matching row is read; if several rows share the same code, the
                ' others never reach the output.
                .MoveFirst()
                ' Every element below is written as a separate line with no indentation, and the
                ' values are inserted as they come from the row without any XML escaping.
                R.WriteLine("<ScheduleCFL>")

                ' Or in VB does not short-circuit, so all seven fields are read every time; a
                ' nonzero value in any one of them, fig_9_0 included, makes the block appear,
                ' while the date column fig_2_0 alone never does. For example, if every field is 0
                ' except fig_9_0 = 100, the block is written with all of its amounts at 0.
                If Val(rsCFLSch.Fields("fig_7_0").Value) <> 0 Or Val(rsCFLSch.Fields("fig_3_0").Value) <> 0 Or Val(rsCFLSch.Fields("fig_b_0").Value) <> 0 Or Val(rsCFLSch.Fields("fig_4_0").Value) <> 0 Or Val(rsCFLSch.Fields("fig_t_0").Value) <> 0 Or Val(rsCFLSch.Fields("fig_c_0").Value) <> 0 Or Val(rsCFLSch.Fields("fig_9_0").Value) <> 0 Then
                    R.WriteLine("<LossCFFromPrev7thYearFromAY>")
                    R.WriteLine("<CarryFwdLossDetail>")
                    ' Appending an empty string turns the field value into a string before it
                    ' reaches MdaDate, which produces the text placed in DateOfFiling.
                    R.WriteLine("<DateOfFiling>" & MdaDate(rsCFLSch.Fields("fig_2_0").Value & "") & "</DateOfFiling>")
                    ' Val reads the leading numeric part of the value and yields 0 when there is
                    ' none, and a whole-number Double prints without a decimal point; for example,
                    ' "12500" becomes 12500.
                    R.WriteLine("<HPLossCF>" & Val(rsCFLSch.Fields("fig_3_0").Value) & "</HPLossCF>")
                    R.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                    ' The PTI component is written as a fixed 0 on the line above, so this total
                    ' always equals HPLossCF for the same year.
                    R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_0").Value) & "</TotalHPPTILossCF>")
                    ' Subtraction binds tighter than the & operator, so the difference is computed
                    ' before it is joined to the tags. For example, fig_b_0 = 50000, fig_4_0 =
                    ' 10000 and fig_7_0 = 5000 give 35000, and the result can go negative if the
                    ' two subtracted fields exceed fig_b_0.
                    R.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsCFLSch.Fields("fig_b_0").Value) - Val(rsCFLSch.Fields("fig_4_0").Value) - Val(rsCFLSch.Fields("fig_7_0").Value) & "</BroughtFrwrdBusLoss>")
                    ' Repeats the same fig_b minus fig_4 minus fig_7 difference as the line above,
                    ' so both tags always carry the same figure for the year.
                    R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_0").Value) - Val(rsCFLSch.Fields("fig_4_0").Value) - Val(rsCFLSch.Fields("fig_7_0").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                    ' The fig_7 amount appears here on its own while also being subtracted from
                    ' the two business-loss figures above, so a change to one column affects both
                    ' places.
                    R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_0").Value) & "</LossFrmSpecifiedBusCF>")
                    ' Written as a fixed zero in every block; no column of the row feeds it.
                    R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                    R.WriteLine("<STCGLossCF>" & Val(rsCFLSch.Fields("fig_t_0").Value) & "</STCGLossCF>")
                    ' Like the HP pair, the STCG and LTCG PTI components are fixed zeros, so each
                    ' Total tag repeats the plain loss figure taken from fig_t_n or fig_c_n.
                    R.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                    R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_0").Value) & "</TotalSTCGPTILossCF>")
                    R.WriteLine("<LTCGLossCF>" & Val(rsCFLSch.Fields("fig_c_0").Value) & "</LTCGLossCF>")
                    R.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                    R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_0").Value) & "</TotalLTCGPTILossCF>")
                    R.WriteLine("</CarryFwdLossDetail>")
                    R.WriteLine("</LossCFFromPrev7thYearFromAY>")
                End If
                ' Same seven-field test and element layout as the first block, but every column
                ' read uses suffix 7 instead of 0.
                If Val(rsCFLSch.Fields("fig_7_7").Value) <> 0 Or Val(rsCFLSch.Fields("fig_3_7").Value) <> 0 Or Val(rsCFLSch.Fields("fig_b_7").Value) <> 0 Or Val(rsCFLSch.Fields("fig_4_7").Value) <> 0 Or Val(rsCFLSch.Fields("fig_t_7").Value) <> 0 Or Val(rsCFLSch.Fields("fig_c_7").Value) <> 0 Or Val(rsCFLSch.Fields("fig_9_7").Value) <> 0 Then
                    R.WriteLine("<LossCFFromPrev6thYearFromAY>")
                    R.WriteLine("<CarryFwdLossDetail>")
                    R.WriteLine("<DateOfFiling>" & MdaDate(rsCFLSch.Fields("fig_2_7").Value & "") & "</DateOfFiling>")
                    R.WriteLine("<HPLossCF>" & Val(rsCFLSch.Fields("fig_3_7").Value) & "</HPLossCF>")
                    R.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                    R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_7").Value) & "</TotalHPPTILossCF>")
                    R.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsCFLSch.Fields("fig_b_7").Value) - Val(rsCFLSch.Fields("fig_4_7").Value) - Val(rsCFLSch.Fields("fig_7_7").Value) & "</BroughtFrwrdBusLoss>")
                    R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_7").Value) - Val(rsCFLSch.Fields("fig_4_7").Value) - Val(rsCFLSch.Fields("fig_7_7").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                    R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_7").Value) & "</LossFrmSpecifiedBusCF>")
                    R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                    R.WriteLine("<STCGLossCF>" & Val(rsCFLSch.Fields("fig_t_7").Value) & "</STCGLossCF>")
                    R.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                    R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_7").Value) & "</TotalSTCGPTILossCF>")
                    R.WriteLine("<LTCGLossCF>" & Val(rsCFLSch.Fields("fig_c_7").Value) & "</LTCGLossCF>")
                    R.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                    R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_7").Value) & "</TotalLTCGPTILossCF>")
                    R.WriteLine("</CarryFwdLossDetail>")
                    R.WriteLine("</LossCFFromPrev6thYearFromAY>")
                End If
                ' Same layout again, reading the suffix 6 columns; only the enclosing element name
                ' changes.
                If Val(rsCFLSch.Fields("fig_7_6").Value) <> 0 Or Val(rsCFLSch.Fields("fig_3_6").Value) <> 0 Or Val(rsCFLSch.Fields("fig_b_6").Value) <> 0 Or Val(rsCFLSch.Fields("fig_4_6").Value) <> 0 Or Val(rsCFLSch.Fields("fig_t_6").Value) <> 0 Or Val(rsCFLSch.Fields("fig_c_6").Value) <> 0 Or Val(rsCFLSch.Fields("fig_9_6").Value) <> 0 Then
                    R.WriteLine("<LossCFFromPrev5thYearFromAY>")
                    R.WriteLine("<CarryFwdLossDetail>")
                    R.WriteLine("<DateOfFiling>" & MdaDate(rsCFLSch.Fields("fig_2_6").Value & "") & "</DateOfFiling>")
                    R.WriteLine("<HPLossCF>" & Val(rsCFLSch.Fields("fig_3_6").Value) & "</HPLossCF>")
                    R.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                    R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_6").Value) & "</TotalHPPTILossCF>")
                    R.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsCFLSch.Fields("fig_b_6").Value) - Val(rsCFLSch.Fields("fig_4_6").Value) - Val(rsCFLSch.Fields("fig_7_6").Value) & "</BroughtFrwrdBusLoss>")
                    R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_6").Value) - Val(rsCFLSch.Fields("fig_4_6").Value) - Val(rsCFLSch.Fields("fig_7_6").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                    R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_6").Value) & "</LossFrmSpecifiedBusCF>")
                    R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                    R.WriteLine("<STCGLossCF>" & Val(rsCFLSch.Fields("fig_t_6").Value) & "</STCGLossCF>")
                    R.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                    R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_6").Value) & "</TotalSTCGPTILossCF>")
                    R.WriteLine("<LTCGLossCF>" & Val(rsCFLSch.Fields("fig_c_6").Value) & "</LTCGLossCF>")
                    R.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                    R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_6").Value) & "</TotalLTCGPTILossCF>")
                    R.WriteLine("</CarryFwdLossDetail>")
                    R.WriteLine("</LossCFFromPrev5thYearFromAY>")
                End If
                ' Same layout, reading the suffix 5 columns; this is the last block written
                ' without the LossFrmSpecBusCF and OthSrcLossRaceHorseCF elements.
                If Val(rsCFLSch.Fields("fig_7_5").Value) <> 0 Or Val(rsCFLSch.Fields("fig_3_5").Value) <> 0 Or Val(rsCFLSch.Fields("fig_b_5").Value) <> 0 Or Val(rsCFLSch.Fields("fig_4_5").Value) <> 0 Or Val(rsCFLSch.Fields("fig_t_5").Value) <> 0 Or Val(rsCFLSch.Fields("fig_c_5").Value) <> 0 Or Val(rsCFLSch.Fields("fig_9_5").Value) <> 0 Then
                    R.WriteLine("<LossCFFromPrev4thYearFromAY>")
                    R.WriteLine("<CarryFwdLossDetail>")
                    R.WriteLine("<DateOfFiling>" & MdaDate(rsCFLSch.Fields("fig_2_5").Value & "") & "</DateOfFiling>")
                    R.WriteLine("<HPLossCF>" & Val(rsCFLSch.Fields("fig_3_5").Value) & "</HPLossCF>")
                    R.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                    R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_5").Value) & "</TotalHPPTILossCF>")
                    R.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsCFLSch.Fields("fig_b_5").Value) - Val(rsCFLSch.Fields("fig_4_5").Value) - Val(rsCFLSch.Fields("fig_7_5").Value) & "</BroughtFrwrdBusLoss>")
                    R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_5").Value) - Val(rsCFLSch.Fields("fig_4_5").Value) - Val(rsCFLSch.Fields("fig_7_5").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                    R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_5").Value) & "</LossFrmSpecifiedBusCF>")
                    R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                    R.WriteLine("<STCGLossCF>" & Val(rsCFLSch.Fields("fig_t_5").Value) & "</STCGLossCF>")
                    R.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                    R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_5").Value) & "</TotalSTCGPTILossCF>")
                    R.WriteLine("<LTCGLossCF>" & Val(rsCFLSch.Fields("fig_c_5").Value) & "</LTCGLossCF>")
                    R.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                    R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_5").Value) & "</TotalLTCGPTILossCF>")
                    R.WriteLine("</CarryFwdLossDetail>")
                    R.WriteLine("</LossCFFromPrev4thYearFromAY>")
                End If
                ' From this block onward (suffixes 4, 3, 2 and 1), each year block also writes
                ' LossFrmSpecBusCF from the fig_4 column and a zero OthSrcLossRaceHorseCF, so
                ' these later blocks carry two more elements than the four blocks above.
                If Val(rsCFLSch.Fields("fig_7_4").Value) <> 0 Or Val(rsCFLSch.Fields("fig_3_4").Value) <> 0 Or Val(rsCFLSch.Fields("fig_b_4").Value) <> 0 Or Val(rsCFLSch.Fields("fig_4_4").Value) <> 0 Or Val(rsCFLSch.Fields("fig_t_4").Value) <> 0 Or Val(rsCFLSch.Fields("fig_c_4").Value) <> 0 Or Val(rsCFLSch.Fields("fig_9_4").Value) <> 0 Then
                    R.WriteLine("<LossCFFromPrev3rdYearFromAY>")
                    R.WriteLine("<CarryFwdLossDetail>")
                    R.WriteLine("<DateOfFiling>" & MdaDate(rsCFLSch.Fields("fig_2_4").Value & "") & "</DateOfFiling>")
                    R.WriteLine("<HPLossCF>" & Val(rsCFLSch.Fields("fig_3_4").Value) & "</HPLossCF>")
                    R.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                    R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_4").Value) & "</TotalHPPTILossCF>")
                    R.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsCFLSch.Fields("fig_b_4").Value) - Val(rsCFLSch.Fields("fig_4_4").Value) - Val(rsCFLSch.Fields("fig_7_4").Value) & "</BroughtFrwrdBusLoss>")
                    R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_4").Value) - Val(rsCFLSch.Fields("fig_4_4").Value) - Val(rsCFLSch.Fields("fig_7_4").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                    ' The fig_4_4 value is written here and also subtracted in the two
                    ' business-loss lines above; for example, fig_b_4 = 20000, fig_4_4 = 3000 and
                    ' fig_7_4 = 0 give 17000 there and 3000 here.
                    R.WriteLine("<LossFrmSpecBusCF>" & Val(rsCFLSch.Fields("fig_4_4").Value) & "</LossFrmSpecBusCF>")
                    R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_4").Value) & "</LossFrmSpecifiedBusCF>")
                    R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                    R.WriteLine("<STCGLossCF>" & Val(rsCFLSch.Fields("fig_t_4").Value) & "</STCGLossCF>")
                    R.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                    R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_4").Value) & "</TotalSTCGPTILossCF>")
                    R.WriteLine("<LTCGLossCF>" & Val(rsCFLSch.Fields("fig_c_4").Value) & "</LTCGLossCF>")
                    R.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                    R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_4").Value) & "</TotalLTCGPTILossCF>")
                    ' Written as a fixed zero; no column of the row feeds it.
                    R.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                    R.WriteLine("</CarryFwdLossDetail>")
                    R.WriteLine("</LossCFFromPrev3rdYearFromAY>")
                End If
                ' Same extended layout as the suffix 4 block, reading the suffix 3 columns.
                If Val(rsCFLSch.Fields("fig_7_3").Value) <> 0 Or Val(rsCFLSch.Fields("fig_3_3").Value) <> 0 Or Val(rsCFLSch.Fields("fig_b_3").Value) <> 0 Or Val(rsCFLSch.Fields("fig_4_3").Value) <> 0 Or Val(rsCFLSch.Fields("fig_t_3").Value) <> 0 Or Val(rsCFLSch.Fields("fig_c_3").Value) <> 0 Or Val(rsCFLSch.Fields("fig_9_3").Value) <> 0 Then
                    R.WriteLine("<LossCFFromPrev2ndYearFromAY>")
                    R.WriteLine("<CarryFwdLossDetail>")
                    R.WriteLine("<DateOfFiling>" & MdaDate(rsCFLSch.Fields("fig_2_3").Value & "") & "</DateOfFiling>")
                    R.WriteLine("<HPLossCF>" & Val(rsCFLSch.Fields("fig_3_3").Value) & "</HPLossCF>")
                    R.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                    R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_3").Value) & "</TotalHPPTILossCF>")
                    R.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsCFLSch.Fields("fig_b_3").Value) - Val(rsCFLSch.Fields("fig_4_3").Value) - Val(rsCFLSch.Fields("fig_7_3").Value) & "</BroughtFrwrdBusLoss>")
                    R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_3").Value) - Val(rsCFLSch.Fields("fig_4_3").Value) - Val(rsCFLSch.Fields("fig_7_3").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                    R.WriteLine("<LossFrmSpecBusCF>" & Val(rsCFLSch.Fields("fig_4_3").Value) & "</LossFrmSpecBusCF>")
                    R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_3").Value) & "</LossFrmSpecifiedBusCF>")
                    R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                    R.WriteLine("<STCGLossCF>" & Val(rsCFLSch.Fields("fig_t_3").Value) & "</STCGLossCF>")
                    R.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                    R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_3").Value) & "</TotalSTCGPTILossCF>")
                    R.WriteLine("<LTCGLossCF>" & Val(rsCFLSch.Fields("fig_c_3").Value) & "</LTCGLossCF>")
                    R.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                    R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_3").Value) & "</TotalLTCGPTILossCF>")
                    R.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                    R.WriteLine("</CarryFwdLossDetail>")
                    R.WriteLine("</LossCFFromPrev2ndYearFromAY>")
                End If
                ' The suffix 2 columns feed the block named for the previous year; the suffix
                ' numbers do not follow the year order, as suffix 0 is the oldest year and suffix
                ' 1 is the current one.
                If Val(rsCFLSch.Fields("fig_7_2").Value) <> 0 Or Val(rsCFLSch.Fields("fig_3_2").Value) <> 0 Or Val(rsCFLSch.Fields("fig_b_2").Value) <> 0 Or Val(rsCFLSch.Fields("fig_4_2").Value) <> 0 Or Val(rsCFLSch.Fields("fig_t_2").Value) <> 0 Or Val(rsCFLSch.Fields("fig_c_2").Value) <> 0 Or Val(rsCFLSch.Fields("fig_9_2").Value) <> 0 Then
                    R.WriteLine("<LossCFFromPrevYrToAY>")
                    R.WriteLine("<CarryFwdLossDetail>")
                    R.WriteLine("<DateOfFiling>" & MdaDate(rsCFLSch.Fields("fig_2_2").Value & "") & "</DateOfFiling>")
                    R.WriteLine("<HPLossCF>" & Val(rsCFLSch.Fields("fig_3_2").Value) & "</HPLossCF>")
                    R.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                    R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_2").Value) & "</TotalHPPTILossCF>")
                    R.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsCFLSch.Fields("fig_b_2").Value) - Val(rsCFLSch.Fields("fig_4_2").Value) - Val(rsCFLSch.Fields("fig_7_2").Value) & "</BroughtFrwrdBusLoss>")
                    R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_2").Value) - Val(rsCFLSch.Fields("fig_4_2").Value) - Val(rsCFLSch.Fields("fig_7_2").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                    R.WriteLine("<LossFrmSpecBusCF>" & Val(rsCFLSch.Fields("fig_4_2").Value) & "</LossFrmSpecBusCF>")
                    R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_2").Value) & "</LossFrmSpecifiedBusCF>")
                    R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                    R.WriteLine("<STCGLossCF>" & Val(rsCFLSch.Fields("fig_t_2").Value) & "</STCGLossCF>")
                    R.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                    R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_2").Value) & "</TotalSTCGPTILossCF>")
                    R.WriteLine("<LTCGLossCF>" & Val(rsCFLSch.Fields("fig_c_2").Value) & "</LTCGLossCF>")
                    R.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                    R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_2").Value) & "</TotalLTCGPTILossCF>")
                    R.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                    R.WriteLine("</CarryFwdLossDetail>")
                    R.WriteLine("</LossCFFromPrevYrToAY>")
                End If
                ' Suffix 1 is the last year block; its own date column fig_2_1 is used in the same
                ' way as in the earlier blocks.
                If Val(rsCFLSch.Fields("fig_7_1").Value) <> 0 Or Val(rsCFLSch.Fields("fig_3_1").Value) <> 0 Or Val(rsCFLSch.Fields("fig_b_1").Value) <> 0 Or Val(rsCFLSch.Fields("fig_4_1").Value) <> 0 Or Val(rsCFLSch.Fields("fig_t_1").Value) <> 0 Or Val(rsCFLSch.Fields("fig_c_1").Value) <> 0 Or Val(rsCFLSch.Fields("fig_9_1").Value) <> 0 Then
                    ' The per-year section ends here, and the summary blocks below are written
                    ' whether or not any year block appeared, so an all-zero row still produces
                    ' every summary element with zero values.
                    R.WriteLine("<LossCFCurrentAssmntYear>")
                    R.WriteLine("<CarryFwdLossDetail>")
                    R.WriteLine("<DateOfFiling>" & MdaDate(rsCFLSch.Fields("fig_2_1").Value & "") & "</DateOfFiling>")
                    R.WriteLine("<HPLossCF>" & Val(rsCFLSch.Fields("fig_3_1").Value) & "</HPLossCF>")
                    R.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                    R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_1").Value) & "</TotalHPPTILossCF>")
                    R.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsCFLSch.Fields("fig_b_1").Value) - Val(rsCFLSch.Fields("fig_4_1").Value) - Val(rsCFLSch.Fields("fig_7_1").Value) & "</BroughtFrwrdBusLoss>")
                    R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_1").Value) - Val(rsCFLSch.Fields("fig_4_1").Value) - Val(rsCFLSch.Fields("fig_7_1").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                    R.WriteLine("<LossFrmSpecBusCF>" & Val(rsCFLSch.Fields("fig_4_1").Value) & "</LossFrmSpecBusCF>")
                    R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_1").Value) & "</LossFrmSpecifiedBusCF>")
                    R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                    R.WriteLine("<STCGLossCF>" & Val(rsCFLSch.Fields("fig_t_1").Value) & "</STCGLossCF>")
                    R.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                    R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_1").Value) & "</TotalSTCGPTILossCF>")
                    R.WriteLine("<LTCGLossCF>" & Val(rsCFLSch.Fields("fig_c_1").Value) & "</LTCGLossCF>")
                    R.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                    R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_1").Value) & "</TotalLTCGPTILossCF>")
                    R.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                    R.WriteLine("</CarryFwdLossDetail>")
                    R.WriteLine("</LossCFCurrentAssmntYear>")
                End If

                ' The summary blocks drop the per-head loss and BroughtFrwrdBusLoss tags and keep
                ' only the Total and business set-off figures, taken here from the columns ending
                ' in _tot.
                R.WriteLine("<TotalOfBFLossesEarlierYrs>")
                R.WriteLine("<LossSummaryDetail>")
                ' Only the fig_3_tot column is written here; it is not summed from the per-year
                ' values written above.
                R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_tot").Value) & "</TotalHPPTILossCF>")
                ' Uses the same subtraction as the year blocks; for example, fig_b_tot = 80000,
                ' fig_4_tot = 5000 and fig_7_tot = 15000 give 60000.
                R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_tot").Value) - Val(rsCFLSch.Fields("fig_4_tot").Value) - Val(rsCFLSch.Fields("fig_7_tot").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                R.WriteLine("<LossFrmSpecBusCF>" & Val(rsCFLSch.Fields("fig_4_tot").Value) & "</LossFrmSpecBusCF>")
                R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_tot").Value) & "</LossFrmSpecifiedBusCF>")
                R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_tot").Value) & "</TotalSTCGPTILossCF>")
                R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_tot").Value) & "</TotalLTCGPTILossCF>")
                R.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                R.WriteLine("</LossSummaryDetail>")
                R.WriteLine("</TotalOfBFLossesEarlierYrs>")

                ' This block and CurrentYearDistrUnitHolder further down contain only fixed zeros
                ' and read nothing from the row.
                R.WriteLine("<LossDistributedUnitHolder>")
                R.WriteLine("<LossSummaryDetail>")
                R.WriteLine("<TotalHPPTILossCF>0</TotalHPPTILossCF>")
                R.WriteLine("<TotalSTCGPTILossCF>0</TotalSTCGPTILossCF>")
                R.WriteLine("<TotalLTCGPTILossCF>0</TotalLTCGPTILossCF>")
                R.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                R.WriteLine("</LossSummaryDetail>")
                R.WriteLine("</LossDistributedUnitHolder>")

                ' Reads exactly the same _tot columns as TotalOfBFLossesEarlierYrs, so the two
                ' blocks always carry identical figures.
                R.WriteLine("<BalanceAvlTotalOfEarlierYr>")
                R.WriteLine("<LossSummaryDetail>")
                R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_tot").Value) & "</TotalHPPTILossCF>")
                R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_tot").Value) - Val(rsCFLSch.Fields("fig_4_tot").Value) - Val(rsCFLSch.Fields("fig_7_tot").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                R.WriteLine("<LossFrmSpecBusCF>" & Val(rsCFLSch.Fields("fig_4_tot").Value) & "</LossFrmSpecBusCF>")
                R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_tot").Value) & "</LossFrmSpecifiedBusCF>")
                R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_tot").Value) & "</TotalSTCGPTILossCF>")
                R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_tot").Value) & "</TotalLTCGPTILossCF>")
                R.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                R.WriteLine("</LossSummaryDetail>")
                R.WriteLine("</BalanceAvlTotalOfEarlierYr>")

                ' Reads the columns ending in SET, using the same subtraction for the business
                ' figure as the other summaries.
                R.WriteLine("<AdjTotBFLossInBFLA>")
                R.WriteLine("<LossSummaryDetail>")
                R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_SET").Value) & "</TotalHPPTILossCF>")
                R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_SET").Value) - Val(rsCFLSch.Fields("fig_4_SET").Value) - Val(rsCFLSch.Fields("fig_7_SET").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                R.WriteLine("<LossFrmSpecBusCF>" & Val(rsCFLSch.Fields("fig_4_SET").Value) & "</LossFrmSpecBusCF>")
                ' This lookup spells the suffix in lower case, unlike the neighbouring SET
                ' columns.
                R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_set").Value) & "</LossFrmSpecifiedBusCF>")
                R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_SET").Value) & "</TotalSTCGPTILossCF>")
                R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_SET").Value) & "</TotalLTCGPTILossCF>")
                R.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                R.WriteLine("</LossSummaryDetail>")
                R.WriteLine("</AdjTotBFLossInBFLA>")

                ' Reads the suffix 8 columns, which no year block uses.
                R.WriteLine("<CurrentAYloss>")
                R.WriteLine("<LossSummaryDetail>")
                R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_8").Value) & "</TotalHPPTILossCF>")
                R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_8").Value) - Val(rsCFLSch.Fields("fig_4_8").Value) - Val(rsCFLSch.Fields("fig_7_8").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                R.WriteLine("<LossFrmSpecBusCF>" & Val(rsCFLSch.Fields("fig_4_8").Value) & "</LossFrmSpecBusCF>")
                R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_8").Value) & "</LossFrmSpecifiedBusCF>")
                R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_8").Value) & "</TotalSTCGPTILossCF>")
                R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_8").Value) & "</TotalLTCGPTILossCF>")
                R.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                R.WriteLine("</LossSummaryDetail>")
                R.WriteLine("</CurrentAYloss>")

                ' Reads the columns ending in cf with the same element set and subtraction as the
                ' other summaries.
                R.WriteLine("<TotalLossCFSummary>")
                R.WriteLine("<LossSummaryDetail>")
                R.WriteLine("<TotalHPPTILossCF>" & Val(rsCFLSch.Fields("fig_3_cf").Value) & "</TotalHPPTILossCF>")
                R.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsCFLSch.Fields("fig_b_cf").Value) - Val(rsCFLSch.Fields("fig_4_cf").Value) - Val(rsCFLSch.Fields("fig_7_cf").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                R.WriteLine("<LossFrmSpecBusCF>" & Val(rsCFLSch.Fields("fig_4_cf").Value) & "</LossFrmSpecBusCF>")
                R.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsCFLSch.Fields("fig_7_cf").Value) & "</LossFrmSpecifiedBusCF>")
                R.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                R.WriteLine("<TotalSTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_t_cf").Value) & "</TotalSTCGPTILossCF>")
                R.WriteLine("<TotalLTCGPTILossCF>" & Val(rsCFLSch.Fields("fig_c_cf").Value) & "</TotalLTCGPTILossCF>")
                R.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                R.WriteLine("</LossSummaryDetail>")
                R.WriteLine("</TotalLossCFSummary>")

                ' Written as fixed zeros, the same as LossDistributedUnitHolder.
                R.WriteLine("<CurrentYearDistrUnitHolder>")
                R.WriteLine("<LossSummaryDetail>")
                R.WriteLine("<TotalHPPTILossCF>0</TotalHPPTILossCF>")
                R.WriteLine("<TotalSTCGPTILossCF>0</TotalSTCGPTILossCF>")
                R.WriteLine("<TotalLTCGPTILossCF>0</TotalLTCGPTILossCF>")
                R.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                R.WriteLine("</LossSummaryDetail>")
                R.WriteLine("</CurrentYearDistrUnitHolder>")

                ' The closing tag is written only inside the record-found branch, so ScheduleCFL
                ' always appears as a complete element or not at all.
                R.WriteLine("</ScheduleCFL>")
            End If
        End With
        ' The recordset is closed whether or not a row was found, and the reference is cleared on
        ' the next line.
        rsCFLSch.Close()
        rsCFLSch = Nothing
        ' Closing the writer flushes the appended lines and releases the file, which must happen
        ' before other code reopens the same path.
        R.Close()
    End Sub
End Class
