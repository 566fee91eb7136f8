Module modMain
    ''' <summary>
    ''' Starts the controller and the plugins, lists the plugins and apps and the console, and stops
    ''' everything when a line is entered or standard input ends.
    ''' </summary>
    Sub Main()
        Dim App As New clsApp
        App.Threads = New colThreader
        App.Threads.Add(New trdController(App.Threads, "ctrl"))
        App.Plugins = New colPlugins(App)
        App.Plugins.populateAvailable()
        Dim Apps As New colApps
        Apps.populateAvailable()
        For Each p As KeyValuePair(Of String, clsPluginHeader) In App.Plugins.Available
            Console.WriteLine("plugin " & p.Key & ": " & p.Value.Name)
        Next
        For Each a As KeyValuePair(Of String, clsAppHeader) In Apps.Available
            Console.WriteLine("app " & a.Key & ": " & a.Value.Name)
        Next
        Console.WriteLine(App.ConsoleMessages())
        Console.ReadLine()
        App.Plugins.clearLoaded()
        App.Threads.Clear()
    End Sub
End Module
