''' <summary>
''' Imports an XML file into a Microsoft Access database through ODBC and writes its rows to a text
''' file. The XML is read into a DataSet, and each table it yields becomes a table in data\Temp.mdb:
''' the old table is dropped, a new one is created with column types from ColumnType and names
''' wrapped by QuoteName, and the rows are inserted one by one with positional parameters. A second
''' pass writes the rows of every table, pipe-separated, to BSFor6.Txt. Each import routine sets the
''' connection string on the shared CnnTemp and opens it before any command runs. On load the form
''' takes the file path from XMLFiles.ini, runs NXML_Read at once and then quits the application.
''' </summary>
Public Class Form1
    Public CnnMDB As New Odbc.OdbcConnection
    Public CnnTemp As New Odbc.OdbcConnection

    ''' <summary>
    ''' Walks the nodes of one XML file in document order and reports them, without touching the
    ''' database.
    ''' </summary>
    Public Sub XML_Read()

        Dim xmldoc As New System.Xml.XmlDocument

        Dim FName As String

        ' The path is fixed here, so TxtPath plays no part in this routine.
        xmldoc.Load("F:\ZALVERIX1.xml")

        'Create the XmlNodeReader object
        Dim reader As New System.Xml.XmlNodeReader(xmldoc)
        ' Read and display each node
        FName = ""


        ' FName keeps the name of the most recently opened element, so each text node is shown
        ' with it; for example <Code>42</Code> gives the message "Code ------ 42".
        While reader.Read()
            Select Case reader.NodeType
                Case System.Xml.XmlNodeType.Element
                    FName = reader.Name.ToString
                Case System.Xml.XmlNodeType.Text

                    Console.WriteLine(reader.Value)
                    MsgBox(FName + " ------ " + reader.Value)

                Case System.Xml.XmlNodeType.Comment
                    Console.WriteLine("<!--" + reader.Value + "-->")
                Case System.Xml.XmlNodeType.XmlDeclaration
                    Console.WriteLine("<?" + reader.Name + " " + reader.Value + "?>")

                Case System.Xml.XmlNodeType.EndElement
                    Console.WriteLine("</" + reader.Name + ">")

            End Select


        End While


    End Sub

    ''' <summary>
    ''' Imports every table of the DataSet without filtering, and stores an empty Int32 cell as Null
    ''' rather than 0.
    ''' </summary>
    Public Sub NewXML_Read()
        ' Any failing statement stops the import and shows the error. Only the Drop below skips
        ' its error, so the following Create still runs when the table is missing.
        On Error GoTo ImportFailed

        ' The ODBC Access driver opens Temp.mdb in the data folder below the application's startup
        ' path.
        CnnTemp.ConnectionString = "DBQ=" & Application.StartupPath & "\data\Temp.mdb;DefaultDir=" & Application.StartupPath & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & Application.StartupPath & "\Temp.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        Dim xmldoc As New DataSet
        ' ReadXml infers one DataTable for each repeating or nested element in the file that
        ' TxtPath names.
        xmldoc.ReadXml(TxtPath.Text)

        Dim Table_Name, ColStr, sqlString, PrintName, CretStr, Rst_Name As String
        Dim iCol, iRow As Integer
        ColStr = ""
        Dim CellRow, rowNoCount As Integer
        CellRow = 1
        rowNoCount = 2
        Dim WriteFile As IO.StreamWriter
        WriteFile = IO.File.CreateText(Application.StartupPath & "\BSFor6.Txt")
        Dim cmd As New Odbc.OdbcCommand
        Dim dt As New DataTable

        CnnTemp.Open()
        sqlString = ""
        Rst_Name = ""

        'Create Table
        For iRow = 0 To xmldoc.Tables.Count - 1
            dt = xmldoc.Tables(iRow)
            For iCol = 0 To dt.Columns.Count - 1

                ' Int32, Decimal and Double columns become Number, DateTime stays DateTime, and
                ' every other type becomes Text.
                Rst_Name = ColumnType(dt.Columns(iCol).DataType.Name)

                sqlString = sqlString & QuoteName(dt.Columns(iCol).ColumnName) & " " & Rst_Name & ","

            Next iCol

            ' Drops the trailing comma. For a table with no columns the string is empty, so Mid
            ' gets a negative length and raises an error, which jumps to ImportFailed.
            sqlString = Mid(sqlString, 1, Len(sqlString) - 1)

            CretStr = "Create Table " & QuoteName(dt.TableName) & " ( " & sqlString & ")"
            PrintName = ""

            ' Both renames apply to the whole statement, so a bracketed name such as [Due-Date]
            ' turns into [Due_Date1]. The Drop and the Insert rename the table the same way, so
            ' all three statements name the same table.
            CretStr = Replace(CretStr, "-", "_")
            CretStr = Replace(CretStr, "Date", "Date1")
            cmd.Connection = CnnTemp
            PrintName = Replace(Replace(dt.TableName, "-", "_"), "Date", "Date1")
            ' The table is dropped before it is created, so running the import again rebuilds it
            ' from the current file instead of failing on an existing table.
            cmd.CommandText = "Drop table   " & QuoteName(PrintName)
            On Error Resume Next
            cmd.ExecuteNonQuery()
            On Error GoTo ImportFailed
            cmd.CommandText = CretStr
            cmd.ExecuteNonQuery()
            sqlString = ""
        Next iRow

        'Insert Data
        For iRow = 0 To xmldoc.Tables.Count - 1
            dt = xmldoc.Tables(iRow)
            For iCol = 0 To dt.Rows.Count - 1

                ' The command is reused for every row, so the previous row's parameters must be
                ' cleared first.
                cmd.Parameters.Clear()
                For CellRow = 0 To dt.Columns.Count - 1

                    If Trim(dt.Columns(CellRow).DataType.Name).ToString = "Int32" Then
                        sqlString = sqlString & "?,"
                        ' ODBC binds ? markers by position, not by the @p names, so parameters
                        ' must be added in column order. An empty Int32 cell becomes DBNull; any
                        ' other value goes through Val, so "12" is sent as the Double 12.
                        cmd.Parameters.AddWithValue("@p" & CellRow, IIf(dt.Rows(iCol)(CellRow).ToString = "", DBNull.Value, Val(dt.Rows(iCol)(CellRow).ToString)))
                    Else

                        sqlString = sqlString & "?,"
                        cmd.Parameters.AddWithValue("@p" & CellRow, dt.Rows(iCol)(CellRow).ToString)
                    End If
                Next CellRow
                sqlString = Mid(sqlString, 1, Len(sqlString) - 1)


                Rst_Name = ""
                Rst_Name = Replace(Replace(dt.TableName, "-", "_"), "Date", "Date1")

                ' There is one ? for each column and no column list, so values are matched to the
                ' table's columns in the order the Create gave them.
                cmd.CommandText = "Insert Into " & QuoteName(Rst_Name) & " values (" & sqlString & ")"
                cmd.ExecuteNonQuery()
                sqlString = ""
            Next iCol
        Next iRow

        'Write value in File
        For iRow = 0 To xmldoc.Tables.Count - 1
            dt = xmldoc.Tables(iRow)
            For iCol = 0 To dt.Rows.Count - 1
                ' ColStr starts with the table name, so the separator is always added. For
                ' example, a table Address with cells A and B gives the line "Address | A | B".
                Table_Name = xmldoc.Tables(iRow).TableName
                ColStr = Table_Name

                For rowNoCount = 0 To dt.Columns.Count - 1
                    ColStr = ColStr & IIf(ColStr = "", "", " | ") & xmldoc.Tables(iRow).Rows(iCol)(rowNoCount).ToString
                    CellRow = CellRow + 1
                Next rowNoCount
                CellRow = 2
                rowNoCount = rowNoCount + 1
                'Print To File
                WriteFile.WriteLine(ColStr)
            Next iCol
            ColStr = ""
        Next iRow

        WriteFile.Close()
        End
ImportFailed:
        MsgBox(Err.Description, vbCritical)
        End
    End Sub

    Private Sub Form1_Click(sender As Object, e As EventArgs) Handles Me.Click

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles ButProceed.Click

        ' The test is case-insensitive and matches ".XML" anywhere in the path, so a name such as
        ' data.xml.bak also passes.
        If InStr(UCase(TxtPath.Text), ".XML") = 0 Then MsgBox("Please Select XML File...", vbInformation) : Exit Sub

        ' NXML_Read either ends the application itself or returns after showing an error, and in
        ' either case the End below then quits.
        NXML_Read()
        End
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim XMLPath As String
        Dim IniF As New clsIniFile
        XMLPath = Application.StartupPath & "\XMLFiles.ini"
        IniF.INIFileName = XMLPath
        ' TotalFile holds the number of the file entry to use; for example, a value of 3 makes the
        ' next line read key File3 from section FName.
        i = Val(IniF.GetValue("Total", "TotalFile"))
        TxtPath.Text = IniF.GetValue("FName", "File" & i)
        ' The import starts during Load, and End then quits, so the program runs the import
        ' without waiting for input.
        Call Button1_Click(Nothing, Nothing)
        End
    End Sub

    Private Sub ButClose_Click(sender As Object, e As EventArgs) Handles ButClose.Click
        End
    End Sub

    Private Sub ButSelectFile_Click(sender As Object, e As EventArgs) Handles ButSelectFile.Click

    End Sub
    ''' <summary>
    ''' Same steps as NewXML_Read, but tables are created and filled only when their names appear in
    ''' the lists below.
    ''' </summary>
    Public Sub NXML_Read()
        ' Any failing statement stops the import and shows the error. Only the Drop below skips
        ' its error, so the following Create still runs when the table is missing.
        On Error GoTo ImportFailed
        Dim FName As String
        Dim FPath As String
        FName = ""
        FPath = Application.StartupPath
        Dim WriteFile As IO.StreamWriter
        ' The output file is created before the database is opened, so it exists, though empty,
        ' even when a later step fails.
        WriteFile = IO.File.CreateText(Application.StartupPath & "\BSFor6.Txt")

        CnnTemp.ConnectionString = "DBQ=" & Application.StartupPath & "\data\Temp.mdb;DefaultDir=" & Application.StartupPath & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & Application.StartupPath & "\Temp.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        Dim xmldoc As New DataSet
        xmldoc.ReadXml(TxtPath.Text)



        Dim Table_Name, ColStr, sqlString, PrintName, CretStr, Rst_Name As String
        Dim iCol, iRow As Integer
        ColStr = ""
        Dim CellRow, rowNoCount As Integer
        CellRow = 1
        rowNoCount = 2

        Dim cmd As New Odbc.OdbcCommand
        Dim dt As New DataTable

        CnnTemp.Open()
        sqlString = ""
        Rst_Name = ""

        'Create Table
        For iRow = 0 To xmldoc.Tables.Count - 1
            dt = xmldoc.Tables(iRow)
            ' Only the tables named here are dropped and recreated; all others are left as they
            ' are in the database.
            If dt.TableName = "OrgFirmInfo" Or dt.TableName = "AssesseeName" Or dt.TableName = "Address" Or dt.TableName = "DesigTaxOfficeInfo" Or dt.TableName = "Declaration" Or dt.TableName = "PersonalInfo" Or dt.TableName = "FilingStatus" Or dt.TableName = "TDSonSalary" Then
                For iCol = 0 To dt.Columns.Count - 1

                    Rst_Name = ColumnType(dt.Columns(iCol).DataType.Name)

                    sqlString = sqlString & QuoteName(dt.Columns(iCol).ColumnName) & " " & Rst_Name & ","

                Next iCol

                sqlString = Mid(sqlString, 1, Len(sqlString) - 1)

                CretStr = "Create Table " & QuoteName(dt.TableName) & " ( " & sqlString & ")"
                PrintName = ""

                CretStr = Replace(CretStr, "-", "_")
                CretStr = Replace(CretStr, "Date", "Date1")
                cmd.Connection = CnnTemp
                PrintName = Replace(Replace(dt.TableName, "-", "_"), "Date", "Date1")
                cmd.CommandText = "Drop table   " & QuoteName(PrintName)
                On Error Resume Next
                cmd.ExecuteNonQuery()
                On Error GoTo ImportFailed
                cmd.CommandText = CretStr
                cmd.ExecuteNonQuery()
                sqlString = ""
            End If
        Next iRow

        'Insert Data
        For iRow = 0 To xmldoc.Tables.Count - 1
            dt = xmldoc.Tables(iRow)

            ' Rows are inserted only for the tables named in this list.
            If dt.TableName = "OrgFirmInfo" Or dt.TableName = "AssesseeName" Or dt.TableName = "Address" Or dt.TableName = "DesigTaxOfficeInfo" Or dt.TableName = "Declaration" Or dt.TableName = "PersonalInfo" Or dt.TableName = "FilingStatus" Then
                For iCol = 0 To dt.Rows.Count - 1

                    cmd.Parameters.Clear()
                    For CellRow = 0 To dt.Columns.Count - 1

                        If Trim(dt.Columns(CellRow).DataType.Name).ToString = "Int32" Then
                            sqlString = sqlString & "?,"
                            ' There is no Null branch here, so an empty Int32 cell goes through
                            ' Val and is stored as 0.
                            cmd.Parameters.AddWithValue("@p" & CellRow, Val(dt.Rows(iCol)(CellRow).ToString))
                        Else

                            sqlString = sqlString & "?,"
                            cmd.Parameters.AddWithValue("@p" & CellRow, dt.Rows(iCol)(CellRow).ToString)
                        End If
                    Next CellRow
                    sqlString = Mid(sqlString, 1, Len(sqlString) - 1)


                    Rst_Name = ""
                    Rst_Name = Replace(Replace(dt.TableName, "-", "_"), "Date", "Date1")

                    cmd.CommandText = "Insert Into " & QuoteName(Rst_Name) & " values (" & sqlString & ")"
                    cmd.ExecuteNonQuery()
                    sqlString = ""
                Next iCol
            End If
        Next iRow


        'Write value in File
        For iRow = 0 To xmldoc.Tables.Count - 1
            dt = xmldoc.Tables(iRow)
            For iCol = 0 To dt.Rows.Count - 1
                Table_Name = xmldoc.Tables(iRow).TableName
                ColStr = Table_Name

                For rowNoCount = 0 To dt.Columns.Count - 1
                    ColStr = ColStr & IIf(ColStr = "", "", " | ") & xmldoc.Tables(iRow).Rows(iCol)(rowNoCount).ToString
                    CellRow = CellRow + 1
                Next rowNoCount
                CellRow = 2
                rowNoCount = rowNoCount + 1
                'Print To File
                WriteFile.WriteLine(ColStr)
            Next iCol
            ColStr = ""
        Next iRow


        WriteFile.Close()
        End
' After an error the message is shown and the routine returns to its caller, which then ends the
' program.
ImportFailed:
        MsgBox(Err.Description, vbCritical)
    End Sub

    ''' <summary>
    ''' Like the other imports, but every created table gets an extra Sno column numbering its rows.
    ''' Because of On Error Resume Next, any failing statement, including a Drop, Create or Insert,
    ''' is skipped and the loop goes on.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        On Error Resume Next
        Dim WriteFile As IO.StreamWriter



        CnnTemp.ConnectionString = "DBQ=" & Application.StartupPath & "\data\Temp.mdb;DefaultDir=" & Application.StartupPath & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & Application.StartupPath & "\Temp.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        Dim xmldoc As New DataSet
        xmldoc.ReadXml(TxtPath.Text)



        Dim ColStr, sqlString, PrintName, CretStr, Rst_Name As String
        Dim iCol, iRow As Integer
        ColStr = ""
        Dim CellRow, rowNoCount As Integer
        CellRow = 1
        rowNoCount = 2
        WriteFile = IO.File.CreateText(Application.StartupPath & "\BSFor6.Txt")
        Dim cmd As New Odbc.OdbcCommand
        Dim dt As New DataTable

        CnnTemp.Open()
        sqlString = ""
        Rst_Name = ""

        'Create Table
        For iRow = 0 To xmldoc.Tables.Count - 1
            dt = xmldoc.Tables(iRow)

            For iCol = 0 To dt.Columns.Count - 1

                Rst_Name = ColumnType(dt.Columns(iCol).DataType.Name)

                sqlString = sqlString & QuoteName(dt.Columns(iCol).ColumnName) & " " & Rst_Name & ","

            Next iCol

            sqlString = Mid(sqlString, 1, Len(sqlString) - 1)

            ' Sno is added after the data columns, so it matches the number appended last in each
            ' Insert.
            CretStr = "Create Table " & QuoteName(dt.TableName) & " ( " & sqlString & ",Sno Number)"
            PrintName = ""

            CretStr = Replace(CretStr, "-", "_")
            CretStr = Replace(CretStr, "Date", "Date1")
            cmd.Connection = CnnTemp
            PrintName = Replace(Replace(dt.TableName, "-", "_"), "Date", "Date1")
            cmd.CommandText = "Drop table   " & QuoteName(PrintName)
            cmd.ExecuteNonQuery()
            cmd.CommandText = CretStr
            cmd.ExecuteNonQuery()
            sqlString = ""
        Next iRow

        'Insert Data
        Dim sno As Double = 0
        For iRow = 0 To xmldoc.Tables.Count - 1
            dt = xmldoc.Tables(iRow)
            sqlString = ""
            ' The numbering starts again for each table, so the first row of every table gets Sno
            ' 1.
            sno = 0
            For iCol = 0 To dt.Rows.Count - 1

                cmd.Parameters.Clear()
                For CellRow = 0 To dt.Columns.Count - 1

                    If Trim(dt.Columns(CellRow).DataType.Name).ToString = "Int32" Then
                        sqlString = sqlString & "?,"
                        cmd.Parameters.AddWithValue("@p" & CellRow, Val(dt.Rows(iCol)(CellRow).ToString))
                    Else

                        sqlString = sqlString & "?,"
                        ' Apostrophes are removed from text values before binding, so "it's" is
                        ' stored as "its".
                        cmd.Parameters.AddWithValue("@p" & CellRow, Replace(dt.Rows(iCol)(CellRow).ToString, "'", ""))
                    End If
                Next CellRow
                sno = sno + 1
                ' The row number goes into the SQL as a literal after the markers; for three
                ' columns and the second row the list is "?,?,?,2". No trailing comma is left, so
                ' no trimming is needed.
                sqlString = sqlString & sno

                Rst_Name = ""
                Rst_Name = Replace(Replace(dt.TableName, "-", "_"), "Date", "Date1")

                cmd.CommandText = "Insert Into " & QuoteName(Rst_Name) & " values (" & sqlString & ")"
                cmd.ExecuteNonQuery()
                sqlString = ""
            Next iCol
        Next iRow

    End Sub

    ''' <summary>
    ''' The Access column type for a DataSet column type: Int32, Decimal and Double give Number,
    ''' DateTime gives DateTime, and every other type Text.
    ''' </summary>
    Private Function ColumnType(ByVal typeName As String) As String
        Select Case typeName
            Case "Int32", "Decimal", "Double"
                Return "Number"
            Case "DateTime"
                Return "DateTime"
            Case Else
                Return "Text"
        End Select
    End Function

    ''' <summary>
    ''' Wraps a name in square brackets, first turning any bracket inside it into an underscore so
    ''' it cannot end the quoted name early; for example, "a]b" becomes "[a_b]".
    ''' </summary>
    Private Function QuoteName(ByVal name As String) As String
        Return "[" & name.Replace("[", "_").Replace("]", "_") & "]"
    End Function
End Class
