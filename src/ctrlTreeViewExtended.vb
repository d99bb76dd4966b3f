''' <summary>
''' The tree of saved searches. Folder nodes show the closed or open folder image as they collapse
''' and expand, and nodes can be moved by drag and drop.
''' </summary>
Public Class ctrlTreeViewExtended
    Inherits TreeView

    ''' <summary>
    ''' Where a dropped node lands: above or below the node under the pointer, or into a folder.
    ''' </summary>
    Public Enum ArrangeType
        Above
        Below
        Into
    End Enum

    Public Property ClosedFolderImage As String = ""
    Public Property OpenFolderImage As String = ""

    ''' <summary>
    ''' Whether nodes dragged from another tree may be dropped here.
    ''' </summary>
    Public Property DragAcrossTreeview As Boolean = False

    ''' <summary>
    ''' Whether the dragged node's image is shown beside the pointer while dragging.
    ''' </summary>
    Public Property ShowTransparentCursorImage As Boolean = False

    Private dragCursor As Cursor = Nothing

    Public Sub New()
        AllowDrop = True
    End Sub

    Protected Overrides Sub OnAfterExpand(ByVal e As TreeViewEventArgs)
        If e.Node.ImageKey = ClosedFolderImage Then
            e.Node.ImageKey = OpenFolderImage
            e.Node.SelectedImageKey = OpenFolderImage
        End If
        MyBase.OnAfterExpand(e)
    End Sub

    Protected Overrides Sub OnAfterCollapse(ByVal e As TreeViewEventArgs)
        If e.Node.ImageKey = OpenFolderImage Then
            e.Node.ImageKey = ClosedFolderImage
            e.Node.SelectedImageKey = ClosedFolderImage
        End If
        MyBase.OnAfterCollapse(e)
    End Sub

    ''' <summary>
    ''' The cursor is the node's image drawn in the lower right quarter, so it sits beside the
    ''' hotspot at the centre.
    ''' </summary>
    Protected Overrides Sub OnItemDrag(ByVal e As ItemDragEventArgs)
        MyBase.OnItemDrag(e)

        Dim node As TreeNode = DirectCast(e.Item, TreeNode)

        If ShowTransparentCursorImage AndAlso ImageList IsNot Nothing AndAlso ImageList.Images.ContainsKey(node.ImageKey) Then
            Using bmp As New Bitmap(32, 32)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.DrawImage(ImageList.Images(node.ImageKey), 16, 16, 16, 16)
                End Using
                dragCursor = New Cursor(bmp.GetHicon)
            End Using
        End If

        DoDragDrop(node, DragDropEffects.Move)

        If dragCursor IsNot Nothing Then dragCursor.Dispose()
        dragCursor = Nothing
    End Sub

    Protected Overrides Sub OnGiveFeedback(ByVal e As GiveFeedbackEventArgs)
        MyBase.OnGiveFeedback(e)
        If dragCursor IsNot Nothing AndAlso e.Effect <> DragDropEffects.None Then
            e.UseDefaultCursors = False
            Cursor.Current = dragCursor
        End If
    End Sub

    ''' <summary>
    ''' A node may not be dropped on itself or its own descendants, nor come from another tree
    ''' unless DragAcrossTreeview is set.
    ''' </summary>
    Protected Overrides Sub OnDragOver(ByVal e As DragEventArgs)
        MyBase.OnDragOver(e)

        e.Effect = DragDropEffects.None

        Dim node As TreeNode = DirectCast(e.Data.GetData(GetType(TreeNode)), TreeNode)
        If node Is Nothing OrElse (node.TreeView IsNot Me AndAlso Not DragAcrossTreeview) Then Exit Sub

        Dim target As TreeNode = GetNodeAt(PointToClient(New Point(e.X, e.Y)))
        While target IsNot Nothing
            If target Is node Then Exit Sub
            target = target.Parent
        End While

        e.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' Moves the node to its place and selects it. Dropped on empty space it goes to the end of the
    ''' root.
    ''' </summary>
    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
        MyBase.OnDragDrop(e)

        Dim node As TreeNode = DirectCast(e.Data.GetData(GetType(TreeNode)), TreeNode)
        If node Is Nothing OrElse e.Effect = DragDropEffects.None Then Exit Sub

        Dim pt As Point = PointToClient(New Point(e.X, e.Y))
        Dim target As TreeNode = GetNodeAt(pt)

        If target Is Nothing Then
            node.Remove()
            Nodes.Add(node)
        Else
            ' The place is read before the node is removed, because removing it can shift the
            ' target's bounds.
            Dim moveType As ArrangeType = ArrangeAt(target, pt)
            node.Remove()

            Dim lstSiblings As TreeNodeCollection = If(target.Parent Is Nothing, Nodes, target.Parent.Nodes)

            Select Case moveType
                Case ArrangeType.Above
                    lstSiblings.Insert(target.Index, node)
                Case ArrangeType.Below
                    lstSiblings.Insert(target.Index + 1, node)
                Case ArrangeType.Into
                    target.Nodes.Add(node)
            End Select
        End If

        SelectedNode = node
    End Sub

    ''' <summary>
    ''' The upper part of the target's bounds is above, the lower part below. A folder takes a
    ''' quarter each for above and below, and the middle half drops into it.
    ''' </summary>
    Private Function ArrangeAt(ByVal target As TreeNode, ByVal pt As Point) As ArrangeType

        Dim intY As Integer = pt.Y - target.Bounds.Top
        Dim intHeight As Integer = target.Bounds.Height

        If TypeOf target.Tag Is FolderItem Then
            If intY < intHeight \ 4 Then Return ArrangeType.Above
            If intY >= intHeight * 3 \ 4 Then Return ArrangeType.Below
            Return ArrangeType.Into
        ElseIf intY < intHeight \ 2 Then
            Return ArrangeType.Above
        Else
            Return ArrangeType.Below
        End If

    End Function

End Class
