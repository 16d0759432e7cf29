// Stand-in for the network directory client (Galtarix.PlatSDK) that the user-profile data layer
// asks about domains, users and groups. The network is an XML file: the one named by the
// environment variable GALTARIX_NETDIRECTORY, else NetDirectory.xml beside this assembly.
// ADsPaths take the form WinNT://DOMAIN/Name.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Galtarix.PlatSDK
{
    public interface INetDomain
    {
        string Name { get; }
        string SID { get; }
        INetAccount[] Users { get; }
        INetAccount[] Groups { get; }
    }

    public interface INetAccount
    {
        string Name { get; }
        string SID { get; }
        string Description { get; }
        bool IsGroup { get; }
        string ADsPath { get; }
        INetDomain Domain { get; }
        bool CheckPassword(string strPassword);
    }

    public static class NetDirectory
    {
        public const string FileVariable = "GALTARIX_NETDIRECTORY";

        /// <summary>The domains of the network, read afresh from the directory file.</summary>
        public static INetDomain[] Domains
        {
            get
            {
                var strFile = Environment.GetEnvironmentVariable(FileVariable);
                if (string.IsNullOrEmpty(strFile))
                    strFile = Path.Combine(Path.GetDirectoryName(typeof(NetDirectory).Assembly.Location), "NetDirectory.xml");
                if (!File.Exists(strFile)) return new INetDomain[0];
                return XDocument.Load(strFile).Root.Elements("Domain").Select(e => (INetDomain)new NetDomain(e)).ToArray();
            }
        }

        public static INetDomain GetDomain(string strName)
        {
            return Domains.FirstOrDefault(d => string.Equals(d.Name, strName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The user or group at WinNT://DOMAIN/Name, else null.</summary>
        public static INetAccount GetAccount(string strADsPath)
        {
            string strDomain, strName;
            if (!SplitADsPath(strADsPath, out strDomain, out strName) || strName == null) return null;
            var oDomain = GetDomain(strDomain);
            if (oDomain == null) return null;
            return oDomain.Users.Concat(oDomain.Groups).FirstOrDefault(a => string.Equals(a.Name, strName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The user or group with this SID in any domain, else null.</summary>
        public static INetAccount FindBySID(string strSID)
        {
            return Domains.SelectMany(d => d.Users.Concat(d.Groups)).FirstOrDefault(a => a.SID == strSID);
        }

        /// <summary>Splits WinNT://DOMAIN[/Name]; the name is null when the path names a domain.</summary>
        public static bool SplitADsPath(string strADsPath, out string strDomain, out string strName)
        {
            strDomain = strName = null;
            const string cPrefix = "WinNT://";
            if (strADsPath == null || !strADsPath.StartsWith(cPrefix, StringComparison.OrdinalIgnoreCase)) return false;
            var astrParts = strADsPath.Substring(cPrefix.Length).Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            if (astrParts.Length == 0) return false;
            strDomain = astrParts[0];
            if (astrParts.Length > 1) strName = astrParts[1];
            return true;
        }

        class NetDomain : INetDomain
        {
            public NetDomain(XElement e)
            {
                Name = (string)e.Attribute("Name");
                SID = (string)e.Attribute("SID");
                Users = e.Elements("User").Select(u => (INetAccount)new NetAccount(this, u, false)).ToArray();
                Groups = e.Elements("Group").Select(g => (INetAccount)new NetAccount(this, g, true)).ToArray();
            }
            public string Name { get; }
            public string SID { get; }
            public INetAccount[] Users { get; }
            public INetAccount[] Groups { get; }
        }

        class NetAccount : INetAccount
        {
            readonly string m_strPassword;
            public NetAccount(INetDomain oDomain, XElement e, bool bIsGroup)
            {
                Domain = oDomain;
                IsGroup = bIsGroup;
                Name = (string)e.Attribute("Name");
                SID = (string)e.Attribute("SID");
                Description = (string)e.Attribute("Description") ?? "";
                m_strPassword = (string)e.Attribute("Password");
            }
            public string Name { get; }
            public string SID { get; }
            public string Description { get; }
            public bool IsGroup { get; }
            public INetDomain Domain { get; }
            public string ADsPath => "WinNT://" + Domain.Name + "/" + Name;
            public bool CheckPassword(string strPassword) => !IsGroup && m_strPassword != null && m_strPassword == strPassword;
        }
    }
}
