''' <summary>
''' The snapshot converter (007) prints through the viewer control on its form. Mono's AxHost can't
''' create that ActiveX control, so these runs start SnapshotHost.exe, which plays COM's part with
''' the viewer stand-in and then raises the program's form Load.
''' </summary>
Public Class SnapshotTests
    ''' <summary>
    ''' The printer name defaults to the PostScript printer the tests register.
    ''' </summary>
    Private Function runSnapshot(ByVal dir As String, ByVal inPath As String, Optional ByVal printer As String = "Refine PS") As Dictionary(Of String, String)
        Dim p As New Dictionary(Of String, String) From {
            {"engine", "MSSNAPSHOT"}, {"InPath", inPath}, {"OutPath", dir & "out.pdf"},
            {"PostscriptPrinterName", printer}, {"PrinterPortPath", dir & "out.ps"}}
        Return ConverterRun.Run("SnapshotHost.exe", ConverterRun.WriteParams(dir, p))
    End Function

    <Fact>
    Public Sub PrintsSnapshotToPostScriptAndRestoresPrinter()
        ' Office Laser is registered with True, and the device string must still start with it
        ' after the run, so the converter has to put the default back once printing ends.
        ConverterRun.AddPrinter("Office Laser", True)
        ConverterRun.AddPrinter("Refine PS")
        Dim dir As String = ConverterRun.NewWorkDir()
        File.WriteAllBytes(dir & "in.snp", New Byte() {1, 0, 81, 117, 97, 114, 116, 101, 114, 108, 121, 0, 2})
        Dim result As Dictionary(Of String, String) = runSnapshot(dir, dir & "in.snp")
        Assert.Equal("1", result("ErrorStatusCode"))
        Assert.Equal("application/postscript", result("OutFormat"))
        Assert.Equal(dir & "out.ps", result("ResultFilePath"))
        Assert.Contains("(Quarterly) show", File.ReadAllText(dir & "out.ps"))
        Assert.StartsWith("Office Laser,", ConverterRun.DefaultPrinterDevice())
    End Sub

    <Fact>
    Public Sub MissingSnapshotFailsAndLeavesNoStaleOutput()
        ConverterRun.AddPrinter("Refine PS")
        Dim dir As String = ConverterRun.NewWorkDir()
        ' A stale PostScript file is written first, so the last assertion shows that the failed
        ' run removes it.
        File.WriteAllText(dir & "out.ps", "%!PS stale")
        Dim result As Dictionary(Of String, String) = runSnapshot(dir, dir & "missing.snp")
        Assert.Equal("-3", result("ErrorStatusCode"))
        Assert.StartsWith("!csNativeGeneralError,", result("LastErrorDescription"))
        Assert.False(File.Exists(dir & "out.ps"))
    End Sub

    <Fact>
    Public Sub UnknownPostScriptPrinterStopsBeforePrinting()
        Dim dir As String = ConverterRun.NewWorkDir()
        File.WriteAllText(dir & "in.snp", "Report text")
        ' This printer name is never registered, so the run must report it and stop before any
        ' out.ps appears.
        Dim result As Dictionary(Of String, String) = runSnapshot(dir, dir & "in.snp", "No Such PS")
        Assert.Equal("!csNativePrinterNotConfigured,No Such PS", result("LastErrorDescription"))
        Assert.False(File.Exists(dir & "out.ps"))
    End Sub
End Class
