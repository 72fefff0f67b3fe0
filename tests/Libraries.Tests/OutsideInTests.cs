/*
 * Tests the OILink Exporter on plain-text sources. Each test writes its sources into a new temp
 * directory and builds an exporter through NewExporter on the engine in the test output directory.
 * It then exports and checks the page count from GetExportStatus and the written PDF or TIFF
 * bytes. The PDF checks read the file as text, looking for the "(text) Tj" show operators, the
 * pages-tree "/Count" and the Info entries. Some tests reuse one exporter after a failed Export to
 * show that it exports again once its settings change. The last test builds ExportStatus objects
 * directly from response messages to check how they combine.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using OILink;
using OutsideIn;
using Xunit;

public class OutsideInTests
{
    // The export engine stand-in is copied beside the tests by its project reference.
    private static readonly DirectoryInfo EngineDir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);

    private static string NewWorkDir()
    {
        // A random name per call gives each test its own directory, so output files from different
        // tests cannot collide.
        string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(dir);
        return dir;
    }

    private static string WriteSource(string dir, string name, string text)
    {
        string path = Path.Combine(dir, name);
        File.WriteAllText(path, text);
        return path;
    }

    private static Exporter NewExporter(string dst, FileFormat format, params string[] sources)
    {
        Exporter exporter = ExporterFactory.NewExporter(EngineDir);
        // Sources are added in the given order. That order is the page order of the output, as
        // ExportsTwoSourcesIntoOnePdf checks.
        foreach (string src in sources)
        {
            exporter.AddSourceFile(src);
        }
        // SetDestinationFile returns the exporter, so the format is set on the same object in one
        // chain.
        exporter.SetDestinationFile(dst).SetDestinationFormat(format);
        return exporter;
    }

    [Fact]
    public void ExportsOneFileToPdf()
    {
        string dir = NewWorkDir();
        string dst = Path.Combine(dir, "out.pdf");
        // The form feed "\f" starts a new page, so this text exports as two pages.
        using (Exporter exporter = NewExporter(dst, FileFormat.FI_PDF, WriteSource(dir, "a.txt", "Quarterly report\fPage two")))
        {
            exporter.Export();
            Assert.Equal(2, exporter.GetExportStatus().PageCount);
        }
        string pdf = File.ReadAllText(dst);
        // A PDF file always starts with the "%PDF-" header.
        Assert.StartsWith("%PDF-", pdf);
        Assert.Contains("(Quarterly report) Tj", pdf);
        // /Count in the pages tree must agree with the page count the status reports.
        Assert.Contains("/Count 2", pdf);
    }

    [Fact]
    public void ExportsTwoSourcesIntoOnePdf()
    {
        string dir = NewWorkDir();
        string dst = Path.Combine(dir, "out.pdf");
        using (Exporter exporter = NewExporter(dst, FileFormat.FI_PDF,
            WriteSource(dir, "a.txt", "First\fSecond"), WriteSource(dir, "b.txt", "Third")))
        {
            exporter.Export();
            // 2 pages from a.txt plus 1 from b.txt gives 3.
            Assert.Equal(3, exporter.GetExportStatus().PageCount);
        }
        string pdf = File.ReadAllText(dst);
        Assert.Contains("/Count 3", pdf);
        // Text from the second source comes after text from the first.
        Assert.True(pdf.IndexOf("(Second) Tj") < pdf.IndexOf("(Third) Tj"));
    }

    [Fact]
    public void TwoSourcesGoOnlyIntoMultiPageTiff()
    {
        string dir = NewWorkDir();
        string dst = Path.Combine(dir, "out.tif");
        using (Exporter exporter = NewExporter(dst, FileFormat.FI_TIFF,
            WriteSource(dir, "a.txt", "First"), WriteSource(dir, "b.txt", "Second")))
        {
            Assert.Throws<OutsideInException>(() => exporter.Export());
            // The failed export must leave no partial file behind.
            Assert.False(File.Exists(dst));

            // Once multi-page TIFF is allowed, the same exporter exports both sources, one page
            // each.
            exporter.TIFFMultiPage = true;
            exporter.Export();
            Assert.Equal(2, exporter.GetExportStatus().PageCount);
        }
        byte[] tiff = File.ReadAllBytes(dst);
        // "II*" is the little-endian TIFF signature: "II" followed by the byte 42.
        Assert.Equal("II*", System.Text.Encoding.ASCII.GetString(tiff, 0, 3));
    }

    [Fact]
    public void CountsPages()
    {
        string dir = NewWorkDir();
        using (Exporter exporter = NewExporter(Path.Combine(dir, "out.pdf"), FileFormat.FI_PDF,
            WriteSource(dir, "a.txt", "One\fTwo\fThree")))
        {
            // GetPageCount reports pages without a prior Export call.
            Assert.Equal(3, exporter.GetPageCount(FileFormat.FI_PDF));
        }
    }

    [Fact]
    public void ExportAfterATimeoutWritesTheWholePdf()
    {
        string dir = NewWorkDir();
        string dst = Path.Combine(dir, "out.pdf");
        // 20,000 lines, enough that a 1-unit timeout runs out before the export finishes.
        string text = string.Join("\n", Enumerable.Range(1, 20000).Select(i => "Line " + i));
        using (Exporter exporter = NewExporter(dst, FileFormat.FI_PDF, WriteSource(dir, "a.txt", text)))
        {
            exporter.SetExportTimeout(1);
            Assert.Throws<OutsideInException>(() => exporter.Export());

            // The same exporter exports again after the timeout once the limit is raised.
            exporter.SetExportTimeout(40000);
            exporter.Export();
            // 20,000 lines over 400 pages is 50 lines per page.
            Assert.Equal(400, exporter.GetExportStatus().PageCount);
        }
        string pdf = File.ReadAllText(dst);
        Assert.Contains("/Count 400", pdf);
        Assert.Contains("(Line 20000) Tj", pdf);
    }

    [Fact]
    public void ExportsASubDocument()
    {
        string dir = NewWorkDir();
        // A ZIP archive holding body.txt ("Message body") and attachment.txt ("Attached text").
        string zip = Path.Combine(dir, "mail.zip");
        File.WriteAllBytes(zip, Convert.FromBase64String(
            "UEsDBBQAAAAAACwoj12NPI4RDAAAAAwAAAAIAAAAYm9keS50eHRNZXNzYWdlIGJvZHlQSwMEFAAAAAAALCiPXaaF+M8NAAAADQAAAA4AAABhdHRhY2htZW50LnR4dEF0dGFjaGVkIHRleHRQSwECFAMUAAAAAAAsKI9djTyOEQwAAAAMAAAACAAAAAAAAAAAAAAAgAEAAAAAYm9keS50eHRQSwECFAMUAAAAAAAsKI9dpoX4zw0AAAANAAAADgAAAAAAAAAAAAAAgAEyAAAAYXR0YWNobWVudC50eHRQSwUGAAAAAAIAAgByAAAAawAAAAAA"));
        string dst = Path.Combine(dir, "sub.pdf");
        using (Exporter parent = NewExporter(Path.Combine(dir, "out.pdf"), FileFormat.FI_PDF, zip))
        {
            // Picks the archive's subdocument with id 2. The assertions show it is attachment.txt,
            // not body.txt.
            Exporter sub = parent.NewSubDocumentExporter(2, SubDocumentIdentifierTypeValue.ById);
            // The subdocument exporter has its own destination and format, separate from the
            // parent's out.pdf.
            sub.SetDestinationFile(dst).SetDestinationFormat(FileFormat.FI_PDF);
            sub.Export();
            sub.Close();
            // The status is still readable after Close.
            Assert.Equal(1, sub.GetExportStatus().PageCount);
        }
        string pdf = File.ReadAllText(dst);
        Assert.Contains("(Attached text) Tj", pdf);
        Assert.DoesNotContain("Message body", pdf);
    }

    [Fact]
    public void ExportsKeyValuePairs()
    {
        string dir = NewWorkDir();
        string dst = Path.Combine(dir, "out.pdf");
        using (Exporter exporter = NewExporter(dst, FileFormat.FI_PDF, WriteSource(dir, "a.txt", "Text")))
        {
            exporter.AddKeyValuePairs(new Dictionary<string, string> { { "Author", "Ann" }, { "Title", "Old" } });
            // A later AddKeyValuePairs call overrides the same key ("Title") and keeps keys it
            // does not name ("Author").
            exporter.AddKeyValuePairs(new Dictionary<string, string> { { "Title", "Plan" } });
            exporter.Export();
        }
        string pdf = File.ReadAllText(dst);
        Assert.Contains("/Author (Ann)", pdf);
        Assert.Contains("/Title (Plan)", pdf);
        Assert.DoesNotContain("(Old)", pdf);
    }

    [Fact]
    public void MissingSourceFailsWithoutOutput()
    {
        string dir = NewWorkDir();
        string dst = Path.Combine(dir, "out.pdf");
        using (Exporter exporter = NewExporter(dst, FileFormat.FI_PDF, Path.Combine(dir, "missing.txt")))
        {
            OutsideInException e = Assert.Throws<OutsideInException>(() => exporter.Export());
            Assert.Contains("File not found", e.Message);
            // A failed export leaves no status at all, rather than a status with zero pages.
            Assert.Null(exporter.GetExportStatus());
        }
        Assert.False(File.Exists(dst));
    }

    [Fact]
    public void ExportStatusMapsAndAddsUpFlags()
    {
        ExportStatus status = new ExportStatus(new Oilinkmessages.EXRunExportResponse
        {
            BStatusInfoAvailable = true, BPDFOneToMany = true, BBidi = true, DwPageCount = 3
        });
        // Only the flags set in the response appear. The page count is kept separately.
        Assert.Equal(ExportStatusFlags.PDFOneToMany | ExportStatusFlags.IsBidi, status.StatusFlags);

        // Flags of a response without status information are left out; its counts still add up.
        status.AddStatus(new Oilinkmessages.EXRunExportResponse { BInlineImageFound = true, DwPageCount = 5, DwSucceededSubDocs = 1 });
        status.AddStatus(new Oilinkmessages.EXRunExportResponse { BStatusInfoAvailable = true, BForms = true });
        Assert.Equal(ExportStatusFlags.PDFOneToMany | ExportStatusFlags.IsBidi | ExportStatusFlags.Forms, status.StatusFlags);
        // 3 + 5 + 0 = 8 pages.
        Assert.Equal(8, status.PageCount);
        // 0 + 1 + 0 = 1 subdocument passed.
        Assert.Equal(1, status.SubDocsPassed);
    }
}
