Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace SQL

    ''' <summary>
    ''' A search: the output columns in order and the criteria that limit the rows. Every field must
    ''' stay serializable, because searches are kept in the saved trees.
    ''' </summary>
    <Serializable()> _
    Public Class Search

        Public Output As New List(Of SQLExpression)
        Public Criteria As interfaceCriteria

        Public Enum typExpression
            typString
            typBoolean
            typNumeric
            typDate
            typInteger
            typCUSTOMFREQRANGE
            typCUSTOMFREQRANGEMERGE
            typCUSTOMFREQBAND
        End Enum

        Public Interface interfaceCriteria
            Function Clone() As interfaceCriteria
            Function ToSQL(ByVal objSchema As Schema) As String
        End Interface

        ''' <summary>
        ''' A value in a result row or on the right of a criteria. It shows as text, and sorts and
        ''' compares as its type.
        ''' </summary>
        Public Interface interfaceCriteriaValue
            Inherits IComparable
            Function Clone() As interfaceCriteriaValue
        End Interface

        Public Function Clone() As Search

            Dim obj As New Search

            For Each objExpression As SQLExpression In Output
                obj.Output.Add(objExpression.Clone)
            Next
            If Criteria IsNot Nothing Then obj.Criteria = Criteria.Clone

            Return obj

        End Function

        ''' <summary>
        ''' One Access SELECT of the output values in order, without aliases, so the columns keep
        ''' their field names. FROM holds the tables that the outputs and criteria name, with the
        ''' tables that join them, and WHERE joins them along the schema's relations before the
        ''' criteria. Example: outputs [alloctypes].[alloctype] with a criteria on [freq].[freqregion]
        ''' give "SELECT DISTINCT [alloctypes].[alloctype] FROM [alloctypes], [freq], [freqalloc]
        ''' WHERE [freq].[freqid] = [freqalloc].[freqid] AND ... AND ([freq].[freqregion] = 1)".
        ''' </summary>
        Public Function ToSQL(ByVal objSchema As Schema) As String

            Dim lstColumns As New List(Of String)

            For Each objExpression As SQLExpression In Output
                lstColumns.Add(objExpression.ToSQL(objSchema))
            Next
            Dim lstReferences As New List(Of String)(lstColumns)
            For Each objCriteria As SQLCriteria In AllCriteria(Criteria)
                lstReferences.Add(objCriteria.ExpressionA.ToSQL(objSchema))
            Next

            Dim lstTables As List(Of String) = objSchema.ConnectTables(TablesNamed(lstReferences))

            Dim lstWhere As List(Of String) = objSchema.JoinConditions(lstTables)
            If Criteria IsNot Nothing Then lstWhere.Add("(" & Criteria.ToSQL(objSchema) & ")")

            Dim strSQL As String = "SELECT DISTINCT " & String.Join(", ", lstColumns) &
                                   " FROM [" & String.Join("], [", lstTables) & "]"
            If lstWhere.Count > 0 Then strSQL &= " WHERE " & String.Join(" AND ", lstWhere)

            Return strSQL

        End Function

        ''' <summary>
        ''' True when a criteria leaves its value to be given when the search runs.
        ''' </summary>
        Public Function ContainsPrompt() As Boolean

            Return AllCriteria(Criteria).Any(Function(obj) obj.ExpressionB Is Nothing)

        End Function

        ''' <summary>
        ''' True when an output or criteria uses a memo field, a WChar field of size 0.
        ''' </summary>
        Public Function ContainsLongText(ByVal objSchema As Schema) As Boolean

            Dim lstExpressions As New List(Of SQLExpression)(Output)
            lstExpressions.AddRange(AllCriteria(Criteria).Select(Function(obj) obj.ExpressionA))

            Return lstExpressions.Any(Function(obj) objSchema.IsLongText(obj.Value))

        End Function

        Private Shared Function AllCriteria(ByVal objCriteria As interfaceCriteria) As List(Of SQLCriteria)

            Dim result As New List(Of SQLCriteria)

            If TypeOf objCriteria Is SQLCriteria Then
                result.Add(DirectCast(objCriteria, SQLCriteria))
            ElseIf TypeOf objCriteria Is SQLLogical Then
                For Each objChild As interfaceCriteria In DirectCast(objCriteria, SQLLogical).Children
                    result.AddRange(AllCriteria(objChild))
                Next
            End If

            Return result

        End Function

        Private Shared Function TablesNamed(ByVal lstSQL As List(Of String)) As List(Of String)

            Dim result As New List(Of String)

            For Each strSQL As String In lstSQL
                For Each objMatch As Match In Regex.Matches(strSQL, "\[([^\]]+)\]\.\[")
                    If Not result.Contains(objMatch.Groups(1).Value) Then result.Add(objMatch.Groups(1).Value)
                Next
            Next

            Return result

        End Function

        ''' <summary>
        ''' An output column or the left side of a criteria. Value is Access SQL such as
        ''' [freq].[freq_min].
        ''' </summary>
        <Serializable()> _
        Public Class SQLExpression

            Public Name As String
            Public Value As String
            Public Type As typExpression

            Public Sub New()

            End Sub

            Public Sub New(ByVal strName As String, ByVal strValue As String, ByVal typ As typExpression)
                Name = strName
                Value = strValue
                Type = typ
            End Sub

            Public Function Clone() As SQLExpression
                Return New SQLExpression(Name, Value, Type)
            End Function

            Public Function IsFrequencyRange() As Boolean
                Return Type = typExpression.typCUSTOMFREQRANGE OrElse
                       Type = typExpression.typCUSTOMFREQRANGEMERGE OrElse
                       Type = typExpression.typCUSTOMFREQBAND
            End Function

            ''' <summary>
            ''' A frequency column gives the row's range as "min|max" text in MHz, from the fields
            ''' the schema says bound it.
            ''' </summary>
            Public Function ToSQL(ByVal objSchema As Schema) As String

                If IsFrequencyRange() Then
                    Dim strBounds() As String = objSchema.RangeBounds(Value)
                    Return strBounds(0) & " & '|' & " & strBounds(1)
                Else
                    Return Value
                End If

            End Function

        End Class

        ''' <summary>
        ''' A single value of a type. Nothing stands for a null value.
        ''' </summary>
        <Serializable()> _
        Public Class SQLValue
            Implements interfaceCriteriaValue

            Public Value As Object
            Public Type As typExpression

            Public Sub New(ByVal objValue As Object, ByVal typ As typExpression)
                Value = objValue
                Type = typ
            End Sub

            Public Function Clone() As interfaceCriteriaValue Implements interfaceCriteriaValue.Clone
                Return New SQLValue(Value, Type)
            End Function

            ''' <summary>
            ''' The value as an Access literal: text quoted with quotes doubled, numbers in
            ''' invariant form, True/False, dates as #yyyy-MM-dd HH:mm:ss#.
            ''' </summary>
            Public Function ToSQL() As String

                Select Case Type
                    Case typExpression.typString
                        Return "'" & Value.ToString.Replace("'", "''") & "'"
                    Case typExpression.typBoolean
                        Return If(CBool(Value), "True", "False")
                    Case typExpression.typDate
                        Return "#" & CDate(Value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "#"
                    Case Else
                        Return Convert.ToString(Value, CultureInfo.InvariantCulture)
                End Select

            End Function

            Public Overrides Function ToString() As String
                Return If(Value Is Nothing, "", Value.ToString)
            End Function

            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Return TypeOf obj Is SQLValue AndAlso CompareTo(obj) = 0
            End Function

            Public Overrides Function GetHashCode() As Integer
                Return ToString.GetHashCode
            End Function

            ''' <summary>
            ''' Nothing sorts first; numbers compare as numbers, anything else through its own
            ''' IComparable (text, dates, booleans, frequency bands).
            ''' </summary>
            Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

                Dim objOther As Object = DirectCast(obj, SQLValue).Value

                If Value Is Nothing OrElse objOther Is Nothing Then
                    Return (Value IsNot Nothing).CompareTo(objOther IsNot Nothing)
                ElseIf Type = typExpression.typNumeric OrElse Type = typExpression.typInteger Then
                    Return Convert.ToDouble(Value).CompareTo(Convert.ToDouble(objOther))
                Else
                    Return DirectCast(Value, IComparable).CompareTo(objOther)
                End If

            End Function

        End Class

        ''' <summary>
        ''' A frequency range in MHz from a frequency column.
        ''' </summary>
        <Serializable()> _
        Public Class SQLRange
            Implements interfaceCriteriaValue

            Public ValueMin As Double
            Public ValueMax As Double
            Public Type As typExpression

            Public Sub New(ByVal dblMin As Double, ByVal dblMax As Double, ByVal typ As typExpression)
                ValueMin = dblMin
                ValueMax = dblMax
                Type = typ
            End Sub

            Public Function Clone() As interfaceCriteriaValue Implements interfaceCriteriaValue.Clone
                Return New SQLRange(ValueMin, ValueMax, Type)
            End Function

            Public Overrides Function ToString() As String
                Return ValueMin.ToString & " - " & ValueMax.ToString
            End Function

            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Return TypeOf obj Is SQLRange AndAlso CompareTo(obj) = 0
            End Function

            Public Overrides Function GetHashCode() As Integer
                Return ValueMin.GetHashCode Xor ValueMax.GetHashCode
            End Function

            Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

                Dim objOther As SQLRange = DirectCast(obj, SQLRange)

                If ValueMin = objOther.ValueMin Then
                    Return ValueMax.CompareTo(objOther.ValueMax)
                Else
                    Return ValueMin.CompareTo(objOther.ValueMin)
                End If

            End Function

        End Class

        ''' <summary>
        ''' ExpressionA compared with ExpressionB. A Nothing ExpressionB is a value still to be
        ''' given; a Nothing value in it tests for null.
        ''' </summary>
        <Serializable()> _
        Public Class SQLCriteria
            Implements interfaceCriteria

            Public Enum typCompOperator
                equals
                notequals
                greaterthan
                greaterthanorequals
                lessthan
                lessthanorequals
            End Enum

            Public ExpressionA As SQLExpression
            Public typOperator As typCompOperator
            Public ExpressionB As interfaceCriteriaValue

            Public Sub New()

            End Sub

            Public Sub New(ByVal objExpressionA As SQLExpression, ByVal typ As typCompOperator, ByVal objExpressionB As interfaceCriteriaValue)
                ExpressionA = objExpressionA
                typOperator = typ
                ExpressionB = objExpressionB
            End Sub

            Public Function Clone() As interfaceCriteria Implements interfaceCriteria.Clone
                Return New SQLCriteria(ExpressionA.Clone, typOperator, If(ExpressionB Is Nothing, Nothing, ExpressionB.Clone))
            End Function

            ''' <summary>
            ''' A frequency column compared with a range or a band keeps the rows whose range
            ''' overlaps it, as the summary's overlap test does: [freq].[freq_max] above its start
            ''' and [freq].[freq_min] below its end.
            ''' </summary>
            Public Function ToSQL(ByVal objSchema As Schema) As String Implements interfaceCriteria.ToSQL

                Dim objValue As SQLValue = TryCast(ExpressionB, SQLValue)

                If ExpressionA.IsFrequencyRange AndAlso (TypeOf ExpressionB Is SQLRange OrElse TypeOf objValue.Value Is FrequencyBands.Band) Then
                    Dim objRange As SQLRange = TryCast(ExpressionB, SQLRange)
                    If objRange Is Nothing Then
                        Dim objBand As FrequencyBands.Band = DirectCast(objValue.Value, FrequencyBands.Band)
                        objRange = New SQLRange(objBand.Minimum, objBand.Maximum, typExpression.typNumeric)
                    End If
                    Dim strBounds() As String = objSchema.RangeBounds(ExpressionA.Value)
                    Return "(" & strBounds(1) & " > " & objRange.ValueMin.ToString(CultureInfo.InvariantCulture) &
                           " AND " & strBounds(0) & " < " & objRange.ValueMax.ToString(CultureInfo.InvariantCulture) & ")"
                ElseIf objValue IsNot Nothing AndAlso objValue.Value Is Nothing Then
                    Return ExpressionA.ToSQL(objSchema) & If(typOperator = typCompOperator.notequals, " Is Not Null", " Is Null")
                Else
                    Dim strOperator() As String = {"=", "<>", ">", ">=", "<", "<="}
                    Return ExpressionA.ToSQL(objSchema) & " " & strOperator(typOperator) & " " & objValue.ToSQL
                End If

            End Function

        End Class

        ''' <summary>
        ''' A group of criteria joined by AND or OR, written in brackets.
        ''' </summary>
        <Serializable()> _
        Public Class SQLLogical
            Implements interfaceCriteria

            Public Enum typLogical
                typAND
                typOR
            End Enum

            Public Children As New List(Of interfaceCriteria)
            Public Type As typLogical = typLogical.typAND

            Public Sub New()

            End Sub

            Public Sub New(ByVal objChildren() As interfaceCriteria)
                Children.AddRange(objChildren)
            End Sub

            Public Function Clone() As interfaceCriteria Implements interfaceCriteria.Clone

                Dim obj As New SQLLogical
                obj.Type = Type
                For Each objChild As interfaceCriteria In Children
                    obj.Children.Add(objChild.Clone)
                Next

                Return obj

            End Function

            Public Function ToSQL(ByVal objSchema As Schema) As String Implements interfaceCriteria.ToSQL

                Dim lst As New List(Of String)
                For Each objChild As interfaceCriteria In Children
                    lst.Add("(" & objChild.ToSQL(objSchema) & ")")
                Next

                Return String.Join(If(Type = typLogical.typOR, " OR ", " AND "), lst)

            End Function

        End Class

    End Class

End Namespace
