Imports System.Data.OleDb

Namespace SQL

    ''' <summary>
    ''' The tables of the Article 5 databases with their fields and types, the relations that join
    ''' them, and the pairs of fields that bound a frequency range. Search.ToSQL builds its FROM and
    ''' WHERE from it.
    ''' </summary>
    <Serializable()> _
    Public Class Schema

        Public Tables As New List(Of Database.AccessDatabase.Table)
        Public Relations As New List(Of Relation)
        Public Ranges As New List(Of Range)

        ''' <summary>
        ''' [TableA].[FieldA] = [TableB].[FieldB]
        ''' </summary>
        <Serializable()> _
        Public Class Relation
            Public TableA As String
            Public FieldA As String
            Public TableB As String
            Public FieldB As String
        End Class

        ''' <summary>
        ''' The fields of a table that hold the start and the stop of a frequency range.
        ''' </summary>
        <Serializable()> _
        Public Class Range
            Public Table As String
            Public FieldMin As String
            Public FieldMax As String
        End Class

        ''' <summary>
        ''' Adds the tables that join the given ones along the shortest chain of relations, keeping
        ''' the given order first. Example: alloctypes and notes bring in freqalloc and
        ''' freqallocnotes. A table that no relation reaches stays on its own.
        ''' </summary>
        Public Function ConnectTables(ByVal lstNamed As List(Of String)) As List(Of String)

            Dim result As New List(Of String)

            For Each strTable As String In lstNamed
                If result.Contains(strTable) Then Continue For
                If result.Count = 0 Then result.Add(strTable) : Continue For
                ' Breadth first from this table until a table already in the result is reached.
                Dim dictFrom As New Dictionary(Of String, String) From {{strTable, Nothing}}
                Dim queue As New Queue(Of String)({strTable})
                Dim strFound As String = Nothing
                Do While queue.Count > 0 AndAlso strFound Is Nothing
                    Dim strCurrent As String = queue.Dequeue
                    For Each strNext As String In Neighbours(strCurrent)
                        If Not dictFrom.ContainsKey(strNext) Then
                            dictFrom.Add(strNext, strCurrent)
                            If result.Contains(strNext) Then strFound = strNext : Exit For
                            queue.Enqueue(strNext)
                        End If
                    Next
                Loop
                If strFound Is Nothing Then
                    result.Add(strTable)
                Else
                    Dim strStep As String = dictFrom(strFound)
                    Do Until strStep Is Nothing
                        result.Add(strStep)
                        strStep = dictFrom(strStep)
                    Loop
                End If
            Next

            Return result

        End Function

        ''' <summary>
        ''' The join of every relation whose two tables are both in the list.
        ''' </summary>
        Public Function JoinConditions(ByVal lstTables As List(Of String)) As List(Of String)

            Return (From obj In Relations
                    Where lstTables.Contains(obj.TableA) AndAlso lstTables.Contains(obj.TableB)
                    Select "[" & obj.TableA & "].[" & obj.FieldA & "] = [" & obj.TableB & "].[" & obj.FieldB & "]").ToList

        End Function

        ''' <summary>
        ''' The start and stop fields of the range that the expression [table].[field] names by
        ''' either bound, e.g. [freq].[freq_min] gives [freq].[freq_min] and [freq].[freq_max].
        ''' </summary>
        Public Function RangeBounds(ByVal strExpression As String) As String()

            For Each objRange As Range In Ranges
                Dim strMin As String = "[" & objRange.Table & "].[" & objRange.FieldMin & "]"
                Dim strMax As String = "[" & objRange.Table & "].[" & objRange.FieldMax & "]"
                If strExpression = strMin OrElse strExpression = strMax Then Return {strMin, strMax}
            Next

            Return {strExpression, strExpression}

        End Function

        ''' <summary>
        ''' True when [table].[field] is a memo field: a WChar field of size 0.
        ''' </summary>
        Public Function IsLongText(ByVal strExpression As String) As Boolean

            For Each objTable As Database.AccessDatabase.Table In Tables
                For Each objField As Database.AccessDatabase.Field In objTable.Fields
                    If strExpression = "[" & objTable.Name & "].[" & objField.Name & "]" Then
                        Return objField.DataType = OleDbType.WChar AndAlso objField.fieldSize = 0
                    End If
                Next
            Next

            Return False

        End Function

        Private Function Neighbours(ByVal strTable As String) As List(Of String)

            Dim result As New List(Of String)
            For Each obj As Relation In Relations
                If obj.TableA = strTable Then result.Add(obj.TableB)
                If obj.TableB = strTable Then result.Add(obj.TableA)
            Next

            Return result

        End Function

    End Class

End Namespace
