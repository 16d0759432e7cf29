namespace Galtarix.BatchFilter
{
	using System;
	using System.Collections.Generic;
	using System.Xml.Serialization;

	/// 
	/// The criterion types, in the order of the Add menu.
	/// 
	public enum FilterCriteriaType
	{
		BatchName,
		BatchClass,
		Queue,
		Status,
		Priority,
		HasError,
		StationID,
		BatchCreationDateTime,
		ScanStationID,
		ScanUser,
		BatchField
	}

	public enum FilterCriteriaOperator
	{
		EqualTo,
		NotEqualTo,
		Contains,
		StartsWith,
		GreaterThan,
		LessThan,
		SameDateAs
	}

	/// 
	/// One filter criterion as BatchFilterControl.FilterCriteriaList serializes it: the type, the
	/// operator, the value (several batch classes for a Batch Class criterion; a queue or status
	/// by its key) and, for a batch field criterion, the field's name.
	/// 
	[Serializable]
	public class FilterCriteria
	{
		private FilterCriteriaType m_eType;
		private FilterCriteriaOperator m_eOperator;
		private List<string> m_oValues = new List<string>();
		private string m_strBatchField;

		public FilterCriteria()
		{
		}

		/// 
		/// A new criterion of the type the Add menu text names, with that type's first operator.
		/// 
		public FilterCriteria(string strPrimaryCriteria)
		{
			string strName = BatchFilterUtility.ReplaceLocalizedAccelerator(strPrimaryCriteria.Replace("&", ""));
			m_eType = CriteriaMgr.GetTypeFromName(strName);
			m_eOperator = GetOperators(m_eType)[0];
		}

		[XmlElement(ElementName = "Type")]
		public FilterCriteriaType Type
		{
			get { return m_eType; }
			set { m_eType = value; }
		}

		[XmlElement(ElementName = "Operator")]
		public FilterCriteriaOperator Operator
		{
			get { return m_eOperator; }
			set { m_eOperator = value; }
		}

		[XmlElement(ElementName = "Value")]
		public List<string> Values
		{
			get { return m_oValues; }
			set { m_oValues = value; }
		}

		[XmlElement(ElementName = "BatchField")]
		public string BatchField
		{
			get { return m_strBatchField; }
			set { m_strBatchField = value; }
		}

		[XmlIgnore]
		public bool IsBatchField
		{
			get { return m_eType == FilterCriteriaType.BatchField; }
		}

		/// 
		/// The operators a type offers; the first is a new criterion's.
		/// 
		public static FilterCriteriaOperator[] GetOperators(FilterCriteriaType eType)
		{
			switch (eType)
			{
				case FilterCriteriaType.BatchName:
				case FilterCriteriaType.StationID:
				case FilterCriteriaType.ScanStationID:
				case FilterCriteriaType.ScanUser:
					return new FilterCriteriaOperator[] { FilterCriteriaOperator.EqualTo, FilterCriteriaOperator.NotEqualTo, FilterCriteriaOperator.Contains, FilterCriteriaOperator.StartsWith };
				case FilterCriteriaType.Priority:
					return new FilterCriteriaOperator[] { FilterCriteriaOperator.EqualTo, FilterCriteriaOperator.NotEqualTo, FilterCriteriaOperator.GreaterThan, FilterCriteriaOperator.LessThan };
				case FilterCriteriaType.HasError:
					return new FilterCriteriaOperator[] { FilterCriteriaOperator.EqualTo };
				case FilterCriteriaType.BatchCreationDateTime:
					return new FilterCriteriaOperator[] { FilterCriteriaOperator.SameDateAs, FilterCriteriaOperator.GreaterThan, FilterCriteriaOperator.LessThan };
				case FilterCriteriaType.BatchField:
					return new FilterCriteriaOperator[] { FilterCriteriaOperator.EqualTo, FilterCriteriaOperator.NotEqualTo, FilterCriteriaOperator.Contains, FilterCriteriaOperator.StartsWith, FilterCriteriaOperator.GreaterThan, FilterCriteriaOperator.LessThan };
				default:
					return new FilterCriteriaOperator[] { FilterCriteriaOperator.EqualTo, FilterCriteriaOperator.NotEqualTo };
			}
		}
	}
}
