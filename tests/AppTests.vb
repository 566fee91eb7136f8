''' <summary>
''' Checks the console log of clsApp, which gives the messages oldest first joined by CRLF and keeps
''' only the newest ten thousand, and how colApps reads .app files from one folder into headers.
''' </summary>
Public Class AppTests
    <Fact>
    Public Sub ConsoleGivesTheMessagesOldestFirst()
        Dim App As New clsApp
        Assert.Equal("", App.ConsoleMessages())
        App.ConsoleMessage("one")
        App.ConsoleMessage("two", eConsoleMessageType.Error)
        App.ConsoleMessage("three")
        ' Lines are joined with CRLF and no trailing break, and the error type leaves the text as
        ' it is.
        Assert.Equal("one" & vbCrLf & "two" & vbCrLf & "three", App.ConsoleMessages())
    End Sub

    <Fact>
    Public Sub ConsoleKeepsTheNewestTenThousand()
        Dim App As New clsApp
        For i As Integer = 1 To 10001
            App.ConsoleMessage(CStr(i))
        Next
        Dim sLines() As String = Split(App.ConsoleMessages(), vbCrLf)
        Assert.Equal(10000, sLines.Length)
        ' Message 10001 pushes out the oldest, "1", so the log starts at "2".
        Assert.Equal("2", sLines(0))
        Assert.Equal("10001", sLines(9999))
    End Sub

    <Fact>
    Public Sub AppsAreReadFromTheFolderGiven()
        Dim sFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        Dim sOther As String = IO.Path.Combine(sFolder, "other")
        IO.Directory.CreateDirectory(sOther)
        Try
            ' Keys match in any case, the blank line and the unknown COLOUR line are skipped, and
            ' each PLUGIN line adds to the list in order.
            IO.File.WriteAllLines(IO.Path.Combine(sFolder, "daily.app"), {"key daily", "Name Daily Bars", "", "DESCRIPTION Bars of one day", "PLUGIN echo", "plugin console", "MAXINSTANCES 2", "AutoStart 1", "COLOUR red"})
            IO.File.WriteAllLines(IO.Path.Combine(sFolder, "bare.app"), {"DESCRIPTION no key, no name"})
            IO.File.WriteAllLines(IO.Path.Combine(sOther, "other.app"), {"KEY other"})
            Dim apps As New colApps
            apps.populateAvailable(sFolder)
            ' other.app sits in a subfolder, which is not read, so there are two apps.
            Assert.Equal(2, apps.Available.Count)
            Dim daily As clsAppHeader = apps.Available.Find(Function(a) a.Key = "daily").Value
            Assert.Equal("Daily Bars", daily.Name)
            Assert.Equal("Bars of one day", daily.Description)
            Assert.Equal({"echo", "console"}, daily.Plugins)
            Assert.Equal(2, daily.MaxInstances)
            Assert.Equal(1, daily.AutoStart)
            ' A file with neither KEY nor Name gets "unknown" for both.
            Dim bare As clsAppHeader = apps.Available.Find(Function(a) a.Key = "unknown").Value
            Assert.Equal("unknown", bare.Name)

            apps.populateAvailable(sOther)
            Assert.Equal("other", Assert.Single(apps.Available).Key)
        Finally
            IO.Directory.Delete(sFolder, True)
        End Try
    End Sub
End Class
