// Stand-in for the capture engine's batch-catalog client (BCDBCom): its row of a network domain
// known to the catalog, as the user-profile data layer (051 DomainInfoColl.AddDomainRow) takes it.
namespace BCDBCom
{
	/// <summary>A domain of the batch catalog.</summary>
	public class DomainRow
	{
		public int DomainID;
		public string Name;
		public string SID;
		public bool IsLocal;
	}
}
