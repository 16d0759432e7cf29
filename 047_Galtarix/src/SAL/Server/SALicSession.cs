using System;
using Galtarix.SAL.Server;

namespace Galtarix.SAL.Server
{
    /// <summary>
    /// Connection details of a license server
    /// </summary>
    public class SALicSession
    {
        private string HostKey;
        private string HostName;
        private int HostAdminPort;
        private int HostHsmPort;
        private bool UseTLS;
        private string ServerConfig;
        private string ServerPublicKey;

        /// <summary>
        /// Parses a colon-separated descriptor positionally: host, admin port, HSM port, TLS flag,
        /// config, public key. Missing trailing fields keep their defaults (0, false, null).
        /// </summary>
        internal SALicSession(string strHostKey)
        {
            this.HostKey = strHostKey;
            // A host or value containing ':' shifts every later field, since splitting is on every
            // colon.
            string[] licServer = strHostKey.Split(new char[] {':'});
            this.HostName = licServer[0];
            if (licServer.Length > 1)
            {
                // An unparsable port is not rejected; TryParse leaves 0, so "host:abc" gives admin
                // port 0.
                Int32.TryParse(licServer[1], out this.HostAdminPort);
            }
            if (licServer.Length > 2)
            {
                Int32.TryParse(licServer[2], out this.HostHsmPort);
            }
            if (licServer.Length > 3)
            {
                // Only the exact, case-sensitive text "TLS" enables TLS; "tls" or "true" leave it
                // off.
                this.UseTLS = licServer[3].Equals("TLS");
            }
            if (licServer.Length > 4)
            {
                 this.ServerConfig = licServer[4];
            }
            if (licServer.Length > 5)
            {
                 this.ServerPublicKey = licServer[5];
            }
        }

        // Gets the host name to connect to
        internal string getHostName()
        {
            return this.HostName;
        }

        // Gets port to be used for connection to License server
        internal int getHostAdminPort()
        {
            return this.HostAdminPort;
        }

        // Gets port to be used for connection to License server
        internal int getHostHsmPort()
        {
            return this.HostHsmPort;
        }

        // Gets the setting wether TLS should be used for the connection
        internal bool getUseTLS()
        {
            return this.UseTLS;
        }

        // Gets the configuration of the license server.
        internal string getServerConfig()
        {
            return this.ServerConfig;
        }

        // Gets the public key to be used to communicate to the License server.
        internal string getServerPublicKey()
        {
            return this.ServerPublicKey;
        }

        public override string ToString()
        {
            // An empty config counts as absent, so the full descriptor is returned, e.g.
            // "host:1:2:TLS:" prints as given.
            string value = (string.IsNullOrEmpty(this.getServerConfig()) ? this.HostKey : this.getServerConfig());
            return value;
        }
    }
}
