// Stand-in for Microsoft Excel (the "Excel.Application" automation server) and the interop types
// of Microsoft.Office.Interop.Excel that the converters name. Only the members they call are here.
// Workbooks are read from the stand-in's own XML form (see Workbook.cs and the README); printing,
// PDF export and HTML/workbook saving write real output derived from the opened workbook.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlCorruptLoad { xlNormalLoad = 0 }
    public enum XlSheetVisibility { xlSheetVisible = -1, xlSheetHidden = 0 }
    public enum XlFileFormat { xlHtml = 44, xlOpenXMLWorkbook = 51, xlOpenXMLWorkbookMacroEnabled = 52 }
    public enum XlSaveAsAccessMode { xlNoChange = 1 }
    public enum XlPageOrientation { xlPortrait = 1, xlLandscape = 2 }
    public enum XlOrder { xlDownThenOver = 1, xlOverThenDown = 2 }
    public enum XlFixedFormatType { xlTypePDF = 0 }

    [ProgId("Excel.Application")]
    public class Application
    {
        public bool DisplayAlerts { get; set; } = true;
        public bool Visible { get; set; }
        public bool EnableEvents { get; set; } = true;
        public string Version { get { return "16.0"; } }
        public Workbooks Workbooks { get; private set; }

        public Application() { Workbooks = new Workbooks(this); }
    }

    public class Workbooks
    {
        readonly Application app;
        readonly List<Workbook> open = new List<Workbook>();
        internal Workbooks(Application app) { this.app = app; }

        internal void Closed(Workbook wb) { open.Remove(wb); }

        public Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null, object Format = null,
            object Password = null, object WriteResPassword = null, object IgnoreReadOnlyRecommended = null,
            object Origin = null, object Delimiter = null, object Editable = null, object Notify = null,
            object Converter = null, object AddToMru = null, object Local = null,
            XlCorruptLoad CorruptLoad = XlCorruptLoad.xlNormalLoad)
        {
            var wb = Workbook.Load(this, Filename);
            open.Add(wb);
            return wb;
        }

        // True when an optional argument was passed (VB passes Type.Missing for the ones left out).
        internal static bool Given(object arg) { return arg != null && !(arg is System.Reflection.Missing); }
    }
}
