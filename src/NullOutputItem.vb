''' <summary>
''' The single row shown when a search found nothing. It is not an OutputItem, so it is not counted
''' as a result.
''' </summary>
<Serializable()> _
Public Class NullOutputItem
    Inherits TreeItem

    Public Overrides Function Clone() As TreeItem

        Return MyBase.Clone(New NullOutputItem)

    End Function

    Public Overrides Function ToString() As String
        Return "(no results)"
    End Function

End Class
