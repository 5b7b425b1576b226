' Appends an indented XML fragment to the "_Dup" file beside ClientPath, built from the
' ret_taxauditnew rows for the code in Glcode, in pslno order. TempType "BAL" selects INDBS rows,
' and anything else selects INDPL rows. Each qualifying row yields an opening tag, indented by
' which descr column is filled. Figure-style rows get their value and closing tag on the same
' line. Group rows leave their tag open and park its closing tag in one of four per-level strings,
' which a later row flagged headbreak writes out, so pslno order must place each group's members
' between its header and its headbreak row.
Imports System.IO
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    Public Sub F_INDBSXML(ByVal TempType As String)
        ' Append mode makes each call add to what earlier calls wrote; closing the writer in
        ' Finally also closes this stream.
        Dim fs5 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim str1 As New StreamWriter(fs5)

        Dim xmlstrEquity As String = ""
        Dim xmlstrPref As String = ""
        Dim xmlstrTerm As String = ""
        Dim xmlstrCSS As String = ""

        Dim xmlstr As String = ""
        Dim spaceval As Double
        Dim rs As New ADODB.Recordset
        Try
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If TempType = "BAL" Then
            ' Single quotes in Glcode are doubled so the value stays inside one SQL string
            ' literal.
            rs.Open("select * from ret_taxauditnew where (d_type = 'INDBS' and code = '" + Replace(Trim(Glcode), "'", "''") + "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            rs.Open("select * from ret_taxauditnew where (d_type = 'INDPL' and code = '" + Replace(Trim(Glcode), "'", "''") + "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        End If
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While Not rs.EOF
                ' A row with a blank head still counts when headbreak is set, because it may exist
                ' only to close open groups.
                If Trim(rs.Fields("xmlhead").Value & "") <> "" Or rs.Fields("headbreak").Value & "" = True Then

                    xmlstr = ""
                    spaceval = 0
                    ' The first filled descr column sets the nesting level: descr1 gives 11
                    ' spaces, descr2 13, descr3 15 and descr4 17, and with none filled the indent
                    ' stays 0.
                    If (rs.Fields("descr1").Value & "" <> "") Then
                        spaceval = 11
                    ElseIf (rs.Fields("descr2").Value & "" <> "") Then
                        spaceval = 13
                    ElseIf (rs.Fields("descr3").Value & "" <> "") Then
                        spaceval = 15
                    ElseIf (rs.Fields("descr4").Value & "" <> "") Then
                        spaceval = 17
                    End If

                    xmlstr = Space(spaceval) & "<" & Trim(rs.Fields("xmlhead").Value & "") & ">"

                    ' fig is compared as a Boolean. A non-figure row, or any of these total or
                    ' net-block heads, becomes one complete element holding Val(figure), so a
                    ' blank figure prints 0.
                    If rs.Fields("fig").Value & "" = False Or UCase(Strings.Left(Trim(rs.Fields("xmlhead").Value & ""), 3)) = "TOT" Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = "NETBLOCK" Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = "PBT" Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = "PBIDTA" Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX" Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = "AMTAVLAPPR" Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("BalToBalSheet") Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("OthersTotal") Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("OthersAdvTotal") Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("CapWrkProg") Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("InvstPropNetBlock") Then
                        xmlstr = xmlstr & Val(rs.Fields("figure").Value & "") & "</" & Trim(rs.Fields("xmlhead").Value & "") & ">"

                    Else
                        If UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("BioAstNetBlock") Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("OthIntAstNetBlock") Or UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("GoodWlNetBlock") Then
                            xmlstr = xmlstr & Val(rs.Fields("figure").Value & "") & "</" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                        Else
                            ' Otherwise the element stays open, and its closing tag, indented to
                            ' match, waits in the string for its level; a later row at the same
                            ' level overwrites a closer not yet written.
                            If Trim(rs.Fields("descr1").Value & "") <> "" Then
                                If Trim(rs.Fields("xmlhead").Value & "") <> "" Then

                                    xmlstrEquity = "           </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                                End If
                            ElseIf Trim(rs.Fields("descr2").Value & "") <> "" Then
                                If Trim(rs.Fields("xmlhead").Value & "") <> "" Then
                                    xmlstrPref = "             </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                                End If
                            ElseIf Trim(rs.Fields("descr3").Value & "") <> "" Then
                                If Trim(rs.Fields("xmlhead").Value & "") <> "" Then
                                    xmlstrTerm = "               </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                                End If
                            ElseIf Trim(rs.Fields("descr4").Value & "") <> "" Then
                                If Trim(rs.Fields("xmlhead").Value & "") <> "" Then
                                    xmlstrCSS = "                 </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                                End If
                            End If
                        End If
                    End If
                    ' A row with a blank head yields "<>", or "<>0</>" when the value branch runs;
                    ' both are dropped, so headbreak-only rows add no stray line.
                    If Trim(xmlstr) <> "<>" And Trim(xmlstr) <> "<>0</>" Then
                        str1.WriteLine(xmlstr)
                    End If

                    ' A headbreak row writes out the pending closers of the levels above its own;
                    ' a level-1 headbreak row writes nothing here.
                    If rs.Fields("headbreak").Value & "" = True Then
                        ' At level 2 the pending level-1 closer is written. If that closer is
                        ' </Equity>, the pending level-2 closer goes out first so the inner group
                        ' ends before the outer one.
                        If spaceval = 13 Then
                            If Trim(xmlstrEquity) = "</Equity>" Then
                                str1.WriteLine(xmlstrPref)
                                xmlstrPref = ""
                            End If
                            str1.WriteLine(xmlstrEquity)
                            xmlstrEquity = ""
                        ElseIf spaceval = 15 Then
                            If xmlstrPref <> "" Then
                                str1.WriteLine(xmlstrPref)
                                xmlstrPref = ""
                            Else
                                str1.WriteLine(xmlstrEquity)
                                xmlstrEquity = ""
                            End If
                        ElseIf spaceval = 17 Then
                            If Trim(xmlstrTerm) = "</TermLoans>" Then
                                str1.WriteLine(xmlstrCSS)
                                xmlstrCSS = ""
                            End If
                            str1.WriteLine(xmlstrTerm)
                            xmlstrTerm = ""
                        End If

                        ' This head also ends the NonCurrLiabilities wrapper, written as a fixed,
                        ' unindented closing tag.
                        If Trim(rs.Fields("xmlhead").Value & "") = "TotalNonCurrLiab" Then
                            str1.WriteLine("</NonCurrLiabilities>")
                        End If
                    End If
                End If
                rs.MoveNext()
            Loop
        End If
        Finally
            ' This block runs even when the query or a field conversion throws, so the recordset
            ' is closed and the lines written so far are flushed to the file.
            If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            rs = Nothing
            str1.Close()
        End Try
    End Sub
End Class
