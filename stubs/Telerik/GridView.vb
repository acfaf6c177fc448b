' Stands in for Telerik UI for WinForms (the grid view), written from this project's callers.
' A Windows Forms DataGridView that selects whole rows, one at a time; MasterTemplate maps the
' template settings and column sizes onto the DataGridView's own.

Imports System.ComponentModel

Namespace Telerik.WinControls.UI

    Public Class RadGridView
        Inherits DataGridView

        Public ReadOnly Property MasterTemplate As GridViewTemplate
        ''' <summary>
        ''' ShowGroupPanel is only kept here and no group panel is drawn, while Telerik's grid uses
        ''' it to show or hide the grouping panel above the rows.
        ''' </summary>
        Public Property ShowGroupPanel As Boolean

        Public Sub New()
            MasterTemplate = New GridViewTemplate(Me)
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            MultiSelect = False
        End Sub
    End Class

    Public Class GridViewTemplate
        Implements ISupportInitialize

        Private ReadOnly mGrid As RadGridView
        Private ReadOnly mColumns As New Dictionary(Of DataGridViewColumn, GridViewColumn)

        ''' <summary>
        ''' These five switches are only kept and change nothing in this stub, while in Telerik they
        ''' turn on the cell and header context menus, the column chooser, dragging columns to group
        ''' and the filtering row.
        ''' </summary>
        Public Property AllowCellContextMenu As Boolean
        Public Property AllowColumnChooser As Boolean
        Public Property AllowColumnHeaderContextMenu As Boolean
        Public Property AllowDragToGroup As Boolean
        Public Property ShowFilteringRow As Boolean

        Friend Sub New(grid As RadGridView)
            mGrid = grid
        End Sub

        Public ReadOnly Property Columns(index As Integer) As GridViewColumn
            Get
                Dim column As DataGridViewColumn = mGrid.Columns(index)
                If Not mColumns.ContainsKey(column) Then mColumns(column) = New GridViewColumn(column)
                Return mColumns(column)
            End Get
        End Property

        Public Property AllowAddNewRow As Boolean
            Get
                Return mGrid.AllowUserToAddRows
            End Get
            Set(value As Boolean)
                mGrid.AllowUserToAddRows = value
            End Set
        End Property

        Public Property AllowDeleteRow As Boolean
            Get
                Return mGrid.AllowUserToDeleteRows
            End Get
            Set(value As Boolean)
                mGrid.AllowUserToDeleteRows = value
            End Set
        End Property

        Public Property AllowEditRow As Boolean
            Get
                Return Not mGrid.ReadOnly
            End Get
            Set(value As Boolean)
                mGrid.ReadOnly = Not value
            End Set
        End Property

        Public Property AllowColumnReorder As Boolean
            Get
                Return mGrid.AllowUserToOrderColumns
            End Get
            Set(value As Boolean)
                mGrid.AllowUserToOrderColumns = value
            End Set
        End Property

        Public Property AllowColumnResize As Boolean
            Get
                Return mGrid.AllowUserToResizeColumns
            End Get
            Set(value As Boolean)
                mGrid.AllowUserToResizeColumns = value
            End Set
        End Property

        Public Property AllowRowResize As Boolean
            Get
                Return mGrid.AllowUserToResizeRows
            End Get
            Set(value As Boolean)
                mGrid.AllowUserToResizeRows = value
            End Set
        End Property

        Public Property ShowRowHeaderColumn As Boolean
            Get
                Return mGrid.RowHeadersVisible
            End Get
            Set(value As Boolean)
                mGrid.RowHeadersVisible = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>One bound column: its width kept between MinWidth and MaxWidth (0 = no limit).</summary>
    Public Class GridViewColumn
        Private ReadOnly mColumn As DataGridViewColumn
        Private mMaxWidth As Integer

        Friend Sub New(column As DataGridViewColumn)
            mColumn = column
        End Sub

        Public Property MinWidth As Integer
            Get
                Return mColumn.MinimumWidth
            End Get
            Set(value As Integer)
                mColumn.MinimumWidth = Math.Max(2, value)
            End Set
        End Property

        Public Property MaxWidth As Integer
            Get
                Return mMaxWidth
            End Get
            Set(value As Integer)
                mMaxWidth = value
                Width = mColumn.Width
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return mColumn.Width
            End Get
            Set(value As Integer)
                If mMaxWidth > 0 Then value = Math.Min(value, mMaxWidth)
                mColumn.Width = Math.Max(value, mColumn.MinimumWidth)
            End Set
        End Property

        Public Property TextAlignment As ContentAlignment
            Get
                Return CType(mColumn.DefaultCellStyle.Alignment, ContentAlignment)
            End Get
            Set(value As ContentAlignment)
                mColumn.DefaultCellStyle.Alignment = CType(value, DataGridViewContentAlignment)
            End Set
        End Property
    End Class

End Namespace
