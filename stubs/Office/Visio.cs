// Stand-in for Microsoft Visio and its interop assemblies (Microsoft.Office.Interop.Visio and its
// SaveAsWeb add-on), with the members the converter and VisioLinks call. CreateObject
// ("Visio.Application") finds Application by its ProgId. Documents.OpenEx reads a .vsdx package:
// visio/pages/pages.xml (page names and sizes in inches), each page's shapes (PinX, PinY, Width,
// Height with the pin at the centre, their text and Hyperlink rows: Address, SubAddress,
// ExtraInfo) and docProps/core.xml. Document.Print prints to the default printer's port, a landscape
// drawing turned onto portrait paper; ExportAsFixedFormat writes PDF, SaveAsWeb HTML.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Visio
{
    /// <summary>
    /// Reads a .vsdx package into pages, shapes, hyperlinks and core document properties, then
    /// renders the pages as PostScript, PDF or one HTML list, using only each shape's pin, size and
    /// text.
    /// </summary>
    public enum VisFixedFormatTypes { visFixedFormatPDF = 1 }
    public enum VisDocExIntent { visDocExIntentScreen = 0, visDocExIntentPrint = 1 }
    public enum VisPrintOutRange { visPrintAll = 0 }

    [ComVisible(true), ProgId("Visio.Application")]
    public class Application
    {
        public Application() { Documents = new Documents(this); }

        /// <summary>
        /// Always "16.0" in this stub, whereas Visio reports the version of the installed
        /// application.
        /// </summary>
        public string Version { get { return "16.0"; } }
        /// <summary>
        /// This stub stores the value but never reads it, while Visio uses it to answer alerts
        /// without showing them.
        /// </summary>
        public int AlertResponse { get; set; }
        public Documents Documents { get; private set; }
        public Document ActiveDocument { get { return Documents.items.LastOrDefault(); } }
        public object SaveAsWebObject { get { return new SaveAsWeb.VisSaveAsWeb(ActiveDocument); } }
        public void Quit() { Documents.items.Clear(); }
    }

    public class Documents : Items<Document>
    {
        readonly Application app;
        internal Documents(Application app) { this.app = app; }

        /// <summary>
        /// Flags is ignored in this stub, while Visio's OpenEx honours open flags such as read-only
        /// or hidden.
        /// </summary>
        public Document OpenEx(string FileName, short Flags)
        {
            var d = new Document(FileName);
            items.Add(d);
            return d;
        }
    }

    public class Pages : Items<Page> { }
    public class Shapes : Items<Shape> { }
    public class Hyperlinks : Items<Hyperlink> { }
    public class Paths : Items<Path> { }

    public class Page
    {
        internal double width, height;
        public string Name { get; internal set; }
        public Shapes Shapes { get; } = new Shapes();
    }

    public class Shape
    {
        internal double pinX, pinY, width, height;
        public string Name { get; internal set; }
        public string Text { get; internal set; }
        public Hyperlinks Hyperlinks { get; } = new Hyperlinks();
        /// <summary>
        /// Each call gives one new path that outlines the shape's unrotated bounding rectangle,
        /// unlike Visio, whose Paths follow the shape's geometry sections.
        /// </summary>
        public Paths Paths { get { var p = new Paths(); p.items.Add(new Path { shape = this }); return p; } }
    }

    public class Hyperlink
    {
        public string Address { get; internal set; }
        public string SubAddress { get; internal set; }
        public string ExtraInfo { get; internal set; }
        public string Description { get; internal set; }
        public Shape Shape { get; internal set; }
    }

    /// <summary>The outline of a shape: its corners, in page inches.</summary>
    public class Path
    {
        internal Shape shape;

        public void Points(double Tolerance, ref double[] xyArray)
        {
            double x1 = shape.pinX - shape.width / 2, y1 = shape.pinY - shape.height / 2, x2 = x1 + shape.width, y2 = y1 + shape.height;
            xyArray = new[] { x1, y1, x2, y1, x2, y2, x1, y2, x1, y1 };
        }
    }

    public interface IVDocument
    {
        void ExportAsFixedFormat(VisFixedFormatTypes FixedFormat, string OutputFileName, VisDocExIntent Intent, VisPrintOutRange PrintRange,
                                 int FromPage, int ToPage, bool ColorAsBlack, bool IncludeBackground, bool IncludeDocumentProperties,
                                 bool IncludeStructureTags, bool UseISO19005_1, object FixedFormatExtClass);
    }

    public class Document : IVDocument
    {
        readonly OfficePackage package;

        public string FullName { get; private set; }
        public Pages Pages { get; } = new Pages();
        public string Title { get; set; }
        public string Subject { get; set; }
        public string Creator { get; set; }
        public string Keywords { get; set; }
        public bool Saved { get; set; }
        public short PrintPagesAcross { get; set; }
        public short PrintPagesDown { get; set; }
        public short PrintFitOnPages { get; set; }

        internal Document(string fileName)
        {
            FullName = fileName;
            package = OfficePackage.Open(fileName);
            if (package == null)
                throw new COMException("Visio can't read " + fileName);
            var props = new DocumentProperties(package);
            Title = Convert.ToString(props.Item("Title").Value);
            Subject = Convert.ToString(props.Item("Subject").Value);
            Creator = Convert.ToString(props.Item("Author").Value);
            Keywords = Convert.ToString(props.Item("Keywords").Value);
            Dictionary<string, string> rels = package.Relationships("visio/pages/pages.xml");
            foreach (XElement pe in package.Part("visio/pages/pages.xml").Root.Elements().Where(e => e.Name.LocalName == "Page"))
            {
                var page = new Page { Name = (string)pe.Attribute("Name"), width = Cell(pe, "PageWidth", 8.5), height = Cell(pe, "PageHeight", 11) };
                string rel = (string)pe.Elements().First(e => e.Name.LocalName == "Rel").Attributes().First(a => a.Name.LocalName == "id");
                foreach (XElement se in package.Part("visio/pages/" + rels[rel]).Descendants().Where(e => e.Name.LocalName == "Shape"))
                {
                    var shape = new Shape
                    {
                        Name = (string)se.Attribute("Name") ?? "Shape" + (string)se.Attribute("ID"),
                        Text = string.Concat(se.Elements().Where(e => e.Name.LocalName == "Text").Select(e => e.Value)).Trim(),
                        pinX = Cell(se, "PinX", 0), pinY = Cell(se, "PinY", 0), width = Cell(se, "Width", 0), height = Cell(se, "Height", 0)
                    };
                    foreach (XElement row in se.Elements().Where(e => e.Name.LocalName == "Section" && (string)e.Attribute("N") == "Hyperlink").Elements())
                        shape.Hyperlinks.items.Add(new Hyperlink
                        {
                            Address = CellText(row, "Address"), SubAddress = CellText(row, "SubAddress"),
                            ExtraInfo = CellText(row, "ExtraInfo"), Description = CellText(row, "Description"), Shape = shape
                        });
                    page.Shapes.items.Add(shape);
                }
                Pages.items.Add(page);
            }
        }

        static string CellText(XElement e, string name)
        {
            XElement cell = e.Descendants().FirstOrDefault(c => c.Name.LocalName == "Cell" && (string)c.Attribute("N") == name);
            return cell == null ? "" : (string)cell.Attribute("V") ?? "";
        }

        static double Cell(XElement e, string name, double def)
        {
            string v = CellText(e, name);
            return v.Length == 0 ? def : double.Parse(v, System.Globalization.CultureInfo.InvariantCulture);
        }

        Page First { get { return Pages.items[0]; } }
        public bool PrintLandscape { get { return First.width > First.height; } }

        /// <summary>The paper code Windows uses (1 letter, 5 legal, 8 A3, 9 A4, 3 tabloid), from the first page.</summary>
        public int PaperSize
        {
            get
            {
                double a = Math.Round(Math.Min(First.width, First.height), 1), b = Math.Round(Math.Max(First.width, First.height), 1);
                if (a == 8.5 && b == 11) return 1;
                if (a == 8.5 && b == 14) return 5;
                if (a == 11 && b == 17) return 3;
                if (a == 11.7 && b == 16.5) return 8;
                if (a == 8.3 && b == 11.7) return 9;
                return 0;
            }
        }

        /// <summary>
        /// UnitsNameOrCode is ignored and the first drawing page's height in inches comes back,
        /// unlike Visio, which gives the paper height in the requested units.
        /// </summary>
        public double PaperHeight(object UnitsNameOrCode) { return First.height; }

        /// <summary>The pages in points; turned onto portrait paper when printing a landscape drawing.</summary>
        List<PrintPage> PrintedPages(bool turnLandscape)
        {
            var pages = new List<PrintPage>();
            foreach (Page p in Pages)
            {
                bool turn = turnLandscape && p.width > p.height;
                var page = turn ? new PrintPage(p.height * 72, p.width * 72) : new PrintPage(p.width * 72, p.height * 72);
                foreach (Shape s in p.Shapes)
                {
                    double x = s.pinX - s.width / 2 + 0.05, y = s.pinY;
                    page.Lines.Add(turn ? new TextLine((p.height - y) * 72, x * 72, s.Text) : new TextLine(x * 72, y * 72, s.Text));
                }
                pages.Add(page);
            }
            return pages;
        }

        /// <summary>
        /// PrintPagesAcross, PrintPagesDown and PrintFitOnPages are ignored here, though Visio
        /// applies them when printing.
        /// </summary>
        public void Print() { Output.WritePostScript(Output.DefaultPrinterPort(), Title, PrintedPages(true)); }

        /// <summary>
        /// Only the format and IncludeDocumentProperties are read here, and every page is written;
        /// Visio also honours PrintRange, FromPage, ToPage and the other options.
        /// </summary>
        public void ExportAsFixedFormat(VisFixedFormatTypes FixedFormat, string OutputFileName, VisDocExIntent Intent, VisPrintOutRange PrintRange,
                                        int FromPage, int ToPage, bool ColorAsBlack, bool IncludeBackground, bool IncludeDocumentProperties,
                                        bool IncludeStructureTags, bool UseISO19005_1, object FixedFormatExtClass)
        {
            if (FixedFormat != VisFixedFormatTypes.visFixedFormatPDF)
                throw new COMException("Only PDF export is available");
            var info = new Dictionary<string, string>();
            if (IncludeDocumentProperties)
            {
                info["Title"] = Title; info["Subject"] = Subject; info["Author"] = Creator; info["Keywords"] = Keywords;
            }
            Output.WritePdf(OutputFileName, PrintedPages(false), info);
        }

        /// <summary>
        /// Copies the opened file byte for byte, unlike Visio, which saves in the format the new
        /// name's extension implies.
        /// </summary>
        public void SaveAs(string FileName)
        {
            File.Copy(Output.LocalPath(FullName), Output.LocalPath(FileName), true);
            FullName = FileName;
        }

        internal string Html()
        {
            var body = new StringBuilder();
            foreach (Page p in Pages)
            {
                body.Append("<h2>").Append(Output.Encode(p.Name)).Append("</h2>\n<ul>\n");
                foreach (Shape s in p.Shapes)
                {
                    body.Append("<li>").Append(Output.Encode(s.Text));
                    foreach (Hyperlink h in s.Hyperlinks)
                        body.Append(" <a href=\"").Append(Output.Encode(h.Address + (h.SubAddress.Length > 0 ? "#" + h.SubAddress : ""))).Append("\">")
                            .Append(Output.Encode(h.Description.Length > 0 ? h.Description : h.Address + h.SubAddress)).Append("</a>");
                    body.Append("</li>\n");
                }
                body.Append("</ul>\n");
            }
            return Output.Html(Title, body.ToString());
        }
    }
}

namespace Microsoft.Office.Interop.Visio.SaveAsWeb
{
    public interface IVisWebPageSettings
    {
        int StartPage { get; set; }
        int EndPage { get; set; }
        string TargetPath { get; set; }
        int PropControl { get; set; }
        int Search { get; set; }
        int PanAndZoom { get; set; }
        int NavBar { get; set; }
        int OpenBrowser { get; set; }
        int SilentMode { get; set; }
        int QuietMode { get; set; }
    }

    public class VisWebPageSettings : IVisWebPageSettings
    {
        public int StartPage { get; set; }
        public int EndPage { get; set; }
        public string TargetPath { get; set; }
        public int PropControl { get; set; }
        public int Search { get; set; }
        public int PanAndZoom { get; set; }
        public int NavBar { get; set; }
        public int OpenBrowser { get; set; }
        public int SilentMode { get; set; }
        public int QuietMode { get; set; }
    }

    public class VisSaveAsWeb
    {
        readonly Document doc;
        internal VisSaveAsWeb(Document doc) { this.doc = doc; }

        public object WebPageSettings { get; } = new VisWebPageSettings();

        /// <summary>Writes the document's pages as one web page at the settings' TargetPath.</summary>
        public void CreatePages()
        {
            File.WriteAllText(Output.LocalPath(((IVisWebPageSettings)WebPageSettings).TargetPath), doc.Html());
        }
    }
}
