Imports System.IO.Compression
Imports DocumentFormat.OpenXml.Packaging
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Fonts.Standard14Fonts
Imports UglyToad.PdfPig.Writer

''' <summary>
''' The parent's requests, written to the file "client" as the parent writes them.
''' </summary>
Public Class RequestTests
    ''' <summary>
    ''' Starts the program with the default arguments (parent window 1234) and waits for its first
    ''' status in the data file "app", so that each test's requests go only to a program that has
    ''' finished starting.
    ''' </summary>
    Private Shared Function Started() As ProgramHarness
        Dim harness As New ProgramHarness()
        harness.Start()
        ProgramHarness.WaitFor(Function() harness.Data("app").Contains("dormemex:status00"), "the start")
        Return harness
    End Function

    <Theory>
    <InlineData("action01", "Passport window: Account")>
    <InlineData("action02", "Passport window: Messages")>
    Public Sub PassportRequestShowsItsWindowThenTheStatus(ByVal action As String, ByVal window As String)
        Using harness = Started()
            ' Counts the status lines in "app" so far; a rise in this count shows that the program
            ' wrote a new status after handling the request.
            Dim statuses = Function() Text.RegularExpressions.Regex.Matches(harness.Data("app"), "dormemex:status00").Count
            Dim before = statuses()
            ' A request is the action code followed at once by a JSON object, whose "id" names
            ' that request.
            harness.Request(action & "{""id"":""1""}")
            ' The window's line in "commutilities.log" is checked only after the following status,
            ' so the log is read once the request has been handled.
            ProgramHarness.WaitFor(Function() statuses() > before, "the status after the window")
            Assert.Contains(window, harness.Data("commutilities.log"))
        End Using
    End Sub

    <Fact>
    Public Sub RepeatedRequestIdIsHandledOnce()
        Using harness = Started()
            ' Request waits for the program to take each request before writing the next, so both
            ' requests with id 7 reach the program one after another.
            harness.Request("action02{""id"":""7""}")
            harness.Request("action02{""id"":""7""}")
            harness.Request("action01{""id"":""8""}")
            ' The test relies on requests being handled in order: once the Account window for id 8
            ' is logged, both requests with id 7 have been handled, and exactly one Messages
            ' window shows that the repeated id was ignored.
            ProgramHarness.WaitFor(Function() harness.Data("commutilities.log").Contains("Passport window: Account"), "the last request")
            Assert.Single(Text.RegularExpressions.Regex.Matches(harness.Data("commutilities.log"), "Passport window: Messages"))
        End Using
    End Sub

    <Fact>
    Public Sub FeedbackPacksTheThreeLogs()
        Using harness = Started()
            ' Puts the parent's log in the data folder, so that the feedback archive can include
            ' it beside the program's own two logs.
            File.WriteAllText(Path.Combine(harness.DataFolder, "app.log"), "the parent's log")
            harness.Request("action03{""id"":""1""}")
            Dim zip As String = Nothing
            ' Waits for both the archive and the "Feedback:" line in the log before opening the
            ' archive.
            ProgramHarness.WaitFor(Function()
                                       zip = Directory.GetFiles(harness.DataFolder, "feedback-*.zip").FirstOrDefault()
                                       Return zip IsNot Nothing AndAlso harness.Data("commutilities.log").Contains("Feedback:")
                                   End Function, "the feedback")
            Using archive = ZipFile.OpenRead(zip)
                ' The sorted entry names must be exactly these three, so any extra or missing file
                ' fails the test.
                Assert.Equal({"app.log", "commutilities.log", "core.log"}, archive.Entries.Select(Function(entry) entry.Name).OrderBy(Function(name) name))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub UpdateCheckFindsTheNewerVersionForTheParent()
        Using harness = Started()
            ' The file "update" offers version 99.0, which the check is expected to report as
            ' available.
            File.WriteAllText(Path.Combine(harness.DataFolder, "update"), "99.0")
            harness.Request("action04{""id"":""1""}")
            ProgramHarness.WaitFor(Function() harness.Data("commutilities.log").Contains("Update: Version 99.0 is available"), "the update check")
            ' After the update is found, the program is expected to log a restart of the parent's
            ' file, which it reports as sleep.exe in the test's base folder.
            Assert.Contains("restart " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sleep.exe"), harness.Data("commutilities.log"))
        End Using
    End Sub

    ''' <summary>
    ''' A PDF of four pages, each with two lines naming the page.
    ''' </summary>
    Private Shared Sub WritePdf(ByVal file As String)
        Dim builder As New PdfDocumentBuilder()
        Dim font = builder.AddStandard14Font(Standard14Font.Helvetica)
        For page = 1 To 4
            ' 595 by 842 points, the size of an A4 page, which the image conversion must keep.
            Dim added = builder.AddPage(595, 842)
            ' PDF coordinates count up from the bottom of the page, so the first line at 780 sits
            ' above the second at 760.
            added.AddText(String.Format("Page {0} first", page), 12, New PdfPoint(50, 780), font)
            added.AddText(String.Format("Page {0} second", page), 12, New PdfPoint(50, 760), font)
        Next
        IO.File.WriteAllBytes(file, builder.Build())
    End Sub

    ''' <summary>
    ''' The text that a written file holds, read back as its kind is read.
    ''' </summary>
    Private Shared Function ReadBack(ByVal file As String) As String
        ' Each extension selects the matching Open XML reader; .html and .txt fall to plain text,
        ' and .png never reaches this function.
        Select Case Path.GetExtension(file)
            Case ".docx"
                Using document = WordprocessingDocument.Open(file, False)
                    ' InnerText joins the paragraphs' text with no separators; the callers only
                    ' look for substrings, so this is enough.
                    Return document.MainDocumentPart.Document.Body.InnerText
                End Using
            Case ".pptx"
                Using document = PresentationDocument.Open(file, False)
                    Return String.Concat(document.PresentationPart.SlideParts.Select(Function(slide) slide.Slide.InnerText))
                End Using
            Case ".xlsx"
                Using document = SpreadsheetDocument.Open(file, False)
                    ' Single throws if the workbook holds other than one sheet; inside the wait
                    ' below, that counts as not yet ready.
                    Return document.WorkbookPart.WorksheetParts.Single().Worksheet.InnerText
                End Using
            Case Else
                Return IO.File.ReadAllText(file)
        End Select
    End Function

    <Theory>
    <InlineData("pdf_to_word", "in.docx")>
    <InlineData("pdf_to_ppt", "in.pptx")>
    <InlineData("pdf_to_excel", "in.xlsx")>
    <InlineData("pdf_to_html", "in.html")>
    <InlineData("pdf_to_text", "in.txt")>
    <InlineData("pdf_to_image", "in_1.png")>
    Public Sub ConversionWritesTheFirstThreePagesOfATrial(ByVal action As String, ByVal output As String)
        Using harness = Started()
            Dim source = Path.Combine(harness.Home, "in.pdf")
            Dim target = Path.Combine(harness.Home, "out")
            WritePdf(source)
            ' The doubled braces are String.Format escapes for the JSON braces. "f" holds the
            ' action, "s" the source PDF and "d" the output folder.
            harness.Request(String.Format("action05{{""id"":""1"",""f"":""{0}"",""s"":""{1}"",""d"":""{2}""}}", action, source, target))
            If output.EndsWith(".png") Then
                ' An image a page, at the page's size; a fourth would follow the third at once.
                ProgramHarness.WaitFor(Function() File.Exists(Path.Combine(target, "in_3.png")), "the third page")
                ' The extra second gives a fourth image time to appear if the program wrongly
                ' wrote one, so the next assertion can catch it.
                Threading.Thread.Sleep(1000)
                Assert.Equal({"in_1.png", "in_2.png", "in_3.png"}, Directory.GetFiles(target).Select(AddressOf Path.GetFileName).OrderBy(Function(name) name))
                Using image As New Bitmap(Path.Combine(target, output))
                    ' The image is expected to be 595 by 842 pixels, the same size as the page in
                    ' points.
                    Assert.Equal(New Size(595, 842), image.Size)
                End Using
                Return
            End If
            ' Read back as soon as the last converted page is in the file; a half-written file fails to read.
            Dim content As String = Nothing
            ProgramHarness.WaitFor(Function()
                                       Try
                                           ' Content keeps the last text that was read in full.
                                           ' Reads of a file still being written throw and are
                                           ' retried.
                                           content = ReadBack(Path.Combine(target, output))
                                           Return content.Contains("Page 3 second")
                                       Catch ex As Exception
                                           Return False
                                       End Try
                                   End Function, "the output")
            Assert.Contains("Page 1 first", content)
            ' The trial stops after page 3, so no line from page 4 may appear.
            Assert.DoesNotContain("Page 4", content)
        End Using
    End Sub

    <Fact>
    Public Sub ConversionOfAFileThatIsNoPdfShowsTheFailure()
        Using harness = Started()
            Dim source = Path.Combine(harness.Home, "in.pdf")
            Dim target = Path.Combine(harness.Home, "out")
            ' The source has a .pdf name but holds plain text, so opening it as a PDF fails.
            File.WriteAllText(source, "plain text")
            harness.Request(String.Format("action05{{""id"":""1"",""f"":""pdf_to_word"",""s"":""{0}"",""d"":""{1}""}}", source, target))
            ' The failure is expected in "core.log", where its logged text names PdfDocument.Open.
            ProgramHarness.WaitFor(Function() harness.Data("core.log").Contains("PdfDocument.Open"), "the failure")
            ' Directory.GetFiles throws if the folder is missing, so this check also needs the
            ' program to have created the output folder.
            Assert.Empty(Directory.GetFiles(target))
        End Using
    End Sub
End Class
