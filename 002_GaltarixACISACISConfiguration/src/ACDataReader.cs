using System ;
using System.Collections ;
using BCDBCom ;
using Galtarix.IKdoLib ;
using System.Runtime.InteropServices ;
using Galtarix.RENLETEC.Log;
using System.Text;

namespace Galtarix.ACIS.ACISConfiguration
{
	/// <summary>
	/// Reads modules, batch classes and users from the batch catalog and the admin database.
	/// </summary>
	internal class ACDataReader :IDisposable
	{
		#region Fields	
		/// <summary>
		/// Instance of batch catalog database object
		/// </summary>
		private BatchCatDBClient		m_oACDatabase ;
		/// <summary>
		/// List of known modules
		/// </summary>
		private Hashtable				m_oModuleHash = new Hashtable () ;
		/// <summary>
		/// List of known modules which have not been marked as deleted
		/// </summary>
		private Hashtable				m_oLiveModuleHash = new Hashtable ( ) ;
		/// <summary>
		/// List of known batch classes
		/// </summary>
		private Hashtable				m_oBatchClassHash = new Hashtable ( ) ;
		/// <summary>
		/// List of known users
		/// </summary>
		private ArrayList				m_oUserList = new ArrayList ( ) ;
		/// <summary>
		/// List of known modules 
		/// </summary>
		private Hashtable				m_oModuleIDHash = new Hashtable ( ) ;
		/// <summary>
		/// List of known live modules 
		/// </summary>
		private ArrayList				m_oLiveModuleList = new ArrayList ( ) ;
		/// <summary>
		/// Object to serialize access to the read caches
		/// </summary>
		private object					m_oAdminDataLock = new object ( ) ;
		#endregion
		#region Construction
		/// <summary>
		/// Default ctor
		/// </summary>
		public ACDataReader ()
		{	
		}
		#endregion
		#region Initialization
		/// <summary>
		/// Initialize this ACDataReader
		/// </summary>
		public void Init ( bool bDisabledResourceLookup )
		{
			if ( m_oACDatabase == null )
			{
				// The client is created only once, so calling Init again reuses the same
				// connection and only reloads the modules.
				m_oACDatabase = new BatchCatDBClient ( ) ;
			}
			if ( !m_oACDatabase.IsDatabaseOpen () )
			{
				m_oACDatabase.OpenDatabase ( ) ;
			}
			// The resource lookup setting is applied on every call, even when the database was
			// already open.
			m_oACDatabase.DisabledResourceLookup = bDisabledResourceLookup ;
			// OpenDatabase may return without opening, so the state is checked again and a failure
			// is reported as CantOpenBatchDatabase.
			if ( !m_oACDatabase.IsDatabaseOpen () )
			{
				throw new AcisConfigException ( this , AcisConfigExceptionEnum.CantOpenBatchDatabase ) ;
			}

			// The module caches must be filled before InitAdminExtensions, because
			// LoadBatchClasses resolves queue ProcessIDs through m_oModuleIDHash.
			LoadProcesses ( ) ;
		}
	
		/// <summary>
		/// Initializes the ACIS Admin Extensions
		/// </summary>
		/// <param name="oAdminDatabase">
		/// IKdoDatabase object containing the admin database
		/// </param>
		public void InitAdminExtensions ( IKdoDatabase oAdminDatabase )
		{
			LoadUsers ( ) ;
			// Users are loaded first, and batch classes after them, so that the modules from
			// LoadProcesses are already cached.
			LoadBatchClasses ( oAdminDatabase ) ;
		}
		/// <summary>
		/// Loads the process list from the Batch Catalog
		/// </summary>
		private void LoadProcesses ()
		{
			lock  ( m_oAdminDataLock )
			{
				// All four module caches are cleared and refilled under one lock, so readers never
				// see them half rebuilt.
				m_oModuleHash.Clear ( ) ;
				m_oModuleIDHash.Clear ( ) ;
				m_oLiveModuleHash.Clear ( ) ;
				m_oLiveModuleList.Clear ( ) ;		
				System.Array oProcessList = m_oACDatabase.GetFunctionProcessesArr ( ) ;
				foreach ( ProcessRow oProcess in oProcessList )
				{
					ACModule oModule = new ACModule ( oProcess.UniqueID , oProcess.ProcessID , oProcess.Name , oProcess.Description ) ;
					// Hashtable.Add throws on a repeated UniqueID or ProcessID, so the catalog
					// must not return either key twice.
					m_oModuleHash.Add ( oProcess.UniqueID , oModule ) ;
					// Maps the numeric ProcessID used by queue rows and rights to the UniqueID
					// that keys m_oModuleHash.
					m_oModuleIDHash.Add (  oProcess.ProcessID , oProcess.UniqueID);  
					// Deleted modules stay in the ID maps so that old queue rows still resolve,
					// but they are left out of the live list that GetModuleList returns.
					if ( !oProcess.Deleted )
					{
						m_oLiveModuleHash.Add ( oProcess.UniqueID , oModule ) ;
						m_oLiveModuleList.Add ( oModule ) ;
					}
				}
			}
			
		}
		/// <summary>
		/// Loads the list of system users (this list doesn't include info on batch or module rights) from the Batch Catalog
		/// </summary>
		private void LoadUsers ()
		{
			// The user list is replaced, not merged; a null array from the catalog leaves it
			// empty.
			m_oUserList.Clear ( ) ;
			System.Array oUserList = m_oACDatabase.GetUsersArr ( ) ;
			if ( oUserList != null )
			{
				foreach ( UserRow oRow in oUserList )
				{
					AcisUser oUser = new AcisUser ( oRow.ProfilePrimaryKey , oRow.UserID , oRow.Name , oRow.Description  , oRow.Linked ) ;
					m_oUserList.Add ( oUser ) ;
				}
			}
		}
		/// <summary>
		/// Loads the list of batch classes (which also provides information about modules in each batch class) from the ACIS Admin database
		/// </summary>
		/// <param name="oAdminDatabase">
		/// IKdoDatabase object containing the ACIS Admin database
		/// </param>
		private void LoadBatchClasses ( IKdoDatabase oAdminDatabase )
		{
			lock  (m_oAdminDataLock )
			{
				IKdoRecordset oBatchRecordset = null ;
				IKdoRecordset oQueueRecordset = null ;
				m_oBatchClassHash.Clear ( ) ;
				try
				{
					// Both queries sort by BatchDefID so the queue rows can be walked in step with
					// the batch rows in a single pass, like a merge join.
					string strSQL = "SELECT * FROM BatchDef WHERE (BatchDefID <> 0) AND (BatchDef.PublishedBatchDefID = 0) ORDER BY BatchDefID" ;
					oBatchRecordset = oAdminDatabase.OpenRecordset ( strSQL ) ;

					// QueueID is the second sort key, so modules are added in queue order within
					// each batch class.
					strSQL = "SELECT * FROM Queue WHERE PublishedBatchDefID=0 ORDER BY BatchDefID, QueueID" ;
					oQueueRecordset = oAdminDatabase.OpenRecordset ( strSQL ) ;

					while ( !oBatchRecordset.EOF )
					{
						int nCurrentBatchDefID = oBatchRecordset.get_FieldValueLong ( "BatchDefID" ) ;
						string strBatchName =  oBatchRecordset.get_FieldValueString ( "Name" ) ;
						string strBatchDescription = oBatchRecordset.get_FieldValueString ( "Description" ) ;
						ACBatchClass oNewBatchClass = new ACBatchClass ( nCurrentBatchDefID , strBatchName , strBatchDescription ) ;

						// The queue cursor is not reset for each batch class; it moves forward
						// only and stops at the first row of the next BatchDefID. A queue row
						// whose BatchDefID is higher than the current batch row stops the loop for
						// that batch class; a row with a lower BatchDefID has no batch row and is skipped.
						while ( !oQueueRecordset.EOF )
						{
							int nBatchDefID = oQueueRecordset.get_FieldValueLong ( "BatchDefID" ) ;
							if ( nBatchDefID < nCurrentBatchDefID )
							{
								oQueueRecordset.MoveNext () ;
								continue ;
							}
							if ( nCurrentBatchDefID != nBatchDefID )
							{
								break ;
							}

							int nModuleID = oQueueRecordset.get_FieldValueLong ( "ProcessID" ) ;
							
							string strUniqueID = string.Empty;
							try
							{
								// A ProcessID with no entry makes the indexer return null, and the
								// ToString call on it throws; the catch logs the known map before
								// rethrowing.
								strUniqueID = m_oModuleIDHash[nModuleID].ToString () ;
							}
							catch ( Exception oException )
							{
								CaptureLog captureLog = new CaptureLog ();
								StringBuilder strLogBuilder = new StringBuilder ();
								
								// Log the modules found in ModuleIDHash to help locate renamed modules
								IDictionaryEnumerator oHashEnumerator = m_oModuleIDHash.GetEnumerator ();
								while ( oHashEnumerator.MoveNext () )
								{
									strLogBuilder.AppendFormat ( "{0}: {1}\n" , oHashEnumerator.Key , oHashEnumerator.Value );
								}
								
								// Reads the catalog again to compare the number of rows with the
								// number of entries in the map.
								strLogBuilder.AppendFormat ( "\nExpected m_oModuleIDHash count = {0}" , m_oACDatabase.GetFunctionProcessesArr().Length );
								strLogBuilder.AppendFormat ( "\nActual m_oModuleIDHash count = {0}" , m_oModuleIDHash.Count );

								strLogBuilder.AppendFormat ( "\nLooking for nModuleID = {0}" , nModuleID );
								captureLog.LogError ( "ACDataReader.LoadBatchClasses()" , 244, 0, 0, 0, 0, 
									strLogBuilder.ToString (), "", oException.StackTrace );

								// This always throws, so the code below runs only when the lookup
								// succeeded.
								AcisConfigException.ThrowAcisConfigException( this , oException );
							}
						
							// GetModuleByID returns a copy, so each batch class gets its own
							// module objects, not the cached ones.
							ACModule oNewModule = GetModuleByID ( strUniqueID ) ;
							oNewBatchClass.AddModule ( oNewModule ) ;
							
							oQueueRecordset.MoveNext () ;
						}

						// Batch classes are keyed by name, so two batch definitions with the same
						// name make Add throw.
						m_oBatchClassHash.Add ( oNewBatchClass.BatchClassName , oNewBatchClass ) ;

						oBatchRecordset.MoveNext () ;
					}
				}
				finally
				{
					if ( oBatchRecordset != null )
					{
						oBatchRecordset.Close () ;
						// The COM recordsets are released in this block even when the load throws,
						// so the admin database is not left with open cursors.
						if (Marshal.IsComObject(oBatchRecordset)) Marshal.ReleaseComObject(oBatchRecordset);
						oBatchRecordset = null ;
					}

					if ( oQueueRecordset != null )
					{
						oQueueRecordset.Close () ;
						if (Marshal.IsComObject(oQueueRecordset)) Marshal.ReleaseComObject(oQueueRecordset);
						oQueueRecordset = null ;
					}
				}
			}
		}
		#endregion
		#region Get Live Admin Info
		/// <summary>
		/// Returns a list of all modules
		/// </summary>
		/// <returns>
		/// ICollection containing a list of modules
		/// </returns>
		public ICollection GetModuleList ()
		{
			lock  ( m_oAdminDataLock )
			{
				ArrayList oModuleList = new ArrayList ( ) ;
				// A new list is returned so that callers can enumerate it while LoadProcesses
				// rebuilds the cache under the lock.
				foreach ( object o in m_oLiveModuleList )
				{
					oModuleList.Add ( o ) ;
				}
				return ( oModuleList  ) ;
			}
		}
		/// <summary>
		/// Returns a list of all batch classes
		/// </summary>
		/// <returns>
		/// ICollection containing a list of batch classes
		/// </returns>
		public ICollection GetBatchClassList ()
		{
			lock  ( m_oAdminDataLock )
			{
				ArrayList oBatchClassList = new ArrayList ( ) ;
				foreach ( object o in m_oBatchClassHash.Values )
				{
					oBatchClassList.Add ( o ) ;
				}
				return ( oBatchClassList  ) ;
			}
		}
		/// <summary>
		/// Returns a list of all users
		/// </summary>
		/// <returns>
		/// ICollection containing a list of users
		/// </returns>
		public ICollection GetUsers ()
		{
			// The internal list is returned without a copy or a lock, so DeleteUser changes what
			// callers see.
			return m_oUserList ;
		}
		/// <summary>
		/// Returns a specific module by its id
		/// </summary>
		/// <param name="strUniqueID">
		/// String value containing the unique id of the desired module</param>
		/// <returns>
		/// An ACModule representing the desired module, or nulls if the id
		/// doesn't match any known module
		/// </returns>
		public ACModule GetModuleByID ( string strUniqueID )
		{
			lock  ( m_oAdminDataLock )
			{
				if ( m_oModuleHash.ContainsKey ( strUniqueID ) )
				{
					// A copy of the module is returned, so callers cannot change the cached
					// instance.
					return  new ACModule ( (ACModule) m_oModuleHash [ strUniqueID ] )  ;
				}
				else
				{
					return null ;
				}
			}
		}
		/// <summary>
		/// Returns a specific batch class by its id
		/// </summary>
		/// <param name="nBatchClassID">
		/// Integer value containing the id of the desired batch class</param>
		/// <returns>
		/// An ACBatchClass representing the desired batch class, or nulls if the id
		/// doesn't match any known batch class
		/// </returns>
		public ACBatchClass GetBatchClassByID ( int nBatchClassID )
		{
			foreach ( ACBatchClass oBatchClass in m_oBatchClassHash.Values )
			{
				if ( oBatchClass.BatchClassID == nBatchClassID )
				{
					// The match is found by ID but returned through the name lookup, so the caller
					// gets a copy; if two classes share an ID, the first one met is used.
					return  GetBatchClassByName ( oBatchClass.BatchClassName ) ;
				}
			}

			return null;
		}
		/// <summary>
		/// Returns a specific batch class by its name
		/// </summary>
		/// <param name="strBatchClassName">
		/// String value containing the name of the desired batch class</param>
		/// <returns>
		/// An ACBatchClass representing the desired batch class, or nulls if the name
		/// doesn't match any known batch class
		/// </returns>
		public ACBatchClass GetBatchClassByName ( string strBatchClassName )
		{
			if ( m_oBatchClassHash.ContainsKey ( strBatchClassName )  )
			{
				// This copy shares the same module references as the cached batch class.
				return  new ACBatchClass ( (ACBatchClass) m_oBatchClassHash [ strBatchClassName ] )  ;
			}
			else
			{
				return null ;
			}
		}
		/// <summary>
		/// Returns a list of modules assigned to a particular user
		/// </summary>
		/// <param name="nProfilePrimaryKey">
		/// Integer value containing the user's primary key</param>
		/// <returns>
		/// ICollection containing the list of modules in the queue</returns>
		public ICollection GetModulesByUser ( int nProfilePrimaryKey )
		{
			lock  ( m_oAdminDataLock )
			{
				//use hashtable because multiple groups may include the same module
				Hashtable ht = new Hashtable () ;

				if ( !m_oACDatabase.IsDatabaseOpen () )
				{
					throw new AcisConfigException ( this , AcisConfigExceptionEnum.CantOpenBatchDatabase ) ;
				}

				//get modules based on rights assigned to this user
				Array oRights ;
				oRights = m_oACDatabase.GetAssignedRightsArr ( nProfilePrimaryKey , RightType.Modules) ;
				if ( oRights != null )
				{
					foreach ( RightsRow oRow in oRights )
					{
						if ( !oRow.Deleted )
						{
							// For module rights, RightID holds the numeric ProcessID as text;
							// Int32.Parse throws if it does not.
							int ModuleID = Int32.Parse(oRow.RightID); 
							if ( m_oModuleIDHash.Contains ( ModuleID ) )
							{
								string strUniqueID = m_oModuleIDHash[ModuleID].ToString () ;
								ACModule oModule = GetModuleByID (strUniqueID) ;
								if ( oModule != null )
								{
									// Add without a key check means a module granted twice
									// directly to the same user throws; only the group rights
									// below skip duplicates.
									ht.Add ( oModule.UniqueID , oModule ) ;
								}
							}
						}
					}
				}

				//get modules based on rights assigned to the member's groups
				Array oGroups = m_oACDatabase.GetMemberGroupsArr ( nProfilePrimaryKey ) ;
				if ( oGroups != null )
				{
					foreach ( GroupRow oGroup in oGroups )
					{
						// Group rights are read through the group's own profile key and merged
						// with the user's rights, keeping the first copy of each module.
						int nProfilePK = oGroup.ProfilePrimaryKey ;
						oRights = m_oACDatabase.GetAssignedRightsArr ( nProfilePK , RightType.Modules) ;
                
						if ( oRights != null )
						{
							foreach ( RightsRow oRow in oRights )
							{
								if ( !oRow.Deleted )
								{
									int ModuleID = Int32.Parse(oRow.RightID); 
									if ( m_oModuleIDHash.Contains ( ModuleID ) )
									{
										string strUniqueID = m_oModuleIDHash[ModuleID].ToString () ;
										ACModule oModule = GetModuleByID (strUniqueID) ;
										if ( oModule != null )
										{
											if ( !ht.ContainsKey ( oModule.UniqueID ) )
											{
												ht.Add ( oModule.UniqueID , oModule ) ;
											}
										}
									}
								}
							}
						}
						
					}
				}

				// Values is a view of a local table, so the result is not shared with any other
				// call.
				return ht.Values ;
			}
		}
		/// <summary>
		/// Returns a list of batch classes assigned to a particular user
		/// </summary>
		/// <param name="nProfilePrimaryKey">
		/// Integer value containing the user's primary key</param>
		/// <returns>
		/// ICollection containing the list of batch classes</returns>
		public ICollection GetBatchClassesByUser ( int nProfilePrimaryKey )
		{
			Hashtable ht = new Hashtable ( ) ;
			if ( !m_oACDatabase.IsDatabaseOpen () )
			{
				throw new AcisConfigException ( this , AcisConfigExceptionEnum.CantOpenBatchDatabase ) ;
			}

			//get batch classes based on rights assigned to this user
			Array oRights = m_oACDatabase.GetAssignedRightsArr (nProfilePrimaryKey , RightType.BatchClasses)  ;
			if ( oRights != null )
			{
				foreach ( RightsRow oRow in oRights )
				{
					if ( !oRow.Deleted )
					{
						// For batch class rights, RightID is the batch class name, not a number.
						ACBatchClass oBatchClass = GetBatchClassByName ( oRow.RightID ) ;
						if ( oBatchClass != null )
						{
							ht.Add ( oRow.RightID , oBatchClass ) ;
						}
					}
				}
			}

			//get batch classes based on rights assigned to the member's groups
			Array oGroups = m_oACDatabase.GetMemberGroupsArr ( nProfilePrimaryKey ) ;
			if ( oGroups != null )
			{
				foreach ( GroupRow oGroup in oGroups )
				{
					oRights = m_oACDatabase.GetAssignedRightsArr ( oGroup.ProfilePrimaryKey , RightType.BatchClasses)  ;
					if ( oRights != null )
					{
						foreach ( RightsRow oRow in oRights )
						{
							if ( !oRow.Deleted )
							{
								if ( !ht.ContainsKey ( oRow.RightID ) )
								{
									ACBatchClass oBatchClass = GetBatchClassByName ( oRow.RightID ) ;
									if ( oBatchClass != null )
									{
										ht.Add ( oRow.RightID , oBatchClass ) ;
									}
								}
							}
						}
					}
				}
			}

			return ht.Values ;
		}
		/// <summary>
		/// Deletes the specified user and its rights from the database
		/// </summary>
		/// <param name="nProfilePrimaryKey"></param>
		public void DeleteUser ( int nProfilePrimaryKey )
		{
			if ( !m_oACDatabase.IsDatabaseOpen () )
			{
				throw new AcisConfigException ( this , AcisConfigExceptionEnum.CantOpenBatchDatabase ) ;
			}

			// The user is deleted in the database before the cache; if the delete throws, the
			// cached list keeps the user.
			m_oACDatabase.DeleteUser ( nProfilePrimaryKey )  ;

			for ( int i = 0 ; i < m_oUserList.Count ; i++ )
			{
				AcisUser oUser = (AcisUser) m_oUserList [ i ] ;
				if ( oUser.PrimaryKey == nProfilePrimaryKey )
				{
					m_oUserList.RemoveAt ( i ) ;
					// Only the first cached user with this key is removed.
					return ;
				}
			}
		}
		#endregion
		#region IDisposable Members

		public void Dispose()
		{
			if ( m_oACDatabase != null )
			{
				// The database is closed before the client is disposed; setting the field to null
				// lets Init build a new client later.
				m_oACDatabase.CloseDatabase ( ) ;
				m_oACDatabase.Dispose ( ) ;
				m_oACDatabase = null ;
			}
		}
		#endregion
	}
}
