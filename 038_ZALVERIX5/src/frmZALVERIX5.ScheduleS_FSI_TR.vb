' Builds parts of the ZALVERIX-5 return XML by reading the file at ClientPath through the
' form-level fs stream and appending output lines to a sibling file named ClientPath plus "_Dup".
' The appended output is either a copied slice of the source file or new elements built from
' Ret_Taxes rows selected by Glcode over the con connection. Only Remarks copies "_Dup" back over
' ClientPath and deletes it. The schedule routines leave their output in "_Dup". Because "_Dup" is
' opened in Append mode, anything already in it stays ahead of what these routines write.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Xml
Imports System.IO

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form
#Region "XML Declarations"
#End Region
#Region "Function to Generate ZALVERIX-5 XML"
    ''' <summary>
    ''' Copies one block of lines, from the first line holding StartStr through the next line
    ''' holding EndStr, into "_Dup". For example, with StartStr "&lt;A&gt;" and EndStr "&lt;/A&gt;",
    ''' the lines "&lt;X&gt;", "&lt;A&gt;", "&lt;B/&gt;", "&lt;/A&gt;", "&lt;C&gt;" yield
    ''' "&lt;A&gt;", "&lt;B/&gt;", "&lt;/A&gt;".
    ''' </summary>
    Private Sub edfunGeneral_S(ByVal StartStr As String, ByVal EndStr As String)
        Dim c As String
        Dim bolFlag As Integer
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs_N As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim cy As New StreamWriter(fs_N)
        Dim XMLReader As StreamReader = New StreamReader(fs)
        While XMLReader.Peek() > -1
            c = XMLReader.ReadLine()
            ' Before the block starts, a line opens it only if it holds StartStr but not EndStr.
            ' After bolFlag is set, every line is copied until the end marker is found.
            If bolFlag = 1 Then
            ElseIf (InStr(c, StartStr, CompareMethod.Text) <> 0) And (InStr(c, Trim(EndStr), CompareMethod.Text) = 0) Then
            Else
                GoTo L
            End If
            ' An empty PANofEmployer element inside the block is dropped rather than copied.
            If Trim(c) = ("<PANofEmployer />") Then GoTo L
            cy.WriteLine(c)
            ' The closing line is written before the loop exits, so the end marker is included in
            ' the copy.
            If InStr(c, EndStr, CompareMethod.Text) <> 0 Then Exit While
            bolFlag = 1
L:
        End While
        ' Closing the reader releases fs, and closing the writer flushes and closes fs_N.
        XMLReader.Close()
        cy.Close()
    End Sub
    Private Sub Remarks()
        Dim rs_XML As New ADODB.Recordset
        rs_XML.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so the value stays inside the SQL literal. The
        ' client-side cursor makes RecordCount reliable for the check below.
        rs_XML.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='NOTES'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs_XML.RecordCount > 0 Then
            rs_XML.MoveFirst()
            ' Appending "" turns a Null Notes value into an empty string, so blank or Null notes
            ' add nothing.
            If Trim(rs_XML.Fields("Notes").Value & "") <> "" Then
                Dim c As String
                fs = New FileStream(ClientPath, FileMode.Open)
                Dim fs_N As New FileStream(ClientPath & "_Dup", FileMode.Append)
                Dim cy As New StreamWriter(fs_N)
                Dim XMLReader As StreamReader = New StreamReader(fs)
                ' The whole source file is copied unchanged before the notes are added after it.
                While XMLReader.Peek() > -1
                    c = XMLReader.ReadLine()
                    cy.WriteLine(c)
                End While
                cy.WriteLine("<!-- NOTES ON RETURN")
                ' XML comments may not contain "--", so dashes are split twice. A single pass
                ' turns "---" into "- --", and the second pass gives "- - -".
                cy.WriteLine("Notes: " & Replace(Replace(Trim(rs_XML.Fields("Notes").Value & ""), "--", "- -"), "--", "- -") & " -->")
                XMLReader.Close()
                cy.Close()
                Dim SourceFile As New FileInfo(ClientPath & "_Dup")
                ' Overwriting ClientPath and then deleting "_Dup" leaves the original file with
                ' the notes comment at its end.
                Dim nFile As FileInfo = SourceFile.CopyTo(ClientPath, True)
                SourceFile.Delete()
            End If
        End If
        rs_XML.Close()
        rs_XML = Nothing
    End Sub
#End Region
#Region "Schedule FSI"
    ''' <summary>
    ''' Writes one ScheduleFSI element per foreign-income row and then three country totals, all
    ''' inside a ZALVERIXScheduleFSI wrapper.
    ''' </summary>
    Public Sub ScheduleFSI()
        Dim fs_N As FileStream
        Dim rs_XML As ADODB.Recordset
        Dim XMLReader As StreamReader
        Dim c As String
        Dim cy As StreamWriter
        Dim X As Double = 0.0
        Dim exp As Double = 0.0
        Dim unexp As Double = 0.0
        ' FileMode.Open throws if ClientPath does not exist, so the file must already be there.
        fs = New FileStream(ClientPath, FileMode.Open)
        fs_N = New FileStream(ClientPath & "_Dup", FileMode.Append)
        cy = New StreamWriter(fs_N)
        XMLReader = New StreamReader(fs)
        rs_XML = New ADODB.Recordset
        rs_XML.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only REB90 rows with a non-empty name_bank are used, and the same filter drives
        ' ScheduleTR.
        rs_XML.Open("Select * from Ret_Taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90' and name_bank <>''", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' When no rows match, the wrapper element is not written at all.
        If rs_XML.RecordCount > 0 Then
            cy.WriteLine(" <ZALVERIXScheduleFSI>")
            Do While rs_XML.EOF = False
                cy.WriteLine("   <ScheduleFSI>")
                ' Escape converts characters such as < and & into entities, so text fields cannot
                ' break the XML.
                cy.WriteLine("     <CountryName>" & System.Security.SecurityElement.Escape(rs_XML.Fields("name_bank").Value & "") & "</CountryName>")
                cy.WriteLine("     <CountryCode>" & System.Security.SecurityElement.Escape(rs_XML.Fields("add_bank1").Value & "") & "</CountryCode>")
                cy.WriteLine("     <TaxIdentificationNo>" & System.Security.SecurityElement.Escape(rs_XML.Fields("add_bank2").Value & "") & "</TaxIdentificationNo>")
                ' Val yields 0 for blank or non-numeric text, so missing amounts are written as 0.
                cy.WriteLine("     <IncFromHPPartBTIA>" & Val(rs_XML.Fields("nat_payment").Value & "") & "</IncFromHPPartBTIA>")
                cy.WriteLine("     <IncBusinessPartBTIB>" & Val(rs_XML.Fields("fig_tot1").Value & "") & "</IncBusinessPartBTIB>")
                cy.WriteLine("     <IncCapGainPartBTIC>" & Val(rs_XML.Fields("fig_tot2").Value & "") & "</IncCapGainPartBTIC>")
                cy.WriteLine("     <IncOthSrcPartBTID>" & Val(rs_XML.Fields("circle").Value & "") & "</IncOthSrcPartBTID>")
                cy.WriteLine("     <TotalCountryWise>" & Val(rs_XML.Fields("amt_recd").Value & "") & "</TotalCountryWise>")
                cy.WriteLine("   </ScheduleFSI>")
                ' PIN 1 sends amt_recd to the DTAA total, and any other value sends it to the
                ' non-DTAA total. Rows (100, PIN 1) and (50, PIN 0) give X=150, exp=100 and
                ' unexp=50.
                X = X + Val(rs_XML.Fields("amt_recd").Value & "")
                If Val(rs_XML.Fields("PIN").Value & "") = 1 Then
                    exp = exp + Val(rs_XML.Fields("amt_recd").Value & "")
                Else
                    unexp = unexp + Val(rs_XML.Fields("amt_recd").Value & "")
                End If
                rs_XML.MoveNext()
            Loop
            cy.WriteLine("   <TotalIncomeOutIndia>" & X & "</TotalIncomeOutIndia>")
            cy.WriteLine("   <TotalIncomeOutIndiaDTAA>" & exp & "</TotalIncomeOutIndiaDTAA>")
            cy.WriteLine("   <TotalIncomeOutIndiaWoDTAA>" & unexp & "</TotalIncomeOutIndiaWoDTAA>")
            cy.WriteLine(" </ZALVERIXScheduleFSI>")
        End If
        XMLReader.Close()
        ' The generated elements remain only in "_Dup", and ClientPath is not rewritten here.
        cy.Close()
        rs_XML.Close()
        rs_XML = Nothing
    End Sub
#End Region
#Region "Schedule ScheduleTR"
    ''' <summary>
    ''' Writes one ScheduleTR element per foreign-income row and then three totals, all inside a
    ''' ScheduleTR1 wrapper.
    ''' </summary>
    Public Sub ScheduleTR()
        Dim fs_N As FileStream
        Dim rs_XML As ADODB.Recordset
        Dim XMLReader As StreamReader
        Dim c As String
        Dim cy As StreamWriter
        Dim X As Double = 0.0
        Dim exp As Double = 0.0
        Dim unexp As Double = 0.0
        fs = New FileStream(ClientPath, FileMode.Open)
        fs_N = New FileStream(ClientPath & "_Dup", FileMode.Append)
        cy = New StreamWriter(fs_N)
        XMLReader = New StreamReader(fs)
        rs_XML = New ADODB.Recordset
        rs_XML.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs_XML.Open("Select * from Ret_Taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90' and name_bank <>''", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs_XML.RecordCount > 0 Then
            cy.WriteLine(" <ScheduleTR1>")
            Do While rs_XML.EOF = False
                cy.WriteLine("   <ScheduleTR>")
                cy.WriteLine("     <CountryName>" & System.Security.SecurityElement.Escape(rs_XML.Fields("name_bank").Value & "") & "</CountryName>")
                cy.WriteLine("     <CountryCode>" & System.Security.SecurityElement.Escape(rs_XML.Fields("add_bank1").Value & "") & "</CountryCode>")
                cy.WriteLine("     <TaxIdentificationNo>" & System.Security.SecurityElement.Escape(rs_XML.Fields("add_bank2").Value & "") & "</TaxIdentificationNo>")
                ' The DTAA article is always written as the literal "a", and relief under section
                ' 91 is always 0.
                cy.WriteLine("     <RelavantArticleDTAA>a</RelavantArticleDTAA>")
                cy.WriteLine("     <TotTaxIncScheduleFSI>" & Val(rs_XML.Fields("rate_intt").Value & "") & "</TotTaxIncScheduleFSI>")
                cy.WriteLine("     <ReleifClaimedUS9090A>" & Val(rs_XML.Fields("last_amt").Value & "") & "</ReleifClaimedUS9090A>")
                cy.WriteLine("     <ReleifClaimedUS91>" & 0 & "</ReleifClaimedUS91>")
                cy.WriteLine("   </ScheduleTR>")
                ' ADO field names are matched without regard to case, so "rate_INTT" reads the
                ' same column as "rate_intt".
                X = X + Val(rs_XML.Fields("rate_INTT").Value & "")
                ' The first four characters of GlYear choose the rule. For "2014-15", rate_intt is
                ' split between exp and unexp by PIN. For "2016-17", exp sums last_amt and unexp
                ' stays 0.
                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    If Val(rs_XML.Fields("PIN").Value & "") = 1 Then
                        exp = exp + Val(rs_XML.Fields("Rate_intt").Value & "")
                    Else
                        unexp = unexp + Val(rs_XML.Fields("rate_intt").Value & "")
                    End If
                Else
                    exp = exp + Val(rs_XML.Fields("last_amt").Value & "")
                End If
                rs_XML.MoveNext()
            Loop
            ' X always totals rate_intt, but exp may total last_amt, so from 2015 onward X and exp
            ' can differ.
            cy.WriteLine("   <TotalIncomeOutIndia>" & X & "</TotalIncomeOutIndia>")
            cy.WriteLine("   <TotalIncomeOutIndiaDTAA>" & exp & "</TotalIncomeOutIndiaDTAA>")
            cy.WriteLine("   <TotalIncomeOutIndiaWoDTAA>" & unexp & "</TotalIncomeOutIndiaWoDTAA>")
            cy.WriteLine(" </ScheduleTR1>")
        End If
        XMLReader.Close()
        cy.Close()
        rs_XML.Close()
        rs_XML = Nothing
    End Sub
#End Region
End Class
