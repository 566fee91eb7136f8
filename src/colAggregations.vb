''' <summary>
''' Maps string keys to clsAggregation objects, adding nothing to Dictionary.
''' </summary>
Public Class colAggregations
  Inherits Dictionary(Of String, clsAggregation)

End Class
