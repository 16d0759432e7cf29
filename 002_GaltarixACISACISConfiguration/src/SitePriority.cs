/*
 * Internal ISitePriority implementation that AcisSiteProfile creates and updates. The site and
 * profile GUIDs are fixed at construction. Priority has a setter that the interface lacks, which
 * AddSitePriority uses to change an existing entry in place.
 */
using System;

namespace Galtarix.ACIS.ACISConfiguration
{
    class SitePriority : ISitePriority
    {
        
        public SitePriority(int nPriority, System.Guid oSiteGuid, System.Guid oProfileID)
        {
            m_nPriority = nPriority;
            m_oSiteGuid = oSiteGuid;
            m_oProfileID = oProfileID;
        }
        
        private int m_nPriority;

        public int Priority
        {
            get{return m_nPriority ;}
            set{m_nPriority = value;}
        }

        private System.Guid m_oSiteGuid;

        public Guid SiteGuid
        {
            get{return m_oSiteGuid ;}
        }

        private System.Guid m_oProfileID;

        public Guid ProfileID
        {
            get{return m_oProfileID ;}
        }
    }
}
