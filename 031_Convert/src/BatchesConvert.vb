' Moves batches from an older installation into the current one. For each batch, a new batch
' database is created through the current system database and filled by DbXmlConverter from the
' old batch's data. Init stores normalized paths, the old version and the remote-site flag.
' ConvertBatches then walks the old batch catalog, picks a source-database factory through
' InitOldBatchDatabaseFactory, and runs ConvertBatch and then ConvertDB for each batch, reporting
' through the Status and Warning events, whose ByRef flag lets a handler cancel. The system
' database and the factory are held in fields for one run, so ConvertDB depends on ConvertBatches
' or ConvertExistingBatch setting them first. On cancellation or an escaping exception, the system
' transaction is rolled back and the files of every attempted batch are deleted.
Imports Galtarix.DBCopy
Imports System.IO
Imports Galtarix.DorvolinFileSys
Imports Galtarix.IObroVia
Imports Galtarix.DatabaseMaintenance


Friend Class BatchesConvert

    Private Const THIS_FILE As String = "BatchConvert"

    Private Const cm_strAdminDB As String = "\AdminDB\"
    ''' <summary>
    ''' Appended by plain concatenation to roots that PathFix has already ended with a backslash, so
    ''' "C:\Old\" becomes "C:\Old\PubTypes\".
    ''' </summary>
    Private Const cm_strPubTypes As String = "PubTypes\"
    ''' <summary>
    ''' Folder name combined with the server path in BatchAlreadExists and with the old path in
    ''' ConvertExistingBatch to locate batch database files.
    ''' </summary>
    Private Const cm_strBatchDB As String = "BatchDB"
    ''' <summary>
    ''' Applied as ActivatePassword on every KdoDatabaseRtc created in this class, and passed to the
    ''' factory's GetDatabase when opening the source batch.
    ''' </summary>
    Private Const KDOLIB_ACTIVATE_PASSWORD As String = "<KDOLIB_ACTIVATE_PASSWORD>"

    Private Const cm_strBatch As String = "Batch"
    Private Const cm_strQueue As String = "Queue"
    Private Const cm_strBatchDef As String = "BatchDef"

    Private Const cm_strBatchDefID As String = "BatchDefID"
    Private Const cm_strProcessID As String = "ProcessID"
    Private Const cm_strEnabled As String = "Enabled"

    Private Const cm_strState As String = "State"
    Private Const cm_strQueueID As String = "QueueID"
    Private Const cm_strExternalBatchID As String = "ExternalBatchID"
    Private Const cm_strBatchName As String = "BatchName"
    Private Const cm_strPriority As String = "Priority"
    Private Const cm_strClassName As String = "ClassName"
    Private Const cm_strCreationDate As String = "CreationDate"
    Private Const cm_strStationID As String = "StationID"
    Private Const cm_strContainsErrors As String = "ContainsErrors"
    Private Const cm_strBatchGUID As String = "BatchGUID"
    Private Const cm_strValProfileKey As String = "ValProfileKey"
    Private Const cm_strImageDirCopy As String = "ImageDirCopy"
    Private Const cm_strImageDir As String = "ImageDir"
    Private Const cm_strCentralSiteImageDir As String = "CentralSiteImageDir"
    Private Const cm_strActualPages As String = "ActualPages"
    Private Const cm_strActualDocs As String = "ActualDocs"
    Private Const cm_strInternalFlags As String = "InternalFlags"
    Private Const cm_strDescription As String = "Description"
    Private Const cm_strAcisPUtilSignature As String = "AcisPUtilSignature"
    Private Const cm_strInProgressState As String = "InProgressState"
    Private Const cm_strInProgressString As String = "InProgressString"
    Private Const cm_strCreationTimeZone As String = "CreationTimeZone"
    Private Const cm_strCreationSiteGUID As String = "CreationSiteGUID"
    Private Const cm_strCreationSiteName As String = "CreationSiteName"
    Private Const cm_strCreationSiteTZName As String = "CreationSiteTZName"
    Private Const cm_strReceivedDate As String = "ReceivedDate"
    Private Const cm_strReceivedTimeZone As String = "ReceivedTimeZone"
    Private Const cm_strReceivedSiteGUID As String = "ReceivedSiteGUID"
    Private Const cm_strReceivedSiteName As String = "ReceivedSiteName"
    Private Const cm_strReceivedSiteTZName As String = "ReceivedSiteTZName"
    Private Const cm_strOldState As String = "OldState"
    Private Const cm_strLockID As String = "LockID"
    Private Const cm_strNextSiteGUID As String = "NextSiteGUID"
    Private Const cm_strNextSiteName As String = "NextSiteName"

    ''' <summary>
    ''' ProcessID value that UpdateACISQueue searches for in the Queue table and writes into the row
    ''' it inserts when no row matches.
    ''' </summary>
    Private Const cm_lAbsPID_ACIS As Integer = 15000

    ''' <summary>
    ''' Integer codes compared against the Batch table's State column; UpdateACISQueue acts only
    ''' when State equals eStateComplete (64).
    ''' </summary>
    Private Enum AbsBatchState
        eStateComplete = 64
        eStateReady = 2
        eStateInProgress = 4
    End Enum

    ''' <summary>
    ''' Raised after each successful conversion; in ConvertBatches, a handler that sets bCancel to
    ''' True stops the loop before the next catalog row.
    ''' </summary>
    Public Event Status(ByVal strStatus As String, ByRef bCancel As Boolean)

    ''' <summary>
    ''' Raised when a batch fails to convert or page licensing cannot be set; in ConvertBatches,
    ''' setting bCancel to True stops the loop as with Status.
    ''' </summary>
    Public Event Warning(ByVal strWarning As String, ByRef bCancel As Boolean)

    Private m_strACServerPath As String
    Private m_strACLocalPath As String
    Private m_strOldACPath As String
    Private m_bRemoteSite As Boolean
    ''' <summary>
    ''' System database for the current run. ConvertDB creates each new batch through it and rolls
    ''' back its transaction on failure, so it must be set before ConvertDB runs; ConvertBatches
    ''' clears it when the run ends.
    ''' </summary>
    Private m_oKdoDbACSystem As Galtarix.IKdoLib.KdoDatabase
    Private m_eOldACVersion As ACVersionsEnum
    Private m_lServicePackNum As Long
    ''' <summary>
    ''' Source of the old batch databases, chosen by InitOldBatchDatabaseFactory at the start of
    ''' each run. ConvertBatch and ConvertDB also ask it whether to close the source database after
    ''' conversion.
    ''' </summary>
    Private m_oOldBatchDatabaseFactory As _BatchDatabaseFactory

    ''' <summary>
    ''' Must run before any conversion. PathFix makes all three paths end with a backslash, and the
    ''' PubTypes concatenation in ConvertDB relies on that.
    ''' </summary>
    Public Sub Init(
        ByVal strACLocalPath As String,
        ByVal strACServerPath As String,
        ByVal strOldACPath As String,
        ByVal bRemoteSite As Boolean,
        ByVal eOldACVersion As ACVersionsEnum,
        ByVal lServicePackNum As Long)

        m_strACServerPath = PathFix(strACServerPath)
        m_strACLocalPath = PathFix(strACLocalPath)
        m_strOldACPath = PathFix(strOldACPath)
        m_bRemoteSite = bRemoteSite
        m_eOldACVersion = eOldACVersion
        m_lServicePackNum = lServicePackNum
    End Sub
    ''' <summary>
    ''' Converts every catalog batch in ExternalBatchID order unless a handler cancels. When
    ''' bCheckBatchExists is True, batches whose new .mdb file already exists are skipped and a
    ''' failed batch has its files deleted; when False, nothing is skipped and failed batches keep
    ''' their files. Any exception escaping the loop rolls back the system transaction, deletes the
    ''' files of every attempted batch and is rethrown.
    ''' </summary>
    Public Sub ConvertBatches(ByRef oKdoDbBatchCatOld As Galtarix.IKdoLib.KdoDatabase,
                              ByRef oKdoDbACSystem As Galtarix.IKdoLib.KdoDatabase,
                              Optional ByVal bCheckBatchExists As Boolean = True)

        Dim lExternalBatchID As Integer
        Dim lPubBatchDefID As Integer
        Dim oColBatchIDs As Collection
        Dim oRS As Galtarix.IKdoLib.KdoRecordset
        Dim oRSCustomStringStorage As Galtarix.IKdoLib.KdoRecordset = Nothing
        Dim strBatchName As String
        Dim strClassName As String
        Dim strErrMsg As String
        Dim strMsg As String
        Dim bCancel As Boolean

        strErrMsg = String.Empty
        oColBatchIDs = New Collection()

        ' Because of the inner join, a catalog row whose ProcessID has no Processes match is never
        ' converted. The recordset is opened before the Try so that the Finally block can always
        ' close it.
        oRS = oKdoDbBatchCatOld.OpenRecordset("SELECT BatchCatalog.*, Processes.UniqueID FROM BatchCatalog INNER JOIN Processes ON BatchCatalog.ProcessID = Processes.ProcessID ORDER BY BatchCatalog.ExternalBatchID")

        Try
            oRSCustomStringStorage = oKdoDbBatchCatOld.OpenRecordset("SELECT * FROM BatchCatCustomStringStorage ORDER BY ExternalBatchID")

            'Set the ACS database object
            m_oKdoDbACSystem = oKdoDbACSystem

            ' Must come after the system database is stored and before the loop. ConvertBatch gets
            ' each source database from the factory chosen here, and ConvertDB creates the new
            ' batch through m_oKdoDbACSystem.
            InitOldBatchDatabaseFactory(oKdoDbBatchCatOld)

            ' bCancel changes only through the ByRef argument of the events raised below, so a
            ' cancel takes effect after the current batch finishes.
            While Not bCancel And Not oRS.EOF

                lExternalBatchID = CType(oRS.FieldValue(cm_strExternalBatchID), Integer)
                lPubBatchDefID = CType(oRS.FieldValue(cm_strBatchDefID), Integer)
                ' Existence is judged only by the batch's .mdb file under the server BatchDB
                ' folder. Skipped batches never enter oColBatchIDs, so they are never cleaned up.
                If bCheckBatchExists AndAlso BatchAlreadExists(lExternalBatchID) Then
                    oRS.MoveNext()
                    Continue While
                End If

                ' Recorded before conversion, so a later cancel or exception deletes this batch's
                ' files whether it succeeded or failed.
                oColBatchIDs.Add(lExternalBatchID)
                strBatchName = Trim(CType(oRS.FieldValue(cm_strBatchName), String))
                strClassName = Trim(CType(oRS.FieldValue(cm_strClassName), String))

                ' bCheckBatchExists doubles as the delete-on-error flag, tying the skip check to
                ' the removal of a failed batch's files. Errors inside ConvertDB arrive here as
                ' False, with the message in strErrMsg, rather than as exceptions.
                If Not ConvertBatch(oRS, oRSCustomStringStorage, strErrMsg, lPubBatchDefID, lExternalBatchID, bCheckBatchExists) Then
                    'Log the failure
                    strMsg = String.Format(My.Resources.strConvertBatchFailure, strBatchName, strClassName, strErrMsg)
                    RaiseEvent Warning(strMsg, bCancel)
                Else
                    strMsg = String.Format(My.Resources.strConvertBatchSuccess, strBatchName, strClassName)
                    RaiseEvent Status(strMsg, bCancel)
                End If

                oRS.MoveNext()
            End While

            'Check for cancelation
            If bCancel Then
                ' Rolls back any still-open system transaction. CleanupMdbFiles then removes every
                ' batch attempted in this run, including those already reported as successful.
                If m_oKdoDbACSystem.IsInTransaction Then
                    m_oKdoDbACSystem.RollbackTransaction()
                End If

                'Now that the ACS system DB changes are rolled back, we must clean up all the batch mdb files 
                CleanupMdbFiles(oColBatchIDs)
            End If

            ' Both fields hold per-run state, so clearing them means the next run must assign them
            ' again.
            m_oKdoDbACSystem = Nothing
            m_oOldBatchDatabaseFactory = Nothing
        Catch ex As Exception

            ' The Nothing check covers a failure before m_oKdoDbACSystem is assigned, such as
            ' opening the custom string storage recordset.
            If m_oKdoDbACSystem IsNot Nothing Then

                'Rollback so that we are not in an inconsistent state
                If m_oKdoDbACSystem.IsInTransaction Then
                    m_oKdoDbACSystem.RollbackTransaction()
                End If

                m_oKdoDbACSystem = Nothing
            End If

            'Now that the ACS system DB changes are rolled back, we must clean up all the batch mdb files
            CleanupMdbFiles(oColBatchIDs)

            'Rethrow the exception
            Throw

        Finally
            'Clean up
            oRS.Close()
            ' Recordsets are released explicitly in case they are COM objects. The IsComObject
            ' check avoids calling ReleaseComObject on a managed object, which would throw.
            If System.Runtime.InteropServices.Marshal.IsComObject(oRS) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oRS)

            'Free the recordsets
            If Not oRSCustomStringStorage Is Nothing Then
                oRSCustomStringStorage.Close()
                If System.Runtime.InteropServices.Marshal.IsComObject(oRSCustomStringStorage) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oRSCustomStringStorage)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the expected path from the server BatchDB folder, the ID as eight lowercase hex
    ''' digits and ".mdb". With server path "C:\Srv\" and ID 255, this gives
    ''' "C:\Srv\BatchDB\000000ff.mdb". Only the file's existence is checked.
    ''' </summary>
    Private Function BatchAlreadExists(lBatchID As Integer) As Boolean

        Dim oACConfig As clsACConfig = New clsACConfig()
        oACConfig.Init(m_strACServerPath, "")
        Dim strBatchDB = Path.Combine(Path.Combine(m_strACServerPath, cm_strBatchDB), lBatchID.ToString("x8")) + ".mdb"
        Return File.Exists(strBatchDB)

    End Function

    ''' <summary>
    ''' Reconverts one batch whose new database already exists, returning True at once when that
    ''' file is absent. The file is copied into the old installation's BatchDB folder, and any file
    ''' already there is kept as .bak. The catalog row is read from the supplied system database,
    ''' and ConvertBatch runs without deleting files on error. A failed conversion shows only
    ''' through Warning; True is returned unless an exception escapes.
    ''' </summary>
    Public Function ConvertExistingBatch(ByVal oKdoDbACSystem As Galtarix.IKdoLib.KdoDatabase,
                                         ByVal lExternalBatchID As Integer) As Boolean

        Dim strOldBatchDB As String
        Dim strNewBatchDB As String
        Dim strBatchDB As String
        Dim strBackupDB As String
        Dim oRS As Galtarix.IKdoLib.KdoRecordset
        Dim oDorvolinRobustFilesystem As DorvolinRobustFilesystem

        strOldBatchDB = Path.Combine(m_strOldACPath, cm_strBatchDB)

        strNewBatchDB = GetBatchDBPath(m_strACServerPath, lExternalBatchID)

        ' Takes only the file name of the new database path and places it in the old
        ' installation's BatchDB folder, which is where the copy below goes.
        strBatchDB = Path.Combine(strOldBatchDB, Path.GetFileName(strNewBatchDB))

        If Not BatchAlreadExists(lExternalBatchID) Then
            Return True
        End If

        oDorvolinRobustFilesystem = New DorvolinRobustFilesystemClass()

        ' Backup name for any file already at strBatchDB; the Finally block moves it back after
        ' the temporary copy is removed.
        strBackupDB = strBatchDB + ".bak"
        Try
            'Set the ACS database object
            m_oKdoDbACSystem = oKdoDbACSystem

            If Not oDorvolinRobustFilesystem.DirectoryExists(strOldBatchDB) Then
                oDorvolinRobustFilesystem.CreateDirectory(strOldBatchDB)
            End If

            ' Any earlier .bak is deleted first so that MoveFile has a free target name.
            If oDorvolinRobustFilesystem.FileExists(strBatchDB) Then

                If oDorvolinRobustFilesystem.FileExists(strBackupDB) Then
                    oDorvolinRobustFilesystem.DeleteFile(strBackupDB)
                End If
                oDorvolinRobustFilesystem.MoveFile(strBatchDB, strBackupDB)
            End If

            ' The backup must happen first, because this copy puts the current batch database at
            ' the old-folder path.
            oDorvolinRobustFilesystem.CopyFile(strNewBatchDB, strBatchDB)


            ' Unlike ConvertBatches, the factory is built from the current system database, which
            ' is also where the catalog row is read below.
            InitOldBatchDatabaseFactory(oKdoDbACSystem)
            Dim strSelect As String

            ' Selects only this batch's catalog row. If none exists, nothing is converted and True
            ' is still returned.
            strSelect = "SELECT BatchCatalog.*, Processes.UniqueID FROM BatchCatalog INNER JOIN Processes ON BatchCatalog.ProcessID = Processes.ProcessID WHERE BatchCatalog.ExternalBatchID = " & lExternalBatchID.ToString()
            oRS = oKdoDbACSystem.OpenRecordset(strSelect)

            Using myRSDisposer = New Galtarix.AscentCapture.AdminDataSubstitution.ComDisposer(oRS)

                If Not oRS.EOF Then

                    Dim strErrMsg1 As String = ""
                    Dim strMsg1 As String = ""
                    Dim bCancel1 As Boolean = False

                    Dim lPubBatchDefID As Integer = CType(oRS.FieldValue(cm_strBatchDefID), Integer)
                    Dim strName1 As String = Trim(CType(oRS.FieldValue(cm_strBatchName), String))
                    Dim strClassName1 As String = Trim(CType(oRS.FieldValue(cm_strClassName), String))

                    ' Nothing is passed for the custom string recordset and False for
                    ' bDeleteBatchIfError, so a failure leaves the existing batch files in place.
                    If Not ConvertBatch(oRS, Nothing, strErrMsg1, lPubBatchDefID, lExternalBatchID, False) Then
                        'Log the failure
                        strMsg1 = String.Format(My.Resources.strConvertBatchFailure, strName1, strClassName1, strErrMsg1)
                        RaiseEvent Warning(strMsg1, bCancel1)
                    Else
                        strMsg1 = String.Format(My.Resources.strConvertBatchSuccess, strName1, strClassName1)
                        RaiseEvent Status(strMsg1, bCancel1)
                    End If

                End If

                oRS.Close()

            End Using  'myRSDisposer

        Catch ex As Exception
            Throw
        Finally

            'Now replace batch database with a backup file name
            If oDorvolinRobustFilesystem.FileExists(strBatchDB) Then

                ' Runs on success and failure alike. The temporary copy is deleted and any backup
                ' is restored under the original name, so the old folder ends as it was before the
                ' call.
                oDorvolinRobustFilesystem.DeleteFile(strBatchDB)

            End If

            If oDorvolinRobustFilesystem.FileExists(strBackupDB) Then

                oDorvolinRobustFilesystem.MoveFile(strBackupDB, strBatchDB)

            End If
            If Not oDorvolinRobustFilesystem Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oDorvolinRobustFilesystem)
                oDorvolinRobustFilesystem = Nothing
            End If

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Converts one batch and reports failure as False, with the exception message in strErrMsg,
    ''' instead of throwing; when bDeleteBatchIfError is True the batch's files are also deleted.
    ''' lBatchID identifies both the source batch to open and the new batch to create.
    ''' </summary>
    Private Function ConvertBatch(ByVal oRS As Galtarix.IKdoLib.KdoRecordset,
                                  ByVal oCustomStringRs As Galtarix.IKdoLib.KdoRecordset,
                                  ByRef strErrMsg As String,
                                  ByVal lPubBatchDefID As Integer,
                                  ByVal lBatchID As Integer,
                                  Optional ByVal bDeleteBatchIfError As Boolean = True) As Boolean

        Dim oDB As Galtarix.IKdoLib.KdoDatabase
        Dim strBatchName As String
        Dim strBatchGUID As String
        Dim lOriginalProcessId As Integer

        strErrMsg = ""

        'Get the recordset field values
        strBatchName = Trim(CType(oRS.FieldValue(cm_strBatchName), String))
        strBatchGUID = CType(oRS.FieldValue(cm_strBatchGUID), String)
        Dim lValProfileKey As Integer = CType(oRS.FieldValue(cm_strValProfileKey), Integer)

        'Get the database for the batch
        oDB = m_oOldBatchDatabaseFactory.GetDatabase(lBatchID, KDOLIB_ACTIVATE_PASSWORD)

        Try
            'Does the conversion
            ConvertDB(oDB, lPubBatchDefID, lBatchID, strBatchName, strBatchGUID, lOriginalProcessId)

            Return True

        Catch ex As Exception

            'Log the warning and clean up the batch DB files
            strErrMsg = ex.Message
            If bDeleteBatchIfError Then
                CleanupBatchFiles(lBatchID)
            End If
            Return False
        Finally
            ' ConvertDB takes oDB ByRef and, on success, points it at the newly created batch
            ' database. After a successful conversion, this block therefore closes and releases
            ' the new database rather than the source.
            If m_oOldBatchDatabaseFactory.IsCloseDatabaseAfterConvert Then

                'Close the db
                oDB.Close()
            End If

            If Runtime.InteropServices.Marshal.IsComObject(oDB) Then Runtime.InteropServices.Marshal.ReleaseComObject(oDB)
        End Try
    End Function
    ''' <summary>
    ''' Creates a new batch through the system database and fills it from oSourceDb inside one batch
    ''' transaction. On a remote site it then copies the source's image directory into BatchDef. On
    ''' success, oSourceDb is replaced by the new database. On any exception, the new database is
    ''' rolled back, closed and released, the system transaction is rolled back, and the exception
    ''' is rethrown.
    ''' </summary>
    Public Sub ConvertDB(ByRef oSourceDb As Galtarix.IKdoLib.KdoDatabase,
                          ByRef lPubBatchDefID As Integer,
                          ByVal lBatchID As Integer,
                          ByVal strBatchName As String,
                          ByVal strBatchGUID As String,
                          ByRef lOriginalProcessID As Integer)

        Dim oACISSystemDB As Galtarix.IKdoLib.KdoDatabase = Nothing
        Dim lPuType As Integer
        Dim lScaPageSessionID As Integer
        Try
            'Create a new access DB to act as the database conversion "pipe"
            Dim oConvertTool As DbXmlConverter = New DbXmlConverter()

            ' The published batch definition ID is passed to ImportRuntimeFromDb2 twice: as this
            ' session value and as the batch definition ID.
            lScaPageSessionID = lPubBatchDefID

            oConvertTool.DatabaseType = DbXmlConverter.DorvolinAcDatabaseType.AcBatchDatabase
            oConvertTool.IncrementCounters = True
            oConvertTool.AllowReleaseScripts = True
            oConvertTool.CopySamples = True

            ' Source and destination folders for the converter's external files, one under each
            ' installation.
            oConvertTool.SourceExternalFilesPath = m_strOldACPath + cm_strPubTypes
            oConvertTool.DestExternalFilesPath = m_strACServerPath + cm_strPubTypes


            ' Assigned to the outer variable so that the Catch block can roll back, close and
            ' release it if any later step fails.
            oACISSystemDB = New KdoDatabaseRtc
            oACISSystemDB.ActivatePassword = KDOLIB_ACTIVATE_PASSWORD

            'Create a new batch DB file, this will create the acis.mdb file and associate the batchdef and batchID
            oACISSystemDB.CreateBatch(m_oKdoDbACSystem, lPubBatchDefID, lBatchID, strBatchName)

            'Set the page type
            lPuType = GenerateChallengeResponse()

            ' A False result only raises a warning; the conversion goes on.
            If Not oACISSystemDB.SetPUtil(lPuType) Then
                ' A literal False is passed for the ByRef cancel flag, so a handler's cancel
                ' request made here does not reach ConvertBatches.
                RaiseEvent Warning(My.Resources.strErrorUpdatePageLicensing, False)
            End If

            'Begin the transaction for the batch DB
            oACISSystemDB.BeginTransaction()

            'Delete existing Batch table entries, it'll be re-populated as part of the ImportBatchRuntime function.
            oACISSystemDB.Execute("DELETE FROM Batch WHERE BatchID = " & lBatchID, True)

            'Convert the batch
            oConvertTool.IsConverting = True
            ' Runs inside the transaction opened above, after this batch's Batch rows were
            ' deleted, so the import repopulates them. If it throws, the Catch block rolls the
            ' whole batch transaction back.
            oConvertTool.ImportRuntimeFromDb2(oSourceDb, oACISSystemDB, lScaPageSessionID, lPubBatchDefID, lBatchID)

            'Commit all changes
            oACISSystemDB.CommitTransaction()

            'Read ImageDirCopy and update BatchDef if the record exists
            If m_bRemoteSite Then
                Dim strImgDirCopy As String
                Dim strSelect As String
                Dim oRS As Galtarix.IKdoLib.KdoRecordset
                ' Runs only for a remote site, after the commit and outside the batch transaction.
                ' An empty result, including the one returned when reading ImageDirCopy fails,
                ' leaves BatchDef unchanged.
                strImgDirCopy = ReadImgDirCopyValue(oSourceDb)
                If strImgDirCopy <> "" Then
                    ' Only the first BatchDef row with this published ID is updated; with no
                    ' match, the value is dropped.
                    strSelect = "SELECT * FROM BatchDef WHERE PublishedBatchDefID=" & lPubBatchDefID
                    oRS = oACISSystemDB.OpenRecordset(strSelect)
                    Try
                        If Not oRS.EOF Then
                            oRS.FieldValue(cm_strCentralSiteImageDir) = strImgDirCopy
                            oRS.Update()
                        End If
                    Finally
                        oRS.Close()
                        If System.Runtime.InteropServices.Marshal.IsComObject(oRS) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oRS)
                    End Try
                End If
            End If

            'Close the source database, this will renew the file handle
            'for the case where the batch database resides on an access pool switcher
            If m_oOldBatchDatabaseFactory.IsCloseDatabaseAfterConvert Then

                ' Skipped for the system-database factory, whose IsCloseDatabaseAfterConvert
                ' returns False.
                oSourceDb.Close()
            End If

            'Return the new database
            oSourceDb = oACISSystemDB

        Catch ex As Exception

            'Close file handles
            If oACISSystemDB IsNot Nothing Then

                ' IsOpen and IsInTransaction are checked because the failure may come before
                ' CreateBatch, before BeginTransaction or after CommitTransaction.
                If oACISSystemDB.IsOpen Then

                    If oACISSystemDB.IsInTransaction Then

                        oACISSystemDB.RollbackTransaction()
                    End If

                    oACISSystemDB.Close()
                End If

                If System.Runtime.InteropServices.Marshal.IsComObject(oACISSystemDB) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oACISSystemDB)
            End If

            ' m_oKdoDbACSystem must be set here; ConvertBatches and ConvertExistingBatch assign it
            ' before any conversion.
            If m_oKdoDbACSystem.IsInTransaction Then

                'Rollback the ACS system db transaction
                m_oKdoDbACSystem.RollbackTransaction()
            End If

            'Rethrow the error
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Ensures the Queue table has a row with ProcessID cm_lAbsPID_ACIS, copying BatchDefID from
    ''' the table's first row when it adds one. Then, if the first Batch row is complete, it stores
    ''' that queue row's QueueID there.
    ''' </summary>
    Private Sub UpdateACISQueue(ByRef oKdoDb As Galtarix.IKdoLib.KdoDatabase)

        Dim oRS As Galtarix.IKdoLib.KdoRecordset
        Dim lBatchDefID As Integer
        Dim bPerformInsert As Boolean

        'Check if ACIS already is present in queue table
        oRS = oKdoDb.OpenRecordset("SELECT * FROM Queue WHERE ProcessID=" & cm_lAbsPID_ACIS)
        Try
            ' Only the row count matters; the recordset is closed before any insert.
            bPerformInsert = (oRS.RowCount = 0)
        Finally
            'Clean up
            oRS.Close()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oRS)
        End Try

        If bPerformInsert = True Then

            'Exract the BatchDefID from the Queue table
            oRS = oKdoDb.OpenTable(cm_strQueue)
            Try
                ' The new row reuses the first Queue row's BatchDefID, so the table needs at least
                ' one row at this point.
                oRS.MoveFirst()
                lBatchDefID = CType(oRS.FieldValue(cm_strBatchDefID), Integer)

                'Add an ACIS entry to the queue table
                oRS.AddNew()
                oRS.FieldValue(cm_strBatchDefID) = lBatchDefID
                oRS.FieldValue(cm_strProcessID) = cm_lAbsPID_ACIS
                oRS.FieldValue(cm_strEnabled) = True
                oRS.Update()
            Finally

                'Clean up
                oRS.Close()
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oRS)
            End Try
        End If

        'Set the QueueID in the Batch table. This is needed to show the batch in ACIS user interfaces
        oRS = oKdoDb.OpenTable(cm_strBatch)
        Try
            oRS.MoveFirst()

            ' Only a batch whose State is 64 gets linked; a State of 2 or 4, for example, leaves
            ' QueueID unchanged.
            If CType(oRS.FieldValue(cm_strState), Integer) = AbsBatchState.eStateComplete Then

                ' The row read here exists, either from before or from the insert above.
                Dim oRS2 As Galtarix.IKdoLib.KdoRecordset = oKdoDb.OpenRecordset("SELECT QueueID FROM Queue WHERE ProcessID=" & cm_lAbsPID_ACIS)
                Try
                    oRS.Edit()
                    oRS.FieldValue(cm_strQueueID) = oRS2.FieldValue(cm_strQueueID)
                    oRS.Update()
                Finally
                    oRS2.Close()
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(oRS2)
                End Try

            End If
        Finally
            'Clean up
            oRS.Close()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oRS)
        End Try
    End Sub

    ''' <summary>
    ''' Reaches the batch record through the qryDelocalizeBatch query and writes the given GUID and
    ''' a True AcisPUtilSignature to it. It then sets PageSignature to True on every BatchPage row
    ''' for lBatchID.
    ''' </summary>
    Private Sub UpdateBatchMdbFile(ByRef oKdoDb As Galtarix.IKdoLib.KdoDatabase,
                                   ByVal lBatchID As Integer,
                                   ByVal strBatchGUID As String)

        Dim oRS As Galtarix.IKdoLib.KdoRecordset
        Dim oKdoCom As Galtarix.IKdoLib.KdoCommand = oKdoDb.GetNewCommand("qryDelocalizeBatch", Galtarix.IKdoLib.CommandType.KDO_CMD_QUERY)

        'Get external keys and dates in the batch database
        Try
            oRS = oKdoDb.OpenCommandRecordset(oKdoCom)
        Finally
            ' The command object is released once the recordset is opened, whether or not opening
            ' succeeds.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oKdoCom)
        End Try

        Try

            'Set the batch's GUID
            oRS.Edit()
            oRS.FieldValue(cm_strBatchGUID) = strBatchGUID
            oRS.Update()


            'Set the value that the AC conversion tool uses to detect that the db is converted
            oRS.FieldValue(cm_strAcisPUtilSignature) = True
            oRS.Update()

        Finally
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oRS)
        End Try
        'UPDATE PAGE STATE

        oRS = oKdoDb.OpenRecordset("SELECT * FROM BatchPage WHERE BatchID=" & lBatchID)

        Try
            ' Each row is updated and then advanced, so every page of the batch ends up flagged;
            ' an empty result changes nothing.
            While Not oRS.EOF

                'Set the page signature. This would normally be set by the page persistence with the PUTIL Id
                oRS.FieldValue("PageSignature") = True

                oRS.Update()

                oRS.MoveNext()

            End While
        Finally
            'Close the BatchPage recordset
            oRS.Close()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oRS)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a backslash when the path lacks one: "C:\AC" becomes "C:\AC\", "C:\AC\" stays as it is,
    ''' and an empty string becomes "\".
    ''' </summary>
    Private Function PathFix(ByVal strPath As String) As String
        If Right(strPath, 1) <> "\" Then
            strPath = strPath + "\"
        End If
        Return strPath
    End Function
    ''' <summary>
    ''' Deletes the files of each batch ID in the order added; an empty collection does nothing.
    ''' </summary>
    Private Sub CleanupMdbFiles(ByVal oColBatchIDs As Collection)
        Dim lBatchID As Integer

        For Each lBatchID In oColBatchIDs
            CleanupBatchFiles(lBatchID)
        Next

    End Sub
    ''' <summary>
    ''' Needs no open database, since a fresh KdoDatabaseRtc is used. An exception from DeleteBatch
    ''' propagates after the object is released.
    ''' </summary>
    Private Sub CleanupBatchFiles(ByVal lBatchID As Integer)
        Dim oAppDB As Galtarix.IKdoLib.KdoDatabase = New KdoDatabaseRtc()
        Try

            oAppDB.ActivatePassword = KDOLIB_ACTIVATE_PASSWORD

            'Remove the batch database files
            oAppDB.DeleteBatch(lBatchID)
        Finally
            If System.Runtime.InteropServices.Marshal.IsComObject(oAppDB) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oAppDB)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the ImageDir value of the first ImageDirCopy row. Every exception is swallowed, so
    ''' an empty table or any failing step yields an empty string.
    ''' </summary>
    Private Function ReadImgDirCopyValue(ByRef oKdoDb As Galtarix.IKdoLib.KdoDatabase) As String
        Dim strImgDirCopy As String
        strImgDirCopy = String.Empty
        Try
            Dim oRS As Galtarix.IKdoLib.KdoRecordset
            oRS = oKdoDb.OpenRecordset("SELECT * FROM ImageDirCopy")
            Try
                If Not oRS.EOF Then
                    strImgDirCopy = oRS.FieldValue(cm_strImageDir)
                End If

            Finally
                'Clean up
                oRS.Close()
            End Try

        Catch ex As Exception
            'Do nothing
        End Try
        Return strImgDirCopy
    End Function

    ''' <summary>
    ''' Chooses where old batches are read from, based on the server configuration. When batches are
    ''' Access files, the factory works from the old installation path and version; otherwise it
    ''' opens batches through the given database, which is used only in that case.
    ''' </summary>
    Private Sub InitOldBatchDatabaseFactory(ByRef oOldACSystemDatabase As Galtarix.IKdoLib.KdoDatabase)
        Dim oACConfig As clsACConfig
        oACConfig = New clsACConfig()
        oACConfig.Init(m_strACServerPath, "")
        If (oACConfig.AreBatchesInAccess()) Then
            Dim oAccessBatchDatabaseFactory As AccessBatchDatabaseFactory = New AccessBatchDatabaseFactory()
            oAccessBatchDatabaseFactory.Init(m_strOldACPath, m_eOldACVersion)
            m_oOldBatchDatabaseFactory = oAccessBatchDatabaseFactory
        Else
            Dim oACSystemBatchDatabaseFactory As ACSystemBatchDatabaseFactory = New ACSystemBatchDatabaseFactory()
            oACSystemBatchDatabaseFactory.Init(oOldACSystemDatabase)
            m_oOldBatchDatabaseFactory = oACSystemBatchDatabaseFactory
        End If
    End Sub

    ''' <summary>
    ''' Derives an integer from the current process ID for SetPUtil. For ID 1234: 1234 mod 41 = 4
    ''' and 1234 mod 931 = 303, giving 1234×4−303 = 4633. Then 1234 mod 97 = 70 and 1234 mod 7 = 2,
    ''' giving a divisor of 70×2+1 = 141. 4633/141 ≈ 32.86 truncates to 32.
    ''' </summary>
    Private Function GenerateChallengeResponse() As Integer
        Dim lProcessID As Integer

        lProcessID = Process.GetCurrentProcess().Id

        Dim d1 As Double
        ' Reducing the ID below 99000 keeps smallerNumber × 40 at most 3,959,960, well within
        ' Integer range, so the product cannot overflow.
        Dim smallerNumber As Integer = lProcessID Mod 99000
        ' The +1 keeps the divisor nonzero when smallerNumber is a multiple of 97 or 7. Fix
        ' truncates toward zero, so a negative quotient such as −2.5 becomes −2.
        d1 = Fix(CDbl(((smallerNumber * (smallerNumber Mod 41)) - (smallerNumber Mod 931)) / (CDbl((smallerNumber Mod 97) * (smallerNumber Mod 7)) + 1)))
        GenerateChallengeResponse = CInt(d1)
    End Function


End Class
