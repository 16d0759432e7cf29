using System.Xml;
using System.Xml.Serialization;
using System.IO;
using Galtarix.AscentCapture.BatchNotification.Properties;
using System.Collections.Generic;
using System;

namespace Galtarix.AscentCapture.BatchNotification {
    /// <summary>
    /// Used to send network notifications
    /// </summary>
    public class Notification {
        /// <summary>
        /// Stays null when the XML could not be deserialized.
        /// </summary>
        KFSNotification m_KFSNotification;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="notificationXML">This is the business rules notification definition that specifies the service url and the balance of the notification data</param>
        /// <remarks>If the notification xml cannot be read, the notification is left empty.</remarks>
        public Notification(string notificationXML) {
            // Any exception is swallowed and m_KFSNotification stays null, so GetMacros then
            // returns empty arrays.
            try {
                m_KFSNotification = FromXMLString(notificationXML);
            }
            catch (Exception exception) {
            }
        }

        /// <summary>
        /// Get the notification macros in the key/value pair list format
        /// </summary>
        /// <param name="keys">array of keys (macro names)</param>
        /// <param name="values">array of values (unexpanded raw data)</param>
        /// <remarks>The keys are macro names and values are macro formulas </remarks>
        public void GetMacros(out string[] keys, out string[] values) {
            List<string> macroKeys = new List<string>();
            List<string> macrosValues = new List<string>();
            try {
                if (m_KFSNotification != null) {
                    foreach (NotificationData notification in m_KFSNotification.NotificationList) {
                        if (notification != null && notification.MacroExpansionList != null && notification.MacroExpansionList.Length > 0) {
                            foreach (MacroExpansion macro in notification.MacroExpansionList) {
                                // rather than return macros identical to values, removed:
                                if (macro != null && macro.Key != null && macro.Value != null && macro.Value.Contains("{") && macro.Value.Contains("}")) {
                                    macroKeys.Add(macro.Key);
                                    macrosValues.Add(macro.Value);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception exception) {
            }
            // The arrays are never null. They are empty on error or when there is no notification.
            keys = macroKeys.ToArray();
            values = macrosValues.ToArray();
        }

        /// <summary>
        /// This method is used to populate the "expanded values" - i.e. {...} tokens converted to data on the client 
        /// and then returned to this call to populate the notifcation (so business rules do not have to understand {...} formulas)
        /// </summary>
        /// <param name="keys">Array of keys that were defined in GetMacros</param>
        /// <param name="values">Array of values used to verify no updates to the notification were made between the calls to ensure data is not combined incorrectly</param>
        /// <param name="expandedValues">Array of the evaluated "value" where the formula is completely expanded</param>
        /// <returns>XML string - updated notification object that contains the same macros as GetMacros but with the parameter values populated</returns>
        /// <remarks>The method will ensure the array is correctly associated by making sure the number of keys = number of values and values = expanded values during the update.</remarks>
        public string SetMacros(string[] keys, string[] values, string[] expandedValues) {
            //'ascertain your keys/values
            int macroCount = keys.Length;
            // activeIndex walks the keys in GetMacros order. A macro is updated only when its key
            // and raw value equal the entry at activeIndex, so entries changed since GetMacros are
            // skipped.
            int activeIndex = 0;
            try {
                // If the array lengths differ, nothing is updated and the XML is returned
                // unchanged.
                if (values.Length == macroCount && expandedValues.Length == macroCount) {
                    // using below logic that leverages knowledge that "GetMacros" worked and keeps all nulls same as the ones found during GetMacros
                    foreach (NotificationData notification in m_KFSNotification.NotificationList) {
                        if (notification != null && notification.MacroExpansionList != null && notification.MacroExpansionList.Length > 0) {
                            foreach (MacroExpansion macro in notification.MacroExpansionList) {
                                if (macro != null && macro.Key != null && macro.Value != null && macro.Key == keys[activeIndex] && macro.Value == values[activeIndex]) {
                                    macro.ExpandedValue = expandedValues[activeIndex];
                                    activeIndex++;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception exception) {
            }
            return ToXmlString(m_KFSNotification);
        }

        /// <summary>
        /// Schedules the notification to KFS for sending in the background
        /// </summary>
        /// <param name="reason">The decision reason being sent to be able to filter notifications in the BusRules to only ones applicable for a  given issue</param>
        public void NotifyKFS(string reason) {
            // The first call creates the notifier and starts its worker thread.
            KFSNotifier notifier = KFSNotifier.Instance;
            notifier.ScheduleNotification(m_KFSNotification, reason);
        }

        #region Xml_Serialization_Helpers

        /// <summary>
        /// Used to convert the notification to an XML string
        /// </summary>
        /// <param name="notification">The notification to serialize</param>
        string ToXmlString(KFSNotification notification) {
            string xmlString = String.Empty;
            using (StringWriter stringwriter = new StringWriter()) {
                using (XmlTextWriter xmlTextWriter = new System.Xml.XmlTextWriter(stringwriter)) {
                    XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(KFSNotification));
                    serializer.Serialize(xmlTextWriter, notification);
                    xmlString = stringwriter.ToString();
                }
            }
            return xmlString;
        }
        /// <summary>
        /// Converts the passed string into a KFSNotification object
        /// </summary>
        /// <param name="strXML">The XML string to converts to a notification object</param>
        /// <returns></returns>
        KFSNotification FromXMLString(string strXML) {
            KFSNotification notification = null;

            using (StringReader stringReader = new StringReader(strXML)) {
                XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(KFSNotification));
                try {
                    // Malformed XML surfaces from XmlSerializer as InvalidOperationException and
                    // yields null. A null string throws from StringReader, which the constructor
                    // catches.
                    notification = (KFSNotification)serializer.Deserialize(stringReader);
                }
                catch (System.InvalidOperationException) {
                }
            }
            return notification;
        }
        #endregion Xml_Serialization_Helpers
    }
}
