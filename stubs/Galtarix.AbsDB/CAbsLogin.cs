// Stand-in for the admin database's object layer (Galtarix.AbsDB): the login object.
// It works on the site's database through the IKdoLib stand-in. The plain site has no user
// security, so Login checks only that the database opens; the site's row is read without it.
using System;
using Galtarix.IKdoLib;

namespace Galtarix.AbsDB
{
    [System.Runtime.InteropServices.CoClass(typeof(CAbsLoginClass))]
    public interface CAbsLogin : AbsLogin
    {
        void Login(string strUserName, string strPassword);
        AbsSiteInfo SiteInfo { get; }
    }

    public interface AbsLogin
    {
        void LogError(int nSource, string strModule, int nLine, int nErrorType, int nErr1, int nErr2, int nErr3, string strMessage, string strExtra1, string strExtra2);
    }

    public class CAbsLoginClass : CAbsLogin
    {
        private bool m_bLoggedIn;

        public void Login(string strUserName, string strPassword)
        {
            IKdoDatabase oDatabase = new KdoDatabaseClass();
            oDatabase.Open();
            oDatabase.Close();
            m_bLoggedIn = true;
        }

        /// <summary>The site's row, read by procedure procGetSiteInfo.</summary>
        public AbsSiteInfo SiteInfo
        {
            get
            {
                IKdoDatabase oDatabase = new KdoDatabaseClass();
                oDatabase.Open();
                try
                {
                    IKdoRecordset oRecordset = oDatabase.GetNewCommand("procGetSiteInfo", CommandType.kdoCmdStoredProcedure).OpenRecordset();
                    return new AbsSiteInfoClass(oRecordset.get_FieldValueLong("SiteID"), oRecordset.get_FieldValueString("SiteName")) { SiteGUID = oRecordset.get_FieldValueString("SiteGuid") };
                }
                finally
                {
                    oDatabase.Close();
                }
            }
        }

        /// <summary>Appends the error to the site's log (ServerPath\Logs\ERR_yyMM.txt).</summary>
        public void LogError(int nSource, string strModule, int nLine, int nErrorType, int nErr1, int nErr2, int nErr3, string strMessage, string strExtra1, string strExtra2)
        {
            string strLogs = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(KdoDatabaseClass.DatabaseFile())), "Logs");
            System.IO.Directory.CreateDirectory(strLogs);
            System.IO.File.AppendAllText(System.IO.Path.Combine(strLogs, "ERR_" + DateTime.Now.ToString("yyMM") + ".txt"),
                string.Join("\t", DateTime.Now.ToString("s"), nSource, strModule, nLine, nErr1, nErr2, nErr3, strMessage) + Environment.NewLine);
        }
    }

    public interface AbsSiteInfo
    {
        int SiteID { get; }
        string SiteName { get; }
        string SiteGUID { get; }
    }

    public class AbsSiteInfoClass : AbsSiteInfo
    {
        internal AbsSiteInfoClass(int nSiteID, string strSiteName)
        {
            SiteID = nSiteID;
            SiteName = strSiteName;
        }

        public int SiteID { get; }
        public string SiteName { get; }
        public string SiteGUID { get; internal set; }
    }
}
