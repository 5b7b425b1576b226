' Each routine here reads one client's rows through the shared ADO connection `con`, filtered by
' the trimmed `Glcode` with single quotes doubled, and appends XML fragments to the file at
' `ClientPath & "_Dup"`. Every routine opens its own append stream and closes it before returning,
' so the order in which the caller invokes them fixes the order of fragments in the file.
' `TempRetFileSec` and `GlYear` only choose what is written when no rows match. No routine returns
' a value; the output file is the only result.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.IO

Partial Public Class frmZALVERIX1
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Writes the ScheduleDI element from the first matching efile row, or an empty element when
    ''' there is none. Every amount passes through `Val(...ToString)`, so a Null field becomes an
    ''' empty string and is written as 0 rather than raising an error.
    ''' </summary>
    Private Sub GenSchDI()
        ' `FileMode.Append` creates the file if it is missing and positions at its end. The
        ' stream's default sharing blocks other writers, so the `Close` at the end is what lets
        ' the next routine append.
        Dim FL_Stream As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim FL_Writer As New StreamWriter(FL_Stream)
        Dim Str As String = ""
        Dim RsZALVERIX_1 As Recordset
        RsZALVERIX_1 = New Recordset
        RsZALVERIX_1.CursorLocation = CursorLocationEnum.adUseClient
        Dim Flg1 As Boolean = False
        ' Only the first row is read, because the recordset is already positioned there after
        ' `Open`; any further rows with the same code and type are ignored.
        RsZALVERIX_1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHDI'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsZALVERIX_1.RecordCount > 0 Then
            FL_Writer.WriteLine("<ScheduleDI>")
            ' In this system-calculated block the values come from the odd-numbered num and txt
            ' columns, with txt21 as the total. The user block below reads the matching
            ' even-numbered columns and txt22, so the two blocks must change in step.
            FL_Writer.WriteLine("<InvstDpstPymntDtlSysCalc>")
            FL_Writer.WriteLine("<Section80C>" & Val(RsZALVERIX_1.Fields("num1").Value.ToString) & "</Section80C>")
            FL_Writer.WriteLine("<Section80CCC>" & Val(RsZALVERIX_1.Fields("num3").Value.ToString) & "</Section80CCC>")
            FL_Writer.WriteLine("<Section80CCDEmployeeOrSE>" & Val(RsZALVERIX_1.Fields("num5").Value.ToString) & "</Section80CCDEmployeeOrSE>")
            FL_Writer.WriteLine("<Section80CCD1B>" & Val(RsZALVERIX_1.Fields("num7").Value.ToString) & "</Section80CCD1B>")
            FL_Writer.WriteLine("<Section80CCDEmployer>" & Val(RsZALVERIX_1.Fields("num9").Value.ToString) & "</Section80CCDEmployer>")
            FL_Writer.WriteLine("<Section80D>" & Val(RsZALVERIX_1.Fields("num11").Value.ToString) & "</Section80D>")
            FL_Writer.WriteLine("<Section80DD>" & Val(RsZALVERIX_1.Fields("num13").Value.ToString) & "</Section80DD>")
            FL_Writer.WriteLine("<Section80DDB>" & Val(RsZALVERIX_1.Fields("num17").Value.ToString) & "</Section80DDB>")
            FL_Writer.WriteLine("<Section80E>" & Val(RsZALVERIX_1.Fields("num19").Value.ToString) & "</Section80E>")
            FL_Writer.WriteLine("<Section80EE>" & Val(RsZALVERIX_1.Fields("txt1").Value.ToString) & "</Section80EE>")
            FL_Writer.WriteLine("<Section80EEA>" & Val(RsZALVERIX_1.Fields("txt3").Value.ToString) & "</Section80EEA>")
            FL_Writer.WriteLine("<Section80EEB>" & Val(RsZALVERIX_1.Fields("txt5").Value.ToString) & "</Section80EEB>")
            FL_Writer.WriteLine("<Section80G>" & Val(RsZALVERIX_1.Fields("txt7").Value.ToString) & "</Section80G>")
            FL_Writer.WriteLine("<Section80GG>" & Val(RsZALVERIX_1.Fields("txt9").Value.ToString) & "</Section80GG>")
            FL_Writer.WriteLine("<Section80GGA>" & Val(RsZALVERIX_1.Fields("txt11").Value.ToString) & "</Section80GGA>")
            FL_Writer.WriteLine("<Section80GGC>" & Val(RsZALVERIX_1.Fields("txt13").Value.ToString) & "</Section80GGC>")
            FL_Writer.WriteLine("<EligibleAmountDedTotal>" & Val(RsZALVERIX_1.Fields("txt21").Value.ToString) & "</EligibleAmountDedTotal>")
            FL_Writer.WriteLine("</InvstDpstPymntDtlSysCalc>")
            FL_Writer.WriteLine("<InvstDpstPymntDtlUsr>")
            FL_Writer.WriteLine("<Section80C>" & Val(RsZALVERIX_1.Fields("num2").Value.ToString) & "</Section80C>")
            FL_Writer.WriteLine("<Section80CCC>" & Val(RsZALVERIX_1.Fields("num4").Value.ToString) & "</Section80CCC>")
            FL_Writer.WriteLine("<Section80CCDEmployeeOrSE>" & Val(RsZALVERIX_1.Fields("num6").Value.ToString) & "</Section80CCDEmployeeOrSE>")
            FL_Writer.WriteLine("<Section80CCD1B>" & Val(RsZALVERIX_1.Fields("num8").Value.ToString) & "</Section80CCD1B>")
            FL_Writer.WriteLine("<Section80CCDEmployer>" & Val(RsZALVERIX_1.Fields("num10").Value.ToString) & "</Section80CCDEmployer>")
            FL_Writer.WriteLine("<Section80D>" & Val(RsZALVERIX_1.Fields("num12").Value.ToString) & "</Section80D>")
            FL_Writer.WriteLine("<Section80DD>" & Val(RsZALVERIX_1.Fields("num14").Value.ToString) & "</Section80DD>")
            FL_Writer.WriteLine("<Section80DDB>" & Val(RsZALVERIX_1.Fields("num18").Value.ToString) & "</Section80DDB>")
            FL_Writer.WriteLine("<Section80E>" & Val(RsZALVERIX_1.Fields("num20").Value.ToString) & "</Section80E>")
            FL_Writer.WriteLine("<Section80EE>" & Val(RsZALVERIX_1.Fields("txt2").Value.ToString) & "</Section80EE>")
            FL_Writer.WriteLine("<Section80EEA>" & Val(RsZALVERIX_1.Fields("txt4").Value.ToString) & "</Section80EEA>")
            FL_Writer.WriteLine("<Section80EEB>" & Val(RsZALVERIX_1.Fields("txt6").Value.ToString) & "</Section80EEB>")
            FL_Writer.WriteLine("<Section80G>" & Val(RsZALVERIX_1.Fields("txt8").Value.ToString) & "</Section80G>")
            FL_Writer.WriteLine("<Section80GG>" & Val(RsZALVERIX_1.Fields("txt10").Value.ToString) & "</Section80GG>")
            FL_Writer.WriteLine("<Section80GGA>" & Val(RsZALVERIX_1.Fields("txt12").Value.ToString) & "</Section80GGA>")
            FL_Writer.WriteLine("<Section80GGC>" & Val(RsZALVERIX_1.Fields("txt14").Value.ToString) & "</Section80GGC>")
            FL_Writer.WriteLine("<DednAttrInvstExpndTotal>" & Val(RsZALVERIX_1.Fields("txt22").Value.ToString) & "</DednAttrInvstExpndTotal>")
            FL_Writer.WriteLine("</InvstDpstPymntDtlUsr>")
            FL_Writer.WriteLine("</ScheduleDI>")
        Else
            ' With no rows, the empty element carries the namespace prefix only when
            ' `TempRetFileSec` is exactly "21"; any other value writes the unprefixed form.
            If TempRetFileSec = "21" Then
                FL_Writer.WriteLine("<ZALVERIXForm:ScheduleDI></ZALVERIXForm:ScheduleDI>")
            Else
                FL_Writer.WriteLine("<ScheduleDI></ScheduleDI>")

            End If

        End If
        ' The recordset is closed before the writer. Both are closed on each path, since the If
        ' has no early exit.
        RsZALVERIX_1.Close()
        FL_Writer.Close()
    End Sub
	''' <summary>
	''' Writes the AllwncExemptUs10 block from SCHS_2018 rows that are not marked Exempt in txt4. A
	''' row qualifies when txt5 is 'MAllow' or txt1 is one of the listed section codes. Rows come
	''' out sorted by txt1, and their txt3 amounts are summed into the closing total.
	''' </summary>
	Private Sub Sal_Allow()
        Dim FL_Stream As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim FL_Writer As New StreamWriter(FL_Stream)
        Dim Str As String = ""
        Dim RsZALVERIX_1 As Recordset
        ' `totAllow` accumulates across all rows and is written once, after the loop.
        Dim totAllow As Double = 0
        RsZALVERIX_1 = New Recordset
        RsZALVERIX_1.CursorLocation = CursorLocationEnum.adUseClient
        Dim Flg1 As Boolean = False
        RsZALVERIX_1.Open("select * from efile where txt4<>'Exempt' and (txt5='MAllow' or  txt1='10(10B)' or  txt1='10(10)' or  txt1='10(10A)' or  txt1='10(10C)' or  txt1='10(10AA)' ) and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHS_2018' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsZALVERIX_1.RecordCount > 0 Then
            Str = "<ZALVERIXForm:AllwncExemptUs10>"
            FL_Writer.WriteLine(Str)
            RsZALVERIX_1.MoveFirst()
            Do While Not RsZALVERIX_1.EOF
                Str = "<ZALVERIXForm:AllwncExemptUs10Dtls>"
                FL_Writer.WriteLine(Str)
                ' txt1 is written as the nature code, except that "10(10B)" is rewritten to
                ' "10(10B)(i)". `Replace` would also alter any longer code that contains
                ' "10(10B)".
                Str = "<ZALVERIXForm:SalNatureDesc>" & Replace(RsZALVERIX_1.Fields("txt1").Value, "10(10B)", "10(10B)(i)") & "</ZALVERIXForm:SalNatureDesc>"
                FL_Writer.WriteLine(Str)
                ' The free-text description is added only for code "OTH". Such a row can reach
                ' this point only through the txt5='MAllow' part of the filter.
                If RsZALVERIX_1.Fields("txt1").Value = "OTH" Then
                    ' `SecurityElement.Escape` turns <, >, &, " and ' into entities so the
                    ' description cannot break the XML. Appending "" first turns a Null into an
                    ' empty string.
                    Str = "<ZALVERIXForm:SalOthNatOfInc>" & System.Security.SecurityElement.Escape(RsZALVERIX_1.Fields("txt4").Value & "") & "</ZALVERIXForm:SalOthNatOfInc>"
                    FL_Writer.WriteLine(Str)
                End If
                ' The raw txt3 text is written unchanged, while the total below uses `Val` of the
                ' same field. A value like "5,000" would appear as-is here but add only 5 to the
                ' total, because `Val` stops at the comma.
                Str = "<ZALVERIXForm:SalOthAmount>" & RsZALVERIX_1.Fields("txt3").Value & "</ZALVERIXForm:SalOthAmount>"
                FL_Writer.WriteLine(Str)
                Str = "</ZALVERIXForm:AllwncExemptUs10Dtls>"
                FL_Writer.WriteLine(Str)
                ' Example: rows with txt3 "5000" and "2500" give `totAllow` = 7500.
                totAllow = totAllow + Val(RsZALVERIX_1.Fields("txt3").Value & "")
                RsZALVERIX_1.MoveNext()
            Loop
            Str = "<ZALVERIXForm:TotalAllwncExemptUs10>" & totAllow & "</ZALVERIXForm:TotalAllwncExemptUs10>"
            FL_Writer.WriteLine(Str)
            Str = "</ZALVERIXForm:AllwncExemptUs10>"
            FL_Writer.WriteLine(Str)
        Else
            ' When nothing matches, a block with a zero total is written only if the first four
            ' characters of `GlYear` evaluate to 2020 or more. For example, a year starting "2021"
            ' gives 2021 and the block is written; "2019" writes nothing at all.
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                Str = "<ZALVERIXForm:AllwncExemptUs10>"
                FL_Writer.WriteLine(Str)
                Str = "<ZALVERIXForm:TotalAllwncExemptUs10>0</ZALVERIXForm:TotalAllwncExemptUs10>"
                FL_Writer.WriteLine(Str)
                Str = "</ZALVERIXForm:AllwncExemptUs10>"
                FL_Writer.WriteLine(Str)
            End If
        End If
        RsZALVERIX_1.Close()
        FL_Writer.Close()
    End Sub
	''' <summary>
	''' Writes income from other sources only when the client's first zalverix_1 row has a nonzero
	''' Fig_other. Otherwise the method returns and writes nothing.
	''' </summary>
	Private Sub fillOthers()
        ' The writer is opened before the early-exit checks, so each exit path below must close
        ' it. The append open creates the file even when nothing is written.
        Dim FL_Stream As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim FL_Writer As New StreamWriter(FL_Stream)
        Dim Str As String = ""
        Dim RsZALVERIX_1 As Recordset
        Dim intdeduc57 As Double = 0
        Dim intdeduc571 As Double = 0
        Dim intdeduc572 As Double = 0

        RsZALVERIX_1 = New Recordset
        RsZALVERIX_1.CursorLocation = CursorLocationEnum.adUseClient
        Dim Flg1 As Boolean = False
        RsZALVERIX_1.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsZALVERIX_1.RecordCount > 0 Then
            RsZALVERIX_1.MoveFirst()
            ' Only the first zalverix_1 row for the code is consulted. A Null or non-numeric
            ' Fig_other counts as 0 through `Val`.
            If Val(RsZALVERIX_1.Fields("Fig_other").Value & "") = 0 Then
                FL_Writer.Close()
                RsZALVERIX_1.Close()
                Exit Sub
            End If
        Else
            FL_Writer.Close()
            RsZALVERIX_1.Close()
            Exit Sub
        End If
        ' An ADO recordset must be closed before it can be opened again, so the same object is
        ' reused for each of the queries that follow.
        RsZALVERIX_1.Close()
        RsZALVERIX_1.Open("select * from ret_other where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' If ret_other has no row for the code, no OthersInc element is written and ret_dep1 is
        ' never queried, even though Fig_other was nonzero.
        If RsZALVERIX_1.RecordCount > 0 Then
            Str = "<ZALVERIXForm:OthersInc>"
            FL_Writer.WriteLine(Str)
            ' The four Fig_intt fields of the first ret_other row map to fixed codes SAV, IFD, TAX
            ' and OTH. Each entry is written only when its value is positive, so zero or negative
            ' amounts produce no entry.
            If Val(RsZALVERIX_1.Fields("Fig_intt1").Value & "") > 0 Then
                Str = "<ZALVERIXForm:OthersIncDtlsOthSrc>"
                FL_Writer.WriteLine(Str)
                Str = "<ZALVERIXForm:OthSrcNatureDesc>SAV</ZALVERIXForm:OthSrcNatureDesc>"
                FL_Writer.WriteLine(Str)
                Str = "<ZALVERIXForm:OthSrcOthAmount>" & Val(RsZALVERIX_1.Fields("Fig_intt1").Value & "") & "</ZALVERIXForm:OthSrcOthAmount>"
                FL_Writer.WriteLine(Str)
                Str = "</ZALVERIXForm:OthersIncDtlsOthSrc>"
                FL_Writer.WriteLine(Str)
            End If
            If Val(RsZALVERIX_1.Fields("Fig_intt2").Value & "") > 0 Then
                Str = "<ZALVERIXForm:OthersIncDtlsOthSrc>"
                FL_Writer.WriteLine(Str)
                Str = "<ZALVERIXForm:OthSrcNatureDesc>IFD</ZALVERIXForm:OthSrcNatureDesc>"
                FL_Writer.WriteLine(Str)
                Str = "<ZALVERIXForm:OthSrcOthAmount>" & Val(RsZALVERIX_1.Fields("Fig_intt2").Value & "") & "</ZALVERIXForm:OthSrcOthAmount>"
                FL_Writer.WriteLine(Str)
                Str = "</ZALVERIXForm:OthersIncDtlsOthSrc>"
                FL_Writer.WriteLine(Str)
            End If
            If Val(RsZALVERIX_1.Fields("Fig_intt3").Value & "") > 0 Then
                Str = "<ZALVERIXForm:OthersIncDtlsOthSrc>"
                FL_Writer.WriteLine(Str)
                Str = "<ZALVERIXForm:OthSrcNatureDesc>TAX</ZALVERIXForm:OthSrcNatureDesc>"
                FL_Writer.WriteLine(Str)
                Str = "<ZALVERIXForm:OthSrcOthAmount>" & Val(RsZALVERIX_1.Fields("Fig_intt3").Value & "") & "</ZALVERIXForm:OthSrcOthAmount>"
                FL_Writer.WriteLine(Str)
                Str = "</ZALVERIXForm:OthersIncDtlsOthSrc>"
                FL_Writer.WriteLine(Str)
            End If
            If Val(RsZALVERIX_1.Fields("Fig_intt4").Value & "") > 0 Then
                Str = "<ZALVERIXForm:OthersIncDtlsOthSrc>"
                FL_Writer.WriteLine(Str)
                Str = "<ZALVERIXForm:OthSrcNatureDesc>OTH</ZALVERIXForm:OthSrcNatureDesc>"
                FL_Writer.WriteLine(Str)
                ' OTH entries need a description, so a fixed text is supplied for Fig_intt4.
                Str = "<ZALVERIXForm:OthSrcOthNatOfInc>Intt. from Others</ZALVERIXForm:OthSrcOthNatOfInc>"
                FL_Writer.WriteLine(Str)
                Str = "<ZALVERIXForm:OthSrcOthAmount>" & Val(RsZALVERIX_1.Fields("Fig_intt4").Value & "") & "</ZALVERIXForm:OthSrcOthAmount>"
                FL_Writer.WriteLine(Str)
                Str = "</ZALVERIXForm:OthersIncDtlsOthSrc>"
                FL_Writer.WriteLine(Str)
            End If
            RsZALVERIX_1.Close()
            ' Each OTHS1 row with a positive Fig_1 adds one more entry. A row whose name, compared
            ' case-insensitively, is "FAMILY PENSION" gets code FAP and a scaled amount; every
            ' other row gets code OTH with its escaped name.
            RsZALVERIX_1.Open("select * from ret_dep1 where d_type = 'OTHS1' and code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RsZALVERIX_1.RecordCount > 0 Then
                RsZALVERIX_1.MoveFirst()
                Do While Not RsZALVERIX_1.EOF
                    If Val(RsZALVERIX_1.Fields("Fig_1").Value & "") > 0 Then
                        ' `UCase` is applied to the raw value with no "" appended, unlike the
                        ' other name reads here.
                        If UCase(RsZALVERIX_1.Fields("Name").Value) = "FAMILY PENSION" Then
                            Str = "<ZALVERIXForm:OthersIncDtlsOthSrc>"
                            FL_Writer.WriteLine(Str)
                            Str = "<ZALVERIXForm:OthSrcNatureDesc>FAP</ZALVERIXForm:OthSrcNatureDesc>"
                            FL_Writer.WriteLine(Str)
                            ' Example: at or above 30000, Fig_1 = 40000 writes 55000 and sets
                            ' `intdeduc571` to 15000. Below it, Fig_1 = 20000 writes 30000 (times
                            ' 3/2) and sets 10000. At exactly 30000 both formulas give 45000, so
                            ' the switch is continuous.
                            If Val(RsZALVERIX_1.Fields("Fig_1").Value & "") >= 30000 Then
                                Str = "<ZALVERIXForm:OthSrcOthAmount>" & Format(Val(RsZALVERIX_1.Fields("Fig_1").Value & "") + 15000, "###0") & "</ZALVERIXForm:OthSrcOthAmount>"
                                FL_Writer.WriteLine(Str)
                                ' `Format` with "###0" rounds to a whole number and returns text,
                                ' which is converted back to Double on assignment. The difference
                                ' taken below is therefore against the rounded figure.
                                intdeduc572 = Format(Val(RsZALVERIX_1.Fields("Fig_1").Value & "") + 15000, "###0")
                                ' `intdeduc571` is overwritten, not added to, so with several
                                ' family-pension rows only the last one's difference reaches the
                                ' output.
                                intdeduc571 = intdeduc572 - Val(RsZALVERIX_1.Fields("Fig_1").Value & "")

                            Else
                                Str = "<ZALVERIXForm:OthSrcOthAmount>" & Format(Val(RsZALVERIX_1.Fields("Fig_1").Value & "") * 3 / 2, "###0") & "</ZALVERIXForm:OthSrcOthAmount>"
                                FL_Writer.WriteLine(Str)
                                intdeduc572 = Format(Val(RsZALVERIX_1.Fields("Fig_1").Value & "") * 3 / 2, "###0")
                                intdeduc571 = intdeduc572 - Val(RsZALVERIX_1.Fields("Fig_1").Value & "")

                            End If
                            Str = "</ZALVERIXForm:OthersIncDtlsOthSrc>"
                            FL_Writer.WriteLine(Str)
                        Else
                            Str = "<ZALVERIXForm:OthersIncDtlsOthSrc>"
                            FL_Writer.WriteLine(Str)
                            Str = "<ZALVERIXForm:OthSrcNatureDesc>OTH</ZALVERIXForm:OthSrcNatureDesc>"
                            FL_Writer.WriteLine(Str)
                            Str = "<ZALVERIXForm:OthSrcOthNatOfInc>" & System.Security.SecurityElement.Escape(RsZALVERIX_1.Fields("name").Value & "") & "</ZALVERIXForm:OthSrcOthNatOfInc>"
                            FL_Writer.WriteLine(Str)
                            Str = "<ZALVERIXForm:OthSrcOthAmount>" & Val(RsZALVERIX_1.Fields("Fig_1").Value & "") & "</ZALVERIXForm:OthSrcOthAmount>"
                            FL_Writer.WriteLine(Str)
                            Str = "</ZALVERIXForm:OthersIncDtlsOthSrc>"
                            FL_Writer.WriteLine(Str)
                        End If
                    End If
                    RsZALVERIX_1.MoveNext()
                Loop
            End If
            ' OthersInc is closed first, so DeductionUs57iia is written as a sibling after it. The
            ' deduction is emitted only when a family-pension row set a positive difference.
            Str = "</ZALVERIXForm:OthersInc>"
            FL_Writer.WriteLine(Str)
            If intdeduc571 > 0 Then
                Str = "<ZALVERIXForm:DeductionUs57iia>" & intdeduc571 & "</ZALVERIXForm:DeductionUs57iia>"
                FL_Writer.WriteLine(Str)
            End If
        End If
        ' On this path the recordset still holds the ret_dep1 query when ret_other had rows, or
        ' the ret_other query when it did not. Either way it is open here, and closing it is
        ' valid.
        RsZALVERIX_1.Close()
        FL_Writer.Close()
    End Sub

    ''' <summary>
    ''' Appends `TempSTR` as one line to the same output file. It opens a fresh stream each call, so
    ''' it can be interleaved between the other routines only because each of them closes its writer
    ''' before returning.
    ''' </summary>
    Private Sub ADDSTR(ByVal TempSTR As String)
        Dim FL_Stream1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim fl_writer1 As New StreamWriter(FL_Stream1)
        Dim Str As String = ""
        ' `WriteLine` adds the line terminator, so callers pass the text without one. `Close`
        ' flushes the buffered text to the file.
        fl_writer1.WriteLine(TempSTR)
        fl_writer1.Close()
    End Sub
End Class
