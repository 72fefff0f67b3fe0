using System;
using System.Collections.Generic;
using System.IO;

namespace OutsideIn
{
    /// <summary>
    /// The sources, destination and options of an export.
    /// </summary>
    public interface OptionsCache
    {
        OptionsCache AddSourceFile(string filename);
        OptionsCache AddSourceFile(FileInfo file);
        OptionsCache AddSourceFile(Stream file);
        OptionsCache AddSourceFile(Stream file, string Filename);
        OptionsCache SetDestinationFile(string filename);
        OptionsCache SetDestinationFile(Stream file);
        OptionsCache SetDestinationFormat(FileFormat format);

        /// <summary>
        /// Single-page TIFF (false, the default) writes a file for each page: the destination
        /// for the first, name_2.tif and so on beside it for the next.
        /// </summary>
        bool TIFFMultiPage { get; set; }
    }

    /// <summary>
    /// Exports its sources into the destination, through the export engine process.
    /// </summary>
    public interface Exporter : OptionsCache, IDisposable
    {
        void Export();
        void Export(bool bLeaveSourceOpen);
        ExportStatus GetExportStatus();
        Exporter NewSubDocumentExporter(int SubdocId, SubDocumentIdentifierTypeValue idType);
        Exporter NewArchiveNodeExporter(int dwRecordNum);
        Exporter NewArchiveNodeExporter(uint flags, uint params1, uint params2);
        Exporter NewSubObjectExporter(SubObjectTypeValue objType, uint data1, uint data2, uint data3, uint data4);
        void AddKeyValuePairs(Dictionary<string, string> stringkvPairs);
        OptionsCache SetExportTimeout(int millisecondsTimeout);
        int GetPageCount(FileFormat Format);
        void SetPageInformationRequired(PageInformationValues InfoRequirements);
        void SetColorSpace(bool colorspaceflag);
        void SetFontScalingFactor(ulong fontscalingfactor);
        void Close();
    }

    /// <summary>
    /// Creates exporters. OILinkDir is the folder of the export engine (ExportEngine.exe).
    /// </summary>
    public static class ExporterFactory
    {
        public static Exporter NewExporter(DirectoryInfo OILinkDir)
        {
            return new ExporterImpl(OILinkDir);
        }

        /// <summary>
        /// A new exporter with the destination format, options and key/value pairs of Original.
        /// </summary>
        public static Exporter NewExporter(Exporter Original, DirectoryInfo OILinkDir)
        {
            return new ExporterImpl(Original, OILinkDir);
        }
    }
}
