// Stand-in for Excel's printing, PDF export and HTML save: lays the workbook's visible sheets out
// in printed pages (as Excel paginates them: its page breaks, print order, zoom, margins and
// repeated titles) and writes them as PostScript, as a PDF or as an HTML page.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using StandIn;

namespace Microsoft.Office.Interop.Excel
{
    internal static class Print
    {
        internal class Page
        {
            public double Width, Height;          // as oriented
            public bool Landscape;
            public readonly List<string> Ops = new List<string>();   // "T x y size text" or "B x y w h"
        }

        internal static List<Page> Pages(Workbook wb)
        {
            var pages = new List<Page>();
            foreach (var s in wb.sheets.Where(s => s.Visible == XlSheetVisibility.xlSheetVisible))
            {
                if (s is WorksheetClass) pages.AddRange(SheetPages((WorksheetClass)s));
                else pages.Add(ChartPage((ChartClass)s));
            }
            return pages;
        }

        internal static List<Page> Range(List<Page> pages, object from, object to)
        {
            int first = Workbooks.Given(from) ? Convert.ToInt32(from) : 1;
            int last = Workbooks.Given(to) ? Convert.ToInt32(to) : pages.Count;
            return pages.Skip(first - 1).Take(Math.Max(0, last - first + 1)).ToList();
        }

        static Page NewPage(SheetBase s)
        {
            var p = s.PageSetup.Paper;
            return new Page { Width = p[0], Height = p[1], Landscape = s.PageSetup.Orientation == XlPageOrientation.xlLandscape };
        }

        // Bands of rows or columns between page breaks: [first, last].
        static List<int[]> Bands(List<int> breaks, int last)
        {
            var bands = new List<int[]>();
            int start = 1;
            foreach (int b in breaks) { bands.Add(new[] { start, b - 1 }); start = b; }
            bands.Add(new[] { start, Math.Max(start, last) });
            return bands;
        }

        static IEnumerable<Page> SheetPages(WorksheetClass ws)
        {
            var rowBands = Bands(ws.Breaks(true), ws.lastRow);
            var colBands = Bands(ws.Breaks(false), ws.lastCol);
            var order = new List<int[][]>();
            if (ws.PageSetup.Order == XlOrder.xlDownThenOver)
                foreach (var c in colBands) foreach (var r in rowBands) order.Add(new[] { r, c });
            else
                foreach (var r in rowBands) foreach (var c in colBands) order.Add(new[] { r, c });
            foreach (var band in order) yield return SheetPage(ws, band[0], band[1]);
        }

        // The page's rows and columns, led by the repeated titles when the band starts after them.
        static List<int> Lines(int[] band, int[] titles)
        {
            var lines = new List<int>();
            if (titles[0] > 0 && band[0] > titles[1])
                for (int i = titles[0]; i <= titles[1]; i++) lines.Add(i);
            for (int i = band[0]; i <= band[1]; i++) lines.Add(i);
            return lines;
        }

        static Page SheetPage(WorksheetClass ws, int[] rows, int[] cols)
        {
            var page = NewPage(ws);
            var ps = ws.PageSetup;
            double scale = ws.Scale;
            double y = 0;
            foreach (int r in Lines(rows, ws.Titles(true)))
            {
                double h = ws.RowHeight(r), x = 0;
                foreach (int c in Lines(cols, ws.Titles(false)))
                {
                    // Only each cell's text is printed, in one font and without the sheet's cell
                    // fonts, fills or borders, unlike an Excel printout.
                    string text = ws.Text(r, c);
                    if (text != "")
                        page.Ops.Add(Op("T", ps.LeftMargin + (x + 2) * scale, page.Height - ps.TopMargin - (y + h - 4) * scale, Math.Min(10, h - 4) * scale, text));
                    x += ws.ColWidth(c);
                }
                y += h;
            }
            return page;
        }

        /// <summary>
        /// Every chart is drawn here as plain vertical bars of its source values under its title,
        /// whatever its chart type; Excel prints the chart as it is formatted.
        /// </summary>
        static Page ChartPage(ChartClass chart)
        {
            var page = NewPage(chart);
            var ps = chart.PageSetup;
            double top = page.Height - ps.TopMargin;
            page.Ops.Add(Op("T", ps.LeftMargin, top - 16, 16, chart.Attr("title", chart.Name)));
            var values = chart.Values();
            double max = values.Count == 0 ? 1 : Math.Max(1e-9, values.Max());
            double width = ps.ContentWidth / Math.Max(1, values.Count), height = ps.ContentHeight - 40;
            for (int i = 0; i < values.Count; i++)
                page.Ops.Add(Op("B", ps.LeftMargin + i * width + width * 0.1, ps.BottomMargin, width * 0.8, Math.Max(0, values[i]) / max * height));
            return page;
        }

        static string Op(string kind, double a, double b, double c, object d)
        {
            return string.Format(CultureInfo.InvariantCulture, "{0} {1:0.##} {2:0.##} {3:0.##} {4}", kind, a, b, c,
                d is double ? ((double)d).ToString("0.##", CultureInfo.InvariantCulture) : d);
        }

        static string[] Parts(string op) { return op.Split(new[] { ' ' }, 5); }

        // Landscape pages go out on portrait paper turned a quarter turn, as a printer driver does.
        internal static void WritePostScript(Workbook wb, List<Page> pages, string file)
        {
            var ps = new List<string>();
            foreach (var p in pages)
            {
                var sb = new StringBuilder();
                double w = p.Landscape ? p.Height : p.Width, h = p.Landscape ? p.Width : p.Height;
                sb.AppendFormat(CultureInfo.InvariantCulture, "<< /PageSize [{0} {1}] >> setpagedevice\n", w, h);
                if (p.Landscape) sb.AppendFormat(CultureInfo.InvariantCulture, "{0} 0 translate 90 rotate\n", w);
                foreach (var op in p.Ops)
                {
                    var a = Parts(op);
                    if (a[0] == "T")
                        sb.AppendFormat("/Helvetica findfont {0} scalefont setfont {1} {2} moveto ({3}) show\n", a[3], a[1], a[2], PostScript.Escape(a[4]));
                    else
                        sb.AppendFormat("{0} {1} {2} {3} rectfill\n", a[1], a[2], a[3], a[4]);
                }
                ps.Add(sb.ToString());
            }
            PostScript.Write(file, wb.Name, ps, Encoding.GetEncoding(28591), "Excel", prolog: "/pdfmark where {pop} {userdict /pdfmark /cleartomark load put} ifelse\n");
        }

        internal static void WritePdf(Workbook wb, List<Page> pages, string file, bool withProperties)
        {
            var pdf = new StandIn.PdfFile();
            pdf.Put(1, "/Type /Catalog /Pages 2 0 R");
            pdf.Put(3, "/Type /Font /Subtype /Type1 /BaseFont /Helvetica");
            var kids = new List<string>();
            int n = 4;
            foreach (var p in pages)
            {
                var content = new StringBuilder();
                foreach (var op in p.Ops)
                {
                    var a = Parts(op);
                    if (a[0] == "T")
                        content.AppendFormat("BT /F1 {0} Tf {1} {2} Td ({3}) Tj ET\n", a[3], a[1], a[2], PostScript.Escape(a[4]));
                    else
                        content.AppendFormat("{0} {1} {2} {3} re f\n", a[1], a[2], a[3], a[4]);
                }
                pdf.Put(n, "", StandIn.PdfFile.Bytes(content.ToString()));
                pdf.Put(n + 1, string.Format(CultureInfo.InvariantCulture,
                    "/Type /Page /Parent 2 0 R /MediaBox [0 0 {0} {1}] /Resources << /Font << /F1 3 0 R >> >> /Contents {2} 0 R",
                    p.Width, p.Height, n));
                kids.Add((n + 1) + " 0 R");
                n += 2;
            }
            pdf.Put(2, "/Type /Pages /Kids [" + string.Join(" ", kids) + "] /Count " + kids.Count);
            if (withProperties)
                pdf.Put(n, "/Title (" + PostScript.Escape(wb.Attr("title")) + ") /Subject (" + PostScript.Escape(wb.Attr("subject")) +
                    ") /Author (" + PostScript.Escape(wb.Attr("author")) + ") /Keywords (" + PostScript.Escape(wb.Attr("keywords")) + ") /Creator (Excel)");
            pdf.Write(file, "1.4", withProperties ? n : 0);
        }

        /// <summary>
        /// Each visible sheet becomes one bordered table, and each chart a single row of its
        /// numbers, in one HTML file; Excel's HTML save writes its own formatted markup and renders
        /// charts as images.
        /// </summary>
        internal static void WriteHtml(Workbook wb, string file)
        {
            var sb = new StringBuilder("<html>\n<head>\n<meta name=\"Generator\" content=\"Microsoft Excel\">\n<title>");
            sb.Append(WebUtility.HtmlEncode(wb.Attr("title"))).Append("</title>\n</head>\n<body>\n");
            foreach (var s in wb.sheets.Where(s => s.Visible == XlSheetVisibility.xlSheetVisible))
            {
                sb.Append("<h2>").Append(WebUtility.HtmlEncode(s.Name)).Append("</h2>\n<table border=\"1\">\n");
                var ws = s as WorksheetClass;
                if (ws == null)
                    sb.Append("<tr><td>").Append(string.Join("</td><td>", ((ChartClass)s).Values())).Append("</td></tr>\n");
                else
                    for (int r = 1; r <= ws.lastRow; r++)
                    {
                        sb.Append("<tr>");
                        for (int c = 1; c <= ws.lastCol; c++)
                        {
                            string text = WebUtility.HtmlEncode(ws.Text(r, c));
                            var link = ws.Hyperlinks.Cast<Hyperlink>().FirstOrDefault(l => l.Range.r1 == r && l.Range.c1 == c);
                            if (link != null)
                                text = "<a href=\"" + WebUtility.HtmlEncode(link.Address + (link.SubAddress == "" ? "" : "#" + link.SubAddress)) + "\">" + text + "</a>";
                            sb.Append("<td>").Append(text).Append("</td>");
                        }
                        sb.Append("</tr>\n");
                    }
                sb.Append("</table>\n");
            }
            sb.Append("</body>\n</html>\n");
            File.WriteAllText(file, sb.ToString());
        }
    }
}
