Namespace My.Resources
    ''' <summary>
    ''' The project's resources, from My Project/Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("SyroVia.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property apowerpdf() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("apowerpdf"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property btn_close() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_close"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
