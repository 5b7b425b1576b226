' These routines build an XML return piece by piece in a side file named ClientPath plus "_Dup".
' Each one opens that file in append mode, writes its lines and closes the writer at its end, so
' the order of calls is the order of output. GenGST, GenAL and FillBusLoss_2014 read rows for
' Glcode through the shared ADODB connection con and turn them into schedule elements.
' edfunGeneral_1 copies a matching line from ClientPath into the side file and can then replace
' ClientPath with it. edfunGeneral_WL appends one literal line.
Imports ADODB
Imports System.IO
Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Writes the GST turnover block, one entry per efile row of type GSTR. The side file is
    ''' opened, and created if absent, before the year check, even when nothing gets written.
    ''' </summary>
    Private Sub GenGST()
        Dim cntrBreak As Boolean = True
        Dim DupName As String = ClientPath & "_Dup"

        Dim fsFileStream As New FileStream(DupName, FileMode.Append)
        Dim objStreamWriter As New StreamWriter(fsFileStream)
        Dim ch As String = ""
        Dim rs As New Recordset

        rs.CursorLocation = CursorLocationEnum.adUseClient

        ' Mid takes the first four characters of GlYear, so "2018-19" gives 2018 and the routine
        ' skips. The jump also passes rs.Close, because the recordset was never opened on this
        ' path.
        If Val(Mid(GlYear, 1, 4)) < 2019 Then GoTo Exit_Sub


        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Doubling single quotes keeps Glcode inside the SQL literal. A client-side static cursor
        ' is what makes RecordCount hold the real row count.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'GSTR'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            ' The wrapper is written whenever any row exists. If every row has an empty txt1, an
            ' empty ScheduleGST element results.
            objStreamWriter.WriteLine("<ScheduleGST>")
            Do While Not rs.EOF
                ' Appending "" turns a DBNull field into an empty string, so rows with no GSTIN
                ' are dropped without an error.
                If rs.Fields("txt1").Value & "" <> "" Then
                    objStreamWriter.WriteLine("<TurnoverGrsRcptForGSTIN>")
                    objStreamWriter.WriteLine("<GSTINNo>" & rs.Fields("txt1").Value & "" & "</GSTINNo>")
                    objStreamWriter.WriteLine("<AmtTurnGrossRcptGSTIN>" & rs.Fields("txt2").Value & "" & "</AmtTurnGrossRcptGSTIN>")
                    objStreamWriter.WriteLine("</TurnoverGrsRcptForGSTIN>")

                End If
                rs.MoveNext()
            Loop
            objStreamWriter.WriteLine("</ScheduleGST>")

        End If
        rs.Close()

Exit_Sub:
        objStreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Writes the asset and liability schedule from ret_taxauditnew rows of type Sch_AL, reading
    ''' the figures first and writing only afterwards.
    ''' </summary>
    Private Sub GenAL()
        Dim DupName As String = ClientPath & "_Dup"

        Dim fsFileStream As New FileStream(DupName, FileMode.Append)
        Dim objStreamWriter As New StreamWriter(fsFileStream)
        Dim ch As String = ""

        Dim rsAL As New Recordset
        rsAL.CursorLocation = CursorLocationEnum.adUseClient

        Dim i_1 As Double = 0, i_2 As Double = 0, i_3 As Double = 0, i_4 As Double = 0
        Dim i_5 As Double = 0, i_6 As Double = 0, i_7 As Double = 0, i_8 As Double = 0
        Dim i_9 As Double = 0, i_10 As Double = 0, i_11 As Double = 0, i_12 As Double = 0


        rsAL.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='Sch_AL' order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsAL.RecordCount > 0 Then
            rsAL.MoveFirst()

            Do While Not rsAL.EOF
                ' Maps slno 3, 4 and 7 to 16 onto i_1 to i_12. Rows with any other slno are
                ' ignored, and when an slno repeats, the last row read wins.
                Select Case Val(rsAL.Fields("slno").Value & "")
                    Case 3
                        i_1 = Val(rsAL.Fields("figure").Value & "")
                    Case 4
                        i_2 = Val(rsAL.Fields("figure").Value & "")
                    Case 7
                        i_3 = Val(rsAL.Fields("figure").Value & "")
                    Case 8
                        i_4 = Val(rsAL.Fields("figure").Value & "")
                    Case 9
                        i_5 = Val(rsAL.Fields("figure").Value & "")
                    Case 10
                        i_6 = Val(rsAL.Fields("figure").Value & "")
                    Case 11
                        i_7 = Val(rsAL.Fields("figure").Value & "")
                    Case 12
                        i_8 = Val(rsAL.Fields("figure").Value & "")
                    Case 13
                        i_9 = Val(rsAL.Fields("figure").Value & "")
                    Case 14
                        i_10 = Val(rsAL.Fields("figure").Value & "")
                    Case 15
                        i_11 = Val(rsAL.Fields("figure").Value & "")
                    Case 16
                        i_12 = Val(rsAL.Fields("figure").Value & "")
                End Select
                rsAL.MoveNext()
            Loop

        End If
        rsAL.Close()
        rsAL = Nothing

        ' The block is written only for years from 2017 on and only when some figure is set. i_3
        ' is tested with > 0, so if only i_3 holds a value, such as -500, the block is skipped.
        If Not ((i_1 <> 0 Or i_2 <> 0 Or i_3 > 0 Or i_4 <> 0 Or i_5 <> 0 Or i_6 <> 0 Or i_7 <> 0 Or i_8 <> 0 Or i_9 <> 0 Or i_10 <> 0 Or i_11 <> 0 Or i_12 <> 0) And Val(Mid(GlYear, 1, 4)) >= 2017) Then
            GoTo Exit_Sub
        End If

        ch = "<ScheduleAL>"
        objStreamWriter.WriteLine(ch)


        ch = "<ImmovableAssetLand>" & i_1 & "</ImmovableAssetLand>"
        objStreamWriter.WriteLine(ch)

        ch = "<ImmovableAssetBuilding>" & i_2 & "</ImmovableAssetBuilding>"
        objStreamWriter.WriteLine(ch)

        ' MovableAsset wraps i_3 to i_11. The total inside it is the figure stored at slno 15, not
        ' a sum computed here.
        ch = "<MovableAsset>"
        objStreamWriter.WriteLine(ch)

        ch = "<DepositsInBank>" & i_3 & "</DepositsInBank>"
        objStreamWriter.WriteLine(ch)

        ch = "<SharesAndSecurities>" & i_4 & "</SharesAndSecurities>"
        objStreamWriter.WriteLine(ch)

        ch = "<InsurancePolicies>" & i_5 & "</InsurancePolicies>"
        objStreamWriter.WriteLine(ch)

        ch = "<LoansAndAdvancesGiven>" & i_6 & "</LoansAndAdvancesGiven>"
        objStreamWriter.WriteLine(ch)

        ch = "<CashInHand>" & i_7 & "</CashInHand>"
        objStreamWriter.WriteLine(ch)

        ch = "<JewelleryBullionEtc>" & i_8 & "</JewelleryBullionEtc>"
        objStreamWriter.WriteLine(ch)

        ch = "<ArchCollDrawPaintSulpArt>" & i_9 & "</ArchCollDrawPaintSulpArt>"
        objStreamWriter.WriteLine(ch)

        ch = "<VehiclYachtsBoatsAircrafts>" & i_10 & "</VehiclYachtsBoatsAircrafts>"
        objStreamWriter.WriteLine(ch)

        ch = "<TotalImmovablMovablAssets>" & i_11 & "</TotalImmovablMovablAssets>"
        objStreamWriter.WriteLine(ch)

        ch = "</MovableAsset>"
        objStreamWriter.WriteLine(ch)

        ch = "<LiabilityInRelatAssets>" & i_12 & "</LiabilityInRelatAssets>"
        objStreamWriter.WriteLine(ch)

        ch = "</ScheduleAL>"
        objStreamWriter.WriteLine(ch)

Exit_Sub:
        objStreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Works out how much of the business loss is set off against speculative income and then
    ''' against specified income, and writes the result as BusSetoffCurrYr.
    ''' </summary>
    Private Sub FillBusLoss_2014()

        Dim l_10 As Double = 0, l_15 As Double = 0, l_16 As Double = 0, adjLoss As Double = 0

        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient

        rs.Open("select * from ret_PGBP where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' Only the first ret_PGBP row for the code is read.
        If rs.RecordCount > 0 Then
            ' A negative FIG_A37 becomes a positive loss amount in l_10. Otherwise l_10 stays 0,
            ' and only positive FIG_2615 and num3 values are taken as income.
            If Val(rs.Fields("FIG_A37").Value & "") < 0 Then
                l_10 = Val(rs.Fields("FIG_A37").Value & "") * (-1)
            End If

            If Val(rs.Fields("FIG_A37").Value & "") < 0 Then
                l_10 = Val(rs.Fields("FIG_A37").Value & "") * (-1)
            End If

            If Val(rs.Fields("FIG_2615").Value & "") > 0 Then
                l_15 = Val(rs.Fields("FIG_2615").Value & "")
            End If
        End If
        rs.Close()


        ' The same Recordset object is reopened after Close, keeping its client cursor setting.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            If Val(rs.Fields("num3").Value & "") > 0 Then
                l_16 = Val(rs.Fields("num3").Value & "")
            End If
        End If
        rs.Close()

        Dim DupName As String = ClientPath & "_Dup"

        Dim fsFileStream As New FileStream(DupName, FileMode.Append)
        Dim objStreamWriter As New StreamWriter(fsFileStream)
        Dim ch As String = ""

        objStreamWriter.WriteLine("<BusSetoffCurrYr>")

        objStreamWriter.WriteLine("<LossSetOffOnBusLoss>" & l_10 & "</LossSetOffOnBusLoss>")

        objStreamWriter.WriteLine("<SpeculativeInc>")

        objStreamWriter.WriteLine("<IncOfCurYrUnderThatHead>" & l_15 & "</IncOfCurYrUnderThatHead>")
        ' Speculative set-off is the smaller of l_10 and l_15. With l_10 = 1000 and l_15 = 300,
        ' the set-off is 300, the income left is 0 and adjLoss becomes 300. With l_10 = 200, the
        ' set-off is 200 and the income left is 100.
        If l_10 > 0 Then
            If l_10 >= l_15 Then
                objStreamWriter.WriteLine("<BusLossSetoff>" & l_15 & "</BusLossSetoff>")
                objStreamWriter.WriteLine("<IncOfCurYrAfterSetOff>" & 0 & "</IncOfCurYrAfterSetOff>")

                adjLoss = l_15
            Else
                objStreamWriter.WriteLine("<BusLossSetoff>" & l_10 & "</BusLossSetoff>")
                objStreamWriter.WriteLine("<IncOfCurYrAfterSetOff>" & l_15 - l_10 & "</IncOfCurYrAfterSetOff>")

                adjLoss = l_10
            End If
        Else
            objStreamWriter.WriteLine("<BusLossSetoff>" & 0 & "</BusLossSetoff>")
            objStreamWriter.WriteLine("<IncOfCurYrAfterSetOff>" & l_15 & "</IncOfCurYrAfterSetOff>")
        End If

        objStreamWriter.WriteLine("</SpeculativeInc>")

        objStreamWriter.WriteLine("<SpecifiedInc>")

        objStreamWriter.WriteLine("<IncOfCurYrUnderThatHead>" & l_16 & "</IncOfCurYrUnderThatHead>")
        ' The loss still unused, l_10 - adjLoss, is set against l_16. Continuing with 700 left: if
        ' l_16 = 500, the set-off is 500 and adjLoss becomes 800; if l_16 = 900, the set-off is
        ' 700, 200 of income is left and adjLoss becomes 1000. With no loss and no income, 0 >= 0
        ' takes the first branch.
        If l_10 - adjLoss >= l_16 Then
            objStreamWriter.WriteLine("<BusLossSetoff>" & l_16 & "</BusLossSetoff>")
            objStreamWriter.WriteLine("<IncOfCurYrAfterSetOff>" & 0 & "</IncOfCurYrAfterSetOff>")
            adjLoss = adjLoss + l_16
        Else
            objStreamWriter.WriteLine("<BusLossSetoff>" & l_10 - adjLoss & "</BusLossSetoff>")
            objStreamWriter.WriteLine("<IncOfCurYrAfterSetOff>" & l_16 - (l_10 - adjLoss) & "</IncOfCurYrAfterSetOff>")
            adjLoss = l_10
        End If

        objStreamWriter.WriteLine("</SpecifiedInc>")

        objStreamWriter.WriteLine("<TotLossSetOffOnBus>" & adjLoss & "</TotLossSetOffOnBus>")

        ' The loss not absorbed by either head. In the 500 case above it is 1000 - 800 = 200.
        objStreamWriter.WriteLine("<LossRemainSetOffOnBus>" & l_10 - adjLoss & "</LossRemainSetOffOnBus>")

        objStreamWriter.WriteLine("</BusSetoffCurrYr>")

        objStreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Scans ClientPath and appends the first line that contains FindStr, compared without regard
    ''' to case. If no line matches, nothing is appended.
    ''' </summary>
    Private Sub edfunGeneral_1(ByVal FindStr As String, Optional ByVal flg As Boolean = False)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim DupName As String = ClientPath & "_Dup"

        Dim fsFileStream As New FileStream(DupName, FileMode.Append)
        Dim objStreamWriter As New StreamWriter(fsFileStream)


        ' Closing this reader at the end also closes _sourceStream, which frees ClientPath before
        ' flg overwrites it.
        Dim file As StreamReader = New StreamReader(_sourceStream)

        Dim data As String
        Do While file.Peek > -1

            data = file.ReadLine()

            If InStr(data, FindStr, CompareMethod.Text) <> 0 Then
                objStreamWriter.WriteLine(data)
                Exit Do
            End If
        Loop
        file.Close()
        objStreamWriter.Close()

        ' This runs after the writer is closed, so everything written is on disk before the copy.
        ' Copying _Dup over ClientPath and then deleting _Dup means later appends begin a fresh
        ' side file.
        If flg Then
            Dim sFileName As New FileInfo(ClientPath & "_Dup")
            Dim copy As FileInfo = sFileName.CopyTo(ClientPath, True)

            sFileName.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Appends FindStr verbatim as a single line of the side file.
    ''' </summary>
    Private Sub edfunGeneral_WL(ByVal FindStr As String)

        Dim DupName As String = ClientPath & "_Dup"

        Dim fsFileStream As New FileStream(DupName, FileMode.Append)
        Dim objStreamWriter As New StreamWriter(fsFileStream)

        objStreamWriter.WriteLine(FindStr)
        objStreamWriter.Close()

    End Sub

End Class
