using System;

namespace OutsideIn
{
    /// <summary>
    /// How a source or destination is given: not yet, by file name, or as a stream.
    /// </summary>
    internal enum IO_FILETYPE
    {
        None,
        Name,
        Stream
    }

    /// <summary>
    /// What a document object stands for in the conversion process.
    /// </summary>
    internal enum DocTypeValue
    {
        ParentDoc,
        SubDoc,
        ArchiveNode,
        SubObject
    }

    /// <summary>
    /// Options set through the special setters, rather than as options sent to the process.
    /// </summary>
    [Flags]
    internal enum SpecialOptionsValue
    {
        None = 0,
        KeyValuePairsOption = 1 << 0,
        ExportTimeoutOption = 1 << 1
    }

    /// <summary>
    /// How NewSubDocumentExporter's id is read: as a 0-based position or as the 1-based id.
    /// </summary>
    public enum SubDocumentIdentifierTypeValue
    {
        ByIndex,
        ById
    }

    public enum SubObjectTypeValue
    {
        Embedding,
        Link
    }

    [Flags]
    public enum PageInformationValues
    {
        None = 0,
        PageSizes = 1 << 0
    }

    /// <summary>
    /// Features found while exporting; NoInformationAvailable when none is reported.
    /// </summary>
    [Flags]
    public enum ExportStatusFlags
    {
        NoInformationAvailable = 0,
        AliasedFont = 1 << 0,
        Equations = 1 << 1,
        Forms = 1 << 2,
        MissingFont = 1 << 3,
        MissingMap = 1 << 4,
        RightToLeftTables = 1 << 5,
        TextEffects = 1 << 6,
        UnsupportedColorSpace = 1 << 7,
        UnsupportedCompression = 1 << 8,
        VerticalText = 1 << 9,
        SubDocFailed = 1 << 10,
        IsBidi = 1 << 11,
        bUnsupportedFont = 1 << 12,
        bFontWidthsUsed = 1 << 13,
        bFontExistsinPdf = 1 << 14,
        bImageExistsinPdf = 1 << 15,
        TypeThreeFont = 1 << 16,
        UnsupportedShading = 1 << 17,
        InvalidHTML = 1 << 18,
        VectorObjectLimit = 1 << 19,
        InvalidAnnotationNotApplied = 1 << 20,
        InlineImageFound = 1 << 21,
        PDFOneToMany = 1 << 22
    }
}

namespace OutsideIn.Options
{
    /// <summary>
    /// When an option is sent to the process: before a document opens, once it is open, or
    /// before it is exported.
    /// </summary>
    internal enum OptionScopeValue
    {
        Global,
        Input,
        Output
    }
}
