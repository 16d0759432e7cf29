Imports System.Runtime.InteropServices
Imports Galtarix.AbsDB
''' <summary>
''' Class that provides a Galtarix Validation COM-object run-time environment for validation plugins. 
''' Contains the PublicProperties and Methods for managing run-time operations. As clients 
''' process documents, they should call the RuntimeEvent method to send one or more Runtime 
''' event notifications to the plugin modules. The object sends the notifications during a 
''' subroutine called from its RuntimeEvent method. For more information, see RuntimeEvent.
''' </summary>
''' <seealso>IValPluginRuntimeData</seealso>
''' <remarks></remarks>
<ComVisible(True), _
 InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
Guid("810FA84F-4450-4ED6-BC28-61C792E8992F")> _
Public Interface IValPluginRuntimeController
    ' Publish the required properties.
    Property Session() As AbsOpsSession

    ''' <summary>
    ''' Set DocumentClass before calling PrepareDocumentClass, and call PrepareDocumentClass before
    ''' any RuntimeEvent.
    ''' </summary>
    Property DocumentClass() As String

    ''' <summary>
    ''' Confidence is kept per index field and addressed by field name.
    ''' </summary>
    Property IndexFieldConfidence( _
        ByVal strIndexFieldName As String) As Integer

    Property IndexField() As String

    Property Caller() As DorvolinValPluginRuntimeCaller

    ''' <summary>
    ''' Read-only for clients. Only the controller reports whether indexes changed.
    ''' </summary>
    ReadOnly Property IndexesChanged() As Boolean

    ' All plugins support UI, for now
    ' Indicates whether at least one plugin supports a user interface (scripts).
    Property SupportsUI() As Boolean

    ' Indicates whether the document class has attached validation
    ' plugins.
    ReadOnly Property HasPlugins() As Boolean

    ''' <summary>
    ''' Writable by the client. Runtime plugins see ErrorMessage through their data object.
    ''' </summary>
    Property ErrorMessage() As String

    '
    ' PrepareDocumentClass method

    ''' <summary>
    ''' Retrieve the document and index fields associated with the 
    ''' document class. This method needs to be called prior to calling 
    ''' RuntimeEvent, and after setting the document class property.
    ''' </summary>
    ''' <param name="oAbsDocumentClass">An Abs Document class object.</param>
    ''' <remarks></remarks>
    Sub PrepareDocumentClass( _
        ByVal oAbsDocumentClass As AbsDocumentDef)

    ' Define the public methods.

    '
    ' RuntimeEvent method

    ''' <summary>
    ''' Notify plugins that a given Runtime event has happened, and
    ''' return any response from run-time plugins.
    ''' </summary>
    ''' <param name="nEventType">The Runtime event type.</param>
    ''' <remarks></remarks>
    Function RuntimeEvent( _
        ByVal nEventType As DorvolinValPluginRuntimeEvent) _
    As DorvolinValPluginRuntimeResult

    ''' <summary>
    ''' Takes the same event values that RuntimeEvent does.
    ''' </summary>
    Function CatchesRuntimeEvent(ByVal nEventType As DorvolinValPluginRuntimeEvent) As Boolean
    '
    ' RuntimeScriptEvent method
    Function RuntimeScriptEvent( _
        ByVal strName As String, _
        ByVal strParam As String) As String

End Interface
