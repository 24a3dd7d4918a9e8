' Replacement for the vendor's PdfToWord (ZenvitorPDFUtils.Processors): a .docx, a paragraph a line.
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports UglyToad.PdfPig.Content

Namespace Processors
    Public Class PdfToWord
        Public Enum OutputType
            WordX
        End Enum

        Public Class Options
            Inherits ProcessorOptions
            Public Property OutputType As OutputType
        End Class

        Friend Shared Function Write(ByVal pages As IList(Of Page), ByVal basePath As String) As IEnumerable(Of String)
            Dim file = basePath & ".docx"
            Using document = WordprocessingDocument.Create(file, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
                Dim body As New Body()
                For Each line In pages.SelectMany(AddressOf CloudPDFConvert.Lines)
                    body.AppendChild(New Paragraph(New Run(New Text(line) With {.Space = DocumentFormat.OpenXml.SpaceProcessingModeValues.Preserve})))
                Next
                document.AddMainDocumentPart().Document = New Document(body)
            End Using
            Return {file}
        End Function
    End Class
End Namespace
