/*
 * Declares the COM-visible contract of a database access layer; DorvolinParameter is its only
 * class with code, and everything else is an interface or enum whose behaviour lives in
 * implementing classes. A workspace hands out IDorvolinConnection objects. A connection runs SQL
 * text or stored procedures, taking an IDorvolinParameterList of parameters and returning an int
 * or an IDorvolinDataReader, reads and writes blobs through IDorvolinBlobReader and PutBlob, and
 * exposes an IDorvolinSQLFormatterHelper for building literals. Fixed GUIDs on the COM types keep
 * their COM identity stable across builds, so changing one breaks existing registrations and
 * compiled COM clients.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.IObroVia
{
    /// <summary>
    /// COM clients can create this class only through the parameterless constructor.
    /// ClassInterfaceType.None exposes only IDorvolinParameter, so ToString and the overloaded
    /// constructors are reachable from .NET callers only.
    /// </summary>
    [ComVisible(true)]
    [GuidAttribute("AB155DA1-34F5-4e50-A631-D49479FCFB0C")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("IObroVia.DorvolinParameter")]
    public class DorvolinParameter : IDorvolinParameter
    {
        /// <summary>
        /// Holds the value as a boxed object. The typed setters store a string, Int32, double or
        /// bool here, and a COM caller can assign any VARIANT through Value. Nothing in this class
        /// checks the value against m_eParameterDataType, so the two can disagree.
        /// </summary>
        private object m_oValue;
        /// <summary>
        /// Zero from the parameterless constructor. ToString shows it only when it is above zero,
        /// so zero and negative lengths both print no suffix.
        /// </summary>
        private int m_nLength;
        /// <summary>
        /// Defaults to Input, the enum's zero member, so a parameter built with the parameterless
        /// or three-argument constructor is an input until Direction is set.
        /// </summary>
        private DorvolinParameterDirection m_eDirection;
        /// <summary>
        /// Defaults to NoError, the zero member of ObroViaDataTypeEnum, so DataType reads NoError
        /// until a caller sets it or uses the five-argument constructor.
        /// </summary>
        private ObroViaDataTypeEnum m_eParameterDataType;
        /// <summary>
        /// Starts as an empty string so that a parameter created without a name formats as "=..."
        /// rather than holding null. The constructors and the Name setter can still store null.
        /// </summary>
        private string m_strName = "";

        /// <summary>
        /// COM activation can only call this constructor, so COM callers fill the parameter
        /// afterwards through the interface properties or the typed setters.
        /// </summary>
        public DorvolinParameter()
        {}

        /// <summary>
        /// Leaves DataType at NoError and Direction at Input, because only name, value and length
        /// are assigned.
        /// </summary>
        public DorvolinParameter(string strName, object oValue, int nLen)
        {
            m_strName = strName;
            m_oValue = oValue;
            m_nLength = nLen;
        }

        /// <summary>
        /// The only constructor that sets all five fields; every argument is stored as given, with
        /// no validation.
        /// </summary>
        public DorvolinParameter(string strName, object oValue,
                                ObroViaDataTypeEnum eDataType,
                                int nLen,
                                DorvolinParameterDirection eDirection)
        {
            m_strName = strName;
            m_oValue = oValue;
            m_nLength = nLen;
            m_eParameterDataType = eDataType;
            m_eDirection = eDirection;
        }

        #region IDorvolinParameter Members

        public string Name
        {
            get
            {
                return m_strName;
            }

            set
            {
                m_strName = value;
            }
        }

        /// <summary>
        /// Replacing the value leaves DataType and Length untouched, so a caller who changes the
        /// kind of value must update those as well.
        /// </summary>
        public object Value
        {
            get
            {
                return m_oValue;
            }

            set
            {
                m_oValue = value;
            }
        }

        /// <summary>
        /// Only ToString reads this within the class; any other meaning depends on the code that
        /// consumes the parameter.
        /// </summary>
        public int Length
        {
            get
            {
                return m_nLength;
            }

            set
            {
                m_nLength = value;
            }
        }

        public ObroViaDataTypeEnum DataType
        {
            get
            {
                return m_eParameterDataType;
            }

            set
            {
                m_eParameterDataType = value;
            }
        }

        /// <summary>
        /// Stored as given; any member of DorvolinParameterDirection is accepted, including the
        /// embedded directions.
        /// </summary>
        public DorvolinParameterDirection Direction
        {
            get
            {
                return m_eDirection;
            }

            set
            {
                m_eDirection = value;
            }
        }

        /// <summary>
        /// A COM client that assigns Value picks the VARIANT type itself. These four methods let it
        /// force a string, Int32, double or boolean instead.
        /// </summary>
        public void SetStringValue(string strValue)
        {
            // Goes through the Value property rather than the field, so any logic later added to
            // that setter also applies to the four typed setters.
            this.Value = strValue;
        }

        public void SetInt32Value(int nValue)
        {
            // The int is boxed, so Value afterwards holds an Int32 object, and a later cast to
            // another numeric type fails at run time.
            this.Value = nValue;
        }

        public void SetDoubleValue(double dValue)
        {
            this.Value = dValue;
        }

        public void SetBooleanValue(bool bValue)
        {
            this.Value = bValue;
        }

        #endregion

        /// <summary>
        /// Shows the parameter as a single line. For example, name "Id", value 5, Input, Int32 and
        /// length 0 give "Id=5 [Input Int32]". Name "Code", value "X", Output, VarChar and length
        /// 10 give "Code=X [Output VarChar(10)]".
        /// </summary>
        public override string ToString()
        {
            string strLength = "";

            // Only a positive length adds the parenthesised suffix; with 0 the data type name is
            // followed directly by the closing bracket.
            if (m_nLength > 0)
            {
                strLength = "(" + m_nLength + ")";
            }

            // A null value prints as an empty string. An enum value that matches no member makes
            // Enum.GetName return null, which also prints as empty, so a bad direction gives "[
            // Int32]".
            return string.Format("{0}={1} [{2} {3}{4}]",
                                    m_strName,
                                    m_oValue,
                                    Enum.GetName(m_eDirection.GetType(), m_eDirection),
                                    Enum.GetName(m_eParameterDataType.GetType(), m_eParameterDataType),
                                    strLength);
        }
    }

    [ComVisible(true)]
    [GuidAttribute("63AF075B-1E32-36D7-A708-FE991260CCCA")]
    public enum DorvolinParameterDirection
    {
        /// <summary>
        /// Value 0, and therefore the default for DorvolinParameter.Direction.
        /// </summary>
        Input,
        InputOutput,
        Output,
        ReturnValue,
        /// <summary>
        /// The embedded output directions are counted separately by
        /// IDorvolinParameterList.HasEmbededOutputParameter.
        /// </summary>
        EmbededOutPut,
        EmbededInputOutPut,
    }

    /// <summary>
    /// The dual interface serves both vtable-bound clients and late-bound IDispatch clients such as
    /// scripts. Its members match DorvolinParameter's public members one for one, apart from
    /// ToString and the constructors.
    /// </summary>
    [GuidAttribute("E46788AE-698D-4e38-968B-47426BC18B9B")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IDorvolinParameter
    {
        string Name { get; set; }

        /// <summary>
        /// Crosses to COM as a VARIANT, so a COM caller can store any variant type here.
        /// </summary>
        object Value {get; set;}

        int Length {get; set;}

        ObroViaDataTypeEnum DataType { get; set; }

        DorvolinParameterDirection Direction { get; set; }

        void SetStringValue(string strValue);

        void SetInt32Value(int nValue);

        void SetDoubleValue(double dValue);

        void SetBooleanValue(bool bValue);
    }

    [ComVisible(true)]
    [GuidAttribute("AC890500-EE52-31B9-8E3E-F142836B517B")]
    public enum ACVersionsEnum
    {
        Unknown,
        v3_x,
        v4_x,
        v5_0,
        v5_01,
        v5_5x,
        v6_x,
        v6_10,
        v7_0,
        v7_5,
        v8_0,
        v9_0,
        v10_0,
        v10_1,
        v10_2,
        // The names the conversion (043) uses.
        acNone = Unknown,
        acAscent7 = v7_0,
        acAscent7_5 = v7_5,
        acAscent8 = v8_0,
        acAscent9 = v9_0,
        acAscent10 = v10_0,
        /// <summary>
        /// Equals v10_1, which is 13. A new member added below this line without an explicit value
        /// would get 14 and collide with v10_2, so new members need explicit numbers.
        /// </summary>
        acAscent10_1 = v10_1
    }

    [ComVisible(true)]
    [GuidAttribute("AF287491-CB8D-34F6-B39E-F0C4132D8453")]
    public enum ObroViaErrorEnum
    {
        KeyDuplicate = 3022,
        NotInTransaction = 3034,
        FileLockingUnavailable = 3050,
        RecordLocked = 3158,
        RecordDeleted = 3167,
        DataHasChanged = 3197,
        IntegrityViolMasterM = 3200,
        PermissionDenied = 3209,
        InTransaction = 3246,
        VtoNameNotFound = 3265,
        VtoObjectInCollection = 3367,
        NetworkIO = 3566,
        /// <summary>
        /// Starts a run of consecutive codes that climbs from here to the end of the enum. The
        /// members above this line keep their own separate, non-consecutive numbers.
        /// </summary>
        NotActivated = 4000,
        Open = 4001,
        Close = 4002,
        BeginTransaction = 4003,
        CommitTransaction = 4004,
        RollbackTransaction = 4005,
        Execute = 4006,
        ExecuteStoredProc = 4007,
        GetDataReader = 4008,
        GetDataReaderFromStoredProc = 4009,
        Check = 4010,
        Repair = 4011,
        Compact = 4012,
        GetSchema = 4013,
        DropDatabase = 4014,
        DatabaseAlreadyExists = 4015,
        LibraryNotActivated = 4016,
        CommandExecute = 4017,
        GetFieldCount = 4018,
        GetFieldName = 4019,
        GetFieldValue = 4020,
        MoveNextRow = 4021,
        CloseReader = 4022,
        UnexpectedVariantType = 4023,
        SemaphoreLocked = 4024,
        SemaphoreAbandoned = 4025,
        NoSempahore = 4026,
        SemaphoreNotLocked = 4027,
        MachineNameError = 4028,
        SemaphoreAlreadySeized = 4029,
        BackgroundWorker = 4030,
        BackgroundWorker1 = 4031,
        NotAllowedInSDA = 4032,
        NotAllowedInEDA = 4033,
        InvalidDbms = 4034,
        InvalidDatabaseVersion = 4035,
        NotAllowedInOldDatabase = 4036,
        Init = 4037,
        InvalidActivatePassword = 4038,
        DatabaseNotActivated = 4039,
        DatabaseAlreadyOpen = 4040,
        ConnectionOpen = 4041,
        AutoNumberAlreadyOpen = 4042,
        AutoNumberNotOpen = 4043,
        ResubmitTimeout = 4044,
        InvalidCommandType = 4045,
        ReadonlyStoredProcedure = 4046,
        InvalidAutoNumberType = 4047,
        DatabaseNotOpen = 4048,
        UpdateRecordset = 4049,
        NoCurrentRecord = 4050,
        AlreadyBOF = 4051,
        AlreadyEOF = 4052,
        InvalidBookmark = 4053,
        InvalidFieldName = 4054,
        FieldOutOfRange = 4055,
        NotABlobField = 4056,
        InvalidRecordsetFields = 4057,
        DatabaseInUse = 4058,
        LockAlreadyExists = 4059,
        CreateDatabase = 4060,
        ChangePassword = 4061,
        SetConnection = 4062,
        RecordsetNotInitialized = 4063,
        TableNotBuffered = 4064,
        NotSupportedInBufferedRecordset = 4065,
        TooManyPrimaryKeys = 4066,
        NoLength = 4067,
        NotMemoField = 4068,
        MemoFieldNotInTransaction = 4069,
        InvalidTableName = 4070,
        TableOutOfRange = 4071,
        InvalidViewName = 4072,
        ViewOutOfRange = 4073,
        InvalidProcedureName = 4074,
        ProcedureOutOfRange = 4075,
        InvalidFunctionName = 4076,
        FunctionOutOfRange = 4077,
        ConstraintOutOfRange = 4078,
        InvalidImportRoutineName = 4079,
        InvalidConvertRoutineName = 4080,
        InvalidExternalNameName = 4081,
        InvalidChildName = 4082,
        InvalidTranslateTableName = 4083,
        ChildOutOfRange = 4084,
        InvalidPrimaryKeyTableName = 4085,
        UnknownError = 4086,
        StationID = 4088,
        TransactionStatusNotFound = 4089,
        NotImplemented = 4090,
        NotABlobTable = 4091,
        ServerPathNotFound = 4092,
        FileCopy = 4093,
        CreateDirectory = 4094,
        GetACSystemConnection = 4095,
        CreateACSystemDb = 4096,
        DeleteACSystemDb = 4097,
        GetBatchConnection = 4098,
        CreateBatchDb = 4099,
        DeleteBatchDb = 4100,
        DeletePubTypesDb = 4101,
        GetOldMdbConnection = 4102,
        GetOldBatchCatMdbConnection = 4103,
        GetOldBatchCatConnection = 4104,
        CreateWithConfig = 4105,
        GetExistingConnection = 4106,
        CreateGUID = 4107,
        ThreadAlreadyInTransaction = 4108,
        GetMdbConnection = 4109,
        InvalidDatabaseVarsVersion = 4110,
        ObjectNotFound = 4111,
        GetAdoPubTypesConnection = 4112,
        ResubmitTransactionCacheUnavailable = 4113,
        SetActionQuerySubmitted = 4114,
        GetDataReaderFromFunction = 4115,
        FileDelete = 4116,
        NotABatchDatabase = 4117,
        NotAnACSystemDatabase = 4118,
        AutonumberNotFound = 4119,
        UpdateNotAllowed = 4120,
        NotIndexed = 4121,
        IndexNotMatchOrder = 4122,
        InvalidIndex = 4123,
        IndexIDNotUnique = 4124,
        InvalidParentID = 4125,
        DeleteRowOne = 4126,
        AdministrativeDatabaseLocked = 4127,
        InvalidSemaphoreType = 4128,
        InvalidSQLEscapeSequence = 4129,
        ImportDataSet = 4130,
        ExportDataSet = 4131,
        ImportXml = 4132,
        XmlConnectionParserError = 4133,
        GetFieldDataType = 4134,
        MissingLocks = 4135,
        LockUpdateTimeout = 4136,
        GetServerEdition = 4137,
        EnterpriseLicenseRequired = 4138,
        GetConnectionWithConfig = 4139,
        DatabaseNotInstalled = 4140,
        OpenWithConfig = 4141,
        DatabaseNotEmpty=4142,
        IBMDB2ProviderMissing = 4143,
        OracleProviderMissing = 4144,
        ExecuteCachedItem = 4145,
        BackupExistingDatabase = 4146,
        OpenForUpgrade = 4147,
        InvalidUsernameOrPassword = 4148,
        PLS00123ProgramTooLargeDianaNodes = 4149
    }

    [GuidAttribute("BD3D35BF-55E7-49c3-B288-C2BC51AEEF91")]
    [ComVisible(true)]
    public enum ObroViaDataTypeEnum
    {
        /// <summary>
        /// Value 0, which is why an unset DorvolinParameter.DataType reads as NoError.
        /// </summary>
        NoError,
        AutoNumber,
        SharedAutoNumber,
        MaxIdAutoNumber,
        Boolean,
        Int8,
        Int16,
        Int32,
        Int64,
        Single,
        Double,
        VarChar,
        DateTime,
        Blob,
        Memo,
        FieldMemo,
        NoteMemo,
        Table,
        SetupAutoNumber,
        BatchAutoNumber,
        BatchID,
        Signature,
        ExtMemo,
        UniqueIdentifier,
        Shadowed,
        Sid,
        GenerateGUID,
        Sysname,
        GenerateUniqueIdentifier
    }


    [GuidAttribute("BC6AEF5B-4B54-308B-837F-7266DDE2DCF5")]
    [ComVisible(true)]
    public enum DorvolinConnectionTypeEnum
    {
        Unknown = 0,
        DAOAccess = 1001,
        ADOAccess = 2001,
        ADOSqlServer = 2002,
        DataSetXML = 2003,
        AdoNetDb2 = 2004,
        AdoNetOracle = 2005
    }

    [GuidAttribute("9B62A920-789C-3804-A715-31849FC90150")]
    [ComVisible(true)]
    public enum DorvolinVersionEnum
    {
        Unknown = 0,
        Access = 1,
        DataSetXML = 2,
        BatchRuntimeXML = 4,
        BatchClassDefinitionXML = 6,
        SqlServerPre2000 = 1999,
        SqlServer2000 = 2000,
        DB2 = 3091,
        Oracle = 4010
    }

    [GuidAttribute("52BE8460-D1DC-359E-9FBF-992C2870E63D")]
    [ComVisible(true)]
    public enum DorvolinEditionEnum
    {
        Unknown = 0,
        SqlServerDesktop = 1001,
        SqlServerDeveloper = 1002,
        SqlServerStandard = 1003,
        SqlServerEnterprise = 1004,
        DB2 = 2001,
        Oracle = 3001,
    }

    /// <summary>
    /// Collects values keyed by table and column so that Format can emit them as SQL literals
    /// through a dialect-specific IDorvolinSQLFormatterHelper.
    /// </summary>
    [GuidAttribute("28B6C994-D049-4b94-80A9-2175520EA156")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IDorvolinColumnValues
    {
        void AddValue(string strTableName,
                            string strColumnName,
                            object oValue);

        /// <summary>
        /// Differs from AddValue only in taking an extra oLookupValue alongside the value.
        /// </summary>
        void AddValue2(string strTableName,
                                string strColumnName,
                                object oLookupValue,
                                object oValue);

        /// <summary>
        /// Receives the helper on each call instead of storing one, so the same collected values
        /// can be formatted for whichever connection is in use.
        /// </summary>
        string Format(  string strTable,
                        string strColumnName,
                        object oDefaultValue,
                        IDorvolinSQLFormatterHelper oFormatterHelper);
    }

    /// <summary>
    /// Each connection supplies its own helper through IDorvolinConnection.FormatterHelper, so
    /// literal quoting, date, boolean and GUID syntax follow that connection's database.
    /// </summary>
    [GuidAttribute("5EA07F56-0EC6-4557-A0C7-465E7F77608D")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IDorvolinSQLFormatterHelper
    {
        string DateFormat(string strDateValue);

        string BooleanFormat(bool bValue);

        string StringFormat(string strValue);

        string FormatColumnName(string strColumnName);

        string ReplaceSingleQuotes(string strValue);

        string GuidFormat(string strValue);
    }

    [GuidAttribute("15C2E0C5-CE3C-4ace-A3E2-F7A6D51115BA")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IDorvolinBlobReader
    {
        bool IsEOF();

        bool MoveNext();

        int GetParentID();

        int GetID();

        void Write(string pszFilename);

        void CloseReader();
    }

    [GuidAttribute("06450F78-EAB7-4b85-BEBE-DD823A660B6A")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IDorvolinWorkspace
    {
        bool Exclusive
        {
            get;
            set;
        }

        /// <summary>
        /// Has no getter, so a password set here cannot be read back through this interface.
        /// </summary>
        string Password
        {
            set;
        }

        IDorvolinConnection GetACSystemConnection();

        IDorvolinConnection CreateACSystemDb();

        void DeleteACSystemDb();

        IDorvolinConnection GetBatchConnection(string strDbPath);

        IDorvolinConnection GetAdoBatchConnection(string strDbPath);

        IDorvolinConnection CreateBatchDb(string strBatchDbPath, string strPubTypeDb);

        void DeleteBatchDb(int nExternalBatchID, string strBatchDbPath);

        IDorvolinConnection CreatePubTypesTemplateDb();

        IDorvolinConnection CreatePubTypesDb(string strFilename);

        IDorvolinConnection GetAdoPubTypesConnection(string strFilename);

        void DeletePubTypesDb(int nExternalBatchID, string strFilename);

        IDorvolinConnection GetMdbConnection(string strDatabaseFile, bool bExclusive, bool bReadOnly);

        IDorvolinConnection GetOldMdbConnection(string strDatabaseFile, ACVersionsEnum eVersion);

        IDorvolinConnection GetOldBatchCatMdbConnection(string strDatabaseFile,
                                                        ACVersionsEnum eVersion);

        IDorvolinConnection GetOldBatchCatConnection(string strPath);

        IDorvolinConnection CreateWithConfig(string strConfigFile);

        IDorvolinConnection GetConnectionWithConfig(string strConfigFile);

        /// <summary>
        /// oConnection is typed as object, so eConnectionType is what tells the implementation
        /// which kind of connection object it has been given.
        /// </summary>
        IDorvolinConnection GetExistingConnection(DorvolinConnectionTypeEnum eConnectionType,
                                            object oConnection);

        IDorvolinConnection CreateEmptyDb();
        IDorvolinConnection OpenEmptyDb(bool bExclusive, bool bReadonly);

        /// <summary>
        /// Every argument is a plain string or int, so COM clients can call this without passing
        /// any custom types.
        /// </summary>
        void LogError(string strSource, int lLine, int lPkg,
            int lErr1, int lErr2, int lErr3,
            string strMsg1, string strMsg2, string strMsg3);

        /// <summary>
        /// Takes an existing connection and returns a new IDorvolinConnection.
        /// </summary>
        IDorvolinConnection CreateAdoAccessConnection(IDorvolinConnection oDaoConnection);

        IDorvolinConnection GetXmlConnection(string strXmlFilePath, string strXmlFilePath2);

        IDorvolinConnection GetAdoMdbConnection(string strDatabaseFile, bool bExclusive, bool bReadOnly);

        void ExportXml(IDorvolinConnection oExportConnection, string strFileName,
            string strRootElementName, IDorvolinExportTables oExportTables,
            IDorvolinColumnValues oColumnValues);

        void ImportXml(IDorvolinConnection oImportConnection, string strFileName,
            bool bOverwrite, IDorvolinColumnValues oColumnValues, IDorvolinTableConstraints oTableConstraints);

        DorvolinEditionEnum GetServerEdition(string strConfigFile);

        IDorvolinConnection OpenWithConfig(string strConfigFile);

        void BackupExistingDatabase();

        IDorvolinConnection OpenForUpgrade();

        /// <summary>
        /// Write-only, paired with the read-only OutputCommandTextFile below. A caller sets one and
        /// reads the other.
        /// </summary>
        bool OutputCommandToText { set; }

        string OutputCommandTextFile { get; }

        /// <summary>
        /// Write-only; the number cannot be read back through this interface.
        /// </summary>
        int BinaryServicePackNum { set; }
    }

    [ComVisible(true)]
    [GuidAttribute("A84C0FC7-85E4-4128-9B83-B726028B9D33")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IDorvolinDataReader
    {
        bool IsEOF();

        int GetFieldCount();

        string GetFieldName(int nField);

        object GetFieldValue(int nField);

        bool MoveNextRow();

        void CloseReader();

        ObroViaDataTypeEnum GetFieldDataType(int nField);
    }

    [ComVisible(true)]
    [GuidAttribute("283B0CE2-D6E4-4341-BC69-9374EF62EC8A")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IDorvolinConnection
    {
        string Name { get; }

        DorvolinVersionEnum Version { get; }

        DorvolinEditionEnum Edition { get; }

        DorvolinConnectionTypeEnum ConnectionType { get; }

        string ConnectionString { get; }

        bool TransactionCacheRetryEnabled { get; set; }

        bool CanHavePartialFlush { get; set; }

        bool SupportsJoins { get; }

        bool SupportsRepair { get; }

        void Init(string strDbPath, bool bExclusive, bool bReadOnly, string strPwd);

        void Open();

        void Create();

        void Close();

        bool IsOpen();

        void BeginTransaction();

        void CommitTransaction();

        void RollbackTransaction();

        bool IsInTransaction();

        void FlushTransactionCache();

        /// <summary>
        /// Returns an int; bWantReturn is passed alongside the SQL text.
        /// </summary>
        int Execute(string strSQL, bool bWantReturn);

        /// <summary>
        /// Takes the same IDorvolinParameterList type as the two reader methods below, so one
        /// parameter list can be built for either kind of call.
        /// </summary>
        int ExecuteStoredProc(string strName, IDorvolinParameterList oParameterList,
                                        bool bWantReturn, bool bExplicitLocking);

        IDorvolinDataReader GetDataReader(string strSQL);

        IDorvolinDataReader GetDataReaderFromStoredPro(string strName, IDorvolinParameterList oParameterList,
            bool bExplicitLocking);

        IDorvolinDataReader GetDataReaderFromFunction(string strName, IDorvolinParameterList oParameterList);

        bool SupportsBlobs();

        bool SupportsExecuteImmediate();

        IDorvolinBlobReader GetBlobs(string strTable,
                    string strParentIDField, int nParentID,
                    string strIDField, int nID,
                    string strMiscField,
                    string strBlobField);

        void PutBlob(string strFilename,
                string strTable,
                string strParentIDField, int nParentID,
                string strIDField, int nID,
                string strBlobField);

        /// <summary>
        /// Check and GetSchema return string arrays, which COM clients receive as SAFEARRAYs of
        /// BSTR.
        /// </summary>
        string[] Check();

        void Repair();

        void Compact();

        string[] GetSchema();

        void ChangePassword(string strUserID, string strOld, string strNew);

        void DeleteDatabase();

        void SetConnection(object oConnection);

        void ResubmitTransactionCache();

        void InitTransactionCache();

        void Dispose();

        /// <summary>
        /// Read-only, so a connection's formatter cannot be swapped from outside through this
        /// interface.
        /// </summary>
        IDorvolinSQLFormatterHelper FormatterHelper { get; }

        void VerifyDatabaseIsEmpty();
    }

    /// <summary>
    /// Add takes the concrete DorvolinParameter class rather than the interface, while the indexer
    /// and GetParameter return IDorvolinParameter.
    /// </summary>
    [GuidAttribute("BB72F7AB-70AC-4d3d-8153-4D8E25B2A1C3")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IDorvolinParameterList
    {
        int Count { get; }

        void Add(DorvolinParameter oParameter);

        IDorvolinParameter this[int nIndex] { get; }

        IDorvolinParameter GetParameter(string strName);

        bool HasOutParameter { get; }

        int TransactionCacheSize { get; }

        bool HasEmbededOutputParameter { get; }

    }

    [GuidAttribute("BAFF347E-336F-400e-BDA1-7960827A0A58")]
    [ComVisible(true)]
    public enum DorvolinTransactionIsolationLevelEnum
    {
        ReadUncommitted,
        ReadCommitted,
        RepeatableRead,
        Serializable
    }

    /// <summary>
    /// This interface has no COM attributes of its own, unlike its neighbours. It is passed back
    /// into IDorvolinExportTables.FormatExportStatement.
    /// </summary>
    public interface IDorvolinExportTable
    {
        string TableName
        {
            get;
        }

        string Columns
        {
            get;
        }

        string OrderByColumns
        {
            get;
        }
    }

    [GuidAttribute("00116D52-01E7-4fdb-83F4-6A59C9EB3740")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IDorvolinExportTables
    {

        void AddWhereCondition(string strWhereCondition);

        void AddTable(string strTable, string strColumns);

        void AddTable(string strTable, string strColumns, string strOrderByColumns);

        /// <summary>
        /// nIndex gives the position among the tables already added, and AddTable has no index
        /// argument.
        /// </summary>
        void InsertTable(int nIndex, string strTable, string strColumns);

        void InsertTable(int nIndex, string strTable, string strColumns, string strOrderByColumns);

        string FormatExportStatement(IDorvolinExportTable oExportTable);
    }

    [GuidAttribute("67AC2C8C-04DE-47a9-8D57-3262B58ABC96")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IDorvolinTableConstraint
    {
        void AddColumn(string strColumnName);

        bool HasColumn(string strColumnName);

        string TableName
        {
            get;
            set;
        }

        void AddPrimaryKeyColumn(string strPrimaryKeyColumnName);

        string[] GetPrimaryKeyColumns();
    }

    [GuidAttribute("A37E67E8-8F71-473d-A407-F7A368650A6F")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IDorvolinTableConstraints
    {
        int Count
        {
            get;
        }

        void Add(IDorvolinTableConstraint oTableConstraint);

        IDorvolinTableConstraint GetTableConstraint(string strName);
    }

    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IDorvolinConfig
    {
        string Password {
            set;
        }
        string DataArchitecture {
            get;
            set;
        }
        string DBMS {
            get;
            set;
        }
        int CheckBatchDB {
            get;
        }
        int CleanOnAutorecover
        {
            get;
        }
        int CachePublishedBatchClass
        {
            get;
        }
        void SetAcSystemInstance();
        /// <summary>
        /// Takes a server, a database, an authentication flag and credentials in one call,
        /// alongside the separate Sql* properties below.
        /// </summary>
        void SetDbmsSqlServer(string strServer, string strDatabase, bool bSqlAuthentication, string strUserID, string strPassword);
        string SqlDatabase {
            get;
            set;
        }
        string SqlStandardInstance {
            get;
            set;
        }
        string SqlServerInstance {
            get;
            set;
        }
        string SqlEnterpriseInstance {
            get;
            set;
        }
        string SqlUserID {
            get;
            set;
        }
        string SqlPassword {
            get;
            set;
        }
        string SqlLocalDataDirectory {
            get;
            set;
        }
        /// <summary>
        /// Read-only, alongside the writable SqlPassword.
        /// </summary>
        string SqlPasswordError {
            get;
        }
        bool SqlAuthentication {
            get;
            set;
        }
        string SqlAuthenticationMode {
            get;
        }
        /// <summary>
        /// Returns a new IDorvolinConfig for a file at the given path, leaving this instance as it
        /// is.
        /// </summary>
        IDorvolinConfig CreateTempFile(string strPath);
        bool UseBatchCatMth {
            get;
            set;
        }
        string SqlServerBackupFile {
            get;
            set;
        }
        bool ThrowImmediatelyWhenCantRetry {
             get;
             set;
        }
        bool BatchStorageOption {
            get;
            set;
        }
        bool CacheMultipleStatements {
            get;
            set;
        }
        /// <summary>
        /// An int with both getter and setter.
        /// </summary>
        int CommandTimeout {
            get;
            set;
        }
        bool DeleteDBs {
            get;
        }
        bool CompactDatabase {
            get;
        }
        bool AllowMultiAdmin {
            get;
        }
        bool IsCreatedDatabase {
            get;
            set;
        }
        bool IsAscentCaptureInstance {
            get;
        }
        /// <summary>
        /// IsDBMSSqlServer, IsDBMSOracle and IsDBMSIbmDb2 are read-only, so they can only be set
        /// through the DBMS property or the SetDbms methods.
        /// </summary>
        bool IsDBMSSqlServer {
            get;
        }
        bool IsDBMSOracle {
            get;
        }
        bool IsDBMSIbmDb2 {
            get;
        }
        string DatabaseServer {
            get;
        }
        bool IsDatabaseInstalled {
            get;
            set;
        }
        string DatabaseName {
            get;
        }
        string UserID {
            get;
        }
        string UserPassword {
            get;
        }
        bool IsModuleTest {
            get;
            set;
        }
        /// <summary>
        /// Takes server, database and credentials for the Db2* settings in one call. Db2Alias and
        /// HasDb2Assembly are read-only.
        /// </summary>
        void SetDbmsIbmDb2(string strServer, string strDatabase, string strUserID, string strPassword);
        string Db2Server {
            get;
            set;
        }
        string Db2Database {
            get;
            set;
        }
        string Db2UserID {
            get;
            set;
        }
        string Db2Password {
            get;
            set;
        }
        string Db2Alias {
            get;
        }
        bool HasDb2Assembly {
            get;
        }
        /// <summary>
        /// Takes a service name and credentials. Like the other SetDbms methods it has no return
        /// value, so failures can surface only as exceptions or COM error results.
        /// </summary>
        void SetDbmsOracle(string strServiceName, string strUserID, string strPassword);
        string OracleServiceName {
            get;
            set;
        }
        string OracleUserID {
            get;
            set;
        }
        string OraclePassword {
            get;
            set;
        }
        bool HasOracleAssembly {
            get;
        }
        bool DebugBackgroundThread {
            get;
        }
        /// <summary>
        /// Takes an element name and a value as two strings and returns nothing.
        /// </summary>
        void ModifyRoot(string elementName, string elementValue);

    }
}
