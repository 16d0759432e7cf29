// The product's robust file system: file and folder operations of the admin and conversion
// tools, and a bounded retry for an operation the caller runs itself (OperationStart, then
// OperationNeedsRetry after each try).
using System;
using System.IO;
using System.Threading;

namespace Galtarix.DorvolinFileSys
{
    public interface DorvolinRobustFilesystem
    {
        void OperationStart(string strPath, string strOperation);
        bool OperationNeedsRetry(bool bFailed);
        bool DirectoryExists(string strPath, bool bRetry = false);
        bool FileExists(string strPath);
        void CreateDirectory(string strPath);
        void RemoveDirectory(string strPath, bool bRecursive);
        void DeleteFile(string strPath);
        void MoveFile(string strSource, string strDest);
        void CopyFile(string strSource, string strDest);
    }

    public class DorvolinRobustFilesystemClass : DorvolinRobustFilesystem
    {
        /// <summary>A failed operation is tried again this many times, this many ms apart.</summary>
        private const int cm_nMaxRetries = 10;
        private const int cm_nRetryDelay = 100;

        private string m_strPath;
        private int m_nRetries;

        public void OperationStart(string strPath, string strOperation)
        {
            m_strPath = strPath;
            m_nRetries = 0;
        }

        /// <summary>
        /// True while the last try failed and the retries are not used up; waits before a retry.
        /// </summary>
        public bool OperationNeedsRetry(bool bFailed)
        {
            if (!bFailed || m_nRetries >= cm_nMaxRetries)
                return false;
            m_nRetries++;
            Thread.Sleep(cm_nRetryDelay);
            return true;
        }

        public bool DirectoryExists(string strPath, bool bRetry = false)
        {
            return Directory.Exists(strPath);
        }

        public bool FileExists(string strPath)
        {
            return File.Exists(strPath);
        }

        public void CreateDirectory(string strPath)
        {
            Directory.CreateDirectory(strPath);
        }

        /// <summary>Read-only files inside are made writable first.</summary>
        public void RemoveDirectory(string strPath, bool bRecursive)
        {
            if (bRecursive)
                foreach (string strFile in Directory.GetFiles(strPath, "*", SearchOption.AllDirectories))
                    File.SetAttributes(strFile, FileAttributes.Normal);
            Directory.Delete(strPath, bRecursive);
        }

        public void DeleteFile(string strPath)
        {
            File.SetAttributes(strPath, FileAttributes.Normal);
            File.Delete(strPath);
        }

        public void MoveFile(string strSource, string strDest)
        {
            File.Move(strSource, strDest);
        }

        public void CopyFile(string strSource, string strDest)
        {
            File.Copy(strSource, strDest, true);
        }
    }
}
