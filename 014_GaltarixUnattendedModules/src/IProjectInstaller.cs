using System.ServiceProcess;

namespace Galtarix.UnattendedModules
{
    /// <summary>
    /// The interface for service installers.
    /// </summary>
    public interface IProjectInstaller
    {
        /// <summary>
        /// Gets the ServiceInstaller component of the project installer.
        /// </summary>

        ServiceInstaller ServiceInstaller { get; }
    }
}
