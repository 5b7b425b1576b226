' Imports one company schedule of business income from a parsed JSON return into local database
' tables. The late-bound FITR object must already hold the parsed return before
' XMLSchBP4_ScheduleBP runs. The method reads CorpScheduleBP.BusinessIncOthThanSpec and its
' optional child objects into local strings. It works out the next serial number from Business and
' writes one summary row there. It then adds rows to Business1 and Misc_Items that share that
' serial number and the escaped GlCode.
Imports Newtonsoft.Json.Linq
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Dim FITR As Object
    ''' <summary>
    ''' The whole import is skipped when CorpScheduleBP is absent, so running it on a return without
    ''' that section writes nothing.
    ''' </summary>
    Public Sub XMLSchBP4_ScheduleBP()
        '________________________________________
        Dim oTable As New JALRIVIATable
        Dim Fitra As JObject = FITR.SelectToken("CorpScheduleBP")
        If Not Fitra Is Nothing Then
            Dim FITRBP As JObject = Fitra.SelectToken("BusinessIncOthThanSpec")
            Dim ProfBfrTaxPL As String = FITRBP.SelectToken("ProfBfrTaxPL")
            Dim DepreciationDebPLCosAct As String = FITRBP.SelectToken("DepreciationDebPLCosAct")
            Dim NetPLAftAdjBusOthThanSpec As String = FITRBP.SelectToken("NetPLAftAdjBusOthThanSpec")
            Dim IncRecCredPLOthHeads As String = FITRBP.SelectToken("IncRecCredPLOthHeads")
            Dim DeemIncUs3380HHD80IA As String = FITRBP.SelectToken("DeemIncUs3380HHD80IA")
            Dim OthItemDisallowUs28To44DA As String = FITRBP.SelectToken("OthItemDisallowUs28To44DA")
            Dim AnyOthIncNotInclInExpDisallowPL As String = FITRBP.SelectToken("AnyOthIncNotInclInExpDisallowPL")
            Dim AnyOthAmtAllDeduct As String = FITRBP.SelectToken("AnyOthAmtAllDeduct")
            ' Each child object (depreciation, section 10 deductions, credited income) is
            ' optional, and its fields are read only when it exists. Otherwise their untyped
            ' variables stay Nothing, and the later Val checks treat them as absent amounts.
            Dim FITRBP1 As JObject = FITRBP.SelectToken("DepreciationAllowITAct32")
            Dim TotDeprAllowITAct
            If Not FITRBP1 Is Nothing Then
                TotDeprAllowITAct = CStr(FITRBP1.SelectToken("TotDeprAllowITAct"))
            End If
            Dim FITRBP2 As JObject = FITRBP.SelectToken("DeductionUs10s")
            Dim TotDeductionUs10s
            Dim Section10A
            Dim Section10AA
            Dim Section10B
            Dim Section10BA
            If Not FITRBP2 Is Nothing Then
                TotDeductionUs10s = CStr(FITRBP2.SelectToken("TotDeductionUs10s"))
                Section10A = CStr(FITRBP2.SelectToken("Section10A"))
                Section10AA = CStr(FITRBP2.SelectToken("Section10AA"))
                Section10B = CStr(FITRBP2.SelectToken("Section10B"))
                Section10BA = CStr(FITRBP2.SelectToken("Section10BA"))
            End If
            Dim FITRBP3 As JObject = FITRBP.SelectToken("IncCredPL")
            Dim OthExempInc
            If Not FITRBP3 Is Nothing Then
                OthExempInc = CStr(FITRBP3.SelectToken("OthExempInc"))
            End If
            '________________________________________
            Dim GlSNo As Integer = 1
            Dim GlSNo1 As Integer = 1
            '________________________________________
            oTable.OpenTable("Select Max(Sno) as [MSNo] from Business", dCompany)
            ' Max(Sno) gives DBNull on an empty table, and appending "" turns it into an empty
            ' string that Val reads as 0, so the first row gets 1. If the highest Sno is 7, the
            ' new rows all use 8.
            If oTable.Rows.Count > 0 Then
                GlSNo = Val(oTable.Rows(0)("MSno") & "") + 1
                GlSNo1 = GlSNo
            End If
            '________________________________________
            Dim SqlCode As String = Replace(GlCode, "'", "''")
            ' The two inserts differ only in how flags are written, because SQL text is built by
            ' concatenation. When GlPackage is False a VB Boolean is concatenated and appears as
            ' True or False. When it is True the flags are written as 1 or 0. Q10ABC1 is set only
            ' when the total section 10 deduction is nonzero.
            If GlPackage = False Then
                ExecuteSQL("Insert Into Business (Code,Type,Sno,Name1,PNL,Dep1,Dep2,Net,Q10ABC1,Q10ABC2,Turnover,Books,SEC44,Net44) VALUES ( '" & SqlCode & "'," & "'1'," & "" & GlSNo & "," & "'Net Profit / Loss as Per PL Acc.'," & "" & Val(ProfBfrTaxPL) & "," & "" & Val(DepreciationDebPLCosAct) & "," & "" & Val(TotDeprAllowITAct) & "," & "" & Val(NetPLAftAdjBusOthThanSpec) & "," & "" & IIf(Val(TotDeductionUs10s) <> 0, True, False) & "," & "False," & "0,0,0,0)", dCompany)
            Else
                ExecuteSQL("Insert Into Business (Code,Type,Sno,Name1,PNL,Dep1,Dep2,Net,Q10ABC1,Q10ABC2,Turnover,Books,SEC44,Net44) VALUES ( '" & SqlCode & "'," & "'1'," & "" & GlSNo & "," & "'Net Profit / Loss as Per PL Acc.'," & "" & Val(ProfBfrTaxPL) & "," & "" & Val(DepreciationDebPLCosAct) & "," & "" & Val(TotDeprAllowITAct) & "," & "" & Val(NetPLAftAdjBusOthThanSpec & "") & "," & "" & IIf(Val(TotDeductionUs10s) <> 0, 1, 0) & "," & "0," & "0,0,0,0)", dCompany)
            End If
            ' Each section 10 amount gets its own Business1 row of type 10ABC, and only when
            ' nonzero. Amt2 is written as a quoted string rather than a bare number. The Flag1 and
            ' Flag2 values follow the same GlPackage rule as the Business insert.
            If Val(Section10A) <> 0 Then
                ExecuteSQL("Insert Into Business1 ( Code,Sno,Name1,Name2,Amt2,Type,Amt4,Flag1,Flag2) VALUES ( '" & SqlCode & "'," & "" & GlSNo & "," & "'Section10A'," & "'Section10A'," & "'" & Val(Section10A) & "'," & "'10ABC'," & "0," & IIf(GlPackage, 0, False) & "," & IIf(GlPackage, 0, False) & ")", dCompany)
            End If
            If Val(Section10AA) <> 0 Then
                ExecuteSQL("Insert Into Business1 ( Code,Sno,Name1,Name2,Amt2,Type,Amt4,Flag1,Flag2) VALUES ( '" & SqlCode & "'," & "" & GlSNo & "," & "'Section10AA'," & "'Section10AA'," & "'" & Val(Section10AA) & "'," & "'10ABC'," & "0," & IIf(GlPackage, 0, False) & "," & IIf(GlPackage, 0, False) & ")", dCompany)
            End If
            If Val(Section10B) <> 0 Then
                ExecuteSQL("Insert Into Business1 ( Code,Sno,Name1,Name2,Amt2,Type,Amt4,Flag1,Flag2) VALUES ( '" & SqlCode & "'," & "" & GlSNo & "," & "'Section10B'," & "'Section10B'," & "'" & Val(Section10B) & "'," & "'10ABC'," & "0," & IIf(GlPackage, 0, False) & "," & IIf(GlPackage, 0, False) & ")", dCompany)
            End If
            If Val(Section10BA) <> 0 Then
                ExecuteSQL("Insert Into Business1 ( Code,Sno,Name1,Name2,Amt2,Type,Amt4,Flag1,Flag2) VALUES ( '" & SqlCode & "'," & "" & GlSNo & "," & "'Section10BA'," & "'Section10BA'," & "'" & Val(Section10BA) & "'," & "'10ABC'," & "0," & IIf(GlPackage, 0, False) & "," & IIf(GlPackage, 0, False) & ")", dCompany)
            End If

            ' Each remaining adjustment is stored in Business1 under its own short Type code:
            ' less, 544, 564, 23a and 23l. Name1 and Name2 label the row. A value of zero, or one
            ' that Val reads as zero, writes no row, so readers of these tables must treat a
            ' missing row as a zero amount.
            If Val(IncRecCredPLOthHeads) <> 0 Then
                ExecuteSQL("Insert Into Business1(Code,Sno,Name1,Amt1,Amt4,Type,Flag1,Flag2) VALUES ('" & SqlCode & "'," & "" & GlSNo & "," & "'Other'," & "" & Val(IncRecCredPLOthHeads) & "," & "0,'less'," & IIf(GlPackage, 0, False) & "," & IIf(GlPackage, 0, False) & ")", dCompany)
            End If
            If Val(OthExempInc) <> 0 Then
                ExecuteSQL("Insert Into Business1(Code,Sno,Name1,Amt1,Amt4,Type,Flag1,Flag2) VALUES ('" & SqlCode & "'," & "" & GlSNo & "," & "'Exempt'," & "" & Val(OthExempInc) & "," & "0,'544'," & IIf(GlPackage, 0, False) & "," & IIf(GlPackage, 0, False) & ")", dCompany)
            End If
            If Val(DeemIncUs3380HHD80IA) <> 0 Then
                ExecuteSQL("Insert Into Business1(Code,Sno,Name1,Name2,Amt1,Amt4,Type,Flag1,Flag2) VALUES ('" & SqlCode & "'," & "" & GlSNo & "," & "'33','Deemed Income'," & "" & Val(DeemIncUs3380HHD80IA) & "," & "0,'564'," & IIf(GlPackage, 0, False) & "," & IIf(GlPackage, 0, False) & ")", dCompany)
            End If
            If Val(OthItemDisallowUs28To44DA) <> 0 Then
                ExecuteSQL("Insert Into Business1(Code,Sno,Name1,Name2,Amt1,Amt4,Type,Flag1,Flag2) VALUES ('" & SqlCode & "'," & "" & GlSNo & "," & "'28','Disallowable'," & "" & Val(OthItemDisallowUs28To44DA) & "," & "0,'23a'," & IIf(GlPackage, 0, False) & "," & IIf(GlPackage, 0, False) & ")", dCompany)
            End If
            ' This amount goes to Misc_Items with type BusOth instead of Business1. It is still
            ' linked to the same serial number through Sno.
            If Val(AnyOthIncNotInclInExpDisallowPL) <> 0 Then
                ExecuteSQL("Insert Into Misc_Items(Code,Type,Amt1,Sno) VALUES ('" & SqlCode & "','BusOth'," & "" & Val(AnyOthIncNotInclInExpDisallowPL) & "," & "" & GlSNo & ")", dCompany)
            End If
            If Val(AnyOthAmtAllDeduct) <> 0 Then
                ExecuteSQL("Insert Into Business1(Code,Sno,Name1,Name2,Amt1,Amt4,Type,Flag1,Flag2) VALUES ('" & SqlCode & "'," & "" & GlSNo & "," & "'28','Deduction'," & "" & Val(AnyOthAmtAllDeduct) & "," & "0,'23l'," & IIf(GlPackage, 0, False) & "," & IIf(GlPackage, 0, False) & ")", dCompany)
            End If
        End If
        '________________________________________
    End Sub
End Class
