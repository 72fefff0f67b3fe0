Imports System.Diagnostics

Public Class InDesignTests
    ''' <summary>
    ''' This folder lies in the user's application data and is shared by every run, so the tests add
    ''' presets under unique names.
    ''' </summary>
    Private Shared ReadOnly PresetDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "InDesign", "PDF Export Presets")

    ''' <summary>
    ''' The preset file holds only a CompatibilityLevel. The returned name, without extension, is
    ''' what InDesignPDFExportName expects.
    ''' </summary>
    Private Function addPreset(ByVal name As String, ByVal level As String) As String
        Directory.CreateDirectory(PresetDir)
        File.WriteAllText(Path.Combine(PresetDir, name & ".joboptions"), "<< /CompatibilityLevel " & level & " >>")
        Return name
    End Function

    ''' <summary>
    ''' The plain text written as doc.indd is the document's content. Although OutPath names out.ps,
    ''' the PDF jobs below look for their result at out.pdf in the same folder.
    ''' </summary>
    Private Function convert(ByVal dir As String, ByVal doc As String, ByVal more As Dictionary(Of String, String)) As Dictionary(Of String, String)
        File.WriteAllText(dir & "doc.indd", doc)
        more("engine") = "InDesign"
        more("InPath") = dir & "doc.indd"
        more("OutPath") = dir & "out.ps"
        Return ConverterRun.Run("InDesignConverter.exe", ConverterRun.WriteParams(dir, more))
    End Function

    <Fact>
    Public Sub ExportsPdfWithNamedPresetOrWithoutUndefinedOne()
        ' Level 1.6 differs from the 1.4 seen when no preset applies, so the header shows the
        ' named preset was used.
        Dim preset As String = addPreset("Press " & Guid.NewGuid().ToString("N"), "1.6")
        Dim dir As String = ConverterRun.NewWorkDir()
        Dim result As Dictionary(Of String, String) = convert(dir, "Annual report", New Dictionary(Of String, String) From {{"InDesignPDFExportName", preset}})
        Assert.Equal("1", result("ErrorStatusCode"))
        Assert.Equal(dir & "out.pdf", result("ResultFilePath"))
        Dim pdf As String = File.ReadAllText(dir & "out.pdf")
        Assert.StartsWith("%PDF-1.6", pdf)
        Assert.Contains("(Annual report) Tj", pdf)

        dir = ConverterRun.NewWorkDir()
        ' An unknown preset does not fail the job: status stays 1, the export uses 1.4, and the
        ' preset name is logged to templog.txt.
        result = convert(dir, "Annual report", New Dictionary(Of String, String) From {{"InDesignPDFExportName", "No such preset"}})
        Assert.Equal("1", result("ErrorStatusCode"))
        Assert.StartsWith("%PDF-1.4", File.ReadAllText(dir & "out.pdf"))
        Assert.Contains("!csInDesignExportPDFUndefinedPreset,No such preset", File.ReadAllText(dir & "templog.txt"))
    End Sub

    <Fact>
    Public Sub FailedLinkUpdateFailsStepOnlyWhenAsked()
        Dim dir As String = ConverterRun.NewWorkDir()
        ' The second line links a file that is absent from the folder. The error gives its name
        ' and its path resolved against that folder.
        Dim doc As String = "Cover" & vbLf & "link: missing.tif"
        Dim result As Dictionary(Of String, String) = convert(dir, doc, New Dictionary(Of String, String) From {
            {"ProcessInDesignLinkUpdate", "true"}, {"InDesignFailOnLinkUpdateError", "true"}})
        ' With InDesignFailOnLinkUpdateError the step fails with -3 and writes no PDF. Without it,
        ' status is 1 and the error is only logged.
        Assert.Equal("-3", result("ErrorStatusCode"))
        Assert.Equal("!csIndesignErrorUpdatingLink,missing.tif," & dir & "missing.tif", result("LastErrorDescription"))
        Assert.False(File.Exists(dir & "out.pdf"))

        dir = ConverterRun.NewWorkDir()
        result = convert(dir, doc, New Dictionary(Of String, String) From {{"ProcessInDesignLinkUpdate", "true"}})
        Assert.Equal("1", result("ErrorStatusCode"))
        Assert.Contains("!csIndesignErrorUpdatingLink,missing.tif", File.ReadAllText(dir & "templog.txt"))
    End Sub

    <Fact>
    Public Sub GetPresetListPrintsPresetNames()
        Dim prefix As String = Guid.NewGuid().ToString("N")
        addPreset(prefix & " A", "1.3")
        addPreset(prefix & " B", "1.5")
        ' -getPresetList runs without a parameter file and prints the preset list to standard
        ' output.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(ConverterRun.BinDir, "InDesignConverter.exe") & """ -getPresetList")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim proc As Process = Process.Start(info)
        ' Output is read to the end before waiting, so a full pipe cannot stall the child process.
        Dim output As String = proc.StandardOutput.ReadToEnd()
        proc.WaitForExit()
        ' The two new presets must appear next to each other, comma-separated, A before B.
        Assert.Matches("InDesignCSPdfPresetList=.*" & prefix & " A," & prefix & " B", output)
    End Sub
End Class
