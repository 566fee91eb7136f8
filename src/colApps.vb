Public Class clsAppHeader
  Public Name As String
  Public Key As String = Nothing
  Public Description As String
  Public Plugins As List(Of String)
  Public Instances As Integer = 0
  Public MaxInstances As Integer
  Public AutoStart As Integer = 0
End Class

Public Class colApps
  Private m_Available As List(Of KeyValuePair(Of String, clsAppHeader)) ' White pages
  Private m_Loaded As List(Of KeyValuePair(Of String, clsApp)) ' Yellow pages
  ReadOnly Property Available As List(Of KeyValuePair(Of String, clsAppHeader))
    Get

      Return m_Available

    End Get
  End Property
  ReadOnly Property Loaded As List(Of KeyValuePair(Of String, clsApp))
    Get

      Return m_Loaded

    End Get
  End Property
  ''' <summary>
  ''' Reads one .app file of "KEYWORD value" lines. Keywords match case-insensitively, unknown
  ''' keywords and blank lines are ignored, and missing KEY or NAME stay "unknown".
  ''' </summary>
  Private Sub addAvailable(sFilename As String)

    Dim sLines() As String = System.IO.File.ReadAllLines(sFilename)
    Dim sKey As String = "unknown"
    Dim sName As String = "unknown"
    Dim sDescription As String = ""
    Dim lPlugins As New List(Of String)
    Dim iInstancesMax As Integer = 0
    Dim iAutoStart As Integer = 0

    For Each sLine As String In sLines
      If sLine.Length > 0 Then
        ' The limit of 2 splits only at the first space, so values keep their spaces, e.g. "NAME
        ' Daily Bars" gives "Daily Bars". A known keyword with no value leaves sA(1) missing and
        ' throws.
        Dim sA() As String = Split(sLine, " ", 2, CompareMethod.Text)
        Select Case sA(0).ToUpper
          Case "KEY" : sKey = sA(1)
          Case "NAME" : sName = sA(1)
          Case "DESCRIPTION" : sDescription = sA(1)
          Case "PLUGIN" : lPlugins.Add(sA(1))
          ' Implicit String to Integer conversion; non-numeric text throws.
          Case "MAXINSTANCES" : iInstancesMax = sA(1)
          Case "AUTOSTART" : iAutoStart = sA(1)
        End Select
      End If
    Next

    ' Duplicate keys are not rejected; every file becomes its own entry.
    Dim kvpNew As New KeyValuePair(Of String, clsAppHeader)(sKey, New clsAppHeader)

    With kvpNew.Value
      .Key = sKey
      .Name = sName
      .Description = sDescription
      .Plugins = lPlugins
      .Instances = 0
      .MaxInstances = iInstancesMax
      .AutoStart = iAutoStart
    End With

    m_Available.Add(kvpNew)

    lPlugins = Nothing

  End Sub
  Private Sub clearAvailable()

    ' Remove all items from Available collection.

    Dim iCount As Integer = m_Available.Count
    ' Removing from the end keeps the remaining indices valid while the count shrinks.
    If iCount > 0 Then
      Do
        removeAvailable(iCount - 1)
        iCount -= 1
      Loop While iCount >= 1
    End If

  End Sub
  Private Function indexAvailable(sKey As String) As Integer

    ' Find and return the index of the first item in the Available
    ' collection that has a Key value equal to the sKey argument.
    ' Return -1 if no match is found.

    Dim iCount As Integer = m_Available.Count
    If iCount > 0 Then
      Dim p As KeyValuePair(Of String, clsAppHeader)
      Do
        ' The scan runs from the end, so with duplicate keys the last-added match is returned.
        p = m_Available(iCount - 1)
        If p.Value.Key = sKey Then Return iCount - 1
        iCount -= 1
      Loop While iCount >= 1
    End If

    ' No match found
    Return -1

  End Function
  ''' <summary>
  ''' A rescan replaces the whole list. A missing folder or an unreadable file throws, which can
  ''' leave the list partly filled.
  ''' </summary>
  Sub populateAvailable(Optional FromDirectory As String = "")

    ' Scans FromDirectory (or Apps subdirectory within AppDomain's
    ' BaseDirectory) for .app filenames. Reads and adds clsAppHeader
    ' object for each, to the Available collection.

    clearAvailable()

    If FromDirectory.Length < 1 Then FromDirectory = AppDomain.CurrentDomain.BaseDirectory & "Apps\"

    Dim sDirectoryEntries() As String = IO.Directory.GetFileSystemEntries(FromDirectory, "*.app")

    For Each sEntry As String In sDirectoryEntries
      addAvailable(sEntry)
    Next

  End Sub
  Private Sub removeAvailable(index As Integer)

    ' Remove item from Available collection at the given
    ' index number

    m_Available.Remove(m_Available(index))

  End Sub
  ''' <summary>
  ''' An unknown key gives index -1, and m_Available(-1) throws ArgumentOutOfRangeException.
  ''' </summary>
  Private Sub removeAvailable(key As String)

    ' Remove the first item (if any) from the Available
    ' collection found to have .Key = key.

    m_Available.Remove(m_Available(indexAvailable(key)))

  End Sub

  ''' <summary>
  ''' Both lists exist from construction, so the properties never return Nothing.
  ''' </summary>
  Sub New()

    m_Available = New List(Of KeyValuePair(Of String, clsAppHeader))
    m_Loaded = New List(Of KeyValuePair(Of String, clsApp))

  End Sub
End Class
