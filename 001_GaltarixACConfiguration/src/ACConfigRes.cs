/*
 * Supplies this module's error message resources and the module ID its DorvolinExceptions carry.
 */
using System.Resources;

using Galtarix.RENLETEC.Error;

namespace Galtarix.ACConfiguration {
	class ACConfigRes : DorvolinResourceManager {
		public ACConfigRes() :base("Galtarix.ACConfiguration.ACConfigRes") {}
		internal static string cm_strModuleID = "Galtarix.ACConfiguration"; 
	}
}
