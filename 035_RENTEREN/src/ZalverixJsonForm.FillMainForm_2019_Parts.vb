' Builds parts of an XML-style output by appending tagged lines to the file at ClientPath &
' "_Dup". Most methods read rows from ADODB recordsets on the shared connection con, filtered by
' the current Glcode. OTH_OTH, OTH_OTHSP and OTH_NewLast instead format the form-level values
' GLOthInc, GLOthIncSp, BBDAInc and LOTTInc. edfunGeneral_H_2019 reads the file at ClientPath
' itself and copies a rearranged section of it into the same _Dup file. Every method appends, so
' the order in which the caller runs them fixes the order of the blocks in the output, and each
' one closes its own writer before returning.
Imports System.Data.OleDb
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing


Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Uses only the first efile row of type 'New_Resi1' for this code and ignores any others. The
    ''' jurisdiction and TIN block is written whenever a row exists. The two stay counts are written
    ''' only when they are positive: a txt3 of "0" or blank gives Val 0 and is left out, while "120"
    ''' is written as stored.
    ''' </summary>
    Private Sub Fill_RStat()
        ' FileMode.Append creates the file if it is missing and starts at its end, so this block
        ' lands after whatever an earlier method wrote.
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim mySWriter As StreamWriter = New StreamWriter(fs)
        Dim s As String = ""
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and its single quotes are doubled so it can sit inside the SQL
        ' literal; O'Neil becomes 'O''Neil'. The client-side static cursor makes RecordCount give
        ' the real row count for the test below.
        rs.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='New_Resi1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            mySWriter.WriteLine("<JurisdictionResPrevYr>")
            mySWriter.WriteLine("<JurisdictionResPrevYrDtls>")
            mySWriter.WriteLine("<JurisdictionResidence>" & rs.Fields("txt1").Value & "</JurisdictionResidence>")
            mySWriter.WriteLine("<TIN>" & rs.Fields("txt2").Value & "</TIN>")
            mySWriter.WriteLine("</JurisdictionResPrevYrDtls>")
            mySWriter.WriteLine("</JurisdictionResPrevYr>")
            If Val(rs.Fields("txt3").Value & "") > 0 Then
                mySWriter.WriteLine("<TotalPrStayIndiaPrevYr>" & rs.Fields("txt3").Value & "</TotalPrStayIndiaPrevYr>")
            End If
            If Val(rs.Fields("txt4").Value & "") > 0 Then
                mySWriter.WriteLine("<TotalPrStayIndia4PrecYr>" & rs.Fields("txt4").Value & "</TotalPrStayIndia4PrecYr>")
            End If
        End If
        rs.Close()

        mySWriter.Close()
    End Sub

    ''' <summary>
    ''' Writes one PartnerInFirmDtls element per firm row in srno order, preceded by the flag Y.
    ''' When no row qualifies, only the flag N is written and no PartnerInFirm container appears.
    ''' </summary>
    Private Sub Fill_Part()
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim mySWriter As StreamWriter = New StreamWriter(fs)
        Dim s As String = ""
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' In SQL, name_f <> '' is not true for NULL, so both empty and null firm names are
        ' excluded.
        rs.Open("select * from zalverix_firm where code = '" & Replace(Trim(Glcode), "'", "''") & "' and name_f <> '' order by srno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            mySWriter.WriteLine("<PartnerInFirmFlg>Y</PartnerInFirmFlg>")
            mySWriter.WriteLine("<PartnerInFirm>")
            Do While Not rs.EOF
                mySWriter.WriteLine("<PartnerInFirmDtls>")
                ' Only & is escaped, so "A & B" becomes "A &amp; B"; appending "" turns a null
                ' field into an empty string.
                mySWriter.WriteLine("<NameOfFirm>" & Replace(rs.Fields("name_f").Value & "", "&", "&amp;") & "</NameOfFirm>")
                mySWriter.WriteLine("<PAN>" & rs.Fields("pan").Value & "" & "</PAN>")
                mySWriter.WriteLine("</PartnerInFirmDtls>")
                rs.MoveNext()
            Loop
            mySWriter.WriteLine("</PartnerInFirm>")
        Else
            mySWriter.WriteLine("<PartnerInFirmFlg>N</PartnerInFirmFlg>")
        End If
        rs.Close()

        mySWriter.Close()
    End Sub

    ''' <summary>
    ''' Copies ready-made text from txtmem, one line per row, for rows whose type equals TempType.
    ''' Ordering by val(num1) sorts numerically, so "10" comes after "9" rather than before "2".
    ''' </summary>
    Private Sub Fill_SCH(ByVal TempType As String)
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim mySWriter As StreamWriter = New StreamWriter(fs)
        Dim s As String = ""
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & Replace(TempType, "'", "''") & "' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While Not rs.EOF
                mySWriter.WriteLine(rs.Fields("txtmem").Value)
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        mySWriter.Close()
    End Sub

    ''' <summary>
    ''' Writes the ProfitLossInclRefrdSec section followed by an all-zero ProfitFrmActCvrd block.
    ''' Only the 44AD, 44ADA and 44AE values come from data; every other tag is a fixed 0.
    ''' </summary>
    Private Sub Fill_Bus_2019()
        Dim Tamt As Double = 0
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim mySWriter As StreamWriter = New StreamWriter(fs)
        Dim s As String = ""
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        s = "<ProfitLossInclRefrdSec>"
        mySWriter.WriteLine(s)

        ' After Open the recordset is positioned on its first row, so fig_2 and grp come from the
        ' first F4S row even without MoveFirst.
        rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='F4S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            s = "<ProfitLossUs44AD>" & Val(rs.Fields("fig_2").Value & "") & "</ProfitLossUs44AD>"
            mySWriter.WriteLine(s)
            s = "<ProfitLossUs44ADA>" & Val(rs.Fields("grp").Value & "") & "</ProfitLossUs44ADA>"
            mySWriter.WriteLine(s)
        Else
            s = "<ProfitLossUs44AD>0</ProfitLossUs44AD>"
            mySWriter.WriteLine(s)
            s = "<ProfitLossUs44ADA>0</ProfitLossUs44ADA>"
            mySWriter.WriteLine(s)
        End If
        rs.Close()

        Dim cnt2 As Double = 0
        ' The 44AE figure is the sum of txt5 over all VEHTN rows. For values 12000, blank and 3500
        ' the result is 15500, because Val("") is 0.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND TYPE='VEHTN'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While Not rs.EOF
                cnt2 = cnt2 + Val(rs.Fields("txt5").Value & "")
                rs.MoveNext()
            Loop
        Else
            cnt2 = 0
        End If
        rs.Close()
        s = "<ProfitLossUs44AE>" & cnt2 & "</ProfitLossUs44AE>"
        mySWriter.WriteLine(s)
        s = "<ProfitLossUs44B>0</ProfitLossUs44B>"
        mySWriter.WriteLine(s)
        s = "<ProfitLossUs44BB>0</ProfitLossUs44BB>"
        mySWriter.WriteLine(s)
        s = "<ProfitLossUs44BBA>0</ProfitLossUs44BBA>"
        mySWriter.WriteLine(s)
        s = "<ProfitLossUs44DA>0</ProfitLossUs44DA>"
        mySWriter.WriteLine(s)
        s = "</ProfitLossInclRefrdSec>"
        mySWriter.WriteLine(s)

        ' These fixed-zero tags are written after ProfitLossInclRefrdSec has been closed, so they
        ' are its siblings rather than its children.
        s = "<TotalProfitFrmActCvrd>0</TotalProfitFrmActCvrd>"
        mySWriter.WriteLine(s)
        s = "<ProfitFrmActCvrd>"
        mySWriter.WriteLine(s)
        s = "<ProfitFrmActCvrdUndrRule7>0</ProfitFrmActCvrdUndrRule7>"
        mySWriter.WriteLine(s)
        s = "<ProfitFrmActCvrdUndrRule7A>0</ProfitFrmActCvrdUndrRule7A>"
        mySWriter.WriteLine(s)
        s = "<ProfitFrmActCvrdUndrRule7B1>0</ProfitFrmActCvrdUndrRule7B1>"
        mySWriter.WriteLine(s)
        s = "<ProfitFrmActCvrdUndrRule7B1A>0</ProfitFrmActCvrdUndrRule7B1A>"
        mySWriter.WriteLine(s)
        s = "<ProfitFrmActCvrdUndrRule8>0</ProfitFrmActCvrdUndrRule8>"
        mySWriter.WriteLine(s)
        s = "</ProfitFrmActCvrd>"
        mySWriter.WriteLine(s)

        mySWriter.Close()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Lists salary allowances from SCHS_2018 rows not marked Exempt in txt4. A row qualifies if
    ''' txt5 is MAllow or txt1 is one of the listed 10(10...) codes. The AllwncExemptUs10 wrapper is
    ''' written only when at least one row qualifies.
    ''' </summary>
    Private Sub Sal_Allow()
        Dim Tamt As Double = 0
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim mySWriter As StreamWriter = New StreamWriter(fs)
        Dim s As String = ""
        Dim Rsr As New ADODB.Recordset
        Rsr.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim ifAny As Boolean = False

        Rsr.Open("select * from efile where txt4<>'Exempt' and (txt5='MAllow' or  txt1='10(10B)' or  txt1='10(10)' or  txt1='10(10A)' or  txt1='10(10C)' or  txt1='10(10AA)' ) and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHS_2018'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If Rsr.RecordCount > 0 Then
            '****7.6.2021
            s = "<AllwncExemptUs10>"
            mySWriter.WriteLine(s)
            Rsr.MoveFirst()
            Do While Not Rsr.EOF
                s = "<AllwncExemptUs10Dtls>"
                mySWriter.WriteLine(s)
                ' Only the text "10(10B)" is rewritten, to "10(10B)(i)"; the other codes pass
                ' through unchanged.
                s = "<SalNatureDesc>" & Replace(Rsr.Fields("txt1").Value, "10(10B)", "10(10B)(i)") & "</SalNatureDesc>"
                mySWriter.WriteLine(s)
                ' Given the query filter, an OTH row can only have been selected through txt5 =
                ' 'MAllow'.
                If Rsr.Fields("txt1").Value = "OTH" Then
                    ' & is replaced first so the &lt; and &gt; inserted afterwards are not escaped
                    ' again; "A<B & C" becomes "A&lt;B &amp; C".
                    s = "<SalOthNatOfInc>" & Replace(Replace(Replace(Rsr.Fields("txt2").Value & "", "&", "&amp;"), "<", "&lt;"), ">", "&gt;") & "</SalOthNatOfInc>"
                    mySWriter.WriteLine(s)

                End If

                s = "<SalOthAmount>" & Rsr.Fields("txt3").Value & "</SalOthAmount>"
                mySWriter.WriteLine(s)
                s = "</AllwncExemptUs10Dtls>"
                mySWriter.WriteLine(s)

                Tamt = Tamt + Val(Rsr.Fields("txt3").Value & "")
                Rsr.MoveNext()
            Loop
            '******7.6.2021
            s = "</AllwncExemptUs10>"
            mySWriter.WriteLine(s)
        End If
        Rsr.Close()


        mySWriter.Close()
    End Sub

    ''' <summary>
    ''' Scans ClientPath line by line and copies only the blocks that begin with a line containing
    ''' StartStr, reordering some of their lines. Lines outside those blocks are not copied. Each
    ''' block is expected to contain closing AddressDetailWithZipCode tags, Rentdetails opening and
    ''' closing tags, and a line after the Rentdetails closing tag.
    ''' </summary>
    Private Sub edfunGeneral_H_2019(ByVal StartStr As String, ByVal EndStr As String)
        Dim strArr() As String
        Dim str As String
        Dim ContinueFlag As Integer
        Dim ContinueFlag2 As Integer
        Dim HoldString As String = ""
        Dim HoldString1 As String = ""
        Dim HoldString2 As String = ""
        Dim HoldString3 As String = ""
        Dim HoldString4 As String = ""
        Dim HoldString5 As String = ""
        Dim ifCMILine As Boolean = False

        ' FileMode.Open requires ClientPath to exist already; the stream is kept in the shared
        ' _sourceStream field and is closed when the reader is closed below.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim mySWriter As StreamWriter = New StreamWriter(fs)

        Dim mySReader As StreamReader = New StreamReader(_sourceStream)
        Do While mySReader.Peek() > -1
            str = mySReader.ReadLine()

            ' Trim of the literal leaves "</ScheduleHP>", so scanning stops at that line. A
            ' StartStr match after it is never processed.
            If Trim(str) = Trim("    </ScheduleHP>") Then Exit Do

            ' InStr returns a position, and any non-zero value counts as True; CompareMethod.Text
            ' makes the match case-insensitive.
            If InStr(str, StartStr, CompareMethod.Text) Then
                HoldString = ""
                HoldString1 = ""
                HoldString2 = ""
                HoldString3 = ""
                HoldString4 = ""
                HoldString5 = ""
                mySWriter.WriteLine(str)
                ' The four lines after the start line are held back in HoldString through
                ' HoldString3, so they can be written in a different order around the address
                ' block.
                str = mySReader.ReadLine()
                HoldString = str
                str = mySReader.ReadLine()
                HoldString1 = str
                str = mySReader.ReadLine()
                HoldString2 = str
                str = mySReader.ReadLine()
                HoldString3 = str
                str = mySReader.ReadLine()
                ifCMILine = False
                ' A fifth line that opens the address block is flagged for writing inside the
                ' loop; any other fifth line is held in HoldString4.
                If Trim(str) = "<AddressDetailWithZipCode>" Then
                    ifCMILine = True
                Else
                    HoldString4 = str
                End If
                If Trim(HoldString) <> "" Then mySWriter.WriteLine(HoldString)
                ' Copies lines through the one containing "</AddressDetailWithZipCode>". The loop
                ' writes each line after reading it, so the opening tag is written here only when
                ' it was the flagged fifth line. Only the first held line precedes the block; for
                ' held lines L1 to L4, the output is start line, L1, the address block, then L2
                ' and L3.
                Do While InStr(str, "</AddressDetailWithZipCode>", CompareMethod.Text) = 0
                    If Trim(str) = "<AddressDetailWithZipCode>" And ifCMILine = True Then
                        mySWriter.WriteLine(str)
                    End If
                    str = mySReader.ReadLine()
                    mySWriter.WriteLine(str)
                Loop
                If Trim(HoldString1) <> "" Then mySWriter.WriteLine(HoldString1)
                If Trim(HoldString2) <> "" Then mySWriter.WriteLine(HoldString2)
                ' An AsseseeShareProperty line is written right after L2. HoldString4 then moves
                ' up into HoldString3 and becomes the candidate for placement before
                ' TenantDetails.
                If InStr(HoldString3, "<AsseseeShareProperty>", CompareMethod.Text) Then
                    mySWriter.WriteLine(HoldString3)
                    HoldString3 = HoldString4
                    HoldString4 = ""
                End If
                str = mySReader.ReadLine()
                ' ************ added on 1.3.2019
                If Trim(str) = "<TenantDetails>" And Trim(HoldString3) = "<ifLetOut>Y</ifLetOut>" Then
                    mySWriter.WriteLine(HoldString3)
                    HoldString3 = ""
                End If
                ' Copies lines up to, but not including, the first line containing
                ' "<Rentdetails>", dropping empty "<PAN_CoOwner />" lines along the way.
                While InStr(str, "<Rentdetails>", CompareMethod.Text) = 0
                    If Trim(str) <> "<PAN_CoOwner />" Then mySWriter.WriteLine(str)
                    str = mySReader.ReadLine()
                    ' ************ added on 1.3.2019
                    If Trim(str) = "<TenantDetails>" And Trim(HoldString3) = "<ifLetOut>Y</ifLetOut>" Then
                        mySWriter.WriteLine(HoldString3)
                        HoldString3 = ""
                    End If
                End While
                ' Held lines that were not placed earlier are written just before Rentdetails;
                ' blank holders are skipped.
                If Trim(HoldString3) <> "" Then mySWriter.WriteLine(HoldString3)
                If Trim(HoldString4) <> "" Then mySWriter.WriteLine(HoldString4)
                If Trim(HoldString5) <> "" Then mySWriter.WriteLine(HoldString5)
                Do While InStr(str, "</Rentdetails>", CompareMethod.Text) = 0
                    mySWriter.WriteLine(str)
                    str = mySReader.ReadLine()
                Loop
                mySWriter.WriteLine(str)
                str = mySReader.ReadLine()
                ' The line after Rentdetails is written only if it contains EndStr; otherwise it
                ' is dropped, and the outer loop carries on from the next line.
                If InStr(str, EndStr, CompareMethod.Text) <> 0 Then mySWriter.WriteLine(str)
                ContinueFlag = 1
            End If
        Loop
        mySReader.Close()
        mySWriter.Close()
    End Sub

    ''' <summary>
    ''' GLOthInc holds entries separated by "#", each in the form description^amount, and every
    ''' entry must contain "^". For "Interest^500#Gift^2000" this writes two OthersIncDtls elements.
    ''' Empty pieces from "##" or a trailing "#" are skipped.
    ''' </summary>
    Private Sub OTH_OTH()
        ' Returning before the file is opened means an empty value writes no empty OthersInc
        ' container.
        If GLOthInc = "" Then
            Exit Sub
        End If

        Dim Arr() As String = Split(GLOthInc, "#")

        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim mySWriter As StreamWriter = New StreamWriter(fs)

        Dim s As String = ""

        mySWriter.WriteLine("<OthersInc>")
        For i As Integer = 0 To UBound(Arr)
            If Arr(i) <> "" And Arr(i) <> "#" Then
                Dim ArrTmp() As String = Split(Arr(i), "^")
                mySWriter.WriteLine("<OthersIncDtls>")
                ' Same escaping order as in Sal_Allow: & first, then < and >. The amount part is
                ' written unchanged.
                mySWriter.WriteLine("<OthNatOfInc>" & Replace(Replace(Replace(ArrTmp(0), "&", "&amp;"), "<", "&lt;"), ">", "&gt;") & "</OthNatOfInc>")
                mySWriter.WriteLine("<OthAmount>" & ArrTmp(1) & "</OthAmount>")
                mySWriter.WriteLine("</OthersIncDtls>")
            End If
        Next
        mySWriter.WriteLine("</OthersInc>")
        mySWriter.Close()


    End Sub

    ''' <summary>
    ''' Reads GLOthIncSp in the same "#" and "^" format as OTH_OTH. It writes only OthersGrossDtls
    ''' elements with no enclosing element, and the description is written unchanged.
    ''' </summary>
    Private Sub OTH_OTHSP()
        '*******7.6.2021
        If GLOthIncSp = "" Then
            Exit Sub
        End If

        Dim Arr() As String = Split(GLOthIncSp, "#")

        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim mySWriter As StreamWriter = New StreamWriter(fs)

        Dim s As String = ""

        For i As Integer = 0 To UBound(Arr)
            If Arr(i) <> "" And Arr(i) <> "#" Then
                Dim ArrTmp() As String = Split(Arr(i), "^")
                mySWriter.WriteLine("<OthersGrossDtls>")
                mySWriter.WriteLine("<SourceDescription>" & ArrTmp(0) & "</SourceDescription>")
                mySWriter.WriteLine("<SourceAmount>" & ArrTmp(1) & "</SourceAmount>")
                mySWriter.WriteLine("</OthersGrossDtls>")
            End If
        Next

        mySWriter.Close()
        '*****7.6.2021
    End Sub


    ''' <summary>
    ''' Writes the two date-range blocks with every period set to 0 except the last. That period
    ''' carries the whole of BBDAInc and LOTTInc respectively. Unlike the OTH methods, it has no
    ''' early exit, so both blocks are written on every call.
    ''' </summary>
    Private Sub OTH_NewLast()
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim mySWriter As StreamWriter = New StreamWriter(fs)

        Dim s As String = ""

        mySWriter.WriteLine("<DividendIncUs115BBDA>")
        mySWriter.WriteLine("<DateRange>")
        mySWriter.WriteLine("<Upto15Of6>0</Upto15Of6>")
        mySWriter.WriteLine("<Up16Of6To15Of9>0</Up16Of6To15Of9>")
        mySWriter.WriteLine("<Up16Of9To15Of12>0</Up16Of9To15Of12>")
        mySWriter.WriteLine("<Up16Of12To15Of3>0</Up16Of12To15Of3>")
        mySWriter.WriteLine("<Up16Of3To31Of3>" & BBDAInc & "</Up16Of3To31Of3>")
        mySWriter.WriteLine("</DateRange>")
        mySWriter.WriteLine("</DividendIncUs115BBDA>")

        mySWriter.WriteLine("<IncFrmLottery>")
        mySWriter.WriteLine("<DateRange>")
        mySWriter.WriteLine("<Upto15Of6>0</Upto15Of6>")
        mySWriter.WriteLine("<Up16Of6To15Of9>0</Up16Of6To15Of9>")
        mySWriter.WriteLine("<Up16Of9To15Of12>0</Up16Of9To15Of12>")
        mySWriter.WriteLine("<Up16Of12To15Of3>0</Up16Of12To15Of3>")
        mySWriter.WriteLine("<Up16Of3To31Of3>" & LOTTInc & "</Up16Of3To31Of3>")
        mySWriter.WriteLine("</DateRange>")
        mySWriter.WriteLine("</IncFrmLottery>")

        mySWriter.Close()


    End Sub

    ''' <summary>
    ''' Builds ScheduleTDS3 from TDS rows for 'Sale of Property'. TaxClaimedOwnHands comes from
    ''' last_amt, and those amounts are summed into TotalTDS3OnOthThanSal. The schedule is written
    ''' only when at least one row qualifies.
    ''' </summary>
    Private Sub FillTDS_3_2019()
        Dim Tamt As Double = 0
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim mySWriter As StreamWriter = New StreamWriter(fs)
        Dim s As String = ""
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' In the query, bank_amt & '' turns a Null into '' so val gives 0. Rows where both
        ' bank_amt and circle are zero or blank are excluded.
        rs.Open("select * from ret_taxes where nat_payment='Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            s = "<ScheduleTDS3>"
            mySWriter.WriteLine(s)
            rs.MoveFirst()
            Do While Not rs.EOF
                s = "<TDS3onOthThanSalDtls>"
                mySWriter.WriteLine(s)
                s = "<TDSCreditName>S</TDSCreditName>"
                mySWriter.WriteLine(s)
                s = "<PANOfBuyerTenant>" & rs.Fields("tan").Value & "</PANOfBuyerTenant>"
                mySWriter.WriteLine(s)
                ' The brought-forward year and amount appear only when Circle is positive; the
                ' tax-deducted tag below is likewise written only when bank_amt is positive.
                If Val(rs.Fields("Circle").Value & "") > 0 Then
                    s = "<DeductedYr>" & rs.Fields("year").Value & "" & "</DeductedYr>"
                    mySWriter.WriteLine(s)
                    s = "<BroughtFwdTDSAmt>" & Val(rs.Fields("Circle").Value & "") & "</BroughtFwdTDSAmt>"
                    mySWriter.WriteLine(s)
                End If
                '****7.6.2021
                s = "<TaxDeductCreditDtls>"
                mySWriter.WriteLine(s)
                If Val(rs.Fields("bank_amt").Value & "") > 0 Then
                    s = "<TaxDeductedOwnHands>" & Val(rs.Fields("bank_amt").Value & "") & "</TaxDeductedOwnHands>"
                    mySWriter.WriteLine(s)
                End If
                s = "<TaxClaimedOwnHands>" & Val(rs.Fields("last_amt").Value & "") & "</TaxClaimedOwnHands>"
                mySWriter.WriteLine(s)
                Tamt = Tamt + Val(rs.Fields("last_amt").Value & "")
                s = "</TaxDeductCreditDtls>"
                mySWriter.WriteLine(s)
                s = "<GrossAmount>" & Val(rs.Fields("amt_recd").Value & "") & "</GrossAmount>"
                mySWriter.WriteLine(s)
                If Trim(rs.Fields("s_wift").Value & "") <> "" Then
                    s = "<HeadOfIncome>" & rs.Fields("s_wift").Value & "" & "</HeadOfIncome>"
                    mySWriter.WriteLine(s)
                End If
                ' In VB, & binds more loosely than + and -, so the sum is computed before
                ' concatenation. For Circle 1000, bank_amt 5000 and last_amt 4500, the
                ' carried-forward amount is 1500.
                s = "<AmtCarriedFwd>" & Val(rs.Fields("Circle").Value & "") + Val(rs.Fields("bank_amt").Value & "") - Val(rs.Fields("last_amt").Value & "") & "</AmtCarriedFwd>"
                mySWriter.WriteLine(s)
                s = "</TDS3onOthThanSalDtls>"
                mySWriter.WriteLine(s)
                rs.MoveNext()
                '**7.6.2021
            Loop
            ' Tamt holds only the claimed amounts (last_amt), not the deducted or brought-forward
            ' ones.
            s = "<TotalTDS3OnOthThanSal>" & Tamt & "</TotalTDS3OnOthThanSal>"
            mySWriter.WriteLine(s)
            s = "</ScheduleTDS3>"
            mySWriter.WriteLine(s)
        End If
        rs.Close()

        mySWriter.Close()

    End Sub

End Class
