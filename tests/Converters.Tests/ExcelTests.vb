Imports System.Text.RegularExpressions

''' <summary>
''' 008's Excel jobs, run as the README starts them, on workbooks in the Excel stand-in's XML form.
''' </summary>
Public Class ExcelTests
    ''' <summary>
    ''' Three sheets set the page layout the link tests depend on. Data's row break before row 30
    ''' puts A4 on page 1 and A40 on page 2, with row 1 repeated as the title row. Plain is fitted
    ''' to one page. Notes breaks before row 10, so A12 falls on its second page. The parentheses in
    ''' the title check that they are escaped in the PDF.
    ''' </summary>
    Private Const BOOK As String =
        "<workbook title=""Quarterly (Q3)"" author=""Ann Lee"">" &
        "<worksheet name=""Data"" printTitleRows=""$1:$1""><rowBreak before=""30""/>" &
        "<cell ref=""A1"">Region</cell><cell ref=""A2"">North</cell><cell ref=""A4"">home</cell><cell ref=""A40"">mail</cell>" &
        "<hyperlink ref=""A4"" address=""http://www.example.com/home""/><hyperlink ref=""A40"" address=""mailto:sales@example.com""/></worksheet>" &
        "<worksheet name=""Plain"" zoom=""false""><rowBreak before=""2""/><cell ref=""B2"">7</cell></worksheet>" &
        "<worksheet name=""Notes""><rowBreak before=""10""/><cell ref=""A12"">docs</cell>" &
        "<hyperlink ref=""A12"" address=""http://docs.example.org/x""/></worksheet>" &
        "<chart name=""Chart1"" title=""Totals"" values=""Plain!B2:B2""/></workbook>"

    ''' <summary>
    ''' Working folder of the latest runExcel call; the tests read output files from it after the
    ''' run.
    ''' </summary>
    Private m_dir As String

    ''' <summary>
    ''' Every job uses a fresh folder and the non-default "Refine PS" printer, whose PostScript goes
    ''' to out.ps in that folder. The caller's dictionary is filled in here, and WriteParams adds
    ''' the results file path and dataExchangePath to it.
    ''' </summary>
    Private Function runExcel(ByVal book As String, ByVal inFile As String, ByVal settings As Dictionary(Of String, String)) As Dictionary(Of String, String)
        ConverterRun.AddPrinter("Refine PS")
        m_dir = ConverterRun.NewWorkDir()
        File.WriteAllText(m_dir & inFile, book)
        settings("InPath") = m_dir & inFile
        settings("OutPath") = m_dir & "out.pdf"
        settings("PostscriptPrinterName") = "Refine PS"
        settings("PrinterPortPath") = m_dir & "out.ps"
        Return ConverterRun.Run("MSOfficeConverter.exe", ConverterRun.WriteParams(m_dir, settings))
    End Function

    ''' <summary>Asserts the link's pdfmark is on the page where the stand-in printed the cell's text, around that text.</summary>
    Private Sub assertLink(ByVal ps As String, ByVal uri As String, ByVal page As Integer, ByVal text As String)
        ' Each piece of the split ends with one mark's operands, so the piece holding the URI is
        ' that link's mark. Array.Find gives Nothing when there is none.
        Dim markText As String = Array.Find(Split(ps, "pdfmark"), Function(m) m.Contains("/URI (" & uri & ")"))
        Assert.True(markText IsNot Nothing, "no pdfmark for " & uri)
        ' Groups 1 to 4 are the rectangle's corners and group 5 is the page the mark points to.
        Dim mark As Match = Regex.Match(markText, "/Rect \[ (\S+) (\S+) (\S+) (\S+) \][\s\S]*/SrcPg (\d+)")
        Assert.Equal(page, CInt(mark.Groups(5).Value))
        ' Element 0 is the text before the first page, so index n is page n.
        Dim pageText As String = Regex.Split(ps, "%%Page: ")(page)
        Dim shown As Match = Regex.Match(pageText, "(\S+) (\S+) moveto \(" & text & "\) show")
        Dim x As Double = Val(shown.Groups(1).Value), y As Double = Val(shown.Groups(2).Value)
        ' A landscape page draws in a space turned by "w 0 translate 90 rotate", which maps (x, y)
        ' to (w - y, x). For example, w = 612 and text at (100, 50) give (562, 100).
        Dim turn As Match = Regex.Match(pageText, "(\S+) 0 translate 90 rotate")
        If turn.Success Then
            Dim t As Double = x
            x = Val(turn.Groups(1).Value) - y
            y = t
        End If
        Dim r() As Double = {Val(mark.Groups(1).Value), Val(mark.Groups(2).Value), Val(mark.Groups(3).Value), Val(mark.Groups(4).Value)}
        ' The corners may come in either order, so the bounds are taken with Min and Max.
        Assert.InRange(x, Math.Min(r(0), r(2)), Math.Max(r(0), r(2)))
        Assert.InRange(y, Math.Min(r(1), r(3)), Math.Max(r(1), r(3)))
    End Sub

    <Fact>
    Public Sub PdfJobStagesLegacyWorkbookAndExports()
        ' The legacy .xls input is expected to leave an MSOfficeConverter.xlsx copy in the working
        ' folder before the direct PDF export.
        Dim result = runExcel(BOOK, "book.xls", New Dictionary(Of String, String) From {{"engine", "EXCEL"}, {"UseMsExcelDirectPDFOutput", "true"},
            {"ExcelAttemptClearDialog", "true"}, {"ExcelExportPDFWaitForRenderInMS", "1000"}})
        Assert.Equal("!csStepSuccess", result("LastErrorDescription"))
        Assert.Equal("application/pdf", result("OutFormat"))
        Assert.True(File.Exists(m_dir & "MSOfficeConverter.xlsx"))
        Dim pdf As String = File.ReadAllText(result("ResultFilePath"))
        Assert.StartsWith("%PDF", pdf)
        Assert.Contains("(North) Tj", pdf)
        ' PDF string literals escape parentheses with a backslash.
        Assert.Contains("/Title (Quarterly \(Q3\))", pdf)
    End Sub

    <Fact>
    Public Sub PostScriptJobMarksEachLinkOnItsPage()
        Dim result = runExcel(BOOK, "book.xlsx", New Dictionary(Of String, String) From {
            {"engine", "EXCEL"}, {"ProcessExcelUrlHyperlinks", "true"}, {"ProcessExcelEmailLinks", "true"},
            {"MaxSecondsToWaitToWritePDFMarks", "10"}})
        ' 10 allows one access check of the PostScript file: the marks are written when it succeeds.
        Assert.Equal("!csStepSuccess", result("LastErrorDescription"))
        Assert.Equal("application/postscript", result("OutFormat"))
        ' The workbook's author is passed back in AdditionalData as pdfAuthor.
        Assert.Contains("pdfAuthor=Ann Lee", result("AdditionalData"))
        Dim ps As String = File.ReadAllText(m_dir & "out.ps")
        ' A4 sits above Data's break at row 30, so it is on page 1. A40 is below it, on page 2.
        assertLink(ps, "http://www.example.com/home", 1, "home")
        assertLink(ps, "mailto:sales@example.com", 2, "mail")
        ' Plain, fitted to a page, is page 3 despite its break; Notes prints on pages 4 and 5, with no
        ' title rows of its own.
        assertLink(ps, "http://docs.example.org/x", 5, "docs")
    End Sub

    <Fact>
    Public Sub HtmlJobSavesHtm()
        ' The "EXCEL HTML" engine writes htm_output.htm and keeps each hyperlink as an anchor
        ' around the cell text.
        Dim result = runExcel(BOOK, "book.xlsx", New Dictionary(Of String, String) From {{"engine", "EXCEL HTML"}})
        Assert.Equal("!csStepSuccess", result("LastErrorDescription"))
        Assert.EndsWith("htm_output.htm", result("ResultFilePath"))
        Assert.Contains("<a href=""http://docs.example.org/x"">docs</a>", File.ReadAllText(result("ResultFilePath")))
    End Sub

    ''' <summary>Pages follow the print order of sheets with both kinds of break; zoom and landscape move the
    ''' marks with the text; a sheet fitted to pages gets no marks; a skipped link leaves the step incomplete.</summary>
    <Fact>
    Public Sub LinkPagesAndPlacesFollowPageSetup()
        ' A row break before row 10 and a column break before column D split each sheet into four
        ' pages. Down prints them A1-C9, A10 on, D1-D9, D10 on, which puts a12, d2 and d12 on
        ' pages 2, 3 and 4.
        Dim breaks As String = "<rowBreak before=""10""/><columnBreak before=""4""/><cell ref=""A12"">a12</cell><cell ref=""D2"">d2</cell>"
        Dim grid As String = "<workbook>" &
            "<worksheet name=""Down"">" & breaks & "<cell ref=""D12"">d12</cell><hyperlink ref=""A12"" address=""http://a.example.com""/>" &
            "<cell ref=""A1"">bar</cell><hyperlink ref=""A1"" address=""http://g.example.com/a|b""/>" &
            "<hyperlink ref=""D2"" address=""http://b.example.com""/><hyperlink ref=""D12"" address=""http://c.example.com""/></worksheet>" &
            "<worksheet name=""Over"" order=""overThenDown"" orientation=""landscape"" zoom=""50"">" & breaks &
            "<hyperlink ref=""D2"" address=""http://d.example.com""/><hyperlink ref=""A12"" address=""http://e.example.com""/></worksheet>" &
            "<worksheet name=""Fit"" zoom=""false""><cell ref=""A1"">f</cell><hyperlink ref=""A1"" address=""http://f.example.com""/></worksheet></workbook>"
        ' Only URL links are processed here. Over prints across first, so its d2 and a12 land on
        ' pages 6 and 7.
        Dim result = runExcel(grid, "grid.xlsx", New Dictionary(Of String, String) From {{"engine", "EXCEL"}, {"ProcessExcelUrlHyperlinks", "true"}})
        ' The link with a "|" is skipped, which leaves the step incomplete, with its output.
        Assert.Equal("5", result("ErrorStatusCode"))
        ' The description names the linked cell's text and the rejected character.
        Assert.Equal("!csWordLinkCharacterError,bar,|", result("LastErrorDescription"))
        Assert.Equal("application/postscript", result("OutFormat"))
        Dim ps As String = File.ReadAllText(m_dir & "out.ps")
        assertLink(ps, "http://a.example.com", 2, "a12")
        assertLink(ps, "http://b.example.com", 3, "d2")
        assertLink(ps, "http://c.example.com", 4, "d12")
        ' Over is landscape at 50% zoom, and assertLink undoes the rotation before comparing
        ' places.
        assertLink(ps, "http://d.example.com", 6, "d2")
        assertLink(ps, "http://e.example.com", 7, "a12")
        ' Fit, fitted to a page, gets no pdfmark at all.
        Assert.DoesNotContain("f.example.com", ps)
    End Sub
End Class
