Imports System.Runtime.InteropServices
''' <summary>
''' Used to specify the setup events to which a plugin needs to provide a response.
''' </summary>
<ComVisible(True), Guid("BC872993-76AC-4D0C-9830-DEF686064926")> _
Public Enum DorvolinValPluginSetupEvent

    ''' <summary>
    ''' Each setup event value is a distinct bit.
    ''' </summary>
    DorvolinValPlugSetupEventProperties = &H1
    DorvolinValPlugSetupEventPublishWarnings = &H2
    DorvolinValPlugSetupEventPublishErrors = &H4

    ' Unknown
    DorvolinValPlugRuntimeEventUnknown = &H10000000

    ' The names plug-ins written for another version use.
    DorvolinValPluginSetupShowProperties = DorvolinValPlugSetupEventProperties
    DorvolinValPluginSetupPublish = DorvolinValPlugSetupEventPublishWarnings
    DorvolinValPluginSetupOnApply = DorvolinValPlugSetupEventPublishErrors

End Enum

''' <summary>
''' Interface to be implemented by Galtarix Validation Setup plugins.
''' </summary>
<ComVisible(True), _
 Guid("3EE1CF5C-C519-483B-8E5F-C9CDDAD79D86"), _
 InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IValPluginSetup

    ''' <summary>
    ''' Called once per controller SetupEvent. Apply on the passed data object works only while this
    ''' call runs.
    ''' </summary>
    Sub SetupEvent( _
        ByVal nEventType As DorvolinValPluginSetupEvent, _
        ByVal oSetupData As ValPluginSetupData)

End Interface
