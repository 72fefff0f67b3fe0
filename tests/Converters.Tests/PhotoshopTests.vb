''' <summary>
''' Runs the image converter executable either on a small PNG or on a text file named like one, then
''' checks the PDF it writes and the errors it reports. convert writes the input, adds InPath and
''' OutPath to the caller's dictionary and returns the result values. The tests read the PDF from
''' out.pdf in the work directory.
''' </summary>
Public Class PhotoshopTests
    ' A 4 x 3 orange PNG.
    Private Const OrangePng As String = "iVBORw0KGgoAAAANSUhEUgAAAAQAAAADCAIAAAA7ljmRAAAAEklEQVQI12P8v5QBDpgYGHBwAD5PAaq9OvfXAAAAAElFTkSuQmCC"

    Private Function convert(ByVal dir As String, ByVal more As Dictionary(Of String, String), Optional ByVal image As Boolean = True) As Dictionary(Of String, String)
        If image Then
            File.WriteAllBytes(dir & "in.png", System.Convert.FromBase64String(OrangePng))
        Else
            File.WriteAllText(dir & "in.png", "not an image")
        End If
        ' This changes the caller's dictionary in place, so each test passes a new one.
        more("InPath") = dir & "in.png"
        more("OutPath") = dir & "out.ps"
        Return ConverterRun.Run("PhotoshopCS2Converter.exe", ConverterRun.WriteParams(dir, more))
    End Function

    <Fact>
    Public Sub ConvertsImageToPdfWithItsOptions()
        Dim dir As String = ConverterRun.NewWorkDir()
        Dim result As Dictionary(Of String, String) = convert(dir, New Dictionary(Of String, String) From {
            {"engine", "PhotoshopCS2"}, {"PhotoshopPDFVersion", "1.5"}, {"PhotoshopCSEmbedThumbnails", "true"}, {"OptimizePDF", "true"}})
        Assert.Equal("1", result("ErrorStatusCode"))
        Assert.Equal("application/pdf", result("OutFormat"))
        Dim pdf As String = File.ReadAllText(dir & "out.pdf")
        ' The version, thumbnail and optimize settings show up as the header version, a /Thumb
        ' entry and Flate-compressed streams.
        Assert.StartsWith("%PDF-1.5", pdf)
        Assert.Contains("/Thumb", pdf)
        Assert.Contains("/FlateDecode", pdf)
    End Sub

    <Fact>
    Public Sub OtherPdfVersionSettingGives14()
        Dim dir As String = ConverterRun.NewWorkDir()
        convert(dir, New Dictionary(Of String, String) From {{"engine", "Photoshop"}, {"PhotoshopPDFVersion", "2.0"}})
        Assert.StartsWith("%PDF-1.4", File.ReadAllText(dir & "out.pdf"))
        ' A version it does not accept does not fail the run: the PDF falls back to 1.4, and the
        ' setting error is written to templog.txt.
        Assert.Contains("!csPhotoshopPdfVersionSettingError", File.ReadAllText(dir & "templog.txt"))
    End Sub

    <Fact>
    Public Sub UnreadableImageFailsAsCannotOpen()
        Dim dir As String = ConverterRun.NewWorkDir()
        Dim result As Dictionary(Of String, String) = convert(dir, New Dictionary(Of String, String) From {{"engine", "Photoshop"}}, False)
        Assert.Equal("-3", result("ErrorStatusCode"))
        ' StartsWith allows more text after the error name.
        Assert.StartsWith("!csPhotoshopCannotOpenFileError", result("LastErrorDescription"))
    End Sub
End Class
