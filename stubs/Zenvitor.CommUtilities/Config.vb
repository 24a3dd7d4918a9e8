' Stand-in for the vendor library's Config (Zenvitor.CommUtilities): where the program keeps its data.
Public Class Config
    ''' <summary>
    ''' The program's data folder under the user's application-data folder (XDG_CONFIG_HOME under
    ''' Mono), created when first asked.
    ''' </summary>
    Public Shared ReadOnly Property UserAppDataPath As String
        Get
            Dim name = If(Reflection.Assembly.GetEntryAssembly(), GetType(Config).Assembly).GetName().Name
            Return Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), name)).FullName
        End Get
    End Property

    Public Shared ReadOnly Property CommUtilitiesLogFile As String
        Get
            Return Path.Combine(UserAppDataPath, "commutilities.log")
        End Get
    End Property
End Class
