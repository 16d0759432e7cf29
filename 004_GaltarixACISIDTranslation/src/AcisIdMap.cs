/*
 * Stores and looks up translations between original and new integer IDs, keyed by batch class
 * GUID, table and column, in the AcisIdMap database table and through stored procedures. A single
 * cached AcisBatchClassIdMaps holds the map set of one batch class at a time. Saving replaces that
 * cache after a commit, a full retrieval from the database fills it, and deleting that batch class
 * empties it. Single-ID lookups use the cache only when its GUID matches and otherwise query the
 * database without filling the cache. Every database step opens its own connection, and failures
 * are rethrown as DorvolinException.
 */
using System;
using System.Data.OleDb;
using System.Runtime.InteropServices;


using System.Text;
using System.Resources;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Error;
using Galtarix.CaptureDataObjects;

namespace Galtarix.ACIS.IDTranslation
{
    /// <summary>
    /// The ACIS Id Map object.
    /// Supports batch class conversion for id translation.
    /// </summary>
    [Serializable]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("62F9D316-C2A2-463d-B109-32705AB3AF82")]
    [ComVisible(true)]
    public class AcisIdMap : IAcisIdMap
    {
        #region Constants

        /// <summary>
        /// Module name passed to every DorvolinException raised here.
        /// </summary>
        private const string cm_strModuleID = "AcisIdMap";
        /// <summary>
        /// Table and column names used both by the insert in SaveIdTranslations and by the field
        /// reads in GetAcisIdMapsFromDb, so they must match the database schema.
        /// </summary>
        private const string cm_strTblAcisIdMap = "AcisIdMap";
        private const string cm_strBatchDefGUID = "BatchDefGUID";
        private const string cm_strColumnName = "ColumnName";
        private const string cm_strNewID = "NewID";
        private const string cm_strOriginalID = "OriginalID";
        private const string cm_strTableName = "TableName";
        /// <summary>
        /// Parameter names passed to the stored procedures; these must match the procedure
        /// parameter names.
        /// </summary>
        private const string cm_strPrmBatchDefGUID = "strBatchDefGUID";
        private const string cm_strPrmColumnName = "strColumnName";
        private const string cm_strPrmInputID = "nInputID";
        private const string cm_strPrmTableName = "strTableName";

        #endregion Constants
        #region Enums

        /// <summary>
        /// Error codes for the ACIS Id maps class. 
        /// </summary>
        public enum AcisTranslationErrorEnum
        {
            /// <summary>
            /// Could not find the ACIS ID cache.
            /// </summary>
            AcisMapInfoNotFound = 1001
        }

        /// <summary>
        /// Chooses which cached lookup GetMapInfoFromCacheObject uses: a linear scan on the new ID,
        /// or a direct key lookup on the original ID.
        /// </summary>
        private enum RetrieveTokenEnum
        {
            ByNewID,
            ByOriginalId
        }

        #endregion Enums

        /// <summary>
        /// The single-slot cache. It starts as an empty map set, so the first lookup for any real
        /// batch class misses and goes to the database.
        /// </summary>
        private AcisBatchClassIdMaps m_AcisBCIdMaps = new AcisBatchClassIdMaps();
        #region Database IDs and Operations

        #region SaveIdTranslations

        /// <summary>
        /// Saves the ACIS Id Map objects.
        /// </summary>
        /// <param name="oAcisBCIdMaps"></param>
        public void SaveAcisBatchClassIdTranslations(IAcisBatchClassIdMaps oAcisBCIdMaps)
        {
            // The GUID written to each row comes from the maps object's BatchDefGuid getter, which
            // formats it in braces ("B" format), and not from the individual entries.
            this.SaveIdTranslations(oAcisBCIdMaps.BatchDefGuid, oAcisBCIdMaps.AcisMapInfoCollection);
        }

        /// <summary>
        /// Saves the ACIS Id Map objects.
        /// </summary>
        /// <param name="strBatchDefGuid"></param>
        /// <param name="oAcisMapInfoCollection"></param>
        public void SaveIdTranslations(string strBatchDefGuid, IAcisMapInfoCollection oAcisMapInfoCollection)
        {
            IKdoDatabase oDatabase = null;
            IKdoRecordset oRecordset = null;
            try
            {
                // Start a transaction
                oDatabase = this.GetDatabase();
                // The transaction makes the whole collection insert as one unit: either every row
                // is committed or, through the catch block, none are.
                oDatabase.BeginTransaction();
                oRecordset = oDatabase.OpenTableForInsert(cm_strTblAcisIdMap);

                // Execute those transactions
                foreach (IAcisIdMapInfo oMapInfo in oAcisMapInfoCollection)
                {
                    // Each entry becomes one row, and the batch GUID column takes the method
                    // argument rather than the entry's own BatchDefGUID property.
                    oRecordset.AddNew();
                    oRecordset.set_FieldValue(cm_strBatchDefGUID, strBatchDefGuid);
                    oRecordset.set_FieldValue(cm_strColumnName, oMapInfo.ColumnName);
                    oRecordset.set_FieldValue(cm_strNewID, oMapInfo.NewID);
                    oRecordset.set_FieldValue(cm_strOriginalID, oMapInfo.OriginalID);
                    oRecordset.set_FieldValue(cm_strTableName, oMapInfo.TableName);
                    oRecordset.Update();
                }

                // If everything worked, commits
                oDatabase.CommitTransaction();

                // Save in cache, also over a cached look-up of the same GUID.
                // The caller's collection is stored as it is, so later changes to it by the
                // caller also show in the cache.
                m_AcisBCIdMaps.AcisMapInfoCollection = oAcisMapInfoCollection;
                // The cache is replaced only after a successful commit, so a failed save leaves
                // the previous cache unchanged.
                m_AcisBCIdMaps.BatchDefGuid = strBatchDefGuid;
            }
            catch (Exception oEx)
            {
                // Rollback is attempted only while the connection is still open and inside a
                // transaction. A failure in GetDatabase leaves oDatabase null, so there is nothing
                // to roll back.
                if (oDatabase != null)
                {
                    // If any errors occur, rolls back.
                    if (oDatabase.IsOpen && oDatabase.IsInTransaction)
                    {
                        oDatabase.RollbackTransaction();
                    }
                }
                // This always throws, so the rollback above must come before it.
                this.ThrowAsDorvolinException(oEx);
            }
            finally
            {
                // The recordset is closed and released before its database connection.
                this.CloseAndReleaseRecordset(ref oRecordset);
                this.CloseAndReleaseDatabase(ref oDatabase);
            }
        }

        #endregion SaveIdTranslations

        #region RetrieveIdTranslations

        /// <summary>
        /// Returns the ACIS Batch Class Id Maps Specified.
        /// </summary>
        /// <param name="strBatchDefGUID">Determines which Batch Class to retrieve</param>
        /// <returns>A Batch Class ID Map class if found, null if not.</returns>
        public IAcisBatchClassIdMaps RetrieveIdTranslations(string strBatchDefGUID)
        {
            // look in cache
            if (m_AcisBCIdMaps.IsSameBatchDefGuid(strBatchDefGUID))
            {
                // Returns the cached instance itself. Changes the caller makes to it therefore
                // also change the cache.
                return m_AcisBCIdMaps;
            }

            // Look in db.
            AcisBatchClassIdMaps oAcisIdMaps = GetAcisIdMapsFromDb(strBatchDefGUID);
            // GetAcisIdMapsFromDb either returns an object or throws. A batch class with no rows
            // therefore comes back with an empty collection, and that empty result is cached too.
            if (oAcisIdMaps != null)
            {
                // Found, so save to a cache
                m_AcisBCIdMaps = oAcisIdMaps;
            }

            return oAcisIdMaps;
        }

        #endregion RetrieveIdTranslations
        #region RetrieveOriginalId

        /// <summary>
        /// Retrieves an original ID given a new id
        /// </summary>
        /// <param name="strBatchDefGUID"></param>
        /// <param name="strTable"></param>
        /// <param name="strColumn"></param>
        /// <param name="nNewId"></param>
        /// <returns></returns>
        public int RetrieveOriginalId(string strBatchDefGUID, string strTable, string strColumn, int nNewId)
        {
            // See if in cache
            if (m_AcisBCIdMaps.IsSameBatchDefGuid(strBatchDefGUID))
            {
                // On a cache hit, a missing entry throws AcisMapInfoNotFound. The database path
                // below returns 0 when no row is found.
                IAcisIdMapInfo oAcisIdMapInfo = this.GetMapInfoFromCacheObject(RetrieveTokenEnum.ByNewID, strBatchDefGUID, strTable, strColumn, nNewId);
                return oAcisIdMapInfo.OriginalID;
            }

            // Look in DB
            return this.GetIdFromStoredProcedure("procRetrieveOrigiIDFrmAciIDMap", strBatchDefGUID, strTable, strColumn, nNewId);
        }

        #endregion RetrieveOriginalId
        #region RetrieveNewId

        /// <summary>
        /// Retrieves a new id given an original id
        /// </summary>
        /// <param name="strBatchDefGUID"></param>
        /// <param name="strTable"></param>
        /// <param name="strColumn"></param>
        /// <param name="nOriginalId"></param>
        /// <returns></returns>
        public int RetrieveNewId(string strBatchDefGUID, string strTable, string strColumn, int nOriginalId)
        {
            // See if in cache
            if (m_AcisBCIdMaps.IsSameBatchDefGuid(strBatchDefGUID))
            {
                // Uses the dictionary key (GUID, table, column, original ID), so this cached
                // lookup costs a single hash lookup instead of a scan.
                IAcisIdMapInfo oAcisIdMapInfo = this.GetMapInfoFromCacheObject(RetrieveTokenEnum.ByOriginalId, strBatchDefGUID, strTable, strColumn, nOriginalId);
                return oAcisIdMapInfo.NewID;
            }

            // Look in db
            return this.GetIdFromStoredProcedure("procRetrieveNewIdFromAcisIdMap", strBatchDefGUID, strTable, strColumn, nOriginalId);
        }

        #endregion RetrieveNewId
        #region DeleteIdTranslations

        /// <summary>
        /// Deletes the entries of BatchDefGUID from the ACIS ID Cache
        /// </summary>
        /// <param name="strBatchDefGUID">Target batch class</param>
        public void DeleteIdTranslations(string strBatchDefGUID)
        {
            IKdoDatabase oDatabase = null;
            try
            {
                oDatabase = this.GetDatabase();
                // Both the command and its parameter are wrapped in using blocks, so they are
                // disposed, parameter first, even when Execute throws.
                IKdoCommand oCommand = oDatabase.GetNewCommand("procDeleteAcisIDMapTranslation", CommandType.kdoCmdStoredProcedure);
                using (KcCommand objCommand = new KcCommand(ref oCommand))
                {
                    IKdoParameter oParameter = oCommand.AddParameter(cm_strPrmBatchDefGUID, strBatchDefGUID, 0, ParameterType.kdoInput);
                    using (new KcParameter(ref oParameter))
                    {
                        // The cache is cleared only after the stored procedure has run without
                        // error. It is left alone when it holds a different batch class.
                        oCommand.Execute(false);
                        // Delete from cache
                        if (m_AcisBCIdMaps.IsSameBatchDefGuid(strBatchDefGUID))
                        {
                            m_AcisBCIdMaps.AcisMapInfoCollection = null;
                            m_AcisBCIdMaps.BatchDefGuid = Guid.Empty.ToString();
                        }
                    }
                }
                // Clears the local reference after the wrapper has disposed the command.
                oCommand = null;
            }
            catch (Exception oEx)
            {
                // Here a malformed GUID string from IsSameBatchDefGuid is also wrapped, because
                // the check runs inside the try block.
                this.ThrowAsDorvolinException(oEx);
            }
            finally
            {
                this.CloseAndReleaseDatabase(ref oDatabase);
            }
        }

        #endregion DeleteIdTranslations

        #endregion Database IDs and Operations

        #region Private Functions

        /// <summary>
        /// Creates and opens a new connection on each call. Every caller owns the result and must
        /// hand it to CloseAndReleaseDatabase in a finally block.
        /// </summary>
        private IKdoDatabase GetDatabase()
        {
            IKdoDatabase oDatabase = new KdoDatabaseClass();
            oDatabase.ActivatePassword = "<DATABASE_ACTIVATE_PASSWORD>";
            oDatabase.Open();

            return oDatabase;
        }

        /// <summary>
        /// Errors from Close are swallowed so that cleanup in a finally block does not replace the
        /// exception already in flight. The ref parameter nulls the caller's variable, so a second
        /// call does nothing.
        /// </summary>
        private void CloseAndReleaseDatabase(ref IKdoDatabase oDatabase)
        {
            if (oDatabase != null)
            {
                if (oDatabase.IsOpen)
                {
                    try
                    {
                        oDatabase.Close();
                    }
                    catch (Exception)
                    { }
                }
                // Only runtime-callable wrappers can be released this way. A managed
                // implementation is simply dropped.
                if (Marshal.IsComObject(oDatabase))
                    Marshal.ReleaseComObject(oDatabase);
                oDatabase = null;
            }
        }

        /// <summary>
        /// Same release pattern as CloseAndReleaseDatabase, but here an exception from Close does
        /// propagate.
        /// </summary>
        private void CloseAndReleaseRecordset(ref IKdoRecordset oRecordset)
        {
            if (oRecordset != null)
            {
                oRecordset.Close();
                if (Marshal.IsComObject(oRecordset))
                    Marshal.ReleaseComObject(oRecordset);
                oRecordset = null;
            }
        }

        /// <summary>
        /// Callers therefore see one exception type: DorvolinException instances pass through as
        /// they are, and any other exception is wrapped with this module's ID.
        /// </summary>
        private void ThrowAsDorvolinException(Exception oException)
        {
            if (oException is DorvolinException)
            {
                // Rethrow
                throw oException;
            }
            
            // Encapsulate exception
            throw new DorvolinException(cm_strModuleID, oException);
        }

        /// <summary>
        /// Runs one of the two single-ID lookup procedures with the same four inputs and returns
        /// the first column of the first row. It returns 0 when the procedure yields no row.
        /// </summary>
        private int GetIdFromStoredProcedure(string strStoredProcedure, string strBatchDefGUID, string strTable, string strColumn, int nInputID)
        {
            int nID = 0;
            IKdoDatabase oDatabase = null;
            try
            {
                // Retrieve from db
                oDatabase = this.GetDatabase();
                // The generic disposer and the KcParameter wrappers are nested, so the parameters
                // are disposed before the command that owns them.
                IKdoCommand oCommand = oDatabase.GetNewCommand(strStoredProcedure, CommandType.kdoCmdStoredProcedure);
                using (DorvolinKdoComDisposer<IKdoCommand> objCommand = new DorvolinKdoComDisposer<IKdoCommand>(ref oCommand))
                {
                    IKdoParameter oPrmBatchDefGUID = oCommand.AddParameter(cm_strPrmBatchDefGUID, strBatchDefGUID, 0, ParameterType.kdoInput);
                    IKdoParameter oPrmTableName = oCommand.AddParameter(cm_strPrmTableName, strTable, 0, ParameterType.kdoInput);
                    IKdoParameter oPrmColumnName = oCommand.AddParameter(cm_strPrmColumnName, strColumn, 0, ParameterType.kdoInput);
                    IKdoParameter oPrmInputID = oCommand.AddParameter(cm_strPrmInputID, nInputID, 0, ParameterType.kdoInput);
                    using (new KcParameter(ref oPrmBatchDefGUID))
                    using (new KcParameter(ref oPrmTableName))
                    using (new KcParameter(ref oPrmColumnName))
                    using (new KcParameter(ref oPrmInputID))
                    {
                        // Get the recordset object.
                        IKdoRecordset oRecordset = null;
                        // This recordset is opened from the command rather than from the database.
                        // Only the first row is read.
                        oRecordset = oCommand.OpenRecordset();

                        // using block will clean up com object reference.
                        // See above. This object is read-through, so no fields are needed to be updated. Just retrieve and close.
                        using (KcRecordset objRecordset = new KcRecordset(ref oRecordset))
                        {
                            // With an empty result nID keeps its initial 0, so a caller cannot
                            // tell "no mapping" apart from a mapping whose ID is 0.
                            if (!objRecordset.EOF)
                            {
                                // Reads the column by position 0, so the procedure must return the
                                // wanted ID as its first column.
                                nID = objRecordset.get_FieldValueLong(0);
                            }
                        }
                    }
                }
            }
            catch (Exception oEx)
            {
                this.ThrowAsDorvolinException(oEx);
            }
            finally
            {
                this.CloseAndReleaseDatabase(ref oDatabase);
            }

            return nID;
        }

        // For retrieving IDs from the Database
        private AcisBatchClassIdMaps GetAcisIdMapsFromDb(string strBatchDefGUID)
        {
            // Setting the GUID first means each entry added below carries it in braced form. The
            // setter parses the string, so a malformed value throws here, before the try block.
            AcisBatchClassIdMaps oAcisIdMaps = new AcisBatchClassIdMaps();
            oAcisIdMaps.BatchDefGuid = strBatchDefGUID;
            
            IKdoDatabase oDatabase = null;

            try
            {
                // Open Database
                oDatabase = this.GetDatabase();
                // Returns every mapping row of one batch class. Each row is added to a fresh map
                // set, which RetrieveIdTranslations then caches.
                IKdoCommand oCommand = oDatabase.GetNewCommand("procGetAcisIdMapTranslations", CommandType.kdoCmdStoredProcedure);
                using (KcCommand objCommand = new KcCommand(ref oCommand))
                {
                    IKdoParameter oParameter = oCommand.AddParameter(cm_strPrmBatchDefGUID, strBatchDefGUID, 0, ParameterType.kdoInput);
                    using (new KcParameter(ref oParameter))
                    {
                        // Get the recordset object.
                        IKdoRecordset oRecordset = null;
                        oRecordset = oCommand.OpenRecordset();
                        // using block will clean up com object reference.
                        // Updates the application's ID Cache
                        using (KcRecordset objRecordset = new KcRecordset(ref oRecordset))
                        {
                            // Rows are read from the start of the result set until EOF.
                            objRecordset.MoveFirst();

                            // iterate through all nodes
                            while (oRecordset.EOF == false)
                            {
                                string strTable = objRecordset.get_FieldValueString(cm_strTableName);
                                string strColumn = objRecordset.get_FieldValueString(cm_strColumnName);
                                // Entries are keyed by lower-cased GUID, table and column plus the
                                // original ID. For example, rows (Doc, ID, 5→9) and (doc, id,
                                // 5→12) share one key, so the later row overwrites the earlier
                                // one.
                                oAcisIdMaps.AddIdMapInfo(strTable, strColumn, objRecordset.get_FieldValueLong(cm_strOriginalID), objRecordset.get_FieldValueLong(cm_strNewID));
                                objRecordset.MoveNext();
                            }
                            // Closed explicitly here; the using block still releases the COM
                            // reference afterwards.
                            objRecordset.Close();
                        }
                    }
                }
            }
            catch (Exception oEx)
            {
                // Any partly filled map set is discarded, because this call always throws.
                this.ThrowAsDorvolinException(oEx);
            }
            finally
            {
                this.CloseAndReleaseDatabase(ref oDatabase);
            }

            return oAcisIdMaps;
        }

        /// <summary>
        /// The cast succeeds only when the cached collection is the concrete AcisMapInfoCollection.
        /// The internal lookup methods exist only on that class.
        /// </summary>
        private AcisMapInfoCollection GetMapInfoCollection()
        {
            AcisMapInfoCollection oMapInfoCollection = m_AcisBCIdMaps.AcisMapInfoCollection as AcisMapInfoCollection;
            return oMapInfoCollection;
        }

        /// <summary>
        /// Turns an absent cached entry into a DorvolinException with code 1001
        /// (AcisMapInfoNotFound), so cache-hit lookups never return null to callers.
        /// </summary>
        private IAcisIdMapInfo GetMapInfoFromCacheObject(RetrieveTokenEnum eToken, string strBatchDefGUID, string strTable, string strColumn, int nLookupId)
        {
            IAcisIdMapInfo oMapInfo = null;
            if (eToken == RetrieveTokenEnum.ByNewID)
            {
                // A scan is used because keys ignore the new ID. If several original IDs map to
                // the same new ID, the first entry found in enumeration order is returned.
                oMapInfo = this.GetMapInfoCollection().GetMapInfoByNewID(strBatchDefGUID, strTable, strColumn, nLookupId);
            }
            else if (eToken == RetrieveTokenEnum.ByOriginalId)
            {
                oMapInfo = this.GetMapInfoCollection().GetMapInfoByOriginalID(strBatchDefGUID, strTable, strColumn, nLookupId);
            }
            if (oMapInfo == null)
            {
                // The resource text is formatted with four values in this order: GUID, table,
                // column and the ID that was looked up.
                string strMissingMapInfo = new DorvolinResourceManager("Galtarix.ACIS.IDTranslation.ACISTranslation").GetString("IDS_MissingMapInfo");
                string strMessage = string.Format(strMissingMapInfo, strBatchDefGUID, strTable, strColumn, nLookupId);
                throw new DorvolinException(cm_strModuleID, (int)AcisTranslationErrorEnum.AcisMapInfoNotFound, strMessage);
            }
            return oMapInfo;
        }

        #endregion Private Functions
    }
}
