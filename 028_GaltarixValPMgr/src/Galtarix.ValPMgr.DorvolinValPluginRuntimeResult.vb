Imports System.Runtime.InteropServices
''' <summary>
''' Used to check the result of the plugin's Runtime event response.
''' </summary>

<Guid("BBD20F13-3F5D-4520-910C-9499C792725E"), _
 ComVisible(True)> _
Public Enum DorvolinValPluginRuntimeResult

    DorvolinValPlugRuntimeResultSuccess = &H0
    ''' <summary>
    ''' Success is zero. The only error value defined here is -2.
    ''' </summary>
    DorvolinValPlugRuntimeCallerValidationError = -2

    ' The names plug-ins written for another version use.
    DorvolinValPluginRuntimeSuccess = DorvolinValPlugRuntimeResultSuccess
    DorvolinValPluginRuntimeFailure = DorvolinValPlugRuntimeCallerValidationError

End Enum
