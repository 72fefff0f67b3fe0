// Stand-in for AxOUTSIDEXLib.Axoixctrl, the Windows Forms wrapper of the Outside In viewer ActiveX
// control, which can't be had here (and Mono's AxHost cannot host ActiveX controls). Holds only
// the members the converter calls. ViewFile reads the file (ErrorCode is set when it can't be
// read); PrintOI prints its text as PostScript to PrinterPort, within the print margins (inches
// when IntlFlag is -1, else centimetres). Text without a byte order mark that file identification
// (FIFlags) recognises is read in the FallbackFormat's character set, or shown as hexadecimal.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using StandIn;

namespace AxOUTSIDEXLib
{
    public class Axoixctrl
    {
        const int ErrorCannotOpen = 1, PageWidth = 612, PageHeight = 792, CharWidth = 6, LineHeight = 12;

        // Fallback formats and their code pages.
        static readonly Dictionary<short, int> CodePages = new Dictionary<short, int> {
            { 4000, 20127 }, { 4002, 1252 }, { 4003, 1200 }, { 4004, 437 }, { 4005, 1252 }, { 4007, 10000 },
            { 4008, 10000 }, { 4009, 932 }, { 4010, 936 }, { 4011, 949 }, { 4012, 950 } };
        const short Hexadecimal = 4001;

        string viewedPath;
        byte[] viewed;

        public int ErrorShowMsg { get; set; }
        public int FIFlags { get; set; }
        public short FallbackFormat { get; set; }
        public short ReorderMethod { get; set; }
        public int TimeZoneOffset { get; set; }
        public int ErrorCode { get; private set; }
        public int IntlFlag { get; set; }
        public float PrintMarginTop { get; set; }
        public float PrintMarginBottom { get; set; }
        public float PrintMarginLeft { get; set; }
        public float PrintMarginRight { get; set; }
        public short VECPrintAspect { get; set; }
        public short BMPPrintAspect { get; set; }
        public string PrinterPort { get; set; }
        public string PrinterName { get; set; }
        public string PrinterDriver { get; set; }
        public short BMPPrintBorder { get; set; }

        // The converter passes False as the first argument.
        public void ViewFile(bool option, string path)
        {
            Clear();
            try
            {
                viewed = File.ReadAllBytes(path);
                viewedPath = path;
                ErrorCode = 0;
            }
            catch (Exception)
            {
                ErrorCode = ErrorCannotOpen;
            }
        }

        public void Clear()
        {
            viewed = null;
            viewedPath = null;
        }

        // Prints the whole viewed file; the converter passes (0, 2, 0, 0).
        public void PrintOI(params object[] options)
        {
            if (viewed == null)
                throw new InvalidOperationException("No file is viewed.");
            double unit = IntlFlag == -1 ? 72 : 72 / 2.54;
            double left = PrintMarginLeft * unit, right = PrintMarginRight * unit;
            double top = PrintMarginTop * unit, bottom = PrintMarginBottom * unit;
            int columns = Math.Max(1, (int)((PageWidth - left - right) / CharWidth));
            int rows = Math.Max(1, (int)((PageHeight - top - bottom) / LineHeight));

            var lines = new List<string>();
            foreach (string line in Text().TrimEnd('\r', '\n').Replace("\r\n", "\n").Split('\n', '\r'))
                for (int i = 0; i == 0 || i < line.Length; i += columns)
                    lines.Add(line.Substring(i, Math.Min(columns, line.Length - i)));

            var pages = new List<string>();
            for (int p = 0; p * rows < lines.Count; p++)
            {
                var ps = new StringBuilder("/Courier findfont 10 scalefont setfont\n");
                int row = 0;
                foreach (string line in lines.Skip(p * rows).Take(rows))
                    ps.AppendFormat(CultureInfo.InvariantCulture, "{0:0.##} {1:0.##} moveto ({2}) show\n", left, PageHeight - top - LineHeight * ++row, PostScript.Escape(line));
                pages.Add(ps.ToString());
            }
            PostScript.Write(PrinterPort.Replace('\\', '/'), Path.GetFileName(viewedPath), pages, Encoding.GetEncoding(28591),
                comments: string.Format(CultureInfo.InvariantCulture, "%%BoundingBox: {0:0} {1:0} {2:0} {3:0}\n", left, bottom, PageWidth - right, PageHeight - top));
        }

        string Text()
        {
            if (FIFlags != 0)
                using (var reader = new StreamReader(new MemoryStream(viewed), Encoding.ASCII, true))
                {
                    reader.Peek();
                    if (reader.CurrentEncoding != Encoding.ASCII)
                        return reader.ReadToEnd();
                }
            if (FallbackFormat == Hexadecimal)
                return string.Join("\n", Enumerable.Range(0, (viewed.Length + 15) / 16).Select(r =>
                    BitConverter.ToString(viewed, r * 16, Math.Min(16, viewed.Length - r * 16)).Replace('-', ' ')));
            int codePage;
            return Encoding.GetEncoding(CodePages.TryGetValue(FallbackFormat, out codePage) ? codePage : 1252).GetString(viewed);
        }
    }
}
