' Replacement for the vendor's PDF library ZenvitorPDFUtils: what a conversion takes and gives back.
Public Class FileMetaInfo
    Public Property FileName As String
End Class

Public Class ProgressEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' A percentage, 0 to 100.
    ''' </summary>
    Public Property Progress As Double
End Class

Public Enum EnumState
    Success
    ''' <summary>The action names no conversion.</summary>
    Unsupported
    ''' <summary>An input is missing or isn't a PDF, or an output can't be written.</summary>
    Failed
End Enum

Public Class ProcessResult
    Public Property State As EnumState
    Public Property Exception As Exception
    Public Property OutputFiles As New List(Of String)
End Class
