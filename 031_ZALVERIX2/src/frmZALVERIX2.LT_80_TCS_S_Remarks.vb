' Rewrites the client's XML file line by line, matching text rather than parsing the XML. Each
' edfunGeneral routine, and Remarks when it has notes, opens ClientPath for reading through the
' shared fs field. It appends its output to a sibling file named ClientPath plus "_Dup", so
' successive calls build one output in the order they are made. Most routines copy a section
' between a start and end marker, moving a few held lines later or renaming tags on the way.
' edfunGeneral_1 with flg set, and Remarks, copy the accumulated file over ClientPath and delete
' it, so the next sequence starts a fresh copy file.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.IO
Imports System.Xml.XPath
Imports System.Xml.Schema

Partial Public Class frmZALVERIX2
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Reorders one block that starts at a line containing StartStr (case-insensitive match). Two
    ''' lines held near the top move to just before the end. In each of two asset sections, three
    ''' opening lines move after the section body, whose cost tags are renamed. Lines outside a
    ''' StartStr block are not copied at all.
    ''' </summary>
    Private Sub edfunGeneral_LT(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SAWriter As New System.IO.StreamWriter(fs1)
        Dim srr As New System.IO.StreamReader(fs)
        Dim strHold, StrLineToBeWritten, StrLineHold1, StrLineHold2, StrLineHold3, StrLineHold4, StrLineHold5, StrLineHold6 As String
        Dim strInput As String
        While srr.Peek > -1
            strInput = srr.ReadLine()
            If InStr(strInput, StartStr, vbTextCompare) Then
                SAWriter.WriteLine(strInput)
                strInput = srr.ReadLine()
                SAWriter.WriteLine(strInput)
                strInput = srr.ReadLine()
                StrLineHold1 = strInput
                strInput = srr.ReadLine()
                StrLineHold2 = strInput
                strInput = srr.ReadLine()
                SAWriter.WriteLine(strInput)
                strInput = srr.ReadLine()
                SAWriter.WriteLine(strInput)
                strInput = srr.ReadLine()
                StrLineHold3 = strInput
                strInput = srr.ReadLine()
                StrLineHold4 = strInput
                strInput = srr.ReadLine()
                StrLineHold5 = strInput
                ' The test comes before each read, so a line carrying </DeductSec48> is written
                ' and then ends the loop. A line with </OtherAssetNoProviso112> ends it instead
                ' and is consumed without being written. Example: <AquisitCost>100</AquisitCost>
                ' becomes <AquisitCostIndexed>100</AquisitCostIndexed>; Replace here is
                ' case-sensitive.
                While InStr(strInput, "</DeductSec48>", vbTextCompare) = 0
                    strInput = srr.ReadLine()
                    If InStr(strInput, "</OtherAssetNoProviso112>", vbTextCompare) Then Exit While
                    strInput = Replace(strInput, "AquisitCost", "AquisitCostIndexed")
                    strInput = Replace(strInput, "ImproveCost", "ImproveCostIndexed")
                    SAWriter.WriteLine(strInput)
                End While
                ' The three held opening lines go after the section body, in their original order.
                SAWriter.WriteLine(StrLineHold3)
                SAWriter.WriteLine(StrLineHold4)
                SAWriter.WriteLine(StrLineHold5)
                strInput = srr.ReadLine()
                SAWriter.WriteLine(strInput)
                strInput = srr.ReadLine()
                SAWriter.WriteLine(strInput)
                strInput = srr.ReadLine()
                SAWriter.WriteLine(strInput)
                strInput = srr.ReadLine()
                StrLineHold4 = strInput
                strInput = srr.ReadLine()
                StrLineHold5 = strInput
                strInput = srr.ReadLine()
                StrLineHold6 = strInput
                ' Same pattern for the second section: it ends at </OtherAssetProviso112> and uses
                ' NoIndex suffixes. Hold4 and Hold5 can be reused because their first values are
                ' already written.
                While InStr(strInput, "</DeductSec48>", vbTextCompare) = 0
                    strInput = srr.ReadLine()
                    If InStr(strInput, "</OtherAssetProviso112>", vbTextCompare) Then Exit While
                    strInput = Replace(strInput, "AquisitCost", "AquisitCostNoIndex")
                    strInput = Replace(strInput, "ImproveCost", "ImproveCostNoIndex")
                    SAWriter.WriteLine(strInput)
                End While
                SAWriter.WriteLine(StrLineHold4)
                SAWriter.WriteLine(StrLineHold5)
                SAWriter.WriteLine(StrLineHold6)
                strInput = srr.ReadLine()
                SAWriter.WriteLine(strInput)
                ' The two lines held just after the block header are placed last in the block.
                SAWriter.WriteLine(StrLineHold1)
                SAWriter.WriteLine(StrLineHold2)
                strInput = srr.ReadLine()
                ' The line after the block is written only if it contains EndStr. Any other line
                ' here is dropped and is not tested as a new start.
                If InStr(strInput, EndStr, vbTextCompare) Then SAWriter.WriteLine(strInput)
            End If
        End While

        srr.Close()
        SAWriter.Close()
    End Sub
    ''' <summary>
    ''' Copies a run of repeated records after the StartStr line. In each record, the two lines
    ''' before the address body move to after its &lt;/AddressDetail&gt; line. The two lines right
    ''' after the StartStr line move to just before the closing EndStr line.
    ''' </summary>
    Private Sub edfunGeneral_80(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SAWriter As New System.IO.StreamWriter(fs1)
        Dim srr As New System.IO.StreamReader(fs)
        Dim strHold, StrLineToBeWritten, hd, tl As String
        Dim strInput As String
        hd = ""
        tl = ""
        Dim Fnd As Integer
        While srr.Peek > -1
            strInput = srr.ReadLine
            If InStr(strInput, StartStr, vbTextCompare) Then
                SAWriter.WriteLine(strInput)
                hd = srr.ReadLine
                tl = srr.ReadLine
                strInput = srr.ReadLine
                ' Example record: A, B, C, H1, H2, then address lines through </AddressDetail>,
                ' then X. It comes out as A, B, C, the address lines, H1, H2, X. The loop repeats
                ' while the line after X lacks EndStr, and that line becomes A of the next record.
                Do
                    SAWriter.WriteLine(strInput)
                    strInput = srr.ReadLine
                    SAWriter.WriteLine(strInput)
                    strInput = srr.ReadLine
                    SAWriter.WriteLine(strInput)
                    strInput = srr.ReadLine
                    strHold = strInput
                    strInput = srr.ReadLine
                    StrLineToBeWritten = strInput
                    While InStr(strInput, "</AddressDetail>", vbTextCompare) = 0
                        strInput = srr.ReadLine
                        SAWriter.WriteLine(strInput)
                    End While
                    SAWriter.WriteLine(strHold)
                    SAWriter.WriteLine(StrLineToBeWritten)
                    strInput = srr.ReadLine
                    SAWriter.WriteLine(strInput)
                    strInput = srr.ReadLine
                    If InStr(strInput, EndStr, vbTextCompare) Then Exit Do
                Loop
                ' hd and tl are written once, after the last record and before the EndStr line.
                SAWriter.WriteLine(hd)
                SAWriter.WriteLine(tl)
                If InStr(strInput, EndStr, vbTextCompare) Then
                    SAWriter.WriteLine(strInput)
                End If

                Fnd = 1
            End If
        End While

        srr.Close()
        SAWriter.Close()
    End Sub
    ''' <summary>
    ''' Copies each block opened by a StartStr line that does not also hold EndStr. The two lines
    ''' after the opening line move to just after the &lt;/EmployerOrDeductorOrCollectDetl&gt; line.
    ''' </summary>
    Private Sub edfunGeneral_TCS(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SAWriter As New System.IO.StreamWriter(fs1)
        Dim srr As New System.IO.StreamReader(fs)
        Dim strPerMain, strPerDesg, strAdd, strEmp As String
        Dim strInput As String
        strPerMain = ""
        strPerDesg = ""
        strAdd = ""
        strEmp = ""
        While srr.Peek > -1
            strInput = srr.ReadLine
            ' Reading stops at the </ScheduleTCS> line, so no block after it is copied.
            If InStr(strInput, "</ScheduleTCS>", vbTextCompare) Then Exit While
            If InStr(strInput, StartStr, vbTextCompare) And InStr(strInput, Trim(EndStr), vbTextCompare) = 0 Then
                SAWriter.WriteLine(strInput)
                strInput = srr.ReadLine
                strPerMain = strInput
                strInput = srr.ReadLine
                strPerDesg = strInput
                strInput = srr.ReadLine
                SAWriter.WriteLine(strInput)
                ' The line written just before this loop is tested first; if it already closes the
                ' detail element, no body lines are read.
                While InStr(strInput, "</EmployerOrDeductorOrCollectDetl>", vbTextCompare) = 0
                    strInput = srr.ReadLine
                    SAWriter.WriteLine(strInput)
                End While
                SAWriter.WriteLine(strPerMain)
                SAWriter.WriteLine(strPerDesg)


                strPerMain = ""
                strPerDesg = ""
                strAdd = ""
                strEmp = ""

                strInput = srr.ReadLine
                ' The following line is copied only if it holds EndStr. Any other line here is
                ' dropped and not tested as a new start.
                If InStr(strInput, EndStr, vbTextCompare) Then
                    SAWriter.WriteLine(strInput)
                End If
            End If
        End While

        srr.Close()
        SAWriter.Close()
    End Sub
    ''' <summary>
    ''' Copies only the first line containing FindStr. With flg set, the accumulated copy replaces
    ''' ClientPath and is deleted.
    ''' </summary>
    Private Sub edfunGeneral_1(ByVal FindStr As String, Optional ByVal flg As Boolean = False)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SAWriter As New System.IO.StreamWriter(fs1)
        Dim srr As New System.IO.StreamReader(fs)

        Dim strInput As String
        While srr.Peek > -1
            strInput = srr.ReadLine()
            If InStr(strInput, FindStr, vbTextCompare) Then
                SAWriter.WriteLine(strInput)
                Exit While
            End If
        End While
        srr.Close()
        SAWriter.Close()
        ' Replacing ClientPath and deleting the copy makes the next routine read the rebuilt file
        ' and append to a new, empty _Dup.
        If flg Then
            Dim source As New System.IO.FileInfo(ClientPath & "_Dup")
            Dim target As System.IO.FileInfo = source.CopyTo(ClientPath, True)
            source.Delete()
        End If
    End Sub
    ''' <summary>
    ''' Copies from the first StartStr line that lacks EndStr through the first later line
    ''' containing EndStr. Lines that trim to exactly &lt;PANofEmployer /&gt; are dropped. Fnd
    ''' starts at 0; once it is set, every later line is copied without testing the start condition
    ''' again.
    ''' </summary>
    Private Sub edfunGeneral_S(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SAWriter As New System.IO.StreamWriter(fs1)
        Dim srr As New System.IO.StreamReader(fs)
        Dim strInput As String
        Dim Fnd As Integer
        While srr.Peek > -1
            strInput = srr.ReadLine
            If Fnd = 1 OrElse (InStr(strInput, StartStr, vbTextCompare) <> 0 And InStr(strInput, Trim(EndStr), vbTextCompare) = 0) Then
                If Trim(strInput) = "<PANofEmployer />" Then Continue While
                SAWriter.WriteLine(strInput)
                ' The EndStr line is written before the loop stops, so the output includes the
                ' closing line.
                If InStr(strInput, EndStr, vbTextCompare) Then Exit While
                Fnd = 1
            End If
        End While

        srr.Close()
        SAWriter.Close()
    End Sub
    ''' <summary>
    ''' Works like edfunGeneral_S but does not stop at EndStr. After the first start line, it copies
    ''' every line across any number of blocks, up to but excluding the line that trims to
    ''' &lt;/ScheduleS&gt;. That line also stops reading when no start was found.
    ''' </summary>
    Private Sub edfunGeneral_SMulti(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim SAWriter As New System.IO.StreamWriter(fs1)
        Dim srr As New System.IO.StreamReader(fs)
        Dim strInput As String
        Dim Fnd As Integer
        While srr.Peek > -1
            strInput = srr.ReadLine
            If Trim(strInput) = "</ScheduleS>" Then Exit While
            If Fnd = 1 OrElse (InStr(strInput, StartStr, vbTextCompare) <> 0 And InStr(strInput, Trim(EndStr), vbTextCompare) = 0) Then
                If Trim(strInput) = "<PANofEmployer />" Then Continue While
                SAWriter.WriteLine(strInput)
                Fnd = 1
            End If
        End While

        srr.Close()
        SAWriter.Close()
    End Sub
    ''' <summary>
    ''' Copies ClientPath in full, appends the return's notes from the database as an XML comment,
    ''' then replaces ClientPath with the result. Nothing changes when no NOTES row exists or its
    ''' text is blank.
    ''' </summary>
    Private Sub Remarks()
        Dim rs As New ADODB.Recordset

        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so the value stays one SQL string literal. The
        ' client-side cursor makes RecordCount report the real row count.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'  and d_type='NOTES'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Concatenating with an empty string turns a Null field into "", so blank and Null
            ' notes are both skipped. Only the first matching row is used.
            If Trim(rs.Fields("Notes").Value & "") <> "" Then
                fs = New System.IO.FileStream(ClientPath, FileMode.Open)
                Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
                Dim SAWriter As New System.IO.StreamWriter(fs1)
                Dim srr As New System.IO.StreamReader(fs)
                Dim strInput As String
                While srr.Peek > -1
                    strInput = srr.ReadLine
                    SAWriter.WriteLine(strInput)
                End While
                SAWriter.WriteLine("<!-- NOTES ON RETURN")
                ' XML comments must not contain "--", so dash runs are split. One pass turns "---"
                ' into "- --", and the second pass makes it "- - -".
                SAWriter.WriteLine("Notes: " & Replace(Replace(Trim(rs.Fields("Notes").Value & ""), "--", "- -"), "--", "- -") & "-->")
                srr.Close()
                SAWriter.Close()
                ' The copy with the notes replaces ClientPath and is then deleted, so a later
                ' routine starts with an empty _Dup.
                Dim source As New System.IO.FileInfo(ClientPath & "_Dup")
                Dim target As System.IO.FileInfo = source.CopyTo(ClientPath, True)
                source.Delete()
            End If
        End If
        rs.Close()
        rs = Nothing
    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub

End Class
