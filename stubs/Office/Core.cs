// Stand-in for Microsoft.Office.Core (office.dll): the MsoTriState enum and the built-in document
// properties, plus what the Word, PowerPoint and Visio stand-ins share: reading an Office Open XML
// package, and writing the pages they lay out as PostScript (to a file or to the default printer's
// port, found through WMI's Win32_Printer as Windows does), PDF and HTML.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace Microsoft.Office.Core
{
    /// <summary>
    /// Lacks msoCTrue (1) and msoTriStateToggle (-3), which Office's MsoTriState also has.
    /// </summary>
    public enum MsoTriState { msoTrue = -1, msoFalse = 0, msoTriStateMixed = -2 }

    /// <summary>Office's collections: Count, Item counting from 1, For Each.</summary>
    public class Items<T> : IEnumerable
    {
        internal readonly List<T> items = new List<T>();
        public int Count { get { return items.Count; } }
        public T Item(int Index) { return items[Index - 1]; }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public class DocumentProperty
    {
        public string Name { get; internal set; }
        public object Value { get; set; }
    }

    public class DocumentProperties : IEnumerable
    {
        readonly Dictionary<string, DocumentProperty> props = new Dictionary<string, DocumentProperty>(StringComparer.OrdinalIgnoreCase);

        internal DocumentProperties(OfficePackage package)
        {
            XDocument core = package == null ? null : package.Part("docProps/core.xml");
            Set("Title", "title", core);
            Set("Subject", "subject", core);
            Set("Author", "creator", core);
            Set("Keywords", "keywords", core);
        }

        void Set(string name, string element, XDocument core)
        {
            XElement e = core == null ? null : core.Root.Elements().FirstOrDefault(x => x.Name.LocalName == element);
            props[name] = new DocumentProperty { Name = name, Value = e == null ? "" : e.Value };
        }

        /// <summary>
        /// Holds only Title, Subject, Author and Keywords, read from docProps/core.xml. Any other
        /// name, such as Comments, Category or Company (built-in properties that Office also
        /// offers), throws KeyNotFoundException here. A file with no core part gives empty strings.
        /// </summary>
        public DocumentProperty Item(object Index) { return props[Convert.ToString(Index)]; }
        public IEnumerator GetEnumerator() { return props.Values.GetEnumerator(); }
    }

    /// <summary>An opened Office Open XML package (a zip of XML parts), or null for other files.</summary>
    internal class OfficePackage
    {
        readonly Dictionary<string, byte[]> parts = new Dictionary<string, byte[]>();

        internal static OfficePackage Open(string path)
        {
            path = Output.LocalPath(path);
            byte[] head = new byte[2];
            using (FileStream f = File.OpenRead(path))
                if (f.Read(head, 0, 2) < 2 || head[0] != 'P' || head[1] != 'K')
                    return null;
            var p = new OfficePackage();
            using (ZipArchive zip = ZipFile.OpenRead(path))
                foreach (ZipArchiveEntry e in zip.Entries)
                    using (var s = e.Open())
                    using (var m = new MemoryStream())
                    {
                        s.CopyTo(m);
                        p.parts[e.FullName.TrimStart('/')] = m.ToArray();
                    }
            return p;
        }

        internal XDocument Part(string name)
        {
            byte[] b;
            if (!parts.TryGetValue(name, out b))
                return null;
            using (var m = new MemoryStream(b))
                return XDocument.Load(m);
        }

        /// <summary>The targets of a part's relationships by id (its _rels/X.rels part).</summary>
        internal Dictionary<string, string> Relationships(string partName)
        {
            var result = new Dictionary<string, string>();
            int slash = partName.LastIndexOf('/');
            XDocument rels = Part(partName.Substring(0, slash + 1) + "_rels/" + partName.Substring(slash + 1) + ".rels");
            if (rels != null)
                foreach (XElement r in rels.Root.Elements())
                    result[(string)r.Attribute("Id")] = (string)r.Attribute("Target");
            return result;
        }

        internal bool HasPart(string prefix) { return parts.Keys.Any(k => k.StartsWith(prefix)); }
    }

    /// <summary>A line of text placed on a page: x, y of its baseline in points from the lower left.</summary>
    internal class TextLine
    {
        internal double X, Y;
        internal string Text;
        internal TextLine(double x, double y, string text) { X = x; Y = y; Text = text; }
    }

    internal class PrintPage
    {
        internal double Width, Height;
        internal List<TextLine> Lines = new List<TextLine>();
        internal PrintPage(double w, double h) { Width = w; Height = h; }
    }

    internal static class Output
    {
        internal const double FontSize = 10, CharWidth = 6, LineHeight = 12;

        /// <summary>Paths reach the stand-ins in Windows form; off Windows the separators are turned.</summary>
        internal static string LocalPath(string path)
        {
            return Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;
        }

        internal static string DefaultPrinterPort() { return StandIn.Printer.Port() ?? throw new IOException("There is no default printer"); }

        static string Escape(string s) { return StandIn.PostScript.Escape(new string(s.Select(c => c < 128 ? c : '?').ToArray())); }

        internal static void WritePostScript(string path, string title, IList<PrintPage> pages)
        {
            var ps = new List<string>();
            foreach (PrintPage p in pages)
            {
                var page = new StringBuilder();
                page.AppendFormat("<< /PageSize [{0} {1}] >> setpagedevice\n", Num(p.Width), Num(p.Height));
                page.AppendFormat("/Courier findfont {0} scalefont setfont\n", Num(FontSize));
                foreach (TextLine l in p.Lines)
                    page.AppendFormat("{0} {1} moveto ({2}) show\n", Num(l.X), Num(l.Y), Escape(l.Text));
                ps.Add(page.ToString());
            }
            StandIn.PostScript.Write(LocalPath(path), title, ps, Encoding.ASCII);
        }

        internal static void WritePdf(string path, IList<PrintPage> pages, IDictionary<string, string> info)
        {
            var pdf = new StandIn.PdfFile();
            var kids = new StringBuilder();
            pdf.Put(1, "/Type /Catalog /Pages 2 0 R");
            pdf.Put(3, "/Type /Font /Subtype /Type1 /BaseFont /Courier");
            int n = 4;
            foreach (PrintPage p in pages)
            {
                var content = new StringBuilder("BT /F1 " + Num(FontSize) + " Tf\n");
                foreach (TextLine l in p.Lines)
                    content.AppendFormat("1 0 0 1 {0} {1} Tm ({2}) Tj\n", Num(l.X), Num(l.Y), Escape(l.Text));
                content.Append("ET");
                pdf.Put(n, "", StandIn.PdfFile.Bytes(content.ToString()));
                pdf.Put(n + 1, "/Type /Page /Parent 2 0 R /MediaBox [0 0 " + Num(p.Width) + " " + Num(p.Height) + "] /Resources << /Font << /F1 3 0 R >> >> /Contents " + n + " 0 R");
                kids.Append(n + 1).Append(" 0 R ");
                n += 2;
            }
            pdf.Put(2, "/Type /Pages /Kids [" + kids + "] /Count " + pages.Count);
            var infoDict = new StringBuilder("/Producer (Office stand-in)");
            foreach (var kv in info)
                infoDict.Append(" /").Append(kv.Key).Append(" (").Append(Escape(kv.Value)).Append(")");
            pdf.Put(n, infoDict.ToString());
            pdf.Write(LocalPath(path), "1.4", n);
        }

        internal static string Html(string title, string body)
        {
            return "<html>\n<head><meta charset=\"utf-8\"><title>" + Encode(title) + "</title></head>\n<body>\n" + body + "</body>\n</html>\n";
        }

        internal static string Encode(string s) { return System.Net.WebUtility.HtmlEncode(s); }

        internal static string Num(double d) { return d.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture); }
    }
}
