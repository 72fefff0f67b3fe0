' Converts the helper's input file to PDF by driving Photoshop through COM automation. The
' constructor reads the PDF version, thumbnail and optimization settings from the helper's binder
' into fields. convert checks the configured engine and runs the export, and finish logs and then
' unloads the helper, so callers go New, convert, finish. Failures inside the export are caught
' and recorded on the helper's results object rather than thrown.
Imports System.Diagnostics
Imports System.IO
Imports Microsoft.Win32

Public Class PhotoshopConverterCls
   ''' <summary>
   ''' Helper shared with the caller; it supplies settings, file paths, process tracking and the
   ''' results object.
   ''' </summary>
   Protected m_helper As ConversionHelper
   Protected m_optimizePDF As Boolean
   Protected m_embedThumbnail As Boolean
   ''' <summary>
   ''' Photoshop PDF compatibility value from 1 to 4, taken from the setting's last character; it is
   ''' 2 when the setting is empty or unrecognized.
   ''' </summary>
   Protected m_pdfVersion As Integer

   ''' <summary>
   ''' Settings are read here, so they are fixed before convert runs.
   ''' </summary>
   Public Sub New(ByRef helper As ConversionHelper)
      CommunicationUtils.updateStatus("!csNativeConverterLoaded,MSOffice")
      m_helper = helper
      loadPrivateSettings()
   End Sub

   ''' <summary>
   ''' Main calls this last, after convert; it logs and then unloads the helper's conversion.
   ''' </summary>
   Public Sub finish()
      CommunicationUtils.writeLogEntry("!csFinishedNativeStep,MSOffice")
      m_helper.unloadConversion()
   End Sub
   'Load native conversion -specific settings into member variables.
   Private Sub loadPrivateSettings()
      'Init defaults.
      Dim pdfVer As String = m_helper.m_binder.getLocalData.Item("PhotoshopPDFVersion")
      ' Len treats a missing value as length 0, so an absent or empty setting defaults to 1.4.
      If Len(pdfVer) = 0 Then
         pdfVer = "1.4"
      End If
      ' Only the final character counts: "1.4" gives "4" and so 2, and "1.6" gives 4, while "1.7"
      ' falls to Case Else, logs an error and also gets 2.
      pdfVer = Right(pdfVer, 1)
      Select Case (pdfVer)
         Case "3"
            m_pdfVersion = 1
         Case "4"
            m_pdfVersion = 2
         Case "5"
            m_pdfVersion = 3
         Case "6"
            m_pdfVersion = 4
         Case Else
            CommunicationUtils.writeLogEntry("!csPhotoshopPdfVersionSettingError")
            m_pdfVersion = 2
      End Select
      m_embedThumbnail = m_helper.m_binder.getBoolSetting("PhotoshopCSEmbedThumbnails", False)
      m_optimizePDF = m_helper.m_binder.getBoolSetting("OptimizePDF", False)
   End Sub

   Public Sub convert()
      ' The engine name is upper-cased so "photoshop" or "PhotoshopCS2" match in any case; any
      ' other engine fails without launching anything.
      Dim engine As String = m_helper.m_binder.getLocal("engine").ToUpper()
      Select Case (engine)
         Case "PHOTOSHOP", "PHOTOSHOPCS2"
            ' Process tracking is set up for Photoshop.exe before photoShopToPDF creates the COM
            ' object.
            m_helper.initProcessManager("Photoshop.exe")
            Call photoShopToPDF()
         Case Else
            m_helper.m_results.setFailure("!csNativeEngineConfigError")
      End Select
   End Sub
   ''' <summary>
   ''' Opens the input, saves it as PDF with the configured options, closes it without saving, quits
   ''' the application, and then judges success only by whether the PDF exists on disk.
   ''' </summary>
   Private Sub photoShopToPDF()

      Dim ps_app As Photoshop.Application
      Dim document As Photoshop.Document

      Try
         CommunicationUtils.writeLogEntry("!csStartingNativeStep,Photoshop")

         'Create the Photoshop object.
         Call m_helper.loadPIDList(True)
         ' Created between the loadPIDList(True) and loadPIDList(False) calls, so the two calls
         ' bracket the launch of the automation server.
         ps_app = CType(CreateObject("Photoshop.Application"), Photoshop.Application)
         Call m_helper.loadPIDList(False)
         m_helper.sendPIDsToConsole()
         ' Suppressing dialogs keeps an unattended run from stopping on a modal prompt; the window
         ' is still made visible.
         ps_app.DisplayDialogs = Photoshop.PsDialogModes.psDisplayNoDialogs
         ps_app.Visible = True

         'Set files names
         Dim inFile As String = m_helper.m_inFile
         ' The output always gets a pdf extension, whatever extension the configured output path
         ' had.
         Dim outFile As String = FileUtils.changeFileExtension(m_helper.m_outFile, "pdf")

         'Open the input file.
         CommunicationUtils.writeLogEntry("!csOpenNativeFile," & inFile)
         document = ps_app.Open(inFile)

         'Check if file was DOA
         If document Is Nothing Then
            m_helper.m_results.setFailure("!csPhotoshopCannotOpenFileError," & Err.Description)
            Exit Sub
         End If

         'Save the thing.
         Dim options As Photoshop.PDFSaveOptions = CType(CreateObject("Photoshop.PDFSaveOptions"), Photoshop.PDFSaveOptions)
         ' The integer is cast straight to the compatibility enum, so the 1–4 values from
         ' loadPrivateSettings are used as the enum's numeric values.
         options.PDFCompatibility = CType(m_pdfVersion, Photoshop.PsPDFCompatibilityType)
         options.EmbedThumbnail = m_embedThumbnail
         options.OptimizeForWeb = m_optimizePDF
         options.View = False
         ' False saves to outFile itself rather than as a copy, and the extension is written in
         ' lower case.
         document.SaveAs(outFile, options, False, Photoshop.PsExtensionType.psLowercase)

         CommunicationUtils.writeLogEntry("!csNativeClosingFile")

         'It is valid to save as().  Don't worry about whether we need to save in the end.
         document.Close(Photoshop.PsSaveOptions.psDoNotSaveChanges)

         document = Nothing
         ps_app.Quit()
         ps_app = Nothing

         'Cleanup.
         'See if the output file is there.
         If (FileUtils.checkPath(outFile) = FileUtils.PATH_NOT_EXIST) Then
            m_helper.m_results.setFailure("!csNativeNoOutputError,Photoshop")
         Else
            'Let's rock.
            m_helper.m_results.setSuccessfulResults("application/pdf", outFile)
         End If

      Catch ex As Exception
         ' Any exception from launch, open or save becomes a general failure carrying the
         ' exception message; the stack trace goes only to the console.
         m_helper.m_results.setFailure("!csNativeGeneralError," & ex.Message)
         Console.WriteLine(ex.StackTrace)
         document = Nothing
         ps_app = Nothing
      End Try
   End Sub
End Class
