''' <summary>
''' Holds a name paired with an integer index and has no behaviour.
''' </summary>
Public Class clsThreadLink
    Public Name As String
    Public Index As Integer
End Class
