''' <summary>
''' Distinct values, each with a weight, kept in ascending order, or descending when made with True.
''' </summary>
Public Class colWeightedList
    Private m_Weights As SortedDictionary(Of Double, Double)

    Public Sub New(bDescending As Boolean)
        If bDescending Then
            m_Weights = New SortedDictionary(Of Double, Double)(Comparer(Of Double).Create(Function(a, b) b.CompareTo(a)))
        Else
            m_Weights = New SortedDictionary(Of Double, Double)
        End If
    End Sub
    ''' <summary>
    ''' Adds weight to the value's weight; a new value starts at 0.
    ''' </summary>
    Public Sub Add(dValue As Double, dWeight As Double)
        m_Weights(dValue) = GetWeight(dValue) + dWeight
    End Sub
    ''' <summary>
    ''' The value's weight; 0 for a value never added.
    ''' </summary>
    Public Function GetWeight(dValue As Double) As Double
        Dim dWeight As Double = 0.0
        m_Weights.TryGetValue(dValue, dWeight)
        Return dWeight
    End Function
    ''' <summary>
    ''' Every value that has the highest weight, in order; Nothing when the list is empty.
    ''' </summary>
    Public Function GetHighWeightedValues() As Double()
        If m_Weights.Count = 0 Then Return Nothing
        Dim dMax As Double = m_Weights.Values.Max()
        Return m_Weights.Where(Function(p) p.Value = dMax).Select(Function(p) p.Key).ToArray()
    End Function
    ''' <summary>
    ''' The middle value of an odd number of values, the two middle values of an even number;
    ''' Nothing when the list is empty.
    ''' </summary>
    Public Function GetMidValues() As Double()
        If m_Weights.Count = 0 Then Return Nothing
        Return m_Weights.Keys.Skip((m_Weights.Count - 1) \ 2).Take(2 - m_Weights.Count Mod 2).ToArray()
    End Function
    Public Sub Clear()
        m_Weights.Clear()
    End Sub
End Class
