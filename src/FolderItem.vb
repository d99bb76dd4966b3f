''' <summary>
''' A folder of the search tree. It holds searches and other folders as its children.
''' </summary>
<Serializable()> _
Public Class FolderItem
    Inherits TreeItem

    Public Name As String

    Public Sub New(ByVal strName As String)
        Name = strName
    End Sub

    Public Overrides Function Clone() As TreeItem

        Return MyBase.Clone(New FolderItem(Name))

    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
