''' <summary>
''' Arithmetic mean: Value1 holds the running sum and Value3 the count, and the division happens
''' once in Finish. The caller owns Value3 and must start it at 0 for each run.
''' </summary>
Public Class aggMean
    Inherits clsAggregation

    Public Overrides Function Name() As String
        Return "Mean"
    End Function

    Public Overrides Function Description() As String
        Return "Averages a mean."
    End Function

    Public Overrides Function Key() As String
        Return "MEAN"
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
        Return 0.0
    End Function

    Public Overrides Function SingleValue(bDirection As ctcDirection, Optional ByVal dBaseVal As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False) As Double
        'SingleValue can be used to change the value before it gets to Combine.
        'you might want to do something like eliminate negatives, make sure numbers are in a certain range, or minimize the effect of outliers
        Return dBaseVal
    End Function

    Public Overrides Sub Combine(bDirection As ctcDirection, ByRef Value1 As Double, ByRef Value2 As Double, Optional ByRef Value3 As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False)
        'Value1 and Result are always on a "level" in the detail list
        'Value3 should always be a count if you 're using it in the "mean" aggregation.
        'typically you do not assign anything to Value3, just manipulate it.
        'If you want to do something else with Value3 or need to add more functionality, with more apps this could be optional.
        bFlag = False
        ' While the sum is still 0, a zero value is neither added nor counted.
        If Value1 = 0 Then
            If Value2 = 0 Then
                Value1 = 0
            Else
                ' The first nonzero value starts the sum.
                Value1 = Value2
                Value3 += 1
            End If
        Else
            ' Once the sum is nonzero, a zero value still adds to the count and pulls the mean
            ' down. For example, 4, 0, 2 gives sum 6, count 3, mean 2, but 0, 4, 2 gives sum 6,
            ' count 2, mean 3.
            If Value2 = 0 Then
                Value1 = Value1
                Value3 += 1
            Else
                Value1 += Value2
                Value3 += 1
            End If
        End If
    End Sub

    Public Overrides Sub Finish(bDirection As ctcDirection, ByRef Value1 As Double, ByRef Value2 As Double, Optional ByRef Value3 As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False)
        ' A count of 0 leaves Value1 as it is (0 when no nonzero value arrived) and avoids
        ' dividing by zero.
        If Value3 > 0 Then Value1 /= Value3
    End Sub
End Class
