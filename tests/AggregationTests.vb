''' <summary>
''' Checks each aggregation by running it through the caller's order of steps in Aggregate and
''' comparing the result with one worked by hand, over plain series, zeros, all-zero input and ties.
''' Another test calls aggSum's underscore steps with True or False and a second aggregation to show
''' whose step runs, and the last checks the fields clsQuote keeps.
''' </summary>
Public Class AggregationTests
    ' Runs an aggregation as a caller does: Base, then SingleValue and Combine for each value, then
    ' Finish; Value1 is the result and Value3 starts at 0.
    Private Shared Function Aggregate(a As clsAggregation, ParamArray values() As Double) As Double
        Dim cCol As colWeightedList = Nothing
        Dim dValue3 As Double = 0.0
        Dim dValue1 As Double = a.Base(ctcDirection.Forward, cCol)
        For Each d As Double In values
            ' Each raw value goes through SingleValue first, and Combine then folds the result
            ' into dValue1 and dValue3.
            a.Combine(ctcDirection.Forward, dValue1, a.SingleValue(ctcDirection.Forward, d, cCol), dValue3, cCol)
        Next
        a.Finish(ctcDirection.Forward, dValue1, 0.0, dValue3, cCol)
        Return dValue1
    End Function

    ''' <summary>
    ''' For 2, 6, 4, 6: sum 18, mean 18 / 4 = 4.5, product 288, open takes the first value 2, mode 6
    ''' (seen twice), and the low weighted median is 4, the lower of the middle pair 4 and 6.
    ''' </summary>
    <Theory>
    <InlineData(GetType(aggSum), 18.0)>
    <InlineData(GetType(aggMean), 4.5)>
    <InlineData(GetType(aggMultiply), 288.0)>
    <InlineData(GetType(aggOpen), 2.0)>
    <InlineData(GetType(aggRunningAverage), 5.0)>
    <InlineData(GetType(aggLowMode), 6.0)>
    <InlineData(GetType(aggLowWeightedMedian), 4.0)>
    Public Sub AggregatesASeries(t As Type, dExpected As Double)
        ' Series 2, 6, 4, 6: running average 4, 4, 5.
        Assert.Equal(dExpected, Aggregate(Activator.CreateInstance(t), 2, 6, 4, 6))
    End Sub

    <Fact>
    Public Sub ZerosAreNoDataUntilAValueArrives()
        ' Mean of 4, 0, 2 is 6 / 3, so a zero after a value counts, while 0, 4, 2 gives 6 / 2, so
        ' a leading zero does not; multiply skips both zeros in 0, 2, 0, 3, and open takes 5, the
        ' first nonzero value.
        Assert.Equal(2.0, Aggregate(New aggMean, 4, 0, 2))
        Assert.Equal(3.0, Aggregate(New aggMean, 0, 4, 2))
        Assert.Equal(6.0, Aggregate(New aggMultiply, 0, 2, 0, 3))
        Assert.Equal(5.0, Aggregate(New aggOpen, 0, 5, 7))
    End Sub

    <Fact>
    Public Sub TiesGoToTheHeavierThenTheLowerValue()
        ' 7, 3 and 5 each occur twice, so the lowest, 3, wins; in 5, 5, 5, 7 the heavier 5 wins,
        ' and in 5, 5, 7, 7 the tie goes to the lower 5.
        Assert.Equal(3.0, Aggregate(New aggLowMode, 7, 7, 3, 3, 5, 5))
        Assert.Equal(5.0, Aggregate(New aggLowWeightedMedian, 5, 5, 5, 7))
        Assert.Equal(7.0, Aggregate(New aggLowWeightedMedian, 5, 7, 7, 7))
        Assert.Equal(5.0, Aggregate(New aggLowWeightedMedian, 5, 5, 7, 7))
        Assert.Equal(5.0, Aggregate(New aggLowWeightedMedian, 9, 9, 1, 1, 5))
    End Sub

    <Fact>
    Public Sub NoNonzeroValueGivesZero()
        For Each a As clsAggregation In {New aggSum, New aggMean, New aggMultiply, New aggOpen, New aggRunningAverage, New aggLowMode, New aggLowWeightedMedian}
            Assert.Equal(0.0, Aggregate(a, 0, 0))
        Next
    End Sub

    Private Class aggTwice
        Inherits clsAggregation
        Public Overrides Function SingleValue(bDirection As ctcDirection, Optional ByVal dBaseVal As Double = 0.0, Optional ByRef cCol As colWeightedList = Nothing, Optional ByRef bFlag As Boolean = False) As Double
            Return dBaseVal * 2
        End Function
    End Class

    <Fact>
    Public Sub UnderscoreStepsRouteToTheCallingTypeOnlyWhenAsked()
        Dim sum As New aggSum
        Dim cCol As colWeightedList = Nothing
        Dim aLowMode As clsAggregation = New aggLowMode
        sum._Base(True, aLowMode, ctcDirection.Forward, cCol)
        Assert.NotNull(cCol)
        cCol = Nothing
        sum._Base(False, aLowMode, ctcDirection.Forward, cCol)
        Assert.Null(cCol)

        Dim aTwice As clsAggregation = New aggTwice
        ' With True the given aggregation's step runs, and aggTwice doubles 3 to 6; with False
        ' aggSum's own step passes 3 through.
        Assert.Equal(6.0, sum._SingleValue(True, aTwice, ctcDirection.Forward, 3))
        Assert.Equal(3.0, sum._SingleValue(False, aTwice, ctcDirection.Forward, 3))

        Dim aMultiply As clsAggregation = New aggMultiply
        Dim dValue1 As Double = 2, dValue2 As Double = 3
        ' aggMultiply's Combine gives 2 * 3 = 6, and aggSum's own Combine then adds 3, giving 9.
        sum._Combine(True, aMultiply, ctcDirection.Forward, dValue1, dValue2)
        Assert.Equal(6.0, dValue1)
        sum._Combine(False, aMultiply, ctcDirection.Forward, dValue1, dValue2)
        Assert.Equal(9.0, dValue1)

        Dim aMean As clsAggregation = New aggMean
        Dim dCount As Double = 3
        sum._Finish(False, aMean, ctcDirection.Forward, dValue1, dValue2, dCount)
        Assert.Equal(9.0, dValue1)
        ' aggMean's Finish divides 9 by the count 3, while aggSum's own Finish just before left 9
        ' unchanged.
        sum._Finish(True, aMean, ctcDirection.Forward, dValue1, dValue2, dCount)
        Assert.Equal(3.0, dValue1)
    End Sub

    <Fact>
    Public Sub QuoteTakesItsTimestampFromTheString()
        Dim q As New clsQuote("2011-07-29 09:30:00", 10.5, 11, 12, 10, 5000)
        Assert.Equal(New DateTime(2011, 7, 29, 9, 30, 0), q.Timestamp)
        Assert.Equal({10.5, 11, 12, 10, 5000}, {q.Open, q.Close, q.High, q.Low, q.Volume})
    End Sub
End Class
