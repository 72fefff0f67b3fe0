' Converts one presentation, opened through PowerPoint automation, into HTML, PDF or PostScript
' and reports the outcome through the shared ConversionHelper. The constructor reads printer and
' link settings from the helper's binder, and the link flags go into shared fields of
' OfficeHyperlinkUtils. convert then starts PowerPoint, opens the input, takes one of three output
' paths, quits PowerPoint and checks that the output file exists. For PDF, a legacy binary input
' is first saved as an Open XML staging file. For PostScript, the slides are printed to the port
' path, and PowerPointLinks turns each slide's hyperlinks into page rectangles that
' OfficeHyperlinkUtils writes into the printed file.
Imports System.Threading
Imports Microsoft.Office.Core

Public Class PowerPointConverterCls
    ''' <summary>
    ''' The helper is shared with the caller: it supplies the binder settings, the input path and
    ''' the results object that convert fills in.
    ''' </summary>
    Protected m_helper As ConversionHelper

    ''' <summary>
    ''' Name of the printer used for PostScript output; it is assigned to ActivePrinter before
    ''' PrintOut.
    ''' </summary>
    Private m_printerName As String
    ''' <summary>
    ''' File that PrintOut writes to. It is also the reported output path and the file the link pass
    ''' adds marks to.
    ''' </summary>
    Private m_printerPortPath As String
    ''' <summary>
    ''' Raw binder value that picks notes, outline, handout or slides printing. convert upper-cases
    ''' it in place.
    ''' </summary>
    Private m_powerPointPrintOutputType As String
    Private m_pptAttemptClearDialog As Boolean
    

    ''' <summary>
    ''' Settings must be loaded before OfficeHyperlinkUtils.init runs, so the shared link flags are
    ''' set by the time the helper utilities start.
    ''' </summary>
    Public Sub New(ByRef helper As ConversionHelper)
        Me.m_helper = helper

        'load some binder settings
        Me.m_printerName = m_helper.m_binder.getLocal("PostscriptPrinterName")
        Me.m_printerPortPath = m_helper.m_binder.getLocal("PrinterPortPath")

        loadPowerPointPrivateSettings()
        Call OfficeHyperlinkUtils.init(m_helper)
    End Sub

    ''' <summary>
    ''' Convert the input presentation to the requested output type.
    ''' </summary>
    Public Sub convert(ByRef outputType As Integer)
        Dim mso_ppt_app As PowerPoint.Application = Nothing
        Dim mso_ppt_ppa As PowerPoint.Presentations
        Dim mso_ppt_ppt As PowerPoint.Presentation
        Dim mso_ppt_option As PowerPoint.PrintOptions
        Dim ppt_print_output_type As PowerPoint.PpPrintOutputType

        Dim mso_loaded As Boolean = False
        Dim output_type As String = Nothing
        Dim output_filename As String
        Dim staged_file_path As String = Nothing

        Try
            ' The two loadPIDList calls bracket the COM launch: the first runs before the instance
            ' exists and the second after it. Moving either one across the CreateInstance line
            ' changes what the helper records.
            m_helper.loadPIDList(True)

            ' Creates the COM server from its class id and casts it to PowerPoint.Application.
            ' mso_loaded is set right after, so only a successful launch is later quit.
            mso_ppt_app = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(New Guid("91493441-5A91-11CF-8700-00AA0060263B"))), PowerPoint.Application)
            mso_loaded = True

            m_helper.loadPIDList(False)
            m_helper.sendPIDsToConsole()

            ' get the application version
            Dim app_version As Decimal = 0.0
            ' version_parsed is False when the version string cannot be read. The PDF branch then
            ' refuses the export, even if app_version holds a value.
            Dim version_parsed As Boolean = OfficeHyperlinkUtils.reportOfficeAppVersion(mso_ppt_app.Version, app_version)

            mso_ppt_app.Visible = Microsoft.Office.Core.MsoTriState.msoTrue

            mso_ppt_ppa = mso_ppt_app.Presentations()


            'Attempt to clear AutoLoad Dialog in Office 2013
            If (m_pptAttemptClearDialog) Then
                ' Started before Open so the thread is already running if opening the file raises
                ' the dialog.
                ProcessManager.startclearDialogThread()
            End If


            'ReadOnly, Untitled, WithWindow
            mso_ppt_ppt = mso_ppt_ppa.Open(m_helper.m_inFile, MsoTriState.msoFalse, MsoTriState.msoTrue, MsoTriState.msoTrue)

            Dim dummy As PowerPoint.Slides
            dummy = mso_ppt_ppt.Slides

            Call OfficeHyperlinkUtils.getOfficeNativeDocInfo(mso_ppt_ppt, False)

            output_filename = Nothing
            staged_file_path = Nothing

            ' outputType picks one of three paths. HTML and PDF name their file through
            ' computeWebSaveAsName. Every other value prints PostScript to the port path.
            If outputType = MsOutputKind.msHtml Then
                output_type = "text/htm"
                output_filename = OfficeHyperlinkUtils.computeWebSaveAsName("htm")
                Console.WriteLine("Doing HTML save to " & output_filename)
                mso_ppt_app.ActivePresentation.SaveAs(output_filename, PowerPoint.PpSaveAsFileType.ppSaveAsHTMLDual, Microsoft.Office.Core.MsoTriState.msoFalse)
            ElseIf outputType = MsOutputKind.msPdf Then
                ' Returns Nothing when the input matches none of the legacy extensions. In that
                ' case the export runs on the presentation as it was opened.
                staged_file_path = modernizePowerPointPresentationForPdf(mso_ppt_ppt)
                If Not String.IsNullOrEmpty(staged_file_path) Then
                    Console.WriteLine("Using OOXML staging file for MIP-compatible PDF export: " & staged_file_path)
                End If

                ' Example: a version string of "16.0" gives 16.0 and allows the PDF export, while
                ' "11.0" fails the job and leaves output_filename as Nothing.
                If version_parsed AndAlso app_version >= 12.0 Then
                    output_type = "application/pdf"
                    output_filename = convertPowerPointToPdf(mso_ppt_ppt)
                Else
                    m_helper.m_results.setFailure("!csMsHtmlOutputNotSupported")
                End If
            Else
                output_type = "application/postscript"
                output_filename = m_printerPortPath

                ppt_print_output_type = PowerPoint.PpPrintOutputType.ppPrintOutputSlides

                ' Upper-casing lets the Select below match the setting in any letter case. Unknown
                ' values fall to Case Else and print slides.
                m_powerPointPrintOutputType = UCase(m_powerPointPrintOutputType)

                ' If any kind of link processing is enabled, slides are printed whatever the
                ' setting says, because the link marks place rectangles in slide coordinates.
                If OfficeHyperlinkUtils.g_doUrlHyperLinks Or OfficeHyperlinkUtils.g_doEmailLinks Or
                    OfficeHyperlinkUtils.g_doBookmarkLinks Or OfficeHyperlinkUtils.g_doUncLinks Then

                    CommunicationUtils.writeLogEntry("!csPptPrintSlides")
                    ppt_print_output_type = PowerPoint.PpPrintOutputType.ppPrintOutputSlides

                Else

                    Select Case m_powerPointPrintOutputType
                        Case "NOTES"
                            CommunicationUtils.writeLogEntry("!csPptPrintNotes")
                            ppt_print_output_type = PowerPoint.PpPrintOutputType.ppPrintOutputNotesPages
                        Case "OUTLINE"
                            CommunicationUtils.writeLogEntry("!csPptPrintOutline")
                            ppt_print_output_type = PowerPoint.PpPrintOutputType.ppPrintOutputOutline
                        Case "HANDOUT"
                            CommunicationUtils.writeLogEntry("!csPptPrintHandout")
                            ppt_print_output_type = PowerPoint.PpPrintOutputType.ppPrintOutputFourSlideHandouts
                        Case Else
                            CommunicationUtils.writeLogEntry("!csPptPrintSlides")
                            ppt_print_output_type = PowerPoint.PpPrintOutputType.ppPrintOutputSlides
                    End Select

                End If

                mso_ppt_option = mso_ppt_ppt.PrintOptions

                mso_ppt_option.RangeType = PowerPoint.PpPrintRangeType.ppPrintAll
                mso_ppt_option.NumberOfCopies = 1
                mso_ppt_option.Collate = MsoTriState.msoTrue
                mso_ppt_option.OutputType = ppt_print_output_type
                mso_ppt_option.PrintHiddenSlides = MsoTriState.msoFalse
                mso_ppt_option.PrintColorType = PowerPoint.PpPrintColorType.ppPrintColor
                mso_ppt_option.FitToPage = MsoTriState.msoTrue
                mso_ppt_option.FrameSlides = MsoTriState.msoFalse
                mso_ppt_option.PrintInBackground = MsoTriState.msoFalse
                mso_ppt_option.ActivePrinter = m_printerName
                ' Prints the whole presentation to the file at m_printerPortPath with the options
                ' set above. The link pass below reopens that same file.
                mso_ppt_ppt.PrintOut(-1, -1, m_printerPortPath, 0, CType(-99, MsoTriState))


                ' Attempt to Post Process Print For Links
                Dim pptLinks As New PowerPointLinks(mso_ppt_app)
                ' Passes True even when notes, outline or handout pages were chosen. The link pass
                ' relies on the check above, which forces slides whenever link processing is on.
                pptLinks.powerPointLinksToPDF(m_printerPortPath, True)

                ''End of PowerPoint XP/2K3 Link Processing
            End If

            ' PowerPoint is closed and quit before the file check, so the output is checked only
            ' after the application has released it.
            mso_ppt_ppt.Close()
            mso_ppt_ppt = Nothing

            If mso_loaded Then
                mso_ppt_app.Quit()
                mso_ppt_app = Nothing
                mso_loaded = False
            End If

            '' Report the output file, if one was produced
            If output_filename IsNot Nothing Then
                If (FileUtils.checkPath(output_filename) = FileUtils.PATH_NOT_EXIST) Then
                    m_helper.m_results.setFailure("!csNativeNoOutputError,MSPowerPoint")
                Else
                    m_helper.m_results.setSuccessfulResults(output_type, output_filename)
                End If
            End If
        Catch e As Exception
            '' teardown
            mso_ppt_ppt = Nothing
            mso_ppt_app = Nothing

            ' References are dropped without calling Quit. Cleanup of the PowerPoint process is
            ' left to the helper.
            Call m_helper.terminateChildProcessAfterFatalError(e)
        End Try
    End Sub

    ''' <summary>
    ''' Loads values from Binder specific to PowerPoint
    ''' </summary>
    Private Sub loadPowerPointPrivateSettings()
        ' These flags are shared static fields, so they hold for the whole process, not just this
        ' instance. They decide in convert whether slides are forced for printing.
        OfficeHyperlinkUtils.g_doUrlHyperLinks = m_helper.m_binder.getBoolSetting("ProcessPowerPointHyperlinks", False)
        OfficeHyperlinkUtils.g_doEmailLinks = m_helper.m_binder.getBoolSetting("ProcessPowerPointEmailLinks", False)
        OfficeHyperlinkUtils.g_doBookmarkLinks = m_helper.m_binder.getBoolSetting("ProcessPowerPointBookMarks", False)
        OfficeHyperlinkUtils.g_doUncLinks = m_helper.m_binder.getBoolSetting("ProcessPowerPointUncLinks", False)

        m_powerPointPrintOutputType = m_helper.m_binder.getLocal("PowerPointPrintOutput")

        'Attempt to clear AutoLoad Dialog in Office 2013
        m_pptAttemptClearDialog = m_helper.m_binder.getBoolSetting("PowerPointAttemptClearDialog", False)
    End Sub

    ''' <summary>
    ''' Export PowerPoint presentation to Pdf
    ''' </summary>
    ''' <returns> file_path
    ''' </returns>
    Private Function convertPowerPointToPdf(ByRef objPres As PowerPoint.Presentation) As System.String
        ' Returns the path it saved to, and convert checks later that this file exists.
        Dim output_filename = OfficeHyperlinkUtils.computeWebSaveAsName("pdf")

        ' Wait for presentation to render before exporting, to prevent blank pages
        System.Threading.Thread.Sleep(m_helper.m_binder.getIntSetting("PowerPointExportPDFWaitForRenderInMS", 500))
        objPres.SaveAs(output_filename, PowerPoint.PpSaveAsFileType.ppSaveAsPDF,
                       Microsoft.Office.Core.MsoTriState.msoTriStateMixed)
        convertPowerPointToPdf = output_filename
    End Function

    Private Function modernizePowerPointPresentationForPdf(ByRef presentation As PowerPoint.Presentation) As String
        Dim staged_file_path As String = Nothing
        Dim ms_office_format As Integer = 0
        ' Read through a late-bound Object, so the property is resolved at run time. Its value
        ' picks the macro-enabled format, which keeps the VBA project in the staging file.
        Dim has_vba_project As Boolean = CBool(CObj(presentation).HasVBProject)

        ' Checks run in the order .ppt, .pot, .pps, and the first match wins. Example: a legacy
        ' .pps with a VBA project gets a ".ppsm" staging path saved as
        ' ppSaveAsOpenXMLShowMacroEnabled.
        If OfficeFormatStagingUtils.ShouldModernizeLegacyFormatForPdf(m_helper, m_helper.m_inFile, ".ppt") Then
            staged_file_path = OfficeFormatStagingUtils.CreateModernFormatStagingPath(m_helper, If(has_vba_project, ".pptm", ".pptx"))
            ms_office_format = If(has_vba_project, PowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLPresentationMacroEnabled, PowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLPresentation)
        ElseIf OfficeFormatStagingUtils.ShouldModernizeLegacyFormatForPdf(m_helper, m_helper.m_inFile, ".pot") Then
            staged_file_path = OfficeFormatStagingUtils.CreateModernFormatStagingPath(m_helper, If(has_vba_project, ".potm", ".potx"))
            ms_office_format = If(has_vba_project, PowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLTemplateMacroEnabled, PowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLTemplate)
        ElseIf OfficeFormatStagingUtils.ShouldModernizeLegacyFormatForPdf(m_helper, m_helper.m_inFile, ".pps") Then
            staged_file_path = OfficeFormatStagingUtils.CreateModernFormatStagingPath(m_helper, If(has_vba_project, ".ppsm", ".ppsx"))
            ms_office_format = If(has_vba_project, PowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLShowMacroEnabled, PowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLShow)
        Else
            Return Nothing
        End If

        ' SaveAs points the open presentation at the staging file, so the later PDF export works
        ' from the saved Open XML copy.
        presentation.SaveAs(staged_file_path, CType(ms_office_format, PowerPoint.PpSaveAsFileType), MsoTriState.msoTriStateMixed)
        Return staged_file_path
    End Function
End Class

''' <summary>
''' The PowerPoint counterpart of VisioLinks: it collects the rectangles of the active
''' presentation's hyperlinks, on shapes and on text, and writes them as link marks into the
''' PostScript file. Slides print one a page at the slide's proportions, so slide points are page
''' points.
''' </summary>
Public Class PowerPointLinks
    Private m_pptApp As PowerPoint.Application
    ''' <summary>
    ''' Grows in blocks of 1000. Only the first m_linkCount entries are filled and passed on.
    ''' </summary>
    Private m_links() As OfficeHyperlinkUtils.CoordinatesType
    Private m_linkCount As Integer

    Public Sub New(ByRef app As PowerPoint.Application)
        m_pptApp = app
    End Sub

    ''' <summary>
    ''' slidesPrinted says the pages are the slides; notes pages, outlines and handouts place the
    ''' slides elsewhere, so no marks are written for them. A jump to a slide has the SubAddress
    ''' "id,index,title" and opens that slide's page at its top.
    ''' </summary>
    Public Sub powerPointLinksToPDF(ByVal psFile As String, ByVal slidesPrinted As Boolean)
        If Not slidesPrinted Then Return
        Try
            Dim target As String = ""
            Dim linkType As Integer
            Dim pres As Object = m_pptApp.ActivePresentation
            ' Used to flip PowerPoint's top-down coordinates into bottom-up page coordinates, and
            ' as the jump position for internal links.
            Dim slideHeight As Single = pres.PageSetup.SlideHeight

            ' Allocates indexes 0 to 1000, which is 1001 slots.
            ReDim m_links(1000)
            m_linkCount = 0
            For Each slide As Object In pres.Slides
                For Each link As Object In slide.Hyperlinks
                    If OfficeHyperlinkUtils.shouldProcessLink(link, target, linkType) Then
                        ' the link's action belongs to the shape or the text that is clicked
                        Dim clicked As Object = link.Parent.Parent
                        Dim left, top, width, height As Single
                        Dim text As String
                        ' Text hyperlinks give their box through the Bound properties. Shapes use
                        ' Left, Top, Width and Height, and their name stands in for the link text.
                        If TypeName(clicked) = "TextRange" Then
                            left = clicked.BoundLeft
                            top = clicked.BoundTop
                            width = clicked.BoundWidth
                            height = clicked.BoundHeight
                            text = clicked.Text
                        Else
                            left = clicked.Left
                            top = clicked.Top
                            width = clicked.Width
                            height = clicked.Height
                            text = clicked.Name
                        End If
                        If OfficeHyperlinkUtils.validateURL(target, text, linkType) Then
                            If linkType = OfficeHyperlinkUtils.INTERNAL_LINK Then
                                ' Takes the index field of "id,index,title". Example:
                                ' "256,3,Intro" jumps to slide 3.
                                m_links(m_linkCount).DocTargetPg = CInt(Split(target, ",")(1))
                                m_links(m_linkCount).DocTargetPos = slideHeight
                            End If
                            m_links(m_linkCount).Valid = True
                            m_links(m_linkCount).linkType = linkType
                            m_links(m_linkCount).target = target
                            m_links(m_linkCount).linkpg = slide.SlideIndex
                            m_links(m_linkCount).x1 = left
                            ' Example: with slideHeight 540, top 100 and height 50, y1 is 390 and
                            ' y2 is 440, so the rectangle keeps its height but is measured from
                            ' the bottom edge.
                            m_links(m_linkCount).y1 = slideHeight - top - height
                            m_links(m_linkCount).x2 = left + width
                            m_links(m_linkCount).y2 = slideHeight - top
                            m_linkCount = m_linkCount + 1
                            ' After the 1001st link, m_linkCount is 1001, which exceeds UBound
                            ' 1000. The array then grows to indexes 0 to 2001, so the next write
                            ' always has a slot.
                            If m_linkCount > UBound(m_links) Then
                                ReDim Preserve m_links(m_linkCount + 1000)
                            End If
                        End If
                    End If
                Next
            Next

            ' Nothing is written to the PostScript file when no link passed validation.
            If m_linkCount > 0 Then
                OfficeHyperlinkUtils.createHyperlinkPDFMarks(m_links, m_linkCount, psFile)
            End If
        Catch ex As Exception
            CommunicationUtils.writeLogEntry("!csHyperlinksError" + ex.Message)
            Console.WriteLine(ex.StackTrace)
            ' On any error, the failure and stack trace are logged and the count is reset. The
            ' print output is left as it is and convert carries on to report it.
            m_linkCount = 0
        End Try
    End Sub
End Class
