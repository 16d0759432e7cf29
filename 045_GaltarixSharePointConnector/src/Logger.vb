''' <summary>
''' The connector's trace log (System.Diagnostics.Trace listeners of the host).
''' </summary>
Public Class Logger
    ''' <summary>
    ''' Higher values mean more detail, so a message is written only when its level is at or below
    ''' the shared Level: with Normal (1), a Minimal (0) or Normal message goes out and a Verbose
    ''' (2) message is dropped.
    ''' </summary>
    Public Enum LogLevel
        Minimal = 0
        Normal = 1
        Verbose = 2
    End Enum

    Public Enum TraceLevel
        Information = 0
        Warning = 1
        Failure = 2
    End Enum

    Public Shared Property Level As LogLevel = LogLevel.Normal

    Public Shared Sub Log(ByVal message As String, ByVal level As LogLevel, ByVal showUser As Boolean, ByVal traceLevel As TraceLevel)
        If level > Logger.Level Then Return
        Dim text As String = String.Format("{0:s} SharePoint connector {1}: {2}", DateTime.Now, traceLevel, message)
        ' Information, and any value outside the three named levels, goes to TraceInformation.
        Select Case traceLevel
            Case TraceLevel.Failure
                Trace.TraceError(text)
            Case TraceLevel.Warning
                Trace.TraceWarning(text)
            Case Else
                Trace.TraceInformation(text)
        End Select
    End Sub
End Class
