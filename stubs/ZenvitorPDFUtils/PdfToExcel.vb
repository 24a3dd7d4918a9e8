' Replacement for the vendor's PdfToExcel (ZenvitorPDFUtils.Processors): an .xlsx, a row a line.
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Page = UglyToad.PdfPig.Content.Page

Namespace Processors
    Public Class PdfToExcel
        Public Enum OutputType
            XLSX
        End Enum

        Public Class Options
            Inherits ProcessorOptions
            Public Property OutputType As OutputType
        End Class

        Friend Shared Function Write(ByVal pages As IList(Of Page), ByVal basePath As String) As IEnumerable(Of String)
            Dim file = basePath & ".xlsx"
            Using document = SpreadsheetDocument.Create(file, DocumentFormat.OpenXml.SpreadsheetDocumentType.Workbook)
                Dim workbook = document.AddWorkbookPart()
                Dim sheet = workbook.AddNewPart(Of WorksheetPart)()
                Dim data As New SheetData()
                For Each line In pages.SelectMany(AddressOf CloudPDFConvert.Lines)
                    data.AppendChild(New Row(New Cell() With {.DataType = CellValues.InlineString, .InlineString = New InlineString(New Text(line))}))
                Next
                sheet.Worksheet = New Worksheet(data)
                workbook.Workbook = New Workbook(New Sheets(New Sheet() With {.Id = workbook.GetIdOfPart(sheet), .SheetId = 1UI, .Name = "Sheet1"}))
            End Using
            Return {file}
        End Function
    End Class
End Namespace
