Imports System.Runtime.InteropServices

''' <summary>
''' Interface to contain and provide access to the properties, constraints, and 
''' attributes of a validation setup plugin. This object is created and managed 
''' by ValPluginSetupController with the SetupEvent method, rather than being 
''' explicitly instantiated by a client application.
''' </summary>
''' <remarks></remarks>
<ComVisible(True), _
 InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
 Guid("7B916520-6E25-40F3-917D-367FC97647A0")> _
Public Interface IValPluginSetupData

    ''' <summary>
    ''' The display name of the plug-in.
    ''' </summary>
    Property Name() As String

    ''' <summary>
    ''' Indicates the runtime events the plugin is set to catch.
    ''' </summary>
    Property RuntimeEventsCaught() As Integer

    ''' <summary>
    ''' The plugin will run only when data is posted for this field.
    ''' </summary>
    Property ProcessOnlyIndexFieldName() As String

    ''' <summary>
    ''' A collection of the association&apos;s index fields, that define 
    ''' the field names, max lengths, allowable values (only if a list of values is required), 
    ''' and list value captions (only if a list of values is required) for the index fields in 
    ''' the association.
    ''' </summary>
    ReadOnly Property IndexFieldDefinitions() As IIndexFieldDefinitions

    ''' <summary>
    ''' Update the plugin&apos;s DB record with the setup changes.
    ''' </summary>
    Sub Apply()

    ''' <summary>
    ''' Add a warning or error message to the IValPluginSetupData 
    ''' object&apos;s MessageCollection property.
    ''' </summary>
    ''' <param name="strMessage">The message to be returned to the client.</param>
    Sub ReturnMessage(ByVal strMessage As String)

    ''' <summary>
    ''' Log an error encountered during a plugin operation 
    ''' to the origination point specified in the object&apos;s properties.
    ''' </summary>
    ''' <param name="Err1">The first of three error codes passed by the 
    ''' plug-in to the system.
    ''' </param>
    ''' <param name="Err2">The second of three error codes passed by the 
    ''' plugin to the system.
    ''' </param>
    ''' <param name="Err3">The third of three error codes passed by the 
    ''' plugin to the system.
    ''' </param>
    ''' <param name="ErrorMessage">The description of the error encountered.</param>
    ''' <param name="CodeModule">The name of the code module in which the 
    ''' error occurred.</param>
    ''' <param name="LineNumber">The line number at which the error occurred.</param>
    Sub LogError(ByVal Err1 As Integer, _
                 ByVal Err2 As Integer, _
                 ByVal Err3 As Integer, _
                ByVal ErrorMessage As String, _
                ByVal CodeModule As String, _
                ByVal LineNumber As Integer)

End Interface
