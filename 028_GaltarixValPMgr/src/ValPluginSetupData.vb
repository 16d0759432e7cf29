Imports Galtarix.AbsDB
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Collections.Generic

''' <summary>
''' Exposed to COM with no class interface. Plugins use it through IValPluginSetupData.
''' </summary>
<Guid("147BF0F8-32AD-42BD-9899-893156E2A22F"), _
 ClassInterface(ClassInterfaceType.None), ComVisible(True), _
 ProgId("ValPMgr.ValPluginSetupData")> _
Public Class ValPluginSetupData
    Implements IValPluginSetupData
    Implements IValPluginData

    '   Private member variables
    Private m_oController As ValPluginSetupController
    ''' <summary>
    ''' ResetNotPlugin never clears this field, so one plugin instance serves every setup event for
    ''' the association.
    ''' </summary>
    Private m_oPlugin As IValPluginSetup
    Private m_oAssociation As AbsValidationPlugInAssoc
    Private m_lAssocID As Integer
    Private m_strName As String = String.Empty
    Private m_lRuntimeEventsCaught As Integer
    Private m_strProcessOnlyIndexFieldName As String = String.Empty
    Private m_oIndexFieldDefinitions As IndexFieldDefinitions
    Private m_strCustomStorageString As String = String.Empty
    Private m_oMessageCollection As List(Of String)

    ''' <summary>
    ''' Reset all members that do not reference a validation plugin to a default state.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetNotPlugin()

        ' The controller is set only while a plugin handles an event, so it starts as Nothing
        ' here.
        m_oController = Nothing
        m_oAssociation = Nothing
        m_strName = String.Empty
        m_lRuntimeEventsCaught = 0
        m_strProcessOnlyIndexFieldName = String.Empty
        m_oIndexFieldDefinitions = Nothing
        m_strCustomStorageString = String.Empty
        m_oMessageCollection = Nothing


    End Sub

    ''' <summary>
    ''' Initialize the DB information for an association's plugin
    ''' </summary>
    ''' <param name="oController"></param>
    ''' <remarks></remarks>
    Friend Sub InitDB(ByVal oController As ValPluginSetupController)

        '   Set members to default values
        Me.ResetNotPlugin()

        '   Populate members based on row information from the support tables
        ' Plugin data
        m_oAssociation = oController.Association
        ' The controller uses this ID as the dictionary key for this object.
        m_lAssocID = m_oAssociation.ValidationPlugInAssocID
        m_strName = m_oAssociation.Name
        m_lRuntimeEventsCaught = m_oAssociation.RuntimeEventsCaught

        ' The Data sub-object
        m_strProcessOnlyIndexFieldName = m_oAssociation.ProcessOnlyIndexFieldName

        ' Plugin edits stay in these fields until Apply writes them back. InitDB overwrites any
        ' edits that were not applied.
        m_strCustomStorageString = m_oAssociation.CustomStorageString
        m_oIndexFieldDefinitions = New IndexFieldDefinitions
        m_oIndexFieldDefinitions.InitDB(m_oAssociation.DocumentDef)
        ' A new list on each InitDB keeps messages from an earlier event from being returned
        ' again.
        m_oMessageCollection = New List(Of String)

        'If not already done, create a plugIn object from the association's info
        If m_oPlugin Is Nothing Then
            ' The plugin is created only once, from the setup ProgID. If that ProgID cannot be
            ' created, or its object does not implement IValPluginSetup, InitDB throws.
            m_oPlugin = CType(CreateObject(m_oAssociation.ValidationPlugIn.SetupProgID), IValPluginSetup)
        End If
    End Sub


    Public Property Name() As String Implements IValPluginSetupData.Name
        Get
            Return m_strName
        End Get
        Set(ByVal strValue As String)
            m_strName = strValue
        End Set
    End Property

    Public Property RuntimeEventsCaught() As Integer Implements IValPluginSetupData.RuntimeEventsCaught
        Get
            Return m_lRuntimeEventsCaught
        End Get
        Set(ByVal lValue As Integer)
            m_lRuntimeEventsCaught = lValue
        End Set
    End Property

    Public Property ProcessOnlyIndexFieldName() As String Implements IValPluginSetupData.ProcessOnlyIndexFieldName
        Get
            Return m_strProcessOnlyIndexFieldName
        End Get
        Set(ByVal strValue As String)
            m_strProcessOnlyIndexFieldName = strValue
        End Set
    End Property

    Public ReadOnly Property IndexFieldDefinitions() As IIndexFieldDefinitions Implements IValPluginSetupData.IndexFieldDefinitions
        Get
            Return m_oIndexFieldDefinitions
        End Get
    End Property

    Public Property CustomStorageString() As String Implements IValPluginData.CustomStorageString
        Get
            Return m_strCustomStorageString
        End Get
        Set(ByVal Value As String)
            m_strCustomStorageString = Value
        End Set
    End Property

    '   Friend properties
    Friend Property Plugin() As IValPluginSetup
        Get
            Return m_oPlugin
        End Get
        Set(ByVal oValue As IValPluginSetup)
            m_oPlugin = oValue
        End Set
    End Property

    Friend ReadOnly Property AssocID() As Integer
        Get
            Return m_lAssocID
        End Get
    End Property

    Friend ReadOnly Property MessageCollection() As List(Of String)
        Get
            Return m_oMessageCollection
        End Get
    End Property

    Public Sub Apply() Implements IValPluginSetupData.Apply

        ' m_oController is set only during SetupEvent, so Apply works only while the plugin is
        ' handling an event.
        m_oController.Session.BeginTransaction()
        Try
            ' Save Association properties.
            m_oAssociation.Name = m_strName
            m_oAssociation.RuntimeEventsCaught = m_lRuntimeEventsCaught
            m_oAssociation.ProcessOnlyIndexFieldName = m_strProcessOnlyIndexFieldName
            m_oAssociation.CustomStorageString = m_strCustomStorageString
            ' End transaction
            m_oController.Session.EndTransaction()

        Catch
            ' On any failure the transaction is cancelled and the exception goes back to the
            ' plugin. The edited field values are kept.
            m_oController.Session.CancelTransaction()
            Throw
        End Try

    End Sub

    Public Sub ReturnMessage(ByVal strMessage As String) Implements IValPluginSetupData.ReturnMessage
        ' The controller returns these messages to its caller after the plugin's SetupEvent
        ' returns.
        Call m_oMessageCollection.Add(strMessage)
    End Sub

    ' Implementation of the IValPluginSetupData.LogError method
    Public Sub LogError(ByVal Err1 As Integer, _
                        ByVal Err2 As Integer, _
                        ByVal Err3 As Integer, _
                        ByVal ErrorMessage As String, _
                        ByVal CodeModule As String, _
                        ByVal LineNumber As Integer) _
        Implements IValPluginSetupData.LogError, IValPluginData.LogError
        '   Reporting API -- log error information
        Dim oLogin As AbsLogin
        oLogin = New CAbsLogin
        ' Error codes, module name and line number are passed through unchanged. A new login
        ' object is created for each call.
        oLogin.LogError(24, CodeModule, LineNumber, 0, Err1, Err2, Err3, ErrorMessage, "", "")

    End Sub

    ''' <summary>
    ''' Perform the response for a given setup event.
    ''' </summary>
    ''' <param name="oController">The ValplugSetupController object containing 
    ''' run-time information about the DB being used, etc.</param>
    ''' <param name="nEventType">A member of the DorvolinValPluginSetupEvent 
    ''' enumeration that describes the event type.</param>
    ''' <param name="oSetupData">The ValPluginSetupData object that represents 
    ''' this plugin's setup data.</param>
    ''' <remarks></remarks>
    Friend Sub SetupEvent(ByVal oController As ValPluginSetupController, _
                          ByVal nEventType As DorvolinValPluginSetupEvent, _
                          ByVal oSetupData As ValPluginSetupData)
        Try
            ' Finally clears the controller even if the plugin throws, so Apply cannot reach the
            ' session between events.
            m_oController = oController
            ' The controller passes this same object as oSetupData.
            m_oPlugin.SetupEvent(nEventType, oSetupData)
        Finally
            m_oController = Nothing
        End Try

    End Sub

End Class
