' Copies every table of a chosen XML file into the Access database data\TempXML.mdb through an
' ODBC connection. NXML_Read loads the file into a DataSet, drops every user table already in the
' database, creates one table per DataSet table and then inserts each row with its own INSERT
' statement. Table names are changed the same way in the CREATE, DROP and INSERT steps so that
' they match. The application is terminated after the import, whether it was started from
' NXML_Read or from the Proceed button.
Imports System.Data.Odbc
Imports System.Data.OleDb
Public Class FrmXMLRead
    Public CnnMDB As New OdbcConnection
    Public CnnTemp As New OdbcConnection
    Private Sub ButSelectFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSelectFile.Click
        OFD.Filter = "Xml Files(*.xml)|*.xml" 'Filter Extension 
        OFD.DefaultExt = ".Xml" 'Default File Extension 
        OFD.ShowDialog()
        TxtPath.Text = OFD.FileName
    End Sub
    Public Sub NXML_Read()
        On Error GoTo ImportFailed
        ' The ODBC Access driver opens TempXML.mdb in the data folder under the startup path.
        CnnTemp.ConnectionString = "DBQ=" & Application.StartupPath & "\data\TempXML.mdb" & _
        ";DefaultDir=" & Application.StartupPath & _
        ";Driver={Microsoft Access Driver (*.mdb)}" & _
        ";DriverId=25" & _
        ";FIL=MS Access" & _
        ";FILEDSN=" & Application.StartupPath & "\Temp.dsn" & _
        ";MaxBufferSize=2048" & _
        ";MaxScanRows=8" & _
        ";PageTimeout=5" & _
        ";SafeTransactions=0" & _
        ";Threads=3" & _
        ";UID=admin" & _
        ";UserCommitSync=Yes;"

        Dim mystr As String = ""
        Dim FldTypes As String
        Dim arrStr() As String
        Dim arrLoc() As String

        Dim mypath As String = Application.StartupPath
        Dim ods As New DataSet

        Dim dtrow As DataRow
        Dim dtcol As DataColumn
        Dim dt As DataTable

        Dim i As Integer, j As Integer
        Dim RecCnt As Integer = 1

        ods.ReadXml(TxtPath.Text)
        Dim strsql As String = ""
        Dim tblname As String = ""
        Dim cmdsr As New OdbcCommand
        cmdsr.Connection = CnnTemp
        Dim tbltemp As New DataTable

        CnnTemp.Open()
        Dim strDBpath As String
        strDBpath = "Provider=Microsoft.jet.oledb.4.0;Data Source=" & Application.StartupPath & "\data\TempXML.mdb"
        ' Only listing and dropping the old tables may fail; any later error stops the import.
        On Error Resume Next
        Dim tbl As New System.Data.DataTable
        ' Reads the Access system catalog for local tables, with Type=1 and Flags=0. The grid only
        ' holds that list so the loop below can walk it.
        Dim daTables As New OdbcDataAdapter("SELECT Name AS Table_Name FROM MSysObjects WHERE Type=1 AND Flags=0", CnnTemp)
        daTables.Fill(tbl)

        DataGrid1.DataSource = tbl

        For i = 0 To DataGrid1.Rows.Count - 1
            strDBpath = "Drop Table " & QuoteName(CStr(DataGrid1.Rows(i).Cells("Table_Name").Value))
            cmdsr.CommandText = strDBpath
            cmdsr.ExecuteNonQuery()
        Next
        On Error GoTo ImportFailed
        Dim mystrIns As String = ""
        Dim vnTbl As String = ""
        Dim vsrcTbl As String = ""

        For j = 0 To ods.Tables.Count - 1
            dt = ods.Tables(j)
            For i = 0 To dt.Columns.Count - 1
                ' Only Int32 columns become Number; every other .NET type is stored as Text.
                If Trim(dt.Columns(i).DataType.Name).ToString = "Int32" Then
                    FldTypes = "Number"
                ElseIf dt.Columns(i).DataType.Name = "String" Then
                    FldTypes = "Text"
                Else
                    FldTypes = "Text"
                End If
                mystr = mystr + QuoteName(dt.Columns(i).ColumnName) + " " + FldTypes + ","
            Next
            ' Removes the trailing comma left by the column loop.
            mystr = Mid(mystr, 1, Len(mystr) - 1)
            Dim strQ As String = "Create Table " & QuoteName(dt.TableName) & " ( " & mystr & ")"

            Dim vtblName As String = ""
            ' Both replacements run on the whole statement, so column names change too. For
            ' example, "Due-Date" becomes "Due_Date1".
            strQ = Replace(strQ, "-", "_")
            strQ = Replace(strQ, "Date", "Date1")

            cmdsr.Connection = CnnTemp
            ' This is the same renaming as in the CREATE statement, so the DROP and INSERT
            ' statements reach the table that was created.
            vtblName = Replace(Replace(dt.TableName, "-", "_"), "Date", "Date1")
            cmdsr.CommandText = "Drop table   " & QuoteName(vtblName)
            On Error Resume Next
            cmdsr.ExecuteNonQuery()
            On Error GoTo ImportFailed

            cmdsr.CommandText = strQ
            cmdsr.ExecuteNonQuery()

            ' mystr builds up text across the loop, so it must be cleared before the next table.
            mystr = ""
        Next

        For j = 0 To ods.Tables.Count - 1
            dt = ods.Tables(j)
            For RecCnt = 0 To dt.Rows.Count - 1
                For i = 0 To dt.Columns.Count - 1
                    If Trim(dt.Columns(i).DataType.Name).ToString = "Int32" Then
                        mystr = mystr & "" & Val(dt.Rows(RecCnt).Item(i).ToString) & ","
                    Else
                        ' Apostrophes are doubled inside the quoted literal, so O'Brien becomes
                        ' 'O''Brien'.
                        mystr = mystr + "'" + Replace(dt.Rows(RecCnt).Item(i).ToString, "'", "''") + "',"
                    End If
                Next
                mystr = Mid(mystr, 1, Len(mystr) - 1)
                Dim vtblName As String = ""
                vtblName = Replace(Replace(dt.TableName, "-", "_"), "Date", "Date1")
                ' The INSERT has no column list, so the values must follow the column order used
                ' in CREATE TABLE.
                cmdsr.CommandText = "Insert Into " & QuoteName(vtblName) & " values (" & mystr & ")"
                cmdsr.ExecuteNonQuery()
                mystr = ""
            Next
        Next
        End
' Only the GoTo statements reach this label, because the End statement above terminates the
' application on success.
ImportFailed:
        MsgBox(Err.Description, vbCritical)
    End Sub


    Private Sub ButProceed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButProceed.Click
        ' This is a substring test, so any path containing ".xml" anywhere passes, whatever its
        ' case.
        If InStr(UCase(TxtPath.Text), ".XML") = 0 Then
            MsgBox("Please Select XML File...", MsgBoxStyle.Information)
            Exit Sub
        End If
        NXML_Read()
        End
    End Sub

    Private Sub ButClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButClose.Click
        Me.Dispose()
    End Sub

    Private Function QuoteName(ByVal name As String) As String
        ' Brackets inside the name are removed before the name is wrapped in brackets, so "a]b"
        ' becomes "[ab]".
        Return "[" & Replace(Replace(name, "[", ""), "]", "") & "]"
    End Function
End Class
