/*
 * Holds a module's unique ID, process ID, name and description. All four are set once through
 * either constructor and read through getter-only properties, so an instance cannot change after
 * it is built.
 */
using System;

namespace Galtarix.ACIS.ACISConfiguration
{
	public class ACModule
	{
        private int      m_nModuleProcessID;

        private string      m_strModuleUniqueID = String.Empty;
        private string      m_strModuleName = String.Empty;
        private string      m_strModuleDescription = String.Empty;
 
        public ACModule(string strUniqueID, int nProcessID, string strModuleName, string strModuleDescription)
        {
            m_strModuleUniqueID = strUniqueID;
            m_nModuleProcessID = nProcessID;
            m_strModuleName = strModuleName;
            m_strModuleDescription = strModuleDescription;
        }
	
		/// <summary>
		/// Copies each of the four values from another instance; passing null throws
		/// NullReferenceException on the first property read.
		/// </summary>
		public ACModule( ACModule oModule)
		{
			m_strModuleUniqueID	= oModule.UniqueID;
			m_nModuleProcessID	= oModule.ProcessID;
			m_strModuleName		= oModule.ModuleName;
			m_strModuleDescription = oModule.Description;
		}


		public string UniqueID
		{
			get{return m_strModuleUniqueID;}
		}    
        public int ProcessID
		{
			get{return m_nModuleProcessID;}
		}    
		public string ModuleName
		{
			get{return m_strModuleName;}
		}
		public string Description
		{
			get{return m_strModuleDescription;}
		}
    }
}
