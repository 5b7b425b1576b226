' Builds a rewritten copy of the client file by appending lines to a second file named after it
' with a "_Dup" suffix. The two edfunGeneral methods read the source through the shared fs field
' up to the closing tag of the TDS2 or TDS3 schedule chosen by TempSEC. For each block that opens
' with StartStr, they hold back the next few lines, copy the employer/deductor detail block first
' and then write the held lines after it, dropping or normalising some empty or zero-valued
' elements on the way. GenBank_2015 writes the bank account section from database rows, and ADDSTR
' appends a single line. Each method opens the output in append mode and closes it before
' returning, so the output follows the order in which these methods are called.
Imports System.IO
Imports System.Data.SqlClient


Partial Public Class frmZALVERIX7
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Buffers five lines after each matching start line, emits the employer/deductor block before
    ''' them, then writes the buffered lines back, filtered by the year read from the first four
    ''' characters of GlYear (for example "2018-19" gives 2018). Reading stops at the closing
    ''' schedule tag for TempSEC 1 or 2, or at end of input; any other TempSEC value reads to the
    ''' end.
    ''' </summary>
    Private Sub edfunGeneral_TDS2_2014(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)

        ' fs is a class-level stream shared with other members; the output is opened in append
        ' mode so earlier writes to the _Dup file are kept.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim TDSSTR, TDSSTR0, TDSSTR1, TDSSTR2, TDSSTR2_1, TDSSTR3, TDSSTR4 As String
        Dim sw As StreamWriter

        Dim sr As StreamReader
        Dim TDSLine As String
        sw = New StreamWriter(fs1)
        sr = New StreamReader(fs)

        TDSSTR = ""
        TDSSTR0 = ""
        TDSSTR1 = ""
        TDSSTR2 = ""
        TDSSTR2_1 = ""
        TDSSTR3 = ""
        TDSSTR4 = ""


        Dim GLTDSFlag As Boolean = False

        Dim EDATA As String
        ' EDATA is compared whole against a trimmed line, while ESATA has no closing '>' and is
        ' found with InStr, so the default value also matches the closing tag that ends in Tds3.
        EDATA = "<EmployerOrDeductorOrCollectDetl>"

        Dim ESATA As String
        ESATA = "</EmployerOrDeductorOrCollectDetl"

        ' Code Added - For TDS3 2018
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' Only from 2018 onwards does TempSEC 2 switch to the Tds3 tag names; earlier years
            ' keep the TDS2 names for both schedules.
            If TempSEC = 1 Then   ' TDS2
                EDATA = "<EmployerOrDeductorOrCollectDetl>"
                ESATA = "</EmployerOrDeductorOrCollectDetl"

            ElseIf TempSEC = 2 Then  ' TDS3
                EDATA = "<EmployerOrDeductorOrCollectDetlTds3>"
                ESATA = "</EmployerOrDeductorOrCollectDetlTds3"

            End If

        End If

        'Start TDS2 Void

        Do While sr.Peek > -1

            TDSLine = sr.ReadLine()

            'here close TDS2 main tag

            If TempSEC = 1 And Trim(TDSLine) = Trim("</ScheduleTDS2>") Then
                ' Leaves the loop without writing this tag; lines outside matching blocks are not
                ' copied to the output either.
                GoTo LastEnd
            End If

            '*****************************************************************************************************************

            'code edited for TDS3 2018
            If TempSEC = 2 And Trim(TDSLine) = Trim("</ScheduleTDS3>") Then
                GoTo LastEnd
            End If

            '*****************************************************************************************************************

            If InStr(TDSLine, StartStr, vbTextCompare) And (InStr(TDSLine, Trim(EndStr), vbTextCompare) = 0) Then

                ' A block starts on a line containing StartStr but not EndStr, both compared
                ' case-insensitively; a line containing both is not written.
                sw.WriteLine(TDSLine)
                TDSLine = sr.ReadLine()
                ' The reads below assume a fixed layout, and after them TDSLine holds the fifth
                ' line, which is also TDSSTR4.
                TDSSTR = TDSLine

                ' Code Added for TDS3 2018

                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(TDSLine) = "<TDSCreditName>S</TDSCreditName>" Then
                    ' From 2018 a credit-name line directly after the start line is written at
                    ' once, so it stays ahead of the employer block instead of being moved behind
                    ' it.
                    sw.WriteLine(TDSLine)
                    TDSSTR = ""
                End If

                TDSLine = sr.ReadLine()
                TDSSTR0 = TDSLine

                TDSLine = sr.ReadLine()
                TDSSTR1 = TDSLine


                TDSLine = sr.ReadLine()
                TDSSTR2 = TDSLine

                TDSLine = sr.ReadLine()
                TDSSTR4 = TDSLine

                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(TDSSTR2) = EDATA Then
                    sw.WriteLine(TDSSTR2)
                    sw.WriteLine(TDSSTR4)
                    TDSSTR2 = ""
                    TDSSTR4 = ""
                ElseIf Mid(Trim(TDSSTR4), 1, Len("<EmployerOrDeductorOrCollectDetl")) = "<EmployerOrDeductorOrCollectDetl" Then
                    sw.WriteLine(TDSSTR4)
                    TDSSTR4 = ""
                End If

                'remove b2r employer certificate no

                Do While InStr(TDSLine, ESATA, vbTextCompare) = 0

                    ' The loop test runs on the previous line, so the first line containing ESATA
                    ' is written before the loop ends; empty certificate-number elements are
                    ' dropped.
                    TDSLine = sr.ReadLine()
                    If Trim(TDSLine) <> "<TDSCertificateNumber />" Then
                        sw.WriteLine(TDSLine)
                    End If

                Loop

                'remove brought year

                ' code added for tds3 2018
                If Trim(TDSSTR) = "<DeductedYr>0</DeductedYr>" Then TDSSTR = "<DeductedYr>0000</DeductedYr>"

                ' A deducted year of 0 becomes 0000 on the first two buffered lines in every year.
                If Trim(TDSSTR0) = "<DeductedYr>0</DeductedYr>" Then TDSSTR0 = "<DeductedYr>0000</DeductedYr>"


                ' For the third buffered line, a zero year becomes 0000 before 2018 and is cleared
                ' from 2018 on, so the non-empty check further down skips it.
                If Trim(TDSSTR1) = "<DeductedYr>0</DeductedYr>" Then
                    If Val(Mid(GlYear, 1, 4)) < 2018 Then
                        TDSSTR1 = "<DeductedYr>0000</DeductedYr>" ' for tds3 2018
                    Else
                        TDSSTR1 = ""  ' for tds3 2018
                    End If
                End If

                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(TDSSTR2) = "<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>" Then
                    TDSSTR2 = ""
                End If

                ' Only an empty UniqueTDSCerNo element is suppressed here; a buffer cleared to ""
                ' still passes this test and is written as an empty line.
                If Trim(TDSSTR) <> Trim("        <UniqueTDSCerNo />") Then
                    sw.WriteLine(TDSSTR)
                End If

                If Trim(TDSSTR0) <> Trim("        <UniqueTDSCerNo />") Then
                    sw.WriteLine(TDSSTR0)
                End If

                ' code added for tds3 2018
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then

                    ' Drops a deducted year equal to the year before GlYear; for GlYear "2019-20"
                    ' the compared text is <DeductedYr>2018</DeductedYr>, because the subtraction
                    ' binds tighter than &.
                    If Trim(TDSSTR1) = "<DeductedYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</DeductedYr>" Then
                        TDSSTR1 = ""
                    End If

                End If

                If TDSSTR1 <> "" Then

                    sw.WriteLine(TDSSTR1) 'dnt rempve deductedyr

                End If

                If TDSSTR2 <> "" Then

                    sw.WriteLine(TDSSTR2) 'dnt rempve br2 without tcs


                End If

                ' taxdeductcredit write only if tds3 else not write

                If Val(Mid(GlYear, 1, 4)) >= 2018 Then

                    ' From 2018 one more line is consumed here. It and its block, up to the
                    ' closing TaxDeductCreditDtls line, are copied only when it opens that
                    ' element; otherwise the line is discarded.
                    TDSLine = sr.ReadLine()

                    If Trim(TDSLine) = "<TaxDeductCreditDtls>" Then

                        sw.WriteLine(TDSLine)

                        Do While InStr(TDSLine, "</TaxDeductCreditDtls", vbTextCompare) = 0

                            TDSLine = sr.ReadLine()
                            sw.WriteLine(TDSLine)

                        Loop

                    End If

                End If

                If TDSSTR2_1 <> "" Then
                    sw.WriteLine(TDSSTR2_1)
                End If

                If TDSSTR3 <> "" Then
                    sw.WriteLine(TDSSTR3)
                End If

                ' A fifth buffered line that did not open the employer element is written after
                ' the other buffered lines.
                If TDSSTR4 <> "" Then
                    sw.WriteLine(TDSSTR4)
                End If

                ' The line after the moved content is written only when it contains EndStr; any
                ' other line here is dropped, and the outer loop continues with the line after it.
                TDSLine = sr.ReadLine()

                If InStr(TDSLine, EndStr, vbTextCompare) <> 0 Then  '/EmployerOrDeductorOrCollectDetl

                    sw.WriteLine(TDSLine)

                End If

            End If


        Loop

LastEnd:
        ' The jump and the normal end of input both reach this point, where closing reader and
        ' writer also closes fs and the output stream.
        sr.Close()

        sw.Close()


    End Sub


    ''' <summary>
    ''' Performs the same reordering as edfunGeneral_TDS2_2014 but without year checks. Seven lines
    ''' after the start line are buffered and the employer block is copied first. The buffered lines
    ''' are then written as read, except that an empty UniqueTDSCerNo first line is dropped and an
    ''' empty seventh line is skipped.
    ''' </summary>
    Private Sub edfunGeneral_TDS3_2014(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim TDSSTR, TDSSTR0, TDSSTR1, TDSSTR2, TDSSTR2_1, TDSSTR3, TDSSTR4 As String
        Dim sw As StreamWriter

        Dim sr As StreamReader
        Dim TDSLine As String
        sw = New StreamWriter(fs1)
        sr = New StreamReader(fs)

        TDSSTR = ""
        TDSSTR0 = ""
        TDSSTR1 = ""
        TDSSTR2 = ""
        TDSSTR2_1 = ""
        TDSSTR3 = ""
        TDSSTR4 = ""


        Dim GLTDSFlag As Boolean = False


        'Start TD3 Void

        Do While sr.Peek > -1

            TDSLine = sr.ReadLine()

            'here close TDS2 main tag

            'tds2
            If TempSEC = 1 And Trim(TDSLine) = Trim("</ScheduleTDS2>") Then

                GoTo LastEnd
            End If

            'tds3
            If TempSEC = 2 And Trim(TDSLine) = Trim("</ScheduleTDS3>") Then
                GoTo LastEnd
            End If

            ' Matching is case-insensitive as in the TDS2 variant; after the seven reads below,
            ' TDSLine equals TDSSTR4, which the block-copy loop tests first.
            If InStr(TDSLine, StartStr, vbTextCompare) And (InStr(TDSLine, Trim(EndStr), vbTextCompare) = 0) Then

                sw.WriteLine(TDSLine)
                TDSLine = sr.ReadLine()
                TDSSTR = TDSLine

                TDSLine = sr.ReadLine()
                TDSSTR0 = TDSLine

                TDSLine = sr.ReadLine()
                TDSSTR1 = TDSLine


                TDSLine = sr.ReadLine()
                TDSSTR2 = TDSLine


                TDSLine = sr.ReadLine()
                TDSSTR2_1 = TDSLine


                TDSLine = sr.ReadLine()
                TDSSTR3 = TDSLine


                TDSLine = sr.ReadLine()
                TDSSTR4 = TDSLine

                'code added for tds3 2.5.17
                If Mid(Trim(TDSSTR4), 1, Len("<EmployerOrDeductorOrCollectDetl")) = "<EmployerOrDeductorOrCollectDetl" Then
                    sw.WriteLine(TDSSTR4)
                    TDSSTR4 = ""
                End If


                'remove b2r employer certificate no

                Do While InStr(TDSLine, "</EmployerOrDeductorOrCollectDetl", vbTextCompare) = 0

                    ' The closing test uses the prefix without '>', so it ends on either the TDS2
                    ' or the Tds3 employer closing tag, and that closing line is written.
                    TDSLine = sr.ReadLine()

                    If Trim(TDSLine) <> "<TDSCertificateNumber />" Then
                        sw.WriteLine(TDSLine)
                    End If


                Loop

                ' code edited 2018
                If Trim(TDSSTR) <> Trim("        <UniqueTDSCerNo />") Then
                    sw.WriteLine(TDSSTR)
                End If


                ' These five lines are written as read, even when empty.
                sw.WriteLine(TDSSTR0)
                sw.WriteLine(TDSSTR1)
                sw.WriteLine(TDSSTR2)
                sw.WriteLine(TDSSTR2_1)
                sw.WriteLine(TDSSTR3)

                'code added for tds3 2.5.17
                If TDSSTR4 <> "" Then
                    sw.WriteLine(TDSSTR4)
                End If

                'reset value for next schedule all reset

                TDSSTR = ""
                TDSSTR0 = ""
                TDSSTR1 = ""
                TDSSTR2 = ""
                TDSSTR2_1 = ""
                TDSSTR3 = ""
                TDSSTR4 = ""


                ' As in the TDS2 variant, the following line is kept only if it contains EndStr.
                TDSLine = sr.ReadLine()

                If InStr(TDSLine, EndStr, vbTextCompare) <> 0 Then

                    sw.WriteLine(TDSLine)

                End If

            End If


        Loop

LastEnd:
        sr.Close()

        sw.Close()


    End Sub


    ''' <summary>
    ''' Writes the bank account section for Glcode from ret_Dep1 rows of type NEWBA. Rows with descr
    ''' YES become PriBankDetails entries, then rows with descr NO become AddtnlBankDetails entries.
    ''' The BankAccountDtls wrapper is opened by the first row of either query and closed only if a
    ''' row was written, so no rows means no output.
    ''' </summary>
    Private Sub GenBank_2015()

        ' Code Added

        Dim intAcCounter As Integer
        Dim blnMainAcFlag As Boolean
        Dim fs1 As FileStream


        ' intAcCounter counts rows from both queries; blnMainAcFlag records that the wrapper has
        ' been opened.
        intAcCounter = 0
        blnMainAcFlag = False
        fs1 = New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim Stemp2 As ADODB.Recordset
        Dim StrTemp1 As String
        Dim sw As StreamWriter


        sw = New StreamWriter(fs1)


        StrTemp1 = ""
        Stemp2 = New ADODB.Recordset
        ' A client-side static cursor gives RecordCount a real count, which the > 0 checks rely
        ' on.
        Stemp2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim cmdBank As New ADODB.Command
        cmdBank.ActiveConnection = con
        cmdBank.CommandText = "select * from ret_Dep1 where code = ? and d_type = 'NEWBA' and descr = 'YES'"
        ' The code value is bound as a parameter rather than placed in the SQL text, and the
        ' parameter stays attached when CommandText changes for the second query.
        cmdBank.Parameters.Append(cmdBank.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))

        Stemp2.Open(cmdBank, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


        If Stemp2.RecordCount > 0 Then

            Stemp2.MoveFirst()
            Do While Stemp2.EOF = False


                If blnMainAcFlag = False Then
                    ' The wrapper is opened once, by whichever row comes first; from 2017 the flag
                    ' element follows it directly.
                    StrTemp1 = "<BankAccountDtls>"
                    sw.WriteLine(StrTemp1)

                    ' Code Added for ZALVERIX Form set 1 AY  2017-18 - Movement of the BankDtlsFlag
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        sw.WriteLine("<BankDtlsFlag>" & "Y" & "</BankDtlsFlag>")
                    End If
                End If

                blnMainAcFlag = True

                StrTemp1 = "<PriBankDetails>"
                sw.WriteLine(StrTemp1)
                ' Appending "" turns a null field into an empty string; only the bank name goes
                ' through SecurityElement.Escape, which replaces XML special characters such as &
                ' and <.
                StrTemp1 = "<IFSCCode>" & Stemp2.Fields("Fig_1").Value & "" & "</IFSCCode>"

                sw.WriteLine(StrTemp1)
                StrTemp1 = "<BankName>" & System.Security.SecurityElement.Escape(Stemp2.Fields("Fig_2").Value & "") & "</BankName>"

                sw.WriteLine(StrTemp1)
                StrTemp1 = "<BankAccountNo>" & Stemp2.Fields("Fig_3").Value & "" & "</BankAccountNo>"

                sw.WriteLine(StrTemp1)

                ' Code Added for ZALVERIX Form set 1 AY 2017-18
                If Val(Mid(GlYear, 1, 4)) = 2017 And Val(Stemp2.Fields("Fig_5").Value & "") > 0 Then
                    ' Written only for year 2017 and only when positive; Val reads the leading
                    ' number, so a null or non-numeric value gives 0 and the element is omitted.
                    StrTemp1 = "<CashDeposited>" & Val(Stemp2.Fields("Fig_5").Value & "") & "</CashDeposited>"


                    sw.WriteLine(StrTemp1)
                End If


                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    ' Before 2017 the account type is SAV when the field is exactly "Savings", and
                    ' CUR for anything else, including null.
                    StrTemp1 = "<BankAccountType>" & IIf(Stemp2.Fields("Fig_4").Value & "" = "Savings", "SAV", "CUR") & "</BankAccountType>"
                    sw.WriteLine(StrTemp1)
                End If


                StrTemp1 = "</PriBankDetails>"
                sw.WriteLine(StrTemp1)

                intAcCounter = intAcCounter + 1

                Stemp2.MoveNext()
            Loop
        End If

        Stemp2.Close()


        ' Reuses the command and its bound code parameter; the recordset was closed above, so it
        ' can be reopened.
        cmdBank.CommandText = "select * from ret_Dep1 where code = ? and d_type = 'NEWBA' and descr = 'NO'"
        Stemp2.Open(cmdBank, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


        If Stemp2.RecordCount > 0 Then

            Stemp2.MoveFirst()
            Do While Stemp2.EOF = False


                If blnMainAcFlag = False Then
                    StrTemp1 = "<BankAccountDtls>"
                    sw.WriteLine(StrTemp1)

                    ' Code Added for ZALVERIX Form set 1 AY  2017-18 - Movement of the BankDtlsFlag
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        sw.WriteLine("<BankDtlsFlag>" & "Y" & "</BankDtlsFlag>")
                    End If
                End If

                blnMainAcFlag = True

                StrTemp1 = "<AddtnlBankDetails>"
                sw.WriteLine(StrTemp1)
                StrTemp1 = "<IFSCCode>" & Stemp2.Fields("Fig_1").Value & "" & "</IFSCCode>"

                sw.WriteLine(StrTemp1)
                StrTemp1 = "<BankName>" & System.Security.SecurityElement.Escape(Stemp2.Fields("Fig_2").Value & "") & "</BankName>"

                sw.WriteLine(StrTemp1)
                StrTemp1 = "<BankAccountNo>" & Stemp2.Fields("Fig_3").Value & "" & "</BankAccountNo>"

                sw.WriteLine(StrTemp1)

                ' Code Added for ZALVERIX Form set 1 AY 2017-18

                If Val(Mid(GlYear, 1, 4)) = 2017 And Val(Stemp2.Fields("Fig_5").Value & "") > 0 Then
                    StrTemp1 = "<CashDeposited>" & Val(Stemp2.Fields("Fig_5").Value & "") & "</CashDeposited>"

                    sw.WriteLine(StrTemp1)
                End If

                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    StrTemp1 = "<BankAccountType>" & IIf(Stemp2.Fields("Fig_4").Value & "" = "Savings", "SAV", "CUR") & "</BankAccountType>"
                    sw.WriteLine(StrTemp1)
                End If

                StrTemp1 = "</AddtnlBankDetails>"
                sw.WriteLine(StrTemp1)

                intAcCounter = intAcCounter + 1

                Stemp2.MoveNext()
            Loop
        End If


        Stemp2.Close()


        ' Before 2017 the total count comes before the closing tag; for example one primary and
        ' two additional rows give <BankAccounts>3</BankAccounts>.
        If blnMainAcFlag = True Then


            ' Code Added for ZALVERIX Form set 1 AY 2017-18
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                StrTemp1 = "<BankAccounts>" & intAcCounter & "</BankAccounts>"
                sw.WriteLine(StrTemp1)
            End If

            StrTemp1 = "</BankAccountDtls>"
            sw.WriteLine(StrTemp1)

        End If

        sw.Close()

    End Sub

    ''' <summary>
    ''' Appends one line to the _Dup output, opening and closing the file on each call, so the line
    ''' lands in call order among the other writers here.
    ''' </summary>
    Private Sub ADDSTR(ByVal TempSTR As String)
        Dim fs1 As FileStream
        fs1 = New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim StrTemp1 As String
        Dim sw As StreamWriter
        sw = New StreamWriter(fs1)
        StrTemp1 = ""

        sw.WriteLine(TempSTR)

        sw.Close()

    End Sub

End Class
