' Lists the tables, views and columns of a Microsoft Access file or an ODBC data source so they
' can be chosen for validation, and lets the user browse for that source. The constructor builds a
' provider-specific connection string and an unopened DbConnection. LoadTables opens that
' connection, reads the Tables and Views schema collections (narrowed by optional restrictions
' read once from ACConfig XML), and for ODBC adds more names through a separate ADODB connection.
' LoadColumns fills one table's columns and flags numeric and date types. Both methods close the
' shared connection when they finish, so each call stands alone.
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Galtarix.ACConfiguration
Imports System.Xml


Friend Class DbValConnection
    Implements IDbValConnection

    Private m_strConnectionString As String
    Private dbConnection As DbConnection
    Private config As DbValConnectionConfig

    ''' <summary>
    ''' Restriction values read from the DBValRestrictions child nodes. Nothing means the settings
    ''' have not been read yet, so ReadConfigSettings uses it as a read-once marker and does its
    ''' work only on the first call.
    ''' </summary>
    Private m_oRestrictionAr As System.Collections.ArrayList = Nothing
    Private m_bEnableRetrictions As Boolean = False
    ''' <summary>
    ''' Schema restriction. When it is non-empty, BuildUpRestrictions puts it in slot 1 and the list
    ''' above is ignored.
    ''' </summary>
    Private m_strRestrictionSchema As String

#Region "Constructors"
    ''' <summary>
    ''' Picks the provider from DatabaseType. Access files use OleDb, opened read-only. A name
    ''' ending in ".accdb" in any letter case selects the ACE provider, so "Sales.ACCDB" uses ACE
    ''' and "sales.mdb" uses Jet. Every other type goes through ODBC by DSN.
    ''' </summary>
    Public Sub New(ByVal config As DbValConnectionConfig)
        MyBase.New()

        Me.config = config

        Dim factory As DbProviderFactory
        Select Case config.DatabaseType
            Case ObroViaType.ObroViaTypeAccess
                factory = OleDbFactory.Instance

                Dim bAccDB As Boolean = False
                If config.Name.ToLower.EndsWith(".accdb") Then
                    bAccDB = True
                    m_strConnectionString = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Mode=Read;User ID={1}", config.Name, config.UserName)
                Else
                    m_strConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Mode=Read;User ID={1}", config.Name, config.UserName)
                End If

                If Not String.IsNullOrEmpty(config.WorkgroupFilename) Then
                    ' An optional workgroup file is added as the Jet system database for both
                    ' Access providers.
                    m_strConnectionString &= ";Jet OLEDB:System Database=" + config.WorkgroupFilename
                End If

                If Not String.IsNullOrEmpty(config.Password) Then
                    ' The two Access providers take the password under different keys: ACE uses
                    ' the database-password property, and Jet uses plain Password.
                    If bAccDB Then
                        m_strConnectionString &= ";Jet OLEDB:Database Password=" + config.Password
                    Else
                        m_strConnectionString &= ";Password=" + config.Password
                    End If
                End If
            Case Else
                factory = OdbcCatalog.OdbcCatalogFactory.Instance ' System.Data.Odbc with the schema collections Mono lacks
                ' Builds an ODBC string such as "DSN=Sales;uid=bob;pwd=x". The uid and pwd parts
                ' are left out when they are empty, so a source without credentials gets just
                ' "DSN=Sales".
                m_strConnectionString = "DSN=" & config.Name

                If Not String.IsNullOrEmpty(config.UserName) Then
                    m_strConnectionString &= ";uid=" & config.UserName
                End If

                If Not String.IsNullOrEmpty(config.Password) Then
                    m_strConnectionString &= ";pwd=" & config.Password
                End If
        End Select

        ' The connection is only created here. LoadTables and LoadColumns open it and close it
        ' around each use.
        Me.dbConnection = factory.CreateConnection()
        Me.dbConnection.ConnectionString = m_strConnectionString
    End Sub

    ''' <summary>
    ''' Leaves dbConnection as Nothing, so IsValid reports False for an instance built this way.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.config = New DbValConnectionConfig()
    End Sub
#End Region


    ''' <summary>
    ''' Reads the restriction settings once. Restrictions apply only when DBValRestrictions has
    ''' Enable="1". A non-blank Schema attribute wins. Otherwise the Restriction child elements fill
    ''' the list, and if there are no children at all, the configured user name becomes the schema.
    ''' Any exception is swallowed and keeps whatever was set before the failure. Because the list
    ''' was already created, later calls do not retry.
    ''' </summary>
    Private Sub ReadConfigSettings()
        If m_oRestrictionAr Is Nothing Then
            m_oRestrictionAr = New System.Collections.ArrayList
            m_strRestrictionSchema = String.Empty
            m_bEnableRetrictions = False

            Try
                Dim oACConfig As IACConfig = New ACConfig
                oACConfig.Initialize(String.Empty, String.Empty)

                Dim oXmlSettings As New System.Xml.XmlDocument
                oXmlSettings.LoadXml(oACConfig.Read)

                Dim objConfigManager As New Galtarix.RENLETEC.Xml.DataElement

                Dim oRestrictionsNode As XmlNode = oXmlSettings.SelectSingleNode("//ACConfig/DBValRestrictions")

                If (Not oRestrictionsNode Is Nothing) Then
                    If (Not oRestrictionsNode.Attributes("Enable") Is Nothing And oRestrictionsNode.Attributes("Enable").Value.Equals("1")) Then
                        m_bEnableRetrictions = True
                        If (Not oRestrictionsNode.Attributes("Schema") Is Nothing) Then
                            m_strRestrictionSchema = oRestrictionsNode.Attributes("Schema").Value.Trim
                        End If

                        If String.IsNullOrEmpty(m_strRestrictionSchema) Then
                            If (oRestrictionsNode.ChildNodes.Count > 0) Then
                                For Each oRestrictionNode As XmlNode In oRestrictionsNode.ChildNodes
                                    ' Only elements named exactly "Restriction" count. Other child
                                    ' nodes, such as comments, are skipped but still made the
                                    ' Count above non-zero.
                                    If (oRestrictionNode.Name.Equals("Restriction")) Then
                                        m_oRestrictionAr.Add(oRestrictionNode.InnerText.Trim())
                                    End If
                                Next
                            Else
                                m_strRestrictionSchema = Me.config.UserName 'Default schema is administrator
                            End If
                        End If

                    End If
                End If

            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the restriction array passed to GetSchema and OpenSchema. By default it is three
    ''' slots with only slot 1 (schema) set, for example {Nothing, "dbo", Nothing}. When no schema
    ''' is set and the list has entries, the list replaces it slot by slot, and blank entries become
    ''' Nothing so they do not filter: the list {"", "dbo"} gives {Nothing, "dbo"}.
    ''' </summary>
    Private Function BuildUpRestrictions() As String()
        Dim astrRestrictions(2) As String
        astrRestrictions(0) = Nothing
        astrRestrictions(1) = m_strRestrictionSchema
        astrRestrictions(2) = Nothing

        ' The default array is assigned to the function result first, so it is returned when the
        ' list branch below does not apply.
        BuildUpRestrictions = astrRestrictions

        If (Not m_oRestrictionAr Is Nothing) Then
            If (m_oRestrictionAr.Count > 0 And String.IsNullOrEmpty(m_strRestrictionSchema)) Then
                ReDim astrRestrictions(m_oRestrictionAr.Count - 1)

                Dim nIndex As Integer
                For nIndex = 0 To m_oRestrictionAr.Count - 1
                    If (String.IsNullOrEmpty(CStr(m_oRestrictionAr(nIndex)))) Then
                        astrRestrictions(nIndex) = Nothing
                    Else
                        astrRestrictions(nIndex) = CStr(m_oRestrictionAr(nIndex))
                    End If
                Next

                BuildUpRestrictions = astrRestrictions

            End If
        End If
    End Function

#Region "IDisposable"
    ''' <summary>
    ''' Releases only the ADO.NET connection. The ADODB objects used in AppendAliases are released
    ''' inside that method.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Me.dbConnection Is Nothing Then
            Me.dbConnection.Dispose()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns False for every config, so a connection is never shared with another config.
    ''' </summary>
    Public Function ShouldUseAsSame(ByVal otherConfig As DbValConnectionConfig) As Boolean _
    Implements IDbValConnection.ShouldUseAsSame

        Return False
    End Function

    ''' <summary>
    ''' Dispatches to the dialog for the configured database type. For any other type, dlgResult
    ''' keeps its default value (DialogResult.None). The ByRef arguments change only when the dialog
    ''' returns OK.
    ''' </summary>
    Public Function Browse(ByVal owner As System.Windows.Forms.IWin32Window, _
                           ByRef strConnection As String, _
                           ByRef strUserName As String, _
                           ByRef strPassword As String, _
                           ByRef strSelectedTable As String) _
     As DialogResult Implements IDbValConnection.Browse

        Dim dlgResult As DialogResult
        Select Case Me.config.DatabaseType
            Case ObroViaType.ObroViaTypeAccess
                dlgResult = SelectAccessDatabase(owner, strConnection)

            Case ObroViaType.ObroViaTypeODBC
                dlgResult = SelectOdbcDataSource(owner, strConnection, strUserName, strPassword)
        End Select

        Return dlgResult
    End Function

    ''' <summary>
    ''' Seeds the file dialog from the previous value. A value ending in .mdb or .accdb is treated
    ''' as a file path and preselects that file in its folder. Any other non-empty value is used as
    ''' the starting folder. An empty value starts at C:\ unless a folder is already set. On OK,
    ''' strConnection receives the chosen file's full path.
    ''' </summary>
    Private Function SelectAccessDatabase(ByVal owner As System.Windows.Forms.IWin32Window, _
                                          ByRef strConnection As String) As DialogResult

        Dim objNewDataSource As New OpenFileDialog

        Using objNewDataSource
            Dim strDirectory As String
            objNewDataSource.CheckFileExists = True
            objNewDataSource.CheckPathExists = True
            objNewDataSource.ShowReadOnly = False
            objNewDataSource.Filter = String.Format("{0} (*.accdb;*.mdb)|*.accdb;*.mdb|{1} (*.*)|*.*", _
                                                    My.Resources.strAccessDatabases, My.Resources.strAllFiles)

            ' Set the default directory to the same one that was previously 
            ' selected.

            If strConnection <> "" Then
                If (strConnection.ToLower().EndsWith(".mdb") Or strConnection.ToLower().EndsWith(".accdb")) Then
                    strDirectory = System.IO.Path.GetDirectoryName(strConnection)
                    objNewDataSource.FileName = strConnection
                    If Not String.IsNullOrEmpty(strDirectory) Then
                        objNewDataSource.InitialDirectory = strDirectory
                    End If
                Else
                    objNewDataSource.FileName = String.Empty
                    objNewDataSource.InitialDirectory = strConnection
                End If
            Else
                objNewDataSource.FileName = String.Empty
                If String.IsNullOrEmpty(objNewDataSource.InitialDirectory) Then
                    objNewDataSource.InitialDirectory = "C:\"
                End If
            End If

            Dim dlgResult As DialogResult = objNewDataSource.ShowDialog(owner)
            If (dlgResult = DialogResult.OK) Then
                strConnection = objNewDataSource.FileName
                objNewDataSource.InitialDirectory = System.IO.Path.GetDirectoryName(objNewDataSource.FileName)
            End If
            Return dlgResult

        End Using
    End Function

    ''' <summary>
    ''' Shows the DSN picker. On OK it splits the picker's connection string into DSN, user and
    ''' password, trimming spaces and double quotes, so "DSN=\"Sales\"" yields Sales.
    ''' </summary>
    Private Function SelectOdbcDataSource(ByVal owner As System.Windows.Forms.IWin32Window, _
                                          ByRef strConnection As String, _
                                          ByRef strUserName As String, _
                                          ByRef strPassword As String) As DialogResult
        Using oDsnPicker As New ODBC

            Dim dlgResult As DialogResult = oDsnPicker.ShowDialog(owner)
            If (dlgResult = DialogResult.OK) Then
                strConnection = GetDsnValue(oDsnPicker.ConnectionString, "dsn" _
                                ).Trim(" """.ToCharArray)
                strUserName = GetDsnValue(oDsnPicker.ConnectionString, "uid" _
                                ).Trim(" """.ToCharArray)
                strPassword = GetDsnValue(oDsnPicker.ConnectionString, "pwd" _
                                ).Trim(" """.ToCharArray)
            End If
            Return dlgResult

        End Using
    End Function

    ''' <summary>
    ''' Extracts a key's value from a connection string, ignoring case. A key not present yields an
    ''' empty string, because the group of a failed match has an empty Value.
    ''' </summary>
    Private Function GetDsnValue(ByVal connectionString As String, _
                                 ByVal name As String) As String

        ' The pattern allows any characters between the key and "=" and stops the value at the
        ' next ';'. For "DSN=Sales;UID=bob;PWD=x" with name "uid", the group captures "bob". The
        ' name is inserted into the pattern as is.
        Dim expr As String = String.Format("\b{0}.*?=(?<{0}>[^;]*)", name)
        Dim m As Match = Regex.Match(connectionString, expr, RegexOptions.IgnoreCase)

        Return m.Groups(name).Value
    End Function

    Public ReadOnly Property IsValid() As Boolean Implements IDbValConnection.IsValid
        Get
            Return Not Me.dbConnection Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' With no selected table, this clears the collection, applies the restriction settings, and
    ''' loads tables first and views second. Because ExtractTableInfo keeps the first entry per
    ''' name, a view named like a table is dropped. With a selected table, the collection ends up
    ''' holding only that table, with its columns loaded. The Finally block closes the connection
    ''' even when GetSchema or GetTableName throws.
    ''' </summary>
    Public Sub LoadTables(ByRef oTableCollection As System.Collections.Generic.Dictionary(Of String, DbValTable), _
                                     Optional ByVal oSelectedTable As DbValTable = Nothing) Implements IDbValConnection.LoadTables

        ' The collection is cleared before the connection opens, so a failed Open leaves it empty.
        oTableCollection.Clear()

        Try
            Me.dbConnection.Open()

            If oSelectedTable Is Nothing Then
                ReadConfigSettings()

                If m_bEnableRetrictions Then
                    Using oData As DataTable = Me.dbConnection.GetSchema("Tables", BuildUpRestrictions())
                        ExtractTableInfo(oTableCollection, oData)
                    End Using
                Else
                    Using oData As DataTable = Me.dbConnection.GetSchema("Tables")
                        ExtractTableInfo(oTableCollection, oData)
                    End Using
                End If

                If m_bEnableRetrictions Then
                    Using oData As DataTable = Me.dbConnection.GetSchema("Views", BuildUpRestrictions())
                        ExtractTableInfo(oTableCollection, oData)
                    End Using
                Else
                    Using oData As DataTable = Me.dbConnection.GetSchema("Views")
                        ExtractTableInfo(oTableCollection, oData)
                    End Using
                End If

                ' Only non-Access sources get the extra ADODB pass, which adds names that the
                ' ADO.NET schema calls did not return.
                If Me.config.DatabaseType <> ObroViaType.ObroViaTypeAccess Then

                    AppendAliases(oTableCollection)


                End If
            Else
                ' LoadColumns sees the connection already open and reuses it, then closes it in
                ' its own Finally. The Close below then runs on a closed connection, which
                ' DbConnection allows.
                LoadColumns(oSelectedTable)
                oTableCollection.Add(oSelectedTable.Name, oSelectedTable)
            End If

        Finally
            Me.dbConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the type from TABLE_TYPE, or else from a column named "4". With neither column it
    ''' returns an empty string, which passes every type filter in ExtractTableInfo.
    ''' </summary>
    Private Function GetTableType(ByVal oDataTable As System.Data.DataTable, ByVal tableRow As System.Data.DataRow) As String
        If oDataTable.Columns.Contains("TABLE_TYPE") Then
            Return CStr(tableRow("TABLE_TYPE"))
        ElseIf oDataTable.Columns.Contains("4") Then
            Return CStr(tableRow("4"))
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Same lookup order as GetTableType, using TABLE_NAME or else "3". With neither column it
    ''' throws, which aborts the whole LoadTables call.
    ''' </summary>
    Private Function GetTableName(ByVal oDataTable As System.Data.DataTable, ByVal tableRow As System.Data.DataRow) As String
        If oDataTable.Columns.Contains("TABLE_NAME") Then
            Return CStr(tableRow("TABLE_NAME"))
        ElseIf oDataTable.Columns.Contains("3") Then
            Return CStr(tableRow("3"))
        Else
            Throw New Exception(My.Resources.strCannotExtractTableName)
        End If
    End Function

    ''' <summary>
    ''' Adds each user table or view from one schema DataTable. System tables, system views, Access
    ''' tables and names containing "=" are skipped. The owner comes from TABLE_SCHEMA, TABLE_SCHEM
    ''' or "2", whichever is present first, and a DBNull or missing owner becomes an empty string. A
    ''' name already in the collection keeps its earlier entry.
    ''' </summary>
    Private Sub ExtractTableInfo(ByRef oTableCollection As Dictionary(Of String, DbValTable), ByRef oDataTable As System.Data.DataTable)
        Dim strName As String
        Dim strType As String

        For Each objRow As DataRow In oDataTable.Rows
            strType = GetTableType(oDataTable, objRow)
            strName = GetTableName(oDataTable, objRow)

            If strType <> "SYSTEM TABLE" _
            AndAlso strType <> "SYSTEM VIEW" _
            AndAlso strType <> "ACCESS TABLE" _
            AndAlso Not strName.Contains("=") Then

                Dim oTable As New DbValTable()
                oTable.Name = strName

                Dim oOwner As Object

                If oDataTable.Columns.Contains("TABLE_SCHEMA") Then
                    oOwner = objRow("TABLE_SCHEMA")
                ElseIf oDataTable.Columns.Contains("TABLE_SCHEM") Then
                    oOwner = objRow("TABLE_SCHEM")
                ElseIf oDataTable.Columns.Contains("2") Then
                    oOwner = objRow("2")
                Else
                    oOwner = DBNull.Value
                End If

                If Convert.IsDBNull(oOwner) Then
                    oTable.Owner = String.Empty
                Else
                    oTable.Owner = oOwner.ToString()
                End If

                If Not oTableCollection.ContainsKey(oTable.Name) Then
                    oTableCollection.Add(oTable.Name, oTable)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens a second, ADODB connection with the same string and merges in tables and views from
    ''' its schema recordsets under the same rules. A COMException is swallowed, so names already
    ''' added stay and the rest are skipped. The Finally block releases both recordsets, closes the
    ''' connection only if Open succeeded, and then releases it.
    ''' </summary>
    Private Sub AppendAliases(ByRef oTableCollection As System.Collections.Generic.Dictionary(Of String, DbValTable))
        Dim conn As New ADODB.Connection
        Dim Tables As ADODB.Recordset = Nothing
        Dim TablesAlias As ADODB.Recordset = Nothing

        Dim ConnectionOpened As Boolean = False

        Try

            conn.ConnectionString = m_strConnectionString
            conn.Open()
            ConnectionOpened = True

            If m_bEnableRetrictions Then
                ' Missing.Value stands for omitted optional arguments of OpenSchema. The second
                ' call below passes no restrictions.
                Tables = conn.OpenSchema(ADODB.SchemaEnum.adSchemaTables, BuildUpRestrictions(), System.Reflection.Missing.Value)
            Else

                Tables = conn.OpenSchema(ADODB.SchemaEnum.adSchemaTables, System.Reflection.Missing.Value, System.Reflection.Missing.Value)

            End If

            Me.ExtractAliasesInfo(oTableCollection, Tables)

            If m_bEnableRetrictions Then
                TablesAlias = conn.OpenSchema(ADODB.SchemaEnum.adSchemaViews, BuildUpRestrictions(), System.Reflection.Missing.Value)
            Else

                TablesAlias = conn.OpenSchema(ADODB.SchemaEnum.adSchemaViews, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            End If

            Me.ExtractAliasesInfo(oTableCollection, TablesAlias)
        Catch ex As System.Runtime.InteropServices.COMException

        Finally
            If Not Tables Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(Tables) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(Tables)
            End If

            If Not TablesAlias Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(TablesAlias) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(TablesAlias)
            End If

            If ConnectionOpened Then
                conn.Close()
            End If

            If System.Runtime.InteropServices.Marshal.IsComObject(conn) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(conn)

        End Try
    End Sub

    ''' <summary>
    ''' Walks the recordset from its first row and applies the same type and "=" filters as
    ''' ExtractTableInfo. The owner is taken from the first field named TABLE_SCHEM or TABLE_SCHEMA.
    ''' If there is none, or it is DBNull, the owner is left empty. Names already in the collection
    ''' are not replaced.
    ''' </summary>
    Private Sub ExtractAliasesInfo(ByRef oTableCollection As Dictionary(Of String, DbValTable), ByRef oTables As ADODB.Recordset)
        Dim strName As String
        Dim strType As String

        oTables.MoveFirst()

        While Not oTables.EOF
            strType = oTables.Fields("TABLE_TYPE").Value.ToString()
            strName = oTables.Fields("TABLE_NAME").Value.ToString()

            If strType <> "SYSTEM TABLE" _
            AndAlso strType <> "SYSTEM VIEW" _
            AndAlso strType <> "ACCESS TABLE" _
            AndAlso Not strName.Contains("=") Then

                Dim oTable As New DbValTable()
                oTable.Name = strName

                Dim oOwner As Object = DBNull.Value

                For Each oField As ADODB.Field In oTables.Fields
                    If (oField.Name = "TABLE_SCHEM" Or oField.Name = "TABLE_SCHEMA") Then
                        oOwner = oField.Value
                        Exit For
                    End If
                Next

                If Convert.IsDBNull(oOwner) Then
                    oTable.Owner = String.Empty
                Else
                    oTable.Owner = oOwner.ToString()
                End If

                If Not oTableCollection.ContainsKey(oTable.Name) Then
                    oTableCollection.Add(oTable.Name, oTable)
                End If
            End If
            ' Advancing here is what lets the loop reach EOF; every row, skipped or not, passes
            ' through this line.
            oTables.MoveNext()
        End While
    End Sub

    ''' <summary>
    ''' Refills a table's columns from the COLUMNS schema collection. The connection is opened only
    ''' if it is closed, so LoadTables can call this on its open connection. The Finally block
    ''' always closes the connection. Each column's numeric and date flags are derived from its
    ''' DATA_TYPE value.
    ''' </summary>
    Public Sub LoadColumns(ByRef oTable As DbValTable) Implements IDbValConnection.LoadColumns

        Dim strColumn As String
        Dim oColumn As DbValColumn

        Try
            If Me.dbConnection.State = ConnectionState.Closed Then
                Me.dbConnection.Open()
            End If

            ' Four restriction slots with only slot 2, the table name, set. The Nothing slots do
            ' not filter, so same-named tables in different schemas all match, and only the first
            ' column of each name is kept.
            Dim aStrRestrictions(3) As String
            aStrRestrictions(2) = oTable.Name

            oTable.Columns.Clear()

            Using oData As DataTable = Me.dbConnection.GetSchema("COLUMNS", aStrRestrictions)

                For Each objRow As DataRow In oData.Rows()
                    strColumn = CStr(objRow("COLUMN_NAME"))

                    ' Rows with an empty column name are skipped, so they never become dictionary
                    ' keys.
                    If Len(strColumn) > 0 Then
                        If Not oTable.Columns.ContainsKey(strColumn) Then
                            oColumn = New DbValColumn
                            oColumn.Name = strColumn
                            oColumn.IsNumeric = Me.IsNumeric(objRow("DATA_TYPE"))
                            oColumn.IsDate = Me.IsDate(objRow("DATA_TYPE"))
                            oTable.Columns.Add(oColumn.Name, oColumn)
                        End If
                    End If
                Next
            End Using

        Finally
            Me.dbConnection.Close()
        End Try
    End Sub

#Region "IsNumeric"
    ''' <summary>
    ''' True for the ODBC SQL type codes of numbers (the Columns schema's DATA_TYPE): bit,
    ''' tinyint, bigint, numeric, decimal, integer, smallint, float, real and double.
    ''' </summary>
    Public Function IsNumeric(ByVal dataType As Object) As Boolean

        ' Convert.ToInt32 accepts the boxed integer from the schema row. A DBNull value would make
        ' it throw, which ends LoadColumns.
        Select Case Convert.ToInt32(dataType)
            Case -7, -6, -5, 2, 3, 4, 5, 6, 7, 8
                Return True
            Case Else
                Return False
        End Select

    End Function
#End Region

#Region "IsDate"
    ''' <summary>
    ''' True for the ODBC SQL type codes of dates and times (date, time, timestamp).
    ''' </summary>
    Public Function IsDate(ByVal dataType As Object) As Boolean
        ' Both code groups from the summary are accepted, 9 to 11 and 91 to 93; any other value
        ' returns False.
        Return {9, 10, 11, 91, 92, 93}.Contains(Convert.ToInt32(dataType))
    End Function
#End Region
End Class
