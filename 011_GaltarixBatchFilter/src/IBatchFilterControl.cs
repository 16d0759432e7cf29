namespace Galtarix.BatchFilter
{
    /// <summary>
    /// Because this is a dual interface, early-bound COM clients call through the vtable and depend
    /// on the order of these members, while late-bound clients call by DispId. Keeping the Guid,
    /// the member order and every DispId unchanged keeps existing hosts working. New members belong
    /// at the end with a DispId not used below. The DispIds are not contiguous (11, 13 to 21, 40 to
    /// 42, 50, 60 to 67), so only the shown numbers are taken.
    /// </summary>
    [System.Runtime.InteropServices.Guid("F48B6D75-56E2-4880-B666-4B547AD2F3F8")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)]
    public interface IBatchFilterControl
    {
        // Call this method first to initialize the class
        // Inputs
        //  filterCriteriaXML - XML describing the filter criteria
        //  bBatchFieldsAllowed - true if batch fields are allowed to be used in the filter critera, false otherwise
        //  bQueueAllowed - true of queue is allowed to be used in the filter criteria, false if it is not
        [System.Runtime.InteropServices.DispId(11)]
        void Initialize(string filterCriteriaXML, bool bBatchFieldsAllowed, bool bQueueAllowed);

        // Call this method when the user has completed editing the criteria, to get the new criteria as a XML string.
        //
        // Returns
        //  A string containing the filter criteria in XML format.  If there are no filter criteria, then the string will be empty.
        [System.Runtime.InteropServices.DispId(13)]
        string GetFilterCriteriaXML();

        // Get the filtering enabled state
        //
        // Returns 
        //  true if filtering is enabled, false if it is not
        [System.Runtime.InteropServices.DispId(14)]
        bool GetFilteringEnabled();

        // Get whether filtering on batch fields is enabled
        //
        // Returns 
        //  true if filtering on batch fields is enabled, false if it is not
        [System.Runtime.InteropServices.DispId(15)]
        bool GetFilteringOnBatchFields();

        // Set whether batch fields are allowed in the filter criteria
        //
        // Inputs
        //  bAllowed - true if batch fields are to be allowed, false if not
        [System.Runtime.InteropServices.DispId(16)]
        void SetBatchFieldsAllowed(bool bAllowed);

        // This method is used to set the list of batch statuses that will appear
        //  in the "Status" dropdown within the filter criteria in the UI.
        //
        // Inputs
        //  keys - an array of integers representing the key used to identify each batch status.  There must be one key for each status value.
        //  values - an array of strings representing the textual batch statuses that appear in the UI.  There must be one value for each key
        [System.Runtime.InteropServices.DispId(17)]
        void SetStatusItems(int[] keys, string[] values);

        // This method is used to set the list of queues that will appear
        //  in the "Queue" dropdown within the filter criteria in the UI.
        //
        // Inputs
        //  keys - an array of integers representing the key used to identify each queue.  There must be one key for each queue value.
        //  values - an array of strings representing the textual queues that appear in the UI.  There must be one value for each key
        [System.Runtime.InteropServices.DispId(18)]
        void SetQueueItems(int[] keys, string[] values);

        // This method is used to set the list of batch field names that will appear
        //  in the "Batch Field" dropdown within the filter criteria in the UI.
        //
        // Inputs
        //  names - an array of strings with the batch field names
        [System.Runtime.InteropServices.DispId(19)]
        void SetBatchFieldNameItems(string[] names);

        // This method is used to set the list of Batch Class names that will appear
        //  in the "Batch Class" dropdown within the filter criteria in the UI.
        //
        // Inputs
        //  names - an array of strings with the Batch Class names
        [System.Runtime.InteropServices.DispId(20)]
        void SetBatchClassNameItems(string[] names);

        // Call this method in response to a BatchFieldValueChanged event.
        //
        // Inputs
        //  values an array of strings containing the determined batch field values
        [System.Runtime.InteropServices.DispId(21)]
        void SetBatchFieldValues(string[] values);

        // Optional
        //
        // Call this method to set the size of the control.  This method should only be used when the control is displayed not in dialog mode.
        //
        // Inputs
        //  width - the new width of the control
        //  height - the new height of the control
        [System.Runtime.InteropServices.DispId(40)]
        void SetSize(int width, int height);

        // Optional
        //
        // A method to set the control's background color.  The default is SystemColors.ControlLightLight
        //
        // Inputs
        //  color - a A 32-bit signed integer in OLE_COLOR format having the form 0x00bbggrr which represents the hexadecimal value of the selected color.
        [System.Runtime.InteropServices.DispId(41)]
        void SetBackgroundColor(int color);

        // Optional
        //
        // A method to set the control's foreground color.  The default is SystemColors.ControlText
        //
        // Inputs
        //  color - a A 32-bit signed integer in OLE_COLOR format having the form 0x00bbggrr which represents the hexadecimal value of the selected color.
        [System.Runtime.InteropServices.DispId(42)]
        void SetForegroundColor(int color);

        // Optional 
        // This method is used to set the criteria entry layout in the UI.
        //
        // Inputs
        //  layoutNumber - a number indicating which display layout to use in the UI. 0 = Horizontal Order The user will enter criteria from left to right accross the screen until the space for criteria entry is filled. Then the user will continue on the next row. 1 = Vertical Order The user will enter criteria from top to bottom in a vertical column, until filling all of the criteria enties.
        [System.Runtime.InteropServices.DispId(50)]
        void SetDisplayLayout(int layoutNumber);

        // Optional
        //
        // In case an error happens while loading the initial criteria, use this method query whether such an error occurred
        //
        // Returns
        //   true if an error occurred while loading the criteria, false if none occurred
        [System.Runtime.InteropServices.DispId(60)]
        bool GetErrorLoadingCriteria();

        // Optional
        //
        // Call this when processing the WM_KEYDOWN/WM_KEYUP/WM_CHAR windows messages. This method will check if the key is supported for scrolling, and if so will call the control's
        // method to scroll the control appripriately. 
        //
        // Inputs 
        //   nKeyCode is a key code
        // 
        // Returns 
        //   true if the key code is recognized and handled, false if not
        [System.Runtime.InteropServices.DispId(61)]
        bool HandleScrollKeys(int nKeyCode);

        // Optional
        //
        // Set the Batch Filter to have default focus within its contained controls.
        [System.Runtime.InteropServices.DispId(62)]
        void SetDefautFocus();

        // Optional
        //
        // Go through each of the filter item rows and adjust their layout so that they are aligned correctly.
        [System.Runtime.InteropServices.DispId(63)]
        void AdjustFilterRowsLayout();

        // Call this method to fill in the dropdown in the Stored Filter Criteria section of the UI with the list of filter names. If none of the filters are being used elsewhere
        // such as any batch class level, then the first one will be selected as the current stored filter profile to use when restoring the saved filter criteria.
        // Each string should be the name of a filter with the form "ActiveRoleName/FilterProfileName"
        [System.Runtime.InteropServices.DispId(64)]
        void SetBatchFilterColl(string[] values);

        // Call this method to fill in the value of the Current Stored Filter in the UI with a name indicated the currently selected Stored Filter Criteria.
        // Inputs
        //   strCurrentUser = the user who's stored filter criteria list is being used
        //   strCurrentProfile = the name of the stored filter which should be set as the currently selected profile
        [System.Runtime.InteropServices.DispId(65)]
        void SetCurrentFilterProfile(string strCurrentUser, string strCurrentProfile);

        // Call this method before the control is ready to be displayed, including before initializing the control, passing in true. This method should be called again after the
        // control has been displayed, and passed a value of false, to indicate that future actions are to be treateded as user actions and not first time actions.
        // Inputs
        //   bIsFirstTime = true to indicate that this is before we are ready to display the control and initialize it. false to indicate it is no longer the first time we are
        // doing these actions, and any resulting events are the result of user actions.
        [System.Runtime.InteropServices.DispId(66)]
        void SetFisrtLoading(bool bIsFirstTime);

        // Call this method to indicate whether the user interface should include capabilities to use stored filter criteria profiles or not.
        // Inputs
        //   bEnable = true or false indicating whether the UI should include stored filter criteria profiles or not.
        [System.Runtime.InteropServices.DispId(67)]
        void SetEnableBatchFilterProfiles(bool bEnable);
    }


    // This interface is used for the Control's COM events. The events will be registered in the class' attributes since COM events can
    //  not be defined programmatically.
    [System.Runtime.InteropServices.Guid("25DB3F04-48DF-478A-A5C4-0CC13D33C576")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface IBatchFilterControlEvents
    {
        /// <summary>
        /// The events interface is IDispatch-only, so a host's sink is matched by DispId, not by
        /// position or name. Renumbering an event or changing its signature stops existing sinks
        /// from receiving it without any compile error on the host side.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        void ApplyButtonClicked();

        /// <summary>
        /// OK and Cancel are separate events from Apply (DispId 1). A host that has to react to
        /// accepted criteria needs to handle both Apply and OK. It then reads the result through
        /// GetFilterCriteriaXML, which returns an empty string when no criteria are set.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        void OKButtonClicked();

        /// <summary>
        /// A host handling this event should not call GetFilterCriteriaXML. No event carries the
        /// criteria themselves, so reading them here would pick up the edits the user is backing
        /// out of.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        void CancelButtonClicked();

        /// <summary>
        /// The int argument is marshalled to the sink as a 32-bit integer. Widening or changing its
        /// type changes the IDispatch signature that registered sinks expect.
        /// </summary>
        [System.Runtime.InteropServices.DispId(4)]
        void HelpButtonClicked(int ID);

        /// <summary>
        /// Asks the host for the values of the named batch field. The only shown way to hand them
        /// back is IBatchFilterControl.SetBatchFieldValues, which takes a plain string array with
        /// no field name. The values therefore belong to whichever field this event last asked
        /// about.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        void GetBatchFieldValues(string batchFieldName);

        // Method to indicate filter changed
        [System.Runtime.InteropServices.DispId(6)]
        void FilterChanged();

        // Method to save the current filter criteria in a stored filter criteria profile of the given name
        [System.Runtime.InteropServices.DispId(7)]
        void SaveFilterProfile(string strProfileName);

        // Method to select the current filter profile and load the properties of it into the UI
        [System.Runtime.InteropServices.DispId(8)]
        void GetFilterProfile(string strProfileName);

        // Method to delete the given filter profile
        [System.Runtime.InteropServices.DispId(9)]
        void DeleteFilterProfile(string strProfileName);

        // Method to update the current filter profile
        [System.Runtime.InteropServices.DispId(10)]
        void SetCurrentFilterID(string strProfileName);

        // Method to set the current filter profile to none
        [System.Runtime.InteropServices.DispId(11)]
        void ClearCurrentFilterProfile();
    }
}
