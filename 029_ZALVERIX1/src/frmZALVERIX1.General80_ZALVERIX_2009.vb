' Rewrites the text file at ClientPath line by line, reading it through the shared fs stream and
' writing a copy to ClientPath with "_Dup" appended. The three edfunGeneral_80 routines copy only
' the sections that run from a line containing StartStr to a line containing EndStr. Within each
' address block they reorder lines, append the result to _Dup, and leave ClientPath as it is. The
' other routines copy the whole file with tag, header or amount changes, then copy _Dup over
' ClientPath and delete it. Because edfunGeneral_ZALVERIX1 also appends, any section output
' already in _Dup ends up ahead of its copy in ClientPath, while the Create-mode routines start
' _Dup empty.
Option Strict Off
Option Explicit On

Imports ADODB.DataTypeEnum
Imports ADODB.CursorTypeEnum
Imports ADODB.CursorLocationEnum
Imports ADODB.LockTypeEnum
Imports VB = Microsoft.VisualBasic
Partial Public Class frmZALVERIX1
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies each section from a StartStr line to an EndStr line into _Dup, and lines outside any
    ''' section are not written. The line right after StartStr is held in ss and written just before
    ''' the EndStr line. In each address block the fourth line is held in Ssn and written after the
    ''' block's closing tag, so A,B,C,D,E,&lt;/AddressDetail&gt; comes out as
    ''' A,B,C,E,&lt;/AddressDetail&gt;,D.
    ''' </summary>
    Private Sub edfunGeneral_80_2(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim sw As New System.IO.StreamWriter(New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append))
        Dim sr As IO.StreamReader = New IO.StreamReader(fs)
        Dim lnstr As String
        Dim varGo As Integer
        Dim ss, Ssn As String, retbool As Boolean
        Do While sr.Peek() > -1
            lnstr = sr.ReadLine
            ' InStr with CompareMethod.Text ignores case and returns the 1-based match position or
            ' 0, so any match counts as True.
            If InStr(lnstr, StartStr, CompareMethod.Text) Then
                sw.WriteLine(lnstr)
                lnstr = sr.ReadLine
                ss = lnstr
                lnstr = sr.ReadLine
                Do While True
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    Ssn = lnstr
                    ' This loop ends on a line containing the closing tag, or at the end of the
                    ' file, which also ends the section.
                    Do While lnstr IsNot Nothing AndAlso InStr(lnstr, "</AddressDetail>", CompareMethod.Text) = 0
                        lnstr = sr.ReadLine
                        sw.WriteLine(lnstr)
                    Loop
                    ' At end of file the section stops here, so neither ss nor an EndStr line is
                    ' written.
                    If lnstr Is Nothing Then Exit Do
                    sw.WriteLine(Ssn)
                    ' The line after the closing tag is copied as is, and the one after that
                    ' decides whether another block follows or the section ends.
                    lnstr = sr.ReadLine
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    If InStr(lnstr, EndStr, CompareMethod.Text) Then
                        sw.WriteLine(ss)
                        sw.WriteLine(lnstr)
                        Exit Do
                    End If
                Loop
                varGo = 1
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Works like edfunGeneral_80_2 with ZALVERIXForm-prefixed tags. It moves the fourth and fifth lines
    ''' of each address block, in that order. The two lines after StartStr are written just before
    ''' EndStr.
    ''' </summary>
    Private Sub edfunGeneral_80(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim sw As New System.IO.StreamWriter(New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append))
        Dim sr As IO.StreamReader = New IO.StreamReader(fs)
        Dim lnstr, retstr As String
        Dim varGo As Integer
        Dim ss, Ssn, sf, sulb As String, retbool As Boolean
        retstr = ""
        sf = ""
        Do While sr.Peek() > -1
            lnstr = sr.ReadLine
            If InStr(lnstr, StartStr, CompareMethod.Text) Then
                sw.WriteLine(lnstr)
                ' These two lines are held until the block loop finishes and only then written.
                retstr = sr.ReadLine
                sf = sr.ReadLine
                lnstr = sr.ReadLine
                ' If the line after the two held lines already contains EndStr, no block is
                ' processed and the output is StartStr, the two held lines, then the EndStr line.
                Do While InStr(lnstr, EndStr, CompareMethod.Text) = 0
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    ' For a block A,B,C,D,E,F,</ZALVERIXForm:AddressDetail> the output is
                    ' A,B,C,F,</ZALVERIXForm:AddressDetail>,D,E.
                    ss = lnstr
                    lnstr = sr.ReadLine
                    Ssn = lnstr
                    Do While lnstr IsNot Nothing AndAlso InStr(lnstr, "</ZALVERIXForm:AddressDetail>", CompareMethod.Text) = 0
                        lnstr = sr.ReadLine
                        sw.WriteLine(lnstr)
                    Loop
                    If lnstr Is Nothing Then Exit Do
                    sw.WriteLine(ss)
                    sw.WriteLine(Ssn)
                    lnstr = sr.ReadLine
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    If InStr(lnstr, EndStr, CompareMethod.Text) Then Exit Do
                Loop
                sw.WriteLine(retstr)
                sw.WriteLine(sf)
                ' When the loop ended at end of file, lnstr is Nothing, so the held lines are
                ' written but no EndStr line follows them.
                If InStr(lnstr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(lnstr)
                Else
                End If
                varGo = 1
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Same section handling as edfunGeneral_80, but four lines after StartStr are held and written
    ''' just before the EndStr line. Lines four to seven of each address block are moved after its
    ''' closing tag in their original order.
    ''' </summary>
    Private Sub edfunGeneral_80_2019(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim sw As New System.IO.StreamWriter(New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append))
        Dim sr As IO.StreamReader = New IO.StreamReader(fs)
        Dim lnstr As String
        Dim varGo As Integer
        Dim sFlatNo, sPremises, sStName, sAreaLocality As String
        Dim retstr, retstr1, retstr2, retstr3 As String
        Dim retbool As Boolean
        retstr = ""
        retstr1 = ""
        retstr2 = ""
        retstr3 = ""
        Do While sr.Peek() > -1
            lnstr = sr.ReadLine
            If InStr(lnstr, StartStr, CompareMethod.Text) Then
                sw.WriteLine(lnstr)
                retstr = sr.ReadLine
                retstr1 = sr.ReadLine
                retstr2 = sr.ReadLine
                retstr3 = sr.ReadLine
                lnstr = sr.ReadLine
                Do While InStr(lnstr, EndStr, CompareMethod.Text) = 0
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    sFlatNo = lnstr
                    lnstr = sr.ReadLine
                    sPremises = lnstr
                    lnstr = sr.ReadLine
                    sStName = lnstr
                    lnstr = sr.ReadLine
                    sAreaLocality = lnstr
                    ' The scan starts from the seventh line, so
                    ' A,B,C,D,E,F,G,H,</ZALVERIXForm:AddressDetail> comes out as
                    ' A,B,C,H,</ZALVERIXForm:AddressDetail>,D,E,F,G.
                    Do While lnstr IsNot Nothing AndAlso InStr(lnstr, "</ZALVERIXForm:AddressDetail>", CompareMethod.Text) = 0
                        lnstr = sr.ReadLine
                        sw.WriteLine(lnstr)
                    Loop
                    If lnstr Is Nothing Then Exit Do
                    sw.WriteLine(sFlatNo)
                    sw.WriteLine(sPremises)
                    sw.WriteLine(sStName)
                    sw.WriteLine(sAreaLocality)
                    lnstr = sr.ReadLine
                    sw.WriteLine(lnstr)
                    lnstr = sr.ReadLine
                    If InStr(lnstr, EndStr, CompareMethod.Text) Then Exit Do
                Loop
                sw.WriteLine(retstr)
                sw.WriteLine(retstr1)
                sw.WriteLine(retstr2)
                sw.WriteLine(retstr3)
                If InStr(lnstr, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(lnstr)
                Else
                End If
                varGo = 1
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Copies the whole file into _Dup, turning tags written as "&lt;ZALVERIXForm:/name&gt;" into
    ''' closing tags, then puts _Dup in place of ClientPath.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX1()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        ' Append keeps whatever an earlier edfunGeneral_80 routine left in _Dup, so those lines
        ' precede this copy and go into ClientPath with it.
        Dim sw As New System.IO.StreamWriter(New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append))
        Dim sr As IO.StreamReader = New IO.StreamReader(fs)
        Dim lnstr As String
        Do While sr.Peek() > -1
            lnstr = sr.ReadLine
            ' These are exact matches that are sensitive to case and spaces, and they are checked
            ' before the general Replace. Without that order, "  <ZALVERIXForm:/ZALVERIX1>" would become
            ' "</ZALVERIXForm:ZALVERIX1>" instead of "</ZALVERIX1FORM:ZALVERIX1>".
            If lnstr = "<ZALVERIXForm:/ZALVERIX>" Then lnstr = "</ITRETURN:ZALVERIX>"
            If lnstr = "  <ZALVERIXForm:ZALVERIX1>" Then lnstr = "  <ZALVERIX1FORM:ZALVERIX1>"
            If lnstr = "  <ZALVERIXForm:/ZALVERIX1>" Then lnstr = "  </ZALVERIX1FORM:ZALVERIX1>"
            ' Every "<ZALVERIXForm:/x>" becomes the closing tag "</ZALVERIXForm:x>".
            sw.WriteLine(Replace(lnstr, "<ZALVERIXForm:/", "</ZALVERIXForm:"))
        Loop
        ' Closing the reader also closes fs, which releases ClientPath before it is overwritten
        ' below.
        sr.Close()
        sw.Close()
        Dim fsource As System.IO.FileInfo
        Dim fdest As System.IO.FileInfo
        Dim p As Boolean
        fsource = New System.IO.FileInfo(ClientPath & "_Dup")
        fdest = fsource.CopyTo(ClientPath, True)
        ' Deleting _Dup means the next Append or Create call starts from no file.
        fsource.Delete()
    End Sub
    ''' <summary>
    ''' Keeps every line except the second, which is replaced by a fixed ITRETURN:ZALVERIX start tag
    ''' declaring the ZALVERIXForm, ZALVERIX1FORM and ITRETURN prefixes used elsewhere in this
    ''' class.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        ' Create truncates any earlier _Dup, so unlike the Append routines no leftover lines reach
        ' ClientPath.
        Dim sw As New System.IO.StreamWriter(New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Create))
        Dim sr As IO.StreamReader = New IO.StreamReader(fs)
        Dim lnstr As String
        lnstr = sr.ReadLine
        sw.WriteLine(lnstr)
        lnstr = ("<ITRETURN:ZALVERIX xmlns=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX1FORM2=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:ZALVERIXForm2=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain.xsd"" > ")
        sw.WriteLine(lnstr)
        ' The old second line is read and dropped, since the fixed tag above takes its place.
        lnstr = sr.ReadLine
        ' Peek returns -1 at end of file, so a one- or two-line file yields just the first line
        ' and the new tag.
        Do While sr.Peek() > -1
            lnstr = sr.ReadLine
            sw.WriteLine(lnstr)
        Loop
        sr.Close()
        sw.Close()
        Dim fsource As System.IO.FileInfo
        Dim fdest As System.IO.FileInfo
        Dim p As Boolean
        fsource = New System.IO.FileInfo(ClientPath & "_Dup")
        fdest = fsource.CopyTo(ClientPath, True)
        fsource.Delete()
    End Sub
    ''' <summary>
    ''' Works like edfunGeneral_ZALVERIX, but the header declares the ZALVERIX1 to ZALVERIX4 prefixes and
    ''' ZALVERIXMain09.xsd.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2009()
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim sw As New System.IO.StreamWriter(New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Create))
        Dim sr As IO.StreamReader = New IO.StreamReader(fs)
        Dim lnstr As String
        lnstr = sr.ReadLine
        sw.WriteLine(lnstr)
        lnstr = ("<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain09.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > ")
        sw.WriteLine(lnstr)
        ' As in edfunGeneral_ZALVERIX, the old second line is dropped in favour of the fixed tag.
        lnstr = sr.ReadLine
        Do While sr.Peek() > -1
            lnstr = sr.ReadLine
            sw.WriteLine(lnstr)
        Loop
        sr.Close()
        sw.Close()
        Dim fsource As System.IO.FileInfo
        Dim fdest As System.IO.FileInfo
        Dim p As Boolean
        fsource = New System.IO.FileInfo(ClientPath & "_Dup")
        fdest = fsource.CopyTo(ClientPath, True)
        fsource.Delete()
    End Sub

    ''' <summary>
    ''' Caps the non-zero amounts inside the DeductUndChapVIA section so their sum does not exceed
    ''' GLVIATOT as it stood on entry, then replaces ClientPath with the result. GLVIATOT is drawn
    ''' down as a running budget and keeps the unused remainder after the call. Lines outside the
    ''' section, and the TotalChapVIADeductions line that ends it, are copied unchanged.
    ''' </summary>
    Private Sub CorrDEDVIA2020()
        Dim rs, rs1 As New ADODB.Recordset
        rs.CursorLocation = adUseClient
        rs1.CursorLocation = adUseClient
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim sw As New System.IO.StreamWriter(New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Create))
        Dim sr As IO.StreamReader = New IO.StreamReader(fs)
        Dim lnstr As String
        lnstr = ""
        Do While sr.Peek() > -1
            lnstr = sr.ReadLine
            ' Only a line that equals the opening tag apart from surrounding spaces starts the
            ' section.
            If Trim(lnstr) = "<DeductUndChapVIA>" Then
                sw.WriteLine(lnstr)
                Do While sr.Peek() > -1
                    lnstr = sr.ReadLine
                    ' The first line containing <TotalChapVIADeductions> leaves this loop
                    ' unwritten and is written by the outer loop's WriteLine below.
                    If InStr(1, lnstr, "<TotalChapVIADeductions>") = 0 Then
                        Dim strLen, strLen1 As Integer, dbamt As Double
                        ' The amount is the text between the first ">" and the next "<", so
                        ' "<X>120000</X>" gives 120000, and Val gives 0 for text that is not
                        ' numeric.
                        strLen = InStr(1, lnstr, ">")
                        strLen1 = InStr(strLen + 1, lnstr, "<")
                        dbamt = Val(Mid(lnstr, strLen + 1, strLen1 - strLen - 1))
                        If dbamt <> 0 Then
                            ' With GLVIATOT at 150000 and amounts 100000, 80000 and 20000, the
                            ' first stays 100000 leaving 50000, the second becomes 50000 leaving
                            ' 0, and the third becomes 0.
                            If dbamt > GLVIATOT Then
                                dbamt = GLVIATOT
                                GLVIATOT = 0
                            Else
                                GLVIATOT = GLVIATOT - dbamt
                            End If
                            ' The line is rebuilt from everything up to ">", the capped Double as
                            ' text and everything from "<" on, while zero amounts keep their
                            ' original text.
                            lnstr = Mid(lnstr, 1, strLen) & dbamt & Mid(lnstr, strLen1)
                        End If
                        sw.WriteLine(lnstr)
                    Else
                        Exit Do
                    End If
                Loop
        End If
        ' Writes each line outside the section, and the line that ended the section.
        sw.WriteLine(lnstr)
        Loop
        sr.Close()
        sw.Close()
        Dim fsource As System.IO.FileInfo
        Dim fdest As System.IO.FileInfo
        Dim p As Boolean
        fsource = New System.IO.FileInfo(ClientPath & "_Dup")
        fdest = fsource.CopyTo(ClientPath, True)
        fsource.Delete()
    End Sub
End Class
