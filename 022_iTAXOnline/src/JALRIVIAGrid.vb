' Wraps one DataGridView so forms can set it up, style it, read and write cells and load query
' results through short calls. The constructors hand the grid to SETGrid, which sets column count,
' header visibility, row height and add-row permission. They then apply read-only and selection
' rules. A column's data type is kept as a numeric string in its Tag. Typed columns, such as
' checkbox and combo columns, replace a plain column by inserting at its index and removing the
' one pushed to the next index. Fill copies a JALRIVIATable into the cells by position.
Imports Microsoft.SqlServer

Friend Class JALRIVIAGrid
    ''' <summary>
    ''' Every member acts on this grid. Each constructor replaces the initial instance with the grid
    ''' passed in.
    ''' </summary>
    Private GObj As New System.Windows.Forms.DataGridView
    Enum ColType
        Col_Date = 1
        Col_Number = 2
        Col_String = 3
    End Enum
    Enum rPoperty
        BackColor = 1
        ForeColor = 2
    End Enum
    Public Sub New(ByRef GridObj As System.Windows.Forms.DataGridView)
        GObj = GridObj
    End Sub
    Public Sub New(ByRef GridObj As System.Windows.Forms.DataGridView, ByVal rRows As Integer)
        GObj = GridObj
        GObj.Rows.Clear()
        ' A requested row count of 0 is raised to 1, here and in SETGrid and SetRows.
        GObj.RowCount = IIf(rRows = 0, 1, rRows)
    End Sub
    Public Sub New(ByRef GridObj As System.Windows.Forms.DataGridView, ByVal rCols As Integer, ByVal rRows As Integer, Optional ByVal rHeader As Boolean = True, Optional ByVal rReadOnly As Boolean = True, Optional ByVal AllowUserAddRow As Boolean = True, Optional ByVal rHeight As Double = 15)
        SETGrid(GridObj, rCols, rRows, rHeader, AllowUserAddRow, rHeight)
        GObj.ReadOnly = rReadOnly
        ' Read-only grids select whole rows, while editable grids select single cells.
        GObj.SelectionMode = IIf(rReadOnly, System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect, System.Windows.Forms.DataGridViewSelectionMode.CellSelect)
    End Sub
    Public Sub New(ByRef GridObj As System.Windows.Forms.DataGridView, ByVal rCols As Integer, ByVal rRows As Integer, ByVal rReadOnlyCols() As Integer, Optional ByVal rReadOnly As Boolean = True, Optional ByVal rHeader As Boolean = True, Optional ByVal AllowUserAddRow As Boolean = True, Optional ByVal rHeight As Double = 15)
        SETGrid(GridObj, rCols, rRows, rHeader, AllowUserAddRow, rHeight)
        GObj.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        ' The grid itself stays editable so that the per-column flags decide. Every column takes
        ' rReadOnly, then each listed index is forced read-only. With 3 columns and rReadOnlyCols
        ' {0, 5}, only column 0 is forced, because 5 is out of range and is ignored.
        GObj.ReadOnly = False
        For A As Integer = 0 To GObj.Columns.Count - 1
            GObj.Columns(A).ReadOnly = rReadOnly
        Next
        For A As Integer = 0 To rReadOnlyCols.Length - 1
            Dim sS As Integer = rReadOnlyCols(A)
            If sS > -1 And sS < GObj.Columns.Count Then
                GObj.Columns(sS).ReadOnly = True
            End If
        Next
    End Sub
    Private Sub SETGrid(ByRef GridObj As System.Windows.Forms.DataGridView, ByVal rCols As Integer, Optional ByVal rRows As Integer = -1, Optional ByVal rHeader As Boolean = True, Optional ByVal AllowUserAddRow As Boolean = True, Optional ByVal rHeight As Double = 15)
        GObj = GridObj
        GObj.Rows.Clear()
        GObj.MultiSelect = False
        GObj.ColumnCount = rCols
        ' -1 leaves the row count as it is.
        If rRows > -1 Then GObj.RowCount = IIf(rRows = 0, 1, rRows)
        GObj.ColumnHeadersVisible = rHeader
        GObj.RowHeadersVisible = False
        ' Two pixels are added to the requested height, so the default 15 gives rows 17 high.
        GObj.RowTemplate.Height = rHeight + 2
        GObj.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.False
        GObj.AllowUserToAddRows = AllowUserAddRow
        GObj.Rows.Clear()
    End Sub
    Public Sub Set_ColumnType(ByVal Cols() As Integer, ByVal rType As ColType)
        For A As Integer = 0 To Cols.Length - 1
            ' The enum's number is stored as text, so Col_Number puts "2" in the Tag. Out-of-range
            ' indexes are ignored.
            If Cols(A) >= 0 And Cols(A) < GObj.Columns.Count Then GObj.Columns(Cols(A)).Tag = CStr(CInt(rType))
        Next
    End Sub
    Public Sub Set_ColumnType(ByVal Col As Integer, ByVal rType As ColType)
        If Col >= 0 And Col < GObj.Columns.Count Then GObj.Columns(Col).Tag = CStr(CInt(rType))
    End Sub
    Function Get_ColumnType(ByVal col As Integer) As String
        Dim xVal As String = ""
        ' Tags other than 1, 2 or 3 give back an empty string.
        Select Case Val(GObj.Columns(col).Tag)
            Case 1
                xVal = "DATE"
            Case 2
                xVal = "NUMBER"
            Case 3
                xVal = "STRING"
        End Select
        Return xVal
    End Function
    Sub RowBackColor(ByVal Row As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Rows(Row).DefaultCellStyle.BackColor = Colour
    End Sub
    Sub RowForeColor(ByVal Row As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Rows(Row).DefaultCellStyle.ForeColor = Colour
    End Sub
    Sub ColBackColor(ByVal Col As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Columns(Col).DefaultCellStyle.BackColor = Colour
    End Sub
    Sub CellBackColor(ByVal row As Integer, ByVal col As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Rows(row).Cells(col).Style.BackColor = Colour
    End Sub
    Sub CellForeColor(ByVal row As Integer, ByVal col As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Rows(row).Cells(col).Style.ForeColor = Colour
    End Sub
    Sub ColForeColor(ByVal Col As Integer, ByVal Colour As System.Drawing.Color)
        GObj.Columns(Col).DefaultCellStyle.ForeColor = Colour
    End Sub
    Sub SetRows(ByVal Rows As Integer)
        If Rows > -1 Then GObj.RowCount = IIf(Rows = 0, 1, Rows)
    End Sub
    Sub SetColumns(ByVal Column As Integer)
        GObj.ColumnCount = Column
    End Sub
    Sub Set_CheckedColumn(ByVal col As Integer)
        ' Column 0 is never converted here, because the test requires col > 0.
        If col > 0 And col < GObj.ColumnCount Then
            Dim oS As New System.Windows.Forms.DataGridViewCheckBoxColumn
            With oS
                .AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
                .FlatStyle = System.Windows.Forms.FlatStyle.Standard
                .CellTemplate = New System.Windows.Forms.DataGridViewCheckBoxCell
            End With
            ' Inserting at col pushes the old column to col + 1, which is then removed. The new
            ' column takes its place, but its header text and values are not carried over.
            GObj.Columns.Insert(col, oS)
            GObj.Columns.RemoveAt(col + 1)
        End If
    End Sub
    Sub Create_ComboBox(ByVal col As Integer, ByRef rValues As Collection)
        Dim oS As New System.Windows.Forms.DataGridViewComboBoxColumn
        With oS
            ' Collection indexes start at 1, hence the loop bounds.
            For A As Integer = 1 To rValues.Count
                .Items.Add(rValues(A))
            Next
            ' The width is read from the column about to be replaced, so the combo column keeps
            ' the same width.
            .DropDownWidth = GObj.Columns(col).Width
            .Width = GObj.Columns(col).Width
            .MaxDropDownItems = 3
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat
        End With
        GObj.Columns.Insert(col, oS)
        GObj.Columns.RemoveAt(col + 1)
    End Sub
    Sub Create_CheckBox(ByVal col As Integer)
        Dim oS As New System.Windows.Forms.DataGridViewCheckBoxColumn
        With oS
            .Width = GObj.Columns(col).Width
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat
        End With
        GObj.Columns.Insert(col, oS)
        GObj.Columns.RemoveAt(col + 1)
    End Sub
    Private Sub Clear()
        GObj.Rows.Clear()
    End Sub
    ''' <summary>
    ''' The loop variable is passed as the column index and src and trget as row indexes. Swap(1, 3)
    ''' therefore exchanges the values of rows 1 and 3 in every column.
    ''' </summary>
    Sub Swap(ByVal src As Double, ByVal trget As Double)
        Dim row As Integer = 0
        Dim mCaption As String = ""
        For row = 0 To GObj.ColumnCount - 1
            mCaption = GetText(row, src)
            SetText(GetText(row, trget), row, src)
            SetText(mCaption, row, trget)
        Next
    End Sub
    Sub RowHeight(ByVal row As Integer, ByVal rHeight As Double)
        GObj.Rows(row).Height = rHeight
    End Sub
    Sub RowHeight(ByVal rHeight As Double)
        GObj.RowTemplate.Height = rHeight
    End Sub
    Sub RowAdd()
        ' Rows.Add runs with user row-adding enabled, and the grid is always left with
        ' AllowUserToAddRows set to False afterwards.
        GObj.AllowUserToAddRows = True
        GObj.Rows.Add()
        GObj.AllowUserToAddRows = False
    End Sub
    Function RowNewIndex() As Integer
        Return GObj.NewRowIndex
    End Function
    Sub RowRemove(Optional ByVal Row As Integer = -1)
        ' With no index given, the current row is removed. If there is no current row, the call
        ' does nothing.
        If Row < 0 AndAlso GObj.CurrentRow Is Nothing Then Exit Sub
        If Row < 0 Then Row = RowIndex()
        GObj.Rows.RemoveAt(Row)
        GObj.Refresh()
    End Sub
    Sub ColEditAllow(ByVal col As Integer, Optional ByVal Allow As Boolean = True)
        GObj.Columns(col).ReadOnly = IIf(Allow, False, True)
    End Sub
    Sub SetText(ByVal rValue As String, ByVal rCol As Integer, Optional ByVal rRow As Integer = -1, Optional ByVal rWidth As Double = -1)
        ' rRow -1 targets the column header instead of a cell.
        If rRow > -1 Then
            GObj.Rows(rRow).Cells(rCol).Value = rValue
        Else
            GObj.Columns(rCol).HeaderText = rValue
        End If
        ' rWidth -1 leaves the column alone, 0 hides it, and any positive value sets the width and
        ' makes it visible.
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
    ''' rRow -1 reads the header text. Otherwise the cell value is converted to String on return.
    ''' </summary>
    Function GetText(ByVal rCol As Integer, Optional ByVal rRow As Integer = -1) As String
        If rRow > -1 Then
            Return GObj.Rows(rRow).Cells(rCol).Value
        Else
            Return GObj.Columns(rCol).HeaderText
        End If
    End Function
    Sub AllowUserAddRow(ByVal Allow As Boolean)
        GObj.AllowUserToAddRows = Allow
    End Sub
    Sub RowsSelected(ByVal RowIndex As Integer, Optional ByVal RowEnd As Integer = -1, Optional ByVal rSelect As Boolean = True)
        Dim gCol As Integer
        ' Finds the first visible column. When none is visible, gCol ends equal to the column
        ' count and no cell is selected.
        For gCol = 0 To GObj.Columns.Count - 1
            If GObj.Columns(gCol).Visible = True Then Exit For
        Next
        If gCol <> GObj.Columns.Count Then GObj.Rows(RowIndex).Cells(gCol).Selected = True
        ' When RowEnd is given, only the two rows RowIndex and RowEnd are selected, not the rows
        ' between them. The start row is cleared first, then set to rSelect.
        If RowEnd > -1 Then
            GObj.Rows(RowIndex).Selected = False
            GObj.Rows(RowIndex).Selected = rSelect
            GObj.Rows(RowEnd).Selected = rSelect
        Else
            GObj.Rows(RowIndex).Selected = rSelect
        End If
    End Sub
    Sub ColSelected(ByVal ColIndex As Integer, Optional ByVal rSelect As Boolean = True)
        GObj.Columns(ColIndex).Selected = rSelect
    End Sub
    Function RowIndex() As Integer
        Try
            ' With no current row the exception is caught and 0 is returned, the same value as the
            ' first row.
            RowIndex = GObj.CurrentRow.Index
        Catch ex As Exception
            ' Falls back to row 0 when there is no current row, because reading its Index throws.
            RowIndex = 0
        End Try
    End Function
    Function ColIndex() As Integer
        Try
            ColIndex = GObj.CurrentCell.ColumnIndex
        Catch ex As Exception
            ColIndex = 0
        End Try
    End Function
    Function Rows() As Integer
        Rows = GObj.Rows.Count
    End Function
    Function Columns() As Integer
        Columns = GObj.Columns.Count
    End Function
    Sub RowWrapMode(Optional ByVal WrapMode As System.Windows.Forms.DataGridViewTriState = System.Windows.Forms.DataGridViewTriState.NotSet)
        GObj.RowTemplate.DefaultCellStyle.WrapMode = WrapMode
    End Sub
    Sub RowAlign(Optional ByVal Alignment As System.Windows.Forms.DataGridViewContentAlignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft)
        GObj.RowTemplate.DefaultCellStyle.Alignment = Alignment
    End Sub
    Sub Dispose()
        GObj.Dispose()
    End Sub
    Sub Fill(ByVal Qry As String, ByVal CNN As System.Data.Odbc.OdbcConnection)
        Dim rS As New JALRIVIATable
        ' The query runs through JALRIVIATable on the given connection, the overload below fills
        ' the grid, and the table is disposed afterwards.
        rS.OpenTable(Qry, CNN)
        Fill(rS)
        rS.Dispose()
    End Sub
    Sub Fill(ByRef rS As JALRIVIATable)
        GObj.Rows.Clear()
        If rS.Rows.Count > 0 Then
            ' Table column B goes to grid column B, so the grid needs at least as many columns as
            ' the result set.
            GObj.RowCount = rS.Rows.Count
            For A As Integer = 0 To rS.Rows.Count - 1
                For B As Integer = 0 To rS.Columns.Count - 1
                    Dim [CStr] As String = ""
                    ' DateTime columns show as dd-MM-yyyy, and null dates become empty text. All
                    ' other values use ToString.
                    If UCase(Trim(rS.Columns(B).DataType.Name)) = "DATETIME" Then
                        If Not IsDBNull(rS.Rows(A)(B)) Then [CStr] = Format(rS.Rows(A)(B), "dd-MM-yyyy")
                    Else
                        [CStr] = rS.Rows(A)(B).ToString
                    End If
                    SetText([CStr], B, A)
                Next
            Next
        End If
    End Sub
    Sub RowFont(ByVal Row As Integer, Optional ByVal Style As System.Drawing.FontStyle = FontStyle.Regular, Optional ByVal Size As Single = -1)
        SetFONT(True, Row, Style, Size)
    End Sub
    Sub ColFont(ByVal Col As Integer, Optional ByVal Style As System.Drawing.FontStyle = FontStyle.Regular, Optional ByVal Size As Single = -1)
        SetFONT(False, Col, Style, Size)
    End Sub
    Private Sub SetFONT(ByVal IsRow As Boolean, ByVal n As Integer, Optional ByVal Style As System.Drawing.FontStyle = FontStyle.Regular, Optional ByVal Size As Single = -1)
        ' Size -1 means the grid's own font size is kept. The font family always comes from the
        ' default cell style.
        If Size = -1 Then Size = Val(GObj.Font.Size)
        Dim Font As New System.Drawing.Font(GObj.DefaultCellStyle.Font.FontFamily, Size, Style)
        Try
            If IsRow = True Then
                GObj.Rows(n).DefaultCellStyle.Font = Font
            Else
                GObj.Columns(n).DefaultCellStyle.Font = Font
            End If
        Catch
            ' The new font is disposed only when assigning it fails, and the error is then
            ' rethrown.
            Font.Dispose()
            Throw
        End Try
    End Sub
    Sub ColAlignment(ByVal col As Integer, ByVal Aling As System.Windows.Forms.DataGridViewContentAlignment)
        GObj.Columns(col).DefaultCellStyle.Alignment = Aling
        ' The alignment applies to the column's header cell as well as its data cells.
        GObj.Columns(col).HeaderCell.Style.Alignment = Aling
    End Sub
    Sub RowAlignment(ByVal row As Integer, ByVal Aling As System.Windows.Forms.DataGridViewContentAlignment)
        GObj.Rows(row).DefaultCellStyle.Alignment = Aling
    End Sub
End Class
