' Replacement for the vendor's PdfToHtml, PdfToText and PdfToImage (ZenvitorPDFUtils.Processors).
Imports System.Drawing
Imports UglyToad.PdfPig.Content

Namespace Processors
    Public Class PdfToHtml
        Public Class Options
            Inherits ProcessorOptions
        End Class

        ''' <summary>
        ''' An .html page, each PDF page's lines HTML-encoded in a div of its own.
        ''' </summary>
        Friend Shared Function Write(ByVal pages As IList(Of Page), ByVal basePath As String) As IEnumerable(Of String)
            Dim file = basePath & ".html"
            Dim html As New System.Text.StringBuilder()
            html.AppendFormat("<!DOCTYPE html>{0}<html><head><meta charset=""utf-8""><title>{1}</title></head><body>{0}", Environment.NewLine, Net.WebUtility.HtmlEncode(Path.GetFileName(basePath)))
            For Each page In pages
                html.AppendFormat("<div class=""page"">{0}</div>{1}", String.Concat(CloudPDFConvert.Lines(page).Select(Function(line) "<p>" & Net.WebUtility.HtmlEncode(line) & "</p>")), Environment.NewLine)
            Next
            html.Append("</body></html>")
            IO.File.WriteAllText(file, html.ToString())
            Return {file}
        End Function
    End Class

    Public Class PdfToText
        Public Class Options
            Inherits ProcessorOptions
        End Class

        ''' <summary>
        ''' A .txt file, the pages' lines with a blank line between pages.
        ''' </summary>
        Friend Shared Function Write(ByVal pages As IList(Of Page), ByVal basePath As String) As IEnumerable(Of String)
            Dim file = basePath & ".txt"
            IO.File.WriteAllText(file, String.Join(Environment.NewLine & Environment.NewLine, pages.Select(Function(page) String.Join(Environment.NewLine, CloudPDFConvert.Lines(page)))))
            Return {file}
        End Function
    End Class

    Public Class PdfToImage
        Public Class Options
            Inherits ProcessorOptions
        End Class

        ''' <summary>
        ''' A .png a page, named &lt;base name&gt;_&lt;page&gt;, at the page's size with its words drawn
        ''' in place: a plain stand-in for a renderer.
        ''' </summary>
        Friend Shared Function Write(ByVal pages As IList(Of Page), ByVal basePath As String) As IEnumerable(Of String)
            Dim files As New List(Of String)
            For Each page In pages
                Dim file = String.Format("{0}_{1}.png", basePath, page.Number)
                Using image As New Bitmap(Math.Max(1, CInt(Math.Ceiling(page.Width))), Math.Max(1, CInt(Math.Ceiling(page.Height))))
                    Using graphics = Drawing.Graphics.FromImage(image)
                        graphics.Clear(Color.White)
                        For Each word In page.GetWords()
                            Using font As New Font(FontFamily.GenericSansSerif, CSng(Math.Max(1, word.Letters(0).PointSize)), GraphicsUnit.Pixel)
                                graphics.DrawString(word.Text, font, Brushes.Black, CSng(word.BoundingBox.Left), CSng(page.Height - word.BoundingBox.Top))
                            End Using
                        Next
                    End Using
                    image.Save(file, Imaging.ImageFormat.Png)
                End Using
                files.Add(file)
            Next
            Return files
        End Function
    End Class
End Namespace
