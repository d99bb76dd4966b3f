''' <summary>
''' A node of the output tree that a search can run on, holding the last run made on it. The run's
''' rows are the node's children.
''' </summary>
<Serializable()> _
Public Class SearchResult
    Inherits TreeItem

    Public Search As SQL.Search = Nothing
    Public startTime As Date = Nothing
    Public endTime As Date = Nothing

    ''' <summary>
    ''' Not saved: the thread's input holds TreeNodes.
    ''' </summary>
    <NonSerialized()> _
    Public tInfo As Threading.ThreadInfo = Nothing

    ''' <summary>
    ''' Sort state of the children; dropped whenever the children are replaced.
    ''' </summary>
    Public dictSort As Dictionary(Of String, Object) = Nothing

    ''' <summary>
    ''' Forgets the run. The caller removes the child nodes.
    ''' </summary>
    Public Sub Clear()
        Search = Nothing
        startTime = Nothing
        endTime = Nothing
        tInfo = Nothing
        dictSort = Nothing
    End Sub

    Public Overrides Function Clone() As TreeItem

        Return Clone(New SearchResult)

    End Function

    ''' <summary>
    ''' Copies the run into obj, the Search by reference, so a snapshot keeps the run as it was.
    ''' obj must be a SearchResult.
    ''' </summary>
    Public Overrides Function Clone(ByVal obj As TreeItem) As TreeItem

        With DirectCast(obj, SearchResult)
            .Search = Search
            .startTime = startTime
            .endTime = endTime
            .tInfo = tInfo
            .dictSort = dictSort
        End With

        Return MyBase.Clone(obj)

    End Function

End Class
