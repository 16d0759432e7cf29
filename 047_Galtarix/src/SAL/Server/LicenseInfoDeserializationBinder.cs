using System;
using System.Runtime.Serialization;
using System.Security.Permissions;
using Galtarix.SAL.Inf;

namespace Galtarix.SAL.Server
{
	/// <summary>
	/// Deserializes the old ACLicSrv.LicenseInfo and ACLog.DorvolinException objects.
	/// Needed so the license server can attempt to allow clients connected to
	/// the old license server to still get licenses.
	/// </summary>
	internal sealed class LicenseInfoDeserializationBinder : SerializationBinder 
	{
		public override Type BindToType(string assemblyName, string typeName) 
		{
            if( 
                ( assemblyName == "ACLicSrv, Version=6.0.0.0, Culture=neutral, PublicKeyToken=2a06c44ecf114f0f" ) ||
			    ( assemblyName == "ACLog, Version=6.0.0.0, Culture=neutral, PublicKeyToken=2a06c44ecf114f0f" ) )
			{
                if ( typeName == "Galtarix.RENLETEC.ACLicSrv.LicenseInfo" )
                {
                    // If it's a LicenseInfo, return the SALicenseInfo type instead
                    return typeof(SALicenseInfo);
                }
                else if ( typeName == "Galtarix.RENLETEC.Error.DorvolinException" || typeName == "Galtarix.RENLETEC.ACLicSrv.DorvolinException")
                {
                    // If it's a DorvolinException, return the SAException type instead
                    return typeof(SAException);
			    }
                else if( typeName == "Galtarix.RENLETEC.ACLicSrv.LicSrvException" )
                {
                    return typeof(SALicSrvException);
                }
			}
            return System.Type.GetType(string.Format("{0}, {1}", typeName, assemblyName));
		}
	}
}
