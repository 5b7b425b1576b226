' Builds parts of an XML output file by appending fragments to a companion file named ClientPath &
' "_Dup", either by copying and reordering lines from the file at ClientPath or by generating
' elements from form-level values and an ADODB query. Every method opens the companion file in
' append mode and closes its writer at the end, so the order in which callers invoke these methods
' sets the order of elements in the output. Each reading method reopens ClientPath from its first
' line.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.IO

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For each block whose opening line contains StartStr, buffers the next five lines and writes
    ''' them back in a new order. With input lines L0 to L5, the output is L0, L1, the address
    ''' block, L2, L3, L4, then either the co-owners block or the single line after the address
    ''' block, then L5, then everything through the Rentdetails closing line. Blank buffered lines
    ''' are dropped. Matching is case-insensitive.
    ''' </summary>
    Private Sub edfunGeneral_H_2019(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open) 'open ithal file

        Dim tmpnew As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim writer As New StreamWriter(tmpnew)
        Dim reader As New StreamReader(fs)
        Dim tmps As String
        Dim Str1 As String
        Dim Str2 As String
        Dim Str3 As String
        Dim Str4 As String
        Dim Str5 As String
        Dim Str6 As String
        Dim flg52 As Boolean
        Dim Var As Integer

        Str1 = ""
        Str2 = ""
        Str3 = ""
        Str4 = ""
        Str5 = ""
        Str6 = ""

        flg52 = False

        Do While reader.Peek() > -1
            tmps = reader.ReadLine()

            ' Trimming both sides ignores indentation, so copying stops at the first ScheduleHP
            ' closing line however it is indented.
            If Trim(tmps) = Trim("    </ScheduleHP>") Then Exit Do

            If InStr(tmps, StartStr, CompareMethod.Text) Then
                Str1 = ""
                Str2 = ""
                Str3 = ""
                Str4 = ""
                Str5 = ""
                Str6 = ""
                writer.WriteLine(tmps)

                tmps = reader.ReadLine()
                Str1 = tmps

                tmps = reader.ReadLine()
                Str2 = tmps

                tmps = reader.ReadLine()
                Str3 = tmps

                tmps = reader.ReadLine()
                Str4 = tmps

                tmps = reader.ReadLine()
                Str5 = tmps

                tmps = reader.ReadLine()
                ' The sixth line decides the address handling. It is echoed only when it is
                ' exactly the opening address tag.
                flg52 = False
                If Trim(tmps) = "<AddressDetailWithZipCode>" Then
                    flg52 = True
                Else

                End If

                If Not (Trim(Str1) = "") Then
                    writer.WriteLine(Str1)
                End If

                ' Writes each following line, including the one that holds the closing address
                ' tag. If the sixth line already contains the closing tag, the loop is skipped and
                ' nothing from the block is written here.
                Do While tmps IsNot Nothing AndAlso InStr(tmps, "</AddressDetailWithZipCode>", CompareMethod.Text) = 0
                    If Trim(tmps) = "<AddressDetailWithZipCode>" And flg52 = True Then
                        writer.WriteLine(tmps)
                    End If
                    tmps = reader.ReadLine()
                    writer.WriteLine(tmps)
                Loop

                If Not (Trim(Str2) = "") Then
                    writer.WriteLine(Str2)
                End If

                If Not (Trim(Str3) = "") Then
                    writer.WriteLine(Str3)
                End If

                If Not (Trim(Str4) = "") Then
                    writer.WriteLine(Str4)
                End If

                tmps = reader.ReadLine()
                ' A co-owners section is copied through its closing line. Its opening line is
                ' written only when, trimmed, it is exactly "<CoOwners>". Otherwise that single
                ' line is held in Str6 and emitted after Str5.
                If Not (InStr(tmps, "<CoOwners>", CompareMethod.Text) = 0) Then
                    Do While tmps IsNot Nothing AndAlso InStr(tmps, "</CoOwners>", CompareMethod.Text) = 0
                        If Trim(tmps) = "<CoOwners>" Then
                            writer.WriteLine(tmps)
                        End If
                        tmps = reader.ReadLine()
                        writer.WriteLine(tmps)
                    Loop
                Else
                    Str6 = tmps
                End If

                If Not (Trim(Str5) = "") Then
                    writer.WriteLine(Str5)
                End If

                If Not (Trim(Str6) = "") Then
                    writer.WriteLine(Str6)
                End If

                ' Copies lines up to and including the first one containing the Rentdetails
                ' closing tag. The null check ends the loop at end of file.
                tmps = reader.ReadLine()
                Do While tmps IsNot Nothing AndAlso InStr(tmps, "</Rentdetails>", CompareMethod.Text) = 0
                    writer.WriteLine(tmps)

                    tmps = reader.ReadLine()
                Loop

                writer.WriteLine(tmps)

                ' The line after Rentdetails is written only if it contains EndStr; otherwise it
                ' is consumed and dropped.
                tmps = reader.ReadLine()
                If InStr(tmps, EndStr, CompareMethod.Text) Then
                    writer.WriteLine(tmps)
                End If
                Var = 1

            End If
        Loop

        ' Closing the writer flushes its buffered lines into the companion file.
        reader.Close()
        writer.Close()
    End Sub

    Private Sub OTH_OTH()
        Dim fs As FileStream
        Dim strfound As String
        Dim tmp As StreamWriter
        Dim Ary() As String
        Dim i As Integer

        Dim Ary1() As String

        ' An empty value means no OthersInc element is written at all.
        If GLOthInc = "" Then Exit Sub

        ' GLOthInc holds records separated by "#", each of the form nature^amount. For example,
        ' "Rent^500#Misc^20#" yields two OthersIncDtls entries, and the trailing empty piece is
        ' skipped.
        Ary = Split(GLOthInc, "#")

        fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
        tmp = New StreamWriter(fs)
        strfound = ""

        tmp.WriteLine("<OthersInc>")
        For i = 0 To UBound(Ary)
            If Not (Ary(i) = "") And Not (Ary(i) = "#") Then
                ' Each non-empty record must contain a caret, since Ary1(1) is read
                ' unconditionally.
                Ary1 = Split(Ary(i), "^")
                tmp.WriteLine("<OthersIncDtls>")
                ' SecurityElement.Escape turns characters such as & and < into XML entities in the
                ' nature text. The amount is written exactly as stored.
                tmp.WriteLine("<OthNatOfInc>" & System.Security.SecurityElement.Escape(Ary1(0)) & "</OthNatOfInc>")
                tmp.WriteLine("<OthAmount>" & Ary1(1) & "</OthAmount>")
                tmp.WriteLine("</OthersIncDtls>")
            End If
        Next
        tmp.WriteLine("</OthersInc>")

        tmp.Close()
    End Sub

    Private Sub OTH_NewLast()
        Dim fs As FileStream
        Dim strfound As String
        Dim tmp As StreamWriter

        fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
        tmp = New StreamWriter(fs)
        strfound = ""

        ' Each date range has five buckets. The first four are written as literal 0, and the whole
        ' value goes into the last bucket.
        tmp.WriteLine("<DividendIncUs115BBDA>")

        tmp.WriteLine("<DateRange>")
        tmp.WriteLine("<Upto15Of6>0</Upto15Of6>")
        tmp.WriteLine("<Up16Of6To15Of9>0</Up16Of6To15Of9>")
        tmp.WriteLine("<Up16Of9To15Of12>0</Up16Of9To15Of12>")
        tmp.WriteLine("<Up16Of12To15Of3>0</Up16Of12To15Of3>")
        tmp.WriteLine("<Up16Of3To31Of3>" & BBDAInc & "</Up16Of3To31Of3>")
        tmp.WriteLine("</DateRange>")

        tmp.WriteLine("</DividendIncUs115BBDA>")

        tmp.WriteLine("<IncFrmLottery>")
        tmp.WriteLine("<DateRange>")
        tmp.WriteLine("<Upto15Of6>0</Upto15Of6>")
        tmp.WriteLine("<Up16Of6To15Of9>0</Up16Of6To15Of9>")
        tmp.WriteLine("<Up16Of9To15Of12>0</Up16Of9To15Of12>")
        tmp.WriteLine("<Up16Of12To15Of3>0</Up16Of12To15Of3>")
        tmp.WriteLine("<Up16Of3To31Of3>" & LOTTInc & "</Up16Of3To31Of3>")
        tmp.WriteLine("</DateRange>")
        tmp.WriteLine("</IncFrmLottery>")

        tmp.Close()
    End Sub

    ''' <summary>
    ''' Appends only the first line of ClientPath containing FindStr (case-insensitive). If no line
    ''' matches, nothing is written.
    ''' </summary>
    Private Sub edfunGeneral_1(ByVal FindStr As String)
        fs = New FileStream(ClientPath, FileMode.Open) 'open ithal file
        Dim tmpnew As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim writer As New StreamWriter(tmpnew)

        Dim reader As New StreamReader(fs)
        Dim tmps As String
        Dim Var As Integer

        Do While reader.Peek() > -1
            tmps = reader.ReadLine()
            If InStr(tmps, FindStr, CompareMethod.Text) Then
                writer.WriteLine(tmps)

                Exit Do
            End If
        Loop

        reader.Close()
        writer.Close()
    End Sub

    Private Sub edfunGeneral_FB(ByVal FindStr As String)
        fs = New FileStream(ClientPath, FileMode.Open) 'open ithal file
        Dim tmpnew As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim writer As New StreamWriter(tmpnew)

        Dim reader As New StreamReader(fs)
        Dim tmps As String


        Do While reader.Peek() > -1
            tmps = reader.ReadLine()
            ' On the first matching line, a self-closing TourTravelIncludForeign tag ends the
            ' search with nothing written. If the line is exactly the opening tag, that tag is
            ' skipped and the five lines after it are written. Otherwise the matched line and the
            ' four after it are written.
            If InStr(tmps, FindStr, CompareMethod.Text) Then
                If InStr(tmps, "<TourTravelIncludForeign />", CompareMethod.Text) Then Exit Do

                If Trim(tmps) = "<TourTravelIncludForeign>" Then
                    tmps = reader.ReadLine()
                End If

                writer.WriteLine(tmps)

                tmps = reader.ReadLine()
                writer.WriteLine(tmps)

                tmps = reader.ReadLine()
                writer.WriteLine(tmps)

                tmps = reader.ReadLine()
                writer.WriteLine(tmps)

                tmps = reader.ReadLine()
                writer.WriteLine(tmps)


                Exit Do
            End If
        Loop

        reader.Close()
        writer.Close()
    End Sub

    Private Sub ADDOthAudit()
        Dim RsIrd As ADODB.Recordset
        Dim fs As FileStream
        Dim tmp As StreamWriter

        Dim tmps, Txt1 As String

        ' Runs only when the first four characters of GlYear read as a number of at least 2019.
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            RsIrd = New ADODB.Recordset
            RsIrd.CursorLocation = CursorLocationEnum.adUseClient

            ' Single quotes in Glcode are doubled before being placed in the SQL literal. A
            ' client-side cursor is used so that RecordCount reflects the rows fetched.
            RsIrd.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_M6' and (txt1 = 'LLP Act' or txt1 = 'MPT Act' or txt1 = 'MCS Act')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If RsIrd.RecordCount > 0 Then
                fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
                tmp = New StreamWriter(fs)

                tmps = ""

                ' Each matching row produces one AuditReportDetails element. The act and section
                ' values depend on txt1, compared in upper case. OtherITActFlag is added only when
                ' the year is 2020 or later.
                Do While Not RsIrd.EOF
                    tmp.WriteLine("<AuditReportDetails>")

                    Txt1 = UCase(RsIrd.Fields("txt1").Value.ToString())

                    If Txt1 = UCase("LLP Act") Then
                        tmp.WriteLine("<AuditReportAct>13</AuditReportAct>")
                        tmp.WriteLine("<AuditReportSection>34(4)</AuditReportSection>")
                        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                            tmp.WriteLine("<OtherITActFlag>Y</OtherITActFlag>")
                        End If
                    ElseIf Txt1 = UCase("MPT Act") Then
                        tmp.WriteLine("<AuditReportAct>19</AuditReportAct>")
                        tmp.WriteLine("<AuditReportActOthers>Maharashtra Public Trust Act - 1950</AuditReportActOthers>")
                        tmp.WriteLine("<AuditReportSection>33</AuditReportSection>")
                        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                            tmp.WriteLine("<OtherITActFlag>Y</OtherITActFlag>")
                        End If
                    ElseIf Txt1 = UCase("MCS Act") Then
                        tmp.WriteLine("<AuditReportAct>19</AuditReportAct>")
                        tmp.WriteLine("<AuditReportActOthers>Maharashtra Co-Operative Societies Act, 1960</AuditReportActOthers>")
                        tmp.WriteLine("<AuditReportSection>81</AuditReportSection>")
                        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                            tmp.WriteLine("<OtherITActFlag>Y</OtherITActFlag>")
                        End If
                    End If
                    ' Rearranges txt2 by character position: positions 1-2, 4-5 and 7-10 become
                    ' day, month and year. For example, "31/03/2020" becomes "2020-03-31",
                    ' whatever the separators are.
                    tmp.WriteLine("<AuditReportDate>" & Mid(RsIrd.Fields("txt2").Value, 7, 4) & "-" & Mid(RsIrd.Fields("txt2").Value, 4, 2) & "-" & Mid(RsIrd.Fields("txt2").Value, 1, 2) & "</AuditReportDate>")
                    tmp.WriteLine("</AuditReportDetails>")

                    RsIrd.MoveNext()

                Loop

                tmp.Close()
            End If
            RsIrd.Close()
            RsIrd = Nothing
        End If
    End Sub

End Class
