' A tree entry for a saved search that pairs a Search object with its display name, a run counter,
' the last run time, and favourite and user-generated flags. The tree shows it by its Name and
' colours it from the search's criteria and output. Clone fills a new SearchItem with this item's
' own fields, then hands it to the base Clone(obj) to copy the shared flags and children.
Imports System.Windows.Forms
Imports System.Drawing
Imports Article_5_Browser.SQL

<Serializable()> _
Public Class SearchItem
    Inherits TreeItem

    Public Name As String = "New Search"
    Public DefaultName As String = "-"
    Public counter As Long = 0
    Public lastRun As Date = Nothing
    Public Favourite As Boolean = True
    Public UserGenerated As Boolean = True

    Public Data As New Search

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Starts the search with exactly one output expression and no other setup.
    ''' </summary>
    Public Sub New(ByVal strName As String, ByVal strDefaultName As String, ByVal obj As SQL.Search.SQLExpression)

        Name = strName
        DefaultName = strDefaultName
        Data.Output.Add(obj)

    End Sub
    Public Sub New(ByVal objSearch As SQL.Search, ByVal blnFavourite As Boolean, ByVal blnUserGenerated As Boolean)
        ' Keeps whatever objSearch.Clone returns rather than the passed Search itself.
        Data = objSearch.Clone
        Favourite = blnFavourite
        UserGenerated = blnUserGenerated
    End Sub

    Public Function ContainsPrompt() As Boolean

        Return (Not Data Is Nothing AndAlso Data.ContainsPrompt)

    End Function

    Public Function ContainsLongText(ByVal objSchema As SQL.Schema) As Boolean

        Return (Not Data Is Nothing AndAlso Data.ContainsLongText(objSchema))

    End Function

    ''' <summary>
    ''' Resets only the run bookkeeping and the user-generated flag, while Name, Favourite and Data
    ''' are kept.
    ''' </summary>
    Public Sub ClearPersistentData()
        DefaultName = ""
        counter = 0
        lastRun = Nothing
        UserGenerated = True
    End Sub

    Public Overrides Function Clone() As TreeItem

        Dim obj As New SearchItem

        obj.Name = Name
        obj.DefaultName = DefaultName
        obj.counter = counter
        obj.lastRun = lastRun
        obj.Favourite = Favourite
        obj.UserGenerated = UserGenerated
        obj.Data = Data.Clone

        ' Calling the parameterless base Clone would create a plain TreeItem, so the filled
        ' SearchItem is passed in to keep its type.
        Return MyBase.Clone(obj)

    End Function

    Public Overrides Function ToString() As String
        Return Me.Name
    End Function

    ''' <summary>
    ''' If Data is Nothing, or there are no criteria and fewer than two outputs, the base colour
    ''' (black) is used. With no criteria and two or more outputs, for example three, the colour is
    ''' blue. Any criteria at all gives red.
    ''' </summary>
    Public Overrides Function ForeColor() As System.Drawing.Color

        If Data Is Nothing Then
            Return MyBase.ForeColor
        ElseIf Data.Criteria Is Nothing Then
            If Data.Output.Count < 2 Then
                Return MyBase.ForeColor
            Else
                Return Color.Blue
            End If
        Else
            Return Color.Red
        End If

    End Function


End Class
