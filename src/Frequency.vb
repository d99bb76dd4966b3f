''' <summary>
''' A frequency range. The strings given to the constructor are MHz values in the current culture,
''' and Type is the unit the range is shown in. Item and Maximum give the limits in any unit.
''' </summary>
<Serializable()> _
Public Class Frequency

    Public Enum enumType
        Hz
        kHz
        MHz
        GHz
    End Enum

    Public MinimumMHz As Double
    Public MaximumMHz As Double
    Public Type As enumType

    Public Sub New(ByVal minimum As String, ByVal maximum As String, ByVal type As enumType)
        Me.New(Double.Parse(minimum), Double.Parse(maximum), type)
    End Sub

    Friend Sub New(ByVal dblMinimumMHz As Double, ByVal dblMaximumMHz As Double, ByVal type As enumType)
        MinimumMHz = dblMinimumMHz
        MaximumMHz = dblMaximumMHz
        Me.Type = type
    End Sub

    ''' <summary>
    ''' The minimum in the given unit. Example: Item(kHz) of 430-440 MHz is 430000.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal type As enumType) As Double
        Get
            Return ToUnit(MinimumMHz, type)
        End Get
    End Property

    Public ReadOnly Property Maximum(ByVal type As enumType) As Double
        Get
            Return ToUnit(MaximumMHz, type)
        End Get
    End Property

    Private Shared Function ToUnit(ByVal dblMHz As Double, ByVal type As enumType) As Double
        Select Case type
            Case enumType.Hz
                Return dblMHz * 1000000.0
            Case enumType.kHz
                Return dblMHz * 1000.0
            Case enumType.GHz
                Return dblMHz / 1000.0
            Case Else
                Return dblMHz
        End Select
    End Function

End Class

''' <summary>
''' Ranges in ascending order (by minimum, then maximum). With merging on, ranges that overlap,
''' touch or lie no more than gap MHz apart become one. Example: 430-432 and 432.5-440 with gap 1
''' give 430-440.
''' </summary>
<Serializable()> _
Public Class Frequencies

    Public Data As New List(Of Frequency)

    Public Sub New(ByVal list As List(Of Frequency), ByVal merge As Boolean, Optional ByVal gap As Double = 0)

        Dim lstSorted As List(Of Frequency) = list.OrderBy(Function(f) f.MinimumMHz).ThenBy(Function(f) f.MaximumMHz).ToList

        For Each objFreq As Frequency In lstSorted
            Dim objLast As Frequency = If(Data.Count > 0, Data(Data.Count - 1), Nothing)
            If merge AndAlso objLast IsNot Nothing AndAlso objFreq.MinimumMHz - objLast.MaximumMHz <= gap Then
                ' The merged range is a new object, so the caller's ranges stay as they were.
                Data(Data.Count - 1) = New Frequency(objLast.MinimumMHz, Math.Max(objLast.MaximumMHz, objFreq.MaximumMHz), objLast.Type)
            Else
                Data.Add(objFreq)
            End If
        Next

    End Sub

End Class

''' <summary>
''' A table of named bands, held in MHz.
''' </summary>
<Serializable()> _
Public Class FrequencyBands

    <Serializable()> _
    Public Class Band
        Implements IComparable

        Public Name As String
        Public Minimum As Double
        Public Maximum As Double

        Public Sub New(ByVal strName As String, ByVal dblMinimum As Double, ByVal dblMaximum As Double)
            Name = strName
            Minimum = dblMinimum
            Maximum = dblMaximum
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As Band = TryCast(obj, Band)
            Return other IsNot Nothing AndAlso other.Name = Name AndAlso other.Minimum = Minimum AndAlso other.Maximum = Maximum
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Minimum.GetHashCode Xor Maximum.GetHashCode
        End Function

        ''' <summary>
        ''' Orders by minimum, then maximum, then name.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim other As Band = DirectCast(obj, Band)
            If Minimum <> other.Minimum Then Return Minimum.CompareTo(other.Minimum)
            If Maximum <> other.Maximum Then Return Maximum.CompareTo(other.Maximum)
            Return String.Compare(Name, other.Name)
        End Function
    End Class

    Public Bands As New List(Of Band)

    Public Sub New(ByVal ParamArray arrBands() As Band)
        Bands.AddRange(arrBands)
    End Sub

    ''' <summary>
    ''' Every band the range overlaps, in ascending order. Touching a band's edge does not count:
    ''' 28-30 MHz is HF only, 29.7-30.005 MHz is HF and VHF.
    ''' </summary>
    Public Function RetrieveBands(ByVal freq As Frequency) As List(Of Band)
        Dim result As List(Of Band) = Bands.FindAll(Function(b) freq.MinimumMHz < b.Maximum AndAlso freq.MaximumMHz > b.Minimum)
        result.Sort()
        Return result
    End Function

End Class
