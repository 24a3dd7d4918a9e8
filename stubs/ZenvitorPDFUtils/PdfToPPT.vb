' Replacement for the vendor's PdfToPPT (ZenvitorPDFUtils.Processors): a .pptx, a slide a page holding
' its text, with the one master, layout and theme a presentation needs.
Imports DocumentFormat.OpenXml.Packaging
Imports UglyToad.PdfPig.Content

Namespace Processors
    Public Class PdfToPPT
        Public Class Options
            Inherits ProcessorOptions
        End Class

        Private Const Namespaces As String = " xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships"" xmlns:p=""http://schemas.openxmlformats.org/presentationml/2006/main"""
        Private Const EmptyTree As String = "<p:nvGrpSpPr><p:cNvPr id=""1"" name=""""/><p:cNvGrpSpPr/><p:nvPr/></p:nvGrpSpPr><p:grpSpPr/>"

        Friend Shared Function Write(ByVal pages As IList(Of Page), ByVal basePath As String) As IEnumerable(Of String)
            Dim file = basePath & ".pptx"
            Using document = PresentationDocument.Create(file, DocumentFormat.OpenXml.PresentationDocumentType.Presentation)
                Dim presentation = document.AddPresentationPart()
                Dim master = presentation.AddNewPart(Of SlideMasterPart)()
                Dim layout = master.AddNewPart(Of SlideLayoutPart)()
                layout.AddPart(master)
                presentation.AddPart(master.AddNewPart(Of ThemePart)())
                Feed(master.ThemePart, Theme())
                Feed(layout, String.Format("<p:sldLayout{0}><p:cSld><p:spTree>{1}</p:spTree></p:cSld></p:sldLayout>", Namespaces, EmptyTree))
                Feed(master, String.Format("<p:sldMaster{0}><p:cSld><p:spTree>{1}</p:spTree></p:cSld><p:clrMap bg1=""lt1"" tx1=""dk1"" bg2=""lt2"" tx2=""dk2"" accent1=""accent1"" accent2=""accent2"" accent3=""accent3"" accent4=""accent4"" accent5=""accent5"" accent6=""accent6"" hlink=""hlink"" folHlink=""folHlink""/><p:sldLayoutIdLst><p:sldLayoutId id=""2147483649"" r:id=""{2}""/></p:sldLayoutIdLst></p:sldMaster>",
                                           Namespaces, EmptyTree, master.GetIdOfPart(layout)))
                Dim slideIds As New Text.StringBuilder()
                For Each page In pages
                    Dim slide = presentation.AddNewPart(Of SlidePart)()
                    slide.AddPart(layout)
                    Dim paragraphs = String.Concat(CloudPDFConvert.Lines(page).Select(Function(line) String.Format("<a:p><a:r><a:t>{0}</a:t></a:r></a:p>", Security.SecurityElement.Escape(line))))
                    Feed(slide, String.Format("<p:sld{0}><p:cSld><p:spTree>{1}<p:sp><p:nvSpPr><p:cNvPr id=""2"" name=""Text""/><p:cNvSpPr txBox=""1""/><p:nvPr/></p:nvSpPr><p:spPr><a:xfrm><a:off x=""457200"" y=""457200""/><a:ext cx=""8229600"" cy=""5943600""/></a:xfrm><a:prstGeom prst=""rect""><a:avLst/></a:prstGeom></p:spPr><p:txBody><a:bodyPr/><a:lstStyle/>{2}<a:p/></p:txBody></p:sp></p:spTree></p:cSld></p:sld>",
                                             Namespaces, EmptyTree, paragraphs))
                    slideIds.AppendFormat("<p:sldId id=""{0}"" r:id=""{1}""/>", 256 + page.Number, presentation.GetIdOfPart(slide))
                Next
                Feed(presentation, String.Format("<p:presentation{0}><p:sldMasterIdLst><p:sldMasterId id=""2147483648"" r:id=""{1}""/></p:sldMasterIdLst>{2}<p:sldSz cx=""9144000"" cy=""6858000""/><p:notesSz cx=""6858000"" cy=""9144000""/></p:presentation>",
                                                 Namespaces, presentation.GetIdOfPart(master), If(slideIds.Length = 0, "", "<p:sldIdLst>" & slideIds.ToString() & "</p:sldIdLst>")))
            End Using
            Return {file}
        End Function

        ''' <summary>
        ''' A plain theme: black on white, Arial, solid fills and lines.
        ''' </summary>
        Private Shared Function Theme() As String
            Dim colors = String.Concat({"dk1", "lt1", "dk2", "lt2", "accent1", "accent2", "accent3", "accent4", "accent5", "accent6", "hlink", "folHlink"}.Select(
                Function(name, index) String.Format("<a:{0}><a:srgbClr val=""{1}""/></a:{0}>", name, If(index Mod 2 = 0, "000000", "FFFFFF"))))
            Dim font = "<a:latin typeface=""Arial""/><a:ea typeface=""""/><a:cs typeface=""""/>"
            Dim fill = "<a:solidFill><a:schemeClr val=""phClr""/></a:solidFill>"
            Dim three = Function(item As String) String.Concat(Enumerable.Repeat(item, 3))
            Return String.Format("<a:theme xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main"" name=""Plain""><a:themeElements><a:clrScheme name=""Plain"">{0}</a:clrScheme><a:fontScheme name=""Plain""><a:majorFont>{1}</a:majorFont><a:minorFont>{1}</a:minorFont></a:fontScheme><a:fmtScheme name=""Plain""><a:fillStyleLst>{2}</a:fillStyleLst><a:lnStyleLst>{3}</a:lnStyleLst><a:effectStyleLst>{4}</a:effectStyleLst><a:bgFillStyleLst>{2}</a:bgFillStyleLst></a:fmtScheme></a:themeElements></a:theme>",
                                 colors, font, three(fill), three("<a:ln>" & fill & "</a:ln>"), three("<a:effectStyle><a:effectLst/></a:effectStyle>"))
        End Function

        Private Shared Sub Feed(ByVal part As OpenXmlPart, ByVal xml As String)
            Using stream As New MemoryStream(Text.Encoding.UTF8.GetBytes(xml))
                part.FeedData(stream)
            End Using
        End Sub
    End Class
End Namespace
