Option Strict Off
Option Explicit On

Imports System.IO
Imports ADODB

' Form routines that the passes call and this part lacks, taken over from the ITR-2 generator
' 031_ZALVERIX2 (FillExDet: 031 frmZALVERIX2.frm.vb; ScheduleFSI_2014_Details: 031 frmZALVERIX2.ScheduleFSI_2014_Bank.vb)
' with this program's connection Connection2 in place of 031's con.
Partial Public Class frmZALVERIX3

    ''' <summary>
    ''' Writes one ExemptionOrDednUs54Dtls element per distinct txt1 for the current Glcode, with
    ''' the summed txt2 as its amount. Nothing is written when no rows match. The caller owns SW and
    ''' closes it.
    ''' </summary>
    Private Sub FillExDet(ByVal TempNO As Double, ByVal SW As StreamWriter)
        Dim mRs As New ADODB.Recordset
        ' Single quotes in Glcode are doubled to keep the literal closed. A TempNO of 3 gives type
        ' 'EX_3'. val() turns the text column into a number before summing.
        mRs.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "' group by txt1", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' A static cursor gives a real RecordCount, so MoveFirst is skipped when no rows match.
        If mRs.RecordCount > 0 Then
            mRs.MoveFirst()
            Do While Not mRs.EOF
                SW.WriteLine("<ExemptionOrDednUs54Dtls>")
                ' A null txt1 gives an empty ExemptionSecCode element. The section code is
                ' upper-cased.
                SW.WriteLine("<ExemptionSecCode>" & UCase(mRs.Fields!txt1.Value.ToString & "") & "</ExemptionSecCode>")
                ' Field lookup by name ignores case, so tottxt2 reads the TOTTxt2 alias.
                SW.WriteLine("<ExemptionAmount>" & mRs.Fields!tottxt2.Value.ToString & "</ExemptionAmount>")
                SW.WriteLine("</ExemptionOrDednUs54Dtls>")
                mRs.MoveNext()
            Loop
        End If
        mRs = Nothing
    End Sub

    ''' <summary>
    ''' Appends one ScheduleFsiAy2014 element per foreign-income row saved for the current client.
    ''' Columns feed the heads as: year to salary, nat_payment to house property, fig_tot2 to
    ''' capital gains, and circle to other sources.
    ''' </summary>
    Public Sub ScheduleFSI_2014_Details(ByRef das As DataSet)
        ' Append mode creates the file if it is missing. Each routine opens and closes its own
        ' stream, so sections land in the file in the order the routines are called.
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
        ' A client-side static cursor makes RecordCount return the real row count rather than -1,
        ' and the If below depends on that.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' For years from 2013 on, rows whose rate_intt is stored as '0' are skipped entirely.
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
                oSW.WriteLine("<CountryName>" & System.Security.SecurityElement.Escape(rs.Fields("name_bank").Value & "") & "</CountryName>")
                oSW.WriteLine("<CountryCode>" & rs.Fields("add_bank1").Value & "" & "</CountryCode>")
                oSW.WriteLine("<TaxIdentificationNo>" & rs.Fields("add_bank2").Value & "" & "</TaxIdentificationNo>")
                oSW.WriteLine("<IncFromSal>")
                ' Appending "" turns a Null field into "" so Val returns 0; non-numeric text also
                ' gives 0. A zero or negative amount writes four zeros and omits
                ' DTAAReliefUs90or90A for this head.
                If Val(rs.Fields("year").Value & "") > 0 Then
                    oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("year").Value & "") & "</IncFrmOutsideInd>")
                    oSW.WriteLine("<TaxPaidOutsideInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    ' TaxPayableinInd is the smaller of rate_intt and last_amt. For example,
                    ' rate_intt 1200 and last_amt 1500 give 1200; when they are equal, last_amt is
                    ' written.
                    If Val(rs.Fields("last_amt").Value & "") > Val(rs.Fields("rate_intt").Value & "") Then
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("rate_intt").Value & "") & "</TaxPayableinInd>")
                    Else
                        oSW.WriteLine("<TaxPayableinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    End If
                    oSW.WriteLine("<TaxReliefinInd>" & Val(rs.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    ' A blank state writes the literal "a" instead.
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
                If Val(rs.Fields("nat_payment").Value & "") > 0 Then
                    oSW.WriteLine("<IncFrmOutsideInd>" & Val(rs.Fields("nat_payment").Value & "") & "</IncFrmOutsideInd>")
                    ' The same country-wide rate_intt and last_amt are repeated under every head
                    ' that has positive income; they are not split between heads.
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
                oSW.WriteLine("<TotalCountryWise>")
                ' The total income comes straight from amt_recd and is not recomputed from the
                ' four heads. It is written even when every head is zero.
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
                rs.MoveNext()
            Loop
            oSW.WriteLine("</ZalverixScheduleFsiAy2014>")
        End If
        rs.Close()
        rs = Nothing
        oSW.Close()
    End Sub
End Class
