' Runs one native Microsoft Office conversion and supports staging legacy inputs in modern
' formats. Main builds a ConversionHelper and, only when its engine initializes, runs convert and
' then finish on the same converter. convert chooses the Office application from the "engine"
' setting, starts the process manager for its executable, and passes the helper to an
' application-specific converter with an output kind: direct PDF, PostScript through a refine
' printer, or HTML. Settings come from the helper's binder and failures go to its results.
Option Strict On
Imports System.IO
Imports System.Management
Imports Microsoft.Win32


Public Module OfficeFormatStagingUtils
    ''' <summary>
    ''' Returns True only when the modernize setting is on (True by default) and the input's
    ''' extension equals legacyExtension, ignoring case. Path.GetExtension keeps the dot, so
    ''' "Plan.DOC" with ".doc" gives True, but with "doc" it gives False.
    ''' </summary>
    Public Function ShouldModernizeLegacyFormatForPdf(ByRef helper As ConversionHelper, ByVal inputFile As String, _
                                                      ByVal legacyExtension As String) As Boolean
        If Not helper.m_binder.getBoolSetting("MsoModernizeLegacyFormatsForPdf", True) Then
            Return False
        End If
        Return String.Equals(IO.Path.GetExtension(inputFile), legacyExtension, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Throws when the dataExchangePath setting is null or empty. The file name is always
    ''' MSOfficeConverter, so "docx" with a data exchange path of "C:\x" gives
    ''' "C:\x\MSOfficeConverter.docx", and repeated calls return the same path.
    ''' </summary>
    Public Function CreateModernFormatStagingPath(ByRef helper As ConversionHelper, ByVal modernExtension As String) As String
        Dim dataExchangePath As String = helper.m_binder.getLocal("dataExchangePath")
        If String.IsNullOrEmpty(dataExchangePath) Then
            Throw New InvalidOperationException("dataExchangePath is required for Office OOXML staging")
        End If

        Dim extension As String = modernExtension
        ' Accepts the extension with or without its leading dot, so "docx" and ".docx" give the
        ' same result.
        If Not extension.StartsWith(".") Then
            extension = "." & extension
        End If
        Return Path.Combine(Path.GetFullPath(dataExchangePath), "MSOfficeConverter" & extension)
    End Function
End Module

Public Class MSOfficeConverterCls

    Public Sub New(ByRef helper As ConversionHelper)
        CommunicationUtils.updateStatus("!csNativeConverterLoaded,MSOffice")
        m_helper = helper
    End Sub

    ''' <summary>
    ''' Called by Main after convert; it logs the end of the native step and unloads the conversion
    ''' through the helper.
    ''' </summary>
    Public Sub finish()
        CommunicationUtils.writeLogEntry("!csFinishedNativeStep,MSOffice")
        m_helper.unloadConversion()
    End Sub

    Public Sub convert()

        ' check if a refined printer is selected for the system an save its name in the configuration
        Dim isPrinting2PDF As Boolean = PrinterUtils.setSystemPrinterToRefine(m_helper)

        ' Runs before any Office process is started for the selected engine.
        OfficeHyperlinkUtils.disableOfficeOnlineContent()

        ' check which converter to use
        Select Case m_helper.m_binder.getLocal("engine").ToUpper
            Case "WORD" '--------------------

                CommunicationUtils.updateStatus("!csNativeConvertWith,Word")
                m_helper.initProcessManager("WINWORD.EXE")

                Dim wordDoc As New WordConverterCls(m_helper)
                ' The direct PDF setting takes precedence over printing. When neither applies,
                ' Exit Select leaves the case with the process manager started, no conversion and
                ' no failure recorded. Excel, PowerPoint and Visio follow the same rule.
                If m_helper.m_binder.getBoolSetting("UseMsWordDirectPDFOutput") Then
                    wordDoc.convertWord(MsOutputKind.msPdf)
                ElseIf isPrinting2PDF Then
                    wordDoc.convertWord(MsOutputKind.postscript)
                Else
                    Exit Select
                End If
            Case "WORD HTML" '--------------------
                m_helper.initProcessManager("WINWORD.EXE")
                CommunicationUtils.updateStatus("!csNativeConvertWith,Word")
                Dim wordDoc As New WordConverterCls(m_helper)
                wordDoc.convertWord(MsOutputKind.msHtml)
            Case "EXCEL" '--------------------
                m_helper.initProcessManager("EXCEL.EXE")

                CommunicationUtils.updateStatus("!csNativeConvertWith,Excel")
                Dim excelDoc As New ExcelConverterCls(m_helper)
                If m_helper.m_binder.getBoolSetting("UseMsExcelDirectPDFOutput") Then
                    excelDoc.convert(MsOutputKind.msPdf)
                ElseIf isPrinting2PDF Then
                    ' Logs a notice when output is not going straight to a printer, then converts
                    ' through PostScript anyway.
                    If Not PrinterUtils.isPrintingDirectToPrinter Then CommunicationUtils.writeLogEntry("!csExcelPrinterNotConfigured")
                    excelDoc.convert(MsOutputKind.postscript)
                Else
                    Exit Select
                End If
            Case "EXCEL HTML"
                m_helper.initProcessManager("EXCEL.EXE")
                CommunicationUtils.updateStatus("!csNativeConvertWith,Excel")
                Dim excelDoc As New ExcelConverterCls(m_helper)
                excelDoc.convert(MsOutputKind.msHtml)
            Case "POWERPOINT"
                m_helper.initProcessManager("POWERPNT.EXE")

                CommunicationUtils.updateStatus("!csNativeConvertWith,PowerPoint")

                Dim pptDoc As New PowerPointConverterCls(m_helper)
                If m_helper.m_binder.getBoolSetting("UseMsPowerPointDirectPDFOutput") Then
                    pptDoc.convert(MsOutputKind.msPdf)
                ElseIf isPrinting2PDF Then
                    pptDoc.convert(MsOutputKind.postscript)
                Else
                    Exit Select
                End If
            Case "POWERPOINT HTML"
                m_helper.initProcessManager("POWERPNT.EXE")
                CommunicationUtils.updateStatus("!csNativeConvertWith,PowerPoint")
                Dim pptDoc As New PowerPointConverterCls(m_helper)
                pptDoc.convert(MsOutputKind.msHtml)
            Case "VISIO"
                ' The App Paths Path value for visio.exe picks the executable. An empty or missing
                ' value selects VISIO32.EXE, and any other value selects VISIO.EXE, because a
                ' Nothing string compares equal to "" in Visual Basic.
                Dim appToRun As String = CStr(RegistryUtils.getRegistryValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\visio.exe", "Path"))
                If appToRun = "" Then
                    appToRun = "VISIO32.EXE"
                Else
                    appToRun = "VISIO.EXE"
                End If

                m_helper.initProcessManager(appToRun)
                Dim visioDoc As New VisioConverterCls(m_helper)

                CommunicationUtils.updateStatus("!csNativeConvertWith,Visio")

                If m_helper.m_binder.getBoolSetting("UseMsVisioDirectPDFOutput") Then
                    visioDoc.convert(MsOutputKind.msPdf)
                ElseIf isPrinting2PDF Then
                    visioDoc.convert(MsOutputKind.postscript)
                Else
                    Exit Select
                End If

            Case "VISIO HTML"
                Dim appToRun As String = CStr(RegistryUtils.getRegistryValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\visio.exe", "Path"))
                If appToRun = "" Then
                    appToRun = "VISIO32.EXE"
                Else
                    appToRun = "VISIO.EXE"
                End If

                m_helper.initProcessManager(appToRun)
                Dim visioDoc As New VisioConverterCls(m_helper)
                CommunicationUtils.updateStatus("!csNativeConvertWith,Visio")
                visioDoc.convert(MsOutputKind.msHtml)
            Case Else
                ' Reached when the engine name is none of the eight cases above.
                m_helper.m_results.setFailure("!csNativeEngineConfigError")
        End Select

    End Sub

    ''' <summary>
    ''' Shared by every step; it is set once in the constructor and used for settings, process
    ''' management and results.
    ''' </summary>
    Protected m_helper As ConversionHelper

End Class

''' <summary>
''' Integer codes passed to each application converter to choose its output: PostScript, HTML or
''' PDF.
''' </summary>
Public Class MsOutputKind
    Public Const postscript As Integer = 1
    Public Const msHtml As Integer = 2
    Public Const msPdf As Integer = 3
End Class

Module MSOfficeConverterMain

    Sub Main()
        Dim myHelper As New ConversionHelper()

        If myHelper.initEngine Then
            Dim myConverter As New MSOfficeConverterCls(myHelper)
            myConverter.convert()
            myConverter.finish()
        End If
    End Sub
End Module
