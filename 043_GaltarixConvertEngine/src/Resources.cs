// The part's strings (Resources.resx).
using System.Resources;

namespace Galtarix.ConvertEngine
{
	internal static class Resources
	{
		/// <summary>
		/// One manager serves every lookup and loads the table from this assembly.
		/// </summary>
		private static readonly ResourceManager s_oResourceManager = new ResourceManager("Galtarix.ConvertEngine.Resources", typeof(Resources).Assembly);

		internal static string strUnsupportedVersion
		{
			// GetString uses the current UI culture and gives null for a missing key.
			get { return s_oResourceManager.GetString("strUnsupportedVersion"); }
		}
	}
}
