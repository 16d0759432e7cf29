''' <summary>
''' A table (or SharePoint list) of the lookup database, with its columns keyed by name.
''' </summary>
Public Class DbValTable
    Implements IDbVal

    Private m_strName As String = String.Empty
    Private m_oColumns As New Dictionary(Of String, DbValColumn)

    Public Property Name As String Implements IDbVal.Name
        Get
            Return m_strName
        End Get
        Set(ByVal value As String)
            m_strName = value
        End Set
    End Property

    Public Property Owner As String = String.Empty
    Public Property MatchColumn As String = String.Empty
    ''' <summary>Connection-specific data (SharePoint: the list as XML).</summary>
    Public Property AdditionalData As String

    Public ReadOnly Property Columns As Dictionary(Of String, DbValColumn)
        Get
            Return m_oColumns
        End Get
    End Property
End Class

''' <summary>
''' A column of the lookup table and the index field it fills; a display-only column is only shown
''' when choosing among several rows.
''' </summary>
Public Class DbValColumn
    Implements IDbVal

    Private m_strName As String = String.Empty

    Public Property Name As String Implements IDbVal.Name
        Get
            Return m_strName
        End Get
        Set(ByVal value As String)
            m_strName = value
        End Set
    End Property

    Public Property InternalName As String = String.Empty
    Public Property IndexField As String = String.Empty
    Public Property DisplayOnly As Boolean
    Public Property IsNumeric As Boolean
    Public Property IsDate As Boolean

    Public ReadOnly Property IsMapped As Boolean
        Get
            Return Not DisplayOnly AndAlso Not String.IsNullOrEmpty(IndexField)
        End Get
    End Property

    Public Sub RemoveMapping()
        IndexField = String.Empty
        DisplayOnly = False
    End Sub
End Class

''' <summary>
''' Where the lookup database is: its type, name (Access file, ODBC DSN or SharePoint site URL)
''' and sign-in.
''' </summary>
Friend Class DbValConnectionConfig
    Public Property DatabaseType As ObroViaType = ObroViaType.ObroViaTypeODBC
    Public Property Name As String = String.Empty
    Public Property WorkgroupFilename As String = String.Empty
    Public Property UserName As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property ConnectRemotely As Boolean
    Public Property RemoteServer As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal eType As ObroViaType, ByVal strName As String, ByVal strWorkgroup As String,
                   ByVal strUserName As String, ByVal strPassword As String, ByVal strRemoteServer As String)
        DatabaseType = eType
        Name = strName
        WorkgroupFilename = strWorkgroup
        UserName = strUserName
        Password = strPassword
        RemoteServer = strRemoteServer
    End Sub
End Class

Friend Module DbValConnectionFactory
    ''' <summary>The only place that picks the connection class for a database type.</summary>
    Public Function Create(ByVal config As DbValConnectionConfig) As IDbValConnection
        If config.DatabaseType = ObroViaType.ObroViaTypeSharePoint Then
            Return New SpValConnection(config)
        End If
        Return New DbValConnection(config)
    End Function
End Module

Public Class ColumnNotFoundException
    Inherits Exception

    Private m_strColumn As String

    Public Sub New(ByVal message As String, ByVal column As String, ByVal innerException As Exception)
        MyBase.New(If(String.IsNullOrEmpty(message), String.Format("The column ""{0}"" cannot be found.", column), message), innerException)
        HResult = -2147212499
        m_strColumn = column
    End Sub

    Public ReadOnly Property Column As String
        Get
            Return m_strColumn
        End Get
    End Property
End Class
