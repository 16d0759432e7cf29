using System.Linq;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.BatchNotification
{
    /// <summary>
    /// Public/COM-Visible interface exposed by the BatchNotifier. This interface is the authoritative
    /// version of all methods and properties exposed by the BatchNotifier aside from its 
    /// BatchAvailableEvent.
    /// 
    /// </summary>
    [ComVisible(true), GuidAttribute("50a97216-7ea2-4619-b76b-9a5a7386119a")]
    public interface IBatchNotifier
    {
        /// <summary>
        /// Enable batch notification events to be fired to the client registered when a batch becomes available
        /// for processing.
        /// </summary>
        /// <param name="lACProcessID">The process ID of the client registering for notification events </param>
        /// <param name="nWaitInterval">The time, in milliseconds, that the server will wait between attempts to 
        /// notify a particular client.</param>
        void EnableBatchNotificationEvents(int lACProcessID, int nWaitInterval);

        /// <summary>
        /// Disable batch notification events to be fired to the client registered.
        /// </summary>
        void DisableBatchNotificationEvents();

        #region Backdoor methods for KFS initiated notification

        /// <summary>
        /// Enables clients to continue monitoring realtime events remotely for a particually process ID. This is
        /// the primary call made by the KFS WebServiceProvider when a batch becomes available on the server for 
        /// processing. Clients can also invoke this method in lieu of a real-time event that they receive that
        /// can't be processed by the AC Work Station.
        /// </summary>
        void RaiseBatchAvailableEvent(int lACProcessID);

        /// <summary>
        /// Provide the messageBuilder with a template that it can rely upon to build
        /// each subsequent notification request message for KFS.
        /// </summary>
        /// <param name="strNotificationXML">A string consisting of XML as produced by the InvariantNotifications.xml document 
        /// combined with the UserNotifications.xml, if desired.</param>
        void KFSSetNotificationXML(string strNotificationXML);

        /// <summary>
        /// Tell the batch notifier to build and send a notification message with a particular reason
        /// to KFS. Note that the KFSSetNotificationXML method must have been called prior to invoking
        /// this method.
        /// </summary>
        /// <param name="reason">The reason to notify KFS, as a human-readable 
        /// string.</param>
        void KFSBatchNotify(string reason);

        /// <summary>
        /// Provide the names and values of all the available macros which can be 
        /// used as part of the XML notification that will be sent to KFS.
        /// </summary>
        /// <param name="keys">Receives the defined macro keys</param>
        /// <param name="values">Receives the defined macro values</param>
        void KFSGetMacros(out string[] keys, out string[] values);

        /// <summary>
        /// Call this method before every KFSBatchNotify to cross-populate the repository of macros
        /// before the XML is constructed.
        /// </summary>
        /// <param name="keys">Cross-referenced macro keys</param>
        /// <param name="values">Cross-referenced macro values</param>
        string KFSSetMacroValues(string[] keys, string[] values, string[] expandedValues);

        /// <summary>
        /// Close the worker thread that is responsible for initiating TCP/IP messages if one has 
        /// been opened. This method should be called as part of the shutdown process for this inproc
        /// server, but ideally not any sooner.
        /// </summary>
        void KFSShutdown();
        #endregion


    }
}
