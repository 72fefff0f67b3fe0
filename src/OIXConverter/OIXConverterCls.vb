Imports System.IO

''' <summary>
''' Opens the helper's input file in the Outside In control, prints it through a PostScript driver
''' to a file, and records success or failure in the helper's results.
''' </summary>
Public Class OIXConverterCls

    '**************************************************
    '********** Member Variables **********************
    '**************************************************


    Protected m_helper As ConversionHelper
    Protected m_oixFrm As OIXForm
    Protected m_oix As AxOUTSIDEXLib.Axoixctrl

    Private m_topMargin As Single
    Private m_bottomMargin As Single
    Private m_leftMargin As Single
    Private m_rightMargin As Single
    Private m_useFI As Boolean
    Private m_fallBackFormat As Short
    Private m_textReorderMethod As Short
    Private m_maintainImageAspectRatio As Boolean
    Private m_timeZoneOffset As Integer

    '**************************************************
    '********** Public Methods ************************
    '**************************************************

    ' constructor
    Public Sub New(ByRef helper As ConversionHelper)
        m_helper = helper
        m_oixFrm = New OIXForm()
        ' The control comes from the form and has to exist first, because loadPrivateSettings
        ' writes IntlFlag on it.
        m_oix = m_oixFrm.m_oix
        loadPrivateSettings()
    End Sub

    ' cleanup
    Public Sub finish()
        m_helper.unloadConversion()
    End Sub

    'convert the file, and report results or errors
    Public Sub convert()
        ' set printer to refine
        If PrinterUtils.setSystemPrinterToRefine(m_helper) Then
            ' Declared outside the Try so the Catch can tell whether the file was opened and must
            ' be cleared.
            Dim viewed As Boolean

            Try

                ' set OIX properties
                m_oix.ErrorShowMsg = 0
                ' CInt on a Boolean gives -1 for True and 0 for False.
                m_oix.FIFlags = CInt(m_useFI)
                m_oix.FallbackFormat = m_fallBackFormat
                m_oix.ReorderMethod = m_textReorderMethod
                m_oix.TimeZoneOffset = m_timeZoneOffset

                viewed = False

                ' open the file
                CommunicationUtils.writeLogEntry("!csOpenOutsideInView," & m_helper.m_inFile)
                m_oix.ViewFile(False, m_helper.m_inFile)

                ' make sure errorcode is 0,
                ' otherwise an error occurred
                If (m_oix.ErrorCode <> 0) Then
                    m_helper.m_results.setFailure("!csOpenNativeFileError")
                    Exit Sub
                End If

                ' set the oix control to 
                ' a success variable.
                viewed = True

                ' set the margins
                Dim strUnits As String
                ' -1 is what loadPrivateSettings stores for the inch setting, since CInt(True) is
                ' -1. The unit only changes the log text; the margin values are passed on
                ' unchanged.
                If m_oix.IntlFlag = -1 Then
                    strUnits = "inches"
                Else
                    strUnits = "centimeters"
                End If
                Console.WriteLine("setting OIXTopMargin to " & m_topMargin & " (" & strUnits & ")")
                Console.WriteLine("setting OIXBottomMargin to " & m_bottomMargin & " (" & strUnits & ")")
                Console.WriteLine("setting OIXLeftMargin to " & m_leftMargin & " (" & strUnits & ")")
                Console.WriteLine("setting OIXRightMargin to " & m_rightMargin & " (" & strUnits & ")")

                m_oix.PrintMarginTop = m_topMargin
                m_oix.PrintMarginBottom = m_bottomMargin
                m_oix.PrintMarginLeft = m_leftMargin
                m_oix.PrintMarginRight = m_rightMargin

                ' allow images to be stretched if the flag is false
                If Not m_maintainImageAspectRatio Then
                    ' When the flag is true the aspect properties are left as they are.
                    m_oix.VECPrintAspect = 2
                    m_oix.BMPPrintAspect = 2
                End If

                CommunicationUtils.writeLogEntry("!csNativeWritingToPrinter")
                ' The same path is the print target, the file checked afterwards and the reported
                ' output.
                Dim postscriptOutputPath As String = m_helper.m_binder.getLocal("PrinterPortPath")
                m_oix.PrinterPort = postscriptOutputPath

                'set the postscript printer's name and its postscript driver
                m_oix.PrinterName = m_helper.m_binder.getLocal("PostscriptPrinterName")
                m_oix.PrinterDriver = "Postscript Driver"

                ' turn off the border
                m_oix.BMPPrintBorder = 0

                ' print the file
                m_oix.PrintOI(0, 2, 0, 0)

                ' free resources
                CommunicationUtils.writeLogEntry("!csNativeClosingFile")
                ' The control is cleared before the output file is checked.
                m_oix.Clear()

                'make sure the output file was created and has contents
                If Not FileUtils.isFileAccessible(postscriptOutputPath) Then
                    m_helper.m_results.setFailure("!csPrinterFailedPostscript")
                Else
                    'determine if the file exists
                    If (FileUtils.checkPath(postscriptOutputPath) = FileUtils.PATH_NOT_EXIST) Then
                        m_helper.m_results.setFailure("!csNativeNoOutputError,MSWord")
                        Exit Sub
                    End If
                    'set the success path
                    m_helper.m_results.setSuccessfulResults("application/postscript", postscriptOutputPath)
                End If

            Catch e As Exception
                ' catch any errors
                ' set the result as fail

                m_helper.m_results.setFailure("!csNativeGeneralError," + e.Message)

                Console.WriteLine(e.StackTrace)

                ' close the file if it is open
                If viewed Then m_oix.Clear()

            End Try
        End If


    End Sub

    ''' <summary>
    ''' Runs from the constructor, outside convert's Try, so CSng on margin text that is not a
    ''' number throws before any conversion starts.
    ''' </summary>
    Private Sub loadPrivateSettings()
        ' unit of measure for the margin parameters
        Dim marginUnitInch As Boolean = m_helper.m_binder.getBoolSetting("OIXMarginUnitInch", True)
        ' Stores -1 for inches and 0 otherwise, which convert compares against.
        m_oix.IntlFlag = CInt(marginUnitInch)

        m_topMargin = CSng(m_helper.m_binder.getLocal("OIXTopMargin", "1"))
        m_bottomMargin = CSng(m_helper.m_binder.getLocal("OIXBottomMargin", "1"))
        m_leftMargin = CSng(m_helper.m_binder.getLocal("OIXLeftMargin", "1"))
        m_rightMargin = CSng(m_helper.m_binder.getLocal("OIXRightMargin", "1"))

        ' use OI file identification
        m_useFI = m_helper.m_binder.getBoolSetting("OIXUseFileIdentification", False)
        Console.WriteLine("Use FileId: " & m_useFI)

        ' fall back format
        Dim strValue As String
        strValue = m_helper.m_binder.getLocal("OIXFallBackFormat", "ansi")
        ' Matching ignores case; unknown names fall back to the same value as "ansi".
        Select Case LCase(strValue)
            Case "ansi"
                m_fallBackFormat = 4002
            Case "ansi8"
                m_fallBackFormat = 4005
            Case "ascii"
                m_fallBackFormat = 4000
            Case "ascii8"
                m_fallBackFormat = 4004
            Case "chinesebig5"
                m_fallBackFormat = 4012
            Case "chinesegb"
                m_fallBackFormat = 4010
            Case "hangeul"
                m_fallBackFormat = 4011
            Case "hexadecimal"
                m_fallBackFormat = 4001
            Case "macintosh"
                m_fallBackFormat = 4007
            Case "macintosh8"
                m_fallBackFormat = 4008
            Case "shiftjis"
                m_fallBackFormat = 4009
            Case "unicode"
                m_fallBackFormat = 4003
            Case Else
                m_fallBackFormat = 4002
        End Select
        Console.WriteLine("Fallback format: " & strValue & " (" & m_fallBackFormat & ")")

        ' What is the time zone offset?
        ' Var will accept 0 value as consistent GMT
        If m_helper.m_binder.getBoolSetting("UseOISystemTimezoneOffset", True) Then
            'use system time zone
            ' Built into outside in objects
            m_timeZoneOffset = &HF000
            Console.WriteLine("using system timezone offset")
        Else
            'use the configured timezone
            m_timeZoneOffset = m_helper.m_binder.getIntSetting("timezone", 0)
            Console.WriteLine("using timezone offset: " & m_timeZoneOffset)
        End If

        ' reorder text (unicode by default)
        m_textReorderMethod = 0
        strValue = m_helper.m_binder.getLocal("OIReorderText", "unicode")
        Select Case LCase(strValue)
            Case "none"
                m_textReorderMethod = 1
            Case "unicode"
                m_textReorderMethod = 2
            Case "full"
                m_textReorderMethod = 4
            ' Unrecognised names give 0, not the value of the "unicode" default.
            Case Else
                m_textReorderMethod = 0
        End Select
        Console.WriteLine("OIReorderText set to : " & strValue & " (" & m_textReorderMethod & ")")

        ' allow images to not maintain their aspect ratio
        m_maintainImageAspectRatio = m_helper.m_binder.getBoolSetting("OIXMaintainImageAspectRatio", True)
        Console.WriteLine("maintain image aspect ratio: " & m_maintainImageAspectRatio)
    End Sub

End Class
