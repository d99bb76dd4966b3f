''' <summary>
''' A snapshot of a tree node and its subtree. A TreeItem Tag is stored as its clone, so later
''' changes to the live Tag do not reach the snapshot.
''' </summary>
<Serializable()> _
Public Class TreeNodeData

    Public Text As String
    Public Tag As Object
    Public ImageKey As String
    Public SelectedImageKey As String
    Public ForeColor As Color
    Public Expanded As Boolean
    Public Nodes As New List(Of TreeNodeData)

    Public Sub New(ByVal node As TreeNode)

        Text = node.Text
        If TypeOf node.Tag Is TreeItem Then
            Tag = DirectCast(node.Tag, TreeItem).Clone
        Else
            Tag = node.Tag
        End If
        ImageKey = node.ImageKey
        SelectedImageKey = node.SelectedImageKey
        ForeColor = node.ForeColor
        Expanded = node.IsExpanded

        For Each child As TreeNode In node.Nodes
            Nodes.Add(New TreeNodeData(child))
        Next

    End Sub

    ''' <summary>
    ''' Builds the node and its subtree, expanded as it was. The new node holds the stored Tag.
    ''' </summary>
    Public Function ToNode() As TreeNode

        Dim obj As New TreeNode(Text)

        obj.Tag = Tag
        obj.ImageKey = ImageKey
        obj.SelectedImageKey = SelectedImageKey
        obj.ForeColor = ForeColor

        For Each child As TreeNodeData In Nodes
            obj.Nodes.Add(child.ToNode)
        Next

        If Expanded Then obj.Expand()

        Return obj

    End Function

End Class
