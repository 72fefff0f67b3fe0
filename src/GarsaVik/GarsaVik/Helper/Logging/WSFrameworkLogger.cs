using System;
using System.IO;

namespace GarsaVik.Helper.Logging
{
    /// <summary>
    /// Appends the operations' log text to the log file the context names; no file, no log.
    /// </summary>
    public sealed class WSFrameworkLogger
    {
        private static readonly object s_lock = new object();

        public static void Write(string logFile, string text)
        {
            if (logFile == null || logFile.Length == 0 || text == null)
                return;
            try
            {
                lock (s_lock)
                {
                    File.AppendAllText(logFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss ") + text + "\r\n");
                }
            }
            catch (Exception)
            {
                // A log that can't be written never stops an operation.
            }
        }
    }
}
