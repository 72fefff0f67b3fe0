// Part of the InDesign, Photoshop, ExportEngine, Office and Excel stand-ins (the others link this file): writes
// the PDF file they export, from numbered objects (dictionaries, with stream data where given), with
// its cross-reference table and trailer (naming the Info dictionary's object, if given). Object 1 is
// the catalog.
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace StandIn
{
    internal class PdfFile
    {
        static readonly Encoding Latin1 = Encoding.GetEncoding("ISO-8859-1");
        readonly SortedDictionary<int, byte[]> objects = new SortedDictionary<int, byte[]>();

        public void Put(int number, string dict, byte[] data = null)
        {
            var body = new MemoryStream();
            string head = number + " 0 obj\n<< " + dict + (data == null ? "" : " /Length " + data.Length) + " >>\n";
            body.Write(Latin1.GetBytes(head), 0, head.Length);
            if (data != null)
            {
                body.Write(Latin1.GetBytes("stream\n"), 0, 7);
                body.Write(data, 0, data.Length);
                body.Write(Latin1.GetBytes("\nendstream\n"), 0, 11);
            }
            body.Write(Latin1.GetBytes("endobj\n"), 0, 7);
            objects[number] = body.ToArray();
        }

        public static byte[] Bytes(string text)
        {
            return Latin1.GetBytes(text);
        }

        public void Write(string path, string version, int info = 0)
        {
            using (var file = new FileStream(path, FileMode.Create, FileAccess.Write))
            {
                var offsets = new List<long>();
                byte[] header = Latin1.GetBytes("%PDF-" + version + "\n%\u00e2\u00e3\u00cf\u00d3\n");
                file.Write(header, 0, header.Length);
                foreach (byte[] obj in objects.Values)
                {
                    offsets.Add(file.Position);
                    file.Write(obj, 0, obj.Length);
                }
                var tail = new StringBuilder();
                tail.Append("xref\n0 " + (offsets.Count + 1) + "\n0000000000 65535 f \n");
                foreach (long offset in offsets)
                    tail.Append(offset.ToString("D10") + " 00000 n \n");
                tail.Append("trailer\n<< /Size " + (offsets.Count + 1) + " /Root 1 0 R" + (info > 0 ? " /Info " + info + " 0 R" : "") + " >>\nstartxref\n" + file.Position + "\n%%EOF\n");
                byte[] end = Latin1.GetBytes(tail.ToString());
                file.Write(end, 0, end.Length);
            }
        }
    }
}
