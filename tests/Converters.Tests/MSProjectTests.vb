''' <summary>
''' Runs the converter executable end to end on a one-task plan and checks its result values and
''' PostScript output. runProject writes plan.xml, registers the PostScript printer, writes the
''' parameter file and returns the run's result values; each test gives it a fresh work directory.
''' The tests cover the default one-page print with document properties, MSProjectPrintOnePageWide
''' set to false, and the configuration error for another engine name.
''' </summary>
Public Class MSProjectTests
    Private Function runProject(ByVal dir As String, ByVal engine As String, Optional ByVal onePageWide As String = Nothing) As Dictionary(Of String, String)
        File.WriteAllText(dir & "plan.xml", "<Project xmlns=""http://schemas.microsoft.com/project""><Title>Move (phase 1)</Title>" &
            "<Subject>Relocation</Subject><Author>J. Smith</Author><Keywords>move</Keywords><Tasks>" &
            "<Task><ID>1</ID><Name>Pack the archive boxes and label each one by department, floor and room number</Name>" &
            "<Duration>PT16H0M0S</Duration><Start>2026-01-05T08:00:00</Start><Finish>2026-01-06T17:00:00</Finish></Task></Tasks></Project>")
        ConverterRun.AddPrinter("Refine PS")
        Dim p As New Dictionary(Of String, String) From {
            {"engine", engine}, {"InPath", dir & "plan.xml"}, {"OutPath", dir & "out.pdf"},
            {"PostscriptPrinterName", "Refine PS"}, {"PrinterPortPath", dir & "out.ps"}}
        ' The key is left out unless a value is given, so the default runs use the converter's own
        ' default for this setting.
        If onePageWide IsNot Nothing Then p("MSProjectPrintOnePageWide") = onePageWide
        Return ConverterRun.Run("MSProject.exe", ConverterRun.WriteParams(dir, p))
    End Function

    <Fact>
    Public Sub PrintsProjectToPostscriptWithDocInfo()
        Dim dir As String = ConverterRun.NewWorkDir()
        Dim result As Dictionary(Of String, String) = runProject(dir, "MSProject")
        Assert.Equal("1", result("ErrorStatusCode"))
        Assert.Equal(dir & "out.ps", result("ResultFilePath"))
        Assert.Contains("Pack the archive boxes", File.ReadAllText(dir & "out.ps"))
        Assert.Contains("%%Pages: 1", File.ReadAllText(dir & "out.ps"))
        ' VB treats no backslash sequence as an escape, so the expected text holds literal \r\n
        ' pairs and the title's parentheses as \( and \), and the comparison is exact.
        Assert.Equal("@Properties LocalData\r\npdfTitle=Move \(phase 1\)\r\npdfSubject=Relocation\r\npdfAuthor=J. Smith\r\npdfKeywords=move\r\n@end", result("AdditionalData"))
    End Sub

    <Fact>
    Public Sub OnePageWideSettingReachesFilePrint()
        Dim dir As String = ConverterRun.NewWorkDir()
        Assert.Equal("1", runProject(dir, "MSProject", "false")("ErrorStatusCode"))
        ' With the setting false the same plan spans two pages instead of one, which shows the
        ' value reaches the print call.
        Assert.Contains("%%Pages: 2", File.ReadAllText(dir & "out.ps"))
    End Sub

    <Fact>
    Public Sub OtherEngineIsAConfigError()
        Dim result As Dictionary(Of String, String) = runProject(ConverterRun.NewWorkDir(), "Word")
        Assert.Equal("-3", result("ErrorStatusCode"))
        Assert.Equal("!csNativeEngineConfigError", result("LastErrorDescription"))
    End Sub
End Class
