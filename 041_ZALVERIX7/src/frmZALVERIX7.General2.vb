' Copies one tag-delimited section of the text file at ClientPath into ClientPath & "_Dup" and
' reshapes it for the year given by the first four characters of GlYear. Lines are skipped until
' one contains StartStr. From there each line is written, dropped, held back or moved, until a
' line containing EndStr has been handled. Depending on StartStr, some elements are reordered and
' others are added from the efile and ret_dep1 tables through the shared connection con. The _Dup
' file is opened for append, so successive calls accumulate sections; a call with flg True copies
' it over ClientPath and then deletes it.
Imports System.IO
Partial Public Class frmZALVERIX7
    Inherits System.Windows.Forms.Form
    Private Sub edfunGeneral_2(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        'whenever start tag is same ot end tage than the flage should be specified true '
        Dim found As Integer
        ' fs is a shared field rather than a local; it is closed through ofile at the end.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim Rfile As New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim ofile As New StreamReader(fs)
        Dim line As String = ""
        Dim line1 As String = ""
        ' B, b1 and b2 are armed when a matching heading line is seen inside ScheduleCYLA, so that
        ' only the next BusLossSetoff line under that heading is reordered.
        Dim B As Boolean = False
        Dim b1 As Boolean = False
        Dim b2 As Boolean = False
        Dim str1 As String = ""
        ' Client-side cursors are used so that RecordCount returns a real count for the checks
        ' below.
        Dim rst As New ADODB.Recordset
        rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsta As New ADODB.Recordset
        rsta.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Holds the BusOrgType line seen inside BusOrganisation, so the closing tag can pick the
        ' matching ret_dep1 rows.
        Dim BuspmOrgType As String = ""
        ' Peek returns -1 at end of stream, so the loop also stops when EndStr never appears.
        While ofile.Peek() > -1
            Dim lstr As String
            lstr = ofile.ReadLine()
            If found = 1 Then
            ElseIf InStr(lstr, StartStr, CompareMethod.Text) = 0 Then
                Continue While
            End If
            ' Val(Mid(GlYear, 1, 4)) reads a year such as "2018-19" as 2018; every year test below
            ' works the same way.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And (Trim(lstr) = "<BusProfExclSpecProf>" Or Trim(lstr) = "<SpeculationIncome>" Or Trim(lstr) = "<SpecifiedBusIncome>") Then B = True
            ' The zero-valued BusLossSetoff line is dropped and the next three lines A, B, C are
            ' written as C, A, B. Clearing lstr keeps the later steps from writing it again.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(lstr) = "<BusLossSetoff>0</BusLossSetoff>" And B Then
                lstr = "" : B = False
                lstr = ofile.ReadLine() : line1 = lstr
                lstr = ofile.ReadLine() : line = lstr
                lstr = ofile.ReadLine() : Rfile.WriteLine(lstr)
                Rfile.WriteLine(line1)
                Rfile.WriteLine(line)
                line1 = "" : line = "" : lstr = ""
            End If
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And (Trim(lstr) = "<LTCG>" Or Trim(lstr) = "<STCG>" Or Trim(lstr) = "<STCG15Per>" Or Trim(lstr) = "<STCG30Per>" Or Trim(lstr) = "<STCGAppRate>" Or Trim(lstr) = "<LTCG10Per>" Or Trim(lstr) = "<LTCG20Per>" Or Trim(lstr) = "<ProfitFrmRaceHorse>") Then b1 = True
            ' Here the BusLossSetoff line X is kept; X, A, B, C is written as C, X, A, B.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(lstr, "<BusLossSetoff>", CompareMethod.Text) And b1 Then
                line1 = lstr : b1 = False
                lstr = ofile.ReadLine() : line = lstr
                lstr = ofile.ReadLine() : str1 = lstr
                lstr = ofile.ReadLine() : Rfile.WriteLine(lstr)
                Rfile.WriteLine(line1)
                Rfile.WriteLine(line)
                Rfile.WriteLine(str1)
                line1 = "" : line = "" : str1 = "" : lstr = ""
            End If
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(lstr) = "<OthSrcExclRaceHorseLottery>" Then b2 = True
            ' Here X, A, B, C becomes C, X, B: the first line after X is read and discarded.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(lstr, "<BusLossSetoff>", CompareMethod.Text) And b2 Then
                line1 = lstr : b2 = False
                lstr = ofile.ReadLine()
                lstr = ofile.ReadLine() : line = lstr
                lstr = ofile.ReadLine() : Rfile.WriteLine(lstr)
                Rfile.WriteLine(line1)
                Rfile.WriteLine(line)
                line1 = "" : line = "" : str1 = "" : lstr = ""
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<ReturnFileSec>" And InStr(lstr, "</ReturnFileSec>", CompareMethod.Text) Then
                rst.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rst.RecordCount > 0 And TempRetSec <> "14" Then
                    ' The date is written whenever a row exists and the year is before 2014, even
                    ' if txt1 or txt2 were empty.
                    If Val(Mid(GlYear, 1, 4)) < 2014 And rst.Fields("txt1").Value & "" <> "" Then Rfile.WriteLine("      <AckNoOriginalReturn>" & rst.Fields("txt1").Value & "" & "</AckNoOriginalReturn>")
                    If rst.Fields("txt2").Value & "" <> "" Then Rfile.WriteLine("      <NoticeNo>" & rst.Fields("txt2").Value & "" & "</NoticeNo>")
                    If Val(Mid(GlYear, 1, 4)) < 2014 Then Rfile.WriteLine("      <NoticeDate>" & MdaDate(rst.Fields("date1").Value & "") & "</NoticeDate>")
                End If
                rst.Close()
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2014 And StartStr = "<ReturnType>" And InStr(lstr, "</ReturnType>", CompareMethod.Text) Then
                rst.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rst.RecordCount > 0 Then
                    ' An empty txt1 leaves the original ReturnType line to be written unchanged.
                    If rst.Fields("txt1").Value & "" <> "" Then
                        Rfile.WriteLine("      <ReturnType>" & GLRetType & "</ReturnType>")
                        Rfile.WriteLine("      <ReceiptNo>" & rst.Fields("txt1").Value & "" & "</ReceiptNo>")
                        Rfile.WriteLine("      <OrigRetFiledDate>" & MdaDate(rst.Fields("date3").Value & "") & "</OrigRetFiledDate>")
                        Rfile.WriteLine("      <ResidentialStatus>RES</ResidentialStatus>")
                        Rfile.WriteLine("      <ClaimUS9090A91Flg>NO</ClaimUS9090A91Flg>")
                        Rfile.WriteLine("      <NotifiedUs94AFlg>N</NotifiedUs94AFlg>")
                        Rfile.WriteLine("      <NoticeDateUnderSec>" & MdaDate(rst.Fields("date1").Value & "") & "</NoticeDateUnderSec>")
                        lstr = ""
                        ' The four lines after the closing ReturnType tag are consumed. Only the
                        ' fourth is kept, and only if it starts with a TaxStatus tag. Clearing
                        ' lstr drops the original ReturnType line, which the generated one above
                        ' replaces.
                        lstr = ofile.ReadLine()
                        lstr = ofile.ReadLine()
                        lstr = ofile.ReadLine()
                        lstr = ofile.ReadLine()
                        If Mid(Trim(lstr), 1, 11) = "<TaxStatus>" Then Rfile.WriteLine(lstr)
                        lstr = ""
                    End If
                End If
                rst.Close()
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = "<ScheduleMATC >" And InStr(lstr, "</ScheduleMATC>", CompareMethod.Text) Then
                ' Writes the two lines held back after AmtOfTaxWithCred, so they land just before
                ' the closing ScheduleMATC tag.
                Rfile.WriteLine(line)
                Rfile.WriteLine(line1)
            End If
            ' The CompSharePercent line is held instead of written and comes out after the next
            ' closing AddressDetail line.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<HoldingStatus>" And InStr(lstr, "<CompSharePercent>", CompareMethod.Text) Then
                line = lstr
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<ScheduleBA >" And InStr(lstr, "</AssetOutsideIndiaFlg>", CompareMethod.Text) Then
                line = lstr
            Else
                ' Also emits the line held back right after the <ZALVERIXScheduleUD > start line,
                ' moving it to the end of that schedule.
                If Val(Mid(GlYear, 1, 4)) >= 2012 And (StartStr = "<ScheduleBA >" And InStr(lstr, "</ScheduleBA>", CompareMethod.Text) Or (StartStr = "<ZALVERIXScheduleUD >" And InStr(lstr, "</ZALVERIXScheduleUD>", CompareMethod.Text))) Then Rfile.WriteLine(line)
                ' Runs on the closing BusOrganisation line, so the PAN and address from the first
                ' ret_dep1 row are written inside the element, before its closing tag.
                If Val(Mid(GlYear, 1, 4)) >= 2012 And EndStr = "</BusOrganisation>" And Trim(lstr) = Trim(EndStr) Then
                    If Trim(BuspmOrgType) = "<BusOrgType>AMALGAMATING</BusOrgType>" Then
                        rsta.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(BuspmOrgType) = "<BusOrgType>AMALGAMATED</BusOrgType>" Then
                        rsta.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(BuspmOrgType) = "<BusOrgType>DEMERGED</BusOrgType>" Then
                        rsta.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(BuspmOrgType) = "<BusOrgType>RESULTING</BusOrgType>" Then
                        rsta.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    End If
                    ' For any other organisation type nothing was opened, so nothing is added.
                    If rsta.State = ADODB.ObjectStateEnum.adStateOpen Then
                        If rsta.RecordCount > 0 Then
                            rsta.MoveFirst()
                            Rfile.WriteLine("        <BusOrgPAN>" & rsta.Fields("fig_1").Value & "" & "</BusOrgPAN>")
                            Rfile.WriteLine("        <AddressDetail>")
                            Rfile.WriteLine("            <AddrDetail>" & rsta.Fields("descr").Value & "" & "</AddrDetail>")
                            Rfile.WriteLine("            <CityOrTownOrDistrict>" & rsta.Fields("city").Value & "" & "</CityOrTownOrDistrict>")
                            Rfile.WriteLine("            <StateCode>" & rsta.Fields("state").Value & "" & "</StateCode>")
                            Rfile.WriteLine("            <PinCode>" & rsta.Fields("pin").Value & "" & "</PinCode>")
                            Rfile.WriteLine("        </AddressDetail>")
                        End If
                        rsta.Close()
                    End If
                End If
                ' The BusOrgType line is both remembered here and written normally below.
                If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<BusOrganisation>" And InStr(lstr, "BusOrgType", CompareMethod.Text) Then BuspmOrgType = lstr
                ' Empty AckNoOriginalReturn and NoticeNo elements are dropped from the output.
                If Trim(lstr) = "<AckNoOriginalReturn></AckNoOriginalReturn>" Or Trim(lstr) = "<NoticeNo></NoticeNo>" Then lstr = ""
                If lstr <> "" Then Rfile.WriteLine(lstr)
            End If
            ' Runs after the closing AddressDetail line has been written, so the held
            ' CompSharePercent line follows it. line is then cleared so it is written only once.
            If line <> "" And Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<HoldingStatus>" And InStr(lstr, "</AddressDetail>", CompareMethod.Text) Then
                Rfile.WriteLine(line) : line = ""
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = Trim(lstr) And Trim(lstr) = "<ZALVERIXScheduleUD >" Then
                ' The start line has already been written above; the line after it is read now and
                ' so skips the normal path.
                line = ofile.ReadLine()
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = "<ScheduleMATC >" And InStr(lstr, "</AmtOfTaxWithCred>", CompareMethod.Text) Then
                line = ofile.ReadLine() : line1 = ofile.ReadLine()
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<EducationCess>" And InStr(lstr, "</GrossTaxLiability>", CompareMethod.Text) Then
                ' Only the tag name changes. For example, a GrossTaxLiability line holding 500
                ' also yields a GrossTaxPayable line holding 500 and a TaxPaidUnderCredit line
                ' holding 500, with a zero CreditUS115JD between them.
                Rfile.WriteLine(Replace(lstr, "GrossTaxLiability", "GrossTaxPayable"))
                Rfile.WriteLine(" <CreditUS115JD>0</CreditUS115JD>")
                Rfile.WriteLine(Replace(lstr, "GrossTaxLiability", "TaxPaidUnderCredit"))
            End If
            ' The EndStr line has already been handled above, so it is included in the output. If
            ' StartStr and EndStr match the same line, only that line is copied.
            If InStr(lstr, EndStr, CompareMethod.Text) Then Exit While
            found = 1
        End While
        ' Added after the section, whether or not EndStr was found.
        If EndStr = "</StatusOrCompanyType>" And Val(Mid(GlYear, 1, 4)) < 2014 Then Rfile.WriteLine(" <ChangeInAddress>N</ChangeInAddress>")
        ' Closing the reader also closes fs. Closing the writer flushes the _Dup file before it is
        ' copied.
        ofile.Close()
        Rfile.Close()
        If flg Then
            Dim fi As System.IO.FileInfo = New System.IO.FileInfo(ClientPath & "_Dup")
            ' Overwrites ClientPath. Deleting _Dup afterwards means the next append starts from an
            ' empty file.
            Dim fs2 As System.IO.FileInfo = fi.CopyTo(ClientPath, True)
            fi.Delete()
        End If
    End Sub

End Class
