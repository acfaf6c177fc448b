' Stands in for FarPoint Spread for Windows Forms (the sheet model), written from this project's
' callers. A sheet holds its cells (value, note, back colour) keyed by row and column, column and
' row labels, and reads and writes delimited text files. Setting a cell, column or row label past
' the last row or column grows the sheet to hold it.

Imports System.IO
Imports System.Text

Namespace FarPoint.Win.Spread

    Public Class SheetView
        Implements System.ComponentModel.ISupportInitialize

        Private Class CellData
            Public Value As Object
            Public Note As String = ""
            Public BackColor As Color
        End Class

        Private ReadOnly _data As New Dictionary(Of Long, CellData)
        Private ReadOnly _rowLabels As New Dictionary(Of Integer, String)
        Private _rowCount As Integer
        Private _sheetName As String
        Private _grayAreaBackColor As Color
        Private _columns As ColumnList
        Friend Owner As FpSpread
        Friend ActiveColumnIndex As Integer
        Friend SortColumn As Integer
        Friend SortAscending As Boolean

        Public Sub New()
            Rows = New RowList(Me)
            Cells = New SheetCells(Me)
            ColumnHeader = New SheetColumnHeader(Me)
            RowHeader = New SheetRowHeader(Me)
            RowFilter = New SheetRowFilter(Me)
            DefaultStyle = New SheetStyle(Me)
            Reset()
        End Sub

        ''' <summary>Empties the sheet: no rows, no columns, default settings.</summary>
        Public Sub Reset()
            _data.Clear()
            _rowLabels.Clear()
            _rowCount = 0
            _sheetName = "Sheet1"
            _grayAreaBackColor = Color.Empty
            _columns = New ColumnList(Me, True)
            RowHeader.Columns(0).Width = 40
            RowHeader.Columns.Default.Resizable = True
            ColumnHeader.RowCount = 1
            ColumnHeader.DefaultStyle.HorizontalAlignment = CellHorizontalAlignment.Left
            DefaultStyle.BackColor = Color.Empty
            RowFilter.Filters.Clear()
            ColumnHeaderAutoText = HeaderAutoText.Blank
            ColumnHeaderAutoTextIndex = 0
            DataAutoSizeColumns = False
            ReferenceStyle = Model.ReferenceStyle.A1
            ActiveColumnIndex = 0
            SortColumn = -1
            SortAscending = True
            Changed()
        End Sub

        Public Property SheetName As String
            Get
                Return _sheetName
            End Get
            Set(value As String)
                _sheetName = value : Changed()
            End Set
        End Property

        Public Property GrayAreaBackColor As Color
            Get
                Return _grayAreaBackColor
            End Get
            Set(value As Color)
                _grayAreaBackColor = value : Changed()
            End Set
        End Property

        Public Property ReferenceStyle As Model.ReferenceStyle
        Public Property ColumnHeaderAutoText As HeaderAutoText
        Public Property ColumnHeaderAutoTextIndex As Integer
        ''' <summary>Kept for the callers; columns keep the widths set on them (no auto sizing).</summary>
        Public Property DataAutoSizeColumns As Boolean
        Public ReadOnly Property Rows As RowList
        Public ReadOnly Property Cells As SheetCells
        Public ReadOnly Property ColumnHeader As SheetColumnHeader
        Public ReadOnly Property RowHeader As SheetRowHeader
        Public ReadOnly Property RowFilter As SheetRowFilter
        Public ReadOnly Property DefaultStyle As SheetStyle

        Public ReadOnly Property Columns As ColumnList
            Get
                Return _columns
            End Get
        End Property

        Public Property RowCount As Integer
            Get
                Return _rowCount
            End Get
            Set(value As Integer)
                Dim shrink As Boolean = value < _rowCount
                _rowCount = value
                If shrink Then TrimCells()
                Changed()
            End Set
        End Property

        Public Property ColumnCount As Integer
            Get
                Return _columns.Count
            End Get
            Set(value As Integer)
                _columns.Count = value
            End Set
        End Property

        ''' <summary>The column last double-clicked by its heading or holding the current cell.</summary>
        Public ReadOnly Property ActiveColumn As Column
            Get
                Return _columns(ActiveColumnIndex)
            End Get
        End Property

        Public Function GetValue(row As Integer, column As Integer) As Object
            Dim d As CellData = Nothing
            If _data.TryGetValue(Key(row, column), d) Then Return d.Value
            Return Nothing
        End Function

        Public Function GetText(row As Integer, column As Integer) As String
            Dim v As Object = GetValue(row, column)
            Return If(v Is Nothing, "", v.ToString)
        End Function

        Public Sub SetValue(row As Integer, column As Integer, value As Object)
            Item(row, column).Value = value
            Changed()
        End Sub

        Public Sub SetNote(row As Integer, column As Integer, note As String)
            Item(row, column).Note = If(note, "")
            Changed()
        End Sub

        Friend Function GetNote(row As Integer, column As Integer) As String
            Dim d As CellData = Nothing
            If _data.TryGetValue(Key(row, column), d) Then Return d.Note
            Return ""
        End Function

        Friend Function GetBackColor(row As Integer, column As Integer) As Color
            Dim d As CellData = Nothing
            If _data.TryGetValue(Key(row, column), d) Then Return d.BackColor
            Return Color.Empty
        End Function

        Friend Sub SetBackColor(row As Integer, column As Integer, value As Color)
            Item(row, column).BackColor = value
            Changed()
        End Sub

        ''' <summary>The colour a cell shows: its own, else its column's, else the sheet's default.</summary>
        Friend Function ShownBackColor(row As Integer, column As Integer) As Color
            Dim c As Color = GetBackColor(row, column)
            If c.IsEmpty AndAlso column < ColumnCount Then c = _columns(column).BackColor
            If c.IsEmpty Then c = DefaultStyle.BackColor
            Return If(c.IsEmpty, SystemColors.Window, c)
        End Function

        Friend Function GetRowLabel(row As Integer) As String
            Dim s As String = Nothing
            Return If(_rowLabels.TryGetValue(row, s), s, "")
        End Function

        Friend Sub SetRowLabel(row As Integer, label As String)
            If row >= _rowCount Then _rowCount = row + 1
            _rowLabels(row) = label
            Changed()
        End Sub

        ''' <summary>Width that shows the heading (unless ignoreHeaders) and every cell of the column whole.</summary>
        Public Function GetPreferredColumnWidth(column As Integer, ignoreHeaders As Boolean) As Integer
            Dim font As Font = Control.DefaultFont
            Dim w As Integer = If(ignoreHeaders, 0, TextRenderer.MeasureText(_columns(column).Label, font).Width)
            For Each k As Long In _data.Keys
                If (k And &HFFFFFFFFL) = column Then w = Math.Max(w, TextRenderer.MeasureText(GetText(CInt(k >> 32), column), font).Width)
            Next
            Return w
        End Function

        ''' <summary>Replaces the sheet's data with a delimited text file: the first line gives the column
        ''' labels (headers), each further line one row split on columnDelimiter; cellDelimiter, when
        ''' given, encloses each cell. A final empty line is no row.</summary>
        Public Sub LoadTextFile(fileName As String, unformatted As Boolean, headers As Model.IncludeHeaders, rowDelimiter As String, columnDelimiter As String, cellDelimiter As String)
            ' The unformatted and headers arguments are ignored in this stub, which always reads
            ' the first line as column labels; in Spread, headers chooses which header text, if
            ' any, the file holds.
            Dim lines As New List(Of String)(File.ReadAllText(fileName).Split({rowDelimiter}, StringSplitOptions.None))
            If lines(lines.Count - 1) = "" Then lines.RemoveAt(lines.Count - 1)
            Dim rows As List(Of String()) = lines.Select(Function(l) l.Split({columnDelimiter}, StringSplitOptions.None)).ToList()
            _data.Clear()
            _rowLabels.Clear()
            RowFilter.Filters.Clear()
            SortColumn = -1
            _columns.Count = 0
            _columns.Count = If(rows.Count = 0, 0, rows.Max(Function(r) r.Length))
            _rowCount = Math.Max(rows.Count - 1, 0)
            For i As Integer = 0 To rows.Count - 1
                For j As Integer = 0 To rows(i).Length - 1
                    Dim t As String = rows(i)(j)
                    If cellDelimiter <> "" AndAlso t.Length >= 2 * cellDelimiter.Length AndAlso t.StartsWith(cellDelimiter) AndAlso t.EndsWith(cellDelimiter) Then
                        t = t.Substring(cellDelimiter.Length, t.Length - 2 * cellDelimiter.Length)
                    End If
                    If i = 0 Then
                        _columns(j).Label = t
                    ElseIf t <> "" Then
                        Item(i - 1, j).Value = t
                    End If
                Next
            Next
            Changed()
        End Sub

        ''' <summary>Writes the column labels, then every row up to the last one holding a value, each
        ''' cell's text enclosed in cellDelimiter and joined by columnDelimiter, each line ended by
        ''' rowDelimiter.</summary>
        Public Sub SaveTextFile(fileName As String, unformatted As Boolean, headers As Model.IncludeHeaders, rowDelimiter As String, columnDelimiter As String, cellDelimiter As String)
            ' The unformatted and headers arguments are ignored in this stub, which always writes
            ' the column labels as the first line; in Spread, headers chooses which header text,
            ' if any, is written.
            Dim sb As New StringBuilder
            Dim lastRow As Integer = -1
            For Each k As Long In _data.Keys
                If _data(k).Value IsNot Nothing Then lastRow = Math.Max(lastRow, CInt(k >> 32))
            Next
            For i As Integer = -1 To lastRow
                For j As Integer = 0 To ColumnCount - 1
                    If j > 0 Then sb.Append(columnDelimiter)
                    sb.Append(cellDelimiter).Append(If(i < 0, _columns(j).Label, GetText(i, j))).Append(cellDelimiter)
                Next
                sb.Append(rowDelimiter)
            Next
            File.WriteAllText(fileName, sb.ToString)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Changed()
        End Sub

        Friend Sub Changed()
            If Owner IsNot Nothing Then Owner.SheetChanged()
        End Sub

        ''' <summary>The stored cell, made (and the sheet grown to hold it) when absent.</summary>
        Private Function Item(row As Integer, column As Integer) As CellData
            Dim d As CellData = Nothing
            If Not _data.TryGetValue(Key(row, column), d) Then
                d = New CellData
                _data(Key(row, column)) = d
                If row >= _rowCount Then _rowCount = row + 1
                If column >= ColumnCount Then _columns.Count = column + 1
            End If
            Return d
        End Function

        Private Shared Function Key(row As Integer, column As Integer) As Long
            Return (CLng(row) << 32) Or CLng(column)
        End Function

        ''' <summary>Drops cells and row labels that lie past the last row or column.</summary>
        Friend Sub TrimCells()
            For Each k As Long In _data.Keys.ToList()
                If (k >> 32) >= _rowCount OrElse (k And &HFFFFFFFFL) >= ColumnCount Then _data.Remove(k)
            Next
            For Each r As Integer In _rowLabels.Keys.ToList()
                If r >= _rowCount Then _rowLabels.Remove(r)
            Next
        End Sub
    End Class

    ''' <summary>Cells(row, column) of a sheet.</summary>
    Public Class SheetCells
        Private ReadOnly _sheet As SheetView

        Friend Sub New(sheet As SheetView)
            _sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Cell
            Get
                Return New Cell(_sheet, row, column)
            End Get
        End Property
    End Class

    Public Class Cell
        Private ReadOnly _sheet As SheetView
        Private ReadOnly _row, _column As Integer

        Friend Sub New(sheet As SheetView, row As Integer, column As Integer)
            _sheet = sheet : _row = row : _column = column
        End Sub

        Public Property Text As String
            Get
                Return _sheet.GetText(_row, _column)
            End Get
            Set(value As String)
                _sheet.SetValue(_row, _column, value)
            End Set
        End Property

        Public Property Value As Object
            Get
                Return _sheet.GetValue(_row, _column)
            End Get
            Set(value As Object)
                _sheet.SetValue(_row, _column, value)
            End Set
        End Property

        Public Property Note As String
            Get
                Return _sheet.GetNote(_row, _column)
            End Get
            Set(value As String)
                _sheet.SetNote(_row, _column, value)
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _sheet.GetBackColor(_row, _column)
            End Get
            Set(value As Color)
                _sheet.SetBackColor(_row, _column, value)
            End Set
        End Property
    End Class

    ''' <summary>A sheet's columns (or its row header's). Columns(i) past the end is a column that
    ''' joins the list, growing it, when one of its settings is set.</summary>
    Public Class ColumnList
        Implements IEnumerable(Of Column)

        Private ReadOnly _list As New List(Of Column)
        Friend ReadOnly Sheet As SheetView
        Private ReadOnly _holdsCells As Boolean

        Friend Sub New(sheet As SheetView, holdsCells As Boolean)
            Me.Sheet = sheet : _holdsCells = holdsCells
            [Default] = New Column(Me, -1)
        End Sub

        ''' <summary>Settings shared by every column (the row header's Resizable).</summary>
        Public ReadOnly Property [Default] As Column

        Public Property Count As Integer
            Get
                Return _list.Count
            End Get
            Set(value As Integer)
                If value < _list.Count Then
                    _list.RemoveRange(value, _list.Count - value)
                    If _holdsCells Then Sheet.TrimCells()
                End If
                Do While _list.Count < value
                    _list.Add(New Column(Me, _list.Count))
                Loop
                Sheet.Changed()
            End Set
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return If(index < _list.Count, _list(index), New Column(Me, index))
            End Get
        End Property

        Friend Sub Join(c As Column)
            If c.Index < _list.Count Then
                If _list(c.Index) IsNot c Then _list(c.Index) = c
            Else
                Count = c.Index
                _list.Add(c)
            End If
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Column) Implements IEnumerable(Of Column).GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Column
        Private ReadOnly _owner As ColumnList
        Private _label As String = ""
        Private _width As Integer = 64
        Private _backColor As Color
        Private _renderer As CellType.ColumnHeaderRenderer
        Private _resizable As Boolean = True

        Friend Sub New(owner As ColumnList, index As Integer)
            _owner = owner : Me.Index = index
        End Sub

        Public ReadOnly Property Index As Integer
        Public Property AllowAutoSort As Boolean
        Public Property AllowAutoFilter As Boolean

        Public Property Label As String
            Get
                Return _label
            End Get
            Set(value As String)
                _label = If(value, "") : Touch()
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value : Touch()
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value : Touch()
            End Set
        End Property

        ''' <summary>Draws the column's heading; its WordWrap says whether the heading wraps.</summary>
        Public Property Renderer As CellType.ColumnHeaderRenderer
            Get
                Return _renderer
            End Get
            Set(value As CellType.ColumnHeaderRenderer)
                _renderer = value : Touch()
            End Set
        End Property

        Public Property Resizable As Boolean
            Get
                Return _resizable
            End Get
            Set(value As Boolean)
                _resizable = value : Touch()
            End Set
        End Property

        Private Sub Touch()
            If Index >= 0 Then _owner.Join(Me)
            _owner.Sheet.Changed()
        End Sub
    End Class

    Public Class RowList
        Private ReadOnly _sheet As SheetView

        Friend Sub New(sheet As SheetView)
            _sheet = sheet
        End Sub

        Public Property Count As Integer
            Get
                Return _sheet.RowCount
            End Get
            Set(value As Integer)
                _sheet.RowCount = value
            End Set
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(_sheet, index)
            End Get
        End Property
    End Class

    Public Class Row
        Private ReadOnly _sheet As SheetView
        Private ReadOnly _index As Integer

        Friend Sub New(sheet As SheetView, index As Integer)
            _sheet = sheet : _index = index
        End Sub

        ''' <summary>The row's heading; empty shows the row number.</summary>
        Public Property Label As String
            Get
                Return _sheet.GetRowLabel(_index)
            End Get
            Set(value As String)
                _sheet.SetRowLabel(_index, value)
            End Set
        End Property
    End Class

    Public Class SheetColumnHeader
        Private ReadOnly _sheet As SheetView

        Friend Sub New(sheet As SheetView)
            _sheet = sheet
            DefaultStyle = New SheetStyle(sheet)
        End Sub

        ''' <summary>The heading of each column is the sheet's column itself (Label, Renderer).</summary>
        Public ReadOnly Property Columns As ColumnList
            Get
                Return _sheet.Columns
            End Get
        End Property

        Public Property RowCount As Integer
        Public ReadOnly Property DefaultStyle As SheetStyle
    End Class

    Public Class SheetRowHeader
        Private ReadOnly _sheet As SheetView

        Friend Sub New(sheet As SheetView)
            _sheet = sheet
            Columns = New ColumnList(sheet, False)
        End Sub

        Public ReadOnly Property Columns As ColumnList

        Public ReadOnly Property Rows As RowList
            Get
                Return _sheet.Rows
            End Get
        End Property
    End Class

    Public Class SheetStyle
        Private ReadOnly _sheet As SheetView
        Private _backColor As Color
        Private _alignment As CellHorizontalAlignment

        Friend Sub New(sheet As SheetView)
            _sheet = sheet
        End Sub

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value : _sheet.Changed()
            End Set
        End Property

        Public Property HorizontalAlignment As CellHorizontalAlignment
            Get
                Return _alignment
            End Get
            Set(value As CellHorizontalAlignment)
                _alignment = value : _sheet.Changed()
            End Set
        End Property
    End Class

    ''' <summary>The sheet's auto filter: per column, the one text its rows must hold to be shown.
    ''' The grid sets it from a heading's menu.</summary>
    Public Class SheetRowFilter
        Private ReadOnly _sheet As SheetView
        Friend ReadOnly Filters As New Dictionary(Of Integer, String)

        Friend Sub New(sheet As SheetView)
            _sheet = sheet
        End Sub

        Public Function IsRowFilteredOut(row As Integer) As Boolean
            For Each f As KeyValuePair(Of Integer, String) In Filters
                If _sheet.GetText(row, f.Key) <> f.Value Then Return True
            Next
            Return False
        End Function
    End Class

End Namespace
