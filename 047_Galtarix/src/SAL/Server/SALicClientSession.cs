using System;

namespace Galtarix.SAL.Server
{
    /// <summary>
    /// A client's licence session, as the server reads it from the host key a client connects with:
    /// "MachineName|SessionID|InstanceID|IsMerge|ClusterID|User". A plain machine name is a new
    /// session of that machine; missing fields keep their defaults.
    /// </summary>
    public class SALicSession
    {
        private const char Separator = '|';

        public SALicSession(string strHostKey)
        {
            HostKey = strHostKey;
            string[] rgstrFields = strHostKey.Split(Separator);
            MachineName = rgstrFields[0];
            long lValue;
            bool bValue;
            if (rgstrFields.Length > 1 && long.TryParse(rgstrFields[1], out lValue))
                SessionID = lValue;
            if (rgstrFields.Length > 2 && long.TryParse(rgstrFields[2], out lValue))
                InstanceID = lValue;
            if (rgstrFields.Length > 3 && bool.TryParse(rgstrFields[3], out bValue))
                IsMerge = bValue;
            if (rgstrFields.Length > 4)
                ClusterID = rgstrFields[4];
            if (rgstrFields.Length > 5)
                User = rgstrFields[5];
        }

        public SALicSession(string strMachineName, long lSessionID, long lInstanceID, bool bIsMerge, string strClusterID, string strUser)
            : this(string.Join(Separator.ToString(), strMachineName, lSessionID, lInstanceID, bIsMerge, strClusterID, strUser))
        {
        }

        public string HostKey { get; private set; }
        public string MachineName { get; private set; }
        public long SessionID { get; private set; }
        public long InstanceID { get; private set; }
        public bool IsMerge { get; private set; }
        public string ClusterID { get; private set; }
        public string User { get; private set; }

        public override string ToString()
        {
            return HostKey;
        }
    }
}
