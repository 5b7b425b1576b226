' Writes parts of an XML return by reading rows keyed on the shared Glcode through the shared con
' connection and emitting fixed element sequences. FillExDet and FillBFLA_2014 write to a
' StreamWriter owned by the caller, while FillCYLA_2014 appends to the ClientPath & "_Dup" file
' itself and closes it. FillCYLA_2014 starts with a closing SpeculativeInc tag and ends inside an
' open SpecifiedInc element, so the text written around it must supply the matching opening and
' closing tags.
Imports System.IO
Partial Public Class ZalverixJsonForm
    Inherits Form

    Private Sub FillExDet(ByVal TempNO As Double, ByVal SW As StreamWriter)
        Dim rs3 As New ADODB.Recordset
        ' Doubling single quotes keeps Glcode inside its SQL literal. The type is built from
        ' TempNO's string form, so TempNO 3 matches 'EX_3'. val() turns the text in txt2 into a
        ' number so the sum groups per section code in txt1.
        rs3.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "' group by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no matching rows, nothing is written and the recordset is still closed.
        If rs3.RecordCount > 0 Then
            rs3.MoveFirst()
            Do While Not rs3.EOF
                SW.WriteLine("<ExemptionOrDednUs54Dtls>")
                ' Appending "" to the converted value keeps UCase working on a string.
                SW.WriteLine("<ExemptionSecCode>" & UCase(rs3.Fields("txt1").Value.ToString & "") & "</ExemptionSecCode>")
                SW.WriteLine("<ExemptionAmount>" & rs3.Fields("tottxt2").Value.ToString & "</ExemptionAmount>")
                SW.WriteLine("</ExemptionOrDednUs54Dtls>")
                rs3.MoveNext()
            Loop
        End If
        rs3.Close()
        rs3 = Nothing
    End Sub
    Private Sub FillCYLA_2014()
        ' FileMode.Append adds to whatever the file already holds, so the order of calls decides
        ' where this block lands.
        Dim StreamScreen As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SW As StreamWriter = New StreamWriter(StreamScreen)
        Dim rsTTemp As New ADODB.Recordset
        Try
        ' A client cursor with a static recordset gives a usable RecordCount. Fields are read from
        ' the first row only, and ADO raises an error if the code has no row.
        rsTTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsTTemp.Open("select * from ret_curloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        SW.WriteLine("<IncCYLA>")
        ' The income under the head is Fig_sp_1 minus Fig_sp_3, so 5000 and 1200 give 3800. The
        ' other tags copy their single figures.
        SW.WriteLine("<IncOfCurYrUnderThatHead>" & Val(rsTTemp.Fields("Fig_sp_1").Value) - Val(rsTTemp.Fields("Fig_sp_3").Value) & "</IncOfCurYrUnderThatHead>")
        SW.WriteLine("<HPlossCurYrSetoff>" & Val(rsTTemp.Fields("Fig_sp_2").Value) & "</HPlossCurYrSetoff>")
        SW.WriteLine("<OthSrcLossNoRaceHorseSetoff>" & Val(rsTTemp.Fields("Fig_sp_4").Value) & "</OthSrcLossNoRaceHorseSetoff>")
        SW.WriteLine("<IncOfCurYrAfterSetOff>" & Val(rsTTemp.Fields("Fig_sp_5").Value) & "</IncOfCurYrAfterSetOff>")
        SW.WriteLine("</IncCYLA>")
        SW.WriteLine("</SpeculativeInc>")
        SW.WriteLine("<SpecifiedInc>")
        SW.WriteLine("<IncCYLA>")
        ' The same subtraction is applied to the section 35 figures.
        SW.WriteLine("<IncOfCurYrUnderThatHead>" & Val(rsTTemp.Fields("Fig_sp35_1").Value) - Val(rsTTemp.Fields("Fig_sp35_3").Value) & "</IncOfCurYrUnderThatHead>")
        SW.WriteLine("<HPlossCurYrSetoff>" & Val(rsTTemp.Fields("Fig_sp35_2").Value) & "</HPlossCurYrSetoff>")
        SW.WriteLine("<OthSrcLossNoRaceHorseSetoff>" & Val(rsTTemp.Fields("Fig_sp35_4").Value) & "</OthSrcLossNoRaceHorseSetoff>")
        SW.WriteLine("<IncOfCurYrAfterSetOff>" & Val(rsTTemp.Fields("Fig_sp35_5").Value) & "</IncOfCurYrAfterSetOff>")
        SW.WriteLine("</IncCYLA>")
        Finally
        If rsTTemp.State = ADODB.ObjectStateEnum.adStateOpen Then rsTTemp.Close()
        ' Closing the writer first flushes its buffer into the file before the stream is released.
        SW.Close()
        StreamScreen.Close()
        End Try
    End Sub
    Private Sub FillBFLA_2014(ByVal SW As StreamWriter)
        Dim rsTTemp As New ADODB.Recordset
        rsTTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsTTemp.Open("select * from ret_prevloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Unlike FillCYLA_2014, this writes both blocks complete with their opening and closing
        ' tags, and it leaves SW open for the caller.
        SW.WriteLine("<SpeculativeInc>")
        SW.WriteLine("<IncBFLA>")
        SW.WriteLine("<IncOfCurYrUndHeadFromCYLA>" & Val(rsTTemp.Fields("Fig_sp_1").Value) & "</IncOfCurYrUndHeadFromCYLA>")
        SW.WriteLine("<BFlossPrevYrUndSameHeadSetoff>" & Val(rsTTemp.Fields("Fig_sp_2").Value) & "</BFlossPrevYrUndSameHeadSetoff>")
        SW.WriteLine("<BFUnabsorbedDeprSetoff>" & Val(rsTTemp.Fields("Fig_sp_3").Value) & "</BFUnabsorbedDeprSetoff>")
        SW.WriteLine("<BFAllUs35Cl4Setoff>" & Val(rsTTemp.Fields("Fig_sp_4").Value) & "</BFAllUs35Cl4Setoff>")
        SW.WriteLine("<IncOfCurYrAfterSetOffBFLosses>" & Val(rsTTemp.Fields("Fig_sp_5").Value) & "</IncOfCurYrAfterSetOffBFLosses>")
        SW.WriteLine("</IncBFLA>")
        SW.WriteLine("</SpeculativeInc>")
        SW.WriteLine("<SpecifiedInc>")
        SW.WriteLine("<IncBFLA>")
        SW.WriteLine("<IncOfCurYrUndHeadFromCYLA>" & Val(rsTTemp.Fields("Fig_sp35_1").Value) & "</IncOfCurYrUndHeadFromCYLA>")
        SW.WriteLine("<BFlossPrevYrUndSameHeadSetoff>" & Val(rsTTemp.Fields("Fig_sp35_2").Value) & "</BFlossPrevYrUndSameHeadSetoff>")
        SW.WriteLine("<BFUnabsorbedDeprSetoff>" & Val(rsTTemp.Fields("Fig_sp35_3").Value) & "</BFUnabsorbedDeprSetoff>")
        SW.WriteLine("<BFAllUs35Cl4Setoff>" & Val(rsTTemp.Fields("Fig_sp35_4").Value) & "</BFAllUs35Cl4Setoff>")
        SW.WriteLine("<IncOfCurYrAfterSetOffBFLosses>" & Val(rsTTemp.Fields("Fig_sp35_5").Value) & "</IncOfCurYrAfterSetOffBFLosses>")
        SW.WriteLine("</IncBFLA>")
        SW.WriteLine("</SpecifiedInc>")
        rsTTemp.Close()
    End Sub
End Class
