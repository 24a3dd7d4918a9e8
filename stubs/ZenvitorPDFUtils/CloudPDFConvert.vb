' Replacement for the vendor's cloud conversion (ZenvitorPDFUtils.Processors.CloudPDFConvert): the
' conversion is done here, PdfPig reading each PDF and the processors writing the output.
Imports UglyToad.PdfPig
Imports UglyToad.PdfPig.Content

Namespace Processors
    Public Class CloudPDFConvert
        ''' <summary>
        ''' Pages of each file that a trial converts.
        ''' </summary>
        Public Const TrialPages As Integer = 3

        Public Class Options
            Inherits ProcessorOptions
            Public Property InnerOptions As ProcessorOptions
        End Class

        Public Shared ReadOnly Property Instance As New CloudPDFConvert()

        Private Shared m_client As String = String.Empty

        ''' <summary>
        ''' Keeps the client's identity that the conversion service would receive.
        ''' </summary>
        Public Shared Sub SetClientInfo(ByVal company As String, ByVal product As String, ByVal languageCode As String, ByVal version As String, ByVal fingerprint As String, ByVal token As String, ByVal activated As Boolean)
            m_client = String.Format("{0} {1} {2} ({3}), machine {4}, signed in {5}, activated {6}", company, product, version, languageCode, fingerprint, Not String.IsNullOrEmpty(token), activated)
        End Sub

        ''' <summary>
        ''' Converts each input into OutputDir as options.ActionType says, reporting progress after each
        ''' page and each step through onDebug.
        ''' </summary>
        Public Function Convert(ByVal options As Options, ByVal onProgress As Action(Of Object, ProgressEventArgs), ByVal onDebug As Action(Of Object, Object)) As ProcessResult
            Dim result As New ProcessResult() With {.State = EnumState.Success}
            Dim write = GetWriter(options.ActionType)
            If write Is Nothing Then
                result.State = EnumState.Unsupported
                result.Exception = New NotSupportedException(String.Format("No conversion for the action {0}", options.ActionType))
                Return result
            End If
            onDebug?.Invoke(Me, "Client: " & m_client)
            Try
                Dim files = options.InputFiles
                For index = 0 To files.Length - 1
                    Using document = PdfDocument.Open(files(index).FileName)
                        Dim count = If(Settings.AppActivated, document.NumberOfPages, Math.Min(document.NumberOfPages, TrialPages))
                        If count < document.NumberOfPages Then
                            onDebug?.Invoke(Me, String.Format("Trial: the first {0} of {1} pages of {2}", count, document.NumberOfPages, files(index).FileName))
                        End If
                        Dim pages As New List(Of Page)
                        For number = 1 To count
                            pages.Add(document.GetPage(number))
                            onProgress?.Invoke(Me, New ProgressEventArgs() With {.Progress = (index + number / count) * 100 / files.Length})
                        Next
                        Dim output = write(pages, Path.Combine(options.OutputDir, Path.GetFileNameWithoutExtension(files(index).FileName)))
                        result.OutputFiles.AddRange(output)
                        onDebug?.Invoke(Me, "Written: " & String.Join(", ", output))
                    End Using
                Next
            Catch ex As Exception
                result.State = EnumState.Failed
                result.Exception = ex
            End Try
            Return result
        End Function

        Private Shared Function GetWriter(ByVal type As Actions.enumActionType) As Func(Of IList(Of Page), String, IEnumerable(Of String))
            Select Case type
                Case Actions.enumActionType.PdfToWord : Return AddressOf PdfToWord.Write
                Case Actions.enumActionType.PdfToPPT : Return AddressOf PdfToPPT.Write
                Case Actions.enumActionType.PdfToExcel : Return AddressOf PdfToExcel.Write
                Case Actions.enumActionType.PdfToHtml : Return AddressOf PdfToHtml.Write
                Case Actions.enumActionType.PdfToText : Return AddressOf PdfToText.Write
                Case Actions.enumActionType.PdfToImage : Return AddressOf PdfToImage.Write
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' The page's lines, top to bottom, each its words left to right.
        ''' </summary>
        Friend Shared Function Lines(ByVal page As Page) As IEnumerable(Of String)
            Return page.GetWords().GroupBy(Function(word) Math.Round(word.Letters(0).StartBaseLine.Y)).OrderByDescending(Function(line) line.Key).
                Select(Function(line) String.Join(" ", line.OrderBy(Function(word) word.BoundingBox.Left).Select(Function(word) word.Text)))
        End Function
    End Class
End Namespace
