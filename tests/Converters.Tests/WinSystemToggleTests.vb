Imports Microsoft.Win32
Imports WinSystemToggle

Public Class WinSystemToggleTests
    ''' <summary>
    ''' These are the current-user registry keys the toggle writes and that userValue reads back.
    ''' </summary>
    Private Const ODMA_CONFIG As String = "Software\Milerel\Desktop\Milerel ODMA Client\Config"
    Private Const ODMA_REFINERY As String = "Software\Milerel\Desktop\Milerel ODMA Client\DocRefinery"
    Private Const FMBOOKMAN As String = "Software\Milerel\Desktop\FMBookMan"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so both printers are registered before every
    ''' test; Office Laser is registered with True, and the assertions treat it as the default the
    ''' toggle must keep or restore.
    ''' </summary>
    Public Sub New()
        ConverterRun.AddPrinter("Office Laser", True)
        ConverterRun.AddPrinter("Refine PS")
    End Sub

    Private Function runToggle(ByVal dir As String, ByVal engine As String, Optional ByVal printer As String = "Refine PS", Optional ByVal tail As String = "") As Dictionary(Of String, String)
        ' maker.ini sits beside the executable path given as FrameMakerexePath, which is where the
        ' toggle reads it; it holds a version 7.2 header and an old booktxt client line that the
        ' engines either keep or replace.
        File.WriteAllText(dir & "maker.ini", "[Frame]" & vbCrLf & "Version=7.2" & vbCrLf & "[APIClients]" & vbCrLf & "booktxt=old" & vbCrLf)
        ' The job and the original printer come through drStepParameters, as the caller sends them.
        Dim p As New Dictionary(Of String, String) From {
            {"FrameMakerexePath", dir & "FrameMaker.exe"}, {"PostscriptPrinterName", printer},
            {"PrinterPortPath", dir & "out.ps"}, {"BaseConnectionDir", dir & "conn"},
            {"drStepParameters", "-engine""" & engine & """ -OriginalPrinter""Office Laser""" & tail}}
        Return ConverterRun.Run("WinSystemToggle.exe", ConverterRun.WriteParams(dir, p))
    End Function

    Private Function userValue(ByVal key As String, ByVal name As String) As Object
        Return ConverterRun.RegistryValue(Registry.CurrentUser, key, name)
    End Function

    ''' <summary>
    ''' Engine names match whatever their case; both ODMA modes set only IsDocRefinery, to 1 or 0,
    ''' and leave maker.ini and the default printer as they were.
    ''' </summary>
    <Theory>
    <InlineData("ODMA-REFINERY-MODE", 1)>
    <InlineData("odma-standard-mode", 0)>
    Public Sub OdmaModesSetTheRefineryFlagOnly(ByVal engine As String, ByVal flag As Integer)
        Dim dir As String = ConverterRun.NewWorkDir()
        ' The toggle reports success as 0, not the 1 the converters return.
        Assert.Equal("0", runToggle(dir, engine)("ErrorStatusCode"))
        Assert.Equal(flag, userValue(ODMA_CONFIG, "IsDocRefinery"))
        Assert.Contains("booktxt=old", File.ReadAllText(dir & "maker.ini"))
        Assert.StartsWith("Office Laser,", ConverterRun.DefaultPrinterDevice())
    End Sub

    <Fact>
    Public Sub FrameMakerRefinerySetsRegistryIniAndPrinter()
        Dim dir As String = ConverterRun.NewWorkDir()
        Dim result As Dictionary(Of String, String) = runToggle(dir, "FRAMEMAKER-REFINERY")
        Assert.Equal("0", result("ErrorStatusCode"))
        ' The refinery engine returns the PostScript printer name in AdditionalData.
        Assert.Equal("Refine PS", result("AdditionalData"))
        Assert.Equal(1, userValue(ODMA_CONFIG, "IsDocRefinery"))
        Assert.Equal(1, userValue(FMBOOKMAN, "Automatic Save"))
        ' dir already ends in a separator, so the expected WorkingDir is dir with a backslash and
        ' fmtemp appended straight after it, while the folder checked next is dir followed by
        ' fmtemp.
        Assert.Equal(dir & "\fmtemp", userValue(ODMA_REFINERY, "WorkingDir"))
        Assert.True(Directory.Exists(dir & "fmtemp"))
        Assert.Equal(dir & "conn", userValue(ODMA_REFINERY, "TalratixDir"))
        Dim ini As String = File.ReadAllText(dir & "maker.ini")
        ' The refinery line replaces booktxt=old and ends in CRLF, and the [Frame] section before
        ' it stays first and unchanged.
        Assert.Contains("booktxt=TakeControl,Print a list of files to postscript, fminit\booktxt.dll" & vbCrLf, ini)
        Assert.StartsWith("[Frame]" & vbCrLf & "Version=7.2" & vbCrLf, ini)
        ' The device string is the name, winspool, then the port path with its forward slashes
        ' turned into backslashes.
        Assert.Equal("Refine PS,winspool," & dir.Replace("/", "\") & "out.ps", ConverterRun.DefaultPrinterDevice())
    End Sub

    <Fact>
    Public Sub FrameMakerStandaloneRestoresStandardModeAndOriginalPrinter()
        Dim dir As String = ConverterRun.NewWorkDir()
        ' Refine PS is made the default first, so the last check shows that the original printer
        ' from the step parameters is put back.
        ConverterRun.AddPrinter("Refine PS", True)
        Assert.Equal("0", runToggle(dir, "FRAMEMAKER-STANDALONE")("ErrorStatusCode"))
        Assert.Equal(0, userValue(ODMA_CONFIG, "IsDocRefinery"))
        Assert.Equal(0, userValue(FMBOOKMAN, "IsDocRefinery"))
        ' Standalone mode writes the Standard booktxt client, ending in ,all.
        Assert.Contains("booktxt=Standard,Print a list of files to postscript, fminit\booktxt.dll,all", File.ReadAllText(dir & "maker.ini"))
        Assert.StartsWith("Office Laser,", ConverterRun.DefaultPrinterDevice())
    End Sub

    <Fact>
    Public Sub SetIdcPrinterLeavesThePostScriptPrinterAsDefault()
        Dim dir As String = ConverterRun.NewWorkDir()
        ' The step parameters may end in white space.
        Assert.Equal("Refine PS", runToggle(dir, "SET-IDC-PRINTER", tail:=vbTab)("AdditionalData"))
        Assert.StartsWith("Refine PS,", ConverterRun.DefaultPrinterDevice())
    End Sub

    <Fact>
    Public Sub ResetDefaultPrinterKeepsTheOriginalPrinter()
        ConverterRun.AddPrinter("Refine PS", True)
        ' The result is not checked; only the default printer after the run matters.
        runToggle(ConverterRun.NewWorkDir(), "RESET-DEFAULT-PRINTER")
        Assert.StartsWith("Office Laser,", ConverterRun.DefaultPrinterDevice())
    End Sub

    <Fact>
    Public Sub UnknownPrinterIsReportedAndTheDefaultPutBack()
        ' The third argument swaps the PostScript printer name for one that is never registered.
        Dim result As Dictionary(Of String, String) = runToggle(ConverterRun.NewWorkDir(), "SET-IDC-PRINTER", "No Such Printer")
        Assert.Equal("-3", result("ErrorStatusCode"))
        Assert.Equal("!csNativePrinterNotConfigured,No Such Printer", result("LastErrorDescription"))
        ' Even when the run fails, the original default is left in place.
        Assert.StartsWith("Office Laser,", ConverterRun.DefaultPrinterDevice())
    End Sub

    ''' <summary>Exposes the version flag that loadPrivateSettings reads from maker.ini.</summary>
    Private Class Toggle
        Inherits SystemToggleCls
        Public Sub New(ByVal helper As ConversionHelper)
            MyBase.New(helper)
        End Sub
        Public ReadOnly Property IsFrameMaker7 As Boolean
            Get
                Return m_isFrameMaker7
            End Get
        End Property
    End Class

    <Theory>
    <InlineData("7.2", True)>
    <InlineData("6.0", False)>
    <InlineData("8", False)>
    Public Sub MakerIniMajorVersionDecidesFrameMaker7(ByVal version As String, ByVal expected As Boolean)
        Dim dir As String = ConverterRun.NewWorkDir()
        ' Spaces around the equals sign are accepted, and only a major version of 7 counts, so 6.0
        ' and 8 both give False.
        File.WriteAllText(dir & "maker.ini", "[Frame]" & vbCrLf & "Version = " & version & vbCrLf)
        Dim helper As New ConversionHelper()
        helper.m_binder.putLocal("FrameMakerexePath", dir & "FrameMaker.exe")
        ' Constructing the toggle is enough to read maker.ini and set the flag; no conversion
        ' runs.
        Assert.Equal(expected, New Toggle(helper).IsFrameMaker7)
    End Sub

    <Fact>
    Public Sub BinderFileLoadsLocalDataOnly()
        Dim dir As String = ConverterRun.NewWorkDir()
        ' Lines before @Properties LocalData and after @end are ignored, lines starting with # are
        ' skipped, and a value is everything after the first equals sign, so a=b=c gives b=c.
        File.WriteAllText(dir & "p.hda", "<?hda version=""11""?>" & vbCrLf & "skipped=1" & vbCrLf & "@Properties LocalData" & vbCrLf &
            "#comment=1" & vbCrLf & "a=b=c" & vbCrLf & "empty=" & vbCrLf & "flag=yes" & vbCrLf & "n=x12" & vbCrLf & "@end" & vbCrLf & "after=1")
        Dim binder As New DataBinder()
        Assert.True(DataBinderSerializer.loadBinder(binder, dir & "p.hda"))
        Assert.Equal("b=c", binder.getLocal("a"))
        ' An empty value is stored as the empty string, yet getLocal with a default treats it as
        ' missing, as the check for dflt shows.
        Assert.Equal("", binder.getLocal("empty"))
        Assert.Null(binder.getLocal("#comment"))
        Assert.Null(binder.getLocal("skipped"))
        Assert.Null(binder.getLocal("after"))
        ' yes counts as true, a missing key returns the given default, and x12 is not an integer,
        ' so the default 7 comes back.
        Assert.True(binder.getBoolSetting("flag", False))
        Assert.True(binder.getBoolSetting("missing", True))
        Assert.Equal(7, binder.getIntSetting("n", 7))
        Assert.Equal("dflt", binder.getLocal("empty", "dflt"))
        ' A file that does not exist makes loadBinder return False.
        Assert.False(DataBinderSerializer.loadBinder(binder, dir & "none.hda"))
    End Sub

    <Fact>
    Public Sub BinderFileWithoutLocalDataOrEndIsNotLoaded()
        Dim dir As String = ConverterRun.NewWorkDir()
        ' Both files use LF endings, which load fine in the version 10 test below, so they fail
        ' only for the missing header and the missing @end.
        File.WriteAllText(dir & "nohead.hda", "<?hda version=""11""?>" & vbLf & "a=1")
        File.WriteAllText(dir & "noend.hda", "@Properties LocalData" & vbLf & "a=1")
        Assert.False(DataBinderSerializer.loadBinder(New DataBinder(), dir & "nohead.hda"))
        Assert.False(DataBinderSerializer.loadBinder(New DataBinder(), dir & "noend.hda"))
    End Sub

    ''' <summary>A version 10 parameter file has results written in the system's native encoding.</summary>
    <Fact>
    Public Sub Version10BinderIsWrittenInTheNativeEncoding()
        Dim dir As String = ConverterRun.NewWorkDir()
        File.WriteAllText(dir & "p.hda", "<?hda version=""10""?>" & vbLf & "@Properties LocalData" & vbLf & "@end")
        Dim binder As New DataBinder()
        Try
            ' The version 10 header switches writing to the native encoding through the shared
            ' m_useNativeWinEncoding flag; the Finally clears the flag so it does not carry into
            ' other tests.
            Assert.True(DataBinderSerializer.loadBinder(binder, dir & "p.hda"))
            ' The non-ASCII character makes the written bytes depend on the encoding.
            binder.putLocal("Title", "Caf" & ChrW(233))
            Assert.True(DataBinderSerializer.serializeDataBinder(dir & "out.hda", binder))
            Dim native As Text.Encoding = Text.Encoding.Default
            ' The file must be exactly the encoding's preamble followed by binder.ToString() in
            ' that encoding.
            Assert.Equal(native.GetPreamble().Concat(native.GetBytes(binder.ToString())).ToArray(), File.ReadAllBytes(dir & "out.hda"))
        Finally
            DataBinderSerializer.m_useNativeWinEncoding = False
        End Try
    End Sub

    <Fact>
    Public Sub PublishedResultsUseJavaStylePaths()
        Dim dir As String = ConverterRun.NewWorkDir()
        Dim result As New StepResult()
        ' The path goes in with backslashes and is published with forward slashes; the extension
        ' comes from the path, and the success call sets status 1 and !csStepSuccess.
        result.setSuccessfulResults("application/pdf", "c:\out\doc.pdf")
        result.publishResults(dir & "result.hda")
        Dim values As Dictionary(Of String, String) = ConverterRun.ReadHda(dir & "result.hda")
        Assert.Equal("1", values("ErrorStatusCode"))
        Assert.Equal("!csStepSuccess", values("LastErrorDescription"))
        Assert.Equal("c:/out/doc.pdf", values("ResultFilePath"))
        Assert.Equal("pdf", values("OutExtension"))
        Assert.Equal("application/pdf", values("OutFormat"))
    End Sub

    <Fact>
    Public Sub PathConversions()
        ' Forward slashes become backslashes and a mixed /\ pair collapses to one, yet a leading
        ' //// becomes the two backslashes of a UNC prefix.
        Assert.Equal("c:\@dir\x", FileUtils.convertToDosPath("c:/\@dir/x"))
        Assert.Equal("\\server\share", FileUtils.convertToDosPath("////server/share"))
        ' directorySlashes also adds the trailing slash.
        Assert.Equal("c:/out/", FileUtils.directorySlashes("c:\out"))
        Assert.Equal("c:/a/b.ps", FileUtils.convertToJavaStylePath("c:\a\b.ps"))
    End Sub
End Class
