// Stand-in for Excel's Workbook, Sheets and document properties (Microsoft.Office.Interop.Excel).
// A workbook file here is the stand-in's XML form, whatever its extension (.xls, .xlsx):
//   <workbook title=".." subject=".." author=".." keywords=".." vbProject="false" activeSheet="Sheet1">
//     <worksheet name=".." ...> (see Worksheet.cs)   <chart name=".." ...> (see Chart in Worksheet.cs)
// SaveAs writes the workbook again in that form (xlOpenXMLWorkbook*) or as HTML (xlHtml);
// ExportAsFixedFormat writes a PDF and PrintOut PostScript of its printed pages (Print.cs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.Excel
{
    public class Workbook
    {
        readonly Workbooks owner;
        internal XDocument doc;
        internal string path;
        internal readonly List<SheetBase> sheets = new List<SheetBase>();
        internal SheetBase active;

        internal static Workbook Load(Workbooks owner, string file)
        {
            var wb = new Workbook(owner);
            wb.path = file;
            wb.doc = XDocument.Load(file);
            var root = wb.doc.Root;
            // A file that is not a workbook raises IOException here, where Excel raises a
            // COMException.
            if (root == null || root.Name.LocalName != "workbook")
                throw new IOException("Excel cannot open the file '" + file + "': not a workbook");
            foreach (var e in root.Elements())
            {
                if (e.Name.LocalName == "worksheet") wb.sheets.Add(new WorksheetClass(wb, e));
                else if (e.Name.LocalName == "chart") wb.sheets.Add(new ChartClass(wb, e));
            }
            if (wb.sheets.Count == 0)
                throw new IOException("Excel cannot open the file '" + file + "': no sheets");
            string act = (string)root.Attribute("activeSheet");
            wb.active = wb.sheets.FirstOrDefault(s => s.Name == act) ?? wb.sheets[0];
            return wb;
        }

        Workbook(Workbooks owner) { this.owner = owner; }

        internal string Attr(string name) { return (string)doc.Root.Attribute(name) ?? ""; }

        public string Name { get { return Path.GetFileName(path); } }
        public bool HasVBProject { get { return Attr("vbProject") == "true"; } }
        public object BuiltinDocumentProperties { get { return new DocumentProperties(this); } }
        public Sheets Worksheets { get { return new Sheets(sheets.OfType<WorksheetClass>()); } }
        public Sheets Charts { get { return new Sheets(sheets.OfType<ChartClass>()); } }
        public object ActiveSheet { get { return active; } }
        public Chart ActiveChart { get { return active as Chart; } }

        /// <summary>
        /// SaveChanges and Filename are ignored and nothing is saved, unlike Excel, which saves the
        /// workbook when SaveChanges is True.
        /// </summary>
        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
        {
            owner.Closed(this);
        }

        public void SaveAs(object Filename = null, object FileFormat = null, object Password = null,
            object WriteResPassword = null, object ReadOnlyRecommended = null, object CreateBackup = null,
            XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange, object ConflictResolution = null,
            object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null, object Local = null)
        {
            string file = Workbooks.Given(Filename) ? (string)Filename : path;
            var format = Workbooks.Given(FileFormat) ? (XlFileFormat)Convert.ToInt32(FileFormat) : XlFileFormat.xlOpenXMLWorkbook;
            // Formats other than HTML and the two Open XML workbook ones throw here, though Excel
            // can save many more.
            if (format == XlFileFormat.xlHtml)
                Print.WriteHtml(this, file);
            else if (format == XlFileFormat.xlOpenXMLWorkbook || format == XlFileFormat.xlOpenXMLWorkbookMacroEnabled)
                doc.Save(file);
            else
                throw new ArgumentException("File format not supported: " + format);
            path = file;
        }

        public void ExportAsFixedFormat(XlFixedFormatType Type, object Filename = null, object Quality = null,
            object IncludeDocProperties = null, object IgnorePrintAreas = null, object From = null, object To = null,
            object OpenAfterPublish = null, object FixedFormatExtClassPtr = null)
        {
            // Quality, IgnorePrintAreas and OpenAfterPublish are ignored here, unlike Excel.
            if (Type != XlFixedFormatType.xlTypePDF)
                throw new ArgumentException("Only PDF export is available");
            string file = Workbooks.Given(Filename) ? (string)Filename : Path.ChangeExtension(path, ".pdf");
            bool props = !Workbooks.Given(IncludeDocProperties) || Convert.ToBoolean(IncludeDocProperties);
            Print.WritePdf(this, Print.Range(Print.Pages(this), From, To), file, props);
        }

        // With PrintToFile and PrToFileName the PostScript goes to that file, else to the port of
        // the default printer.
        public void PrintOut(object From = null, object To = null, object Copies = null, object Preview = null,
            object ActivePrinter = null, object PrintToFile = null, object Collate = null, object PrToFileName = null,
            object IgnorePrintAreas = null)
        {
            string file;
            // ActivePrinter, Preview and Collate are ignored: output goes to the default printer's
            // port unless printed to a file, and each copy repeats the whole page range.
            if (Workbooks.Given(PrintToFile) && Convert.ToBoolean(PrintToFile) && Workbooks.Given(PrToFileName))
                file = (string)PrToFileName;
            else
                file = StandIn.Printer.Port() ?? throw new InvalidOperationException("No default printer");
            var pages = Print.Range(Print.Pages(this), From, To);
            int copies = Workbooks.Given(Copies) ? Convert.ToInt32(Copies) : 1;
            var all = new List<Print.Page>();
            for (int i = 0; i < copies; i++) all.AddRange(pages);
            Print.WritePostScript(this, all, file);
        }
    }

    public abstract class SheetBase
    {
        internal readonly Workbook wb;
        internal readonly XElement e;
        internal SheetBase(Workbook wb, XElement e) { this.wb = wb; this.e = e; PageSetup = new PageSetup(e); }

        internal string Attr(string name, string def = "") { return (string)e.Attribute(name) ?? def; }
        internal double Num(string name, double def) { var a = e.Attribute(name); return a == null ? def : (double)a; }

        public string Name { get { return Attr("name"); } }
        public XlSheetVisibility Visible { get { return Attr("visible", "true") == "true" ? XlSheetVisibility.xlSheetVisible : XlSheetVisibility.xlSheetHidden; } }
        public PageSetup PageSetup { get; private set; }

        public void Select(object Replace = null)
        {
            if (Visible != XlSheetVisibility.xlSheetVisible)
                throw new InvalidOperationException("Select method of " + GetType().Name + " class failed");
            wb.active = this;
        }
    }

    public class Sheets : IEnumerable
    {
        readonly List<SheetBase> list;
        internal Sheets(IEnumerable<SheetBase> items) { list = items.ToList(); }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    // Stands in for Microsoft.Office.Core.DocumentProperties as Excel hands it out (late-bound).
    public class DocumentProperties
    {
        readonly Workbook wb;
        internal DocumentProperties(Workbook wb) { this.wb = wb; }
        public DocumentProperty Item(object Index)
        {
            // Any name gives a property here, with an empty value when the workbook lacks that
            // attribute, while Excel throws for a name that is not a built-in property.
            return new DocumentProperty(Convert.ToString(Index), wb.Attr(Convert.ToString(Index).ToLowerInvariant()));
        }
    }

    public class DocumentProperty
    {
        internal DocumentProperty(string name, string value) { Name = name; Value = value; }
        public string Name { get; private set; }
        public object Value { get; private set; }
    }
}
