Imports Article_5_Browser.SQL

''' <summary>
''' One result row, with one value per output column of the search above it. A drill-down search
''' can run on it.
''' </summary>
<Serializable()> _
Public Class OutputItem
    Inherits SearchResult
    Implements IComparable(Of OutputItem)

    Public Data As New List(Of Search.interfaceCriteriaValue)

    ''' <summary>
    ''' The copy has its own list of cloned values, so values can be inserted into and removed from
    ''' it without touching this row.
    ''' </summary>
    Public Overrides Function Clone() As TreeItem

        Dim obj As New OutputItem

        For Each objValue As Search.interfaceCriteriaValue In Data
            obj.Data.Add(objValue.Clone)
        Next

        Return Clone(obj)

    End Function

    ''' <summary>
    ''' Rows are equal when they hold equal values in the same order.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        If Not TypeOf obj Is OutputItem Then Return False

        Dim objOther As OutputItem = DirectCast(obj, OutputItem)

        If objOther.Data.Count <> Data.Count Then Return False

        For n1 As Integer = 0 To Data.Count - 1
            If Not Data(n1).Equals(objOther.Data(n1)) Then Return False
        Next

        Return True

    End Function

    Public Overrides Function GetHashCode() As Integer

        Dim intHash As Integer = Data.Count

        For Each objValue As Search.interfaceCriteriaValue In Data
            intHash = intHash Xor objValue.GetHashCode
        Next

        Return intHash

    End Function

    ''' <summary>
    ''' Compares the values column by column; a row that is a prefix of the other sorts first.
    ''' </summary>
    Public Function CompareTo(ByVal other As OutputItem) As Integer Implements IComparable(Of OutputItem).CompareTo

        For n1 As Integer = 0 To Math.Min(Data.Count, other.Data.Count) - 1
            Dim intResult As Integer = Data(n1).CompareTo(other.Data(n1))
            If intResult <> 0 Then Return intResult
        Next

        Return Data.Count.CompareTo(other.Data.Count)

    End Function

    Public Overrides Function ToString() As String
        Return String.Join(" | ", Data.Select(Function(objValue) objValue.ToString))
    End Function

End Class
