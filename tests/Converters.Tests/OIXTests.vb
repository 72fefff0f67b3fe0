''' <summary>
''' Drives the viewer-control converter both as a separate process and in-process, checking its
''' printed output, its error reporting and how settings map onto viewer properties. runOIX goes
''' through the executable and reads back its result file. viewerFor instead fills a
''' ConversionHelper directly, runs convert then finish on an OIXProbe, and returns the control so
''' its properties can be read after the run. SettingsMapToViewerProperties first checks the values
''' given by no settings, then the values after each setting is changed.
''' </summary>
Public Class OIXTests
    ''' <summary>Exposes the viewer control that the converter set up.</summary>
    Private Class OIXProbe
        Inherits OIXConverter.OIXConverterCls
        Public Sub New(ByVal helper As OIXConverter.ConversionHelper)
            MyBase.New(helper)
        End Sub
        Public ReadOnly Property Viewer As AxOUTSIDEXLib.Axoixctrl
            Get
                Return m_oix
            End Get
        End Property
    End Class

    Private Function runOIX(ByVal dir As String, ByVal inFile As String) As Dictionary(Of String, String)
        ConverterRun.AddPrinter("Refine PS")
        Dim p As New Dictionary(Of String, String) From {
            {"engine", "OIX"}, {"InPath", inFile}, {"OutPath", dir & "out.pdf"},
            {"PostscriptPrinterName", "Refine PS"}, {"PrinterPortPath", dir & "out.ps"}}
        Return ConverterRun.Run("OIXConverter.exe", ConverterRun.WriteParams(dir, p))
    End Function

    ''' <summary>Sets the converter's viewer control up from the given settings, as convert does.</summary>
    Private Function viewerFor(ByVal settings As Dictionary(Of String, String)) As AxOUTSIDEXLib.Axoixctrl
        ConverterRun.AddPrinter("Refine PS")
        Dim dir As String = ConverterRun.NewWorkDir()
        File.WriteAllText(dir & "in.txt", "text")
        Dim helper As New OIXConverter.ConversionHelper()
        For Each kv As KeyValuePair(Of String, String) In settings
            ' The settings go in first, so the port path and result file set below replace any
            ' keys of the same name passed in.
            helper.m_binder.putLocal(kv.Key, kv.Value)
        Next
        helper.m_binder.putLocal("PrinterPortPath", dir & "out.ps")
        helper.m_binder.putLocal("outputhdaFile", dir & "result.hda")
        helper.m_inFile = dir & "in.txt"
        helper.m_printerName = "Refine PS"
        helper.m_printerPortPath = dir & "out.ps"
        Dim converter As New OIXProbe(helper)
        ' convert and finish are called in that order, as in a real run, before the control is
        ' handed back.
        converter.convert()
        converter.finish()
        ' A failed conversion stops the test here, before any viewer property is compared.
        Assert.Equal(1, helper.m_results.m_resultCode)
        Return converter.Viewer
    End Function

    <Fact>
    Public Sub PrintsFileToPostscript()
        Dim dir As String = ConverterRun.NewWorkDir()
        File.WriteAllText(dir & "in.txt", "Quarterly report" & vbLf & "Sales rose")
        Dim result As Dictionary(Of String, String) = runOIX(dir, dir & "in.txt")
        Assert.Equal("1", result("ErrorStatusCode"))
        Assert.Equal(dir & "out.ps", result("ResultFilePath"))
        ' Each input line reaches the output as its own PostScript string, so the second line
        ' appears alone before show.
        Assert.Contains("(Sales rose) show", File.ReadAllText(dir & "out.ps"))
    End Sub

    <Fact>
    Public Sub UnreadableFileIsAnOpenError()
        Dim dir As String = ConverterRun.NewWorkDir()
        Dim result As Dictionary(Of String, String) = runOIX(dir, dir & "missing.txt")
        ' Only the description is checked, not the status code.
        Assert.Equal("!csOpenNativeFileError", result("LastErrorDescription"))
    End Sub

    <Fact>
    Public Sub SettingsMapToViewerProperties()
        Dim oix As AxOUTSIDEXLib.Axoixctrl = viewerFor(New Dictionary(Of String, String))
        Assert.Equal(-1, oix.IntlFlag)
        Assert.Equal(1.0F, oix.PrintMarginTop)
        Assert.Equal(CShort(4002), oix.FallbackFormat)
        Assert.Equal(&HF000, oix.TimeZoneOffset)
        Assert.Equal(CShort(2), oix.ReorderMethod)
        Assert.Equal(CShort(0), oix.VECPrintAspect)
        Assert.Equal(0, oix.FIFlags)

        ' Each setting pairs with one assertion below: the margin unit flag moves IntlFlag from -1
        ' to 0, the fallback name moves the format from 4002 to 4010, turning off the system
        ' offset lets timezone -300 through unchanged, bidi moves ReorderMethod from 2 to 0, and
        ' the aspect and identification settings give BMPPrintAspect 2 and FIFlags -1.
        oix = viewerFor(New Dictionary(Of String, String) From {
            {"OIXMarginUnitInch", "false"}, {"OIXLeftMargin", "2.5"}, {"OIXFallBackFormat", "ChineseGB"},
            {"UseOISystemTimezoneOffset", "false"}, {"timezone", "-300"}, {"OIReorderText", "bidi"},
            {"OIXMaintainImageAspectRatio", "false"}, {"OIXUseFileIdentification", "true"}})
        Assert.Equal(0, oix.IntlFlag)
        Assert.Equal(2.5F, oix.PrintMarginLeft)
        Assert.Equal(CShort(4010), oix.FallbackFormat)
        Assert.Equal(-300, oix.TimeZoneOffset)
        Assert.Equal(CShort(0), oix.ReorderMethod)
        Assert.Equal(CShort(2), oix.BMPPrintAspect)
        Assert.Equal(-1, oix.FIFlags)
    End Sub
End Class
