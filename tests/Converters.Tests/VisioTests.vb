Imports MSOfficeConverter

Public Class VisioTests
    ''' <summary>A landscape drawing: page 1 with a web link shape and a shape jumping to page 2.</summary>
    Private Function writeVsdx(ByVal dir As String) As String
        ' Both pages are 11 x 8.5 inches; the page relationships pair rId1 and rId2 with the two
        ' page parts, and the jump shape's SubAddress names the second page by its Name.
        Dim pages = <Pages xmlns="http://schemas.microsoft.com/office/visio/2012/main" xmlns:r="http://schemas.openxmlformats.org/officeDocument/2006/relationships">
                        <Page Name="Overview"><PageSheet><Cell N="PageWidth" V="11"/><Cell N="PageHeight" V="8.5"/></PageSheet><Rel r:id="rId1"/></Page>
                        <Page Name="Detail"><PageSheet><Cell N="PageWidth" V="11"/><Cell N="PageHeight" V="8.5"/></PageSheet><Rel r:id="rId2"/></Page>
                    </Pages>
        Dim page1 = <PageContents xmlns="http://schemas.microsoft.com/office/visio/2012/main"><Shapes>
                        <Shape Name="Web"><Cell N="PinX" V="2"/><Cell N="PinY" V="6"/><Cell N="Width" V="2"/><Cell N="Height" V="1"/>
                            <Section N="Hyperlink"><Row><Cell N="Address" V="http://www.example.com/"/></Row></Section><Text>Web site</Text></Shape>
                        <Shape Name="Jump"><Cell N="PinX" V="5"/><Cell N="PinY" V="3"/><Cell N="Width" V="1"/><Cell N="Height" V="0.5"/>
                            <Section N="Hyperlink"><Row><Cell N="Address" V=""/><Cell N="SubAddress" V="Detail"/></Row></Section><Text>To detail</Text></Shape>
                    </Shapes></PageContents>
        Dim page2 = <PageContents xmlns="http://schemas.microsoft.com/office/visio/2012/main"><Shapes>
                        <Shape Name="Box"><Cell N="PinX" V="4"/><Cell N="PinY" V="4"/><Cell N="Width" V="2"/><Cell N="Height" V="2"/><Text>Detail box</Text></Shape>
                    </Shapes></PageContents>
        WritePackage(dir & "in.vsdx", "visio/pages/pages.xml", pages, "visio/pages/_rels/pages.xml.rels", Relationships("rId1", "page1.xml", "rId2", "page2.xml"),
                     "visio/pages/page1.xml", page1, "visio/pages/page2.xml", page2, "docProps/core.xml", CoreProperties("Plan", "Eve"))
        Return dir & "in.vsdx"
    End Function

    <Fact>
    Public Sub VisioPdfThroughExportAsFixedFormat()
        Dim dir As String = ConverterRun.NewWorkDir()
        ' With direct PDF output the converter writes pdf_output.pdf in the work directory and
        ' reports a PDF format; both the text of page 2 and the core title must appear in it.
        Dim result = Mso(dir, New Dictionary(Of String, String) From {{"engine", "VISIO"}, {"InPath", writeVsdx(dir)}, {"UseMsVisioDirectPDFOutput", "true"}})
        Assert.Equal("application/pdf", result("OutFormat"))
        Dim pdf As String = File.ReadAllText(dir & "pdf_output.pdf")
        Assert.Contains("(Detail box) Tj", pdf)
        Assert.Contains("/Title (Plan)", pdf)
        ' Reading the App Paths entry of Visio, missing here, leaves no empty key behind.
        Assert.Null(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\visio.exe"))
    End Sub

    <Fact>
    Public Sub VisioPrintsToTheDefaultPrinterWithLinkMarks()
        ConverterRun.AddPrinter("Refine PS")
        Dim dir As String = ConverterRun.NewWorkDir()
        Dim result = Mso(dir, New Dictionary(Of String, String) From {{"engine", "VISIO"}, {"InPath", writeVsdx(dir)},
                                                                     {"ProcessVisioUrlHyperlinks", "true"}, {"ProcessVisioInternalLinks", "true"}})
        Assert.Equal("1", result("ErrorStatusCode"))
        ' The author from the core properties comes back through AdditionalData as pdfAuthor.
        Assert.Contains("pdfAuthor=Eve", result("AdditionalData"))
        Dim ps As String = File.ReadAllText(dir & "out.ps")
        Assert.Contains("(Web site) show", ps)
        ' landscape: x from the paper height less y, y from x; 2 x 1 inches at (1, 5.5)
        Assert.Contains("[ /Rect [ 216 72 144 216 ]", ps)
        Assert.Contains("/URI (http://www.example.com/)", ps)
        ' VisioPrintToOnePage is on by default
        Assert.Contains("/Page 2" & Environment.NewLine & "  /View [ /FitH 72 ]", ps)
    End Sub

    <Fact>
    Public Sub VisioHtmlThroughSaveAsWeb()
        Dim dir As String = ConverterRun.NewWorkDir()
        ' The HTML engine saves to htm_output.htm, and the shape's URL link survives there as an
        ' anchor.
        Dim result = Mso(dir, New Dictionary(Of String, String) From {{"engine", "VISIO HTML"}, {"InPath", writeVsdx(dir)}})
        Assert.Equal(dir & "htm_output.htm", result("ResultFilePath"))
        ' Only the web link is checked in the HTML output.
        Assert.Contains("<a href=""http://www.example.com/"">", File.ReadAllText(dir & "htm_output.htm"))
    End Sub
End Class
