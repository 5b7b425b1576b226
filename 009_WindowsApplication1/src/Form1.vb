' Wraps a DataGridView in a helper class that sets up rows, columns, styles and cell text by
' index, and runs an upload pass with no user steps when the form loads. JALRIVIAGrid holds one
' grid reference in GObj, which every constructor sets, and its methods all act on that grid; Fill
' turns query rows into cell text through SetText. Form1 checks its command-line argument first,
' then calls Main and UploadFiles. UploadFiles finds filing rows whose PDF flag is unset, uploads
' each matching local PDF to a per-client FTP folder and marks the row. The process ends once that
' pass finishes.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.IO
Imports System.Security.Cryptography

Class JALRIVIAGrid
    ''' <summary>
    ''' The grid every method works on; each constructor points this at the caller's grid.
    ''' </summary>
    Dim GObj As New DataGridView
    Sub New(ByRef GridObj As DataGridView)
        GObj = GridObj
    End Sub
    ''' <summary>
    ''' Sets a fixed row count: 0 becomes 1 row, and 5 stays 5.
    ''' </summary>
    Sub New(ByRef GridObj As DataGridView, ByVal rRows As Integer)
        GObj = GridObj
        GObj.Rows.Clear()
        GObj.RowCount = IIf(rRows = 0, 1, rRows)
    End Sub
    ''' <summary>
    ''' Read-only grids select whole rows and editable ones select single cells; the rows asked for
    ''' in rRows go through SETGrid.
    ''' </summary>
    Sub New(ByRef GridObj As DataGridView, ByVal rCols As Integer, ByVal rRows As Integer, Optional ByVal rHeader As Boolean = True, Optional ByVal rReadOnly As Boolean = True, Optional ByVal AllowUserAddRow As Boolean = True, Optional ByVal rHeight As Double = 15)
        SETGrid(GridObj, rCols, rRows, rHeader, AllowUserAddRow, rHeight)
        GObj.ReadOnly = rReadOnly
        GObj.SelectionMode = IIf(rReadOnly, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
    End Sub

    ''' <summary>
    ''' Editable grid where rReadOnly first sets the lock on every column, then each valid index in
    ''' rReadOnlyCols is locked. For example, rReadOnly False with {0, 3} leaves columns 0 and 3
    ''' locked and the rest editable. Indices outside 0 to Count-1 are skipped. Here rReadOnly comes
    ''' before rHeader, the reverse of the other overload.
    ''' </summary>
    Sub New(ByRef GridObj As DataGridView, ByVal rCols As Integer, ByVal rRows As Integer, ByVal rReadOnlyCols() As Integer, Optional ByVal rReadOnly As Boolean = True, Optional ByVal rHeader As Boolean = True, Optional ByVal AllowUserAddRow As Boolean = True, Optional ByVal rHeight As Double = 15)
        SETGrid(GridObj, rCols, rRows, rHeader, AllowUserAddRow, rHeight)
        GObj.SelectionMode = DataGridViewSelectionMode.CellSelect
        GObj.ReadOnly = False
        Dim i, k As Integer
        For i = 0 To GObj.Columns.Count - 1
            GObj.Columns(i).ReadOnly = rReadOnly
        Next
        For k = 0 To rReadOnlyCols.Length - 1
            i = rReadOnlyCols(k)
            If i > -1 And i < GObj.Columns.Count Then GObj.Columns(i).ReadOnly = True
        Next
    End Sub
    
    Private Sub SETGrid(ByRef GridObj As DataGridView, ByVal rCols As Integer, Optional ByVal rRows As Integer = -1, Optional ByVal rHeader As Boolean = True, Optional ByVal AllowUserAddRow As Boolean = True, Optional ByVal rHeight As Double = 15)
        GObj = GridObj
        GObj.Rows.Clear()
        GObj.MultiSelect = False
        GObj.ColumnCount = rCols
        If rRows > -1 Then GObj.RowCount = IIf(rRows = 0, 1, rRows)
        GObj.ColumnHeadersVisible = rHeader
        GObj.RowHeadersVisible = False
        ' Template height is two pixels above rHeight, so 15 gives 17; it only affects rows
        ' created after this.
        GObj.RowTemplate.Height = rHeight + 2
        GObj.RowTemplate.Resizable = DataGridViewTriState.False
        GObj.AllowUserToAddRows = AllowUserAddRow
        ' This runs after RowCount is set, so any rows requested above are cleared again. Only the
        ' new-row placeholder remains when AllowUserToAddRows is True.
        GObj.Rows.Clear()
    End Sub
    Public Enum rPoperty
        BackColor = 1
        ForeColor = 2
    End Enum

    Public Enum ColType
        Col_Date = 1
        Col_Number = 2
        Col_String = 3
    End Enum
    ''' <summary>
    ''' Stores the enum's numeric value as text in each column's Tag, so Col_Number becomes "2";
    ''' Get_ColumnType reads it back.
    ''' </summary>
    Public Sub Set_ColumnType(ByVal Cols() As Integer, ByVal rType As ColType)
        Dim i As Integer
        For i = 0 To Cols.Length - 1
            If Cols(i) >= 0 And Cols(i) < GObj.Columns.Count Then GObj.Columns(Cols(i)).Tag = CStr(rType)
        Next
    End Sub
    Public Sub Set_ColumnType(ByVal Col As Integer, ByVal rType As ColType)
        If Col >= 0 And Col < GObj.Columns.Count Then GObj.Columns(Col).Tag = CStr(rType)
    End Sub
    Public Function Get_ColumnType(ByVal col As Integer) As String
        Get_ColumnType = ""
        ' A Tag that gives 0 or any value other than the three codes matches no case and returns
        ' an empty string.
        Select Case Val(GObj.Columns(col).Tag)
            Case ColType.Col_Date
                Get_ColumnType = "DATE"
            Case ColType.Col_Number
                Get_ColumnType = "NUMBER"
            Case ColType.Col_String
                Get_ColumnType = "STRING"
        End Select
    End Function


    Public Sub RowBackColor(ByVal Row As Integer, ByVal Colour As Color)
        GObj.Rows(Row).DefaultCellStyle.BackColor = Colour
    End Sub

    Public Sub RowForeColor(ByVal Row As Integer, ByVal Colour As Color)
        GObj.Rows(Row).DefaultCellStyle.ForeColor = Colour
    End Sub
    Public Sub ColBackColor(ByVal Col As Integer, ByVal Colour As Color)
        GObj.Columns(Col).DefaultCellStyle.BackColor = Colour
    End Sub
    Public Sub CellBackColor(ByVal row As Integer, ByVal col As Integer, ByVal Colour As Color)
        GObj.Rows(row).Cells(col).Style.BackColor = Colour
    End Sub
    Public Sub CellForeColor(ByVal row As Integer, ByVal col As Integer, ByVal Colour As Color)
        GObj.Rows(row).Cells(col).Style.ForeColor = Colour
    End Sub

    Public Sub ColForeColor(ByVal Col As Integer, ByVal Colour As Color)
        GObj.Columns(Col).DefaultCellStyle.ForeColor = Colour
    End Sub
    ''' <summary>
    ''' Negative counts are ignored and 0 is raised to 1, as in the constructors.
    ''' </summary>
    Public Sub SetRows(ByVal Rows As Integer)
        If Rows > -1 Then
            GObj.RowCount = IIf(Rows = 0, 1, Rows)
        End If
    End Sub
    Public Sub SetColumns(ByVal Column As Integer)
        GObj.ColumnCount = Column
    End Sub
    ''' <summary>
    ''' Column 0 is never converted because the test starts at 1. The checkbox column is inserted at
    ''' col, which pushes the old column to col + 1, and that one is then removed, so the count
    ''' stays the same. For example, col 2 of 4 leaves 4 columns with a checkbox at 2.
    ''' </summary>
    Public Sub Set_CheckedColumn(ByVal col As Integer)
        If col > 0 And col < (GObj.ColumnCount) Then
            Dim rColumn As New DataGridViewCheckBoxColumn
            With rColumn
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                .FlatStyle = FlatStyle.Standard
                .CellTemplate = New DataGridViewCheckBoxCell()
            End With
            GObj.Columns.Insert(col, rColumn)
            GObj.Columns.RemoveAt(col + 1)
        End If


    End Sub
    ''' <summary>
    ''' Same insert-then-remove swap as Set_CheckedColumn but with no range check. Items are read
    ''' from a one-based Collection, and the width is copied from the old column before it is
    ''' removed.
    ''' </summary>
    Public Sub Create_ComboBox(ByVal col As Integer, ByRef rValues As Collection)
        Dim rColumn As New DataGridViewComboBoxColumn
        With rColumn
            Dim i As Integer
            For i = 1 To rValues.Count
                .Items.Add(rValues.Item(i))
            Next
            .DropDownWidth = GObj.Columns(col).Width
            .Width = GObj.Columns(col).Width
            .MaxDropDownItems = 3
            .FlatStyle = FlatStyle.Flat
        End With
        GObj.Columns.Insert(col, rColumn)
        GObj.Columns.RemoveAt(col + 1)
    End Sub

    Public Sub Create_CheckBox(ByVal col As Integer)
        Dim rColumn As New DataGridViewCheckBoxColumn
        With rColumn
            .Width = GObj.Columns(col).Width
            .FlatStyle = FlatStyle.Flat
        End With
        GObj.Columns.Insert(col, rColumn)
        GObj.Columns.RemoveAt(col + 1)
    End Sub

    Private Sub Clear()
        GObj.Rows.Clear()
    End Sub
    ''' <summary>
    ''' Exchanges the text of two rows column by column through a temporary string; with src 2 and
    ''' trget 5, row 5's old values end up in row 2. The Double indexes are converted to Integer
    ''' when passed on.
    ''' </summary>
    Public Sub Swap(ByVal src As Double, ByVal trget As Double)
        Dim x As Integer = 0
        Dim Str As String = ""
        For x = 0 To GObj.ColumnCount - 1
            Str = GetText(x, src)
            SetText(GetText(x, trget), x, src)
            SetText(Str, x, trget)
        Next
   
    End Sub
    Public Sub RowHeight(ByVal row As Integer, ByVal rHeight As Double)
        GObj.Rows(row).Height = rHeight
    End Sub
    Public Sub RowHeight(ByVal rHeight As Double)
        GObj.RowTemplate.Height = rHeight
    End Sub
    ''' <summary>
    ''' Adding rows is switched on only for this call, so AllowUserToAddRows ends False whatever it
    ''' was before.
    ''' </summary>
    Public Sub RowAdd()
        GObj.AllowUserToAddRows = True
        GObj.Rows.Add()
        GObj.AllowUserToAddRows = False
    End Sub

    ''' <summary>
    ''' This is -1 when the grid shows no new-row placeholder.
    ''' </summary>
    Public Function RowNewIndex() As Integer
        Return GObj.NewRowIndex
    End Function
    ''' <summary>
    ''' With no index given, removes the current row, or does nothing if there is none.
    ''' </summary>
    Public Sub RowRemove(Optional ByVal Row As Integer = -1)
        If Row < 0 AndAlso GObj.CurrentRow Is Nothing Then Exit Sub
        If Row < 0 Then Row = RowIndex()
        GObj.Rows.RemoveAt(Row)
        GObj.Refresh()
    End Sub
    Public Sub ColEditAllow(ByVal col As Integer, Optional ByVal Allow As Boolean = True)
        GObj.Columns(col).ReadOnly = IIf(Allow, False, True)
    End Sub

    ''' <summary>
    ''' A row of -1 writes the column header instead of a cell. For rWidth, -1 leaves the column
    ''' alone, 0 hides it, and any other value sets the width and shows it.
    ''' </summary>
    Public Sub SetText(ByVal rValue As String, ByVal rCol As Integer, Optional ByVal rRow As Integer = -1, Optional ByVal rWidth As Double = -1)
        If rRow > -1 Then
            GObj.Rows(rRow).Cells(rCol).Value = rValue
        Else
            GObj.Columns(rCol).HeaderText = rValue
        End If
        If rWidth > -1 Then
            If rWidth = 0 Then
                GObj.Columns(rCol).Visible = False
            Else
                GObj.Columns(rCol).Width = rWidth
                GObj.Columns(rCol).Visible = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Row -1 returns the header. A cell's Value is returned converted to String, so an empty cell
    ''' can come back as Nothing.
    ''' </summary>
    Public Function GetText(ByVal rCol As Integer, Optional ByVal rRow As Integer = -1) As String
        If rRow > -1 Then
            Return GObj.Rows(rRow).Cells(rCol).Value
        Else
            Return GObj.Columns(rCol).HeaderText
        End If
    End Function
    Public Sub AllowUserAddRow(ByVal Allow As Boolean)
        GObj.AllowUserToAddRows = Allow
    End Sub

    ''' <summary>
    ''' Finds the first visible column and selects that cell in RowIndex; if every column is hidden,
    ''' the loop ends at Columns.Count and this step is skipped.
    ''' </summary>
    Public Sub RowsSelected(ByVal RowIndex As Integer, Optional ByVal RowEnd As Integer = -1, Optional ByVal rSelect As Boolean = True)

        Dim i As Integer
        For i = 0 To GObj.Columns.Count - 1
            If GObj.Columns(i).Visible Then Exit For
        Next
        If Not i = GObj.Columns.Count Then GObj.Rows(RowIndex).Cells(i).Selected = True

        ' With RowEnd set, RowIndex is deselected and then set to rSelect along with RowEnd; rows
        ' between the two are not touched.
        If RowEnd > -1 Then
            GObj.Rows(RowIndex).Selected = False
            GObj.Rows(RowIndex).Selected = rSelect
            GObj.Rows(RowEnd).Selected = rSelect
        Else
            GObj.Rows(RowIndex).Selected = rSelect
        End If
    End Sub
    Public Sub ColSelected(ByVal ColIndex As Integer, Optional ByVal rSelect As Boolean = True)
        GObj.Columns(ColIndex).Selected = rSelect
    End Sub
    ''' <summary>
    ''' Any exception while reading CurrentRow, including having no current row, yields 0, so
    ''' callers cannot tell row 0 from no selection.
    ''' </summary>
    Public Function RowIndex() As Integer

        Try
            Return GObj.CurrentRow.Index
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function ColIndex() As Integer
        Try
            Return GObj.CurrentCell.ColumnIndex
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The count includes the new-row placeholder when AllowUserToAddRows is True.
    ''' </summary>
    Public Function Rows() As Integer
        Return GObj.Rows.Count

    End Function
    Public Function Columns() As Integer
        Return GObj.Columns.Count
    End Function
    Public Sub RowWrapMode(Optional ByVal WrapMode As DataGridViewTriState = DataGridViewTriState.NotSet)
        GObj.RowTemplate.DefaultCellStyle.WrapMode = WrapMode
    End Sub
    Public Sub RowAlign(Optional ByVal Alignment As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleLeft)
        GObj.RowTemplate.DefaultCellStyle.Alignment = Alignment
    End Sub
    Public Sub Dispose()
        GObj.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the query into a table object on the given ODBC connection, copies it into the grid
    ''' through the other Fill, then disposes the table.
    ''' </summary>
    Public Sub Fill(ByVal Qry As String, ByVal CNN As Odbc.OdbcConnection)
        Dim rS As New JALRIVIATable
        rS.OpenTable(Qry, CNN)
        Fill(rS)
        rS.Dispose()
    End Sub
    ''' <summary>
    ''' Clears the grid and sizes it to the source's row count, then writes each source cell to the
    ''' same row and column index. The grid needs at least as many columns as the source.
    ''' </summary>
    Public Sub Fill(ByRef rS As JALRIVIATable)
        Dim i, J As Integer
        Dim Str As String
        GObj.Rows.Clear()
        If rS.Rows.Count > 0 Then
            GObj.RowCount = rS.Rows.Count
            For i = 0 To rS.Rows.Count - 1

                For J = 0 To rS.Columns.Count - 1
                    Str = ""
                    ' Null dates stay empty. Other types use ToString, where DBNull gives an empty
                    ' string.
                    If UCase(Trim(rS.Columns(J).DataType.Name)) = "DATETIME" Then
                        If Not IsDBNull(rS.Rows(i).Item(J)) Then
                            Str = Format(rS.Rows(i).Item(J), "dd-MM-yyyy")
                        End If
                    Else
                        Str = rS.Rows(i).Item(J).ToString
                    End If

                    SetText(Str, J, i)
                Next
            Next
        End If
    End Sub
    Public Sub RowFont(ByVal Row As Integer, Optional ByVal Style As FontStyle = FontStyle.Regular, Optional ByVal Size As Single = -1)
        SetFONT(True, Row, Style, Size)
    End Sub
    Public Sub ColFont(ByVal Col As Integer, Optional ByVal Style As FontStyle = FontStyle.Regular, Optional ByVal Size As Single = -1)
        SetFONT(False, Col, Style, Size)
    End Sub
    ''' <summary>
    ''' A Size of -1 keeps the grid's current font size, and the font family comes from
    ''' DefaultCellStyle. The new Font is disposed only if assigning it fails, and then the error is
    ''' rethrown.
    ''' </summary>
    Private Sub SetFONT(ByVal IsRow As Boolean, ByVal n As Integer, Optional ByVal Style As FontStyle = FontStyle.Regular, Optional ByVal Size As Single = -1)
        If Size = -1 Then
            Size = Val(GObj.Font.Size)
        End If
        Dim FNT As New Font(GObj.DefaultCellStyle.Font.FontFamily, Size, Style)

        Try
            If IsRow Then
                GObj.Rows(n).DefaultCellStyle.Font = FNT
            Else
                GObj.Columns(n).DefaultCellStyle.Font = FNT
            End If
        Catch
            FNT.Dispose()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Aligns both the column's cells and its header.
    ''' </summary>
    Public Sub ColAlignment(ByVal col As Integer, ByVal Aling As DataGridViewContentAlignment)
        GObj.Columns(col).DefaultCellStyle.Alignment = Aling
        GObj.Columns(col).HeaderCell.Style.Alignment = Aling
    End Sub
    Public Sub RowAlignment(ByVal row As Integer, ByVal Aling As DataGridViewContentAlignment)
        GObj.Rows(row).DefaultCellStyle.Alignment = Aling
    End Sub
End Class
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' The process ends at once unless the first argument, split on '#', starts with the fixed
    ''' launch key. The part after the first '#' is read later by UploadFiles as the client code.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Str() As String
        If My.Application.CommandLineArgs.Count = 0 Then
            End

        Else
            Str = Split(My.Application.CommandLineArgs.Item(0), "#")

            If Not Str(0) = "LAUNCH_KEY_PLACEHOLDER" Then End

        End If

        ' Main runs before the upload pass, and UploadFiles ends the process.
        Main()
        UploadFiles()

    End Sub


    Sub UploadFiles()
        Dim rS As New JALRIVIATable
        ' Selects filings for four fixed year values whose ItrvPDF flag is 0 or null and whose
        ' code has a FILING entry with a non-empty Name1, ordered by company name and then year.
        rS.OpenTable("Select Code,year,Pan,Comp_Name  from assessee1 where (ItrvPDF=0 or ItrvPDF is Null) and (year='2016-17' or year='2017-18' or Year='2018-19' or year='2019-20' ) and code in (Select Code from Misc_Items Where Name1<>'' and Type='FILING') order by comp_name,Year", dCompany)
        If rS.Rows.Count > 0 Then
            Dim i As Integer
            Dim rFile As System.IO.FileInfo

            For i = 0 To rS.Rows.Count - 1
                ' The local file is expected under Glserver\ITRV\ as the PAN followed directly by
                ' the year; rows without that file are skipped and keep their flag unset.
                rFile = New System.IO.FileInfo(Glserver + "\ITRV\" + rS.Rows(i).Item("PAN").ToString & rS.Rows(i).Item("Year") & ".pdf")
                If rFile.Exists Then
                    Dim rFilenm As String = ""
                    If My.Application.CommandLineArgs.Count >= 0 Then
                        rFilenm = Glserver + "\ITRV\" + rS.Rows(i).Item("PAN").ToString & rS.Rows(i).Item("Year") & ".pdf"

                        Dim str() As String = Split(My.Application.CommandLineArgs.Item(0), "#")
                        ' The argument must contain '#', or index 1 is out of range.
                        Dim ClCode As String = str(1)
                        ' The client folder is created before the upload so that the target path
                        ' exists.
                        CreateFTPDirectory(ClCode)
                        Dim DirInfo() As String = rFilenm.Split("\"c)
                        Dim Fnm As String = DirInfo(UBound(DirInfo))
                        ' The uploaded name differs from the local one: a PAN of ABC with year Y
                        ' gives ABC_Y_ITRV.pdf.
                        Fnm = rS.Rows(i).Item("PAN").ToString + "_" & rS.Rows(i).Item("Year") & "_ITRV.pdf"
                        ' UploadFile throws if the transfer fails, which stops the loop before the
                        ' flag below is set.
                        My.Computer.Network.UploadFile(rFilenm, FtpUri("ftp://backup.example/" + ClCode + "/" + Fnm), "FTP_USER_PLACEHOLDER", "FTP_PASSWORD_PLACEHOLDER")

                        ' Marking the row keeps later runs from uploading it again, and the update
                        ' matches on Code alone. Single quotes in the code are doubled so they
                        ' stay inside the SQL literal.
                        ExecuteSQL("Update assessee1 Set ItrvPDF=1 Where Code='" + Replace(rS.Rows(i).Item("Code").ToString, "'", "''") + "'", dCompany)

                    Else
                        End
                    End If

                End If
            Next
        End If
        End
    End Sub
    ' Settings.ini [FTP] Host, where set, takes the place of the FTP host (e.g. 127.0.0.1:2121, a server on this machine).
    Private Function FtpUri(ByVal Uri As String) As String
        Dim h As String = New clsIniFile With {.INIFileName = Application.StartupPath & "\Settings.ini"}.GetValue("FTP", "Host")
        Return If(h = "", Uri, Replace(Uri, "backup.example", h))
    End Function
    ''' <summary>
    ''' Sends one FTP MakeDirectory request for the client folder, using passive, binary,
    ''' non-keep-alive settings. On Error sends any failure, such as a folder that already exists,
    ''' to Err1. The function therefore returns True either way, and the caller goes on to upload.
    ''' </summary>
    Private Function CreateFTPDirectory(ByVal DFnm As String)
        On Error GoTo Err1
        Dim rUri As String = FtpUri("ftp://backup.example/")
        Dim rFile As String = DFnm + "/"
        Dim rUser1 As String = "FTP_USER_PLACEHOLDER"
        Dim rPass1 As String = "FTP_PASSWORD_PLACEHOLDER"
        Dim ftprequest As Net.FtpWebRequest = Net.FtpWebRequest.Create(New Uri(rUri & rFile))
        Dim ftpFileStream As System.IO.Stream
        Dim request = DirectCast(Net.FtpWebRequest.Create(New Uri(rUri & rFile)), System.Net.FtpWebRequest)
        request.Method = System.Net.WebRequestMethods.Ftp.MakeDirectory
        request.Credentials = New System.Net.NetworkCredential(rUser1, rPass1)
        request.UsePassive = True
        request.UseBinary = True
        request.KeepAlive = False
        Dim response = DirectCast(request.GetResponse(), System.Net.FtpWebResponse)
        ftpFileStream = response.GetResponseStream
        ftpFileStream.Close()
        response.Close()
Err1:
        Return True
    End Function

End Class
