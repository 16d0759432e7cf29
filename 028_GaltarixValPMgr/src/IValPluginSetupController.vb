Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Galtarix.AbsDB
''' <summary>
''' Contains the PublicProperties and methods for managing ValidationPluginSetup 
''' operations. As clients associate and disassociate plugins from the system table, 
''' they should call the Setup method located in this object to initiate the associated 
''' plugin&apos;s actions.
''' </summary>
''' <remarks>Note that the plugins associated with a given association object can not 
''' be executed until the associated runtime data object has been assigned a Session 
''' value.</remarks>
''' <seealso cref="IValPluginSetupData"/>
<ComVisible(True), _
 InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
 Guid("80035DBF-DB0A-45A6-B63F-4CD5CFBB998B")> _
Public Interface IValPluginSetupController

    ''' <summary>
    ''' Expose the Session object to plugins, so they can access it by way 
    ''' of the supplied ValPluginData object.
    ''' </summary>
    Property Session() As AbsAdminSession

    ''' <summary>
    ''' The association object whose plugins should be worked with.
    ''' </summary>
    ''' <value></value>
    ''' <returns>AbsValidationPlugInAssoc</returns>
    ''' <remarks></remarks>
    Property Association() As AbsValidationPlugInAssoc

    ''' <summary>
    ''' Unload all plugins that have previously been loaded into the 
    ''' process space, and reset the controller for performing operations 
    ''' on a new association or other validationplugindata object.
    ''' </summary>
    ''' <remarks></remarks>
    Sub UnloadPlugins()

    ''' <summary>
    ''' Notify plugins that a given setup event has happened, and 
    ''' return any response from setup plugins.
    ''' </summary>
    ''' <param name="nEventType">A member of the DorvolinValPluginSetupEvent  
    ''' enumeration that describes the event type.</param>
    ''' <returns>0 or more validation warnings or errors returned by one or more 
    ''' plugins.</returns>
    ''' <remarks></remarks>
    Function SetupEvent(ByVal nEventType As DorvolinValPluginSetupEvent) As System.Collections.IEnumerator


End Interface
