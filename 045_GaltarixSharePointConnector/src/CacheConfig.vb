''' <summary>
''' Size and lifetime of one of the connector's result caches.
''' </summary>
<Serializable()>
Public Class CacheConfig
    Public Property MaxItems As Integer
    Public Property ExpirationMinutes As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal maxItems As Integer, ByVal expirationMinutes As Integer)
        Me.MaxItems = maxItems
        Me.ExpirationMinutes = expirationMinutes
    End Sub
End Class

''' <summary>
''' Whether credentials are sent with the first request or only when the server asks for them.
''' </summary>
Public Enum PreAuthSetting
    Auto = 0
    Always = 1
    Never = 2
End Enum

''' <summary>
''' Results kept by key for the time and count a CacheConfig gives; the oldest entry goes first.
''' </summary>
Friend Class ResultCache(Of T)
    Private ReadOnly _config As CacheConfig
    Private ReadOnly _entries As New Dictionary(Of String, KeyValuePair(Of DateTime, T))
    Private ReadOnly _order As New Queue(Of String)

    Public Sub New(ByVal config As CacheConfig)
        _config = config
    End Sub

    Public Function TryGet(ByVal key As String, ByRef value As T) As Boolean
        SyncLock _entries
            Dim entry As KeyValuePair(Of DateTime, T)
            If _entries.TryGetValue(key, entry) AndAlso entry.Key > DateTime.UtcNow Then
                value = entry.Value
                Return True
            End If
            Return False
        End SyncLock
    End Function

    Public Sub Add(ByVal key As String, ByVal value As T)
        If _config Is Nothing OrElse _config.MaxItems <= 0 Then Return
        SyncLock _entries
            If Not _entries.ContainsKey(key) Then _order.Enqueue(key)
            _entries(key) = New KeyValuePair(Of DateTime, T)(DateTime.UtcNow.AddMinutes(_config.ExpirationMinutes), value)
            While _entries.Count > _config.MaxItems
                _entries.Remove(_order.Dequeue())
            End While
        End SyncLock
    End Sub
End Class
