/*
 * Holds one batch's workflow data while its agents run. Load reads the batch row, every site,
 * every state, the batch class's modules and the custom storage through stored procedures, and
 * sets default routing: the next site is the current site, the next state is the first state row,
 * and the next module depends on whether the process changed. Agents then change the routing, the
 * storage indexer and the grant properties. Save writes back only the storage names that were set
 * and every grant in order, and the controller reads the routing before calling Dispose.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Galtarix.Capture.SDK.Data;
using Galtarix.Capture.SDK.Workflow;
using Galtarix.IKdoLib;
using Microsoft.Win32;

namespace Galtarix.Capture.ACWFLib
{
    /// <summary>
    /// The workflow data of one batch as its agents see it: read from the batch database when the
    /// batch closes; what the agents set is the routing the controller hands back.
    /// </summary>
    public class ACWorkflowData : IACWorkflowData
    {
        /// <summary>
        /// The subkey under HKEY_LOCAL_MACHINE that ServicePackVersion reads.
        /// </summary>
        private const string cm_strProductKey = @"Software\Galtarix Image Products\Ascent Capture\3.0";

        private int m_nBatchID;
        private List<IACWorkflowState> m_oStates = new List<IACWorkflowState>();
        private List<IACWorkflowModule> m_oModules = new List<IACWorkflowModule>();
        private List<IACWorkflowSite> m_oSites = new List<IACWorkflowSite>();
        private List<IACWorkflowSite> m_oCentralSites = new List<IACWorkflowSite>();
        private IACWorkflowSite m_oCreationSite;
        private IACWorkflowSite m_oCurrentSite;
        /// <summary>
        /// Batch storage by name without regard to case; m_oChangedStorage lists the names the
        /// indexer setter touched, so Save writes only those.
        /// </summary>
        private readonly Dictionary<string, string> m_oStorage = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly HashSet<string> m_oChangedStorage = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Each grant as the setter's property name and the value given, kept in order with
        /// duplicates, since Save replays every entry.
        /// </summary>
        private readonly List<KeyValuePair<string, string>> m_oGrants = new List<KeyValuePair<string, string>>();
        /// <summary>
        /// The setup tree is rooted at BatchClass and the runtime tree at Batch; Load fills both,
        /// and the Extract methods return these same objects whatever lHints is.
        /// </summary>
        private ACDataElement m_oSetupData = new ACDataElement("BatchClass");
        private ACDataElement m_oRuntimeData = new ACDataElement("Batch");

        /// <summary>
        /// Workflow data of no batch.
        /// </summary>
        public ACWorkflowData()
        {
            ErrorText = "";
        }

        /// <summary>
        /// Reads the batch, its class's modules, the states, the sites and the custom storage. The
        /// next module is the one after the current process when the process changes, else the current one.
        /// </summary>
        internal static ACWorkflowData Load(KdoDatabase oDatabase, int nBatchID, bool bProcessChange, int nCurrentProcess, out int nBatchClassID)
        {
            ACWorkflowData oData = new ACWorkflowData();
            oData.m_nBatchID = nBatchID;
            IKdoRecordset oBatch = Query(oDatabase, "procWFGetBatch", "BatchID", nBatchID);
            // A missing batch stops the load with ArgumentException before any other query runs.
            if (oBatch.EOF) throw new ArgumentException("No batch " + nBatchID, nameof(nBatchID));
            nBatchClassID = oBatch.get_FieldValueLong("BatchClassID");
            oData.BatchType = oBatch.get_FieldValueLong("BatchType");
            oData.Recalled = oBatch.get_FieldValueLong("Recalled") != 0;
            int nCreationSiteID = oBatch.get_FieldValueLong("CreationSiteID");
            int nSiteID = oBatch.get_FieldValueLong("SiteID");
            oData.m_oRuntimeData["Name"] = oBatch.get_FieldValueString("Name");
            oData.m_oRuntimeData["BatchClassName"] = oBatch.get_FieldValueString("BatchClassName");
            oData.m_oSetupData["Name"] = oBatch.get_FieldValueString("BatchClassName");

            // Maps each SiteID to its site object so the creation, current and module default
            // sites can be resolved from IDs; a later row with the same SiteID replaces the map
            // entry, but both rows stay in m_oSites.
            Dictionary<int, IACWorkflowSite> oSitesByID = new Dictionary<int, IACWorkflowSite>();
            for (IKdoRecordset oSite = Query(oDatabase, "procWFGetSites"); !oSite.EOF; oSite.MoveNext())
            {
                IACWorkflowSite oNewSite = new ACWorkflowSite(oSite.get_FieldValueString("GUID"), oSite.get_FieldValueString("Name"));
                oSitesByID[oSite.get_FieldValueLong("SiteID")] = oNewSite;
                oData.m_oSites.Add(oNewSite);
                if (oSite.get_FieldValueLong("IsCentral") != 0) oData.m_oCentralSites.Add(oNewSite);
            }
            // An ID with no site row leaves that site null, so NextSite can start null too.
            oSitesByID.TryGetValue(nCreationSiteID, out oData.m_oCreationSite);
            oSitesByID.TryGetValue(nSiteID, out oData.m_oCurrentSite);
            oData.NextSite = oData.m_oCurrentSite;

            for (IKdoRecordset oState = Query(oDatabase, "procWFGetStates"); !oState.EOF; oState.MoveNext())
                oData.m_oStates.Add(new ACWorkflowState(oState.get_FieldValueString("Name"), oState.get_FieldValueLong("StateID")));
            // The first state in query order is the default next state, or null when there are no
            // states.
            oData.NextState = oData.m_oStates.FirstOrDefault();

            for (IKdoRecordset oModule = Query(oDatabase, "procWFGetModules", "BatchClassID", nBatchClassID); !oModule.EOF; oModule.MoveNext())
            {
                oSitesByID.TryGetValue(oModule.get_FieldValueLong("DefaultSiteID"), out IACWorkflowSite oDefaultSite);
                oData.m_oModules.Add(new ACWorkflowModule(oModule.get_FieldValueString("ModuleID"), oModule.get_FieldValueString("Name"),
                    oDefaultSite, oModule.get_FieldValueLong("QueueID"), oModule.get_FieldValueLong("ProcessID")));
            }
            // Example: modules with processes 10, 20 and 30 and current 20 give index 1, so with a
            // process change the next module is 30 and without one it is 20. Current 30 with a
            // change gives null. A current process not in the class gives index -1, so a change
            // picks the first module and no change leaves both null.
            int nCurrent = oData.m_oModules.FindIndex(o => o.ProcessID == nCurrentProcess);
            oData.CurrentModule = nCurrent < 0 ? null : oData.m_oModules[nCurrent];
            oData.NextModule = !bProcessChange ? oData.CurrentModule : nCurrent + 1 < oData.m_oModules.Count ? oData.m_oModules[nCurrent + 1] : null;

            // Class storage goes into the setup tree as one BatchClassCustomStorageString child
            // per row, with Name and Value attributes; batch storage goes into the dictionary the
            // indexer uses.
            ACDataElement oClassStorage = oData.m_oSetupData.AddChild("BatchClassCustomStorageStrings");
            for (IKdoRecordset oValue = Query(oDatabase, "procWFGetBatchClassStorage", "BatchClassID", nBatchClassID); !oValue.EOF; oValue.MoveNext())
            {
                ACDataElement oString = oClassStorage.AddChild("BatchClassCustomStorageString");
                oString["Name"] = oValue.get_FieldValueString("Name");
                oString["Value"] = oValue.get_FieldValueString("Value");
            }
            for (IKdoRecordset oValue = Query(oDatabase, "procWFGetBatchStorage", "BatchID", nBatchID); !oValue.EOF; oValue.MoveNext())
                oData.m_oStorage[oValue.get_FieldValueString("Name")] = oValue.get_FieldValueString("Value");
            return oData;
        }

        /// <summary>
        /// Writes the custom storage strings the agents set and the access they granted.
        /// </summary>
        internal void Save(KdoDatabase oDatabase)
        {
            // Each changed name is written once with its final value, however many times it was
            // set.
            foreach (string strName in m_oChangedStorage)
                Execute(oDatabase, "procWFSetBatchStorage", "BatchID", m_nBatchID, "Name", strName, "Value", m_oStorage[strName]);
            foreach (KeyValuePair<string, string> oGrant in m_oGrants)
                Execute(oDatabase, "procWFGrantBatchAccess", "BatchID", m_nBatchID, "Kind", oGrant.Key, "Name", oGrant.Value);
        }

        /// <summary>
        /// The array holds name and value pairs in turn, each added as a parameter of the stored
        /// procedure command; Query opens a recordset on it and Execute runs it without one.
        /// </summary>
        private static KdoCommand Command(KdoDatabase oDatabase, string strProcedure, object[] aoNamesAndValues)
        {
            KdoCommand oCommand = oDatabase.GetNewCommand(strProcedure, CommandType.kdoCmdStoredProcedure);
            for (int i = 0; i < aoNamesAndValues.Length; i += 2)
                oCommand.AddParameter((string)aoNamesAndValues[i], aoNamesAndValues[i + 1], 0);
            return oCommand;
        }

        internal static IKdoRecordset Query(KdoDatabase oDatabase, string strProcedure, params object[] aoNamesAndValues)
        {
            return Command(oDatabase, strProcedure, aoNamesAndValues).OpenRecordset();
        }

        private static void Execute(KdoDatabase oDatabase, string strProcedure, params object[] aoNamesAndValues)
        {
            Command(oDatabase, strProcedure, aoNamesAndValues).Execute(false);
        }

        /// <summary>
        /// The batch class: attribute Name, child BatchClassCustomStorageStrings.
        /// </summary>
        public IACDataElement ExtractSetupACDataElement(int lHints) => m_oSetupData;

        /// <summary>
        /// The batch: attributes Name and BatchClassName.
        /// </summary>
        public IACDataElement ExtractRuntimeACDataElement(int lHints) => m_oRuntimeData;

        /// <summary>
        /// Each read builds a new collection over a copy of the list, so what an agent holds
        /// doesn't change with later reads or with Dispose.
        /// </summary>
        public IACWorkflowStates PossibleStates => new ACWorkflowStates(m_oStates);

        public IACWorkflowState NextState { get; set; }

        public IACWorkflowModules PossibleModules => new ACWorkflowModules(m_oModules);

        public IACWorkflowCentralSites PossibleCentralSites => new ACWorkflowCentralSites(m_oCentralSites);

        public IACWorkflowModule CurrentModule { get; private set; }

        public IACWorkflowModule NextModule { get; set; }

        public int BatchType { get; private set; }

        public int ErrorCode { get; set; }

        public string ErrorText { get; set; }

        /// <summary>
        /// A zero length string when the batch holds no value of that name.
        /// </summary>
        public string this[string strName]
        {
            // Reading an unknown name gives an empty string; writes store null as an empty string
            // and mark the name changed even when the value is unchanged.
            get => m_oStorage.TryGetValue(strName, out string strValue) ? strValue : "";
            set
            {
                m_oStorage[strName] = value ?? "";
                m_oChangedStorage.Add(strName);
            }
        }

        /// <summary>
        /// CentralSite is the first central site row, and RescanSite resolves to the creation site.
        /// </summary>
        public IACWorkflowSites AvailableRemoteSites => new ACWorkflowSites(m_oSites, m_oCentralSites.FirstOrDefault(), m_oCreationSite, m_oCurrentSite);

        public IACWorkflowSite NextSite { get; set; }

        public bool Recalled { get; private set; }

        /// <summary>
        /// The product key's ServicePack value, 0 when there is none.
        /// </summary>
        public short ServicePackVersion
        {
            get
            {
                using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(cm_strProductKey))
                {
                    // A missing key leaves oKey null, so the default empty string fails to parse
                    // and 0 is returned; the same happens with a value that isn't a number in the
                    // short range.
                    short.TryParse(Convert.ToString(oKey?.GetValue("ServicePack", "")), out short nServicePack);
                    return nServicePack;
                }
            }
        }

        /// <summary>
        /// Setting a grant property never replaces an earlier one: each assignment adds a grant
        /// whose kind is the property's name.
        /// </summary>
        public string GrantUserAccessToBatch { set => m_oGrants.Add(new KeyValuePair<string, string>(nameof(GrantUserAccessToBatch), value)); }

        public string GrantUserAccessToBatch2 { set => m_oGrants.Add(new KeyValuePair<string, string>(nameof(GrantUserAccessToBatch2), value)); }

        public string GrantGroupAccessToBatch { set => m_oGrants.Add(new KeyValuePair<string, string>(nameof(GrantGroupAccessToBatch), value)); }

        public string GrantGroupAccessToBatch2 { set => m_oGrants.Add(new KeyValuePair<string, string>(nameof(GrantGroupAccessToBatch2), value)); }

        /// <summary>
        /// The batch moves to that central site.
        /// </summary>
        public void UseAlternateCentralSite(IACWorkflowSite oSite)
        {
            // The controller reports NextSite's GUID and name, so this routes the batch to oSite;
            // null leaves empty strings there.
            NextSite = oSite;
        }

        public void SendSnmpNotification(string strMessage)
        {
            System.Diagnostics.Trace.WriteLine("SNMP: " + strMessage);
        }

        /// <summary>
        /// Clears the loaded lists; storage, grants and the data trees stay as they are.
        /// </summary>
        public void Dispose()
        {
            m_oStates.Clear();
            m_oModules.Clear();
            m_oSites.Clear();
            m_oCentralSites.Clear();
        }
    }
}
