''' <summary>
''' Median taken from cCol's middle values. When there are two, the one with the higher weight wins,
''' and on equal weight the lower value wins.
''' </summary>
Public Class aggLowWeightedMedian
    Inherits clsAggregation

    Public Overrides Function Name() As String
        Return "Low Weighted Median"
    End Function

    Public Overrides Function Description() As String
        Return "Selects the median number in a unique set, resolving ties by considering the mode of the two, or as a last resort taking the low median."
    End Function

    Public Overrides Function Key() As String
        Return "LOWWEIGHTEDMEDIAN"
    End Function

    Public Overrides Function Base(bDirection As ctcDirection, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False) As Double
        'This function specifically requests any data structures your function might need to calculate a SingleValue
        'In cCol, return any data structure you want. It will be the same object passed into your SingleValue function.
        'Be sure to follow similar structure in all the clsAggregation functions:
        '************************************************************************************************************
        '   If a function needs the colWeightedList to calculate a SingleValue, implement as follows:
        '       Base:        cCol = New colWeightedList
        '       Combine:     cCol.Add(xValue)
        '       SingleValue: cCol.GetWeight(dValue)
        '       Finish:      .get whatever lists you need as results, do calculations from that data, show result, then:  cCol.Clear() 
        '
        '   If a function needs just central(mean) or mode, assign char objCentralType:
        '       Plugin initialization: can choose Central.mode,Central.mean,Central.both
        '       Combine:   
        '               ' if bMean then dBase = dBase + Value2 Else MinMax(dMax,dMin,Value2)
        '               ' if bMode then cCol.Add(xValue)
        '       Finish:
        '               mean is  Value1/iCount
        '               and/or modes available as cCol.getlist()  or  Array.Sort(cCol.GetHighWeightedValues(2))
        '       '***2011.0729 get(2) was not working,had to be nonextension sort command without the "2". I fixed it; should work now.
        '************************************************************************************************************
        cCol = New colWeightedList(False)

        Return 0.0
    End Function

    Public Overrides Function SingleValue(bDirection As ctcDirection, Optional ByVal dBaseVal As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False) As Double
        'SingleValue can be used to change the value before it gets to Combine.
        'you might want to do something like eliminate negatives, make sure numbers are in a certain range, or minimize the effect of outliers
        Return dBaseVal
    End Function

    Public Overrides Sub Combine(bDirection As ctcDirection, ByRef Value1 As Double, ByRef Value2 As Double, Optional ByRef Value3 As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False)
        bFlag = False

        ' A zero is treated as no data and is never counted. Each value adds a weight of 1.
        If (Value2 <> 0.0) Then cCol.Add(Value2, 1)
    End Sub

    Public Overrides Sub Finish(bDirection As ctcDirection, ByRef Value1 As Double, ByRef Value2 As Double, Optional ByRef Value3 As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False)
        Dim daDoubles As Double()
        ' Only the first two entries are examined when more than one comes back.
        daDoubles = cCol.GetMidValues
        Dim daWeight As Double()
        If daDoubles Is Nothing Then
            ' When no values were counted, the result is 0.
            Value1 = 0.0
        Else
            If UBound(daDoubles) > 0 Then
                'find out which median is more extreme if able, take lower one
                ReDim daWeight(1)
                ' The weights are the counts added in Combine. For example, middle values 5 and 7
                ' seen 3 and 1 times give 5, seen 1 and 3 times give 7, and seen twice each give
                ' 5.
                daWeight(0) = cCol.GetWeight(daDoubles(0))
                daWeight(1) = cCol.GetWeight(daDoubles(1))
                'Take the more extreme if av
                If daWeight(0) > daWeight(1) Then 'take lower
                    Value1 = daDoubles(0)
                Else
                    If daWeight(1) > daWeight(0) Then 'take higher
                        Value1 = daDoubles(1)
                    Else 'take lowest
                        If daDoubles(0) < daDoubles(1) Then Value1 = daDoubles(0) Else Value1 = daDoubles(1)
                    End If
                End If
            Else
                'median is just the array value
                Value1 = daDoubles(0)
            End If
        End If


        cCol.Clear()
        ' cCol is ByRef, so the caller's reference is cleared too. The next run must start with
        ' Base again.
        cCol = Nothing
    End Sub
End Class
