using System ;
using System.Collections ;

namespace Galtarix.ACIS.ACISConfiguration
{
	/// <summary> 
	/// Represents a Batch Class containing an id, name, description, and module list
	/// </summary>
	public class ACBatchClass
	{
		/// <summary>
		/// Construct a new ACBatchClass with the given parameters
		/// </summary>
		/// <param name="nBatchClassID">
		/// Integer value containing the id of this batch class
		/// </param>
		/// <param name="strBatchClassName">
		/// String containing the name of this batch class
		/// </param>
		/// <param name="strBatchDescription">
		/// String containing the description of this batch class
		/// </param>
		/// <param name="oModuleList">
		/// ArrayList containing the list of modules in this batch class
		/// </param>
		public ACBatchClass ( int nBatchClassID , string strBatchClassName , string strBatchDescription , ArrayList oModuleList )
		{
			m_nBatchClassID = nBatchClassID ;
			m_strBatchClassName = strBatchClassName ;
			m_strBatchDescription = strBatchDescription ;
			// Each module reference is added to this object's own list, so later changes to the
			// caller's ArrayList do not affect it; a null list throws here.
			foreach ( ACModule i in oModuleList )
			{
				m_oModuleList.Add ( i ) ;
			}
		}
		/// <summary>
		/// Construct a new ACBatchClass with the given parameters
		/// </summary>
		/// <param name="nBatchClassID">
		/// Integer value containing the id of this batch class
		/// </param>
		/// <param name="strBatchClassName">
		/// String containing the name of this batch class
		/// </param>
		/// <param name="strBatchDescription">
		/// String containing the description of this batch class
		/// </param>
		public ACBatchClass ( int nBatchClassID , string strBatchClassName , string strBatchDescription )
		{
			m_nBatchClassID = nBatchClassID ;
			m_strBatchClassName = strBatchClassName ;
			m_strBatchDescription = strBatchDescription ;
		}
		/// <summary>
		/// Construct a new ACBatchClass which is a deep copy of the given ACBatchClass
		/// </summary>
		/// <param name="oBatchClass">
		/// ACBatchClass to be copied
		/// </param>
		public ACBatchClass ( ACBatchClass oBatchClass )
		{
			m_nBatchClassID = oBatchClass.BatchClassID ;
			m_strBatchClassName = oBatchClass.BatchClassName ;
			m_strBatchDescription = oBatchClass.Description ;
			// The new list holds the same ACModule references as the source, so only the list
			// itself is copied, not the modules it contains.
			ICollection oList = oBatchClass.ModuleList ;
			if ( oList != null )
			{
				// If the source list is null, the field keeps the empty list it was initialised
				// with, so ModuleList is never null after this constructor.
				m_oModuleList = new ArrayList ( oList ) ;
			}
		}
		/// <summary>
		/// Returns the ID number of this batch class as an integer
		/// </summary>
		public int BatchClassID
		{
			get
			{
				return m_nBatchClassID ;
			}
		}
		/// <summary>
		/// Returns the name of this batch class as a string
		/// </summary>
		public string BatchClassName
		{
			get
			{
				return m_strBatchClassName ;
			}
		}
		/// <summary>
		/// Returns the description of this batch class as a string
		/// </summary>
		public string Description
		{
			get
			{
				return m_strBatchDescription ;
			}
		}
		/// <summary>
		/// Returns the list of modules in this batch class as an ICollection
		/// </summary>
		public ICollection ModuleList
		{
			get
			{
				// The internal list is returned as is, so a caller that casts it back to ArrayList
				// can change this batch class's modules.
				return m_oModuleList ;
			}
		}
		/// <summary>
		/// Adds the given ACModule to the module list for this batch class
		/// </summary>
		public void AddModule ( ACModule oModule )
		{
			// A null module is accepted and stored; LoadBatchClasses adds whatever GetModuleByID
			// returns, including null.
			m_oModuleList.Add ( oModule ) ;
		}
		/// <summary>
		/// The id of this batch class (equivalent to the BatchDefID field in the Queue table
		/// </summary>
		private int m_nBatchClassID ;
		/// <summary>
		/// The name of this batch class
		/// </summary>
		private string m_strBatchClassName = string.Empty ;
		/// <summary>
		/// The description of this batch class
		/// </summary>
		private string m_strBatchDescription = string.Empty ;
		/// <summary>
		/// The list of modules in this batch class
		/// </summary>
		private ArrayList m_oModuleList = new ArrayList ( ) ;
	}
}
