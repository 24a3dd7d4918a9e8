''' <summary>
''' Starts the built SyroVia.exe under Mono as a parent application would: a live process stands in
''' for the parent, and the data folder lies in a temporary home (XDG_CONFIG_HOME).
''' </summary>
Public NotInheritable Class ProgramHarness
    Implements IDisposable

    Public ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "syrovia-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Parent As Process
    Public Program As Process

    Public Sub New(Optional ByVal parentFile As String = "sleep")
        Directory.CreateDirectory(DataFolder)
        Parent = Process.Start(parentFile, "600")
    End Sub

    Public ReadOnly Property DataFolder As String
        Get
            Return Path.Combine(Home, ".config", "SyroVia")
        End Get
    End Property

    ''' <summary>
    ''' Starts the program with PDFArgs=args; without them, as a parent with window 1234 does.
    ''' </summary>
    Public Sub Start(Optional ByVal args As String = Nothing)
        Dim info As New ProcessStartInfo("mono", String.Format("SyroVia.exe ""PDFArgs={0}""", If(args, String.Format("plang=10&pptr=1234&pid={0}", Parent.Id)))) With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
            .UseShellExecute = False,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True
        }
        info.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(Home, ".config")
        Program = Process.Start(info)
        Program.BeginOutputReadLine()
        Program.BeginErrorReadLine()
    End Sub

    ''' <summary>
    ''' A file of the data folder, or "" while it is absent.
    ''' </summary>
    Public Function Data(ByVal name As String) As String
        Dim file = Path.Combine(DataFolder, name)
        If Not IO.File.Exists(file) Then Return String.Empty
        Using reader As New StreamReader(New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete))
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Writes a request to the file "client", once the program has taken the one before.
    ''' </summary>
    Public Sub Request(ByVal text As String)
        Dim client = Path.Combine(DataFolder, "client")
        WaitFor(Function() Not File.Exists(client), "the program to take the previous request")
        File.WriteAllText(client & ".tmp", text)
        File.Move(client & ".tmp", client)
    End Sub

    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal what As String, Optional ByVal seconds As Integer = 20)
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        While Not condition()
            If DateTime.Now > deadline Then Assert.Fail("Timed out waiting for " & what)
            Threading.Thread.Sleep(200)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each proc In {Program, Parent}
            Try
                If proc IsNot Nothing AndAlso Not proc.HasExited Then proc.Kill()
            Catch
            End Try
        Next
        Program?.WaitForExit(5000)
        Try
            Directory.Delete(Home, True)
        Catch
        End Try
    End Sub
End Class
