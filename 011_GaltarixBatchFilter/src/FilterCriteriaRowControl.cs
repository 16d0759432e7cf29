/*
 * Shows one filter criterion as an editable row and writes every edit back into the same
 * FilterCriteria object. Setting FilterCriteria runs LoadCriteria, which fills the operator list
 * from FilterCriteria.GetOperators, shows the field list only for a batch field criterion, and
 * swaps in a value editor that CreateValueControl builds for the type. Editor changes reach
 * Editor_Changed, or ValueList_ItemCheck for the class list, which call StoreEditors and then tell
 * the shared BatchFilterControlRef that the filter changed. m_bLoading mutes those handlers while
 * LoadCriteria fills the editors. The static item lists are shared by every row and are read when
 * a row loads and stores, so lists set later reach only rows loaded afterwards; removing a row and
 * fetching field values are left to the subscribers of the two events.
 */
namespace Galtarix.BatchFilter
{
	using System;
	using System.Collections.Generic;
	using System.Drawing;
	using System.Globalization;
	using System.Windows.Forms;
	using Galtarix.BatchFilter.Properties;

	/// 
	/// One row of the batch filter: the criterion's name, for a batch field the field, the
	/// operator, the editor of the value and a Remove button. Edits go straight into the row's
	/// FilterCriteria.
	/// 
	public class FilterCriteriaRowControl : UserControl
	{
		#region Shared items
		/// <summary>
		/// Each item pairs a shown name with its key, and a criterion stores only the key as
		/// invariant text, so an item ("X", 3) is stored as "3".
		/// </summary>
		private static List<KeyValuePair<string, int>> s_oStatusItems = new List<KeyValuePair<string, int>>();
		private static List<KeyValuePair<string, int>> s_oQueueItems = new List<KeyValuePair<string, int>>();
		/// <summary>
		/// A criterion's BatchField is matched against these names by exact string.
		/// </summary>
		private static List<string> s_oBatchFieldNameItems = new List<string>();
		private static List<string> s_oBatchClassNameItems = new List<string>();
		/// <summary>
		/// Static, so every row in the process reports its edits to the same control.
		/// </summary>
		private static BatchFilterControl s_oBatchFilterControlRef;

		/// 
		/// The control whose rows these are; rows report their edits to it.
		/// 
		public static BatchFilterControl BatchFilterControlRef
		{
			get { return s_oBatchFilterControlRef; }
			set { s_oBatchFilterControlRef = value; }
		}

		/// <summary>
		/// Each setter copies the list it is given, so later changes to the caller's list do not
		/// reach the rows, and a null list throws from the List constructor.
		/// </summary>
		public static void SetStatusItems(List<KeyValuePair<string, int>> items)
		{
			s_oStatusItems = new List<KeyValuePair<string, int>>(items);
		}

		public static void SetQueueItems(List<KeyValuePair<string, int>> items)
		{
			s_oQueueItems = new List<KeyValuePair<string, int>>(items);
		}

		public static void SetBatchFieldNameItems(List<string> items)
		{
			s_oBatchFieldNameItems = new List<string>(items);
		}

		public static void SetBatchClassNameItems(List<string> items)
		{
			s_oBatchClassNameItems = new List<string>(items);
		}
		#endregion

		#region Events
		public class FilterCriteriaRowEventArgs : EventArgs
		{
		}

		public class RetrieveBatchValuesEventArgs : EventArgs
		{
			/// <summary>
			/// Filled with the criterion's BatchField just before the event is raised.
			/// </summary>
			public string BatchFieldName;
		}

		public delegate void RemoveEventHandler(object sender, FilterCriteriaRowEventArgs e);
		public event RemoveEventHandler OnRemoveEventHandler;

		/// 
		/// Asks for the values of the row's batch field, to offer them in the value list.
		/// 
		public delegate string[] RetrieveBatchValuesEventHandler(object sender, RetrieveBatchValuesEventArgs e);
		/// <summary>
		/// The handler's return value is used, so if several handlers subscribe, only the array
		/// from the last one called reaches the value list.
		/// </summary>
		public event RetrieveBatchValuesEventHandler OnRetrieveBatchValuesEventHandler;
		#endregion

		/// <summary>
		/// Date values are stored in this fixed invariant form, without fraction or offset; the
		/// picker's culture-dependent display format is never stored.
		/// </summary>
		private const string cm_strDateFormat = "yyyy-MM-ddTHH:mm:ss";

		private FilterCriteria m_oFilterCriteria;
		private bool m_bErrorLoadingCriteria = false;
		/// <summary>
		/// True only while LoadCriteria runs, so change events raised while the editors are filled
		/// are ignored instead of being stored back.
		/// </summary>
		private bool m_bLoading = false;

		private Label lblTitle;
		private ComboBox cmbBatchField;
		private ComboBox cmbOperator;
		private Control m_oValueControl;
		private Button btnRemove;
		private ToolTip toolTip;

		public FilterCriteriaRowControl(FilterCriteria oCriteria)
		{
			InitializeComponent();
			// The setter loads the criterion at once, so the static lists are read here, during
			// construction.
			FilterCriteria = oCriteria;
		}

		public FilterCriteria FilterCriteria
		{
			get { return m_oFilterCriteria; }
			set
			{
				m_oFilterCriteria = value;
				// Assigning a criterion rebuilds the whole row, including a new value editor.
				LoadCriteria();
			}
		}

		/// 
		/// True when the criterion could not be shown: its batch field is not among the batch
		/// field names, or its operator does not belong to its type.
		/// 
		public bool ErrorLoadingCriteria
		{
			get { return m_bErrorLoadingCriteria; }
		}

		private void InitializeComponent()
		{
			lblTitle = new Label();
			cmbBatchField = new ComboBox();
			cmbOperator = new ComboBox();
			btnRemove = new Button();
			toolTip = new ToolTip();
			SuspendLayout();

			lblTitle.Location = new Point(3, 6);
			lblTitle.Size = new Size(150, 15);
			lblTitle.Name = "lblTitle";

			cmbBatchField.DropDownStyle = ComboBoxStyle.DropDownList;
			cmbBatchField.Location = new Point(156, 3);
			cmbBatchField.Size = new Size(120, 21);
			cmbBatchField.Name = "cmbBatchField";
			cmbBatchField.Visible = false;
			cmbBatchField.SelectedIndexChanged += new EventHandler(Editor_Changed);

			cmbOperator.DropDownStyle = ComboBoxStyle.DropDownList;
			cmbOperator.Location = new Point(280, 3);
			cmbOperator.Size = new Size(110, 21);
			cmbOperator.Name = "cmbOperator";
			cmbOperator.SelectedIndexChanged += new EventHandler(Editor_Changed);

			btnRemove.Image = Resources.redX;
			btnRemove.Location = new Point(578, 2);
			btnRemove.Size = new Size(23, 23);
			btnRemove.Name = "btnRemove";
			btnRemove.UseVisualStyleBackColor = true;
			btnRemove.Click += new EventHandler(btnRemove_Click);
			toolTip.SetToolTip(btnRemove, Resources.Remove);

			Controls.Add(lblTitle);
			Controls.Add(cmbBatchField);
			Controls.Add(cmbOperator);
			Controls.Add(btnRemove);
			Name = "FilterCriteriaRowControl";
			Size = new Size(605, 27);
			ResumeLayout(false);
		}

		/// 
		/// Shows the criterion in the row: title, operator list, and the editor its type takes.
		/// 
		private void LoadCriteria()
		{
			m_bLoading = true;
			m_bErrorLoadingCriteria = false;
			FilterCriteriaType eType = m_oFilterCriteria.Type;

			lblTitle.Text = CriteriaMgr.GetTypeName(eType);

			cmbOperator.Items.Clear();
			FilterCriteriaOperator[] aOperators = FilterCriteria.GetOperators(eType);
			foreach (FilterCriteriaOperator eOperator in aOperators)
			{
				cmbOperator.Items.Add(GetOperatorName(eOperator));
			}
			// Array.IndexOf gives -1 for an operator the type does not offer. Setting
			// SelectedIndex to -1 leaves the list unselected instead of throwing, and StoreEditors
			// then keeps the stored operator.
			int iOperator = Array.IndexOf(aOperators, m_oFilterCriteria.Operator);
			if (iOperator < 0)
			{
				m_bErrorLoadingCriteria = true;
			}
			cmbOperator.SelectedIndex = iOperator;

			cmbBatchField.Visible = m_oFilterCriteria.IsBatchField;
			if (m_oFilterCriteria.IsBatchField)
			{
				cmbBatchField.Items.Clear();
				cmbBatchField.Items.AddRange(s_oBatchFieldNameItems.ToArray());
				// An empty BatchField, as on a new criterion, leaves the list unselected and is
				// not counted as an error.
				if (!String.IsNullOrEmpty(m_oFilterCriteria.BatchField))
				{
					// A batch field that is no longer among the names cannot be shown.
					cmbBatchField.SelectedIndex = s_oBatchFieldNameItems.IndexOf(m_oFilterCriteria.BatchField);
					if (cmbBatchField.SelectedIndex < 0)
					{
						m_bErrorLoadingCriteria = true;
					}
				}
			}

			// The old editor is removed and disposed before a new one is built, because the new
			// type may need a different kind of editor.
			if (m_oValueControl != null)
			{
				Controls.Remove(m_oValueControl);
				m_oValueControl.Dispose();
			}
			m_oValueControl = CreateValueControl(eType);
			m_oValueControl.Location = new Point(394, 3);
			m_oValueControl.Width = 180;
			m_oValueControl.Name = "valueControl";
			Controls.Add(m_oValueControl);
			// The row's height follows its editor. The 64-pixel class list at y 3 ends at 67, so
			// that row is 70 pixels high, not 27.
			Height = m_oValueControl.Bottom + 3;

			m_bLoading = false;

			// A new criterion takes the value its editor starts with.
			if (m_oFilterCriteria.Values.Count == 0 && !m_bErrorLoadingCriteria)
			{
				// This is skipped on error. Otherwise an unlisted batch field, which shows no
				// selection, would be overwritten with an empty string.
				StoreEditors();
			}
		}

		private Control CreateValueControl(FilterCriteriaType eType)
		{
			// The single-value editors show only the first value; the class list reads all of
			// them.
			string strValue = m_oFilterCriteria.Values.Count > 0 ? m_oFilterCriteria.Values[0] : "";

			switch (eType)
			{
				case FilterCriteriaType.BatchClass:
				{
					CheckedListBox oList = new CheckedListBox();
					oList.CheckOnClick = true;
					oList.Height = 64;
					foreach (string str in s_oBatchClassNameItems)
					{
						// Matching uses exact, case-sensitive string comparison, so a class stored
						// with different casing is appended again by the next loop as an extra
						// checked item.
						oList.Items.Add(str, m_oFilterCriteria.Values.Contains(str));
					}
					// Classes that are no longer listed stay in the criterion.
					foreach (string str in m_oFilterCriteria.Values)
					{
						if (!s_oBatchClassNameItems.Contains(str))
						{
							oList.Items.Add(str, true);
						}
					}
					// The handler is attached after the items are checked, so those initial checks
					// raise no ItemCheck.
					oList.ItemCheck += new ItemCheckEventHandler(ValueList_ItemCheck);
					return oList;
				}
				case FilterCriteriaType.Queue:
				case FilterCriteriaType.Status:
				{
					List<KeyValuePair<string, int>> oItems = eType == FilterCriteriaType.Queue ? s_oQueueItems : s_oStatusItems;
					ComboBox oCombo = new ComboBox();
					oCombo.DropDownStyle = ComboBoxStyle.DropDownList;
					foreach (KeyValuePair<string, int> oItem in oItems)
					{
						oCombo.Items.Add(oItem.Key);
						// A stored key that matches no item leaves the combo unselected, and
						// StoreEditors then stores no value at all. If two items share a key, the
						// last one is selected.
						if (oItem.Value.ToString(CultureInfo.InvariantCulture) == strValue)
						{
							oCombo.SelectedIndex = oCombo.Items.Count - 1;
						}
					}
					oCombo.SelectedIndexChanged += new EventHandler(Editor_Changed);
					return oCombo;
				}
				case FilterCriteriaType.Priority:
				{
					NumericUpDown oNumber = new NumericUpDown();
					oNumber.Minimum = 1;
					oNumber.Maximum = 10;
					int iPriority;
					// The range check keeps out values that NumericUpDown.Value would reject with
					// ArgumentOutOfRangeException. An unparsable or out-of-range value keeps the
					// control's starting value, which a new criterion then stores.
					if (Int32.TryParse(strValue, NumberStyles.Integer, CultureInfo.InvariantCulture, out iPriority) && iPriority >= 1 && iPriority <= 10)
					{
						oNumber.Value = iPriority;
					}
					oNumber.ValueChanged += new EventHandler(Editor_Changed);
					return oNumber;
				}
				case FilterCriteriaType.HasError:
				{
					ComboBox oCombo = new ComboBox();
					oCombo.DropDownStyle = ComboBoxStyle.DropDownList;
					oCombo.Items.Add(Resources.True);
					oCombo.Items.Add(Resources.False);
					// Only the exact text "False" selects index 1. Any other text, including empty
					// text, shows True.
					oCombo.SelectedIndex = strValue == Boolean.FalseString ? 1 : 0;
					oCombo.SelectedIndexChanged += new EventHandler(Editor_Changed);
					return oCombo;
				}
				case FilterCriteriaType.BatchCreationDateTime:
				{
					DateTimePicker oPicker = new DateTimePicker();
					oPicker.Format = DateTimePickerFormat.Custom;
					// This format shows no seconds, but StoreEditors writes the picker's full
					// Value, seconds included.
					oPicker.CustomFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " " + CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern;
					DateTime dtValue;
					// An unparsable value keeps the picker's starting value, the current date and
					// time.
					if (DateTime.TryParseExact(strValue, cm_strDateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out dtValue))
					{
						oPicker.Value = dtValue;
					}
					oPicker.ValueChanged += new EventHandler(Editor_Changed);
					return oPicker;
				}
				case FilterCriteriaType.BatchField:
				{
					// The values of the chosen field are asked for when the list opens; any text
					// may be typed as well.
					ComboBox oCombo = new ComboBox();
					// DropDown style lets the user type any text. TextChanged also fires when an
					// item is picked from the list.
					oCombo.DropDownStyle = ComboBoxStyle.DropDown;
					oCombo.Text = strValue;
					oCombo.DropDown += new EventHandler(BatchFieldValues_DropDown);
					oCombo.TextChanged += new EventHandler(Editor_Changed);
					return oCombo;
				}
				default:
				{
					// The remaining text types keep exactly what is typed, including empty text.
					TextBox oText = new TextBox();
					oText.Text = strValue;
					oText.TextChanged += new EventHandler(Editor_Changed);
					return oText;
				}
			}
		}

		/// 
		/// Writes what the editors show into the criterion.
		/// 
		private void StoreEditors()
		{
			// Builds a new Values list on each call and replaces the criterion's list with it,
			// instead of editing the old list in place.
			FilterCriteriaType eType = m_oFilterCriteria.Type;

			if (cmbOperator.SelectedIndex >= 0)
			{
				// The combo was filled in GetOperators order, so its index maps back to the
				// operator; with no selection the stored operator is kept.
				m_oFilterCriteria.Operator = FilterCriteria.GetOperators(eType)[cmbOperator.SelectedIndex];
			}

			if (m_oFilterCriteria.IsBatchField)
			{
				m_oFilterCriteria.BatchField = cmbBatchField.SelectedIndex >= 0 ? (string)cmbBatchField.SelectedItem : "";
			}

			List<string> oValues = new List<string>();
			switch (eType)
			{
				case FilterCriteriaType.BatchClass:
					// Inside ItemCheck this still reflects the state before the click, so
					// ValueList_ItemCheck corrects the result afterwards.
					foreach (object oItem in ((CheckedListBox)m_oValueControl).CheckedItems)
					{
						oValues.Add((string)oItem);
					}
					break;
				case FilterCriteriaType.Queue:
				case FilterCriteriaType.Status:
				{
					List<KeyValuePair<string, int>> oItems = eType == FilterCriteriaType.Queue ? s_oQueueItems : s_oStatusItems;
					int iIndex = ((ComboBox)m_oValueControl).SelectedIndex;
					if (iIndex >= 0)
					{
						// This looks up the static list by the combo's index, so that list must be
						// in the same order as the one the combo was filled from.
						oValues.Add(oItems[iIndex].Value.ToString(CultureInfo.InvariantCulture));
					}
					break;
				}
				case FilterCriteriaType.Priority:
					oValues.Add(((int)((NumericUpDown)m_oValueControl).Value).ToString(CultureInfo.InvariantCulture));
					break;
				case FilterCriteriaType.HasError:
					// Index 1 stores "False"; index 0, or no selection, stores "True".
					oValues.Add(((ComboBox)m_oValueControl).SelectedIndex == 1 ? Boolean.FalseString : Boolean.TrueString);
					break;
				case FilterCriteriaType.BatchCreationDateTime:
					oValues.Add(((DateTimePicker)m_oValueControl).Value.ToString(cm_strDateFormat, CultureInfo.InvariantCulture));
					break;
				default:
					oValues.Add(m_oValueControl.Text);
					break;
			}
			m_oFilterCriteria.Values = oValues;
		}

		private static string GetOperatorName(FilterCriteriaOperator eOperator)
		{
			switch (eOperator)
			{
				case FilterCriteriaOperator.EqualTo: return Resources.EqualTo;
				case FilterCriteriaOperator.NotEqualTo: return Resources.NotEqualTo;
				case FilterCriteriaOperator.Contains: return Resources.Contains;
				case FilterCriteriaOperator.StartsWith: return Resources.StartsWith;
				case FilterCriteriaOperator.GreaterThan: return Resources.GreaterThan;
				case FilterCriteriaOperator.LessThan: return Resources.LessThan;
				// SameDateAs is the only operator that reaches this default branch.
				default: return Resources.SameDateAs;
			}
		}

		/// <summary>
		/// Shared by every editor except the batch class list.
		/// </summary>
		private void Editor_Changed(object sender, EventArgs e)
		{
			if (m_bLoading)
			{
				return;
			}

			StoreEditors();
			if (BatchFilterControlRef != null)
			{
				BatchFilterControlRef.NotifyFilterChanged(true);
			}
		}

		private void ValueList_ItemCheck(object sender, ItemCheckEventArgs e)
		{
			if (m_bLoading)
			{
				return;
			}

			// ItemCheck comes before the check state changes, so the changed item is put right
			// after the store.
			StoreEditors();
			// For example, with A checked and B unchecked, clicking B stores [A], then removes B
			// (which is absent) and adds it, giving [A, B]. Unchecking A stores [A] and then
			// removes A, giving [].
			string strItem = (string)((CheckedListBox)sender).Items[e.Index];
			m_oFilterCriteria.Values.Remove(strItem);
			if (e.NewValue == CheckState.Checked)
			{
				m_oFilterCriteria.Values.Add(strItem);
			}

			if (BatchFilterControlRef != null)
			{
				BatchFilterControlRef.NotifyFilterChanged(true);
			}
		}

		private void BatchFieldValues_DropDown(object sender, EventArgs e)
		{
			ComboBox oCombo = (ComboBox)sender;
			// The items are cleared on every opening, so the list opens empty when no field is
			// chosen or nobody handles the event.
			oCombo.Items.Clear();
			if (OnRetrieveBatchValuesEventHandler != null && !String.IsNullOrEmpty(m_oFilterCriteria.BatchField))
			{
				RetrieveBatchValuesEventArgs oArgs = new RetrieveBatchValuesEventArgs();
				oArgs.BatchFieldName = m_oFilterCriteria.BatchField;
				string[] aValues = OnRetrieveBatchValuesEventHandler(this, oArgs);
				if (aValues != null)
				{
					oCombo.Items.AddRange(aValues);
				}
			}
		}

		private void btnRemove_Click(object sender, EventArgs e)
		{
			if (OnRemoveEventHandler != null)
			{
				// The row does not remove itself; the subscriber does that.
				OnRemoveEventHandler(this, new FilterCriteriaRowEventArgs());
			}
		}
	}
}
