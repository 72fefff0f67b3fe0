''' <summary>
''' Prints one project file to PostScript through an automated MS Project instance and records the
''' outcome in the helper's results. The constructor reads the one-page-wide setting and deletes any
''' file at the printer port path. convert then checks the system printer and the engine setting
''' before printing, and finish logs and unloads the conversion; Main calls them in that order.
''' Printing drives the application object late-bound: open the input file, print, read document
''' info, close, then exit. The job counts as successful only if a file exists at the port path
''' afterwards.
''' </summary>
Public Class MSProjectConverterCls
    Protected m_helper As ConversionHelper
    Protected m_printOnePageWide As Boolean

    Public Sub New(ByRef helper As ConversionHelper)
        m_helper = helper
        loadPrivateSettings()
        CommunicationUtils.updateStatus("!csNativeConverterLoaded,MSProject")
        ' Clearing the port file first keeps the existence check after printing from being
        ' satisfied by a file left over from an earlier run.
        FileUtils.deleteFile(m_helper.m_printerPortPath)
    End Sub

    Public Sub finish()
        CommunicationUtils.writeLogEntry("!csFinishedNativeStep,MSProject")
        m_helper.unloadConversion()
    End Sub

    Public Sub convert()
        ' On failure, convert returns without setting any result itself.
        If (Not PrinterUtils.setSystemPrinterToRefine(m_helper)) Then
            Exit Sub
        End If

        ' Upper-casing makes the comparison ignore case, so "msProject" also passes.
        Dim engine As String = m_helper.m_binder.getLocal("engine").ToUpper()

        If (engine <> "MSPROJECT") Then
            m_helper.m_results.setFailure("!csNativeEngineConfigError")
            Exit Sub
        End If

        CommunicationUtils.updateStatus("!csNativeConvertWith,MSProject")
        m_helper.initProcessManager("WINPROJ.EXE")
        Call printMSProjectToPostscript()
    End Sub

    Private Function printMSProjectToPostscript() As Boolean
        Dim oApp As Object = Nothing
        Dim appOpened As Boolean = False
        Dim documentOpen As Boolean = False

        Try
            Call OfficeHyperlinkUtils.init(m_helper)
            ' The True and False snapshots bracket CreateObject, so the newly started process can
            ' be told apart from instances that were already running.
            m_helper.loadPIDList(True)
            oApp = CreateObject("MSProject.application")
            appOpened = True
            m_helper.loadPIDList(False)
            m_helper.sendPIDsToConsole()

            oApp.DisplayAlerts = False
            oApp.Visible = True
            appOpened = True

            CommunicationUtils.writeLogEntry("!csOpenNativeFile,MSProject")
            oApp.FileOpen(m_helper.m_inFile, 0)
            documentOpen = True

            ' Captured here for the existence check made after the document and application are
            ' closed.
            Dim refinePort As String = m_helper.m_printerPortPath
            ' The helper's printer is chosen explicitly only when Version contains "9."; with any
            ' other version, no printer is selected here.
            If (InStr(oApp.Version, "9.") <> 0) Then
                oApp.FilePrintSetup(m_helper.m_printerName)
            End If

            CommunicationUtils.writeLogEntry("!csNativeWritingToPrinter")
            oApp.FilePrint(FromPage:=1, onePageWide:=m_printOnePageWide)
            CommunicationUtils.writeLogEntry("!csNativeDoneWithPrinter")

            ' Document info is read from ActiveProject before FileClose, while the project is
            ' still open.
            Call OfficeHyperlinkUtils.getOfficeNativeDocInfo(oApp.ActiveProject, False)

            ' Each flag is cleared before its call, so that if FileClose or FileExit throws, the
            ' Catch block does not repeat the same call.
            If (documentOpen) Then
                documentOpen = False
                oApp.FileClose(0)
            End If

            If (appOpened) Then
                appOpened = False
                oApp.FileExit(0)
                oApp = Nothing
                appOpened = False
            End If

            If (FileUtils.checkPath(refinePort) = FileUtils.PATH_NOT_EXIST) Then
                m_helper.m_results.setFailure("!csNativeNoOutputError,MSProject")
            Else
                m_helper.m_results.setSuccessfulResults("application/postscript", refinePort)
            End If

        Catch ex As Exception
            ' Any error records a failure with its message and then tries to close the document
            ' and exit the application, as the flags allow.
            m_helper.m_results.setFailure("!csNativeGeneralError," + ex.Message)

            Console.WriteLine(ex.StackTrace)

            If Not IsNothing(oApp) Then
                If (documentOpen) Then
                    oApp.FileClose(0)
                End If

                If (appOpened) Then
                    oApp.FileExit(0)
                    oApp = Nothing
                End If

            End If
        End Try
    End Function

    Private Sub loadPrivateSettings()
        ' True is passed as the default for MSProjectPrintOnePageWide.
        m_printOnePageWide = m_helper.m_binder.getBoolSetting("MSProjectPrintOnePageWide", True)
    End Sub

End Class
