' Rewrites the XML file at ClientPath line by line with plain text matching, not an XML parser,
' and uses ClientPath & "_Dup" as a scratch copy. RemoveRows_Xml works alone: it rebuilds _Dup
' from the whole file, copies it back over ClientPath and deletes it. EditXmlFile starts a fresh
' _Dup holding the lines up to <PersonalInfo>. The edfun methods and FillNotice open _Dup in
' Append mode and add selected or reordered sections to its end, so the output order follows the
' call order. Among the appending methods, only edfunGeneral_2 and edfunGeneral_2_SI with flg True
' copy _Dup back over ClientPath and delete it. Every reader opens ClientPath afresh from its
' first line, and all of them except RemoveRows_Xml store that stream in the shared fs field.
Imports System.IO
Imports ADODB
Imports ZALVERIX_2.mdMain
Imports VB = Microsoft.VisualBasic

Partial Public Class frmZALVERIX2
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Streams every line of ClientPath into a fresh _Dup, renaming and stripping text on the way,
    ''' then replaces ClientPath with the result.
    ''' </summary>
    Private Sub RemoveRows_Xml()
        Dim asd As New FileStream(ClientPath, FileMode.Open)
        Dim file As New FileInfo(ClientPath & "_Dup")
        Dim filess As FileInfo
        ' FileMode.CreateNew throws if the copy exists, so a leftover is removed first.
        If file.Exists Then
            file.Delete()
        End If
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim strm As StreamWriter = New StreamWriter(fs1)

        Dim str As String
        Dim EndVar As Integer
        Dim StartVar As Integer
        Dim sr As StreamReader = New StreamReader(asd)
        Dim srrep As String
        Dim srrep2 As String
        ' These namespace attributes are removed wherever they occur in a line. The InStr tests
        ' ignore case, but Replace uses its default binary compare, so only text with exactly this
        ' casing is removed.
        srrep = "xmlns=""http://incometaxindiaefiling.gov.in/ZALVERIX2"""
        srrep2 = "xmlns=""http://incometaxindiaefiling.gov.in/master"""

        Do While sr.Peek() > -1
            Dim curstr As String
            curstr = sr.ReadLine()
            ' vbTextCompare is text comparison, so tag matches ignore case.
            If InStr(curstr, "NewDataSet", vbTextCompare) <> 0 Then
                curstr = Replace(curstr, "NewDataSet", "ZALVERIX")
            End If
            If curstr <> "<NewDataSet>" And curstr <> "</NewDataSet>" Then
                If InStr(curstr, srrep, vbTextCompare) <> 0 Then
                    curstr = Replace(curstr, srrep, "")
                End If

                If InStr(curstr, srrep2, vbTextCompare) <> 0 Then
                    curstr = Replace(curstr, srrep2, "")
                End If

                If InStr(curstr, "NewDataSet", vbTextCompare) <> 0 Then
                    curstr = Replace(curstr, "NewDataSet ", "ITRETURN:ZALVERIX")
                End If

                ' Cuts the time part out of date values. For "<D>2013-04-01T00:00:00+05:30</D>",
                ' StartVar points at "T" and EndVar at the following "<". The pieces
                ' "<D>2013-04-01" and "</D>" are joined, giving "<D>2013-04-01</D>".
                If InStr(curstr, "T00:00:00", vbTextCompare) <> 0 Then
                    StartVar = InStr(curstr, "T00:", vbTextCompare)
                    ' The line must contain a "<" after the time. If it does not, EndVar is 0 and
                    ' Mid with a start of 0 throws.
                    EndVar = InStr(StartVar, curstr, "<", 1)
                    Dim newstar As String
                    newstar = Mid(curstr, 1, StartVar - 1) & Mid(curstr, EndVar)
                    strm.WriteLine(newstar)
                Else
                    strm.WriteLine(curstr)
                End If
            End If

        Loop
        ' Closing the reader also closes asd, which releases ClientPath before CopyTo overwrites
        ' it.
        sr.Close()
        strm.Close()
        ' The copy overwrites ClientPath, and then the scratch file is deleted.
        filess = file.CopyTo(ClientPath, True)
        file.Delete()
    End Sub
    ''' <summary>
    ''' Writes the opening lines of ClientPath into a new _Dup and stops there. It leaves ClientPath
    ''' unchanged and leaves _Dup in place for the appending methods.
    ''' </summary>
    Private Sub EditXmlFile()
        Dim EndVar As Integer
        Dim StartVar As Integer
        Dim Str As String
        ' This assigns the shared fs field, not a local variable. sr.Close closes it again.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim file As New FileInfo(ClientPath & "_Dup")
        Dim filess As FileInfo
        If file.Exists Then
            file.Delete()
        End If
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim strm As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim CurStr As String
        Do While sr.Peek() > -1
            CurStr = sr.ReadLine()
            If InStr(CurStr, "<PersonalInfo>", vbTextCompare) <> 0 Then
                strm.WriteLine(CurStr)
                ' The <PersonalInfo> line is written before the loop exits, so _Dup ends with that
                ' tag and nothing after it is copied.
                Exit Do
            Else
                strm.WriteLine(CurStr)
            End If
        Loop
        sr.Close()
        strm.Close()
    End Sub

    ''' <summary>
    ''' Appends to _Dup every line from the first one containing StartStr through the first one
    ''' containing EndStr. For a &lt;FilingStatus&gt; section it also inserts notice and receipt
    ''' elements read from the efile table, depending on the year in GlYear.
    ''' </summary>
    Private Sub edfunGeneral_2(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim Str As String
        Dim i As Integer
        ' Becomes True once the 2014+ branch has written its own <ReturnType>.
        Dim a As Boolean = False
        Dim MyRecordset As New Recordset
        fs = New FileStream(ClientPath, FileMode.Open)
        ' Append mode creates _Dup if it is missing and keeps whatever earlier calls wrote.
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim strm As StreamWriter = New StreamWriter(fs1)

        Dim sr As StreamReader = New StreamReader(fs)
        Do While sr.Peek() > -1
            Dim curstr As String
            curstr = sr.ReadLine()
            ' Until a StartStr line is seen, i is 0 and lines jump to A1 without being written.
            ' After that, every line is copied.
            If i = 1 Then
            ElseIf InStr(curstr, StartStr, vbTextCompare) = 0 Then
                GoTo A1
            End If

            ' Once a <ReturnType> has been inserted from the database, any <ReturnType> line from
            ' the source is skipped so the element appears only once.
            If a And StartStr = "<FilingStatus>" And InStr(curstr, "<ReturnType>", vbTextCompare) <> 0 Then GoTo A2

            strm.WriteLine(curstr)

            ' The EndStr line is written, and then reading stops. The rest of ClientPath is not
            ' copied.
            If InStr(curstr, EndStr, vbTextCompare) <> 0 Then GoTo ex

            i = 1
A1:
            ' Val reads the first four characters of GlYear. For example, "2013-14" gives 2013 and
            ' takes this branch, while "2014-15" gives 2014 and takes the branch below. The insert
            ' happens right after the line containing </ReturnFileSec> is processed.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2014 And StartStr = "<FilingStatus>" And InStr(curstr, "</ReturnFileSec>", vbTextCompare) <> 0 Then
                ' Single quotes in Glcode are doubled to keep the SQL literal intact, so O'Neil
                ' becomes O''Neil.
                MyRecordset.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If MyRecordset.RecordCount > 0 Then
                    If MyRecordset.Fields("txt1").Value & "" <> "" Then strm.WriteLine("      <AckNoOriginalReturn>" & MyRecordset.Fields("txt1").Value & "" & "</AckNoOriginalReturn>")
                    If MyRecordset.Fields("txt2").Value & "" <> "" Then strm.WriteLine("      <NoticeNo>" & MyRecordset.Fields("txt2").Value & "" & "</NoticeNo>")
                    ' This line is written whenever a DATE9 row exists, even when the two optional
                    ' lines above were not.
                    strm.WriteLine("      <NoticeDate>" & MdaDate(MyRecordset.Fields("date1").Value & "") & "</NoticeDate>")
                End If
                MyRecordset.Close()
            End If

            ' From 2014 on, the four elements are written only when txt1 is non-empty. txt1
            ' becomes ReceiptNo and txt2 becomes NoticeNo.
            If Val(Mid(GlYear, 1, 4)) >= 2014 And StartStr = "<FilingStatus>" And InStr(curstr, "</ReturnFileSec>", vbTextCompare) <> 0 Then
                MyRecordset.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If MyRecordset.RecordCount > 0 Then
                    If MyRecordset.Fields("txt1").Value & "" <> "" Then
                        strm.WriteLine("      <NoticeNo>" & MyRecordset.Fields("txt2").Value & "" & "</NoticeNo>")
                        strm.WriteLine("      <ReturnType>" & MyRecordset.Fields("txt3").Value & "" & "</ReturnType>")
                        strm.WriteLine("      <ReceiptNo>" & MyRecordset.Fields("txt1").Value & "" & "</ReceiptNo>")
                        strm.WriteLine("      <OrigRetFiledDate>" & MdaDate(MyRecordset.Fields("date3").Value & "") & "</OrigRetFiledDate>")
                        a = True
                    End If
                End If
                MyRecordset.Close()
            End If
A2:
        Loop

ex:
        sr.Close()
        strm.Close()
        ' With flg True, _Dup, including the output of earlier appending calls, replaces
        ' ClientPath and is deleted.
        If flg = True Then
            Dim filess As FileInfo
            Dim file As New FileInfo(ClientPath & "_Dup")
            filess = file.CopyTo(ClientPath, True)
            file.Delete()
        End If
    End Sub
    ''' <summary>
    ''' Appends one &lt;NoticeDateUnderSec&gt; line built from date1 of the code's DATE9 row. It
    ''' writes nothing when no row exists.
    ''' </summary>
    Private Sub FillNotice()
        Dim MyRecordset As New Recordset
        ' This local fs hides the shared field, so the field is left unchanged here.
        Dim fs As FileStream
        fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim strm As StreamWriter = New StreamWriter(fs)
        MyRecordset.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If MyRecordset.RecordCount > 0 Then strm.WriteLine("      <NoticeDateUnderSec>" & MdaDate(MyRecordset.Fields("date1").Value & "") & "</NoticeDateUnderSec>")
        MyRecordset.Close()
        strm.Close()
    End Sub
    ''' <summary>
    ''' Like edfunGeneral_2 without database inserts. It copies from the first StartStr line through
    ''' EndStr, and keeps copying while the line right after each EndStr line starts another
    ''' StartStr section.
    ''' </summary>
    Private Sub edfunGeneral_2_SI(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim Str As String
        Dim i As Integer
        Dim MyRecordset As New Recordset

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim strm As StreamWriter = New StreamWriter(fs1)

        Dim sr As StreamReader = New StreamReader(fs)
        Do While sr.Peek() > -1
            Dim curstr As String
            curstr = sr.ReadLine
            If i = 1 Then
            ElseIf InStr(curstr, StartStr, vbTextCompare) = 0 Then
                GoTo A1
            End If
            strm.WriteLine(curstr)

            ' Reads ahead one line to see whether a repeated section follows.
            If InStr(curstr, EndStr, vbTextCompare) <> 0 Then
                curstr = sr.ReadLine
                If InStr(curstr, StartStr, vbTextCompare) <> 0 Then
                    strm.WriteLine(curstr)
                Else
                    ' A read-ahead line that does not start a new section is not written.
                    GoTo ex
                End If
            End If

            i = 1
A1:
        Loop
ex:
        sr.Close()
        strm.Close()
        If flg = True Then
            Dim filess As FileInfo
            Dim file As New FileInfo(ClientPath & "_Dup")
            filess = file.CopyTo(ClientPath, True)
            file.Delete()
        End If
    End Sub


    ''' <summary>
    ''' Appends each StartStr section of the house property schedule to _Dup with some lines moved.
    ''' Lines outside these sections are not written.
    ''' </summary>
    Private Sub edfunGeneral_H_2012(ByVal StartStr As String, ByVal EndStr As String)
        Dim Str As String
        Dim i As Integer
        Dim ifletout As Boolean
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim strm As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim pvtCorspPincode As String = ""
        Dim pvtCorspTalukCode As String = ""
        Dim pvtCorspvillagecode As String = ""
        Dim ptyy As String = ""
        Dim rentdetails As String = ""
        Dim AdressDetail As String = ""
        Dim flg As Boolean = False
        Do While sr.Peek() > -1
            Dim CurStr As String

            CurStr = sr.ReadLine
            ' This is an exact comparison, including the four leading spaces. Reading stops here,
            ' so later schedules are never examined.
            If (CurStr = "    </ScheduleHP>") Then
                Exit Do
            End If
            If InStr(CurStr, StartStr, vbTextCompare) <> 0 Then
                pvtCorspPincode = ""
                pvtCorspTalukCode = ""
                pvtCorspvillagecode = "" : ptyy = "" : rentdetails = "" : AdressDetail = ""
                strm.WriteLine(CurStr)
                ' The five lines after the start line are held back. Only the first is written
                ' before the address block; the rest are placed later.
                CurStr = sr.ReadLine
                pvtCorspPincode = CurStr
                CurStr = sr.ReadLine
                pvtCorspTalukCode = CurStr
                CurStr = sr.ReadLine
                pvtCorspvillagecode = CurStr
                CurStr = sr.ReadLine
                ptyy = CurStr
                CurStr = sr.ReadLine
                rentdetails = CurStr
                CurStr = sr.ReadLine
                flg = False
                ' The sixth line is either the <AddressDetail> opening tag, which is copied, or
                ' another line that is held and written before <Rentdetails>.
                If Trim(CurStr) = "<AddressDetail>" Then
                    flg = True
                Else
                    AdressDetail = CurStr
                End If

                If Trim(pvtCorspPincode) <> "" Then strm.WriteLine(pvtCorspPincode)
                ' The section must contain </AddressDetail>, <Rentdetails> and </Rentdetails>.
                ' Otherwise ReadLine returns Nothing at end of file, InStr stays 0 and these loops
                ' never end.
                Do While InStr(CurStr, "</AddressDetail>", vbTextCompare) = 0
                    If Trim(CurStr) = "<AddressDetail>" And flg = True Then strm.WriteLine(CurStr)
                    CurStr = sr.ReadLine
                    strm.WriteLine(CurStr)
                Loop
                ' The second and third held lines follow the address block.
                If Trim(pvtCorspTalukCode) <> "" Then strm.WriteLine(pvtCorspTalukCode)
                If Trim(pvtCorspvillagecode) <> "" Then strm.WriteLine(pvtCorspvillagecode)
                CurStr = sr.ReadLine
                Do While InStr(CurStr, "<Rentdetails>", vbTextCompare) = 0

                    ' Empty <PAN_CoOwner /> elements are dropped from the lines between the
                    ' address and <Rentdetails>.
                    If Trim(CurStr) <> "<PAN_CoOwner />" Then
                        strm.WriteLine(CurStr)
                    End If
                    CurStr = sr.ReadLine
                Loop

                ' The remaining held lines are written just before the <Rentdetails> line.
                If Trim(ptyy) <> "" Then strm.WriteLine(ptyy)
                If Trim(rentdetails) <> "" Then strm.WriteLine(rentdetails)
                If Trim(AdressDetail) <> "" Then strm.WriteLine(AdressDetail)
                Do While InStr(CurStr, "</Rentdetails>", vbTextCompare) = 0
                    strm.WriteLine(CurStr)
                    CurStr = sr.ReadLine
                Loop
                strm.WriteLine(CurStr)


                ' The line after </Rentdetails> is written only if it contains EndStr. Otherwise
                ' it is dropped and scanning resumes with the next line.
                CurStr = sr.ReadLine
                If InStr(CurStr, EndStr, vbTextCompare) <> 0 Then
                    strm.WriteLine(CurStr)
                End If

                i = 1
            End If
        Loop
        sr.Close()
        strm.Close()

    End Sub
    ''' <summary>
    ''' Same reordering as edfunGeneral_H_2012, but four lines are held instead of five, the end tag
    ''' is compared after trimming, and a let-out flag of Y is moved.
    ''' </summary>
    Private Sub edfunGeneral_H_2015(ByVal StartStr As String, ByVal EndStr As String)
        Dim Str As String
        Dim i As Integer
        Dim ifletout As Boolean
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim strm As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim pvtCorspPincode As String = ""
        Dim pvtCorspTalukCode As String = ""
        Dim pvtCorspvillagecode As String = ""
        Dim ptyy As String = ""
        Dim rentdetails As String = ""
        Dim AdressDetail As String = ""
        Dim flg As Boolean = False
        Do While sr.Peek() > -1
            Dim CurStr As String

            CurStr = sr.ReadLine
            ' Trimming both sides lets the end tag match at any indentation.
            If Trim(CurStr) = Trim("    </ScheduleHP>") Then
                Exit Do
            End If
            If InStr(CurStr, StartStr, vbTextCompare) <> 0 Then
                pvtCorspPincode = ""
                pvtCorspTalukCode = ""
                pvtCorspvillagecode = "" : ptyy = "" : rentdetails = "" : AdressDetail = ""
                strm.WriteLine(CurStr)
                CurStr = sr.ReadLine
                pvtCorspPincode = CurStr
                CurStr = sr.ReadLine
                pvtCorspTalukCode = CurStr
                CurStr = sr.ReadLine
                pvtCorspvillagecode = CurStr
                CurStr = sr.ReadLine
                ptyy = CurStr
                CurStr = sr.ReadLine
                flg = False
                If Trim(CurStr) = "<AddressDetail>" Then
                    flg = True
                Else
                    AdressDetail = CurStr
                End If

                If Trim(pvtCorspPincode) <> "" Then strm.WriteLine(pvtCorspPincode)
                Do While InStr(CurStr, "</AddressDetail>", vbTextCompare) = 0
                    If Trim(CurStr) = "<AddressDetail>" And flg = True Then strm.WriteLine(CurStr)
                    CurStr = sr.ReadLine
                    strm.WriteLine(CurStr)
                Loop
                If Trim(pvtCorspTalukCode) <> "" Then strm.WriteLine(pvtCorspTalukCode)
                If Trim(pvtCorspvillagecode) <> "" Then strm.WriteLine(pvtCorspvillagecode)
                CurStr = sr.ReadLine
                ' When the held line is exactly <ifLetOut>Y</ifLetOut>, it is written just before
                ' <TenantDetails> and cleared, so it is not repeated below. Any other value, such
                ' as N, waits for <Rentdetails>.
                If Trim(CurStr) = "<TenantDetails>" And Trim(ptyy) = "<ifLetOut>Y</ifLetOut>" Then
                    strm.WriteLine(ptyy)
                    ptyy = ""
                End If
                Do While InStr(CurStr, "<Rentdetails>", vbTextCompare) = 0

                    If Trim(CurStr) <> "<PAN_CoOwner />" Then
                        strm.WriteLine(CurStr)
                    End If
                    CurStr = sr.ReadLine
                    If Trim(CurStr) = "<TenantDetails>" And Trim(ptyy) = "<ifLetOut>Y</ifLetOut>" Then
                        strm.WriteLine(ptyy)
                        ptyy = ""
                    End If
                Loop

                If Trim(ptyy) <> "" Then strm.WriteLine(ptyy)
                If Trim(rentdetails) <> "" Then strm.WriteLine(rentdetails)
                If Trim(AdressDetail) <> "" Then strm.WriteLine(AdressDetail)
                Do While InStr(CurStr, "</Rentdetails>", vbTextCompare) = 0
                    strm.WriteLine(CurStr)
                    CurStr = sr.ReadLine
                Loop
                strm.WriteLine(CurStr)

                CurStr = sr.ReadLine
                If InStr(CurStr, EndStr, vbTextCompare) <> 0 Then
                    strm.WriteLine(CurStr)
                End If


                i = 1
            End If
        Loop
        sr.Close()
        strm.Close()

    End Sub

    ''' <summary>
    ''' Older layout: the three held lines are written after the address block. Lines are then
    ''' copied up to and including &lt;/Rentdetails&gt; with no &lt;PAN_CoOwner /&gt; filtering.
    ''' </summary>
    Private Sub edfunGeneral_H(ByVal StartStr As String, ByVal EndStr As String)
        Dim Str As String
        Dim i As Integer
        Dim ifletout As Boolean
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim strm As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim pvtCorspPincode As String
        Dim pvtCorspTalukCode As String
        Dim pvtCorspvillagecode As String
        Dim flg As Boolean = False
        Do While sr.Peek() > -1
            Dim CurStr As String
            CurStr = sr.ReadLine
            If (CurStr = "    </ScheduleHP>") Then
                Exit Do
            End If
            If InStr(CurStr, StartStr, vbTextCompare) <> 0 Then
                pvtCorspPincode = ""
                pvtCorspTalukCode = ""
                pvtCorspvillagecode = ""
                strm.WriteLine(CurStr)
                CurStr = sr.ReadLine
                pvtCorspPincode = CurStr
                CurStr = sr.ReadLine
                pvtCorspTalukCode = CurStr
                CurStr = sr.ReadLine
                flg = False
                ' The third line is held as a value only when it is not the <AddressDetail>
                ' opening tag.
                If Trim(CurStr) = "<AddressDetail>" Then
                    flg = True
                Else
                    pvtCorspvillagecode = CurStr
                End If

                Do While InStr(CurStr, "</AddressDetail>", vbTextCompare) = 0
                    If Trim(CurStr) = "<AddressDetail>" And flg = True Then strm.WriteLine(CurStr)
                    CurStr = sr.ReadLine
                    strm.WriteLine(CurStr)
                Loop
                If Trim(pvtCorspPincode) <> "" Then strm.WriteLine(pvtCorspPincode)
                If Trim(pvtCorspTalukCode) <> "" Then strm.WriteLine(pvtCorspTalukCode)
                If Trim(pvtCorspvillagecode) <> "" Then strm.WriteLine(pvtCorspvillagecode)
                ' Each line is read before it is written, so the closing </Rentdetails> line is
                ' included.
                Do While InStr(CurStr, "</Rentdetails>", vbTextCompare) = 0
                    CurStr = sr.ReadLine
                    strm.WriteLine(CurStr)
                Loop

                CurStr = sr.ReadLine
                If InStr(CurStr, EndStr, vbTextCompare) <> 0 Then
                    strm.WriteLine(CurStr)
                End If
                i = 1
            End If
        Loop
        sr.Close()
        strm.Close()

    End Sub
    ''' <summary>
    ''' Copies each StartStr section of the income tax schedule, holding the four lines after the
    ''' start line. For years before 2011, those lines are moved after the block ending in
    ''' &lt;/NameOfBankAndBranch&gt;.
    ''' </summary>
    Private Sub edfunGeneral_IT(ByVal StartStr As String, ByVal EndStr As String)
        Dim Str As String
        Dim i As Integer
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim strm As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim IFSCCode As String
        Dim NameOfBank As String
        Dim Branch As String
        Dim AccountNo As String
        Do While sr.Peek() > -1
            Dim CurStr As String
            CurStr = sr.ReadLine
            If (CurStr = "    </ScheduleIT>") Then
                Exit Do
            End If

            If InStr(CurStr, StartStr, vbTextCompare) <> 0 Then
                strm.WriteLine(CurStr)
                CurStr = sr.ReadLine
                IFSCCode = CurStr
                CurStr = sr.ReadLine
                NameOfBank = CurStr
                CurStr = sr.ReadLine
                Branch = CurStr
                CurStr = sr.ReadLine
                AccountNo = CurStr
                ' "2010-11" gives 2010 and takes this path. From 2011 on, the four lines are
                ' written straight back in their original order.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    ' If the fourth held line already contains the closing tag, nothing is copied
                    ' here.
                    Do While (InStr(CurStr, "</NameOfBankAndBranch>", vbTextCompare) <> 0) = False
                        CurStr = sr.ReadLine
                        strm.WriteLine(CurStr)
                    Loop
                End If
                strm.WriteLine(IFSCCode)
                strm.WriteLine(NameOfBank)
                strm.WriteLine(Branch)
                strm.WriteLine(AccountNo)

                ' The next line is kept only when it contains EndStr.
                CurStr = sr.ReadLine
                If InStr(CurStr, EndStr, vbTextCompare) <> 0 Then
                    strm.WriteLine(CurStr)
                End If
            End If
        Loop
        sr.Close()
        strm.Close()
    End Sub
    ''' <summary>
    ''' Appends every line from the first one containing StartStr to the end of the file, stopping
    ''' early at a stop tag.
    ''' </summary>
    Private Sub edfunGeneral_OTNew(ByVal StartStr As String, ByVal EndStr As String)
        Dim Str As String
        Dim i As Boolean = False
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim strm As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        Do While sr.Peek() > -1
            Dim CurStr As String
            CurStr = sr.ReadLine
            ' The stop tags are tested before the start test, so a <Deductions> or
            ' <IncChargblSplRateOS> line ends the copy even before StartStr is found. The stop
            ' line itself is not written.
            If Trim(CurStr) = "<Deductions>" Or Trim(CurStr) = "<IncChargblSplRateOS>" Then GoTo EXX
            If i = True Then
            ElseIf InStr(CurStr, StartStr, vbTextCompare) = 0 Then
                GoTo A3
            End If
            strm.WriteLine(CurStr)
            i = True
A3:
        Loop
EXX:
        sr.Close()
        strm.Close()
    End Sub


End Class
