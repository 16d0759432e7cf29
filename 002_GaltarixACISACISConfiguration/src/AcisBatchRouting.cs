using System;
using Galtarix.IKdoLib ;
using System.Runtime.InteropServices ;
using Galtarix.RENLETEC.Error;


// Define the namespace by which the code is to be accessed:
namespace Galtarix.ACIS.ACISConfiguration 
{
	[Guid("D10F5025-D2C3-4a2e-8906-13A119CB923D")]
	[ProgId("ACISConfiguration.AcisBatchRouting")]
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.None)]
	public class AcisBatchRouting:IAcisBatchRouting, IDisposable 
	{
		/// <summary>
		/// reading and writing configuration profile parameters
		/// </summary>
		private IAcisProfileManager m_oProfileManager = null ;
		/// <summary>
		/// Default AcisBatchRouting Constructor
		/// </summary>
		public AcisBatchRouting()
		{
		}
		#region IAcisBatchRouting Members

		/// <summary>
		/// Removes the Site Routing information from the specified batch
		/// </summary>
		/// <param name="nBatchID"></param>
		[System.CLSCompliant ( false )]
		public void RemoveSiteRouting ( int nBatchID, IKdoDatabase oBatchDatabase )
		{
			try
			{
				if ( m_oProfileManager == null )
				{
					// The profile manager is created on first use and kept until Dispose, so later
					// calls reuse it.
					m_oProfileManager = new AcisProfileManager ( (IAcisBatchRouting) this ) ;
				}
				// Zero and an empty string are passed for the last two arguments of
				// RemoveSiteRouting.
				m_oProfileManager.RemoveSiteRouting ( nBatchID , oBatchDatabase , 0 , "" ) ;
			}
			catch ( Exception oException )
			{
				// Any failure is rethrown as an AcisConfigException, or passed through unchanged
				// if it already is one.
				AcisConfigException.ThrowAcisConfigException ( this , oException ) ;
			}
		}

		#endregion

		#region IDisposable Members

		public void Dispose()
		{
			if ( m_oProfileManager != null )
			{
				m_oProfileManager.Dispose () ;
				m_oProfileManager = null ;
			}
		}

		#endregion
	}
}
