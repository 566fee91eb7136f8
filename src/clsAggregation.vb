''' <summary>
''' Base for every aggregation. Its defaults make a do-nothing aggregation: empty Name and Key, Base
''' returns 0, SingleValue passes the value through, and Combine and Finish leave values unchanged.
''' </summary>
Public Class clsAggregation

    ''' <summary>
    ''' Subclasses override these three to return their own label, description and key.
    ''' </summary>
    Public Overridable Function Name() As String
        Return ""
    End Function
    Public Overridable Function Description() As String
        Return ""
    End Function
    Public Overridable Function Key() As String
        Return ""
    End Function


    ''' <summary>
    ''' The underscore methods let a caller route a step to another aggregation. With
    ''' bUseCallingType the call goes to aCallingType, which then must not be Nothing; otherwise it
    ''' goes to this instance's override.
    ''' </summary>
    Public Function _Base(bUseCallingType As Boolean, ByRef aCallingType As clsAggregation, ByVal bDirection As ctcDirection, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False) As Double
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
        If bUseCallingType Then
            ' cCol and bFlag pass ByRef, so a list created by Base reaches the caller's variable.
            Return aCallingType.Base(bDirection, cCol, bFlag)
        Else
            Return Base(bDirection, cCol, bFlag)
        End If
    End Function
    ''' <summary>
    ''' The 0 returned here is what the shown Combine methods read as "no value yet".
    ''' </summary>
    Public Overridable Function Base(bDirection As ctcDirection, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False) As Double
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

    Public Function _SingleValue(bUseCallingType As Boolean, ByRef aCallingType As clsAggregation, bDirection As ctcDirection, Optional ByVal dBaseVal As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False) As Double
        'SingleValue can be used to change the value before it gets to Combine.
        'you might want to do something like eliminate negatives, make sure numbers are in a certain range, or minimize the effect of outliers
        If bUseCallingType Then
            ' dBaseVal is ByVal, so only the returned value carries a change; cCol and bFlag still
            ' pass ByRef.
            Return aCallingType.SingleValue(bDirection, dBaseVal, cCol, bFlag)
        Else
            Return SingleValue(bDirection, dBaseVal, cCol, bFlag)
        End If
    End Function
    Public Overridable Function SingleValue(bDirection As ctcDirection, Optional ByVal dBaseVal As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False) As Double
        'SingleValue can be used to change the value before it gets to Combine.
        'you might want to do something like eliminate negatives, make sure numbers are in a certain range, or minimize the effect of outliers
        Return dBaseVal
    End Function

    ''' <summary>
    ''' Value1, Value2 and Value3 pass ByRef, so whatever Combine writes lands in the caller's
    ''' variables.
    ''' </summary>
    Public Sub _Combine(bUseCallingType As Boolean, ByRef aCallingType As clsAggregation, bDirection As ctcDirection, ByRef Value1 As Double, ByRef Value2 As Double, Optional ByRef Value3 As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False)
        'Value1 and Result are always on a "level" in the detail list
        'Value3 should always be a count if you 're using it in the "mean" aggregation.
        'typically you do not assign anything to Value3, just manipulate it.
        'If you want to do something else with Value3 or need to add more functionality, with more apps this could be optional.
        If bUseCallingType Then
            aCallingType.Combine(bDirection, Value1, Value2, Value3, cCol, bFlag)
        Else
            Combine(bDirection, Value1, Value2, Value3, cCol, bFlag)
        End If
    End Sub
    ''' <summary>
    ''' Leaving Value1 unchanged means a bare clsAggregation yields its Base value.
    ''' </summary>
    Public Overridable Sub Combine(bDirection As ctcDirection, ByRef Value1 As Double, ByRef Value2 As Double, Optional ByRef Value3 As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False)
        'Value1 and Result are always on a "level" in the detail list
        'Value3 should always be a count if you 're using it in the "mean" aggregation.
        'typically you do not assign anything to Value3, just manipulate it.
        'If you want to do something else with Value3 or need to add more functionality, with more apps this could be optional.

    End Sub

    ''' <summary>
    ''' Finish in the list-based aggregations sets cCol to Nothing, and through this ByRef chain
    ''' that clears the caller's list.
    ''' </summary>
    Public Sub _Finish(bUseCallingType As Boolean, ByRef aCallingType As clsAggregation, bDirection As ctcDirection, ByRef Value1 As Double, ByRef Value2 As Double, Optional ByRef Value3 As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False)
        If bUseCallingType Then
            aCallingType.Finish(bDirection, Value1, Value2, Value3, cCol, bFlag)
        Else
            Finish(bDirection, Value1, Value2, Value3, cCol, bFlag)
        End If
    End Sub
    ''' <summary>
    ''' Leaving Value1 unchanged means no post-processing step runs for aggregations that don't
    ''' override this.
    ''' </summary>
    Public Overridable Sub Finish(bDirection As ctcDirection, ByRef Value1 As Double, ByRef Value2 As Double, Optional ByRef Value3 As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False)

    End Sub

End Class
