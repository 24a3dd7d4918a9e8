''' <summary>
''' The start: what the program tells its parent, and when it ends.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartTellsTheParentItsHandleAndStatus()
        Using harness As New ProgramHarness()
            harness.Start()
            ' Every line written to "app" starts with the parent window handle given as pptr, here
            ' 1234.
            ProgramHarness.WaitFor(Function() harness.Data("app").Contains("1234 dormemex:status00"), "the status")
            ' The multiline anchors require the handle to be a line of its own, and \r? allows for
            ' a line ending with a carriage return.
            Assert.Matches("(?m)^1234 dormemex:handle:\d+\r?$", harness.Data("app"))
            Dim log = harness.Data("core.log")
            Assert.Contains("ParentWindowHandle: 1234", log)
            Assert.Contains("ParentProcessID: " & harness.Parent.Id, log)
            ' The parent is started as "sleep", but the program is expected to log it as sleep.exe
            ' in the test's base folder.
            Assert.Contains("ParentProcessFileName: " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sleep.exe"), log)
            Dim cache = harness.Data("cache")
            ' The cache holds semicolon-ended fields: an empty user name, the licence status and a
            ' 32-digit hex code.
            Assert.Contains("UserName:;", cache)
            Assert.Contains("Licence:status00;", cache)
            Assert.Matches("Code:[0-9a-f]{32};", cache)
        End Using
    End Sub

    <Fact>
    Public Sub ProgramEndsSoonAfterItsParent()
        Using harness As New ProgramHarness()
            harness.Start()
            ProgramHarness.WaitFor(Function() harness.Data("app").Contains("dormemex:handle:"), "the start")
            ' Waits 3.5 seconds to show that the program keeps running while its parent lives;
            ' then it must exit within ten seconds of the parent's end.
            Threading.Thread.Sleep(3500)
            Assert.False(harness.Program.HasExited)
            harness.Parent.Kill()
            Assert.True(harness.Program.WaitForExit(10000))
            Assert.Contains("Exit core services", harness.Data("core.log"))
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutParentWindowEnds()
        Using harness As New ProgramHarness()
            ' Window handle 0 must make the program exit, writing nothing to "app".
            harness.Start(String.Format("plang=10&pptr=0&pid={0}", harness.Parent.Id))
            Assert.True(harness.Program.WaitForExit(15000))
            Assert.Contains("Invalid handle or pid, exit", harness.Data("core.log"))
            Assert.Equal("", harness.Data("app"))
        End Using
    End Sub

    ''' <summary>
    ''' The caller value of an online launcher's start, encoded as the stand-in's Utils.DecryptString decodes it.
    ''' </summary>
    Private Shared Function OnlineCaller(ByVal launcher As Integer, ByVal channel As String) As String
        ' The launcher's process id, a fixed language and the channel, as UTF-8 text in Base64
        ' after "arg=".
        Return "arg=" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(String.Format("parent={0}&lang=en&channel={1}", launcher, channel)))
    End Function

    <Fact>
    Public Sub OnlineStartTellsTheOnlineUserAndOpensSupport()
        Dim launcherFile = Path.Combine(Path.GetTempPath(), "Zenvitor Online Launcher " & Guid.NewGuid().ToString("N"))
        ' A copy of sleep under a file name the program is expected to take as an online launcher;
        ' the launcher harness runs this copy as its parent.
        File.Copy("/bin/sleep", launcherFile)
        Using launcher As New ProgramHarness(launcherFile), harness As New ProgramHarness()
            ' The caller names the launcher's process and gives an empty channel, which falls back
            ' to "online".
            harness.Start(String.Format("plang=10&pptr=1234&pid={0}&caller={1}", harness.Parent.Id, OnlineCaller(launcher.Parent.Id, "")))
            ' In an online start, the status line carries the online user's address after the
            ' status.
            ProgramHarness.WaitFor(Function() harness.Data("app").Contains("1234 dormemex:status00:online@vendor.example"), "the online status")
            harness.Request("action01{""id"":""1""}")
            ' In an online start, action01 opens the support page instead of the Passport window.
            ProgramHarness.WaitFor(Function() harness.Data("commutilities.log").Contains("OpenFile: https://vendor.example/dormemexpdf5/support?lang=10&type=online"), "the support page")
            Assert.DoesNotContain("Passport window", harness.Data("commutilities.log"))
        End Using
        ' The copy is deleted only after the Using block, once both harnesses have killed their
        ' processes, including the one that runs this file.
        File.Delete(launcherFile)
    End Sub

    <Fact>
    Public Sub OnlineStartFromAnotherProcessEndsItsParent()
        Using harness As New ProgramHarness()
            ' The caller names the harness's own parent, a plain sleep and no launcher, with
            ' channel "web".
            harness.Start(String.Format("plang=10&pptr=1234&pid={0}&caller={1}", harness.Parent.Id, OnlineCaller(harness.Parent.Id, "web")))
            Assert.True(harness.Program.WaitForExit(15000))
            ' The program is expected to end its own parent as well as itself.
            Assert.True(harness.Parent.WaitForExit(5000))
            Assert.Contains("Invalid online args, exit", harness.Data("core.log"))
        End Using
    End Sub
End Class
