' Holds the top-level list of tree items and rebuilds a WinForms TreeView from it. It also edits
' that model for insert, remove and move operations, where a Nothing parent means the top-level
' Children list. These edits change only the model, so the view shows them only after ToTree is
' called again.
Imports System.Windows.Forms

<Serializable()> _
Public Class TreeData

    Public Children As New List(Of TreeItem)

    Public Function Clone() As TreeData

        Dim obj As New TreeData

        For Each child In Children
            obj.Children.Add(child.Clone)
        Next

        Return obj

    End Function

    ''' <summary>
    ''' Rebuilds the whole view inside BeginUpdate/EndUpdate. selNode is passed ByRef through every
    ''' ToNodes call, so a selected item at any depth ends up as the selected node.
    ''' </summary>
    Public Sub ToTree(ByVal tree As TreeView)

        Dim selNode As TreeNode = Nothing
        Dim topNode As TreeNode

        tree.BeginUpdate()
        tree.Nodes.Clear()

        For Each child In Children
            Try
                topNode = child.ToNodes(selNode)
                ' Filtered items return Nothing and are left out together with their subtrees.
                If Not topNode Is Nothing Then
                    tree.Nodes.Add(topNode)
                End If
            Catch ex As Exception
                Throw
            End Try
        Next

        If Not selNode Is Nothing Then
            tree.SelectedNode = selNode
        End If

        tree.EndUpdate()

    End Sub

    ''' <summary>
    ''' With Above, the new item takes objTo's index and pushes objTo down. With Below, it goes one
    ''' index later. For example, [A,B,C] with objTo = B and Below gives index 2, which yields
    ''' [A,B,New,C]. With Into, the item is appended to objTo's children, or to the top level when
    ''' objTo is Nothing.
    ''' </summary>
    Public Sub InsertItem(ByVal objNew As TreeItem, ByVal objToParent As TreeItem, ByVal objTo As TreeItem, ByVal moveType As ctrlTreeViewExtended.ArrangeType)

        Dim intIndex As Integer

        Select Case moveType
            Case ctrlTreeViewExtended.ArrangeType.Above
                If objToParent Is Nothing Then
                    intIndex = Children.IndexOf(objTo)
                    Children.Insert(intIndex, objNew)
                Else
                    intIndex = objToParent.Children.IndexOf(objTo)
                    objToParent.Children.Insert(intIndex, objNew)
                End If
            Case ctrlTreeViewExtended.ArrangeType.Below
                If objToParent Is Nothing Then
                    intIndex = Children.IndexOf(objTo) + 1
                    Children.Insert(intIndex, objNew)
                Else
                    intIndex = objToParent.Children.IndexOf(objTo) + 1
                    objToParent.Children.Insert(intIndex, objNew)
                End If
            Case ctrlTreeViewExtended.ArrangeType.Into
                If objTo Is Nothing Then
                    Children.Add(objNew)
                Else
                    objTo.Children.Add(objNew)
                End If
        End Select

    End Sub

    Public Function UpdateMove(ByVal objFromParent As TreeItem, ByVal objFrom As TreeItem, _
                               ByVal objToParent As TreeItem, ByVal objTo As TreeItem, _
                               ByVal moveType As ctrlTreeViewExtended.ArrangeType) As TreeItem
        ' The move inserts a clone and then removes the original. TreeItem keeps reference
        ' equality, so Remove drops the original object and not the newly inserted copy, even
        ' within the same list. Callers must continue with the returned clone.
        Dim obj As TreeItem = objFrom.Clone

        InsertItem(obj, objToParent, objTo, moveType)
        RemoveItem(objFromParent, objFrom)

        Return obj

    End Function

    ''' <summary>
    ''' List.Remove does nothing when the item is not in the list.
    ''' </summary>
    Public Sub RemoveItem(ByVal objParent As TreeItem, ByVal obj As TreeItem)

        If objParent Is Nothing Then
            Children.Remove(obj)
        Else
            objParent.Children.Remove(obj)
        End If

    End Sub

End Class
