// Stand-in for the admin database's object layer (Galtarix.AbsDB): the login object.
// It works on the site's database through the IKdoLib stand-in. The plain site has no user
// security, so Login checks only that the database opens; the site's row is read without it.
using System;
using Galtarix.IKdoLib;

namespace Galtarix.AbsDB
{
    public interface CAbsLogin
    {
        void Login(string strUserName, string strPassword);
        AbsSiteInfo SiteInfo { get; }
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
