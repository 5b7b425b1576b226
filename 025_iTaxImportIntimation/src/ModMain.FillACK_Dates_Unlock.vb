' Records a filing acknowledgement for an assessee and supplies the date and PDF helpers it relies
' on. FillACK writes a FILING row into misc_items only when no row with a non-empty
' acknowledgement exists and the assessee is found in assessee1. It then calls FillMDA_STAT in
' every case. GlPackage decides whether the row's date comes from MDADate1 or SQLDate, and
' RemoveRestrictions rewrites a password-protected PDF.
Imports System.Data.Odbc
Imports System.IO
Imports ADODB
Imports MDAPDFRead
Imports PelsaVel
Imports System.Text
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports iTextSharp.text.xml

Partial Module ModMain

    Private Sub FillACK(ByVal TempCode As String, ByVal TempYear As String, ByVal TempACK As String, ByVal TempDate As String, ByVal tempRDate As String, ByVal TempZALVERIX As String, Optional ByVal TempRCtNo As String = "")
        Dim SqlStr As String = ""
        Dim assd As New JALRIVIATable
        Dim Assd1 As New JALRIVIATable
        ' A FILING row whose name1 is not empty leaves misc_items untouched.
        assd.OpenTable("select * from misc_items where code = '" & Replace(TempCode, "'", "''") & "' and type = 'FILING' and name1 <>''", dCompany)
        If assd.Rows.Count = 0 Then
            Assd1.OpenTable("select * from assessee1 where code = '" & Replace(TempCode, "'", "''") & "'", dCompany)
            If Assd1.Rows.Count > 0 Then
                ' Both branches delete the old FILING row before inserting, so each code keeps a
                ' single row. When GlPackage is False the SQL uses the Jet/Access forms delete *
                ' and a #MM/dd/yyyy# literal; otherwise the date is a quoted yyyy-MM-dd string
                ' from SQLDate.
                If Not GlPackage Then
                    ExecuteSQL1("delete * from misc_items where code = '" & Replace(TempCode, "'", "''") & "' and type = 'FILING'", dCompany)
                    ' amt1 takes the assessee's company value, which is 0 when it is not numeric,
                    ' and name3 joins ward_no with ward_no1.
                    SqlStr = "insert into misc_items (code,type,amt1,date1,name1,name2,name3,linking) values ('" & Replace(TempCode, "'", "''") & "','FILING'," & Val(Assd1.Value(0, "company") & "").ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & "#" & MDADate1(TempDate).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#,'" & Replace(TempACK, "'", "''") & "','" & Replace(Assd1.Value(0, "ward") & "", "'", "''") & "','" & Replace(Assd1.Value(0, "ward_no") & Assd1.Value(0, "ward_no1") & "", "'", "''") & "','')"
                    ExecuteSQL1(SqlStr, dCompany)
                Else
                    ExecuteSQL1("delete from misc_items where code = '" & Replace(TempCode, "'", "''") & "' and type = 'FILING'", dCompany)
                    SqlStr = "insert into misc_items (code,type,amt1,date1,name1,name2,name3,linking) values ('" & Replace(TempCode, "'", "''") & "','FILING'," & Val(Assd1.Value(0, "company") & "").ToString(System.Globalization.CultureInfo.InvariantCulture) & ",'" & Replace(SQLDate(TempDate), "'", "''") & "','" & Replace(TempACK, "'", "''") & "','" & Replace(Assd1.Value(0, "ward") & "", "'", "''") & "','" & Replace(Assd1.Value(0, "ward_no") & Assd1.Value(0, "ward_no1") & "", "'", "''") & "','')"
                    ExecuteSQL1(SqlStr, dCompany)

                End If
            End If
        End If
        FillMDA_STAT(TempCode, TempACK, TempDate, tempRDate, TempZALVERIX, TempRCtNo)
    End Sub

    ''' <summary>
    ''' Turns day-month-year text with '-', '.' or '/' separators into yyyy-MM-dd, so 5/3/2021 gives
    ''' 2021-03-05; empty input comes back empty.
    ''' </summary>
    Public Function SQLDate(ByVal rDate As String) As String
        If rDate = "" Then
            GoTo L1
        End If
        rDate = Replace(Replace(rDate, ".", "-"), "/", "-")

        Dim strDD As String, strMM As String, strYY As String, indFirst As Integer, indSecond As Integer

        indFirst = InStr(1, rDate, "-")
        indSecond = InStr(indFirst + 1, rDate, "-")

        strDD = Mid$(rDate, 1, indFirst - 1)
        strMM = Mid$(rDate, indFirst + 1, indSecond - indFirst - 1)
        strYY = Mid$(rDate, indSecond + 1)

        rDate = Format$(Val(strYY), "0000") + "-" + Format$(Val(strMM), "00") + "-" + Format$(Val(strDD), "00")
L1:
        SQLDate = rDate
    End Function


    ''' <summary>
    ''' Pads d-m-yyyy to dd-MM-yyyy, so 5-3-2021 becomes 05-03-2021, and converts it to a Date. The
    ''' text is used as given when the culture puts the day first, and with day and month swapped
    ''' otherwise.
    ''' </summary>
    Public Function MDADate1(ByVal DateText As String) As Date
        If Len(DateText) < 10 Then
            DateText = Replace(Replace(DateText, ".", "-"), "/", "-")
NXTT:
            If InStr(1, DateText, "-", vbTextCompare) > 0 AndAlso InStr(1, DateText, "-", vbTextCompare) < 3 Then
                DateText = "0" & DateText
                GoTo NXTT
            End If
NXT:
            If InStr(4, DateText, "-", vbTextCompare) > 0 AndAlso InStr(4, DateText, "-", vbTextCompare) < 6 Then
                DateText = Mid(DateText, 1, 3) & "0" & Mid(DateText, 4)
                GoTo NXT
            End If
        End If

        Dim DtFmtS As String, mChk As String
        Dim DtFmtL As String
        Dim REMP As Double = 0
        On Error GoTo 10
1:
        DtFmtS = ""
        If DateText = "" Then Exit Function
        ' Where the 8 falls in a formatted sample date shows whether the current culture writes
        ' the day or the month first.
        DtFmtL = Format$("01 August, 2005", "Short Date")
        mChk = InStr(1, DtFmtL, "8")
        If mChk > 2 Then
            DtFmtS = "dd-MM-yyyy"
            Return DateText
        Else
            Return Mid(DateText, 4, 2) & "-" & Mid(DateText, 1, 2) & "-" & Mid(DateText, 7)
        End If

10:
        ' The first failed conversion swaps day and month and tries again; the second clears the
        ' text, which leaves the default Date.
        REMP = REMP + 1
        If REMP = 2 Then DateText = "" : GoTo NEX1
        If DateText <> "" Then
            DateText = Mid(DateText, 4, 2) & "-" & Mid(DateText, 1, 2) & "-" & Mid(DateText, 7)
            GoTo 1
        End If
NEX1:
    End Function

    ''' <summary>
    ''' Opens the PDF with the ASCII bytes of Password and writes it out through a stamper that sets
    ''' no encryption. Returns OutputPdfPath on success, or NOT on any exception.
    ''' </summary>
    Public Function RemoveRestrictions(ByVal SourcePdfPath As String, ByVal OutputPdfPath As String, ByVal Password As String) As String
        Dim curencoding As New System.Text.ASCIIEncoding()
        Dim pr As PdfReader
        Try
            pr = New PdfReader(SourcePdfPath, curencoding.GetBytes(Password))
            Using fs As New System.IO.MemoryStream()
                Dim ps As New PdfStamper(pr, fs)
                ' The stamper is closed before the stream is read, so the whole document has been
                ' written into it.
                ps.Close()
                pr.Close()
                System.IO.File.WriteAllBytes(OutputPdfPath, fs.ToArray())
            End Using
            RemoveRestrictions = OutputPdfPath
        Catch ex As Exception
            RemoveRestrictions = "NOT"
        End Try
        Return RemoveRestrictions
    End Function


End Module
