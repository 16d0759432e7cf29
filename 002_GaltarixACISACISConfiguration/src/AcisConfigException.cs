using System ;
using System.Resources ;
using System.Runtime.InteropServices ;
using Galtarix.RENLETEC.Error ;
using Galtarix.RENLETEC.ACLicClnt;

namespace Galtarix.ACIS.ACISConfiguration
{
	/// <summary>
	/// AcisException Override
	/// Contains a list of exception values
	/// </summary>
	public class AcisConfigException : DorvolinException
	{
		const string cm_strPrefix = "AcisConfiguration" ;
		/// <summary>
		/// Contain ACLicClient specific COMException values
		/// </summary>
		private string		m_strCOMError = string.Empty ;

		#region Constructors
		/// <summary>
		/// Constructor with an existing exception. This allows one exception type to be 
		/// re-wrapped as another while maintaining the stack trace.
		/// </summary>
		/// <param name="oException"></param>
		public AcisConfigException ( DorvolinException oException ) : base ( oException )  { }

		public AcisConfigException (  object oSource , AcisConfigExceptionEnum eErrNumber )
			:	base (		cm_strPrefix ,
							oSource ,
							(int ) eErrNumber ,
							new AcisConfigRes ( ).GetString ( (int) eErrNumber ) )
		{
		}

		public AcisConfigException (  object oSource , AcisConfigExceptionEnum eErrNumber , string strInfo )
			:	base (		cm_strPrefix ,
							oSource ,
							(int ) eErrNumber ,
							GetErrorString ( eErrNumber , strInfo ) )
		{
		}

		public AcisConfigException ( object oSource , AcisConfigExceptionEnum eErrNum , object oParam1 )
			:	base (		cm_strPrefix ,
							oSource ,
							(int)eErrNum,
							new AcisConfigRes ( ).GetFormattedString ( (int)eErrNum ,  oParam1 ) )
		{
		}

		public AcisConfigException ( object oSource , AcisConfigExceptionEnum eErrNumber , COMException oCOMException )
			:	base (		cm_strPrefix ,
							oSource ,
							(int ) eErrNumber ,
							GetErrorString ( eErrNumber ) )
		{
			// Only the low 16 bits of the HRESULT are kept; for example, 0x80040C80 becomes
			// 0x0C80, which is 3200.
			int nCOMError = oCOMException.ErrorCode & 0xffff ;
			m_strCOMError = nCOMError.ToString () + " " +  oCOMException.Message ;
		}

		public AcisConfigException ( object oSource , AcisConfigExceptionEnum eErrNum , object oParam1 , object oParam2 )
			:	base (		cm_strPrefix ,
							oSource ,
							(int)eErrNum,
							new AcisConfigRes ( ).GetFormattedString ( (int)eErrNum , oParam1 , oParam2 ) )
		{
		}

		public AcisConfigException ( object oSource , AcisConfigExceptionEnum eErrNum , object oParam1 , object oParam2 , object oParam3 )
			:	base (		cm_strPrefix ,
							oSource ,
							(int)eErrNum,
							new AcisConfigRes ( ).GetFormattedString ( (int)eErrNum , oParam1 , oParam2 , oParam3 ) )
		{
		}

		#endregion Constructors

		#region Methods
		/// <summary>
		/// Throws an AcisConfigException from a COM exception thrown by relational DB component
		/// 
		/// </summary>
		/// <param name="oSource">Raising Object that implements IExceptionSource</param>
		/// <param name="oException">Thrown exception</param>

		internal static void ThrowAcisConfigException ( object oSource , Exception oException )
		{
			ThrowAcisConfigExceptionOverride ( oSource , AcisConfigExceptionEnum.NoException , oException ) ;
		}

		/// <summary>
		/// Throws an AcisConfigException from a COM exception thrown by relational DB component
		/// 
		/// </summary>
		/// <param name="oSource">Raising Object that implements IExceptionSource</param>
		/// <param name="oException">Thrown exception</param>

		internal static void ThrowAcisConfigExceptionOverride ( object oSource , AcisConfigExceptionEnum eErrNumber ,  Exception oException )
		{
			// Exceptions that are already typed for callers are rethrown as they are, without
			// wrapping them again.
			if ( oException is AcisConfigException || oException is LicClientException )
			{
				throw oException ;
			}

			if ( oException is System.Runtime.InteropServices.COMException )
			{
				System.Runtime.InteropServices.COMException oComException = oException as System.Runtime.InteropServices.COMException ;
				int nCOMError = oComException.ErrorCode & 0xffff ;
				// These low-word codes are always mapped to DatabaseNeedsRefresh, whatever error
				// number the caller passed.
				if ( nCOMError == 0x0c80 ||
					nCOMError == 0x0c5f ||
					nCOMError == 0x0FD2 )
				{
					eErrNumber = AcisConfigExceptionEnum.DatabaseNeedsRefresh ;
					throw new AcisConfigException ( oSource ,  eErrNumber , oComException ) ;
				}
			
				// NoException means the caller gave no error number, so a general COM error is
				// used in its place.
				if ( eErrNumber ==  AcisConfigExceptionEnum.NoException )
				{
					eErrNumber = AcisConfigExceptionEnum.ClientComError ;
				}
				// The text shows the low-word code in decimal before the COM message, for example
				// "3200 message".
				throw new AcisConfigException ( oSource , eErrNumber , nCOMError.ToString () + " " + oComException.Message ) ;
			}
			else
			{
				if ( eErrNumber ==  AcisConfigExceptionEnum.NoException )
				{
					eErrNumber = AcisConfigExceptionEnum.UnknownError  ;
				}
				throw new AcisConfigException ( oSource , eErrNumber , oException.Message ) ;
			}
		}

		protected static string GetErrorString ( AcisConfigExceptionEnum eErrNumber )
		{
			return GetErrorString ( new AcisConfigRes ( ).GetString ( (int) eErrNumber ) , ""  ) ;
		}

		protected static string GetErrorString ( AcisConfigExceptionEnum eErrNumber , string strInfo )
		{
			return GetErrorString ( new AcisConfigRes ( ).GetString ( (int) eErrNumber ) , strInfo  ) ;
		}

		protected static string GetErrorString ( string strMessage , string strInfo )
		{
			string r = strMessage ;
			// Extra information is added in parentheses only when it is not empty; a null strInfo
			// throws here.
			if ( strInfo.Length != 0 )
			{
				r += ( " (" + strInfo + ")" ) ;
			}
			return r ;
		}

		#endregion Methods

		#region Properties
		/// <summary>
		/// Expose COMException info
		/// </summary>
		public string COMError
		{
			get
			{
				return m_strCOMError ;
			}
		}

		/// <summary>
		/// Add COM error code to the exception message
		/// </summary>
		public override string Message
		{
			get
			{
				string strMessage = base.Message;

				// The message starts with the error number in brackets, for example "[12] text".
				string strError = "[" + base.Error.ToString ( ) + "] " ;
				strMessage = strError + strMessage;

				return strMessage ;
			}
		}
		#endregion Properties
	}

	internal class AcisConfigRes : DorvolinResourceManager
	{
		public AcisConfigRes () : base ( "Galtarix.ACIS.ACISConfiguration.AcisConfigRes" ) 
		{
		}

		/// <summary>
		/// Gets a resource string by prefix and id
		///
		/// Resource string ID is the parameter strPrefix followed by nID.
		/// </summary>
		public string GetString ( string strPrefix , int nID )
		{
			// The ID is the prefix followed by the number, for example "IDS_" and 5 give "IDS_5".
			string strID = strPrefix + nID ;
			return GetString ( strID ) ;
		}
	}
}
