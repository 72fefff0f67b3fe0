// Stand-in for the InDesign application's scripting objects (typed interop namespace InDesign,
// made by CreateObject("InDesign.Application")), with only the members the converter calls.
// A document is read as text: a line "link: <path>" places a linked file (a relative path is
// taken from the document's folder), every other line is text of the page. The PDF export presets
// are the *.joboptions files in <ApplicationData>/InDesign/PDF Export Presets, named by their file
// names; a preset's "/CompatibilityLevel 1.x" sets the version of the PDF it exports (1.4 without
// one). Export writes a one-page PDF holding the document's text.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using StandIn;

namespace InDesign
{
    public enum idUserInteractionLevels { idNeverInteract = 1 }

    public enum idSaveOptions { idNo = 1 }

    public enum idExportFormat { idPDFType = 1 }

    public class ScriptPreference
    {
        public idUserInteractionLevels UserInteractionLevel { get; set; }
    }

    [ProgId("InDesign.Application")]
    public class Application
    {
        public ScriptPreference ScriptPreferences { get; } = new ScriptPreference();
        public PDFExportPresets PDFExportPresets { get; } = new PDFExportPresets();
        public Document ActiveDocument { get; private set; }

        public Document Open(string from, bool showingWindow)
        {
            ActiveDocument = new Document(from);
            return ActiveDocument;
        }

        public void Quit(idSaveOptions saving)
        {
            ActiveDocument = null;
        }
    }

    public class Document
    {
        readonly List<string> lines = new List<string>();

        public Links Links { get; } = new Links();

        internal Document(string path)
        {
            string folder = Path.GetDirectoryName(Path.GetFullPath(path));
            foreach (string line in File.ReadAllLines(path))
            {
                if (line.StartsWith("link:", StringComparison.OrdinalIgnoreCase))
                    Links.items.Add(new Link(Path.Combine(folder, line.Substring(5).Trim())));
                else
                    lines.Add(line);
            }
        }

        public void Export(idExportFormat format, string to, bool showingOptions, object preset)
        {
            var text = new StringBuilder("BT /F1 12 Tf 14 TL 72 720 Td");
            foreach (string line in lines)
                text.Append(" (" + PostScript.Escape(line) + ") Tj T*");
            text.Append(" ET");
            var pdf = new PdfFile();
            pdf.Put(1, "/Type /Catalog /Pages 2 0 R");
            pdf.Put(2, "/Type /Pages /Kids [3 0 R] /Count 1");
            pdf.Put(3, "/Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >>");
            pdf.Put(4, "", PdfFile.Bytes(text.ToString()));
            pdf.Put(5, "/Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding");
            pdf.Write(to, preset is PDFExportPreset ? ((PDFExportPreset)preset).compatibility : "1.4");
        }
    }

    public class Links : IEnumerable
    {
        internal readonly List<Link> items = new List<Link>();

        public IEnumerator GetEnumerator()
        {
            return items.GetEnumerator();
        }
    }

    public class Link
    {
        internal Link(string filePath)
        {
            FilePath = filePath;
        }

        public string FilePath { get; }

        public string Name
        {
            get { return Path.GetFileName(FilePath); }
        }

        public Link Update()
        {
            if (!File.Exists(FilePath))
                throw new COMException("The linked file is missing: " + FilePath);
            return this;
        }
    }

    public class PDFExportPresets
    {
        readonly List<PDFExportPreset> presets = new List<PDFExportPreset>();

        internal PDFExportPresets()
        {
            string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "InDesign", "PDF Export Presets");
            if (!Directory.Exists(folder))
                return;
            string[] files = Directory.GetFiles(folder, "*.joboptions");
            Array.Sort(files, StringComparer.Ordinal);
            foreach (string file in files)
                presets.Add(new PDFExportPreset(file));
        }

        public int Count()
        {
            return presets.Count;
        }

        // A number is a position counted from 1; a string is a preset's name.
        public PDFExportPreset Item(object index)
        {
            if (!(index is string))
                return presets[Convert.ToInt32(index) - 1];
            PDFExportPreset found = presets.Find(p => p.Name == (string)index);
            if (found == null)
                throw new COMException("No PDF export preset is named " + index);
            return found;
        }
    }

    public class PDFExportPreset
    {
        internal readonly string compatibility;

        internal PDFExportPreset(string file)
        {
            Name = Path.GetFileNameWithoutExtension(file);
            Match level = Regex.Match(File.ReadAllText(file), @"/CompatibilityLevel\s+(1\.\d)");
            compatibility = level.Success ? level.Groups[1].Value : "1.4";
        }

        public string Name { get; }
    }
}
