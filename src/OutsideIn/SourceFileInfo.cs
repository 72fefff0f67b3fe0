using System.Collections.Generic;
using System.IO;
using OutsideIn.Annotations;

namespace OutsideIn
{
    /// <summary>
    /// One source of an export and what is applied to it: its timeout, key/value pairs,
    /// highlights and redactions. The cumulative info of a batch gathers its sources.
    /// </summary>
    internal class SourceFileInfo
    {
        internal IO_FILETYPE m_srcFileType = IO_FILETYPE.None;
        internal string m_srcFile;
        internal Stream m_srcStream;
        internal int m_exportTimeout;
        internal object m_callback;
        internal bool m_bOpenForNonSequentialAccess;
        internal Dictionary<string, string> m_kvpairslist;
        internal Dictionary<string, string> m_stampimages;
        internal List<string> m_highlights;
        internal List<string> m_HilitesJsonDataList;
        internal List<RedactAnnotation> m_Redactions;

        /// <summary>
        /// Folds one source into the cumulative info: the timeouts add up, so closing a batch
        /// gets the time of all its sources.
        /// </summary>
        internal void InheritSourceFileInfo(SourceFileInfo src)
        {
            m_exportTimeout += src.m_exportTimeout;
            m_callback = src.m_callback ?? m_callback;
            m_bOpenForNonSequentialAccess |= src.m_bOpenForNonSequentialAccess;
        }
    }
}
