/*
 * Builds SQL Server connection strings from a DorvolinConfig. The server is chosen from the
 * config's architecture and instance flags, and authentication is either integrated or a SQL
 * login. An optional database is appended. ConnectionString targets the configured SqlDatabase and
 * MasterConnectionString targets master; both go through GetConnectionString with the configured
 * SqlPassword.
 */
using Galtarix.RENLETEC.Log;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia.Dbms.MsSql
{
    public class ConnectionStringGenerator
    {
        private const string cm_strMSDEUserID = "sa";

        private DorvolinConfig m_oConfig = null;

        internal ConnectionStringGenerator()
        {
            m_oConfig = new DorvolinConfig("ACTIVATION_PASSWORD_PLACEHOLDER");
        }

        /// <summary>
        /// The configuration must be a DorvolinConfig; any other IDorvolinConfig implementation
        /// fails the cast here.
        /// </summary>
        internal ConnectionStringGenerator(IDorvolinConfig oConfig)
        {
            m_oConfig = (DorvolinConfig)oConfig;
        }

        internal string ConnectionString
        {
            get
            {
                return this.GetConnectionString(m_oConfig.SqlDatabase, m_oConfig.SqlPassword);
            }
        }

        internal string MasterConnectionString
        {
            get
            {
                return GetAlternateDbSqlConnectionString("master");
            }
        }

        internal string GetAlternateDbSqlConnectionString(string strDatabase)
        {
            return this.GetConnectionString(strDatabase, m_oConfig.SqlPassword);
        }

        protected string GetConnectionString(string strDatabase, string strPassword)
        {
            // Standard architecture picks SqlStandardInstance when IsAscentCaptureInstance is set
            // and SqlServerInstance otherwise; any other architecture uses SqlEnterpriseInstance.
            string strServer = m_oConfig.IsStandardArchitecture ? m_oConfig.IsAscentCaptureInstance ? m_oConfig.SqlStandardInstance : m_oConfig.SqlServerInstance : m_oConfig.SqlEnterpriseInstance;
            string strAuthentication = "";
            if (!m_oConfig.SqlAuthentication)
                strAuthentication = "Integrated Security=SSPI";
            else
            {
                // With IsAscentCaptureInstance set, the fixed user and DorvolinConfig.MsdePassword
                // are used and strPassword is ignored; otherwise the password keyword is added
                // only for a non-empty strPassword.
                strAuthentication = m_oConfig.IsAscentCaptureInstance ? ";User ID=sa;password=" + DorvolinConfig.MsdePassword : ";User ID=" + m_oConfig.SqlUserID +
                    ((strPassword != null) && (strPassword.Length > 0) ? ";password=" + strPassword : "");
            }

            // A null or empty name emits no Database keyword, so the connection uses the login's
            // default database.
            strDatabase = (strDatabase != null) && (strDatabase.Length > 0) ? ";Database=" + strDatabase + ";" : "";

            Application app = new Application();
            // Pooling=false makes each open create its own physical connection. Example with
            // integrated security, server S and database Main: "Application Name=A;Pooling=false;
            // server=S;Integrated Security=SSPI;Database=Main;".
            string strConnectionString = "Application Name=" + app.Name + ";Pooling=false; server=" + strServer + ";" + strAuthentication + strDatabase;

            return (strConnectionString);
        }
    }
}
