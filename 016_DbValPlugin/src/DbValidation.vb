Imports System.Xml.Linq
Imports Galtarix.ValPMgr

''' <summary>
''' One database validation's settings: where to look (Config), which table and column, which index
''' fields to fill and how to behave. Store writes them as the association's CustomStorageString,
''' the same XML that the lookup engine (Galtarix.DBLookup) reads at runtime.
''' </summary>
Friend Class DbValidation
    Implements IDisposable

    Public Property Name As String = String.Empty
    Public Property Mode As ObroViaValMode = ObroViaValMode.ObroViaValModeSetup
    Public Property Config As New DbValConnectionConfig
    ''' <summary>
    ''' Starts as an unconfigured DbValConnection, so OpenConnection and Dispose can always dispose
    ''' the current connection.
    ''' </summary>
    Public Property Connection As IDbValConnection = New DbValConnection()
    ''' <summary>
    ''' Filled by Connection.LoadTables in OpenConnection and keyed by table name. LoadLookupTable
    ''' finds the stored table here.
    ''' </summary>
    Public Property Tables As New Dictionary(Of String, DbValTable)
    ''' <summary>
    ''' The table whose mapping Store writes. While it is Nothing, Store writes no Table attribute
    ''' and no columns.
    ''' </summary>
    Public Property LookupTable As DbValTable
    Public Property InputIndexField As String = String.Empty
    Public Property AutoFill As Boolean = True
    Public Property Trigger As ObroViaValTrigger = ObroViaValTrigger.ObroViaValFieldPostProcess
    Public Property NoMatchBehavior As ObroViaValNoMatch = ObroViaValNoMatch.ObroViaValNoMatchRemainOnField
    Public Property MultipleMatchBehavior As ObroViaValMultipleMatch = ObroViaValMultipleMatch.ObroViaValMultipleMatchChoose
    Public Property NeverOverwrite As Boolean
    Public Property ApplyToVerification As Boolean
    Public Property FatalErrorToQC As Boolean
    Public Property WorkstationCacheEnabled As Boolean
    ''' <summary>
    ''' These defaults stay in force whenever the stored string is empty, since Parse then returns
    ''' at once.
    ''' </summary>
    Public Property WorkstationCacheResults As Integer = 100
    Public Property WorkstationCacheTimeout As Integer = 60
    Public Property WorkstationCacheUserDefinedTimeout As Integer = -1
    Public Property ServiceCacheEnabled As Boolean
    Public Property ServiceCacheResults As Integer = 100
    Public Property ServiceCacheTimeout As Integer = 60
    Public Property ServiceCacheUserDefinedTimeout As Integer = -1

    ''' <summary>The stored lookup table, until LoadLookupTable finds it in the database.</summary>
    Private m_oStoredTable As DbValTable

    ''' <summary>
    ''' Reads the stored settings. In setup mode, or with bConnect, a stored connection is opened,
    ''' its tables listed and the stored table and columns found in the database (bVerify is kept
    ''' for the callers; finding them is the check).
    ''' </summary>
    Public Sub Load(ByVal oData As IValPluginData, ByVal bConnect As Boolean, ByVal bVerify As Boolean)
        ' An empty CustomStorageString leaves every property at its default.
        Parse(oData.CustomStorageString)
        ' An empty Config.Name counts as "no database chosen".
        If String.IsNullOrEmpty(Config.Name) Then
            ' Nothing set up: publish checks an empty mapping; setup shows no table.
            If Mode = ObroViaValMode.ObroViaValModePublish Then LookupTable = New DbValTable
            Return
        End If
        ' Otherwise, at runtime without bConnect, the stored table is used unchecked, with no
        ' database call.
        If bConnect OrElse Mode = ObroViaValMode.ObroViaValModeSetup Then
            ' May throw from the connection. LoadLookupTable then throws
            ' TableNotInDatabaseException or ColumnNotFoundException when the database lacks what
            ' was stored.
            OpenConnection(Config)
            LoadLookupTable()
        Else
            LookupTable = m_oStoredTable
        End If
    End Sub

    Public Sub OpenConnection(ByVal oConfig As DbValConnectionConfig)
        Config = oConfig
        ' The previous connection is disposed before the new one is created and asked to list its
        ' tables into Tables.
        Connection.Dispose()
        Connection = DbValConnectionFactory.Create(oConfig)
        Connection.LoadTables(Tables)
    End Sub

    ''' <summary>The stored table from the database's tables, its columns loaded and the stored mapping applied.</summary>
    Public Sub LoadLookupTable()
        ' With no Table attribute stored, LookupTable keeps whatever it had.
        If m_oStoredTable Is Nothing Then Return
        If Not Tables.ContainsKey(m_oStoredTable.Name) Then
            Throw New TableNotInDatabaseException(Nothing, m_oStoredTable.Name)
        End If
        ' The database's own table object becomes LookupTable, so its columns reflect the
        ' database, and the stored mapping is copied onto it.
        Dim oTable As DbValTable = Tables(m_oStoredTable.Name)
        Connection.LoadColumns(oTable)
        If Not oTable.Columns.ContainsKey(m_oStoredTable.MatchColumn) Then
            Throw New ColumnNotFoundException(Nothing, m_oStoredTable.MatchColumn, Nothing)
        End If
        ' A stored column missing from the database is an error only if it fills an index field or
        ' is display-only. Otherwise it is dropped. For example, an unmapped "Fax" column gone
        ' from the database is skipped and is not written by the next Store.
        For Each oStored As DbValColumn In m_oStoredTable.Columns.Values
            If Not oTable.Columns.ContainsKey(oStored.Name) Then
                If oStored.IsMapped Or oStored.DisplayOnly Then Throw New ColumnNotFoundException(Nothing, oStored.Name, Nothing)
                Continue For
            End If
            ' Only IndexField and DisplayOnly come from storage. InternalName, IsNumeric and
            ' IsDate are taken from the database's column.
            oTable.Columns(oStored.Name).IndexField = oStored.IndexField
            oTable.Columns(oStored.Name).DisplayOnly = oStored.DisplayOnly
        Next
        oTable.MatchColumn = m_oStoredTable.MatchColumn
        LookupTable = oTable
    End Sub

    Private Sub Parse(ByVal strXml As String)
        If String.IsNullOrEmpty(strXml) Then Return
        Dim x As XElement = XElement.Parse(strXml)
        ' Attributes are read under the names Store writes. RemoteServer is not stored, so it is
        ' always Nothing here.
        Config = New DbValConnectionConfig(CType(CInt(x.@DatabaseType), ObroViaType), x.@Connection, x.@Workgroup, x.@UserName, x.@Password, Nothing)
        Config.ConnectRemotely = CBool(x.@ConnectRemotely)
        InputIndexField = x.@InputIndexField
        AutoFill = CBool(x.@AutoFill)
        Trigger = CType(CInt(x.@Trigger), ObroViaValTrigger)
        NoMatchBehavior = CType(CInt(x.@NoMatch), ObroViaValNoMatch)
        MultipleMatchBehavior = CType(CInt(x.@MultipleMatch), ObroViaValMultipleMatch)
        NeverOverwrite = CBool(x.@NeverOverwrite)
        ApplyToVerification = CBool(x.@ApplyToVerification)
        FatalErrorToQC = CBool(x.@FatalErrorToQC)
        WorkstationCacheEnabled = CBool(x.@WorkstationCacheEnabled)
        WorkstationCacheResults = CInt(x.@WorkstationCacheResults)
        WorkstationCacheTimeout = CInt(x.@WorkstationCacheTimeout)
        WorkstationCacheUserDefinedTimeout = CInt(x.@WorkstationCacheUserDefinedTimeout)
        ServiceCacheEnabled = CBool(x.@ServiceCacheEnabled)
        ServiceCacheResults = CInt(x.@ServiceCacheResults)
        ServiceCacheTimeout = CInt(x.@ServiceCacheTimeout)
        ServiceCacheUserDefinedTimeout = CInt(x.@ServiceCacheUserDefinedTimeout)
        ' Without a Table attribute there is no stored table, and LoadLookupTable does nothing.
        If String.IsNullOrEmpty(x.@Table) Then Return
        m_oStoredTable = New DbValTable With {.Name = x.@Table, .Owner = x.@Owner, .MatchColumn = x.@MatchColumn}
        For Each c As XElement In x.<Column>
            Dim oColumn As New DbValColumn With {.Name = c.@Name, .InternalName = c.@InternalName, .IndexField = c.@IndexField,
                .DisplayOnly = CBool(c.@DisplayOnly), .IsNumeric = CBool(c.@IsNumeric), .IsDate = CBool(c.@IsDate)}
            ' Keyed by Name. A duplicate Column name in the XML makes Add throw an
            ' ArgumentException.
            m_oStoredTable.Columns.Add(oColumn.Name, oColumn)
        Next
    End Sub

    Public Function Store() As String
        ' Booleans are written by XAttribute as "true"/"false", which CBool in Parse reads back.
        ' Enums are written as integers and restored through CInt and CType.
        Dim x As New XElement("DbValidation",
            New XAttribute("DatabaseType", CInt(Config.DatabaseType)), New XAttribute("Connection", Config.Name),
            New XAttribute("Workgroup", Config.WorkgroupFilename), New XAttribute("UserName", Config.UserName),
            New XAttribute("Password", Config.Password), New XAttribute("ConnectRemotely", Config.ConnectRemotely),
            New XAttribute("InputIndexField", InputIndexField), New XAttribute("AutoFill", AutoFill),
            New XAttribute("Trigger", CInt(Trigger)), New XAttribute("NoMatch", CInt(NoMatchBehavior)),
            New XAttribute("MultipleMatch", CInt(MultipleMatchBehavior)), New XAttribute("NeverOverwrite", NeverOverwrite),
            New XAttribute("ApplyToVerification", ApplyToVerification), New XAttribute("FatalErrorToQC", FatalErrorToQC),
            New XAttribute("WorkstationCacheEnabled", WorkstationCacheEnabled), New XAttribute("WorkstationCacheResults", WorkstationCacheResults),
            New XAttribute("WorkstationCacheTimeout", WorkstationCacheTimeout), New XAttribute("WorkstationCacheUserDefinedTimeout", WorkstationCacheUserDefinedTimeout),
            New XAttribute("ServiceCacheEnabled", ServiceCacheEnabled), New XAttribute("ServiceCacheResults", ServiceCacheResults),
            New XAttribute("ServiceCacheTimeout", ServiceCacheTimeout), New XAttribute("ServiceCacheUserDefinedTimeout", ServiceCacheUserDefinedTimeout))
        If LookupTable IsNot Nothing Then
            x.Add(New XAttribute("Table", LookupTable.Name), New XAttribute("Owner", LookupTable.Owner), New XAttribute("MatchColumn", LookupTable.MatchColumn))
            For Each c As DbValColumn In LookupTable.Columns.Values
                ' XAttribute throws on a Nothing value, so a Nothing InternalName or IndexField is
                ' written as "".
                x.Add(New XElement("Column", New XAttribute("Name", c.Name), New XAttribute("InternalName", If(c.InternalName, "")),
                    New XAttribute("IndexField", If(c.IndexField, "")), New XAttribute("DisplayOnly", c.DisplayOnly),
                    New XAttribute("IsNumeric", c.IsNumeric), New XAttribute("IsDate", c.IsDate)))
            Next
        End If
        ' Written as a single line without indentation.
        Return x.ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>The stored settings with the attributes that a script's parameter XML sets in their place.</summary>
    Public Function UpdateRuntimeParam(ByVal strStored As String, ByVal strParam As String) As String
        ' Without parameter XML, the stored string is returned unchanged.
        If String.IsNullOrEmpty(strParam) Then Return strStored
        Dim x As XElement = XElement.Parse(strStored)
        ' Each attribute on the parameter's root element replaces, or adds, the same-named
        ' attribute on the stored root; child elements are ignored. For example, stored
        ' NoMatch="0" with parameter <P NoMatch="1"/> gives NoMatch="1", and everything else is
        ' kept.
        For Each a As XAttribute In XElement.Parse(strParam).Attributes()
            x.SetAttributeValue(a.Name, a.Value)
        Next
        Return x.ToString(SaveOptions.DisableFormatting)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the current connection is released. Tables and LookupTable stay as they are.
        Connection.Dispose()
    End Sub
End Class
