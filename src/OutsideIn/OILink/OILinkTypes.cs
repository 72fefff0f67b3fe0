using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

namespace OILink
{
    /// <summary>
    /// A document or export handle in the conversion process. A stream given to the link is
    /// passed through a temporary file, kept with its handle, as is an export's callback.
    /// </summary>
    public class OIHandle
    {
        internal readonly int m_id;
        internal string m_tempFile;
        internal Stream m_stream;
        internal OILinkCallback m_callback;

        internal OIHandle(int id)
        {
            m_id = id;
        }
    }

    /// <summary>
    /// Told the number of pages each run of an export has written.
    /// </summary>
    public delegate void OILinkCallback(int nPages);

    public class OILinkException : Exception
    {
        public OILinkException(string message)
            : base(message)
        {}

        public OILinkException(string message, Exception inner)
            : base(message, inner)
        {}
    }

    /// <summary>
    /// A call that did not get its answer within the time given by BeforeProcess.
    /// </summary>
    public class OILinkTimeOutException : OILinkException
    {
        public OILinkTimeOutException(string message)
            : base(message)
        {}
    }

    /// <summary>
    /// An error the process answered a call with.
    /// </summary>
    public class OILinkErrorCode : OILinkException
    {
        public const int FileError = 1;
        public const int InvalidHandle = 2;
        public const int NotSupported = 3;
        /// <summary>The process failed in itself and can't be trusted with further calls.</summary>
        public const int ProcessError = 4;

        public int ErrorCode { get; private set; }

        public OILinkErrorCode(int errorCode, string message)
            : base(message)
        {
            ErrorCode = errorCode;
        }
    }

    /// <summary>
    /// Keeps the deadline of every process that is working on a call; a link gives up waiting
    /// for its answer once the deadline has passed.
    /// </summary>
    public static class OILinkMonitor
    {
        private static readonly Dictionary<OILinkProcess, DateTime> s_deadlines = new Dictionary<OILinkProcess, DateTime>();

        public static void AddProcess(OILinkProcess lnk, int millisecondsTimeout)
        {
            lock (s_deadlines)
            {
                s_deadlines[lnk] = DateTime.UtcNow.AddMilliseconds(millisecondsTimeout);
            }
        }

        public static void RemoveProcess(OILinkProcess lnk)
        {
            lock (s_deadlines)
            {
                s_deadlines.Remove(lnk);
            }
        }

        internal static int TimeLeft(OILinkProcess lnk)
        {
            lock (s_deadlines)
            {
                DateTime deadline;
                if (!s_deadlines.TryGetValue(lnk, out deadline))
                {
                    return Timeout.Infinite;
                }
                return (int)Math.Max(0, (deadline - DateTime.UtcNow).TotalMilliseconds);
            }
        }
    }

    public static class Oilinkmessages
    {
        /// <summary>
        /// What the process found while running an export.
        /// </summary>
        public class EXRunExportResponse
        {
            public bool BStatusInfoAvailable { get; set; }
            public bool BAliasedFont { get; set; }
            public bool BEquations { get; set; }
            public bool BForms { get; set; }
            public bool BMissingFont { get; set; }
            public bool BMissingMap { get; set; }
            public bool BRightToLeftTables { get; set; }
            public bool BTextEffects { get; set; }
            public bool BUnsupportedColorSpace { get; set; }
            public bool BUnsupportedCompression { get; set; }
            public bool BVerticalText { get; set; }
            public bool BSubDocFailed { get; set; }
            public bool BBidi { get; set; }
            public bool BUnsupportedFont { get; set; }
            public bool BFontWidthsUsed { get; set; }
            public bool BFontExistsinPdf { get; set; }
            public bool BImageExistsinPdf { get; set; }
            public bool BTypeThreeFont { get; set; }
            public bool BUnsupportedShading { get; set; }
            public bool BInvalidHTML { get; set; }
            public bool BVectorObjectLimit { get; set; }
            public bool BInvalidAnnotationNotApplied { get; set; }
            public bool BInlineImageFound { get; set; }
            public bool BPDFOneToMany { get; set; }
            public uint DwFailedSubDocs { get; set; }
            public uint DwSucceededSubDocs { get; set; }
            public uint DwPageCount { get; set; }
        }
    }
}
