using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using Galtarix.AscentCapture.BatchNotification.KfsNotificationService;
using System.ServiceModel;
using System.ServiceModel.Description;

namespace Galtarix.AscentCapture.BatchNotification
{
    #region Generic Event Delegates
    /// <summary>
    /// A delegate type for hooking up notification from the BatchAvailableEvent.
    /// </summary>
    public delegate void BatchAvailableEventDelegate();
    #endregion

    #region Interop Interface
    /// <summary>
    /// The interface type for the event that a third-party Ascent Capture work station can
    /// subscribe to in order to get notification when a batch becomes available.
    /// </summary>
    [ComVisible(true), GuidAttribute("7c96389a-b5d6-4065-9ea3-2842c1b43df0")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IBatchNotificationEvents
    {
        /// <summary>
        /// The dispatch ID is what late-bound COM sinks match on, so changing it breaks clients
        /// that subscribed by this number even if the method name stays the same.
        /// </summary>
        [DispId(1)]
        void BatchAvailableEventHandler();
    }

    #endregion

    #region IBatchNotificationService Interface
    /// <summary>
    /// Structure to expose the exchangeability of this notification mechanism with a corresponding
    /// web service layer.
    /// </summary>
    public interface IBatchNotificationService
    {
        /// <summary>
        /// The process ID is the key under which a workstation is registered, and the same key is
        /// passed to ServiceBatchAvailableEventHandler.
        /// </summary>
        void RegisterProcessIdLocally(int lACProcessId);
        /// <summary>
        /// Registration and unregistration are matched by the URI string, so the same string must
        /// be passed to both calls.
        /// </summary>
        void RegisterWorkstation(string strUri);
        void UnregisterWorkstation(string strUri);
        void ServiceBatchAvailableEventHandler(int lACProcessId);
    }
    #endregion
}
