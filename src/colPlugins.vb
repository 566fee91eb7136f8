''' <summary>
''' Describes one plugin DLL. Only Instances changes after construction.
''' </summary>
Public Class clsPluginHeader
  Private m_Filename As String
  Private m_Name As String
  Private m_Key As String
  Private m_ClassName As String
  Private m_Description As String
  Private m_Instances As Integer = 0
  Private m_ListenPort As Integer
  Private m_MaxInstances As Integer
  Private m_AutoStart As Boolean
  Private m_PluginType As ePluginType
  ReadOnly Property Filename As String
    Get

      Return m_Filename

    End Get
  End Property
  ReadOnly Property Name As String
    Get

      Return m_Name

    End Get
  End Property
  ReadOnly Property Key As String
    Get

      Return m_Key

    End Get
  End Property
  ReadOnly Property ClassName As String
    Get

      Return m_ClassName

    End Get
  End Property
  ReadOnly Property Description As String
    Get

      Return m_Description

    End Get
  End Property
  ''' <summary>
  ''' Load raises this for service plugins and removeLoaded lowers it.
  ''' </summary>
  Property Instances As Integer
    Get

      Return m_Instances

    End Get
    Set(value As Integer)

      m_Instances = value

    End Set
  End Property
  ReadOnly Property MaxInstances As Integer
    Get

      Return m_MaxInstances

    End Get
  End Property
  ReadOnly Property AutoStart As Boolean
    Get

      Return m_AutoStart

    End Get
  End Property
  ReadOnly Property PluginType As ePluginType
    Get

      Return m_PluginType

    End Get
  End Property
  ReadOnly Property ListenPort As Integer
    Get

      Return m_ListenPort

    End Get
  End Property
  Sub New(sFilename As String, sName As String, sKey As String, sClassname As String, sDescription As String, iMaxInstances As Integer, bAutoStart As Boolean, pPluginType As ePluginType, iListenPort As Integer)

    m_Filename = sFilename
    m_Name = sName
    m_Key = sKey
    m_ClassName = sClassname
    m_Description = sDescription
    m_MaxInstances = iMaxInstances
    m_AutoStart = bAutoStart
    m_PluginType = pPluginType
    m_ListenPort = iListenPort

  End Sub

End Class

Public Class colPlugins
  Public App As clsApp
  Private m_Available As List(Of KeyValuePair(Of String, clsPluginHeader)) ' White pages
  ''' <summary>
  ''' Keys here are plugin key plus tick count, not the plugin key alone.
  ''' </summary>
  Private m_Loaded As List(Of KeyValuePair(Of String, Object)) ' Yellow pages
  ReadOnly Property Available As List(Of KeyValuePair(Of String, clsPluginHeader))
    Get

      Return m_Available

    End Get
  End Property
  ReadOnly Property Loaded As List(Of KeyValuePair(Of String, Object))
    Get

      Return m_Loaded

    End Get
  End Property
  ''' <summary>
  ''' Loads the DLL, creates its first type named "Plugin" only to read its header through late
  ''' binding, and skips DLLs without one. Load/GetTypes errors propagate out of populateAvailable.
  ''' </summary>
  Private Sub addAvailable(sFilename As String)

    Dim sReturn As String = ""
    Dim A As Reflection.Assembly = Reflection.Assembly.LoadFrom(sFilename)
    Dim p As Type
    Dim m As Object
    For Each p In A.GetTypes
      If p.Name = "Plugin" Then
        sReturn = p.FullName
        Exit For
      End If
    Next
    If sReturn.Length > 0 Then
      m = A.CreateInstance(sReturn)
      Dim name As String, key As String, desc As String, maxInstances As Integer, autoStart As Boolean, pluginType As ePluginType, listenPort As Integer
      ' Outputs come back ByRef in the order key, name, description, limit, autostart, type, port.
      m.ReadHeader(key, name, desc, maxInstances, autoStart, pluginType, listenPort)
      Dim pluginHeader As New clsPluginHeader(sFilename, name, key, sReturn, desc, maxInstances, autoStart, pluginType, listenPort)
      ' Copies loaded before a new scan still count against the limit.
      pluginHeader.Instances = m_Loaded.FindAll(Function(l) l.Value.Key = key).Count
      Dim kvp As New KeyValuePair(Of String, clsPluginHeader)(key, pluginHeader)
      m_Available.Add(kvp)
      ' Autostart runs during the scan, in folder order, before later DLLs are read.
      If autoStart Then Load(key)
    End If

    m = Nothing
    p = Nothing
    A = Nothing

  End Sub
  Private Sub clearAvailable()

    ' Remove all items from Available collection.

    Dim iCount As Integer = m_Available.Count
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
      Dim p As KeyValuePair(Of String, clsPluginHeader)
      Do
        p = m_Available(iCount - 1)
        If p.Value.Key = sKey Then Return iCount - 1
        iCount -= 1
      Loop While iCount >= 1
    End If

    ' No match found
    Return -1

  End Function
  ''' <summary>
  ''' Only Available is cleared; running instances in Loaded are kept.
  ''' </summary>
  Sub populateAvailable(Optional FromDirectory As String = "")

    ' Scans FromDirectory (or Plugins subdirectory within AppDomain's
    ' BaseDirectory) for DLL filenames. Loads and adds clsPluginHeader
    ' object for each, to the Available collection.

    clearAvailable()

    If FromDirectory.Length < 1 Then FromDirectory = AppDomain.CurrentDomain.BaseDirectory & "Plugins\"

    Dim sDirectoryEntries() As String = IO.Directory.GetFileSystemEntries(FromDirectory, "*.dll")

    For Each sEntry As String In sDirectoryEntries
      addAvailable(sEntry)
    Next

  End Sub
  Private Sub removeAvailable(index As Integer)

    ' Remove item from Available collection at the given
    ' index number

    m_Available.Remove(m_Available(index))

  End Sub
  Private Sub removeAvailable(key As String)

    ' Remove the first item (if any) from the Available
    ' collection found to have .Key = key.

    m_Available.Remove(m_Available(indexAvailable(key)))

  End Sub
  Overloads Function Load(sKey As String) As Boolean

    ' Find the Plugin with key sKey and Load it.

    Try

      ' Find index in Available
      Dim iIndex As Integer = indexAvailable(sKey)

      If iIndex >= 0 Then

        With m_Available(iIndex).Value

          ' MaxInstances below 1 means no limit: 0 allows any number, 3 allows three.
          If (.Instances < .MaxInstances) Or (.MaxInstances < 1) Then

            ' Thread plugins go to App.Threads, so App must be set. If it is Nothing, the error is
            ' caught below and printed.
            If .PluginType = ePluginType.Thread Then

              ' Automatically assigns to App.Threads
              Dim t As New trdDynamic(m_Available(iIndex).Value, App.Threads)
              App.Threads.Add(t)
              Return True

            ' Aggregation plugins start nothing here.
            ElseIf .PluginType = ePluginType.Aggregation Then

            Else

              ' ePluginType.Service
              ' LoadFrom with an already-loaded path returns that same assembly.
              Dim A As Reflection.Assembly = Reflection.Assembly.LoadFrom(m_Available(iIndex).Value.Filename)
              Dim coPlugin As Object
              If .ClassName.Length > 0 Then

                coPlugin = A.CreateInstance(.ClassName)
                ' The tick count gives each copy its own key, e.g. "feed" at tick 123 becomes
                ' "feed123".
                Dim kvp As New KeyValuePair(Of String, Object)(.Key & Date.Now.Ticks.ToString, coPlugin)
                ' Initialize runs before the copy is listed or counted, so a failing Initialize
                ' leaves neither changed.
                kvp.Value.Initialize(Me)
                m_Loaded.Add(kvp)
                .Instances += 1
                Return True

              End If

              coPlugin = Nothing
              A = Nothing

            End If

          End If

        End With

      End If

    Catch ex As Exception
      ' Errors are written to the console and not rethrown.
      Console.WriteLine("PLUGIN """ & sKey & """ ERROR: " & ex.Message)
    End Try
    Return False

  End Function
  ''' <summary>
  ''' Matches the composite Loaded key, scanning from the end.
  ''' </summary>
  Private Function indexLoaded(sKey As String) As Integer

    ' Find and return the index of the first item in the Loaded
    ' collection that has a Key value equal to the sKey argument.
    ' Return -1 if no match is found.

    Dim iCount As Integer = m_Loaded.Count
    If iCount > 0 Then
      Dim p As KeyValuePair(Of String, Object)
      Do
        p = m_Loaded(iCount - 1)
        If p.Key = sKey Then Return iCount - 1
        iCount -= 1
      Loop While iCount >= 1
    End If

    ' No match found
    Return -1

  End Function
  Sub clearLoaded()

    ' Remove all items from Loaded collection.

    Dim iCount As Integer = m_Loaded.Count
    If iCount > 0 Then
      Do
        removeLoaded(iCount - 1)
        iCount -= 1
      Loop While iCount >= 1
    End If

  End Sub
  ''' <summary>
  ''' Finds the header through the loaded object's late-bound Key. Its count, where it is listed, is
  ''' lowered and Kill is called before the entry is removed, so index still points at it. If Kill
  ''' throws, the count stays lowered and the entry stays listed.
  ''' </summary>
  Private Sub removeLoaded(index As Integer)

    ' Remove item from Loaded collection at the given
    ' index number

    Dim sKey As String = m_Loaded(index).Value.Key

    ' A new scan may no longer list the copy's plugin; then there is no count to lower.
    Dim iAvailable As Integer = indexAvailable(sKey)
    If iAvailable >= 0 Then
      Dim kvpAvailable As KeyValuePair(Of String, clsPluginHeader) = m_Available(iAvailable)

      With kvpAvailable.Value
        .Instances -= 1
      End With
    End If

    Unload(index)
    m_Loaded.Remove(m_Loaded(index))

  End Sub
  ''' <summary>
  ''' key is the composite Loaded key; an unknown key gives -1 and throws.
  ''' </summary>
  Private Sub removeLoaded(key As String)

    ' Remove the first item (if any) from the Loaded
    ' collection found to have .Key = key.

    removeLoaded(indexLoaded(key))

  End Sub
  ''' <summary>
  ''' Kill only; the entry stays in Loaded and Instances is unchanged.
  ''' </summary>
  Sub Unload(index As Integer)

    m_Loaded.Item(index).Value.Kill()

  End Sub
  Private Sub Unload(key As String)

    Unload(indexLoaded(key))

  End Sub

  ''' <summary>
  ''' With pApp omitted, thread plugins cannot load.
  ''' </summary>
  Sub New(Optional ByRef pApp As clsApp = Nothing)

    App = pApp
    m_Available = New List(Of KeyValuePair(Of String, clsPluginHeader))
    m_Loaded = New List(Of KeyValuePair(Of String, Object))

  End Sub
End Class
