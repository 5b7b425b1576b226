' Builds parts of an XML return by appending lines to the file at ClientPath & "_Dup". The content
' comes either from ADODB queries on con filtered by Glcode, or from re-reading the XML already at
' ClientPath. Each routine opens its own append stream and closes it before returning, so the
' routines run one after another and the order of calls sets the order of elements in the output.
' The edfunGeneral routines copy only blocks that open with StartStr, can move a block's leading
' lines to after its closing detail tag, and stop at a section's closing tag. Many branches depend
' on Val of the first four characters of GlYear.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.IO
Partial Public Class frmZALVERIX1
    Inherits System.Windows.Forms.Form

#Region "Function Defn"

#End Region

    ''' <summary>
    ''' Writes the exempt income block only when efile has qualifying SCHS_2018 rows or ret_misc
    ''' holds a positive value in any of the four fig_ fields checked; otherwise nothing is
    ''' appended. The block's total is the sum of every amount written inside it.
    ''' </summary>
    Private Sub ADDExempt()

        Dim TotExempt As Double
        Dim ChqTaken As Boolean
        Dim RsChk As ADODB.Recordset
        TotExempt = 0
        ChqTaken = False
        RsChk = New ADODB.Recordset
        ' Single quotes in Glcode are doubled so the value stays one SQL string literal; this
        ' first read of ret_misc only decides ChqTaken, and its amounts are read again later.
        RsChk.Open("Select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsChk.RecordCount > 0 Then
            ' Concatenating the field with an empty string before Val turns Null or non-numeric
            ' text into 0, so a missing figure counts as not present.
            ChqTaken = (Val(RsChk.Fields("fig_5501").Value & "") > 0 Or Val(RsChk.Fields("fig_5502").Value & "") > 0 Or Val(RsChk.Fields("fig_5504").Value & "") > 0 Or Val(RsChk.Fields("fig_5505").Value & "") > 0)
        End If
        RsChk.Close()
        ' The reopen uses a client-side cursor so RecordCount gives the row count tested below.
        RsChk.CursorLocation = CursorLocationEnum.adUseClient
        ' Selects SCHS_2018 rows except those with txt5 'MAllow' and those whose txt1 is exactly
        ' one of the five excluded 10(10...) codes.
        RsChk.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHS_2018' and txt5<>'MAllow' and txt1<>'10(10B)' and txt1<>'10(10)' and txt1<>'10(10A)'  and  txt1<>'10(10C)' and  txt1<>'10(10AA)' ", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, )

        ' The stream is created only inside this branch, so a client with nothing to report gets
        ' no empty ExemptIncAgriOthUs10 element.
        If RsChk.RecordCount > 0 Or (ChqTaken = True) Then
            Dim fs As New FileStream(ClientPath + "_Dup", FileMode.Append)
            Dim sw As New StreamWriter(fs)
            Dim ESt As String
            ESt = ""
            sw.WriteLine("<ZALVERIXForm:ExemptIncAgriOthUs10>")
            If RsChk.RecordCount > 0 Then
                RsChk.MoveFirst()
                Do While RsChk.EOF = False
                    sw.WriteLine("<ZALVERIXForm:ExemptIncAgriOthUs10Dtls>")
                    ' Any occurrence of 10(10B) in txt1 is written as 10(10B)(i); txt1 is written
                    ' without escaping.
                    sw.WriteLine("<ZALVERIXForm:NatureDesc>" & Replace((RsChk.Fields("txt1").Value & ""), "10(10B)", "10(10B)(i)") & "</ZALVERIXForm:NatureDesc>")
                    ' Only the OTH code carries a free-text description, and that txt2 text is
                    ' XML-escaped, so for example & becomes &amp;.
                    If (RsChk.Fields("txt1").Value & "") = "OTH" Then
                        sw.WriteLine("<ZALVERIXForm:OthNatOfInc>" & System.Security.SecurityElement.Escape(RsChk.Fields("txt2").Value & "") & "</ZALVERIXForm:OthNatOfInc>")
                    End If
                    ' The amount is written exactly as stored in txt3, but the total adds Val of
                    ' it, so non-numeric text still appears in the XML yet adds 0.
                    sw.WriteLine("<ZALVERIXForm:OthAmount>" & RsChk.Fields("txt3").Value & "" & "</ZALVERIXForm:OthAmount>")
                    sw.WriteLine("</ZALVERIXForm:ExemptIncAgriOthUs10Dtls>")
                    TotExempt = TotExempt + Val(RsChk.Fields("txt3").Value & "")
                    RsChk.MoveNext()
                Loop
            End If
            ' RsChk now holds efile rows, so ret_misc is reopened to reach the fig_ amounts that
            ' set ChqTaken.
            If ChqTaken Then
                RsChk.Close()
                RsChk.Open("Select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If RsChk.RecordCount > 0 Then
                    ' Each positive figure becomes its own detail entry with a fixed NatureDesc:
                    ' fig_5501 as OTH with Interest, fig_5502 as 10(34), fig_5504 as OTH with
                    ' Others, fig_5505 as AGRI.
                    If Val(RsChk.Fields("fig_5501").Value & "") > 0 Then
                        sw.WriteLine("<ZALVERIXForm:ExemptIncAgriOthUs10Dtls>")
                        sw.WriteLine("<ZALVERIXForm:NatureDesc>OTH</ZALVERIXForm:NatureDesc>")
                        sw.WriteLine("<ZALVERIXForm:OthNatOfInc>Interest</ZALVERIXForm:OthNatOfInc>")
                        sw.WriteLine("<ZALVERIXForm:OthAmount>" & RsChk.Fields("fig_5501").Value & "" & "</ZALVERIXForm:OthAmount>")
                        sw.WriteLine("</ZALVERIXForm:ExemptIncAgriOthUs10Dtls>")
                        TotExempt = TotExempt + Val(RsChk.Fields("fig_5501").Value & "")
                    End If
                    If Val(RsChk.Fields("fig_5502").Value & "") > 0 Then
                        sw.WriteLine("<ZALVERIXForm:ExemptIncAgriOthUs10Dtls>")
                        sw.WriteLine("<ZALVERIXForm:NatureDesc>10(34)</ZALVERIXForm:NatureDesc>")
                        sw.WriteLine("<ZALVERIXForm:OthAmount>" & RsChk.Fields("fig_5502").Value & "" & "</ZALVERIXForm:OthAmount>")
                        sw.WriteLine("</ZALVERIXForm:ExemptIncAgriOthUs10Dtls>")
                        TotExempt = TotExempt + Val(RsChk.Fields("fig_5502").Value & "")
                    End If
                    If Val(RsChk.Fields("fig_5504").Value & "") > 0 Then
                        sw.WriteLine("<ZALVERIXForm:ExemptIncAgriOthUs10Dtls>")
                        sw.WriteLine("<ZALVERIXForm:NatureDesc>OTH</ZALVERIXForm:NatureDesc>")
                        sw.WriteLine("<ZALVERIXForm:OthNatOfInc>Others</ZALVERIXForm:OthNatOfInc>")
                        sw.WriteLine("<ZALVERIXForm:OthAmount>" & RsChk.Fields("fig_5504").Value & "" & "</ZALVERIXForm:OthAmount>")
                        sw.WriteLine("</ZALVERIXForm:ExemptIncAgriOthUs10Dtls>")
                        TotExempt = TotExempt + Val(RsChk.Fields("fig_5504").Value & "")
                    End If
                    If Val(RsChk.Fields("fig_5505").Value & "") > 0 Then
                        sw.WriteLine("<ZALVERIXForm:ExemptIncAgriOthUs10Dtls>")
                        sw.WriteLine("<ZALVERIXForm:NatureDesc>AGRI</ZALVERIXForm:NatureDesc>")
                        sw.WriteLine("<ZALVERIXForm:OthAmount>" & RsChk.Fields("fig_5505").Value & "" & "</ZALVERIXForm:OthAmount>")
                        sw.WriteLine("</ZALVERIXForm:ExemptIncAgriOthUs10Dtls>")
                        TotExempt = TotExempt + Val(RsChk.Fields("fig_5505").Value & "")
                    End If
                End If
            End If
            ' Example: two efile rows with txt3 1000 and 500, plus fig_5502 of 200, give a total
            ' of 1700.
            sw.WriteLine("<ZALVERIXForm:ExemptIncAgriOthUs10Total>" & TotExempt & "</ZALVERIXForm:ExemptIncAgriOthUs10Total>")
            sw.WriteLine("</ZALVERIXForm:ExemptIncAgriOthUs10>")
            ' Closing the writer flushes it and closes the append stream, so the next routine can
            ' open the same file.
            sw.Close()

        End If
        ' Runs on both paths and closes whichever query RsChk opened last.
        RsChk.Close()
    End Sub
    ''' <summary>
    ''' Copies into the _Dup file each block at ClientPath whose line contains StartStr, and stops
    ''' at the closing TaxPayments line, which is not copied. Lines outside matched blocks are not
    ''' written.
    ''' </summary>
    Private Sub edfunGeneral_IT(ByVal StartStr As String, ByVal EndStr As String)

        ' fs is not declared here; it is the class's shared stream variable, reassigned on each
        ' call and closed along with sr. FileMode.Open requires the file at ClientPath to exist.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim sr As New StreamReader(fs)
        Dim LineStr, Bankname, Add1, add2, Add3 As String
        Do While sr.Peek > -1
            LineStr = sr.ReadLine
            If Trim(LineStr) = "</ZALVERIXForm:TaxPayments>" Then Exit Do
            ' InStr matches case-insensitively anywhere in the line, and any nonzero position
            ' counts as true.
            If InStr(LineStr, StartStr, CompareMethod.Text) Then
                sw.WriteLine(LineStr)
                ' The four lines after the opening line are buffered in order and written back
                ' below.
                LineStr = sr.ReadLine
                Bankname = LineStr

                LineStr = sr.ReadLine
                Add1 = LineStr
                LineStr = sr.ReadLine
                add2 = LineStr

                LineStr = sr.ReadLine
                Add3 = LineStr

                ' Example: a GlYear starting 2010 gives 2010, so lines after the fourth buffered
                ' line are copied up to and including the closing NameOfBankAndBranch tag before
                ' the buffered lines are written. If the fourth line already holds that tag,
                ' nothing is copied. From 2011 the buffered lines are written straight back in
                ' their original order.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    Do While InStr(LineStr, "</ZALVERIXForm:NameOfBankAndBranch>", CompareMethod.Text) = 0
                        LineStr = sr.ReadLine
                        sw.WriteLine(LineStr)
                    Loop
                End If

                sw.WriteLine(Bankname)
                sw.WriteLine(Add1)
                sw.WriteLine(add2)
                sw.WriteLine(Add3)
                ' The line after the block is kept only if it contains EndStr; otherwise it is
                ' dropped and scanning resumes with the next line.
                LineStr = sr.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(LineStr)
                End If
            End If
        Loop

        ' Closing the reader also closes fs, and closing the writer flushes the appended lines.
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Works like edfunGeneral_IT, but for blocks that end with the employer detail tag, and stops
    ''' at the closing TDSonSalaries line.
    ''' </summary>
    Private Sub edfunGeneral_TDS1(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim sr As New StreamReader(fs)
        Dim LineStr As String
        Dim ZALVERIX2EmpName As String
        Dim ZALVERIX3EmpType As String
        Dim ZALVERIX4TAN As String
        Dim ZALVERIX5TANser As String
        Dim ZALVERIX6 As String

        Do While sr.Peek > -1
            LineStr = sr.ReadLine
            If Trim(LineStr) = "</ZALVERIXForm:TDSonSalaries>" Then Exit Do
            ' With Option Strict Off, And works bitwise on the InStr position and a Boolean that
            ' is -1 when true. The result is nonzero only when StartStr is found and EndStr is
            ' absent, so a line holding both is skipped.
            If InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                ZALVERIX2EmpName = LineStr

                LineStr = sr.ReadLine
                ZALVERIX3EmpType = LineStr
                ' Before 2011 three more lines are buffered, five in all; from 2011 only the name
                ' and type lines are buffered.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    LineStr = sr.ReadLine
                    ZALVERIX4TAN = LineStr

                    LineStr = sr.ReadLine
                    ZALVERIX5TANser = LineStr

                    LineStr = sr.ReadLine
                    ZALVERIX6 = LineStr
                End If

                ' The test first checks the last buffered line, so if that line is already the
                ' closing employer detail tag nothing is copied. Otherwise lines are copied up to
                ' and including that tag, and the buffered lines follow it.
                Do While InStr(LineStr, "</ZALVERIXForm:EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    LineStr = sr.ReadLine
                    sw.WriteLine(LineStr)
                Loop

                sw.WriteLine(ZALVERIX2EmpName)
                sw.WriteLine(ZALVERIX3EmpType)
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    sw.WriteLine(ZALVERIX4TAN)
                    sw.WriteLine(ZALVERIX5TANser)
                    sw.WriteLine(ZALVERIX6)
                End If
                LineStr = sr.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(LineStr)
                End If
            End If
        Loop

        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Handles TDSonOthThanSals blocks and exits when a line contains that section's closing tag
    ''' anywhere. From 2017 it also moves a ClaimOutOfTotTDSOnAmtPaid line to the end of its block.
    ''' </summary>
    Private Sub edfunGeneral_TDS2(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim sr As New StreamReader(fs)
        Dim LineStr As String
        Dim ZALVERIX1CerNo As String
        Dim ZALVERIX2EmpName As String
        Dim ZALVERIX3EmpType As String
        Dim ZALVERIX4TAN As String
        Dim ZALVERIX7 As String
        ZALVERIX1CerNo = ""
        ZALVERIX2EmpName = ""
        ZALVERIX3EmpType = ""
        ZALVERIX4TAN = ""
        ZALVERIX7 = ""
        Do While sr.Peek > -1
            LineStr = sr.ReadLine
            If InStr(LineStr, "</ZALVERIXForm:TDSonOthThanSals>", CompareMethod.Text) <> 0 Then Exit Do
            If InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                ZALVERIX1CerNo = LineStr
                ' From 2012 the first buffered line counts as a certificate number only when it
                ' mentions UniqueTDSCerNo; otherwise it is taken as the name line and the
                ' certificate value is left empty.
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    If InStr(ZALVERIX1CerNo, "UniqueTDSCerNo", CompareMethod.Text) <> 0 Then
                        LineStr = sr.ReadLine
                        ZALVERIX2EmpName = LineStr
                    Else
                        ZALVERIX2EmpName = ZALVERIX1CerNo
                        ZALVERIX1CerNo = ""
                    End If
                Else
                    LineStr = sr.ReadLine
                    ZALVERIX2EmpName = LineStr
                End If
                ' A GlYear starting exactly 2011 buffers no type or TAN line, which matches the
                ' write-back test further down.
                If Val(Mid(GlYear, 1, 4)) < 2011 Or Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    LineStr = sr.ReadLine
                    ZALVERIX3EmpType = LineStr
                    ' From 2012 the TAN line is buffered only when the type line is not the
                    ' opening detail tag. Otherwise ZALVERIX4TAN stays empty and is not written back.
                    If Val(Mid(GlYear, 1, 4)) < 2011 Or InStr(LineStr, "<ZALVERIXForm:EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0 Then
                        LineStr = sr.ReadLine
                        ZALVERIX4TAN = LineStr
                    End If
                End If
                ' Jumping to J1 first tests the last line read, so J reads further lines only
                ' while the closing detail tag has not been seen; together the two labels form the
                ' copy loop.
                GoTo J1
J:
                LineStr = sr.ReadLine
                ' Example: GlYear 2018-19 gives 2018, so a ClaimOutOfTotTDSOnAmtPaid line is held
                ' back and written after the buffered lines instead of in place. Only the last
                ' such line in a block is kept.
                If Val(Mid(GlYear, 1, 4)) >= 2017 And InStr(LineStr, "ClaimOutOfTotTDSOnAmtPaid", CompareMethod.Text) <> 0 Then
                    ZALVERIX7 = LineStr
                Else
                    sw.WriteLine(LineStr)
                End If
J1:
                If InStr(LineStr, "</ZALVERIXForm:EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0 Then GoTo J
                ' An empty UniqueTDSCerNo element is not written back.
                If ZALVERIX1CerNo <> "<ZALVERIXForm:UniqueTDSCerNo></ZALVERIXForm:UniqueTDSCerNo>" Then sw.WriteLine(ZALVERIX1CerNo)
                sw.WriteLine(ZALVERIX2EmpName)
                If Val(Mid(GlYear, 1, 4)) < 2011 Or Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    sw.WriteLine(ZALVERIX3EmpType)
                    If Val(Mid(GlYear, 1, 4)) < 2011 Or ZALVERIX4TAN <> "" Then
                        sw.WriteLine(ZALVERIX4TAN)
                    End If
                End If

                If ZALVERIX7 <> "" Then sw.WriteLine(ZALVERIX7)
                ' Reset so that values read conditionally, such as ZALVERIX4TAN and ZALVERIX7, do not carry
                ' over into the next entry.
                ZALVERIX1CerNo = ""
                ZALVERIX2EmpName = ""
                ZALVERIX3EmpType = ""
                ZALVERIX4TAN = ""
                ZALVERIX7 = ""
                LineStr = sr.ReadLine
                ' As in the other routines, the line after the block is kept only when it contains
                ' EndStr.
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(LineStr)
                End If
            End If
        Loop

        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Handles ScheduleTCS blocks. Two lines are always buffered, and two more when the year is
    ''' 2017 or later.
    ''' </summary>
    Private Sub edfunGeneral_TCS(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim sr As New StreamReader(fs)
        Dim LineStr As String
        Dim ZALVERIX1CerNo As String
        Dim ZALVERIX2EmpName As String
        Dim ZALVERIX3EmpType As String
        Dim ZALVERIX4TAN As String
        ZALVERIX1CerNo = ""
        ZALVERIX2EmpName = ""
        ZALVERIX3EmpType = ""
        ZALVERIX4TAN = ""
        Do While sr.Peek > -1
            LineStr = sr.ReadLine
            If InStr(LineStr, "</ZALVERIXForm:ScheduleTCS>", CompareMethod.Text) <> 0 Then Exit Do
            If InStr(LineStr, StartStr, CompareMethod.Text) And InStr(LineStr, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(LineStr)
                LineStr = sr.ReadLine
                ZALVERIX1CerNo = LineStr
                LineStr = sr.ReadLine
                ZALVERIX2EmpName = LineStr
                If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                    LineStr = sr.ReadLine
                    ZALVERIX3EmpType = LineStr
                    LineStr = sr.ReadLine
                    ZALVERIX4TAN = LineStr
                End If
                GoTo J1
J:
                LineStr = sr.ReadLine
                sw.WriteLine(LineStr)
J1:
                If InStr(LineStr, "</ZALVERIXForm:EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0 Then GoTo J
                sw.WriteLine(ZALVERIX1CerNo)
                sw.WriteLine(ZALVERIX2EmpName)
                ' An empty value means the line was not read for this year, so nothing is written
                ' for it.
                If ZALVERIX3EmpType <> "" Then sw.WriteLine(ZALVERIX3EmpType)
                If ZALVERIX4TAN <> "" Then sw.WriteLine(ZALVERIX4TAN)
                ' Cleared so values from this block do not carry into the next one.
                ZALVERIX1CerNo = ""
                ZALVERIX2EmpName = ""
                ZALVERIX3EmpType = ""
                ZALVERIX4TAN = ""
                LineStr = sr.ReadLine
                If InStr(LineStr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(LineStr)
                End If
            End If
        Loop

        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Reads old_ward from the first ret_1 row for Glcode and writes it as an Aadhaar element,
    ''' adding a Y or N flag element for years before 2017.
    ''' </summary>
    Private Sub GenAADHAR()
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim Rs_eFile As ADODB.Recordset
        Dim wr As String
        Dim chk As Boolean
        wr = ""
        Rs_eFile = New ADODB.Recordset
        Rs_eFile.CursorLocation = CursorLocationEnum.adUseClient
        chk = False
        Rs_eFile.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, )
        If Rs_eFile.RecordCount > 0 Then
            Rs_eFile.MoveFirst()
            If Rs_eFile.Fields("old_ward").Value & "" <> "" Then

                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    wr = "<ZALVERIXForm:AadhaarCardFlg>Y" & "</ZALVERIXForm:AadhaarCardFlg>"
                    sw.WriteLine(wr)
                End If
                ' Example: a 28-character value with GlYear 2017 is written as AadhaarEnrolmentId,
                ' while a 12-character value, or any value before 2017, is written as
                ' AadhaarCardNo.
                If Len(Rs_eFile.Fields("old_ward").Value & "") > 20 And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                    wr = "<ZALVERIXForm:AadhaarEnrolmentId>" & Rs_eFile.Fields("old_ward").Value & "</ZALVERIXForm:AadhaarEnrolmentId>"
                Else
                    wr = "<ZALVERIXForm:AadhaarCardNo>" & Rs_eFile.Fields("old_ward").Value & "</ZALVERIXForm:AadhaarCardNo>"
                End If
                sw.WriteLine(wr)
                chk = True
            End If
        End If
        Rs_eFile.Close()

        ' From 2017 a missing value writes nothing at all.
        If chk = False And Val(Mid(GlYear, 1, 4)) < 2017 Then
            wr = "<ZALVERIXForm:AadhaarCardFlg>N" & "</ZALVERIXForm:AadhaarCardFlg>"
            sw.WriteLine(wr)
        End If
        sw.Close()
    End Sub
    ''' <summary>
    ''' Writes the txtmem text of every SCH.D row for Glcode without escaping, ordered by the
    ''' database's val(txt1), so the rows follow the numeric order of txt1 rather than text order.
    ''' </summary>
    Private Sub FillScheduleD2020()
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim Rs_eFile As ADODB.Recordset
        Dim wr As String
        Dim chk As Boolean
        wr = ""
        Rs_eFile = New ADODB.Recordset
        Rs_eFile.CursorLocation = CursorLocationEnum.adUseClient
        chk = False
        Rs_eFile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCH.D' order by val(txt1)", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, )
        If Rs_eFile.RecordCount > 0 Then
            Rs_eFile.MoveFirst()
            Do While Rs_eFile.EOF = False
                sw.WriteLine(Rs_eFile.Fields("txtmem").Value.ToString)
                Rs_eFile.MoveNext()
            Loop
        End If
        Rs_eFile.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Writes Y when at least one SCHDI row exists for Glcode and N otherwise, so the flag is
    ''' always present once this runs.
    ''' </summary>
    Private Sub GenDed2020()
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs2)
        Dim Rs_eFile As ADODB.Recordset
        Dim wr As String
        Dim chk As Boolean
        wr = ""
        Rs_eFile = New ADODB.Recordset
        Rs_eFile.CursorLocation = CursorLocationEnum.adUseClient
        chk = False
        Rs_eFile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHDI'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, )
        If Rs_eFile.RecordCount > 0 Then
            ' Only TempRetFileSec "21" uses the ZALVERIXForm: prefixed tag; every other value writes
            ' the tag without a prefix.
            If TempRetFileSec = "21" Then
                sw.WriteLine("<ZALVERIXForm:DepPayInvClmUndDednVIA>Y</ZALVERIXForm:DepPayInvClmUndDednVIA>")
            Else
                sw.WriteLine("<DepPayInvClmUndDednVIA>Y</DepPayInvClmUndDednVIA>")
            End If
        Else
            If TempRetFileSec = "21" Then
                sw.WriteLine("<ZALVERIXForm:DepPayInvClmUndDednVIA>N</ZALVERIXForm:DepPayInvClmUndDednVIA>")
            Else
                sw.WriteLine("<DepPayInvClmUndDednVIA>N</DepPayInvClmUndDednVIA>")
            End If
        End If
        Rs_eFile.Close()
        sw.Close()
    End Sub
End Class
