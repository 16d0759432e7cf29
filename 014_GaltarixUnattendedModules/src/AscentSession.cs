using System;
using Galtarix.Ascent;

namespace Galtarix.UnattendedModules
{
    /// <summary>
    /// A module's login to the capture runtime under the module's name; Dispose logs it out, which
    /// puts the batches it still holds back in their queue.
    /// </summary>
    public sealed class AscentSession : IDisposable
    {
        public AscentSession()
        {
            Session = new Session();
            Session.Login(ApplicationState.Instance.ApplicationName);
        }

        public Session Session { get; private set; }

        public void Dispose()
        {
            if (Session != null)
            {
                Session.Logout();
                Session = null;
            }
        }
    }
}
