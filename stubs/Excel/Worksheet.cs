// Stand-in for Excel's Worksheet, Chart, PageSetup, Range, Hyperlink, HPageBreaks/VPageBreaks and
// Shape/LinkFormat (Microsoft.Office.Interop.Excel), read from the workbook's XML form:
//   <worksheet name="Sheet1" visible="true" paperSize="1" orientation="portrait|landscape"
//              zoom="100|false" order="downThenOver|overThenDown" leftMargin="50.4" rightMargin="50.4"
//              topMargin="54" bottomMargin="54" printTitleRows="$1:$1" printTitleColumns="$A:$A">
//     <column index="2" width="120"/>  <row index="3" height="30"/>      (defaults 48 and 15 points)
//     <cell ref="A1">text</cell>  <hyperlink ref="B3" address="http://.." subAddress=""/>
//     <rowBreak before="40"/>  <columnBreak before="8"/>                  (manual page breaks)
//     <shape name="Logo" link="logo.png"/>
//   <chart name="Chart1" title="Sales" values="Sheet1!B2:B5" (and the page attributes above)/>
// Page breaks are the manual ones plus those Excel adds where a page is full.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.Excel
{
    public interface Worksheet
    {
        string Name { get; }
        XlSheetVisibility Visible { get; }
        PageSetup PageSetup { get; }
        void Select(object Replace = null);
        Shapes Shapes { get; }
        Hyperlinks Hyperlinks { get; }
        Range Rows { get; }
        Range Columns { get; }
        HPageBreaks HPageBreaks { get; }
        VPageBreaks VPageBreaks { get; }
        Range Range(object Cell1, object Cell2 = null);
    }

    public interface Chart
    {
        string Name { get; }
        XlSheetVisibility Visible { get; }
        PageSetup PageSetup { get; }
        void Select(object Replace = null);
    }

    public class WorksheetClass : SheetBase, Worksheet
    {
        const double DefaultWidth = 48, DefaultHeight = 15;
        internal readonly Dictionary<long, string> cells = new Dictionary<long, string>();
        readonly Dictionary<int, double> widths = new Dictionary<int, double>();
        readonly Dictionary<int, double> heights = new Dictionary<int, double>();
        readonly List<Hyperlink> links = new List<Hyperlink>();
        readonly List<Shape> shapes = new List<Shape>();
        internal int lastRow, lastCol;

        internal WorksheetClass(Workbook wb, XElement e) : base(wb, e)
        {
            foreach (var x in e.Elements())
            {
                switch (x.Name.LocalName)
                {
                    case "column": widths[(int)x.Attribute("index")] = (double)x.Attribute("width"); break;
                    case "row": heights[(int)x.Attribute("index")] = (double)x.Attribute("height"); break;
                    case "cell":
                        var c = Range((string)x.Attribute("ref"));
                        cells[Key(c.r1, c.c1)] = x.Value;
                        Used(c.r1, c.c1);
                        break;
                    case "hyperlink":
                        var l = Range((string)x.Attribute("ref"));
                        links.Add(new Hyperlink(l, (string)x.Attribute("address") ?? "", (string)x.Attribute("subAddress") ?? ""));
                        Used(l.r2, l.c2);
                        break;
                    case "shape": shapes.Add(new Shape(this, (string)x.Attribute("name"), (string)x.Attribute("link"))); break;
                }
            }
        }

        void Used(int r, int c) { lastRow = Math.Max(lastRow, r); lastCol = Math.Max(lastCol, c); }
        internal static long Key(int r, int c) { return (long)r << 16 | (uint)c; }
        internal string Text(int r, int c) { string t; return cells.TryGetValue(Key(r, c), out t) ? t : ""; }
        internal double RowHeight(int r) { double h; return heights.TryGetValue(r, out h) ? h : DefaultHeight; }
        internal double ColWidth(int c) { double w; return widths.TryGetValue(c, out w) ? w : DefaultWidth; }
        internal double RowsHeight(int from, int to) { return Sum(heights, DefaultHeight, from, to); }
        internal double ColsWidth(int from, int to) { return Sum(widths, DefaultWidth, from, to); }

        static double Sum(Dictionary<int, double> set, double def, int from, int to)
        {
            if (to < from) return 0;
            return (to - from + 1) * def + set.Where(p => p.Key >= from && p.Key <= to).Sum(p => p.Value - def);
        }

        public Shapes Shapes { get { return new Shapes(shapes); } }
        public Hyperlinks Hyperlinks { get { return new Hyperlinks(links); } }
        public Range Rows { get { return new Range(this, 1, 1, Excel.Range.MaxRow, Excel.Range.MaxCol, Excel.Range.Kind.Rows); } }
        public Range Columns { get { return new Range(this, 1, 1, Excel.Range.MaxRow, Excel.Range.MaxCol, Excel.Range.Kind.Columns); } }
        public HPageBreaks HPageBreaks { get { return new HPageBreaks(Breaks(true).Select(r => new HPageBreak(new Range(this, r, 1, r, 1)))); } }
        public VPageBreaks VPageBreaks { get { return new VPageBreaks(Breaks(false).Select(c => new VPageBreak(new Range(this, 1, c, 1, c)))); } }

        public Range Range(object Cell1, object Cell2 = null)
        {
            // Cell1 and Cell2 must be address strings here; Excel also accepts Range objects,
            // which fail this cast.
            var a = Parse((string)Cell1);
            if (Workbooks.Given(Cell2))
            {
                var b = Parse((string)Cell2);
                return new Range(this, a.r1, a.c1, b.r2, b.c2);
            }
            return a;
        }

        // "A1", "$B$3", "A1:C4"
        Range Parse(string address)
        {
            var parts = address.Replace("$", "").Split(':');
            int[] first = Cell(parts[0]), last = Cell(parts[parts.Length - 1]);
            return new Range(this, first[0], first[1], last[0], last[1]);
        }

        static int[] Cell(string a)
        {
            int i = 0, col = 0;
            for (; i < a.Length && char.IsLetter(a[i]); i++) col = col * 26 + char.ToUpperInvariant(a[i]) - 'A' + 1;
            // A bad address throws ArgumentException here, where Excel raises a COMException.
            if (col == 0 || i == a.Length) throw new ArgumentException("Method 'Range' of object '_Worksheet' failed: " + a);
            return new[] { int.Parse(a.Substring(i)), col };
        }

        // The title rows/columns ("$1:$2", "$A:$B") as first..last index, or 0..0.
        internal int[] Titles(bool rows)
        {
            string t = rows ? PageSetup.PrintTitleRows : PageSetup.PrintTitleColumns;
            if (t == "") return new[] { 0, 0 };
            var p = t.Replace("$", "").Split(':');
            return rows ? new[] { int.Parse(p[0]), int.Parse(p[1]) } : new[] { Cell(p[0] + "1")[1], Cell(p[1] + "1")[1] };
        }

        internal double Scale
        {
            get
            {
                // Zoom False is read as fitting the used range onto one page in both directions;
                // Excel instead follows FitToPagesWide and FitToPagesTall, which may allow several
                // pages.
                if (!(PageSetup.Zoom is bool)) return Convert.ToDouble(PageSetup.Zoom) / 100;
                // Fit to one page: the used range is scaled down until it fits.
                double w = PageSetup.ContentWidth / Math.Max(1, ColsWidth(1, lastCol));
                double h = PageSetup.ContentHeight / Math.Max(1, RowsHeight(1, lastRow));
                return Math.Min(1, Math.Min(w, h));
            }
        }

        // Rows (or columns) that start a new page: the manual breaks, and where the used range no
        // longer fits the printable area (less the repeated titles on the pages after the first).
        // None on a sheet fitted to a page: Excel ignores its manual breaks.
        internal List<int> Breaks(bool rows)
        {
            var manual = e.Elements(rows ? "rowBreak" : "columnBreak").Select(x => (int)x.Attribute("before")).ToList();
            var result = new List<int>();
            if (PageSetup.Zoom is bool) return result;
            int last = rows ? lastRow : lastCol;
            int[] titles = Titles(rows);
            double titleSize = titles[0] == 0 ? 0 : rows ? RowsHeight(titles[0], titles[1]) : ColsWidth(titles[0], titles[1]);
            double avail = (rows ? PageSetup.ContentHeight : PageSetup.ContentWidth) / Scale;
            double used = 0;
            for (int i = 1; i <= last; i++)
            {
                double size = rows ? RowHeight(i) : ColWidth(i);
                bool full = used > 0 && used + size > avail;
                if (i > 1 && (manual.Contains(i) || full))
                {
                    result.Add(i);
                    used = i > titles[1] ? titleSize : 0;
                }
                used += size;
            }
            return result;
        }
    }

    public class ChartClass : SheetBase, Chart
    {
        internal ChartClass(Workbook wb, XElement e) : base(wb, e) { }

        // The numbers of the source range "Sheet!B2:B5" the chart plots.
        internal List<double> Values()
        {
            var src = Attr("values").Split('!');
            var values = new List<double>();
            var sheet = wb.sheets.OfType<WorksheetClass>().FirstOrDefault(s => s.Name == src[0]);
            if (sheet == null || src.Length < 2) return values;
            var r = sheet.Range(src[1]);
            for (int row = r.r1; row <= r.r2; row++)
                for (int col = r.c1; col <= r.c2; col++)
                {
                    double v;
                    if (double.TryParse(sheet.Text(row, col), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out v))
                        values.Add(v);
                }
            return values;
        }
    }

    public class PageSetup
    {
        readonly XElement e;
        internal PageSetup(XElement e) { this.e = e; }
        string Attr(string name, string def) { return (string)e.Attribute(name) ?? def; }
        double Num(string name, double def) { var a = e.Attribute(name); return a == null ? def : (double)a; }

        public int PaperSize { get { return (int)Num("paperSize", 1); } }
        // A percentage, or False when the sheet is set to fit to pages.
        public object Zoom { get { string z = Attr("zoom", "100"); return z == "false" ? (object)false : int.Parse(z); } }
        public XlPageOrientation Orientation { get { return Attr("orientation", "portrait") == "landscape" ? XlPageOrientation.xlLandscape : XlPageOrientation.xlPortrait; } }
        public XlOrder Order { get { return Attr("order", "downThenOver") == "overThenDown" ? XlOrder.xlOverThenDown : XlOrder.xlDownThenOver; } }
        public double LeftMargin { get { return Num("leftMargin", 50.4); } }
        public double RightMargin { get { return Num("rightMargin", 50.4); } }
        public double TopMargin { get { return Num("topMargin", 54); } }
        public double BottomMargin { get { return Num("bottomMargin", 54); } }
        public string PrintTitleRows { get { return Attr("printTitleRows", ""); } }
        public string PrintTitleColumns { get { return Attr("printTitleColumns", ""); } }

        // Paper size in points as oriented (width, height).
        internal double[] Paper
        {
            get
            {
                double[] p;
                // Paper size codes not listed here fall back to letter, though Excel supports many
                // more sizes.
                switch (PaperSize)
                {
                    case 3: case 17: p = new double[] { 792, 1224 }; break;   // tabloid, 11x17
                    case 4: p = new double[] { 1224, 792 }; break;            // ledger
                    case 5: p = new double[] { 612, 1008 }; break;            // legal
                    case 7: p = new double[] { 522, 756 }; break;             // executive
                    case 8: p = new double[] { 842, 1191 }; break;            // A3
                    case 9: p = new double[] { 595, 842 }; break;             // A4
                    case 16: p = new double[] { 720, 1008 }; break;           // 10x14
                    default: p = new double[] { 612, 792 }; break;            // letter
                }
                return Orientation == XlPageOrientation.xlLandscape ? new[] { p[1], p[0] } : p;
            }
        }
        internal double ContentWidth { get { return Paper[0] - LeftMargin - RightMargin; } }
        internal double ContentHeight { get { return Paper[1] - TopMargin - BottomMargin; } }
    }

    public class Range
    {
        internal const int MaxRow = 1048576, MaxCol = 16384;
        internal enum Kind { Cells, Rows, Columns }
        internal readonly WorksheetClass sheet;
        internal readonly int r1, c1, r2, c2;
        readonly Kind kind;

        internal Range(WorksheetClass sheet, int r1, int c1, int r2, int c2, Kind kind = Kind.Cells)
        {
            this.sheet = sheet; this.r1 = r1; this.c1 = c1; this.r2 = r2; this.c2 = c2; this.kind = kind;
        }

        public int Row { get { return r1; } }
        public int Column { get { return c1; } }
        public double Top { get { return sheet.RowsHeight(1, r1 - 1); } }
        public double Left { get { return sheet.ColsWidth(1, c1 - 1); } }
        public double Height { get { return sheet.RowsHeight(r1, r2); } }
        public double Width { get { return sheet.ColsWidth(c1, c2); } }
        public Range Cells { get { return this; } }

        // Null (DBNull) when the cells of the range show different text.
        public object Text
        {
            get
            {
                string first = sheet.Text(r1, c1);
                for (int r = r1; r <= Math.Min(r2, sheet.lastRow); r++)
                    for (int c = c1; c <= Math.Min(c2, sheet.lastCol); c++)
                        if (sheet.Text(r, c) != first) return DBNull.Value;
                return first;
            }
        }

        // Rows(i) / Columns(i) give that whole row or column; on cells, Item(row, column) is relative.
        public Range this[object RowIndex, object ColumnIndex = null]
        {
            get
            {
                int i = Convert.ToInt32(RowIndex);
                if (kind == Kind.Rows) return new Range(sheet, r1 + i - 1, c1, r1 + i - 1, c2);
                if (kind == Kind.Columns) return new Range(sheet, r1, c1 + i - 1, r2, c1 + i - 1);
                int j = Workbooks.Given(ColumnIndex) ? Convert.ToInt32(ColumnIndex) : 1;
                return new Range(sheet, r1 + i - 1, c1 + j - 1, r1 + i - 1, c1 + j - 1);
            }
        }

        /// <summary>
        /// Selecting a range here only activates its sheet and does not select the range's cells;
        /// Excel selects the cells and fails when the sheet is not active.
        /// </summary>
        public object Select() { sheet.Select(); return true; }
    }

    public class Hyperlink
    {
        internal Hyperlink(Range range, string address, string subAddress) { Range = range; Address = address; SubAddress = subAddress; }
        public Range Range { get; private set; }
        public string Address { get; private set; }
        public string SubAddress { get; private set; }
    }

    public class Collection<T> : IEnumerable
    {
        readonly List<T> list;
        internal Collection(IEnumerable<T> items) { list = items.ToList(); }
        public int Count { get { return list.Count; } }
        /// <summary>
        /// Only numeric indexes work here; Excel's Shapes.Item also takes a shape name, which fails
        /// to convert here.
        /// </summary>
        public T Item(object Index) { return list[Convert.ToInt32(Index) - 1]; }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class Hyperlinks : Collection<Hyperlink> { internal Hyperlinks(IEnumerable<Hyperlink> l) : base(l) { } }
    public class Shapes : Collection<Shape> { internal Shapes(IEnumerable<Shape> l) : base(l) { } }
    public class HPageBreaks : Collection<HPageBreak> { internal HPageBreaks(IEnumerable<HPageBreak> l) : base(l) { } }
    public class VPageBreaks : Collection<VPageBreak> { internal VPageBreaks(IEnumerable<VPageBreak> l) : base(l) { } }

    // Location is the first cell below (HPageBreak) or right of (VPageBreak) the break.
    public class HPageBreak { internal HPageBreak(Range r) { Location = r; } public Range Location { get; private set; } }
    public class VPageBreak { internal VPageBreak(Range r) { Location = r; } public Range Location { get; private set; } }

    public class Shape
    {
        readonly WorksheetClass sheet;
        readonly string link;
        internal Shape(WorksheetClass sheet, string name, string link) { this.sheet = sheet; Name = name; this.link = link; }
        public string Name { get; private set; }

        // Only a linked picture or object has a LinkFormat, as in Excel.
        public LinkFormat LinkFormat
        {
            get
            {
                if (string.IsNullOrEmpty(link)) throw new InvalidOperationException("The shape '" + Name + "' is not linked");
                return new LinkFormat(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(sheet.wb.path)), link));
            }
        }
    }

    public class LinkFormat
    {
        readonly string source;
        internal LinkFormat(string source) { this.source = source; }
        // Updating reads the linked source again; a missing source is an error, as in Excel.
        public void Update()
        {
            // The source is only checked for existence and never read, so nothing in the workbook
            // changes.
            if (!File.Exists(source)) throw new FileNotFoundException("Cannot update the link", source);
        }
    }
}
