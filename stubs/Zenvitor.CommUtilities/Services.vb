' Stand-ins for the vendor library's services (Zenvitor.CommUtilities): feedback, updates, usage
' reports, machine id and DPI setting. The vendor's servers are replaced by files in the data folder.
Imports System.IO.Compression

Public Class DpiHelper
    ''' <summary>
    ''' A Windows process setting with no counterpart under Mono: does nothing here.
    ''' </summary>
    Public Shared Sub SetDpiAware()
    End Sub
End Class

Public Class Feedback
    Private Shared ReadOnly m_files As New List(Of String)

    Public Shared Sub AddLogFile(ByVal file As String, ByVal flag As Boolean)
        m_files.Add(file)
    End Sub

    ''' <summary>
    ''' Packs the collected files that exist into feedback-&lt;time&gt;.zip in the data folder, the
    ''' outbox standing in for the feedback server, and clears the list.
    ''' </summary>
    Public Shared Sub SubmitFeedback()
        Dim zip = Path.Combine(Config.UserAppDataPath, String.Format("feedback-{0:yyyyMMddHHmmss}.zip", DateTime.Now))
        Using archive = ZipFile.Open(zip, ZipArchiveMode.Create)
            For Each file In m_files.Where(Function(f) IO.File.Exists(f)).Distinct()
                archive.CreateEntryFromFile(file, Path.GetFileName(file))
            Next
        End Using
        Log.Comm.i(String.Format("Feedback: {0} ({1})", zip, String.Join(", ", m_files)))
        m_files.Clear()
    End Sub
End Class

Public Class Updater
    Public Shared Property KillAppFullPaths As String()
    Public Shared Property StartAppFullPath As String

    ''' <summary>
    ''' Tells the user the outcome as well as logging it.
    ''' </summary>
    Public Shared Sub Check()
        MessageBox.Show(CheckSilent())
    End Sub

    ''' <summary>
    ''' Compares the newest version, held in the file "update" in the data folder in place of the
    ''' update server, with the running program's. Nothing is downloaded or installed.
    ''' </summary>
    Public Shared Function CheckSilent() As String
        Dim current = If(Reflection.Assembly.GetEntryAssembly(), GetType(Updater).Assembly).GetName().Version
        Dim file = Path.Combine(Config.UserAppDataPath, "update")
        Dim newest As Version = Nothing
        Dim outcome As String
        If Not IO.File.Exists(file) OrElse Not Version.TryParse(IO.File.ReadAllText(file).Trim(), newest) Then
            outcome = "No update information"
        ElseIf newest > current Then
            outcome = String.Format("Version {0} is available (running {1})", newest, current)
        Else
            outcome = String.Format("Up to date (running {0})", current)
        End If
        Log.Comm.i(String.Format("Update: {0}; kill {1}; restart {2}", outcome, String.Join(", ", If(KillAppFullPaths, {})), StartAppFullPath))
        Return outcome
    End Function
End Class

Public Class HardwareInfo
    ''' <summary>
    ''' A stable id of this machine: a hash of its name, processors and OS.
    ''' </summary>
    Public Shared Function FingerPrint() As String
        Return Utils.MD5(String.Join("|", Environment.MachineName, Environment.ProcessorCount, Environment.OSVersion.VersionString), 32)
    End Function
End Class

Public Class Report
    ''' <summary>
    ''' Stands in for the usage statistics service: appends the time of each save to the file "report".
    ''' </summary>
    Public Shared Sub SaveReport()
        File.AppendAllText(Path.Combine(Config.UserAppDataPath, "report"), String.Format("{0:o}{1}", DateTime.Now, Environment.NewLine))
    End Sub
End Class
