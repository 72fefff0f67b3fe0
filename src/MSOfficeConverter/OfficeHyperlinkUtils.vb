' Turns Office hyperlink objects into PostScript pdfmark annotations and gathers document
' properties for the PDF header, with small registry and version helpers alongside. init stores
' the shared helper and reads the settings, and has to run before any method that touches
' m_helper. shouldProcessLink classifies and normalises each address through getHyperlinkLinkType
' and filters it by the g_do switches. validateURL rejects or escapes the address, and
' createHyperlinkPDFMarks appends one pdfmark per valid entry to the PostScript file through
' createPDFMark. Problems go through setConversionResultsForBadHyperlink, which marks the
' conversion incomplete only when the setting allows it.
Imports System.IO
Imports Microsoft.Win32
Imports Microsoft.Win32.RegistryHive

Module OfficeHyperlinkUtils
    ''' <summary>
    ''' Set only by init; its binder supplies settings and its results object collects errors and
    ''' extra header data.
    ''' </summary>
    Private m_helper As ConversionHelper

    'General Hyperlink Types
    Public Const NOTSET_LINK As Integer = -99
    ''' <summary>
    ''' Values stored in CoordinatesType.linkType and compared by createPDFMark. NOTSET_LINK marks
    ''' an unclassified link or a failed classification.
    ''' </summary>
    Public Const URL_LINK As Integer = 1
    Public Const INTERNAL_LINK As Integer = 2  'internal bookmark within document
    Public Const RELATIVE_LINK As Integer = 3  'link to diff docunent on disk
    Public Const TOC_LINK As Integer = 4
    Public Const JAVASCRIPT_LINK As Integer = 5
    Public Const UNC_LINK As Integer = 6
    Public Const EMAIL_LINK As Integer = 7

    ' Control what kinds of hyperlinks are created
    Public g_doUrlHyperLinks As Boolean
    ''' <summary>
    ''' Read only by shouldProcessLink; g_doUrlHyperLinks also decides relative links.
    ''' </summary>
    Public g_doUncLinks As Boolean
    Public g_doBookmarkLinks As Boolean
    Public g_doEmailLinks As Boolean

    ''' <summary>
    ''' The True argument makes any use of this field a compile error, not just a warning.
    ''' </summary>
    <Obsolete("g_doOfficeSetInfoClose is now obsolete. Under .Net we do not need the crazy open/edit/save stuff", True)>
    Public g_doOfficeSetInfoClose As Boolean

    'Config options
    Private m_showHyperlinkBox As Boolean
    Private m_displayPSOrigin As Boolean
    Private m_allowSkippedLinkToCauseIncomplete As Boolean
    Private m_encodePartOfUrlParameters As Boolean
    Private m_secondsToWaitForPsLock As Integer

    ''' <summary>
    ''' Written as the /Title of comment annotations in createPDFMark.
    ''' </summary>
    Public m_pdfauthor As String

    ''' <summary>
    ''' Reads every setting once; later calls see only these cached values, so a changed setting
    ''' needs another init.
    ''' </summary>
    Public Sub init(ByRef helper As ConversionHelper)
        m_helper = helper
        m_showHyperlinkBox = m_helper.m_binder.getBoolSetting("ShowHyperlinkBox", False)
        m_displayPSOrigin = m_helper.m_binder.getBoolSetting("DisplayPSOrigin", False)
        m_allowSkippedLinkToCauseIncomplete = m_helper.m_binder.getBoolSetting("AllowSkippedHyperlinkToCauseIncomplete", True)
        m_encodePartOfUrlParameters = m_helper.m_binder.getBoolSetting("EncodePartOfUrlParameters", False)
        m_secondsToWaitForPsLock = m_helper.m_binder.getIntSetting("MaxSecondsToWaitToWritePDFMarks", 30)
        ' The quotient is converted back to Integer with banker's rounding, so 30 gives 3, 25
        ' gives 2 and 35 gives 4. The stored number is a count of access checks in
        ' createHyperlinkPDFMarks, not seconds.
        m_secondsToWaitForPsLock = m_secondsToWaitForPsLock / 10
    End Sub

    ''' <summary>
    ''' One annotation: the rectangle x1,y1,x2,y2 on page linkpg, plus either a target address or a
    ''' target page and FitH position. Entries with Valid False are skipped when writing.
    ''' </summary>
    Public Structure CoordinatesType
        Dim Valid As Boolean
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer
        Dim linkpg As Integer
        Dim target As String
        Dim linkType As Integer
        Dim DocTargetPg As Integer
        Dim DocTargetPos As Integer
        Dim contents As String
    End Structure

    '  Create hyperlinks in pdf files
    Private Sub createPDFMark(ByRef fwriter As StreamWriter,
                              ByVal px1 As String,
                              ByVal py1 As String,
                              ByVal px2 As String,
                              ByVal py2 As String,
                              ByVal pSrcPg As String,
                              ByVal pURL As String,
                              ByVal plinktype As Integer,
                              ByVal pDocTargetPos As String,
                              ByVal pDocTargetPg As String,
                              ByVal pcontents As String)

        ' pURL and pcontents go inside PostScript ( ) strings unchanged, so any escaping must
        ' already be done, as validateURL and removeCharacters do.
        fwriter.WriteLine("[ /Rect [ " + px1 + " " + py1 + " " + px2 + " " + py2 + " ]")

        ' The literal target "comment" produces a text annotation whatever plinktype holds.
        If (pURL = "comment") Then
            fwriter.WriteLine("  /Contents (" + pcontents + ")")
            fwriter.WriteLine("  /Title (" + m_pdfauthor + ")")
            fwriter.WriteLine("  /SrcPg " + pSrcPg)
            fwriter.WriteLine("/ANN pdfmark")
            Exit Sub
        Else
            If m_showHyperlinkBox Then
                fwriter.WriteLine("  /Border [ 0 0 1 ]")
            Else
                fwriter.WriteLine("  /Border [ 0 0 0 ]")
            End If

            fwriter.WriteLine("  /Color [ 0 0 0 ]")
            fwriter.WriteLine("  /H /N")
            fwriter.WriteLine("  /InvisibleRect /I")
            fwriter.WriteLine("  /SrcPg " + pSrcPg)

            ' Internal and TOC links become /LNK jumps to a page and vertical position. The other
            ' types become link annotations with a URI, Launch or JavaScript action.
            If (plinktype = INTERNAL_LINK Or plinktype = TOC_LINK) Then
                fwriter.WriteLine("  /Page " + pDocTargetPg)
                fwriter.WriteLine("  /View [ /FitH " + pDocTargetPos + " ]")
                fwriter.WriteLine("  /LNK pdfmark")
            ElseIf (plinktype = URL_LINK Or plinktype = EMAIL_LINK) Then
                fwriter.WriteLine("  /Action << /Subtype /URI /URI (" + pURL + ") >>")
                fwriter.WriteLine("  /Subtype /Link")
                fwriter.WriteLine("/ANN pdfmark")
            ElseIf (plinktype = RELATIVE_LINK Or plinktype = UNC_LINK) Then
                fwriter.WriteLine("  /Action /Launch")
                fwriter.WriteLine("  /File (" + pURL + ")")
                fwriter.WriteLine("  /Subtype /Link")
                fwriter.WriteLine("/ANN pdfmark")
            ElseIf (plinktype = JAVASCRIPT_LINK) Then
                fwriter.WriteLine("  /Action << /Subtype /JavaScript /JS (" + pURL + ") >>")
                fwriter.WriteLine("  /Subtype /Link")
                fwriter.WriteLine("/ANN pdfmark")
            Else
                ' Here the /Rect and border lines are already written but no pdfmark operator line
                ' follows.
                Console.WriteLine("Incomplete PDFMark written")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False at the first rejected character and reports it. On success, url (ByRef) gets
    ''' its parentheses backslash-escaped for URL, UNC, relative and email links, so "a(b)" becomes
    ''' "a\(b\)".
    ''' </summary>
    Public Function validateURL(ByRef url As String, ByVal selText As String, ByVal linkType As Integer) As Boolean
        '  doing these next characters will affect the application and we don't want that.
        '  The "(" and ")" characters will be handled with our borderline solution.
        Dim tempChar As String
        Dim i As Integer
        Dim badChars As String = vbTab & """>^{}<[]`|'"
        ' UNC and email addresses may keep backslashes; getHyperlinkLinkType gives UNC paths a
        ' leading "\\\\".
        If Not linkType = UNC_LINK And Not linkType = EMAIL_LINK Then badChars = badChars & "\"
        ' These are the two characters that removeCharacters maps to a double and a single quote.
        If linkType <> INTERNAL_LINK Then badChars = badChars & Chr(&H94) & Chr(&H92)
        validateURL = True 'default value returned.
        tempChar = Mid(url, 1, 1)
        ' A leading "(" is reported with "(" in place of the selected text.
        If tempChar = "(" Then
            validateURL = False
            setConversionResultsForBadHyperlink("!csWordLinkCharacterError,(," & tempChar)
            Exit Function
            'else check for other special characters in the string.
        Else
            ' When several bad characters occur, the one earliest in badChars is reported.
            For i = 1 To Len(badChars) 'this might not be the most efficient method but it does the job.
                tempChar = Mid(badChars, i, 1)
                If InStr(url, tempChar) > 0 Then
                    validateURL = False
                    setConversionResultsForBadHyperlink("!csWordLinkCharacterError," & selText & "," & tempChar)
                    Exit Function
                End If
            Next i
            ' Escaping runs after the character checks, so the added backslashes never trip the
            ' backslash test.
            If (linkType = URL_LINK Or linkType = UNC_LINK Or linkType = RELATIVE_LINK Or linkType = EMAIL_LINK) Then
                'now need to find escape special characters
                url = escapeCharacters("\", "(", url)
                url = escapeCharacters("\", ")", url)
            End If
        End If ' end if tempChar = "(" line
    End Function

    Public Sub createHyperlinkPDFMarks(ByRef links() As CoordinatesType, ByVal count As Integer, ByVal psFile As String)
        Dim psFileAccessible As Boolean
        Dim accessChecks As Integer = 0
        Dim i As Integer

        ' Each pass makes a single isFileAccessible call and the loop stops at the first success.
        ' With the default setting of 30 there are at most 3 checks.
        While Not psFileAccessible = True And accessChecks < m_secondsToWaitForPsLock
            psFileAccessible = FileUtils.isFileAccessible(psFile)
            accessChecks += 1
        End While

        ' Writing goes ahead only when access was gained, also on the last allowed check. With a
        ' limit of 0 the loop never runs, and the failure is logged.
        If psFileAccessible Then
            ' With a count of 0 the file is not opened and nothing is reported.
            If (count > 0) Then
                Dim currentFS As FileStream = Nothing
                Dim sw As StreamWriter = Nothing

                Try
                    ' Append keeps the existing PostScript and adds the marks after it;
                    ' FileShare.None keeps other openers out while writing.
                    currentFS = New FileStream(psFile, FileMode.Append, FileAccess.Write, FileShare.None)
                    sw = New StreamWriter(currentFS)

                    ' Starts the marks on a fresh line even if the file does not end with a
                    ' newline.
                    sw.WriteLine()

                    If m_displayPSOrigin Then
                        ' Debug marker: a 25 by 25 link box at the page origin on page 1, so its
                        ' placement can be seen.
                        createPDFMark(sw, "0", "0", "25", "25", "1", "http://www.vendor.example", URL_LINK, "1", "1", "")
                    End If
                    '  Loop through all hyperlinks found and write to PDFMark file.
                    For i = 0 To count - 1
                        ' Only the first count entries are read. A count larger than the array
                        ' throws, which the Catch reports as a write failure.
                        If links(i).Valid Then createPDFMark(sw, CStr(links(i).x1), CStr(links(i).y1), CStr(links(i).x2), CStr(links(i).y2), CStr(links(i).linkpg), links(i).target, links(i).linkType, CStr(links(i).DocTargetPos), CStr(links(i).DocTargetPg), links(i).contents)
                    Next i
                    sw.Flush()
                Catch ex As Exception
                    Console.WriteLine(ex.ToString)
                    ' After an exception, marks written before it have still been appended and may
                    ' be flushed on close.
                    setConversionResultsForBadHyperlink("!csCannotWritePDFMarks")
                Finally
                    If ((IsNothing(currentFS) = False) AndAlso currentFS.CanWrite) Then
                        ' The writer is closed before the stream it wraps.
                        sw.Close()
                        currentFS.Close()
                    End If
                End Try
            End If
        Else
            ' An inaccessible file is only logged; the conversion results are not marked
            ' incomplete here.
            CommunicationUtils.writeLogEntry("!csCannotWritePDFMarks")
        End If
    End Sub

    Public Sub setConversionResultsForBadHyperlink(errorMsg As String)
        Console.WriteLine(errorMsg)

        ' The setting defaults to True in init, so by default every skipped or bad link marks the
        ' conversion incomplete.
        If (m_allowSkippedLinkToCauseIncomplete) Then
            m_helper.m_results.setIncomplete(errorMsg)
        End If
    End Sub

    ''' <summary>
    ''' address and linkType are outputs filled by getHyperlinkLinkType even when the result is
    ''' False. JavaScript and unclassified links are never processed, and TOC links are never
    ''' filtered.
    ''' </summary>
    Public Function shouldProcessLink(linkObj As Object, ByRef address As String, ByRef linkType As Integer) As Boolean
        Dim result As Boolean = True

        linkType = getHyperlinkLinkType(linkObj, address)
        If (linkType = JAVASCRIPT_LINK Or linkType = NOTSET_LINK) Then
            result = False
        ElseIf g_doUrlHyperLinks = False And (linkType = URL_LINK Or linkType = RELATIVE_LINK) Then
            result = False
            Console.WriteLine("skipping URL Link")
        ElseIf g_doEmailLinks = False And (linkType = EMAIL_LINK) Then
            result = False
            Console.WriteLine("skipping email link")
        ElseIf g_doUncLinks = False And (linkType = UNC_LINK) Then
            result = False
            Console.WriteLine("skipping UNC Link")
        ElseIf g_doBookmarkLinks = False And (linkType = INTERNAL_LINK) Then
            result = False
            Console.WriteLine("skipping internal Link")
        End If
        Return result
    End Function

    '  (needs to be in an OfficeUtils module)
    Private Function getHyperlinkLinkType(hyperlink As Object, ByRef addr As String) As Integer
        ' Order of tests decides the type: an empty Address means a bookmark, then mailto:, then
        ' "javascript" anywhere, then a leading "\\", then web-like text, else relative.
        ' "..\a.doc" stays relative, but "docs\a.doc" ends as URL_LINK at the relative check
        ' further down.
        Try
            Dim linkType As Integer = NOTSET_LINK
            Dim caption As String
            Dim sStart As String

            addr = hyperlink.address
            '  Determine the type of link this is (url, bookmark, unc,..).

            If (addr = "") Then 'link is in Word toc
                ' Bookmark links carry their target only in SubAddress; Word TOC bookmarks begin
                ' with "_Toc".
                addr = hyperlink.SubAddress
                sStart = Mid(addr, 1, 4)
                If (sStart = "_Toc") Then
                    linkType = TOC_LINK
                Else
                    linkType = INTERNAL_LINK
                End If
            End If

            If (linkType = NOTSET_LINK) Then
                ' The mailto: prefix test is case-sensitive, while the javascript test ignores
                ' case.
                If (Mid(addr, 1, 7) = "mailto:") Then
                    linkType = EMAIL_LINK
                Else
                    If (InStr(LCase(addr), "javascript") > 0) Then
                        linkType = JAVASCRIPT_LINK
                    Else
                        If (Mid(addr, 1, 2) = "\\") Then
                            linkType = UNC_LINK
                            ' The two leading backslashes are dropped, the rest is converted, and
                            ' four backslashes are put back, which a PostScript string reads as
                            ' two.
                            Dim skipStr As String = FileUtils.convertToJavaStylePath(Mid(addr, 3))
                            addr = "\\\\" & skipStr
                        Else
                            ' These are substring tests, so "report.company.doc" matches ".com"
                            ' and is treated as a URL.
                            If ((Mid(addr, 1, 7) = "http://") Or
                                (Mid(addr, 1, 4) = "www.") Or
                                (InStr(addr, ".com") > 0) Or
                                (InStr(addr, ".org") > 0) Or
                                (InStr(addr, ".gov") > 0) Or
                                (InStr(addr, ".edu") > 0)) Then
                                linkType = URL_LINK
                            Else
                                linkType = RELATIVE_LINK
                            End If
                        End If
                    End If
                End If
            End If

            'dig for Visio Related Link Info
            If (linkType = URL_LINK Or linkType = RELATIVE_LINK) Then
                caption = hyperlink.SubAddress
                If (Len(caption) > 0) Then
                    addr = addr & "#" & caption
                End If
                Dim visioExtraInfo As String = getVisioHyperlinkExtraInfo(hyperlink)
                If Len(visioExtraInfo) > 0 Then
                    addr = addr & "?" & visioExtraInfo
                End If

                ' Relative status survives only when the finished address starts with ".", so
                ' plain file names are treated as URLs.
                If linkType = RELATIVE_LINK Then
                    If Mid(addr, 1, 1) <> "." Then
                        linkType = URL_LINK
                    End If
                End If

                ' Only dots after the first "?" are encoded: "x.com/p?v=1.5" becomes
                ' "x.com/p?v=1%2E5".
                If m_encodePartOfUrlParameters And linkType = URL_LINK Then
                    Dim questionMarkIndex As Integer = InStr(addr, "?")
                    If questionMarkIndex > 0 Then
                        Dim startOfUrl As String = Mid(addr, 1, questionMarkIndex - 1)
                        Dim urlParameters As String = Mid(addr, questionMarkIndex + 1)
                        urlParameters = Replace(urlParameters, ".", "%2E") 'only for now; just to encode the decimal
                        addr = startOfUrl & "?" & urlParameters
                    End If
                End If
            ElseIf linkType <> UNC_LINK And linkType <> EMAIL_LINK Then
                ' Reached by internal, TOC and JavaScript links; wrapping parentheses are stripped
                ' before the path conversion.
                cleanLink(addr)
                addr = FileUtils.convertToJavaStylePath(addr)
            End If

            ' The label is used only for the console trace below.
            Dim linkTypeStr As String = "NOT_SET"
            Select Case linkType
                Case URL_LINK
                    linkTypeStr = "URL Link"
                Case INTERNAL_LINK
                    linkTypeStr = "Internal Link"
                Case RELATIVE_LINK
                    linkTypeStr = "Relative Link"
                Case TOC_LINK
                    linkTypeStr = "Word TOC Link"
                Case JAVASCRIPT_LINK
                    linkTypeStr = "JavaScript Link"
                Case UNC_LINK
                    linkTypeStr = "UNC Link"
                Case EMAIL_LINK
                    linkTypeStr = "Email Link"
            End Select

            Console.WriteLine(linkTypeStr & " -- address='" & addr & "'")
            Return linkType
        Catch ex As Exception
            Console.WriteLine(ex.StackTrace)
            ' Any failure, such as a late-bound member the object lacks, yields NOTSET_LINK, so
            ' shouldProcessLink skips the link.
            getHyperlinkLinkType = NOTSET_LINK
            setConversionResultsForBadHyperlink("!csWordLinkErrorUnableToAccessHyperlinkObject")
        End Try
    End Function

    ''' <summary>
    ''' Removes at most one trailing ")" and one leading "(", each independently, so "(a" becomes
    ''' "a" and "(a)" becomes "a".
    ''' </summary>
    Private Sub cleanLink(ByRef addr As String)
        Dim cleaned As Boolean = False
        If (Right(addr, 1) = ")") Then
            addr = Mid(addr, 1, Len(addr) - 1)
            cleaned = True
        End If
        If (Left(addr, 1) = "(") Then
            addr = Mid(addr, 2)
            cleaned = True
        End If
        If (cleaned) Then
            Console.WriteLine("Link cleaned to " & addr)
        End If
    End Sub

    Private Function getVisioHyperlinkExtraInfo(hyperlink As Object) As String
        Try
            ' Late-bound; an object without ExtraInfo throws, and that is returned as an empty
            ' string.
            getVisioHyperlinkExtraInfo = hyperlink.ExtraInfo
        Catch ex As Exception
            getVisioHyperlinkExtraInfo = ""
        End Try
    End Function

    '  Get document info (see gen.cpp)
    Public Sub getOfficeNativeDocInfo(ByRef fileObj As Object, Optional accessObjectDirectly As Boolean = False)
        ' The setting defaults to True. With accessObjectDirectly the object's own properties are
        ' read; otherwise Office BuiltinDocumentProperties are used.
        If (m_helper.m_binder.getBoolSetting("PutOfficeDocInfoInPDFHeader", True)) Then
            Dim title As String
            Dim subject As String
            Dim author As String
            Dim keywords As String
            If (accessObjectDirectly) Then
                title = fileObj.title
                subject = fileObj.Subject
                author = fileObj.Creator
                keywords = fileObj.Keywords
            Else
                title = fileObj.BuiltinDocumentProperties.Item("Title").value
                subject = fileObj.BuiltinDocumentProperties.Item("Subject").value
                author = fileObj.BuiltinDocumentProperties.Item("Author").value
                keywords = fileObj.BuiltinDocumentProperties.Item("Keywords").value
            End If

            ' Each value is cut to 250 characters, balanced and escaped before it enters the
            ' header block.
            removeCharacters(title, False)
            removeCharacters(subject, False)
            removeCharacters(author, False)
            removeCharacters(keywords, False)

            ' VB has no backslash escapes, so each "\r\n" here is four literal characters, not CR
            ' LF. The block is appended, so repeated calls add repeated blocks.
            m_helper.m_results.m_additionalData = m_helper.m_results.m_additionalData &
            "@Properties LocalData\r\n" &
            "pdfTitle=" & title & "\r\n" &
            "pdfSubject=" & subject & "\r\n" &
            "pdfAuthor=" & author & "\r\n" &
            "pdfKeywords=" & keywords & "\r\n" &
            "@end"
        End If
    End Sub

    ''' <summary>
    ''' Prefixes every occurrence of ch and returns the new string; str is not changed despite
    ''' ByRef, so callers must assign the result.
    ''' </summary>
    Public Function escapeCharacters(ByVal escapeChar As String, ByVal ch As String, ByRef str As String) As String
        Return str.Replace(ch, escapeChar & ch)
    End Function

    '  remove characters that cause problems in forming hyperlinks
    ' be sure to keep these in sync with the table charEscapes in Gen.cpp
    Public Sub removeCharacters(ByRef line As String, isLongComment As Boolean)

        ' Truncation comes before balancing and escaping, so the final text can exceed 250 or
        ' 65530 characters.
        If isLongComment = False Then
            line = Mid(line, 1, 250)
        Else
            line = Mid(line, 1, 65530)
        End If

        balanceParenthesis(line)

        Dim i As Integer

        ' Chars is zero-based while the Mid statement is one-based, hence i + 1. Each replacement
        ' keeps the length unchanged.
        For i = 0 To Len(line) - 1
            Select Case line.Chars(i)
                Case ControlChars.Tab, ControlChars.Lf, ControlChars.VerticalTab, ControlChars.FormFeed, ControlChars.Cr
                    Mid(line, i + 1, 1) = " "
                Case Chr(&H91), Chr(&H92)
                    Mid(line, i + 1, 1) = "'"
                Case Chr(&H93), Chr(&H94)
                    Mid(line, i + 1, 1) = """"
            End Select
        Next i

        ' Backslashes are escaped first so the backslashes added by the later steps are not
        ' doubled: "a(b\" becomes "a(b\\" and then "a\(b\\".
        line = escapeCharacters("\", "\", line)
        line = escapeCharacters("\", "(", line)
        line = escapeCharacters("\", ")", line)
        line = escapeCharacters("\", """", line)
        line = escapeCharacters("\", "'", line)
    End Sub

    ''' <summary>
    ''' Counts all parentheses regardless of order or escaping. "a(b(c)" has 2 openers and 1 closer
    ''' and becomes "a(b(c)\)"; "x)" becomes "(x)".
    ''' </summary>
    Public Sub balanceParenthesis(ByRef str As String)
        Dim i As Integer
        Dim iOpen As Integer = 0
        Dim iClose As Integer = 0

        'add closing paren at end if necessary
        For i = 1 To Len(str)
            Dim tempChar As String = Mid(str, i, 1)
            If tempChar = "(" Then
                iOpen += 1
            ElseIf tempChar = ")" Then
                iClose += 1
            End If
        Next
        While iOpen > iClose
            ' When the text already ends in a backslash, a bare ")" is added instead of "\)".
            If Right(str, 1) = "\" Then
                str = str & ")"
            Else
                str = str & "\)"
            End If
            iClose += 1
        End While

        'add paren at beginning if necessary
        While iOpen < iClose
            str = "(" & str
            iOpen += 1
        End While
    End Sub

    ''' <summary>
    ''' Encodes at most 126 UTF-16 code units as four hex digits each, inside a PostScript hex
    ''' string that starts with the FEFF byte order mark. "Hi" gives "&lt;feff00480069&gt;".
    ''' </summary>
    Public Function convertTitleToUnicode(ByVal title As String) As String
        Dim i As Integer
        Dim uString As String
        Dim uchar As String
        Dim count As Integer
        Dim zeros As Integer

        uString = ""

        title = Mid(title, 1, 126)

        For i = 1 To Len(title)
            uchar = Hex(AscW(Mid(title, i, 1)))
            count = Len(uchar)
            ' Hex omits leading zeros, so a code unit such as E9 is padded to "00E9"; a four-digit
            ' value needs no padding.
            Select Case 4 - count
                Case 1
                    uchar = "0" & uchar
                Case 2
                    uchar = "00" & uchar
                Case 3
                    uchar = "000" & uchar
            End Select
            uString = uString & uchar
        Next
        convertTitleToUnicode = "<feff" & uString & ">"
    End Function

    Public Sub disableOfficeOnlineContent()
        ' Refer HTMLDoc.cpp
        disableOfficeOnlineContent("11.0")
        disableOfficeOnlineContent("12.0")
    End Sub

    Private Sub disableOfficeOnlineContent(officeVersion As String)
        ' Prevent PC from searching MS Office online if necessary
        Try
            Dim keyPath As String = "Software\Microsoft\Office\" & officeVersion
            Dim valPath As String = keyPath & "\Common\Internet"
            ' Versions whose Office key is absent are left untouched; the value is written only
            ' when it reads as something other than "0".
            If (RegistryUtils.registryKeyExists(CurrentUser, keyPath) AndAlso RegistryUtils.getRegistryValue(CurrentUser, valPath, "UseOnlineContent") <> "0") Then
                Console.WriteLine("Detected MS Office " & officeVersion & " online features enabled; setting to disabled")
                RegistryUtils.setRegistryValue(CurrentUser, valPath, "UseOnlineContent", 0, RegistryValueKind.DWord)
            End If
        Catch ex As Exception
            Console.WriteLine("There was an error accessing the registry to disable Office " & officeVersion & " Online Content " & ex.StackTrace)
        End Try
    End Sub

    Public Function reportOfficeAppVersion(ByVal versionNumber As String, Optional ByRef verDecimal As Decimal = 1) As Boolean
        ' Parsing uses the current culture. On failure TryParse sets verDecimal to 0, and callers
        ' that omit it lose the value.
        Dim parsed As Boolean = Decimal.TryParse(versionNumber, verDecimal)
        Console.WriteLine("Native Application version: " & versionNumber & "; parsed successfully: " & CStr(parsed))
        Return parsed
    End Function

    Public Function computeWebSaveAsName(ByRef ext As String) As String
        ' The directory string and the name are joined directly, so "htm" gives the directory
        ' followed by "htm_output.htm".
        Return FileUtils.getDirectory(m_helper.m_outFile) & ext & "_output." & ext
    End Function
End Module
