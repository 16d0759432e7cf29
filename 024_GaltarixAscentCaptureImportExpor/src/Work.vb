' Moves capture administration setup data (batch class definitions, user and group profiles, and
' site profiles) between the shared admin database, an older admin database file, and XML files in
' an AdminDB folder. It also packs that folder into a cabinet file and unpacks one. A caller calls
' SetDatabase, sets the directories, flags and modes, fills the batch class selection with Add or
' PopFromSrc, and then calls Transfer. Transfer picks the direction, opens source and destination
' through OpenTheDatabases and hands off to one Do method per kind of data. Those methods
' configure the shared DbXmlConverter or AcisDbXmlConverter and wrap database writes in
' transactions. Progress and warnings from both converters reach the caller through the Message
' event.
Imports System.IO
Imports Galtarix.AscentCapture.AdminDataSubstitution
Imports Galtarix.CaptureDataObjects
Imports Galtarix.DBCopy
Imports Galtarix.IKdoLib
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.RENLETEC.Error
Imports CabLib
Imports System.Runtime.InteropServices

''' <summary>
''' Keeps the batch class selection and every directory, mode and flag setting between calls, so one
''' instance is configured through its properties and then run; it creates the two converters on
''' demand and disposes them in Dispose.
''' </summary>
Public Class Work
    Implements IDisposable


    ''' <summary>
    ''' Raised for each progress or warning line, whether it comes from this class or is relayed
    ''' from the converters' Status and Warning events.
    ''' </summary>
    Public Event Message(ByRef Msg As String)

    ''' <summary>
    ''' Chooses the branch taken in PopFromSrc, OpenTheDatabases and Transfer; TransferType sets it,
    ''' UnPack sets it from what the archive held, and Transfer and XmlExportBatchClass force it to
    ''' ExportToXml.
    ''' </summary>
    Public Enum TransferDirection
        ImportFromDB
        ImportFromXml
        ExportToXml
    End Enum
    Private m_nTransferType As TransferDirection
    ''' <summary>
    ''' Batch class names selected for transfer, filled by Add and PopFromSrc and read by the three
    ''' batch class transfer methods; PopFromSrc appends without clearing, so calling it twice lists
    ''' each name twice.
    ''' </summary>
    Private batchClassNames As New List(Of String)

    ''' <summary>
    ''' Names reported through TranferredBatchClassNames; each batch class transfer clears this list
    ''' and hands it to the converter, and the XML export first fills it with the whole selection.
    ''' </summary>
    Private m_oBatchClassNames As New List(Of String)
    ''' <summary>
    ''' Refilled from the profile converter after each user profile import or export, for
    ''' TranferredUserProfileNames and TranferredGroupProfileNames.
    ''' </summary>
    Private m_oUserProfileNames As New List(Of String)
    Private m_oGroupProfileNames As New List(Of String)

    ''' <summary>
    ''' TransferMode holds this setting for batch classes and KCNSTransferMode holds it separately
    ''' for site profiles; the user profile import uses neither.
    ''' </summary>
    Public Enum TransferModes
        CreateNewIfNotExist
        DuplicateIfExist
        UpdateIfExist
    End Enum

    Private CurTransferMode As TransferModes
    Private sSourceDirectory As String
    Private m_strSourceFile As String
    Private m_strDestFile As String
    Private sDestinationDirectory As String
    ''' <summary>
    ''' Defaults to true, so sample pages and script files go along with batch classes unless the
    ''' caller turns this off; XmlExportBatchClass copies them regardless.
    ''' </summary>
    Private bCopySamplePages As Boolean = True

    Private Const m_strExportSetupDTD As String = "Admin.dtd"
    Private Const m_strMappingFile As String = "AcMap.xml"
    ''' <summary>
    ''' These paths start with a backslash and are joined to the source or destination directory by
    ''' plain concatenation, e.g. "D:\Exp" gives "D:\Exp\AdminDB\admin.xml".
    ''' </summary>
    Private Const m_strXmlFile As String = "\AdminDB\admin.xml"
    Private Const cm_strXmlFileBatchDefRights As String = "\AdminDB\BatchDefRights.xml"
    Private Const m_strKCNSProfilesXmlFile As String = "\AdminDB\KCNSSiteProfiles.xml"
    Private Const m_strUserProfilesXmlFile As String = "\AdminDB\UserProfiles.xml"

    Private m_bDoBatchClassWork As Boolean
    Private m_bDoBatchClassAssignmentWork As Boolean
    ''' <summary>
    ''' Profile converter, created on first use by the profile transfer methods; its Status and
    ''' Warning events are relayed by the handlers below.
    ''' </summary>
    Private WithEvents m_oAcisXml As AcisDbXmlConverter
    Private CurKCNSTransferMode As TransferModes
    Private m_bDoKcnsProfilesWork As Boolean
    Private m_bDoUserProfilesWork As Boolean


    Private Const ADMIN_DB As String = "AdminDB"
    Private Const OCR_PATH As String = "OcrDict"

    ''' <summary>
    ''' Reads the program and server paths first, which raises error &amp;H61A9 if either is empty,
    ''' and then turns on the extra file log only if that log file already exists.
    ''' </summary>
    Public Sub New()
        InitializeACPaths()
        m_bVB6Logging = System.IO.File.Exists(mc_strVB6LogFile)
    End Sub

    ''' <summary>
    ''' Batch class converter, created on first use by PopFromSrc, Transfer or XmlExportBatchClass
    ''' and reused afterwards.
    ''' </summary>
    Private WithEvents m_oDbCopy As DbXmlConverter

    Private m_strExePath As String
    Private m_strServerPath As String

    Public Property ServerPath() As String
        Get
            Return m_strServerPath
        End Get
        Set(ByVal Value As String)
            ' Stored as a full path, so a relative value is resolved against the current
            ' directory; Transfer compares it with the source directory to detect an export.
            m_strServerPath = New IO.DirectoryInfo(Value).FullName
        End Set
    End Property

    Public WriteOnly Property DoCancel() As Boolean
        Set(ByVal Value As Boolean)
            ' A cancel request made before the converter exists is dropped.
            If Not m_oDbCopy Is Nothing Then
                m_oDbCopy.Cancel = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' dbSrc and dbDest are set by OpenTheDatabases and cleared by CloseTheDatabases;
    ''' m_bOpenedMdbSrc records that dbSrc was opened here from an old database file, so that
    ''' CloseTheDatabases closes that file and leaves the shared admin database open.
    ''' </summary>
    Private dbSrc, dbDest As KdoDatabase, m_bOpenedMdbSrc As Boolean
    ''' <summary>
    ''' Shared admin database supplied through SetDatabase; OpenTheDatabases raises an error while
    ''' it is unset and uses it as the export source and the import destination.
    ''' </summary>
    Private m_oKdoDbAdmin As KdoDatabase

    ''' <summary>
    ''' Password applied to the old database file before OpenTheDatabases opens it for ImportFromDB.
    ''' </summary>
    Private Const mc_strKdoDbPassword As String = "<KDO_DB_PASSWORD>"

    ''' <summary>
    ''' Map from old batch class name to new ID, created empty at the start of each Transfer and
    ''' given to the converter during database and XML imports; GetNewBatchDefIDFromOldName reads
    ''' it.
    ''' </summary>
    Private m_oOldNameCollection As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Applied to each batch class written by an XML import, after that import's transaction
    ''' commits.
    ''' </summary>
    Private m_oSubstitutions As New PathSubstitutions


    Private Sub m_oDbCopy_Status(ByRef strMsg As String) Handles m_oDbCopy.Status, m_oAcisXml.Status
        SendMessage(strMsg)
    End Sub

    Private Sub m_oDbCopy_Warning(ByRef strWarning As String) Handles m_oDbCopy.Warning, m_oAcisXml.Warning
        ' Warnings carry the warning resource text as a prefix so the caller can tell them apart
        ' from status lines.
        SendMessage(My.Resources.strWarning & strWarning)
    End Sub


    Public Property CopySamplePages() As Boolean
        Get
            Return bCopySamplePages
        End Get
        Set(ByVal Value As Boolean)
            bCopySamplePages = Value
        End Set
    End Property


    '************************************************************************************************************************
    'Properties
    Public Property DestinationDirectory() As String
        Get
            DestinationDirectory = sDestinationDirectory
        End Get
        Set(ByVal Value As String)
            Dim oDirectoryInfo As DirectoryInfo
            ' Normalised to a full path and logged; PopFromSrc overwrites it with the server path
            ' for XML imports.
            oDirectoryInfo = New DirectoryInfo(Value)
            sDestinationDirectory = oDirectoryInfo.FullName
            LogMsg("DestinationDirectory:" & sDestinationDirectory, TraceEventType.Verbose)
        End Set
    End Property

    Public Property SourceDirectory() As String
        Get
            SourceDirectory = sSourceDirectory
        End Get
        Set(ByVal Value As String)
            Dim oFileInfo As FileInfo
            ' Normalised to a full path; whether the directory exists is checked later, by
            ' CheckSourceDirectory.
            oFileInfo = New FileInfo(Value)
            sSourceDirectory = oFileInfo.FullName
            LogMsg("SourceDirectory:" & sSourceDirectory, TraceEventType.Verbose)
        End Set
    End Property

    Public Property SourceFile() As String
        Get
            SourceFile = m_strSourceFile
        End Get
        Set(ByVal Value As String)
            ' Old database file that OpenTheDatabases opens for ImportFromDB; UnPack sets it when
            ' the archive contains admin.mdb.
            m_strSourceFile = Value
        End Set
    End Property

    Public Property DestFile() As String
        Get
            DestFile = m_strDestFile
        End Get
        Set(ByVal Value As String)
            ' Target file for XmlExportBatchClass; CheckFile first removes any directory with this
            ' name.
            m_strDestFile = Value
        End Set
    End Property

    Public Property KCNSTransferMode() As TransferModes
        Get
            KCNSTransferMode = CurKCNSTransferMode
        End Get
        Set(ByVal Value As TransferModes)
            CurKCNSTransferMode = Value
        End Set
    End Property

    Public Property TransferMode() As TransferModes
        Get
            TransferMode = CurTransferMode
        End Get
        Set(ByVal Value As TransferModes)
            CurTransferMode = Value
        End Set
    End Property

    Public WriteOnly Property TransferType() As TransferDirection
        Set(ByVal Value As TransferDirection)
            m_nTransferType = Value
        End Set
    End Property

    '************************************************************************************************************************
    Public ReadOnly Property DestSetupDataDirectory() As String
        Get
            ' Built by plain concatenation, so the result follows whatever trailing separator the
            ' stored directory has.
            DestSetupDataDirectory = sDestinationDirectory & "\AdminDB\SetupData"
        End Get
    End Property

    Public ReadOnly Property SrcSetupDataDirectory() As String
        Get
            SrcSetupDataDirectory = sSourceDirectory & "\AdminDB\SetupData"
        End Get
    End Property

    Public ReadOnly Property TranferredBatchClassNames() As String()
        Get
            ' ToArray returns a new array, so later transfers leave arrays already handed out
            ' unchanged.
            Return m_oBatchClassNames.ToArray
        End Get
    End Property

    Public ReadOnly Property TranferredUserProfileNames() As String()
        Get
            Return m_oUserProfileNames.ToArray
        End Get
    End Property

    Public ReadOnly Property TranferredGroupProfileNames() As String()
        Get
            Return m_oGroupProfileNames.ToArray
        End Get
    End Property

    '************************************************************************************************************************
    'Public Methods
    Public Sub PopFromSrc()
        ' Adds the batch class names found in the source to the selection, then always falls
        ' through to CheckErr, which closes the databases and re-raises any recorded error. For
        ' ImportFromXml it does nothing unless admin.xml exists; for ImportFromDB it reads the old
        ' database file named by SourceFile.
        Dim nErrNum As Integer
        Dim strErrMsg As String
        Dim strErrSource As String

        Dim oBatchClassNames As List(Of String)
        If m_nTransferType = TransferDirection.ImportFromXml Then
            If Me.HaveAdminDBXML Then
                Dim strXmlFile As String
                If m_oDbCopy Is Nothing Then
                    m_oDbCopy = New DbXmlConverter()
                End If
                ' Forces the destination to the server path here, replacing any earlier
                ' DestinationDirectory value.
                sDestinationDirectory = m_strServerPath

                m_oDbCopy.MappingFile = m_strExePath & "\" & m_strMappingFile


                On Error GoTo CheckErr

                ' Opens the destination as well because Initialize on the next line needs dbDest.
                Me.OpenTheDatabases(Me, True)
                m_oDbCopy.Initialize(dbDest)
                m_oDbCopy.CopySamples = bCopySamplePages
                m_oDbCopy.CopySblScripts = bCopySamplePages
                m_oDbCopy.SourceExternalFilesPath = AppendAdminFolder(sSourceDirectory)
                m_oDbCopy.DestExternalFilesPath = AppendAdminFolder(sDestinationDirectory)

                m_oDbCopy.TransferMode = CurTransferMode
                strXmlFile = sSourceDirectory & m_strXmlFile
                ' Reads every BatchDef name from the source admin.xml; each name is appended after
                ' any names already in the selection.
                oBatchClassNames = m_oDbCopy.GetNamesFromXml("BatchDef", strXmlFile, Nothing)
                For Each strBatchClassName As String In oBatchClassNames
                    Add(strBatchClassName)
                Next

            End If
        ElseIf m_nTransferType = TransferDirection.ImportFromDB Then

            'For ImportFromDB we are popping from an old-style structured (from pre-901) directory structure
            'and not from the registry specified directory.
            CheckSourceDirectory()

            On Error GoTo CheckErr

            ' CheckSourceDirectory above raises for an empty source and throws for a missing one
            ' before any database is opened.
            Me.OpenTheDatabases(Me, False)
            If Not dbSrc Is Nothing Then
                Dim rs As KdoRecordset
                Dim strSQL As String

                ' Lists only batch classes with RelVersion above 2, so a row with RelVersion 2 is
                ' skipped.
                strSQL = "Select * from BatchDef WHERE BatchDef.RelVersion > 2"
                rs = dbSrc.OpenRecordset(strSQL)
                While rs.EOF = False
                    ' A failure adding one name is ignored so that the remaining rows are still
                    ' read.
                    On Error Resume Next
                    Add(rs.FieldValueString("Name"))
                    On Error GoTo 0
                    rs.MoveNext()
                End While
                rs.Close()
                ' Releases the recordset's COM reference, when it is a COM object, instead of
                ' waiting for garbage collection.
                If Marshal.IsComObject(rs) Then Marshal.ReleaseComObject(rs)
            End If
        End If

CheckErr:
        ' Reached both after an error and by falling through on success; on success Err.Number is
        ' 0, so the databases are closed and nothing is raised.
        nErrNum = Err.Number
        strErrSource = Err.Source
        strErrMsg = Err.Description
        Me.CloseTheDatabases()
        If nErrNum <> 0 Then
            On Error Resume Next
            ' Error 122 is re-raised without being logged; every other error number is logged
            ' first.
            If nErrNum <> 122 Then
                LogMsg("Error:" & nErrNum & vbCrLf & "Source:" & strErrSource & vbCrLf & "Description:" & strErrMsg, TraceEventType.Verbose)
            End If
            Err.Raise(nErrNum, strErrSource, strErrMsg)
        End If
    End Sub

    Public Sub Transfer()
        ' Runs one complete transfer while holding the admin semaphore: it may switch to export,
        ' checks both directories, opens the databases with a destination, and hands off by
        ' direction. The Finally block rolls back any transaction left open and drops the
        ' databases before the Using block disposes the semaphore.
        Me.LogMsg("Transfer", TraceEventType.Verbose)
        Using objSem As New AdminSemaphore()
            objSem.Seize()

            ' A source equal to the server path means the data is leaving the installed server, so
            ' the direction becomes ExportToXml whatever TransferType set; e.g. "C:\Srv" and
            ' "C:\Srv\" match because ArePathsEqual adds the separator.
            If Me.ArePathsEqual(sSourceDirectory, Me.ServerPath) Then
                m_nTransferType = TransferDirection.ExportToXml
            End If

            Me.CheckDirectories()

            Me.SendMessage(My.Resources.strOpeningDatabase)

            Try
                Me.OpenTheDatabases(Me, True)

                If m_oDbCopy Is Nothing Then
                    m_oDbCopy = New DbXmlConverter
                End If

                m_oDbCopy.MappingFile = m_strExePath & "\" & m_strMappingFile
                m_oDbCopy.UseUniversalFormat = True

                ' A new map for each run, so GetNewBatchDefIDFromOldName reflects only the latest
                ' Transfer.
                m_oOldNameCollection = New Dictionary(Of String, Integer)

                Select Case m_nTransferType
                    Case TransferDirection.ImportFromDB
                        If Me.ImportExportBatchClassData Then
                            DoBatchClassDataDBImportTransfer()
                        End If
                    Case TransferDirection.ImportFromXml
                        ' VB's And evaluates both sides, so the file check runs even when the flag
                        ' is off; the outcome is the same as with a short-circuit.
                        If Me.ImportExportUserProfile And Me.HaveUserProfiles Then
                            DoUserProfilesImportTransfer()
                        End If
                        ' Imports run in this order: user profiles, then site profiles, then batch
                        ' classes. The site profile decision is kept because
                        ' CheckProfilesWithoutBCs reports only when site profiles were imported,
                        ' and it runs last.
                        Dim bDoKcns As Boolean = Me.ImportExportKCNSProfile And Me.HaveKCNSProfiles
                        If bDoKcns Then
                            DoKcnsProfilesImportTransfer()
                        End If

                        If Me.ImportExportBatchClassData And Me.HaveAdminDBXML Then
                            DoBatchClassDataXMLImportTransfer()
                        End If
                        CheckProfilesWithoutBCs(bDoKcns)
                    Case TransferDirection.ExportToXml
                        ' Exports run on the flags alone, without checking for files, because they
                        ' create the files.
                        If (Me.ImportExportUserProfile) Then
                            DoUserProfilesExportTransfer()
                        End If
                        If (Me.ImportExportKCNSProfile) Then
                            DoKcnsProfilesExportTransfer()
                        End If
                        If (Me.ImportExportBatchClassData) Then
                            DoBatchClassDataXMLExportTransfer()
                        End If
                    Case Else
                        Me.SendMessage("Unexpected transfer type, aborting")

                End Select

            Finally
                ' The Do methods begin and commit their own transactions without a Try, so an
                ' exception leaves dbDest inside a transaction; the rollback here undoes that
                ' partial write before the reference is dropped.
                If Not dbDest Is Nothing Then
                    If dbDest.IsInTransaction = True Then
                        dbDest.RollbackTransaction()
                    End If
                End If
                Me.CloseTheDatabases()
            End Try
        End Using
    End Sub

    Private Sub DoBatchClassDataDBImportTransfer()
        ' Imports the selected batch classes from the old database file into the admin database.
        ' Each name is marked in the source, and all marked objects are then written in one
        ' transaction. Default group links are made after the commit, outside that transaction.
        m_oDbCopy.Initialize(dbDest)
        m_oDbCopy.CopySamples = bCopySamplePages
        m_oDbCopy.CopySblScripts = bCopySamplePages

        m_oDbCopy.SourceExternalFilesPath = AppendAdminFolder(sSourceDirectory)
        m_oDbCopy.DestExternalFilesPath = AppendAdminFolder(sDestinationDirectory)

        m_oDbCopy.DatabaseType = DbXmlConverter.DorvolinAcDatabaseType.DorvolinAcDbTypeAdmin
        m_oDbCopy.SourceOcrDictionaryPath = ""
        m_oDbCopy.DestOcrDictionaryPath = ""
        m_oDbCopy.TransferMode = CurTransferMode

        dbDest.BeginTransaction()

        For Each strBatchClassName As String In batchClassNames
            Me.SendMessage(My.Resources.strBatchClass & strBatchClassName)

            ' Marking only records which objects to import; ImportMarkedSetupObjectsKdo does the
            ' writing.
            m_oDbCopy.MarkMdbSetupObject(dbSrc, "BatchDef", strBatchClassName)
        Next

        m_oDbCopy.OldNameMap = m_oOldNameCollection
        m_oBatchClassNames.Clear()
        ' The cleared list goes to the converter, and TranferredBatchClassNames later reports
        ' whatever it holds after the import.
        m_oDbCopy.BatchClassNames = m_oBatchClassNames

        m_oDbCopy.ImportMarkedSetupObjectsKdo(dbDest)
        dbDest.CommitTransaction()
        Me.UpdateDefaultProfileGroup(m_oDbCopy.BatchDefsModified)
    End Sub
    'Does the business of transferring batch class data between two sets of XML definition files
    Private Sub DoBatchClassDataXMLImportTransfer()
        ' Imports the selected batch classes from the source admin.xml. OCR dictionaries are read
        ' from source\AdminDB\OcrDict and written to dest\OcrDict, without an AdminDB level.
        ' Default group links and the optional rights import run inside the transaction, and
        ' substitutions run after the commit.
        Dim strXmlFile As String = sSourceDirectory & m_strXmlFile
        m_oDbCopy.Initialize(dbDest)
        m_oDbCopy.CopySamples = bCopySamplePages
        m_oDbCopy.CopySblScripts = bCopySamplePages

        m_oDbCopy.SourceExternalFilesPath = AppendAdminFolder(sSourceDirectory)
        m_oDbCopy.DestExternalFilesPath = AppendAdminFolder(sDestinationDirectory)

        m_oDbCopy.TransferMode = CurTransferMode
        m_oDbCopy.DatabaseType = DbXmlConverter.DorvolinAcDatabaseType.DorvolinAcDbTypeAdmin
        m_oDbCopy.SourceOcrDictionaryPath = AppendOcrFolder(AppendAdminFolder(sSourceDirectory))
        m_oDbCopy.DestOcrDictionaryPath = AppendOcrFolder(sDestinationDirectory)
        dbDest.BeginTransaction()
        For Each strBatchClassName As String In batchClassNames
            SendMessage(My.Resources.strBatchClass & strBatchClassName)
            m_oDbCopy.MarkXmlSetupObject(strXmlFile, "BatchDef", strBatchClassName)
        Next
        m_oDbCopy.OldNameMap = m_oOldNameCollection
        m_oBatchClassNames.Clear()
        m_oDbCopy.BatchClassNames = m_oBatchClassNames
        m_oDbCopy.ImportMarkedSetupObjectsKdo(dbDest)

        Me.UpdateDefaultProfileGroup(m_oDbCopy.BatchDefsModified)

        ' Rights are imported only when ImportBatchClassAssignmentData was set, and only for the
        ' batch classes this import modified, within the same transaction.
        If m_bDoBatchClassAssignmentWork Then
            m_oDbCopy.ImportBatchDefRights(dbDest, m_oDbCopy.BatchDefsModified, sSourceDirectory & cm_strXmlFileBatchDefRights)
        End If
        dbDest.CommitTransaction()

        Dim iBatchClassID As Integer
        ' Each written batch class gets its substitutions by destination ID after the commit, so a
        ' failure here leaves the imported data committed.
        For Each modifiedStruct As BatchDefModifiedData In m_oDbCopy.BatchDefsModified.Values
            iBatchClassID = modifiedStruct.DestID
            m_oSubstitutions.DoSubstitutions(dbDest, iBatchClassID)
        Next
    End Sub

    Private Sub DoBatchClassDataXMLExportTransfer()
        ' Exports the selection from the admin database into dest\AdminDB: first the DTD, then
        ' admin.xml and the rights file, with OCR dictionaries under dest\AdminDB\OcrDict. The
        ' destination is files, so no transaction is used.
        Me.CreateDefinitionFiles(AppendAdminFolder(sDestinationDirectory))
        m_oDbCopy.Initialize(dbDest)
        m_oDbCopy.CopySamples = bCopySamplePages
        m_oDbCopy.CopySblScripts = bCopySamplePages
        m_oDbCopy.SourceExternalFilesPath = AppendAdminFolder(sSourceDirectory)
        m_oDbCopy.DestExternalFilesPath = AppendAdminFolder(sDestinationDirectory)
        m_oDbCopy.SourceOcrDictionaryPath = ""
        m_oDbCopy.DestOcrDictionaryPath = AppendOcrFolder(AppendAdminFolder(sDestinationDirectory))
        m_oDbCopy.TransferMode = CurTransferMode
        m_oDbCopy.DatabaseType = DbXmlConverter.DorvolinAcDatabaseType.DorvolinAcDbTypeAdmin
        For Each strBatchClassName As String In batchClassNames
            Me.SendMessage(My.Resources.strBatchClass & strBatchClassName)

            m_oDbCopy.MarkMdbSetupObject(dbSrc, "BatchDef", strBatchClassName)
        Next
        m_oBatchClassNames.Clear()
        ' An export reports exactly the selection as transferred.
        m_oBatchClassNames.AddRange(batchClassNames)
        m_oDbCopy.BatchClassNames = m_oBatchClassNames
        m_oDbCopy.ExportMarkedSetupObjects(sDestinationDirectory & m_strXmlFile)
        m_oDbCopy.ExportBatchDefRights(dbSrc, batchClassNames, sDestinationDirectory & cm_strXmlFileBatchDefRights)
    End Sub


    Private Sub DoKcnsProfilesImportTransfer()
        ' The site profile import follows KCNSTransferMode, skips the ACI server and copies the
        ' batch catalog, all in one transaction.
        If m_oAcisXml Is Nothing Then
            m_oAcisXml = New AcisDbXmlConverter
        End If
        m_oAcisXml.CopyAciServer = False
        m_oAcisXml.CopyBatchCatalog = True
        m_oAcisXml.TransferMode = CurKCNSTransferMode
        dbDest.BeginTransaction()
        m_oAcisXml.ImportAcisSiteProfilesFromXml(dbDest, sSourceDirectory & m_strKCNSProfilesXmlFile)
        dbDest.CommitTransaction()
    End Sub

    Private Sub DoKcnsProfilesExportTransfer()
        If m_oAcisXml Is Nothing Then
            m_oAcisXml = New AcisDbXmlConverter
        End If
        m_oAcisXml.CopyAciServer = False
        m_oAcisXml.CopyBatchCatalog = True
        m_oAcisXml.TransferMode = CurKCNSTransferMode
        m_oAcisXml.ExportAcisSiteProfilesToXml(dbSrc, sDestinationDirectory & m_strKCNSProfilesXmlFile)
    End Sub


    Private Sub DoUserProfilesImportTransfer()
        ' The user profile import always uses CreateNewIfNotExist, whatever TransferMode is; the
        ' name lists are refreshed before the commit.
        If m_oAcisXml Is Nothing Then
            m_oAcisXml = New AcisDbXmlConverter
        End If
        m_oAcisXml.CopyAciServer = False
        m_oAcisXml.CopyBatchCatalog = True
        m_oAcisXml.TransferMode = DbXmlConverter.DorvolinAcTransferModes.CreateNewIfNotExist

        dbDest.BeginTransaction()
        m_oAcisXml.ImportUserProfilesFromXml(dbDest, sSourceDirectory & m_strUserProfilesXmlFile)
        m_oUserProfileNames.Clear()
        m_oUserProfileNames.AddRange(m_oAcisXml.UserProfileNames)
        m_oGroupProfileNames.Clear()
        m_oGroupProfileNames.AddRange(m_oAcisXml.GroupProfileNames)
        dbDest.CommitTransaction()
    End Sub

    Private Sub DoUserProfilesExportTransfer()
        If m_oAcisXml Is Nothing Then
            m_oAcisXml = New AcisDbXmlConverter
        End If
        m_oAcisXml.CopyAciServer = False
        m_oAcisXml.CopyBatchCatalog = True
        ' The export sets no transfer mode; the name lists are then refreshed from the converter.
        m_oAcisXml.ExportUserProfilesToXml(dbSrc, sDestinationDirectory & m_strUserProfilesXmlFile)
        m_oUserProfileNames.Clear()
        m_oUserProfileNames.AddRange(m_oAcisXml.UserProfileNames)
        m_oGroupProfileNames.Clear()
        m_oGroupProfileNames.AddRange(m_oAcisXml.GroupProfileNames)
    End Sub

    Public Sub XmlExportBatchClass(ByVal lBatchID As Integer, ByVal lPubBatchDefID As Integer)
        ' Exports the setup of one batch class to DestFile, treating the shared admin database as
        ' a capture database. The destination directory is wiped and recreated first. The DTD is
        ' written into the source directory, and the XML refers to it as "..\Admin.dtd", one
        ' folder above the exported file's folder. Finally the file is made read-only.
        m_nTransferType = TransferDirection.ExportToXml

        ' Deletes the whole destination directory and its contents before anything else, so
        ' whatever was there before is lost.
        CreateEmptyDir(sDestinationDirectory)

        CheckDirectories()

        CheckFile()

        ' With ExportToXml set, this makes dbSrc the shared admin database and opens no
        ' destination.
        OpenTheDatabases(Me, False)

        If m_oDbCopy Is Nothing Then
            m_oDbCopy = New DbXmlConverter
        End If

        m_oDbCopy.MappingFile = m_strExePath & "\" & m_strMappingFile

        m_oDbCopy.CopySamples = True
        m_oDbCopy.CopySblScripts = True

        m_oDbCopy.SourceExternalFilesPath = sSourceDirectory
        m_oDbCopy.DestExternalFilesPath = sDestinationDirectory

        m_oDbCopy.SourceOcrDictionaryPath = ""
        m_oDbCopy.DestOcrDictionaryPath = AppendOcrFolder(sDestinationDirectory)
        m_oDbCopy.DatabaseType = DbXmlConverter.DorvolinAcDatabaseType.DorvolinAcDbTypeCapture
        m_oDbCopy.AllowReleaseScripts = True
        m_oDbCopy.UseUniversalFormat = True
        CreateDefinitionFiles(sSourceDirectory)

        ' CreateDefinitionFiles just set the definition file name to "Admin.dtd"; this line has to
        ' come after it to replace that with the relative reference.
        m_oDbCopy.ExportDataDefinitionFile = "..\" & m_strExportSetupDTD

        m_oDbCopy.ExportSetupToXml(dbSrc, m_strDestFile, lPubBatchDefID, lBatchID)

        Dim oDorvolinRobustFilesystem As Galtarix.DorvolinFileSys.DorvolinRobustFilesystem
        Dim bRetry As Boolean

        ' SetAttr is retried until the robust file system stops asking for a retry; bRetry tells
        ' it whether the last attempt failed.
        oDorvolinRobustFilesystem = New Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass
        oDorvolinRobustFilesystem.OperationStart(m_strDestFile, "")
        Do
            Try
                'SetAttr fails with an error in two situation.
                '1) If the allow remove flag is not set to true the file is actually locked by either an attack or some other entity
                '2) If the file dosen't exist
                'We just mask the errors and let the OperationNeedsRetry handle the retry logic.
                SetAttr(m_strDestFile, FileAttribute.ReadOnly)
                bRetry = False
            Catch ex As Exception
                bRetry = True
            End Try
        Loop Until oDorvolinRobustFilesystem.OperationNeedsRetry(bRetry) = False

        CloseTheDatabases()
    End Sub

    Private Sub UpdateDefaultProfileGroup(ByRef oBatchDefsModified As Dictionary(Of Integer, BatchDefModifiedData))
        ' For each batch class written by an import, looks up its name in BatchDefID where
        ' OriginalBatchDefID equals the destination ID and links it to the default group. Existing
        ' links are deleted only when the import replaced an existing batch class. This uses
        ' dbDest, so it has to run while that database is open.
        Dim lBatchClassID As Integer
        Dim strSQL As String
        For Each modifiedStruct As BatchDefModifiedData In oBatchDefsModified.Values
            lBatchClassID = modifiedStruct.DestID

            ' The ID is formatted by the database for that column before it goes into the SQL
            ' text.
            strSQL = "SELECT Name FROM BatchDefID WHERE OriginalBatchDefID=" & dbDest.FormatValue("BatchDefID", "OriginalBatchDefID", lBatchClassID)
            Using oBatchClassInfo As New KcRecordset(dbDest.OpenRecordset(strSQL))
                LinkToDefaultGroupForNewItem(AcAssigneeTypes.kAclAssigneeBatchClass, oBatchClassInfo.FieldValueString("Name"), modifiedStruct.DuplicateStatus = BatchDefModifiedData.BatchDefDuplicateStatus.DorvolinAcBatchClassDuplicateStatusReplaceExisting)
            End Using
        Next
    End Sub

    Public Sub UnPack(ByVal FileName As String)
        ' Extracts the cabinet file into source\AdminDB after checking that the source directory
        ' exists, then picks the direction from what was extracted: an admin.mdb present gives
        ' ImportFromDB with SourceFile pointing at it, and its absence gives ImportFromXml.
        Dim strErrSource As String
        Dim sGUID As String
        Dim oTempFolder As System.IO.FileInfo

        sGUID = String.Empty
        strErrSource = String.Empty

        Dim oCompression As New CabLib.Extract

        CheckSourceDirectory()

        SendMessage(My.Resources.strUnpacking & FileName)

        oTempFolder = New FileInfo(String.Format("{0}\AdminDB", SourceDirectory))

        oCompression.ExtractFile(FileName, oTempFolder.FullName)

        SendMessage(My.Resources.strUnpackingDone)

        Dim oFI As FileInfo = New FileInfo(String.Format("{0}\admin.mdb", oTempFolder.FullName))

        If Not oFI.Exists Then
            m_nTransferType = TransferDirection.ImportFromXml
        Else
            m_nTransferType = TransferDirection.ImportFromDB
            SourceFile = oFI.FullName
        End If

    End Sub

    Public Sub Pack(ByVal FileName As String)
        ' Compresses dest\AdminDB into FileName, replacing any existing file; admin.mdb is deleted
        ' from that folder first so that it is left out of the archive.
        Dim strErrSource As String
        Dim sGUID As String
        Dim oFolder As System.IO.FileInfo
        Dim Compression As New CabLib.Compress

        sGUID = String.Empty
        strErrSource = String.Empty

        Compression.SwitchCompression(CabLib.Compress.eCompress.MsCompress)

        CheckDestinationDirectory()

        SendMessage(My.Resources.strCompressing & FileName)

        System.IO.File.Delete(FileName)
        'Delete the unneeded admin.mdb file from the AdminDB directory
        'before we compress the contents of that directory.
        oFolder = New FileInfo(Path.Combine(sDestinationDirectory, ADMIN_DB))
        System.IO.File.Delete(IO.Path.Combine(oFolder.FullName, "admin.mdb"))
        'Work around the CAB Lib issue with non-ASCII filenames
        If Not FileName.Equals(System.Text.Encoding.ASCII.GetString(System.Text.Encoding.ASCII.GetBytes(FileName))) Then
            Dim tempCAB As String = FileName.Replace(Path.GetFileName(FileName), "") + "\\" + Guid.NewGuid().ToString() + ".cab"
            Compression.CompressFolder(oFolder.FullName, tempCAB, "*.*", True, True, 0)
            System.IO.File.Move(tempCAB, FileName)
        Else
            Compression.CompressFolder(oFolder.FullName, FileName, "*.*", True, True, 0)
        End If


        SendMessage(My.Resources.strCompressingDone)
    End Sub

    Public Sub Remove(ByVal Name As String)
        ' Removes the first matching name only; a name listed twice stays once.
        batchClassNames.Remove(Name)
    End Sub

    Public Sub RemoveAll()
        batchClassNames.Clear()
    End Sub

    Public Sub Add(ByVal Name As String)
        batchClassNames.Add(Name)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            ' Count and Item act on the selection; Item is zero-based and throws for an index
            ' outside 0 to Count - 1.
            Count = batchClassNames.Count
        End Get
    End Property

    Public Function Item(ByVal Index As Integer) As String
        Return batchClassNames(Index)
    End Function


    '************************************************************************************************************************
    'Private methods
    Private Sub CreateEmptyDir(ByVal strDir As String)
        ' Removes the directory and all of its contents if it exists, then creates it again empty.
        Dim oDorvolinRobustFilesystem As Galtarix.DorvolinFileSys.DorvolinRobustFilesystem
        Dim oDirectoryInfo As FileInfo

        oDorvolinRobustFilesystem = New Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass
        oDirectoryInfo = New FileInfo(strDir)
        If oDorvolinRobustFilesystem.DirectoryExists(oDirectoryInfo.FullName, False) Then
            oDorvolinRobustFilesystem.RemoveDirectory(oDirectoryInfo.FullName, True)
        End If

        oDorvolinRobustFilesystem.CreateDirectory(oDirectoryInfo.FullName)

    End Sub

    ''' <summary>
    ''' Creates the destination directory and its AdminDB\Scripts and Samples subfolders when they
    ''' are missing.
    ''' </summary>
    Public Sub CreateDestinationDirectory()
        Dim oDorvolinRobustFilesystem As Galtarix.DorvolinFileSys.DorvolinRobustFilesystem
        Dim oDirectoryInfo As FileInfo

        oDorvolinRobustFilesystem = New Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass
        Me.LogMsg("CreateDestinationDirectory", TraceEventType.Verbose)
        ' The handler covers only CheckDirectories. Error &H61A9 (an empty path) is re-raised, and
        ' any other error resumes at the next line. For example, a missing destination throws in
        ' CheckDestinationDirectory, is skipped, and the directory is then created below.
        On Error GoTo CheckErr

            Call CheckDirectories()
            On Error GoTo 0

            'Create the destination directories.
            oDirectoryInfo = New FileInfo(sDestinationDirectory)
            If Not oDorvolinRobustFilesystem.DirectoryExists(oDirectoryInfo.FullName, False) Then
                oDorvolinRobustFilesystem.CreateDirectory(oDirectoryInfo.FullName)
            End If
            ' Failures creating the two subfolders are ignored.
            On Error Resume Next
            Dim oCheckDirectoryInfo As FileInfo
            Dim oSamples As FileInfo

            oCheckDirectoryInfo = New FileInfo(String.Format("{0}\AdminDB\Scripts", oDirectoryInfo.FullName))
            If Not oDorvolinRobustFilesystem.DirectoryExists(oCheckDirectoryInfo.FullName, False) Then
                oDorvolinRobustFilesystem.CreateDirectory(oCheckDirectoryInfo.FullName)
            End If
            oSamples = New FileInfo(String.Format("{0}\Samples", oDirectoryInfo.FullName))
            If Not oDorvolinRobustFilesystem.DirectoryExists(oSamples.FullName, False) Then
                oDorvolinRobustFilesystem.CreateDirectory(oSamples.FullName)
            End If
            Exit Sub
CheckErr:
            If Err.Number <> &H61A9 Then
                Resume Next
            End If
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub


    Private Sub ClearDirectory(ByRef strDir As String)
        'Don't worry if the folders don't exist, in this scenario this is not a fatal error.
        Dim oDirectoryInfo As FileInfo
        Dim oDorvolinRobustFilesystem As Galtarix.DorvolinFileSys.DorvolinRobustFilesystem = New Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass

        On Error Resume Next
        oDirectoryInfo = New FileInfo(String.Format("{0}\AdminDB", strDir))
        oDorvolinRobustFilesystem.RemoveDirectory(oDirectoryInfo.FullName, True)
    End Sub

    Public Sub ClearDestinationDirectory()
        ' Any error, including an empty or missing destination directory, is swallowed, so the
        ' caller gets no failure.
        On Error GoTo CheckErr

        CheckDestinationDirectory()

        ClearDirectory(sDestinationDirectory)

        Exit Sub


CheckErr:

    End Sub

    Public Sub ClearSourceDirectory()
        ' Same as ClearDestinationDirectory but for the source, with errors swallowed.
        On Error GoTo CheckErr

        CheckSourceDirectory()

        ClearDirectory(sSourceDirectory)

        Exit Sub

CheckErr:

    End Sub

    Public Sub SetDatabase(ByVal oKdoDatabase As IKdoDatabase)
        ' Has to be called before any method that opens the databases; DirectCast throws
        ' InvalidCastException if the object is not a KdoDatabase.
        m_oKdoDbAdmin = DirectCast(oKdoDatabase, KdoDatabase)
    End Sub


    Private Sub CheckFile()
        ' Treats DestFile as a directory path: if a directory with that name exists, its
        ' attributes are reset and it is removed recursively so the export can write a file there.
        Dim oDirectoryInfo As DirectoryInfo
        Dim oDorvolinRobustFilesystem As Galtarix.DorvolinFileSys.DorvolinRobustFilesystem
        oDorvolinRobustFilesystem = New Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass
        Me.LogMsg("CheckFile", TraceEventType.Verbose)
        oDirectoryInfo = New DirectoryInfo(m_strDestFile)
        If oDorvolinRobustFilesystem.DirectoryExists(oDirectoryInfo.FullName, False) Then
            SetAttr(oDirectoryInfo.FullName, FileAttribute.Normal)
            oDorvolinRobustFilesystem.RemoveDirectory(oDirectoryInfo.FullName, True)
        End If
    End Sub

    Private Sub CheckDirectories()
        ' Empty program or server paths produce only a message here. The destination is then
        ' checked before the source, and the first failure stops the check.
        Me.LogMsg("CheckDirectories", TraceEventType.Verbose)
        If m_strServerPath = "" Or m_strExePath = "" Then
            'Display a message if we cannot find the Ascent executable
            SendMessage(My.Resources.strRegistryError)
        End If

        CheckDestinationDirectory()

        CheckSourceDirectory()

    End Sub

    Private Sub CheckDestinationDirectory()
        Dim strCheckDir As String = String.Empty
        Me.LogMsg("CheckDestinationDirectory", TraceEventType.Verbose)
        ' An empty path raises error &H61A9 and a missing directory throws
        ' InvalidOperationException; CreateDestinationDirectory tells the two apart by that
        ' number.
        If String.IsNullOrEmpty(sDestinationDirectory) Then
            Err.Raise(&H61A9, My.Resources.strImportExportTitle, My.Resources.strNoDestination)
        End If

        If Not Directory.Exists(sDestinationDirectory) Then
            Throw New InvalidOperationException("Destination directory is invalid")
        End If

    End Sub


    Private Sub CheckSourceDirectory()
        Me.LogMsg("CheckSourceDirectory", TraceEventType.Verbose)
        If sSourceDirectory = "" Then
            Err.Raise(&H61A9, My.Resources.strImportExportTitle, My.Resources.strNoSourceDirectory)
        End If
        Dim oDirectoryInfo As DirectoryInfo
        oDirectoryInfo = New DirectoryInfo(sSourceDirectory)

        If Not oDirectoryInfo.Exists Then
            Throw New InvalidOperationException("Source directory is invalid")
        End If
    End Sub

    Private Sub OpenTheDatabases(ByRef oWork As Work, ByRef bOpenDest As Boolean)
        ' Raises if SetDatabase was never called. The source depends on the direction: nothing for
        ' ImportFromXml, the old database file from SourceFile for ImportFromDB, and the shared
        ' admin database otherwise. The destination is the shared admin database when bOpenDest is
        ' set and the direction is not ExportToXml.
        Dim oDirectoryInfo As DirectoryInfo = Nothing

        If m_oKdoDbAdmin Is Nothing Then
            Err.Raise(IDS_DATABASE_NOT_INITIALIZED, "Work.OpenTheDatabases(35)", My.Resources.strDatabaseNotInitialized)
        End If

        m_bOpenedMdbSrc = False

        '******************************************
        'Open the correct DB source depending on the transfer
        If m_nTransferType = TransferDirection.ImportFromXml Then  'Open the XML
            'Do nothing
        ElseIf m_nTransferType = TransferDirection.ImportFromDB Then  'The source is an MDB
            'Since we are popping from an old Ascent DB this should always use the old directory      
            If oWork.SourceFile <> "" Then
                oDirectoryInfo = New DirectoryInfo(oWork.SourceFile)
                dbSrc = New KdoDatabase
                dbSrc.ActivatePassword = mc_strKdoDbPassword

                dbSrc.OpenOldAdmin(oDirectoryInfo.FullName, 0)
                m_bOpenedMdbSrc = True
            End If
        Else  'Opening a pre-existing DB (Capture or Full Server)
            dbSrc = Me.m_oKdoDbAdmin
        End If

            '******************
            'Open the destination
            If bOpenDest = True And m_nTransferType <> TransferDirection.ExportToXml Then
                dbDest = Me.m_oKdoDbAdmin
            End If

    End Sub

    Private Sub CloseTheDatabases()

        ' dbDest always refers to the shared admin database, so it is only dereferenced here,
        ' never closed.
        If Not dbDest Is Nothing Then
            dbDest = Nothing
        End If

        If Not dbSrc Is Nothing Then
            ' Closes dbSrc only when OpenTheDatabases opened it from a file, then resets the flag
            ' for the next open.
            If dbSrc.IsOpen And (m_bOpenedMdbSrc = True) Then
                dbSrc.Close()
                m_bOpenedMdbSrc = False
            End If
            If Marshal.IsComObject(dbSrc) Then Marshal.ReleaseComObject(dbSrc)
            dbSrc = Nothing
        End If

    End Sub

    Friend Sub SendMessage(ByVal sMsg As String)
        RaiseEvent Message(sMsg)
    End Sub

    Private Sub InitializeACPaths()
        ' Reads both paths from the installation info; with either one empty, the error is logged
        ' with both values and then raised as &H61A9.
        m_strExePath = AscentInfo.ExePath
        Me.ServerPath = AscentInfo.ServerPath

        If Me.ServerPath = "" Or m_strExePath = "" Then
            'Display a message if we cannot find the Ascent executable
            Me.LogMsg(My.Resources.strRegistryError & vbCrLf & "ServerPath=" & m_strServerPath & vbCrLf & "ExePath=" & m_strExePath, TraceEventType.Verbose)
            Err.Raise(&H61A9, My.Resources.strImportExportTitle, My.Resources.strRegistryError)
        End If
    End Sub

    Private Sub CreateDefinitionFiles(ByRef strPath As String)
        ' Writes a DTD describing the setup data in dbSrc to Admin.dtd in the given folder, and
        ' sets the converter to name that file in later exports.
        m_oDbCopy.DataDefinitionType = DbXmlConverter.DorvolinAcXmlDataDefType.DorvolinAcXmlDtd
        m_oDbCopy.ExportDataDefinitionFile = m_strExportSetupDTD
        m_oDbCopy.ExportSetupDataDefinition(dbSrc, strPath & "\" & m_strExportSetupDTD)
    End Sub

    Public Sub LogTheError(ByVal ErrMsg As String, ByVal ErrValue As Integer, ByVal LineNo As Integer, ByVal ModuleName As String)
        ' Appends one line to Logs\ERR_yyMM.TXT under the server path, so each month has its own
        ' file. The line holds a timestamp, the error value, a fixed tag, the module, the line
        ' number and the message. Every failure, including a missing Logs folder, is ignored.
        Dim strLogEntry As String
        Dim strLogDir As String

        On Error Resume Next

        strLogDir = m_strServerPath

        If Microsoft.VisualBasic.Right(strLogDir, 1) <> "\" Then
            strLogDir = strLogDir & "\"
        End If

        strLogDir = strLogDir & "Logs\"

        strLogDir = strLogDir & "ERR_" & Now.ToString("yyMM") & ".TXT"

        strLogEntry = Now.ToString("yyyy-MM-dd HH:mm:ss") & ", " & ErrValue.ToString() & ", " & "ASCREL" & ", " & ModuleName & ", " & LineNo.ToString() & ", " & ErrMsg

        Using oWriter As New StreamWriter(strLogDir, True)
            oWriter.WriteLine(strLogEntry)
        End Using
    End Sub

    Public Sub DestRepairCompactDatabase()
        ' Raises error &H1B6 on every call and does no database work.
        Err.Raise(&H1B6)
    End Sub


    Private Function AppendAdminFolder(ByRef strPath As String) As String
        ' Appends "\AdminDB" and normalises the result, e.g. "D:\Exp" gives "D:\Exp\AdminDB".
        Dim oDirectoryInfo As DirectoryInfo

        oDirectoryInfo = New DirectoryInfo(String.Format("{0}\AdminDB", strPath))
        AppendAdminFolder = oDirectoryInfo.FullName
    End Function

    Private Function AppendOcrFolder(ByRef strPath As String) As String
        Dim oDirectoryInfo As DirectoryInfo
        oDirectoryInfo = New DirectoryInfo(String.Format("{0}\OcrDict", strPath))
        AppendOcrFolder = oDirectoryInfo.FullName
    End Function

    Private Function ArePathsEqual(ByVal strPath1 As String, ByVal strPath2 As String) As Boolean
        ' Trims both paths and adds a trailing backslash before an exact comparison, so "C:\Srv "
        ' equals "C:\Srv\", but "c:\srv" differs from "C:\Srv" because case counts.
        strPath1 = Trim(strPath1)
        strPath2 = Trim(strPath2)
        If Microsoft.VisualBasic.Right(strPath1, 1) <> "\" Then
            strPath1 = strPath1 & "\"
        End If
        If Microsoft.VisualBasic.Right(strPath2, 1) <> "\" Then
            strPath2 = strPath2 & "\"
        End If
        ArePathsEqual = (strPath1 = strPath2)
    End Function

    Public Function GetNewBatchDefIDFromOldName(ByVal strName As String) As Integer
        ' Returns -1 before any Transfer has run and for names the last import did not map.
        If Not m_oOldNameCollection Is Nothing Then
            If m_oOldNameCollection.ContainsKey(strName) Then
                Return m_oOldNameCollection.Item(strName)
            End If
        End If
        Return -1
    End Function

    Public ReadOnly Property HaveKCNSProfiles() As Boolean
        Get
            ' These checks look for the XML files under the source directory as it is stored now.
            Return System.IO.File.Exists(sSourceDirectory & m_strKCNSProfilesXmlFile)
        End Get
    End Property

    Public ReadOnly Property HaveBatchDefRights() As Boolean
        Get
            Return System.IO.File.Exists(sSourceDirectory & cm_strXmlFileBatchDefRights)
        End Get
    End Property

    Public ReadOnly Property HaveUserProfiles() As Boolean
        Get
            Return System.IO.File.Exists(sSourceDirectory & m_strUserProfilesXmlFile)
        End Get
    End Property

    Private ReadOnly Property HaveAdminDBXML() As Boolean
        Get
            Return System.IO.File.Exists(sSourceDirectory & m_strXmlFile)
        End Get
    End Property

    Public Property ImportExportKCNSProfile() As Boolean
        Get
            Return m_bDoKcnsProfilesWork
        End Get
        Set(ByVal bStatus As Boolean)
            m_bDoKcnsProfilesWork = bStatus
        End Set
    End Property

    Public Property ImportExportUserProfile() As Boolean
        Get
            Return m_bDoUserProfilesWork
        End Get
        Set(ByVal bStatus As Boolean)
            m_bDoUserProfilesWork = bStatus
        End Set
    End Property

    Public WriteOnly Property ImportBatchClassAssignmentData() As Boolean
        Set(ByVal Value As Boolean)
            ' Read only by the XML batch class import, to decide whether the rights file is
            ' imported.
            m_bDoBatchClassAssignmentWork = Value
        End Set
    End Property

    Public Property ImportExportBatchClassData() As Boolean
        Get
            Return m_bDoBatchClassWork
        End Get
        Set(ByVal bStatus As Boolean)
            m_bDoBatchClassWork = bStatus
        End Set
    End Property

    Private Sub m_oAcisXml_Status(ByVal strMsg As String)
        SendMessage(strMsg)
    End Sub

    ''' <summary>
    ''' Not attached by Handles; CheckProfilesWithoutBCs calls it directly so its warnings get the
    ''' same prefix as the converters' warnings.
    ''' </summary>
    Private Sub m_oAcisXml_Warning(ByVal strWarning As String)
        SendMessage(My.Resources.strWarning & strWarning)
    End Sub

    Private Sub CheckProfilesWithoutBCs(ByVal bCheckProfiles As Boolean)
        ' Does nothing unless site profiles were imported and a destination is open; otherwise it
        ' runs the stored procedure and warns once for each profile name it returns.
        If dbDest IsNot Nothing And bCheckProfiles Then
            Using objCommand As New KcCommand(dbDest.GetNewCommand("procGetRSProfWithoutBCs", CommandType.DorvolinAcCmdTypeStoredProcedure))
                Using objResults As New KcRecordset(objCommand.OpenRecordset())
                    While objResults.EOF() = False
                        m_oAcisXml_Warning(String.Format(DorvolinResourceManager.ReplaceProductTokens(My.Resources.strCheckProfiles), objResults.FieldValueString("Name")))
                        objResults.MoveNext()
                    End While
                End Using
            End Using
        End If
    End Sub

    Private Sub LinkToDefaultGroupForNewItem(ByVal lTableType As Integer, ByVal strRightID As String, ByVal bDeleteRelationships As Boolean)
        ' Passes the delete flag as 1 or 0 and the name as a parameter of size 32, then executes
        ' the command on dbDest.
        Dim iDeleteRelationships As Integer = -1
        If bDeleteRelationships = True Then
            iDeleteRelationships = 1
        Else
            iDeleteRelationships = 0
        End If

        Using objCommand As New KcCommand(dbDest.GetNewCommand("procLinkToDefaultGroup", CommandType.DorvolinAcCmdTypeText))
            Using objParamTableType As New KcParameter(objCommand.AddParameter("lTableType", lTableType, 0, ParameterType.DorvolinAcParamTypeInput))
                Using objParamRightID As New KcParameter(objCommand.AddParameter("strRightID", strRightID, 32, ParameterType.DorvolinAcParamTypeInput))
                    Using objParamDeleteRelationships As New KcParameter(objCommand.AddParameter("bDeleteRelationships", iDeleteRelationships, 0, ParameterType.DorvolinAcParamTypeInput))
                        objCommand.Execute(False)
                    End Using
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Set in the constructor from whether the log file exists; it is never changed after that.
    ''' </summary>
    Private m_bVB6Logging As Boolean = False
    Private Const mc_strVB6LogFile As String = "C:\ImpExp.log"

    Private Sub LogMsg(ByVal strMsg As String, ByVal severity As TraceEventType)
        ' Every message goes to the application log, and is also appended to the extra file when
        ' that was enabled at construction.
        If m_bVB6Logging Then
            'Because of an annoying conflict in the FileSystem (My.Computer.FileSystem) WriteAllText takes four arguments.
            My.Computer.FileSystem.WriteAllText(mc_strVB6LogFile, strMsg & vbCrLf, True, System.Text.Encoding.UTF8)
        End If
        My.Application.Log.WriteEntry(strMsg, severity)
    End Sub

    Private disposedValue As Boolean        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The converters are disposed only when disposing is true; the databases are dropped in
        ' either case, and later calls do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                If Not m_oAcisXml Is Nothing Then
                    m_oAcisXml.Dispose()
                End If
                If Not m_oDbCopy Is Nothing Then
                    m_oDbCopy.Dispose()
                End If
            End If
            CloseTheDatabases()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
