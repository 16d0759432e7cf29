namespace Galtarix.BatchFilter
{
	using System;
	using System.Collections.Generic;
	using Galtarix.BatchFilter.Properties;

	/// 
	/// Keeps which criterion types are in use: each type serves one row at a time, and batch
	/// field and queue criteria only while they are allowed.
	/// 
	public class CriteriaMgr
	{
		private static readonly CriteriaMgr s_oInstance = new CriteriaMgr();

		private readonly List<FilterCriteriaType> m_oUsedTypes = new List<FilterCriteriaType>();
		private bool m_bBatchFieldsAllowed = true;
		private bool m_bQueueAllowed = true;

		private CriteriaMgr()
		{
		}

		public static CriteriaMgr Instance
		{
			get { return s_oInstance; }
		}

		public bool BatchFieldsAllowed
		{
			get { return m_bBatchFieldsAllowed; }
			set { m_bBatchFieldsAllowed = value; }
		}

		public bool QueueAllowed
		{
			get { return m_bQueueAllowed; }
			set { m_bQueueAllowed = value; }
		}

		/// 
		/// Frees every type; the allowed flags are kept.
		/// 
		public void Initialize()
		{
			m_oUsedTypes.Clear();
		}

		/// 
		/// Takes the type for a new row.
		/// 
		/// False if the type is in use or not allowed.
		public bool UseCriteriaType(FilterCriteriaType eType)
		{
			if (!IsAllowed(eType) || m_oUsedTypes.Contains(eType))
			{
				return false;
			}

			m_oUsedTypes.Add(eType);
			return true;
		}

		/// 
		/// Hands back the type of a removed row.
		/// 
		public void FreeCriteriaType(FilterCriteriaType eType)
		{
			m_oUsedTypes.Remove(eType);
		}

		/// 
		/// The display names of the types a new row may take, in menu order.
		/// 
		public string[] AvailableTypeNames
		{
			get
			{
				List<string> oNames = new List<string>();
				foreach (FilterCriteriaType eType in Enum.GetValues(typeof(FilterCriteriaType)))
				{
					if (IsAllowed(eType) && !m_oUsedTypes.Contains(eType))
					{
						oNames.Add(GetTypeName(eType));
					}
				}

				return oNames.ToArray();
			}
		}

		private bool IsAllowed(FilterCriteriaType eType)
		{
			if (eType == FilterCriteriaType.BatchField)
			{
				return m_bBatchFieldsAllowed;
			}

			if (eType == FilterCriteriaType.Queue)
			{
				return m_bQueueAllowed;
			}

			return true;
		}

		/// 
		/// The localized display name of a type, as the Add menu shows it without accelerator.
		/// 
		public static string GetTypeName(FilterCriteriaType eType)
		{
			switch (eType)
			{
				case FilterCriteriaType.BatchName: return Resources.BatchName;
				case FilterCriteriaType.BatchClass: return Resources.BatchClass;
				case FilterCriteriaType.Queue: return Resources.Queue;
				case FilterCriteriaType.Status: return Resources.Status;
				case FilterCriteriaType.Priority: return Resources.Priority;
				case FilterCriteriaType.HasError: return Resources.HasError;
				case FilterCriteriaType.StationID: return Resources.StationID;
				case FilterCriteriaType.BatchCreationDateTime: return Resources.BatchCreationDateTime;
				case FilterCriteriaType.ScanStationID: return Resources.ScanStationID;
				case FilterCriteriaType.ScanUser: return Resources.ScanUser;
				default: return Resources.BatchField;
			}
		}

		/// 
		/// The type whose display name this is.
		/// 
		public static FilterCriteriaType GetTypeFromName(string strName)
		{
			foreach (FilterCriteriaType eType in Enum.GetValues(typeof(FilterCriteriaType)))
			{
				if (GetTypeName(eType) == strName)
				{
					return eType;
				}
			}

			throw new ArgumentException(strName);
		}
	}
}
