' Appends the Schedule DI block of an XML document to the working file named by ClientPath plus
' "_Dup". GenSchDI reads the efile row of type SCHDI for the current Glcode and drives the output.
' It writes the opening tag, calls GenSchDI1, GenSchDI2 and GenSchDI3 for the per-section entries
' with its own total tags between them, and writes the closing tag last. Every writer appends to
' the file and closes it before the next one opens, so the tag order in the file is the call
' order. When no row matches, the same tags are written with zeros.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports ADODB

Partial Public Class frmZALVERIX6
	Inherits System.Windows.Forms.Form

    ' #################Genarate Schedule DI#############################

    Private Sub GenSchDI()
        Dim strsql As String
        ' Single quotes in the code are doubled so the value stays inside the SQL literal, so ab'c
        ' becomes ab''c.
        strsql = "select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'"
        strsql = strsql & " and type = 'SCHDI'"
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim str As New StreamWriter(fs)
        Dim AssessmentYear As String = ""

        Dim rs As New ADODB.Recordset
        ' A client-side cursor makes ADO report the real RecordCount, which the branch below
        ' depends on.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim Flag = False
        str.WriteLine("<ScheduleDI>")
        ' The file is closed before any helper reopens it. A second append stream opened while
        ' this one is still open would be refused, because a FileStream opened this way lets other
        ' streams only read the file.
        str.Close()
        fs.Close()
        rs.Open(strsql, mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        '################ Schedule DI################################
        If (rs.RecordCount > 0) Then
            'for 80G
            GenSchDI1("80G", Val(rs.Fields("txt7").Value.ToString), Val(rs.Fields("txt8").Value.ToString))
            ' Only the current (first) record is read. Val turns the field text into a number, so
            ' "1500" becomes 1500. Option Strict Off then converts that number to the String
            ' parameter, and the XML gets "1500".
            GenSchDI1("80GGA", Val(rs.Fields("txt11").Value.ToString), Val(rs.Fields("txt12").Value.ToString))
            ' Section 80GGB is written with zeros in both branches.
            GenSchDI1("80GGB", 0, 0)
            GenSchDI1("80GGC", Val(rs.Fields("txt13").Value.ToString), Val(rs.Fields("txt14").Value.ToString))


            'tag for totaleligibleamount
            Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim str_new1 As New StreamWriter(fs1)
            ' These totals are read from their own fields and are not summed from the section
            ' figures written above.
            str_new1.WriteLine("<TotalEligibleAmount>" & Val(rs.Fields("txt21").Value.ToString) & "</TotalEligibleAmount>")
            str_new1.WriteLine("<TotalDeductionAttribute>" & Val(rs.Fields("txt22").Value.ToString) & "</TotalDeductionAttribute>")
            ' This total is written as 0 in both branches.
            str_new1.WriteLine("<TotalDedn10AAInvstmntDtls>" & 0 & "</TotalDedn10AAInvstmntDtls>")
            str_new1.Close()
            fs1.Close()

            ' The long-term entries carry zero amounts in both branches; only their totals below
            ' come from the record.
            GenSchDI2("54D", 0, 0)
            GenSchDI2("54G", 0, 0)
            GenSchDI2("54GA", 0, 0)


            'tag for totalamntutilizedCGLTCG
            Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim str_new2 As New StreamWriter(fs2)
            ' The new5 and new6 fields give the long-term totals that follow the three
            ' LongTermCapitalGain entries.
            str_new2.WriteLine("<TotalAmountUtilizedCGLTCG>" & Val(rs.Fields("new5").Value.ToString) & "</TotalAmountUtilizedCGLTCG>")
            str_new2.WriteLine("<TotalAmountUtilizedLTCG>" & Val(rs.Fields("new6").Value.ToString) & "</TotalAmountUtilizedLTCG>")
            str_new2.Close()
            fs2.Close()

            GenSchDI3("54D", 0, 0)
            GenSchDI3("54G", 0, 0)
            GenSchDI3("54GA", 0, 0)

            Dim fs3 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim str_new3 As New StreamWriter(fs3)
            ' The a2 and a3 fields give the short-term totals, which follow the
            ' ShortTermCapitalGain entries just as the long-term totals do.
            str_new3.WriteLine("<TotalAmountUtilizedCGSTCG>" & Val(rs.Fields("a2").Value.ToString) & "</TotalAmountUtilizedCGSTCG>")
            str_new3.WriteLine("<TotalAmountUtilizedSTCG>" & Val(rs.Fields("a3").Value.ToString) & "</TotalAmountUtilizedSTCG>")
            str_new3.Close()
            fs3.Close()

        Else
            ' With no matching row, the same sequence is written with every figure set to 0, so
            ' the block keeps the same shape.
            GenSchDI1("80G", 0, 0)
            GenSchDI1("80GGA", 0, 0)
            GenSchDI1("80GGB", 0, 0)
            GenSchDI1("80GGC", 0, 0)

            'tag for totaleligibleamount
            Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim str_new1 As New StreamWriter(fs1)
            str_new1.WriteLine("<TotalEligibleAmount>" & 0 & "</TotalEligibleAmount>")
            str_new1.WriteLine("<TotalDeductionAttribute>" & 0 & "</TotalDeductionAttribute>")
            str_new1.WriteLine("<TotalDedn10AAInvstmntDtls>" & 0 & "</TotalDedn10AAInvstmntDtls>")
            str_new1.Close()
            fs1.Close()

            GenSchDI2("54D", 0, 0)
            GenSchDI2("54G", 0, 0)
            GenSchDI2("54GA", 0, 0)

            'tag for totalamntutilizedCGLTCG
            Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim str_new2 As New StreamWriter(fs2)
            str_new2.WriteLine("<TotalAmountUtilizedCGLTCG>" & 0 & "</TotalAmountUtilizedCGLTCG>")
            str_new2.WriteLine("<TotalAmountUtilizedLTCG>" & 0 & "</TotalAmountUtilizedLTCG>")
            str_new2.Close()
            fs2.Close()

            GenSchDI3("54D", 0, 0)
            GenSchDI3("54G", 0, 0)
            GenSchDI3("54GA", 0, 0)

            Dim fs3 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim str_new3 As New StreamWriter(fs3)
            str_new3.WriteLine("<TotalAmountUtilizedCGSTCG>" & 0 & "</TotalAmountUtilizedCGSTCG>")
            str_new3.WriteLine("<TotalAmountUtilizedSTCG>" & 0 & "</TotalAmountUtilizedSTCG>")
            str_new3.Close()
            fs3.Close()

        End If
        ' The recordset is no longer needed; the closing tag comes from the file alone.
        rs.Close()
        'MOVE TAG OUTSIDE FOR SCHEDULE DI1 AND DI2 AND DI3
        Dim fs4 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim str_new4 As New StreamWriter(fs4)
        ' This closing tag must be appended last so that everything written above stays inside
        ' ScheduleDI.
        str_new4.WriteLine("</ScheduleDI>")
        str_new4.Close()
        fs4.Close()
    End Sub

    ''' <summary>
    ''' Appends one DeductionUndChapVIA entry with a section name and two figures; GenSchDI decides
    ''' the call order.
    ''' </summary>
    Private Sub GenSchDI1(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim str As New StreamWriter(fs)
        Dim AssessmentYear As String = ""

        str.WriteLine("<DeductionUndChapVIA>")
        str.WriteLine("<Section>" & TempSec & "</Section>")
        str.WriteLine("<EligibleAmount>" & TempFig1 & "</EligibleAmount>")
        str.WriteLine("<DeductionAttribute>" & TempFig2 & "</DeductionAttribute>")
        str.WriteLine("</DeductionUndChapVIA>")
        ' Closing the writer also closes the underlying FileStream, which frees the file for the
        ' next append.
        str.Close()
    End Sub

    ''' <summary>
    ''' Appends one LongTermCapitalGain entry in the same way, with the two figures written as
    ''' amounts utilized.
    ''' </summary>
    Private Sub GenSchDI2(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim str As New StreamWriter(fs)
        Dim AssessmentYear As String = ""

        str.WriteLine("<LongTermCapitalGain>")
        str.WriteLine("<Section>" & TempSec & "</Section>")
        str.WriteLine("<AmountUtilizedCG>" & TempFig1 & "</AmountUtilizedCG>")
        str.WriteLine("<AmountUtilized>" & TempFig2 & "</AmountUtilized>")
        str.WriteLine("</LongTermCapitalGain>")
        str.Close()
    End Sub

    ''' <summary>
    ''' Appends one ShortTermCapitalGain entry; it matches GenSchDI2 except for the enclosing tag
    ''' name.
    ''' </summary>
    Private Sub GenSchDI3(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim str As New StreamWriter(fs)
        Dim AssessmentYear As String = ""

        str.WriteLine("<ShortTermCapitalGain>")
        str.WriteLine("<Section>" & TempSec & "</Section>")
        str.WriteLine("<AmountUtilizedCG>" & TempFig1 & "</AmountUtilizedCG>")
        str.WriteLine("<AmountUtilized>" & TempFig2 & "</AmountUtilized>")
        str.WriteLine("</ShortTermCapitalGain>")
        str.Close()
    End Sub

End Class
