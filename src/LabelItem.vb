Imports Article_5_Browser.SQL

''' <summary>
''' The label row above a block of result rows: the search's output column titles, or a message
''' such as "performing search..." while a search runs.
''' </summary>
<Serializable()> _
Public Class LabelItem
    Inherits TreeItem

    Public Text As String = ""

    ''' <summary>
    ''' The titles are joined with " | "; a Nothing search gives "".
    ''' </summary>
    Public Sub New(ByVal objSearch As Search)
        If objSearch IsNot Nothing Then
            Text = String.Join(" | ", objSearch.Output.Select(Function(objExpression) objExpression.Name))
        End If
    End Sub

    Public Sub New(ByVal strText As String)
        Text = strText
    End Sub

    Public Overrides Function Clone() As TreeItem

        Return MyBase.Clone(New LabelItem(Text))

    End Function

    Public Overrides Function ToString() As String
        Return Text
    End Function

End Class
