// Stand-in for the Photoshop application's scripting objects (typed interop namespace Photoshop,
// made by CreateObject("Photoshop.Application") and CreateObject("Photoshop.PDFSaveOptions")),
// with only the members the converter calls. Open reads an image (what System.Drawing decodes:
// BMP, PNG, JPEG, GIF, TIFF) and gives Nothing for a file that holds none. SaveAs writes a
// one-page PDF of the image at its resolution, with the version PDFCompatibility names, a
// thumbnail (/Thumb) when EmbedThumbnail is set, and the image data compressed when
// OptimizeForWeb is set.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Compression;
using System.Runtime.InteropServices;
using StandIn;

namespace Photoshop
{
    /// <summary>
    /// Only the members this stub's callers use are defined here; Photoshop's own enumerations have
    /// more members.
    /// </summary>
    public enum PsDialogModes { psDisplayNoDialogs = 3 }

    public enum PsPDFCompatibilityType { psPDF13 = 1, psPDF14 = 2, psPDF15 = 3, psPDF16 = 4 }

    public enum PsExtensionType { psLowercase = 2 }

    public enum PsSaveOptions { psDoNotSaveChanges = 2 }

    [ProgId("Photoshop.Application")]
    public class Application
    {
        public PsDialogModes DisplayDialogs { get; set; }
        /// <summary>
        /// Visible and DisplayDialogs are only stored, because this stub has no window and no
        /// dialogs.
        /// </summary>
        public bool Visible { get; set; }

        public Document Open(string document)
        {
            if (!File.Exists(document))
                throw new COMException("File not found: " + document);
            try
            {
                return new Document(new Bitmap(document));
            }
            catch (Exception e) when (e is ArgumentException || e is OutOfMemoryException)
            {
                // A file that System.Drawing cannot decode gives null (Nothing) here, unlike
                // Photoshop, which raises an error when it cannot open a document.
                return null;
            }
        }

        /// <summary>
        /// Quit does nothing here, unlike Photoshop, where it closes the application.
        /// </summary>
        public void Quit()
        {
        }
    }

    [ProgId("Photoshop.PDFSaveOptions")]
    public class PDFSaveOptions
    {
        public PsPDFCompatibilityType PDFCompatibility { get; set; }
        public bool EmbedThumbnail { get; set; }
        public bool OptimizeForWeb { get; set; }
        /// <summary>
        /// View is never read, so the saved PDF is not opened afterwards, as Photoshop does when
        /// View is set.
        /// </summary>
        public bool View { get; set; }
    }

    public class Document
    {
        Bitmap image;

        internal Document(Bitmap image)
        {
            this.image = image;
        }

        public void SaveAs(string saveIn, object options, bool asCopy, PsExtensionType extensionType)
        {
            var pdfOptions = (PDFSaveOptions)options;
            string ext = Path.GetExtension(saveIn);
            if (extensionType == PsExtensionType.psLowercase)
                saveIn = saveIn.Substring(0, saveIn.Length - ext.Length) + ext.ToLowerInvariant();
            double width = image.Width * 72.0 / image.HorizontalResolution, height = image.Height * 72.0 / image.VerticalResolution;
            string size = ((int)width) + " " + ((int)height);
            var pdf = new PdfFile();
            pdf.Put(1, "/Type /Catalog /Pages 2 0 R");
            pdf.Put(2, "/Type /Pages /Kids [3 0 R] /Count 1");
            pdf.Put(3, "/Type /Page /Parent 2 0 R /MediaBox [0 0 " + size + "] /Contents 4 0 R /Resources << /XObject << /Im1 5 0 R >> >>"
                + (pdfOptions.EmbedThumbnail ? " /Thumb 6 0 R" : ""));
            pdf.Put(4, "", PdfFile.Bytes("q " + size.Replace(" ", " 0 0 ") + " 0 0 cm /Im1 Do Q"));
            PutImage(pdf, 5, image, pdfOptions.OptimizeForWeb, "/Type /XObject /Subtype /Image ");
            if (pdfOptions.EmbedThumbnail)
            {
                double scale = Math.Min(1.0, 106.0 / Math.Max(image.Width, image.Height));
                using (var thumb = new Bitmap(image, Math.Max(1, (int)(image.Width * scale)), Math.Max(1, (int)(image.Height * scale))))
                    PutImage(pdf, 6, thumb, pdfOptions.OptimizeForWeb, "");
            }
            pdf.Write(saveIn, "1." + ((int)pdfOptions.PDFCompatibility + 2));
        }

        /// <summary>
        /// The saving argument is ignored, because this stub never writes the image back on close.
        /// </summary>
        public void Close(PsSaveOptions saving)
        {
            image.Dispose();
            image = null;
        }

        // The image's pixels as 8-bit RGB samples, deflated (zlib format) when compress is set.
        static void PutImage(PdfFile pdf, int number, Bitmap bitmap, bool compress, string dict)
        {
            var rgb = new byte[bitmap.Width * bitmap.Height * 3];
            using (var copy = bitmap.Clone(new Rectangle(0, 0, bitmap.Width, bitmap.Height), PixelFormat.Format24bppRgb))
            {
                BitmapData bits = copy.LockBits(new Rectangle(0, 0, copy.Width, copy.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
                var row = new byte[Math.Abs(bits.Stride)];
                for (int y = 0; y < copy.Height; y++)
                {
                    Marshal.Copy(bits.Scan0 + y * bits.Stride, row, 0, row.Length);
                    for (int x = 0; x < copy.Width; x++)
                        for (int c = 0; c < 3; c++)
                            rgb[(y * copy.Width + x) * 3 + c] = row[x * 3 + 2 - c];
                }
                copy.UnlockBits(bits);
            }
            dict += "/Width " + bitmap.Width + " /Height " + bitmap.Height + " /ColorSpace /DeviceRGB /BitsPerComponent 8";
            if (!compress)
            {
                pdf.Put(number, dict, rgb);
                return;
            }
            var zlib = new MemoryStream();
            zlib.WriteByte(0x78);
            zlib.WriteByte(0x9C);
            using (var deflate = new DeflateStream(zlib, CompressionMode.Compress, true))
                deflate.Write(rgb, 0, rgb.Length);
            uint a = 1, b = 0;
            foreach (byte d in rgb)
            {
                a = (a + d) % 65521;
                b = (b + a) % 65521;
            }
            zlib.Write(new[] { (byte)(b >> 8), (byte)b, (byte)(a >> 8), (byte)a }, 0, 4);
            pdf.Put(number, dict + " /Filter /FlateDecode", zlib.ToArray());
        }
    }
}
