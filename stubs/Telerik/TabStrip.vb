' Stands in for Telerik UI for WinForms (the tab strip), written from this project's callers.
' The strip draws a header for each TabItem and shows the selected item's ContentPanel below
' the headers; a click on a header selects its item and raises the item's Click.

Imports System.ComponentModel

Namespace Telerik.WinControls

    Public Class RadItem
        Inherits RadElement

        Public Event Click(sender As Object, e As EventArgs)

        Public Property Name As String
        Public Property Text As String

        Friend Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace

Namespace Telerik.WinControls.UI

    Public Enum TabScrollButtonsPosition
        RightBottom
    End Enum

    Public Class TabItem
        Inherits RadItem

        Friend mIsSelected As Boolean
        Friend Owner As RadTabStrip

        Public ReadOnly Property ContentPanel As New Panel
        Public Property Alignment As ContentAlignment
        Public Property CanFocus As Boolean
        Public Property [Class] As String
        Public Property Margin As Padding

        Public Property IsSelected As Boolean
            Get
                Return mIsSelected
            End Get
            Set(value As Boolean)
                mIsSelected = value
                If value AndAlso Owner IsNot Nothing Then Owner.SelectedTab = Me
            End Set
        End Property
    End Class

    Public Class RadTabStrip
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly mTabs As New List(Of TabItem)
        Private mSelectedTab As TabItem

        Public ReadOnly Property Items As RadItemCollection
        ''' <summary>
        ''' ScrollOffsetStep and TabScrollButtonsPosition are only kept, and this stub draws no
        ''' scroll buttons, so headers wider than the strip are cut off at its right edge, whereas
        ''' Telerik's strip scrolls them.
        ''' </summary>
        Public Property ScrollOffsetStep As Integer
        Public Property TabScrollButtonsPosition As TabScrollButtonsPosition

        Public Sub New()
            Items = New RadItemCollection(Me)
            DoubleBuffered = True
        End Sub

        Public Property SelectedTab As TabItem
            Get
                Return mSelectedTab
            End Get
            Set(value As TabItem)
                mSelectedTab = value
                For Each tab As TabItem In mTabs
                    tab.mIsSelected = tab Is value
                    tab.ContentPanel.Visible = tab Is value
                Next
                PerformLayout()
                Invalidate()
            End Set
        End Property

        Friend Sub AddTab(tab As TabItem)
            mTabs.Add(tab)
            tab.Owner = Me
            tab.ContentPanel.Visible = False
            Controls.Add(tab.ContentPanel)
            If mSelectedTab Is Nothing OrElse tab.IsSelected Then SelectedTab = tab
        End Sub

        Private ReadOnly Property HeaderHeight As Integer
            Get
                Return Font.Height + 10
            End Get
        End Property

        Private Function HeaderBounds(index As Integer) As Rectangle
            Dim x As Integer = 2
            For i As Integer = 0 To index
                Dim tab As TabItem = mTabs(i)
                Dim width As Integer = TextRenderer.MeasureText(tab.Text, Font).Width + 16
                x += tab.Margin.Left
                If i = index Then Return New Rectangle(x, 2, width, HeaderHeight - 2)
                x += width + tab.Margin.Right
            Next
            Return Rectangle.Empty
        End Function

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            For Each tab As TabItem In mTabs
                tab.ContentPanel.SetBounds(1, HeaderHeight, Math.Max(0, Width - 2), Math.Max(0, Height - HeaderHeight - 1))
            Next
            MyBase.OnLayout(levent)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, HeaderHeight - 1, Width - 1, Height - HeaderHeight)
            For i As Integer = 0 To mTabs.Count - 1
                Dim tab As TabItem = mTabs(i)
                Dim bounds As Rectangle = HeaderBounds(i)
                Using brush As New SolidBrush(If(tab Is mSelectedTab, tab.ContentPanel.BackColor, SystemColors.ControlLight))
                    e.Graphics.FillRectangle(brush, bounds.X, bounds.Y, bounds.Width, bounds.Height + If(tab Is mSelectedTab, 1, 0))
                End Using
                e.Graphics.DrawLines(SystemPens.ControlDark, {New Point(bounds.Left, bounds.Bottom), bounds.Location,
                    New Point(bounds.Right, bounds.Top), New Point(bounds.Right, bounds.Bottom)})
                TextRenderer.DrawText(e.Graphics, tab.Text, Font, bounds, ForeColor)
            Next
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            For i As Integer = 0 To mTabs.Count - 1
                If HeaderBounds(i).Contains(e.Location) Then
                    SelectedTab = mTabs(i)
                    mTabs(i).PerformClick()
                    Exit For
                End If
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The strip's items; each added TabItem gets a header and its panel.</summary>
    Public Class RadItemCollection
        Private ReadOnly mOwner As RadTabStrip

        Friend Sub New(owner As RadTabStrip)
            mOwner = owner
        End Sub

        ''' <summary>
        ''' AddRange is the only way to add items here, and each item must be a TabItem because
        ''' DirectCast throws on any other RadItem; Telerik's RadItemCollection also has Add, Remove
        ''' and Clear.
        ''' </summary>
        Public Sub AddRange(items As RadItem())
            For Each item As RadItem In items
                mOwner.AddTab(DirectCast(item, TabItem))
            Next
        End Sub
    End Class

End Namespace
