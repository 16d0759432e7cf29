''' <summary>
''' Holds connector settings, serialized as XML under a root element named Config. XmlSerializer
''' builds the object first, so any value missing from the XML keeps the default shown here.
''' </summary>
<Serializable()>
<Xml.Serialization.XmlRoot("Config")>
Public Class ConnectorConfig
    ''' <summary>
    ''' Int32.MaxValue milliseconds converted to seconds is 2147483.647 s, about 24.8 days.
    ''' </summary>
    Public Property RequestTimeoutSeconds As Double = TimeSpan.FromMilliseconds(Int32.MaxValue).TotalSeconds
    Public Property MaxRetries As Integer = 3
    Public Property WriteRepositoryId As Boolean = True
    Public Property ItemLimit As Integer = Integer.MaxValue
    Public Property TermsetCache As CacheConfig = New CacheConfig(100, 60)
    Public Property TermsCache As CacheConfig = New CacheConfig(10000, 60)
    Public Property LookupCache As CacheConfig = New CacheConfig(1000, 60)
    Public Property RetryDuration As Integer = 5000
    Public Property PreAuth As PreAuthSetting = PreAuthSetting.Auto
    Public Property UpdateDocumentSet As Boolean = False
End Class
