// Stand-in for the export engine process that src/OutsideIn's link (OILink.OILinkProcess) starts
// and talks to. It reads one call a line on standard input (tab-separated fields, each escaped
// as in a URI) and answers each with one line: "OK" and its fields, or "ERR", a code (1 file,
// 2 handle, 3 not supported, 4 engine failure) and a message.
// A source is read as text (pages break at a form feed and every 50 lines); a ZIP archive shows
// as the list of its entries, which are its sub documents and archive nodes. Exports write a small
// PDF (Helvetica text, key/value pairs in its Info, highlighted lines marked yellow, redactions
// replaced by their label; written by stubs/InDesign/PdfFile.cs) or an 8-bit grey TIFF with a dark
// block for each character.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using StandIn;

namespace ExportEngine
{
    /// <summary>
    /// Calls find documents and exports in two tables whose handles come from one shared counter,
    /// so a document and an export never get the same number, and an unknown handle in either table
    /// gives error 2. An option set by DASetOption is looked up first under the export's handle,
    /// then under the handle of the document the export was opened on, then under handle 0.
    /// EXRunExport applies the queued redactions to the current text, highest start first so that
    /// earlier offsets still point at the same characters, and then clears them. The pages of each
    /// run are added to the export, so after DAOpenNextDocument a further run writes the pages of
    /// all runs into one file. Font scaling is a percentage of a 10-point size, and TIFF output
    /// that is not multipage names the second and later page files with _2, _3 and so on before the
    /// extension.
    /// </summary>
    class EngineError : Exception
    {
        public readonly int Code;

        public EngineError(int code, string message)
            : base(message)
        {
            Code = code;
        }
    }

    class Doc
    {
        public string Text;
        public List<KeyValuePair<string, byte[]>> Entries;
    }

    class Export
    {
        public int DocHandle;
        public Doc Current;
        public int Format;
        public string Path;
        public List<List<string>> Pages = new List<List<string>>();
        public Dictionary<string, string> Info = new Dictionary<string, string>();
        public List<string> Hilites = new List<string>();
        public List<Tuple<int, int, string>> Redactions = new List<Tuple<int, int, string>>();
        public bool InvalidAnnotation;
    }

    static class Program
    {
        const int PDF = 1, PDFA = 2, PDFA_2 = 3, TIFF = 4;
        const int FONT_SCALING_OPTION = 337795, TIFF_MULTIPAGE_OPTION = 2001;
        const int LINES_PER_PAGE = 50;

        static readonly Dictionary<int, Doc> s_docs = new Dictionary<int, Doc>();
        static readonly Dictionary<int, Export> s_exports = new Dictionary<int, Export>();
        static readonly Dictionary<int, Dictionary<int, string>> s_options = new Dictionary<int, Dictionary<int, string>>();
        static int s_nextHandle = 1;

        static void Main()
        {
            StreamReader input = new StreamReader(Console.OpenStandardInput(), new UTF8Encoding(false));
            StreamWriter output = new StreamWriter(Console.OpenStandardOutput(), new UTF8Encoding(false));
            output.NewLine = "\n";
            output.AutoFlush = true;
            string line;
            while ((line = input.ReadLine()) != null)
            {
                string[] answer;
                try
                {
                    answer = new[] { "OK" }.Concat(Call(line.Split('\t').Select(Uri.UnescapeDataString).ToArray())).ToArray();
                }
                catch (EngineError e)
                {
                    answer = new[] { "ERR", e.Code.ToString(), e.Message };
                }
                catch (Exception e) when (e is IOException || e is UnauthorizedAccessException)
                {
                    answer = new[] { "ERR", "1", e.Message };
                }
                catch (Exception e)
                {
                    answer = new[] { "ERR", "4", e.Message };
                }
                output.WriteLine(string.Join("\t", answer.Select(Uri.EscapeDataString)));
            }
        }

        static IEnumerable<string> Call(string[] f)
        {
            switch (f[0])
            {
                case "DAOpenDocument":
                    return NewHandle(s_docs, Load(f[1]));
                case "DAOpenNextDocument":
                    Get(s_exports, f[1]).Current = Load(f[2]);
                    return new string[0];
                case "DAOpenSubDocument":
                    return NewHandle(s_docs, OpenSubDocument(Get(s_docs, f[1]), f));
                case "DACloseDocument":
                    Get(s_docs, f[1]);
                    s_docs.Remove(int.Parse(f[1]));
                    return new string[0];
                case "DASetOption":
                    int h = int.Parse(f[1]);
                    if (!s_options.ContainsKey(h))
                    {
                        s_options[h] = new Dictionary<int, string>();
                    }
                    s_options[h][int.Parse(f[2])] = f[3];
                    return new string[0];
                case "EXOpenExport":
                    Export exp = new Export { DocHandle = int.Parse(f[1]), Current = Get(s_docs, f[1]), Format = int.Parse(f[2]), Path = f[3] };
                    if (exp.Format < PDF || exp.Format > TIFF)
                    {
                        throw new EngineError(3, "Unknown output format " + f[2]);
                    }
                    return NewHandle(s_exports, exp);
                case "EXAddKeyValuePairs":
                    for (int i = 2; i + 1 < f.Length; i += 2)
                    {
                        Get(s_exports, f[1]).Info[f[i]] = f[i + 1];
                    }
                    return new string[0];
                case "SetHiliteStampImages":
                    Get(s_docs, f[1]);
                    for (int i = 3; i < f.Length; i += 2)
                    {
                        if (!File.Exists(f[i]))
                        {
                            throw new EngineError(1, "Stamp image not found: " + f[i]);
                        }
                    }
                    return new string[0];
                case "SetHilites":
                    Get(s_exports, f[1]).Hilites = f.Skip(2).ToList();
                    return new string[0];
                case "EXApplyHilites":
                    Get(s_exports, f[1]).InvalidAnnotation |= !f[2].TrimStart().StartsWith("{");
                    return new string[0];
                case "EXRedactText":
                    Get(s_exports, f[1]).Redactions.Add(Tuple.Create((int)Math.Min(uint.Parse(f[2]), int.MaxValue), (int)Math.Min(uint.Parse(f[3]), int.MaxValue), f[4]));
                    return new string[0];
                case "EXRunExport":
                    return RunExport(Get(s_exports, f[1]), int.Parse(f[1]));
                case "EXCloseExport":
                    Get(s_exports, f[1]);
                    s_exports.Remove(int.Parse(f[1]));
                    return new string[0];
                case "EXCountPages":
                    return new[] { Paginate(Get(s_docs, f[1]).Text).Count.ToString() };
            }
            throw new EngineError(3, "Unknown call " + f[0]);
        }

        static IEnumerable<string> NewHandle<T>(Dictionary<int, T> handles, T value)
        {
            handles[s_nextHandle] = value;
            return new[] { (s_nextHandle++).ToString() };
        }

        static T Get<T>(Dictionary<int, T> handles, string h)
        {
            T value;
            if (!handles.TryGetValue(int.Parse(h), out value))
            {
                throw new EngineError(2, "Invalid handle " + h);
            }
            return value;
        }

        static string Option(int id, params int[] handles)
        {
            foreach (int h in handles.Concat(new[] { 0 }))
            {
                string value;
                if (s_options.ContainsKey(h) && s_options[h].TryGetValue(id, out value))
                {
                    return value;
                }
            }
            return null;
        }

        static Doc Load(string path)
        {
            if (!File.Exists(path))
            {
                throw new EngineError(1, "File not found: " + path);
            }
            return Load(File.ReadAllBytes(path));
        }

        static Doc Load(byte[] bytes)
        {
            if (bytes.Length > 3 && bytes[0] == 'P' && bytes[1] == 'K' && bytes[2] == 3 && bytes[3] == 4)
            {
                List<KeyValuePair<string, byte[]>> entries = new List<KeyValuePair<string, byte[]>>();
                using (ZipArchive zip = new ZipArchive(new MemoryStream(bytes)))
                {
                    foreach (ZipArchiveEntry entry in zip.Entries)
                    {
                        MemoryStream data = new MemoryStream();
                        using (Stream s = entry.Open())
                        {
                            s.CopyTo(data);
                        }
                        entries.Add(new KeyValuePair<string, byte[]>(entry.FullName, data.ToArray()));
                    }
                }
                return new Doc { Text = string.Join("\n", entries.Select(e => e.Key)), Entries = entries };
            }
            return new Doc { Text = new UTF8Encoding(false).GetString(bytes).TrimStart('\uFEFF') };
        }

        /// <summary>
        /// A sub document (by 0-based index, or 1-based id) or an archive node (by record number)
        /// is an entry of a ZIP source.
        /// </summary>
        static Doc OpenSubDocument(Doc parent, string[] f)
        {
            if (parent.Entries == null || (f[2] != "SubDoc" && f[2] != "ArchiveNode"))
            {
                throw new EngineError(3, f[2] + " is not supported by this document");
            }
            int n = int.Parse(f[3]) - (f[2] == "SubDoc" && f[4] == "ById" ? 1 : 0);
            if (n < 0 || n >= parent.Entries.Count)
            {
                throw new EngineError(1, "No sub document " + f[3]);
            }
            return Load(parent.Entries[n].Value);
        }

        static List<List<string>> Paginate(string text)
        {
            List<List<string>> pages = new List<List<string>>();
            foreach (string section in text.Split('\f'))
            {
                List<string> lines = section.Replace("\r", "").TrimEnd('\n').Split('\n').ToList();
                for (int i = 0; i < lines.Count; i += LINES_PER_PAGE)
                {
                    pages.Add(lines.Skip(i).Take(LINES_PER_PAGE).ToList());
                }
            }
            return pages;
        }

        static IEnumerable<string> RunExport(Export exp, int h)
        {
            string text = exp.Current.Text;
            foreach (Tuple<int, int, string> r in exp.Redactions.OrderByDescending(r => r.Item1))
            {
                int start = Math.Min(r.Item1, text.Length);
                text = text.Substring(0, start) + r.Item3 + text.Substring(Math.Max(start, Math.Min(r.Item2, text.Length)));
            }
            exp.Redactions.Clear();
            List<List<string>> pages = Paginate(text);
            exp.Pages.AddRange(pages);

            if (exp.Format == TIFF)
            {
                if (Option(TIFF_MULTIPAGE_OPTION, h, exp.DocHandle) == "True")
                {
                    File.WriteAllBytes(exp.Path, Tiff(exp.Pages));
                }
                else
                {
                    for (int i = 0; i < exp.Pages.Count; i++)
                    {
                        string path = (i == 0) ? exp.Path : Path.Combine(Path.GetDirectoryName(exp.Path), Path.GetFileNameWithoutExtension(exp.Path) + "_" + (i + 1) + Path.GetExtension(exp.Path));
                        File.WriteAllBytes(path, Tiff(exp.Pages.GetRange(i, 1)));
                    }
                }
            }
            else
            {
                double scaling = double.Parse(Option(FONT_SCALING_OPTION, h, exp.DocHandle) ?? "100");
                WritePdf(exp, 10 * scaling / 100);
            }
            return new[]
            {
                "BStatusInfoAvailable=True",
                "BBidi=" + text.Any(c => c >= '\u0590' && c <= '\u08FF'),
                "BFontExistsinPdf=" + (exp.Format != TIFF),
                "BInvalidAnnotationNotApplied=" + exp.InvalidAnnotation,
                "DwSucceededSubDocs=" + (exp.Current.Entries == null ? 0 : exp.Current.Entries.Count),
                "DwPageCount=" + pages.Count
            };
        }

        static string PdfString(string s)
        {
            return "(" + PostScript.Escape(new string(s.Select(c => c > 126 ? '?' : c).ToArray())) + ")";
        }

        static void WritePdf(Export exp, double size)
        {
            PdfFile pdf = new PdfFile();
            pdf.Put(1, "/Type /Catalog /Pages 2 0 R");
            pdf.Put(3, "/Type /Font /Subtype /Type1 /BaseFont /Helvetica");
            pdf.Put(4, "/Producer (ExportEngine) " + string.Join(" ", exp.Info.Select(kv =>
                "/" + string.Concat(kv.Key.Select(c => char.IsLetterOrDigit(c) && c < 128 ? c.ToString() : "#" + ((int)c & 0xFF).ToString("X2"))) + " " + PdfString(kv.Value))));
            List<string> kids = new List<string>();
            double leading = size * 1.4;
            int n = 5;
            foreach (List<string> page in exp.Pages)
            {
                StringBuilder content = new StringBuilder();
                for (int i = 0; i < page.Count; i++)
                {
                    if (exp.Hilites.Any(t => t.Length > 0 && page[i].Contains(t)))
                    {
                        content.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "1 1 0 rg 36 {0:0.##} 540 {1:0.##} re f\n", 780 - (i + 1) * leading - size * 0.3, leading);
                    }
                }
                content.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "0 g BT /F1 {0:0.##} Tf {1:0.##} TL 36 {2:0.##} Td\n", size, leading, 780 - leading);
                foreach (string line in page)
                {
                    content.Append(PdfString(line)).Append(" Tj T*\n");
                }
                content.Append("ET");
                pdf.Put(n, "", PdfFile.Bytes(content.ToString()));
                pdf.Put(n + 1, "/Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << /Font << /F1 3 0 R >> >> /Contents " + n + " 0 R");
                kids.Add((n + 1) + " 0 R");
                n += 2;
            }
            pdf.Put(2, "/Type /Pages /Kids [" + string.Join(" ", kids) + "] /Count " + kids.Count);
            pdf.Write(exp.Path, "1.4", 4);
        }

        /// <summary>
        /// One uncompressed 8-bit grey image for each page, 6 x 10 pixels a character.
        /// </summary>
        static byte[] Tiff(List<List<string>> pages)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            w.Write(new byte[] { (byte)'I', (byte)'I', 42, 0 });
            long next = ms.Position;
            w.Write(0u);
            foreach (List<string> page in pages)
            {
                int width = Math.Max(1, page.Max(l => l.Length)) * 6, height = Math.Max(1, page.Count) * 10;
                byte[] pixels = Enumerable.Repeat((byte)255, width * height).ToArray();
                for (int row = 0; row < page.Count; row++)
                {
                    for (int col = 0; col < page[row].Length; col++)
                    {
                        if (!char.IsWhiteSpace(page[row][col]))
                        {
                            for (int y = row * 10 + 1; y < row * 10 + 9; y++)
                            {
                                for (int x = col * 6; x < col * 6 + 5; x++)
                                {
                                    pixels[y * width + x] = 0;
                                }
                            }
                        }
                    }
                }
                uint data = (uint)ms.Position;
                w.Write(pixels);
                if (ms.Position % 2 == 1)
                {
                    w.Write((byte)0);
                }
                uint ifd = (uint)ms.Position;
                ms.Position = next;
                w.Write(ifd);
                ms.Position = ifd;
                uint[,] tags = { { 256, 4, (uint)width }, { 257, 4, (uint)height }, { 258, 3, 8 }, { 259, 3, 1 }, { 262, 3, 1 },
                                 { 273, 4, data }, { 277, 3, 1 }, { 278, 4, (uint)height }, { 279, 4, (uint)(width * height) } };
                w.Write((ushort)tags.GetLength(0));
                for (int i = 0; i < tags.GetLength(0); i++)
                {
                    w.Write((ushort)tags[i, 0]);
                    w.Write((ushort)tags[i, 1]);
                    w.Write(1u);
                    w.Write(tags[i, 1] == 3 ? tags[i, 2] & 0xFFFF : tags[i, 2]);
                }
                next = ms.Position;
                w.Write(0u);
            }
            return ms.ToArray();
        }
    }
}
