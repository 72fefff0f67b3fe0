Imports Microsoft.Win32

Public Class WinSystemToggleTests
    Private Const ODMA_CONFIG As String = "Software\Milerel\Desktop\Milerel ODMA Client\Config"

    Private Function runToggle(ByVal dir As String, ByVal engine As String, Optional ByVal original As String = "") As Dictionary(Of String, String)
        File.WriteAllText(dir & "maker.ini", "[Frame]" & vbCrLf & "Version=7.2" & vbCrLf & "[APIClients]" & vbCrLf & "booktxt=old" & vbCrLf)
        Dim p As New Dictionary(Of String, String) From {
            {"engine", engine}, {"FrameMakerexePath", dir & "FrameMaker.exe"},
            {"PostscriptPrinterName", "Refine PS"}, {"PrinterPortPath", dir & "out.ps"},
            {"BaseConnectionDir", dir & "conn"}, {"OriginalPrinter", original}}
        Return ConverterRun.Run("WinSystemToggle.exe", ConverterRun.WriteParams(dir, p))
    End Function

    <Fact>
    Public Sub FrameMakerRefinerySetsRegistryIniAndPrinter()
        ConverterRun.AddPrinter("Office Laser", True)
        ConverterRun.AddPrinter("Refine PS")
        Dim dir As String = ConverterRun.NewWorkDir()
        Dim result As Dictionary(Of String, String) = runToggle(dir, "framemaker-refinery")
        Assert.Equal("0", result("ErrorStatusCode"))
        Assert.Equal("Refine PS", result("AdditionalData"))
        Assert.Equal(1, ConverterRun.RegistryValue(Registry.CurrentUser, ODMA_CONFIG, "IsDocRefinery"))
        Assert.Contains("booktxt=TakeControl,", File.ReadAllText(dir & "maker.ini"))
        Assert.StartsWith("Refine PS,", ConverterRun.DefaultPrinterDevice())
    End Sub
End Class
