using System;
using System.Net;
using System.Xml.Serialization;
using Galtarix.ACConfiguration;
using Galtarix.AscentCapture.BatchNotification.KfsNotificationService;
using System.Collections.Generic;
using System.IO;
using Galtarix.AscentCapture.BatchNotification.Properties;
using Galtarix.RENLETEC.Configuration;
using System.Threading;
using System.Xml;
using System.Security;
using System.Security.Policy;
using System.ServiceModel;
using System.Security.AccessControl;
using System.ServiceModel.Channels;
using System.Security.Principal;

namespace Galtarix.AscentCapture.BatchNotification {
    /// <summary>
    /// This class is a singleton used to schedule notifications for backgound processing.
    /// </summary>
    public class KFSNotifier {
        /// <summary>
        /// Private class to contain the notification data along with
        /// service details.
        /// </summary>
        private class NotificationConfig {
            /// <summary>
            /// Constructor to properly initialize list of notifications
            /// </summary>
            public NotificationConfig() {
                // The list starts empty, so a new batch can be extended with AddRange before it is
                // sent.
                this.Notifications = new List<Galtarix.AscentCapture.BatchNotification.KfsNotificationService.Notification>();
            }

            /// <summary>
            /// The notification API key
            /// </summary>
            public string APIKey { get; set; }

            /// <summary>
            /// The notification service URL
            /// </summary>
            public string ServiceUrl { get; set; }

            /// <summary>
            /// The list of notifications to be included in the request
            /// </summary>
            public List<Galtarix.AscentCapture.BatchNotification.KfsNotificationService.Notification> Notifications { get; private set; }
        }

        /// <summary>
        /// The max number of notifications that will be sent in one service request
        /// </summary>
        private const int MaxQueueSize = 10;
        /// <summary>
        /// These defaults apply until the configuration overrides them. With them, three recorded
        /// failures start a 300 second pause, and the configuration is checked for changes every 60
        /// seconds at most.
        /// </summary>
        private const int DefaultRetryCount = 3;
        private const int DefaultRetryBackoffSeconds = 300;
        private const int DefaultConfigUpdateSeconds = 60;
        /// <summary>
        /// The static lock guards the queue and the singleton. _eventNotificationReady wakes the
        /// worker when work is queued. _eventNotificationQueueProcessed releases a waiting Stop.
        /// </summary>
        private static object _syncLock;
        private static KFSNotifier _instance;
        private static AutoResetEvent _eventNotificationReady;
        private static AutoResetEvent _eventNotificationQueueProcessed;

        /// <summary>
        /// Holds batches, one per API key and service URL pair. The queue is only read or changed
        /// while _syncLock is held.
        /// </summary>
        private Queue<NotificationConfig> _notificationQueue;
        private Thread _workerThread;
        private bool _stopInProgress;
        private bool _lastSendFail;
        private IACConfig _oACConfig = null;

        // config info that is read in
        private string _serviceHost;
        private string _serviceProtocol;
        private int _servicePort;
        private string _servicePath;
        private int _retryCount;
        private int _retryBackoffSeconds;
        private int _configUpdateSeconds;
        /// <summary>
        /// UTC ticks of the last configuration read or unchanged check. DoWork compares the elapsed
        /// time against _configUpdateSeconds.
        /// </summary>
        private long _lastConfigCheckTicks;

        /// <summary>
        /// Created in the static constructor so the lock and events exist before Instance first
        /// locks.
        /// </summary>
        static KFSNotifier() {
          _eventNotificationReady = new AutoResetEvent(false);
          _eventNotificationQueueProcessed = new AutoResetEvent(false);
          _syncLock = new object();
        }

        private bool _enabled = true;

        /// <summary>
        /// The constructor of the instance
        /// </summary>
        private KFSNotifier() {
            _enabled = true;
            _retryCount = DefaultRetryCount;
            _retryBackoffSeconds = DefaultRetryBackoffSeconds;
            _configUpdateSeconds = DefaultConfigUpdateSeconds;
            // ACConfig must be initialized before GetDefaultConfiguration reads from it. Both run
            // before the worker starts, so the first pass already sees the configured settings.
            InitializeConfiguration();
            GetDefaultConfiguration();
            // This callback is process-wide and replaces any earlier ServicePointManager callback
            // for every connection in the process. A certificate is accepted only when there are
            // no policy errors.
            ServicePointManager.ServerCertificateValidationCallback = OnValidationCallback;
            // The capacity is only an initial size. The queue length is held at MaxQueueSize by
            // ScheduleNotification.
            _notificationQueue = new Queue<NotificationConfig>(MaxQueueSize);
            _workerThread = new Thread(DoWork);
            // As a background thread it does not keep the process alive, so batches still queued
            // at exit are lost unless Stop has run.
            _workerThread.IsBackground = true;
            _workerThread.Name = "KFSNotification Thread";
            _workerThread.Start();
        }

        /// <summary>
        /// Initialize the configuration using ACConfig
        /// </summary>
        private void InitializeConfiguration() {
            string strACServerPath;
            string strACLocalPath;
            GetACPathFromRegistry(out strACServerPath, out strACLocalPath);
            _oACConfig = new Galtarix.ACConfiguration.ACConfig();
            _oACConfig.Initialize(strACServerPath, strACLocalPath);

        }

        /// <summary>
        /// Initialize configuration.
        /// </summary>
        private void GetDefaultConfiguration() {
            string strConfig = _oACConfig.Read();
            XmlDocument xDocConfig = new XmlDocument();
            // With no resolver, external resources referenced by the configuration XML are not
            // fetched.
            xDocConfig.XmlResolver = null;
            xDocConfig.LoadXml(strConfig);
            // Only the first KFSNotification element in the document is read, and unknown child
            // elements are ignored.
            XmlNodeList xnlKFSNotification = xDocConfig.SelectNodes(@"//KFSNotification");
            if (xnlKFSNotification != null) {
                if (xnlKFSNotification.Count > 0) {
                    XmlNodeList xnlKFSNotificationItems = xnlKFSNotification[0].ChildNodes;
                    foreach (XmlNode xnNotificationItem in xnlKFSNotificationItems) {
                        switch (xnNotificationItem.Name) {
                            case "KFSService":
                                // A missing attribute keeps the previous value, so a reread that
                                // drops an attribute does not clear an earlier override.
                                if (xnNotificationItem.Attributes["Host"] != null) {
                                    _serviceHost = xnNotificationItem.Attributes["Host"].Value;
                                }
                                if (xnNotificationItem.Attributes["Protocol"] != null) {
                                    _serviceProtocol = xnNotificationItem.Attributes["Protocol"].Value;
                                }
                                if (xnNotificationItem.Attributes["Port"] != null) {
                                    // An unparsable port becomes 0, which SendNotification treats
                                    // as no protocol and port override.
                                    int.TryParse(xnNotificationItem.Attributes["Port"].Value, out _servicePort);
                                }
                                if (xnNotificationItem.Attributes["Path"] != null) {
                                    _servicePath = xnNotificationItem.Attributes["Path"].Value;
                                }
                                break;
                            case "RetryCount":
                                // Unparsable text yields 0, not the default. Negative values are
                                // clamped to 0 below.
                                int.TryParse(xnNotificationItem.InnerText, out _retryCount);
                                if (_retryCount < 0) {
                                    _retryCount = 0;
                                }
                                break;
                            case "RetryBackoffSeconds":
                                int.TryParse(xnNotificationItem.InnerText, out _retryBackoffSeconds);
                                if (_retryBackoffSeconds < 0) {
                                    _retryBackoffSeconds = 0;
                                }
                                break;
                            case "ConfigurationUpdateSeconds":
                                int.TryParse(xnNotificationItem.InnerText, out _configUpdateSeconds);
                                if (_configUpdateSeconds < 0) {
                                    _configUpdateSeconds = 0;
                                }
                                break;
                            case "Enabled":
                                // Every value other than "false", in any case, enables
                                // notifications.
                                _enabled = !xnNotificationItem.InnerText.Equals("false", StringComparison.CurrentCultureIgnoreCase);
                                break;
                        }
                    }
                }
            }
            // The stamp is set even when no KFSNotification element was found.
            _lastConfigCheckTicks = DateTime.UtcNow.Ticks;
        }

        /// <summary>
        /// Reads registry and gets the AC server path and the AC local path.
        /// </summary>
        /// <param name="strACServerPath">The AC server path.</param>
        /// <param name="strACLocalPath">The AC local path.</param>
        static void GetACPathFromRegistry(out string strACServerPath, out string strACLocalPath) {
            strACServerPath = AscentInfo.ServerPath;
            strACLocalPath = AscentInfo.LocalPath;
        }

        /// <summary>
        /// Gets the unique instance
        /// </summary>
        public static KFSNotifier Instance {
            get {
                // The lock makes concurrent first callers share one instance. Every call clears
                // _stopInProgress, so batches queued after an earlier Stop are no longer
                // discarded.
                lock (_syncLock) {
                    if (KFSNotifier._instance == null) {
                        Logit("Instance: Created KFSNotifier Instance");
                        KFSNotifier._instance = new KFSNotifier();
                    }
                    else {
                        Logit("Instance: Reusing existing instance");
                    }
                    _instance._stopInProgress = false;
                    return KFSNotifier._instance;
                }
            }
        }

        /// <summary>
        /// Schedule the notification for background processing using the instance data propertys
        /// </summary>
        /// <param name="notification">The notification request information</param>
        /// <param name="reason">The notification reason to check for</param>
        public void ScheduleNotification(KFSNotification notification, string reason) {
            Logit("Scheduling notification: " + reason);
            // While disabled, the notification is dropped, not queued for later.
            if (this._enabled) {
                List<Galtarix.AscentCapture.BatchNotification.KfsNotificationService.Notification> reasonNotifications = FilterNotifications(notification, reason);
                Logit("Filtered to " + reasonNotifications.Count + " notifications");
                // Returning before the lock keeps empty batches out of the queue and leaves the
                // worker asleep.
                if (reasonNotifications.Count == 0) {
                    Logit("No Notifications.  Not scheduling a notification.");
                    return;
                }
                lock (_syncLock) {
                    int queueSize = _notificationQueue.Count;
                    NotificationConfig config = null;
                    if (queueSize > 0) {
                        Logit("Queue size in schedulenotification is " + queueSize);
                        // Only the head of the queue is checked for merging. The head is the batch
                        // the worker will take next.
                        NotificationConfig peekConfig = _notificationQueue.Peek();

                        if (String.Equals(peekConfig.APIKey, notification.APIKey, StringComparison.OrdinalIgnoreCase) &&
                            String.Equals(peekConfig.ServiceUrl, notification.ServiceURL, StringComparison.OrdinalIgnoreCase)) {
                            config = peekConfig;
                        }
                        else if (queueSize == MaxQueueSize) {
                            //delete the peeked item if it is not the same URL and already at max queue size.
                            _notificationQueue.Dequeue();
                        }
                    }

                    // A new batch goes to the tail. With the head removed above when full, the
                    // queue never holds more than MaxQueueSize batches. For example, with 10
                    // queued and a new service URL, the oldest batch is discarded and the count
                    // stays 10.
                    if (config == null) {
                        Logit("Config not null in schedulenotification");
                        NotificationConfig newConfig = new NotificationConfig();
                        newConfig.APIKey = notification.APIKey;
                        newConfig.ServiceUrl = notification.ServiceURL;
                        config = newConfig;
                        Logit("Adding new notification");
                        _notificationQueue.Enqueue(config);
                    }
                    else {
                        Logit("Config was not null in schedulenotification");
                        Logit("Not adding new notification and NOT pulsing");
                    }
                    // The worker dequeues only under the same lock, so it cannot take this batch
                    // while it is being extended.
                    config.Notifications.AddRange(reasonNotifications);

                    // Repeated Sets before a wait collapse into one wake-up. This is enough
                    // because the worker drains the queue one batch per pass.
                    _eventNotificationReady.Set();
                }
            }
            else {
                Logit("Not scheduling a notification since currently disabled");
            }
        }

        /// <summary>
        /// Convert notification macros to a list of notifications
        /// </summary>
        /// <param name="kfsNotification">The notification request information</param>
        /// <param name="reason">Used to filter the found notifications by reason</param>
        private List<Galtarix.AscentCapture.BatchNotification.KfsNotificationService.Notification> FilterNotifications(KFSNotification kfsNotification, string reason) {
            List<Galtarix.AscentCapture.BatchNotification.KfsNotificationService.Notification> notifications = new List<Galtarix.AscentCapture.BatchNotification.KfsNotificationService.Notification>();
            // kfsNotification and its NotificationList must not be null here. Reasons match
            // ordinally, ignoring case.
            foreach (NotificationData notificationItem in kfsNotification.NotificationList) {
                if (!String.Equals(notificationItem.Reason, reason, StringComparison.OrdinalIgnoreCase)) {
                    Logit("Skipping notification - reason doesn't match " + reason + "!=" + notificationItem.Reason);
                    continue;
                }
                List<NotificationField> fieldList = new List<NotificationField>();
                foreach (MacroExpansion fieldData in notificationItem.MacroExpansionList) {
                    // The expanded value is used when SetMacros supplied one. Otherwise the raw
                    // value is used.
                    NotificationField field = new Galtarix.AscentCapture.BatchNotification.KfsNotificationService.NotificationField() { name = fieldData.Key, value = fieldData.ExpandedValue ?? fieldData.Value };
                    Logit("Adding notification field,value " + field.name + "," + field.value);
                    fieldList.Add(field);
                }
                // notificationIDSpecified must be true, or XmlSerializer omits notificationID from
                // the request.
                Galtarix.AscentCapture.BatchNotification.KfsNotificationService.Notification notifyItem = new Galtarix.AscentCapture.BatchNotification.KfsNotificationService.Notification() { notificationID = notificationItem.ID, notificationIDSpecified = true, notificationReason = notificationItem.Reason, fields = fieldList.ToArray() };
                notifications.Add(notifyItem);
            }
            return notifications;
        }

        /// <summary>
        /// Check and determine whether or not this release is in the backup period after a failure.
        /// </summary>
        /// <returns>Returns true if in the back off period</returns>
        /// <remarks>Failures are stored in a separate file along with the time stamp.</remarks>
        private bool IsSendBackoffPeriod() {
            // The failure log holds one UTC tick value per line, one line per failure. A missing
            // or unreadable file means no back-off.
            bool isBackoffPeriod = false;
            bool success = false;
            try {
                string failureFile = FailureLog;
                using (FileStream fs = File.Open(failureFile, FileMode.Open, FileAccess.Read, FileShare.Read)) {
                    using (StreamReader sr = new StreamReader(fs)) {
                        string fileTimeStamps = "";
                        int totalRetryCount = 0;
                        while (sr.Peek() >= 0) {
                            fileTimeStamps = sr.ReadLine();
                            totalRetryCount++;
                        }
                        long previousTicks;
                        // Back-off needs at least _retryCount lines and a parsable last line. For
                        // example, with 3 retries and 300 seconds, three failures with the last
                        // one 120 seconds ago pause sending. If the last one was 400 seconds ago,
                        // the file is deleted and counting restarts.
                        if (totalRetryCount >= _retryCount && Int64.TryParse(fileTimeStamps, out previousTicks)) {
                            TimeSpan failurePeriod = new System.TimeSpan(0, 0, _retryBackoffSeconds);
                            isBackoffPeriod = failurePeriod > TimeSpan.FromTicks(DateTime.UtcNow.Ticks - previousTicks);
                            success = !isBackoffPeriod;
                        }
                    }
                }
            }
            catch (Exception ex) {
                Logit("Either no last failure file or couldn't open/read the failure file: " + ex);
                // ignore file open/read issues
            }
            // Fewer failures than _retryCount leave success false, so the file is kept and keeps
            // growing.
            if (success) {
                ResetErrorTracking();
            }
            Logit("isBackofPeriod is: " + isBackoffPeriod.ToString());
            return isBackoffPeriod;
        }

        /// <summary>
        /// Background thread proc waits for a signal on the sendNotificationEvent
        /// If signalled, it pulls the 1st item from the scheduled notifications queue.
        /// </summary>
        private void DoWork() {
            Logit("DoWork: Starting");
            while (true) {
                try  {
                    // Blocks until a batch is available.
                    NotificationConfig config = GetNextNotification();
                    Logit("DoWork: Notification not null = " + (config == null ? "false" : "true") + "  lastsendfail = " + _lastSendFail.ToString());
                    Logit("_lastSendFail is " + _lastSendFail.ToString());
                    TimeSpan configUpdateInterval = new System.TimeSpan(0, 0, _configUpdateSeconds);
                    if (configUpdateInterval < TimeSpan.FromTicks(DateTime.UtcNow.Ticks - this._lastConfigCheckTicks)) {
                        // The change check runs only after a batch is dequeued, so rereads happen
                        // only when work arrives. GetDefaultConfiguration resets the stamp itself.
                        if (this._oACConfig.IsChanged()) {
                            GetDefaultConfiguration();
                        }
                        else {
                            this._lastConfigCheckTicks = DateTime.UtcNow.Ticks;
                        }
                    }
                    // When disabled or in back-off, the dequeued batch is dropped, not requeued.
                    if (this._enabled) {
                        if (!this.IsSendBackoffPeriod()) {
                            Logit("DoWork: Calling SendNotification");
                            SendNotification(config);
                            // Success is recorded only when the send returned without throwing.
                            TrackSuccess();
                        }
                    }
                }
                catch (Exception ex) when (!(ex is ThreadAbortException)) {
                    // Any exception here counts as a send failure, including one from rereading
                    // the configuration; not the abort of this thread at process exit.
                    Logit("Exception in dowork: " + ex);
                    TrackFailure();
                }

                lock (_syncLock) {
                    // Set after every pass, so a waiting Stop wakes once this batch has been
                    // handled.
                    _eventNotificationQueueProcessed.Set();
                }
            }
        }

        /// <summary>
        /// Reset the failure tracking information - it will delete the failure log file
        /// </summary>
        private void ResetErrorTracking() {
            string failureLog = FailureLog;
            if (File.Exists(failureLog)) {
                // Up to 5 attempts 50 ms apart, about 250 ms in all. If every attempt fails, the
                // file stays and the error is logged.
                for (int i = 0; i < 5; i++) {
                    try {
                        File.Delete(failureLog);
                    }
                    catch (Exception ex) {
                        Logit("Could not delete failure file: " + ex);
                        Thread.Sleep(50);
                        continue;
                    }
                    break;
                }
            }
        }

        /// <summary>
        /// Resets the tracking and deletes th failure log file
        /// </summary>
        private void TrackSuccess() {
            this._lastSendFail = false;
            ResetErrorTracking();
        }

        /// <summary>
        /// Tracks the failure by appending a time stamp to the failure log file
        /// </summary>
        private void TrackFailure() {
            this._lastSendFail = true;
            try {
                // The access rule applies only when the folder is created here. An existing folder
                // keeps its own permissions.
                SecurityIdentifier sid = new SecurityIdentifier(WellKnownSidType.AuthenticatedUserSid, null);
                // This rule grants Full Control to Authenticated Users.
                FileSystemAccessRule rule = new FileSystemAccessRule(
                    sid, FileSystemRights.FullControl, AccessControlType.Allow);
                DirectorySecurity directorySecurity = new DirectorySecurity();
                directorySecurity.AddAccessRule(rule);
                FileSecurity fileSecurity = new FileSecurity();
                fileSecurity.AddAccessRule(rule);
                string datafolder = DataFolder;
                if (Directory.Exists(datafolder) == false) {
                    Directory.CreateDirectory(datafolder, directorySecurity);
                }
                string failurelog = FailureLog;
                // Append creates the file if it is absent. Each failure adds one tick line, which
                // IsSendBackoffPeriod counts.
                using (FileStream fs = File.Open(failurelog, FileMode.Append, FileAccess.Write)) {
                    using (StreamWriter sw = new StreamWriter(fs)) {
                        long ticks = DateTime.UtcNow.Ticks;
                        sw.WriteLine(ticks.ToString());
                    }
                }
            }
            catch (Exception ex) {
                // Exceptions must not leave this method, since it runs inside DoWork's catch block
                // and an escape would end the worker thread.
                Logit("TrackFailure exception: " + ex);
            }
        }

        private string DataFolder {
            get {
                // The folder is per machine, so every process using this path shares one failure
                // count.
                string commonAppDataPath = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
                string datafolder = System.IO.Path.Combine(commonAppDataPath, "Galtarix\\Front Office Server");
                return datafolder;
            }
        }

        private string FailureLog {
            get {
                string failurelog = System.IO.Path.Combine(DataFolder, "notify.txt");
                return failurelog;
            }
        }

        /// <summary>
        /// Will wait until signalled if no notification is scheduled.
        /// </summary>
        /// <returns>A notification</returns>
        private NotificationConfig GetNextNotification() {
            NotificationConfig config = null;
            do {
                lock (_syncLock) {
                    // A batch is removed only under the lock, which ScheduleNotification also
                    // holds while merging.
                    if (_notificationQueue.Count > 0) {
                        config = _notificationQueue.Dequeue();
                        Logit("GetNextNotification: returning a notification");
                        // During Stop, one batch is still sent and the rest are discarded.
                        if (_stopInProgress) {
                            _notificationQueue.Clear();
                        }
                    }
                    else {
                        // An empty queue counts as processed, so Stop returns when there is
                        // nothing left to send.
                        _eventNotificationQueueProcessed.Set();
                    }
                }
                if (config == null) {
                    // The wait happens outside the lock so ScheduleNotification can enqueue and
                    // Set.
                    _eventNotificationReady.WaitOne();
                }
            } while (config == null);
            return config;
        }

        private static void Logit(string message, params string[] args) {
        }
        /// <summary>
        /// Builds the notification request, determines the service url from the notification and any configured overrides,
        /// and sends the request through the notification service client.
        /// </summary>
        private void SendNotification(NotificationConfig notification) {
            Logit("Sending a notification");
            if (this._enabled) {
                Logit("SendNotification: BuildRequest");
                NotificationRequest request = BuildRequest(notification);
                Logit("SendNotification: Determine URL");
                // NotificationServicePortTypeClient doesn't do this for us
                string baseUri = notification.ServiceUrl;
                if (this._serviceHost != null || (this._serviceProtocol != null && this._servicePort != 0)) {
                    // An invalid ServiceUrl throws here. DoWork records that as a failure.
                    Uri parts = new Uri(baseUri);
                    string host = this._serviceHost ?? parts.Host;
                    string path = this._servicePath ?? parts.PathAndQuery;
                    string protocol = parts.Scheme;
                    string port = parts.Port.ToString();
                    if (this._serviceProtocol != null && this._servicePort != 0) {
                        protocol = this._serviceProtocol;
                        port = this._servicePort.ToString();
                    }
                    // The path is appended straight after the port, so a configured path must
                    // begin with "/".
                    string temp = protocol + "://" + host + ":" + port + path;
                    try {
                        // If the combined string is not a valid Uri, the original URL is kept.
                        new Uri(temp);
                        baseUri = temp;
                    }
                    catch {
                    }
                }
                Logit("SendNotification: Determine binding");
                // NotificationServicePortTypeClient only has basic http and basic https hings in the constructor
                BasicHttpBinding binding;
                // The test runs on the URL after overrides, so a configured https protocol selects
                // transport security.
                if (baseUri.StartsWith("https", StringComparison.OrdinalIgnoreCase)) {
                    binding = new BasicHttpBinding(BasicHttpSecurityMode.Transport);
                }
                else {
                    binding = new BasicHttpBinding();
                }
                Logit("SendNotification: Setup endpoint");
                EndpointAddress address = new EndpointAddress(baseUri);
                NotificationServicePortTypeClient client = new NotificationServicePortTypeClient(binding, address);
                Logit("SendNotification: client.sendNotification here");
                client.sendNotification(request);
                Logit("Finished sending a notification");
            }
            else {
                Logit("Not sending this notification since currently disabled.");
            }
        }

        /// <summary>
        /// Builds the notification request object using the local data property
        /// </summary>
        /// <returns>The built request object</returns>
        private NotificationRequest BuildRequest(NotificationConfig config) {
            // ToArray copies the list. The batch is already dequeued, so nothing else extends it.
            NotificationRequest request = new NotificationRequest() { apiKey = config.APIKey, notifications = config.Notifications.ToArray() };
            return request;
        }

        /// <summary> 
        /// Certificate validation for the notification service connection
        /// </summary>
        /// <param name="sender">The caller</param>
        /// <param name="certificate">cert details</param>
        /// <param name="chain">cert chain details</param>
        /// <param name="errors">cert errors</param>
        /// <returns>True only when the certificate has no policy errors</returns>
        private static bool OnValidationCallback(object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors errors) {
            return errors == System.Net.Security.SslPolicyErrors.None;
        }

        /// <summary>
        /// Marks the notifier as stopping, wakes the worker and waits until it has processed the queue.
        /// </summary>
        public void Stop() {
            Logit("Stop: Process the notification queue");
            lock (_syncLock) {
                Logit("Stop: Process one more notification, if any");
                // Makes the worker discard the remaining batches after the next one.
                _stopInProgress = true;
                _eventNotificationReady.Set();                  // Wake the worker to process any pending notification
                // Clears any earlier signal so the wait below sees only a Set made after this
                // point.
                _eventNotificationQueueProcessed.Reset();       // so WaitOne will always wait and allow worker to process notification
            }
            Logit("Stop: Waiting for one more notification");
            // There is no timeout. This returns only when the worker sets the event.
            _eventNotificationQueueProcessed.WaitOne();
            Logit("Stop: Exiting stop");
        }
    } 
}
