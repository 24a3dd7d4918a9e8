' Stand-in for the vendor library's Log (Zenvitor.CommUtilities): a plain text log file.
Public Class Log
    Private ReadOnly m_file As String
    Private ReadOnly m_version As String
    Private Shared m_comm As Log

    Public Sub New(ByVal file As String, ByVal version As String)
        m_file = file
        m_version = version
    End Sub

    ''' <summary>
    ''' This library's own log, in Config.CommUtilitiesLogFile.
    ''' </summary>
    Friend Shared ReadOnly Property Comm As Log
        Get
            If m_comm Is Nothing Then m_comm = New Log(Config.CommUtilitiesLogFile, GetType(Log).Assembly.GetName().Version.ToString())
            Return m_comm
        End Get
    End Property

    ''' <summary>
    ''' Makes sure the log's folder exists and marks the start of a run with the version.
    ''' </summary>
    Public Sub Check()
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(m_file)))
        Write("INFO", String.Format("---- start, version {0} ----", m_version))
    End Sub

    Public Sub i(ByVal message As String)
        Write("INFO", message)
    End Sub

    Public Sub w(ByVal message As String)
        Write("WARN", message)
    End Sub

    Public Sub e(ByVal message As String)
        Write("ERROR", message)
    End Sub

    Public Sub e(ByVal ex As Exception)
        Write("ERROR", ex?.ToString())
    End Sub

    Private Sub Write(ByVal level As String, ByVal message As String)
        ' One lock for every log, since timers, workers and the UI thread write at once.
        SyncLock GetType(Log)
            File.AppendAllText(m_file, String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} [{1}] {2}{3}", DateTime.Now, level, message, Environment.NewLine))
        End SyncLock
    End Sub
End Class
