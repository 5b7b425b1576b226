' Both procedures append fragments of a tax-return XML document to a companion file named
' ClientPath plus "_Dup". Each reads rows for the client code Glcode through the shared ADO
' connection con. Each opens ClientPath through the shared field fs and opens the companion file
' in append mode. It writes its element block, then closes the reader, the writer and the
' recordset. Because every write is an append, the order in which callers run these procedures
' fixes the order of blocks in the output. Numeric fields pass through Val, so blank or Null
' values come out as 0.
Imports System.IO
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the IncSpecifiedBusiness block from the client's SP35 row in efile. When no row
    ''' matches, every element is written as 0, so the block is never left out.
    ''' </summary>
    Private Sub edfunGeneral_New1()
        Dim adoAddRs As New ADODB.Recordset
        adoAddRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A client-side static cursor makes RecordCount valid before any row is read. Doubling
        ' quotes in Glcode keeps a quote in the code from ending the SQL literal.
        adoAddRs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' ClientPath must already exist, since FileMode.Open throws otherwise. The _Dup file is
        ' created if it is missing.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim xmlWriter As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)

        xmlWriter.WriteLine(" <IncSpecifiedBusiness>")
        If adoAddRs.RecordCount > 0 Then
            ' Only the first matching row is read. Appending "" turns a Null field into an empty
            ' string, so Val yields 0 instead of failing.
            xmlWriter.WriteLine("        <NetPLFrmSpecifiedBus>" & Val(adoAddRs.Fields("Txt1").Value & "") & "</NetPLFrmSpecifiedBus>")
            xmlWriter.WriteLine("        <AddSec28to44DA>" & Val(adoAddRs.Fields("Txt2").Value & "") & "</AddSec28to44DA>")
            xmlWriter.WriteLine("        <DedSec28to44DAOTDedSec35AD>" & Val(adoAddRs.Fields("Txt3").Value & "") & "</DedSec28to44DAOTDedSec35AD>")
            xmlWriter.WriteLine("        <ProfitLossSpecifiedBusiness>" & Val(adoAddRs.Fields("num1").Value & "") & "</ProfitLossSpecifiedBusiness>")
            ' The first four characters of GlYear choose the deduction tags, all fed from num2. A
            ' year starting 2016 writes only DedSec35AD. A year starting 2017 writes DedSec35AD,
            ' DedSec35AD1 and a zero DedSec35AD1A. A year of 2018 or later writes only
            ' DedSec35AD1.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                xmlWriter.WriteLine("        <DedSec35AD>" & Val(adoAddRs.Fields("num2").Value & "") & "</DedSec35AD>")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                xmlWriter.WriteLine("        <DedSec35AD1>" & Val(adoAddRs.Fields("num2").Value & "") & "</DedSec35AD1>")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    xmlWriter.WriteLine("        <DedSec35AD1A>0</DedSec35AD1A>")
                End If
            End If
            xmlWriter.WriteLine("        <ProfitLossSpecifiedBusFinal>" & Val(adoAddRs.Fields("num3").Value & "") & "</ProfitLossSpecifiedBusFinal>")
        Else
            xmlWriter.WriteLine("        <NetPLFrmSpecifiedBus>0</NetPLFrmSpecifiedBus>")
            xmlWriter.WriteLine("        <AddSec28to44DA>0</AddSec28to44DA>")
            xmlWriter.WriteLine("        <DedSec28to44DAOTDedSec35AD>0</DedSec28to44DAOTDedSec35AD>")
            xmlWriter.WriteLine("        <ProfitLossSpecifiedBusiness>0</ProfitLossSpecifiedBusiness>")
            ' The zero branch keeps the same year rules, so the set of tags matches the branch
            ' that has data.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                xmlWriter.WriteLine("        <DedSec35AD>0</DedSec35AD>")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                xmlWriter.WriteLine("        <DedSec35AD1>0</DedSec35AD1>")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    xmlWriter.WriteLine("        <DedSec35AD1A>0</DedSec35AD1A>")
                End If
            End If
            xmlWriter.WriteLine("        <ProfitLossSpecifiedBusFinal>0</ProfitLossSpecifiedBusFinal>")
        End If
        xmlWriter.WriteLine(" </IncSpecifiedBusiness>")
        sr.Close()
        ' Closing the writer flushes its buffered lines into the _Dup file. Without the close,
        ' appended text could be lost.
        xmlWriter.Close()
        adoAddRs.Close()
        adoAddRs = Nothing
    End Sub
    ''' <summary>
    ''' Writes one ScheduleFSI element per REB90 row in Ret_Taxes whose name_bank is not empty, then
    ''' three totals. With no such rows, nothing is written.
    ''' </summary>
    Public Sub ScheduleFSI()

        Dim CntTot As Double
        Dim DTAA As Double
        Dim NotDTAA As Double

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim xmlWriter As StreamWriter = New StreamWriter(fs1)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim AdoSp As New ADODB.Recordset
        AdoSp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        AdoSp.Open("Select * from Ret_Taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90' and name_bank <>''", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' With no qualifying rows, the whole ZALVERIXScheduleFSI block is left out, unlike
        ' IncSpecifiedBusiness.
        If AdoSp.RecordCount > 0 Then
            xmlWriter.WriteLine(" <ZALVERIXScheduleFSI>")
            While AdoSp.EOF = False
                xmlWriter.WriteLine("   <ScheduleFSI>")
                ' Text fields go through SecurityElement.Escape, so characters such as & or < in a
                ' name cannot break the XML.
                xmlWriter.WriteLine("     <CountryName>" & System.Security.SecurityElement.Escape(AdoSp.Fields("name_bank").Value & "") & "</CountryName>")
                xmlWriter.WriteLine("     <CountryCode>" & System.Security.SecurityElement.Escape(AdoSp.Fields("add_bank1").Value & "") & "</CountryCode>")
                xmlWriter.WriteLine("     <TaxIdentificationNo>" & System.Security.SecurityElement.Escape(AdoSp.Fields("add_bank2").Value & "") & "</TaxIdentificationNo>")
                xmlWriter.WriteLine("     <IncFromHPPartBTIA>" & Val(AdoSp.Fields("nat_payment").Value & "") & "</IncFromHPPartBTIA>")
                xmlWriter.WriteLine("     <IncBusinessPartBTIB>" & Val(AdoSp.Fields("fig_tot1").Value & "") & "</IncBusinessPartBTIB>")
                xmlWriter.WriteLine("     <IncCapGainPartBTIC>" & Val(AdoSp.Fields("fig_tot2").Value & "") & "</IncCapGainPartBTIC>")
                xmlWriter.WriteLine("     <IncOthSrcPartBTID>" & Val(AdoSp.Fields("circle").Value & "") & "</IncOthSrcPartBTID>")
                xmlWriter.WriteLine("     <TotalCountryWise>" & Val(AdoSp.Fields("amt_recd").Value & "") & "</TotalCountryWise>")
                xmlWriter.WriteLine("   </ScheduleFSI>")
                ' Each amt_recd is added to CntTot and also to DTAA or NotDTAA, depending on PIN.
                ' Example: rows of 100 with PIN 1 and 50 with PIN 0 give 150, 100 and 50. So the
                ' two split totals always add up to CntTot.
                CntTot = CntTot + Val(AdoSp.Fields("amt_recd").Value & "")
                If Val(AdoSp.Fields("PIN").Value & "") = 1 Then
                    DTAA = DTAA + Val(AdoSp.Fields("amt_recd").Value & "")
                Else
                    NotDTAA = NotDTAA + Val(AdoSp.Fields("amt_recd").Value & "")
                End If
                AdoSp.MoveNext()
            End While
            xmlWriter.WriteLine("   <TotalIncomeOutIndia>" & CntTot & "</TotalIncomeOutIndia>")
            xmlWriter.WriteLine("   <TotalIncomeOutIndiaDTAA>" & DTAA & "</TotalIncomeOutIndiaDTAA>")
            xmlWriter.WriteLine("   <TotalIncomeOutIndiaWoDTAA>" & NotDTAA & "</TotalIncomeOutIndiaWoDTAA>")
            xmlWriter.WriteLine(" </ZALVERIXScheduleFSI>")
        End If
        ' These closes run whether or not the block was written, so the files and the recordset
        ' are released in both cases.
        sr.Close()
        xmlWriter.Close()
        AdoSp.Close()
        AdoSp = Nothing

    End Sub
End Class
