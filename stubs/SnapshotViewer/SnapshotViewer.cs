// Stand-in for the snapshot viewer ActiveX control (SnapshotViewerControl.ISnapshotViewer), which
// can't be had here. The AxHost wrapper (011) takes it where it would take the COM object.
// SnapshotPath opens the snapshot file (a missing file is an error, as in the control);
// PrintSnapshot prints it to the default printer: PostScript holding the file's name and the text
// found in it (runs of printable characters), 60 lines a page, written to the port of the default
// printer that the printer stand-in (stubs/System.Management, Win32_Printer) gives. No print
// dialog is shown. Members the converter does not call throw NotImplementedException.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using SnapshotViewerControl;
using StandIn;

namespace SnapshotViewerStandIn
{
    public class SnapshotViewer : ISnapshotViewer
    {
        const int LinesPerPage = 60;
        string path;
        List<string> lines = new List<string>();

        public string SnapshotPath
        {
            get { return path; }
            set
            {
                lines = TextOf(File.ReadAllBytes(value));
                path = value;
                PageCount = Math.Max(1, (lines.Count + LinesPerPage - 1) / LinesPerPage);
                CurrentPage = 1;
                ReadyState = 4;
            }
        }
        public string CompressedPath { get; set; }
        public SnapZoom Zoom { get; set; }
        public bool AllowContextMenu { get; set; }
        public bool ShowNavigationButtons { get; set; }
        public int PageCount { get; set; }
        public int CurrentPage { get; set; }
        public int ReadyState { get; set; }
        public int Error { get; set; }

        public void PrintSnapshot(bool fShowDialog = true)
        {
            if (path == null)
                throw new InvalidOperationException("No snapshot is open");
            var pages = new List<string>();
            for (int page = 1; page <= PageCount; page++)
            {
                var ps = new StringBuilder("/Courier findfont 10 scalefont setfont\n");
                ps.Append("72 756 moveto (").Append(PostScript.Escape(Path.GetFileName(path) + " - page " + page + " of " + PageCount)).Append(") show\n");
                int y = 730;
                for (int i = (page - 1) * LinesPerPage; i < Math.Min(lines.Count, page * LinesPerPage); i++, y -= 11)
                    ps.Append("72 ").Append(y).Append(" moveto (").Append(PostScript.Escape(lines[i])).Append(") show\n");
                pages.Add(ps.ToString());
            }
            PostScript.Write(Printer.Port() ?? throw new InvalidOperationException("No default printer"), Path.GetFileName(path), pages, Encoding.ASCII);
        }

        // Runs of at least 4 printable ASCII characters, cut to 90 characters a line.
        static List<string> TextOf(byte[] data)
        {
            var found = new List<string>();
            var run = new StringBuilder();
            for (int i = 0; i <= data.Length; i++)
            {
                if (i < data.Length && data[i] >= 0x20 && data[i] < 0x7f && run.Length < 90)
                {
                    run.Append((char)data[i]);
                    continue;
                }
                if (run.Length >= 4)
                    found.Add(run.ToString());
                run.Clear();
                if (i < data.Length && data[i] >= 0x20 && data[i] < 0x7f)
                    run.Append((char)data[i]);
            }
            return found;
        }

        public void AboutBox() { throw new NotImplementedException(); }
        public void FirstPage() { throw new NotImplementedException(); }
        public void PreviousPage() { throw new NotImplementedException(); }
        public void NextPage() { throw new NotImplementedException(); }
        public void LastPage() { throw new NotImplementedException(); }
        public void GetDesiredExtents(out int pdxDesired, out int pdyDesired) { throw new NotImplementedException(); }
        public void NotifyDataChanged() { throw new NotImplementedException(); }
        public void PrintSnapshotDirect(string bstrDriverName, string bstrPrinterName, string bstrPortName) { throw new NotImplementedException(); }
    }
}
