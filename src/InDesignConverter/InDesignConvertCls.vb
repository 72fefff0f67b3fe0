' Converts the input file to PDF by driving InDesign through COM, then records success or failure
' in the helper's results. init stores the helper and reads the settings, convert checks the
' engine setting and runs convertInDesignToPDF, and finish logs and unloads the conversion, so
' init has to come first. The export opens the file with dialogs suppressed and can update its
' links. It then exports with a named preset or without one, quits InDesign without saving and
' checks that the PDF exists. After an exception, or a link failure with failing enabled, the
' InDesign process is also killed by the PID held by the helper's process manager.
Imports InDesign
Imports System.IO
Imports System.Diagnostics
Public Class InDesignConvertCls
    ''' <summary>
    ''' Set only by init; the other members read it without a check, except outputPDFPresets, which
    ''' tests it for Nothing first.
    ''' </summary>
    Protected m_helper As ConversionHelper
    Private m_attemptLinkUpdate As Boolean
    Private m_failOnUpdateError As Boolean
    ''' <summary>
    ''' Empty by default; when no preset of this name is found, the export runs without a preset.
    ''' </summary>
    Private m_inDesignPDFExportName As String

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Must run before convert and finish: it sets m_helper, which loadPrivateSettings and every
    ''' later step read.
    ''' </summary>
    Public Sub init(ByRef helper As ConversionHelper)
        CommunicationUtils.updateStatus("!csNativeConverterLoaded,MSOffice")
        m_helper = helper
        loadPrivateSettings()
    End Sub
    Public Sub finish()
        CommunicationUtils.writeLogEntry("!csFinishedNativeStep,MSOffice")
        m_helper.unloadConversion()
    End Sub
    ''' <summary>
    ''' Both flags default to False, so updating links and failing on link errors are opt-in
    ''' settings read from the helper's binder.
    ''' </summary>
    Private Sub loadPrivateSettings()
        m_attemptLinkUpdate = m_helper.m_binder.getBoolSetting("ProcessInDesignLinkUpdate", False)
        m_failOnUpdateError = m_helper.m_binder.getBoolSetting("InDesignFailOnLinkUpdateError", False)
        m_inDesignPDFExportName = m_helper.m_binder.getLocal("InDesignPDFExportName", "")
    End Sub

    ''' <summary>
    ''' The engine comparison uses ToUpper, so "indesign" also selects InDesign; any other value
    ''' fails the step without starting InDesign.
    ''' </summary>
    Public Sub convert()
        Dim engine As String = m_helper.m_binder.getLocal("engine").ToUpper()
        If engine = "INDESIGN" Then
            m_helper.initProcessManager("InDesign.exe")
            convertInDesignToPDF()
        Else
            m_helper.m_results.setFailure("!csNativeEngineConfigError")
        End If
    End Sub


    Private Sub convertInDesignToPDF()
        Dim inDesignApp As InDesign.Application,
            indesignDoc As InDesign.Document
        Dim appOpen As Boolean = False,
                docOpen As Boolean = False
        Dim inPath As String, pdfPath As String

        Try
            ' Load the PRE PID list before we start InDesign
            m_helper.loadPIDList(True)

            ' The PID lists taken just before and after this call bracket the start of InDesign,
            ' so its process can be told apart from any that were already running.
            inDesignApp = CType(CreateObject("InDesign.Application"), InDesign.Application)
            appOpen = True

            ' Load the POST PID List now InDesign has run
            m_helper.loadPIDList(False)

            ' Send our PID information to the console
            m_helper.sendPIDsToConsole()

            appOpen = True

            ' Disable Asset Missing, Cross Reference changed, Unsaved graphics, auto-update
            ' Story, etc. Dialogs.
            inDesignApp.ScriptPreferences.UserInteractionLevel = InDesign.idUserInteractionLevels.idNeverInteract

            inPath = m_helper.m_inFile
            ' This one path is the export target, the file checked for existence afterwards and
            ' the file reported on success.
            pdfPath = FileUtils.changeFileExtension(m_helper.m_outFile, "pdf")

            ' Open the InDesign file
            CommunicationUtils.writeLogEntry("!csOpenNativeFile," & inPath)
            inDesignApp.Open(inPath, True)
            ' The opened document is taken as ActiveDocument, so the link and export steps below
            ' act on it.
            indesignDoc = inDesignApp.ActiveDocument
            docOpen = True

            ' If the client requests that we update links, go attempt that now.
            If m_attemptLinkUpdate Then
                CommunicationUtils.writeLogEntry("!csInDesignUpdateLinks")
                Dim links As InDesign.Links,
                    aLink As InDesign.Link,
                    errMsg As String
                links = indesignDoc.Links
                For Each aLink In links
                    ' A failed update is logged and skipped unless m_failOnUpdateError is set; in
                    ' that case the step fails, InDesign quits without saving, its process is
                    ' killed by PID and no PDF is exported.
                    If Not updateLink(aLink) Then
                        errMsg = "!csIndesignErrorUpdatingLink," & aLink.Name & "," & aLink.FilePath
                        If m_failOnUpdateError Then
                            m_helper.m_results.setFailure(errMsg)
                            indesignDoc = Nothing
                            inDesignApp.Quit(InDesign.idSaveOptions.idNo)
                            inDesignApp = Nothing
                            ProcessManager.terminateProcByPID(CStr(m_helper.m_procMgr.getRunningPID()))
                            Return
                        Else
                            CommunicationUtils.writeLogEntry(errMsg)
                        End If
                    End If
                Next
            End If

            Dim pdfPreset As InDesign.PDFExportPreset
            ' Gives Nothing when no preset matches the configured name, which selects the export
            ' without a preset below.
            pdfPreset = getPDFPresetByName(inDesignApp)

            If Not pdfPreset Is Nothing Then
                CommunicationUtils.writeLogEntry("!csInDesignExportPDFWithPreset," & m_inDesignPDFExportName)
                indesignDoc.Export(InDesign.idExportFormat.idPDFType, pdfPath, False, pdfPreset)
            Else
                If Len(m_inDesignPDFExportName) = 0 Then
                    CommunicationUtils.writeLogEntry("!csInDesignExportPDFNoPreset")
                Else
                    CommunicationUtils.writeLogEntry("!csInDesignExportPDFUndefinedPreset," & m_inDesignPDFExportName)
                End If

                ' Missing.Value leaves the preset argument of the COM call omitted.
                indesignDoc.Export(InDesign.idExportFormat.idPDFType, pdfPath, False, System.Reflection.Missing.Value)
            End If

            ' Drops the document reference, then quits InDesign with idNo so the opened file is
            ' not saved.
            If docOpen Then
                docOpen = False
                indesignDoc = Nothing

            End If
            If appOpen Then
                appOpen = False
                inDesignApp.Quit(InDesign.idSaveOptions.idNo)
                inDesignApp = Nothing
            End If

            ' An Export call that did not throw does not prove a file was written, so the result
            ' depends on the PDF existing at pdfPath.
            If FileUtils.checkPath(pdfPath) = FileUtils.PATH_NOT_EXIST Then
                m_helper.m_results.setFailure("!csNativeNoOutputError,InDesign")
            Else
                m_helper.m_results.setSuccessfulResults("application/pdf", pdfPath)
            End If

        Catch ex As Exception
            ' Any exception fails the step with its message and kills InDesign by the tracked PID
            ' without calling Quit.
            m_helper.m_results.setFailure("!csNativeGeneralError," & ex.Message())
            [Console].WriteLine(ex.StackTrace())
            indesignDoc = Nothing
            inDesignApp = Nothing
            ProcessManager.terminateProcByPID(CStr(m_helper.m_procMgr.getRunningPID()))
        End Try
    End Sub

    ''' <summary>
    ''' Late bound through Object; Item with a name that matches no preset throws, and the catch
    ''' turns that into Nothing.
    ''' </summary>
    Private Function getPDFPresetByName(ByRef inDesignApp As Object) As Object
        Try
            Return inDesignApp.PDFExportPresets.Item(m_inDesignPDFExportName)

        Catch ex As Exception
            [Console].WriteLine("The PDF Export preset '" & m_inDesignPDFExportName & "' doess not exist")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reports a failed update as False instead of throwing, so the caller's loop can log it or
    ''' abort according to m_failOnUpdateError.
    ''' </summary>
    Private Function updateLink(ByVal linkObj As InDesign.Link) As Boolean

        Try
            linkObj.Update()
            Return True
        Catch ex As Exception
            [Console].WriteLine("Ignoring failed update for link: " + linkObj.Name + ", " + ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts InDesign and reads each name from the 1-based PDFExportPresets collection, then
    ''' prints them on one comma-separated line; presets A and B give "InDesignCSPdfPresetList=A,B".
    ''' It runs without init, so m_helper can be Nothing, which is why the catch tests it before
    ''' killing a process.
    ''' </summary>
    Public Sub outputPDFPresets()
        Dim inDesignApp As InDesign.Application
        Dim preset As InDesign.PDFExportPreset
        Dim presetList As String = ""
        Dim iter As Integer
        Try
            inDesignApp = CType(CreateObject("InDesign.Application"), InDesign.Application)

            For iter = 1 To inDesignApp.PDFExportPresets.Count()
                preset = inDesignApp.PDFExportPresets.Item(iter)
                presetList = presetList + preset.Name + ","
            Next

            inDesignApp.Quit(InDesign.idSaveOptions.idNo)
            inDesignApp = Nothing

            ' Drops the trailing comma the loop leaves after the last name.
            presetList = Mid(presetList, 1, Len(presetList) - 1)
            [Console].WriteLine("InDesignCSPdfPresetList=" & presetList & vbCr)
        Catch ex As Exception
            [Console].WriteLine(ex.StackTrace())
            inDesignApp = Nothing
            If Not m_helper Is Nothing Then
                ProcessManager.terminateProcByPID(CStr(m_helper.m_procMgr.getRunningPID()))
            End If
        End Try
    End Sub
End Class
