''' <summary>
''' Error logging and custom storage string shared by plugin data objects such as
''' ValPluginSetupData.
''' </summary>
Public Interface IValPluginData

    Sub LogError(ByVal Err1 As Integer, ByVal Err2 As Integer, ByVal Err3 As Integer, ByVal ErrorMessage As String, ByVal CodeModule As String, ByVal LineNumber As Integer)
    ReadOnly Property CustomStorageString() As String

End Interface
