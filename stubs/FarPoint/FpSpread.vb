' Stands in for FarPoint Spread for Windows Forms (the control), written from this project's
' callers. The active sheet is shown in a DataGridView in virtual mode: its first column holds the
' row headings, the others the sheet's columns with their labels as headings and the cells' back
' colours and notes. A tab strip under the grid has a tab per sheet. A right click on a heading
' sorts or filters the rows shown (AllowAutoSort, AllowAutoFilter).

Namespace FarPoint.Win.Spread

    ''' <summary>
    ''' Every change to a sheet or setting calls SheetChanged, which starts a 50 ms timer. Its tick
    ''' runs Sync, which rebuilds the tab pages, adds grid columns or replaces the grid when columns
    ''' must go, and builds _view, the sheet rows left after filtering and sorting. The virtual-mode
    ''' grid events then map each grid row through SheetRow to its sheet row to fetch, store, colour
    ''' and tip cells.
    ''' </summary>
    Public Class FpSpread
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        Private WithEvents _grid As DataGridView
        Private WithEvents _tabs As New TabControl
        Private ReadOnly _menu As New ContextMenuStrip
        Private WithEvents _tip As New ToolTip
        Private _view As List(Of Integer)
        Private _activeSheetIndex As Integer
        Private WithEvents _syncTimer As New Timer With {.Interval = 50}
        Private _syncing As Boolean
        Private _interfaceRenderer As EnhancedInterfaceRenderer
        Private _tipText As String

        Public Event CellDoubleClick As EventHandler(Of CellClickEventArgs)
        Public Event TextTipFetch As EventHandler(Of TextTipFetchEventArgs)

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            Sheets = New SheetList(Me)
            _tabs.Dock = DockStyle.Bottom
            _tabs.Alignment = TabAlignment.Bottom
            _tabs.Height = 24
            _tip.OwnerDraw = True
            Controls.Add(_tabs)
            NewGrid()
            ResetSettings()
        End Sub

        ' Also when columns go: Mono's grid keeps the first column it scrolled to, and paints past the last one.
        Private Sub NewGrid()
            Dim old As DataGridView = _grid
            _grid = New DataGridView
            _grid.Dock = DockStyle.Fill
            _grid.VirtualMode = True
            _grid.RowHeadersVisible = False
            _grid.AllowUserToAddRows = False
            _grid.AllowUserToDeleteRows = False
            _grid.AllowUserToResizeRows = False
            _grid.ShowCellToolTips = False
            _grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            _grid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft ' CellHorizontalAlignment.Left
            Controls.Add(_grid)
            Controls.SetChildIndex(_grid, 0)
            If old IsNot Nothing Then Controls.Remove(old) : old.Dispose()
        End Sub

        Public ReadOnly Property Sheets As SheetList
        ''' <summary>
        ''' AllowDragDrop, TextTipPolicy, TabStripPolicy and TabStripInsertTab are only stored and
        ''' reset, and no code in this stub reads them, whereas FarPoint uses them to allow dragging
        ''' cells, to choose how text tips appear, to decide when sheet tabs show and to offer a tab
        ''' that inserts a sheet.
        ''' </summary>
        Public Property AllowDragDrop As Boolean
        Public Property CellNoteIndicatorVisible As Boolean
        Public Property TextTipPolicy As TextTipPolicy
        Public Property TextTipAppearance As TipAppearance
        Public Property TabStripPolicy As TabStripPolicy
        Public Property TabStripInsertTab As Boolean

        Public Property InterfaceRenderer As EnhancedInterfaceRenderer
            Get
                Return _interfaceRenderer
            End Get
            Set(value As EnhancedInterfaceRenderer)
                _interfaceRenderer = value : SheetChanged()
            End Set
        End Property

        Public Property ActiveSheetIndex As Integer
            Get
                Return _activeSheetIndex
            End Get
            Set(value As Integer)
                _activeSheetIndex = value : SheetChanged()
            End Set
        End Property

        Public ReadOnly Property ActiveSheet As SheetView
            Get
                Return If(_activeSheetIndex < Sheets.Count, Sheets(_activeSheetIndex), Nothing)
            End Get
        End Property

        ''' <summary>Back to one empty sheet and default settings.</summary>
        Public Sub Reset()
            Sheets.Clear()
            Sheets.AddRange({New SheetView})
            ResetSettings()
        End Sub

        Private Sub ResetSettings()
            _activeSheetIndex = 0
            AllowDragDrop = False
            CellNoteIndicatorVisible = False
            TextTipPolicy = TextTipPolicy.Floating
            TextTipAppearance = New TipAppearance
            _interfaceRenderer = Nothing
            TabStripPolicy = TabStripPolicy.AsNeeded
            TabStripInsertTab = False
            SheetChanged()
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            SheetChanged()
        End Sub

        ''' <summary>A sheet or setting changed: the grid catches up from the message loop, at most every
        ''' 50 ms (each repaint of Mono's grid takes longer the more rows it has).</summary>
        Friend Sub SheetChanged()
            _syncTimer.Start()
        End Sub

        Private Sub _syncTimer_Tick(sender As Object, e As EventArgs) Handles _syncTimer.Tick
            _syncTimer.Stop()
            Sync()
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            Sync()
        End Sub

        Private Sub Sync()
            _syncing = True
            ' Tabs show only when there is more than one sheet, as FarPoint's
            ' TabStripPolicy.AsNeeded does; TabStripPolicy.Always or Never makes no difference
            ' here.
            _tabs.Visible = Sheets.Count > 1
            Do While _tabs.TabPages.Count > Sheets.Count
                _tabs.TabPages.RemoveAt(_tabs.TabPages.Count - 1)
            Loop
            For i As Integer = 0 To Sheets.Count - 1
                If i = _tabs.TabPages.Count Then _tabs.TabPages.Add("")
                If _tabs.TabPages(i).Text <> Sheets(i).SheetName Then _tabs.TabPages(i).Text = Sheets(i).SheetName
            Next
            If _activeSheetIndex < _tabs.TabPages.Count AndAlso _tabs.SelectedIndex <> _activeSheetIndex Then _tabs.SelectedIndex = _activeSheetIndex
            Dim s As SheetView = ActiveSheet
            Dim gray As Color = If(s Is Nothing, Color.Empty, s.GrayAreaBackColor)
            If gray.IsEmpty AndAlso _interfaceRenderer IsNot Nothing Then gray = _interfaceRenderer.GrayAreaColor
            gray = If(gray.IsEmpty, SystemColors.ControlDark, gray)
            Dim n As Integer = If(s Is Nothing, 0, s.ColumnCount) + 1
            If _grid.Columns.Count > n Then NewGrid()
            If _grid.BackgroundColor <> gray Then _grid.BackgroundColor = gray
            Do While _grid.Columns.Count < n
                Dim gc As New DataGridViewTextBoxColumn With {.SortMode = DataGridViewColumnSortMode.NotSortable}
                If _grid.Columns.Count = 0 Then
                    gc.Frozen = True
                    gc.ReadOnly = True
                    gc.DefaultCellStyle = New DataGridViewCellStyle With {.BackColor = SystemColors.Control, .SelectionBackColor = SystemColors.Control, .SelectionForeColor = SystemColors.ControlText}
                End If
                _grid.Columns.Add(gc)
            Loop
            If s IsNot Nothing Then
                ShowColumn(_grid.Columns(0), "", s.RowHeader.Columns(0).Width, s.RowHeader.Columns.Default.Resizable, True)
                For j As Integer = 0 To s.ColumnCount - 1
                    Dim c As Column = s.Columns(j)
                    ShowColumn(_grid.Columns(j + 1), c.Label, c.Width, c.Resizable, c.Renderer Is Nothing OrElse c.Renderer.WordWrap)
                Next
                _view = Nothing
                If s.RowFilter.Filters.Count > 0 OrElse s.SortColumn >= 0 Then
                    Dim rows As IEnumerable(Of Integer) = Enumerable.Range(0, s.RowCount).Where(Function(r) Not s.RowFilter.IsRowFilteredOut(r))
                    If s.SortColumn >= 0 Then rows = rows.OrderBy(Function(r) r, Comparer(Of Integer).Create(Function(a, b) CompareCells(s, a, b)))
                    _view = rows.ToList()
                End If
                Dim count As Integer = If(_view Is Nothing, s.RowCount, _view.Count)
                If _grid.RowCount <> count Then _grid.RowCount = count
            Else
                _grid.RowCount = 0
            End If
            _grid.Invalidate()
            _syncing = False
        End Sub

        ' Sets only what differs: each change makes Mono's grid lay out all its rows again.
        Private Shared Sub ShowColumn(gc As DataGridViewColumn, label As String, width As Integer, resizable As Boolean, wrap As Boolean)
            If gc.HeaderText <> label Then gc.HeaderText = label
            width = Math.Max(width, gc.MinimumWidth)
            If gc.Width <> width Then gc.Width = width
            Dim r As DataGridViewTriState = If(resizable, DataGridViewTriState.True, DataGridViewTriState.False)
            If gc.Resizable <> r Then gc.Resizable = r
            Dim w As DataGridViewTriState = If(wrap, DataGridViewTriState.True, DataGridViewTriState.False)
            If gc.HeaderCell.Style.WrapMode <> w Then gc.HeaderCell.Style.WrapMode = w
        End Sub

        Private Shared Function CompareCells(s As SheetView, a As Integer, b As Integer) As Integer
            Dim x As String = s.GetText(a, s.SortColumn), y As String = s.GetText(b, s.SortColumn)
            Dim dx, dy As Double
            Dim result As Integer = If(Double.TryParse(x, dx) AndAlso Double.TryParse(y, dy), dx.CompareTo(dy), String.Compare(x, y, StringComparison.CurrentCultureIgnoreCase))
            Return If(s.SortAscending, result, -result)
        End Function

        ''' <summary>The sheet row shown on a grid row.</summary>
        Private Function SheetRow(gridRow As Integer) As Integer
            If _view Is Nothing Then Return gridRow
            Return If(gridRow >= 0 AndAlso gridRow < _view.Count, _view(gridRow), -1)
        End Function

        Private Sub _grid_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs) Handles _grid.CellValueNeeded
            Dim s As SheetView = ActiveSheet
            Dim r As Integer = SheetRow(e.RowIndex)
            If s Is Nothing OrElse r < 0 Then Return
            If e.ColumnIndex = 0 Then
                Dim label As String = s.GetRowLabel(r)
                e.Value = If(label = "", CStr(r + 1), label)
            Else
                e.Value = s.GetText(r, e.ColumnIndex - 1)
            End If
        End Sub

        Private Sub _grid_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs) Handles _grid.CellValuePushed
            Dim r As Integer = SheetRow(e.RowIndex)
            If e.ColumnIndex > 0 AndAlso r >= 0 Then ActiveSheet.SetValue(r, e.ColumnIndex - 1, e.Value)
        End Sub

        Private Sub _grid_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles _grid.CellFormatting
            Dim r As Integer = SheetRow(e.RowIndex)
            If e.ColumnIndex > 0 AndAlso r >= 0 AndAlso ActiveSheet IsNot Nothing Then e.CellStyle.BackColor = ActiveSheet.ShownBackColor(r, e.ColumnIndex - 1)
        End Sub

        ' A cell with a note gets a red mark in its top right corner.
        Private Sub _grid_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles _grid.CellPainting
            Dim r As Integer = SheetRow(e.RowIndex)
            If Not CellNoteIndicatorVisible OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 1 OrElse r < 0 Then Return
            If ActiveSheet.GetNote(r, e.ColumnIndex - 1) = "" Then Return
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            Dim b As Rectangle = e.CellBounds
            e.Graphics.FillPolygon(Brushes.Red, {New Point(b.Right - 7, b.Top), New Point(b.Right - 1, b.Top), New Point(b.Right - 1, b.Top + 6)})
            e.Handled = True
        End Sub

        ' Hit-tested here: Mono raises no CellDoubleClick for a heading.
        Private Sub _grid_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles _grid.MouseDoubleClick
            Dim hit As DataGridView.HitTestInfo = _grid.HitTest(e.X, e.Y)
            If hit.ColumnIndex < 1 OrElse ActiveSheet Is Nothing Then Return
            If hit.Type = DataGridViewHitTestType.ColumnHeader Then
                ActiveSheet.ActiveColumnIndex = hit.ColumnIndex - 1
                RaiseEvent CellDoubleClick(Me, New CellClickEventArgs(True, -1, hit.ColumnIndex - 1))
            ElseIf hit.Type = DataGridViewHitTestType.Cell Then
                RaiseEvent CellDoubleClick(Me, New CellClickEventArgs(False, SheetRow(hit.RowIndex), hit.ColumnIndex - 1))
            End If
        End Sub

        Private Sub _grid_CurrentCellChanged(sender As Object, e As EventArgs) Handles _grid.CurrentCellChanged
            If _grid.CurrentCell IsNot Nothing AndAlso _grid.CurrentCell.ColumnIndex > 0 Then ActiveSheet.ActiveColumnIndex = _grid.CurrentCell.ColumnIndex - 1
        End Sub

        Private Sub _grid_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles _grid.ColumnWidthChanged
            If _syncing OrElse ActiveSheet Is Nothing Then Return
            If e.Column.Index = 0 Then
                ActiveSheet.RowHeader.Columns(0).Width = e.Column.Width
            Else
                ActiveSheet.Columns(e.Column.Index - 1).Width = e.Column.Width
            End If
        End Sub

        Private Sub _tabs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _tabs.SelectedIndexChanged
            If Not _syncing AndAlso _tabs.SelectedIndex >= 0 Then ActiveSheetIndex = _tabs.SelectedIndex
        End Sub

        ' Right click on a heading: sort by the column, or show only rows holding one of its texts.
        Private Sub _grid_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles _grid.ColumnHeaderMouseClick
            Dim s As SheetView = ActiveSheet
            If e.Button <> MouseButtons.Right OrElse e.ColumnIndex < 1 OrElse s Is Nothing Then Return
            Dim j As Integer = e.ColumnIndex - 1
            _menu.Items.Clear()
            If s.Columns(j).AllowAutoSort Then
                _menu.Items.Add("Sort Ascending", Nothing, Sub() SortBy(s, j, True))
                _menu.Items.Add("Sort Descending", Nothing, Sub() SortBy(s, j, False))
            End If
            If s.Columns(j).AllowAutoFilter Then
                If _menu.Items.Count > 0 Then _menu.Items.Add(New ToolStripSeparator)
                _menu.Items.Add("(All)", Nothing, Sub() FilterBy(s, j, Nothing))
                Dim texts As List(Of String) = Enumerable.Range(0, s.RowCount).Select(Function(r) s.GetText(r, j)).Distinct().OrderBy(Function(t) t).ToList()
                For Each t As String In texts
                    Dim text As String = t
                    CType(_menu.Items.Add(If(t = "", "(Blanks)", t), Nothing, Sub() FilterBy(s, j, text)), ToolStripMenuItem).Checked = s.RowFilter.Filters.ContainsKey(j) AndAlso s.RowFilter.Filters(j) = t
                Next
            End If
            If _menu.Items.Count > 0 Then _menu.Show(_grid, _grid.PointToClient(Cursor.Position))
        End Sub

        Private Sub SortBy(s As SheetView, column As Integer, ascending As Boolean)
            s.SortColumn = column : s.SortAscending = ascending : s.Changed()
        End Sub

        Private Sub FilterBy(s As SheetView, column As Integer, text As String)
            If text Is Nothing Then s.RowFilter.Filters.Remove(column) Else s.RowFilter.Filters(column) = text
            s.Changed()
        End Sub

        ' Tips: a cell's note, or its text when cut off; TextTipFetch may stop either.
        Private Sub _grid_CellMouseEnter(sender As Object, e As DataGridViewCellEventArgs) Handles _grid.CellMouseEnter
            _tip.Hide(_grid)
            Dim r As Integer = SheetRow(e.RowIndex)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 1 OrElse r < 0 OrElse ActiveSheet Is Nothing Then Return
            Dim note As String = ActiveSheet.GetNote(r, e.ColumnIndex - 1)
            Dim text As String = ActiveSheet.GetText(r, e.ColumnIndex - 1)
            If note = "" AndAlso TextRenderer.MeasureText(text, _grid.Font).Width < _grid.Columns(e.ColumnIndex).Width - 4 Then Return
            Dim args As New TextTipFetchEventArgs(note <> "", If(note <> "", note, text).TrimEnd())
            RaiseEvent TextTipFetch(Me, args)
            ' Tips appear whatever TextTipPolicy is, even Off, which in FarPoint shows none.
            If args.ShowTip Then
                Dim p As Point = _grid.PointToClient(Cursor.Position)
                _tipText = args.TipText
                _tip.Show(_tipText, _grid, p.X + 12, p.Y + 18)
            End If
        End Sub

        Private Sub _grid_CellMouseLeave(sender As Object, e As DataGridViewCellEventArgs) Handles _grid.CellMouseLeave
            _tip.Hide(_grid)
        End Sub

        Private Sub _tip_Popup(sender As Object, e As PopupEventArgs) Handles _tip.Popup
            e.ToolTipSize = TextRenderer.MeasureText(_tipText, TextTipAppearance.Font) + New Size(8, 6)
        End Sub

        Private Sub _tip_Draw(sender As Object, e As DrawToolTipEventArgs) Handles _tip.Draw
            Using b As New SolidBrush(TextTipAppearance.BackColor)
                e.Graphics.FillRectangle(b, e.Bounds)
            End Using
            e.Graphics.DrawRectangle(Pens.Gray, New Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width - 1, e.Bounds.Height - 1))
            TextRenderer.DrawText(e.Graphics, e.ToolTipText, TextTipAppearance.Font, New Point(e.Bounds.X + 4, e.Bounds.Y + 3), TextTipAppearance.ForeColor)
        End Sub
    End Class

    Public Class SheetList
        Private ReadOnly _list As New List(Of SheetView)
        Private ReadOnly _owner As FpSpread

        Friend Sub New(owner As FpSpread)
            _owner = owner
        End Sub

        Public Sub AddRange(sheets As SheetView())
            For Each s As SheetView In sheets
                s.Owner = _owner
                _list.Add(s)
            Next
            _owner.SheetChanged()
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As SheetView
            Get
                Return _list(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Friend Sub Clear()
            For Each s As SheetView In _list
                s.Owner = Nothing
            Next
            _list.Clear()
        End Sub
    End Class

End Namespace
