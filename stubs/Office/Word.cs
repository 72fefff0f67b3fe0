// Stand-in for Microsoft Word and its interop assembly (Microsoft.Office.Interop.Word), with the
// members the converter and its link code call. CreateObject("Word.Application") finds Application
// by its ProgId. Documents.Open reads a .docx package (word/document.xml with its hyperlinks,
// bookmarks, headings, foot/endnotes and comments, docProps/core.xml, the section's page size and
// margins) or, for any other file, its text lines as paragraphs. The text is laid out in 10 pt
// Courier (6 pt a character, 12 pt a line) inside the margins; foot- and endnotes follow the body.
// Range.Information reports positions in that layout, and PrintOut, ExportAsFixedFormat and SaveAs
// write it as PostScript, PDF, HTML, a web archive or a .docx.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Word
{
    /// <summary>
    /// Builds one text string from a .docx body, or from a plain file's lines, with paragraphs,
    /// hyperlinks, bookmarks, notes and comments held as ranges into it. It then lays that text out
    /// in fixed-width rows for Information, printing, PDF and saving. Page numbers and positions
    /// come from that layout, not from Word's own.
    /// </summary>
    public enum WdExportFormat { wdExportFormatPDF = 17 }
    public enum WdExportOptimizeFor { wdExportOptimizeForPrint = 0, wdExportOptimizeForOnScreen = 1 }
    public enum WdExportRange { wdExportAllDocument = 0 }
    public enum WdExportItem { wdExportDocumentContent = 0, wdExportDocumentWithMarkup = 7 }
    public enum WdExportCreateBookmarks { wdExportCreateNoBookmarks = 0, wdExportCreateHeadingBookmarks = 1, wdExportCreateWordBookmarks = 2 }
    public enum WdSaveFormat
    {
        wdFormatDocument = 0, wdFormatWebArchive = 9, wdFormatFilteredHTML = 10,
        wdFormatXMLDocument = 12, wdFormatXMLDocumentMacroEnabled = 13, wdFormatXMLTemplate = 14,
        wdFormatXMLTemplateMacroEnabled = 15, wdFormatDocumentDefault = 16, wdFormatPDF = 17
    }
    public enum WdLinkType { wdLinkTypePicture = 1 }
    public enum WdViewType { wdNormalView = 1, wdPrintView = 3, wdPrintPreview = 4 }
    public enum WdInformation
    {
        wdActiveEndAdjustedPageNumber = 1, wdActiveEndPageNumber = 3, wdNumberOfPagesInDocument = 4,
        wdHorizontalPositionRelativeToPage = 5, wdVerticalPositionRelativeToPage = 6
    }
    public enum WdOutlineLevel { wdOutlineLevelBodyText = 10 }

    [ComVisible(true), ProgId("Word.Application")]
    public class Application
    {
        internal Document active;

        /// <summary>
        /// Visible starts true here, whereas Word created through automation starts hidden.
        /// </summary>
        public Application() { Documents = new Documents(this); Visible = true; ScreenUpdating = true; }

        /// <summary>
        /// Always "16.0" in this stub, whereas Word reports the installed version.
        /// </summary>
        public string Version { get { return "16.0"; } }
        public bool Visible { get; set; }
        public bool ScreenUpdating { get; set; }
        public string ActivePrinter { get; set; }
        public Documents Documents { get; private set; }
        public Document ActiveDocument { get { return active; } }
        public Selection Selection { get { return new Selection(active); } }

        public void ChangeFileOpenDirectory(string Path) { Directory.SetCurrentDirectory(Output.LocalPath(Path)); }

        public void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            Documents.items.Clear();
            active = null;
        }
    }

    public class Documents : Items<Document>
    {
        readonly Application app;
        internal Documents(Application app) { this.app = app; }

        /// <summary>
        /// Only FileName is read; ReadOnly, the passwords, Format and the other options that Word
        /// honours are ignored.
        /// </summary>
        public Document Open(object FileName, object ConfirmConversions = null, object ReadOnly = null, object AddToRecentFiles = null,
                             object PasswordDocument = null, object PasswordTemplate = null, object Revert = null,
                             object WritePasswordDocument = null, object WritePasswordTemplate = null, object Format = null,
                             object Encoding = null, object Visible = null)
        {
            var doc = new Document(Convert.ToString(FileName));
            items.Add(doc);
            app.active = doc;
            return doc;
        }
    }

    public class Hyperlinks : Items<Hyperlink> { }
    public class Bookmarks : Items<Bookmark>
    {
        public bool Exists(string Name) { return items.Any(b => b.Name == Name); }
        public Bookmark Item(object Index)
        {
            // A missing name or index throws InvalidOperationException or
            // ArgumentOutOfRangeException here, unlike Word, which raises a COM error.
            return Index is string ? items.First(b => b.Name == (string)Index) : items[Convert.ToInt32(Index) - 1];
        }
    }
    public class Paragraphs : Items<Paragraph> { }
    public class Footnotes : Items<Footnote> { }
    public class Endnotes : Items<Footnote> { }
    public class Comments : Items<Comment> { }
    public class InlineShapes : Items<InlineShape> { }

    public class Hyperlink
    {
        public string Address { get; internal set; }
        public string SubAddress { get; internal set; }
        public Range Range { get; internal set; }
    }

    public class Bookmark
    {
        public string Name { get; internal set; }
        public Range Range { get; internal set; }
    }

    public class Paragraph
    {
        public Range Range { get; internal set; }
        public WdOutlineLevel OutlineLevel { get; internal set; }
    }

    public class Footnote
    {
        public Range Reference { get; internal set; }
        public Range Range { get; internal set; }
    }

    public class Comment
    {
        public string Author { get; internal set; }
        public Range Scope { get; internal set; }
        public Range Range { get; internal set; }
    }

    public class InlineShape
    {
        /// <summary>
        /// Always null in this stub, and InlineShapes is never filled, whereas Word gives a
        /// LinkFormat for linked shapes.
        /// </summary>
        public LinkFormat LinkFormat { get { return null; } }
    }

    public class LinkFormat
    {
        public WdLinkType Type { get; set; }
        public string SourceName { get; set; }
        public string SourceFullName { get; set; }
        /// <summary>
        /// Does nothing here, unlike Word, which refreshes the link from its source.
        /// </summary>
        public void Update() { }
    }

    /// <summary>
    /// Always the fixed layout line height, whatever the paragraph's spacing.
    /// </summary>
    public class ParagraphFormat { public float LineSpacing { get { return (float)Output.LineHeight; } } }

    public class Range
    {
        readonly Document doc;
        readonly string text;

        internal Range(Document doc, int start, int end) { this.doc = doc; Start = start; End = end; }
        /// <summary>
        /// A range built from bare text, as for comment bodies, has Start and End 0, unlike Word,
        /// where comment text has real positions in the comments story.
        /// </summary>
        internal Range(string text) { this.text = text; }

        public int Start { get; private set; }
        public int End { get; private set; }
        public string Text { get { return text ?? doc.text.Substring(Start, End - Start); } }
        public ParagraphFormat ParagraphFormat { get { return new ParagraphFormat(); } }

        /// <summary>Page numbers count from 1; positions are points from the page's top left corner.</summary>
        public object Information(WdInformation Type)
        {
            switch (Type)
            {
                case WdInformation.wdActiveEndPageNumber:
                // Adjusted and actual page numbers are the same here; Word applies any
                // page-numbering restart to the adjusted one.
                case WdInformation.wdActiveEndAdjustedPageNumber: return doc.Locate(Math.Max(Start, End - 1)).Page;
                case WdInformation.wdNumberOfPagesInDocument: return doc.Layout().Count;
                case WdInformation.wdHorizontalPositionRelativeToPage: return (float)doc.Locate(Start).X;
                case WdInformation.wdVerticalPositionRelativeToPage: return (float)doc.Locate(Start).Top;
            }
            // Other information types throw here, though Word supports them.
            throw new COMException("Information type not available", unchecked((int)0x800A16A3));
        }
    }

    public class PageSetup
    {
        /// <summary>
        /// These values can't be set from outside in this stub, while Word lets callers change
        /// them.
        /// </summary>
        public int PaperSize { get; internal set; }
        public float PageWidth { get; internal set; }
        public float PageHeight { get; internal set; }
        public float TopMargin { get; internal set; }
        public float BottomMargin { get; internal set; }
        public float LeftMargin { get; internal set; }
        public float RightMargin { get; internal set; }
    }

    public class View { public WdViewType Type { get; set; } }
    public class Window { public View View { get; } = new View { Type = WdViewType.wdPrintView }; }

    public class Selection
    {
        readonly Document doc;
        internal Selection(Document doc) { this.doc = doc; }
        public PageSetup PageSetup { get { return doc.PageSetup; } }

        /// <summary>What 1 is a page: the range at the start of page Count (Which 1, the first).</summary>
        public Range GoTo(object What = null, object Which = null, object Count = null, object Name = null)
        {
            // What, Which and Name are ignored and Count is taken as a page number, unlike Word,
            // where What chooses the kind of item to go to.
            int page = Count == null ? 1 : Convert.ToInt32(Count);
            foreach (Line l in doc.Layout().SelectMany(p => p))
                if (l.Page == page)
                    return new Range(doc, l.Start, l.Start);
            return new Range(doc, 0, 0);
        }
    }

    internal class Line
    {
        internal int Start, Length, Page, Row;
    }

    internal class Position
    {
        internal int Page;
        internal double X, Top;
    }

    public class Document
    {
        internal string text = "";
        readonly OfficePackage package;
        readonly List<int[]> paragraphSpans = new List<int[]>();
        int bodyEnd;

        public string FullName { get; private set; }
        public string Path { get { return System.IO.Path.GetDirectoryName(FullName); } }
        public bool Saved { get; set; }
        public bool HasVBProject { get { return package != null && package.HasPart("word/vbaProject.bin"); } }
        public DocumentProperties BuiltinDocumentProperties { get; private set; }
        public PageSetup PageSetup { get; private set; }
        public Hyperlinks Hyperlinks { get; } = new Hyperlinks();
        public Bookmarks Bookmarks { get; } = new Bookmarks();
        public Paragraphs Paragraphs { get; } = new Paragraphs();
        public Footnotes Footnotes { get; } = new Footnotes();
        public Endnotes Endnotes { get; } = new Endnotes();
        public Comments Comments { get; } = new Comments();
        public InlineShapes InlineShapes { get; } = new InlineShapes();
        public Window ActiveWindow { get; } = new Window();

        internal Document(string fileName)
        {
            FullName = fileName;
            package = OfficePackage.Open(fileName);
            BuiltinDocumentProperties = new DocumentProperties(package);
            PageSetup = new PageSetup { PageWidth = 612, PageHeight = 792, TopMargin = 72, BottomMargin = 72, LeftMargin = 72, RightMargin = 72 };
            if (package == null)
            {
                foreach (string line in File.ReadAllLines(Output.LocalPath(fileName)))
                    AddParagraph(line, WdOutlineLevel.wdOutlineLevelBodyText);
            }
            else
                Read();
            PageSetup.PaperSize = PaperSizeCode(PageSetup.PageWidth, PageSetup.PageHeight);
        }

        public Range Range(object Start = null, object End = null)
        {
            return new Range(this, Start == null ? 0 : Convert.ToInt32(Start), End == null ? text.Length : Convert.ToInt32(End));
        }

        void AddParagraph(string s, WdOutlineLevel level)
        {
            int start = text.Length;
            text += s + "\r";
            paragraphSpans.Add(new[] { start, text.Length });
            Paragraphs.items.Add(new Paragraph { Range = new Range(this, start, text.Length), OutlineLevel = level });
        }

        static readonly XNamespace w = "http://schemas.openxmlformats.org/wordprocessingml/2006/main";
        static readonly XNamespace r = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";

        void Read()
        {
            XDocument body = package.Part("word/document.xml");
            Dictionary<string, string> rels = package.Relationships("word/document.xml");
            var sb = new StringBuilder();
            var notes = new List<Tuple<string, string, int, string>>(); // kind, id, position, mark
            var commentStart = new Dictionary<string, int>();
            var commentEnd = new Dictionary<string, int>();
            Action<XElement> walk = null;
            walk = e =>
            {
                switch (e.Name.LocalName)
                {
                    case "p":
                        int start = sb.Length;
                        foreach (XElement c in e.Elements()) walk(c);
                        sb.Append('\r');
                        paragraphSpans.Add(new[] { start, sb.Length });
                        Paragraphs.items.Add(new Paragraph { Range = new Range(this, start, sb.Length), OutlineLevel = Level(e) });
                        return;
                    case "t": sb.Append(e.Value); return;
                    case "tab": sb.Append('\t'); return;
                    // A line break becomes a space here, while Word's range text holds a vertical
                    // tab (character 11) for it.
                    case "br": case "cr": sb.Append(' '); return;
                    case "hyperlink":
                        int linkStart = sb.Length;
                        foreach (XElement c in e.Elements()) walk(c);
                        string id = (string)e.Attribute(r + "id");
                        Hyperlinks.items.Add(new Hyperlink
                        {
                            Address = id != null && rels.ContainsKey(id) ? rels[id] : "",
                            SubAddress = (string)e.Attribute(w + "anchor") ?? "",
                            Range = new Range(this, linkStart, sb.Length)
                        });
                        return;
                    case "bookmarkStart":
                        string name = (string)e.Attribute(w + "name");
                        // Only _GoBack is dropped; Word also hides other bookmarks whose names
                        // begin with an underscore unless ShowHidden is set.
                        if (name != "_GoBack")
                            Bookmarks.items.Add(new Bookmark { Name = name, Range = new Range(this, sb.Length, sb.Length) });
                        return;
                    case "footnoteReference":
                    case "endnoteReference":
                        // Footnotes and endnotes share one numbering, and their text is appended
                        // to the main text after bodyEnd, whereas Word numbers the two kinds apart
                        // and keeps each in its own story.
                        string mark = (notes.Count + 1).ToString();
                        notes.Add(Tuple.Create(e.Name.LocalName.Replace("Reference", ""), (string)e.Attribute(w + "id"), sb.Length, mark));
                        sb.Append(mark);
                        return;
                    case "commentRangeStart": commentStart[(string)e.Attribute(w + "id")] = sb.Length; return;
                    case "commentRangeEnd": commentEnd[(string)e.Attribute(w + "id")] = sb.Length; return;
                    case "pPr": case "rPr": case "sectPr": case "instrText": case "delText": return;
                }
                foreach (XElement c in e.Elements()) walk(c);
            };
            foreach (XElement c in body.Root.Element(w + "body").Elements()) walk(c);
            text = sb.ToString();
            bodyEnd = text.Length;

            foreach (var n in notes)
            {
                XDocument part = package.Part("word/" + n.Item1 + "s.xml");
                XElement note = part == null ? null : part.Root.Elements(w + n.Item1).FirstOrDefault(x => (string)x.Attribute(w + "id") == n.Item2);
                int start = text.Length + n.Item4.Length + 1;
                AddParagraph(n.Item4 + " " + TextOf(note), WdOutlineLevel.wdOutlineLevelBodyText);
                var f = new Footnote { Reference = new Range(this, n.Item3, n.Item3 + n.Item4.Length), Range = new Range(this, start, text.Length - 1) };
                if (n.Item1 == "footnote") Footnotes.items.Add(f);
                else Endnotes.items.Add(f);
            }
            XDocument comments = package.Part("word/comments.xml");
            if (comments != null)
                foreach (XElement c in comments.Root.Elements(w + "comment"))
                {
                    string id = (string)c.Attribute(w + "id");
                    int s = commentStart.ContainsKey(id) ? commentStart[id] : 0;
                    Comments.items.Add(new Comment
                    {
                        Author = (string)c.Attribute(w + "author") ?? "",
                        Scope = new Range(this, s, commentEnd.ContainsKey(id) ? commentEnd[id] : s),
                        Range = new Range(TextOf(c))
                    });
                }

            XElement sect = body.Descendants(w + "sectPr").LastOrDefault();
            XElement size = sect == null ? null : sect.Element(w + "pgSz");
            XElement margins = sect == null ? null : sect.Element(w + "pgMar");
            if (size != null)
            {
                PageSetup.PageWidth = Twips(size, "w", 612);
                PageSetup.PageHeight = Twips(size, "h", 792);
            }
            if (margins != null)
            {
                PageSetup.TopMargin = Twips(margins, "top", 72);
                PageSetup.BottomMargin = Twips(margins, "bottom", 72);
                PageSetup.LeftMargin = Twips(margins, "left", 72);
                PageSetup.RightMargin = Twips(margins, "right", 72);
            }
        }

        static float Twips(XElement e, string attribute, float def)
        {
            string v = (string)e.Attribute(w + attribute);
            return v == null ? def : float.Parse(v, System.Globalization.CultureInfo.InvariantCulture) / 20;
        }

        static string TextOf(XElement e)
        {
            return e == null ? "" : string.Join(" ", e.Descendants(w + "p").Select(p => string.Concat(p.Descendants(w + "t").Select(t => t.Value))));
        }

        static WdOutlineLevel Level(XElement p)
        {
            XElement pPr = p.Element(w + "pPr");
            string style = pPr == null ? null : (string)pPr.Element(w + "pStyle")?.Attribute(w + "val");
            string outline = pPr == null ? null : (string)pPr.Element(w + "outlineLvl")?.Attribute(w + "val");
            if (outline != null)
                return (WdOutlineLevel)(int.Parse(outline) + 1);
            if (style != null && style.StartsWith("Heading") && style.Length == 8 && char.IsDigit(style[7]))
                return (WdOutlineLevel)(style[7] - '0');
            return WdOutlineLevel.wdOutlineLevelBodyText;
        }

        static int PaperSizeCode(float width, float height)
        {
            int a = (int)Math.Round(Math.Min(width, height)), b = (int)Math.Round(Math.Max(width, height));
            if (a == 612 && b == 792) return 2;   // wdPaperLetter
            if (a == 612 && b == 1008) return 4;  // wdPaperLegal
            if (a == 522 && b == 756) return 5;   // wdPaperExecutive
            if (a == 842 && b == 1191) return 6;  // wdPaperA3
            if (a == 595 && b == 842) return 7;   // wdPaperA4
            if (a == 792 && b == 1224) return 1;  // wdPaper11x17
            return 41;                            // wdPaperCustom
        }

        /// <summary>Every paragraph wrapped at the line width, lines numbered per page.</summary>
        internal List<List<Line>> Layout()
        {
            int columns = Math.Max(1, (int)((PageSetup.PageWidth - PageSetup.LeftMargin - PageSetup.RightMargin) / Output.CharWidth));
            int rows = Math.Max(1, (int)((PageSetup.PageHeight - PageSetup.TopMargin - PageSetup.BottomMargin) / Output.LineHeight));
            var pages = new List<List<Line>> { new List<Line>() };
            foreach (int[] span in paragraphSpans)
            {
                int length = span[1] - 1 - span[0];
                for (int s = 0; s == 0 || s < length; s += columns)
                {
                    if (pages[pages.Count - 1].Count == rows)
                        pages.Add(new List<Line>());
                    var page = pages[pages.Count - 1];
                    page.Add(new Line { Start = span[0] + s, Length = Math.Min(columns, length - s), Page = pages.Count, Row = page.Count });
                }
            }
            return pages;
        }

        internal Position Locate(int pos)
        {
            Line found = null;
            foreach (Line l in Layout().SelectMany(p => p))
                if (l.Start <= pos && (found == null || l.Start > found.Start))
                    found = l;
            return new Position
            {
                Page = found.Page,
                X = PageSetup.LeftMargin + Math.Min(pos - found.Start, found.Length) * Output.CharWidth,
                Top = PageSetup.TopMargin + found.Row * Output.LineHeight
            };
        }

        List<PrintPage> PrintedPages()
        {
            var result = new List<PrintPage>();
            foreach (List<Line> lines in Layout())
            {
                var page = new PrintPage(PageSetup.PageWidth, PageSetup.PageHeight);
                foreach (Line l in lines)
                    page.Lines.Add(new TextLine(PageSetup.LeftMargin, PageSetup.PageHeight - PageSetup.TopMargin - l.Row * Output.LineHeight - Output.FontSize,
                                                text.Substring(l.Start, l.Length).Replace('\t', ' ')));
                result.Add(page);
            }
            return result;
        }

        string Title { get { return Convert.ToString(BuiltinDocumentProperties.Item("Title").Value); } }

        public void PrintPreview() { ActiveWindow.View.Type = WdViewType.wdPrintPreview; }

        /// <summary>Prints to OutputFileName when PrintToFile is set, else to the default printer's port.</summary>
        public void PrintOut(object Background = null, object Append = null, object Range = null, object OutputFileName = null,
                             object From = null, object To = null, object Item = null, object Copies = null, object Pages = null,
                             object PageType = null, object PrintToFile = null, object Collate = null)
        {
            // Range, From, To, Pages, Copies and Append are ignored and ActivePrinter is never
            // used, unlike Word, which prints to ActivePrinter and honours these.
            bool toFile = PrintToFile != null && Convert.ToBoolean(PrintToFile) && !string.IsNullOrEmpty(Convert.ToString(OutputFileName));
            Output.WritePostScript(toFile ? Convert.ToString(OutputFileName) : Output.DefaultPrinterPort(), Title, PrintedPages());
        }

        /// <summary>
        /// Only ExportFormat, OutputFileName and IncludeDocProps are read; Word also exports XPS
        /// and honours Range, From, To, Item and CreateBookmarks.
        /// </summary>
        public void ExportAsFixedFormat(string OutputFileName, WdExportFormat ExportFormat, bool OpenAfterExport = false,
                                        WdExportOptimizeFor OptimizeFor = WdExportOptimizeFor.wdExportOptimizeForPrint,
                                        WdExportRange Range = WdExportRange.wdExportAllDocument, int From = 1, int To = 1,
                                        WdExportItem Item = WdExportItem.wdExportDocumentContent, bool IncludeDocProps = false,
                                        bool KeepIRM = true, WdExportCreateBookmarks CreateBookmarks = WdExportCreateBookmarks.wdExportCreateNoBookmarks,
                                        bool DocStructureTags = true, bool BitmapMissingFonts = true, bool UseISO19005_1 = false,
                                        object FixedFormatExtClassPtr = null)
        {
            if (ExportFormat != WdExportFormat.wdExportFormatPDF)
                throw new COMException("Only PDF export is available");
            var info = new Dictionary<string, string>();
            if (IncludeDocProps)
                foreach (DocumentProperty p in BuiltinDocumentProperties)
                    info[p.Name] = Convert.ToString(p.Value);
            Output.WritePdf(OutputFileName, PrintedPages(), info);
        }

        public void SaveAs(object FileName = null, object FileFormat = null, object LockComments = null, object Password = null,
                           object AddToRecentFiles = null, object WritePassword = null, object ReadOnlyRecommended = null,
                           object EmbedTrueTypeFonts = null, object SaveNativePictureFormat = null, object SaveFormsData = null,
                           object SaveAsAOCELetter = null, object Encoding = null)
        {
            string target = Output.LocalPath(Convert.ToString(FileName));
            var format = (WdSaveFormat)Convert.ToInt32(FileFormat ?? 16);
            switch (format)
            {
                case WdSaveFormat.wdFormatFilteredHTML:
                    File.WriteAllText(target, Html());
                    break;
                case WdSaveFormat.wdFormatWebArchive:
                    File.WriteAllText(target, "MIME-Version: 1.0\r\nContent-Type: multipart/related; boundary=\"----=_NextPart_01\"\r\n\r\n" +
                        "------=_NextPart_01\r\nContent-Location: file:///" + System.IO.Path.GetFileNameWithoutExtension(target) + ".htm\r\n" +
                        "Content-Transfer-Encoding: 8bit\r\nContent-Type: text/html; charset=\"utf-8\"\r\n\r\n" + Html() + "\r\n------=_NextPart_01--\r\n");
                    break;
                case WdSaveFormat.wdFormatXMLDocument:
                case WdSaveFormat.wdFormatXMLDocumentMacroEnabled:
                case WdSaveFormat.wdFormatXMLTemplate:
                case WdSaveFormat.wdFormatXMLTemplateMacroEnabled:
                case WdSaveFormat.wdFormatDocumentDefault:
                    SaveDocx(target);
                    break;
                // Binary .doc, PDF and the other formats Word can save to throw here.
                default:
                    throw new COMException("The stand-in cannot save in format " + format);
            }
            FullName = Convert.ToString(FileName);
            Saved = true;
        }

        /// <summary>
        /// An opened package is copied unchanged; otherwise only plain paragraph text is written,
        /// with no styles, notes or links, unlike Word's full save.
        /// </summary>
        void SaveDocx(string target)
        {
            if (package != null)
            {
                File.Copy(Output.LocalPath(FullName), target, true);
                return;
            }
            using (ZipArchive zip = ZipFile.Open(target, ZipArchiveMode.Create))
            {
                Action<string, string> add = (name, xml) =>
                {
                    using (var s = new StreamWriter(zip.CreateEntry(name).Open())) s.Write(xml);
                };
                add("[Content_Types].xml", "<Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\"><Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/><Default Extension=\"xml\" ContentType=\"application/xml\"/><Override PartName=\"/word/document.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml\"/></Types>");
                add("_rels/.rels", "<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" Type=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument\" Target=\"word/document.xml\"/></Relationships>");
                var body = new XElement(w + "body", Paragraphs.items.Select(p =>
                    new XElement(w + "p", new XElement(w + "r", new XElement(w + "t", p.Range.Text.TrimEnd('\r'))))));
                add("word/document.xml", new XDocument(new XElement(w + "document", new XAttribute(XNamespace.Xmlns + "w", w), body)).ToString());
            }
        }

        string Html()
        {
            var body = new StringBuilder();
            foreach (Paragraph p in Paragraphs.items)
            {
                string tag = p.OutlineLevel < WdOutlineLevel.wdOutlineLevelBodyText ? "h" + (int)p.OutlineLevel : "p";
                body.Append('<').Append(tag).Append('>');
                int pos = p.Range.Start;
                foreach (Hyperlink h in Hyperlinks.items.Where(h => h.Range.Start >= p.Range.Start && h.Range.End < p.Range.End))
                {
                    body.Append(Output.Encode(text.Substring(pos, h.Range.Start - pos)));
                    string href = h.Address + (h.SubAddress.Length > 0 ? "#" + h.SubAddress : "");
                    body.Append("<a href=\"").Append(Output.Encode(href)).Append("\">").Append(Output.Encode(h.Range.Text)).Append("</a>");
                    pos = h.Range.End;
                }
                foreach (Bookmark b in Bookmarks.items.Where(b => b.Range.Start >= p.Range.Start && b.Range.Start < p.Range.End))
                    body.Append("<a name=\"").Append(Output.Encode(b.Name)).Append("\"></a>");
                body.Append(Output.Encode(text.Substring(pos, p.Range.End - 1 - pos))).Append("</").Append(tag).Append(">\n");
            }
            return Output.Html(Title, body.ToString());
        }

        /// <summary>
        /// Empty in this stub: the document stays in Documents and SaveChanges is ignored, unlike
        /// Word, which closes it.
        /// </summary>
        public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null) { }
    }
}
