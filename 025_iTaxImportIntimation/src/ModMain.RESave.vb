' Rebuilds the per-year MDA_STAT1 summary rows in misc_items from assessee, assessee1 and each
' code's MDA_STAT, FILING and DIGIT rows. It also keeps those source rows consistent enough for
' the rebuild to succeed. FillMDA_STAT rewrites a code's MDA_STAT row and then calls RESave for
' that code. RESave, for each assessment year, deletes and reinserts MDA_STAT1 inside one
' transaction; when a scalar subquery finds several distinct rows, it calls RepairData for that
' year and retries once. Statements are built as text, caller-supplied and table-read text goes
' through EscapeSqlText, and GlPackage picks between two SQL dialects.
Imports System.Math
Partial Module ModMain


    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, so it's becomes
    ''' it''s. Appending "" first turns Nothing into an empty string.
    ''' </summary>
    Private Function EscapeSqlText(ByVal Value As Object) As String
        Return CStr(Value & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Rewrites the code's MDA_STAT data only when an existing row lacks the acknowledgement
    ''' (name1, checked only if tempACK is given) or the receipt date (name4, checked only if
    ''' TempRDate is given). If both inputs are empty, or no such incomplete row exists, nothing
    ''' changes, so a code with no MDA_STAT row at all gets none. A rewrite replaces all of the
    ''' code's MDA_STAT rows with one new row and then rebuilds that code's MDA_STAT1 summary.
    ''' </summary>
    Private Sub FillMDA_STAT(ByVal TempCode As String, ByVal tempACK As String, ByVal TempDate As String, ByVal TempRDate As String, ByVal TempZALVERIX As String, Optional ByVal TempRCTNo As String = "")
        Dim vTable As New JALRIVIATable
        If tempACK <> "" Then
            vTable.OpenTable("select * from misc_items where code = '" & EscapeSqlText(TempCode) & "' and type = 'MDA_STAT' and (name1 = '' or name1 is null)", dCompany)
            ' One incomplete field is enough to rewrite the whole row, so the GoTo skips the
            ' receipt-date check.
            If vTable.Rows.Count > 0 Then GoTo SaveStatus
        End If
        If TempRDate <> "" Then
            vTable.OpenTable("select * from misc_items where code = '" & EscapeSqlText(TempCode) & "' and type = 'MDA_STAT' and (name4 = '' or name4 is null)", dCompany)
            If vTable.Rows.Count > 0 Then GoTo SaveStatus
        End If
        Exit Sub

SaveStatus:
        ' The company number and name come from the first assessee1 row for the code and fill amt1
        ' and na2 of the new row.
        vTable.OpenTable("select * from assessee1 where code = '" & EscapeSqlText(TempCode) & "'", dCompany)
        Dim vComp As Double = vTable.Value(0, "company")
        Dim vCompName As String = vTable.Value(0, "Comp_name")

        If GlPackage Then
            ' Every MDA_STAT row for the code is removed before the insert, so the code ends with
            ' a single row, which RESave's ZALVERIX subquery needs because it may return only one
            ' row. The branches differ only in dialect: the non-package form uses "delete *".
            ExecuteSQL1("delete from misc_items where code = '" + EscapeSqlText(TempCode) + "' and type = 'MDA_STAT'", dCompany)
        Else
            ExecuteSQL1("delete * from misc_items where code = '" + EscapeSqlText(TempCode) + "' and type = 'MDA_STAT'", dCompany)

        End If

        ' name1 holds the acknowledgement, name2 the date, name3 the receipt number, name4 the
        ' receipt date, add1 the ZALVERIX, na2 the company name, and linking the current time.
        Dim strSql As String = "insert into misc_items (code,type,amt1,name1,name2,name3,name4,add1,add2,na2,linking,na3) " & _
                "values ('" & EscapeSqlText(TempCode) & "','MDA_STAT'," & vComp & ",'" & EscapeSqlText(tempACK) & "','" & EscapeSqlText(TempDate) & "','" & EscapeSqlText(TempRCTNo) & "','" & EscapeSqlText(TempRDate) & "','" & EscapeSqlText(TempZALVERIX) & "','','" & EscapeSqlText(vCompName) & "','','" & Now & "')"

        ' By the value list, add2 and linking are written empty and na3 receives the current time
        ' as text in the machine's date format. RESave's ZALVERIX (add1,add2,na3,na2) therefore
        ' reads as the ZALVERIX, an empty field, the timestamp and the company name. amt1 is
        ' written unquoted as a number.
        ExecuteSQL1(strSql, dCompany)

        ' Only this code's MDA_STAT1 rows are rebuilt, so the summary reflects the new status at
        ' once.
        RESave(TempCode)

    End Sub
    ''' <summary>
    ''' Rebuilds MDA_STAT1 for the years 2011-12 through 2014-15: for one code when Code is given,
    ''' otherwise for every qualifying code. FailSave allows one repair-and-retry per year.
    ''' </summary>
    Public Sub RESave(Optional ByVal Code As String = "")
        Dim FailSave As Boolean = False
        Dim IntialYear As Double
        ' IntialYear is a Double, but its text has no decimals, so 2011 gives the label "2011-12",
        ' with Right(2012, 2) supplying "12". The same label drives the delete, the insert filter
        ' and RepairData.
        For IntialYear = 2011 To 2014
11:
            ' Only assessees whose l_ayear is empty or null are summarised. The retry jumps back
            ' above this line, so the conditions and insert text are rebuilt the same way.
            Dim DateCondn As String = "(assessee.l_ayear = '' OR assessee.l_ayear IS NULL)"
            Dim DataCondn As String = ""
            ' DataCondn narrows the insert and DeleteCode narrows the delete to the same code, so
            ' a single-code rebuild leaves other codes' MDA_STAT1 rows untouched.
            If Code <> "" Then DataCondn = " and assessee1.code = '" & EscapeSqlText(Code) & "'"
            Dim DeleteCode As String = ""
            If Code <> "" Then DeleteCode = " and code = '" & EscapeSqlText(Code) & "'"

            Dim transact As Odbc.OdbcTransaction
            Dim INSERTSQL As String
            Dim vTable As New JALRIVIATable

            ' Column mapping for MDA_STAT1: name4 holds the year label, amt2 holds ACK_Done,
            ' linking holds the ZALVERIX text, add1 holds "date,name1" from FILING, and add2 holds
            ' "name2,name4=>>name3" from DIGIT.
            INSERTSQL = "insert into misc_items (na2,utn,code,type,name1,name2,amt1,amt2,name3,name4,name5,linking,add1,add2) "

            ' Both branches select the same columns in the same order and differ only in how date1
            ' is formatted. Beyond the mapping above, na2 takes NotReq, utn the status, name1
            ' U_Group, name2 pan, amt1 the company, name3 ReType and name5 the company name.
            If Not GlPackage Then
                ' Each of the three subqueries must yield at most one row per code. DISTINCT
                ' collapses identical rows, but two rows with different values raise SQLSTATE
                ' 21000, which the Catch below handles. Rows with NotReq = 1 are skipped, while a
                ' null NotReq is kept.
                INSERTSQL = INSERTSQL + "SELECT assessee1.notreq,assessee1.status,assessee1.code,'MDA_STAT1' as EXPR1," & _
                   "assessee.U_Group,assessee.pan,assessee.company," & _
                   "assessee1.ACK_Done,assessee1.ReType, assessee1.year,assessee.comp_name, " & _
                    "(SELECT  distinct Add1 + ',' + add2 + ',' + na3 + ',' + na2 FROM misc_items WHERE " & _
                   "(code = assessee1.code) AND (type = 'MDA_STAT')) AS ZALVERIX , " & _
                   "(SELECT distinct(format(date1,'dd-MM-yyyy') + ',' + name1) " & _
                   "From misc_items WHERE (code = assessee1.code) AND (type = 'FILING')) AS ReturnFileDate, " & _
                   " (SELECT distinct name2 + ',' + name4 + '=>>' + name3 FROM misc_items WHERE (name2 is not null) and (name3 is not null) and (name4 is not null) and (code = assessee1.code) AND " & _
                   "(type = 'DIGIT')) AS ITRvDicpDate " & _
                   " " & _
                   "FROM assessee INNER JOIN " & _
                   " assessee1 ON assessee.company = assessee1.company WHERE " & DateCondn & DataCondn & " AND (assessee1.year ='" & IntialYear & "-" & Microsoft.VisualBasic.Right(IntialYear + 1, 2) & "') AND (assessee1.NotReq <> 1 or assessee1.NotReq is Null)"
            Else
                ' convert style 103 gives dd/mm/yyyy, and replacing the slashes yields the same
                ' dd-mm-yyyy text that format produces in the other branch.
                INSERTSQL = INSERTSQL + "SELECT assessee1.notreq,assessee1.status,assessee1.code,'MDA_STAT1' as EXPR1," & _
                       "assessee.U_Group,assessee.pan,assessee.company," & _
                       "assessee1.ACK_Done,assessee1.ReType, assessee1.year,assessee.comp_name, " & _
                        "(SELECT  distinct Add1 + ',' + add2 + ',' + na3 + ',' + na2 FROM misc_items WHERE " & _
                       "(code = assessee1.code) AND (type = 'MDA_STAT')) AS ZALVERIX , " & _
                       "(SELECT distinct(replace(convert(varchar,date1,103),'/','-') + ',' + name1) " & _
                       "From misc_items WHERE (code = assessee1.code) AND (type = 'FILING')) AS ReturnFileDate, " & _
                       " (SELECT distinct name2 + ',' + name4 + '=>>' + name3 FROM misc_items WHERE (name2 is not null) and (name3 is not null) and (name4 is not null) and (code = assessee1.code) AND " & _
                       "(type = 'DIGIT')) AS ITRvDicpDate " & _
                       " " & _
                       "FROM assessee INNER JOIN " & _
                       " assessee1 ON assessee.company = assessee1.company WHERE " & DateCondn & DataCondn & " AND (assessee1.year ='" & IntialYear & "-" & Microsoft.VisualBasic.Right(IntialYear + 1, 2) & "') AND (assessee1.NotReq <> 1 or assessee1.NotReq is Null)"

            End If

            ' The command is created inside the loop, so each year, and each retry after the GoTo,
            ' gets a fresh one.
            Dim tComm As New Odbc.OdbcCommand
            Try


                ' Delete and insert share one transaction, so a failed insert is rolled back
                ' together with the delete and the year's previous MDA_STAT1 rows stay in place.
                transact = dCompany.BeginTransaction()
                ' Allows up to 600 seconds per statement, which covers the insert-select with its
                ' three correlated subqueries per row.
                tComm.CommandTimeout = 600
                tComm.Connection = dCompany
                tComm.Transaction = transact

                If Not GlPackage Then
                    tComm.CommandText = "delete * from misc_items where type = 'MDA_STAT1' and name4 = '" & IntialYear & "-" & Microsoft.VisualBasic.Right(IntialYear + 1, 2) & "'" & DeleteCode
                Else
                    tComm.CommandText = "delete from misc_items where type = 'MDA_STAT1' and name4 = '" & IntialYear & "-" & Microsoft.VisualBasic.Right(IntialYear + 1, 2) & "'" & DeleteCode

                End If

                ' The delete must run before the insert; in the opposite order it would remove the
                ' freshly inserted rows.
                tComm.ExecuteNonQuery()
                tComm.CommandText = INSERTSQL
                tComm.ExecuteNonQuery()
                transact.Commit()
                tComm.Dispose()
            Catch ex As Exception
                ' Only a message starting with "ERROR [21000]", the SQLSTATE for a subquery
                ' returning more than one row, triggers repair. On the first such failure the work
                ' is rolled back, RepairData cleans that year's conflicting rows, and control
                ' jumps to the label 11 to rebuild the same year. A second failure, or any other
                ' error, is rolled back, and the loop moves on without raising.
                If Microsoft.VisualBasic.Mid(ex.Message, 1, Len("ERROR [21000]")) = "ERROR [21000]" Then
                    If FailSave = False Then
                        transact.Rollback()
                        RepairData(IntialYear)
                        FailSave = True
                        GoTo 11
                    End If
                End If
                transact.Rollback()
            Finally
                tComm.Dispose()
            End Try

            ' Resetting here gives the next year its own single retry.
            FailSave = False
        Next
    End Sub
    ''' <summary>
    ''' For year i, finds codes ending in that year's label (their last seven characters, such as
    ''' "2011-12") whose DIGIT, MDA_STAT or FILING rows hold more than one value in a column. For
    ''' each such code it deletes all rows of that type and sets ack_done and autosync to 0 in
    ''' assessee1. It covers every such code for the year, not only a code passed to RESave. Checks
    ''' run in this order: DIGIT name4, name3, name2, name1; MDA_STAT add2, na2, na3; FILING name1.
    ''' </summary>
    Private Sub RepairData(ByVal i As Double)
        Dim vTable As New JALRIVIATable
        Dim StrSQL As String
        Dim DelStr As String
        Dim j As Integer
        If Not GlPackage Then
            ' The non-package form counts the rows of a SELECT DISTINCT, which keeps a null as its
            ' own value, while COUNT(DISTINCT ...) in the other branch ignores nulls. A code with
            ' one value and one null therefore counts 2 here and 1 there.
            StrSQL = "select count(*) as Expr1,code from (SELECT DISTINCT name4 as [ttt],code FROM  misc_items  WHERE (type = 'DIGIT') and right(code,7)='" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') group by code order by count(*) desc"
            DelStr = "Delete *"
        Else
            ' SUBSTRING(code, LEN(code) - 6, 7) takes the last seven characters, matching
            ' right(code,7) in the other dialect.
            StrSQL = "SELECT COUNT(DISTINCT name4) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'DIGIT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"
            DelStr = "Delete"
        End If

        j = 0
        vTable.OpenTable(StrSQL, dCompany)
        If vTable.Rows.Count > 0 Then
            ' Rows are sorted by count descending, so leaving at the first count of 1 or less is
            ' enough: no later row can be higher.
            For j = 0 To vTable.Rows.Count - 1
                If Val(vTable.Rows(j).Item("expr1") & "") > 1 Then
                    ' Every row of the type goes, not just the extra ones, so on retry that code's
                    ' subquery finds no row and yields null. Resetting ack_done makes amt2 of the
                    ' rebuilt MDA_STAT1 row 0.
                    ExecuteSQL1(DelStr & " from misc_items where type = 'DIGIT' and code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                    ExecuteSQL1("update assessee1 set ack_done=0,autosync=0 where code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                Else
                    Exit For
                End If
            Next
        End If


        If Not GlPackage Then
            StrSQL = "select count(*) as Expr1,code from (SELECT DISTINCT name3 as [ttt],code FROM  misc_items  WHERE (type = 'DIGIT') and right(code,7)='" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            StrSQL = "SELECT COUNT(DISTINCT name3) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'DIGIT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"

        End If

        ' The same test on name3. A code already cleared by the name4 pass has no DIGIT rows left
        ' and is not found again.
        vTable.OpenTable(StrSQL, dCompany)
        If vTable.Rows.Count > 0 Then
            For j = 0 To vTable.Rows.Count - 1
                If Val(vTable.Rows(j).Item("expr1") & "") > 1 Then
                    ExecuteSQL1(DelStr & " from misc_items where type = 'DIGIT' and code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                    ExecuteSQL1("update assessee1 set ack_done=0,autosync=0 where code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                Else
                    Exit For
                End If
            Next
        End If

        If Not GlPackage Then
            StrSQL = "select count(*) as Expr1,code from (SELECT DISTINCT name2 as [ttt],code FROM  misc_items  WHERE (type = 'DIGIT') and right(code,7)='" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            StrSQL = "SELECT COUNT(DISTINCT name2) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'DIGIT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"

        End If

        vTable.OpenTable(StrSQL, dCompany)
        If vTable.Rows.Count > 0 Then
            For j = 0 To vTable.Rows.Count - 1
                If Val(vTable.Rows(j).Item("expr1") & "") > 1 Then
                    ExecuteSQL1(DelStr & " from misc_items where type = 'DIGIT' and code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                    ExecuteSQL1("update assessee1 set ack_done=0,autosync=0 where code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                Else
                    Exit For
                End If
            Next
        End If


        If Not GlPackage Then
            StrSQL = "select count(*) as Expr1,code from (SELECT DISTINCT name1 as [ttt],code FROM  misc_items  WHERE (type = 'DIGIT') and right(code,7)='" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            StrSQL = "SELECT COUNT(DISTINCT name1) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'DIGIT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"

        End If

        vTable.OpenTable(StrSQL, dCompany)
        If vTable.Rows.Count > 0 Then
            For j = 0 To vTable.Rows.Count - 1
                If Val(vTable.Rows(j).Item("expr1") & "") > 1 Then
                    ExecuteSQL1(DelStr & " from misc_items where type = 'DIGIT' and code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                    ExecuteSQL1("update assessee1 set ack_done=0,autosync=0 where code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                Else
                    Exit For
                End If
            Next
        End If

        ' MDA_STAT is tested on add2, na2 and na3, three of the four fields joined into ZALVERIX.
        If Not GlPackage Then
            StrSQL = "select count(*) as Expr1,code from (SELECT DISTINCT add2 as [ttt],code FROM  misc_items  WHERE (type = 'MDA_STAT') and right(code,7)='" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            StrSQL = "SELECT COUNT(DISTINCT add2) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'MDA_STAT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"

        End If
        vTable.OpenTable(StrSQL, dCompany)
        If vTable.Rows.Count > 0 Then
            For j = 0 To vTable.Rows.Count - 1
                If Val(vTable.Rows(j).Item("expr1") & "") > 1 Then
                    ExecuteSQL1(DelStr & " from misc_items where type = 'MDA_STAT' and code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                    ExecuteSQL1("update assessee1 set ack_done=0,autosync=0 where code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                Else
                    Exit For
                End If
            Next
        End If

        If Not GlPackage Then
            StrSQL = "select count(*) as Expr1,code from (SELECT DISTINCT na2 as [ttt],code FROM  misc_items  WHERE (type = 'MDA_STAT') and right(code,7)='" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            StrSQL = "SELECT COUNT(DISTINCT na2) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'MDA_STAT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"

        End If
        vTable.OpenTable(StrSQL, dCompany)
        If vTable.Rows.Count > 0 Then
            For j = 0 To vTable.Rows.Count - 1
                If Val(vTable.Rows(j).Item("expr1") & "") > 1 Then
                    ExecuteSQL1(DelStr & " from misc_items where type = 'MDA_STAT' and code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                    ExecuteSQL1("update assessee1 set ack_done=0,autosync=0 where code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                Else
                    Exit For
                End If
            Next
        End If


        If Not GlPackage Then
            StrSQL = "select count(*) as Expr1,code from (SELECT DISTINCT na3 as [ttt],code FROM  misc_items  WHERE (type = 'MDA_STAT') and right(code,7)='" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            StrSQL = "SELECT COUNT(DISTINCT na3) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'MDA_STAT') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"

        End If
        vTable.OpenTable(StrSQL, dCompany)
        If vTable.Rows.Count > 0 Then
            For j = 0 To vTable.Rows.Count - 1
                If Val(vTable.Rows(j).Item("expr1") & "") > 1 Then
                    ExecuteSQL1(DelStr & " from misc_items where type = 'MDA_STAT' and code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                    ExecuteSQL1("update assessee1 set ack_done=0,autosync=0 where code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                Else
                    Exit For
                End If
            Next
        End If


        ' FILING is tested only on name1, one of the two values joined into ReturnFileDate.
        If Not GlPackage Then
            StrSQL = "select count(*) as Expr1,code from (SELECT DISTINCT name1 as [ttt],code FROM  misc_items  WHERE (type = 'FILING') and right(code,7)='" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') group by code order by count(*) desc"
        Else
            StrSQL = "SELECT COUNT(DISTINCT name1) AS Expr1, code FROM  misc_items AS misc_items_2 WHERE (type = 'FILING') AND (SUBSTRING(code, LEN(code) - 6, 7) = '" & i & "-" & Microsoft.VisualBasic.Right(i + 1, 2) & "') GROUP BY code ORDER BY expr1 DESC"

        End If
        vTable.OpenTable(StrSQL, dCompany)
        If vTable.Rows.Count > 0 Then
            For j = 0 To vTable.Rows.Count - 1
                If Val(vTable.Rows(j).Item("expr1") & "") > 1 Then
                    ExecuteSQL1(DelStr & " from misc_items where type = 'FILING' and code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                    ExecuteSQL1("update assessee1 set ack_done=0,autosync=0 where code = '" & EscapeSqlText(vTable.Rows(j).Item("code")) & "'", dCompany)
                Else
                    ' Exit Sub here has the same effect as Exit For in the earlier blocks, because
                    ' this is the last check.
                    Exit Sub
                End If
            Next
        End If

    End Sub

End Module
