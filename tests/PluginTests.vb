''' <summary>
''' Starts an app as the program's start does, with the plugin folder beside the test binary, and
''' checks the two stub plugins: the echo thread plugin runs linked to the controller and answers on
''' its port, and the console service plugin keeps to its instance limit across loads, unloads and
''' rescans.
''' </summary>
Public Class PluginTests
    Private Shared ReadOnly sPlugins As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plugins")

    ' The app as the start joins it: the controller first in Threads, then the plugins, which
    ' autostart from the folder of stand-ins.
    Private Shared Function StartApp() As clsApp
        Dim App As New clsApp
        App.Threads = New colThreader
        App.Threads.Add(New trdController(App.Threads, "ctrl"))
        App.Plugins = New colPlugins(App)
        App.Plugins.populateAvailable(sPlugins)
        Return App
    End Function
    Private Shared Sub StopApp(App As clsApp)
        App.Plugins.clearLoaded()
        App.Threads.Clear()
    End Sub

    <Fact>
    Public Sub ThreadPluginRunsLinkedToTheControllerAndAnswers()
        Dim App As clsApp = StartApp()
        Dim client As clsLink = Nothing
        Try
            Assert.Equal({"console", "echo"}, App.Plugins.Available.Select(Function(p) p.Key).OrderBy(Function(k) k))
            ' The thread is found by the plugin's Name, "Echo", not by its key.
            Dim t As trdDynamic = App.Threads("Echo")
            Assert.True(ThreadTests.WaitFor(Function() t.OpState = ctOpState.Running))
            ' Links(0) is the listener on the echo header's port 3251, so the link to the
            ' controller is Links(1), and the controller then holds two links.
            Assert.Equal(ctlRole.Link, t.Links(1).Role)
            Assert.True(ThreadTests.WaitFor(Function() App.Threads(0).GetLinkCount() = 2))

            client = ThreadTests.Connect(3251)
            ' The thread greets with "A"; a line of A plus a key is answered with B and the
            ' thread's key, and later lines reach the plugin, whose ProcessMessage puts its key in
            ' front.
            Assert.Equal("A", ThreadTests.NextMessage(client))
            client.MessagesOut.Enqueue("Atester")
            Assert.Equal("Becho", ThreadTests.NextMessage(client))
            client.MessagesOut.Enqueue("hello")
            Assert.Equal("echo hello", ThreadTests.NextMessage(client))

            t.OpState = ctOpState.Stopping
            Assert.True(ThreadTests.WaitFor(Function() t.OpState = ctOpState.Offline))
        Finally
            If client IsNot Nothing Then client.Shutdown()
            StopApp(App)
        End Try
    End Sub

    <Fact>
    Public Sub ServicePluginLoadsUpToItsLimitAndUnloads()
        Dim App As clsApp = StartApp()
        Try
            Dim header As clsPluginHeader = App.Plugins.Available.Find(Function(p) p.Key = "console").Value
            Assert.Equal(1, header.Instances)
            Assert.StartsWith("console", Assert.Single(App.Plugins.Loaded).Key)
            ' The console header's MaxInstances is 1, so a second Load is refused and nothing is
            ' added.
            Assert.False(App.Plugins.Load("console"))
            Assert.Single(App.Plugins.Loaded)
            ' A new scan keeps the loaded copy's count, so the autostart stays within the limit.
            App.Plugins.populateAvailable(sPlugins)
            Assert.Single(App.Plugins.Loaded)
            header = App.Plugins.Available.Find(Function(p) p.Key = "console").Value
            Assert.Equal(1, header.Instances)

            ' Unload runs the copy's Kill, whose note follows the start note written at autostart.
            App.Plugins.Unload(0)
            Assert.Equal("console started" & vbCrLf & "console stopped", App.ConsoleMessages())
            App.Plugins.clearLoaded()
            ' clearLoaded brings the header's count back to 0, so a later Load succeeds again.
            Assert.Equal(0, header.Instances)
            Assert.Empty(App.Plugins.Loaded)
            Assert.True(App.Plugins.Load("console"))
            Assert.Equal(1, header.Instances)
            ' A scan of a folder without the plugin leaves the copy no header; it still unloads.
            App.Plugins.populateAvailable(IO.Directory.CreateDirectory(IO.Path.Combine(sPlugins, "none")).FullName)
            App.Plugins.clearLoaded()
            Assert.Empty(App.Plugins.Loaded)
        Finally
            StopApp(App)
        End Try
    End Sub

    <Fact>
    Public Sub LoadOfAnUnknownKeyLoadsNothing()
        ' No scan has run on this colPlugins, so Load finds no header for the key and returns
        ' False.
        Dim plugins As New colPlugins
        Assert.False(plugins.Load("none"))
        Assert.Empty(plugins.Loaded)
    End Sub
End Class
