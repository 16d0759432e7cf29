Imports System.Runtime.InteropServices
''' <summary>
''' Used to specify the Runtime event calling interface for plugins.
''' </summary>

<ComVisible(True), Guid("3E2209BA-B2DF-4983-B918-B2DAE665246C")> _
Public Enum DorvolinValPluginRuntimeCaller

    ''' <summary>
    ''' Known callers use multiples of 10 below 1000. Unknown values start at 1000, so the two
    ''' ranges never overlap.
    ''' </summary>
    DorvolinValPlugRuntimeCallerValidation = 10
    DorvolinValPlugRuntimeCallerVerification = 20
    DorvolinValPlugRuntimeCallerCustomModule = 30

    DorvolinValPlugRuntimeCallerUnknown = 1000                           ' DorvolinValPlugRuntimeCallerUnknown
    DorvolinValPlugRuntimeCallerUnknownSequential = 1010                 ' DorvolinValPlugRuntimeCallerUnknown + DorvolinValPlugRuntimeCallerValidation
    DorvolinValPlugRuntimeCallerUnknownRandom = 1020                  ' DorvolinValPlugRuntimeCallerUnknown + DorvolinValPlugRuntimeCallerVerification

    ' The names plug-ins written for another version use.
    DorvolinValPluginCallerValidation = DorvolinValPlugRuntimeCallerValidation
    DorvolinValPluginCallerVerification = DorvolinValPlugRuntimeCallerVerification

End Enum
