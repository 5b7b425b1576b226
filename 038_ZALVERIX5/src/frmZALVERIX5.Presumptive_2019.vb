' Rewrites a text file at ClientPath line by line into a sibling file named ClientPath & "_Dup",
' adding XML elements built from ADODB rows for the client in Glcode, then copies the sibling back
' over ClientPath and deletes it. Pres_2019 inserts presumptive-income blocks ahead of the line
' holding <NoBooksOfAccPL>. CorrTrading drops four kinds of lines inside TradingConcern blocks.
' FillBusLoss_2014 reads nothing from ClientPath and does no copy-back itself. It only appends a
' current-year loss set-off block to the "_Dup" file. The routines share the class fields fs,
' ClientPath, Glcode, GlYear and con.
Option Compare Text

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each block is written in a fixed order before the marker line. The 44AE totals use
    ''' CreditOnReceipt, which comes from the 44ADA step, so that step must run first.
    ''' </summary>
    Private Sub Pres_2019()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        ' Append creates the file if it is absent. If the file already has content, new lines go
        ' after it.
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim rs As New ADODB.Recordset
        Dim rs1 As New ADODB.Recordset
        Dim rsMV As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsMV.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim str As String
        Dim str1 As String
        Dim CreditOnReceipt As Double = 0
        Try
        While sr.Peek > -1
            str = sr.ReadLine
            ' InStr gives a position and any nonzero value counts as True. Option Compare Text
            ' makes the match case-insensitive.
            If InStr(str, "<NoBooksOfAccPL>") Then
                ' Doubling single quotes keeps Glcode a literal inside the SQL string. The static
                ' client-side cursor makes RecordCount a real count, so an empty result skips the
                ' loop.
                rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and fig_2='44AD' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                    While Not rs.EOF
                        str1 = "<NatOfBus44AD>"
                        sw.WriteLine(str1)

                        ' Appending "" turns a Null field into an empty string. Escape then
                        ' replaces XML special characters in the free-text name.
                        str1 = "<NameOfBusiness>" & System.Security.SecurityElement.Escape(rs.Fields("descr").Value & "") & "</NameOfBusiness>"
                        sw.WriteLine(str1)

                        ' fig_1 is written as stored, without Val or escaping.
                        str1 = "<CodeAD>" & rs.Fields("fig_1").Value & "</CodeAD>"
                        sw.WriteLine(str1)

                        str1 = "</NatOfBus44AD>"
                        sw.WriteLine(str1)
                        rs.MoveNext()
                    End While
                End If
                rs.Close()

                ' Only the current (first) F4S row is read; any further F4S rows for the code are
                ' ignored.
                rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='F4S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then

                    str1 = "<PersumptiveInc44AD>"
                    sw.WriteLine(str1)

                    ' Val reads leading numeric text, for example "1500.50" gives 1500.5, and
                    ' blank or Null gives 0.
                    str1 = "<GrsTrnOverOrReceipt>" & Val(rs.Fields("FIG_1").Value & "") & "</GrsTrnOverOrReceipt>"
                    sw.WriteLine(str1)

                    ' The bank and other-mode figures are left out when they are zero, while the
                    ' gross and total figures are always written.
                    If Val(rs.Fields("FIG_12").Value & "") <> 0 Then
                        str1 = "<GrsTrnOverBank>" & Val(rs.Fields("FIG_12").Value & "") & "</GrsTrnOverBank>"
                        sw.WriteLine(str1)
                    End If

                    If Val(rs.Fields("FIG_11").Value & "") <> 0 Then
                        str1 = "<GrsTrnOverAnyOthMode>" & Val(rs.Fields("FIG_11").Value & "") & "</GrsTrnOverAnyOthMode>"
                        sw.WriteLine(str1)
                    End If

                    str1 = "<TotPersumptiveInc44AD>" & Val(rs.Fields("FIG_2").Value & "") & "</TotPersumptiveInc44AD>"
                    sw.WriteLine(str1)

                    ' The name and city columns are read as numbers. Text that does not start with
                    ' a number gives 0 through Val, so its element is skipped.
                    If Val(rs.Fields("name").Value & "") <> 0 Then
                        str1 = "<PersumptiveInc44AD6Per>" & Val(rs.Fields("name").Value & "") & "</PersumptiveInc44AD6Per>"
                        sw.WriteLine(str1)
                    End If

                    If Val(rs.Fields("city").Value & "") <> 0 Then
                        str1 = "<PersumptiveInc44AD8Per>" & Val(rs.Fields("city").Value & "") & "</PersumptiveInc44AD8Per>"
                        sw.WriteLine(str1)
                    End If

                    str1 = "</PersumptiveInc44AD>"
                    sw.WriteLine(str1)
                End If
                rs.Close()

                rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and fig_2='44ADA' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                    While Not rs.EOF
                        str1 = "<NatOfBus44ADA>"
                        sw.WriteLine(str1)

                        str1 = "<NameOfBusiness>" & System.Security.SecurityElement.Escape(rs.Fields("descr").Value & "") & "</NameOfBusiness>"
                        sw.WriteLine(str1)

                        str1 = "<CodeADA>" & rs.Fields("fig_1").Value & "</CodeADA>"
                        sw.WriteLine(str1)

                        str1 = "</NatOfBus44ADA>"
                        sw.WriteLine(str1)
                        rs.MoveNext()
                    End While
                End If
                rs.Close()

                rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='F4S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    ' fig_10 is kept outside the XML here and later written and subtracted in the
                    ' 44AE totals. With no F4S row it stays 0.
                    CreditOnReceipt = Val(rs.Fields("fig_10").Value & "")
                    str1 = "<PersumptiveInc44ADA>"
                    sw.WriteLine(str1)

                    ' The descr and grp columns of the F4S row are read as numbers, not as text.
                    str1 = "<GrsReceipt>" & Val(rs.Fields("descr").Value & "") & "</GrsReceipt>"
                    sw.WriteLine(str1)

                    str1 = "<TotPersumptiveInc44ADA>" & Val(rs.Fields("grp").Value & "") & "</TotPersumptiveInc44ADA>"
                    sw.WriteLine(str1)

                    str1 = "</PersumptiveInc44ADA>"
                    sw.WriteLine(str1)
                End If
                rs.Close()

                rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' and fig_2='44AE' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                    While Not rs.EOF
                        str1 = "<NatOfBus44AE>"
                        sw.WriteLine(str1)

                        str1 = "<NameOfBusiness>" & System.Security.SecurityElement.Escape(rs.Fields("descr").Value & "") & "</NameOfBusiness>"
                        sw.WriteLine(str1)

                        str1 = "<CodeAE>" & rs.Fields("fig_1").Value & "</CodeAE>"
                        sw.WriteLine(str1)

                        str1 = "</NatOfBus44AE>"
                        sw.WriteLine(str1)
                        rs.MoveNext()
                    End While
                End If
                rs.Close()

                ' Both totals are declared inside the marker branch, so they restart at 0 each
                ' time the marker line is met.
                Dim TotMonths As Double = 0
                Dim GoodsCarrige As Double = 0
                ' Each VEHTN row in efile becomes one GoodsDtlsUs44AE block.
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND TYPE='VEHTN'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                    While Not rs.EOF
                        str1 = "<GoodsDtlsUs44AE>"
                        sw.WriteLine(str1)

                        str1 = "<RegNumberGoodsCarriage>" & System.Security.SecurityElement.Escape(rs.Fields("txt1").Value & "") & "</RegNumberGoodsCarriage>"
                        sw.WriteLine(str1)

                        ' These values are upper-cased but not escaped, unlike the registration
                        ' number.
                        str1 = "<OwnedLeasedHiredFlag>" & UCase(rs.Fields("txt2").Value & "") & "</OwnedLeasedHiredFlag>"
                        sw.WriteLine(str1)

                        str1 = "<TonnageCapacity>" & UCase(rs.Fields("txt3").Value & "") & "</TonnageCapacity>"
                        sw.WriteLine(str1)

                        str1 = "<HoldingPeriod>" & UCase(rs.Fields("txt4").Value & "") & "</HoldingPeriod>"
                        sw.WriteLine(str1)

                        ' txt4 and txt5 are added as numbers. Val reads a blank value as 0.
                        TotMonths += Val(rs.Fields("txt4").Value & "")

                        str1 = "<PresumptiveIncome>" & UCase(rs.Fields("txt5").Value & "") & "</PresumptiveIncome>"
                        sw.WriteLine(str1)

                        GoodsCarrige += Val(rs.Fields("txt5").Value & "")

                        str1 = "</GoodsDtlsUs44AE>"
                        sw.WriteLine(str1)
                        rs.MoveNext()
                    End While

                    ' The totals are written only when at least one vehicle row exists.
                    sw.WriteLine("<TotalNumOfMonths>" & TotMonths & "</TotalNumOfMonths>")
                    sw.WriteLine("<TotalPrsumptvIncUs44EGoods>" & GoodsCarrige & "</TotalPrsumptvIncUs44EGoods>")
                    ' Both goods totals carry the same sum. For example, txt5 values "7500" and
                    ' "5000" give 12500 in each.
                    sw.WriteLine("<TotalPrsumptvIncGCUs44E>" & GoodsCarrige & "</TotalPrsumptvIncGCUs44E>")
                    sw.WriteLine("<SalRemrtnToPartnerFirm>" & CreditOnReceipt & "</SalRemrtnToPartnerFirm>")
                    ' Minus binds tighter than &, so the difference is computed before the text
                    ' join. For example, 12500 with CreditOnReceipt 2000 writes 10500.
                    sw.WriteLine("<TotalPrsumptvIncUs44E>" & GoodsCarrige - CreditOnReceipt & "</TotalPrsumptvIncUs44E>")
                End If
                rs.Close()
                ' The marker line is written after the inserted blocks, so the new elements come
                ' before it.
                sw.WriteLine(str)
            Else
                sw.WriteLine(str)
            End If
        End While
        Catch
            sr.Close()
            sw.Close()
            System.IO.File.Delete(ClientPath & "_Dup")
            Throw
        End Try
        ' Closing flushes the writer and releases ClientPath, which CopyTo needs before it can
        ' overwrite the file.
        sr.Close()
        sw.Close()
        Dim objfiles As New System.IO.FileInfo(ClientPath & "_Dup")
        ' Overwrite is True so the existing ClientPath is replaced. The copy is then deleted so no
        ' "_Dup" file is left behind.
        Dim returnedfiles As System.IO.FileInfo = objfiles.CopyTo(ClientPath, True)
        objfiles.Delete()

    End Sub

    Private Sub CorrTrading()
        ' Mid takes the first four characters of GlYear and Val turns them into a year; text
        ' starting "2012" gives 2012 and exits. Non-numeric text gives 0 and also exits.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            Exit Sub
        End If
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim str As String
        While sr.Peek > -1
            str = sr.ReadLine
            ' The match is case-insensitive and also hits a line with the closing tag alone.
            If InStr(str, "TradingConcern") Then
                While sr.Peek > -1
                    ' Or works on the integer InStr results, so any nonzero position means one of
                    ' the four tags is on the line and it is dropped.
                    If InStr(str, "PrevYrConsum") Or InStr(str, "PrevyrManfact") Or InStr(str, "yldFinisProd") Or InStr(str, "PercentYld") Then
                    Else
                        sw.WriteLine(str)
                    End If
                    ' The closing line is written first by the check above, then the inner loop
                    ' ends. Lines outside the block are copied unchanged.
                    If InStr(str, "/TradingConcern") Then
                        Exit While
                    End If
                    str = sr.ReadLine
                End While
            Else
                sw.WriteLine(str)
            End If
        End While
        sr.Close()
        sw.Close()
        ' This follows the same copy-back step as Pres_2019, but without a Try, so the streams
        ' stay open if an earlier step throws.
        Dim objfiles As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim returnedfiles As System.IO.FileInfo = objfiles.CopyTo(ClientPath, True)
        objfiles.Delete()
    End Sub

    ''' <summary>
    ''' Computes the business loss to set off against speculative income and appends a
    ''' BusSetoffCurrYr block to the "_Dup" file.
    ''' </summary>
    Private Sub FillBusLoss_2014()
        Dim LossSet As Double = 0
        Dim CurYrIncomeSpec As Double = 0
        Dim CurYrSpecLoss As Double = 0
        Dim TotLossSetoff As Double = 0

        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_PGBP where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' A negative FIG_A37 becomes a positive loss amount, for example -50000 gives 50000. A
            ' zero or positive value leaves LossSet at 0.
            If Val(rs.Fields("FIG_A37").Value & "") < 0 Then
                LossSet = Val(rs.Fields("FIG_A37").Value & "") * -1
            End If
            If Val(rs.Fields("FIG_A37").Value & "") < 0 Then
                LossSet = Val(rs.Fields("FIG_A37").Value & "") * -1
            End If
            ' Only positive speculative income is used; zero or negative stays 0.
            If Val(rs.Fields("FIG_2615").Value & "") > 0 Then
                CurYrIncomeSpec = Val(rs.Fields("FIG_2615").Value & "")
            End If
        End If
        rs.Close()
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' The SP35 num3 figure is used only when positive, and it feeds the SpecifiedInc
            ' block.
            If Val(rs.Fields("num3").Value & "") > 0 Then
                CurYrSpecLoss = Val(rs.Fields("num3").Value & "")
            End If
        End If
        rs.Close()
        ' The block is appended to the "_Dup" file without reading ClientPath. Whatever is already
        ' in "_Dup" stays ahead of it.
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim strsql As String
        strsql = ""
        ' For years 2020 and later, a LifeInsBusIncRefrdSec115B block with zero figures is added
        ' first.
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            sw.WriteLine("<LifeInsBusIncRefrdSec115B>")
            sw.WriteLine("<NetProfitLossRfrdSec115B>" & "0" & "</NetProfitLossRfrdSec115B>")
            sw.WriteLine("<LifeInsBusIncUs115B>" & "0" & "</LifeInsBusIncUs115B>")
            sw.WriteLine("</LifeInsBusIncRefrdSec115B>")
        End If
        sw.WriteLine("<BusSetoffCurrYr>")
        sw.WriteLine("<LossSetOffOnBusLoss>" & LossSet & "</LossSetOffOnBusLoss>")

        sw.WriteLine("<SpeculativeInc>")
        sw.WriteLine("<IncOfCurYrUnderThatHead>" & CurYrIncomeSpec & "</IncOfCurYrUnderThatHead>")
        ' The set-off is the smaller of loss and income. For example, loss 50000 with income 30000
        ' sets off 30000 and leaves 0. Loss 10000 with income 30000 sets off 10000 and leaves
        ' 20000.
        If LossSet > 0 Then
            If LossSet >= CurYrIncomeSpec Then
                sw.WriteLine("<BusLossSetoff>" & CurYrIncomeSpec & "</BusLossSetoff>")
                sw.WriteLine("<IncOfCurYrAfterSetOff>" & 0 & "</IncOfCurYrAfterSetOff>")
                TotLossSetoff = CurYrIncomeSpec
            Else
                sw.WriteLine("<BusLossSetoff>" & LossSet & "</BusLossSetoff>")
                sw.WriteLine("<IncOfCurYrAfterSetOff>" & CurYrIncomeSpec - LossSet & "</IncOfCurYrAfterSetOff>")
                TotLossSetoff = LossSet
            End If
        Else
            sw.WriteLine("<BusLossSetoff>" & 0 & "</BusLossSetoff>")
            sw.WriteLine("<IncOfCurYrAfterSetOff>" & CurYrIncomeSpec & "</IncOfCurYrAfterSetOff>")
        End If
        sw.WriteLine("</SpeculativeInc>")
        ' Specified income takes no business-loss set-off, so its after-set-off figure equals its
        ' income.
        sw.WriteLine("<SpecifiedInc>")
        sw.WriteLine("<IncOfCurYrUnderThatHead>" & CurYrSpecLoss & "</IncOfCurYrUnderThatHead>")
        sw.WriteLine("<BusLossSetoff>" & 0 & "</BusLossSetoff>")
        sw.WriteLine("<IncOfCurYrAfterSetOff>" & CurYrSpecLoss & "</IncOfCurYrAfterSetOff>")
        sw.WriteLine("</SpecifiedInc>")

        ' For years 2019 and later, a ProfGainUs115B block with all figures 0 is written.
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            sw.WriteLine("<ProfGainUs115B>")
            sw.WriteLine("<IncOfCurYrUnderThatHead>" & 0 & "</IncOfCurYrUnderThatHead>")
            sw.WriteLine("<BusLossSetoff>" & 0 & "</BusLossSetoff>")
            sw.WriteLine("<IncOfCurYrAfterSetOff>" & 0 & "</IncOfCurYrAfterSetOff>")
            sw.WriteLine("</ProfGainUs115B>")
        End If

        sw.WriteLine("<TotLossSetOffOnBus>" & TotLossSetoff & "</TotLossSetOffOnBus>")
        ' The unused loss is LossSet minus the amount set off. For example, 50000 - 30000 = 20000.
        ' When LossSet is 0 both totals are 0.
        sw.WriteLine("<LossRemainSetOffOnBus>" & LossSet - TotLossSetoff & "</LossRemainSetOffOnBus>")
        sw.WriteLine("</BusSetoffCurrYr>")
        ' Closing the writer flushes the text and closes fs1 as well.
        sw.Close()
    End Sub
End Class
