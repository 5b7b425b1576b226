' Writes itemised "other" entries from the ret_taxauditnew table to the JSON output for the
' current mdMain.Glcode. FillSubLed picks a row set by keyword, either querying it inline or
' handing a pslno and a JSON key to SubLed1. FillSubBadDebtINDAS reads one row set the same way
' and also writes a running total. Every routine writes through WriteJSON, so its text lands at
' the caller's current place in the stream. Each array or total ends with a comma, so the caller
' must follow it with another member.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form
#Region "Sch Def"
    ''' <summary>
    ''' Picks the row set and JSON key from Temptype. Keywords that match no branch write nothing.
    ''' Each inline branch follows one pattern: query, write a key, then an array of two-member
    ''' objects.
    ''' </summary>
    Private Sub FillSubLed(Temptype As String)
        Dim rs As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count, which the If below
        ' depends on. A server-side cursor may report -1 instead.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        If Temptype = "Trading" Then
            ' Glcode is trimmed and its single quotes are doubled so it stays inside the SQL
            ' string literal. Rows are matched on code, d_type and pslno, and ordered by pslno, so
            ' the 504 rows come before the 505 rows.
            rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDPL2' and (pslno = 504 or pslno=505)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' With no matching rows, neither the key nor the brackets are written, so the member
            ' is absent from the output rather than an empty array.
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""OtherOperatingRevenueDtls"":")
                WriteJSON("[")
                Do While rs.EOF = False
                    WriteJSON("{")
                    ' Appending "" turns a Null field into an empty string before JsonText escapes
                    ' it for use inside the quoted value.
                    WriteJSON("""OperatingRevenueName"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                    ' The amount is written unquoted as a JSON number. Val reads only the leading
                    ' numeric part, so Null or non-numeric text gives 0 and "1,200" gives 1.
                    WriteJSON("""OperatingRevenueAmt"":" & Val(rs.Fields("figure").Value & "") & "")
                    ' The cursor advances before the closing brace is chosen, so only the last
                    ' object gets "}" without a comma. For rows A, B, C the output is {A},{B},{C}.
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                ' The comma after the closing bracket assumes the caller writes another member
                ' after this array.
                WriteJSON("],")
            End If
            rs.Close()

            ' The same Recordset is reused after Close for a second, independent query. Trading
            ' can therefore emit two arrays, one of them, or neither.
            rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDPL2' and (pslno = 8031)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""OtherDirectExpenses"":")
                WriteJSON("[")
                Do While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""NatureOfDirectExpense"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                    WriteJSON("""Amount"":" & Val(rs.Fields("figure").Value & "") & "")
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("],")
            End If
            rs.Close()
        ElseIf Temptype = "PLINC" Then
            ' PLINC, BELOW1 and BELOW2 all write under the key OtherIncDtls and differ only in the
            ' pslno values they select.
            rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDPL2' and (pslno = 509 or pslno=510)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""OtherIncDtls"":")
                WriteJSON("[")
                Do While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""OthersDesc"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                    WriteJSON("""OthersAmount"":" & Val(rs.Fields("figure").Value & "") & "")
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("],")
            End If
            rs.Close()
        ElseIf Temptype = "PLEXP" Then
            rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDPL2' and (pslno = 534 or pslno=535)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""OtherExpensesDtls"":")
                WriteJSON("[")
                Do While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""ExpenseNature"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                    WriteJSON("""Amount"":" & Val(rs.Fields("figure").Value & "") & "")
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("],")
            End If
            rs.Close()
        ElseIf Temptype = "BELOW1" Then
            ' Uses the same key and field names as PLINC. If two of these branches are called
            ' while writing the same JSON object, the key will appear twice.
            rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDPL2' and (pslno = 11008 or pslno=11009)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""OtherIncDtls"":")
                WriteJSON("[")
                Do While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""OthersDesc"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                    WriteJSON("""OthersAmount"":" & Val(rs.Fields("figure").Value & "") & "")
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("],")
            End If
            rs.Close()
        ElseIf Temptype = "BELOW2" Then
            rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDPL2' and (pslno = 11018 or pslno=11019)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""OtherIncDtls"":")
                WriteJSON("[")
                Do While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""OthersDesc"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                    WriteJSON("""OthersAmount"":" & Val(rs.Fields("figure").Value & "") & "")
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("],")
            End If
            rs.Close()
        ElseIf Temptype = "RESER" Then
            ' From here on, the inline branches select a single pslno with d_type NEWINDBAL1
            ' instead of a pair with NEWINDPL2.
            rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDBAL1' and (pslno = 5012)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""OtherResrvDtls"":")
                WriteJSON("[")
                Do While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""OthersDesc"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                    WriteJSON("""OthersAmount"":" & Val(rs.Fields("figure").Value & "") & "")
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("],")
            End If
            rs.Close()
        ElseIf Temptype = "PROVI" Then
            ' The key OthersProvisions is also used by INV5108 through SubLed1, which draws on
            ' pslno 5108 instead of 5055.
            rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDBAL1' and (pslno = 5055)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""OthersProvisions"":")
                WriteJSON("[")
                Do While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""OthersDesc"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                    WriteJSON("""OthersAmount"":" & Val(rs.Fields("figure").Value & "") & "")
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("],")
            End If
            rs.Close()
        ElseIf Temptype = "ADV" Then
            rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDBAL1' and (pslno = 5062)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""OthersNonCurrLiab"":")
                WriteJSON("[")
                Do While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""OthersDesc"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                    WriteJSON("""OthersAmount"":" & Val(rs.Fields("figure").Value & "") & "")
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("],")
            End If
            rs.Close()
        ElseIf Temptype = "BORR" Then
            rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDBAL1' and (pslno = 5077)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""BrwngOtherLoans"":")
                WriteJSON("[")
                Do While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""OthersDesc"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                    WriteJSON("""OthersAmount"":" & Val(rs.Fields("figure").Value & "") & "")
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("],")
            End If
            rs.Close()
        ElseIf Temptype = "TPAY" Then
            rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDBAL1' and (pslno = 5090)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                WriteJSON("""OthPayables"":")
                WriteJSON("[")
                Do While rs.EOF = False
                    WriteJSON("{")
                    WriteJSON("""OthersDesc"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                    WriteJSON("""OthersAmount"":" & Val(rs.Fields("figure").Value & "") & "")
                    rs.MoveNext()
                    If rs.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                WriteJSON("],")
            End If
            rs.Close()
        ElseIf Temptype = "INV1" Then
            ' The INV keywords delegate to SubLed1, which runs the same NEWINDBAL1 query for the
            ' given pslno under the given key.
            SubLed1(5153, "OtherInvestment")
        ElseIf Temptype = "INV5165" Then
            SubLed1(5165, "OtherLoans")
        ElseIf Temptype = "INV5181" Then
            SubLed1(5181, "OtherNonCurrAsst")
        ElseIf Temptype = "INV5220" Then
            SubLed1(5220, "OtherCashDtls")
        ElseIf Temptype = "INV5228" Then
            ' Uses the key OtherLoans, the same as INV5165, with a different pslno.
            SubLed1(5228, "OtherLoans")
        ElseIf Temptype = "INV5241" Then
            SubLed1(5241, "OthersCurrentAssts")
        ElseIf Temptype = "INV5099" Then
            SubLed1(5099, "OtherAdvance")
        ElseIf Temptype = "INV5102" Then
            SubLed1(5102, "Others")
        ElseIf Temptype = "INV5108" Then
            SubLed1(5108, "OthersProvisions")
        End If
    End Sub
    ''' <summary>
    ''' Writes the rows for pslno 537, 538 and 539 as PAN and Amount pairs, followed by the sum of
    ''' their amounts.
    ''' </summary>
    Private Sub FillSubBadDebtINDAS()
        Dim rs As New ADODB.Recordset
        ' TempAMT accumulates the same Val(figure) values that are written as Amount, so the total
        ' always matches the listed figures.
        Dim TempAMT As Double
        rs.CursorLocation = CursorLocationEnum.adUseClient
        TempAMT = 0
        ' Same quoting and client-cursor approach as FillSubLed, with three pslno values in one
        ' query.
        rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDPL2' and (pslno = 537 or pslno=538 or pslno=539)  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            WriteJSON("""BadDebtAmtDtls"":")
            WriteJSON("[")
            Do While rs.EOF = False
                WriteJSON("{")
                ' The descr4 text is written into the PAN member between literal quotes, with Null
                ' turned into an empty string by the appended "".
                WriteJSON("""PAN"":""" & rs.Fields("descr4").Value & "" & Chr(34) & "," & "")
                WriteJSON("""Amount"":" & Val(rs.Fields("figure").Value & "") & "")
                ' Example: figures 1500 and 250.5 give TempAMT = 1750.5.
                TempAMT = TempAMT + Val(rs.Fields("figure").Value & "")

                rs.MoveNext()
                If rs.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            ' The array is closed with a trailing comma because the total member always follows.
            WriteJSON("],")
        End If
        rs.Close()
        ' Written outside the row check, so BadDebtAmtDtlsTotal appears even with no rows,
        ' carrying the value 0.
        WriteJSON("""BadDebtAmtDtlsTotal""" & ":" & TempAMT & ",")
    End Sub
    ''' <summary>
    ''' TempAMT1 is the pslno to select and tempSTR is the JSON key for the array. Total1 sums the
    ''' listed amounts for the optional OthersTotal member.
    ''' </summary>
    Private Sub SubLed1(TempAMT1 As Double, tempSTR As String)
        Dim rs As New ADODB.Recordset
        Dim Total1 As Double
        Total1 = 0
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' The Double pslno is concatenated directly into the SQL text. Whole values such as 5153
        ' render as plain digits.
        rs.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'NEWINDBAL1' and (pslno = " & TempAMT1 & ")  order by pslno", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' The key comes from the caller's string, wrapped in quotes. It is written only when
            ' rows exist.
            WriteJSON("""" & tempSTR & """:")
            WriteJSON("[")
            Do While rs.EOF = False
                WriteJSON("{")
                ' Same object layout as the inline branches of FillSubLed: an escaped description
                ' and a numeric amount.
                WriteJSON("""OthersDesc"":""" & JsonText(rs.Fields("descr4").Value & "") & Chr(34) & "," & "")
                WriteJSON("""OthersAmount"":" & Val(rs.Fields("figure").Value & "") & "")
                ' Total1 adds the same Val result that was just written. For example, amounts 100
                ' and 40 give 140.
                Total1 = Total1 + Val(rs.Fields("figure").Value & "")

                ' Moving first and then checking EOF places the comma only between objects.
                rs.MoveNext()
                If rs.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rs.Close()
        ' Releases the Recordset reference once the query has been closed.
        rs = Nothing
        ' An OthersTotal member may follow the array only for pslno 5102 or 5108. It carries the
        ' summed Total1 and a trailing comma like the other members.
        If TempAMT1 = 5102 Or TempAMT1 = 5108 And Total1 > 0 Then WriteJSON("""OthersTotal""" & ":" & Total1 & ",")

    End Sub
#End Region
End Class
