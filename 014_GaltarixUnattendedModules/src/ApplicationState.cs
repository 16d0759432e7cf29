/*
 * One process-wide instance is created on first use and reads the command line once, so Service
 * and Silent never change after that. Every other property writes through Set, which does nothing
 * when the new value equals the old one. Otherwise it raises PropertyChanged with the calling
 * property's name, supplied by the compiler, so watchers get one notification per real change. No
 * relation between a count or confidence and its total or maximum is enforced here.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;

namespace Galtarix.UnattendedModules
{
    /// <summary>
    /// The state an unattended module shows and shares: how it runs, what it is working on and
    /// its progress. Each change raises PropertyChanged with the property's name.
    /// </summary>
    public sealed class ApplicationState : INotifyPropertyChanged
    {
        /// <summary>
        /// Static readonly initialization runs once per process under the runtime's
        /// type-initialization lock.
        /// </summary>
        private static readonly ApplicationState sm_oInstance = new ApplicationState();

        private string m_strApplicationName = string.Empty;
        private bool m_bAutoScrollLog;
        private IProjectInstaller m_oProjectInstaller;
        private string m_strStatus = string.Empty;
        private string m_strBatchClass = string.Empty;
        private string m_strBatchName = string.Empty;
        private string m_strDocumentClass = string.Empty;
        private string m_strFormType = string.Empty;
        private int m_nPageCount;
        private int m_nPageTotal;
        private int m_nDocumentCount;
        private int m_nDocumentTotal;
        private int m_nBatchConfidence;
        private int m_nBatchConfidenceMax;
        private int m_nDocumentConfidence;
        private int m_nDocumentConfidenceMax;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The constructor is private, so Instance is the only way to get the state.
        /// </summary>
        private ApplicationState()
        {
            // A module runs as a service when its service's image path started it (/service);
            // /s or /silent asks for no messages.
            Service = Regex.IsMatch(Environment.CommandLine, @"[/-]service\b", RegexOptions.IgnoreCase);
            // Both patterns match anywhere in the full command line. "/s" and "-SILENT" set
            // Silent, but "/service" does not, because \b needs the word to end after "s" or
            // "silent".
            Silent = Regex.IsMatch(Environment.CommandLine, @"[/-](s|silent)\b", RegexOptions.IgnoreCase);
        }

        public static ApplicationState Instance
        {
            get { return sm_oInstance; }
        }

        /// <summary>
        /// These are get-only and set only in the constructor, so nothing can change them
        /// afterwards.
        /// </summary>
        public bool Service { get; }

        public bool Silent { get; }

        public string ApplicationName
        {
            get { return m_strApplicationName; }
            // Set receives "ApplicationName" through CallerMemberName, so the property name is
            // never written by hand.
            set { Set(ref m_strApplicationName, value); }
        }

        public bool AutoScrollLog
        {
            get { return m_bAutoScrollLog; }
            set { Set(ref m_bAutoScrollLog, value); }
        }

        public IProjectInstaller ProjectInstaller
        {
            get { return m_oProjectInstaller; }
            // This is compared with object.Equals, which is reference equality unless the
            // installer's type overrides Equals.
            set { Set(ref m_oProjectInstaller, value); }
        }

        public string Status
        {
            get { return m_strStatus; }
            set { Set(ref m_strStatus, value); }
        }

        public string BatchClass
        {
            get { return m_strBatchClass; }
            set { Set(ref m_strBatchClass, value); }
        }

        public string BatchName
        {
            get { return m_strBatchName; }
            set { Set(ref m_strBatchName, value); }
        }

        public string DocumentClass
        {
            get { return m_strDocumentClass; }
            set { Set(ref m_strDocumentClass, value); }
        }

        public string FormType
        {
            get { return m_strFormType; }
            set { Set(ref m_strFormType, value); }
        }

        public int PageCount
        {
            get { return m_nPageCount; }
            // Integers are compared by value after boxing, so setting the same count again raises
            // no event.
            set { Set(ref m_nPageCount, value); }
        }

        public int PageTotal
        {
            get { return m_nPageTotal; }
            set { Set(ref m_nPageTotal, value); }
        }

        public int DocumentCount
        {
            get { return m_nDocumentCount; }
            set { Set(ref m_nDocumentCount, value); }
        }

        public int DocumentTotal
        {
            get { return m_nDocumentTotal; }
            set { Set(ref m_nDocumentTotal, value); }
        }

        public int BatchConfidence
        {
            get { return m_nBatchConfidence; }
            set { Set(ref m_nBatchConfidence, value); }
        }

        public int BatchConfidenceMax
        {
            get { return m_nBatchConfidenceMax; }
            set { Set(ref m_nBatchConfidenceMax, value); }
        }

        public int DocumentConfidence
        {
            get { return m_nDocumentConfidence; }
            set { Set(ref m_nDocumentConfidence, value); }
        }

        public int DocumentConfidenceMax
        {
            get { return m_nDocumentConfidenceMax; }
            set { Set(ref m_nDocumentConfidenceMax, value); }
        }

        private void Set<T>(ref T oField, T oValue, [CallerMemberName] string strProperty = null)
        {
            // The static Equals handles null on either side: two nulls are equal, and a single
            // null is not. Strings are compared by content.
            if (Equals(oField, oValue))
            {
                return;
            }
            oField = oValue;
            // The event is raised on whichever thread called the setter, and only when someone
            // subscribes.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(strProperty));
        }
    }
}
