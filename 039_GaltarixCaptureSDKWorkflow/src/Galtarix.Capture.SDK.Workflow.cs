namespace Galtarix.Capture.SDK.Workflow
{
    using System;

    /// <summary>
    /// Represents a workflow agent
    /// </summary>
    public interface IACWorkflowAgent
    {
        /// <summary>
        /// This method processes the workflow
        /// </summary>
        void ProcessWorkflow(ref IACWorkflowData oWorkflowData);
    }

    /// <summary>
    /// Collection containing all dispatching sites available
    /// </summary>
    public interface IACWorkflowCentralSites : System.Collections.IEnumerable, IDisposable
    {
        /// <summary>
        /// Number of sites in the collection
        /// </summary>
        int Count { get; }

        /// <summary>
        /// Get access to the specified site
        /// </summary>        
        IACWorkflowSite this[object vntIndexKey] { get; }
    }

    /// <summary>
    /// Represents all workflow data
    /// </summary>
    public interface IACWorkflowData : IDisposable
    {
        /// <summary>
        /// Gets the setup data element
        /// </summary>
        Galtarix.Capture.SDK.Data.IACDataElement ExtractSetupACDataElement(int lHints);

        /// <summary>
        /// Gets the runtime data element
        /// </summary>
        Galtarix.Capture.SDK.Data.IACDataElement ExtractRuntimeACDataElement(int lHints);

        /// <summary>
        /// Gets all possible states to which the current batch can change
        /// </summary>
        IACWorkflowStates PossibleStates { get; }

        /// <summary>
        /// Controls the next state for the current batch
        /// </summary>
        IACWorkflowState NextState { get; set; }

        /// <summary>
        /// Gets all modules that can process the current batch
        /// </summary>
        IACWorkflowModules PossibleModules { get; }

        /// <summary>
        /// Returns all dispatching sites available
        /// </summary>
        IACWorkflowCentralSites PossibleCentralSites { get; }

        /// <summary>
        /// Returns the module which the batch currently exits
        /// </summary>
        IACWorkflowModule CurrentModule { get; }

        /// <summary>
        /// Controls the next module that the batch will move to
        /// </summary>
        IACWorkflowModule NextModule { get; set; }

        /// <summary>
        /// Gets the batch type
        /// </summary>
        int BatchType { get; }

        /// <summary>
        /// Controls the error code
        /// </summary>
        int ErrorCode { get; set; }

        /// <summary>
        /// Controls the error text
        /// </summary>
        string ErrorText { get; set; }

        /// <summary>
        /// Controls the batch level storage string
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("BatchCustomStorageString")]
        string this[string strName] { get; set; }

        /// <summary>
        /// Returns the sites available to the current workflow agent 
        /// </summary>
        IACWorkflowSites AvailableRemoteSites { get; }

        /// <summary>
        /// Controls the next site that the batch will move to
        /// </summary>
        IACWorkflowSite NextSite { get; set; }

        /// <summary>
        /// Checks if the batch being processed has been recalled to a module
        /// </summary>
        bool Recalled { get; }

        /// <summary>
        /// Gets the service pack version number.
        /// <para><b>NOTE:</b> This is the version of the Galtarix Capture that the workflow agent is running on</para>
        /// </summary>
        short ServicePackVersion { get; }

        /// <summary>
        /// Controls the providing of batch access to the provided user
        /// </summary>
        string GrantUserAccessToBatch { set; }

        /// <summary>
        /// Controls the providing of batch access to the provided user
        /// </summary>
        string GrantUserAccessToBatch2 { set; }

        /// <summary>
        /// Controls the providing of batch access to the provided group
        /// </summary>
        string GrantGroupAccessToBatch { set; }

        /// <summary>
        /// Controls the providing of batch access to the provided group
        /// </summary>
        string GrantGroupAccessToBatch2 { set; }

        /// <summary>
        /// Controls that automatic setting of the current site to a new site
        /// </summary>
        void UseAlternateCentralSite(IACWorkflowSite oSite);

        /// <summary>
        /// Sends an SNMP notification consisting of a string message
        /// </summary>
        void SendSnmpNotification(string strMessage);
    }

    /// <summary>
    /// Represents a module on a KCUB system
    /// </summary>
    public interface IACWorkflowModule
    {
        /// <summary>
        /// Returns the module name
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Returns the module ID
        /// </summary>
        string ID { get; }

        /// <summary>
        /// The default site where batches in this module are created
        /// </summary>
        IACWorkflowSite DefaultSite { get; }

        /// <summary>
        /// Returns the queue ID
        /// </summary>
        int QueueID { get; }

        /// <summary>
        /// Returns the process ID
        /// </summary>
        int ProcessID { get; }
    }

    /// <summary>
    /// Collection containing the modules on a remote site
    /// </summary>
    public interface IACWorkflowModules : System.Collections.IEnumerable
    {
        /// <summary>
        /// Get access to the specified module
        /// </summary>        
        IACWorkflowModule this[object vntIndexKey] { get; }

        /// <summary>
        /// Returns the number of modules in the collection
        /// </summary>
        int Count { get; }
    }

    /// <summary>
    /// Represents a site on a KCUB system
    /// </summary>
    public interface IACWorkflowSite
    {
        /// <summary>
        /// Returns the GUID of the site
        /// </summary>
        string SiteGUID { get; }

        /// <summary>
        /// Returns the name of the site
        /// </summary>
        string Name { get; }
    }

    /// <summary>
    /// Collection containing all sites on a KCUB system
    /// </summary>
    public interface IACWorkflowSites : System.Collections.IEnumerable, IDisposable
    {
        /// <summary>
        /// Get access to the specified site
        /// </summary>   
        IACWorkflowSite this[object vntIndexKey] { get; }

        /// <summary>
        /// Number of sites in the collection
        /// </summary>
        int Count { get; }

        /// <summary>
        /// Returns the central site
        /// </summary>
        IACWorkflowSite CentralSite { get; }
        
        /// <summary>
        /// Returns the batch creation site
        /// </summary>
        IACWorkflowSite BatchCreationSite { get; }
        
        /// <summary>
        /// Returns the site where the current batch is located
        /// </summary>
        IACWorkflowSite CurrentSite { get; }
        
        /// <summary>
        /// Returns the rescan site
        /// </summary>
        IACWorkflowSite RescanSite { get; }
    }

    /// <summary>
    /// Represents a state that a batch can be in
    /// </summary>
    public interface IACWorkflowState
    {
        /// <summary>
        /// Returns the  name of the workflow state
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Returns the ID of the workflow state
        /// </summary>
        int StateID { get; }
    }

    /// <summary>
    /// Collection containing all workflow states
    /// </summary>
    public interface IACWorkflowStates : System.Collections.IEnumerable, IDisposable
    {
        /// <summary>
        /// Get access to the specified state        
        /// </summary>   
        IACWorkflowState this[object vntIndexKey] { get; }

        /// <summary>
        /// Number of states in the collection
        /// </summary>
        int Count { get; }
    }
}
