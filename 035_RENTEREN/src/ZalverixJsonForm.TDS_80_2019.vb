' Writes parts of a tax return as XML-like text lines appended to the file at ClientPath plus
' "_Dup". FillTDS2019 builds the ScheduleTDS2 section from ret_taxes rows. edfunGeneral_80_2019
' copies one tagged block out of the original ClientPath file and reorders some of its lines. Both
' methods append to the same file, so the order in which callers run them sets the order of
' sections there.
Imports ADODB
Imports System.IO
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Emits one TDSOthThanSalaryDtls entry per matching row, and the section total is the sum of
    ''' the claimed amounts. Nothing is written when no rows match.
    ''' </summary>
    Private Sub FillTDS2019()
        Dim TDsTotal As Double = 0
        ' Append mode keeps whatever earlier steps already wrote to the duplicate file.
        Dim fsZipFile As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim FsZipWriter As New StreamWriter(fsZipFile)
        Dim strTemp As String = ""
        Dim rsTmp As New Recordset
        Try
        rsTmp.CursorLocation = CursorLocationEnum.adUseClient
        ' Only rows with a nonzero bank_amt or circle are selected. Appending "" before Val turns
        ' a Null column into an empty string, which Val reads as 0. Glcode has its quotes doubled
        ' so it fits inside the SQL literal.
        rsTmp.Open("select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsTmp.RecordCount > 0 Then
            strTemp = "<ScheduleTDS2>"
            FsZipWriter.WriteLine(strTemp)
            rsTmp.MoveFirst()
            Do While Not rsTmp.EOF
                strTemp = "<TDSOthThanSalaryDtls>"
                FsZipWriter.WriteLine(strTemp)
                strTemp = "<TDSCreditName>S</TDSCreditName>"
                FsZipWriter.WriteLine(strTemp)
                strTemp = "<TANOfDeductor>" & rsTmp!tan & "</TANOfDeductor>"
                FsZipWriter.WriteLine(strTemp)
                ' The brought-forward year and amount appear only when the circle column holds a
                ' positive value.
                If Val(rsTmp!Circle & "") > 0 Then
                    strTemp = "<DeductedYr>" & rsTmp!year & "" & "</DeductedYr>"
                    FsZipWriter.WriteLine(strTemp)
                    strTemp = "<BroughtFwdTDSAmt>" & Val(rsTmp!Circle & "") & "</BroughtFwdTDSAmt>"
                    FsZipWriter.WriteLine(strTemp)
                End If
                strTemp = "<TaxDeductCreditDtls>"
                FsZipWriter.WriteLine(strTemp)

                If Val(rsTmp!bank_amt & "") > 0 Then
                    strTemp = "<TaxDeductedOwnHands>" & Val(rsTmp!bank_amt & "") & "</TaxDeductedOwnHands>"
                    FsZipWriter.WriteLine(strTemp)
                End If

                strTemp = "<TaxClaimedOwnHands>" & Val(rsTmp!last_amt & "") & "</TaxClaimedOwnHands>"
                FsZipWriter.WriteLine(strTemp)
                ' The running total adds last_amt, the amount claimed, not the amount deducted.
                TDsTotal = TDsTotal + Val(rsTmp!last_amt & "")
                strTemp = "</TaxDeductCreditDtls>"
                FsZipWriter.WriteLine(strTemp)
                strTemp = "<GrossAmount>" & Val(rsTmp!amt_recd & "") & "</GrossAmount>"
                FsZipWriter.WriteLine(strTemp)
                If Trim(rsTmp!s_wift & "") <> "" Then
                    strTemp = "<HeadOfIncome>" & rsTmp!s_wift & "" & "</HeadOfIncome>"
                    FsZipWriter.WriteLine(strTemp)
                End If

                ' In VB, + and - bind tighter than &, so the sum is computed before it is joined
                ' to the tags. For example, circle 500 plus bank_amt 1000 minus last_amt 1200
                ' gives 300.
                strTemp = "<AmtCarriedFwd>" & Val(rsTmp!Circle & "") + Val(rsTmp!bank_amt & "") - Val(rsTmp!last_amt & "") & "</AmtCarriedFwd>"
                FsZipWriter.WriteLine(strTemp)

                strTemp = "</TDSOthThanSalaryDtls>"
                FsZipWriter.WriteLine(strTemp)


                rsTmp.MoveNext()
            Loop
            strTemp = "<TotalTDSonOthThanSals>" & TDsTotal & "</TotalTDSonOthThanSals>"
            FsZipWriter.WriteLine(strTemp)
            strTemp = "</ScheduleTDS2>"
            FsZipWriter.WriteLine(strTemp)
        End If

        Finally
            ' Closing the writer also closes the file stream under it, so the appended text is
            ' flushed even if the query throws.
            If rsTmp.State = ObjectStateEnum.adStateOpen Then rsTmp.Close()
            FsZipWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Copies only the block that opens at the first line containing StartStr. Lines outside such a
    ''' block are read but never written.
    ''' </summary>
    Private Sub edfunGeneral_80_2019(ByVal StartStr As String, ByVal EndStr As String)
        Dim i As Integer
        Dim strLine As String
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fsZipFile As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim FsZipWriter As New StreamWriter(fsZipFile)
        Dim FsZipReader As New StreamReader(_sourceStream)
        Try

        Dim FoundDesc As String
        Dim DescStartStr As String
        Dim Desc As String
        Dim DescEndStr As String
        Dim KeepLine1 As String = ""
        Dim KeepLine2 As String = ""
        Dim KeepLine3 As String = ""
        Dim Keepline4 As String = ""
        While FsZipReader.Peek > -1


            strLine = FsZipReader.ReadLine
            ' InStr returns a position, so any nonzero match counts as true. The match is
            ' case-insensitive and can fall anywhere in the line.
            If InStr(strLine, StartStr, CompareMethod.Text) Then
                FsZipWriter.WriteLine(strLine)
                ' The four lines after the start line are held back and written just before the
                ' end line.
                KeepLine1 = FsZipReader.ReadLine
                KeepLine2 = FsZipReader.ReadLine
                KeepLine3 = FsZipReader.ReadLine
                Keepline4 = FsZipReader.ReadLine
                strLine = FsZipReader.ReadLine
                Do
                    FsZipWriter.WriteLine(strLine)

                    strLine = FsZipReader.ReadLine
                    FsZipWriter.WriteLine(strLine)

                    strLine = FsZipReader.ReadLine
                    FsZipWriter.WriteLine(strLine)

                    ' These four lines of each entry are held and written after that entry's
                    ' </AddressDetail> line, which moves them below the address.
                    strLine = FsZipReader.ReadLine
                    DescStartStr = strLine

                    strLine = FsZipReader.ReadLine
                    Desc = strLine

                    strLine = FsZipReader.ReadLine
                    DescEndStr = strLine

                    strLine = FsZipReader.ReadLine
                    FoundDesc = strLine

                    ' Lines are copied up to and including the first one holding </AddressDetail>.
                    ' The Nothing check stops the loop at end of file.
                    Do Until strLine Is Nothing OrElse InStr(strLine, "</AddressDetail>", CompareMethod.Text)
                        strLine = FsZipReader.ReadLine
                        FsZipWriter.WriteLine(strLine)
                    Loop
                    FsZipWriter.WriteLine(DescStartStr)
                    FsZipWriter.WriteLine(Desc)
                    FsZipWriter.WriteLine(DescEndStr)
                    FsZipWriter.WriteLine(FoundDesc)

                    strLine = FsZipReader.ReadLine
                    FsZipWriter.WriteLine(strLine)

                    ' This line is either the closing tag or the first line of the next entry,
                    ' which the next pass writes out.
                    strLine = FsZipReader.ReadLine

                    If strLine Is Nothing OrElse InStr(strLine, EndStr, CompareMethod.Text) Then
                        Exit Do
                    End If
                Loop

                FsZipWriter.WriteLine(KeepLine1)
                FsZipWriter.WriteLine(KeepLine2)
                FsZipWriter.WriteLine(KeepLine3)
                FsZipWriter.WriteLine(Keepline4)
                ' At end of file strLine is Nothing, so InStr returns 0 and no end line is
                ' written.
                If InStr(strLine, EndStr, CompareMethod.Text) Then
                    FsZipWriter.WriteLine(strLine)
                End If
                i = 1

            End If

        End While
        Finally
            ' Closing the reader also closes _sourceStream.
            FsZipReader.Close()
            FsZipWriter.Close()
        End Try
    End Sub
End Class
