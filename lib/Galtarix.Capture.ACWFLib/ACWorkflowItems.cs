using Galtarix.Capture.SDK.Workflow;

namespace Galtarix.Capture.ACWFLib
{
    /// <summary>
    /// A batch state (row of table WorkflowState).
    /// </summary>
    public class ACWorkflowState : IACWorkflowState
    {
        public ACWorkflowState(string strName, int nStateID)
        {
            Name = strName ?? "";
            StateID = nStateID;
        }

        public string Name { get; }
        public int StateID { get; }
    }

    /// <summary>
    /// A site (row of table RemoteSite).
    /// </summary>
    public class ACWorkflowSite : IACWorkflowSite
    {
        public ACWorkflowSite(string strSiteGUID, string strName)
        {
            SiteGUID = strSiteGUID ?? "";
            Name = strName ?? "";
        }

        public string SiteGUID { get; }
        public string Name { get; }
    }

    /// <summary>
    /// A module of the batch class's workflow (row of table BatchClassModule).
    /// </summary>
    public class ACWorkflowModule : IACWorkflowModule
    {
        public ACWorkflowModule() : this("", "", null, 0, 0)
        {
        }

        internal ACWorkflowModule(string strID, string strName, IACWorkflowSite oDefaultSite, int nQueueID, int nProcessID)
        {
            ID = strID;
            Name = strName;
            DefaultSite = oDefaultSite;
            QueueID = nQueueID;
            ProcessID = nProcessID;
        }

        public string Name { get; }
        public string ID { get; }
        public IACWorkflowSite DefaultSite { get; }
        public int QueueID { get; }
        public int ProcessID { get; }
    }
}
