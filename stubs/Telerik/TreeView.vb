' Stands in for Telerik UI for WinForms (the tree view), written from this project's callers.
' A Windows Forms TreeView: a mouse press selects the node under it before MouseDown is raised,
' a change of selection raises SelectedNodeChanged, and dragging a node raises DragStarted.

Imports System.ComponentModel

Namespace Telerik.WinControls.UI

    Public Class RadTreeNode
        Inherits TreeNode
    End Class

    Public Class RadTreeViewEventArgs
        Inherits EventArgs
    End Class

    Public Class RadTreeViewDragEventArgs
        Inherits EventArgs
    End Class

    Public Class RadTreeView
        Inherits TreeView
        Implements ISupportInitialize

        Public Event SelectedNodeChanged(sender As Object, e As RadTreeViewEventArgs)
        Public Event DragStarted(sender As Object, e As RadTreeViewDragEventArgs)

        Public Property AllowDragDrop As Boolean
        Public Property AllowDragDropBetweenTreeViews As Boolean
        Public Property AllowAddNewInContextMenu As Boolean
        Public Property AllowEdit As Boolean
        Public Property SpacingBetweenNodes As Integer

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            ShowNodeToolTips = True
            HideSelection = False
        End Sub

        Public Property ShowItemToolTips As Boolean
            Get
                Return ShowNodeToolTips
            End Get
            Set(value As Boolean)
                ShowNodeToolTips = value
            End Set
        End Property

        ''' <summary>The selected node, or none: one node at most is selected.</summary>
        Public ReadOnly Property SelectedNodes As List(Of TreeNode)
            Get
                Dim nodes As New List(Of TreeNode)
                If SelectedNode IsNot Nothing Then nodes.Add(SelectedNode)
                Return nodes
            End Get
        End Property

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Dim node As TreeNode = GetNodeAt(e.Location)
            If node IsNot Nothing Then SelectedNode = node
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnAfterSelect(e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            RaiseEvent SelectedNodeChanged(Me, New RadTreeViewEventArgs)
        End Sub

        Protected Overrides Sub OnItemDrag(e As ItemDragEventArgs)
            MyBase.OnItemDrag(e)
            If AllowDragDrop Then RaiseEvent DragStarted(Me, New RadTreeViewDragEventArgs)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
