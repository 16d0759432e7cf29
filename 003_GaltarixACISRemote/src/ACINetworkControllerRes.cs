/*
 * Gives typed access to the controller's message strings. One shared ResourceManager looks each
 * string up by name in the embedded resources for the current UI culture, and returns null when a
 * name is missing.
 */
using System.Resources;

namespace Galtarix.ACIS.Remote
{
	/// <summary>The controller's messages (ACINetworkControllerRes.resx).</summary>
	internal static class ACINetworkControllerRes
	{
		private static readonly ResourceManager sm_oResources =
			new ResourceManager("Galtarix.ACIS.Remote.ACINetworkControllerRes", typeof(ACINetworkControllerRes).Assembly);

		internal static string TimeoutConnection { get { return sm_oResources.GetString("TimeoutConnection"); } }
		internal static string NoCentralSitesFound { get { return sm_oResources.GetString("NoCentralSitesFound"); } }
		internal static string CentralSiteHasBeenRemoved { get { return sm_oResources.GetString("CentralSiteHasBeenRemoved"); } }
		internal static string AllConnectionsFailed { get { return sm_oResources.GetString("AllConnectionsFailed"); } }
	}
}
