/*
 * Carries one user record: a primary key, user ID, name, description and linked flag. The
 * five-argument constructor sets all of them, and they are read back through getters only.
 */
namespace Galtarix.ACIS.ACISConfiguration
{
    public class AcisUser
    {
        private string m_strUserID;
        private string m_strUserName;
        private string m_strDescription;
        private bool m_bLinked;

        /*
         * the primary key field of acuser table
         */
        private int m_nPrimaryKey = -1;

        /// <summary>
        /// Leaves every field at its default, so PrimaryKey stays -1, the strings stay null and
        /// Linked is false.
        /// </summary>
        public AcisUser()
        { 
        }

        public AcisUser(int nPrimaryKey, string strUserID, string strUserName, string strDes, bool bLinked)
        {
            m_nPrimaryKey = nPrimaryKey;
            m_strUserID = strUserID;
            m_strUserName = strUserName;
            m_strDescription = strDes;
            m_bLinked = bLinked;
        }

        public int PrimaryKey
        {
            get
            {
                return m_nPrimaryKey;
            }
        }

        public string UserID
        {
            get
            {
                return m_strUserID;
            }
        }

        public string UserName
        {
            get
            {
                return m_strUserName;
            }
        }

        public string Description
        {
            get
            {
                return m_strDescription;
            }
        }

        public bool Linked
        {
            get
            {
                return m_bLinked;
            }
        }




    }
}
