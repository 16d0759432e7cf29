' Stand-in for the capture engine's database library (Galtarix.IKdoLib): the database object.
' Open() opens the SQLite file <ServerPath>/AdminDB/ACSystem.db (ServerPath from the product's
' registry key), made from the db/*.sql files beside this assembly, in name order. Stored
' procedures and named queries are rows of table KdoProcedure.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Mono.Data.Sqlite

Namespace Galtarix.IKdoLib

    Public Interface IKdoDatabase
        Property ActivatePassword As String
        ReadOnly Property IsOpen As Boolean
        ReadOnly Property IsInTransaction As Boolean
        Sub Open()
        Sub Close()
        Sub BeginTransaction()
        Sub CommitTransaction()
        Sub RollbackTransaction()
        Function GetNewCommand(ByVal strCommand As String, ByVal eType As CommandType) As KdoCommand
        Function OpenRecordset(ByVal strSQL As String) As KdoRecordset
        Function OpenTableForInsert(ByVal strTable As String) As KdoRecordset
        Function GetSemaphore(ByVal eType As SemaphoreType, ByVal strName As String) As IKdoSemaphore
        Function FormatCommandValue(ByVal strTable As String, ByVal strColumn As String, ByVal vValue As Object, ByVal oCommand As IKdoCommand) As String
        Sub OpenOldAdmin(ByVal strFile As String, ByVal nFlags As Integer)
        Function FormatValue(ByVal strTable As String, ByVal strColumn As String, ByVal vValue As Object) As String
        Sub OpenWithName(ByVal strName As String)
        Property DisabledResourceLookup As Boolean
        Sub UpdateOnlyOnce()
        Sub Execute(ByVal strSQL As String, ByVal bFlag As Boolean)
        Sub ExecuteCommand(ByVal oCommand As KdoCommand, ByVal bFlag As Boolean)
        Function OpenTable(ByVal strTable As String) As KdoRecordset
        ReadOnly Property Schema As Object
        Function OpenCommandRecordset(ByVal oCommand As KdoCommand) As KdoRecordset
        Sub SetUtilityMode(ByVal bUtilityMode As Boolean)
        Property DisableBackgroundWorker As Boolean
        Sub OpenAdmin()
        Sub OpenOldBatchCat(ByVal strCaptureFolder As String)
        Function ReadSchemaVersion() As Galtarix.ObroVia.DorvolinSchemaVersion
        Sub CreateBatch(ByVal oSystemDatabase As KdoDatabase, ByVal lPubBatchDefID As Integer, ByVal lBatchID As Integer, ByVal strBatchName As String)
        Sub DeleteBatch(ByVal lBatchID As Integer)
        Sub OpenOldBatchMdb(ByVal strFile As String, ByVal nVersion As Integer)
        Sub OpenOldBatch(ByVal oSystemDatabase As KdoDatabase, ByVal lBatchID As Integer)
        Function SetPUtil(ByVal lPuType As Integer) As Boolean
    End Interface

    <CoClass(GetType(KdoDatabaseClass))>
    Public Interface KdoDatabase
        Inherits IKdoDatabase
    End Interface

    Public Class KdoDatabaseClass
        Implements KdoDatabase

        Private Const cm_strProductKey As String = "Software\Galtarix Image Products\Ascent Capture\3.0"
        Private m_strActivatePassword As String
        Private m_oConnection As SqliteConnection
        Private m_oTransaction As SqliteTransaction

        ''' <summary>The caller's activation password, taken as given.</summary>
        Public Property ActivatePassword As String Implements IKdoDatabase.ActivatePassword
            Get
                Return m_strActivatePassword
            End Get
            Set(ByVal value As String)
                m_strActivatePassword = value
            End Set
        End Property

        Public ReadOnly Property IsOpen As Boolean Implements IKdoDatabase.IsOpen
            Get
                Return m_oConnection IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsInTransaction As Boolean Implements IKdoDatabase.IsInTransaction
            Get
                Return m_oTransaction IsNot Nothing
            End Get
        End Property

        ''' <summary>The database file of the site the registry points at.</summary>
        Public Shared Function DatabaseFile() As String
            Dim strServerPath As String = Nothing
            Using oKey As RegistryKey = Registry.LocalMachine.OpenSubKey(cm_strProductKey)
                If oKey IsNot Nothing Then strServerPath = CStr(oKey.GetValue("ServerPath"))
            End Using
            If String.IsNullOrEmpty(strServerPath) Then
                Throw New InvalidOperationException("ServerPath is not set under HKLM\" & cm_strProductKey)
            End If
            Return Path.Combine(Path.Combine(strServerPath, "AdminDB"), "ACSystem.db")
        End Function

        Public Sub Open() Implements IKdoDatabase.Open
            If m_oConnection IsNot Nothing Then Return
            Dim strFile As String = DatabaseFile()
            Directory.CreateDirectory(Path.GetDirectoryName(strFile))
            m_oConnection = New SqliteConnection("Data Source=" & strFile & ";Version=3;Default Timeout=30")
            m_oConnection.Open()
            ApplyDbFiles()
        End Sub

        ''' <summary>
        ''' Runs each db/*.sql file beside this assembly that the database has not run yet, in name
        ''' order, and records it in table KdoDbFile; a new database gets them all.
        ''' </summary>
        Private Sub ApplyDbFiles()
            Dim strDbFolder As String = Path.Combine(Path.GetDirectoryName(GetType(KdoDatabaseClass).Assembly.Location), "db")
            Dim astrFiles As String() = Directory.GetFiles(strDbFolder, "*.sql")
            Array.Sort(astrFiles, StringComparer.Ordinal)
            BeginTransaction()
            Try
                Using oCommand As SqliteCommand = NewSqlCommand("CREATE TABLE IF NOT EXISTS KdoDbFile (Name TEXT PRIMARY KEY)")
                    oCommand.ExecuteNonQuery()
                End Using
                For Each strSqlFile As String In astrFiles
                    Using oCommand As SqliteCommand = NewSqlCommand("INSERT OR IGNORE INTO KdoDbFile (Name) VALUES (@Name)")
                        oCommand.Parameters.AddWithValue("@Name", Path.GetFileName(strSqlFile))
                        If oCommand.ExecuteNonQuery() = 0 Then Continue For
                    End Using
                    Using oCommand As SqliteCommand = NewSqlCommand(File.ReadAllText(strSqlFile))
                        oCommand.ExecuteNonQuery()
                    End Using
                Next
                CommitTransaction()
            Catch
                Close()
                Throw
            End Try
        End Sub

        Public Sub Close() Implements IKdoDatabase.Close
            If m_oTransaction IsNot Nothing Then RollbackTransaction()
            If m_oConnection IsNot Nothing Then
                m_oConnection.Dispose()
                m_oConnection = Nothing
            End If
        End Sub

        Public Sub BeginTransaction() Implements IKdoDatabase.BeginTransaction
            m_oTransaction = Connection.BeginTransaction()
        End Sub

        Public Sub CommitTransaction() Implements IKdoDatabase.CommitTransaction
            m_oTransaction.Commit()
            m_oTransaction = Nothing
        End Sub

        Public Sub RollbackTransaction() Implements IKdoDatabase.RollbackTransaction
            m_oTransaction.Rollback()
            m_oTransaction = Nothing
        End Sub

        Public Function GetNewCommand(ByVal strCommand As String, ByVal eType As CommandType) As KdoCommand Implements IKdoDatabase.GetNewCommand
            Return New KdoCommandClass(Me, strCommand, eType)
        End Function

        Public Function OpenRecordset(ByVal strSQL As String) As KdoRecordset Implements IKdoDatabase.OpenRecordset
            Return New KdoRecordsetClass(Me, NewSqlCommand(strSQL), SingleTable(strSQL))
        End Function

        ''' <summary>An empty recordset of the table's columns, for AddNew and Update.</summary>
        Public Function OpenTableForInsert(ByVal strTable As String) As KdoRecordset Implements IKdoDatabase.OpenTableForInsert
            Return New KdoRecordsetClass(Me, NewSqlCommand("SELECT * FROM [" & strTable & "] WHERE 0"), strTable)
        End Function

        Public Function GetSemaphore(ByVal eType As SemaphoreType, ByVal strName As String) As IKdoSemaphore Implements IKdoDatabase.GetSemaphore
            Return New KdoSemaphoreClass(Me, strName)
        End Function

        Friend ReadOnly Property Connection As SqliteConnection
            Get
                If m_oConnection Is Nothing Then Throw New InvalidOperationException("The database is not open.")
                Return m_oConnection
            End Get
        End Property

        ''' <summary>A command on this connection, in the open transaction if there is one.</summary>
        Friend Function NewSqlCommand(ByVal strSQL As String) As SqliteCommand
            Dim oCommand As New SqliteCommand(strSQL, Connection)
            oCommand.Transaction = m_oTransaction
            Return oCommand
        End Function

        ''' <summary>The SQL text that the database holds under a procedure or query name, else Nothing.</summary>
        Friend Function ProcedureText(ByVal strName As String) As String
            Using oCommand As SqliteCommand = NewSqlCommand("SELECT Body FROM KdoProcedure WHERE Name = @Name")
                oCommand.Parameters.AddWithValue("@Name", strName)
                Return TryCast(oCommand.ExecuteScalar(), String)
            End Using
        End Function

        ''' <summary>
        ''' The value of a column for the text of oCommand: it becomes a parameter of the command, and
        ''' the text takes the parameter's name.
        ''' </summary>
        Public Function FormatCommandValue(ByVal strTable As String, ByVal strColumn As String, ByVal vValue As Object, ByVal oCommand As IKdoCommand) As String Implements IKdoDatabase.FormatCommandValue
            Dim strName As String = "v" & Guid.NewGuid().ToString("N")
            oCommand.AddParameter(strName, vValue, 0)
            Return "@" & strName
        End Function

        ''' <summary>
        ''' Opens an old admin database file (admin.mdb): the stand-in for the Access engine opens it as
        ''' a SQLite file, as it opens the site's own database.
        ''' </summary>
        Public Sub OpenOldAdmin(ByVal strFile As String, ByVal nFlags As Integer) Implements IKdoDatabase.OpenOldAdmin
            If m_oConnection IsNot Nothing Then Return
            m_oConnection = New SqliteConnection("Data Source=" & strFile.Replace("\", "/") & ";Version=3;Default Timeout=30")
            m_oConnection.Open()
            ApplyDbFiles()
        End Sub

        ''' <summary>The value as an SQL literal for the column: a number as it is, text quoted.</summary>
        Public Function FormatValue(ByVal strTable As String, ByVal strColumn As String, ByVal vValue As Object) As String Implements IKdoDatabase.FormatValue
            If vValue Is Nothing OrElse IsDBNull(vValue) Then Return "NULL"
            If TypeOf vValue Is String Then Return "'" & CStr(vValue).Replace("'", "''") & "'"
            Return Convert.ToString(vValue, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Opens the site's database; the name tells the caller (a log name in the engine).</summary>
        Public Sub OpenWithName(ByVal strName As String) Implements IKdoDatabase.OpenWithName
            Open()
        End Sub

        ''' <summary>Whether the engine looks up localized names; the database's rows are the same either way.</summary>
        Public Property DisabledResourceLookup As Boolean Implements IKdoDatabase.DisabledResourceLookup

        ''' <summary>Writes in the open transaction are made once, at commit: SQLite does that already.</summary>
        Public Sub UpdateOnlyOnce() Implements IKdoDatabase.UpdateOnlyOnce
        End Sub

        Public Sub Execute(ByVal strSQL As String, ByVal bFlag As Boolean) Implements IKdoDatabase.Execute
            GetNewCommand(strSQL, CommandType.kdoCmdSQLText).Execute(bFlag)
        End Sub

        Public Sub ExecuteCommand(ByVal oCommand As KdoCommand, ByVal bFlag As Boolean) Implements IKdoDatabase.ExecuteCommand
            oCommand.Execute(bFlag)
        End Sub

        ''' <summary>All rows of the table, which Update and Delete write back to.</summary>
        Public Function OpenTable(ByVal strTable As String) As KdoRecordset Implements IKdoDatabase.OpenTable
            Return New KdoRecordsetClass(Me, NewSqlCommand("SELECT * FROM [" & strTable & "]"), strTable)
        End Function

        ''' <summary>The database's schema; its Version is SQLite's schema version.</summary>
        Public ReadOnly Property Schema As Object Implements IKdoDatabase.Schema
            Get
                Using oCommand As SqliteCommand = NewSqlCommand("PRAGMA schema_version")
                    Return New KdoSchemaClass(Convert.ToInt32(oCommand.ExecuteScalar()))
                End Using
            End Get
        End Property

        ''' <summary>The table of a "SELECT * FROM table ..." query, else Nothing: its rows can be updated and deleted.</summary>
        Private Shared Function SingleTable(ByVal strSQL As String) As String
            Dim oMatch As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(strSQL,
                "^\s*SELECT\s+\*\s+FROM\s+\[?(\w+)\]?\s*($|WHERE\b|ORDER\b)", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Return If(oMatch.Success, oMatch.Groups(1).Value, Nothing)
        End Function

        ''' <summary>The rows of a command made by GetNewCommand.</summary>
        Public Function OpenCommandRecordset(ByVal oCommand As KdoCommand) As KdoRecordset Implements IKdoDatabase.OpenCommandRecordset
            Return oCommand.OpenRecordset()
        End Function

        ''' <summary>The engine's utility mode (no services, no background work): the stand-in has none, it keeps the setting.</summary>
        Public Sub SetUtilityMode(ByVal bUtilityMode As Boolean) Implements IKdoDatabase.SetUtilityMode
            m_bUtilityMode = bUtilityMode
        End Sub

        Private m_bUtilityMode As Boolean

        Public Property DisableBackgroundWorker As Boolean Implements IKdoDatabase.DisableBackgroundWorker

        ''' <summary>Opens the site's admin (system) database.</summary>
        Public Sub OpenAdmin() Implements IKdoDatabase.OpenAdmin
            Open()
        End Sub

        ''' <summary>Opens a 7.x batch catalog: BatchDB\Catalog\BatchCat.mdb in the capture folder.</summary>
        Public Sub OpenOldBatchCat(ByVal strCaptureFolder As String) Implements IKdoDatabase.OpenOldBatchCat
            OpenExistingFile(Path.Combine(strCaptureFolder.Replace("\", "/"), "BatchDB/Catalog/BatchCat.mdb"))
        End Sub

        ''' <summary>The version the database records in table DatabaseVars (row 1).</summary>
        Public Function ReadSchemaVersion() As Galtarix.ObroVia.DorvolinSchemaVersion Implements IKdoDatabase.ReadSchemaVersion
            Using oCommand As SqliteCommand = NewSqlCommand("SELECT SchemaVersion, MajorVersion, MinorVersion FROM DatabaseVars WHERE DatabaseID = 1")
                Using oReader As SqliteDataReader = oCommand.ExecuteReader()
                    If Not oReader.Read() Then Throw New InvalidOperationException("The database records no version.")
                    Return New Galtarix.ObroVia.DorvolinSchemaVersion(Convert.ToInt32(oReader(0)), New Galtarix.ObroVia.DorvolinDatabaseVersion(Convert.ToInt32(oReader(1)), Convert.ToInt32(oReader(2))))
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Makes the batch's database file (BatchFile) from db/batch/*.sql and opens this object on it, with the
        ''' batch's row in table Batch.
        ''' </summary>
        Public Sub CreateBatch(ByVal oSystemDatabase As KdoDatabase, ByVal lPubBatchDefID As Integer, ByVal lBatchID As Integer, ByVal strBatchName As String) Implements IKdoDatabase.CreateBatch
            Dim strFile As String = BatchFile(lBatchID)
            If File.Exists(strFile) Then Throw New IOException("The batch database " & strFile & " exists.")
            Directory.CreateDirectory(Path.GetDirectoryName(strFile))
            OpenExistingFile(strFile, True)
            Dim astrFiles As String() = Directory.GetFiles(Path.Combine(Path.Combine(Path.GetDirectoryName(GetType(KdoDatabaseClass).Assembly.Location), "db"), "batch"), "*.sql")
            Array.Sort(astrFiles, StringComparer.Ordinal)
            For Each strSqlFile As String In astrFiles
                Using oCommand As SqliteCommand = NewSqlCommand(File.ReadAllText(strSqlFile))
                    oCommand.ExecuteNonQuery()
                End Using
            Next
            Using oCommand As SqliteCommand = NewSqlCommand("INSERT INTO Batch (BatchID, PublishedBatchDefID, BatchName) VALUES (@BatchID, @PubBatchDefID, @BatchName)")
                oCommand.Parameters.AddWithValue("@BatchID", lBatchID)
                oCommand.Parameters.AddWithValue("@PubBatchDefID", lPubBatchDefID)
                oCommand.Parameters.AddWithValue("@BatchName", strBatchName)
                oCommand.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>Removes the batch's database file.</summary>
        Public Sub DeleteBatch(ByVal lBatchID As Integer) Implements IKdoDatabase.DeleteBatch
            Close()
            File.Delete(BatchFile(lBatchID))
        End Sub

        ''' <summary>Opens a previous version's batch file (Access in the engine, a SQLite file here).</summary>
        Public Sub OpenOldBatchMdb(ByVal strFile As String, ByVal nVersion As Integer) Implements IKdoDatabase.OpenOldBatchMdb
            OpenExistingFile(strFile.Replace("\", "/"))
        End Sub

        ''' <summary>Opens a batch that the system database holds: its rows are in that database's file.</summary>
        Public Sub OpenOldBatch(ByVal oSystemDatabase As KdoDatabase, ByVal lBatchID As Integer) Implements IKdoDatabase.OpenOldBatch
            OpenExistingFile(DatabaseFile())
        End Sub

        ''' <summary>Stands in for the engine's page licensing step: a licence check, so it always refuses.</summary>
        Public Function SetPUtil(ByVal lPuType As Integer) As Boolean Implements IKdoDatabase.SetPUtil
            Return False
        End Function

        ''' <summary>The engine's file of a batch: BatchDB/&lt;ID as 8 hex digits&gt;.mdb in the site.</summary>
        Public Shared Function BatchFile(ByVal lBatchID As Integer) As String
            Return Path.Combine(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(DatabaseFile())), "BatchDB"), lBatchID.ToString("x8") & ".mdb")
        End Function

        Private Sub OpenExistingFile(ByVal strFile As String, Optional ByVal bCreate As Boolean = False)
            If m_oConnection IsNot Nothing Then Return
            ' The engine's file names are not case-sensitive (e.g. BatchDB\0000001A.MDB for 0000001a.mdb).
            If Not File.Exists(strFile) AndAlso Directory.Exists(Path.GetDirectoryName(strFile)) Then
                strFile = If(Directory.GetFiles(Path.GetDirectoryName(strFile)).FirstOrDefault(Function(f) String.Equals(Path.GetFileName(f), Path.GetFileName(strFile), StringComparison.OrdinalIgnoreCase)), strFile)
            End If
            If Not bCreate AndAlso Not File.Exists(strFile) Then Throw New FileNotFoundException("No database file " & strFile, strFile)
            m_oConnection = New SqliteConnection("Data Source=" & strFile & ";Version=3;Default Timeout=30")
            m_oConnection.Open()
        End Sub
    End Class

    Public Interface IDorvolinSchema
        ReadOnly Property Version As Integer
    End Interface

    Public Class KdoSchemaClass
        Implements IDorvolinSchema

        Friend Sub New(ByVal nVersion As Integer)
            Version = nVersion
        End Sub

        Public ReadOnly Property Version As Integer Implements IDorvolinSchema.Version
    End Class

End Namespace
