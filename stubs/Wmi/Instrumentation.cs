// Stand-in for System.Management.Instrumentation: the attribute that marks a class as a WMI
// instrumentation class and the installer base that registers an assembly's instrumentation
// (its schema is compiled by the part's own installer here, so the base registers nothing more).
using System.Configuration.Install;

namespace System.Management.Instrumentation
{
	public enum InstrumentationType
	{
		Instance,
		Event,
		Abstract,
	}

	[AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct)]
	public class InstrumentationClassAttribute : Attribute
	{
		public InstrumentationClassAttribute(InstrumentationType eType)
		{
			InstrumentationType = eType;
		}

		public InstrumentationType InstrumentationType { get; }
	}

	public class DefaultManagementProjectInstaller : Installer
	{
	}
}
