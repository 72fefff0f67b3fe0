// Stand-in for Microsoft PowerPoint and its interop assembly (Microsoft.Office.Interop.PowerPoint),
// with the members the converter and its link code call. Application carries PowerPoint's CLSID
// (the converter creates it by that CLSID). Presentations.Open reads a .pptx package: the slide size,
// each slide's shapes (position, size, text), their click hyperlinks and those of their text runs
// (web addresses, or jumps to another slide), the notes and docProps/core.xml. Text is 10 pt Courier
// (6 pt a character, 12 pt a line) from 4 pt inside each shape. PrintOut writes PostScript as
// PrintOptions.OutputType asks (slides, notes pages, outline, handouts), SaveAs writes PDF, HTML or
// the package.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.PowerPoint
{
    public enum PpPrintOutputType
    {
        ppPrintOutputSlides = 1, ppPrintOutputTwoSlideHandouts = 2, ppPrintOutputThreeSlideHandouts = 3,
        ppPrintOutputSixSlideHandouts = 4, ppPrintOutputNotesPages = 5, ppPrintOutputOutline = 6,
        ppPrintOutputBuildSlides = 7, ppPrintOutputFourSlideHandouts = 8, ppPrintOutputNineSlideHandouts = 9,
        ppPrintOutputOneSlideHandouts = 10
    }
    /// <summary>
    /// Holds only ppPrintAll. PowerPoint also has ranges for the selection, the current slide, a
    /// slide range and a named slide show.
    /// </summary>
    public enum PpPrintRangeType { ppPrintAll = 1 }
    /// <summary>
    /// Holds only ppPrintColor. PowerPoint also has ppPrintBlackAndWhite and
    /// ppPrintPureBlackAndWhite.
    /// </summary>
    public enum PpPrintColorType { ppPrintColor = 1 }
    public enum PpSaveAsFileType
    {
        ppSaveAsPresentation = 1, ppSaveAsHTML = 12, ppSaveAsHTMLv3 = 13, ppSaveAsHTMLDual = 14,
        ppSaveAsOpenXMLPresentation = 24, ppSaveAsOpenXMLPresentationMacroEnabled = 25, ppSaveAsOpenXMLTemplate = 26,
        ppSaveAsOpenXMLTemplateMacroEnabled = 27, ppSaveAsOpenXMLShow = 28, ppSaveAsOpenXMLShowMacroEnabled = 29, ppSaveAsPDF = 32
    }

    [ComVisible(true), Guid("91493441-5A91-11CF-8700-00AA0060263B"), ProgId("PowerPoint.Application")]
    public class Application
    {
        public Application() { Presentations = new Presentations(this); }

        /// <summary>
        /// Always "16.0", whatever is installed. PowerPoint reports its own version.
        /// </summary>
        public string Version { get { return "16.0"; } }
        public MsoTriState Visible { get; set; }
        public Presentations Presentations { get; private set; }
        public Presentation ActivePresentation { get { return Presentations.items.LastOrDefault(); } }
        /// <summary>
        /// Only drops the open presentations, without saving or prompting.
        /// </summary>
        public void Quit() { Presentations.items.Clear(); }
    }

    public class Presentations : Items<Presentation>
    {
        readonly Application app;
        internal Presentations(Application app) { this.app = app; }

        /// <summary>
        /// ReadOnly, Untitled and WithWindow are ignored. Only an Open XML package (a zip) can be
        /// read; any other file, such as a binary .ppt that PowerPoint itself opens, throws
        /// COMException.
        /// </summary>
        public Presentation Open(string FileName, MsoTriState ReadOnly = MsoTriState.msoFalse, MsoTriState Untitled = MsoTriState.msoFalse,
                                 MsoTriState WithWindow = MsoTriState.msoTrue)
        {
            var p = new Presentation(FileName, app);
            items.Add(p);
            return p;
        }
    }

    public class Slides : Items<Slide> { }
    public class Shapes : Items<Shape> { }
    public class Hyperlinks : Items<Hyperlink> { }

    public class PageSetup
    {
        public float SlideWidth { get; internal set; }
        public float SlideHeight { get; internal set; }
    }

    public class PrintOptions
    {
        public PpPrintRangeType RangeType { get; set; } = PpPrintRangeType.ppPrintAll;
        public int NumberOfCopies { get; set; } = 1;
        public MsoTriState Collate { get; set; }
        public PpPrintOutputType OutputType { get; set; } = PpPrintOutputType.ppPrintOutputSlides;
        public MsoTriState PrintHiddenSlides { get; set; }
        public PpPrintColorType PrintColorType { get; set; } = PpPrintColorType.ppPrintColor;
        public MsoTriState FitToPage { get; set; }
        public MsoTriState FrameSlides { get; set; }
        public MsoTriState PrintInBackground { get; set; }
        public string ActivePrinter { get; set; }
    }

    public class Hyperlink
    {
        public string Address { get; internal set; }
        public string SubAddress { get; internal set; }
        /// <summary>The click action that holds the link; its Parent is the Shape or TextRange clicked.</summary>
        public ActionSetting Parent { get; internal set; }
    }

    public class ActionSetting
    {
        public object Parent { get; internal set; }
    }

    public class TextRange
    {
        public string Text { get; internal set; }
        public float BoundLeft { get; internal set; }
        public float BoundTop { get; internal set; }
        public float BoundWidth { get; internal set; }
        public float BoundHeight { get; internal set; }
    }

    public class Shape
    {
        internal List<string> lines = new List<string>();
        public string Name { get; internal set; }
        public float Left { get; internal set; }
        public float Top { get; internal set; }
        public float Width { get; internal set; }
        public float Height { get; internal set; }
    }

    public class Slide
    {
        internal string notes = "";
        public int SlideIndex { get; internal set; }
        public int SlideID { get; internal set; }
        public string Name { get; internal set; }
        public Shapes Shapes { get; } = new Shapes();
        public Hyperlinks Hyperlinks { get; } = new Hyperlinks();
        internal string Title { get { return Shapes.Count > 0 && Shapes.Item(1).lines.Count > 0 ? Shapes.Item(1).lines[0] : Name; } }
    }

    public class Presentation
    {
        static readonly XNamespace a = "http://schemas.openxmlformats.org/drawingml/2006/main";
        static readonly XNamespace p = "http://schemas.openxmlformats.org/presentationml/2006/main";
        static readonly XNamespace r = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";
        const double Emu = 12700;
        readonly OfficePackage package;
        readonly Application app;

        public string FullName { get; private set; }
        public Slides Slides { get; } = new Slides();
        public PrintOptions PrintOptions { get; } = new PrintOptions();
        /// <summary>
        /// 720 by 540 points is kept only when presentation.xml has no sldSz element.
        /// </summary>
        public PageSetup PageSetup { get; } = new PageSetup { SlideWidth = 720, SlideHeight = 540 };
        public DocumentProperties BuiltinDocumentProperties { get; private set; }
        public bool HasVBProject { get { return package.HasPart("ppt/vbaProject.bin"); } }

        internal Presentation(string fileName, Application app)
        {
            this.app = app;
            FullName = fileName;
            package = OfficePackage.Open(fileName);
            if (package == null)
                throw new COMException("PowerPoint can't read " + fileName);
            BuiltinDocumentProperties = new DocumentProperties(package);
            XDocument pres = package.Part("ppt/presentation.xml");
            XElement size = pres.Root.Element(p + "sldSz");
            if (size != null)
            {
                PageSetup.SlideWidth = (float)((double)size.Attribute("cx") / Emu);
                PageSetup.SlideHeight = (float)((double)size.Attribute("cy") / Emu);
            }
            Dictionary<string, string> rels = package.Relationships("ppt/presentation.xml");
            var slideParts = new List<string>();
            foreach (XElement id in pres.Root.Element(p + "sldIdLst").Elements(p + "sldId"))
            {
                slideParts.Add("ppt/" + rels[(string)id.Attribute(r + "id")]);
                Slides.items.Add(new Slide { SlideIndex = Slides.Count + 1, SlideID = (int)id.Attribute("id"), Name = "Slide " + (Slides.Count + 1) });
            }
            for (int i = 0; i < slideParts.Count; i++)
                ReadSlide(Slides.items[i], slideParts[i], slideParts);
        }

        void ReadSlide(Slide slide, string part, List<string> slideParts)
        {
            Dictionary<string, string> rels = package.Relationships(part);
            foreach (XElement sp in package.Part(part).Descendants(p + "sp"))
            {
                XElement xfrm = sp.Descendants(a + "xfrm").FirstOrDefault();
                XElement off = xfrm == null ? null : xfrm.Element(a + "off"), ext = xfrm == null ? null : xfrm.Element(a + "ext");
                var shape = new Shape
                {
                    Name = (string)sp.Descendants(p + "cNvPr").First().Attribute("name"),
                    Left = off == null ? 0 : (float)((double)off.Attribute("x") / Emu),
                    Top = off == null ? 0 : (float)((double)off.Attribute("y") / Emu),
                    Width = ext == null ? 0 : (float)((double)ext.Attribute("cx") / Emu),
                    Height = ext == null ? 0 : (float)((double)ext.Attribute("cy") / Emu)
                };
                slide.Shapes.items.Add(shape);
                AddLink(slide, sp.Descendants(p + "cNvPr").First().Element(a + "hlinkClick"), shape, rels, slideParts);
                foreach (XElement para in sp.Descendants(a + "p"))
                {
                    int column = 0;
                    foreach (XElement run in para.Elements(a + "r"))
                    {
                        string text = (string)run.Element(a + "t") ?? "";
                        XElement rPr = run.Element(a + "rPr");
                        var range = new TextRange
                        {
                            Text = text,
                            BoundLeft = (float)(shape.Left + 4 + column * Output.CharWidth),
                            BoundTop = (float)(shape.Top + 4 + shape.lines.Count * Output.LineHeight),
                            BoundWidth = (float)(text.Length * Output.CharWidth),
                            BoundHeight = (float)Output.LineHeight
                        };
                        AddLink(slide, rPr == null ? null : rPr.Element(a + "hlinkClick"), range, rels, slideParts);
                        column += text.Length;
                    }
                    shape.lines.Add(string.Concat(para.Elements(a + "r").Select(x => (string)x.Element(a + "t"))));
                }
            }
            string notes = rels.Values.FirstOrDefault(t => t.Contains("notesSlide"));
            if (notes != null)
                slide.notes = string.Join(" ", package.Part("ppt/notesSlides/" + Path.GetFileName(notes)).Descendants(a + "t").Select(t => t.Value));
        }

        /// <summary>Web and mail links keep their target as Address; a jump to a slide has the SubAddress
        /// "id,index,title" as PowerPoint gives it.</summary>
        void AddLink(Slide slide, XElement click, object holder, Dictionary<string, string> rels, List<string> slideParts)
        {
            if (click == null)
                return;
            string target = rels[(string)click.Attribute(r + "id")];
            var link = new Hyperlink { Address = target, SubAddress = "" };
            if (((string)click.Attribute("action") ?? "").Contains("hlinksldjump"))
            {
                int index = slideParts.IndexOf("ppt/slides/" + Path.GetFileName(target));
                link.Address = "";
                link.SubAddress = index < 0 ? "" : Slides.items[index].SlideID + "," + (index + 1) + "," + Slides.items[index].Title;
            }
            link.Parent = new ActionSetting { Parent = holder };
            slide.Hyperlinks.items.Add(link);
        }

        PrintPage SlidePage(Slide slide, double width, double height, double left, double top, double scale)
        {
            var page = new PrintPage(width, height);
            foreach (Shape s in slide.Shapes)
                for (int i = 0; i < s.lines.Count; i++)
                    page.Lines.Add(new TextLine(left + (s.Left + 4) * scale, height - top - (s.Top + 4 + i * Output.LineHeight) * scale - Output.FontSize, s.lines[i]));
            return page;
        }

        List<PrintPage> PrintedPages(PpPrintOutputType output)
        {
            double w = PageSetup.SlideWidth, h = PageSetup.SlideHeight;
            var pages = new List<PrintPage>();
            int perPage = output == PpPrintOutputType.ppPrintOutputTwoSlideHandouts ? 2 : output == PpPrintOutputType.ppPrintOutputThreeSlideHandouts ? 3
                        : output == PpPrintOutputType.ppPrintOutputFourSlideHandouts ? 4 : output == PpPrintOutputType.ppPrintOutputSixSlideHandouts ? 6
                        : output == PpPrintOutputType.ppPrintOutputNineSlideHandouts ? 9 : output == PpPrintOutputType.ppPrintOutputOneSlideHandouts ? 1 : 0;
            if (output == PpPrintOutputType.ppPrintOutputOutline)
            {
                var page = new PrintPage(612, 792);
                foreach (Slide s in Slides)
                    foreach (string line in new[] { s.SlideIndex + ". " + s.Title }.Concat(s.Shapes.items.SelectMany(x => x.lines).Skip(1)))
                    {
                        if (792 - 72 - page.Lines.Count * Output.LineHeight < 72) { pages.Add(page); page = new PrintPage(612, 792); }
                        page.Lines.Add(new TextLine(72, 792 - 72 - page.Lines.Count * Output.LineHeight - Output.FontSize, line));
                    }
                pages.Add(page);
            }
            else if (output == PpPrintOutputType.ppPrintOutputNotesPages)
                foreach (Slide s in Slides)
                {
                    PrintPage page = SlidePage(s, 612, 792, 72, 72, 468 / w);
                    page.Lines.Add(new TextLine(72, 792 - 72 - 468 / w * h - 2 * Output.LineHeight, s.notes));
                    pages.Add(page);
                }
            else if (perPage > 0)
            {
                int columns = perPage > 3 ? (perPage == 4 ? 2 : 3) : 1, rows = (perPage + columns - 1) / columns;
                double scale = Math.Min(468.0 / columns / w, 648.0 / rows / h);
                for (int i = 0; i < Slides.Count; i += perPage)
                {
                    var page = new PrintPage(612, 792);
                    for (int j = 0; j < perPage && i + j < Slides.Count; j++)
                        page.Lines.AddRange(SlidePage(Slides.items[i + j], 612, 792, 72 + j % columns * w * scale, 72 + j / columns * h * scale, scale).Lines);
                    pages.Add(page);
                }
            }
            else
                foreach (Slide s in Slides)
                    pages.Add(SlidePage(s, w, h, 0, 0, 1));
            return pages;
        }

        /// <summary>PrintToFile names the file; without it the job goes to the default printer's port.</summary>
        public void PrintOut(int From = -1, int To = -1, string PrintToFile = "", int Copies = 0, MsoTriState Collate = MsoTriState.msoTriStateMixed)
        {
            Output.WritePostScript(string.IsNullOrEmpty(PrintToFile) ? Output.DefaultPrinterPort() : PrintToFile,
                                   Convert.ToString(BuiltinDocumentProperties.Item("Title").Value), PrintedPages(PrintOptions.OutputType));
        }

        /// <summary>
        /// EmbedTrueTypeFonts is ignored. ppSaveAsPresentation and any other format not handled
        /// below throw COMException, where PowerPoint would convert the file. Each Open XML type,
        /// template and macro-enabled ones included, only copies the opened package unchanged.
        /// </summary>
        public void SaveAs(string FileName, PpSaveAsFileType FileFormat = PpSaveAsFileType.ppSaveAsOpenXMLPresentation,
                           MsoTriState EmbedTrueTypeFonts = MsoTriState.msoTriStateMixed)
        {
            string title = Convert.ToString(BuiltinDocumentProperties.Item("Title").Value);
            if (FileFormat == PpSaveAsFileType.ppSaveAsPDF)
                Output.WritePdf(FileName, PrintedPages(PpPrintOutputType.ppPrintOutputSlides), new Dictionary<string, string> { { "Title", title } });
            else if (FileFormat >= PpSaveAsFileType.ppSaveAsHTML && FileFormat <= PpSaveAsFileType.ppSaveAsHTMLDual)
            {
                var body = new StringBuilder();
                foreach (Slide s in Slides)
                {
                    body.Append("<div class=\"slide\"><h2>").Append(Output.Encode(s.Title)).Append("</h2>\n");
                    foreach (string line in s.Shapes.items.SelectMany(x => x.lines).Skip(1))
                        body.Append("<p>").Append(Output.Encode(line)).Append("</p>\n");
                    foreach (Hyperlink h in s.Hyperlinks)
                        body.Append("<a href=\"").Append(Output.Encode(h.Address.Length > 0 ? h.Address : "#slide" + h.SubAddress.Split(',')[1])).Append("\">")
                            .Append(Output.Encode(h.Parent.Parent is TextRange ? ((TextRange)h.Parent.Parent).Text : ((Shape)h.Parent.Parent).Name)).Append("</a>\n");
                    body.Append("</div>\n");
                }
                File.WriteAllText(Output.LocalPath(FileName), Output.Html(title, body.ToString()));
            }
            else if (FileFormat >= PpSaveAsFileType.ppSaveAsOpenXMLPresentation && FileFormat <= PpSaveAsFileType.ppSaveAsOpenXMLShowMacroEnabled)
            {
                File.Copy(Output.LocalPath(FullName), Output.LocalPath(FileName), true);
                FullName = FileName;
            }
            else
                throw new COMException("The stand-in cannot save in format " + FileFormat);
        }

        public void Close() { app.Presentations.items.Remove(this); }
    }
}
