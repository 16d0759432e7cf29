namespace Galtarix.BatchFilter
{
	using System;
	using System.IO;
	using System.Xml;
	using System.Xml.Serialization;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Drawing;
	using System.Threading;
	using System.Windows.Forms;
	using System.Runtime.InteropServices;
	using Galtarix.RENLETEC.Configuration;
	using Galtarix.BatchFilter.Properties;

	/// 
	/// Summary description for BatchFilterControl.
	/// 
	[ComVisible(true)]
	[Guid("0BC381DF-12D1-46DE-9F6F-6BFE41AEE765")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComSourceInterfaces(typeof(IBatchFilterControlEvents))]
	public class BatchFilterControl : UserControl, IBatchFilterControl
	{

		#region Event handlers
		public EventHandler OnApplyEventHandler;

		public EventHandler OnSaveFilterProfileEventHandler;

		public EventHandler OnSetCurrentFilterIDEventHandler;

		public EventHandler OnClearCurrentFilterIDEventHandler;

		public EventHandler OnGetFilterProfileEventHandler;

		public EventHandler OnDeleteFilterProfileEventHandler;

		/// <summary>
		/// The EventHandler field is raised first, then the COM event; the other On*Event methods
		/// keep the same order.
		/// </summary>
		private void OnApplyEvent(BatchFilterControlEventArgs e)
		{
			if (OnApplyEventHandler != null)
			{
				OnApplyEventHandler(this, e);
			}

			if (ApplyButtonClicked != null)
			{
				ApplyButtonClicked();
			}

			// Apply is disabled after both handlers run, overriding any handler that enabled it.
			btnApply.Enabled = false;
		}

		private void OnSaveFilterProfileEvent(BatchFilterControlEventArgs e)
		{
			if (OnSaveFilterProfileEventHandler != null)
			{
				OnSaveFilterProfileEventHandler(this, e);
			}

			if (SaveFilterProfile != null)
			{
				SaveFilterProfile(e.strFilterProfileID);
			}
		}

		private void OnSetCurrentFilterIDEvent(BatchFilterControlEventArgs e)
		{
			if (OnSetCurrentFilterIDEventHandler != null)
			{
				OnSetCurrentFilterIDEventHandler(this, e);
			}

			if (SetCurrentFilterID != null)
			{
				SetCurrentFilterID(e.strFilterProfileID);
			}

		}

		private void OnClearCurrentFilterIDEvent(BatchFilterControlEventArgs e)
		{
			if (OnClearCurrentFilterIDEventHandler != null)
			{
				OnClearCurrentFilterIDEventHandler(this, e);
			}

			if (ClearCurrentFilterProfile != null)
			{
				ClearCurrentFilterProfile();
			}
		}

		private void OnGetFilterProfileEvent(BatchFilterControlEventArgs e)
		{
			if (OnGetFilterProfileEventHandler != null)
			{
				OnGetFilterProfileEventHandler(this, e);
			}

			if (GetFilterProfile != null)
			{
				GetFilterProfile(e.strFilterProfileID);
			}
		}

		private void OnDeleteFilterProfileEvent(BatchFilterControlEventArgs e)
		{
			if (OnDeleteFilterProfileEventHandler != null)
			{
				OnDeleteFilterProfileEventHandler(this, e);
			}

			if (DeleteFilterProfile != null)
			{
				DeleteFilterProfile(e.strFilterProfileID);
			}
		}

		/// <summary>
		/// The delegate types stay out of COM; COM hosts receive the events through
		/// IBatchFilterControlEvents, matched by name.
		/// </summary>
		[ComVisible(false)]
		public delegate void ApplyButtonClickedHandler();
		public event ApplyButtonClickedHandler ApplyButtonClicked;

		[ComVisible(false)]
		public delegate void OKButtonClickedHandler();
		public event OKButtonClickedHandler OKButtonClicked;

		[ComVisible(false)]
		public delegate void CancelButtonClickedHandler();
		public event CancelButtonClickedHandler CancelButtonClicked;

		// The decimal value of the enumeration values must match the order of Help IDs
		public enum HelpContext
		{
			Unknown = 0,
			MainWindow = 1,
			BatchClasses = 2
		}

		[ComVisible(false)]
		public delegate void HelpButtonClickedHandler(int ID);
		public event HelpButtonClickedHandler HelpButtonClicked;
		#endregion

		#region Data objects
		/// <summary>
		/// SetBatchFieldValues writes this, and OnRetrieveBatchValuesEventHandler reads it.
		/// </summary>
		private static volatile string[] s_BatchFieldValues = new string[0];

		private bool m_bDataIsDirty = false;
		private bool m_bHasFilterDataButNotSave = false;

		private List<FilterCriteriaRowControl> m_oCriteriaRowList = new List<FilterCriteriaRowControl>();

		private string m_strProfleUser;
		private string m_strCurrentFilterID;
		#endregion

		#region Control properties

		private bool m_batchFieldEnabled = false;
		private bool m_bErrorLoadingCriteria = false;
		private bool m_bCriteriaBtnEntered = false;
		private bool m_bCriteriaBtnClickedWhenNotEntered = false;

		private bool m_bEnableBatchFilterProfiles = true;

		private int m_iLayout = 0;

		private bool m_bSuppressChangeNotifications = false;
		/// <summary>
		/// This is false while a selected profile loads, so change notifications leave the profile
		/// list alone.
		/// </summary>
		private bool m_bIsDataChangable = true;
		/// <summary>
		/// This stays null until SetBatchFilterColl is first called; NotifyFilterChanged keeps
		/// Apply disabled while it is null.
		/// </summary>
		private string[] m_strFilterProfiles = null;

		public string FilterCriteriaXml
		{
			get
			{
				return GetXml();
			}

			set
			{
				SetXml(value);
			}
		}

		public bool FilteringEnabled
		{
			get
			{
				return enableFiltering.Checked;
			}

			set
			{
				enableFiltering.Checked = value;
			}
		}

		public bool FilteringOnBatchFields
		{
			get
			{
				// This is false whenever the checkbox is off, even when batch field rows exist.
				return FilteringEnabled && GetIsFilteringOnBatchFields();
			}
		}

		private bool GetIsFilteringOnBatchFields()
		{
			bool ret = false;

			foreach (FilterCriteriaRowControl oRowControl in m_oCriteriaRowList)
			{
				// The result is true when at least one row filters on a batch field, and false
				// when there are no rows.
				ret |= oRowControl.FilterCriteria.IsBatchField;
			}

			return ret;
		}

		public bool BatchFieldEnabled
		{
			get
			{
				return m_batchFieldEnabled;
			}
			set
			{
				m_batchFieldEnabled = value;
			}
		}
		//
		// Colors
		//
		public Color BackgroundColor
		{
			get
			{
				return BackColor;
			}
			set
			{
				SetBackgroundColor(this, value);
			}
		}


		/// 
		///   Debug Property to force Foreground Color
		/// 
		public Color ForegroundColor
		{
			get
			{
				return ForeColor;
			}
			set
			{
				SetForegroundColor(this, value);
			}
		}

		public bool ErrorLoadingCriteria
		{
			get
			{
				return m_bErrorLoadingCriteria;
			}
			set
			{
				m_bErrorLoadingCriteria = value;
			}
		}

		/// 
		/// Gets or sets whether batch fields are allowed
		/// 
		public bool BatchFieldsAllowed
		{
			get { return CriteriaMgr.Instance.BatchFieldsAllowed; }
			set { CriteriaMgr.Instance.BatchFieldsAllowed = value; }
		}


		/// 
		/// Gets or sets whether queue parameter is allowed.
		/// 
		public bool QueueAllowed
		{
			get { return CriteriaMgr.Instance.QueueAllowed; }
			set { CriteriaMgr.Instance.QueueAllowed = value; }
		}
		#endregion

		#region Components
		private CustomPanel criteriaPanel2;
		private Button btnAdd;
		private Button btnApply;
		private Panel bottomPanel;
		private ContextMenuStrip primaryCriteriaContextMenuStrip;
		private ToolStripMenuItem batchNameToolStripMenuItem;
		private ToolStripMenuItem batchClassToolStripMenuItem;
		private ToolStripMenuItem queueToolStripMenuItem;
		private ToolStripMenuItem statusToolStripMenuItem;
		private ToolStripMenuItem priorityToolStripMenuItem;
		private ToolStripMenuItem hasErrorToolStripMenuItem;
		private ToolStripMenuItem stationIDToolStripMenuItem;
		private ToolStripMenuItem batchCreationDatetimeToolStripMenuItem;
		private ToolStripMenuItem batchFieldToolStripMenuItem;
		private CheckBox enableFiltering;
		private Button buttonRemoveAll;
		private ToolStripMenuItem scanStationIDToolStripMenuItem;
		private ToolStripMenuItem scanUserToolStripMenuItem;
		private Button buttonHelp;
		private Button buttonCancel;
		private Button buttonOK;
		private ComboBox cmbFilteringProfiles;
		private Button btnSave;
		private Button btnDelete;
		#endregion

		#region FilterCriteriaList (nested class)
		/// 
		/// This class is the serializable list of filter criteria.  It is intended to only be used by the BatchFilterControl class.
		/// 
		[Serializable]
		public class FilterCriteriaList
		{
			/// 
			/// Gets or sets the serializable list of filter criteria.
			/// 
			[XmlElement(Type = typeof(FilterCriteria), ElementName = "FilterCriteria")]
			public System.Collections.ArrayList CriteriaList
			{
				// Items must be FilterCriteria, since the XmlElement attribute declares only that
				// type. Each item becomes a FilterCriteria element directly under the root.
				get { return m_CriteriaList; }
				set { m_CriteriaList = value; }
			}

			private System.Collections.ArrayList m_CriteriaList = new System.Collections.ArrayList();

			private bool m_FilteringEnabled;

			/// 
			/// Gets or sets the flag which indicates whether or not the filtering is enabled.
			/// 
			[XmlElement(Type = typeof(Boolean), ElementName = "FilteringEnabled")]
			public bool FilteringEnabled
			{
				get { return m_FilteringEnabled; }
				set { m_FilteringEnabled = value; }
			}

			/// 
			/// Serializes this data in this class to a string.
			/// 
			/// The flags in this object in string form.
			public string ToXmlString()
			{
				string strData = string.Empty;

				// StringWriter reports UTF-16, so the XML declaration says utf-16.
				using (StringWriter strWriter = new StringWriter())
				using (XmlTextWriter txtWriter = new XmlTextWriter(strWriter))
				{
					XmlSerializer serializer = new XmlSerializer(typeof(FilterCriteriaList));
					serializer.Serialize(txtWriter, this);

					strData = strWriter.ToString();
				}

				return strData;
			}
		}
		#endregion

		#region BatchFilterControlEventArgs (nested class)
		/// 
		/// Event arguments which carry the filter profile ID.
		/// 
		public class BatchFilterControlEventArgs : EventArgs
		{
			public string strFilterProfileID;

			public BatchFilterControlEventArgs()
			{
			}
		}
		#endregion

		#region Constructors
		/// 
		/// Default constructor.
		/// 
		public BatchFilterControl()
		{
			// Set AscentInfo the UI Language of the application
			// In UI elements (such as menu items, message boxes, forms, tabs, etc.)
			// All text displays in the DisplayLanguage
			AscentInfo.SetThreadUILanguage(Thread.CurrentThread);

			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// This reference is static, so with several controls the rows refer to the one
			// constructed last. CriteriaMgr is reached through a single Instance shared by all
			// controls, as are the flags set through BatchFieldsAllowed and QueueAllowed.
			FilterCriteriaRowControl.BatchFilterControlRef = this;
			CriteriaMgr.Instance.Initialize();
		}
		#endregion

		#region COM Methods
		/// <summary>
		/// This runs at COM registration, after the CLSID key exists, and opens that key for
		/// writing.
		/// </summary>
		[ComRegisterFunction]
		private static void ComRegister(System.Type t)
		{
			String keyname = @"CLSID\" + t.GUID.ToString("B");
			using (Microsoft.Win32.RegistryKey regKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(@"CLSID\" + t.GUID.ToString("B"), true))
			{
				// put it in the Control category, so the Toolbox will let you open it. 
				using (Microsoft.Win32.RegistryKey componentCategory = regKey.CreateSubKey("Control"))
				{
				}

				// without this, Describe (or misc stuff stays grey) 
				using (Microsoft.Win32.RegistryKey typeLibKey = regKey.CreateSubKey("TypeLib"))
				{
					Guid typelibGuid = Marshal.GetTypeLibGuidForAssembly(t.Assembly);
					typeLibKey.SetValue("", typelibGuid.ToString("B"));
				}

				using (Microsoft.Win32.RegistryKey miscStatusKey = regKey.CreateSubKey("MiscStatus"))
				{
					miscStatusKey.SetValue("", "131473");
				}

				// this may not be necessary. 
				Microsoft.Win32.RegistryKey inprocServerKey = null;
				// InprocServer32 is rewritten only when the key already exists; it then points at
				// mscoree.dll in the system directory.
				inprocServerKey = regKey.OpenSubKey("InprocServer32", true);
				if (inprocServerKey != null)
				{
					const string mscoree = @"\mscoree.dll";
					inprocServerKey.SetValue(null, System.Environment.SystemDirectory + mscoree);
				}

				using (Microsoft.Win32.RegistryKey versionKey = regKey.CreateSubKey("Version"))
				{
					int major, minor;
					Marshal.GetTypeLibVersionForAssembly(t.Assembly, out major, out minor);
					// For example, major 1 and minor 0 is stored as "1.0".
					versionKey.SetValue("", major + "." + minor);
				}
			}
		}


		[ComUnregisterFunction]
		private static void ComUnregister(System.Type t)
		{
			// This removes the whole CLSID key together with every subkey written in ComRegister.
			Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(@"CLSID\" + t.GUID.ToString("B"));
		}
		#endregion

		#region Public Methods
		/// 
		/// Initializes the control to an initial state.
		/// 
		/// An XML string which represents all of the criteria for filtering.
		/// Allow Batch Fields
		///  Allow QueueParameter
		public void Initialize(string filterCriteriaXML, bool bBatchFieldsAllowed, bool bQueueAllowed)
		{
			//
			// Suppress change notifications while the criteria are loaded.
			//
			m_bSuppressChangeNotifications = true;

			// These flags are set before the XML so they are in force while its rows load.
			// Existing rows are kept, because SetXml only adds rows.
			BatchFieldsAllowed = bBatchFieldsAllowed;
			QueueAllowed = bQueueAllowed;
			FilterCriteriaXml = filterCriteriaXML;

			m_bSuppressChangeNotifications = false;

			// On a partial load, FilterChanged is raised with the dirty flag clear. Save follows
			// the profile setting and Apply stays off.
			if (ErrorLoadingCriteria)
			{
				NotifyFilterChanged();
				btnSave.Enabled = m_bEnableBatchFilterProfiles;
				btnApply.Enabled = false;
			}
			else
			{
				btnSave.Enabled = false;
			}

			//
			// Clean the dirty flag
			//
			m_bDataIsDirty = false;
		}

		/// 
		/// Sets the filter criteria status items.
		/// 
		/// Key/Value pair where the key is the display text and the value is the key.
		public void SetStatusItems(List<KeyValuePair<string, int>> items)
		{
			FilterCriteriaRowControl.SetStatusItems(items);
		}

		/// 
		/// Sets the filter criteria queue items.
		/// 
		/// Key/Value pair where the key is the display text and the value is the key.
		public void SetQueueItems(List<KeyValuePair<string, int>> items)
		{
			FilterCriteriaRowControl.SetQueueItems(items);
		}

		/// 
		/// Sets the filter criteria batch field names.
		/// 
		/// A list of batch field names.
		public void SetBatchFieldNameItems(List<string> items)
		{
			FilterCriteriaRowControl.SetBatchFieldNameItems(items);
		}

		///   
		/// Sets the batch class names.
		///  
		///A list of Batch Class names
		public void SetBatchClassNameItems(List<string> items)
		{
			FilterCriteriaRowControl.SetBatchClassNameItems(items);
		}

		/// 
		/// Set values with strings
		/// 
		/// List of values
		public void SetBatchFieldValues(List<string> items)
		{
		}

		/// 
		/// Sets the foreground color of the control.
		/// 
		/// The control's new color.
		private void SetForegroundColor(Control control, Color color)
		{
		}

		/// 
		/// Sets the background color of the control.
		/// 
		/// The control's new color.
		private void SetBackgroundColor(Control control, Color color)
		{
			control.BackColor = color;

		}
		#endregion

		#region Helper Methods
		/// 
		/// Serializes this object into a string.
		/// 
		/// XML representation of this object
		private string GetXml()
		{
			string strXmlFilterCriteria = string.Empty;

			// With no rows an empty string is returned, so the checkbox state is not saved. SetXml
			// treats that string as "change nothing".
			if (m_oCriteriaRowList.Count == 0)
			{
				return strXmlFilterCriteria;
			}

			FilterCriteriaList oFilterCriteriaList = new FilterCriteriaList();
			foreach (FilterCriteriaRowControl oRowControl in m_oCriteriaRowList)
			{
				oFilterCriteriaList.CriteriaList.Add(oRowControl.FilterCriteria);
			}

			oFilterCriteriaList.FilteringEnabled = FilteringEnabled;

			strXmlFilterCriteria = oFilterCriteriaList.ToXmlString();
			return strXmlFilterCriteria;
		}

		/// 
		/// Initializes this object from the specified XML.
		/// 
		///XML representation of this object
		private void SetXml(string strXML)
		{
			// A null or empty string leaves the current rows and the checkbox untouched.
			if (!String.IsNullOrEmpty(strXML))
			{
				bool bXmlDocumentIsValid = true;

				FilterCriteriaList oFilterCriteriaList = new FilterCriteriaList();

				using (StringReader strReader = new StringReader(strXML))
				{
					XmlSerializer listSerializer = new XmlSerializer(typeof(FilterCriteriaList));

					try
					{
						oFilterCriteriaList = (FilterCriteriaList)listSerializer.Deserialize(strReader);
					}
					catch (InvalidOperationException) // Filter Criteria File is invalid.
					{
						bXmlDocumentIsValid = false;
					}
				}

				// This is reset only after parsing, so on invalid XML the flag stays false and no
				// rows change. Loaded rows are appended to any already shown; they do not replace
				// them.
				ErrorLoadingCriteria = false;
				if (bXmlDocumentIsValid)
				{
					foreach (FilterCriteria oCriteria in oFilterCriteriaList.CriteriaList)
					{
						var row = AddNewCriteriaRow(oCriteria);
						if (row == null || row.ErrorLoadingCriteria)
						{
							ErrorLoadingCriteria = true;
						}
					}
					// This is set after the rows because each added row forces the checkbox on; it
					// restores the saved state.
					FilteringEnabled = oFilterCriteriaList.FilteringEnabled;
				}
			}
		}

		/// 
		/// Adds a new criteria row for the given primary criteria name.
		/// 
		/// The name of the primary criteria.
		/// The new row, or null if it could not be added.
		private FilterCriteriaRowControl AddNewCriteriaRow(string strPrimaryCriteria)
		{
			FilterCriteria oCriteria = new FilterCriteria(strPrimaryCriteria);
			return AddNewCriteriaRow(oCriteria);
		}

		/// 
		/// Adds a new criteria row for the given criteria.
		/// 
		/// The criteria to display in the row.
		/// The new row, or null if it could not be added.
		private FilterCriteriaRowControl AddNewCriteriaRow(FilterCriteria oCriteria)
		{
			FilterCriteriaRowControl oNewRow = null;

			// This returns null when CriteriaMgr refuses the type or the row fails to load. A
			// failed row hands its type back to CriteriaMgr and leaves the row list as it was.
			if (CriteriaMgr.Instance.UseCriteriaType(oCriteria.Type))
			{
				FilterCriteriaRowControl oRow = new FilterCriteriaRowControl(oCriteria);
				oRow.Location = new Point(3, 3);
				// The row is added before IndexOf, so the index is that of the new last row.
				m_oCriteriaRowList.Add(oRow);
				int iRowIndex = m_oCriteriaRowList.IndexOf(oRow);
				oRow.FilterCriteria = oCriteria;

				//
				// Place the row below the previous one.
				//
				if (iRowIndex > 0)
				{
					FilterCriteriaRowControl oPreviousRow = m_oCriteriaRowList[iRowIndex - 1];
					if (oPreviousRow != null)
					{
						// Rows stack one pixel apart: a previous row with Bottom 40 puts this one
						// at Top 41, with the same Left.
						int iTop = oPreviousRow.Bottom + 1;
						int iLeft = oPreviousRow.Left;
						oRow.Location = new Point(iLeft, iTop);
					}
				}

				if (!oRow.ErrorLoadingCriteria)
				{
					criteriaPanel2.Controls.Add(oRow);
					oRow.OnRemoveEventHandler += new FilterCriteriaRowControl.RemoveEventHandler(OnRowRemoveEventHandler);
					oRow.OnRetrieveBatchValuesEventHandler += new FilterCriteriaRowControl.RetrieveBatchValuesEventHandler(OnRetrieveBatchValuesEventHandler);
					// Any row that loads switches filtering on. The checkbox event then fires
					// NotifyFilterChanged(true) if this changed it.
					FilteringEnabled = true;
					oNewRow = oRow;
				}
				else
				{
					CriteriaMgr.Instance.FreeCriteriaType(oCriteria.Type);
					m_oCriteriaRowList.RemoveAt(iRowIndex);
					oNewRow = null;
				}
			}

			if (oNewRow != null)
			{
				buttonRemoveAll.Enabled = true;
			}

			return oNewRow;
		}
		#endregion

		#region GUI Event Handlers
		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			// A second click on Add closes the open menu rather than reopening it.
			if (!m_bCriteriaBtnClickedWhenNotEntered)
			{
				if (primaryCriteriaContextMenuStrip.Visible)
				{
					primaryCriteriaContextMenuStrip.Close();
				}
				else
				{
					UpdateContextMenu();
					primaryCriteriaContextMenuStrip.Show(btnAdd, new Point(btnAdd.ClientRectangle.Left, btnAdd.ClientRectangle.Bottom));
				}
			}
		}

		/// 
		/// Updates the Add context menu with the items for which the criterion isnt available.
		/// 
		private void UpdateContextMenu()
		{
			ToolStripItemCollection collection = primaryCriteriaContextMenuStrip.Items;

			string[] availableTypes = CriteriaMgr.Instance.AvailableTypeNames;

			foreach (ToolStripItem item in collection)
			{
				// Menu text, stripped of '&' and of the localized accelerator form, must equal a
				// name in AvailableTypeNames exactly, or the item stays hidden.
				var name = item.Text.Replace("&", "");
				name = BatchFilterUtility.ReplaceLocalizedAccelerator(name);
				
				if (((System.Collections.IList)availableTypes).Contains(name))
				{
					item.Visible = true;
				}
				else
				{
					item.Visible = false;
				}
			}
		}

		private void primaryCriteriaContextMenuStrip_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
		{
			if (e != null)
			{
				// The raw item text becomes the criteria name.
				FilterCriteriaRowControl row = AddNewCriteriaRow(e.ClickedItem.Text);

				// Add is disabled once every type is in use; removing a row turns it back on.
				if (CriteriaMgr.Instance.AvailableTypeNames.Length == 0)
				{
					btnAdd.Enabled = false;
				}

				if (row != null)
				{
					criteriaPanel2.ScrollControlIntoView(row);
					row.Refresh();
					m_bDataIsDirty = true;
					NotifyFilterChanged();
					
				}
			}
		}
		#endregion

		#region Control Event Handlers
		/// 
		/// Handles the event when a criteria filter row was requesting to be removed.
		/// 
		/// The sender of the event.
		/// The event arguements.
		private void OnRowRemoveEventHandler(object sender, FilterCriteriaRowControl.FilterCriteriaRowEventArgs e)
		{
			// The row's type is handed back to CriteriaMgr so the Add menu offers it again.
			FilterCriteriaRowControl oSender = (FilterCriteriaRowControl)sender;

			//
			// Make the 'Add' button is enabled since we removed a row.
			//
			CriteriaMgr.Instance.FreeCriteriaType(oSender.FilterCriteria.Type);
			btnAdd.Enabled = true;

			//
			// Get the index of this control and make sure it is valid.
			//
			int iRowIndex = m_oCriteriaRowList.IndexOf(oSender);
			if (iRowIndex >= 0)
			{
				//
				// Revert the row to the default location
				//
				Point oLocation = new Point(3, 3);

				//
				// Remove the row from the display/data lists.
				//
				criteriaPanel2.Controls.Remove(oSender);
				m_oCriteriaRowList.RemoveAt(iRowIndex);

				// Now remove our handler for the click and delete events.
				oSender.OnRemoveEventHandler -= new FilterCriteriaRowControl.RemoveEventHandler(OnRowRemoveEventHandler);
				// A new delegate over the same method and target compares equal, so this removes
				// the handler added in AddNewCriteriaRow.
				oSender.OnRetrieveBatchValuesEventHandler -= new FilterCriteriaRowControl.RetrieveBatchValuesEventHandler(OnRetrieveBatchValuesEventHandler);

				//
				// Move all 'lower' rows up one postition.
				//
				if (iRowIndex > 0 && iRowIndex < m_oCriteriaRowList.Count)
				{
					// After RemoveAt, the row at iRowIndex is the one that followed the removed
					// row. Relayout starts one pixel below the row before it, or at (3,3) when the
					// first row was removed.
					FilterCriteriaRowControl oPreviousRow = m_oCriteriaRowList[iRowIndex - 1];
					oLocation.Y = oPreviousRow.Bottom + 1;
				}

				for (int ii = iRowIndex; ii < m_oCriteriaRowList.Count; ii++)
				{
					FilterCriteriaRowControl oRow = m_oCriteriaRowList[ii];
					oRow.Location = new Point(oLocation.X, oLocation.Y);
					oLocation.Y = oRow.Bottom + 1;
				}

				if (m_oCriteriaRowList.Count == 0)
				{
					//
					// If all of the rows are gone uncheck the 'Enable Filtering' checkbox
					//
					FilteringEnabled = false;
				}
			}

			//Remove All button is only enable if there is a least one Filter Criterion in the set.
			buttonRemoveAll.Enabled = m_oCriteriaRowList.Count == 0 ? false : true;
			m_bDataIsDirty = true;
			NotifyFilterChanged();

			// The criteria no longer match a listed profile, so the list is emptied; the drop-down
			// refills it from the cached names.
			cmbFilteringProfiles.Items.Clear();
		}


		[ComVisible(false)]
		public delegate void GetBatchFieldValuesHandler(string batchFieldName);
		public event GetBatchFieldValuesHandler GetBatchFieldValues;

		/// 
		/// Handles the event when a control needs values of a batch field.
		/// 
		/// The sender of this event.
		/// The event arguments which include the field name.
		/// An array of strings in case the control needs options to be added in the control
		private string[] OnRetrieveBatchValuesEventHandler(object sender, FilterCriteriaRowControl.RetrieveBatchValuesEventArgs e)
		{
			FilterCriteriaRowControl oSender = (FilterCriteriaRowControl)sender;

			// The host answers GetBatchFieldValues by calling SetBatchFieldValues, which stores
			// into this static field, and the return below reads it back. The host must therefore
			// call back synchronously inside the event. With no subscriber, or no callback, the
			// row gets the empty array set here. The field is static, so every instance shares it.
			s_BatchFieldValues = new string[] { };

			if (GetBatchFieldValues != null)
			{
				GetBatchFieldValues(oSender.FilterCriteria.BatchField);
			}

			return s_BatchFieldValues;
		}

		private void enableFiltering_CheckedChanged(object sender, EventArgs e)
		{
			// Every toggle counts as a manual change, including those made in code when rows are
			// added or removed.
			NotifyFilterChanged(true);
		}
		#endregion

		#region FilterChanged Connection Point

		[ComVisible(false)]
		public delegate void FilterChangedHandler();
		public event FilterChangedHandler FilterChanged;
		#endregion

		#region Profiles Add
		[ComVisible(false)]
		public delegate void SaveFilterProfileHandler(string strProfileName);
		public event SaveFilterProfileHandler SaveFilterProfile;

		[ComVisible(false)]
		public delegate void GetFilterProfileHandler(string strProfileName);
		public event GetFilterProfileHandler GetFilterProfile;

		[ComVisible(false)]
		public delegate void DeleteFilterProfileHandler(string strProfileName);
		public event DeleteFilterProfileHandler DeleteFilterProfile;

		[ComVisible(false)]
		public delegate void SetCurrentFilterIDHandler(string strProfileName);
		public event SetCurrentFilterIDHandler SetCurrentFilterID;

		[ComVisible(false)]
		public delegate void ClearCurrentFilterIDHandler();
		public event ClearCurrentFilterIDHandler ClearCurrentFilterProfile;

		[ComVisible(false)]
		public delegate void RevertFilterProfileHandler();
		public event RevertFilterProfileHandler RevertFilterProfile;
		#endregion

		#region Debug functions

		#region Heterogeneous Interface
		/// 
		/// Sets the size of a control used by the callee.
		/// 
		public void SetSize(int width, int height)
		{
			Size = new System.Drawing.Size(width, height);
		}

		/// 
		/// Debug to set foreground color with variant
		/// 
		public void SetForegroundColor(int color)
		{
			// FromWin32 reads 0x00BBGGRR, so 0x0000FF gives red and 0xFF0000 gives blue.
			ForegroundColor = System.Drawing.ColorTranslator.FromWin32(color);
		}

		/// 
		/// Debug to set background color with variant
		/// 
		public void SetBackgroundColor(int color)
		{
			BackgroundColor = System.Drawing.ColorTranslator.FromWin32(color);
		}

		/// 
		/// Indicates if filtering is enabled.
		/// 
		/// True if filtering is enabled.
		public bool GetFilteringEnabled()
		{
			return FilteringEnabled;
		}

		/// 
		/// Indicates if filtering is Error loading criteria.
		/// 
		/// True if there was an error loading the criteria.
		public bool GetErrorLoadingCriteria()
		{
			return ErrorLoadingCriteria;
		}

		/// 
		/// Indicates if we are filtering on batch fields
		/// 
		/// True if batch fields were added as parameters.
		public bool GetFilteringOnBatchFields()
		{
			return FilteringOnBatchFields;
		}

		/// 
		/// Gets the Xml string of filter criteria.
		/// 
		/// The Xml representation of filter criteria.
		public string GetFilterCriteriaXML()
		{
			return FilterCriteriaXml;
		}

		/// 
		/// Sets whether batch field parameter is allowed.
		/// 
		/// Set this to true if batch fields could be selected as a filter criterion.
		public void SetBatchFieldsAllowed(bool bBatchFieldsAllowed)
		{
			BatchFieldsAllowed = bBatchFieldsAllowed;
		}
		#endregion

		/// 
		/// Sets the batch field name items.
		/// 
		/// A list of batch field names.
		public void SetBatchFieldNameItems(string[] batchFieldNames)
		{
			List<string> oBatchFieldsList = new List<string>();

			for (int i = 0; i < batchFieldNames.Length; i++)
			{
				oBatchFieldsList.Add(batchFieldNames[i]);
			}

			SetBatchFieldNameItems(oBatchFieldsList);
		}

		/// 
		/// Sets the batch class name items.
		/// 
		/// A list of batch class names.
		public void SetBatchClassNameItems(string[] batchClassNames)
		{
			List<string> oBatchClassNameList = new List<string>();

			for (int i = 0; i < batchClassNames.Length; i++)
			{
				oBatchClassNameList.Add(batchClassNames[i]);
			}

			SetBatchClassNameItems(oBatchClassNameList);
		}

		/// 
		/// Sets the batch field values.
		/// 
		/// A list of batch field values.
		public void SetBatchFieldValues(string[] batchFieldValues)
		{
			s_BatchFieldValues = batchFieldValues;
		}

		/// 
		/// Sets the queue items.
		/// 
		/// A list keys.
		/// A list of values.
		public void SetQueueItems(int[] keys, string[] values)
		{
			List<KeyValuePair<string, int>> oItems = new List<KeyValuePair<string, int>>();

			// values must be at least as long as keys. Each value is display text paired with the
			// key at the same index, and extra values are ignored.
			for (int i = 0; i < keys.Length; i++)
			{
				oItems.Add(new KeyValuePair<string, int>(values[i], keys[i]));
			}

			SetQueueItems(oItems);
		}

		/// 
		/// Sets the status items .
		/// 
		/// A list keys.
		/// A list of values.
		public void SetStatusItems(int[] keys, string[] values)
		{
			List<KeyValuePair<string, int>> oItems = new List<KeyValuePair<string, int>>();

			// This uses the same pairing as SetQueueItems(int[], string[]).
			for (int i = 0; i < keys.Length; i++)
			{
				oItems.Add(new KeyValuePair<string, int>(values[i], keys[i]));
			}

			SetStatusItems(oItems);
		}

		/// 
		/// This function is only used in the  NewRelease project 
		/// for displaying batch filter control with diferent layout
		/// 
		/// This value determine which layout this control should be displayed
		public void SetDisplayLayout(int layoutNumber)
		{
			//for lock the first assigning
			if (0 != m_iLayout)
				return;

			// Only the first non-zero layout takes effect; later calls return early. A non-zero
			// value outside 1 to 3 also locks the layout without moving any button.
			m_iLayout = layoutNumber;

			switch (layoutNumber)
			{
				// Apply takes the place of OK, and Help the place of Cancel.
				case 1:
					btnApply.Visible = true;
					btnApply.Location = buttonOK.Location;
					buttonHelp.Location = buttonCancel.Location;
					buttonOK.Visible = false;
					buttonCancel.Visible = false;
					break;

				case 2:
					btnApply.Visible = false;
					buttonOK.Visible = true;
					buttonCancel.Visible = true;
					break;

				// Layout 3 hides Help as well.
				case 3:
					btnApply.Visible = false;
					buttonOK.Visible = false;
					buttonCancel.Visible = false;
					buttonHelp.Visible = false;
					break;
				default:
					//do nothing
					break;
			}
		}

		public delegate void RefreshControlCallback();

		private void RefreshControl()
		{
			Refresh();
		}
		#endregion

		private void RemoveAllCriteria()
		{
			//
			// Remove events and return all criteria
			//
			foreach (FilterCriteriaRowControl oRowControl in m_oCriteriaRowList)
			{
				// Each type goes back to CriteriaMgr so the Add menu offers it again.
				CriteriaMgr.Instance.FreeCriteriaType(oRowControl.FilterCriteria.Type);
				oRowControl.OnRemoveEventHandler -= new FilterCriteriaRowControl.RemoveEventHandler(OnRowRemoveEventHandler);
				oRowControl.OnRetrieveBatchValuesEventHandler -= new FilterCriteriaRowControl.RetrieveBatchValuesEventHandler(OnRetrieveBatchValuesEventHandler);
			}

			//
			// Clear the panel and list.
			//
			criteriaPanel2.Controls.Clear();
			m_oCriteriaRowList.Clear();

			btnAdd.Enabled = true;
			buttonRemoveAll.Enabled = false;

			//
			// Set the enable filter checkbox to false
			//
			FilteringEnabled = false;
			btnAdd.Focus();
			// This plain call clears the dirty flag; buttonRemoveAll_Click sets it again
			// afterward.
			NotifyFilterChanged();

			// Invoke needs the window handle to exist; on the UI thread it runs the refresh
			// synchronously.
			Invoke(new RefreshControlCallback(RefreshControl));
		}

		private void buttonRemoveAll_Click(object sender, EventArgs e)
		{
			if (MessageBox.Show(BatchFilter.Properties.Resources.RemoveAllConfirmMessage,
															BatchFilter.Properties.Resources.RemoveAllConfirmCaption,
															MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK)
			{
				RemoveAllCriteria();

				//Mark data as dirty
				m_bDataIsDirty = true;

				//Reset ComboBox preset list
				if (m_bIsDataChangable)
				{
					cmbFilteringProfiles.Items.Clear();
					btnApply.Enabled = true;
				}
			}
			else
			{
				buttonRemoveAll.Focus();
			}
		}

		private void btnAdd_MouseDown(object sender, MouseEventArgs e)
		{
			// When a press arrives with no MouseEnter before it, this is set, and btnAdd_Click
			// then ignores that click instead of toggling the menu.
			m_bCriteriaBtnClickedWhenNotEntered = m_bCriteriaBtnEntered ? false : true;
		}

		private void primaryCriteriaContextMenuStrip_Closing(object sender, ToolStripDropDownClosingEventArgs e)
		{
			if (m_bCriteriaBtnEntered)
			{
				// While the pointer is over Add, outside-click closes are cancelled so that
				// btnAdd_Click decides whether to close or reopen the menu.
				if (e.CloseReason == ToolStripDropDownCloseReason.AppClicked)
					e.Cancel = true;
			}
		}

		private void btnAdd_MouseEnter(object sender, EventArgs e)
		{
			m_bCriteriaBtnEntered = true;
		}

		private void btnAdd_MouseLeave(object sender, EventArgs e)
		{
			m_bCriteriaBtnEntered = false;
		}

		private void criteriaPanel2_MouseClick(object sender, MouseEventArgs e)
		{
			//without this, the criteriaPanel would get the focus when clicking on it, 
			//Because panel does not have tabIndex and cannot set focus.
			//Note: This may leads to behavior of focus
			Focus();
		}

		private void bottomPanel_MouseClick(object sender, MouseEventArgs e)
		{
			//without this, the bottomPanel would get the focus when clicking on it, 
			//Because panel does not have tabIndex and cannot set focus.
			//Note: This may leads to behavior of focus
			Focus();
		}

		private void labelTitleLabel_MouseClick(object sender, MouseEventArgs e)
		{
			//without this, the filtercriteriaRow would get the focus when clicking on it
			//Because label in this row does not have tabIndex and cannot set focus.
			//Note: This may leads to behavior of focus
			Focus();
		}

		public void Help(HelpContext context)
		{
			if (HelpButtonClicked != null)
				HelpButtonClicked((int)context);
		}

		private void buttonHelp_Click(object sender, EventArgs e)
		{
			Help(HelpContext.MainWindow);
		}

		private void buttonCancel_Click(object sender, EventArgs e)
		{
			if (CancelButtonClicked != null)
				CancelButtonClicked();
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			// The wheel is forwarded to the criteria panel so it scrolls wherever the control has
			// focus; the base handler is not called.
			criteriaPanel2.HandleMouseWheel(e);
		}

		/// 
		/// Handles keyboard scroll keys by passing them to child controls. 
		/// 
		public bool HandleScrollKeys(int nKeyCode)
		{
			// This returns false so a focused control directly inside a CustomPanel keeps its
			// arrow keys.
			if (ActiveControl != null && ActiveControl.Parent is CustomPanel)
			{
				return false;
			}

			const int nIncrement = 10;

			switch (nKeyCode)
			{
				case (int)Keys.Up:
					if (criteriaPanel2.VerticalScroll.Visible == true)
					{
						// AutoScrollPosition reads back negative but is set positive, hence the
						// negation. Scrolled 30 pixels down, it reads Y = -30, and Up sets 20.
						criteriaPanel2.AutoScrollPosition = new Point(-criteriaPanel2.AutoScrollPosition.X, -criteriaPanel2.AutoScrollPosition.Y - nIncrement);
						return true;
					}
					break;
				case (int)Keys.Down:
					if (criteriaPanel2.VerticalScroll.Visible == true)
					{
						criteriaPanel2.AutoScrollPosition = new Point(-criteriaPanel2.AutoScrollPosition.X, -criteriaPanel2.AutoScrollPosition.Y + nIncrement);
						return true;
					}
					break;
				case (int)Keys.Left:
					if (criteriaPanel2.HorizontalScroll.Visible == true)
					{
						criteriaPanel2.AutoScrollPosition = new Point(-criteriaPanel2.AutoScrollPosition.X - nIncrement, -criteriaPanel2.AutoScrollPosition.Y);
						return true;
					}
					break;
				case (int)Keys.Right:
					if (criteriaPanel2.HorizontalScroll.Visible == true)
					{
						criteriaPanel2.AutoScrollPosition = new Point(-criteriaPanel2.AutoScrollPosition.X + nIncrement, -criteriaPanel2.AutoScrollPosition.Y);
						return true;
					}
					break;
				default:
					break;
			}
			// False tells the caller the key was not used.
			return false;
		}

		/// 
		/// Sets the "default" focus to the most appropriate control
		/// 
		public void SetDefautFocus()
		{
			// Focus goes to Remove All when Add is disabled, as it is once every type is in use.
			Control oFocusControl = btnAdd.Enabled == true ? btnAdd : buttonRemoveAll;
			oFocusControl.Focus();
		}

		/// 
		/// Move currently focussed control into view if there are horizontal/veritical scroll bards. 
		/// 
		public void AdjustFilterRowsLayout()
		{
			//Try to force keep the focused control visible when we hide or unhide the serverparamater or username.
			//Not good enough because reset the Scrollbars property will affect the scroll after that
			if (ActiveControl is FilterCriteriaRowControl)
			{
				UserControl filterCriteriaRowControl = (UserControl)ActiveControl;
				Control criteriaControl = filterCriteriaRowControl.ActiveControl;

				// This scrolls the focused child of the focused row into view, not the row itself.
				criteriaPanel2.ScrollControlIntoView(criteriaControl);
			}
		}

		/// 
		/// Notifies the control that the filtering criteria changed.
		/// 
		/// True if the change was made manually and makes the data dirty.
		public void NotifyFilterChanged(bool bDirty = false)
		{
			// The dirty flag is overwritten with bDirty at the end, not OR-ed, so a plain call
			// clears it. Callers that need it set assign it after calling. Suppression covers only
			// the FilterChanged event and the Apply button; clearing the profile list and updating
			// Save run regardless.
			if (!m_bSuppressChangeNotifications)
			{
				if (FilterChanged != null)
				{
					FilterChanged();
				}


				// A null profile list means SetBatchFilterColl has not been called yet, and Apply
				// stays off. Otherwise the expression binds as (any profiles || was dirty) ? true
				// : bDirty, using the dirty flag from before this call. For example, no profiles,
				// not dirty and bDirty false leaves Apply disabled.
				if (m_strFilterProfiles != null)
				{
					//After no filter criteria selected then sart filter are disabled
					btnApply.Enabled = m_strFilterProfiles.Length > 0 || m_bDataIsDirty ? true : bDirty;
				}
				else
				{
					btnApply.Enabled = false;
				}
			}

			// Reset ComboBox preset list
			// If we changed the filter during the ApplyEvent procedure, 
			// we should not clear out the ComboBox item list.
			// Add another flag for manual modification. It may not be so accurate if somebody changes the filter by API 
			// or other components. 			
			if (bDirty && m_bIsDataChangable)
			{
				cmbFilteringProfiles.Items.Clear();
			}

			//Reset isSave flag
			if (m_oCriteriaRowList.Count == 0)
			{
				btnSave.Enabled = false;
			}
			else
			{
				btnSave.Enabled = m_bEnableBatchFilterProfiles;
			}

			//Reset dirty flag
			m_bDataIsDirty = bDirty;
		}

		private void btnApply_Click(object sender, EventArgs e)
		{
			BatchFilterControlEventArgs oBFCEventArgs = new BatchFilterControlEventArgs();
			// A selected profile is reported with SetCurrentFilterID before Apply; with no
			// selection, ClearCurrentFilterProfile follows Apply.
			if (cmbFilteringProfiles.SelectedIndex >= 0)
			{
				oBFCEventArgs.strFilterProfileID = cmbFilteringProfiles.Items[cmbFilteringProfiles.SelectedIndex].ToString();
				OnSetCurrentFilterIDEvent(oBFCEventArgs);
			}
			else
			{
				oBFCEventArgs.strFilterProfileID = "";
			}
			// The apply event carries no profile ID.
			OnApplyEvent(new BatchFilterControlEventArgs());
			m_bDataIsDirty = false;

			// Unselect all profiles
			if (oBFCEventArgs.strFilterProfileID == "")
			{
				OnClearCurrentFilterIDEvent(oBFCEventArgs);
			}
		}

		private void buttonOK_Click(object sender, EventArgs e)
		{
			// This is reset here. OKButtonClicked is skipped if the flag is true again after the
			// save event; the shown code sets it only when the save dialog in btnSave_Click is
			// cancelled.
			m_bHasFilterDataButNotSave = false;
			BatchFilterControlEventArgs oBFCEventArgs = new BatchFilterControlEventArgs();

			if (cmbFilteringProfiles.SelectedIndex >= 0)
			{
				oBFCEventArgs.strFilterProfileID = cmbFilteringProfiles.Items[cmbFilteringProfiles.SelectedIndex].ToString();
			}
			else
			{
				oBFCEventArgs.strFilterProfileID = "";
			}
			OnSaveFilterProfileEvent(oBFCEventArgs);

			// Update the CurrentBatchFilterID
			OnSetCurrentFilterIDEvent(oBFCEventArgs);
			// Trigger apply only when you have data ! 
			if (OKButtonClicked != null && !m_bHasFilterDataButNotSave)
			{

				OKButtonClicked();
				m_bDataIsDirty = false;
			}

			// Unselect all profiles
			if (oBFCEventArgs.strFilterProfileID == "")
			{
				OnClearCurrentFilterIDEvent(oBFCEventArgs);
			}
		}

		private void cmbFilteringProfiles_SelectedIndexChanged(object sender, EventArgs e)
		{
			BatchFilterControlEventArgs oBFCEventArgs = new BatchFilterControlEventArgs();
			oBFCEventArgs.strFilterProfileID = cmbFilteringProfiles.Items[cmbFilteringProfiles.SelectedIndex].ToString();
			//Test for empty selection.
			if (!oBFCEventArgs.strFilterProfileID.Equals(""))
			{
				// Criteria changes made while the profile loads raise NotifyFilterChanged(true).
				// Clearing this flag keeps them from emptying the combo box whose selection is
				// being handled. ErrorLoadingCriteria is read right after the event, so it
				// reflects a load done by the event's handler.
				m_bIsDataChangable = false;
				m_strCurrentFilterID = oBFCEventArgs.strFilterProfileID;
				// Rows are cleared first because SetXml appends rows to the ones already shown.
				RemoveAllCriteria();
				OnGetFilterProfileEvent(oBFCEventArgs);
				m_bIsDataChangable = true;
				if (ErrorLoadingCriteria)
				{
					btnSave.Enabled = false;
				}
			}
		}

		private void btnSave_Click(object sender, EventArgs e)
		{
			string strCurrentID = "";

			//Get current selected text
			if (cmbFilteringProfiles.SelectedIndex >= 0)
			{
				strCurrentID = cmbFilteringProfiles.Items[cmbFilteringProfiles.SelectedIndex].ToString();
			}
			else
			{
				strCurrentID = "";
			}
			// GetFilterProfiles returns null until SetBatchFilterColl is first called.
			SaveBatchFilterProfileForm oSaveBFPForm = new SaveBatchFilterProfileForm(m_strProfleUser, GetFilterProfiles(), strCurrentID);

			if (oSaveBFPForm.ShowDialog() == DialogResult.OK)
			{
				// An empty name from an accepted dialog raises nothing.
				if (!oSaveBFPForm.ProfileName.Equals(""))
				{
					BatchFilterControlEventArgs oBFCEventArgs = new BatchFilterControlEventArgs();
					oBFCEventArgs.strFilterProfileID = oSaveBFPForm.ProfileName;
					m_bDataIsDirty = false;
					OnSaveFilterProfileEvent(oBFCEventArgs);
				}
			}
			else
			{
				// buttonOK_Click reads this to skip OKButtonClicked.
				m_bHasFilterDataButNotSave = true;
			}
		}


		public void DeleteFilterProfileEvent(string strFilteProfileID)
		{

			BatchFilterControlEventArgs oBFCEventArgs = new BatchFilterControlEventArgs();
			oBFCEventArgs.strFilterProfileID = strFilteProfileID;
			OnDeleteFilterProfileEvent(oBFCEventArgs);
			// The delete dialog receives this as a callback; Apply is re-enabled after each
			// deletion.
			btnApply.Enabled = true;

		}

		private void btnDelete_Click(object sender, EventArgs e)
		{
			DeleteBatchFilterProfileForm oDelBFPForm = new DeleteBatchFilterProfileForm(m_strProfleUser, GetFilterProfiles(), m_strCurrentFilterID, DeleteFilterProfileEvent);
			oDelBFPForm.ShowDialog();
		}

		private string[] GetFilterProfiles()
		{
			return m_strFilterProfiles;
		}

		private void UpdateFilterIDsForUI(string[] strFilterProfiles)
		{
			// strFilterProfiles must not be null.
			cmbFilteringProfiles.Items.Clear();
			// Put profiles in the 'history' list
			foreach (string str in strFilterProfiles)
			{
				cmbFilteringProfiles.Items.Add(str);
			}

			int i = 0;
			// The cached array is rebuilt from the combo items, so it matches the list in content
			// and order.
			m_strFilterProfiles = new string[cmbFilteringProfiles.Items.Count];
			foreach (string str in cmbFilteringProfiles.Items)
			{
				m_strFilterProfiles[i] = str;
				i++;
			}

			//If Profile has not been saved before, disable delete button.
			if (m_strFilterProfiles.Length == 0)
			{
				btnDelete.Enabled = false;
			}
			else
			{
				btnDelete.Enabled = true;
			}
		}

		public void SetBatchFilterColl(string[] strFilterProfiles)
		{
			// Update the "History" list with profiles
			UpdateFilterIDsForUI(strFilterProfiles);
		}

		// For first time loading (no filter data), the apply button is disabled
		public void SetFisrtLoading(bool bIsFirstTime)
		{
			// True disables Apply and false enables it.
			btnApply.Enabled = bIsFirstTime == true ? false : true;
		}

		/// 
		/// For the batch navigator
		/// 
		public void SetEnableBatchFilterProfiles(bool bEnable)
		{
			m_bEnableBatchFilterProfiles = bEnable;
			cmbFilteringProfiles.Enabled = m_bEnableBatchFilterProfiles;
			// These lines can only turn Save and Delete off; NotifyFilterChanged and
			// UpdateFilterIDsForUI may turn them on again later.
			btnSave.Enabled = btnSave.Enabled && m_bEnableBatchFilterProfiles;
			btnDelete.Enabled = btnDelete.Enabled && m_bEnableBatchFilterProfiles;
		}


		private void UpdateCurrentInfor(string strCurrentUser, string strCurrentProfile)
		{
			// strCurrentProfile must not be null; an empty string means no current profile. When
			// the name is not found, iIndex ends equal to Items.Count, which takes the else
			// branch.
			int iIndex = 0;
			m_strProfleUser = strCurrentUser;
			m_strCurrentFilterID = strCurrentProfile;

			foreach (string str in cmbFilteringProfiles.Items)
			{
				if (str.Equals(strCurrentProfile))
				{
					break;
				}

				iIndex++;
			}

			if (iIndex >= 0 && iIndex < cmbFilteringProfiles.Items.Count)
			{
				// Setting a different index raises SelectedIndexChanged, which reloads that
				// profile through GetFilterProfile.
				cmbFilteringProfiles.SelectedIndex = iIndex;
			}
			else
			{
				//Delete button only can be clicked while there are data in the control, 
				//so just remove all criteria without any other operations
				if (!strCurrentProfile.Equals("") && cmbFilteringProfiles.Items.Count != 0)
				{
					//The Current filter profile has been delete and 
					//the remained filter criteria should be Removed(both data in Doc and UI)
					RemoveAllCriteria();
				}

				if (strCurrentProfile.Equals("") && m_oCriteriaRowList.Count != 0)
				{
					//delete unsaved profile case
					btnSave.Enabled = m_bEnableBatchFilterProfiles;
				}

				// The list is emptied here and refilled from the cached names on the next
				// drop-down.
				cmbFilteringProfiles.Items.Clear();
			}

			m_bIsDataChangable = true;
		}

		public void SetCurrentFilterProfile(string strCurrentUser, string strCurrentProfile)
		{
			// Update currentprofile ID of filter control UI
			UpdateCurrentInfor(strCurrentUser, strCurrentProfile);
		}

		private void cmbFilteringProfiles_DropDown(object sender, EventArgs e)
		{
			// Check whether need ID list update from document data here 
			if (cmbFilteringProfiles.Items.Count == 0 && m_strFilterProfiles != null)
			{
				// Items are emptied whenever criteria change by hand or the current profile is not
				// found, so they are rebuilt from the cache when the list opens.
				UpdateFilterIDsForUI(m_strFilterProfiles);
			}
		}

		private void cmbFilteringProfiles_DropDownClosed(object sender, EventArgs e)
		{

		}

		#region Component Designer generated code
		/// 
		/// Required designer variable.
		/// 
		private IContainer components;

		/// 
		/// Clean up any resources being used.
		/// 
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}

			base.Dispose(disposing);
		}

		/// 
		/// Supporting class to allow controls to receive OnMouseWheel events. 
		/// 
		/// No need to display this in the documentation
		/// 
		protected class CustomPanel : Panel
		{
			public CustomPanel()
				: base()
			{
			}

			/// 
			/// Causes the OnMouseWheel event to fire in this control.
			/// 
			public void HandleMouseWheel(MouseEventArgs e)
			{
				OnMouseWheel(e);
			}
		}

		/// 
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// 
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BatchFilterControl));
			this.criteriaPanel2 = new BatchFilterControl.CustomPanel();
			this.bottomPanel = new System.Windows.Forms.Panel();
			this.btnDelete = new System.Windows.Forms.Button();
			this.btnSave = new System.Windows.Forms.Button();
			this.cmbFilteringProfiles = new System.Windows.Forms.ComboBox();
			this.btnAdd = new System.Windows.Forms.Button();
			this.buttonRemoveAll = new System.Windows.Forms.Button();
			this.enableFiltering = new System.Windows.Forms.CheckBox();
			this.btnApply = new System.Windows.Forms.Button();
			this.buttonOK = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.buttonHelp = new System.Windows.Forms.Button();
			this.primaryCriteriaContextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.batchNameToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.batchClassToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.queueToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.statusToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.priorityToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.hasErrorToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.stationIDToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.batchCreationDatetimeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.scanStationIDToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.scanUserToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.batchFieldToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.bottomPanel.SuspendLayout();
			this.primaryCriteriaContextMenuStrip.SuspendLayout();
			this.SuspendLayout();
			// 
			// criteriaPanel2
			// 
			resources.ApplyResources(this.criteriaPanel2, "criteriaPanel2");
			this.criteriaPanel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.criteriaPanel2.Name = "criteriaPanel2";
			this.criteriaPanel2.MouseClick += new System.Windows.Forms.MouseEventHandler(this.criteriaPanel2_MouseClick);
			// 
			// bottomPanel
			// 
			this.bottomPanel.Controls.Add(this.btnAdd);
			this.bottomPanel.Controls.Add(this.buttonRemoveAll);
			this.bottomPanel.Controls.Add(this.enableFiltering);
			this.bottomPanel.Controls.Add(this.btnApply);
			this.bottomPanel.Controls.Add(this.buttonOK);
			this.bottomPanel.Controls.Add(this.buttonCancel);
			this.bottomPanel.Controls.Add(this.buttonHelp);
			this.bottomPanel.Controls.Add(this.cmbFilteringProfiles);
			this.bottomPanel.Controls.Add(this.btnSave);
			this.bottomPanel.Controls.Add(this.btnDelete);
			resources.ApplyResources(this.bottomPanel, "bottomPanel");
			this.bottomPanel.Name = "bottomPanel";
			this.bottomPanel.MouseClick += new System.Windows.Forms.MouseEventHandler(this.bottomPanel_MouseClick);
			// 
			// btnDelete
			// 
			this.btnDelete.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
			this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
			this.btnDelete.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this.btnDelete, "btnDelete");
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.UseVisualStyleBackColor = true;
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnSave
			// 
			this.btnSave.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
			this.btnSave.BackColor = System.Drawing.SystemColors.Control;
			this.btnSave.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this.btnSave, "btnSave");
			this.btnSave.Name = "btnSave";
			this.btnSave.UseVisualStyleBackColor = true;
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// cmbFilteringProfiles
			// 
			this.cmbFilteringProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbFilteringProfiles.FormattingEnabled = true;
			resources.ApplyResources(this.cmbFilteringProfiles, "cmbFilteringProfiles");
			this.cmbFilteringProfiles.Name = "cmbFilteringProfiles";
			this.cmbFilteringProfiles.DropDown += new System.EventHandler(this.cmbFilteringProfiles_DropDown);
			this.cmbFilteringProfiles.SelectedIndexChanged += new System.EventHandler(this.cmbFilteringProfiles_SelectedIndexChanged);
			this.cmbFilteringProfiles.DropDownClosed += new System.EventHandler(this.cmbFilteringProfiles_DropDownClosed);
			// 
			// btnAdd
			// 
			this.btnAdd.BackColor = System.Drawing.SystemColors.Control;
			this.btnAdd.ForeColor = System.Drawing.SystemColors.ControlText;
			this.btnAdd.Image = global::Galtarix.BatchFilter.Properties.Resources.sm_arrow;
			resources.ApplyResources(this.btnAdd, "btnAdd");
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.UseVisualStyleBackColor = true;
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			this.btnAdd.MouseDown += new System.Windows.Forms.MouseEventHandler(this.btnAdd_MouseDown);
			this.btnAdd.MouseEnter += new System.EventHandler(this.btnAdd_MouseEnter);
			this.btnAdd.MouseLeave += new System.EventHandler(this.btnAdd_MouseLeave);
			// 
			// buttonRemoveAll
			// 
			this.buttonRemoveAll.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
			this.buttonRemoveAll.BackColor = System.Drawing.SystemColors.Control;
			resources.ApplyResources(this.buttonRemoveAll, "buttonRemoveAll");
			this.buttonRemoveAll.ForeColor = System.Drawing.SystemColors.ControlText;
			this.buttonRemoveAll.Name = "buttonRemoveAll";
			this.buttonRemoveAll.UseVisualStyleBackColor = true;
			this.buttonRemoveAll.Click += new System.EventHandler(this.buttonRemoveAll_Click);
			// 
			// enableFiltering
			// 
			this.enableFiltering.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this.enableFiltering, "enableFiltering");
			this.enableFiltering.Name = "enableFiltering";
			this.enableFiltering.UseVisualStyleBackColor = true;
			this.enableFiltering.CheckedChanged += new System.EventHandler(this.enableFiltering_CheckedChanged);
			// 
			// btnApply
			// 
			this.btnApply.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
			this.btnApply.BackColor = System.Drawing.SystemColors.Control;
			resources.ApplyResources(this.btnApply, "btnApply");
			this.btnApply.ForeColor = System.Drawing.SystemColors.ControlText;
			this.btnApply.Name = "btnApply";
			this.btnApply.UseVisualStyleBackColor = true;
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// buttonOK
			// 
			this.buttonOK.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
			this.buttonOK.BackColor = System.Drawing.SystemColors.Control;
			this.buttonOK.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this.buttonOK, "buttonOK");
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.UseVisualStyleBackColor = true;
			this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
			this.buttonCancel.BackColor = System.Drawing.SystemColors.Control;
			this.buttonCancel.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this.buttonCancel, "buttonCancel");
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.UseVisualStyleBackColor = true;
			this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
			// 
			// buttonHelp
			// 
			this.buttonHelp.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
			this.buttonHelp.BackColor = System.Drawing.SystemColors.Control;
			this.buttonHelp.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this.buttonHelp, "buttonHelp");
			this.buttonHelp.Name = "buttonHelp";
			this.buttonHelp.UseVisualStyleBackColor = true;
			this.buttonHelp.Click += new System.EventHandler(this.buttonHelp_Click);
			// 
			// primaryCriteriaContextMenuStrip
			// 
			this.primaryCriteriaContextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.batchNameToolStripMenuItem,
            this.batchClassToolStripMenuItem,
            this.queueToolStripMenuItem,
            this.statusToolStripMenuItem,
            this.priorityToolStripMenuItem,
            this.hasErrorToolStripMenuItem,
            this.stationIDToolStripMenuItem,
            this.batchCreationDatetimeToolStripMenuItem,
            this.scanStationIDToolStripMenuItem,
            this.scanUserToolStripMenuItem,
            this.batchFieldToolStripMenuItem});
			this.primaryCriteriaContextMenuStrip.Name = "primaryCriteriaContextMenuStrip";
			resources.ApplyResources(this.primaryCriteriaContextMenuStrip, "primaryCriteriaContextMenuStrip");
			this.primaryCriteriaContextMenuStrip.Closing += new System.Windows.Forms.ToolStripDropDownClosingEventHandler(this.primaryCriteriaContextMenuStrip_Closing);
			this.primaryCriteriaContextMenuStrip.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.primaryCriteriaContextMenuStrip_ItemClicked);
			// 
			// batchNameToolStripMenuItem
			// 
			this.batchNameToolStripMenuItem.Name = "batchNameToolStripMenuItem";
			resources.ApplyResources(this.batchNameToolStripMenuItem, "batchNameToolStripMenuItem");
			// 
			// batchClassToolStripMenuItem
			// 
			this.batchClassToolStripMenuItem.Name = "batchClassToolStripMenuItem";
			resources.ApplyResources(this.batchClassToolStripMenuItem, "batchClassToolStripMenuItem");
			// 
			// queueToolStripMenuItem
			// 
			this.queueToolStripMenuItem.Name = "queueToolStripMenuItem";
			resources.ApplyResources(this.queueToolStripMenuItem, "queueToolStripMenuItem");
			// 
			// statusToolStripMenuItem
			// 
			this.statusToolStripMenuItem.Name = "statusToolStripMenuItem";
			resources.ApplyResources(this.statusToolStripMenuItem, "statusToolStripMenuItem");
			// 
			// priorityToolStripMenuItem
			// 
			this.priorityToolStripMenuItem.Name = "priorityToolStripMenuItem";
			resources.ApplyResources(this.priorityToolStripMenuItem, "priorityToolStripMenuItem");
			// 
			// hasErrorToolStripMenuItem
			// 
			this.hasErrorToolStripMenuItem.Name = "hasErrorToolStripMenuItem";
			resources.ApplyResources(this.hasErrorToolStripMenuItem, "hasErrorToolStripMenuItem");
			// 
			// stationIDToolStripMenuItem
			// 
			this.stationIDToolStripMenuItem.Name = "stationIDToolStripMenuItem";
			resources.ApplyResources(this.stationIDToolStripMenuItem, "stationIDToolStripMenuItem");
			// 
			// batchCreationDatetimeToolStripMenuItem
			// 
			this.batchCreationDatetimeToolStripMenuItem.Name = "batchCreationDatetimeToolStripMenuItem";
			resources.ApplyResources(this.batchCreationDatetimeToolStripMenuItem, "batchCreationDatetimeToolStripMenuItem");
			// 
			// scanStationIDToolStripMenuItem
			// 
			this.scanStationIDToolStripMenuItem.Name = "scanStationIDToolStripMenuItem";
			resources.ApplyResources(this.scanStationIDToolStripMenuItem, "scanStationIDToolStripMenuItem");
			// 
			// scanUserToolStripMenuItem
			// 
			this.scanUserToolStripMenuItem.Name = "scanUserToolStripMenuItem";
			resources.ApplyResources(this.scanUserToolStripMenuItem, "scanUserToolStripMenuItem");
			// 
			// batchFieldToolStripMenuItem
			// 
			this.batchFieldToolStripMenuItem.Name = "batchFieldToolStripMenuItem";
			resources.ApplyResources(this.batchFieldToolStripMenuItem, "batchFieldToolStripMenuItem");
			// 
			// $this
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.criteriaPanel2);
			this.Controls.Add(this.bottomPanel);
			this.Name = "BatchFilterControl";
			this.bottomPanel.ResumeLayout(false);
			this.primaryCriteriaContextMenuStrip.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
