using System;
using System.Collections.Generic;
using System.IO;
using OILink;
using OutsideIn.Options;

namespace OutsideIn
{
    /// <summary>
    /// A document in the export engine process: its sources, destination and options, the
    /// process link and the document handle there. A sub document shares its parent's process
    /// and opens from the parent's document handle.
    /// </summary>
    internal abstract class DocumentImpl : OptionsCache
    {
        protected const int FIXED_TIMEOUT = 60000;

        /// <summary>
        /// A process that has exported this many documents is replaced before the next one.
        /// </summary>
        private const int MAX_OILINK_AGE = 100;

        private const int TIFF_MULTIPAGE_OPTION = 2001;

        internal OILinkProcess m_lnk;
        private readonly DirectoryInfo m_OILinkDir;
        private int m_nOILinkAge;
        internal bool m_ProcessInterrupted;

        internal OIHandle m_hdoc;
        internal DocTypeValue m_doctype = DocTypeValue.ParentDoc;
        private readonly DocumentImpl m_parent;
        private readonly OIHandle m_hParentDoc;
        private readonly Func<OILinkProcess, OIHandle, OIHandle> m_openSubDoc;

        internal List<SourceFileInfo> m_srcInfoList = new List<SourceFileInfo>();
        internal SourceFileInfo m_srcInfo = new SourceFileInfo();
        internal SourceFileInfo m_cumulativeInfo = new SourceFileInfo();
        internal bool m_bDirtyFlag;
        internal bool m_bNextFile;

        /// <summary>
        /// Format of the sources; null lets the process detect it.
        /// </summary>
        internal FileFormat m_srcFileId;
        internal IO_FILETYPE m_dstFileType = IO_FILETYPE.None;
        internal string m_dstFile;
        internal Stream m_dstStream;
        internal FileFormat m_dstFileId;

        /// <summary>
        /// Template of the export; none by default.
        /// </summary>
        internal string m_templateio;

        private readonly Dictionary<int, KeyValuePair<OptionScopeValue, object>> m_options = new Dictionary<int, KeyValuePair<OptionScopeValue, object>>();
        private SpecialOptionsValue m_specialOptions;

        #region Constructors

        protected DocumentImpl(DirectoryInfo OILinkDir)
        {
            m_OILinkDir = OILinkDir;
            m_lnk = StartOILink(OILinkDir);
        }

        protected DocumentImpl(Exporter Original, DirectoryInfo OILinkDir)
            : this(OILinkDir)
        {
            DocumentImpl orig = (DocumentImpl)Original;
            foreach (KeyValuePair<int, KeyValuePair<OptionScopeValue, object>> option in orig.m_options)
            {
                m_options[option.Key] = option.Value;
            }
            m_dstFileId = orig.m_dstFileId;
            m_specialOptions = orig.m_specialOptions;
            if (((m_specialOptions & SpecialOptionsValue.KeyValuePairsOption) != 0) && (orig.m_srcInfo.m_kvpairslist != null))
            {
                m_srcInfo.m_kvpairslist = new Dictionary<string, string>(orig.m_srcInfo.m_kvpairslist);
            }
        }

        protected DocumentImpl(DocumentImpl parentdoc, int nSubId, SubDocumentIdentifierTypeValue idType)
            : this(parentdoc, DocTypeValue.SubDoc, (lnk, h) => lnk.DAOpenSubDocument(h, nSubId, idType))
        {}

        protected DocumentImpl(DocumentImpl parentdoc, int dwRecordNum)
            : this(parentdoc, DocTypeValue.ArchiveNode, (lnk, h) => lnk.DAOpenArchiveNode(h, dwRecordNum))
        {}

        protected DocumentImpl(DocumentImpl parentdoc, uint flags, uint params1, uint params2)
            : this(parentdoc, DocTypeValue.ArchiveNode, (lnk, h) => lnk.DAOpenArchiveNode(h, flags, params1, params2))
        {}

        protected DocumentImpl(DocumentImpl parentdoc, SubObjectTypeValue objType, uint data1, uint data2, uint data3, uint data4)
            : this(parentdoc, DocTypeValue.SubObject, (lnk, h) => lnk.DAOpenSubObject(h, objType, data1, data2, data3, data4))
        {}

        /// <summary>
        /// A sub document starts with the parent's options and timeouts; its destination is its own.
        /// </summary>
        private DocumentImpl(DocumentImpl parentdoc, DocTypeValue doctype, Func<OILinkProcess, OIHandle, OIHandle> openSubDoc)
        {
            m_parent = parentdoc;
            m_OILinkDir = parentdoc.m_OILinkDir;
            m_lnk = parentdoc.m_lnk;
            m_hParentDoc = parentdoc.m_hdoc;
            m_doctype = doctype;
            m_openSubDoc = openSubDoc;
            foreach (KeyValuePair<int, KeyValuePair<OptionScopeValue, object>> option in parentdoc.m_options)
            {
                m_options[option.Key] = option.Value;
            }
            m_srcInfo.m_exportTimeout = parentdoc.m_srcInfo.m_exportTimeout;
            m_cumulativeInfo.InheritSourceFileInfo(parentdoc.m_cumulativeInfo);
        }

        #endregion Constructors

        private static OILinkProcess StartOILink(DirectoryInfo OILinkDir)
        {
            try
            {
                return new OILinkProcess(OILinkDir);
            }
            catch (OILinkException e)
            {
                throw new OutsideInException(e.Message, e);
            }
        }

        #region Sources, destination and options

        /// <summary>
        /// The first source fills the initial source info, so what was set before it (timeout,
        /// key/value pairs) applies to it. Each later one starts anew with the current timeout.
        /// </summary>
        private void AddSource(IO_FILETYPE type, string file, Stream stream)
        {
            if (m_srcInfo.m_srcFileType != IO_FILETYPE.None)
            {
                int timeout = m_srcInfo.m_exportTimeout;
                m_srcInfo = new SourceFileInfo();
                m_srcInfo.m_exportTimeout = timeout;
            }
            m_srcInfo.m_srcFileType = type;
            m_srcInfo.m_srcFile = file;
            m_srcInfo.m_srcStream = stream;
            m_srcInfoList.Add(m_srcInfo);
        }

        public virtual OptionsCache AddSourceFile(string filename)
        {
            AddSource(IO_FILETYPE.Name, Path.GetFullPath(filename), null);
            return this;
        }

        public virtual OptionsCache AddSourceFile(FileInfo file)
        {
            return AddSourceFile(file.FullName);
        }

        public virtual OptionsCache AddSourceFile(Stream file)
        {
            AddSource(IO_FILETYPE.Stream, null, file);
            return this;
        }

        public virtual OptionsCache AddSourceFile(Stream file, string Filename)
        {
            AddSource(IO_FILETYPE.Stream, Filename, file);
            return this;
        }

        public OptionsCache SetDestinationFile(string filename)
        {
            m_dstFileType = IO_FILETYPE.Name;
            m_dstFile = Path.GetFullPath(filename);
            return this;
        }

        public OptionsCache SetDestinationFile(Stream file)
        {
            m_dstFileType = IO_FILETYPE.Stream;
            m_dstStream = file;
            return this;
        }

        public OptionsCache SetDestinationFormat(FileFormat format)
        {
            m_dstFileId = format;
            return this;
        }

        public bool TIFFMultiPage
        {
            get
            {
                KeyValuePair<OptionScopeValue, object> option;
                return m_options.TryGetValue(TIFF_MULTIPAGE_OPTION, out option) && (bool)option.Value;
            }
            set
            {
                m_options[TIFF_MULTIPAGE_OPTION] = new KeyValuePair<OptionScopeValue, object>(OptionScopeValue.Output, value);
            }
        }

        /// <summary>
        /// Sends the options of one scope to a handle, or globally when it is null.
        /// </summary>
        protected void SetOptions(OIHandle h, OptionScopeValue scope)
        {
            foreach (KeyValuePair<int, KeyValuePair<OptionScopeValue, object>> option in m_options)
            {
                if (option.Value.Key == scope)
                {
                    m_lnk.DASetOption(h, option.Key, option.Value.Value);
                }
            }
        }

        protected void SetSpecialOptionFlag(SpecialOptionsValue flag)
        {
            m_specialOptions |= flag;
        }

        #endregion Sources, destination and options

        #region Process

        /// <summary>
        /// The process gives up a call once the timeout (in milliseconds; 0 or less for none) has
        /// passed, until AfterProcess.
        /// </summary>
        protected void BeforeProcess(int millisecondsTimeout)
        {
            if (millisecondsTimeout > 0)
            {
                OILinkMonitor.AddProcess(m_lnk, millisecondsTimeout);
            }
        }

        protected void AfterProcess()
        {
            OILinkMonitor.RemoveProcess(m_lnk);
        }

        /// <summary>
        /// Replaces a process that has died, or (with no document open) one past MAX_OILINK_AGE.
        /// </summary>
        protected void verifyOILinkRunning()
        {
            if (!m_lnk.IsAlive() || ((m_nOILinkAge >= MAX_OILINK_AGE) && (m_hdoc == null) && (m_parent == null)))
            {
                ResetOILinkProcess(false);
            }
        }

        protected void IncreaseOILinkAge(int nDocuments)
        {
            m_nOILinkAge += nDocuments;
        }

        /// <summary>
        /// An error of the process itself leaves it interrupted, so it is reset; an error about
        /// the document leaves it as it is.
        /// </summary>
        protected void HandleOILinkError(OILinkErrorCode e)
        {
            if (e.ErrorCode == OILinkErrorCode.ProcessError)
            {
                m_ProcessInterrupted = true;
            }
        }

        /// <summary>
        /// Ends the process and starts a new one. Handles of the old process are dropped, so the
        /// next call opens the document again.
        /// </summary>
        protected virtual void ResetOILinkProcess(bool bCloseHandles)
        {
            if (bCloseHandles)
            {
                CloseDocHandle();
            }
            OILinkMonitor.RemoveProcess(m_lnk);
            m_lnk.Close();
            m_lnk = StartOILink(m_OILinkDir);
            m_hdoc = null;
            m_nOILinkAge = 0;
            m_bDirtyFlag = true;
            m_ProcessInterrupted = false;
        }

        #endregion Process

        /// <summary>
        /// Opens the current source (or this sub document) in the process; the open document is
        /// reused until a new source is added.
        /// </summary>
        protected virtual int OpenDocument()
        {
            verifyOILinkRunning();
            if ((m_hdoc != null) && !m_bDirtyFlag)
            {
                return 0;
            }
            CloseDocHandle();
            SetOptions(null, OptionScopeValue.Global);
            if (m_doctype != DocTypeValue.ParentDoc)
            {
                m_hdoc = m_openSubDoc(m_lnk, m_hParentDoc);
            }
            else if (m_srcInfo.m_srcFileType == IO_FILETYPE.None)
            {
                throw new OutsideInException("No input document currently specified");
            }
            else
            {
                int id = ((m_srcFileId == null) ? 0 : m_srcFileId.GetId());
                m_hdoc = (m_srcInfo.m_srcFileType == IO_FILETYPE.Stream)
                    ? m_lnk.DAOpenDocument(m_srcInfo.m_srcStream, id)
                    : m_lnk.DAOpenDocument(m_srcInfo.m_srcFile, id);
            }
            SetOptions(m_hdoc, OptionScopeValue.Input);
            m_bDirtyFlag = false;
            return 0;
        }

        protected void CloseDocHandle()
        {
            try
            {
                if ((m_hdoc != null) && m_lnk.IsAlive())
                {
                    m_lnk.DACloseDocument(m_hdoc);
                }
            }
            finally
            {
                m_hdoc = null;
            }
        }

        public abstract void Close_Internal();

        /// <summary>
        /// Closes the document; a parent document also ends its process.
        /// </summary>
        public virtual void Close()
        {
            CloseDocHandle();
            if (m_parent == null)
            {
                OILinkMonitor.RemoveProcess(m_lnk);
                m_lnk.Close();
            }
        }
    }
}
