/*
 * Runs document exports through an OILink link and gathers what each run reports. Sources are
 * added to the exporter. Export then walks the source list for a parent document. RunExport opens
 * an export handle on the first source only; each later source is opened into that same handle
 * through the next-file branch of OpenDocument. Per-source key/value pairs, highlights and
 * redactions are applied before every EXRunExport, and each response is merged into one
 * ExportStatus that holds the union of flags and summed counts. CloseOutput ends the handle.
 * FontInfo carries a face, a height and attribute bits.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using OILink;
using OutsideIn.Annotations;
using OutsideIn.Options;

namespace OutsideIn
{
    /// <summary>
    /// This class implements the exporter interface.
    /// </summary>
    internal class ExporterImpl : DocumentImpl, Exporter
    {
        /// <summary>
        /// Handle of the open export. EXOpenExport sets it on the first source of a run, and later
        /// sources reuse it. It is cleared on any failure in RunExport, in CloseOutput and in
        /// ResetOILinkProcess. OpenDocument refuses a next document while it is null.
        /// </summary>
        private OIHandle m_hExport;

        /// <summary>
        /// Merged status of the current export. It is reset to null only when a new export handle
        /// is opened, and stays null until a non-null response arrives.
        /// </summary>
        private ExportStatus m_ExportStatus;

        #region Constructors

        public ExporterImpl(DirectoryInfo OILinkDir)
            : base(OILinkDir)
        {
            // The per-source timeout is used by RunExport and the child-exporter factories. The
            // cumulative timeout is used by CloseOutput and GetPageCount, so both are set here.
            m_srcInfo.m_exportTimeout = FIXED_TIMEOUT;
            m_cumulativeInfo.m_exportTimeout = FIXED_TIMEOUT;
        }

        /// <summary>
        /// After base construction, both timeouts are set to FIXED_TIMEOUT whatever the base left
        /// in them from Original.
        /// </summary>
        public ExporterImpl(Exporter Original, DirectoryInfo OILinkDir)
            : base(Original, OILinkDir)
        {
            m_srcInfo.m_exportTimeout = FIXED_TIMEOUT;
            m_cumulativeInfo.m_exportTimeout = FIXED_TIMEOUT;
        }

        #endregion Constructors

        public override OptionsCache AddSourceFile(FileInfo file)
        {
            base.AddSourceFile(file);

            // The dirty flag tells OpenDocument's next-file branch to open a new source. That
            // branch clears it after DAOpenNextDocument.
            m_bDirtyFlag = true;
            return this;
        }

        public override OptionsCache AddSourceFile(Stream file)
        {
            base.AddSourceFile(file);
            m_bDirtyFlag = true;
            return this;
        }

        /// <summary>
        /// Adds a source stream
        /// </summary>
        public override OptionsCache AddSourceFile(Stream file, string Filename)
        {
            base.AddSourceFile(file, Filename);
            m_bDirtyFlag = true;
            return this;
        }

        /// <summary>
        /// Adds the file to be processed (and converted) to the converter instance.
        /// </summary>
        public override OptionsCache AddSourceFile(string filename)
        {
            // Unlike the other overloads, the flag is set before the base call, so it stays set
            // even if the base call throws.
            m_bDirtyFlag = true;


            base.AddSourceFile(filename);
            return this;
        }

        /// <summary>
        /// This creates a new instance of an exporter that
        /// is defined by some sub document of the original
        /// document.
        /// </summary>
        private ExporterImpl(ExporterImpl parentdoc, int nSubId, SubDocumentIdentifierTypeValue idType)
            : base(parentdoc, nSubId, idType)
        {}

        /// <summary>
        /// This creates a new instance of an exporter that is
        /// defined by some sub document of this document.
        /// </summary>
        public Exporter NewSubDocumentExporter(int SubdocId, SubDocumentIdentifierTypeValue idType)
        {
            // The parent document is opened inside the BeforeProcess/AfterProcess bracket, so its
            // handle exists before the child is built from it. AfterProcess runs even when
            // OpenDocument throws.
            try
            {
                BeforeProcess(m_srcInfo.m_exportTimeout);
                OpenDocument();
                return new ExporterImpl(this, SubdocId, idType);
            }
            finally
            {
                AfterProcess();
            }
        }

        /// <summary>
        /// This exports the document with all of the requested options.
        /// </summary>
        public void Export()
        {
            // Defaults to closing the source document handle once the output is closed.
            Export(false);
        }

        /// <summary>
        /// This exports the document with all of the requested options.
        /// It will leave the source document open if the bLeaveSourceOpen option is set to true
        /// </summary>
        /// <param name="bLeaveSourceOpen"></param>
        public void Export(bool bLeaveSourceOpen)
        {
            // Parent documents take the multi-source path. Sub-document, archive-node and
            // sub-object exporters run only their single m_srcInfo below.
            if (m_doctype == DocTypeValue.ParentDoc)
            {
                // Several sources are only allowed when the output is PDF, PDF/A, PDF/A-2 or
                // multipage TIFF. For example, two sources exported to TIFF with TIFFMultiPage
                // false throw here before anything runs.
                if (m_srcInfoList.Count > 1 &&
                    (m_dstFileId != FileFormat.FI_PDF) &&
                    (m_dstFileId != FileFormat.FI_PDFA) &&
                    (m_dstFileId != FileFormat.FI_PDFA_2))
                {
                    if ((m_dstFileId != FileFormat.FI_TIFF || !TIFFMultiPage))
                    {
                        throw new OutsideInException("Invalid Output format for multiple export specified");
                    }
                }

                if (m_srcInfoList.Count > 0)
                {
                    // Fresh cumulative info is built for each call, and each source is folded in
                    // just before it runs. The callback given to EXOpenExport is therefore read
                    // after only the first source has been inherited. With an empty list the old
                    // cumulative info is kept and the loop does nothing.
                    m_cumulativeInfo = new SourceFileInfo();
                }

                // With m_bNextFile false, the first source opens a new export handle and
                // OpenDocument takes the base path. Setting it true after each source makes later
                // sources go through DAOpenNextDocument into the same handle.
                m_bNextFile = false;
                foreach (SourceFileInfo srcInfo in m_srcInfoList)
                {
                    m_cumulativeInfo.InheritSourceFileInfo(srcInfo);
                    if (m_srcInfoList.Count > 1)
                    {
                        // With more than one source, the flag is forced on so that every later
                        // source is opened as a next document, even if it was not freshly added.
                        m_bDirtyFlag = true;
                    }
                    RunExport(srcInfo);
                    m_bNextFile = true;
                }
                try
                {
                    // CloseOutput swallows its own exceptions, so this catch mostly wraps failures
                    // from CloseDocHandle. The finally clears m_bNextFile, so the next Export
                    // starts with a new handle even after a failure.
                    CloseOutput();
                    if (!bLeaveSourceOpen)
                    {
                        CloseDocHandle();
                    }
                }
                catch (Exception e)
                {
                    throw new OutsideInException(e);
                }
                finally
                {
                    m_bNextFile = false;
                }
                // Counts one unit per source. It is not reached if any RunExport threw.
                IncreaseOILinkAge(m_srcInfoList.Count);
                return;
            }
            RunExport(m_srcInfo);
            try
            {
                CloseOutput();
                if (!bLeaveSourceOpen)
                {
                    CloseDocHandle();
                }
            }
            catch (Exception e)
            {
                throw new OutsideInException(e);
            }
            IncreaseOILinkAge(1);
        }

        private void RunExport(SourceFileInfo srcInfo)
        {
            // m_srcInfo is replaced with the current source so that OpenDocument, SetKVPairs and
            // ApplyHighlights all read that source's settings.
            m_srcInfo = srcInfo;

            Oilinkmessages.EXRunExportResponse exportResponse = null;

            try
            {
                // The bracket uses this source's own timeout, which can be set per source through
                // SetExportTimeout.
                BeforeProcess(m_srcInfo.m_exportTimeout);
                OpenDocument();
                // The destination must have been given as a name or a stream. This throw is caught
                // by the general catch below, which clears m_hExport and wraps it in another
                // OutsideInException.
                if (m_dstFileType == IO_FILETYPE.None)
                {
                    throw new OutsideInException("Output file not specified");
                }
                // Output-scope options are set on the document handle for every source, not only
                // the first.
                SetOptions(m_hdoc, OptionScopeValue.Output);

                // Open Export after doc handle so default options are used.
                if (!m_bNextFile)
                {
                    // we only open the export the first time through.
                    m_ExportStatus = null;
                    // When the destination type is neither Name nor Stream, no export is opened
                    // and the previous handle value is kept.
                    if (m_dstFileType == IO_FILETYPE.Name)
                    {
                        m_hExport = m_lnk.EXOpenExport(
                            m_hdoc,
                            m_dstFileId.GetId(),
                            m_dstFile,
                            (OILinkCallback)m_cumulativeInfo.m_callback);
                    }
                    else if (m_dstFileType == IO_FILETYPE.Stream)
                    {
                        m_hExport = m_lnk.EXOpenExport(
                            m_hdoc,
                            m_dstFileId.GetId(),
                            m_dstStream,
                            (OILinkCallback)m_cumulativeInfo.m_callback);
                    }
                }

                // The template stream is passed to the export handle as option id 3.
                if (m_templateio != null)
                {
                    m_lnk.DASetOption(m_hExport, 3, m_templateio);
                }

                // Key/value pairs and highlights belong to each source, so they are reapplied on
                // every pass before the export runs.
                SetKVPairs();
                ApplyHighlights();

                // The response can be null; the merge below handles that case.
                exportResponse = m_lnk.EXRunExport(m_hExport);

                // If the first response is null, the status stays null and the next non-null
                // response creates it; a later null response adds nothing.
                if (m_ExportStatus == null)
                {
                    if (exportResponse != null)
                    {
                        m_ExportStatus = new ExportStatus(exportResponse);
                    }
                }
                else if (exportResponse != null)
                {
                    m_ExportStatus.AddStatus(exportResponse);
                }
            }
            catch (OILinkTimeOutException e)
            {
                // After a timeout the handle is dropped and the interrupted flag is set, so the
                // finally resets the link process.
                m_hExport = null;
                m_ProcessInterrupted = true;
                throw new OutsideInException(e);
            }
            catch (OILinkErrorCode e)
            {
                m_hExport = null;
                // The error code is handed to HandleOILinkError before being wrapped for the
                // caller.
                HandleOILinkError(e);
                throw new OutsideInException(e);
            }
            catch (Exception e)
            {
                m_hExport = null;
                throw new OutsideInException(e);
            }
            finally
            {
                // A throw from this finally replaces any exception already raised by the catch
                // blocks above.
                AfterProcess();

                if (!m_lnk.IsAlive())
                {
                    // if the process has been killed it is a matter of cleanliness to 
                    // remove it from the monitor thread and indicate the Interruption has occured.
                    m_ProcessInterrupted = true;
                    // A dead link is taken off the monitor before the exception is raised.
                    OILinkMonitor.RemoveProcess(m_lnk);
                    throw new OutsideInException("OI process was killed by the OS due to a fatal exception");
                }
                else
                {
                    // The process is alive but was interrupted, for example after a timeout. It is
                    // reset without closing handles, and any error from the reset is ignored so
                    // the earlier exception still reaches the caller.
                    if (m_ProcessInterrupted)
                    {
                        try
                        {
                            ResetOILinkProcess(false);
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
        }

        /// <summary>
        /// This method returns a reference to the export information associated with this exporter.
        /// </summary>
        public ExportStatus GetExportStatus()
        {
            // Returns null if no export has run yet, or if every response so far was null.
            return m_ExportStatus;
        }

        private void SetKVPairs()
        {
            // Checked before sending pairs, because the call needs a running link.
            if ((m_lnk == null) || (!m_lnk.IsAlive()))
            {
                throw new OutsideInException("Failed to set key/value pair. OILink process is not running.");
            }
            // A null list, left by AddKeyValuePairs(null) or never set, sends nothing.
            if (m_srcInfo.m_kvpairslist != null)
            {
                m_lnk.EXAddKeyValuePairs(m_hExport, m_srcInfo.m_kvpairslist);
            }
        }

        /// <summary>
        /// For a later source of a multi-source export, this opens the new document into the
        /// existing export handle. Otherwise it defers to the base open. It returns 0 whenever it
        /// does not throw.
        /// </summary>
        protected override int OpenDocument()
        {
            try
            {
                if (m_bNextFile)
                {
                    if ((m_lnk == null) || (!m_lnk.IsAlive()))
                    {
                        throw new OutsideInException("OILink process has stopped running.");
                    }
                    if (m_hExport == null)
                    {
                        throw new OutsideInException("OITExporter must be run on initial source file before setNextSourceFile()");
                    }
                    // When the flag is clear, nothing is reopened and the current document stays
                    // in use.
                    if (m_bDirtyFlag)
                    {
                        // Global options are applied again before each next document is opened.
                        SetOptions(null, OptionScopeValue.Global);

                        if (m_srcInfo.m_srcFileType == IO_FILETYPE.None)
                        {
                            throw new OutsideInException("No input document currently specified");
                        }

                        // A missing source format id is passed as 0.
                        int id = ((m_srcFileId == null) ? 0 : m_srcFileId.GetId());

                        if (m_srcInfo.m_srcFileType == IO_FILETYPE.Stream)
                        {
                            m_lnk.DAOpenNextDocument(m_hExport, m_srcInfo.m_srcStream, id);
                        }
                        else
                        {
                            m_lnk.DAOpenNextDocument(m_hExport, m_srcInfo.m_srcFile, id);
                        }
                        // Marks the result as a parent document. Input options are then applied
                        // and the flag is cleared, so the same source is not opened twice.
                        m_doctype = DocTypeValue.ParentDoc;
                        SetOptions(m_hdoc, OptionScopeValue.Input);
                        m_bDirtyFlag = false;
                    }
                }
                else
                {
                    base.OpenDocument();
                }
            }
            catch (OILinkException e)
            {
                // Only OILinkException is rewrapped here, keeping its message and inner cause.
                throw new OutsideInException(e.Message, e);
            }
            return 0;
        }

        /// <summary>
        /// Closes the export handle.
        /// </summary>
        private void CloseOutput()
        {
            // Every exception is swallowed, and the handle is nulled in the finally. A second call
            // therefore skips EXCloseExport and has no effect.
            try
            {
                BeforeProcess(m_cumulativeInfo.m_exportTimeout);

                // EXCloseExport is only sent when the link is alive and a handle exists.
                if ((m_lnk != null) && m_lnk.IsAlive() && (m_hExport != null))
                {
                    m_lnk.EXCloseExport(m_hExport);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                AfterProcess();
                m_hExport = null;
            }
        }

        /// <summary>
        /// When handles are to be closed, the export is closed first, while the current link is
        /// still in place. The handle is nulled after the base reset in every case.
        /// </summary>
        protected override void ResetOILinkProcess(bool bCloseHandles)
        {
            if (bCloseHandles)
            {
                CloseOutput();
            }

            base.ResetOILinkProcess(bCloseHandles);

            m_hExport = null;
        }

        // used for Archives. ie. constructs a sub doc definition based on the dwRecordnum provided.
        private ExporterImpl(ExporterImpl parentdoc, int dwRecordNum)
            : base(parentdoc, dwRecordNum)
        {
        }

        // used for Archives. ie. constructs a sub doc definition based on the dwRecordnum provided.
        public Exporter NewArchiveNodeExporter(int dwRecordNum)
        {
            // Opens the parent first so the archive record can be resolved against it;
            // AfterProcess runs even on failure.
            try
            {
                BeforeProcess(m_srcInfo.m_exportTimeout);
                OpenDocument();
                return new ExporterImpl(this, dwRecordNum);
            }
            finally
            {
                AfterProcess();
            }
        }

        // used for Archives. ie. constructs a sub doc definition for searching.
        private ExporterImpl(ExporterImpl parentdoc, uint flags, uint params1, uint params2)
            : base(parentdoc, flags, params1, params2)
        {}

        // used for Archives. ie. constructs a sub doc definition for searching.
        public Exporter NewArchiveNodeExporter(uint flags, uint params1, uint params2)
        {
            // This search form needs the cumulative info to allow non-sequential access. The check
            // happens before anything is opened.
            if (!m_cumulativeInfo.m_bOpenForNonSequentialAccess)
            {
                throw new OutsideInException("Error : Opening for Nonsequential access is not set");
            }
            try
            {
                BeforeProcess(m_srcInfo.m_exportTimeout);
                OpenDocument();
                return new ExporterImpl(this, flags, params1, params2);
            }
            finally
            {
                AfterProcess();
            }
        }

        private ExporterImpl(ExporterImpl parentdoc, SubObjectTypeValue objType, uint data1, uint data2,
            uint data3, uint data4) : base(parentdoc, objType, data1, data2, data3, data4)
        {
        }

        /// <summary>
        /// Opens the parent inside the process bracket, then builds a child exporter for the given
        /// sub-object and its four data values.
        /// </summary>
        public Exporter NewSubObjectExporter(SubObjectTypeValue objType, uint data1, uint data2, uint data3, uint data4)
        {
            try
            {
                BeforeProcess(m_srcInfo.m_exportTimeout);
                OpenDocument();
                return new ExporterImpl(this, objType, data1, data2, data3, data4);
            }
            finally
            {
                AfterProcess();
            }
        }

        /// <summary>
        /// Adds key value pairs to the export.
        /// </summary>
        /// <param name="stringkvPairs"></param>
        public void AddKeyValuePairs(Dictionary<string, string> stringkvPairs)
        { 
            // The special-option flag is set even when null is passed.
            SetSpecialOptionFlag(SpecialOptionsValue.KeyValuePairsOption);

            if (stringkvPairs != null)
            {
                if (m_srcInfo.m_kvpairslist == null)
                {
                    m_srcInfo.m_kvpairslist = new Dictionary<string, string>();
                }

                // A key that already exists takes the new value. For example, the stored {a:1}
                // merged with {a:2, b:3} becomes {a:2, b:3}.
                foreach (string key in stringkvPairs.Keys)                
                {
                    if (m_srcInfo.m_kvpairslist.ContainsKey(key))
                    {
                        m_srcInfo.m_kvpairslist.Remove(key);
                    }
                    m_srcInfo.m_kvpairslist.Add(key, stringkvPairs[key]);
                }
            }
            else
            {
                // Passing null clears all pairs of the current source, not only the ones given
                // before.
                m_srcInfo.m_kvpairslist = null;
            }
        }

        /// <summary>
        /// This closes the Exporter along with the superclass sections.
        /// </summary>
        public override void Close()
        {
            // When the process was interrupted, neither the output nor the base is closed.
            if (!m_ProcessInterrupted)
            {
                Close_Internal();
                base.Close();
            }
        }

        public override void Close_Internal()
        {
            if (!m_ProcessInterrupted)
            {
                CloseOutput();
            }
        }

        /// <summary>
        /// Dispose does nothing after an interruption; otherwise it is the same as Close.
        /// </summary>
        public void Dispose()
        {
            if (!m_ProcessInterrupted)
            {
                Close();
            }
        }

        /// <summary>
        /// This method applies any highlights specified (for each file given the exporter).
        /// </summary>
        private void ApplyHighlights()
        {
            // Stamp images go to the document handle, while the other highlights and redactions go
            // to the export handle.
            if (m_srcInfo.m_stampimages != null)
            {
                m_lnk.SetHiliteStampImages(m_hdoc, m_srcInfo.m_stampimages);
            }
            // Called on every run, even when the highlight list is null.
            m_lnk.SetHilites(m_hExport, m_srcInfo.m_highlights);
            if (m_srcInfo.m_HilitesJsonDataList != null)
            {
                // Each JSON highlight string is applied in list order.
                foreach (String hilitejson in m_srcInfo.m_HilitesJsonDataList)
                {
                    m_lnk.EXApplyHilites(m_hExport, hilitejson);
                }
            }
            if (m_srcInfo.m_Redactions != null)
            {
                foreach (RedactAnnotation r in m_srcInfo.m_Redactions)
                {
                    // The start and end character counts are cast to uint for the call.
                    m_lnk.EXRedactText(m_hExport, (uint)r.StartCharCount, (uint)r.EndCharCount, r.Label);
                }
            }
        }

        /// <summary>
        /// This method sets the amount of time in milliseconds that the export will be constrained to.
        /// </summary>
        /// <param name="millisecondsTimeout"></param>
        public OptionsCache SetExportTimeout(int millisecondsTimeout)
        {
            // Only the current source's timeout changes. The cumulative timeout used by
            // CloseOutput and GetPageCount is not touched here.
            m_srcInfo.m_exportTimeout = millisecondsTimeout;
            SetSpecialOptionFlag(SpecialOptionsValue.ExportTimeoutOption);
            return this;
        }

        /// <summary>
        /// This method returns the page count of the document given the specified format.
        /// </summary>
        /// <param name="Format"></param>
        public int GetPageCount(FileFormat Format)
        {
            // Uses base.OpenDocument directly, so it never takes the next-file branch. The long
            // page count is cast to int on return.
            long nPages = 0;
            try
            {
                BeforeProcess(m_cumulativeInfo.m_exportTimeout);
                base.OpenDocument();
                SetOptions(m_hdoc, OptionScopeValue.Output);
                nPages = m_lnk.EXCountPages(m_hdoc, Format.GetId());
            }
            catch (Exception e)
            {
                // Every failure, including a timeout, is wrapped with a page-count message, and
                // the link age only grows on success.
                throw new OutsideInException("Failed to obtain the page count.", e);
            }
            finally
            {
                AfterProcess();
            }
            IncreaseOILinkAge(1);
            return (int)nPages;
        }

        public void SetPageInformationRequired(PageInformationValues InfoRequirements)
        {
             try
            {
                BeforeProcess(m_srcInfo.m_exportTimeout);
                verifyOILinkRunning();
                // Sets option id 1001 with no handle, passing the enum as an int.
                m_lnk.DASetOption(null, 1001, (int)InfoRequirements);
            }
             finally
             {
                 AfterProcess();
             }
        }

    public void SetColorSpace(bool colorspaceflag)
    {
        try
        {
        BeforeProcess(m_srcInfo.m_exportTimeout);
        verifyOILinkRunning();
        // Sets option id 338802 with no handle, passing the flag as a bool.
        m_lnk.DASetOption(null, 338802, colorspaceflag);
       }
        finally
        {
             AfterProcess();
        }
    }

        ///<summary>
        ///This setting allows you to specify a Fontscalingfactor
        ///that the fonts are sized by.
        ///Input: ulong variable with values 40-300.
        ///</summary>
        public void SetFontScalingFactor(ulong fontscalingfactor)
        {
            try
            {
                BeforeProcess(m_srcInfo.m_exportTimeout);
                verifyOILinkRunning();
                // The value is clamped to 40..300 before the call. For example, 10 becomes 40, 500
                // becomes 300, and 120 is passed unchanged, so the int cast cannot overflow.
                if (fontscalingfactor < 40)
                {
                    fontscalingfactor = 40;
                }
                else if (fontscalingfactor > 300)
                {
                    fontscalingfactor = 300;
                }
                m_lnk.DASetOption(null, 337795, (int)fontscalingfactor);
            }
            finally
            {
                AfterProcess();
            }
        }
    }

    /// <summary>
    /// This object contains Export status flags that
    /// are set if certain features are detected when
    /// performing an export.
    /// 
    /// Consult the export's status flags for more detailed
    /// information.
    /// </summary>
    public class ExportStatus
    {
        /// <summary>
        /// Union of the flags from every merged response. Bits are only ever added, never cleared.
        /// </summary>
        private ExportStatusFlags m_StatusFlags;
        /// <summary>
        /// These -1 defaults are always overwritten by the constructor.
        /// </summary>
        private int m_nSubDocsPassed = -1;
        private int m_nSubDocsFailed = -1;
        private int m_nPageCount;

        internal ExportStatus(Oilinkmessages.EXRunExportResponse exportstatus)
        {
            // Flags start at NoInformationAvailable. The feature bits are only ORed in when the
            // response says status info is available.
            this.m_StatusFlags = ExportStatusFlags.NoInformationAvailable;
            if (exportstatus.BStatusInfoAvailable)
            {
                this.m_StatusFlags = ExportStatusFlags.NoInformationAvailable;
                if (exportstatus.BAliasedFont)
                {
                    this.m_StatusFlags |= ExportStatusFlags.AliasedFont;
                }
                if (exportstatus.BEquations)
                {
                    this.m_StatusFlags |= ExportStatusFlags.Equations;
                }
                if (exportstatus.BForms)
                {
                    this.m_StatusFlags |= ExportStatusFlags.Forms;
                }
                if (exportstatus.BMissingFont)
                {
                    this.m_StatusFlags |= ExportStatusFlags.MissingFont;
                }
                if (exportstatus.BMissingMap)
                {
                    this.m_StatusFlags |= ExportStatusFlags.MissingMap;
                }
                if (exportstatus.BRightToLeftTables)
                {
                    this.m_StatusFlags |= ExportStatusFlags.RightToLeftTables;
                }
                if (exportstatus.BTextEffects)
                {
                    this.m_StatusFlags |= ExportStatusFlags.TextEffects;
                }
                if (exportstatus.BUnsupportedColorSpace)
                {
                    this.m_StatusFlags |= ExportStatusFlags.UnsupportedColorSpace;
                }
                if (exportstatus.BUnsupportedCompression)
                {
                    this.m_StatusFlags |= ExportStatusFlags.UnsupportedCompression;
                }
                if (exportstatus.BVerticalText)
                {
                    this.m_StatusFlags |= ExportStatusFlags.VerticalText;
                }
                if (exportstatus.BSubDocFailed)
                {
                    this.m_StatusFlags |= ExportStatusFlags.SubDocFailed;
                }
                if (exportstatus.BBidi)
                {
                    this.m_StatusFlags |= ExportStatusFlags.IsBidi;
                }
                if (exportstatus.BUnsupportedFont)
                {
                    this.m_StatusFlags |= ExportStatusFlags.bUnsupportedFont;
                }
                if (exportstatus.BFontWidthsUsed)
                {
                    this.m_StatusFlags |= ExportStatusFlags.bFontWidthsUsed;
                }
                if (exportstatus.BFontExistsinPdf)
                {
                    this.m_StatusFlags |= ExportStatusFlags.bFontExistsinPdf;
                }
                if (exportstatus.BImageExistsinPdf)
                {
                    this.m_StatusFlags |= ExportStatusFlags.bImageExistsinPdf;
                }
                if (exportstatus.BTypeThreeFont)
                {
                    this.m_StatusFlags |= ExportStatusFlags.TypeThreeFont;
                }
                if (exportstatus.BUnsupportedShading)
                {
                    this.m_StatusFlags |= ExportStatusFlags.UnsupportedShading;
                }
                if (exportstatus.BInvalidHTML)
                {
                    this.m_StatusFlags |= ExportStatusFlags.InvalidHTML;
                }
                if (exportstatus.BVectorObjectLimit)
                {
                    this.m_StatusFlags |= ExportStatusFlags.VectorObjectLimit;
                }
                if (exportstatus.BInvalidAnnotationNotApplied)
                {
                    this.m_StatusFlags |= ExportStatusFlags.InvalidAnnotationNotApplied;
                }
                if (exportstatus.BInlineImageFound)
                {
                    this.m_StatusFlags |= ExportStatusFlags.InlineImageFound;
                }
                if (exportstatus.BPDFOneToMany)
                {
                    this.m_StatusFlags |= ExportStatusFlags.PDFOneToMany;
                }
            }
            // Counts are taken whether or not status info is available, cast from the response's
            // unsigned fields to int.
            this.m_nSubDocsFailed = ((int)exportstatus.DwFailedSubDocs);
            this.m_nSubDocsPassed = ((int)exportstatus.DwSucceededSubDocs);
            this.m_nPageCount = ((int)exportstatus.DwPageCount);
        }

        /// <summary>
        /// Merges a later response. Flags are ORed into the existing set, and counts are added. For
        /// example, pages 3 then 5 give a PageCount of 8.
        /// </summary>
        internal void AddStatus(Oilinkmessages.EXRunExportResponse exportstatus)
        {
            if (exportstatus.BStatusInfoAvailable)
            {
                if (exportstatus.BAliasedFont)
                {
                    this.m_StatusFlags |= ExportStatusFlags.AliasedFont;
                }
                if (exportstatus.BEquations)
                {
                    this.m_StatusFlags |= ExportStatusFlags.Equations;
                }
                if (exportstatus.BForms)
                {
                    this.m_StatusFlags |= ExportStatusFlags.Forms;
                }
                if (exportstatus.BMissingFont)
                {
                    this.m_StatusFlags |= ExportStatusFlags.MissingFont;
                }
                if (exportstatus.BMissingMap)
                {
                    this.m_StatusFlags |= ExportStatusFlags.MissingMap;
                }
                if (exportstatus.BRightToLeftTables)
                {
                    this.m_StatusFlags |= ExportStatusFlags.RightToLeftTables;
                }
                if (exportstatus.BTextEffects)
                {
                    this.m_StatusFlags |= ExportStatusFlags.TextEffects;
                }
                if (exportstatus.BUnsupportedColorSpace)
                {
                    this.m_StatusFlags |= ExportStatusFlags.UnsupportedColorSpace;
                }
                if (exportstatus.BUnsupportedCompression)
                {
                    this.m_StatusFlags |= ExportStatusFlags.UnsupportedCompression;
                }
                if (exportstatus.BVerticalText)
                {
                    this.m_StatusFlags |= ExportStatusFlags.VerticalText;
                }
                if (exportstatus.BSubDocFailed)
                {
                    this.m_StatusFlags |= ExportStatusFlags.SubDocFailed;
                }
                if (exportstatus.BBidi)
                {
                    this.m_StatusFlags |= ExportStatusFlags.IsBidi;
                }
                if (exportstatus.BUnsupportedFont)
                {
                    this.m_StatusFlags |= ExportStatusFlags.bUnsupportedFont;
                }
                if (exportstatus.BFontWidthsUsed)
                {
                    this.m_StatusFlags |= ExportStatusFlags.bFontWidthsUsed;
                }
                if (exportstatus.BFontExistsinPdf)
                {
                    this.m_StatusFlags |= ExportStatusFlags.bFontExistsinPdf;
                }
                if (exportstatus.BImageExistsinPdf)
                {
                    this.m_StatusFlags |= ExportStatusFlags.bImageExistsinPdf;
                }
                if (exportstatus.BTypeThreeFont)
                {
                    this.m_StatusFlags |= ExportStatusFlags.TypeThreeFont;
                }
                if (exportstatus.BUnsupportedShading)
                {
                    this.m_StatusFlags |= ExportStatusFlags.UnsupportedShading;
                }
                if (exportstatus.BInvalidHTML)
                {
                    this.m_StatusFlags |= ExportStatusFlags.InvalidHTML;
                }
                if (exportstatus.BVectorObjectLimit)
                {
                    this.m_StatusFlags |= ExportStatusFlags.VectorObjectLimit;
                }
                if (exportstatus.BInvalidAnnotationNotApplied)
                {
                    this.m_StatusFlags |= ExportStatusFlags.InvalidAnnotationNotApplied;
                }
                if (exportstatus.BInlineImageFound)
                {
                    this.m_StatusFlags |= ExportStatusFlags.InlineImageFound;
                }
                if (exportstatus.BPDFOneToMany)
                {
                    this.m_StatusFlags |= ExportStatusFlags.PDFOneToMany;
                }
            }
            // Failed, passed and page counts are summed across all responses of one export.
            this.m_nSubDocsFailed += ((int)exportstatus.DwFailedSubDocs);
            this.m_nSubDocsPassed += ((int)exportstatus.DwSucceededSubDocs);
            this.m_nPageCount += ((int)exportstatus.DwPageCount);
        }

        /// <summary>
        /// Total number of sub-documents that succeeded, summed over every merged response.
        /// </summary>
        public int SubDocsPassed
        {
            get { return m_nSubDocsPassed; }
        }

        /// <summary>
        /// Total number of sub-documents that failed, summed over every merged response.
        /// </summary>
        public int SubDocsFailed
        {
            get { return m_nSubDocsFailed; }
        }

        /// <summary>
        /// returns the Export's status flags.
        /// </summary>
        public ExportStatusFlags StatusFlags
        {
            get { return m_StatusFlags; }
        }

        /// <summary>
        /// returns the page count from the export
        /// </summary>
        public int PageCount
        {
            get { return m_nPageCount; }
        }
    }

    public class FontInfo
    {
        /// <summary>
        /// Each attribute has its own bit, so attributes combine. For example, Italic | Bold is 6,
        /// and Normal (0) means no bits are set.
        /// </summary>
        [Flags]
        internal enum FontAttributeValues
        {
            Normal = 0,
            Underline = 1 << 0,
            Italic = 1 << 1,
            Bold = 1 << 2,
            StrikeOut = 1 << 3,
            SmallCaps = 1 << 4,
            Outline = 1 << 5,
            Shadow = 1 << 6,
            Caps = 1 << 7,
            SubScript = 1 << 8,
            SuperScript = 1 << 9,
            DoubleUnderline = 1 << 10,
            WordUnderline = 1 << 11,
            DotUnderline = 1 << 12,
            DashUnderline = 1 << 13
        }

        /// <summary>
        /// The public constructors set these bits to Normal; only the internal constructor sets
        /// others.
        /// </summary>
        private FontAttributeValues m_FontAttrs;
        private string m_FontFace;
        private short m_Height;

        internal FontAttributeValues FontAttrs
        {
            get
            {
                return m_FontAttrs;
            }
        }

        /// <summary>
        /// Returns the FontFace name of the Font.
        /// </summary>
        public string FontFace
        {
            get { return m_FontFace; }
            set { m_FontFace = value; }
        }

        internal string ShortFontFace
        {
            get
            {
                // Names longer than 40 characters are cut to their first 40 characters; a name of
                // exactly 40 is returned whole. A null face throws here.
                if (m_FontFace.Length > 40)
                {
                    return m_FontFace.Substring(0, 40);
                }
                return m_FontFace;
            }
        }

        public short Height
        {
            get { return m_Height; }
            set { m_Height = value; }
        }

        /// <summary>
        /// The default constructor sets the font to be an ARIAL font, with a height of 20.
        /// </summary>
        public FontInfo()
        {
            // The default is the face "Arial" at height 20 with no attributes.
            m_FontFace = "Arial";
            m_Height = 20;
            m_FontAttrs = FontAttributeValues.Normal;
        }

        /// <summary>
        /// Constructor with specific attributes specified.
        /// </summary>
        /// <param name="fontface"></param>
        /// <param name="height"></param>
        public FontInfo(string fontface, short height)
        {
            m_FontFace = fontface;
            m_Height = height;
            m_FontAttrs = FontAttributeValues.Normal;
        }

        /// <summary>
        /// The only constructor that sets attribute bits; it is internal to the library.
        /// </summary>
        internal FontInfo(string fontface, short height, FontAttributeValues attrs)
        {
            m_FontFace = fontface;
            m_Height = height;
            m_FontAttrs = attrs;
        }
    }
}
