' Copies and reshapes XML-style lines from the file at ClientPath into a companion file named
' ClientPath & "_Dup". Two routines copy the blocks between a start and an end marker, moving or
' dropping certain child lines on the way. A third writes bank-account elements from database
' rows, and a fourth appends a single line. Each routine reopens the _Dup file in append mode, so
' the output order is the order in which the caller invokes them. The module holds the shared
' state: GlYear, whose first four characters select the layout, the query key Glcode and the
' connection con, plus path, code and date helpers.
Imports System.IO

Partial Public Class Zalverix7Form
    Inherits Form


    ''' <summary>
    ''' Scans the source up to the close tag of the chosen schedule (TempSEC 1 is TDS2, 2 is TDS3).
    ''' For each line that contains StartStr but not EndStr, it writes the block with its first few
    ''' child lines moved after the employer block. Lines outside such blocks are read and
    ''' discarded.
    ''' </summary>
    Private Sub edfunGeneral_TDS2_2014(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)
        ' The source is reopened on every call, so each call scans from the top of the file.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        ' Append mode keeps whatever earlier calls already wrote to _Dup.
        Dim temp_file As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim wrTemp As New StreamWriter(temp_file)

        Dim source_file As New System.IO.StreamReader(_sourceStream)
        Dim Inline As String
        Dim Temp1 As String = ""
        Dim Temp2 As String = ""
        Dim Temp3 As String = ""
        Dim TempSTR As String = ""
        Dim s4 As String = ""
        Dim s5 As String = ""
        Dim s9 As String = ""
        Dim FL8 As Boolean = False
        Dim S1_2011 As String = "<EmployerOrDeductorOrCollectDetl>"
        Dim S2_2011 As String = "</EmployerOrDeductorOrCollectDetl"
        ' From year 2018, section 2 uses the Tds3-suffixed employer tags. The closing strings have
        ' no ">", so the InStr tests below also match longer tag names that share the prefix.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            If TempSEC = 1 Then
                S1_2011 = "<EmployerOrDeductorOrCollectDetl>"
                S2_2011 = "</EmployerOrDeductorOrCollectDetl"
            ElseIf TempSEC = 2 Then
                S1_2011 = "<EmployerOrDeductorOrCollectDetlTds3>"
                S2_2011 = "</EmployerOrDeductorOrCollectDetlTds3"
            End If
        End If
        Do While source_file.Peek() > -1
            Inline = source_file.ReadLine()
            ' The schedule close tag ends the scan early. With a TempSEC other than 1 or 2, the
            ' scan runs to the end of the file.
            If TempSEC = 1 And Trim(Inline) = Trim("</ScheduleTDS2>") Then Exit Do
            If TempSEC = 2 And Trim(Inline) = Trim("</ScheduleTDS3>") Then Exit Do

            ' Comparison binds tighter than And, so this is true when StartStr occurs on the line
            ' and EndStr does not. The matching ignores case. A line holding both markers, such as
            ' a one-line element, is not treated as a block start.
            If InStr(Inline, StartStr, CompareMethod.Text) And InStr(Inline, Trim(EndStr), CompareMethod.Text) = 0 Then
                wrTemp.WriteLine(Inline)
                ' The next lines are taken by position, not by tag, so the block's children must
                ' arrive in this fixed order. Temp1 to Temp3 and TempSTR are held back and written
                ' after the employer block.
                Inline = source_file.ReadLine : Temp1 = Inline

                ' From 2018, a TDSCreditName line of S is written in its original place and
                ' cleared from Temp1 so that it is not written again.
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(Inline) = "<TDSCreditName>S</TDSCreditName>" Then
                    wrTemp.WriteLine(Inline)
                    Temp1 = ""
                End If


                Inline = source_file.ReadLine : Temp2 = Inline
                Inline = source_file.ReadLine : Temp3 = Inline
                Inline = source_file.ReadLine : TempSTR = Inline

                Inline = source_file.ReadLine : s9 = Inline

                ' When the fourth held line is the employer open tag (2018 on), that tag and the
                ' line after it go out at once. Otherwise s9 goes out at once only if it starts
                ' with the employer tag prefix.
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(TempSTR) = S1_2011 Then
                    wrTemp.WriteLine(TempSTR)
                    wrTemp.WriteLine(s9)

                    TempSTR = ""
                    s9 = ""
                Else
                    If Mid(Trim(s9), 1, Len("<EmployerOrDeductorOrCollectDetl")) = "<EmployerOrDeductorOrCollectDetl" Then
                        wrTemp.WriteLine(s9)
                        s9 = ""
                    End If
                End If


                ' Copies lines through the one that contains S2_2011, inclusive, dropping empty
                ' TDSCertificateNumber elements. The test first checks the line already in Inline,
                ' so a block whose s9 line closes the employer element copies nothing more.
                Do While InStr(Inline, S2_2011, CompareMethod.Text) = 0
                    Inline = source_file.ReadLine()
                    If Trim(Inline) <> "<TDSCertificateNumber />" Then
                        wrTemp.WriteLine(Inline)
                    End If
                Loop

                ' A year of 0 is widened to four zeros. For the third held line, from 2018 on, a
                ' year of 0 is dropped instead.
                If Trim(Temp1) = "<DeductedYr>0</DeductedYr>" Then Temp1 = "<DeductedYr>0000</DeductedYr>"
                If Trim(Temp2) = "<DeductedYr>0</DeductedYr>" Then Temp2 = "<DeductedYr>0000</DeductedYr>"
                If Trim(Temp3) = "<DeductedYr>0</DeductedYr>" Then
                    If Val(Mid(GlYear, 1, 4)) < 2018 Then
                        Temp3 = "<DeductedYr>0000</DeductedYr>"
                    Else
                        Temp3 = ""
                    End If
                End If
                ' From 2018, a zero brought-forward amount is not written.
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(TempSTR) = "<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>" Then
                    TempSTR = ""
                End If

                ' Trim removes the literal's leading spaces, so only an empty UniqueTDSCerNo
                ' element is suppressed.
                If Trim(Temp1) <> Trim("        <UniqueTDSCerNo />") Then wrTemp.WriteLine(Temp1)
                If Trim(Temp2) <> Trim("        <UniqueTDSCerNo />") Then wrTemp.WriteLine(Temp2)
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    ' Drops a DeductedYr equal to the prior year. For example, GlYear "2018-19"
                    ' gives Val 2018, and the arithmetic runs before &, so
                    ' "<DeductedYr>2017</DeductedYr>" is skipped.
                    If Trim(Temp3) = "<DeductedYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</DeductedYr>" Then Temp3 = ""
                End If

                If Temp3 <> "" Then wrTemp.WriteLine(Temp3)
                If TempSTR <> "" Then wrTemp.WriteLine(TempSTR)
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    ' From 2018 one extra line is always consumed. If it opens
                    ' TaxDeductCreditDtls, the whole credit block is copied through its closing
                    ' line. Any other line read here is not written.
                    Inline = source_file.ReadLine
                    If Trim(Inline) = "<TaxDeductCreditDtls>" Then
                        wrTemp.WriteLine(Inline)
                        Do While InStr(Inline, "</TaxDeductCreditDtls", CompareMethod.Text) = 0
                            Inline = source_file.ReadLine() : wrTemp.WriteLine(Inline)
                        Loop
                    End If
                End If

                If s4 <> "" Then wrTemp.WriteLine(s4)
                If s5 <> "" Then wrTemp.WriteLine(s5)
                If s9 <> "" Then wrTemp.WriteLine(s9)
                ' The line after the block is written only if it contains EndStr. Otherwise it is
                ' consumed without output, and scanning resumes with the line that follows it.
                Inline = source_file.ReadLine()
                If InStr(Inline, EndStr, CompareMethod.Text) Then
                    wrTemp.WriteLine(Inline)
                End If
            End If
        Loop
        ' Closing the reader also closes _sourceStream. Closing the writer flushes the appended
        ' lines to _Dup.
        source_file.Close()
        wrTemp.Close()
    End Sub


    ''' <summary>
    ''' Same scan as the TDS2 routine but with no year-based rules. Seven lines after the start line
    ''' are held. s9 goes out first when it opens the employer block, and the others follow after
    ''' that block in their original order. Only an empty UniqueTDSCerNo in Temp1 and an emptied s9
    ''' are left out.
    ''' </summary>
    Private Sub edfunGeneral_TDS3_2014(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim temp_file As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim wrTemp As New StreamWriter(temp_file)

        Dim source_file As New System.IO.StreamReader(_sourceStream)
        Dim Inline As String
        Dim Temp1 As String = ""
        Dim Temp2 As String = ""
        Dim Temp3 As String = ""
        Dim TempSTR As String = ""
        Dim s4 As String = ""
        Dim s5 As String = ""
        Dim s9 As String = ""
        Dim FL8 As Boolean = False

        Do While source_file.Peek() > -1
            Inline = source_file.ReadLine()
            If TempSEC = 1 And Trim(Inline) = Trim("</ScheduleTDS2>") Then Exit Do
            If TempSEC = 2 And Trim(Inline) = Trim("</ScheduleTDS3>") Then Exit Do

            If InStr(Inline, StartStr, CompareMethod.Text) And InStr(Inline, Trim(EndStr), CompareMethod.Text) = 0 Then
                wrTemp.WriteLine(Inline)
                Inline = source_file.ReadLine : Temp1 = Inline
                Inline = source_file.ReadLine : Temp2 = Inline
                Inline = source_file.ReadLine : Temp3 = Inline
                Inline = source_file.ReadLine : TempSTR = Inline
                Inline = source_file.ReadLine : s4 = Inline
                Inline = source_file.ReadLine : s5 = Inline
                Inline = source_file.ReadLine : s9 = Inline


                If Mid(Trim(s9), 1, Len("<EmployerOrDeductorOrCollectDetl")) = "<EmployerOrDeductorOrCollectDetl" Then
                    wrTemp.WriteLine(s9)
                    s9 = ""
                End If

                ' The prefix without ">" also matches the Tds3-suffixed closing tag.
                Do While InStr(Inline, "</EmployerOrDeductorOrCollectDetl", CompareMethod.Text) = 0
                    Inline = source_file.ReadLine()
                    If Trim(Inline) <> "<TDSCertificateNumber />" Then
                        wrTemp.WriteLine(Inline)
                    End If
                Loop

                If Trim(Temp1) <> Trim("        <UniqueTDSCerNo />") Then wrTemp.WriteLine(Temp1)

                wrTemp.WriteLine(Temp2)
                wrTemp.WriteLine(Temp3)
                wrTemp.WriteLine(TempSTR)
                wrTemp.WriteLine(s4)
                wrTemp.WriteLine(s5)
                If s9 <> "" Then wrTemp.WriteLine(s9)

                ' Cleared per block so that values from one block cannot leak into the next.
                Temp1 = "" : Temp2 = "" : Temp3 = "" : TempSTR = "" : s4 = "" : s5 = "" : s9 = ""

                Inline = source_file.ReadLine()
                If InStr(Inline, EndStr, CompareMethod.Text) Then
                    wrTemp.WriteLine(Inline)
                End If
            End If
        Loop
        source_file.Close()
        wrTemp.Close()
    End Sub


    ''' <summary>
    ''' Queries ret_Dep1 twice for Glcode with d_type NEWBA. Rows with descr YES become
    ''' PriBankDetails, and rows with descr NO become AddtnlBankDetails. All of them go inside one
    ''' BankAccountDtls wrapper. If neither query returns rows, nothing is written.
    ''' </summary>
    Private Sub WriteBankAccounts()
        Dim m_New As Integer = 0
        Dim FL_NEW As Boolean = False
        Dim temp_file As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim wrTemp As New StreamWriter(temp_file)
        Dim Gen As String = ""
        Dim df_rs As New ADODB.Recordset
        Dim df_cmd As New ADODB.Command
        df_cmd.ActiveConnection = con
        ' The single parameter is bound once and reused by both queries, since the same command
        ' object is reissued. Glcode is trimmed before binding.
        df_cmd.Parameters.Append(df_cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        ' A client-side static cursor gives a usable RecordCount for the emptiness test.
        df_rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        df_cmd.CommandText = "select * from ret_Dep1 where code = ? and d_type = " & "'NEWBA' and descr = 'YES'"
        df_rs.Open(df_cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If df_rs.RecordCount > 0 Then
            df_rs.MoveFirst()
            Do While Not df_rs.EOF
                ' FL_NEW is shared by both loops, so the wrapper and the flag line are opened only
                ' once, at the first row from either query.
                If FL_NEW = False Then
                    Gen = "<BankAccountDtls>"
                    wrTemp.WriteLine(Gen)
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        wrTemp.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                    End If
                End If
                FL_NEW = True
                Gen = "<PriBankDetails>"
                wrTemp.WriteLine(Gen)
                Gen = "<IFSCCode>" & df_rs.Fields("Fig_1").Value & "" & "</IFSCCode>"
                wrTemp.WriteLine(Gen)
                ' Only the bank name is passed through SecurityElement.Escape, which replaces
                ' XML-reserved characters. The IFSC code and account number are written as stored.
                Gen = "<BankName>" & System.Security.SecurityElement.Escape(df_rs.Fields("Fig_2").Value & "") & "</BankName>"
                wrTemp.WriteLine(Gen)
                Gen = "<BankAccountNo>" & df_rs.Fields("Fig_3").Value & "" & "</BankAccountNo>"
                wrTemp.WriteLine(Gen)
                ' CashDeposited appears only for year 2017 with a positive Fig_5. An empty field
                ' gives Val 0 and is skipped.
                If Val(Mid(GlYear, 1, 4)) = 2017 And Val(df_rs.Fields("Fig_5").Value & "") > 0 Then
                    Gen = "<CashDeposited>" & Val(df_rs.Fields("Fig_5").Value & "") & "</CashDeposited>"
                    wrTemp.WriteLine(Gen)
                End If

                ' Before 2017, a Fig_4 of exactly "Savings" maps to SAV. Any other value,
                ' including an empty one, maps to CUR.
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    Gen = "<BankAccountType>" & IIf(df_rs.Fields("Fig_4").Value & "" = "Savings", "SAV", "CUR") & "</BankAccountType>"
                    wrTemp.WriteLine(Gen)
                End If
                Gen = "</PriBankDetails>"
                wrTemp.WriteLine(Gen)
                ' m_New counts rows from both queries and feeds the BankAccounts total.
                m_New = m_New + 1
                df_rs.MoveNext()
            Loop
        End If
        df_rs.Close()

        df_cmd.CommandText = "select * from ret_Dep1 where code = ? and d_type = " & "'NEWBA' and descr = 'NO'"
        df_rs.Open(df_cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If df_rs.RecordCount > 0 Then
            df_rs.MoveFirst()
            Do While Not df_rs.EOF
                If FL_NEW = False Then
                    Gen = "<BankAccountDtls>"
                    wrTemp.WriteLine(Gen)
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        wrTemp.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                    End If
                End If
                FL_NEW = True
                Gen = "<AddtnlBankDetails>"
                wrTemp.WriteLine(Gen)
                Gen = "<IFSCCode>" & df_rs.Fields("Fig_1").Value & "" & "</IFSCCode>"
                wrTemp.WriteLine(Gen)
                Gen = "<BankName>" & System.Security.SecurityElement.Escape(df_rs.Fields("Fig_2").Value & "") & "</BankName>"
                wrTemp.WriteLine(Gen)
                Gen = "<BankAccountNo>" & df_rs.Fields("Fig_3").Value & "" & "</BankAccountNo>"
                wrTemp.WriteLine(Gen)
                If Val(Mid(GlYear, 1, 4)) = 2017 And Val(df_rs.Fields("Fig_5").Value & "") > 0 Then
                    Gen = "<CashDeposited>" & Val(df_rs.Fields("Fig_5").Value & "") & "</CashDeposited>"
                    wrTemp.WriteLine(Gen)
                End If

                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    Gen = "<BankAccountType>" & IIf(df_rs.Fields("Fig_4").Value & "" = "Savings", "SAV", "CUR") & "</BankAccountType>"
                    wrTemp.WriteLine(Gen)
                End If
                Gen = "</AddtnlBankDetails>"
                wrTemp.WriteLine(Gen)
                m_New = m_New + 1
                df_rs.MoveNext()
            Loop
        End If
        df_rs.Close()
        ' The wrapper is closed only if it was opened. For example, one primary and two additional
        ' accounts before 2017 produce <BankAccounts>3</BankAccounts>.
        If FL_NEW = True Then
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                Gen = "<BankAccounts>" & m_New & "</BankAccounts>"
                wrTemp.WriteLine(Gen)
            End If
            Gen = "</BankAccountDtls>"
            wrTemp.WriteLine(Gen)
        End If
        wrTemp.Close()
    End Sub

    ''' <summary>
    ''' Opens, appends one line and closes on each call, so the line lands between the other
    ''' routines' output in call order.
    ''' </summary>
    Private Sub ADDSTR(ByVal TempSTR As String)
        Dim temp_file As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim wrTemp As New StreamWriter(temp_file)
        Dim Temp As String = ""
        wrTemp.WriteLine(TempSTR)
        wrTemp.Close()
    End Sub

End Class

''' <summary>
''' Process-wide state shared by the form's routines and set up by the helpers below.
''' </summary>
Module mdMain
    Public GLStatus As Double
    Public GLPAN As String
    Public Glcode As String
    ''' <summary>
    ''' Only the first four characters are used, read with Val. For example, "2018-19" gives 2018
    ''' because Val stops at "-".
    ''' </summary>
    Public GlYear As String
    Public dataPath As String
    Public con As New ADODB.Connection
    Public GLSEC As String = ""

    Public GlNew23 As Double = 0
    Public GLName As String = ""
    Public OTH464 As Double = 0
    Public LOTTInc As Double = 0
    Public GLOthInc As String = ""

    Public RefuseXML As Boolean = False

    Public GLRetType As String = ""
    Public GLTI2018 As Double = 0
    Public GLSec12 As Boolean = False

    Private GlDrive As String
    Public tempPan As String
    Public TempPass As String
    Public TempDOB As String
    Public TempZALVERIX As String
    Public TempYr As String
    Public TempFile As String
    Public TempDSC As String
    Public TempDSCFile As String
    Public TempDSCPass As String
    Public Temp44AB As String
    Public Temp92e As String

    Public GLPGBP As Boolean = False
    Public MainFlag As Boolean = False
    Public FLG_50 As Boolean = False
    Public FLG_NO_50 As Boolean = False
    Public TempNewCgain1 As Double = 0
    Public TempNewCgain2 As Double = 0
    Public TDSOTHSAL_2015 As Double = 0
    Public TDS3OTHSAL_2015 As Double = 0
    Public TAXPay_2015 As Double = 0
    Public TCS_2015 As Double = 0

    ''' <summary>
    ''' Sets dataPath to the startup folder plus "Data", adding a backslash only when one is
    ''' missing.
    ''' </summary>
    Public Sub GetDatabasePath()
        Dim strTemp As String
        strTemp = System.Windows.Forms.Application.StartupPath
        If Right(strTemp, 1) <> "\" Then
            strTemp = strTemp & "\"
        End If

        dataPath = strTemp & "Data"
    End Sub

    ''' <summary>
    ''' Each line read overwrites GlDrive, so the last line of Drive.txt wins. Without the file, the
    ''' root C:\ is used. A trailing backslash is always ensured, since GetGlCode appends a file
    ''' name directly.
    ''' </summary>
    Public Sub GetGlDrive()
        Dim Temp As String
        Temp = Application.StartupPath
        If Right(Temp, 1) <> "\" Then
            Temp = Temp & "\"
        End If
        Temp = Temp & "Drive.txt"
        Dim fileIN As New FileInfo(Temp)
        If fileIN.Exists Then
            Dim fs As New System.IO.FileStream(Temp, FileMode.Open, FileAccess.Read)
            Dim sr As New System.IO.StreamReader(fs)
            Do While sr.Peek() > -1
                GlDrive = sr.ReadLine()
            Loop
            sr.Close()
        Else
            GlDrive = "C:\"
        End If
        If Right(GlDrive, 1) <> "\" Then
            GlDrive = GlDrive & "\"
        End If
    End Sub

    ''' <summary>
    ''' Requires GetGlDrive to run first, because the path is built from GlDrive. The last line of
    ''' the file wins, and a missing file gives an empty Glcode, which later becomes the query key.
    ''' </summary>
    Public Sub GetGlCode()
        Dim Temp As String
        Temp = GlDrive & "itax.net"
        Dim fileIN As New FileInfo(Temp)
        If fileIN.Exists Then
            Dim fs As New System.IO.FileStream(Temp, FileMode.Open, FileAccess.Read)
            Dim sr As New System.IO.StreamReader(fs)
            Do While sr.Peek() > -1
                Glcode = sr.ReadLine()
            Loop
            sr.Close()
        Else
            Glcode = ""
        End If
    End Sub


    ''' <summary>
    ''' Expects the day at positions 1-2, the month at 4-5 and the year from position 7, and returns
    ''' year-month-day. A two-digit year "00" becomes 2000, 31-99 become 19xx and 01-30 become 20xx.
    ''' So "15/08/95" gives "1995-08-15", "15/08/12" gives "2012-08-15", and "15/08/2012" passes its
    ''' year through unchanged.
    ''' </summary>
    Public Function MdaDate(ByVal TempDate As String) As String
        Dim Temp As String = ""
        If TempDate = "" Then
            MdaDate = "" : Exit Function
        End If
        ' A two-character year that is neither "00" nor a positive number leaves Temp empty, so
        ' the result starts with "-".
        If Len(Mid(TempDate, 7)) = 2 Then
            If Trim(Mid(TempDate, 7)) = "00" Then
                Temp = "2000"
            ElseIf Val(Mid(TempDate, 7)) > 30 Then
                Temp = "19" & Mid(TempDate, 7)
            ElseIf Val(Mid(TempDate, 7)) > 0 And Val(Mid(TempDate, 7)) <= 30 Then
                Temp = "20" & Mid(TempDate, 7)
            End If
        Else : Temp = Mid(TempDate, 7)
        End If
        MdaDate = Temp & "-" & Mid(TempDate, 4, 2) & "-" & Mid(TempDate, 1, 2)
    End Function

End Module
