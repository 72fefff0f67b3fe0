Imports System.Reflection
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Visio
Imports Microsoft.Office.Interop.Visio.SaveAsWeb


Public Class VisioConverterCls

    Protected m_helper As ConversionHelper


    'Variables from the Property Bag
    Protected m_printerName As String
    Protected m_printerPortPath As String
    Dim m_printOnOnePage As Boolean
    Dim m_adjustPrinterPaperSize As Boolean

    Sub New(ByRef helper As ConversionHelper)
        MyBase.New()

        m_helper = helper
        m_printerName = m_helper.m_binder.GetLocal("PostscriptPrinterName")
        m_printerPortPath = m_helper.m_binder.GetLocal("PrinterPortPath")
        '
        ' set up the visio specific links process "sharing code"
        '
        loadPrivateVisioSettings()
        OfficeHyperlinkUtils.init(m_helper)
    End Sub


    Private Sub loadPrivateVisioSettings()
        ' These flags are assigned through the type name, so they hold for the whole process and
        ' the last converter constructed sets them.
        OfficeHyperlinkUtils.g_doUrlHyperLinks = m_helper.m_binder.GetBoolSetting("ProcessVisioUrlHyperlinks")
        OfficeHyperlinkUtils.g_doEmailLinks = m_helper.m_binder.GetBoolSetting("ProcessVisioEmailLinks")
        OfficeHyperlinkUtils.g_doBookmarkLinks = m_helper.m_binder.GetBoolSetting("ProcessVisioInternalLinks")
        OfficeHyperlinkUtils.g_doUncLinks = m_helper.m_binder.GetBoolSetting("ProcessVisioUncLinks")
        m_printOnOnePage = m_helper.m_binder.GetBoolSetting("VisioPrintToOnePage", True)
        m_adjustPrinterPaperSize = m_helper.m_binder.GetBoolSetting("VisioAdjustPrinterPaperSize")
    End Sub


    ''' <summary>
    ''' outputType 2 saves web pages, 3 exports PDF, and any other value prints PostScript to the
    ''' printer port path. Exceptions go to terminateChildProcessAfterFatalError instead of the
    ''' results object.
    ''' </summary>
    Public Sub convert(ByRef outputType As Integer)
        Dim objApp As Object = Nothing
        Dim objDoc As Object = Nothing
        Dim objDocumentCol As Object = Nothing    'Handle to the documents collection
        Dim bVisioOpened As Boolean = False
        Dim strOutFile As String

        Try
            '
            ' support for building and sharing lists of PIDs created by
            ' the native apps that are invoked by this conversion process
            '
            m_helper.loadPIDList(True)
            ' open a new instance of the Visio application
            objApp = CreateObject("visio.application")
            bVisioOpened = True
            ' This is called directly after CreateObject so that the list taken here includes the
            ' Visio instance just started.
            m_helper.loadPIDList(False)
            m_helper.sendPIDsToConsole()

            Dim appVersion As String = objApp.Version
            Dim contentType As String

            OfficeHyperlinkUtils.reportOfficeAppVersion(appVersion)

            bVisioOpened = True

            'Now open the document
            objDocumentCol = objApp.Documents
            ' Alerts are answered automatically with this response, so no dialog can stall the
            ' automation.
            objApp.AlertResponse = 1
            CommunicationUtils.writeLogEntry("!csOpenDocument" & ",Visio")
            objDoc = objDocumentCol.OpenEx(m_helper.m_inFile, 128)

            If outputType = MsOutputKind.msHtml Then
                contentType = "text/htm"
                strOutFile = OfficeHyperlinkUtils.computeWebSaveAsName("htm")
                Console.WriteLine("Doing HTML save to " + strOutFile)
                Dim vSAW As VisSaveAsWeb = objApp.SaveAsWebObject
                With CType(vSAW.WebPageSettings, IVisWebPageSettings)
                    .StartPage = -1
                    .EndPage = -1
                    .TargetPath = strOutFile
                    .PropControl = 0
                    .Search = 0
                    .PanAndZoom = 0
                    .NavBar = 0
                    .OpenBrowser = 0
                    .SilentMode = -1
                    .QuietMode = -1
                End With

                vSAW.CreatePages()
            ElseIf outputType = MsOutputKind.msPdf Then
                Dim stagingFormatPath As String = modernizeVisioDocumentForPdf(objDoc)

                If Not String.IsNullOrEmpty(stagingFormatPath) Then
                    Console.WriteLine("Using OOXML staging file for MIP-compatible PDF export: " + stagingFormatPath)
                End If

                contentType = "application/pdf"
                strOutFile = convertVisioToPdf(objDoc)
            Else


                'We will be using post script
                contentType = "application/postscript"

                strOutFile = m_printerPortPath

                CommunicationUtils.writeLogEntry("!csNativeWritingToPrinter")
                ' Printing one page across by one page down, combined with PrintFitOnPages, scales
                ' the drawing onto a single sheet.
                objDoc.PrintPagesAcross = 1
                objDoc.PrintPagesDown = 1
                If m_printOnOnePage Then
                    objDoc.PrintFitOnPages = 1
                End If
                If m_adjustPrinterPaperSize Then
                    PrinterUtils.setPrinterPaperSize(objDoc.PaperSize)
                End If

                'Get the properties of the document if needed
                ' Print the document
                If (doPrintWithOneRetry(objDoc) = False) Then
                    Throw New Exception(Err.Description)
                End If
                OfficeHyperlinkUtils.getOfficeNativeDocInfo(objDoc, True)
                CommunicationUtils.writeLogEntry("!csNativeDoneWithPrinter")

                '
                ' now with the postscript print completed, process the links if any?
                '
                If OfficeHyperlinkUtils.g_doUrlHyperLinks Or OfficeHyperlinkUtils.g_doBookmarkLinks Then
                    ' This reads from the application's active document, so it has to run before
                    ' Quit below.
                    Dim vsdLinks As New VisioLinks
                    vsdLinks.m_vsdObj = objApp
                    vsdLinks.m_adjustXValue = m_helper.m_binder.GetBoolSetting("AdjustVisioXAxisForPaperSize")
                    vsdLinks.m_printOnOnePage = m_printOnOnePage
                    Dim paperWidth As Object = -99
                    Dim paperHeight As Object = -99
                    vsdLinks.visioLinksToPDF(m_printerPortPath, paperWidth, paperHeight)
                End If
            End If


            If bVisioOpened Then
                bVisioOpened = False
                ' Marking the document as saved lets Quit close Visio without asking whether to
                ' save, including after the staging SaveAs.
                objDoc.Saved = True
                objApp.Quit()
                objDoc = Nothing
                objApp = Nothing
                bVisioOpened = False
            End If


            'We task will put up a message if we were not successful in creating
            If FileUtils.checkPath(strOutFile) = FileUtils.PATH_NOT_EXIST Then
                m_helper.m_results.setFailure("!csNativeNoOutputError,Visio")
            Else
                m_helper.m_results.setSuccessfulResults(contentType, strOutFile)
            End If
        Catch ex As Exception
            objDoc = Nothing
            objApp = Nothing
            m_helper.terminateChildProcessAfterFatalError(ex)
        End Try
    End Sub

    ' special holdover code from the early days of office 2003
    ' now deprecated
    ' it was intended to solve an issue with adobe printer drivers vs. Visio
    Private Function doPrintWithOneRetry(ByRef objDoc As Object) As Boolean
        On Error Resume Next
        objDoc.Print()
        ' Only this one error code gets a second attempt. Any other error, or a failed retry,
        ' makes the function return False.
        If (Err.Number = -2032464453) Then
            CommunicationUtils.writeLogEntry("!csNativePrintRetry")
            Err.Clear()
            objDoc.Print()
        End If
        Return Err.Number = 0
    End Function

    Private Function convertVisioToPdf(ByRef objDoc As Microsoft.Office.Interop.Visio.Document) As String
        Dim strOutFile As String = OfficeHyperlinkUtils.computeWebSaveAsName("pdf")
        Dim optimizeForScreen As Boolean = m_helper.m_binder.GetBoolSetting("VisioExportPDFOptimizeForScreen", True)
        Dim docExInt = VisDocExIntent.visDocExIntentScreen
        If optimizeForScreen = False Then
            docExInt = VisDocExIntent.visDocExIntentPrint
        End If
        Dim colorAsBlack As Boolean = m_helper.m_binder.GetBoolSetting("VisioExportPDFColorAsBlack")
        Dim includeBackground As Boolean = m_helper.m_binder.GetBoolSetting("VisioExportPDFIncludeBackgroung", True)
        Dim includeProps As Boolean = m_helper.m_binder.GetBoolSetting("VisioExportPDFWithProps", True)
        Dim pdfA As Boolean = m_helper.m_binder.GetBoolSetting("VisioExportPdfA")
        Dim renderTime As Integer = m_helper.m_binder.GetIntSetting("VisioExportPDFWaitForRenderInMS", 500)
        ' The wait happens before every PDF export, 500 ms unless configured, and a setting of 0
        ' skips it.
        Threading.Thread.Sleep(renderTime)
        CType(objDoc, IVDocument).ExportAsFixedFormat(VisFixedFormatTypes.visFixedFormatPDF, strOutFile, docExInt, VisPrintOutRange.visPrintAll, 1, -1, colorAsBlack, includeBackground, includeProps, True, pdfA, Type.Missing)
        Return strOutFile
    End Function

    Private Function modernizeVisioDocumentForPdf(ByRef document As Object) As String
        If OfficeFormatStagingUtils.ShouldModernizeLegacyFormatForPdf(m_helper, m_helper.m_inFile, ".vsd") = False Then
            Return Nothing
        End If

        Dim stagingFilePath As String = OfficeFormatStagingUtils.CreateModernFormatStagingPath(m_helper, ".vsdx")
        ' After SaveAs the open document is the .vsdx staging copy, so the PDF export that follows
        ' works from that file.
        document.SaveAs(stagingFilePath)
        Return stagingFilePath
    End Function

End Class


''' <summary>
''' This collects hyperlink rectangles from every page of the active document and writes them as
''' link marks into the PostScript file.
''' </summary>
Public Class VisioLinks
    '
    ' just the visio App Interop Object 
    '
    Public m_vsdObj As Object
    '
    ' sometimes in visio the offsets can be off by the reserved stuff in the paper handler
    '
    Public m_adjustXValue As Boolean
    '
    ' VisioPrintToOnePage as the converter loaded it: it sets where internal links open their page
    '
    Public m_printOnOnePage As Boolean


    Private m_links() As OfficeHyperlinkUtils.CoordinatesType
    Dim m_linkCount As Integer

    '
    ' to handle internal linking, create a handy map of Page names to pageNum strings
    '
    Dim m_pageNameNumMap As Collection

    '
    ' Visio processing sub
    ' 	we no longer attempt to read the PDF
    '   the paper size, although it could be passed, is not used.
    '
    Public Sub visioLinksToPDF(ByVal psFile As String, ByVal paperWidth As Object, ByVal paperHeight As Object)
        '
        ' this code follows the same logic as OOo. Keys are (Page# and [link href, x1, y1], (x2, y2)
        ' and there is a special calculation going on of an offset when processing internal links
        '   since they need this offset info from the other processing
        '
        Try
            Dim target As String = ""
            Dim linkType As Integer

            ' This gives 1001 slots that never grow. A further link throws, the catch resets
            ' m_linkCount to 0, and no link marks are written.
            ReDim m_links(1000)
            m_linkCount = 0
            loadPageNameAndNumberMap()

            Dim pageIndex As Integer = 1
            For Each vPage As Object In m_vsdObj.ActiveDocument.Pages
                '
                ' scroll through all the possible links attached to the Pages and shapes (?)
                ' arrange for x1,y1,x2,y2...and whether an internal link...and test for conditions to skip over
                '
                '  fundamental changes to have defaults irrelevant for internal links
                '
                Dim vShapes As Object = vPage.Shapes
                For Each vShp As Object In vShapes
                    For Each vLink As Object In vShp.Hyperlinks
                        If OfficeHyperlinkUtils.shouldProcessLink(vLink, target, linkType) = True Then
                            m_links(m_linkCount).linkType = linkType
                            m_links(m_linkCount).Valid = True
                            Dim linkArray(1) As Double
                            Dim x1 As Double = 9999
                            Dim y1 As Double = 0
                            Dim x2 As Double = 9999
                            Dim y2 As Double = 0
                            ' Even entries of each path's point array are treated as x and odd
                            ' ones as y. x1 keeps the smallest even value and y1 the largest; x2
                            ' keeps the smallest odd value and y2 the largest. Starting at 9999
                            ' and 0 means a minimum is replaced by any smaller value, and a
                            ' maximum never goes below 0.
                            For Each apath In vLink.Shape.Paths
                                apath.Points(1.0, linkArray)
                                For i As Integer = LBound(linkArray) To UBound(linkArray)
                                    If i Mod 2 = 0 Then
                                        If x1 > linkArray(i) Then
                                            x1 = linkArray(i)
                                        End If
                                        If y1 < linkArray(i) Then
                                            y1 = linkArray(i)
                                        End If
                                    Else
                                        If (x2 > linkArray(i)) Then
                                            x2 = linkArray(i)
                                        End If
                                        If y2 < linkArray(i) Then
                                            y2 = linkArray(i)
                                        End If
                                    End If
                                Next
                            Next


                            If m_links(m_linkCount).linkType = OfficeHyperlinkUtils.INTERNAL_LINK Then
                                target = getInternalLinkDest(target)
                                m_links(m_linkCount).DocTargetPg = CType(target, Integer)
                                If m_printOnOnePage Then
                                    m_links(m_linkCount).DocTargetPos = 72
                                Else ' 6 inches to get on page 2
                                    m_links(m_linkCount).DocTargetPos = 650
                                End If

                            End If
                            ' pageIndex counts pages in collection order starting at 1, matching
                            ' the numbers stored in the page map.
                            m_links(m_linkCount).linkpg = pageIndex
                            m_links(m_linkCount).target = target
                            ' This must stay the last step for a link: it writes the coordinates
                            ' into the slot filled above and then advances m_linkCount.
                            setDocLinkInfo(x1, y1, x2, y2)
                        End If
                    Next

                Next
                pageIndex = pageIndex + 1
            Next

            ' With no collected links, the PostScript file is left untouched.
            If m_linkCount > 0 Then
                OfficeHyperlinkUtils.createHyperlinkPDFMarks(m_links, m_linkCount, psFile)
            End If
        Catch ex As Exception
            CommunicationUtils.writeLogEntry("!csHyperlinksError" + ex.Message)
            Console.WriteLine(ex.StackTrace)
            m_vsdObj = Nothing
            ' The count is cleared so a partly filled list is never used.
            m_linkCount = 0
        End Try
    End Sub

    Private Sub addLink()
        m_linkCount = m_linkCount + 1
    End Sub

    ''' <summary>
    ''' Parameters are taken in the order x1, x2, y1, y2, while the caller passes x1, y1, x2, y2. So
    ''' here x1 and x2 are the minimum and maximum of the even entries, and y1 and y2 those of the
    ''' odd entries. Reordering either side changes the rectangle.
    ''' </summary>
    Private Sub setDocLinkInfo(ByVal x1 As Object, ByVal x2 As Object, ByVal y1 As Object, ByVal y2 As Object)
        '
        ' set the coords for both right side up and upside down coordinate systems
        ' use equivalent tests as to Word/Excel for determining Landscape (and theoretically 180-degree paper
        '
        Dim newx1, newy1, newx2, newy2 As Integer
        Dim docIsLandscape As Boolean = m_vsdObj.ActiveDocument.PrintLandscape
        Dim paperHeightInches As Double = m_vsdObj.ActiveDocument.paperHeight("inches")

        ' Inches are converted to points at 72 per inch, and fractions are rounded to whole
        ' points. In landscape the axes swap: with a paper height of 8.5 and y1 = 1, newx1 = (8.5
        ' - 1) * 72 = 540, and x1 = 2 gives newy1 = 144.
        If docIsLandscape Then
            '	need to convert to points
            newx1 = (((paperHeightInches - y1) * 72))
            newy1 = x1 * 72
            newx2 = (((paperHeightInches - y2) * 72))
            newy2 = x2 * 72
        Else
            newx1 = x1 * 72
            newy1 = y1 * 72
            newx2 = x2 * 72
            newy2 = y2 * 72
        End If
        Dim dx As Integer = 0
        Dim dy As Integer = 0

        '
        ' strangely for A4 document Visio adds more horizontal than vertical spacing, so leaving off vertical 
        '   (sometimes legal?)
        '
        If CInt(m_vsdObj.ActiveDocument.paperSize) = 9 AndAlso m_adjustXValue Then
            dx = 17
        End If
        newx1 = newx1 + dx
        newx2 = newx2 + dx
        newy1 = newy1 + dy
        newy2 = newy2 + dy

        '
        ' model for putting together:
        m_links(m_linkCount).x1 = newx1
        m_links(m_linkCount).y1 = newy1
        m_links(m_linkCount).x2 = newx2
        m_links(m_linkCount).y2 = newy2

        addLink()
    End Sub
    Private Function getInternalLinkDest(ByVal str As String) As String
        Dim pos As Integer
        Dim pgName As String

        '
        ' simple case with no named bookmark
        '
        pos = InStr(str, "/")
        ' Only the text before the first "/" is used as the page name, so "Page-2/xyz" looks up
        ' "Page-2". A name missing from the map throws from Item and ends all link processing
        ' through the caller's catch.
        If pos > 0 Then
            pgName = Mid(str, 1, pos - 1)
            Return CType(m_pageNameNumMap.Item(pgName), String)
        Else
            Return CType(m_pageNameNumMap.Item(str), String)
        End If
    End Function

    Private Sub loadPageNameAndNumberMap()
        '
        ' links point to pages as pageNum rather than pageName
        ' create a map of name to string of pageNum to handle
        ' persistent  bug: if page name or number has number
        ' followed by letter (or is just a number?) then the
        ' application (in this version Visio 2007 SP1) reports
        ' pages by index, irrespective of the true user page number
        '
        m_pageNameNumMap = New Collection
        Dim i As Integer
        Dim vPageCol As Object = m_vsdObj.ActiveDocument.Pages
        For i = 1 To vPageCol.count
            ' Keys are page names and values are 1-based positions, the same numbering pageIndex
            ' uses in visioLinksToPDF. A repeated name would make Add throw.
            m_pageNameNumMap.Add(i, vPageCol.Item(i).name)
        Next
    End Sub

End Class
