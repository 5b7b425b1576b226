' Appends XML fragments for a foreign-income schedule and for bank account details to the file at
' ClientPath & "_Dup", reading rows through ADODB recordsets. Each writer method opens that file
' in append mode, so its output lands after whatever earlier calls wrote, and the order in which
' callers invoke them fixes the order of fragments. Every query is built by CodeCommand, which
' binds the trimmed Glcode to the single "?" placeholder over the shared connection con. Text
' columns are escaped with SecurityElement.Escape, while amount columns pass through Val, so blank
' or non-numeric values become 0.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class frmZALVERIX2
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Writes one ScheduleFsiAy2014 block per matching ret_taxes row. Each block has four income
    ''' heads and a country total, all filled from columns of that same row.
    ''' </summary>
    Public Sub ScheduleFSI_2014_Details(ByRef das As DataSet)
        ' Append mode creates the file if it is missing and writes at its end. Closing oSW at the
        ' end also closes this stream.
        Dim gfile As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim oSW As New System.IO.StreamWriter(gfile)
        Dim rs As Recordset
        Dim Typ As String
        Typ = ""
        Dim SLNo As Double = 1
        Dim TaxAsses As Double
        rs = New Recordset
        TaxAsses = 0
        Dim TaxPaid As Double = 0
        ' A client-side static cursor gives a real RecordCount, which the check below relies on. A
        ' server-side cursor can report -1.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Only the first four characters of GlYear are read as a number. For example, "2013-14"
        ' gives 2013, so the query that skips rows whose rate_intt is '0' is used. Earlier years
        ' take every REB90 row for the code.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then 'changed for A.Y.2014-15
            rs.Open(CodeCommand("select * from ret_taxes where rate_intt <> '0' and code = ? and d_type = '" & "REB90" & "'"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Else
            rs.Open(CodeCommand("select * from ret_taxes where code = ? and d_type = '" & "REB90" & "'"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        End If
        ' With no rows, not even the ZalverixScheduleFsiAy2014 wrapper is written.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            oSW.WriteLine("<ZalverixScheduleFsiAy2014>")

            Do While rs.EOF = False
                oSW.WriteLine("<ScheduleFsiAy2014>")
                ' Appending "" turns a Null field into an empty string before escaping, so a
                ' missing value yields an empty element rather than an error. name_bank, add_bank1
                ' and add_bank2 feed the country name, country code and tax id.
                oSW.WriteLine("<CountryName>" & System.Security.SecurityElement.Escape(rs.Fields("name_bank").Value & "") & "</CountryName>")
                oSW.WriteLine("<CountryCode>" & System.Security.SecurityElement.Escape(rs.Fields("add_bank1").Value & "") & "</CountryCode>")
                oSW.WriteLine("<TaxIdentificationNo>" & System.Security.SecurityElement.Escape(rs.Fields("add_bank2").Value & "") & "</TaxIdentificationNo>")
                oSW.WriteLine("<IncFromSal>")
                ' The salary head is filled only when the year column is positive. Otherwise its
                ' four amounts are written as 0 and no DTAAReliefUs90or90A element appears.
                If Val(rs.Fields("year").Value & "") > 0 Then
                    oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("year").Value & "") & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    ' TaxPayableinInd is the smaller of last_amt and rate_intt. With rate_intt 500
                    ' and last_amt 800 it is 500; with last_amt 300 it is 300. When the two are
                    ' equal, last_amt is written, which is the same number.
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    ' Relief is always last_amt, even when the payable figure above was capped at
                    ' rate_intt.
                    oSW.WriteLine("<TaxReliefinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    ' A non-empty state value is written as stored. An empty one falls back to the
                    ' literal a.
                    If (rs.Fields("state").Value & "") <> "" Then
                        oSW.WriteLine("<DTAAReliefUs90or90A>" & rs.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        oSW.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    oSW.WriteLine("<IncFrmOutsideInd>" & "0" & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & "0" & "</TaxPaidOutsideInd>")
                    oSW.WriteLine("<TaxPayableinInd>" & "0" & "</TaxPayableinInd>")
                    oSW.WriteLine("<TaxReliefinInd>" & "0" & "</TaxReliefinInd>")
                End If
                oSW.WriteLine("</IncFromSal>")
                oSW.WriteLine("<IncFromHP>")
                ' The house-property head repeats the salary pattern, keyed on nat_payment.
                ' rate_intt and last_amt are per row, so every positive head on a row repeats the
                ' same tax paid and relief.
                If Val(rs.Fields("nat_payment").Value & "") > 0 Then
                    oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("nat_payment").Value & "") & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    oSW.WriteLine("<TaxReliefinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If (rs.Fields("state").Value & "") <> "" Then
                        oSW.WriteLine("<DTAAReliefUs90or90A>" & rs.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        oSW.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    oSW.WriteLine("<IncFrmOutsideInd>" & "0" & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & "0" & "</TaxPaidOutsideInd>")
                    oSW.WriteLine("<TaxPayableinInd>" & "0" & "</TaxPayableinInd>")
                    oSW.WriteLine("<TaxReliefinInd>" & "0" & "</TaxReliefinInd>")
                End If
                oSW.WriteLine("</IncFromHP>")
                oSW.WriteLine("<IncCapGain>")
                ' The capital-gains head follows the same rule, using fig_tot2 as its income
                ' amount.
                If Val(rs.Fields("fig_tot2").Value & "") > 0 Then
                    oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("fig_tot2").Value & "") & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    oSW.WriteLine("<TaxReliefinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If (rs.Fields("state").Value & "") <> "" Then
                        oSW.WriteLine("<DTAAReliefUs90or90A>" & rs.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        oSW.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    oSW.WriteLine("<IncFrmOutsideInd>" & "0" & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & "0" & "</TaxPaidOutsideInd>")
                    oSW.WriteLine("<TaxPayableinInd>" & "0" & "</TaxPayableinInd>")
                    oSW.WriteLine("<TaxReliefinInd>" & "0" & "</TaxReliefinInd>")
                End If
                oSW.WriteLine("</IncCapGain>")
                oSW.WriteLine("<IncOthSrc>")
                ' The other-sources head follows the same rule, using circle as its income amount.
                If Val(rs.Fields("circle").Value & "") > 0 Then
                    oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("circle").Value & "") & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    oSW.WriteLine("<TaxReliefinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If (rs.Fields("state").Value & "") <> "" Then
                        oSW.WriteLine("<DTAAReliefUs90or90A>" & rs.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        oSW.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    oSW.WriteLine("<IncFrmOutsideInd>" & "0" & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & "0" & "</TaxPaidOutsideInd>")
                    oSW.WriteLine("<TaxPayableinInd>" & "0" & "</TaxPayableinInd>")
                    oSW.WriteLine("<TaxReliefinInd>" & "0" & "</TaxReliefinInd>")
                End If
                oSW.WriteLine("</IncOthSrc>")
                ' The total is always written, even when every head is zero. It takes income from
                ' amt_recd, applies the same min rule for payable, and has no DTAA element.
                oSW.WriteLine("<TotalCountryWise>")
                oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("amt_recd").Value & "") & "</IncFrmOutsideInd>")
                oSW.WriteLine("<TaxPaidOutsideInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                    oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                Else
                    oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                End If
                oSW.WriteLine("<TaxReliefinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                oSW.WriteLine("</TotalCountryWise>")
                oSW.WriteLine("</ScheduleFsiAy2014>")
                ' Without this step EOF never becomes true and the loop keeps writing the same
                ' row.
                rs.MoveNext()
            Loop
            oSW.WriteLine("</ZalverixScheduleFsiAy2014>")
        End If
        ' This runs whether or not rows were found, because the recordset was opened in both
        ' branches above.
        rs.Close()
        rs = Nothing
        oSW.Close()
    End Sub

    ''' <summary>
    ''' Writes a BankAccountDtls block from NEWBA rows in ret_Dep1, in two passes. Rows with descr
    ''' YES become PriBankDetails and rows with descr NO become AddtnlBankDetails. HeadVals makes
    ''' the opening tag appear once, before the first row of either pass. Typ1 counts rows across
    ''' both passes; for example, one YES row and two NO rows give three detail entries and
    ''' BankAccounts 3.
    ''' </summary>
    Private Sub GenBank_2015()
        Dim gfile As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim oSW As New System.IO.StreamWriter(gfile)
        Dim rs As Recordset
        Dim Typ As String
        Dim HeadVals As Boolean = False
        Dim Typ1 As Integer = 0
        Typ = ""
        rs = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open(CodeCommand("select * from ret_Dep1 where code = ? and d_type = '" & "NEWBA" & "' and descr = '" & "YES" & "'"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF = False
                ' This check works together with the one in the second loop. If the first query
                ' returns nothing, the first NO row writes the opening tag instead.
                If HeadVals = False Then
                    Typ = "<" & "BankAccountDtls" & ">"
                    oSW.WriteLine(Typ)
                End If
                HeadVals = True
                Typ = "<" & "PriBankDetails" & ">"
                oSW.WriteLine(Typ)
                Typ = "<" & "IFSCCode" & ">" & System.Security.SecurityElement.Escape(rs.Fields("Fig_1").Value & "") & "</" & "IFSCCode" & ">"
                oSW.WriteLine(Typ)
                Typ = "<" & "BankName" & ">" & System.Security.SecurityElement.Escape(rs.Fields("Fig_2").Value & "") & "</" & "BankName" & ">"
                oSW.WriteLine(Typ)
                Typ = "<" & "BankAccountNo" & ">" & System.Security.SecurityElement.Escape(rs.Fields("Fig_3").Value & "") & "</" & "BankAccountNo" & ">"
                oSW.WriteLine(Typ)
                ' Only the exact text Savings maps to SAV. Any other value, including empty or
                ' different capitalisation, is written as CUR.
                Typ = "<" & "BankAccountType" & ">" & IIf(rs.Fields("Fig_4").Value & "" = "Savings", "SAV", "CUR") & "</" & "BankAccountType" & ">"
                oSW.WriteLine(Typ)
                Typ = "</" & "PriBankDetails" & ">"
                oSW.WriteLine(Typ)
                Typ1 = Typ1 + 1
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        ' The same Recordset object is reopened after Close and keeps the client cursor location
        ' set earlier, so RecordCount stays usable.
        rs.Open(CodeCommand("select * from ret_Dep1 where code = ? and d_type = '" & "NEWBA" & "' and descr = '" & "NO" & "'"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF = False
                If HeadVals = False Then
                    Typ = "<" & "BankAccountDtls" & ">"

                    oSW.WriteLine(Typ)
                End If
                HeadVals = True
                Typ = "<" & "AddtnlBankDetails" & ">"
                oSW.WriteLine(Typ)
                Typ = "<" & "IFSCCode" & ">" & System.Security.SecurityElement.Escape(rs.Fields("Fig_1").Value & "") & "</" & "IFSCCode" & ">"
                oSW.WriteLine(Typ)
                Typ = "<" & "BankName" & ">" & System.Security.SecurityElement.Escape(rs.Fields("Fig_2").Value & "") & "</" & "BankName" & ">"
                oSW.WriteLine(Typ)
                Typ = "<" & "BankAccountNo" & ">" & System.Security.SecurityElement.Escape(rs.Fields("Fig_3").Value & "") & "</" & "BankAccountNo" & ">"
                oSW.WriteLine(Typ)
                Typ = "<" & "BankAccountType" & ">" & IIf(rs.Fields("Fig_4").Value & "" = "Savings", "SAV", "CUR") & "</" & "BankAccountType" & ">"
                oSW.WriteLine(Typ)
                Typ = "</" & "AddtnlBankDetails" & ">"
                oSW.WriteLine(Typ)
                Typ1 = Typ1 + 1
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        ' When neither query returned rows, nothing at all is written for bank details. Otherwise
        ' the BankAccounts count follows the detail entries and closes the block.
        If HeadVals = True Then
            Typ = "<" & "BankAccounts" & ">" & Typ1 & "</" & "BankAccounts" & ">"
            oSW.WriteLine(Typ)
            Typ = "</" & "BankAccountDtls" & ">"
            oSW.WriteLine(Typ)
        End If
        oSW.Close()
    End Sub

    ''' <summary>
    ''' Builds a Command on con carrying the given SQL and one adVarChar input parameter of up to
    ''' 255 characters holding Glcode with surrounding spaces trimmed. The parameter binds by
    ''' position, so the SQL passed in should contain exactly one "?" placeholder. The d_type and
    ''' descr filters are joined into the SQL text by the callers rather than bound as parameters.
    ''' </summary>
    Private Function CodeCommand(ByVal sql As String) As Command
        Dim cmd As New Command
        cmd.ActiveConnection = con
        cmd.CommandText = sql
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        Return cmd
    End Function
End Class
