using System;

namespace Galtarix.UnattendedModules
{
    /// <summary>
    /// The module could not connect or is not allowed to run; it has told why and shuts down.
    /// </summary>
    public class CouldNotStartException : Exception
    {
        public CouldNotStartException(string strMessage) : base(strMessage) { }

        public CouldNotStartException(string strMessage, Exception oInner) : base(strMessage, oInner) { }
    }

    /// <summary>
    /// Every service instance the module may install is installed already.
    /// </summary>
    public class MaxServicesInstalledException : Exception
    {
        public MaxServicesInstalledException(string strMessage) : base(strMessage) { }
    }

    /// <summary>
    /// The user cancelled the login to the capture system.
    /// </summary>
    public class LoginCancelledException : Exception
    {
        public LoginCancelledException(string strMessage) : base(strMessage) { }
    }

    /// <summary>
    /// Message numbers of entries a module writes to the capture log.
    /// </summary>
    public enum KmMessage
    {
        Default = 0
    }
}
