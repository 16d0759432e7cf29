' Exposes a site's libraries as tables and their editable fields as columns, all through one
' connector. The constructor connects at once, so later loads and Browse reuse that same session.
' LoadTables keeps each library as XML in the table's AdditionalData, and LoadColumns reads that
' XML back, fetching the library again only when the stored copy has no fields.
Imports Galtarix.SharePoint.Connector
Imports Galtarix.SharePoint.Connector.UI
Imports Galtarix.SharePoint.ConnectorInterface
Imports System.Runtime.Serialization
Imports System.Xml

Friend Class SpValConnection
    Implements IDbValConnection

    Private ReadOnly _config As DbValConnectionConfig

#Region "Connection"
    Private _connector As IConnector = New Connector()

#End Region

    ''' <summary>
    ''' Connects immediately, so a failed login surfaces from the constructor rather than from a
    ''' later load.
    ''' </summary>
    Public Sub New(config As DbValConnectionConfig)
        _config = config

        Connect()
    End Sub

    Public Sub Dispose() Implements IDbValConnection.Dispose
    End Sub

    ''' <summary>
    ''' Two null configs match only each other; otherwise names compare ordinally ignoring case, so
    ''' "Sales" and "SALES" count as the same connection.
    ''' </summary>
    Public Function ShouldUseAsSame(otherConfig As DbValConnectionConfig) As Boolean Implements IDbValConnection.ShouldUseAsSame
        If _config Is Nothing AndAlso otherConfig Is Nothing Then Return True
        If _config Is Nothing OrElse otherConfig Is Nothing Then Return False
        Return String.Compare(_config.Name, otherConfig.Name, StringComparison.OrdinalIgnoreCase) = 0
    End Function

    Public ReadOnly Property IsValid As Boolean Implements IDbValConnection.IsValid
        Get
            Return _config IsNot Nothing AndAlso Not String.IsNullOrEmpty(_config.Name)
        End Get
    End Property

    Public Sub LoadTables(ByRef oTableCollection As Dictionary(Of String, DbValTable),
                          Optional oSelectedTable As DbValTable = Nothing) Implements IDbValConnection.LoadTables
        oTableCollection.Clear()

        Dim libList = _connector.GetLibraryCollection(New System.Uri(_config.Name))
        For Each library As IBackendLibrary In libList
            Dim t As New DbValTable
            t.Name = library.Name
            ' The whole library is kept as XML so LoadColumns can rebuild it without another
            ' lookup.
            t.AdditionalData = SerializeList(DirectCast(library, BackendLibrary))
            ' The caller's dictionary is refilled in place; a second library with the same name
            ' makes Add throw ArgumentException.
            oTableCollection.Add(t.Name, t)
        Next
    End Sub

    Public Sub LoadColumns(ByRef oTable As DbValTable) Implements IDbValConnection.LoadColumns
        oTable.Columns.Clear()
        Dim list As IBackendLibrary = DeserializeList(oTable.AdditionalData)

        ' A stored library without fields is fetched again by site URL plus library Id; TrimEnd
        ' leaves exactly one slash between them, and the refreshed XML replaces the stored copy so
        ' the next call skips this fetch.
        If list.Fields Is Nothing OrElse list.Fields.Count = 0 Then
            list = _connector.GetLibrary(New Uri(_config.Name.TrimEnd("/"c) & "/" & list.Id))
            oTable.AdditionalData = SerializeList(DirectCast(list, BackendLibrary))
        End If

        ' First pass counts visible fields (neither hidden nor read-only) per display name, so the
        ' second pass knows which names clash.
        Dim visibleFieldsCountByName As New Dictionary(Of String, Integer)(list.Fields.Count)
        For Each backendField In list.Fields
            If backendField.IsHidden Or backendField.IsReadOnly Then Continue For
            If Not visibleFieldsCountByName.ContainsKey(backendField.DisplayName) Then
                visibleFieldsCountByName.Add(backendField.DisplayName, 0)
            End If
            visibleFieldsCountByName(backendField.DisplayName) += 1
        Next

        For Each backendField In list.Fields
            If backendField.IsHidden Or backendField.IsReadOnly Then Continue For
            Dim c As New DbValColumn
            c.Name = backendField.DisplayName
            ' Clashing display names get the internal name appended: two visible "Title" fields
            ' with internal names Title and Title0 become "Title (Title)" and "Title (Title0)", so
            ' they do not collide as dictionary keys.
            If visibleFieldsCountByName(backendField.DisplayName) > 1 Then
                c.Name = String.Format("{0} ({1})", backendField.DisplayName, backendField.Name)
            End If
            c.InternalName = backendField.Name
            oTable.Columns.Add(c.Name, c)
        Next
    End Sub

    Private Function DeserializeList(data As String) As BackendLibrary
        If String.IsNullOrEmpty(data) Then Return Nothing

        ' These known types must match those in SerializeList, or fields and containers inside the
        ' library cannot be read back.
        Dim knownTypes As Type() = {GetType(BackendField), GetType(BackendContainer)}
        Dim xmlSer = New DataContractSerializer(GetType(BackendLibrary), knownTypes)

        Dim xmlStream = New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(data))
        Dim xmlReader = XmlDictionaryReader.CreateTextReader(xmlStream, New XmlDictionaryReaderQuotas)
        Return DirectCast(xmlSer.ReadObject(xmlReader), BackendLibrary)
    End Function

    Private Function SerializeList(list As BackendLibrary) As String
        If list Is Nothing Then Return Nothing

        Dim knownTypes As Type() = {GetType(BackendField), GetType(BackendContainer)}
        Dim xmlSer = New DataContractSerializer(GetType(BackendLibrary), knownTypes)

        Using xmlStream = New IO.MemoryStream
            Dim xmlWriter As XmlDictionaryWriter = XmlDictionaryWriter.CreateTextWriter(xmlStream, System.Text.Encoding.UTF8)
            xmlSer.WriteObject(xmlWriter, list)
            ' Flush before rewinding, or buffered XML would be missing from what is read back.
            xmlWriter.Flush()
            xmlStream.Position = 0
            Return New IO.StreamReader(xmlStream).ReadToEnd
        End Using
    End Function

    ''' <summary>
    ''' Opens the tree dialog on the current connection URL, limited to sites and generic-list
    ''' libraries. On OK the chosen library's display name goes to strSelectedTable, and
    ''' strConnection is rewritten only when the chosen URL differs.
    ''' </summary>
    Public Function Browse(owner As IWin32Window, ByRef strConnection As String, ByRef strUserName As String,
                           ByRef strPassword As String, ByRef strSelectedTable As String) As DialogResult Implements IDbValConnection.Browse

        Dim location As New SharePointLocation
        ' strConnection must be an absolute URI or the Uri constructor throws.
        location.TargetUrl = New System.Uri(strConnection)

        Dim r As DialogResult
        Dim form As New SharePointTreeForm
        form.sharePointTreeView.ContainerTypes = IBackendContainer.TypeEnum.Site Or IBackendContainer.TypeEnum.Library
        form.sharePointTreeView.LibraryBaseTypes = BackendLibrary.LibraryBaseType.GenericList
        ' Shares this object's connector, so the dialog browses with the session opened in
        ' Connect.
        form.sharePointTreeView.Connector = _connector
        form.sharePointTreeView.Selected = location
        form.Text = _connector.GetSite(_connector.SiteURL).Name

        AddHandler form.HelpButtonClicked, AddressOf DisplayHelp
        r = form.ShowDialog(owner)

        If r = DialogResult.OK Then
            location = form.sharePointTreeView.Selected
            strSelectedTable = location.LibraryDisplayName
            If New System.Uri(strConnection) <> location.TargetUrl Then
                strConnection = location.TargetUrl.AbsoluteUri
            End If
        End If

        form.Dispose()
        Return r
    End Function

    Private Sub DisplayHelp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Help.ShowAdmin(HIDD_DATABASE_VALIDATION_SHAREPOINT_BROWSE)
    End Sub

#Region "Connection"
    ''' <summary>
    ''' Tries a plain connection first; on UnauthorizedException it runs a claims-based web login
    ''' and, if that yields a cookie, retries with the cookie, then with "Claim", then with "Claim
    ''' ADFS", letting the last failure propagate. Without a cookie the original exception is
    ''' rethrown.
    ''' </summary>
    Private Sub Connect()
        Dim siteUri As New Uri(_config.Name)

        ' A connector bound to a different site is discarded; one already connected to this site
        ' is reused through the early return below.
        If _connector.SiteURL <> siteUri Then
            _connector = New Connector()
        End If

        ' The site URL is dropped from RecentlyUsedPathList before any connection attempt, whether
        ' or not that attempt succeeds.
        RecentlyUsedPathList.Remove(siteUri.ToString)

        If _connector.IsConnected Then Return

        Try
            _connector.Connect(Nothing, Nothing, siteUri, Nothing, True, Nothing, Nothing, False)

        Catch ex As UnauthorizedException
            Dim cookie As Net.CookieCollection = (New Login).ClaimsBasedWebLogin(siteUri)
            If cookie IsNot Nothing Then
                Try
                    _connector.Connect(Nothing, Nothing, siteUri, Nothing, False, Nothing, cookie, False)
                Catch ex1 As UnauthorizedException
                    Try
                        _connector.Connect(Nothing, Nothing, siteUri, Nothing, False, "Claim", cookie, False)
                    Catch ex2 As UnauthorizedException
                        _connector.Connect(Nothing, Nothing, siteUri, Nothing, False, "Claim ADFS", cookie, False)
                    End Try
                End Try
            Else
                Throw
            End If
        End Try
    End Sub
#End Region

End Class

''' <summary>
''' Exception naming the table it concerns; every constructor funnels into the three-argument one,
''' which sets a fixed HResult and stores the table.
''' </summary>
Public Class TableNotInDatabaseException
    Inherits Exception

    Private m_table As String

    Public Sub New()
        Me.New(Nothing, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal message As String, ByVal table As String)
        Me.New(message, table, Nothing)
    End Sub

    Public Sub New(ByVal message As String)
        Me.New(message, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        Me.New(message, Nothing, innerException)
    End Sub

    Public Sub New(ByVal message As String, ByVal table As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
        MyBase.HResult = -2147212500
        m_table = table
    End Sub

    Public ReadOnly Property Table() As String
        Get
            Return m_table
        End Get
    End Property
End Class
