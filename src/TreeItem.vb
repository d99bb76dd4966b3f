' The serializable base node of the model tree, holding expand, filter and select flags plus a
' list of child items. It turns itself and its subtree into WinForms TreeNodes, carrying those
' flags over and leaving filtered items out. Subclasses override ToString, ForeColor, the image
' keys and Clone. The default image key is the runtime type name.
Imports System.Windows.Forms
Imports System.Drawing

<Serializable()> _
Public Class TreeItem
    Implements ICloneable

    Public IsExpanded As Boolean = False
    Public IsFiltered As Boolean = False
    Public IsSelected As Boolean = False
    Public Children As New List(Of TreeItem)

    ''' <summary>
    ''' Returns Nothing when filtered. Otherwise it sets selNode by reference only when this item is
    ''' selected.
    ''' </summary>
    Public Function ToNode(Optional ByRef selNode As TreeNode = Nothing) As TreeNode

        If IsFiltered Then
            Return Nothing
        Else
            Dim obj As New TreeNode(Me.ToString)
            obj.Tag = Me
            obj.ImageKey = Me.ImageKey
            obj.SelectedImageKey = Me.SelectedImageKey
            obj.ForeColor = Me.ForeColor
            If IsSelected Then
                selNode = obj
            End If
            Return obj
        End If
    End Function

    ''' <summary>
    ''' Refreshes an existing node in place. It takes the image keys straight from the type name
    ''' instead of the overridable ImageKey methods, and it leaves ForeColor unchanged.
    ''' </summary>
    Public Function EditNode(ByVal node As TreeNode) As TreeNode

        node.Text = Me.ToString
        node.Tag = Me
        node.ImageKey = Me.GetType.ToString
        node.SelectedImageKey = Me.GetType.ToString
        Return node

    End Function

    Public Function ToNodes(Optional ByRef selNode As TreeNode = Nothing) As TreeNode

        Dim topNode As TreeNode
        Dim obj As TreeNode = Nothing

        ' A scratch variable is used here so that this item's selection is applied after its
        ' children.
        topNode = ToNode(obj)

        If Not topNode Is Nothing Then
            For Each child In Children
                obj = Nothing
                ' Each child is built twice: once into a scratch variable to test whether it is
                ' filtered, then again with selNode so a selected descendant is reported. Because
                ' selNode is set afterwards, a selected parent wins over a selected descendant.
                If Not child.ToNodes(obj) Is Nothing Then
                    topNode.Nodes.Add(child.ToNodes(selNode))
                End If
            Next

            If IsSelected Then
                selNode = topNode
            End If

            If IsExpanded Then
                topNode.Expand()
            End If
        End If

        Return topNode

    End Function

    Public Overridable Function Clone() As TreeItem

        Dim obj As New TreeItem

        With obj
            .IsExpanded = IsExpanded
            .IsFiltered = IsFiltered
            .IsSelected = IsSelected
            For Each child In Children
                .Children.Add(child.Clone)
            Next
        End With

        Return obj

    End Function

    ''' <summary>
    ''' Fills an object the caller has already created, which lets subclasses keep their own type.
    ''' Children are copied through the overridable Clone, so each one keeps its subtype.
    ''' </summary>
    Public Overridable Function Clone(ByVal obj As TreeItem) As TreeItem

        With obj
            .IsExpanded = IsExpanded
            .IsFiltered = IsFiltered
            .IsSelected = IsSelected
            For Each child In Children
                .Children.Add(child.Clone)
            Next
        End With

        Return obj

    End Function

    Public Overridable Function ForeColor() As Color

        Return Color.Black

    End Function

    Public Overridable Function ImageKey() As String

        Return Me.GetType.ToString

    End Function

    Public Overridable Function SelectedImageKey() As String

        Return Me.GetType.ToString

    End Function

#Region " ICloneable "
    ''' <summary>
    ''' Routes to the overridable Clone, so an ICloneable caller also gets a copy of the subclass.
    ''' </summary>
    Public Function Clone_ICloneable() As Object Implements System.ICloneable.Clone

        Return Clone()

    End Function
#End Region

End Class
