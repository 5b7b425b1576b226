' Copies one marked section of the XML text file at ClientPath into ClientPath_Dup, line by line,
' and splices in extra elements read from the efile and ret_misc tables for the client in Glcode.
' Each insertion depends on the year taken from the first four characters of GlYear. Lines before
' the one containing StartStr are not copied, and copying stops after the line containing EndStr.
' Each insertion is written just before or just after the line that triggers it. The output is
' opened for appending, so repeated calls add sections in call order, and flg as True then
' replaces ClientPath with that accumulated copy.
Imports ADODB
Partial Public Class frmZALVERIX1
    Inherits Form
#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' StartStr and EndStr are found by case-insensitive substring search, and several branches
    ''' also compare them to fixed tags for exact equality, so they decide which insertions apply.
    ''' </summary>
    Private Sub edfunGeneral_2(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
#Enable Warning IDE1006 ' Naming Styles
        ' Zero until the start line has been copied, then 1, so that later lines are copied
        ' without having to contain StartStr.
        Dim pcntr As Integer
        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' fs is a class field; it is released when sr is closed in Finally.
        fs = New IO.FileStream(ClientPath, IO.FileMode.Open)
        ' Append mode creates the file if absent and otherwise keeps earlier output.
        Dim fs1 As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New IO.StreamWriter(fs1)
        Dim sr As New IO.StreamReader(fs)
        Dim ss As String
        Dim rs1 As Recordset
        Try
        While sr.Peek > -1
            ss = sr.ReadLine()
            ' The empty branches let a line through once copying has begun or when it holds
            ' StartStr; every other line jumps to j1 and is not copied.
            If pcntr = 1 Then
            ElseIf InStr(ss, StartStr, vbTextCompare) Then
            Else
                GoTo j1
            End If
            ' Val of the first four characters gives the year, e.g. 2015 from a GlYear starting
            ' "2015"; non-numeric text gives 0 and fails every year test. The matched Section80CCD
            ' line itself is not copied: an employee line is written and ss becomes the employer
            ' line, so one line becomes two, with 0 for both when no 80CCD row exists.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<ZALVERIXForm:DeductUndChapVIA>" And InStr(ss, "<ZALVERIXForm:Section80CCD>", vbTextCompare) Then
                ' Doubling single quotes keeps Glcode inside the SQL string literal.
                rs.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='80CCD'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    ' Appending "" turns a Null field into an empty string.
                    sw.WriteLine("      <ZALVERIXForm:Section80CCDEmployeeOrSE>" & rs("num2").Value & "" & "</ZALVERIXForm:Section80CCDEmployeeOrSE>")
                    ss = "      <ZALVERIXForm:Section80CCDEmployer>" & rs("num1").Value & "" & "</ZALVERIXForm:Section80CCDEmployer>"
                Else
                    sw.WriteLine("      <ZALVERIXForm:Section80CCDEmployeeOrSE>0</ZALVERIXForm:Section80CCDEmployeeOrSE>")
                    ss = "      <ZALVERIXForm:Section80CCDEmployer>0</ZALVERIXForm:Section80CCDEmployer>"
                End If
                rs.Close()
            End If

            ' For 2017 and 2018, on the line holding the closing TaxesPaid tag, so these elements
            ' precede that tag.
            If Val(Mid(GlYear, 1, 4)) >= 2017 And Val(Mid(GlYear, 1, 4)) < 2019 And EndStr = "</ZALVERIXForm:TaxesPaid>" And InStr(ss, EndStr, vbTextCompare) Then
                rs.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    If Val(rs("fig_5503").Value & "") > 0 Then sw.WriteLine("<ZALVERIXForm:ExcIncSec1038>" & Val(rs("fig_5503").Value & "") & "</ZALVERIXForm:ExcIncSec1038>")
                    If Val(rs("fig_5502").Value & "") > 0 Then sw.WriteLine("<ZALVERIXForm:ExcIncSec1034>" & Val(rs("fig_5502").Value & "") & "</ZALVERIXForm:ExcIncSec1034>")
                    ' Needs a positive sum, and then only nonzero figures get a details entry: 500
                    ' and 0 give one Interest entry, while 300 and -300 sum to 0 and write
                    ' nothing.
                    If Val(rs("fig_5501").Value & "") + Val(rs("fig_5504").Value & "") > 0 Then
                        ' OthersInc from ret_misc is written only for 2017; for 2018 it comes from
                        ' the SCHS_2018 rows below.
                        If Val(Mid(GlYear, 1, 4)) < 2018 Then
                            sw.WriteLine("<ZALVERIXForm:OthersInc>")
                            If Val(rs("fig_5501").Value & "") <> 0 Then
                                sw.WriteLine("<ZALVERIXForm:OthersIncDtls>")
                                If Val(Mid(GlYear, 1, 4)) >= 2018 Then sw.WriteLine("<ZALVERIXForm:NatureDesc>OTH</ZALVERIXForm:NatureDesc>")
                                sw.WriteLine("<ZALVERIXForm:OthNatOfInc>Interest</ZALVERIXForm:OthNatOfInc>")
                                sw.WriteLine("<ZALVERIXForm:OthAmount>" & Val(rs("fig_5501").Value & "") & "</ZALVERIXForm:OthAmount>")
                                sw.WriteLine("</ZALVERIXForm:OthersIncDtls>")
                            End If
                            If Val(rs("fig_5504").Value & "") <> 0 Then
                                sw.WriteLine("<ZALVERIXForm:OthersIncDtls>")
                                If Val(Mid(GlYear, 1, 4)) >= 2018 Then sw.WriteLine("<ZALVERIXForm:NatureDesc>OTH</ZALVERIXForm:NatureDesc>")
                                sw.WriteLine("<ZALVERIXForm:OthNatOfInc>Others</ZALVERIXForm:OthNatOfInc>")
                                sw.WriteLine("<ZALVERIXForm:OthAmount>" & Val(rs("fig_5504").Value & "") & "</ZALVERIXForm:OthAmount>")
                                sw.WriteLine("</ZALVERIXForm:OthersIncDtls>")
                            End If
                            If Val(Mid(GlYear, 1, 4)) >= 2018 Then sw.WriteLine("<ZALVERIXForm:OthersIncTotal>" & Val(rs("fig_5504").Value & "") + Val(rs("fig_5501").Value & "") & "</ZALVERIXForm:OthersIncTotal>")
                            sw.WriteLine("</ZALVERIXForm:OthersInc>")
                        End If
                    End If
                End If
                rs.Close()
            End If
            Dim mm As Double
            mm = 0
            ' Only for 2018, and the trimmed line must equal the closing tag exactly; the ret_misc
            ' exemptions above were already written on this line, so these follow them.
            If Val(Mid(GlYear, 1, 4)) = 2018 And Trim(ss) = "</ZALVERIXForm:TaxesPaid>" And EndStr = "</ZALVERIXForm:TaxesPaid>" Then
                rs1 = New Recordset
                rs1.CursorLocation = CursorLocationEnum.adUseClient
                rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHS_2018'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    sw.WriteLine("<ZALVERIXForm:OthersInc>")
                    While rs1.EOF = False
                        sw.WriteLine("<ZALVERIXForm:OthersIncDtls>")
                        sw.WriteLine("<ZALVERIXForm:NatureDesc>" & rs1("txt1").Value & "" & "</ZALVERIXForm:NatureDesc>")
                        ' OthNatOfInc appears only for nature code OTH, with its text escaped for
                        ' XML.
                        If rs1("txt1").Value & "" = "OTH" Then sw.WriteLine("<ZALVERIXForm:OthNatOfInc>" & System.Security.SecurityElement.Escape(rs1("txt2").Value & "") & "</ZALVERIXForm:OthNatOfInc>")
                        sw.WriteLine("<ZALVERIXForm:OthAmount>" & rs1("txt3").Value & "" & "</ZALVERIXForm:OthAmount>")
                        sw.WriteLine("</ZALVERIXForm:OthersIncDtls>")
                        ' The total is the Val sum of txt3, e.g. rows of 1000 and 250 give 1250,
                        ' while each amount is written as stored.
                        mm += Val(rs1("txt3").Value & "")
                        rs1.MoveNext()
                    End While
                    sw.WriteLine("<ZALVERIXForm:OthersIncTotal>" & mm & "</ZALVERIXForm:OthersIncTotal>")
                    sw.WriteLine("</ZALVERIXForm:OthersInc>")
                End If
                rs1.Close()
            End If

            ' Written after any pre-insertions, so those come before the trigger line.
            sw.WriteLine(ss)
            ' The EndStr line is copied and the loop ends, so nothing after it is copied and the
            ' checks after j1 do not run for it.
            If InStr(ss, EndStr, vbTextCompare) Then Exit While
            pcntr = 1
' Skipped lines also land here, so these checks run for every line read; they write after ss.
j1:
            ' For 2012 and 2013, after the closing ReturnFileSec line; StartStr must equal the
            ' FilingStatus tag exactly, including its space.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2014 And StartStr = "<ZALVERIXForm:FilingStatus >" And InStr(ss, "</ZALVERIXForm:ReturnFileSec>", vbTextCompare) Then
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    If rs("txt1").Value & "" <> "" Then sw.WriteLine("      <ZALVERIXForm:AckNoOriginalReturn>" & rs("txt1").Value & "" & "</ZALVERIXForm:AckNoOriginalReturn>")
                    If rs("txt2").Value & "" <> "" Then sw.WriteLine("      <ZALVERIXForm:NoticeNo>" & rs("txt2").Value & "" & "</ZALVERIXForm:NoticeNo>")
                    ' NoticeDate is written whenever a DATE9 row exists, even if txt1 and txt2 are
                    ' empty.
                    sw.WriteLine("      <ZALVERIXForm:NoticeDate>" & MdaDate(rs("date1").Value & "") & "</ZALVERIXForm:NoticeDate>")
                End If
                rs.Close()
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2014 And StartStr = "<ZALVERIXForm:FilingStatus >" And InStr(ss, "</ZALVERIXForm:ReturnFileSec>", vbTextCompare) Then
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    If rs("txt1").Value & "" <> "" Then
                        Dim hh As Boolean = False
                        ' From 2014 the three reference elements are written only together, when
                        ' txt1, txt2 and the formatted date2 are all non-empty.
                        hh = ((MdaDate(rs("date2").Value & "") <> "") And rs("txt1").Value & "" <> "" And rs("txt2").Value & "" <> "")
                        If hh Then
                            sw.WriteLine("      <ZALVERIXForm:AckNoOriginalReturn>" & rs("txt1").Value & "" & "</ZALVERIXForm:AckNoOriginalReturn>")
                            sw.WriteLine("      <ZALVERIXForm:NoticeNo>" & rs("txt2").Value & "" & "</ZALVERIXForm:NoticeNo>")
                            sw.WriteLine("      <ZALVERIXForm:DefRetOrigRetFiledDate>" & MdaDate(rs("date2").Value & "") & "</ZALVERIXForm:DefRetOrigRetFiledDate>")
                        End If
                        ' From 2019 NoticeDateUnderSec is written whichever way the txt1 test
                        ' goes.
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            sw.WriteLine("      <ZALVERIXForm:NoticeDateUnderSec>" & MdaDate(rs("date1").Value & "") & "</ZALVERIXForm:NoticeDateUnderSec>")
                        End If
                    Else
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then sw.WriteLine("      <ZALVERIXForm:NoticeDateUnderSec>" & MdaDate(rs("date1").Value & "") & "</ZALVERIXForm:NoticeDateUnderSec>")
                    End If
                End If
                rs.Close()
            End If
            ' And binds tighter than Or, giving two alternatives: the closing ResidentialStatus
            ' line from 2012, or the closing PortugeseCC5A line from 2018. InStr returns 0 when
            ' the tag is absent, which makes its clause false.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<ZALVERIXForm:FilingStatus >" And InStr(ss, "</ZALVERIXForm:ResidentialStatus>", vbTextCompare) Or Val(Mid(GlYear, 1, 4)) >= 2018 And StartStr = "<ZALVERIXForm:FilingStatus >" And InStr(ss, "</ZALVERIXForm:PortugeseCC5A>", vbTextCompare) Then
                rs.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='TAXS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If Val(Mid(GlYear, 1, 4)) < 2017 And rs.RecordCount > 0 Then sw.WriteLine("      <ZALVERIXForm:TaxStatus>" & rs("txt1").Value & "" & "</ZALVERIXForm:TaxStatus>")
                If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    ' Before 2018 PortugeseCC5A is written with a fixed N; from 2018 a closing
                    ' PortugeseCC5A line in the input triggers this branch instead.
                    If Val(Mid(GlYear, 1, 4)) < 2018 Then sw.WriteLine("      <ZALVERIXForm:PortugeseCC5A>N</ZALVERIXForm:PortugeseCC5A>")
                    If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                        ' A Recordset must be closed before it is opened with a new query.
                        rs.Close()
                        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        If rs.RecordCount > 0 Then sw.WriteLine("      <ZALVERIXForm:NoticeDateUnderSec>" & MdaDate(rs("date1").Value & "") & "</ZALVERIXForm:NoticeDateUnderSec>")
                    End If
                End If
                rs.Close()
            End If
        End While
        Finally
        ' Closing the reader and writer closes both streams and flushes the output, even after an
        ' error.
        sr.Close()
        sw.Close()
        End Try
        ' Overwrites ClientPath, then deletes the copy so the next call starts a new _Dup file.
        If flg = True Then
            Dim f As New IO.FileInfo(ClientPath & "_Dup")
            Dim n As IO.FileInfo = f.CopyTo(ClientPath, True)
            f.Delete()
        End If
        rs = Nothing
    End Sub

End Class
