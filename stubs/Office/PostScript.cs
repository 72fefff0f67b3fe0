// Part of the Office, Excel, MSProject, OutsideInX, SnapshotViewer, InDesign and ExportEngine
// stand-ins (the others link this file): a string as PostScript and PDF write it between
// parentheses, and the PostScript file the printing stand-ins write: its comments, a prolog, then
// each page between its %%Page comment and showpage.
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace StandIn
{
    internal static class PostScript
    {
        internal static string Escape(string s)
        {
            return s.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)");
        }

        // The creator's comment goes before %%Pages, the other comments after it.
        internal static void Write(string path, string title, IList<string> pages, Encoding encoding, string creator = null, string comments = "", string prolog = "")
        {
            var ps = new StringBuilder("%!PS-Adobe-3.0\n%%Title: " + title + "\n");
            if (creator != null) ps.Append("%%Creator: " + creator + "\n");
            ps.Append("%%Pages: " + pages.Count + "\n" + comments + "%%EndComments\n" + prolog);
            for (int i = 0; i < pages.Count; i++)
                ps.Append("%%Page: " + (i + 1) + " " + (i + 1) + "\n" + pages[i] + "showpage\n");
            File.WriteAllText(path, ps.Append("%%EOF\n").ToString(), encoding);
        }
    }
}
