''' <summary>
''' The data source at the top of the output tree. Every search under it queries its databases.
''' </summary>
<Serializable()> _
Public Class DataSourceItem
    Inherits SearchResult

    Public Name As String
    Public Data As New List(Of Database.AccessDatabase)
    Public SourceType As String

    Private Sub New()

    End Sub

    Public Sub New(ByVal strName As String, ByVal objDatabase As Database.AccessDatabase, ByVal strType As String)
        Name = strName
        Data.Add(objDatabase)
        SourceType = strType
    End Sub

    ''' <summary>
    ''' The copy has its own list of the same databases.
    ''' </summary>
    Public Overrides Function Clone() As TreeItem

        Dim obj As New DataSourceItem

        obj.Name = Name
        obj.Data.AddRange(Data)
        obj.SourceType = SourceType

        Return Clone(obj)

    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
