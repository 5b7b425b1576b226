' MDAPDFRead.MDAPDF: the notice reader that ModMain calls (ModMain.PDFDetails_MailDet.vb, ModMain.ProcessFolder.vb); not in the repo.
' Reads an unlocked notice with iTextSharp (the package PelsaVel uses): its Info entries and the text
' of its pages (strings shown with a simple font encoding), and takes the values that stand after
' their labels ("PAN: ...", "Assessment Year: ...").
Imports iTextSharp.text.pdf

Namespace Global.MDAPDFRead
    Public Class MDAPDF

        ''' <summary>The text of every page, one line per text line; a label's value follows its ":".</summary>
        Public Function GetPDFText(ByVal FileName As String) As String
            Dim Reader As New PdfReader(FileName)
            Dim Text As New System.Text.StringBuilder
            Dim Ansi = System.Text.Encoding.GetEncoding(1252)
            For PageNo As Integer = 1 To Reader.NumberOfPages
                Dim Parser As New PdfContentParser(New PrTokeniser(Reader.GetPageContent(PageNo)))
                Dim Args As New List(Of PdfObject)
                Do
                    Parser.Parse(Args)
                    If Args.Count = 0 Then Exit Do
                    Select Case Args(Args.Count - 1).ToString()
                        Case "Td", "TD", "T*", "Tm", "ET", "'", """"
                            Text.Append(vbLf)
                    End Select
                    Select Case Args(Args.Count - 1).ToString()
                        Case "Tj", "'", """"
                            Text.Append(Ansi.GetString(Args(Args.Count - 2).GetBytes()))
                        Case "TJ"
                            For Each Part As PdfObject In CType(Args(0), PdfArray).ArrayList
                                If Part.IsString() Then
                                    Text.Append(Ansi.GetString(Part.GetBytes()))
                                ElseIf Part.IsNumber() AndAlso CType(Part, PdfNumber).FloatValue < -200 Then
                                    Text.Append(" ")
                                End If
                            Next
                    End Select
                Loop
                Text.Append(vbLf)
            Next
            Reader.Close()
            Return Text.ToString()
        End Function

        ''' <summary>The value after the first line that starts with the label, "" if none.</summary>
        Private Shared Function Field(ByVal Text As String, ByVal Label As String) As String
            For Each Line As String In Split(Text, vbLf)
                If Line.TrimStart().StartsWith(Label, StringComparison.OrdinalIgnoreCase) AndAlso InStr(Line, ":") > 0 Then
                    Return Trim(Mid(Line, InStr(Line, ":") + 1))
                End If
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Reference No (its last "/" part is the item id), Form, PAN, Assessment Year, Name,
        ''' (nothing), Acknowledgement No, Date of filing and Date of receipt of a notice.
        ''' </summary>
        Public Sub GetPDFInfo(ByVal FileName As String, ByRef RefNo As String, ByRef Form As String, ByRef PAN As String, ByRef AssYear As String, ByRef Name As String, ByRef Unused As String, ByRef AckNo As String, ByRef FilingDate As String, ByRef ReceiptDate As String)
            Dim Text = GetPDFText(FileName)
            RefNo = Field(Text, "Reference No")
            Form = Field(Text, "Form")
            PAN = Field(Text, "PAN")
            AssYear = Field(Text, "Assessment Year")
            Name = Field(Text, "Name")
            AckNo = Field(Text, "Acknowledgement No")
            FilingDate = Field(Text, "Date of filing")
            ReceiptDate = Field(Text, "Date of receipt")
        End Sub

        ''' <summary>The notice's Info Title; FType gets its heading, the first line of its text.</summary>
        Public Function GetPDFTitle(ByVal FileName As String, ByRef FType As String) As String
            FType = Trim(Split(GetPDFText(FileName).TrimStart(), vbLf)(0))
            Dim Reader As New PdfReader(FileName)
            GetPDFTitle = If(Reader.Info.ContainsKey("Title"), Reader.Info("Title").ToString(), "")
            Reader.Close()
        End Function

        ''' <summary>
        ''' A refund adjustment notice (section 245): reference, name, PAN; the years and amounts of
        ''' the demands ("Demand for Assessment Year 2012-13: 4500" lines) joined by "^"; the refund.
        ''' The other outputs are not read from it.
        ''' </summary>
        Public Sub GetZALVERIX245(ByVal FileName As String, ByRef RefNo As String, ByRef Name As String, ByRef PAN As String, ByRef DemandYears As String, ByRef DemandAmounts As String, ByRef Refund As String, ByRef O7 As String, ByRef O8 As String, ByRef O9 As String, ByRef O10 As String, ByRef O11 As String, ByRef O12 As String, ByRef O13 As String, ByRef O14 As String)
            Dim Text = GetPDFText(FileName)
            RefNo = Field(Text, "Reference No")
            Name = Field(Text, "Name")
            PAN = Field(Text, "PAN")
            Refund = Field(Text, "Refund")
            Dim Years As New List(Of String), Amounts As New List(Of String)
            For Each Line As String In Split(Text, vbLf)
                If Line.TrimStart().StartsWith("Demand for Assessment Year", StringComparison.OrdinalIgnoreCase) AndAlso InStr(Line, ":") > 0 Then
                    Years.Add(Trim(Mid(Line, InStr(Line, "Year") + 4, InStr(Line, ":") - InStr(Line, "Year") - 4)))
                    Amounts.Add(Trim(Mid(Line, InStr(Line, ":") + 1)))
                End If
            Next
            DemandYears = Join(Years.ToArray(), "^")
            DemandAmounts = Join(Amounts.ToArray(), "^")
        End Sub

        ''' <summary>
        ''' A defective return notice (section 139(9)): reference, acknowledgement, name, PAN; the
        ''' numbers of its "Reason No. n" lines joined by "^". The other outputs are not read from it.
        ''' </summary>
        Public Sub GetZALVERIX139(ByVal FileName As String, ByRef RefNo As String, ByRef AckNo As String, ByRef Name As String, ByRef PAN As String, ByRef O5 As String, ByRef O6 As String, ByRef O7 As String, ByRef O8 As String, ByRef O9 As String, ByRef Reasons As String)
            Dim Text = GetPDFText(FileName)
            RefNo = Field(Text, "Reference No")
            AckNo = Field(Text, "Acknowledgement No")
            Name = Field(Text, "Name")
            PAN = Field(Text, "PAN")
            Dim Numbers As New List(Of String)
            For Each Line As String In Split(Text, vbLf)
                If Line.TrimStart().StartsWith("Reason No.", StringComparison.OrdinalIgnoreCase) Then
                    Numbers.Add(CStr(Val(Mid(Line.TrimStart(), 11))))
                End If
            Next
            Reasons = Join(Numbers.ToArray(), "^")
        End Sub
    End Class
End Namespace
