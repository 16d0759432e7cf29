// The product's database versions: the schema version a database records (table DatabaseVars)
// and the product version whose database it is.
namespace Galtarix.ObroVia
{
	public class DorvolinDatabaseVersion
	{
		public DorvolinDatabaseVersion(int nMajor, int nMinor)
		{
			Major = nMajor;
			Minor = nMinor;
		}

		public int Major { get; private set; }
		public int Minor { get; private set; }

		public override string ToString()
		{
			return Major + "." + Minor;
		}
	}

	public class DorvolinSchemaVersion
	{
		public DorvolinSchemaVersion(int nSchemaVersion, DorvolinDatabaseVersion oDatabaseVersion)
		{
			SchemaVersion = nSchemaVersion;
			DatabaseVersion = oDatabaseVersion;
		}

		public int SchemaVersion { get; private set; }
		public DorvolinDatabaseVersion DatabaseVersion { get; private set; }
	}
}
