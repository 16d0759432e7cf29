// Stand-in for the licence definitions library ACLicDefsLib: the period of a periodic volume licence.
namespace Galtarix.ACLicDefsLib
{
	public enum ACLicPeriodEnumTag
	{
		ACLicPeriodDay = 0,
		ACLicPeriodWeek = 1,
		ACLicPeriodMonth = 2,
		ACLicPeriodYear = 3
	}
}
