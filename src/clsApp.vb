''' <summary>
''' Collects status messages in an array that grows by one slot per call, and returns them as one
''' CRLF-joined string; the cap of m_MaxConsoleLength entries is applied only when the text is read,
''' so the array can grow past it between reads.
''' </summary>
Public Class clsApp
    Public Threads As colThreader
    Public Plugins As colPlugins
    Private m_ConsoleMessages() As clsAppConsoleMessage = New clsAppConsoleMessage() {}
    Private m_MaxConsoleLength As Integer = 10000

    Public Sub ConsoleMessage(sMessage As String, Optional eCMType As eConsoleMessageType = eConsoleMessageType.Status)
        ' UBound of the empty starting array is -1, so the first message lands at index 0.
        Dim iCount As Integer = UBound(m_ConsoleMessages) + 1
        ReDim Preserve m_ConsoleMessages(iCount)

        m_ConsoleMessages(iCount) = New clsAppConsoleMessage(sMessage, eCMType)
    End Sub
    Public Function ConsoleMessages() As String
        Dim iLength As Long = m_ConsoleMessages.Length
        ' Keeps the newest entries: with 10005 messages, items 5 to 10004 shift down to 0 to 9999,
        ' and the resize drops the leftover tail.
        If iLength > m_MaxConsoleLength Then
            Array.ConstrainedCopy(m_ConsoleMessages, iLength - m_MaxConsoleLength, m_ConsoleMessages, 0, m_MaxConsoleLength)
            Array.Resize(m_ConsoleMessages, m_MaxConsoleLength)
        End If

        Return String.Join(ControlChars.CrLf, Array.ConvertAll(m_ConsoleMessages, Function(m) m.Message))
    End Function
End Class

Public Class clsAppConsoleMessage
    Public Type As eConsoleMessageType
    Public Message As String
    Public Timestamp As DateTime = DateTime.Now
    Public Sub New(sMessage As String, Optional eCMType As eConsoleMessageType = eConsoleMessageType.Status)
        Type = eCMType
        Message = sMessage
    End Sub
End Class
