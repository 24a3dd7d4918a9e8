''' <summary>
''' Creates one shared log from the configured core log file and version on first access, and calls
''' Check once after creating it.
''' </summary>
Public Class Logger
    Private Shared m_log As Zenvitor.CommUtilities.Log = Nothing

    Public Shared ReadOnly Property Log As Zenvitor.CommUtilities.Log
        Get
            If m_log Is Nothing Then
                m_log = New Zenvitor.CommUtilities.Log(Config.CoreLogFile, Config.Version)
                m_log.Check()
            End If
            Return m_log
        End Get
    End Property
End Class
