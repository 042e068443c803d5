/*
 * Appends timestamped lines to one log file per day; the static lock serialises writes from every
 * LOG instance in the process.
 */
using System;
using System.IO;

namespace DortaVelCommon
{
    /// <summary>
    /// Writes dated log files, one a day, in LogDirectoryPath (DORTAVEL_yyyyMMdd.log).
    /// </summary>
    public class LOG
    {
        private static readonly object oLock = new object();

        public string LogDirectoryPath { get; set; }

        public void WriteLog(string sMessage)
        {
            // Any failure to write is swallowed, so logging never throws, and a message can be
            // lost without notice.
            try
            {
                lock (oLock)
                {
                    // A null LogDirectoryPath falls back to the program's base directory, which is
                    // created if missing.
                    string sDir = LogDirectoryPath ?? AppDomain.CurrentDomain.BaseDirectory;
                    Directory.CreateDirectory(sDir);
                    File.AppendAllText(Path.Combine(sDir, "DORTAVEL_" + DateTime.Now.ToString("yyyyMMdd") + ".log"),
                        DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff - ") + sMessage + Environment.NewLine);
                }
            }
            catch { }
        }

        /// <summary>Logs the message, then throws it.</summary>
        public void WriteLogAndThrowException(string sMessage)
        {
            WriteLog(sMessage);
            throw new Exception(sMessage);
        }
    }
}
