Imports System.Runtime.InteropServices
''' <summary>
''' Used to specify the Runtime event(s) for which the plugin needs to provide a response.
''' </summary>

<ComVisible(True), Guid("D78EB336-C5BE-40EB-A4EB-56873C80E366")> _
Public Enum DorvolinValPluginRuntimeEvent

    ''' <summary>
    ''' Each event is a distinct bit from &amp;H1 to &amp;H40. The All value &amp;HFFFFFFFF is the
    ''' Integer -1, with every bit set.
    ''' </summary>
    DorvolinValPlugRuntimeEventLoadValidation = &H1
    DorvolinValPlugRuntimeEventDocPreProcess = &H2
    DorvolinValPlugRuntimeEventPreField = &H4
    DorvolinValPlugRuntimeEventPostField = &H8
    DorvolinValPlugRuntimeEventDocPostProcess = &H10
    DorvolinValPlugRuntimeEventUnloadValidation = &H20
    DorvolinValPlugRuntimeEventUnloadBatch = &H40
    ' Unknown
    DorvolinValPlugRuntimeEventUnknown = &H10000000
    ' All events
    DorvolinValPlugRuntimeEventAll = &HFFFFFFFF

    ' The names plug-ins written for another version use; Edit and RuntimeScript are events of
    ' their own.
    DorvolinValPluginEventLoadValidation = DorvolinValPlugRuntimeEventLoadValidation
    DorvolinValPluginEventDataPreProcess = DorvolinValPlugRuntimeEventDocPreProcess
    DorvolinValPluginEventFieldPreProcess = DorvolinValPlugRuntimeEventPreField
    DorvolinValPluginEventFieldPostProcess = DorvolinValPlugRuntimeEventPostField
    DorvolinValPluginEventDataPostProcess = DorvolinValPlugRuntimeEventDocPostProcess
    DorvolinValPluginEventUnloadValidation = DorvolinValPlugRuntimeEventUnloadValidation
    DorvolinValPluginEventEdit = &H80
    DorvolinValPluginEventRuntimeScript = &H100

End Enum
