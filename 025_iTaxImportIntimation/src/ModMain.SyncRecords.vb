' Copies every unsynchronised row of three local tables to the connection held in Cnn, tagging
' each copied row with the client values CC and CustID. Assessee rows come from dCompany, and
' CaseEnter and CaseProc rows come from dBalance. Each row goes through the same three steps:
' delete any earlier copy on Cnn, insert the fresh copy, then set SYN=1 on the source row so later
' runs skip it. The module-level connections must already be open, because ExecuteNonQuery throws
' on a closed connection. The method ends by closing the whole application.
Imports System.Data.Odbc
Imports ADODB
Partial Module ModMain

    ''' <summary>
    ''' Because SYN is set only after the insert succeeds, a row whose copy fails keeps SYN unset
    ''' and is picked up again on the next run. The earlier delete stops that retry from leaving
    ''' duplicates.
    ''' </summary>
    Public Sub SyncRecords()
        ' One command object is reused for every statement in the method. That is why each step
        ' resets CommandText, Connection and the parameter list before it executes.
        Dim cmd As OdbcCommand = New OdbcCommand
        Dim sql As String
        Dim Da As OdbcDataAdapter
        ' A single DataSet holds the table for each pass. Its Clear call empties the rows of every
        ' table it contains but keeps the tables, so each pass adds a table under a new name.
        Dim ds As DataSet = New DataSet
        Dim dt As DataTable = New DataTable
        Dim RCount As Double


        ' This runs on every assessee row, whether or not it is synced.
        sql = "Update assessee Set Name='' where Name is Null"
        cmd.Connection = dCompany
        cmd.CommandText = sql
        cmd.ExecuteNonQuery()


        ' The name_status copy later passes the column to Replace inside IIf. IIf evaluates both
        ' branches, so a DBNull here would reach Replace and fail its conversion to String even
        ' when IsDBNull is true. Turning nulls into '' beforehand avoids that.
        sql = "Update assessee Set name_status='' where name_status is Null"
        cmd.Connection = dCompany
        cmd.CommandText = sql
        cmd.ExecuteNonQuery()

        ' The filter accepts all three ways a flag may read as unset: NULL, numeric 0, or boolean
        ' false.
        sql = "Select *  from assessee Where Syn is Null or Syn=0 or SYN=false"
        Da = New OdbcDataAdapter(sql, dCompany)
        ds.Clear()
        ' Fill on a table with no columns builds the columns from the result set, so later lookups
        ' by column name depend on those columns existing in the source table.
        ds.Tables.Add("b")
        ds.Tables("b").Rows.Clear()
        Da.Fill(ds.Tables("b"))
        If ds.Tables("b").Rows.Count > 0 Then
            For RCount = 0 To ds.Tables("b").Rows.Count - 1
                ' The delete matches on the source row's company value together with this client's
                ' CC and CustID. A row re-sent after an earlier partial run replaces its old copy
                ' instead of adding a second one.
                sql = "Delete from assessee where Company=? and ClientCode=? and ClientID=?"
                cmd.Parameters.Clear()
                ' ODBC parameters bind by position, not by the "?" name, so they must be added in
                ' the same order as the placeholders.
                cmd.Parameters.AddWithValue("?", ds.Tables("b").Rows(RCount)("company"))
                cmd.Parameters.AddWithValue("?", CC)
                cmd.Parameters.AddWithValue("?", CStr(CustID))
                cmd.Connection = Cnn
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()


                ' The column list has 58 entries and there are 58 placeholders. The 58
                ' AddWithValue calls below follow that column order exactly, so adding or moving a
                ' column means changing all three places together.
                sql = " INSERT INTO Assessee(ClientCode,ClientID,status,title,f_name,m_name,l_name,father,add_r1,add_r2,add_r3,add_r4,pin_r,add_o1,add_o2,add_o3,add_o4,pin_o,comm,tel_r1,tel_r2,tel_o1,tel_o2,fax, email,mobile,sex,d_o_b,ward,ward_no,r_status,city_r,state_r,city_o,state_o,comp_name,name,name_status,pan,company,pass,flag,H_rebate,a_status,fileno,f_ayear,l_ayear,Ward_no1,NewType,UserName,Password,U_Group,Ver_PAN,TAN,Rem1,eMail2,Country_O,Country_R) VALUES( " _
                    + "?,?,?,?,?,?,?,?,?,?," _
                    + "?,?,?,?,?,?,?,?,?,?," _
                    + "?,?,?,?,?,?,?,?,?,?," _
                    + "?,?,?,?,?,?,?,?,?,?," _
                    + "?,?,?,?,?,?,?,?,?,?," _
                    + "?,?,?,?,?,?,?,?)"
                cmd.Parameters.Clear()
                ' The first two values are the same CC and CustID used in the delete. This keeps
                ' the inserted row matchable by the next run's delete.
                cmd.Parameters.AddWithValue("?", CC)
                cmd.Parameters.AddWithValue("?", CStr(CustID))
                ' Nulls become empty strings and other values pass through CStr, so text columns
                ' on the target always receive a String.
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("status")), "", ds.Tables("b").Rows(RCount)("status"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("title")), "", ds.Tables("b").Rows(RCount)("title"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("f_name")), "", ds.Tables("b").Rows(RCount)("f_name"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("m_name")), "", ds.Tables("b").Rows(RCount)("m_name"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("l_name")), "", ds.Tables("b").Rows(RCount)("l_name"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("father")), "", ds.Tables("b").Rows(RCount)("father"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("add_r1")), "", ds.Tables("b").Rows(RCount)("add_r1"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("add_r2")), "", ds.Tables("b").Rows(RCount)("add_r2"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("add_r3")), "", ds.Tables("b").Rows(RCount)("add_r3"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("add_r4")), "", ds.Tables("b").Rows(RCount)("add_r4"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("pin_r")), "", ds.Tables("b").Rows(RCount)("pin_r"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("add_o1")), "", ds.Tables("b").Rows(RCount)("add_o1"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("add_o2")), "", ds.Tables("b").Rows(RCount)("add_o2"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("add_o3")), "", ds.Tables("b").Rows(RCount)("add_o3"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("add_o4")), "", ds.Tables("b").Rows(RCount)("add_o4"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("pin_o")), "", ds.Tables("b").Rows(RCount)("pin_o"))))
                ' A null value is sent as 0, and any other value not equal to False is sent as 1.
                cmd.Parameters.AddWithValue("?", IIf(IsDBNull(ds.Tables("b").Rows(RCount)("comm")) OrElse ds.Tables("b").Rows(RCount)("comm") = False, 0, 1))
                ' Val reads only the leading numeric part of a string. A null becomes "" and then
                ' 0, and a value such as "12ab" becomes 12, sent as a Double.
                cmd.Parameters.AddWithValue("?", Val(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("tel_r1")), "", ds.Tables("b").Rows(RCount)("tel_r1"))))
                cmd.Parameters.AddWithValue("?", Val(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("tel_r2")), "", ds.Tables("b").Rows(RCount)("tel_r2"))))
                cmd.Parameters.AddWithValue("?", Val(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("tel_o1")), "", ds.Tables("b").Rows(RCount)("tel_o1"))))
                cmd.Parameters.AddWithValue("?", Val(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("tel_o2")), "", ds.Tables("b").Rows(RCount)("tel_o2"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("fax")), "", ds.Tables("b").Rows(RCount)("fax"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("email")), "", ds.Tables("b").Rows(RCount)("email"))))
                cmd.Parameters.AddWithValue("?", Val(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("mobile")), "", ds.Tables("b").Rows(RCount)("mobile"))))
                ' Like comm, sex is sent as 0 when it is null or equals False, and as 1 otherwise.
                cmd.Parameters.AddWithValue("?", IIf(IsDBNull(ds.Tables("b").Rows(RCount)("sex")) OrElse ds.Tables("b").Rows(RCount)("sex") = False, 0, 1))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("d_o_b")), "", ds.Tables("b").Rows(RCount)("d_o_b"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("ward")), "", ds.Tables("b").Rows(RCount)("ward"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("ward_no")), "", ds.Tables("b").Rows(RCount)("ward_no"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("r_status")), "", ds.Tables("b").Rows(RCount)("r_status"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("city_r")), "", ds.Tables("b").Rows(RCount)("city_r"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("state_r")), "", ds.Tables("b").Rows(RCount)("state_r"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("city_o")), "", ds.Tables("b").Rows(RCount)("city_o"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("state_o")), "", ds.Tables("b").Rows(RCount)("state_o"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("comp_name")), "", ds.Tables("b").Rows(RCount)("comp_name"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("name")), "", ds.Tables("b").Rows(RCount)("name"))))
                ' Apostrophes are removed from name_status before it is copied. The null branch
                ' here depends on the earlier update that set NULL name_status values to ''.
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("name_status")), "", Replace(ds.Tables("b").Rows(RCount)("name_status"), "'", ""))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("pan")), "", ds.Tables("b").Rows(RCount)("pan"))))
                ' The company value goes through Val and is sent as a number, while the delete and
                ' the SYN update pass the raw column value.
                cmd.Parameters.AddWithValue("?", Val(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("company")), "", ds.Tables("b").Rows(RCount)("company"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("pass")), "", ds.Tables("b").Rows(RCount)("pass"))))
                ' flag and H_rebate use the same null-or-False-to-0 mapping as comm.
                cmd.Parameters.AddWithValue("?", IIf(IsDBNull(ds.Tables("b").Rows(RCount)("flag")) OrElse ds.Tables("b").Rows(RCount)("flag") = False, 0, 1))
                cmd.Parameters.AddWithValue("?", IIf(IsDBNull(ds.Tables("b").Rows(RCount)("H_rebate")) OrElse ds.Tables("b").Rows(RCount)("H_rebate") = False, 0, 1))
                cmd.Parameters.AddWithValue("?", Val(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("a_status")), "", ds.Tables("b").Rows(RCount)("a_status"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("fileno")), "", ds.Tables("b").Rows(RCount)("fileno"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("f_ayear")), "", ds.Tables("b").Rows(RCount)("f_ayear"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("l_ayear")), "", ds.Tables("b").Rows(RCount)("l_ayear"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("Ward_no1")), "", ds.Tables("b").Rows(RCount)("Ward_no1"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("NewType")), "", ds.Tables("b").Rows(RCount)("NewType"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("UserName")), "", ds.Tables("b").Rows(RCount)("UserName"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("Password")), "", ds.Tables("b").Rows(RCount)("Password"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("U_Group")), "", ds.Tables("b").Rows(RCount)("U_Group"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("Ver_PAN")), "", ds.Tables("b").Rows(RCount)("Ver_PAN"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("TAN")), "", ds.Tables("b").Rows(RCount)("TAN"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("Rem1")), "", ds.Tables("b").Rows(RCount)("Rem1"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("eMail2")), "", ds.Tables("b").Rows(RCount)("eMail2"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("Country_O")), "", ds.Tables("b").Rows(RCount)("Country_O"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("b").Rows(RCount)("Country_R")), "", ds.Tables("b").Rows(RCount)("Country_R"))))


                cmd.Connection = Cnn
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                ' The mark applies to every assessee row with this company value, not only the row
                ' just copied. Other unsynced rows sharing the company are still in the loaded
                ' table and are copied later in this loop anyway.
                sql = "Update assessee Set SYN=1 where Company=?"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("?", ds.Tables("b").Rows(RCount)("company"))
                cmd.Connection = dCompany
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next
        End If

        ' CaseEnter follows the same delete, insert and mark cycle, reading from dBalance and
        ' keyed on C_ID.
        sql = "Select *  from CaseEnter Where Syn is Null or Syn=0 or SYN=false"
        Da = New OdbcDataAdapter(sql, dBalance)

        ' Clear also empties the rows of table "b", which stays in the DataSet. The new name "bb"
        ' avoids a clash when Add creates the table.
        ds.Clear()
        ds.Tables.Add("bb")
        ds.Tables("bb").Rows.Clear()
        Da.Fill(ds.Tables("bb"))
        If ds.Tables("bb").Rows.Count > 0 Then
            For RCount = 0 To ds.Tables("bb").Rows.Count - 1

                ' The key is the source C_ID plus this client's CC and CustID, so a resent case
                ' replaces its earlier copy.
                sql = "Delete from CaseEnter where C_ID=? and ClientCode=? and ClientID=?"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("?", ds.Tables("bb").Rows(RCount)("C_ID"))
                cmd.Parameters.AddWithValue("?", CC)
                cmd.Parameters.AddWithValue("?", CStr(CustID))
                cmd.Connection = Cnn
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                ' The placeholders are 15 in number, one per listed column, and the parameters
                ' below fill them in the same order.
                sql = "Insert Into CaseEnter (ClientCode,ClientID,u_ID,C_ID,Name,AssYear,Ward,UnderSection,HDATE,HTIME,OffName,OffDesig,Fact,Locked,Ldate) " + _
                "VALUES ( ?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("?", CC)
                cmd.Parameters.AddWithValue("?", CStr(CustID))
                ' u_ID and C_ID skip CStr, so AddWithValue infers their type from the column
                ' value. A null is sent as an empty string instead.
                cmd.Parameters.AddWithValue("?", IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("u_ID")), "", ds.Tables("bb").Rows(RCount)("u_ID")))
                cmd.Parameters.AddWithValue("?", IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("C_ID")), "", ds.Tables("bb").Rows(RCount)("C_ID")))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("Name")), "", ds.Tables("bb").Rows(RCount)("Name"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("AssYear")), "", ds.Tables("bb").Rows(RCount)("AssYear"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("Ward")), "", ds.Tables("bb").Rows(RCount)("Ward"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("UnderSection")), "", ds.Tables("bb").Rows(RCount)("UnderSection"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("HDATE")), "", ds.Tables("bb").Rows(RCount)("HDATE"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("HTIME")), "", ds.Tables("bb").Rows(RCount)("HTIME"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("OffName")), "", ds.Tables("bb").Rows(RCount)("OffName"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("OffDesig")), "", ds.Tables("bb").Rows(RCount)("OffDesig"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("Fact")), "", ds.Tables("bb").Rows(RCount)("Fact"))))
                ' Locked is the reverse of the assessee flag test: it is 1 only when the value is
                ' non-null and equals True, and 0 in every other case.
                cmd.Parameters.AddWithValue("?", IIf(Not IsDBNull(ds.Tables("bb").Rows(RCount)("Locked")) AndAlso ds.Tables("bb").Rows(RCount)("Locked") = True, 1, 0))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bb").Rows(RCount)("Ldate")), "", ds.Tables("bb").Rows(RCount)("Ldate"))))


                cmd.Connection = Cnn
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                ' Only the CaseEnter row with this C_ID is marked, and the mark is written on
                ' dBalance, where the row was read from.
                sql = "Update CaseEnter Set SYN=1 where C_ID=?"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("?", ds.Tables("bb").Rows(RCount)("C_ID"))
                cmd.Connection = dBalance
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
        End If
        ' Removing "bb" leaves only table "b" in the DataSet before the CaseProc pass adds "bbb".
        ds.Tables.Remove("bb")

        ' CaseProc uses the same pattern on dBalance, keyed on L_ID.
        sql = "Select *  from CaseProc Where Syn is Null or Syn=0 or SYN=false"
        Da = New OdbcDataAdapter(sql, dBalance)
        ds.Clear()
        ds.Tables.Add("bbb")
        ds.Tables("bbb").Rows.Clear()
        Da.Fill(ds.Tables("bbb"))
        If ds.Tables("bbb").Rows.Count > 0 Then
            For RCount = 0 To ds.Tables("bbb").Rows.Count - 1


                ' Any earlier copy with this L_ID and client values is deleted first, so a re-run
                ' replaces it instead of duplicating it.
                sql = "Delete from CaseProc where L_ID=? and ClientCode=? and ClientID=?"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("?", ds.Tables("bbb").Rows(RCount)("L_ID"))
                cmd.Parameters.AddWithValue("?", CC)
                cmd.Parameters.AddWithValue("?", CStr(CustID))
                cmd.Connection = Cnn
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()


                ' The nine placeholders map one to one, in order, onto the parameters added below.
                sql = "Insert Into CaseProc (ClientCode,ClientID,u_ID,L_id,Cdate,Ctime,Ndate,NTIME,Proceding) " + _
                "Values (?,?,?,?,?,?,?,?,?)"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("?", CC)
                cmd.Parameters.AddWithValue("?", CStr(CustID))
                ' As in CaseEnter, the two id columns keep their original type and fall back to an
                ' empty string when null.
                cmd.Parameters.AddWithValue("?", IIf(IsDBNull(ds.Tables("bbb").Rows(RCount)("u_ID")), "", ds.Tables("bbb").Rows(RCount)("u_ID")))
                cmd.Parameters.AddWithValue("?", IIf(IsDBNull(ds.Tables("bbb").Rows(RCount)("L_id")), "", ds.Tables("bbb").Rows(RCount)("L_id")))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bbb").Rows(RCount)("Cdate")), "", ds.Tables("bbb").Rows(RCount)("Cdate"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bbb").Rows(RCount)("Ctime")), "", ds.Tables("bbb").Rows(RCount)("Ctime"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bbb").Rows(RCount)("Ndate")), "", ds.Tables("bbb").Rows(RCount)("Ndate"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bbb").Rows(RCount)("NTIME")), "", ds.Tables("bbb").Rows(RCount)("NTIME"))))
                cmd.Parameters.AddWithValue("?", CStr(IIf(IsDBNull(ds.Tables("bbb").Rows(RCount)("Proceding")), "", ds.Tables("bbb").Rows(RCount)("Proceding"))))


                cmd.Connection = Cnn
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                ' SYN is set on the dBalance source row only after the insert on Cnn has
                ' succeeded.
                sql = "Update CaseProc Set SYN=1 where L_ID=?"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("?", ds.Tables("bbb").Rows(RCount)("L_ID"))
                cmd.Connection = dBalance
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
        End If

        ' The message appears once all three passes finish without an exception. The End statement
        ' that follows shuts down the application at once, so no code after a call to this method
        ' ever runs.
        MsgBox("Records Synchronize Successfully", MsgBoxStyle.Information, Application.ProductName & "- Information")
        End

    End Sub


End Module
