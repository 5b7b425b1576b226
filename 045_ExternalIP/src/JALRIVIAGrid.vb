''' <summary>
''' Wraps a DataGridView passed in by the caller and adds index-based helpers for layout, styling,
''' cell text, row handling and filling from a JALRIVIATable. All state lives in the wrapped grid,
''' GObj. The constructors that take column counts go through SETGrid, which clears rows and sets
''' columns, headers, row height and add-row behaviour, and then the constructor applies the
''' read-only and selection rules. Set_ColumnType stores a column kind as a numeric string in the
''' column's Tag, and Get_ColumnType reads it back as a name. SetText and GetText use a row of -1 to
''' mean the column header, and Fill and Swap are built on them.
''' </summary>
Class JALRIVIAGrid
    ''' <summary>
    ''' Every constructor replaces this initial grid with the one passed in.
    ''' </summary>
    Private GObj As New DataGridView 'Make the private object

#Region "constructor - new"

    ''' <summary>
    ''' Values start at 1, so a Tag that reads as 0 maps to no type in Get_ColumnType.
    ''' </summary>
    Enum ColType
        Col_Date = 1
        Col_Number
        Col_String
    End Enum

    Enum rPoperty
        BackColor = 1
        ForeColor
    End Enum

    ''' <summary>
    ''' Wraps the grid as it is, without changing its layout.
    ''' </summary>
    Public Sub New(ByRef GridObj As DataGridView)
        GObj = GridObj
    End Sub

    Public Sub New(ByRef GridObj As DataGridView, ByVal rRows As Integer)
        GObj = GridObj
        GObj.Rows.Clear()
        ' A request for 0 rows still gives one row.
        GObj.RowCount = IIf(rRows = 0, 1, rRows)
    End Sub

    Public Sub New(ByRef GridObj As DataGridView, _
                   ByVal rCols As Integer, ByVal rRows As Integer, _
                   Optional ByVal rHeader As Boolean = True, _
                   Optional ByVal rReadOnly As Boolean = True, _
                   Optional ByVal AllowUserAddRow As Boolean = True, _
                   Optional ByVal rHeight As Double = 15)
        ' SETGrid takes rHeader before AllowUserAddRow, and rReadOnly is applied only after it
        ' returns.
        SETGrid(GridObj, rCols, rRows, rHeader, AllowUserAddRow, rHeight)

        GObj.ReadOnly = rReadOnly
        ' A read-only grid selects whole rows, and an editable grid selects single cells.
        GObj.SelectionMode = IIf(rReadOnly, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
    End Sub

    ''' <summary>
    ''' Here rReadOnly comes before rHeader, the reverse of the previous overload. Grid-level
    ''' ReadOnly stays False so the per-column settings decide. Every column takes rReadOnly, then
    ''' each listed index is forced read-only, and indexes outside the column range are skipped.
    ''' </summary>
    Public Sub New(ByRef GridObj As DataGridView, _
   ByVal rCols As Integer, ByVal rRows As Integer, ByVal rReadOnlyCols() As Integer, _
   Optional ByVal rReadOnly As Boolean = True, Optional ByVal rHeader As Boolean = True, _
   Optional ByVal AllowUserAddRow As Boolean = True, Optional ByVal rHeight As Double = 15)
        Dim Col As Integer
        Dim ROCol As Integer
        SETGrid(GridObj, rCols, rRows, rHeader, AllowUserAddRow, rHeight)

        GObj.SelectionMode = DataGridViewSelectionMode.CellSelect
        GObj.ReadOnly = False
        For Col = 0 To GObj.Columns.Count - 1
            GObj.Columns.Item(Col).ReadOnly = rReadOnly
        Next
        For Col = 0 To rReadOnlyCols.Length - 1
            ROCol = rReadOnlyCols(Col)
            If (ROCol > -1 And ROCol < GObj.Columns.Count) Then
                GObj.Columns.Item(ROCol).ReadOnly = True
            End If
        Next
    End Sub


    Private Sub SETGrid(ByRef GridObj As DataGridView, ByVal rCols As Integer, Optional ByVal rRows As Integer = -1, Optional ByVal rHeader As Boolean = True, _
    Optional ByVal AllowUserAddRow As Boolean = True, Optional ByVal rHeight As Double = 15)
        GObj = GridObj
        GObj.Rows.Clear()
        GObj.MultiSelect = False
        GObj.ColumnCount = rCols
        GObj.ColumnHeadersVisible = rHeader
        GObj.RowHeadersVisible = False
        ' Two pixels are added, so the default 15 gives rows 17 high.
        GObj.RowTemplate.Height = rHeight + 2
        GObj.RowTemplate.Resizable = DataGridViewTriState.False
        GObj.AllowUserToAddRows = AllowUserAddRow
        ' The rows are cleared again after the template changes, so rows created by RowCount below
        ' are built from the new template.
        GObj.Rows.Clear()
        ' The default -1 leaves the grid with no rows, and 0 still becomes one row.
        If rRows > -1 Then
            GObj.RowCount = IIf(rRows = 0, 1, rRows)
        End If
    End Sub

#End Region

#Region "Color"

    Public Sub Set_ColumnType(ByVal Cols() As Integer, ByVal rType As ColType)
        Dim IVal As Integer
        For IVal = 0 To Cols.Length - 1
            If (Cols(IVal) >= 0 And Cols(IVal) < GObj.Columns.Count) Then
                ' The enum number is stored as text; for example, Col_Number becomes "2".
                GObj.Columns.Item(Cols(IVal)).Tag = CType(CInt(rType), String)
            End If
        Next
    End Sub

    Public Sub Set_ColumnType(ByVal Col As Integer, ByVal rType As ColType)
        If (Col >= 0 And Col < GObj.Columns.Count) Then
            GObj.Columns.Item(Col).Tag = CType(CInt(rType), String)
        End If
    End Sub

    Public Function Get_ColumnType(ByVal col As Integer) As String
        Dim Val As Double
        Dim rr As String = ""
        ' A Tag whose value is not 1, 2 or 3 gives an empty string.
        Val = Microsoft.VisualBasic.Val(GObj.Columns.Item(col).Tag)
        If Val = 1 Then
            rr = "DATE"
        ElseIf Val = 2 Then
            rr = "NUMBER"
        ElseIf Val = 3 Then
            rr = "STRING"
        End If
        Return rr
    End Function

    'Set color to the selected row.

    Public Sub RowBackColor(ByVal Row As Integer, ByVal Colour As Color)
        ' A cell's own Style takes precedence over a row's DefaultCellStyle, which takes
        ' precedence over a column's, so CellBackColor and CellForeColor override these row and
        ' column colours.
        GObj.Rows.Item(Row).DefaultCellStyle.BackColor = Colour
    End Sub

    Public Sub RowForeColor(ByVal Row As Integer, ByVal Colour As Color)
        GObj.Rows.Item(Row).DefaultCellStyle.ForeColor = Colour
    End Sub


    Public Sub ColBackColor(ByVal Col As Integer, ByVal Colour As Color)
        GObj.Columns.Item(Col).DefaultCellStyle.BackColor = Colour
    End Sub
    Public Sub CellBackColor(ByVal row As Integer, ByVal col As Integer, ByVal Colour As Color)
        GObj.Rows.Item(row).Cells.Item(col).Style.BackColor() = Colour
    End Sub
    Public Sub CellForeColor(ByVal row As Integer, ByVal col As Integer, ByVal Colour As Color)
        GObj.Rows.Item(row).Cells.Item(col).Style.ForeColor = Colour
    End Sub

    Public Sub ColForeColor(ByVal Col As Integer, ByVal Colour As Color)
        GObj.Columns.Item(Col).DefaultCellStyle.ForeColor = Colour
    End Sub

#End Region

#Region "Rows"

    Public Sub SetRows(ByVal Rows As Integer)
        ' A negative count is ignored, and 0 becomes one row.
        If Rows > -1 Then
            GObj.RowCount = IIf(Rows = 0, 1, Rows)
        End If
    End Sub
    Public Sub SetColumns(ByVal Column As Integer)
        GObj.ColumnCount = Column
    End Sub

    Public Sub Set_CheckedColumn(ByVal col As Integer)
        ' Add checkbox column to DatagridView object

        Dim DGV As System.Windows.Forms.DataGridViewCheckBoxColumn
        ' The test col > 0 excludes index 0, so the first column cannot become a check box here,
        ' unlike with Create_CheckBox.
        If col > 0 And col < GObj.ColumnCount Then
            DGV = New System.Windows.Forms.DataGridViewCheckBoxColumn()
            With DGV
                .AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
                .FlatStyle = FlatStyle.Standard
                .CellTemplate = New System.Windows.Forms.DataGridViewCheckBoxCell()
            End With
            ' Add the checkbox column to the DataGridView control.
            GObj.Columns.Insert(col, DGV)
            ' Inserting at col pushes the old column to col + 1, and removing it leaves the new
            ' column in its place; the old header text is not carried over.
            GObj.Columns.RemoveAt(col + 1)

        End If
    End Sub

    Public Sub Create_ComboBox(ByVal col As Integer, ByRef rValues As Collection)
        ' Add ComboBox column to DatagridView object

        Dim DGV As New System.Windows.Forms.DataGridViewComboBoxColumn()
        Dim i As Integer
        With DGV
            ' A VB Collection is indexed from 1.
            For i = 1 To rValues.Count
                .Items.Add(rValues.Item(i))
            Next
            ' The widths are read from the column being replaced before it is removed.
            .DropDownWidth = GObj.Columns(col).Width
            .Width = GObj.Columns(col).Width
            .MaxDropDownItems = 3
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat
        End With
        ' Add the combobox column to the DataGridView control.
        GObj.Columns.Insert(col, DGV)
        GObj.Columns.RemoveAt(col + 1)
    End Sub

    Public Sub Create_CheckBox(ByVal col As Integer)
        ' Add CheckBox column to DatagridView object

        Dim DGV As New System.Windows.Forms.DataGridViewCheckBoxColumn()
        With DGV
            .Width = GObj.Columns(col).Width
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat
        End With
        ' Add the checkbox column to the DataGridView control.
        GObj.Columns.Insert(col, DGV)
        GObj.Columns.RemoveAt(col + 1)
    End Sub
    Private Sub Clear()
        GObj.Rows.Clear()
    End Sub
    ''' <summary>
    ''' Exchanges the cell text of two rows column by column through GetText and SetText, so the
    ''' values come back as strings; the width argument -1 leaves column widths alone.
    ''' </summary>
    Public Sub Swap(ByVal src As Double, ByVal trget As Double)
        Dim Col As Integer = 0
        Dim Text As String = ""
        For Col = 0 To GObj.ColumnCount - 1
            Text = GetText(Col, src)
            SetText(GetText(Col, trget), Col, src, -1)
            SetText(Text, Col, trget, -1)
        Next
    End Sub

    Public Sub RowHeight(ByVal row As Integer, ByVal rHeight As Double)
        GObj.Rows.Item(row).Height = rHeight
    End Sub

    Public Sub RowHeight(ByVal rHeight As Double)
        GObj.RowTemplate.Height = rHeight
    End Sub


    Public Sub RowAdd()
        GObj.AllowUserToAddRows = True
        GObj.Rows.Add()
        ' AllowUserToAddRows is left False afterwards, whatever it was before the call.
        GObj.AllowUserToAddRows = False
    End Sub

    Public Function RowNewIndex() As Integer
        ' The index is -1 when the grid shows no new-row placeholder.
        Return GObj.NewRowIndex
    End Function


    Public Sub RowRemove(Optional ByVal Row As Integer = -1)
        ' A negative row means the current row; with none, nothing is removed.
        If Row < 0 AndAlso GObj.CurrentRow Is Nothing Then Exit Sub
        ' The guard above ensures a current row exists, so the 0 fallback in RowIndex is not
        ' reached here.
        If Row < 0 Then Row = RowIndex()
        GObj.Rows.RemoveAt(Row)
        GObj.Refresh()
    End Sub

#End Region

#Region "Columns"

    Public Sub ColEditAllow(ByVal col As Integer, Optional ByVal Allow As Boolean = True)
        ' Allow maps to its inverse, because the column property is ReadOnly.
        GObj.Columns(col).ReadOnly = IIf(Allow, False, True)
    End Sub


#End Region

#Region "TEXT"

    Public Sub SetText(ByVal rValue As String, ByVal rCol As Integer, Optional ByVal rRow As Integer = -1, Optional ByVal rWidth As Double = -1)
        ' For example, SetText("Name", 2, -1, 0) sets column 2's header and then hides that
        ' column.
        If rRow > -1 Then
            GObj.Item(rCol, rRow).Value = rValue
        Else
            GObj.Columns(rCol).HeaderText = rValue
        End If
        ' A width of -1 leaves the column as it is, 0 hides it, and any positive value sets the
        ' width and shows the column.
        If rWidth > -1 Then
            If rWidth = 0 Then
                GObj.Columns(rCol).Visible = False
            Else
                GObj.Columns(rCol).Width = rWidth
                GObj.Columns(rCol).Visible = True
            End If
        End If
    End Sub


    Public Function GetText(ByVal rCol As Integer, Optional ByVal rRow As Integer = -1) As String
        If rRow > -1 Then
            Return CType(GObj.Item(rCol, rRow).Value, String)
        Else
            Return GObj.Columns(rCol).HeaderText
        End If
    End Function


    Public Sub AllowUserAddRow(ByVal Allow As Boolean)
        GObj.AllowUserToAddRows = Allow
    End Sub

    Public Sub RowsSelected(ByVal RowIndex As Integer, _
    Optional ByVal RowEnd As Integer = -1, Optional ByVal rSelect As Boolean = True)

        Dim Col As Integer
        ' Finds the first visible column; if none is visible, Col ends equal to the column count
        ' and no cell is selected.
        For Col = 0 To GObj.Columns.Count - 1
            If GObj.Columns(Col).Visible Then Exit For
        Next

        If Col <> GObj.Columns.Count Then
            GObj.Rows(RowIndex).Cells(Col).Selected = True
        End If

        ' With a range, only the two end rows change, not the rows between them; the start row is
        ' cleared first and then set to rSelect.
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

#End Region

#Region "Rows || Columns "

    Public Function RowIndex() As Integer
        Dim Cel As Integer
        Try
            ' Without a current row, this throws and the Catch returns 0, so 0 also means no
            ' selection.
            Cel = GObj.CurrentRow.Index
        Catch ex As Exception
            Cel = 0
        End Try
        Return Cel
    End Function
    Public Function ColIndex() As Integer
        Dim Col As Integer
        Try
            Col = GObj.CurrentCell.ColumnIndex
        Catch ex As Exception
            Col = 0
        End Try
        Return Col
    End Function
    Public Function Rows() As Integer
        ' The count includes the new-row placeholder when users may add rows.
        Return GObj.Rows.Count
    End Function
    Public Function Columns() As Integer
        Return GObj.Columns.Count
    End Function


#End Region

#Region "WORDWarp"

    Public Sub RowWrapMode(Optional ByVal WrapMode As DataGridViewTriState = DataGridViewTriState.NotSet)
        ' Template settings apply only to rows created afterwards.
        GObj.RowTemplate.DefaultCellStyle.WrapMode = WrapMode
    End Sub

    Public Sub RowAlign(Optional ByVal Alignment As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleLeft)
        GObj.RowTemplate.DefaultCellStyle.Alignment = Alignment
    End Sub


#End Region

#Region "Fill With Data"

    Public Sub Dispose()
        ' Disposes the wrapped grid itself, not only this wrapper.
        GObj.Dispose()
    End Sub

    Public Sub Fill(ByVal Qry As String, ByVal CNN As Odbc.OdbcConnection)
        Dim Rst As New JALRIVIATable
        Rst.OpenTable(Qry, CNN)
        Fill(Rst)
        ' The temporary table is disposed after its rows have been copied into the grid.
        Rst.Dispose()
    End Sub
    Public Sub Fill(ByRef rS As JALRIVIATable)
        Dim Col As Integer
        Dim Row As Integer
        Dim Val As String
        ' The grid is cleared first, so an empty result leaves no rows, unlike SetRows, which
        ' keeps one row.
        GObj.Rows.Clear()
        If rS.Rows.Count > 0 Then
            GObj.RowCount = rS.Rows.Count
            For Row = 0 To rS.Rows.Count - 1
                ' Each result column writes to the grid column at the same index; columns are not
                ' created here.
                For Col = 0 To rS.Columns.Count - 1
                    Val = ""
                    ' Dates become text with two-digit day, two-digit month and four-digit year
                    ' joined by dashes; a null date stays empty, and other types use ToString,
                    ' where a null gives an empty string.
                    If UCase(Trim(rS.Columns(Col).DataType.Name)) = "DATETIME" Then
                        If Not IsDBNull(rS.Rows(Row).Item(Col)) Then
                            Val = Format(rS.Rows(Row).Item(Col), "dd-MM-yyyy")
                        End If
                    Else
                        Val = rS.Rows(Row).Item(Col).ToString
                    End If
                    SetText(Val, Col, Row)
                Next
            Next
        End If
    End Sub

#End Region

#Region "FONT "

    Public Sub RowFont(ByVal Row As Integer, Optional ByVal Style As Drawing.FontStyle = FontStyle.Regular, Optional ByVal Size As Single = -1)
        SetFONT(True, Row, Style, Size)
    End Sub
    Public Sub ColFont(ByVal Col As Integer, Optional ByVal Style As Drawing.FontStyle = FontStyle.Regular, Optional ByVal Size As Single = -1)
        SetFONT(False, Col, Style, Size)
    End Sub


    Private Sub SetFONT(ByVal IsRow As Boolean, _
    ByVal n As Integer, Optional ByVal Style As Drawing.FontStyle = FontStyle.Regular, _
    Optional ByVal Size As Single = -1)
        Dim F As Font
        ' Size -1 takes the grid font's size, while the font family comes from the default cell
        ' style.
        If Size = -1 Then Size = Val(GObj.Font.Size)
        F = New Font(GObj.DefaultCellStyle.Font.FontFamily, Size, Style)
        Try
            If IsRow Then
                GObj.Rows(n).DefaultCellStyle.Font = F
            Else
                GObj.Columns(n).DefaultCellStyle.Font = F
            End If
        Catch
            ' If the assignment fails, the new font is disposed and the original exception is
            ' rethrown.
            F.Dispose()
            Throw
        End Try
    End Sub

#End Region

#Region "Column || Row Alignment"
    Public Sub ColAlignment(ByVal col As Integer, ByVal Aling As DataGridViewContentAlignment)
        GObj.Columns(col).DefaultCellStyle.Alignment = Aling
        ' The header cell takes the same alignment as the column's cells.
        GObj.Columns(col).HeaderCell.Style.Alignment = Aling
    End Sub
    Public Sub RowAlignment(ByVal row As Integer, ByVal Aling As DataGridViewContentAlignment)
        GObj.Rows(row).DefaultCellStyle.Alignment = Aling
    End Sub

#End Region

End Class
