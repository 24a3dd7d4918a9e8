' Replacement for the vendor's PDF library ZenvitorPDFUtils.Processors: the actions, their options and
' the licence setting.
Namespace Processors
    Public Class Actions
        Public Enum enumActionType
            Unknown
            PdfToWord
            PdfToPPT
            PdfToExcel
            PdfToHtml
            PdfToText
            PdfToImage
        End Enum

        ''' <summary>
        ''' The request's action, "pdf_to_" followed by word, ppt, excel, html, text or image, in any
        ''' case; any other is Unknown.
        ''' </summary>
        Public Shared Function GetActionType(ByVal action As String) As enumActionType
            Select Case action?.ToLowerInvariant()
                Case "pdf_to_word" : Return enumActionType.PdfToWord
                Case "pdf_to_ppt" : Return enumActionType.PdfToPPT
                Case "pdf_to_excel" : Return enumActionType.PdfToExcel
                Case "pdf_to_html" : Return enumActionType.PdfToHtml
                Case "pdf_to_text" : Return enumActionType.PdfToText
                Case "pdf_to_image" : Return enumActionType.PdfToImage
                Case Else : Return enumActionType.Unknown
            End Select
        End Function
    End Class

    Public Class Settings
        ''' <summary>
        ''' Set from the licence; when False, conversions are trials of the first pages only.
        ''' </summary>
        Public Shared Property AppActivated As Boolean = False
    End Class

    Public Class ProcessorOptions
        Public Property ActionType As Actions.enumActionType
        Public Property InputFiles As FileMetaInfo()
        Public Property OutputDir As String
    End Class
End Namespace
