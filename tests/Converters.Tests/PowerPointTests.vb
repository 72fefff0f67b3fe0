Imports MSOfficeConverter

Public Class PowerPointTests
    ''' <summary>Two 720 x 540 slides: on the first a shape linking to the web and a text run jumping to slide 2.</summary>
    Private Function writePptx(ByVal dir As String) As String
        ' The slide size of 9144000 x 6858000 EMU is 720 x 540 points at 12700 EMU a point, and
        ' the link rectangles and FitH value checked below come from it.
        Dim pres = <p:presentation xmlns:p="http://schemas.openxmlformats.org/presentationml/2006/main" xmlns:r="http://schemas.openxmlformats.org/officeDocument/2006/relationships">
                       <p:sldIdLst><p:sldId id="256" r:id="rId2"/><p:sldId id="257" r:id="rId3"/></p:sldIdLst><p:sldSz cx="9144000" cy="6858000"/>
                   </p:presentation>
        Dim slide1 = <p:sld xmlns:p="http://schemas.openxmlformats.org/presentationml/2006/main" xmlns:a="http://schemas.openxmlformats.org/drawingml/2006/main" xmlns:r="http://schemas.openxmlformats.org/officeDocument/2006/relationships"><p:cSld><p:spTree>
                         <p:sp><p:nvSpPr><p:cNvPr id="2" name="Title"><a:hlinkClick r:id="rId1"/></p:cNvPr></p:nvSpPr>
                             <p:spPr><a:xfrm><a:off x="914400" y="914400"/><a:ext cx="2743200" cy="914400"/></a:xfrm></p:spPr>
                             <p:txBody><a:p><a:r><a:t>Welcome</a:t></a:r></a:p></p:txBody></p:sp>
                         <p:sp><p:nvSpPr><p:cNvPr id="3" name="Body"/></p:nvSpPr>
                             <p:spPr><a:xfrm><a:off x="914400" y="2743200"/><a:ext cx="2743200" cy="914400"/></a:xfrm></p:spPr>
                             <p:txBody><a:p><a:r><a:t>Go to </a:t></a:r><a:r><a:rPr><a:hlinkClick r:id="rId2" action="ppaction://hlinksldjump"/></a:rPr><a:t>next</a:t></a:r></a:p></p:txBody></p:sp>
                     </p:spTree></p:cSld></p:sld>
        Dim slide2 = <p:sld xmlns:p="http://schemas.openxmlformats.org/presentationml/2006/main" xmlns:a="http://schemas.openxmlformats.org/drawingml/2006/main"><p:cSld><p:spTree>
                         <p:sp><p:nvSpPr><p:cNvPr id="2" name="Title"/></p:nvSpPr><p:txBody><a:p><a:r><a:t>Second</a:t></a:r></a:p></p:txBody></p:sp>
                     </p:spTree></p:cSld></p:sld>
        ' Relationship ids belong to each part: rId2 names slide 1 in the presentation's
        ' relationships but slide 2 in slide 1's, which is where the text run's slide-jump action
        ' points.
        WritePackage(dir & "in.pptx", "ppt/presentation.xml", pres, "ppt/_rels/presentation.xml.rels", Relationships("rId2", "slides/slide1.xml", "rId3", "slides/slide2.xml"),
                     "ppt/slides/slide1.xml", slide1, "ppt/slides/_rels/slide1.xml.rels", Relationships("rId1", "http://www.example.com/", "rId2", "slide2.xml"),
                     "ppt/slides/slide2.xml", slide2, "docProps/core.xml", CoreProperties("Deck", "Ann"))
        Return dir & "in.pptx"
    End Function

    <Fact>
    Public Sub PowerPointLinksMarksShapeAndTextLinksOnSlidePages()
        Dim dir As String = ConverterRun.NewWorkDir()
        OfficeHyperlinkUtils.init(New ConversionHelper())
        ' The link flags are shared fields, set after init and before any link processing.
        OfficeHyperlinkUtils.g_doUrlHyperLinks = True
        OfficeHyperlinkUtils.g_doBookmarkLinks = True
        Dim app As New Microsoft.Office.Interop.PowerPoint.Application()
        app.Presentations.Open(writePptx(dir)).PrintOut(PrintToFile:=dir & "out.ps")
        Dim printed As String = File.ReadAllText(dir & "out.ps")

        Dim links As New PowerPointLinks(app)
        ' With False as the second argument the PostScript file must stay exactly as printed.
        links.powerPointLinksToPDF(dir & "out.ps", False)
        Assert.Equal(printed, File.ReadAllText(dir & "out.ps"))

        links.powerPointLinksToPDF(dir & "out.ps", True)
        Dim ps As String = File.ReadAllText(dir & "out.ps")
        ' the title shape: 216 x 72 points at (72, 72) from the slide's top
        Assert.Contains("[ /Rect [ 72 396 288 468 ]", ps)
        Assert.Contains("/URI (http://www.example.com/)", ps)
        ' "next" after "Go to ": 6 characters in from the text's 4 point inset
        Assert.Contains("[ /Rect [ 112 308 136 320 ]", ps)
        ' The slide jump targets page 2 and fits its width with the view's top at 540, the slide
        ' height in points.
        Assert.Contains("/Page 2" & Environment.NewLine & "  /View [ /FitH 540 ]", ps)
    End Sub
End Class
