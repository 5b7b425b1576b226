' Copies selected sections of the line-based XML text at ClientPath into the companion file
' ClientPath + "_Dup", opened for append, so a series of calls builds that file one section after
' another. FilterReturnSection copies from the first line containing StartStr through the first
' line containing EndStr. Along the way it reorders, drops or renames certain lines, and inserts
' elements read through the ADODB connection con, depending on the four-digit year at the start of
' GlYear. edfunGeneral_H_2012 rebuilds each property block that begins with StartStr, moving
' buffered lines around the address and rent parts. When flg is True, FilterReturnSection copies
' the duplicate file back over ClientPath and deletes it, so the next call reads the rewritten
' text and appends to a fresh file.
Imports System.IO
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Math
Imports ADODB
Partial Public Class Zalverix7Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lines before the first one containing StartStr (a case-insensitive substring test) are
    ''' skipped. Once a line matches, PointerFlg becomes 1 and every later line is processed, until
    ''' the line containing EndStr has been handled. Most lines reach the output through the writer
    ''' at the end of the Else branch. Each year test parses the first four characters of GlYear, so
    ''' "2016-17" gives 2016.
    ''' </summary>
    Private Sub FilterReturnSection(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        ' FileMode.Open requires ClientPath to exist, and the reader closed at the end also closes
        ' this shared _sourceStream.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fw As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fw)
        Dim sr As New StreamReader(_sourceStream)
        Dim CheStr As String
        Dim PointerFlg As Integer
        Dim VarFirstLine As String = ""
        Dim VarSecondline As String = ""
        Dim ChaFlg As Boolean = False
        Dim ChaLTCGFlg As Boolean = False
        Dim ChaBusLossFlg As Boolean = False
        Dim ChaRaceHorseFlg As Boolean = False
        Dim ChaPatentFlg As Boolean = False
        Dim ChaThirdFlg As Boolean = False
        Dim VarThirdline As String = ""
        Dim chflg As Boolean = False
        ' Both recordsets use client-side cursors, so RecordCount returns the real row count that
        ' the RecordCount checks below depend on.
        Dim Rs As Recordset = New RecordsetClass
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Rs1 As Recordset = New RecordsetClass
        Rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Holds the most recent BusOrgType line seen in the BusOrganisation section; it is used
        ' when the section's end tag is reached to choose the ret_dep1 row type.
        Dim mid_bo As String = ""
        While sr.Peek > -1
            CheStr = sr.ReadLine()
            ' The empty branch means that, once inside the section, no line is skipped by the
            ' StartStr test.
            If PointerFlg = 1 Then
            ElseIf InStr(CheStr, StartStr, CompareMethod.Text) = 0 Then
                Continue While
            End If
            ' The CYLA rules apply only when StartStr is exactly "<ScheduleCYLA >" (with the
            ' space) and the year is 2018 or later. This flag is armed by any of three business
            ' heads.
            If StartStr = "<ScheduleCYLA >" = True And Val(Mid(GlYear, 1, 4)) >= 2018 = True And (Trim(CheStr) = "<BusProfExclSpecProf>" Or Trim(CheStr) = "<SpeculationIncome>" Or Trim(CheStr) = "<SpecifiedBusIncome>") Then
                ChaBusLossFlg = True
            End If

            ' Here the zero BusLossSetoff line itself is dropped. The next two lines are buffered
            ' and the third is written ahead of them, so the lines A, B, C that follow become C,
            ' A, B. Blanking CheStr keeps the generic writer and the later rules from acting on it
            ' again.
            If StartStr = "<ScheduleCYLA >" = True And Val(Mid(GlYear, 1, 4)) >= 2018 = True And Trim(CheStr) = "<BusLossSetoff>0</BusLossSetoff>" And ChaBusLossFlg = True Then

                CheStr = ""
                ChaBusLossFlg = False
                CheStr = sr.ReadLine()
                VarFirstLine = CheStr
                CheStr = sr.ReadLine()
                VarSecondline = CheStr
                CheStr = sr.ReadLine()
                sw.WriteLine(CheStr)

                sw.WriteLine(VarFirstLine)
                sw.WriteLine(VarSecondline)
                VarFirstLine = ""
                VarSecondline = ""
                CheStr = ""
            End If

            ' Armed by the capital-gains heads and the race-horse profit head, to reorder the next
            ' BusLossSetoff line.
            If StartStr = "<ScheduleCYLA >" = True And Val(Mid(GlYear, 1, 4)) >= 2018 = True And (Trim(CheStr) = "<LTCG>" Or Trim(CheStr) = "<STCG>" Or Trim(CheStr) = "<STCG15Per>" Or Trim(CheStr) = "<STCG30Per>" Or Trim(CheStr) = "<STCGAppRate>" Or Trim(CheStr) = "<LTCG10Per>" Or Trim(CheStr) = "<LTCG20Per>" Or Trim(CheStr) = "<ProfitFrmRaceHorse>") Then
                ChaLTCGFlg = True
            End If

            ' The BusLossSetoff line (any value) and the two lines after it are buffered, and the
            ' fourth line is written first. So L1, L2, L3, L4 come out as L4, L1, L2, L3.
            If StartStr = "<ScheduleCYLA >" = True And Val(Mid(GlYear, 1, 4)) >= 2018 = True And InStr(CheStr, "<BusLossSetoff>", CompareMethod.Text) <> 0 And ChaLTCGFlg = True Then
                VarFirstLine = CheStr
                ChaLTCGFlg = False
                CheStr = sr.ReadLine()
                VarSecondline = CheStr
                CheStr = sr.ReadLine()
                VarThirdline = CheStr
                CheStr = sr.ReadLine()
                sw.WriteLine(CheStr)
                sw.WriteLine(VarFirstLine)
                sw.WriteLine(VarSecondline)
                sw.WriteLine(VarThirdline)

                VarFirstLine = ""
                VarSecondline = ""
                VarThirdline = ""
                CheStr = ""
            End If

            If StartStr = "<ScheduleCYLA >" = True And Val(Mid(GlYear, 1, 4)) >= 2018 = True And Trim(CheStr) = "<OthSrcExclRaceHorseLottery>" Then
                ChaRaceHorseFlg = True
            End If

            ' The BusLossSetoff line is buffered, the line after it is read and not written, and
            ' the following line is buffered. The next line goes first, so L1, L2, L3, L4 come out
            ' as L4, L1, L3.
            If StartStr = "<ScheduleCYLA >" = True And Val(Mid(GlYear, 1, 4)) >= 2018 = True And InStr(CheStr, "<BusLossSetoff>", CompareMethod.Text) <> 0 And ChaRaceHorseFlg = True Then
                VarFirstLine = CheStr
                ChaRaceHorseFlg = False
                CheStr = sr.ReadLine()
                CheStr = sr.ReadLine()
                VarSecondline = CheStr
                CheStr = sr.ReadLine()
                sw.WriteLine(CheStr)
                sw.WriteLine(VarFirstLine)
                sw.WriteLine(VarSecondline)


                VarFirstLine = ""
                VarSecondline = ""
                VarThirdline = ""
                CheStr = ""
            End If


            ''ack no and date
            If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<ReturnFileSec>" = True Then
                ' Runs on the line holding the closing ReturnFileSec tag. The efile elements are
                ' written before that line, because the generic writer in the Else branch writes
                ' it later in the same pass. Single quotes in Glcode are doubled for the SQL
                ' literal.
                If InStr(CheStr, "</ReturnFileSec>", CompareMethod.Text) Then
                    Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If Rs.RecordCount > 0 Then
                        ' "& """ turns a DBNull field into an empty string, so a missing value
                        ' counts as blank here and in the other field reads.
                        If Val(Mid(GlYear, 1, 4)) < 2014 And Rs.Fields("txt1").Value & "" <> "" Then
                            sw.WriteLine("      <AckNoOriginalReturn>" & Rs.Fields("txt1").Value & "" & "</AckNoOriginalReturn>")
                        End If
                        If Rs.Fields("txt2").Value & "" <> "" Then
                            sw.WriteLine("      <NoticeNo>" & Rs.Fields("txt2").Value & "" & "</NoticeNo>")
                        End If
                        If Val(Mid(GlYear, 1, 4)) < 2014 Then
                            sw.WriteLine("      <NoticeDate>" & MdaDate(Rs.Fields("date1").Value & "") & "</NoticeDate>")
                        End If
                    End If
                    Rs.Close()
                End If
            End If
            
            ''ack no and date
            If Val(Mid(GlYear, 1, 4)) >= 2014 And StartStr = "<ReturnType>" = True Then
                ' When the DATE9 row has a non-empty txt1, a fixed block starting with a
                ' ReturnType from GLRetType replaces the original closing line. The original line
                ' and the three lines after it are not written, and the fourth line after it is
                ' kept only if it starts with <TaxStatus>. When txt1 is blank, the original line
                ' is written as usual.
                If InStr(CheStr, "</ReturnType>", CompareMethod.Text) Then
                    Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If Rs.RecordCount > 0 Then
                        If Rs.Fields("txt1").Value & "" <> "" Then
                            sw.WriteLine("      <ReturnType>" & GLRetType & "</ReturnType>")
                            sw.WriteLine("      <ReceiptNo>" & Rs.Fields("txt1").Value & "" & "</ReceiptNo>")
                            sw.WriteLine("      <OrigRetFiledDate>" & MdaDate(Rs.Fields("date3").Value & "") & "</OrigRetFiledDate>")
                            sw.WriteLine("      <ResidentialStatus>RES</ResidentialStatus>")
                            sw.WriteLine("      <ClaimUS9090A91Flg>NO</ClaimUS9090A91Flg>")
                            sw.WriteLine("      <NotifiedUs94AFlg>N</NotifiedUs94AFlg>")
                            sw.WriteLine("      <NoticeDateUnderSec>" & MdaDate(Rs.Fields("date1").Value & "") & "</NoticeDateUnderSec>")
                            
                            CheStr = ""
                            CheStr = sr.ReadLine()
                            CheStr = sr.ReadLine()
                            CheStr = sr.ReadLine()
                            CheStr = sr.ReadLine()
                            If Mid(Trim(CheStr), 1, 11) = "<TaxStatus>" Then
                                sw.WriteLine(CheStr)
                            End If
                            CheStr = ""
                        End If
                    End If
                    Rs.Close()
                End If
            End If

            ' The two lines captured after </AmtOfTaxWithCred> are written just before the
            ' </ScheduleMATC> line, which the Else branch writes later in this pass.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = "<ScheduleMATC >" = True Then
                If InStr(CheStr, "</ScheduleMATC>", CompareMethod.Text) Then
                    sw.WriteLine(VarFirstLine)
                    sw.WriteLine(VarSecondline)

                End If
            End If

            ' The CompSharePercent line is held back instead of written, and the check after the
            ' Else block emits it after the </AddressDetail> line.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<HoldingStatus>" = True And InStr(CheStr, "<CompSharePercent>", CompareMethod.Text) Then
                VarFirstLine = CheStr

            ElseIf Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<ScheduleBA >" = True And InStr(CheStr, "</AssetOutsideIndiaFlg>", CompareMethod.Text) Then
                VarFirstLine = CheStr
            Else
                ' Emits the held line ahead of the schedule's closing tag, either the ScheduleBA
                ' flag line or the line held at the start of ZALVERIXScheduleUD.
                If Val(Mid(GlYear, 1, 4)) >= 2012 And (StartStr = "<ScheduleBA >" = True And InStr(CheStr, "</ScheduleBA>", CompareMethod.Text) Or StartStr = "<ZALVERIXScheduleUD >" = True And InStr(CheStr, "</ZALVERIXScheduleUD>", CompareMethod.Text)) Then
                    sw.WriteLine(VarFirstLine)
                End If

                If Val(Mid(GlYear, 1, 4)) >= 2012 And EndStr = "</BusOrganisation>" = True And Trim(CheStr) = Trim(EndStr) Then
                    ' The BusOrgType text must match exactly to pick one of AMG1 to AMG4. With any
                    ' other value Rs1 stays closed and nothing is inserted.
                    If Trim(mid_bo) = "<BusOrgType>AMALGAMATING</BusOrgType>" Then
                        Rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(mid_bo) = "<BusOrgType>AMALGAMATED</BusOrgType>" Then
                        Rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(mid_bo) = "<BusOrgType>DEMERGED</BusOrgType>" Then
                        Rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(mid_bo) = "<BusOrgType>RESULTING</BusOrgType>" Then
                        Rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    End If
                    ' Only the first ret_dep1 row is used. The PAN and address block is written
                    ' before the closing BusOrganisation line.
                    If Rs1.State = ADODB.ObjectStateEnum.adStateOpen Then
                        If Rs1.RecordCount > 0 Then
                            Rs1.MoveFirst()
                            sw.WriteLine("        <BusOrgPAN>" & Rs1.Fields("fig_1").Value & "" & "</BusOrgPAN>")
                            sw.WriteLine("        <AddressDetail>")
                            sw.WriteLine("            <AddrDetail>" & Rs1.Fields("descr").Value & "" & "</AddrDetail>")
                            sw.WriteLine("            <CityOrTownOrDistrict>" & Rs1.Fields("city").Value & "" & "</CityOrTownOrDistrict>")
                            sw.WriteLine("            <StateCode>" & Rs1.Fields("state").Value & "" & "</StateCode>")
                            sw.WriteLine("            <PinCode>" & Rs1.Fields("pin").Value & "" & "</PinCode>")
                            sw.WriteLine("        </AddressDetail>")
                        End If
                        Rs1.Close()
                    End If
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<BusOrganisation>" = True Then
                    If InStr(CheStr, "BusOrgType", CompareMethod.Text) Then
                        mid_bo = CheStr
                    End If
                End If
                ' Empty acknowledgement and notice tags are dropped instead of copied.
                If Trim(CheStr) = "<AckNoOriginalReturn></AckNoOriginalReturn>" Or Trim(CheStr) = "<NoticeNo></NoticeNo>" Then
                    CheStr = ""
                End If
                If CheStr <> "" Then
                    sw.WriteLine(CheStr)
                End If
            End If

            ' Runs after the generic writer has written the </AddressDetail> line, so the held
            ' CompSharePercent line lands right after it. Clearing the buffer keeps it from being
            ' written twice.
            If VarFirstLine <> "" And Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<HoldingStatus>" = True And InStr(CheStr, "</AddressDetail>", CompareMethod.Text) Then
                sw.WriteLine(VarFirstLine)
                VarFirstLine = ""
            End If
            ' The line after the opening ZALVERIXScheduleUD tag is consumed here and written just
            ' before </ZALVERIXScheduleUD>, moving it to the end of the schedule.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = Trim(CheStr) And Trim(CheStr) = "<ZALVERIXScheduleUD >" Then
                VarFirstLine = sr.ReadLine()
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = "<ScheduleMATC >" = True Then
                If InStr(CheStr, "</AmtOfTaxWithCred>", CompareMethod.Text) Then
                    ' The two lines after </AmtOfTaxWithCred> are read directly, which removes
                    ' them from their place until </ScheduleMATC>.
                    VarFirstLine = sr.ReadLine()
                    VarSecondline = sr.ReadLine()

                End If
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<EducationCess>" = True Then
                If InStr(CheStr, "</GrossTaxLiability>", CompareMethod.Text) Then

                    ' The GrossTaxLiability line has already been written, and two renamed copies
                    ' follow with a zero CreditUS115JD between them. For example,
                    ' <GrossTaxLiability>500</GrossTaxLiability> is followed by GrossTaxPayable
                    ' 500, CreditUS115JD 0 and TaxPaidUnderCredit 500.
                    sw.WriteLine(Replace(CheStr, "GrossTaxLiability", "GrossTaxPayable"))
                    sw.WriteLine(" <CreditUS115JD>0</CreditUS115JD>")
                    sw.WriteLine(Replace(CheStr, "GrossTaxLiability", "TaxPaidUnderCredit"))


                End If

            End If

            ' The line containing EndStr is handled in full before the loop exits, so the closing
            ' tag is included in the output.
            If InStr(CheStr, EndStr, CompareMethod.Text) Then
                Exit While
            End If
            PointerFlg = 1

        End While
        ' The tag is appended after the whole section, following its end line.
        If EndStr = "</StatusOrCompanyType>" And Val(Mid(GlYear, 1, 4)) < 2014 Then
            sw.WriteLine(" <ChangeInAddress>N</ChangeInAddress>")
        End If

        ' Both streams must be closed, which flushes the writer, before the duplicate file is
        ' copied back.
        sr.Close()
        sw.Close()

        ' Overwrites ClientPath with the accumulated output and deletes the duplicate, so later
        ' appends start from an empty file.
        If flg = True Then
            Dim strSource As FileInfo = New FileInfo(ClientPath + "_dup")
            Dim strdest As FileInfo = strSource.CopyTo(ClientPath, True)
            strSource.Delete()
        End If
    End Sub
    ''' <summary>
    ''' Copies only the blocks that start at a line containing StartStr, and stops at the exact line
    ''' "    &lt;/ScheduleHP&gt;", which is not written. For each block, the lines after the header
    ''' are buffered (five before 2015, four from 2015). The address lines are copied first, the
    ''' buffers are re-emitted around the tenant and rent parts, and the line after
    ''' &lt;/Rentdetails&gt; is written only if it contains EndStr.
    ''' </summary>
    Private Sub edfunGeneral_H_2012(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim fw As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fw)
        Dim sr As New StreamReader(_sourceStream)
        Dim CheStr As String
        Dim PointerFlg As Integer
        Dim Varheadline As String = ""
        Dim VarFirstline As String = ""
        Dim VarSecondline As String = ""
        Dim VarThirdline As String = ""
        Dim Varfivthline As String = ""
        Dim VarSixthline As String = ""
        Dim chflg As Boolean = False

        While sr.Peek > -1
            CheStr = sr.ReadLine()
            If CheStr = "    </ScheduleHP>" Then
                Exit While
            End If
            If (InStr(CheStr, StartStr, CompareMethod.Text) <> 0) Then
                Varheadline = ""
                VarFirstline = ""
                VarSecondline = ""
                VarThirdline = ""
                Varfivthline = ""
                VarSixthline = ""
                sw.WriteLine(CheStr)
                CheStr = sr.ReadLine()
                Varheadline = CheStr
                CheStr = sr.ReadLine()
                VarFirstline = CheStr
                CheStr = sr.ReadLine()
                VarSecondline = CheStr
                CheStr = sr.ReadLine()
                VarThirdline = CheStr
                ' Before 2015 the block has one more leading line. From 2015 Varfivthline stays
                ' empty and is never written.
                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    CheStr = sr.ReadLine()
                    Varfivthline = CheStr
                End If

                CheStr = sr.ReadLine()
                chflg = False
                ' The next line is either the opening AddressDetail tag or one more line to hold
                ' until after the tenant details.
                If Trim(CheStr) = "<AddressDetail>" Then
                    chflg = True
                Else
                    VarSixthline = CheStr
                End If
                If Trim(Varheadline) <> "" Then
                    sw.WriteLine(Varheadline)
                End If
                ' Copies lines through the first one containing </AddressDetail>. Each
                ' <AddressDetail> line is written before the next read, so the opening tag comes
                ' first.
                While InStr(CheStr, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(CheStr) = "<AddressDetail>" And chflg = True Then
                        sw.WriteLine(CheStr)
                    End If
                    CheStr = sr.ReadLine()
                    sw.WriteLine(CheStr)
                End While
                If Trim(VarFirstline) <> "" Then
                    sw.WriteLine(VarFirstline)
                End If
                If Trim(VarSecondline) <> "" Then
                    sw.WriteLine(VarSecondline)
                End If
                CheStr = sr.ReadLine()
                ' From 2015, an ifLetOut Y line goes just before TenantDetails and is then
                ' cleared, so the check after the tenant loop does not repeat it.
                If Trim(CheStr) = "<TenantDetails>" And Trim(VarThirdline) = "<ifLetOut>Y</ifLetOut>" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                    sw.WriteLine(VarThirdline)
                    VarThirdline = ""
                End If
                ' Copies the lines up to the <Rentdetails> line, which is held for the next loop,
                ' and leaves out empty PAN_CoOwner elements.
                While InStr(CheStr, "<Rentdetails>", CompareMethod.Text) = 0
                    If Trim(CheStr) <> "<PAN_CoOwner />" Then
                        sw.WriteLine(CheStr)
                    End If
                    CheStr = sr.ReadLine()
                    If Trim(CheStr) = "<TenantDetails>" And Trim(VarThirdline) = "<ifLetOut>Y</ifLetOut>" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        sw.WriteLine(VarThirdline)
                        VarThirdline = ""
                    End If
                End While
                ' Buffered lines not placed earlier are written just ahead of the Rentdetails
                ' element.
                If Trim(VarThirdline) <> "" Then
                    sw.WriteLine(VarThirdline)
                End If
                If Trim(Varfivthline) <> "" Then
                    sw.WriteLine(Varfivthline)
                End If
                If Trim(VarSixthline) <> "" Then
                    sw.WriteLine(VarSixthline)
                End If
                ' Copies the rent details, and the statement after the loop writes their closing
                ' line.
                While InStr(CheStr, "</Rentdetails>", CompareMethod.Text) = 0
                    sw.WriteLine(CheStr)
                    CheStr = sr.ReadLine()
                End While
                sw.WriteLine(CheStr)
                ' If this line does not contain EndStr, it is not written.
                CheStr = sr.ReadLine()

                If InStr(CheStr, EndStr, CompareMethod.Text) <> 0 Then
                    sw.WriteLine(CheStr)
                End If
                PointerFlg = 1
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub
End Class
