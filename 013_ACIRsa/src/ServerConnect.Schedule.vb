Option Strict On
Imports Galtarix.ACIClient

Partial Friend Class ServerConnect
    ''' <summary>
    ''' The profile's polling schedule: the first poll, the polling interval and the retry interval
    ''' (each in use only when above zero) and how long retries go on after a failure.
    ''' </summary>
    Private Sub GetConnectParams(ByRef dtStart As Date, ByRef bUseInterval As Boolean, ByRef dtInterval As TimeSpan,
                                 ByRef bRetry As Boolean, ByRef dtRetryInterval As TimeSpan, ByRef dtRetryTimeout As TimeSpan)
        Dim oSettings As clsPollingSettings = ACIClientGetPollingSettings()
        dtStart = oSettings.RSAPollingStart
        bUseInterval = oSettings.RSAPollingInterval > 0
        dtInterval = TimeSpan.FromSeconds(oSettings.RSAPollingInterval)
        bRetry = oSettings.RSARetryInterval > 0
        dtRetryInterval = TimeSpan.FromSeconds(oSettings.RSARetryInterval)
        dtRetryTimeout = TimeSpan.FromSeconds(oSettings.RSARetryUpto)
    End Sub
End Class
