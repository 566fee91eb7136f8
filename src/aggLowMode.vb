''' <summary>
''' Mode of the nonzero values passed to Combine. When several values share the highest count, the
''' smallest of them wins.
''' </summary>
Public Class aggLowMode
    Inherits clsAggregation

    Public Overrides Function Name() As String
        Return "Low Mode"
    End Function

    Public Overrides Function Description() As String
        Return "Selects the mode in a unique set, resolving ties taking the low value."
    End Function

    Public Overrides Function Key() As String
        Return "LOWMODE"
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

        ' The returned 0 is the starting Value1. Only cCol carries state for this aggregation.
        Return 0.0
    End Function

    Public Overrides Function SingleValue(bDirection As ctcDirection, Optional ByVal dBaseVal As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False) As Double
        'SingleValue can be used to change the value before it gets to Combine.
        'you might want to do something like eliminate negatives, make sure numbers are in a certain range, or minimize the effect of outliers
        Return dBaseVal
    End Function

    Public Overrides Sub Combine(bDirection As ctcDirection, ByRef Value1 As Double, ByRef Value2 As Double, Optional ByRef Value3 As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False)
        bFlag = False

        ' A zero is treated as no data and is never counted, so a series of zeros has no mode.
        ' Each value adds a weight of 1.
        If (Value2 <> 0.0) Then cCol.Add(Value2, 1)
    End Sub

    Public Overrides Sub Finish(bDirection As ctcDirection, ByRef Value1 As Double, ByRef Value2 As Double, Optional ByRef Value3 As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False)
        Dim daDoubles As Double()
        ' Finish needs the list that Base created and Combine filled. Without Base first, cCol is
        ' Nothing and this call throws.
        daDoubles = cCol.GetHighWeightedValues
        Dim dArrayValue As Double = 0.0
        If daDoubles Is Nothing Then
            ' When no values were counted, the result is 0.
            Value1 = 0.0
        Else
            If UBound(daDoubles) > 0 Then
                'Take the lowest of the tied values
                Value1 = 0.0
                For Each dArrayValue In daDoubles
                    ' 0 marks "nothing picked yet". This works because Combine never adds 0 to the
                    ' list. For example, ties of 7, 3 and 5 give 3.
                    If Value1 = 0.0 Then
                        Value1 = dArrayValue
                    Else
                        If dArrayValue < Value1 Then Value1 = dArrayValue
                    End If
                Next
            Else
                'mode is just the array value
                Value1 = daDoubles(0)
            End If
        End If

        cCol.Clear()
        ' cCol is ByRef, so the caller's reference is cleared too. The next run must start with
        ' Base again.
        cCol = Nothing
    End Sub
End Class
