' Rewrites an XML return file at ClientPath line by line, through a sibling file named ClientPath
' plus "_Dup". Each method opens ClientPath into the fs field and a writer on the sibling, and
' reads lines at fixed positions. It then closes both. Every method except edfunGeneral_80 and its
' 2019 variant then copies the sibling over ClientPath and deletes it. Those two and
' edfunGeneral_ZALVERIX1 open the sibling for appending, so text left there comes before later
' output. Option Compare Text makes InStr calls without a compare argument case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Data.OleDb
Imports System
Imports ADODB
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Drawing.Printing
Partial Public Class frmZALVERIX1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the file being rewritten; it must be set before any method runs, and "_Dup" appended
    ''' to it names the working copy.
    ''' </summary>
    Private ClientPath As String
    ''' <summary>
    ''' Each method reassigns this to the stream under its StreamReader, so closing the reader also
    ''' closes this stream.
    ''' </summary>
    Private fs As FileStream


    ''' <summary>
    ''' Writes only the sections that start with a line containing StartStr. The two lines after
    ''' that start line are held back and written just before the EndStr line. In each record, lines
    ''' four and five move to after its AddressDetail closing tag, so L1 L2 L3 L4 L5 A1
    ''' &lt;/AddressDetail&gt; T becomes L1 L2 L3 A1 &lt;/AddressDetail&gt; L4 L5 T. Lines outside
    ''' these sections are not written to the sibling.
    ''' </summary>
    Private Sub edfunGeneral_80(StartStr As String, EndStr As String)


        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim fr As New StreamReader(fs)
        Dim XmlStr As String
        Dim flag As Integer
        Dim InitStr = ""
        Dim EndStrTemp = ""

        While fr.Peek() > -1

            XmlStr = fr.ReadLine()

            If InStr(XmlStr, StartStr) Then

                sw.WriteLine(XmlStr)

                InitStr = fr.ReadLine()
                EndStrTemp = fr.ReadLine()

                XmlStr = fr.ReadLine()


                ' Each pass handles one record, starting at the line tested here; a record ends
                ' one line after its AddressDetail closing tag.
                Do While InStr(XmlStr, EndStr) = 0

                    sw.WriteLine(XmlStr)

                    XmlStr = fr.ReadLine()
                    sw.WriteLine(XmlStr)

                    XmlStr = fr.ReadLine()
                    sw.WriteLine(XmlStr)

                    XmlStr = fr.ReadLine()

                    Dim XmlStr00 As String
                    XmlStr00 = XmlStr
                    XmlStr = fr.ReadLine()

                    Dim XmlStrPinCode As String
                    XmlStrPinCode = XmlStr

                    ' The loop ends on a line with this tag, or at the end of the file, which also
                    ' ends the section.
                    While XmlStr IsNot Nothing AndAlso InStr(XmlStr, "</ZALVERIXForm:AddressDetail>") = 0

                        XmlStr = fr.ReadLine()
                        sw.WriteLine(XmlStr)

                    End While
                    ' At end of file the two held lines are dropped. Because XmlStr is then
                    ' Nothing, InStr returns 0 below and no EndStr line is written.
                    If XmlStr Is Nothing Then Exit Do


                    sw.WriteLine(XmlStr00)


                    sw.WriteLine(XmlStrPinCode)

                    XmlStr = fr.ReadLine()
                    sw.WriteLine(XmlStr)

                    XmlStr = fr.ReadLine()
                    If InStr(XmlStr, EndStr) Then

                        Exit Do
                    End If

                Loop
                ' The two lines held back at the start of the section go here, just before the
                ' EndStr line.
                sw.WriteLine(InitStr)

                sw.WriteLine(EndStrTemp)

                If InStr(XmlStr, EndStr) Then

                    sw.WriteLine(XmlStr)
                Else
                End If

                flag = 1

            End If

        End While

        fr.Close()
        sw.Close()


    End Sub


    ''' <summary>
    ''' Does the same reordering as edfunGeneral_80, with two differences: four lines after the
    ''' StartStr line are held back, and each record's lines four to seven, including XmlStrPinCode
    ''' and XmlStrCountryCode, move past its AddressDetail closing tag.
    ''' </summary>
    Private Sub edfunGeneral_80_2019(StartStr As String, EndStr As String)


        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim fr As New StreamReader(fs)
        Dim XmlStr As String
        Dim flag As Integer
        Dim InitStr = ""
        Dim EndStrTemp = ""

        Dim InitStr2 = ""
        Dim EndStrTemp2 = ""

        While fr.Peek() > -1

            XmlStr = fr.ReadLine()

            If InStr(XmlStr, StartStr) Then

                sw.WriteLine(XmlStr)

                InitStr = fr.ReadLine()
                EndStrTemp = fr.ReadLine()

                InitStr2 = fr.ReadLine()
                EndStrTemp2 = fr.ReadLine()

                XmlStr = fr.ReadLine()


                Do While InStr(XmlStr, EndStr) = 0

                    sw.WriteLine(XmlStr)

                    XmlStr = fr.ReadLine()
                    sw.WriteLine(XmlStr)

                    XmlStr = fr.ReadLine()
                    sw.WriteLine(XmlStr)

                    XmlStr = fr.ReadLine()

                    Dim XmlStr00 As String
                    XmlStr00 = XmlStr
                    XmlStr = fr.ReadLine()

                    Dim XmlStrPinCode As String
                    XmlStrPinCode = XmlStr


                    XmlStr = fr.ReadLine()

                    Dim XmlStrCountryCode As String
                    XmlStrCountryCode = XmlStr

                    XmlStr = fr.ReadLine()

                    Dim XmlStrNextLine As String
                    XmlStrNextLine = XmlStr

                    ' If the seventh line is already the closing tag, nothing is copied here. That
                    ' line is then written back at its saved place below, so the record keeps its
                    ' order.
                    While XmlStr IsNot Nothing AndAlso InStr(XmlStr, "</ZALVERIXForm:AddressDetail>") = 0

                        XmlStr = fr.ReadLine()
                        sw.WriteLine(XmlStr)

                    End While
                    If XmlStr Is Nothing Then Exit Do


                    sw.WriteLine(XmlStr00)


                    sw.WriteLine(XmlStrPinCode)
                    sw.WriteLine(XmlStrCountryCode)
                    sw.WriteLine(XmlStrNextLine)

                    XmlStr = fr.ReadLine()
                    sw.WriteLine(XmlStr)

                    XmlStr = fr.ReadLine()
                    If InStr(XmlStr, EndStr) Then

                        Exit Do
                    End If

                Loop

                sw.WriteLine(InitStr)
                sw.WriteLine(EndStrTemp)

                sw.WriteLine(InitStr2)
                sw.WriteLine(EndStrTemp2)


                If InStr(XmlStr, EndStr) Then

                    sw.WriteLine(XmlStr)
                Else
                End If

                flag = 1

            End If

        End While

        fr.Close()
        sw.Close()


    End Sub


    ''' <summary>
    ''' Copies every line and fixes tags in three ways: it renames the indented ZALVERIX1 open and
    ''' close tags to the ZALVERIX1FORM prefix, turns the root closing tag into the ITRETURN one,
    ''' and fixes "&lt;ZALVERIXForm:/". String.Equals is ordinal, so these matches need exact case
    ''' and the two leading spaces, whatever Option Compare says.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX1()


        fs = New FileStream(ClientPath, FileMode.Open)
        ' Append mode keeps anything already in the sibling, such as output from edfunGeneral_80,
        ' ahead of these lines.
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)

        Dim fr As New StreamReader(fs)
        Dim XmlStr As String

        While fr.Peek() > -1
            XmlStr = fr.ReadLine()
            If String.Equals(XmlStr, "<ZALVERIXForm:/ZALVERIX>") Then
                XmlStr = "</ITRETURN:ZALVERIX>"
            End If

            If String.Equals(XmlStr, "  <ZALVERIXForm:ZALVERIX1>") Then
                XmlStr = "  <ZALVERIX1FORM:ZALVERIX1>"

            End If

            If String.Equals(XmlStr, "  <ZALVERIXForm:/ZALVERIX1>") Then
                XmlStr = "  </ZALVERIX1FORM:ZALVERIX1>"

            End If

            ' Runs after the exact matches, whose results contain no "<ZALVERIXForm:/", so only the
            ' remaining malformed closing tags are changed here.
            sw.WriteLine(Replace(XmlStr, "<ZALVERIXForm:/", "</ZALVERIXForm:", 1, -1, CompareMethod.Binary))
        End While


        ' Both streams must be closed before the copy, because the copy reads the sibling and
        ' overwrites ClientPath.
        fr.Close()
        sw.Close()

        ' "_dup" differs from "_Dup" only in case, and Windows file names are case-insensitive, so
        ' both name the same file.
        Dim src As New FileInfo(ClientPath + "_dup")

        ' Overwriting replaces the original with the rewritten lines. The sibling is then deleted,
        ' so a later Append starts from an empty file.
        Dim dest As FileInfo = src.CopyTo(ClientPath, True)

        src.Delete()

    End Sub


    ''' <summary>
    ''' Keeps the first line and puts a fixed ITRETURN:ZALVERIX root tag in place of the second.
    ''' That tag declares the ITRETURN, ZALVERIX1FORM and ZALVERIXForm prefixes that
    ''' edfunGeneral_ZALVERIX1 writes. Every later line is copied unchanged.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX()


        fs = New FileStream(ClientPath, FileMode.Open)
        ' Create truncates the sibling, unlike the Append in edfunGeneral_80 and
        ' edfunGeneral_ZALVERIX1.
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Create)
        Dim sw As New StreamWriter(fs1)

        Dim fr As New StreamReader(fs)
        Dim XmlStr As String

        XmlStr = fr.ReadLine()
        sw.WriteLine(XmlStr)

        XmlStr = "<ITRETURN:ZALVERIX xmlns=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX1FORM2=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" " +
            "xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:ZALVERIXForm2=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain.xsd"" > "

        sw.WriteLine(XmlStr)

        ' Reads and discards the original second line, which the root tag above replaces.
        XmlStr = fr.ReadLine()
        ' Calling Peek before each read stops the copy at end of file without writing a Nothing
        ' line.
        While fr.Peek() > -1
            XmlStr = fr.ReadLine()

            sw.WriteLine(XmlStr)

        End While

        fr.Close()
        sw.Close()

        Dim src As New FileInfo(ClientPath + "_dup")

        Dim dest As FileInfo = src.CopyTo(ClientPath, True)

        src.Delete()

    End Sub

    ''' <summary>
    ''' Same rewrite as edfunGeneral_ZALVERIX, except that the root tag names a different schema
    ''' file and declares the ZALVERIX1FORM to ZALVERIX4FORM prefixes.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2009()


        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Create)
        Dim sw As New StreamWriter(fs1)

        Dim fr As New StreamReader(fs)
        Dim XmlStr As String

        XmlStr = fr.ReadLine()
        sw.WriteLine(XmlStr)

        XmlStr = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain09.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "
        sw.WriteLine(XmlStr)
        XmlStr = fr.ReadLine()

        While fr.Peek() > -1
            XmlStr = fr.ReadLine()

            sw.WriteLine(XmlStr)

        End While

        fr.Close()
        sw.Close()

        Dim src As New FileInfo(ClientPath + "_dup")

        Dim dest As FileInfo = src.CopyTo(ClientPath, True)

        src.Delete()

    End Sub

    ''' <summary>
    ''' Caps each value from the DeductUndChapVIA line up to the TotalChapVIADeductions line against
    ''' GLVIATOT, using GLVIATOT up in document order. With GLVIATOT at 150000, the values 100000
    ''' and 80000 become 100000 and 50000, and GLVIATOT ends at 0. Any later positive value then
    ''' becomes 0. The total line itself is copied unchanged.
    ''' </summary>
    Private Sub CorrDEDVIA2020()

        Dim rs_Salary As New ADODB.Recordset
        rs_Salary.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rs_Salary2 As New ADODB.Recordset
        rs_Salary2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath + "_Dup", FileMode.Create)
        Dim sw As New StreamWriter(fs1)

        Dim fr As New StreamReader(fs)
        Dim XmlStr As String
        XmlStr = ""

        While fr.Peek() > -1

            XmlStr = fr.ReadLine()

            'REPLACE VIA VALUES TOTAL
            If String.Equals(Trim(XmlStr), "<DeductUndChapVIA>") Then

                sw.WriteLine(XmlStr)

                While fr.Peek() > -1

                    XmlStr = fr.ReadLine()

                    ' Binary compare makes this match case-sensitive. The total line ends the
                    ' block and is written by the outer loop.
                    If InStr(1, XmlStr, "<TotalChapVIADeductions>", CompareMethod.Binary) = 0 Then
                        Dim i1 As Integer
                        ' Each line in the block must have text between its first ">" and the next
                        ' "<"; otherwise the length passed to Mid is negative and Mid throws. For
                        ' "<Amt>100000</Amt>", i1 is 5, i2 is 12 and the text read is "100000".
                        i1 = InStr(1, XmlStr, ">", CompareMethod.Binary)

                        Dim i2 As Integer
                        i2 = InStr(i1 + 1, XmlStr, "<", CompareMethod.Binary)

                        Dim DC3 As Double
                        ' Val reads the leading numeric characters and returns 0 for empty or
                        ' non-numeric text, so such lines are left as they were.
                        DC3 = Val(Mid(XmlStr, i1 + 1, i2 - i1 - 1))

                        If DC3 <> 0 Then
                            If DC3 > GLVIATOT Then
                                DC3 = GLVIATOT
                                GLVIATOT = 0
                            Else
                                GLVIATOT = GLVIATOT - DC3
                            End If
                            ' Rebuilds the line with the capped value between the original tags.
                            XmlStr = Mid(XmlStr, 1, i1) + CStr(DC3) + Mid(XmlStr, i2)
                        End If

                        sw.WriteLine(XmlStr)

                    Else
                        Exit While
                    End If

                End While

            End If

            ' Writes the lines outside the block, and also the TotalChapVIADeductions line that
            ' ended it.
            sw.WriteLine(XmlStr)

        End While


        fr.Close()
        sw.Close()

        Dim src As New FileInfo(ClientPath + "_dup")

        Dim dest As FileInfo = src.CopyTo(ClientPath, True)

        src.Delete()


    End Sub

End Class
