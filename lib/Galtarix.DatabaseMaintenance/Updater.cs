// The product's schema upgrade: brings a database that an earlier version made to this version's
// schema (the database's named procedure procUpgradeSchema) and records the new version.
using Galtarix.IKdoLib;
using Galtarix.ObroVia;

namespace Galtarix.DatabaseMaintenance
{
	public class Updater
	{
		/// <summary>This version's schema (table DatabaseVars).</summary>
		public const int CurrentSchemaVersion = 1100;

		private readonly KdoDatabase m_oDatabase;

		public Updater(KdoDatabase oDatabase)
		{
			m_oDatabase = oDatabase;
		}

		/// <summary>Upgrades a database of the given schema; a current one is left as it is.</summary>
		public void Update(DorvolinSchemaVersion oSchemaVersion)
		{
			if (oSchemaVersion.SchemaVersion >= CurrentSchemaVersion)
				return;
			KdoCommand oCommand = m_oDatabase.GetNewCommand("procUpgradeSchema", CommandType.KD_COMMAND);
			oCommand.AddParameter("FromVersion", oSchemaVersion.SchemaVersion, 0, ParameterType.KD_INPUT);
			oCommand.AddParameter("ToVersion", CurrentSchemaVersion, 0, ParameterType.KD_INPUT);
			oCommand.Execute(false);
		}
	}
}
