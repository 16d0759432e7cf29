namespace Galtarix.BatchFilter
{
	using System;
	using System.Collections.Generic;
	using System.Runtime.InteropServices;

	/// 
	/// One row of the previous version's batch class filter: a batch class that a user filtered on
	/// in a module (process).
	/// 
	public class BatchClassFilterRow
	{
		private string m_strUserID;
		private string m_strBatchClassName;
		private int m_iProcessID;

		public BatchClassFilterRow(string strUserID, string strBatchClassName, int iProcessID)
		{
			m_strUserID = strUserID;
			m_strBatchClassName = strBatchClassName;
			m_iProcessID = iProcessID;
		}

		public string UserID
		{
			get { return m_strUserID; }
		}

		public string BatchClassName
		{
			get { return m_strBatchClassName; }
		}

		public int ProcessID
		{
			get { return m_iProcessID; }
		}
	}

	/// 
	/// One stored batch filter in the new format: the filter XML of a user in a module.
	/// 
	public class BatchFilterRow
	{
		private string m_strUserID;
		private int m_iProcessID;
		private string m_strFilterXmlString;

		public BatchFilterRow(string strUserID, int iProcessID, string strFilterXmlString)
		{
			m_strUserID = strUserID;
			m_iProcessID = iProcessID;
			m_strFilterXmlString = strFilterXmlString;
		}

		public string UserID
		{
			get { return m_strUserID; }
		}

		public int ProcessID
		{
			get { return m_iProcessID; }
		}

		public string FilterXmlString
		{
			get { return m_strFilterXmlString; }
		}
	}

	/// 
	/// Converts the previous version's batch class filters into the filter XML that
	/// BatchFilterControl reads: one Batch Class criterion listing the classes.
	/// 
	[ComVisible(true)]
	[Guid("5C1E0B7A-3D2F-4E8B-9A61-7F0C2D4B8E13")]
	[ClassInterface(ClassInterfaceType.None)]
	public class BatchFilterUpgrade : IBatchFilterUpgrade
	{
		public string GetBatchFilterXmlString(string[] strBatchClasses, Boolean bBatchFilterEnable)
		{
			// Like BatchFilterControl.GetFilterCriteriaXML, no criteria give an empty string.
			if (strBatchClasses == null || strBatchClasses.Length == 0)
			{
				return string.Empty;
			}

			FilterCriteria oCriteria = new FilterCriteria();
			oCriteria.Type = FilterCriteriaType.BatchClass;
			oCriteria.Operator = FilterCriteriaOperator.EqualTo;
			oCriteria.Values.AddRange(strBatchClasses);

			BatchFilterControl.FilterCriteriaList oFilterCriteriaList = new BatchFilterControl.FilterCriteriaList();
			oFilterCriteriaList.CriteriaList.Add(oCriteria);
			oFilterCriteriaList.FilteringEnabled = bBatchFilterEnable;
			return oFilterCriteriaList.ToXmlString();
		}

		/// 
		/// Gathers the batch classes of each user and module into one filter, in the order the
		/// rows first name them; a user with filter rows was filtering.
		/// 
		public BatchFilterRow[] GetBatchFilters(List<BatchClassFilterRow> lstClassFilter)
		{
			List<KeyValuePair<string, int>> oKeys = new List<KeyValuePair<string, int>>();
			Dictionary<KeyValuePair<string, int>, List<string>> oClasses = new Dictionary<KeyValuePair<string, int>, List<string>>();

			foreach (BatchClassFilterRow oRow in lstClassFilter)
			{
				KeyValuePair<string, int> oKey = new KeyValuePair<string, int>(oRow.UserID, oRow.ProcessID);
				if (!oClasses.ContainsKey(oKey))
				{
					oKeys.Add(oKey);
					oClasses[oKey] = new List<string>();
				}
				oClasses[oKey].Add(oRow.BatchClassName);
			}

			List<BatchFilterRow> oFilters = new List<BatchFilterRow>();
			foreach (KeyValuePair<string, int> oKey in oKeys)
			{
				oFilters.Add(new BatchFilterRow(oKey.Key, oKey.Value, GetBatchFilterXmlString(oClasses[oKey].ToArray(), true)));
			}

			return oFilters.ToArray();
		}
	}
}
