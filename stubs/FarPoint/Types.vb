' Stands in for FarPoint Spread for Windows Forms (settings, event arguments and enumerations),
' written from this project's callers.

Namespace FarPoint.Win.Spread

    Public Enum TabStripPolicy
        ''' <summary>Tabs are shown when the control holds more than one sheet.</summary>
        AsNeeded
    End Enum

    Public Enum TextTipPolicy
        ''' <summary>A tip floats beside the pointer over a cell with a note or with cut-off text.</summary>
        Floating
    End Enum

    Public Enum HeaderAutoText
        ''' <summary>A column heading without a label is blank.</summary>
        Blank
    End Enum

    Public Enum CellHorizontalAlignment
        Left
    End Enum

    Public Class TipAppearance
        Public Property BackColor As Color = SystemColors.Info
        Public Property ForeColor As Color = SystemColors.InfoText
        Public Property Font As Font = Control.DefaultFont
    End Class

    Public Class EnhancedInterfaceRenderer
        ''' <summary>Colour of the area past the sheet's last row and column.</summary>
        Public Property GrayAreaColor As Color
    End Class

    Public Class CellClickEventArgs
        Inherits EventArgs

        Friend Sub New(columnHeader As Boolean, row As Integer, column As Integer)
            Me.ColumnHeader = columnHeader : Me.Row = row : Me.Column = column
        End Sub

        ''' <summary>True when a column heading was clicked (Row is then -1).</summary>
        Public ReadOnly Property ColumnHeader As Boolean
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
    End Class

    Public Class TextTipFetchEventArgs
        Inherits EventArgs

        Friend Sub New(fetchCellNote As Boolean, tipText As String)
            Me.FetchCellNote = fetchCellNote : Me.TipText = tipText
        End Sub

        ''' <summary>True when the tip is the cell's note, False when it is cut-off cell text.</summary>
        Public ReadOnly Property FetchCellNote As Boolean
        Public Property ShowTip As Boolean = True
        Friend ReadOnly Property TipText As String
    End Class

End Namespace

Namespace FarPoint.Win.Spread.Model

    Public Enum IncludeHeaders
        ''' <summary>The first line of a text file holds the column labels.</summary>
        ColumnHeadersCustomOnly
    End Enum

    Public Enum ReferenceStyle
        A1
        R1C1
    End Enum

End Namespace

Namespace FarPoint.Win.Spread.CellType

    Public Class ColumnHeaderRenderer
        Public Property WordWrap As Boolean = True
    End Class

End Namespace
