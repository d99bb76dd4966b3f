''' <summary>
''' A snapshot of a whole tree: its top nodes with their subtrees.
''' </summary>
<Serializable()> _
Public Class TreeViewData

    Public Nodes As New List(Of TreeNodeData)

    Public Sub New(ByVal tree As TreeView)

        For Each node As TreeNode In tree.Nodes
            Nodes.Add(New TreeNodeData(node))
        Next

    End Sub

    ''' <summary>
    ''' Clears the tree and fills it from the snapshot.
    ''' </summary>
    Public Sub PopulateTree(ByVal tree As TreeView)

        tree.BeginUpdate()
        tree.Nodes.Clear()

        For Each objNodeData As TreeNodeData In Nodes
            tree.Nodes.Add(objNodeData.ToNode)
        Next

        tree.EndUpdate()

    End Sub

End Class
