''' <summary>
''' First nonzero value in the order Combine is called. The result depends entirely on the order in
''' which the caller feeds the values.
''' </summary>
Public Class aggOpen
    Inherits clsAggregation

    Public Overrides Function Name() As String
        Return "Open"
    End Function

    Public Overrides Function Description() As String
        Return "Selects the starting numerical value."
    End Function

    Public Overrides Function Key() As String
        Return "OPEN"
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
        Return 0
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
        ' Once Value1 is nonzero it is never replaced, and zeros before it are skipped. For
        ' example, 0, 5, 7 gives 5.
        If Value1 = 0 Then
            If Value2 = 0 Then
                Value1 = 0
            Else
                Value1 = Value2
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing to finish here. Input that is all zeros gives 0.
    ''' </summary>
    Public Overrides Sub Finish(bDirection As ctcDirection, ByRef Value1 As Double, ByRef Value2 As Double, Optional ByRef Value3 As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False)

    End Sub

End Class
