' Wraps one DataGridView in GObj and works on it through integer column and row indexes. The
' constructors size the grid, set header visibility and row height, and choose read-only and
' selection behaviour. The helpers then style, read, write and resize rows, columns and cells. A
' row of -1 in the text helpers means the column header. Fill loads rows from a JALRIVIATable,
' writing every value as text through SetText.
Option Strict On
Option Explicit On 

Friend Class MDAGrid
    ''' <summary>
    ''' The constructors replace this with the grid passed in, so every method acts on the caller's
    ''' grid rather than on this initial instance.
    ''' </summary>
    Dim GObj As New system.windows.forms.DataGridView
    Public Sub New(ByRef GridObj As system.windows.forms.DataGridView)
        GObj = GridObj
    End Sub
    ''' <summary>
    ''' A row count of 0 is raised to 1, so the grid always has at least one row here.
    ''' </summary>
    Public Sub New(ByRef GridObj As system.windows.forms.DataGridView, ByVal rRows As Integer)
        GObj = GridObj
        GObj.Rows.Clear()
        GObj.RowCount = CInt(IIf(rRows = 0, 1, rRows))
    End Sub
    ''' <summary>
    ''' Read-only grids get full-row selection and editable grids get single-cell selection.
    ''' </summary>
    Public Sub New(ByRef GridObj As system.windows.forms.DataGridView, ByVal rCols As Integer, ByVal rRows As Integer, Optional ByVal rHeader As Boolean = True, Optional ByVal rReadOnly As Boolean = True, Optional ByVal AllowUserAddRow As Boolean = True, Optional ByVal rHeight As Double = 15)
        SETGrid(GridObj, rCols, rRows, rHeader, AllowUserAddRow, rHeight)
        GObj.ReadOnly = rReadOnly
        GObj.SelectionMode = CType(IIf(rReadOnly = True, windows.forms.DataGridViewSelectionMode.FullRowSelect, windows.forms.DataGridViewSelectionMode.CellSelect), windows.forms.DataGridViewSelectionMode)
    End Sub
    ''' <summary>
    ''' Each column first takes the rReadOnly setting, and then the listed indexes are forced
    ''' read-only. Indexes outside the column range are ignored: with 3 columns and rReadOnlyCols
    ''' {0, 5}, only column 0 is forced.
    ''' </summary>
    Public Sub New(ByRef GridObj As system.windows.forms.DataGridView, ByVal rCols As Integer, ByVal rRows As Integer, ByVal rReadOnlyCols() As Integer, Optional ByVal rReadOnly As Boolean = True, Optional ByVal rHeader As Boolean = True, Optional ByVal AllowUserAddRow As Boolean = True, Optional ByVal rHeight As Double = 15)
        Dim i, X As Integer
        SETGrid(GridObj, rCols, rRows, rHeader, AllowUserAddRow, rHeight)
        GObj.SelectionMode = windows.forms.DataGridViewSelectionMode.CellSelect
        GObj.ReadOnly = False
        For X = 0 To GObj.Columns.Count - 1
            GObj.Columns(X).ReadOnly = rReadOnly
        Next
        For i = 0 To (rReadOnlyCols.Length - 1)
            X = rReadOnlyCols(i)
            If X > -1 And X < GObj.Columns.Count Then GObj.Columns(X).ReadOnly = True
        Next
    End Sub
    ''' <summary>
    ''' A row count of -1 leaves RowCount untouched. Row height is rHeight plus 2 pixels, so the
    ''' default 15 gives 17. Users cannot resize rows, and row headers are always hidden.
    ''' </summary>
    Private Sub SETGrid(ByRef GridObj As system.windows.forms.DataGridView, ByVal rCols As Integer, Optional ByVal rRows As Integer = -1, Optional ByVal rHeader As Boolean = True, Optional ByVal AllowUserAddRow As Boolean = True, Optional ByVal rHeight As Double = 15)
        GObj = GridObj
        GObj.Rows.Clear()
        GObj.MultiSelect = False
        GObj.ColumnCount = rCols
        If rRows > -1 Then GObj.RowCount = CInt(IIf(rRows = 0, 1, rRows))
        GObj.ColumnHeadersVisible = rHeader
        GObj.RowHeadersVisible = False
        GObj.RowTemplate.Height = CInt(rHeight + 2)
        GObj.RowTemplate.Resizable = windows.forms.DataGridViewTriState.[False]
        GObj.AllowUserToAddRows = AllowUserAddRow
        GObj.Rows.Clear()
    End Sub
    Enum ColType
        Col_Date = 1
        Col_Number = 2
        Col_String = 3
    End Enum
    Enum rPoperty
        BackColor = 1
        ForeColor = 2
    End Enum
    ''' <summary>
    ''' The type is stored in the column Tag as the enum's number in text form, for example
    ''' Col_Number gives "2". Get_ColumnType reads it back.
    ''' </summary>
    Public Sub Set_ColumnType(ByVal Cols() As Integer, ByVal rType As ColType)
        Dim i As Integer
        For i = 0 To (Cols.Length - 1)
            If Cols(i) >= 0 And Cols(i) < GObj.Columns.Count Then GObj.Columns(Cols(i)).Tag = CType(rType, String)
        Next
    End Sub
    Public Sub Set_ColumnType(ByVal Col As Integer, ByVal rType As ColType)
        If Col >= 0 And Col < GObj.Columns.Count Then GObj.Columns(Col).Tag = CType(rType, String)
    End Sub
    ''' <summary>
    ''' Tag values 1, 2 and 3 map to DATE, NUMBER and STRING. Any other value returns an empty
    ''' string.
    ''' </summary>
    Public Function Get_ColumnType(ByVal col As Integer) As String
        Dim Value As Double
        Get_ColumnType = ""
        Value = Val(GObj.Columns(col).Tag)
        If Value = 1 Then Get_ColumnType = "DATE" Else If Value = 2 Then Get_ColumnType = "NUMBER" Else If Value = 3 Then Get_ColumnType = "STRING"
    End Function

    Public Sub RowBackColor(ByVal Row As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Rows(Row).DefaultCellStyle.BackColor = Colour
    End Sub
    Public Sub RowForeColor(ByVal Row As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Rows(Row).DefaultCellStyle.ForeColor = Colour
    End Sub
    Public Sub ColBackColor(ByVal Col As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Columns(Col).DefaultCellStyle.BackColor = Colour
    End Sub
    Public Sub CellBackColor(ByVal row As Integer, ByVal col As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Rows(row).Cells(col).Style.BackColor = Colour
    End Sub
    Public Sub CellForeColor(ByVal row As Integer, ByVal col As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Rows(row).Cells(col).Style.ForeColor = Colour
    End Sub
    Public Sub ColForeColor(ByVal Col As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Columns(Col).DefaultCellStyle.ForeColor = Colour
    End Sub
    Public Sub SetRows(ByVal Rows As Integer)
        If Rows > -1 Then GObj.RowCount = CInt(IIf(Rows = 0, 1, Rows))
    End Sub
    Public Sub SetColumns(ByVal Column As Integer)
        GObj.ColumnCount = Column
    End Sub
    ''' <summary>
    ''' Only indexes from 1 to ColumnCount - 1 are converted, so column 0 can never become a
    ''' checkbox here. The new column is inserted at col, which pushes the old column to col + 1,
    ''' where it is then removed.
    ''' </summary>
    Public Sub Set_CheckedColumn(ByVal col As Integer)
        Dim CB As New windows.forms.DataGridViewCheckBoxColumn
        If col > 0 And col < GObj.ColumnCount Then
            With CB
                .AutoSizeMode = windows.forms.DataGridViewAutoSizeColumnMode.DisplayedCells
                .FlatStyle = windows.forms.FlatStyle.Standard
                .CellTemplate = New windows.forms.DataGridViewCheckBoxCell()
            End With
            GObj.Columns.Insert(col, CB)
            GObj.Columns.RemoveAt(col + 1)
        End If
    End Sub
    ''' <summary>
    ''' rValues is a VB Collection and is read from index 1. The new combo column takes the old
    ''' column's width and shows at most 3 items before scrolling. It replaces the old column by the
    ''' same insert-then-remove step.
    ''' </summary>
    Public Sub Create_ComboBox(ByVal col As Integer, ByRef rValues As Collection)
        Dim SelBd As New DataGridViewComboBoxColumn()
        Dim i As Integer
        With SelBd
            For i = 1 To rValues.Count
                .Items.Add(rValues(i))
            Next
            .DropDownWidth = GObj.Columns(col).Width
            .Width = GObj.Columns(col).Width
            .MaxDropDownItems = 3
            .FlatStyle = FlatStyle.Flat
        End With
        GObj.Columns.Insert(col, SelBd)
        GObj.Columns.RemoveAt(col + 1)
    End Sub
    Public Sub Create_CheckBox(ByVal col As Integer)
        Dim SelBd As New System.Windows.Forms.DataGridViewCheckBoxColumn
        With SelBd
            .Width = GObj.Columns(col).Width
            .FlatStyle = FlatStyle.Flat
        End With
        GObj.Columns.Insert(col, SelBd)
        GObj.Columns.RemoveAt(col + 1)
    End Sub
    Private Sub Clear()
        GObj.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Each cell of the two rows is exchanged through GetText and SetText, so the swapped values
    ''' are stored back as strings. The Double indexes are converted with CInt, which rounds, so 2.5
    ''' becomes 2.
    ''' </summary>
    Public Sub Swap(ByVal src As Double, ByVal trget As Double)
        Dim i As Integer = 0
        Dim GridSWap As String = ""
        Dim sCol As Integer

        For sCol = 0 To GObj.ColumnCount - 1
            GridSWap = GetText(sCol, CInt(src))
            SetText(GetText(sCol, CInt(trget)), sCol, CInt(src))
            SetText(GridSWap, sCol, CInt(trget))
        Next
    End Sub
    Public Sub RowHeight(ByVal row As Integer, ByVal rHeight As Double)
        GObj.Rows(row).Height = CInt(rHeight)
    End Sub
    Public Sub RowHeight(ByVal rHeight As Double)
        GObj.RowTemplate.Height = CInt(rHeight)
    End Sub
    ''' <summary>
    ''' User row-adding is switched on only so that Rows.Add works, and it is left off afterwards
    ''' whatever it was before.
    ''' </summary>
    Public Sub RowAdd()
        GObj.AllowUserToAddRows = True
        GObj.Rows.Add()
        GObj.AllowUserToAddRows = False
    End Sub
    Public Function RowNewIndex() As Integer
        RowNewIndex = GObj.NewRowIndex
    End Function
    Public Sub RowRemove(Optional ByVal Row As Integer = -1)
        ' A negative row means the current row; with none, nothing is removed.
        If Row < 0 AndAlso GObj.CurrentRow Is Nothing Then Exit Sub
        If Row < 0 Then Row = RowIndex()
        GObj.Rows.RemoveAt(Row)
        GObj.Refresh()
    End Sub
    ''' <summary>
    ''' Allow True makes the column editable and False makes it read-only.
    ''' </summary>
    Public Sub ColEditAllow(ByVal col As Integer, Optional ByVal Allow As Boolean = True)
        GObj.Columns(col).ReadOnly = CBool(IIf(Allow = True, False, True))
    End Sub
    ''' <summary>
    ''' rWidth -1 leaves the width alone, 0 hides the column, and any positive width sets it and
    ''' makes the column visible.
    ''' </summary>
    Public Sub SetText(ByVal rValue As String, ByVal rCol As Integer, Optional ByVal rRow As Integer = -1, Optional ByVal rWidth As Double = -1)
        If rRow > -1 Then GObj.Rows(rRow).Cells(rCol).Value = rValue Else GObj.Columns(rCol).HeaderText = rValue
        '----------------------- set header width and visibility
        If rWidth > -1 Then
            If rWidth = 0 Then
                GObj.Columns(rCol).Visible = False
            Else
                GObj.Columns(rCol).Width = CInt(rWidth)
                GObj.Columns(rCol).Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same convention as SetText, where a row of -1 reads the header text. An empty cell
    ''' comes back through CStr.
    ''' </summary>
    Public Function GetText(ByVal rCol As Integer, Optional ByVal rRow As Integer = -1) As String
        If rRow > -1 Then GetText = CStr(GObj.Rows(rRow).Cells(rCol).Value) Else GetText = GObj.Columns(rCol).HeaderText
    End Function

    Public Sub AllowUserAddRow(ByVal Allow As Boolean)
        GObj.AllowUserToAddRows = Allow
    End Sub

    ''' <summary>
    ''' The current cell is placed on the first visible column of RowIndex, and this step is skipped
    ''' when no column is visible. When RowEnd is given, only the two end rows are set and the rows
    ''' between them are not selected.
    ''' </summary>
    Public Sub RowsSelected(ByVal RowIndex As Integer, Optional ByVal RowEnd As Integer = -1, Optional ByVal rSelect As Boolean = True)
        '---------------------------- Allow multiple rows selested
        Dim i As Integer = 0
        For i = 0 To (GObj.Columns.Count - 1)
            If GObj.Columns(i).Visible = True Then Exit For
        Next
        '------------------------------ put selection on
        If Not (i = GObj.Columns.Count) Then GObj.Rows(RowIndex).Cells(i).Selected = True
        If RowEnd > -1 Then
            '---------------------------- Select grid row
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
    ''' When there is no current row the exception is caught and 0 is returned, which cannot be told
    ''' apart from the first row.
    ''' </summary>
    Public Function RowIndex() As Integer
        RowIndex = 0
        Try
            RowIndex = GObj.CurrentRow.Index
        Catch ex As Exception
            RowIndex = 0
        End Try
    End Function
    ''' <summary>
    ''' When there is no current cell, 0 is returned, the same as for the first column.
    ''' </summary>
    Public Function ColIndex() As Integer
        ColIndex = 0
        Try
            ColIndex = GObj.CurrentCell.ColumnIndex
        Catch ex As Exception
            ColIndex = 0
        End Try
    End Function
    ''' <summary>
    ''' When user row-adding is on, this count includes the grid's blank new-row placeholder.
    ''' </summary>
    Public Function Rows() As Integer
        Rows = GObj.Rows.Count
    End Function
    Public Function Columns() As Integer
        Columns = GObj.Columns.Count
    End Function
    Public Sub RowWrapMode(Optional ByVal WrapMode As windows.forms.DataGridViewTriState = windows.forms.DataGridViewTriState.NotSet)
        GObj.RowTemplate.DefaultCellStyle.WrapMode = WrapMode
    End Sub
    Public Sub RowAlign(Optional ByVal Alignment As windows.forms.DataGridViewContentAlignment = windows.forms.DataGridViewContentAlignment.MiddleLeft)
        GObj.RowTemplate.DefaultCellStyle.Alignment = Alignment
    End Sub
    Public Sub Dispose()
        GObj.Dispose()
    End Sub
    ''' <summary>
    ''' The table is opened with the query, copied into the grid and disposed, so no reference to it
    ''' is kept.
    ''' </summary>
    Public Sub Fill(ByVal Qry As String, ByVal CNN As System.Data.Odbc.OdbcConnection)
        Dim rS As New JALRIVIATable
        rS.OpenTable(Qry, CNN)
        Fill(rS)
        rS.Dispose()
    End Sub
    ''' <summary>
    ''' The grid is cleared first, so an empty result leaves it with no rows. Its column count must
    ''' already cover the table's columns, because values are written by index. DateTime columns are
    ''' written as dd-MM-yyyy with nulls left empty, and every other value is written through
    ''' ToString.
    ''' </summary>
    Public Sub Fill(ByRef rS As JALRIVIATable)
        '----------------------------------------------------------------------------- clear matrix
        Dim Col, Row As Integer, Value As String
        GObj.Rows.Clear()
        '------------------------------------------------------------------------- get data set
        If (rS.Rows.Count > 0) Then
            '---------------------------------------------------- make matrix sizes
            GObj.RowCount = rS.Rows.Count
            For Row = 0 To rS.Rows.Count - 1
                For Col = 0 To rS.Columns.Count - 1
                    Value = ""
                    If UCase(Trim(rS.Columns(Col).DataType.Name)) = "DATETIME" Then
                        If Not IsDBNull(rS.Rows(Row)(Col)) Then Value = Format(rS.Rows(Row)(Col), "dd-MM-yyyy")
                    Else
                        Value = rS.Rows(Row)(Col).ToString()
                    End If
                    Me.SetText(Value, Col, Row)
                Next
            Next
        End If
    End Sub

    Public Sub RowFont(ByVal Row As Integer, Optional ByVal Style As Drawing.FontStyle = Drawing.FontStyle.Regular, Optional ByVal Size As Single = -1)
        SetFONT(True, Row, Style, Size)
    End Sub
    Public Sub ColFont(ByVal Col As Integer, Optional ByVal Style As Drawing.FontStyle = Drawing.FontStyle.Regular, Optional ByVal Size As Single = -1)
        SetFONT(False, Col, Style, Size)
    End Sub
    ''' <summary>
    ''' A size of -1 means the grid's own font size is used. The font family always comes from the
    ''' grid's default cell style, and only the style and size vary.
    ''' </summary>
    Private Sub SetFONT(ByVal IsRow As Boolean, ByVal n As Integer, Optional ByVal Style As Drawing.FontStyle = Drawing.FontStyle.Regular, Optional ByVal Size As Single = -1)
        Dim TxtFont As Drawing.Font
        '-------------------------------------------------------------------- Set base font size if none is given
        If Size = -1 Then Size = CSng(Val(GObj.Font.Size))
        '-------------------------------------------------------------------- change the font
        TxtFont = New Drawing.Font(GObj.DefaultCellStyle.Font.FontFamily, Size, Style)
        If IsRow Then
            GObj.Rows(n).DefaultCellStyle.Font = TxtFont
        Else
            GObj.Columns(n).DefaultCellStyle.Font = TxtFont
        End If
    End Sub

    ''' <summary>
    ''' The alignment is applied to the header cell as well, so the heading lines up with the data.
    ''' </summary>
    Public Sub ColAlignment(ByVal col As Integer, ByVal Aling As windows.forms.DataGridViewContentAlignment)
        GObj.Columns(col).DefaultCellStyle.Alignment = Aling
        GObj.Columns(col).HeaderCell.Style.Alignment = Aling
    End Sub
    Public Sub RowAlignment(ByVal row As Integer, ByVal Aling As windows.forms.DataGridViewContentAlignment)
        GObj.Rows(row).DefaultCellStyle.Alignment = Aling
    End Sub
End Class
