Imports MSOfficeConverter.PrinterUtils
Imports System.Threading
Imports System.IO

Public Class ExcelConverterCls
 ' class for handling conversion of Excel to PDF and other types
    'Implemented as a class  for separate namespace

    'Frequently used global variables
    Protected m_helper As ConversionHelper

    Dim m_printerName As String
    Dim m_printerPortPath As String

    ' Variables for handling links
    Dim m_rowColLinks() As RowColumnType
    Dim m_pageCount As Integer
    Dim m_repeatRowOffset As Integer
    Dim m_repeatColumnOffset As Integer
    ' NOTE this is also defined in the word converter region - since only one converter will run in a app pass these should/could be made global to prevent 
    'multiple copies
    Dim m_excelLinks() As OfficeHyperlinkUtils.CoordinatesType
    Dim m_excelLinkCount As Integer
    Const LINK_ARRAY_SIZE As Integer = 1000

    Dim m_linkRange As Excel.Range


    ' Global variables
    Dim m_outputList() As String
    Dim m_outputCnt As Integer
    ' Factor determining how much list grows when list is full
    Dim m_listGrowFactor As Integer


    ' conversion is done in 2 phases, if true will convert Excel to output PDF if not will convert that
    Private m_doXLSaveAsHTML As Boolean

    <Obsolete("MUST BE SET TO FALSE, The Adobe PDFLib has not been supported for a long time")>
    Private m_isAdobePDFLibPresent As Boolean

    <Obsolete("MUST BE SET TO TRUE, Single sheets not implemented in .Net version")>
    Private m_printWorkbook As Boolean

    Private m_pagesInWorkbook As Integer
    Private m_adjustPrinterPageSize As Boolean
    Private m_enableXLEvents As Boolean
    ' if true the print dialog will be attempted to be canceled - works sometimes not others, versions others
    Private m_xlAttemptClearDialog As Boolean

    ' if any of the hyperlink tagging options are set to true the value will be set to true
    Dim m_processHyperlinks As Boolean


    'Contains information for page hieght and width in points
    Private Structure RowColumnType
        Dim startRow As Integer    'PageStartRow
        Dim startCol As Integer    'PageStartColumn
        Dim endRow As Integer      'PageEndRow
        Dim endcolumn As Integer   'PageEndColumn
        Dim page As Integer
        Dim addRowHeight As Object
        Dim addColWidth As Object
    End Structure

    Dim m_orgCI As System.Globalization.CultureInfo = Nothing

    Public Sub New(ByRef helper As ConversionHelper)
        m_helper = helper
        ' This defaults to True. The current culture is kept in m_orgCI before switching, so
        ' conversions such as CStr and CInt in this class run under en-US whatever the host's
        ' locale.
        If m_helper.m_binder.getBoolSetting("ExcelSetThreadCultureToen-US", True) Then
            m_orgCI = System.Threading.Thread.CurrentThread.CurrentCulture
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        End If
        m_printerName = m_helper.m_binder.getLocal("PostscriptPrinterName")
        m_printerPortPath = m_helper.m_binder.getLocal("PrinterPortPath")

        loadPrivateExcelSettings()

        OfficeHyperlinkUtils.init(m_helper)

    End Sub

    Private Sub loadPrivateExcelSettings()

        m_listGrowFactor = 1
        m_outputCnt = 0
        m_pagesInWorkbook = 0
        ' m_outputList starts with indices 0 to 1000.
        ReDim m_outputList(1000)


        OfficeHyperlinkUtils.g_doUrlHyperLinks = m_helper.m_binder.getBoolSetting("ProcessExcelUrlHyperlinks", False)
        OfficeHyperlinkUtils.g_doEmailLinks = m_helper.m_binder.getBoolSetting("ProcessExcelEmailLinks", False)
        OfficeHyperlinkUtils.g_doUncLinks = m_helper.m_binder.getBoolSetting("ProcessExcelUncLinks", False)
        ' Bookmark links are always off, and m_processHyperlinks is True when any of the other
        ' three link kinds is enabled.
        m_processHyperlinks = OfficeHyperlinkUtils.g_doUrlHyperLinks Or OfficeHyperlinkUtils.g_doEmailLinks Or OfficeHyperlinkUtils.g_doUncLinks
        OfficeHyperlinkUtils.g_doBookmarkLinks = False

        ' setting not needed remove when Adobe PDFLib  not used anywhere else
        If m_helper.m_binder.getBoolSetting("IsAdobePDFLibPresent", False) Then
            Console.WriteLine("The setting IsAdobePDFLibPresent=true is not supported and well be ignored; Adobe PDFLib has not been supported for a long time")
        End If

        m_adjustPrinterPageSize = m_helper.m_binder.getBoolSetting("ExcelAdjustPrinterPageSize", False)

        If Not m_helper.m_binder.getBoolSetting("ExcelPrintAsWorkbook", True) Then
            Console.WriteLine("The setting ExcelPrintAsWorkbook=False is not supported, the conversion will be done be printing the entire workbook")
        End If

        m_enableXLEvents = m_helper.m_binder.getBoolSetting("ExcelEnableEvents", False)
        m_xlAttemptClearDialog = m_helper.m_binder.getBoolSetting("ExcelAttemptClearDialog", False)
    End Sub


    'Converts Excel file to the output type
    'output type of 2 is HTML, 3 is PDF, any other type is printed as Postscript
    Public Sub convert(ByRef outputType As Integer)
        ' excelRunning critical to make sure processes are terminated when the cTimer kills an Office process
        ' Make sure the value is false if the processes should not be terminated
        ' created during procces boot, killed when fatal error or entire job has been processed
        Dim excelRunning As Boolean
        Dim app As Excel.Application = Nothing
        Dim workbook As Excel.Workbook = Nothing
        Dim childPID As String = Nothing
        Dim stagedOOXMLPath As String = Nothing
        Dim outputFile As String

        Try
            excelRunning = False

            ' The two loadPIDList calls bracket CreateObject. The first records this process, and
            ' the second picks up the Excel child that CreateObject starts, so neither call can
            ' move past it.
            m_helper.loadPIDList(True)  ' True indicates to get pid of self before doing heavywork

            app = CreateObject("excel.application")
            ' From here any fatal error must kill Excel. The flag goes back to False only after
            ' terminateProcByPID, so the process is not killed twice.
            excelRunning = True ' OK need to kill of this process if we exit anywhere below due to fatal error

            m_helper.loadPIDList(False)  'fetches pid of child
            m_helper.sendPIDsToConsole()

            ' Get a reference to the PID of the child, used as a lock so each conversion can be serialized
            ' separate from other conversions that might be running
            ' If locking not desired the lock will return immediately
            childPID = m_helper.getChildPid()

            excelRunning = True ' OK need to kill of this process if we exit anywhere below due to fatal error

            ' No prompt can block the unattended run, including on the SaveAs calls below.
            app.DisplayAlerts = False  ' no pop up windows
            app.Visible = True
            ' Workbook event handlers stay off unless ExcelEnableEvents is set.
            app.EnableEvents = m_enableXLEvents
            excelRunning = True ' OK need to kill of this process if we exit anywhere below due to fatal error

            Dim versionNumber As Decimal = 0

            Dim versionOk As Boolean = OfficeHyperlinkUtils.reportOfficeAppVersion(app.Version, versionNumber)

            writeLogEntry("!csOpenNativeFile,MSExcel")

            If m_xlAttemptClearDialog Then
                ProcessManager.startclearDialogThread()
            End If

            'open document
            'must pass down the original file opening parameters,  the default is a dialog flow and for excel
            'that can have a opendoc dialog and macro dialog. Since the contents is unknown, make no assumptions 
            ' about how to treat these dialogs and let the office app do what it was told to do.
            ' In this case open read only so there is no risk for saving but pass the settings so the macro dialog flow can
            ' be controlled by the user
            workbook = app.Workbooks.Open(m_helper.m_inFile,
                                              2, True, Type.Missing, Type.Missing, Type.Missing,
                                              True, Type.Missing, Type.Missing, False, False,
                                              Type.Missing, False, False, Excel.XlCorruptLoad.xlNormalLoad)

            Dim closeWorkbook As Integer = 1 ' To close out the logic

            OfficeHyperlinkUtils.getOfficeNativeDocInfo(workbook, False)
            prepWorkbookForPrinting(workbook)

            Dim outputMimeType As String = Nothing
            outputFile = Nothing

            If (outputType = MsOutputKind.msHtml) Then
                outputMimeType = "text/htm"
                outputFile = convertExcelToHtml(workbook)
            ElseIf (outputType = MsOutputKind.msPdf) Then  'output is PDF
                ' Staging runs before the version check. Its SaveAs repoints the open workbook to
                ' the staged file, so the PDF below is exported from that copy.
                stagedOOXMLPath = modernizeExcelWorkbookForPdf(workbook)
                If Not String.IsNullOrEmpty(stagedOOXMLPath) Then
                    Console.WriteLine("Using OOXML staging file for MIP-compatible PDF export: " & stagedOOXMLPath)
                End If

                'verify version numbers are OK
                If (versionOk AndAlso (versionNumber >= 12)) Then
                    ' PDF export is supported
                    outputMimeType = "application/pdf"
                    outputFile = convertExcelToPdf(workbook)
                Else
                    ' PDF conversion is not supported
                    m_helper.m_results.setFailure("!csMsHtmlOutputNotSupported")
                End If
            Else
                ' The output is the file printed to m_printerPortPath rather than one produced by
                ' a save.
                printExcelWorkbook(workbook)
                outputMimeType = "application/postscript"
                outputFile = m_printerPortPath

            End If

            If closeWorkbook Then
                ' The workbook is closed without saving. It was opened read-only, and any staged
                ' copy was already written.
                workbook.Close(False)
                workbook = Nothing
            End If

            'Clean up
            If (excelRunning) Then
                ' Excel is ended by killing its process rather than by Quit. The output check runs
                ' only after that.
                ProcessManager.terminateProcByPID(childPID)
                excelRunning = False   'set the flag so Destruct wont try to kill this process
            End If

            'result is good file exists
            If Not outputFile Is Nothing Then
                ' A zero from checkPath counts as no output file.
                If (FileUtils.checkPath(outputFile) = FileUtils.PATH_NOT_EXIST) Then
                    m_helper.m_results.setFailure("!csNativeNoOutputError,MSExcel")
                Else
                    m_helper.m_results.setSuccessfulResults(outputMimeType, outputFile)
                End If
            End If

        Catch ex As Exception
            'Recover, close the loose ends
            workbook = Nothing
            m_helper.terminateChildProcessAfterFatalError(ex)
        End Try
    End Sub

    Private Sub prepWorkbookForPrinting(ByRef fileObj As Excel.Workbook)
        ' before printing set the default active sheet range to A1000 will help display PDFs that use Acrobat 
        ' or show in browser by either not showing active sheet and/or display parts of row 1000 
        ' portrait want to use bottom left around range A50 
        ' both are likely overkill since the PDF home AV maps the target region
        On Error Resume Next
        Dim sheetRangeToSelect As String = m_helper.m_binder.getLocal("ExcelCellTOSelect", "A1000")
        Dim sheetObj As Excel.Worksheet

        For Each sheetObj In fileObj.Worksheets
            Dim shapeObj As Excel.Shape
            For Each shapeObj In sheetObj.Shapes
                Dim objLink As Excel.LinkFormat
                objLink = shapeObj.LinkFormat
                objLink.Update()
            Next
            If sheetObj.Visible = Excel.XlSheetVisibility.xlSheetVisible Then
                ' Selecting a hidden sheet raises, so only visible sheets are selected. The last
                ' visible sheet stays active, and printExcelWorkbook takes its margins from the
                ' active sheet.
                sheetObj.Select()
                sheetObj.Range(sheetRangeToSelect).Select()
            End If
        Next

    End Sub


    'Used to print out workbook instead of individual worksheets
    Private Sub printExcelWorkbook(ByRef workbook As Excel.Workbook)
        'Print the workbook, then go through worksheets and charts to list hyperlinks

        Dim worksheet As Object = workbook.ActiveSheet
        Dim sheet As Object

        ' Print out Active sheet or chart
        If worksheet Is Nothing Then
            worksheet = workbook.ActiveChart
        End If

        adjustPrinterMargins(worksheet)
        ' The positional arguments give one copy, PrintToFile True and PrToFileName
        ' m_printerPortPath, so the print goes to that file.
        workbook.PrintOut(, , 1, , , True,, m_printerPortPath)

        If m_processHyperlinks Then
            ' Go through worksheets and charts to list hyperlinks
            For Each sheet In workbook.Worksheets
                ' Links are located only after PrintOut, and their marks are made against the same
                ' port path the workbook was printed to.
                locateLinks(sheet)
                ' A sheet with no page table counts as one page in the workbook total.
                If m_pageCount > 0 Then
                    m_pagesInWorkbook = m_pageCount + m_pagesInWorkbook
                Else
                    m_pagesInWorkbook = m_pagesInWorkbook + 1
                End If
            Next

            For Each sheet In workbook.Charts
                locateLinks(sheet)
                If m_pageCount > 0 Then
                    m_pagesInWorkbook = m_pageCount + m_pagesInWorkbook
                Else
                    m_pagesInWorkbook = m_pagesInWorkbook + 1
                End If
            Next
        End If

    End Sub

    Private Sub adjustPrinterMargins(ByRef sheet As Object)
        If sheet Is Nothing Then
            'Probably charts only in workbook
            Console.WriteLine("Cannot set printer margins")
            Return
        End If

        ' This applies only when ExcelAdjustPrinterPageSize is set, and the sheet's paper size
        ' drives the printer margin.
        If m_adjustPrinterPageSize Then
            setPrinterPaperSize(sheet.PageSetup.PaperSize)
        End If
    End Sub

    Private Sub locateLinks(ByRef workSheet As Object)

        Dim pgwd As Object = -99
        Dim pght As Object = -99
        Dim linkTarget As String = ""
        Dim linkType As Integer
        'Use pageCount to calculate page number
        'Pagecount...keeps track of physical page printers will output
        Dim i As Integer

        Dim left As Object
        Dim top As Object
        Dim excHeight As Object
        Dim excWidth As Object
        Dim mgnLeft As Object
        Dim mgnTop As Object
        Dim mgnRight As Object

        Dim x1R As Object
        Dim y1R As Object
        Dim x2R As Object
        Dim y2R As Object

        Dim hyperlinkObj As Excel.Hyperlink

        Try

            ' The page table, its page count and the link list are rebuilt for every sheet. The table holds
            ' indices 0 to 1000 and the builders write one entry past the current page, so it fits
            ' up to 999 pages. Entry 0 stays zero and serves as the page before the first.
            ReDim m_rowColLinks(1000)
            m_pageCount = 0

            ReDim m_excelLinks(LINK_ARRAY_SIZE)

            Dim linkPageIndex As Integer = 1

            m_excelLinkCount = 0
            findPageHeightWidth(workSheet, pght, pgwd)

            findRepeatRowsColumns(workSheet)

            ' Zoom reads as False when the sheet is set to fit to a number of pages. There is no
            ' fixed scale then, so link positions are not worked out for that sheet.
            If workSheet.PageSetup.Zoom = False Then
                writeLogEntry("!csExcelCannotCreateLinks")
                Return
            End If

            ' Adjust page height and width to take into account zoom factor
            'Once this is adjusted, no more adjustment necessary for zoom factor
            Dim zoomfactor As Object = workSheet.PageSetup.Zoom
            ' From here pgwd and pght are in sheet points rather than paper points. At zoom 50, a
            ' letter width of 612 covers 1224 points of sheet. Every branch below that reloads
            ' paper sizes divides them again, so each link starts from these zoom-adjusted values.
            pgwd = pgwd / (zoomfactor / 100)
            pght = pght / (zoomfactor / 100)

            'also must deal with Landscape
            If checkPageDir(workSheet, pght, pgwd) Then
                ' The page table builders clear their own errors and signal failure only by
                ' turning m_processHyperlinks off, so checkPageDir still returns True in that
                ' case. Once the flag is off, later sheets of the same workbook also stop here.
                If Not m_processHyperlinks Then
                    writeLogEntry("!csExcelCannotCreateLinks2")
                    Exit Sub
                End If
                For Each hyperlinkObj In workSheet.Hyperlinks
                    If setLinkRange(hyperlinkObj) Then

                        If OfficeHyperlinkUtils.shouldProcessLink(hyperlinkObj, linkTarget, linkType) Then

                            ' This is written before validation. A rejected link does not advance
                            ' m_excelLinkCount, so its slot is reused by the next link.
                            m_excelLinks(m_excelLinkCount).linkType = linkType

                            Dim displayText = m_linkRange.Text
                            ' Range.Text can come back as DBNull for multi-cell ranges, so
                            ' validateURL is given an empty string instead.
                            If IsDBNull(displayText) Then
                                displayText = ""
                            End If

                            If OfficeHyperlinkUtils.validateURL(linkTarget, displayText, linkType) Then
                                m_excelLinks(m_excelLinkCount).target = linkTarget
                                m_excelLinks(m_excelLinkCount).Valid = True
                                'find out what page link is on
                                m_excelLinks(m_excelLinkCount).linkpg = 1
                                For i = 1 To m_pageCount
                                    ' find out if link is contained in range of columns and rows
                                    If m_rowColLinks(i).endRow > m_linkRange.Row AndAlso m_rowColLinks(i).endcolumn > m_linkRange.Column Then
                                        m_excelLinks(m_excelLinkCount).linkpg = m_rowColLinks(i).page
                                        Exit For
                                    End If
                                Next

                                debugCellLinkLocation(linkTarget)

                                'Find X1 and Y1 of link - upper left hand corner
                                top = m_linkRange.Top + m_rowColLinks(m_excelLinks(m_excelLinkCount).linkpg).addRowHeight

                                excHeight = m_linkRange.Height + top

                                left = m_linkRange.Left + m_rowColLinks(m_excelLinks(m_excelLinkCount).linkpg).addColWidth
                                excWidth = left + m_linkRange.Width


                                mgnLeft = workSheet.PageSetup.LeftMargin
                                mgnTop = workSheet.PageSetup.TopMargin
                                mgnRight = workSheet.PageSetup.RightMargin

                                ' break down heigth and width into page size increments
                                Do While left > pgwd Or excWidth > pgwd
                                    left = left - pgwd
                                    excWidth = excWidth - pgwd
                                Loop

                                Do While top > pght Or excHeight > pght
                                    top = top - pght
                                    excHeight = excHeight - pght
                                Loop

                                ' deal with inches
                                top = top - (top / 60)
                                excHeight = excHeight - (excHeight / 60)
                                left = left + (left / 20)
                                ' The right edge is rebuilt from the scaled left plus the unscaled
                                ' width, so the box keeps the cell's width.
                                excWidth = left + m_linkRange.Width

                                ' handle zoom
                                top = top * (zoomfactor / 100)
                                excHeight = excHeight * (zoomfactor / 100)
                                left = left * (zoomfactor / 100)
                                excWidth = excWidth * (zoomfactor / 100)

                                x1R = left + mgnLeft

                                x2R = excWidth + mgnLeft

                                ' On a landscape page the output is rotated, so the sheet's
                                ' vertical offsets become x values and its horizontal offsets
                                ' become y values.
                                If workSheet.PageSetup.Orientation = Excel.XlPageOrientation.xlLandscape Then
                                    y1R = top + mgnTop
                                    y2R = excHeight + mgnTop

                                    ' if 0, PS origin in upper left
                                    If (m_helper.m_binder.getBoolSetting("PSOriginInLowerLeft", False)) Then


                                        ' Reloads the unzoomed paper sizes, already swapped for
                                        ' landscape, so the box is measured from the far edges.
                                        ' The two lines after the marks restore the zoom-adjusted
                                        ' sizes the next link expects.
                                        findPageHeightWidth(workSheet, pght, pgwd)


                                        Dim marginDifference As Object
                                        marginDifference = System.Math.Abs(mgnLeft - mgnRight)

                                        m_excelLinks(m_excelLinkCount).x1 = pght - y2R
                                        m_excelLinks(m_excelLinkCount).y1 = pgwd - (x1R + marginDifference)
                                        m_excelLinks(m_excelLinkCount).x2 = pght - y1R
                                        m_excelLinks(m_excelLinkCount).y2 = pgwd - (x2R + marginDifference)
                                        pgwd = pgwd / (zoomfactor / 100)
                                        pght = pght / (zoomfactor / 100)
                                    Else
                                        m_excelLinks(m_excelLinkCount).x1 = CInt(y1R)
                                        m_excelLinks(m_excelLinkCount).y1 = CInt(x1R)
                                        m_excelLinks(m_excelLinkCount).x2 = CInt(y2R)
                                        m_excelLinks(m_excelLinkCount).y2 = CInt(x2R)

                                    End If
                                    ' portrait values
                                Else

                                    ' PostScript y grows upward from the bottom, so the top offset
                                    ' is subtracted from the full paper height. On letter portrait
                                    ' with a top margin of 54, a link from 100 to 115 gives y
                                    ' values 638 and 623, and y1 receives the smaller one. The
                                    ' sizes are divided by zoom again afterwards for the next
                                    ' link.
                                    findPageHeightWidth(workSheet, pght, pgwd)

                                    y1R = pght - mgnTop - top
                                    y2R = pght - mgnTop - excHeight


                                    m_excelLinks(m_excelLinkCount).x1 = CInt(x1R)
                                    m_excelLinks(m_excelLinkCount).y1 = CInt(y2R)
                                    m_excelLinks(m_excelLinkCount).x2 = CInt(x2R)
                                    m_excelLinks(m_excelLinkCount).y2 = CInt(y1R)

                                    pgwd = pgwd / (zoomfactor / 100)
                                    pght = pght / (zoomfactor / 100)
                                End If


                                ' The workbook is printed as one job, so this sheet's pages follow
                                ' those of the sheets located before it.
                                m_excelLinks(m_excelLinkCount).linkpg = m_excelLinks(m_excelLinkCount).linkpg + m_pagesInWorkbook

                                m_excelLinkCount = m_excelLinkCount + 1
                                ' The first ReDim holds indices 0 to 1000. When the count reaches
                                ' 1000 the array grows to 2000, so slot m_excelLinkCount always
                                ' exists before the next write.
                                If (m_excelLinkCount Mod LINK_ARRAY_SIZE) = 0 Then
                                    linkPageIndex = linkPageIndex + 1
                                    ReDim Preserve m_excelLinks(linkPageIndex * LINK_ARRAY_SIZE)
                                End If

                            End If ' IsValidLink
                        End If ' acceptedLinkType
                    End If
                Next
            Else
                Exit Sub
            End If
            ' make the link PDF Marks
            OfficeHyperlinkUtils.createHyperlinkPDFMarks(m_excelLinks, m_excelLinkCount, m_printerPortPath)

        Catch ex As Exception
            writeLogEntry("!csHyperlinksError," & ex.Message)
            Console.WriteLine(ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Sizes are in points, 72 per inch, so letter at 8.5 by 11 inches gives 612 by 792. Any paper
    ''' size not listed is treated as letter, and landscape swaps the pair.
    ''' </summary>
    Private Sub findPageHeightWidth(ByRef workSheet As Object, ByRef pght As Object, ByRef pgwd As Object)
        If (workSheet.PageSetup.paperSize = 3) Or (workSheet.PageSetup.paperSize = 16) Then
            '11x17 tabloid
            pgwd = 792
            pght = 1224
        ElseIf workSheet.PageSetup.paperSize = 4 Then
            'Ledger
            pgwd = 1224
            pght = 792
        ElseIf workSheet.PageSetup.paperSize = 5 Then
            'Legal
            pgwd = 612
            pght = 1008
        ElseIf workSheet.PageSetup.paperSize = 7 Then
            'Executive
            pgwd = 522
            pght = 756
        ElseIf workSheet.PageSetup.paperSize = 8 Then
            'xlA3
            pgwd = 845
            pght = 1195
        ElseIf workSheet.PageSetup.paperSize = 9 Then
            'xlA4
            pgwd = 600
            pght = 845
            'Note: Does not handle letter small or envelope paper sizes
        Else
            'Default letter
            pgwd = 612
            pght = 792
        End If
        If workSheet.PageSetup.Orientation = Excel.XlPageOrientation.xlLandscape Then
            Dim temp As Object = pgwd
            pgwd = pght
            pght = temp
        End If
    End Sub


    Private Sub findRepeatRowsColumns(ByRef workSheet As Object)
        ' Errors from reading the title settings are checked through Err.Number. Err.Clear on the
        ' else path keeps a failure on rows from blocking the columns check.
        On Error Resume Next
        ' A sheet without print titles repeats nothing, whatever the sheet before it had.
        m_repeatRowOffset = 0
        m_repeatColumnOffset = 0
        ' show page setup print titles rows

        ' Rows implementaiton
        Dim titleRows As String = workSheet.PageSetup.printTitleRows
        Dim address As String
        Dim colonPosition As String
        Dim firstRow As String
        Dim secondRow As String

        ' for b83 fixed bug that check if variable does not *= it is not equal to
        If (Err.Number = 0 And titleRows <> "") Then
            ' PrintTitleRows comes back as an absolute reference such as "$1:$3". The colon is at
            ' position 3, firstRow is "1", secondRow is "3", and the address becomes "A1:A3". Its
            ' height is the space the repeated rows take on each later page.
            colonPosition = InStr(titleRows, ":")
            firstRow = Mid(titleRows, 2, colonPosition - 2)
            secondRow = Mid(titleRows, colonPosition + 2)
            address = "A" & firstRow & ":" & "A" & secondRow
            m_repeatRowOffset = workSheet.Range(address).Height
            Console.WriteLine("repeating row range " & address & " with height of " & CStr(m_repeatRowOffset))
        Else
            Err.Clear()
        End If

        ' Columns implementation
        Dim titleColumns As String = workSheet.PageSetup.printTitleColumns

        ' for b83 fixed bug that check if variable does not *= it is not equal to
        If (Err.Number = 0 And titleColumns <> "") Then
            colonPosition = InStr(titleColumns, ":")
            Dim firstColumn As String = Mid(titleColumns, 2, colonPosition - 2)
            Dim secondColumn As String = Mid(titleColumns, colonPosition + 2)
            ' "$A:$B" becomes "A1:B1", and its width is the space the repeated columns take on
            ' each later page.
            address = firstColumn & "1" & ":" & secondColumn & "1"
            m_repeatColumnOffset = workSheet.Range(address).Width
        Else
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' pght and pgwd are ByVal, so the builders cannot change the zoom-adjusted sizes the caller
    ''' keeps.
    ''' </summary>
    Private Function checkPageDir(ByRef workSheet As Object, ByVal pght As Object, ByVal pgwd As Object) As Boolean

        Dim result As Boolean
        result = True
        On Error Resume Next
        ' The builder is chosen by which break collections are present and by the sheet's print
        ' order. With no breaks at all, no table is built.
        If workSheet.VPageBreaks.count > 0 Then
            If workSheet.HPageBreaks.count > 0 Then
                If workSheet.PageSetup.Order = Excel.XlOrder.xlDownThenOver Then
                    findPageDownThenOver(workSheet, pgwd, pght)
                Else
                    findPageOverThenDown(workSheet, pgwd, pght)
                End If
            Else
                findColumnBreak(workSheet, pgwd, pght)
            End If
        ElseIf workSheet.HPageBreaks.count > 0 Then
            findRowBreak(workSheet, pgwd, pght)
        End If
        ' Any error raised while building, other than those the builders clear themselves, makes
        ' locateLinks skip this sheet.
        If Err.Number Then
            result = False
        End If
        checkPageDir = result
    End Function
    ''' <summary>
    ''' Returns False when reading the link's Range raises, and the caller then skips that link.
    ''' </summary>
    Private Function setLinkRange(ByRef hlink As Object) As Boolean
        On Error Resume Next
        Dim bRet As Boolean = True
        m_linkRange = hlink.Range

        If (Err.Number > 0) Then
            bRet = False
            Console.WriteLine("Error setting link range error number " & CStr(Err.Number) & " meaning " & Err.Description)
            Err.Clear()
        End If
        setLinkRange = bRet

    End Function
    ''' <summary>
    ''' Column numbers 1 to 26 print as letters, Chr(64 + 1) being "A". Wider columns print as
    ''' numbers, so column 28 at row 5 shows as "28:5".
    ''' </summary>
    Private Sub debugCellLinkLocation(ByRef linkAddress As String)
        Dim rowNumber As Long = m_linkRange.Cells.Row
        Dim row As String
        Dim column As Long = m_linkRange.Cells.Column
        Dim columnLabel As String

        row = CStr(rowNumber)
        If column <= 26 Then
            columnLabel = CStr(Chr(64 + column))
        Else
            columnLabel = CStr(column)
        End If

        Console.WriteLine("link '" & linkAddress & "' at " & columnLabel & ":" & row)


    End Sub

    ''' <summary>
    ''' Builds the page table for sheets printed over then down when both kinds of break exist.
    ''' There is one entry per printed page in print order, holding its last row and column bounds
    ''' and the shifts to add to a cell's Top and Left.
    ''' </summary>
    Private Sub findPageOverThenDown(ByRef workSheet As Object, ByVal pgwd As Object, ByVal pght As Object)
        ' better named findPageLeftToRightDownThenOver   3-25-04
        'We will move to the right,filling all rows, until our link range is >= our Right Margin

        'Then move down the entire page
        'Left to right ,Down, then over again until link range is contained
        'Link bottom right x1y1 x2y2 are on this page

        Dim deltaHeight As Integer                'DeltaH

        Dim h As Integer   'For counting horz page breaks
        Dim v As Integer   'For counting vert page breaks

        Dim horzPageCount As Integer   'Number of pages horizontally
        Dim verPageCount As Integer    'Num of pages vertically
        Dim prevRowPgBrk As Integer

        Dim m As Integer                  'For first page
        Dim r As Integer                  'Used when adding column width and row height to extend last page
        Dim c As Integer                  'Used when adding column width and row height to extend last page


        m = 1
        m_pageCount = 0
        prevRowPgBrk = 0
        'tally page breaks
        For h = 1 To workSheet.HPageBreaks.count
            verPageCount = workSheet.HPageBreaks.Item(h).Location.row
            For v = 1 To workSheet.VPageBreaks.count
                m_pageCount = m_pageCount + 1
                On Error Resume Next
                m_rowColLinks(m_pageCount).endcolumn = workSheet.VPageBreaks.Item(v).Location.column

                If Err.Number Then
                    ' Rather than deal with all possible variations  just cancel the processing of links
                    Err.Clear()
                    m_processHyperlinks = False
                    Exit Sub

                End If
                'establish start geomeetry
                m_rowColLinks(m_pageCount).startCol = m_rowColLinks(m_pageCount - 1).endcolumn
                m_rowColLinks(m_pageCount).endRow = verPageCount
                m_rowColLinks(m_pageCount).startRow = prevRowPgBrk
                m_rowColLinks(m_pageCount).page = m_pageCount
                ' m equals h only on the first page of each row of pages. That page takes
                ' deltaHeight, the vertical shift gathered from the rows above, and the rest of
                ' the row copies the shift of the page to its left.
                If m = h Then
                    For c = 1 To (m_rowColLinks(m_pageCount).endcolumn - 1)
                        m_rowColLinks(m_pageCount + 1).addColWidth = m_rowColLinks(m_pageCount + 1).addColWidth + workSheet.Columns(c).width
                    Next
                Else
                    For c = m_rowColLinks(m_pageCount - 1).endcolumn To (m_rowColLinks(m_pageCount).endcolumn - 1)
                        m_rowColLinks(m_pageCount + 1).addColWidth = m_rowColLinks(m_pageCount + 1).addColWidth + workSheet.Columns(c).width
                    Next
                End If
                m_rowColLinks(m_pageCount + 1).addColWidth = pgwd - m_rowColLinks(m_pageCount + 1).addColWidth
                ' Only the very first page compares against the zeroed entry 0, and it alone adds
                ' the height of the repeated title rows to the next page's shift.
                If m_rowColLinks(m_pageCount - 1).endRow = 0 Then
                    For r = 1 To (m_rowColLinks(m_pageCount).endRow - 1)
                        m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + workSheet.Rows(r).height
                    Next
                    m_rowColLinks(m_pageCount + 1).addRowHeight = pght - m_rowColLinks(m_pageCount + 1).addRowHeight
                    'Must add this for the PDF marks to be at the right location on the page
                    m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + m_repeatRowOffset

                Else
                    For r = (m_rowColLinks(m_pageCount).startRow + 1) To (m_rowColLinks(m_pageCount).endRow - 1)
                        m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + workSheet.Rows(r).height
                    Next
                    m_rowColLinks(m_pageCount + 1).addRowHeight = pght - m_rowColLinks(m_pageCount + 1).addRowHeight
                End If
                If m = h Then
                    m = m + 1
                    m_rowColLinks(m_pageCount).addRowHeight = deltaHeight
                Else
                    m_rowColLinks(m_pageCount).addRowHeight = m_rowColLinks(m_pageCount - 1).addRowHeight
                    m_rowColLinks(m_pageCount + 1).addColWidth = m_rowColLinks(m_pageCount + 1).addColWidth + m_rowColLinks(m_pageCount).addColWidth
                End If
            Next v
            prevRowPgBrk = verPageCount - 1

            ' after adding the header logic the null page is no longer required and causes probelwms with head
            ' and footer placement

            m_pageCount = m_pageCount + 1
            deltaHeight = m_rowColLinks(m_pageCount).addRowHeight + deltaHeight
            m_rowColLinks(m_pageCount).endcolumn = 10000
            m_rowColLinks(m_pageCount).page = m_pageCount
            m_rowColLinks(m_pageCount).endRow = verPageCount
            m_rowColLinks(m_pageCount).addRowHeight = m_rowColLinks(m_pageCount - 1).addRowHeight
            m_rowColLinks(m_pageCount).addColWidth = m_rowColLinks(m_pageCount).addColWidth
            ' This is the number of pages per row, the vertical break count plus one. The final
            ' loop uses it to copy column bounds.
            If h = 1 Then horzPageCount = m_pageCount
        Next h
        ' Adds the row of pages below the last horizontal break, reusing the column bounds and
        ' shifts of the first row's entries.
        For v = 1 To horzPageCount
            m_pageCount = m_pageCount + 1
            m_rowColLinks(m_pageCount).startCol = m_rowColLinks(v - 1).endcolumn
            m_rowColLinks(m_pageCount).startRow = m_rowColLinks(v).startRow
            m_rowColLinks(m_pageCount).endcolumn = m_rowColLinks(v).endcolumn
            m_rowColLinks(m_pageCount).addColWidth = m_rowColLinks(v).addColWidth
            m_rowColLinks(m_pageCount).endRow = 10000
            m_rowColLinks(m_pageCount).addRowHeight = deltaHeight
            m_rowColLinks(m_pageCount).page = m_pageCount
        Next v
    End Sub

    ''' <summary>
    ''' Builds the page table for sheets printed down then over. It mirrors findPageOverThenDown
    ''' with rows and columns swapped, and m equals h only on the first page of each column of
    ''' pages.
    ''' </summary>
    Private Sub findPageDownThenOver(ByRef workSheet As Object, ByVal pgwd As Object, ByVal pght As Object)
        'Ordered from Top to bottom, scan down filling in columns, until page is full
        'Then over to the next page and we stay at row 1 until the page is filled 
        'Then move to the next page again going down to fill

        Dim deltaWidth As Integer                 'DeltaW

        Dim h As Integer
        Dim v As Integer

        Dim horzPageCnt As Integer   'Number of pages horizontally
        Dim verPageCnt As Integer    'Num of pages vertically
        Dim prevColPgBrk As Integer

        Dim m As Integer                  'For first page
        Dim r As Integer
        Dim c As Integer
        m = 1


        m_pageCount = 0
        'work Down First then right
        prevColPgBrk = 0

        'tally page breaks
        For h = 1 To workSheet.VPageBreaks.count
            horzPageCnt = workSheet.VPageBreaks.Item(h).Location.column

            For v = 1 To workSheet.HPageBreaks.count
                m_pageCount = m_pageCount + 1
                On Error Resume Next
                m_rowColLinks(m_pageCount).endRow = workSheet.HPageBreaks.Item(v).Location.row

                If Err.Number Then
                    ' Rather than deal with all possible variations  just cancel the processing of links
                    Err.Clear()
                    m_processHyperlinks = False
                    Exit Sub
                End If

                'Have a link page range, Now find out if link is in that range.
                m_rowColLinks(m_pageCount).startRow = m_rowColLinks(m_pageCount - 1).endRow
                m_rowColLinks(m_pageCount).endcolumn = horzPageCnt
                m_rowColLinks(m_pageCount).startCol = prevColPgBrk
                m_rowColLinks(m_pageCount).page = m_pageCount
                If m = h Then
                    For r = 1 To (m_rowColLinks(m_pageCount).endRow - 1)
                        m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + workSheet.Rows(r).height
                    Next
                    m_rowColLinks(m_pageCount + 1).addRowHeight = pght - m_rowColLinks(m_pageCount + 1).addRowHeight
                    'Must add this for the PDF marks to be at the right location on the page
                    m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + m_repeatRowOffset
                Else
                    For r = m_rowColLinks(m_pageCount - 1).endRow To (m_rowColLinks(m_pageCount).endRow - 1)
                        m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + workSheet.Rows(r).height
                    Next
                    m_rowColLinks(m_pageCount + 1).addRowHeight = pght - m_rowColLinks(m_pageCount + 1).addRowHeight

                End If

                If m_rowColLinks(m_pageCount - 1).endcolumn = 0 Then
                    For c = 1 To (m_rowColLinks(m_pageCount).endcolumn - 1)
                        m_rowColLinks(m_pageCount + 1).addColWidth = m_rowColLinks(m_pageCount + 1).addColWidth + workSheet.Columns(c).width
                    Next
                Else
                    For c = (m_rowColLinks(m_pageCount).startCol + 1) To (m_rowColLinks(m_pageCount).endcolumn - 1)
                        m_rowColLinks(m_pageCount + 1).addColWidth = m_rowColLinks(m_pageCount + 1).addColWidth + workSheet.Columns(c).width
                    Next
                End If
                m_rowColLinks(m_pageCount + 1).addColWidth = pgwd - m_rowColLinks(m_pageCount + 1).addColWidth
                If m = h Then
                    m = m + 1
                    m_rowColLinks(m_pageCount).addColWidth = deltaWidth
                Else
                    m_rowColLinks(m_pageCount).addColWidth = m_rowColLinks(m_pageCount - 1).addColWidth
                    m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + m_rowColLinks(m_pageCount).addRowHeight
                End If

            Next v
            prevColPgBrk = horzPageCnt - 1

            ' after adding the header logic the null page is no longer required and causes problems with head
            ' and footer placement
            m_pageCount = m_pageCount + 1
            deltaWidth = m_rowColLinks(m_pageCount).addColWidth + deltaWidth
            m_rowColLinks(m_pageCount).endRow = 10000
            m_rowColLinks(m_pageCount).page = m_pageCount
            m_rowColLinks(m_pageCount).endcolumn = horzPageCnt
            m_rowColLinks(m_pageCount).addColWidth = m_rowColLinks(m_pageCount - 1).addColWidth
            m_rowColLinks(m_pageCount).addRowHeight = m_rowColLinks(m_pageCount).addRowHeight
            If h = 1 Then verPageCnt = m_pageCount
        Next
        For v = 1 To verPageCnt
            m_pageCount = m_pageCount + 1
            m_rowColLinks(m_pageCount).startRow = m_rowColLinks(v - 1).endRow
            m_rowColLinks(m_pageCount).startCol = m_rowColLinks(v).startCol
            m_rowColLinks(m_pageCount).endRow = m_rowColLinks(v).endRow
            m_rowColLinks(m_pageCount).addRowHeight = m_rowColLinks(v).addRowHeight
            m_rowColLinks(m_pageCount).endcolumn = 10000
            m_rowColLinks(m_pageCount).addColWidth = deltaWidth
            m_rowColLinks(m_pageCount).page = m_pageCount
        Next
    End Sub

    ''' <summary>
    ''' Handles sheets with only vertical breaks. Each page spans all rows, so only column bounds
    ''' and horizontal shifts are kept.
    ''' </summary>
    Private Sub findColumnBreak(ByRef workSheet As Object, ByVal pgwd As Object, ByVal pght As Object)
        Dim x As Integer
        Dim v As Integer
        Dim c As Integer


        m_pageCount = 0

        For v = 1 To workSheet.VPageBreaks.count
            On Error Resume Next
            x = workSheet.VPageBreaks.Item(v).Location.column
            m_pageCount = m_pageCount + 1
            m_rowColLinks(m_pageCount).startRow = 0
            m_rowColLinks(m_pageCount).endRow = 10000
            m_rowColLinks(m_pageCount).endcolumn = x
            m_rowColLinks(m_pageCount).page = m_pageCount
            m_rowColLinks(m_pageCount).addRowHeight = 0
            If Err.Number Then
                ' Rather than deal with all possible variations  just cancel the processing of links
                Err.Clear()
                m_processHyperlinks = False
                Exit Sub

            End If

            If (m_rowColLinks(m_pageCount - 1).endcolumn = 0) Then
                For c = 1 To (m_rowColLinks(m_pageCount).endcolumn - 1)
                    m_rowColLinks(m_pageCount + 1).addColWidth = m_rowColLinks(m_pageCount + 1).addColWidth + workSheet.Columns(c).width
                Next
                ' The next page's horizontal shift is the blank width left on this page. On letter
                ' portrait at zoom 100, with columns A to F summing 500 points, the shift is 612 -
                ' 500 = 112. A link at sheet Left 520 becomes 632, and the loop in locateLinks
                ' reduces that to 20, its offset from column G on the second page.
                m_rowColLinks(m_pageCount + 1).addColWidth = pgwd - m_rowColLinks(m_pageCount + 1).addColWidth
                m_rowColLinks(m_pageCount + 1).addColWidth = m_rowColLinks(m_pageCount + 1).addColWidth + m_rowColLinks(m_pageCount).addColWidth
                ' From the second page on, the repeated title columns are printed again and push
                ' the content right by their width.
                m_rowColLinks(m_pageCount + 1).addColWidth = m_rowColLinks(m_pageCount + 1).addColWidth + m_repeatColumnOffset
            Else
                For c = m_rowColLinks(m_pageCount - 1).endcolumn To (m_rowColLinks(m_pageCount).endcolumn - 1)
                    m_rowColLinks(m_pageCount + 1).addColWidth = m_rowColLinks(m_pageCount + 1).addColWidth + workSheet.Columns(c).width
                Next
                m_rowColLinks(m_pageCount + 1).addColWidth = pgwd - m_rowColLinks(m_pageCount + 1).addColWidth
                m_rowColLinks(m_pageCount + 1).addColWidth = m_rowColLinks(m_pageCount + 1).addColWidth + m_rowColLinks(m_pageCount).addColWidth
            End If

        Next v
        ' after adding the header logic the null page is no longer requiredand causes probelwms with head
        ' and footer placement
        m_pageCount = m_pageCount + 1
        m_rowColLinks(m_pageCount).startRow = 0
        m_rowColLinks(m_pageCount).endRow = m_rowColLinks(m_pageCount - 1).endRow
        m_rowColLinks(m_pageCount).addRowHeight = 0
        m_rowColLinks(m_pageCount).startCol = m_rowColLinks(m_pageCount - 1).endcolumn
        m_rowColLinks(m_pageCount).endcolumn = 10000
        m_rowColLinks(m_pageCount).page = m_pageCount

    End Sub

    ' Not tested since there is not an example
    Private Sub findRowBreak(ByRef workSheet As Object, ByVal pgwd As Object, ByVal pght As Object)
        Dim r As Integer
        Dim c As Integer


        m_pageCount = 0

        For r = 1 To workSheet.HPageBreaks.count
            m_pageCount = m_pageCount + 1
            On Error Resume Next
            m_rowColLinks(m_pageCount).endRow = workSheet.HPageBreaks.Item(r).Location.row

            If Err.Number Then
                ' Rather than deal with all possible variations  just cancel the processing of links
                Err.Clear()
                m_processHyperlinks = False
                Exit Sub

            End If
            m_rowColLinks(m_pageCount).startCol = 0
            m_rowColLinks(m_pageCount).endcolumn = 10000
            m_rowColLinks(m_pageCount).page = m_pageCount

            If (r = 1) Then
                For c = 1 To (m_rowColLinks(m_pageCount).endRow - 1)
                    m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + workSheet.Rows(c).height
                Next
                m_rowColLinks(m_pageCount + 1).addRowHeight = pght - m_rowColLinks(m_pageCount + 1).addRowHeight
                m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + m_rowColLinks(m_pageCount).addRowHeight
                m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + m_repeatRowOffset
            Else
                For c = m_rowColLinks(m_pageCount - 1).endRow To (m_rowColLinks(m_pageCount).endRow - 1)
                    m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + workSheet.Rows(c).height
                Next
                m_rowColLinks(m_pageCount + 1).addRowHeight = pght - m_rowColLinks(m_pageCount + 1).addRowHeight
                m_rowColLinks(m_pageCount + 1).addRowHeight = m_rowColLinks(m_pageCount + 1).addRowHeight + m_rowColLinks(m_pageCount).addRowHeight

            End If

            m_rowColLinks(m_pageCount).startRow = m_rowColLinks(m_pageCount - 1).endRow

        Next r
        ' because of new need for linke and footer logic the null page is no longer needed and messes
        ' with head and footer logic
        m_pageCount = m_pageCount + 1
        m_rowColLinks(m_pageCount).startRow = m_rowColLinks(m_pageCount - 1).endRow
        m_rowColLinks(m_pageCount).startCol = 0
        m_rowColLinks(m_pageCount).endRow = 10000
        m_rowColLinks(m_pageCount).page = m_pageCount
        m_rowColLinks(m_pageCount).endcolumn = 10000
        m_rowColLinks(m_pageCount).addColWidth = 0
        m_rowColLinks(m_pageCount).addRowHeight = m_rowColLinks(m_pageCount).addRowHeight

    End Sub

    Private Function convertExcelToHtml(ByRef objDoc As Object) As String
        Dim outputFile As String = OfficeHyperlinkUtils.computeWebSaveAsName("htm")
        Console.WriteLine("Doing HTML save to " & outputFile)

        ChDir(FileUtils.getDirectory(outputFile))

        objDoc.SaveAs(fileName:=outputFile, FileFormat:=Excel.XlFileFormat.xlHtml, ReadOnlyRecommended:=False, CreateBackup:=False)


        Return outputFile
    End Function

    ' output file to target a reasonable resolution image especially when containing color pictures
    ' users are not happy when docs are rasterized and small    
    Private Function convertExcelToPdf(ByRef objDoc As Object) As String

        Dim outputFile As String = OfficeHyperlinkUtils.computeWebSaveAsName("pdf")
        Dim standardQuality As Boolean = m_helper.m_binder.getBoolSetting("ExcelExportPDFStandardQuality", True)
        Dim quality As Integer = 0
        If Not standardQuality Then quality = 1
        Dim includeDocProperties As Boolean = m_helper.m_binder.getBoolSetting("ExcelExportPDFWithProps", True)
        Dim ignorePrintArea As Boolean = m_helper.m_binder.getBoolSetting("ExcelExportPDFIgnorePrintArea", False)

        ' need to wait for the secondary rendering processes to finish
        ' maybe a frontEnd controled parameter
        Thread.Sleep(m_helper.m_binder.getIntSetting("ExcelExportPDFWaitForRenderInMS", 500))
        ' Type 0 is PDF. Quality 0 is standard and 1 is minimum, chosen by
        ' ExcelExportPDFStandardQuality. The pause just before the export defaults to 500 ms.
        objDoc.ExportAsFixedFormat(Type:=Excel.XlFixedFormatType.xlTypePDF, Filename:=outputFile, Quality:=quality, IncludeDocProperties:=includeDocProperties, IgnorePrintAreas:=ignorePrintArea, OpenAfterPublish:=False)
        Return outputFile

    End Function

    Private Function modernizeExcelWorkbookForPdf(ByRef workbook As Excel.Workbook) As String
        ' Returns Nothing when no staging applies to this input, and the caller then exports from
        ' the file as opened.
        If Not OfficeFormatStagingUtils.ShouldModernizeLegacyFormatForPdf(m_helper, m_helper.m_inFile, ".xls") Then
            Return Nothing
        End If

        ' HasVBProject is read late-bound. A workbook with a VBA project is staged as .xlsm in the
        ' macro-enabled format, since .xlsx cannot hold a project.
        Dim hasVBProject As Boolean = CBool(CObj(workbook).HasVBProject)
        Dim stagedOOXMLPath As String = OfficeFormatStagingUtils.CreateModernFormatStagingPath(m_helper, If(hasVBProject, ".xlsm", ".xlsx"))

        Console.WriteLine("Saving OOXML staging workbook: " & stagedOOXMLPath)
        workbook.SaveAs(stagedOOXMLPath,
                        If(hasVBProject, Excel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled, Excel.XlFileFormat.xlOpenXMLWorkbook),
                        Type.Missing, Type.Missing, Type.Missing, Type.Missing, Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, False, Type.Missing, Type.Missing, Type.Missing)

        Return stagedOOXMLPath
    End Function

End Class
