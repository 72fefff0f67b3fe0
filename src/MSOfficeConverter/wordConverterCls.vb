Option Explicit On

Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class WordConverterCls
    Protected m_helper As ConversionHelper
    Private m_printerName As String
    Private m_printerPortPath As String
    Private m_dbgWrdIsVisible As Boolean
    Private m_processWordHyperlinks As Boolean
    Private m_doTOCLinks As Boolean
    Private m_doBookmarkLinks As Boolean
    Private m_doMailtoLinks As Boolean
    Private m_doUrlHyperLinks As Boolean
    Private m_doHeadingLinks As Boolean
    Private m_doFootEndNoteLinks As Boolean
    Private m_doUncLinks As Boolean
    Private m_doPDFnotes As Boolean
    Private m_useUnicodePDFBookmarks As Boolean
    Private m_printWordDocWithMarkup As Boolean
    Private m_wordPrintFromPreview As Boolean
    Private m_secondsToWaitBeforePrint As Integer
    Private m_wordAttemptClearDialog As Boolean
    Private Const RPC_E_CALL_REJECTED As Integer = -2147418111
    Private Const MiniDumpWithThreadInfo As Integer = &H1000

    <DllImport("Dbghelp.dll", SetLastError:=True)>
    Private Shared Function MiniDumpWriteDump(processHandle As IntPtr,
            processId As Integer,
            fileHandle As IntPtr,
            dumpType As Integer,
            exceptionParam As IntPtr,
            userStreamParam As IntPtr,
            callbackParam As IntPtr) As Boolean
    End Function
    '*************************************************************************************
    ' Purpose: This constructor simply stores a reference to the helper object in a class
    '   private member variable (so you can use it inside methods of this class) and 
    '   loads the class variables from the helper object (ie the DataBinder object).
    '   This prevents is from reading the registry every time a term is needed. The
    '   registry values will never change for the lifetime of the application. They
    '   are stored in registry by DoSetup
    '*************************************************************************************
    Public Sub New(ByRef helper As ConversionHelper)
        m_helper = helper
        'Printer settings are the same for all apps so load them up here
        m_printerName = m_helper.m_binder.getLocal("PostscriptPrinterName")
        m_printerPortPath = m_helper.m_binder.getLocal("PrinterPortPath")
        loadPrivateWordSettings()
        OfficeHyperlinkUtils.init(m_helper)
    End Sub
    '*************************************************************************************
    ' Purpose: Loads the Word specific settings into the class member variables.
    '*************************************************************************************
    Private Sub loadPrivateWordSettings()

        'load setting specific to this format dont read the registry more than once
        'Do we want to see the word window during debugging
        m_dbgWrdIsVisible = m_helper.m_binder.getBoolSetting("DebugWordVisible", True)

        'Print Word document with markup
        m_printWordDocWithMarkup = m_helper.m_binder.getBoolSetting("PrintWordDocWithMarkup", False)

        m_doHeadingLinks = m_helper.m_binder.getBoolSetting("ProcessWordHeadings", False)
        m_doFootEndNoteLinks = m_helper.m_binder.getBoolSetting("ProcessWordFootEndNote", False)
        m_doPDFnotes = m_helper.m_binder.getBoolSetting("ProcessWordComments", False)

        ' These settings are stored in shared fields of OfficeHyperlinkUtils, not in this
        ' instance, so they apply to all of that module's users in the process.
        OfficeHyperlinkUtils.g_doUrlHyperLinks = m_helper.m_binder.getBoolSetting("ProcessWordUrlHyperlinks", False)
        OfficeHyperlinkUtils.g_doEmailLinks = m_helper.m_binder.getBoolSetting("ProcessWordEmailLinks", False)
        m_doTOCLinks = m_helper.m_binder.getBoolSetting("ProcessWordToc", False)
        OfficeHyperlinkUtils.g_doBookmarkLinks = m_helper.m_binder.getBoolSetting("ProcessWordBookMarks", False)
        OfficeHyperlinkUtils.g_doUncLinks = m_helper.m_binder.getBoolSetting("ProcessWordUncLinks", False)
        m_useUnicodePDFBookmarks = m_helper.m_binder.getBoolSetting("UseUnicodePDFBookmarks", False)

        'Process Word Hyperlinks
        If m_doHeadingLinks = False And m_doFootEndNoteLinks = False And m_doPDFnotes = False And OfficeHyperlinkUtils.g_doUrlHyperLinks = False And OfficeHyperlinkUtils.g_doEmailLinks = False And m_doTOCLinks = False And OfficeHyperlinkUtils.g_doBookmarkLinks = False And OfficeHyperlinkUtils.g_doUncLinks = False Then
            m_processWordHyperlinks = False
            m_useUnicodePDFBookmarks = False
        Else
            ' This defaults to on once any individual link option is enabled.
            m_processWordHyperlinks = m_helper.m_binder.getBoolSetting("ProcessWordHyperlinks", True)
        End If

        'Should we use PrintOut with Preview: added for bug in Word 2007 See SPR 13997 for more information
        m_wordPrintFromPreview = m_helper.m_binder.getBoolSetting("WordPrintFromPreview", False)

        'How long to sleep the main thread before print
        m_secondsToWaitBeforePrint = m_helper.m_binder.getIntSetting("WaitTimeBeforeWordPrint", 0)

        'Attempt to clear the Word print to file dialog in separate thread
        m_wordAttemptClearDialog = m_helper.m_binder.getBoolSetting("WordAttemptClearDialog", False)
    End Sub
    '*************************************************************************************
    ' Purpose: Converts the input Word document to the requested output type.
    '*************************************************************************************
    Public Sub convertWord(ByRef outputType As Integer)
        Dim wordObj As Object = Nothing
        Dim worddoc As Object = Nothing
        Dim wordobjCreated As Boolean = False
        Dim modernizationTemp As String = Nothing

        Try

            '***************************************************************************
            'Create our ms word object and register it so we can kill on timeout.
            '***************************************************************************
            m_helper.loadPIDList(True)                       ' overwrite the pidfile
            wordObj = CreateObject("word.application")
            wordobjCreated = True

            m_helper.loadPIDList(False)                      ' append to the pidfile
            m_helper.sendPIDsToConsole()

            'Modify some defaults
            wordObj.Visible = m_dbgWrdIsVisible

            Dim appver As Decimal = Nothing
            Dim bIsSupported As Boolean = OfficeHyperlinkUtils.reportOfficeAppVersion(wordObj.Version, appver)

            If m_wordAttemptClearDialog Then
                ProcessManager.startclearDialogThread()
            End If

            Console.WriteLine("opening file: " & m_helper.m_inFile)

            worddoc = openWordDocumentWithRetry(wordObj)
            ' This is always 1 in this method, so the document is always closed.
            Dim bCloseDoc As Integer = 1  '' start out wanting to close the word doc

            ' Force child to terminate if parent timed out
            m_helper.doDebugTimeoutPopup()

            Dim outFileType As String = Nothing
            Dim outFileName As String = Nothing
            Dim WordSaveAsMhtml As Boolean
            If outputType = MsOutputKind.msHtml Then
                WordSaveAsMhtml = m_helper.m_binder.getBoolSetting("WordSaveAsMhtml", False)
                outFileType = "text/htm"
                ' A single-file web archive is reported as message/rfc822 instead of text/htm.
                If WordSaveAsMhtml Then
                    outFileType = "message/rfc822"
                End If
                outFileName = convertWordToHtml(wordObj, worddoc, WordSaveAsMhtml)
            ElseIf outputType = MsOutputKind.msPdf Then
                modernizationTemp = modernizeWordDocumentForPdf(worddoc)
                If Not String.IsNullOrEmpty(modernizationTemp) Then
                    Console.WriteLine("Using OOXML staging file for MIP-compatible PDF export: " & modernizationTemp)
                End If

                ' PDF export needs a reported application version of 12 or later. Otherwise the
                ' failure is recorded, and outFileName stays Nothing, so no success result is set
                ' below.
                If bIsSupported AndAlso appver >= 12 Then
                    outFileType = "application/pdf"
                    outFileName = convertWordToPdf(wordObj, worddoc)
                Else
                    m_helper.m_results.setFailure("!csMsHtmlOutputNotSupported")
                End If
            Else
                outFileType = "application/postscript"
                outFileName = m_printerPortPath
                printWordToPS(wordObj, worddoc)
            End If

            ' Close word file if not async print
            If bCloseDoc Then
                ' Changes are discarded. The document was opened read-only, and any link updates
                ' or staging saves must not be written back.
                worddoc.Close(SaveChanges:=False)
                worddoc = Nothing
            End If

            If wordobjCreated Then
                wordObj.Quit()
                wordObj = Nothing
                wordobjCreated = False
            End If

            ' An output name of Nothing means a failure was already recorded, and that failure is
            ' left as it stands.
            If outFileName IsNot Nothing Then
                ' The output is checked only after Word has quit. A result of zero from checkPath
                ' is treated as no output file.
                If FileUtils.checkPath(outFileName) = FileUtils.PATH_NOT_EXIST Then
                    'HELPERSTRING: No PDF file was generated because the application crashed.
                    m_helper.m_results.setFailure("!csNativeNoOutputError,MSWord")
                    Return
                End If
                m_helper.m_results.setSuccessfulResults(outFileType, outFileName)
            End If
        Catch ex As COMException
            ' The dump is attempted before terminateChildProcessAfterFatalError is called. Keep
            ' this order so the dump step runs before fatal-error handling. The COM references are
            ' only dropped here; they are not closed or quit.
            captureWordMinidumpOnRpcCallRejected(ex)
            worddoc = Nothing
            wordObj = Nothing
            Me.m_helper.terminateChildProcessAfterFatalError(ex)
        Catch ex As Exception
            worddoc = Nothing
            wordObj = Nothing
            Me.m_helper.terminateChildProcessAfterFatalError(ex)
        End Try
    End Sub
    Private Sub printWordToPS(ByRef wordObj As Object, ByRef fileObj As Object)
        CommunicationUtils.writeLogEntry("!csNativeWritingToPrinter")
        Dim printWithMarkupScheme As Object = 0
        Dim officeVersion As String
        Dim intPageSize As Integer
        If m_printWordDocWithMarkup Then
            officeVersion = wordObj.Version
            ' The major version is the text before the first dot. For example, "16.0" gives 16,
            ' which is 10 or more, so markup printing is used.
            If CInt(Mid(officeVersion, 1, (InStr(officeVersion, ".") - 1))) >= 10 Then
                printWithMarkupScheme = 7
            End If
        End If
        'This was added for a bug in print preview in Word 2007 (defect 83574). If you do a PrintOut before running the PrintPreview
        'we get the dialog on every other print out, if you run the PrintPreview first you do not get this print out.
        If m_wordPrintFromPreview Then
            fileObj.PrintPreview()
        End If

        'go to first page
        Dim myRange As Microsoft.Office.Interop.Word.Range = wordObj.Selection.Goto(1, 1, 1)

        ' Set page size in printer based on the paper size of first page in document
        intPageSize = wordObj.Selection.PageSetup.paperSize

        Console.WriteLine("Changing printer paper size to doc page size: " & intPageSize)
        PrinterUtils.setPrinterPaperSize(intPageSize)

        Dim i As Integer
        ' The wait is in whole seconds. Zero or a negative setting means no wait.
        For i = 1 To m_secondsToWaitBeforePrint
            Thread.Sleep(1000)
        Next i

        ' The active printer is named as "<printer> on <port>".
        wordObj.ActivePrinter = m_printerName & " on " & m_printerPortPath

        '   PLTS_77021: As of 06/03/2020, part of MseWord this case hangs if first page is an addin: Hide AddIn using reg entry msoAddInDirectory
        'write to ps using in synchronous print
        Console.WriteLine("about to do synchronous print")
        ' Background:=False makes the print synchronous. The PostScript file at m_printerPortPath
        ' is therefore complete before it is handed to wordLinksToPDF below.
        fileObj.PrintOut(OutputFileName:=m_printerPortPath, Background:=False, Item:=printWithMarkupScheme, PageType:=0, PrintToFile:=True, Copies:=1)

        ' Capture document properties
        If m_processWordHyperlinks Then
            If m_printWordDocWithMarkup Then  'For Bugzilla 72892
                If printWithMarkupScheme <> 7 Then
                    Console.WriteLine("Current Word version does not support pdf export with markup.")
                End If
            End If

            If m_wordPrintFromPreview Then
                ' This leaves the print preview that was entered before printing, before document
                ' info and links are read.
                fileObj.ActiveWindow.View.Type = Microsoft.Office.Interop.Word.WdViewType.wdNormalView
            End If

            If Me.m_helper.m_binder.getBoolSetting("PutOfficeDocInfoInPDFHeader", True) Then
                OfficeHyperlinkUtils.getOfficeNativeDocInfo(fileObj, False)
            End If

            ' Link processing is skipped whenever the markup print scheme was chosen.
            If m_processWordHyperlinks And printWithMarkupScheme <> 7 Then
                Dim w_links As New WordLinks(m_helper)

                ' Copy document app and document objects
                w_links.m_wrdobj = wordObj
                w_links.m_wrdVisible = m_dbgWrdIsVisible ' So we can look at the native windows environment
                w_links.m_doHeadingLinks = m_doHeadingLinks
                w_links.m_doTOCLinks = m_doTOCLinks
                w_links.m_doFootEndNoteLinks = m_doFootEndNoteLinks
                w_links.m_doPDFnotes = m_doPDFnotes
                w_links.m_useUnicodePDFBookmarks = m_useUnicodePDFBookmarks

                ' Link failures are only logged. The PostScript output is still reported as the
                ' result.
                Try
                    w_links.wordLinksToPDF(m_printerPortPath)
                Catch ex As Exception
                    Console.WriteLine(ex.ToString)
                End Try
            End If

        End If

    End Sub
    Private Function convertWordToHtml(ByRef objApp As Object, ByRef objDoc As Object, ByVal saveAsMhtml As Boolean) As String
        Dim WordUpdateInLineShapeLinks As Boolean = m_helper.m_binder.getBoolSetting("WordUpdateInLineShapeLinks", True)

        'PR 14524 turned off inline file links for office
        If WordUpdateInLineShapeLinks Then
            updateInlineWordDocLinksToOtherFiles(objDoc)
        End If
        Dim webSaveName As String
        Dim WordSaveAs As Object = Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatFilteredHTML
        Dim webFileExt As String = "htm"
        Dim webOutputDir As String
        If saveAsMhtml Then
            webFileExt = "mht"
            WordSaveAs = Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatWebArchive
        End If
        webSaveName = OfficeHyperlinkUtils.computeWebSaveAsName(webFileExt)
        Console.WriteLine("Doing HTML save to " & webSaveName)

        webOutputDir = FileUtils.getDirectory(webSaveName)
        objApp.ChangeFileOpenDirectory(webOutputDir)

        objDoc.SaveAs(fileName:=webSaveName, FileFormat:=WordSaveAs, LockComments:=False, Password:="",
                      AddToRecentFiles:=False, WritePassword:="", ReadOnlyRecommended:=False,
                      EmbedTrueTypeFonts:=False, SaveNativePictureFormat:=False, SaveFormsData:=False,
                      SaveAsAOCELetter:=False)

        Return webSaveName
    End Function
    Private Sub updateInlineWordDocLinksToOtherFiles(ByRef fileObj As Object)
        ' This needs to be called right after the word doc opens and before
        'the selection process rewrites all the links to word things that we dont want link to work on
        Try
            Dim link As Microsoft.Office.Interop.Word.LinkFormat
            Dim i As Integer

            ' Word collections start at 1, and Count is read once, when the loop begins.
            For i = 1 To fileObj.InlineShapes.Count
                link = fileObj.InlineShapes.Item(i).linkFormat
                If Not link Is Nothing Then
                    With link
                        If Not .Type = Microsoft.Office.Interop.Word.WdLinkType.wdLinkTypePicture Then
                            ' The linked source is re-pointed to SourceName inside the document's
                            ' own folder before updating. Picture links are left unchanged.
                            .SourceFullName = fileObj.path + "\" + .SourceName
                            .Update()
                        End If
                    End With ' link
                End If
            Next
        Catch ex As Exception
            'This code is not needed prior to create a pdf file, and can cause errors
            Console.WriteLine("error updating links to other files: " & ex.StackTrace)
        End Try
    End Sub
    Private Function convertWordToPdf(ByVal objApp As Object, ByVal objDoc As Microsoft.Office.Interop.Word.Document) As String

        Dim pdfOutputFileName As String = OfficeHyperlinkUtils.computeWebSaveAsName("pdf")

        Dim bOptimizePDFforScreen As Boolean = m_helper.m_binder.getBoolSetting("WordExportPDFOptimizeForScreen", True) 'Appx B PLTS-14
        Dim exportOptimizeFor As Integer = Microsoft.Office.Interop.Word.WdExportOptimizeFor.wdExportOptimizeForOnScreen
        If bOptimizePDFforScreen = False Then
            exportOptimizeFor = Microsoft.Office.Interop.Word.WdExportOptimizeFor.wdExportOptimizeForPrint
        End If

        Dim bWordExportPdfWithMarkup As Boolean = m_helper.m_binder.getBoolSetting("WordExportPDFWithMarkup", False)
        Dim exportItem As Integer = Microsoft.Office.Interop.Word.WdExportItem.wdExportDocumentContent
        If bWordExportPdfWithMarkup Then
            exportItem = Microsoft.Office.Interop.Word.WdExportItem.wdExportDocumentWithMarkup
        End If

        '///  See field code info below to find the related PDF Export Options 
        '///  Bookmarks	ExportCreateBookmarks	
        '///  wdExportCreateHeadingBookmarks = 1,
        '///  wdExportCreateNoBookmarks = 0,
        '///  wdExportCreateWordBookmarks = 2   <== means all bookmarks


        Dim bWordExportPDFWithProps As Boolean = m_helper.m_binder.getBoolSetting("WordExportPDFWithProps", True)
        Dim wordExportBmk As String = m_helper.m_binder.getLocal("WordExportPDFBookmarks", "Bookmarks") '''Appx B. by default to allbookmarks=Bookmarks'''''  
        Dim exportBookMark As Integer = Microsoft.Office.Interop.Word.WdExportCreateBookmarks.wdExportCreateWordBookmarks
        ' Matching is case-insensitive. "ALLBOOKMARKS" selects heading bookmarks. Any other value,
        ' including the default "Bookmarks", selects Word bookmarks.
        Select Case wordExportBmk.ToUpper()
            Case "ALLBOOKMARKS" 'wdExportCreateHeadingBookmarks
                exportBookMark = Microsoft.Office.Interop.Word.WdExportCreateBookmarks.wdExportCreateHeadingBookmarks
            Case "NONE"  'wdExportCreateNoBookmarks
                exportBookMark = Microsoft.Office.Interop.Word.WdExportCreateBookmarks.wdExportCreateNoBookmarks
            Case Else  ' default: "Bookmarks", "BookmarksAndLinksAndToc" to wdExportCreateWordBookmarks
                exportBookMark = Microsoft.Office.Interop.Word.WdExportCreateBookmarks.wdExportCreateWordBookmarks
        End Select

        Dim bWordExportPDFBitmapMissingFonts As Boolean = m_helper.m_binder.getBoolSetting("WordExportPDFBitmapMissingFonts", True)
        Dim bCreatePdfA As Boolean = m_helper.m_binder.getBoolSetting("WordExportPdfA", False)

        ' The arguments are positional and must follow the ExportAsFixedFormat parameter order.
        ' Their meaning in order: open after export off, optimize target, whole-document range,
        ' From/To of 1, item, properties, IRM off, bookmarks, structure tags on, bitmap missing
        ' fonts, PDF/A. From/To has no effect because the whole document is exported.
        Dim exportAction As Action = Sub() objDoc.ExportAsFixedFormat(pdfOutputFileName,
                                        Microsoft.Office.Interop.Word.WdExportFormat.wdExportFormatPDF,
                                        False,
                                        exportOptimizeFor,
                                        Microsoft.Office.Interop.Word.WdExportRange.wdExportAllDocument,
                                        1, 1,
                                        exportItem,
                                        bWordExportPDFWithProps, False,
                                        exportBookMark,
                                        True,
                                        bWordExportPDFBitmapMissingFonts,
                                        bCreatePdfA
                    )

        'JIRA PLTS-126: When option: 1)"Bitmap missing fonts" is set, it is taking some time to render each page.
        'In case of lengthy complex doc (like 317 documents) or slower PC, it can goes to timeout and  under timeout returns partial render.
        'With this update, the word to bitmap conversion with missing font conversion can take few min, plus provides option to set wait time in MS.
        Dim waitForRenderMs As Integer = m_helper.m_binder.getIntSetting("WordExportPDFWaitForRenderInMS", 500)
        ' This pause happens once, before the export starts; the default is 500 ms. The export
        ' call itself is what the retry wrapper covers.
        Thread.Sleep(waitForRenderMs)

        executeWordComCallWithRetry("Document.ExportAsFixedFormat", exportAction)

        Return pdfOutputFileName
    End Function

    Private Function modernizeWordDocumentForPdf(ByRef objDoc As Object) As String
        Dim modernizationTemp As String = Nothing
        ' HasVBProject is read before saving, so a macro project is saved to a macro-enabled
        ' format that can hold it.
        Dim hasVbProject As Boolean = CBool(objDoc.HasVBProject)

        ' The .doc check runs first, so at most one staging save happens. After SaveAs, Word works
        ' on the staging copy, and the PDF is exported from that copy.
        If OfficeFormatStagingUtils.ShouldModernizeLegacyFormatForPdf(m_helper, m_helper.m_inFile, ".doc") Then
            modernizationTemp = OfficeFormatStagingUtils.CreateModernFormatStagingPath(m_helper,
                                                              If(hasVbProject, ".docm", ".docx"))
            objDoc.SaveAs(FileName:=modernizationTemp,
                                   FileFormat:=If(hasVbProject,
                                      Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatXMLDocumentMacroEnabled,
                                      Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatXMLDocument),
                                   AddToRecentFiles:=False)
        ElseIf OfficeFormatStagingUtils.ShouldModernizeLegacyFormatForPdf(m_helper, m_helper.m_inFile, ".dot") Then
            modernizationTemp = OfficeFormatStagingUtils.CreateModernFormatStagingPath(m_helper,
                                                              If(hasVbProject, ".dotm", ".dotx"))
            objDoc.SaveAs(FileName:=modernizationTemp,
                                   FileFormat:=If(hasVbProject,
                                      Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatXMLTemplateMacroEnabled,
                                      Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatXMLTemplate),
                                   AddToRecentFiles:=False)
        End If

        Return modernizationTemp
    End Function

    Private Function openWordDocumentWithRetry(ByVal objApp As Object) As Object
        ' The document is opened read-only, conversion prompts are turned off so no dialog blocks
        ' automation, and the file is kept out of the recent files list.
        Return executeWordComCallWithRetry(Of Object)("Documents.Open",
                                                       Function() objApp.Documents.Open(m_helper.m_inFile,
                                                                                        ConfirmConversions:=False,
                                                                                        [ReadOnly]:=True,
                                                                                        AddToRecentFiles:=False))
    End Function

    Private Function executeWordComCallWithRetry(Of T)(ByVal operationName As String, ByVal action As Func(Of T)) As T
        Dim retryEnabled As Boolean = m_helper.m_binder.getBoolSetting("WordRetryRejectedComCalls", False)
        Dim retryCount As Integer = m_helper.m_binder.getIntSetting("WordRetryRejectedComCallCount", 2)
        Dim retryDelayMs As Integer = m_helper.m_binder.getIntSetting("WordRetryRejectedComCallDelayMS", 1000)

        ' When retry is switched off or the count is negative, the count becomes zero, so the call
        ' is made exactly once with no retry.
        If Not retryEnabled OrElse retryCount < 0 Then
            retryCount = 0
        End If
        If retryDelayMs < 0 Then
            retryDelayMs = 0
        End If

        ' This runs retryCount + 1 attempts. For example, a count of 2 gives attempts 0, 1 and 2,
        ' which is three calls in all. Only RPC_E_CALL_REJECTED is retried. Any other COM error,
        ' or a rejection on the last attempt, is logged and rethrown unchanged.
        For attempt As Integer = 0 To retryCount
            Try
                Return action()
            Catch ex As COMException
                If ex.ErrorCode <> RPC_E_CALL_REJECTED OrElse attempt = retryCount Then
                    Console.WriteLine("Word COM call failed. Operation=" & operationName &
                                      "; Attempt=" & (attempt + 1).ToString() & " of " & (retryCount + 1).ToString() &
                                      "; HRESULT=0x" & ex.ErrorCode.ToString("X8") &
                                      "; Message=" & ex.Message)
                    Throw
                End If

                Console.WriteLine("Word COM call rejected; retrying " & operationName &
                                  " (attempt " & (attempt + 2).ToString() & " of " & (retryCount + 1).ToString() &
                                  ") after " & retryDelayMs.ToString() & " ms.")
                If retryDelayMs > 0 Then
                    Thread.Sleep(retryDelayMs)
                End If
            End Try
        Next

        ' Every pass of the loop either returns or throws, because the last attempt always does
        ' one or the other. This line only gives the function an ending after the loop.
        Throw New InvalidOperationException("Word COM retry loop completed without a result.")
    End Function

    Private Sub executeWordComCallWithRetry(ByVal operationName As String, ByVal action As Action)
        ' This wraps the Action in a Func(Of Boolean) so that calls with and without a result
        ' share one retry and logging path.
        executeWordComCallWithRetry(Of Boolean)(operationName, Function()
                                                                   action()
                                                                   Return True
                                                               End Function)
    End Sub

    Private Sub captureWordMinidumpOnRpcCallRejected(ByVal ex As COMException)
        ' A dump is taken only for a rejected call, and only when
        ' WordCaptureMinidumpOnRpcCallRejected is on. Every other COM error returns at once.
        If ex.ErrorCode <> RPC_E_CALL_REJECTED OrElse
           Not m_helper.m_binder.getBoolSetting("WordCaptureMinidumpOnRpcCallRejected", False) Then
            Return
        End If

        ' All failures while dumping, including a child PID that will not parse, are caught and
        ' logged. Dump capture never replaces the original error.
        Try
            Dim wordPid As Integer = Integer.Parse(m_helper.getChildPid())
            Dim defaultDumpDir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "MSOfficeConverterDumps")
            Dim dumpDir As String = m_helper.m_binder.getLocal("WordMinidumpDirectory", defaultDumpDir)
            System.IO.Directory.CreateDirectory(dumpDir)
            Dim dumpPath As String = System.IO.Path.Combine(dumpDir,
                                                            "WINWORD_RPC_E_CALL_REJECTED_" & wordPid.ToString() & "_" &
                                                            DateTime.Now.ToString("yyyyMMdd_HHmmssfff") & ".dmp")

            Using processHandle = Process.GetProcessById(wordPid)
                ' CreateNew fails if the file already exists. The millisecond timestamp and PID in
                ' the name keep repeated dumps from colliding.
                Using dumpStream = New FileStream(dumpPath, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                    If Not MiniDumpWriteDump(processHandle.Handle,
                                             wordPid,
                                             dumpStream.SafeFileHandle.DangerousGetHandle(),
                                             MiniDumpWithThreadInfo,
                                             IntPtr.Zero,
                                             IntPtr.Zero,
                                             IntPtr.Zero) Then
                        ' SetLastError:=True on the declaration is what makes GetLastWin32Error
                        ' report the error from MiniDumpWriteDump.
                        Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
                    End If
                End Using
            End Using

            Console.WriteLine("Captured Word minidump: " & dumpPath)
        Catch ex2 As Exception
            Console.WriteLine("Unable to capture Word minidump: " & ex2.Message)
        End Try
    End Sub


End Class


''' <summary>
''' This collects the link rectangles of the active Word document and writes them as link marks into
''' the PostScript file: its hyperlinks (those the g_do*Links settings and m_doTOCLinks allow), and
''' as the flags ask the foot/endnote references, which jump to their notes, and the comments, which
''' become notes. Headings become bookmarks (outline entries) after them.
''' </summary>
Public Class WordLinks
    Public m_wrdobj As Object
    Public m_wrdVisible As Boolean
    Public m_doHeadingLinks As Boolean
    Public m_doTOCLinks As Boolean
    Public m_doFootEndNoteLinks As Boolean
    Public m_doPDFnotes As Boolean
    Public m_useUnicodePDFBookmarks As Boolean

    ' Word's Information types: page of the range's end, and the start's position on its page
    Private Const wdActiveEndPageNumber As Integer = 3
    Private Const wdHorizontalPositionRelativeToPage As Integer = 5
    Private Const wdVerticalPositionRelativeToPage As Integer = 6
    Private Const wdPrintView As Integer = 3
    Private Const wdOutlineLevelBodyText As Integer = 10

    Protected m_helper As ConversionHelper
    Private m_links() As OfficeHyperlinkUtils.CoordinatesType
    Private m_linkCount As Integer
    Private m_doc As Object

    Public Sub New(ByRef helper As ConversionHelper)
        m_helper = helper
    End Sub

    Public Sub wordLinksToPDF(ByVal psFile As String)
        Dim target As String = ""
        Dim linkType As Integer

        m_doc = m_wrdobj.ActiveDocument
        ' Word reports page positions only in the print layout
        m_doc.ActiveWindow.View.Type = wdPrintView
        If Not m_wrdVisible Then
            m_wrdobj.ScreenUpdating = False
        End If
        ReDim m_links(1000)
        m_linkCount = 0

        For Each link As Object In m_doc.Hyperlinks
            If OfficeHyperlinkUtils.shouldProcessLink(link, target, linkType) Then
                ' shouldProcessLink keeps every TOC link; here they follow ProcessWordToc
                If linkType = OfficeHyperlinkUtils.TOC_LINK And Not m_doTOCLinks Then
                    Console.WriteLine("skipping TOC Link")
                ElseIf OfficeHyperlinkUtils.validateURL(target, link.Range.Text, linkType) Then
                    If linkType = OfficeHyperlinkUtils.INTERNAL_LINK Or linkType = OfficeHyperlinkUtils.TOC_LINK Then
                        ' internal and TOC links jump to a bookmark of the document
                        If m_doc.Bookmarks.Exists(target) Then
                            addLink(link.Range, target, linkType, m_doc.Bookmarks.Item(target).Range, "")
                        Else
                            Console.WriteLine("skipping link to missing bookmark " & target)
                        End If
                    Else
                        addLink(link.Range, target, linkType, Nothing, "")
                    End If
                End If
            End If
        Next

        If m_doFootEndNoteLinks Then
            For Each note As Object In m_doc.Footnotes
                addLink(note.Reference, "", OfficeHyperlinkUtils.INTERNAL_LINK, note.Range, "")
            Next
            For Each note As Object In m_doc.Endnotes
                addLink(note.Reference, "", OfficeHyperlinkUtils.INTERNAL_LINK, note.Range, "")
            Next
        End If

        If m_linkCount > 0 Then
            OfficeHyperlinkUtils.createHyperlinkPDFMarks(m_links, m_linkCount, psFile)
        End If

        ' A note's title is the shared m_pdfauthor, so each comment is written with its own author.
        If m_doPDFnotes Then
            For Each cmt As Object In m_doc.Comments
                Dim contents As String = cmt.Range.Text
                Dim author As String = cmt.Author
                OfficeHyperlinkUtils.removeCharacters(contents, True)
                OfficeHyperlinkUtils.removeCharacters(author, False)
                OfficeHyperlinkUtils.m_pdfauthor = author
                m_linkCount = 0
                addLink(cmt.Scope, "comment", OfficeHyperlinkUtils.NOTSET_LINK, Nothing, contents)
                OfficeHyperlinkUtils.createHyperlinkPDFMarks(m_links, m_linkCount, psFile)
            Next
        End If

        If m_doHeadingLinks Then
            writeHeadingBookmarks(psFile)
        End If
    End Sub

    ''' <summary>
    ''' Positions come in points from the page's top left corner; PostScript counts from the bottom,
    ''' so y is the page height less the position. A range that runs over more than one line covers
    ''' the text width of those lines.
    ''' </summary>
    Private Sub addLink(ByVal rng As Object, ByVal target As String, ByVal linkType As Integer, ByVal targetRng As Object, ByVal contents As String)
        Dim pageHeight As Single = m_doc.PageSetup.PageHeight
        Dim lineHeight As Single = rng.ParagraphFormat.LineSpacing
        Dim endRng As Object = m_doc.Range(rng.End, rng.End)
        Dim x1 As Single = rng.Information(wdHorizontalPositionRelativeToPage)
        Dim top As Single = rng.Information(wdVerticalPositionRelativeToPage)
        Dim x2 As Single = endRng.Information(wdHorizontalPositionRelativeToPage)
        Dim bottom As Single = endRng.Information(wdVerticalPositionRelativeToPage) + lineHeight
        If bottom - top > lineHeight Then
            x1 = m_doc.PageSetup.LeftMargin
            x2 = m_doc.PageSetup.PageWidth - m_doc.PageSetup.RightMargin
        End If

        m_links(m_linkCount).Valid = True
        m_links(m_linkCount).x1 = x1
        m_links(m_linkCount).y1 = pageHeight - bottom
        m_links(m_linkCount).x2 = x2
        m_links(m_linkCount).y2 = pageHeight - top
        m_links(m_linkCount).linkpg = rng.Information(wdActiveEndPageNumber)
        m_links(m_linkCount).target = target
        m_links(m_linkCount).linkType = linkType
        m_links(m_linkCount).contents = contents
        If targetRng IsNot Nothing Then
            m_links(m_linkCount).DocTargetPg = targetRng.Information(wdActiveEndPageNumber)
            m_links(m_linkCount).DocTargetPos = pageHeight - targetRng.Information(wdVerticalPositionRelativeToPage)
        End If
        m_linkCount = m_linkCount + 1
        If m_linkCount > UBound(m_links) Then
            ReDim Preserve m_links(m_linkCount + 1000)
        End If
    End Sub

    ''' <summary>
    ''' Each heading paragraph becomes an outline entry that opens its page at the heading. An entry's
    ''' /Count is the number of headings directly under it, found with a stack of the open levels.
    ''' </summary>
    Private Sub writeHeadingBookmarks(ByVal psFile As String)
        Dim titles As New List(Of String)
        Dim pages As New List(Of Integer)
        Dim positions As New List(Of Integer)
        Dim counts As New List(Of Integer)
        Dim openLevels As New Stack(Of Integer())
        Dim pageHeight As Single = m_doc.PageSetup.PageHeight

        For Each para As Object In m_doc.Paragraphs
            Dim level As Integer = para.OutlineLevel
            If level < wdOutlineLevelBodyText Then
                Dim title As String = Replace(para.Range.Text, vbCr, "").Trim()
                If m_useUnicodePDFBookmarks Then
                    title = OfficeHyperlinkUtils.convertTitleToUnicode(title)
                Else
                    OfficeHyperlinkUtils.removeCharacters(title, False)
                    title = "(" & title & ")"
                End If
                While openLevels.Count > 0 AndAlso openLevels.Peek()(1) >= level
                    openLevels.Pop()
                End While
                If openLevels.Count > 0 Then
                    counts(openLevels.Peek()(0)) += 1
                End If
                openLevels.Push(New Integer() {titles.Count, level})
                titles.Add(title)
                pages.Add(para.Range.Information(wdActiveEndPageNumber))
                positions.Add(pageHeight - para.Range.Information(wdVerticalPositionRelativeToPage))
                counts.Add(0)
            End If
        Next

        If titles.Count = 0 Then Return
        Using sw As New StreamWriter(New FileStream(psFile, FileMode.Append, FileAccess.Write, FileShare.None))
            sw.WriteLine()
            For i As Integer = 0 To titles.Count - 1
                Dim count As String = ""
                If counts(i) > 0 Then count = " /Count " & counts(i)
                sw.WriteLine("[ /Title " & titles(i) & count & " /Page " & pages(i) & " /View [ /FitH " & positions(i) & " ] /OUT pdfmark")
            Next
        End Using
    End Sub
End Class
