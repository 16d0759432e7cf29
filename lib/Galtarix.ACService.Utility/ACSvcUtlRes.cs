using System.Resources;

namespace Galtarix.ACService.Utility
{
	/// <summary>
	/// The capture service utility's strings (ACSvcUtlRes.resx).
	/// </summary>
	public class ACSvcUtlRes : ResourceManager
	{
		public ACSvcUtlRes()
			: base(typeof(ACSvcUtlRes).FullName, typeof(ACSvcUtlRes).Assembly)
		{
		}
	}
}
