// Stand-in for the outside cabinet library CabLib (Extract, Compress): packs and unpacks .cab
// files by handing on to Debian's gcab, and to cabextract where gcab cannot read a cabinet.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;

namespace CabLib
{
    public class Extract
    {
        /// <summary>Unpacks every file of the cabinet into the folder (made if missing), keeping the stored paths.</summary>
        public void ExtractFile(string strCabFile, string strFolder)
        {
            Directory.CreateDirectory(strFolder);
            if (Tool.Run("gcab", strFolder, "-x", "-C", strFolder, Path.GetFullPath(strCabFile)) != 0
                && Tool.Run("cabextract", strFolder, "-q", "-d", strFolder, Path.GetFullPath(strCabFile)) != 0)
                throw new IOException("Cannot extract " + strCabFile + ": " + Tool.LastError);
        }
    }

    public class Compress
    {
        public enum eCompress
        {
            None,
            MsCompress
        }

        private eCompress m_eCompress = eCompress.MsCompress;

        public void SwitchCompression(eCompress eType)
        {
            m_eCompress = eType;
        }

        /// <summary>
        /// Packs the files of the folder that match the filter ("*.*" is every file) into the
        /// cabinet, with paths relative to the folder; with bRecursive the subfolders too.
        /// </summary>
        public void CompressFolder(string strFolder, string strCabFile, string strFilter, bool bRecursive, bool bStorePaths, int nSplitSize)
        {
            string strRoot = Path.GetFullPath(strFolder).TrimEnd('/', '\\');
            string strPattern = strFilter == "*.*" ? "*" : strFilter;
            var oArgs = new List<string> { "-c" };
            if (m_eCompress == eCompress.MsCompress) oArgs.Add("-z");
            oArgs.Add(Path.GetFullPath(strCabFile));
            foreach (string strFile in Directory.GetFiles(strRoot, strPattern, bRecursive ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly))
                oArgs.Add(bStorePaths ? strFile.Substring(strRoot.Length + 1) : Path.GetFileName(strFile));
            if (Tool.Run("gcab", strRoot, oArgs.ToArray()) != 0)
                throw new IOException("Cannot compress " + strFolder + ": " + Tool.LastError);
        }
    }

    internal static class Tool
    {
        [ThreadStatic] internal static string LastError;

        /// <summary>
        /// Runs the program in the folder and returns its exit code (-1 when it cannot start).
        /// The callers' backslash paths are handed on with slashes.
        /// </summary>
        internal static int Run(string strProgram, string strWorkDir, params string[] astrArgs)
        {
            var oInfo = new ProcessStartInfo(strProgram, string.Join(" ", astrArgs.Select(Quote)))
            {
                WorkingDirectory = strWorkDir.Replace('\\', '/'),
                UseShellExecute = false,
                RedirectStandardError = true,
                RedirectStandardOutput = true
            };
            try
            {
                using (Process oProcess = Process.Start(oInfo))
                {
                    oProcess.StandardOutput.ReadToEnd();
                    LastError = oProcess.StandardError.ReadToEnd();
                    oProcess.WaitForExit();
                    return oProcess.ExitCode;
                }
            }
            catch (Exception ex)
            {
                LastError = ex.Message;
                return -1;
            }
        }

        private static string Quote(string strArg)
        {
            return "\"" + strArg.Replace('\\', '/').Replace("\"", "\\\"") + "\"";
        }
    }
}
