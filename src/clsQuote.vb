' Holds one price bar: a timestamp with open, close, high, low and volume values, set one by one
' or all at once through SetAll or the second constructor.
Partial Public Class clsQuote
    Dim m_Date As DateTime

    Public Sub SetAll(sTimestamp As String, dOpen As Double, dClose As Double, dHigh As Double, dLow As Double, dVolume As Double)
        ' The timestamp is parsed first, so a string DateTime.Parse rejects throws before any
        ' price field is assigned.
        SetTimestamp(sTimestamp)
        Open = dOpen
        Close = dClose
        High = dHigh
        Low = dLow
        Volume = dVolume
    End Sub
    ''' <summary>
    ''' Sets the timestamp from a string read with the invariant culture, e.g. "2011-07-29 09:30:00".
    ''' </summary>
    Public Sub SetTimestamp(sTimestamp As String)
        m_Date = DateTime.Parse(sTimestamp, Globalization.CultureInfo.InvariantCulture)
    End Sub


    Public Property Timestamp() As DateTime
        Get
            Return m_Date
        End Get
        Set(ByVal value As DateTime)
            m_Date = value
        End Set
    End Property


    Public Open As Double, Close As Double, High As Double, Low As Double, Volume As Double

    Public Sub New()
    End Sub
    Public Sub New(sTimestamp As String, dOpen As Double, dClose As Double, dHigh As Double, dLow As Double, dVolume As Double)
        SetAll(sTimestamp, dOpen, dClose, dHigh, dLow, dVolume)
    End Sub
End Class
