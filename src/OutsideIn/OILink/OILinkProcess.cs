/*
 * Runs the export engine as a child process and talks to it over its redirected standard input and
 * output, one request line and one answer line per call. Every public DA/EX method builds its
 * fields and goes through Call, which waits for the answer only as long as OILinkMonitor allows
 * for this link. It throws on a timeout, on the end of the output, or on an ERR answer. A stream
 * given as a source or destination passes through a temporary file kept on the OIHandle, and the
 * close calls remove it. Open calls return a new handle made from the answer's second field.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using OutsideIn;

namespace OILink
{
    /// <summary>
    /// The link to the export engine, a separate process started from the OILink folder. Each
    /// call is one line to its standard input, with tab-separated fields, each escaped as in a
    /// URI; it answers with one line, "OK" and its fields, or "ERR", an error code and a message.
    /// A handle is sent as its number, 0 for none.
    /// </summary>
    public class OILinkProcess
    {
        public const string EngineFileName = "ExportEngine.exe";

        private readonly Process m_process;
        private readonly StreamWriter m_in;

        public OILinkProcess(DirectoryInfo OILinkDir)
        {
            ProcessStartInfo info = new ProcessStartInfo(Path.Combine(OILinkDir.FullName, EngineFileName));
            // Redirecting the standard streams requires UseShellExecute to be false.
            info.UseShellExecute = false;
            info.CreateNoWindow = true;
            info.RedirectStandardInput = true;
            info.RedirectStandardOutput = true;
            // Answers are read as UTF-8, the same encoding the requests are written in.
            info.StandardOutputEncoding = new UTF8Encoding(false);
            try
            {
                m_process = Process.Start(info);
            }
            catch (Exception e)
            {
                throw new OILinkException("Failed to start the OILink process " + info.FileName, e);
            }
            // Writing to the base stream with a UTF-8 encoder that emits no byte order mark keeps
            // stray bytes out of the first request.
            m_in = new StreamWriter(m_process.StandardInput.BaseStream, new UTF8Encoding(false));
            // Each request ends with a single line feed on every platform, which is what the
            // engine's line reader sees as the end of a call.
            m_in.NewLine = "\n";
            // Without AutoFlush, the request could sit in the buffer while the answer is awaited,
            // and the wait would only end at the timeout.
            m_in.AutoFlush = true;
        }

        public bool IsAlive()
        {
            return !m_process.HasExited;
        }

        /// <summary>
        /// Ends the process.
        /// </summary>
        public void Close()
        {
            if (IsAlive())
            {
                // WaitForExit after Kill makes IsAlive false by the time Close returns.
                m_process.Kill();
                m_process.WaitForExit();
            }
        }

        private string[] Call(params object[] args)
        {
            Task<string> answer;
            try
            {
                // Null arguments become empty fields. Escaping each field keeps a tab or a line
                // break inside a value from splitting the fields or ending the line early; for
                // example, "a\tb" is sent as "a%09b". Enum values are sent by name, so
                // SubDocumentIdentifierTypeValue.ById is sent as "ById".
                m_in.WriteLine(string.Join("\t", args.Select(a => Uri.EscapeDataString(Convert.ToString(a ?? "")))));
                // The read is started asynchronously so the wait for the answer can be bounded.
                answer = m_process.StandardOutput.ReadLineAsync();
            }
            catch (IOException e)
            {
                throw new OILinkException("OILink process has stopped running.", e);
            }
            // TimeLeft gives Timeout.Infinite when no deadline is registered, so the wait is
            // unbounded; it gives 0 once the deadline has passed, so the wait fails at once.
            if (!answer.Wait(OILinkMonitor.TimeLeft(this)))
            {
                // Its read stays pending: the process is ended, so the next call starts a new one.
                Close();
                throw new OILinkTimeOutException("OILink call " + args[0] + " timed out.");
            }
            // A null line means the engine's output has ended, which usually means the process has
            // exited.
            if (answer.Result == null)
            {
                throw new OILinkException("OILink process has stopped running.");
            }
            string[] fields = answer.Result.Split('\t').Select(Uri.UnescapeDataString).ToArray();
            // An answer reads "OK" followed by its fields, or "ERR" followed by a numeric code and
            // a message. DocumentImpl.HandleOILinkError inspects the code to decide whether to
            // reset the process.
            if (fields[0] == "ERR")
            {
                throw new OILinkErrorCode(int.Parse(fields[1]), fields[2]);
            }
            return fields;
        }

        private static int Id(OIHandle h)
        {
            // A handle number of 0 tells the engine there is no handle; DASetOption uses this to
            // set an option globally.
            return (h == null) ? 0 : h.m_id;
        }

        private static string ToTempFile(Stream stream)
        {
            // GetTempFileName creates an empty file. The stream is copied into it from the
            // stream's current position to its end.
            string temp = Path.GetTempFileName();
            using (FileStream f = File.Create(temp))
            {
                stream.CopyTo(f);
            }
            return temp;
        }

        private OIHandle OpenHandle(params object[] args)
        {
            // The handle number is the first field after "OK". A missing or non-numeric field
            // throws from int.Parse.
            return new OIHandle(int.Parse(Call(args)[1]));
        }

        public OIHandle DAOpenDocument(string file, int nFileId)
        {
            return OpenHandle("DAOpenDocument", file, nFileId);
        }

        public OIHandle DAOpenDocument(Stream file, int nFileId)
        {
            string temp = ToTempFile(file);
            OIHandle h = DAOpenDocument(temp, nFileId);
            // The temporary file stays while the handle is open and is deleted by DACloseDocument.
            h.m_tempFile = temp;
            return h;
        }

        /// <summary>
        /// Opens the next source into an open export, as its current document.
        /// </summary>
        public void DAOpenNextDocument(OIHandle hExport, string file, int nFileId)
        {
            Call("DAOpenNextDocument", Id(hExport), file, nFileId);
        }

        public void DAOpenNextDocument(OIHandle hExport, Stream file, int nFileId)
        {
            string temp = ToTempFile(file);
            try
            {
                DAOpenNextDocument(hExport, temp, nFileId);
            }
            finally
            {
                // Once the next document is open, no handle keeps this temporary file, so it is
                // deleted straight away.
                File.Delete(temp);
            }
        }

        public OIHandle DAOpenSubDocument(OIHandle hDoc, int nSubId, SubDocumentIdentifierTypeValue idType)
        {
            // Every kind of sub-document open uses the same engine call. The third field names the
            // kind, and the remaining fields depend on that kind.
            return OpenHandle("DAOpenSubDocument", Id(hDoc), "SubDoc", nSubId, idType);
        }

        public OIHandle DAOpenArchiveNode(OIHandle hDoc, int dwRecordNum)
        {
            return OpenHandle("DAOpenSubDocument", Id(hDoc), "ArchiveNode", dwRecordNum);
        }

        public OIHandle DAOpenArchiveNode(OIHandle hDoc, uint flags, uint params1, uint params2)
        {
            return OpenHandle("DAOpenSubDocument", Id(hDoc), "ArchiveSearch", flags, params1, params2);
        }

        public OIHandle DAOpenSubObject(OIHandle hDoc, SubObjectTypeValue objType, uint data1, uint data2, uint data3, uint data4)
        {
            return OpenHandle("DAOpenSubDocument", Id(hDoc), "SubObject", objType, data1, data2, data3, data4);
        }

        public void DACloseDocument(OIHandle hDoc)
        {
            try
            {
                Call("DACloseDocument", Id(hDoc));
            }
            finally
            {
                // The finally block removes the temporary file even when the close call fails or
                // times out.
                if (hDoc.m_tempFile != null)
                {
                    File.Delete(hDoc.m_tempFile);
                }
            }
        }

        /// <summary>
        /// Sets an option on a document or export handle, or globally when the handle is null.
        /// </summary>
        public void DASetOption(OIHandle h, int nOptionId, object value)
        {
            Call("DASetOption", Id(h), nOptionId, value);
        }

        public OIHandle EXOpenExport(OIHandle hDoc, int nFileId, string file, OILinkCallback callback)
        {
            OIHandle h = OpenHandle("EXOpenExport", Id(hDoc), nFileId, file);
            // The callback is kept on the export handle and is invoked by EXRunExport after each
            // run.
            h.m_callback = callback;
            return h;
        }

        /// <summary>
        /// The export is written to a temporary file, copied to the stream when it is closed.
        /// </summary>
        public OIHandle EXOpenExport(OIHandle hDoc, int nFileId, Stream file, OILinkCallback callback)
        {
            string temp = Path.GetTempFileName();
            OIHandle h = EXOpenExport(hDoc, nFileId, temp, callback);
            h.m_tempFile = temp;
            h.m_stream = file;
            return h;
        }

        public void EXAddKeyValuePairs(OIHandle hExport, Dictionary<string, string> kvpairs)
        {
            // Pairs are flattened into alternating key and value fields; for example, {a:1, b:2}
            // on handle 7 is sent as EXAddKeyValuePairs, 7, a, 1, b, 2.
            Call(new object[] { "EXAddKeyValuePairs", Id(hExport) }
                .Concat(kvpairs.SelectMany(kv => new[] { kv.Key, kv.Value })).ToArray());
        }

        /// <summary>
        /// Exports the current document; the answer's fields are "name=value" pairs of the response.
        /// </summary>
        public Oilinkmessages.EXRunExportResponse EXRunExport(OIHandle hExport)
        {
            Oilinkmessages.EXRunExportResponse response = new Oilinkmessages.EXRunExportResponse();
            foreach (string field in Call("EXRunExport", Id(hExport)).Skip(1))
            {
                // Each field names a property of the response. For example, "DwPageCount=12" sets
                // DwPageCount to 12 through Convert.ChangeType, and "BForms=True" sets BForms to
                // true. A name that matches no property makes p null.
                string[] nv = field.Split('=');
                var p = typeof(Oilinkmessages.EXRunExportResponse).GetProperty(nv[0]);
                p.SetValue(response, Convert.ChangeType(nv[1], p.PropertyType));
            }
            if (hExport.m_callback != null)
            {
                // The callback receives only this run's page count, not a running total.
                hExport.m_callback((int)response.DwPageCount);
            }
            return response;
        }

        public void EXCloseExport(OIHandle hExport)
        {
            Call("EXCloseExport", Id(hExport));
            // The temporary file is copied only after the export is closed, so the stream receives
            // the whole output, written from the stream's current position.
            if (hExport.m_stream != null)
            {
                using (FileStream f = File.OpenRead(hExport.m_tempFile))
                {
                    f.CopyTo(hExport.m_stream);
                }
                File.Delete(hExport.m_tempFile);
            }
        }

        public long EXCountPages(OIHandle hDoc, int nFileId)
        {
            return long.Parse(Call("EXCountPages", Id(hDoc), nFileId)[1]);
        }

        /// <summary>
        /// Names the images (name to image file) that stamp highlights may show.
        /// </summary>
        public void SetHiliteStampImages(OIHandle hDoc, Dictionary<string, string> stampimages)
        {
            Call(new object[] { "SetHiliteStampImages", Id(hDoc) }
                .Concat(stampimages.SelectMany(kv => new[] { kv.Key, kv.Value })).ToArray());
        }

        /// <summary>
        /// Sets the texts to highlight in the export; null clears them.
        /// </summary>
        public void SetHilites(OIHandle hExport, List<string> highlights)
        {
            // A null list clears the highlights by sending only the call name and the handle.
            Call(new object[] { "SetHilites", Id(hExport) }.Concat(highlights ?? new List<string>()).ToArray());
        }

        public void EXApplyHilites(OIHandle hExport, string hilitejson)
        {
            Call("EXApplyHilites", Id(hExport), hilitejson);
        }

        public void EXRedactText(OIHandle hExport, uint startCharCount, uint endCharCount, string label)
        {
            Call("EXRedactText", Id(hExport), startCharCount, endCharCount, label);
        }
    }
}
