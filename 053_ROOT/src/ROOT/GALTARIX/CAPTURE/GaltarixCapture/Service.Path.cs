namespace ROOT.GALTARIX.CAPTURE.GaltarixCapture
{
	public partial class Service
	{
		// The object path of the instance with the key id.
		private static string ConstructPath(uint keyId)
		{
			string strPath = "root\\galtarix\\capture:GaltarixCapture_Service";
			strPath = string.Concat(strPath, string.Concat(".id=", ((System.UInt32)(keyId)).ToString()));
			return strPath;
		}
	}
}
