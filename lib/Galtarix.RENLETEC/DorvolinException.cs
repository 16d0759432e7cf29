using System;
using System.Runtime.Serialization;

namespace Galtarix.RENLETEC.Error
{
	/// <summary>
	/// The suite's exception: the module that raised it, an error number and its text.
	/// </summary>
	[Serializable]
	public class DorvolinException : ApplicationException
	{
		private readonly string m_strModule;
		private readonly int m_nError;
		[NonSerialized]
		private readonly object m_oSource;

		/// <summary>Wraps any exception; a DorvolinException inside keeps its error number.</summary>
		public DorvolinException(string strModule, Exception oException)
			: base(oException == null ? string.Empty : oException.Message, oException)
		{
			m_strModule = strModule;
			DorvolinException oInner = oException as DorvolinException;
			m_nError = oInner == null ? 0 : oInner.Error;
		}

		public DorvolinException(string strModule, int nError, string strText)
			: base(strText)
		{
			m_strModule = strModule;
			m_nError = nError;
		}

		/// <summary>The text is a format string filled from aParams.</summary>
		public DorvolinException(string strModule, int nError, string strText, object[] aParams)
			: this(strModule, nError, aParams == null || aParams.Length == 0 ? strText : string.Format(strText, aParams))
		{
		}

		public DorvolinException(string strModule, object oSource, int nError, string strText)
			: this(strModule, nError, strText)
		{
			m_oSource = oSource;
		}

		/// <summary>Re-wraps another DorvolinException, keeping its module, number and text.</summary>
		public DorvolinException(DorvolinException oException)
			: base(oException.Message, oException)
		{
			m_strModule = oException.m_strModule;
			m_nError = oException.m_nError;
			m_oSource = oException.m_oSource;
		}

		protected DorvolinException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			m_strModule = info.GetString("Module");
			m_nError = info.GetInt32("Error");
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Module", m_strModule);
			info.AddValue("Error", m_nError);
		}

		public int Error
		{
			get { return m_nError; }
		}
	}
}
