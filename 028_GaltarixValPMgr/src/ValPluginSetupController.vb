Option Explicit On
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports Galtarix.AbsDB

''' <summary>
''' Exposed to COM with no class interface, so COM clients reach this class only through
''' IValPluginSetupController and IDisposable.
''' </summary>
<ClassInterface(ClassInterfaceType.None), Guid("7DA31044-0A2B-42DE-88B4-E979127F6168"), _
 ComVisible(True), ProgId("ValPMgr.ValPluginSetupController")> _
Public Class ValPluginSetupController
    Implements IValPluginSetupController
    Implements IDisposable

    '   Private member variables
    Private m_oDataObjects As Dictionary(Of String, ValPluginSetupData)
    Private m_oAssociation As AbsValidationPlugInAssoc
    Private m_oAbsSession As AbsAdminSession

    ''' <summary>
    ''' Create a new instance of ValPluginSetupController, and perform any 
    ''' necessary initialization.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' This creates the empty dictionary that SetupEvent depends on. It also leaves Association
        ' as Nothing, so Association must be set before the first SetupEvent.
        Me.UnloadPlugins()
    End Sub

    ' Expose a reference to the AbsSession, so plugins can access it through the 
    ' ValPluginData object. Should we ever allow plugins to hold on to a ValPluginData
    ' object when the controller goes out of scope, this might be reconsidered. (Clients
    ' should not be free to assign a value here themselves.)
    ''' <summary>
    ''' Expose the Session object to plugins, so they can access it by way of the supplied 
    ''' ValPluginSetupData object. 
    ''' </summary>
    '''
    Public Property Session() As AbsAdminSession Implements IValPluginSetupController.Session
        Get
            ' Setup data objects read this during Apply. Set it before any event in which a plugin
            ' may call Apply.
            Return m_oAbsSession
        End Get
        Set(ByVal Value As AbsAdminSession)
            m_oAbsSession = Value
        End Set
    End Property

    ''' <summary>
    ''' The association object whose plugins should be worked with.
    ''' </summary>
    Public Property Association() As AbsValidationPlugInAssoc Implements IValPluginSetupController.Association
        Get
            Return m_oAssociation
        End Get
        Set(ByVal Value As AbsValidationPlugInAssoc)
            ' A new association takes effect on the next SetupEvent. Cached data is found by
            ' association ID, not by object.
            m_oAssociation = Value
        End Set
    End Property


    ' Implementation of the IValPluginSetupController.UnloadPlugins method
    ''' <summary>
    ''' Unload all plugins that have previously been loaded into the process space, and 
    ''' reset the controller for performing operations on a new association or other 
    ''' validationplugindata object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UnloadPlugins() Implements IValPluginSetupController.UnloadPlugins
        '   Set members to default values
        m_oDataObjects = New Dictionary(Of String, ValPluginSetupData)
        ' Dropping the dictionary discards every cached data object and its plugin instance, so
        ' the next SetupEvent creates new ones. Session is kept, but Association must be set
        ' again.
        m_oAssociation = Nothing
    End Sub

    ''' <summary>
    ''' Notify plugins that a given DorvolinValPluginSetupEvent has happened, and return 
    ''' any response from setup plugins.
    ''' </summary>
    ''' <param name="nEventType">A member of the DorvolinValPluginSetupEvent 
    ''' enumeration that describes the event type they should respond to.</param>
    ''' <returns>Zero or more validation warnings or errors returned by one 
    ''' or more plugins, or an empty list if none are returned.</returns>
    Public Function SetupEvent(ByVal nEventType As DorvolinValPluginSetupEvent) As List(Of String)

        '   Check for a ValPluginSetupData object
        Dim oData As ValPluginSetupData = Nothing
        'Get a Setup Data object with the association ID.
        m_oDataObjects.TryGetValue(m_oAssociation.ValidationPlugInAssocID, oData)

        'We do not yet have a Setup Data object, so make one.
        If oData Is Nothing Then
            'Instantiate the Data object and Initialize it from the Association object.
            oData = New ValPluginSetupData
            ' InitDB sets AssocID, so it must run before Add. There is one data object, and one
            ' plugin instance, per association ID. InitDB rereads the association on every call
            ' and starts a new message list. If InitDB throws, nothing is cached.
            oData.InitDB(Me)
            'Add it to the dictionary using the AssocID as a key.
            m_oDataObjects.Add(oData.AssocID, oData)
        Else
            '   Reset its collection of return values between runs
            oData.InitDB(Me)
        End If

        '   Notify plugins of the setup event
        oData.SetupEvent(Me, nEventType, oData)


        '   Return any ValPlugin-returned values
        Return oData.MessageCollection

    End Function

    ' Return the IEnumerator object, to create a collection
    ' that is specific to setup validation plug-ins.
    ''' <summary>
    ''' Return an IEnumerator object so that the call results can be used to 
    ''' create a collection object for warnings or errors. 
    ''' </summary>
    ''' <param name="nEventType">A member of the DorvolinValPluginSetupEvent 
    ''' enumeration that describes the event type the plugins are to respond to.</param>
    ''' <returns>An enumerator representing zero or more validation warnings 
    ''' or errors returned by one or more plugins.</returns>
    Public Function SetupEventAsIEnumerator( _
        ByVal nEventType As DorvolinValPluginSetupEvent) _
    As System.Collections.IEnumerator Implements IValPluginSetupController.SetupEvent

        ' COM callers get an enumerator over a list that is rebuilt on each call, so it holds only
        ' this event's messages.
        Return Me.SetupEvent(nEventType).GetEnumerator()

    End Function

#Region " IDisposable Support "
    ''' <summary>
    ''' FinalReleaseComObject drops every wrapper reference in this process. Anything still holding
    ''' the same Session or association object, including plugins, can no longer use it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_oAssociation Is Nothing AndAlso IsComObject(m_oAssociation) Then
            FinalReleaseComObject(m_oAssociation)
        End If
        If Not m_oAbsSession Is Nothing AndAlso IsComObject(m_oAbsSession) Then
            FinalReleaseComObject(m_oAbsSession)
        End If
    End Sub
#End Region
End Class 'ValPluginSetupController
