using Galtarix.ACIS.ACISInterface;

namespace Galtarix.ACIS.ACISServer
{
	/// <summary>Defaults of a site profile.</summary>
	public class ProfileProperties
	{
		/// <summary>Rescanning happens at the remote site unless the profile says otherwise.</summary>
		public const ACIProcessLocationEnum RescanLocationDefault = ACIProcessLocationEnum.ACI_PROC_LOCATION_ON;
	}

	/// <summary>Defaults of a process (module) in a profile.</summary>
	public class ProcessProperties
	{
		public const ACIProcessLocationEnum LocationDefault = ACIProcessLocationEnum.ACI_PROC_LOCATION_ON;
	}

	/// <summary>Defaults of a batch class in a profile.</summary>
	public class BatchClassProperties
	{
		public const ACIProcessLocationEnum RescanLocationDefault = ACIProcessLocationEnum.ACI_PROC_LOCATION_ON;
	}
}
