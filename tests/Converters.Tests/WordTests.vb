Imports MSOfficeConverter
Imports System.IO.Compression
Imports <xmlns:w="http://schemas.openxmlformats.org/wordprocessingml/2006/main">
Imports <xmlns:r="http://schemas.openxmlformats.org/officeDocument/2006/relationships">

''' <summary>Office files for the 008 tests: a package of XML parts, as Office writes them.</summary>
Public Module OfficeFiles
    ''' <summary>
    ''' Writes an Office package from pairs of arguments, each a part path inside the package
    ''' followed by its content, and zips them into the given file. Each content is written with
    ''' ToString, so a string part goes in as it is and an XML literal goes in as its markup. An odd
    ''' count of arguments fails at the missing content. Paths are joined by plain concatenation, so
    ''' the work directory must end in a separator.
    ''' </summary>
    Public Sub WritePackage(ByVal file As String, ByVal ParamArray parts() As Object)
        ' The parts are staged in a fresh work directory of their own, so the zip written to the
        ' caller's file never lands inside the folder being zipped.
        Dim dir As String = ConverterRun.NewWorkDir()
        For i As Integer = 0 To parts.Length - 1 Step 2
            ' Creates the part's folder, such as the word or docProps folder, before the write,
            ' which would otherwise fail on a folder that does not exist yet.
            Directory.CreateDirectory(Path.GetDirectoryName(dir & CStr(parts(i))))
            IO.File.WriteAllText(dir & CStr(parts(i)), parts(i + 1).ToString())
        Next
        ' Entry names come from paths relative to the staging folder, so "word/document.xml"
        ' becomes that entry in the package.
        ZipFile.CreateFromDirectory(dir, file)
    End Sub

    ''' <summary>
    ''' Title and author go in as the title and creator elements; the PostScript test expects them
    ''' back in AdditionalData as pdfTitle and pdfAuthor.
    ''' </summary>
    Public Function CoreProperties(ByVal title As String, ByVal author As String) As String
        Return "<cp:coreProperties xmlns:cp=""http://schemas.openxmlformats.org/package/2006/metadata/core-properties"" xmlns:dc=""http://purl.org/dc/elements/1.1/"">" &
               "<dc:title>" & title & "</dc:title><dc:creator>" & author & "</dc:creator></cp:coreProperties>"
    End Function

    ''' <summary>
    ''' Takes id and target in pairs; every relationship gets the same placeholder type and is
    ''' marked External, which is what the document's r:id hyperlinks resolve through.
    ''' </summary>
    Public Function Relationships(ByVal ParamArray idTargets() As String) As String
        Dim rels As String = "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">"
        For i As Integer = 0 To idTargets.Length - 1 Step 2
            rels &= "<Relationship Id=""" & idTargets(i) & """ Type=""t"" Target=""" & idTargets(i + 1) & """ TargetMode=""External""/>"
        Next
        Return rels & "</Relationships>"
    End Function

    ''' <summary>
    ''' Runs the converter with the caller's values plus three output settings, and returns the
    ''' result values it reports. It writes into the caller's dictionary, so a dictionary reused for
    ''' a second run keeps these keys and any earlier additions.
    ''' </summary>
    Public Function Mso(ByVal dir As String, ByVal values As Dictionary(Of String, String)) As Dictionary(Of String, String)
        values("OutPath") = dir & "out.pdf"
        values("PostscriptPrinterName") = "Refine PS"
        values("PrinterPortPath") = dir & "out.ps"
        ' The parameter file is written into the same work directory as the outputs, and the run's
        ' results come back as a dictionary of named values.
        Return ConverterRun.Run("MSOfficeConverter.exe", ConverterRun.WriteParams(dir, values))
    End Function
End Module

Public Class WordTests
    ''' <summary>A heading, a TOC entry, a web and a mail link, a footnote, the heading's bookmark on the last
    ''' line of page 1 (a page of 4 lines) and a comment.</summary>
    Private Function writeDocx(ByVal dir As String) As String
        ' Lines of the body in order: Intro, the TOC entry, the link line, the Details heading,
        ' then the commented line. With four lines to a page, the commented line starts page 2 and
        ' the footnote follows on page 2's second line. The bottom margin is in twentieths of a
        ' point and is what limits page 1 to four lines.
        Dim body = <w:document><w:body>
                       <w:p><w:pPr><w:pStyle w:val="Heading1"/></w:pPr><w:r><w:t>Intro</w:t></w:r></w:p>
                       <w:p><w:hyperlink w:anchor="_Toc1"><w:r><w:t>Details entry</w:t></w:r></w:hyperlink></w:p>
                       <w:p><w:r><w:t>See </w:t></w:r><w:hyperlink r:id="rId1"><w:r><w:t>the site</w:t></w:r></w:hyperlink>
                           <w:r><w:t> or </w:t></w:r><w:hyperlink r:id="rId2"><w:r><w:t>mail</w:t></w:r></w:hyperlink>
                           <w:r><w:footnoteReference w:id="2"/></w:r></w:p>
                       <w:p><w:pPr><w:pStyle w:val="Heading2"/></w:pPr><w:bookmarkStart w:id="1" w:name="_Toc1"/><w:r><w:t>Details</w:t></w:r></w:p>
                       <w:p><w:commentRangeStart w:id="0"/><w:r><w:t>Commented</w:t></w:r><w:commentRangeEnd w:id="0"/></w:p>
                       <w:sectPr><w:pgMar w:bottom="13320"/></w:sectPr>
                   </w:body></w:document>
        ' The footnote id 2 and comment id 0 match the footnoteReference and the comment range in
        ' the body, and rId1 and rId2 match the two hyperlinks' r:id values.
        WritePackage(dir & "in.docx", "word/document.xml", body,
                     "word/_rels/document.xml.rels", Relationships("rId1", "http://www.example.com/a", "rId2", "mailto:a@example.com"),
                     "word/footnotes.xml", <w:footnotes><w:footnote w:id="2"><w:p><w:r><w:t>Note</w:t></w:r></w:p></w:footnote></w:footnotes>,
                     "word/comments.xml", <w:comments><w:comment w:id="0" w:author="Ann"><w:p><w:r><w:t>Check</w:t></w:r></w:p></w:comment></w:comments>,
                     "docProps/core.xml", CoreProperties("Report", "Bob"))
        Return dir & "in.docx"
    End Function

    <Fact>
    Public Sub WordPdfStagesLegacyDocAsDocx()
        Dim dir As String = ConverterRun.NewWorkDir()
        ' A plain-text file with a .doc name; the test expects a staged .docx copy and the direct
        ' PDF output rather than OutPath.
        File.WriteAllText(dir & "in.doc", "First line" & vbLf & "Second line")
        Dim result = Mso(dir, New Dictionary(Of String, String) From {{"engine", "WORD"}, {"InPath", dir & "in.doc"}, {"UseMsWordDirectPDFOutput", "true"}})
        Assert.Equal("1", result("ErrorStatusCode"))
        ' With UseMsWordDirectPDFOutput the result file is pdf_output.pdf in the work directory,
        ' not the out.pdf set by Mso.
        Assert.Equal(dir & "pdf_output.pdf", result("ResultFilePath"))
        Assert.Contains("(Second line) Tj", File.ReadAllText(dir & "pdf_output.pdf"))
        Assert.True(File.Exists(dir & "MSOfficeConverter.docx"))
    End Sub

    <Fact>
    Public Sub WordPostScriptGetsLinkMarksAndDocInfo()
        ' The printer must exist before the run, since Mso names it as the PostScript printer.
        ConverterRun.AddPrinter("Refine PS")
        Dim dir As String = ConverterRun.NewWorkDir()
        Dim result = Mso(dir, New Dictionary(Of String, String) From {{"engine", "WORD"}, {"InPath", writeDocx(dir)}, {"ProcessWordUrlHyperlinks", "true"},
                                                                   {"WordAttemptClearDialog", "true"}, {"WaitTimeBeforeWordPrint", "1"}})
        Assert.Equal("1", result("ErrorStatusCode"))
        Assert.Equal("application/postscript", result("OutFormat"))
        Dim ps As String = File.ReadAllText(dir & "out.ps")
        Assert.Contains("(See the site or mail1) show", ps)
        ' The rectangle follows 6 points per character from a left edge of 72: "See " spans 72 to
        ' 96 and "the site" 96 to 144, on the third line, 684 to 696.
        Assert.Contains("[ /Rect [ 96 684 144 696 ]", ps)
        Assert.Contains("/URI (http://www.example.com/a)", ps)
        ' Only URL links were asked for, so the mail link gets no mark.
        Assert.DoesNotContain("mailto", ps)
        ' VB strings have no escapes, so this looks for the literal characters backslash, r,
        ' backslash, n after the value.
        Assert.Contains("pdfTitle=Report\r\n", result("AdditionalData"))
        Assert.Contains("pdfAuthor=Bob\r\n", result("AdditionalData"))
    End Sub

    <Fact>
    Public Sub WordHtmlAndWebArchive()
        Dim dir As String = ConverterRun.NewWorkDir()
        Dim values As New Dictionary(Of String, String) From {{"engine", "WORD HTML"}, {"InPath", writeDocx(dir)}}
        Dim result = Mso(dir, values)
        Assert.Equal("text/htm", result("OutFormat"))
        Assert.Contains("<a href=""http://www.example.com/a"">the site</a>", File.ReadAllText(dir & "htm_output.htm"))
        ' The same dictionary already holds the output keys from the first run; adding this flag
        ' switches the output to a web archive.
        values("WordSaveAsMhtml") = "true"
        result = Mso(dir, values)
        Assert.Equal("message/rfc822", result("OutFormat"))
        Assert.Equal(dir & "mht_output.mht", result("ResultFilePath"))
        Assert.StartsWith("MIME-Version: 1.0", File.ReadAllText(dir & "mht_output.mht"))
    End Sub

    <Fact>
    Public Sub UnknownEngineIsAConfigError()
        Dim dir As String = ConverterRun.NewWorkDir()
        ' The input file is never written; the test expects only the engine configuration error
        ' description.
        Dim result = Mso(dir, New Dictionary(Of String, String) From {{"engine", "WORDPERFECT"}, {"InPath", dir & "in.doc"}})
        Assert.Equal("!csNativeEngineConfigError", result("LastErrorDescription"))
    End Sub

    ''' <summary>
    ''' Drives the link pass directly through Word interop on the test document, with every link
    ''' kind on or only URL links, and returns the PostScript file with the marks appended. The link
    ''' flags are shared statics, so they are set here after init and carry into later code until
    ''' reset.
    ''' </summary>
    Private Function linksOf(ByVal dir As String, ByVal allKinds As Boolean) As String
        Dim helper As New ConversionHelper()
        OfficeHyperlinkUtils.init(helper)
        OfficeHyperlinkUtils.g_doUrlHyperLinks = True
        OfficeHyperlinkUtils.g_doEmailLinks = allKinds
        OfficeHyperlinkUtils.g_doBookmarkLinks = allKinds
        Dim word As New Microsoft.Office.Interop.Word.Application()
        word.Documents.Open(writeDocx(dir))
        ' wordLinksToPDF appends its marks to an existing file, so the file is seeded with a
        ' header first.
        File.WriteAllText(dir & "out.ps", "%!PS")
        Dim links As New WordLinks(helper)
        links.m_wrdobj = word
        links.m_doTOCLinks = allKinds
        links.m_doHeadingLinks = allKinds
        links.m_doFootEndNoteLinks = allKinds
        links.m_doPDFnotes = allKinds
        links.wordLinksToPDF(dir & "out.ps")
        Return File.ReadAllText(dir & "out.ps")
    End Function

    <Fact>
    Public Sub WordLinksFindsEveryKindOfLink()
        Dim ps As String = linksOf(ConverterRun.NewWorkDir(), True)
        ' the TOC entry (line 2) jumps to the Details heading, line 4: 792 - 72 - 3 * 12
        Assert.Contains("[ /Rect [ 72 696 150 708 ]", ps)
        Assert.Contains("/View [ /FitH 684 ]", ps)
        Assert.Contains("/URI (mailto:a@example.com)", ps)
        ' the footnote mark after "mail" jumps to the note after the body, line 6: page 2's second line
        Assert.Contains("/View [ /FitH 708 ]", ps)
        Assert.Contains("/Contents (Check)", ps)
        Assert.Contains("/Title (Ann)", ps)
        ' Intro has a count of 1 because the level-2 Details heading sits under it in the outline.
        Assert.Contains("[ /Title (Intro) /Count 1 /Page 1 /View [ /FitH 720 ] /OUT pdfmark", ps)
        Assert.Contains("[ /Title (Details) /Page 1 /View [ /FitH 684 ] /OUT pdfmark", ps)
    End Sub
End Class

Public Class OfficeHyperlinkUtilsTests
    ''' <summary>
    ''' Carries just Address and SubAddress, the two values the cases below vary.
    ''' </summary>
    Private Class FakeLink
        Public Property Address As String
        Public Property SubAddress As String
    End Class

    ''' <summary>
    ''' Returns the helper so a test can read the result message that validateURL writes.
    ''' </summary>
    Private Function newHelper() As ConversionHelper
        Dim helper As New ConversionHelper()
        OfficeHyperlinkUtils.init(helper)
        Return helper
    End Function

    <Fact>
    Public Sub ShouldProcessLinkFollowsTheFlagsByLinkType()
        newHelper()
        OfficeHyperlinkUtils.g_doUrlHyperLinks = False
        OfficeHyperlinkUtils.g_doEmailLinks = False
        OfficeHyperlinkUtils.g_doUncLinks = False
        OfficeHyperlinkUtils.g_doBookmarkLinks = False
        Dim target As String = ""
        Dim kind As Integer
        ' An empty address with a subaddress starting "_Toc" is a TOC link and is processed even
        ' with every flag off. Any other subaddress is an internal link and is skipped.
        Assert.True(OfficeHyperlinkUtils.shouldProcessLink(New FakeLink With {.Address = "", .SubAddress = "_Toc5"}, target, kind))
        Assert.Equal(OfficeHyperlinkUtils.TOC_LINK, kind)
        Assert.False(OfficeHyperlinkUtils.shouldProcessLink(New FakeLink With {.Address = "", .SubAddress = "mark"}, target, kind))
        Assert.Equal(OfficeHyperlinkUtils.INTERNAL_LINK, kind)
        Assert.False(OfficeHyperlinkUtils.shouldProcessLink(New FakeLink With {.Address = "\\srv\share", .SubAddress = ""}, target, kind))
        Assert.Equal(OfficeHyperlinkUtils.UNC_LINK, kind)
        Assert.False(OfficeHyperlinkUtils.shouldProcessLink(New FakeLink With {.Address = "mailto:a@b.c", .SubAddress = ""}, target, kind))
        Assert.Equal(OfficeHyperlinkUtils.EMAIL_LINK, kind)
        OfficeHyperlinkUtils.g_doUrlHyperLinks = True
        ' With a subaddress, the target returned through the ByRef argument is the address, then
        ' "#", then the subaddress.
        Assert.True(OfficeHyperlinkUtils.shouldProcessLink(New FakeLink With {.Address = "www.example.org", .SubAddress = "part"}, target, kind))
        Assert.Equal(OfficeHyperlinkUtils.URL_LINK, kind)
        Assert.Equal("www.example.org#part", target)
        ' A JavaScript address is skipped even though URL links are now on.
        Assert.False(OfficeHyperlinkUtils.shouldProcessLink(New FakeLink With {.Address = "JavaScript:go()", .SubAddress = ""}, target, kind))
        Assert.Equal(OfficeHyperlinkUtils.JAVASCRIPT_LINK, kind)
    End Sub

    <Fact>
    Public Sub ValidateUrlRejectsBadCharactersAndEscapesParentheses()
        Dim helper As ConversionHelper = newHelper()
        Dim url As String = "(x"
        ' A leading "(" is rejected; the expected message names the character where the other
        ' cases name the selection text.
        Assert.False(OfficeHyperlinkUtils.validateURL(url, "sel", OfficeHyperlinkUtils.URL_LINK))
        Assert.Equal("!csWordLinkCharacterError,(,(", helper.m_results.m_resultMsg)
        url = "http://a.com/x\y"
        Assert.False(OfficeHyperlinkUtils.validateURL(url, "sel", OfficeHyperlinkUtils.URL_LINK))
        Assert.Equal("!csWordLinkCharacterError,sel,\", helper.m_results.m_resultMsg)
        ' The literal holds four backslashes; the UNC link passes and its parentheses come back
        ' escaped as "\(" and "\)".
        url = "\\\\srv\a(1)"
        Assert.True(OfficeHyperlinkUtils.validateURL(url, "sel", OfficeHyperlinkUtils.UNC_LINK))
        Assert.Equal("\\\\srv\a\(1\)", url)
        url = "_Toc(1)"
        ' TOC targets keep their parentheses as they are.
        Assert.True(OfficeHyperlinkUtils.validateURL(url, "sel", OfficeHyperlinkUtils.TOC_LINK))
        Assert.Equal("_Toc(1)", url)
    End Sub

    <Fact>
    Public Sub CreateHyperlinkPDFMarksAppendsValidLinksOnly()
        newHelper()
        Dim ps As String = ConverterRun.NewWorkDir() & "out.ps"
        File.WriteAllText(ps, "%!PS")
        Dim links(2) As OfficeHyperlinkUtils.CoordinatesType
        links(0) = New OfficeHyperlinkUtils.CoordinatesType With {.Valid = True, .x1 = 1, .y1 = 2, .x2 = 3, .y2 = 4, .linkpg = 1, .linkType = OfficeHyperlinkUtils.INTERNAL_LINK, .DocTargetPg = 2, .DocTargetPos = 700}
        links(1) = New OfficeHyperlinkUtils.CoordinatesType With {.Valid = False, .target = "http://skipped", .linkType = OfficeHyperlinkUtils.URL_LINK}
        links(2) = New OfficeHyperlinkUtils.CoordinatesType With {.Valid = True, .target = "comment", .contents = "Note", .linkpg = 3}
        ' A count of 0 appends nothing, so the file keeps only its header.
        OfficeHyperlinkUtils.createHyperlinkPDFMarks(links, 0, ps)
        Assert.Equal("%!PS", File.ReadAllText(ps))
        ' All three entries are offered; the invalid one is skipped, and the output starts on a
        ' new line after the existing header.
        OfficeHyperlinkUtils.createHyperlinkPDFMarks(links, 3, ps)
        Dim text As String = File.ReadAllText(ps)
        Assert.StartsWith("%!PS" & Environment.NewLine & "[ /Rect [ 1 2 3 4 ]", text)
        ' The internal link jumps to its target page and position: page 2 at FitH 700.
        Assert.Contains("/Page 2" & Environment.NewLine & "  /View [ /FitH 700 ]" & Environment.NewLine & "  /LNK pdfmark", text)
        Assert.DoesNotContain("skipped", text)
        ' The entry with the target "comment" is written with its contents text.
        Assert.Contains("/Contents (Note)", text)
    End Sub
End Class
