/*
 * Writes lines to an optional log file, each prefixed with a local timestamp, and echoes them to
 * the console without a timestamp. EnableLogging sets both targets, and CloseLogging ends both.
 */
using System;
using System.IO;

namespace KCRestartProcessManager
{
    /// <summary>
    /// Writes the work's lines, time-stamped, to a log file and optionally to the console.
    /// </summary>
    public class Logger
    {
        private StreamWriter m_oWriter = null;
        private bool m_bConsole = false;

        /// <summary>
        /// A second call first closes the earlier file. A null or empty path gives console-only
        /// logging, and bAppend chooses between extending and overwriting the file.
        /// </summary>
        public void EnableLogging(string strFilePath, bool bConsole, bool bAppend)
        {
            CloseLogging();
            m_bConsole = bConsole;

            if (!string.IsNullOrEmpty(strFilePath))
            {
                m_oWriter = new StreamWriter(strFilePath, bAppend);
                // Flushing after each line puts the line on disk at once, without waiting for
                // CloseLogging.
                m_oWriter.AutoFlush = true;
            }
        }

        public void WriteLine(string strLine)
        {
            if (m_oWriter != null)
            {
                m_oWriter.WriteLine("{0} {1}", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), strLine);
            }

            if (m_bConsole)
            {
                Console.WriteLine(strLine);
            }
        }

        public void CloseLogging()
        {
            if (m_oWriter != null)
            {
                m_oWriter.Close();
                m_oWriter = null;
            }

            // Closing also turns the console echo off, so WriteLine then writes nothing until
            // logging is enabled again.
            m_bConsole = false;
        }
    }
}
