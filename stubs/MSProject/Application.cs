// Stand-in for Microsoft Project's automation object, which the converter creates late-bound with
// CreateObject("MSProject.Application"). Holds only the members the converter calls. It opens a
// project saved as XML (Project's XML file format: <Project> with Title, Subject, Author,
// Keywords and <Tasks><Task> with ID, Name, Duration, Start, Finish), prints its task table as
// PostScript to a printer's port (through the printer stand-in in stubs/System.Management), and
// serves the file's document properties.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml.Linq;

namespace MSProject
{
    [ProgId("MSProject.Application")]
    public class Application
    {
        const int CharWidth = 6, LineHeight = 12, PageWidth = 540, RowsPerPage = 60;
        string printerName;

        public bool DisplayAlerts { get; set; }
        public bool Visible { get; set; }
        public string Version { get { return "9.0"; } }
        public Project ActiveProject { get; private set; }

        public bool FileOpen(string Name, object ReadOnly = null)
        {
            XElement root;
            try { root = XDocument.Load(Name).Root; }
            catch (Exception e) { throw new COMException("The file " + Name + " could not be opened: " + e.Message); }
            if (root == null || root.Name.LocalName != "Project")
                throw new COMException("The file " + Name + " is not a project file.");
            ActiveProject = new Project(Name, root);
            return true;
        }

        public bool FileClose(object Save = null)
        {
            ActiveProject = null;
            return true;
        }

        public bool FileExit(object Save = null)
        {
            ActiveProject = null;
            return true;
        }

        // Chooses the printer that FilePrint prints to; without it, FilePrint uses the default printer.
        public bool FilePrintSetup(string Printer)
        {
            if (StandIn.Printer.Port(Printer) == null)
                throw new COMException("The printer " + Printer + " is not installed.");
            printerName = Printer;
            return true;
        }

        // Prints the task table from page FromPage on. A table wider than the page is scaled down
        // to one page across when OnePageWide is set, otherwise it goes on across more pages.
        public bool FilePrint(int FromPage = 1, bool OnePageWide = false)
        {
            if (ActiveProject == null)
                throw new COMException("No project is open.");
            string port = StandIn.Printer.Port(printerName);
            if (port == null)
                throw new COMException("No printer is installed.");

            List<string> lines = ActiveProject.TableLines();
            int width = lines.Max(l => l.Length) * CharWidth;
            double scale = OnePageWide && width > PageWidth ? (double)PageWidth / width : 1;
            int across = scale < 1 ? 1 : (width + PageWidth - 1) / PageWidth;
            int down = (lines.Count + RowsPerPage - 1) / RowsPerPage;
            var pages = new List<string>();
            for (int d = 0; d < down; d++)
                for (int a = 0; a < across; a++)
                {
                    var page = new StringBuilder("gsave\n/Courier findfont 10 scalefont setfont\n36 36 540 720 rectclip\n36 756 translate\n");
                    if (scale < 1) page.AppendFormat(CultureInfo.InvariantCulture, "{0:0.####} {0:0.####} scale\n", scale);
                    if (a > 0) page.AppendFormat(CultureInfo.InvariantCulture, "{0} 0 translate\n", -a * PageWidth);
                    int row = 0;
                    foreach (string line in lines.Skip(d * RowsPerPage).Take(RowsPerPage))
                        page.AppendFormat(CultureInfo.InvariantCulture, "0 {0} moveto ({1}) show\n", -LineHeight * ++row, StandIn.PostScript.Escape(line));
                    pages.Add(page.Append("grestore\n").ToString());
                }
            pages = pages.Skip(Math.Max(FromPage, 1) - 1).ToList();
            StandIn.PostScript.Write(port, ActiveProject.Title, pages, new UTF8Encoding(), "Microsoft Project");
            return true;
        }
    }

    public class Project
    {
        readonly XElement root;

        internal Project(string path, XElement root)
        {
            this.root = root;
            Title = Value(root, "Title");
            if (Title.Length == 0) Title = Path.GetFileNameWithoutExtension(path);
            BuiltinDocumentProperties = new DocumentProperties(root);
        }

        internal string Title { get; private set; }
        public DocumentProperties BuiltinDocumentProperties { get; private set; }

        internal static string Value(XElement e, string name)
        {
            XElement child = e.Elements().FirstOrDefault(c => c.Name.LocalName == name);
            return child == null ? "" : child.Value.Trim();
        }

        internal List<string> TableLines()
        {
            var rows = new List<string[]> { new[] { "ID", "Task Name", "Duration", "Start", "Finish" } };
            foreach (XElement task in root.Descendants().Where(e => e.Name.LocalName == "Task"))
                rows.Add(new[] { Value(task, "ID"), Value(task, "Name"), Value(task, "Duration"), Value(task, "Start"), Value(task, "Finish") });
            int[] widths = Enumerable.Range(0, 5).Select(c => rows.Max(r => r[c].Length)).ToArray();
            return rows.Select(r => string.Join("  ", r.Select((v, c) => v.PadRight(widths[c]))).TrimEnd()).ToList();
        }
    }

    public class DocumentProperties
    {
        readonly XElement root;

        internal DocumentProperties(XElement root) { this.root = root; }

        public DocumentProperty Item(string Index)
        {
            return new DocumentProperty { Value = Project.Value(root, Index) };
        }
    }

    public class DocumentProperty
    {
        public string Value { get; internal set; }
    }
}
