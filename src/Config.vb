''' <summary>
''' This program's settings: what the parent passed in PDFArgs, and where the files are.
''' </summary>
Public Class Config
    Public Shared Property ParentLang As Integer = 10
    Public Shared Property ParentWindowHandle As Integer = 0
    Public Shared Property ParentProcessID As Integer = 0
    Public Shared Property ParentProcessFileName As String = String.Empty
    Public Shared Property AppType As String = String.Empty

    ''' <summary>
    ''' Sits beside the executable, whereas the two log files below go under the user's data folder.
    ''' </summary>
    Public Shared ReadOnly Property ConfigFile As String = IO.Path.Combine(Application.StartupPath, "config.ini")
    Public Shared ReadOnly Property CoreLogFile As String = IO.Path.Combine(Zenvitor.CommUtilities.Config.UserAppDataPath, "core.log")
    Public Shared ReadOnly Property AppLogFile As String = IO.Path.Combine(Zenvitor.CommUtilities.Config.UserAppDataPath, "app.log")

    ''' <summary>
    ''' Version.ToString gives all four parts, such as 1.0.0.0.
    ''' </summary>
    Public Shared ReadOnly Property Version As String = GetType(Config).Assembly.GetName().Version.ToString()
    ''' <summary>
    ''' Shared initializers run in declaration order, so this must stay below Version; moved above
    ''' it, it would read Nothing.
    ''' </summary>
    Public Shared ReadOnly Property AppVersion As String = Version
End Class
