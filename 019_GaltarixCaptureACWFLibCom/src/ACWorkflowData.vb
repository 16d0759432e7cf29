' Exposes a batch's workflow data to COM callers by wrapping one SDK IACWorkflowData object held
' in a single field. Reads of states, modules and sites go to that SDK object and come back
' converted by ModuleFactory into this library's COM wrappers. The next-state, next-module and
' next-site setters work the other way, unwrapping those wrappers through their UnderlyingObject
' before writing. Data elements come back as ACDataElementAdapter, a thin subclass of the
' DBLiteOptCom ACDataElement, and Dispose disposes the wrapped SDK object once, even one supplied
' to the internal constructor.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports Galtarix.Capture.SDK.Workflow

Imports Galtarix.Capture.DBLiteOptCom
Imports Galtarix.Capture.SDK.Data

''' <summary>
''' ACWorkflowData Object
''' </summary>
<ComVisible(True), _
 ClassInterface(ClassInterfaceType.None), _
 Guid("43C7AE95-9AF1-11DF-9D0F-002170F70073")> _
Public Class ACWorkflowData
    Implements IACWorkflowData

#Region "Public Methods"

#Region "Constructors"
    ''' <summary>
    ''' default constructor
    ''' </summary>
    Public Sub New()
        ' The SDK type is found by name rather than by reference. If the rewritten name does not
        ' resolve, Type.GetType returns Nothing and Activator.CreateInstance throws
        ' ArgumentNullException.
        Dim sName As String
        Dim tType As Type
        ' String.Replace substitutes every occurrence, so the namespace part and the assembly part
        ' of the qualified name are both rewritten, not just the first match.
        sName = Me.GetType().AssemblyQualifiedName.Replace("ACWFLibCom", "ACWFLib") ' replace the Com assembly name with the regular assembly name
        tType = Type.GetType(sName)
        ' The CType requires the created object to implement the SDK IACWorkflowData; anything
        ' else throws InvalidCastException here instead of failing later in a property.
        m_oACWorkflowData = CType(Activator.CreateInstance(tType), Galtarix.Capture.SDK.Workflow.IACWorkflowData)
    End Sub

    ''' <summary>
    ''' constructor using an existing ACWofkflowData negotiated in IACWFSite_Execute
    ''' </summary>
    Protected Friend Sub New(ByRef oIACWorkflowData As Galtarix.Capture.SDK.Workflow.IACWorkflowData)
        ' The wrapper keeps the caller's reference rather than a copy, so calling Dispose on this
        ' wrapper also disposes the object the caller passed in.
        m_oACWorkflowData = oIACWorkflowData
    End Sub
#End Region

    ''' <summary>
    ''' The underlying workflow object
    ''' </summary>
    ''' <value>The underlying workflow object</value>
    ''' <returns>The underlying object</returns>
    ''' <remarks>This property is for internal use only.</remarks>
    Friend ReadOnly Property UnderlyingObject() As Galtarix.Capture.SDK.Workflow.IACWorkflowData
        Get
            ' Lets code in this assembly hand the SDK object back to SDK calls, the same way the
            ' setters below unwrap state, module and site wrappers.
            Return m_oACWorkflowData
        End Get
    End Property

    ''' <param name="lHints">The hints</param>
    ''' <summary>
    ''' Retrieves the setup data element.
    ''' </summary>
    ''' <returns>The setup data</returns>
    Public Function ExtractSetupACDataElement(ByVal lHints As Integer) As Galtarix.Capture.DBLiteOptCom.IACDataElement Implements IACWorkflowData.ExtractSetupACDataElement
        Dim oComDataElem As ACDataElementAdapter
        Dim oCSDKDataElem As Galtarix.Capture.SDK.Data.IACDataElement

        ' lHints goes to the SDK unchanged and nothing is cached. Each call extracts again and
        ' returns a new adapter around whatever element the SDK gives back.
        oCSDKDataElem = m_oACWorkflowData.ExtractSetupACDataElement(lHints)
        ' The adapter turns the SDK data element into the COM-side DBLiteOptCom element type that
        ' the interface declares as its return type.
        oComDataElem = New ACDataElementAdapter(oCSDKDataElem)
        Return oComDataElem
    End Function

    ''' <param name="lHints">The hints</param>
    ''' <summary>
    ''' Retrieves the runtime data element.
    ''' </summary>
    ''' <returns>The runtime data</returns>
    Public Function ExtractRuntimeACDataElement(ByVal lHints As Integer) As Galtarix.Capture.DBLiteOptCom.IACDataElement Implements IACWorkflowData.ExtractRuntimeACDataElement
        Dim oComDataElem As ACDataElementAdapter
        Dim oCSDKDataElem As Galtarix.Capture.SDK.Data.IACDataElement

        ' Same path as the setup extraction, but it reads the runtime element, so the two results
        ' are separate adapters around separate SDK elements.
        oCSDKDataElem = m_oACWorkflowData.ExtractRuntimeACDataElement(lHints)
        oComDataElem = New ACDataElementAdapter(oCSDKDataElem)
        Return oComDataElem
    End Function

#End Region

#Region "Public Properties"

    Public ReadOnly Property PossibleStates() As IACWorkflowStates Implements IACWorkflowData.PossibleStates
        Get
            Dim oACWorkflowStates As IACWorkflowStates
            ' Each read asks the SDK object again, so the collection returned reflects the SDK's
            ' current possible states rather than a snapshot taken earlier.
            oACWorkflowStates = ModuleFactory.CreateACWorkflowStates(m_oACWorkflowData.PossibleStates)
            Return oACWorkflowStates
        End Get
    End Property

    Public Property NextState() As IACWorkflowState Implements IACWorkflowData.NextState
        Get
            Dim oACWorkflowState As IACWorkflowState
            Dim oSDKState As Galtarix.Capture.SDK.Workflow.IACWorkflowState
            ' The SDK state is read first and then wrapped, so the getter shows any change made
            ' through the setter or directly on the SDK object.
            oSDKState = m_oACWorkflowData.NextState
            oACWorkflowState = ModuleFactory.CreateACWorkflowState(oSDKState)
            Return oACWorkflowState
        End Get
        Set(ByVal Value As IACWorkflowState)
            ' Nothing clears the next state on the SDK object. Any other value must be an
            ' ACWorkflowState from this library, or the CType throws InvalidCastException.
            If Not Value Is Nothing Then
                m_oACWorkflowData.NextState = CType(Value, ACWorkflowState).UnderlyingObject
            Else
                m_oACWorkflowData.NextState = Nothing
            End If
        End Set
    End Property

    Public ReadOnly Property PossibleModules() As IACWorkflowModules Implements IACWorkflowData.PossibleModules
        Get
            Dim oACWorkflowModules As IACWorkflowModules
            oACWorkflowModules = ModuleFactory.CreateACWorkflowModules(m_oACWorkflowData.PossibleModules)
            Return oACWorkflowModules
        End Get
    End Property

    Public ReadOnly Property PossibleCentralSites() As IACWorkflowCentralSites Implements IACWorkflowData.PossibleCentralSites
        Get
            ' The SDK collection is wrapped here; enumerating the returned wrapper builds COM
            ' wrappers for each site it contains.
            Dim oACWorkflowCentralSites As IACWorkflowCentralSites
            oACWorkflowCentralSites = ModuleFactory.CreateACWorkflowCentralSites(m_oACWorkflowData.PossibleCentralSites)
            Return oACWorkflowCentralSites
        End Get
    End Property

    Public ReadOnly Property CurrentModule() As IACWorkflowModule Implements IACWorkflowData.CurrentModule
        Get
            Dim oACWorkflowModule As IACWorkflowModule
            oACWorkflowModule = ModuleFactory.CreateACWorkflowModule(m_oACWorkflowData.CurrentModule)
            Return oACWorkflowModule
        End Get
    End Property

    Public Property NextModule() As IACWorkflowModule Implements IACWorkflowData.NextModule
        Get
            Dim oACWorkflowModule As IACWorkflowModule
            Dim oSDKModule As Galtarix.Capture.SDK.Workflow.IACWorkflowModule
            ' Read-then-wrap, as with NextState, so the getter reflects the module currently held
            ' by the SDK object.
            oSDKModule = m_oACWorkflowData.NextModule
            oACWorkflowModule = ModuleFactory.CreateACWorkflowModule(oSDKModule)
            Return oACWorkflowModule
        End Get
        Set(ByVal Value As IACWorkflowModule)
            ' Nothing clears the next module; a non-Nothing value must be an ACWorkflowModule,
            ' whose UnderlyingObject is the SDK module that gets stored.
            If Not Value Is Nothing Then
                m_oACWorkflowData.NextModule = CType(Value, ACWorkflowModule).UnderlyingObject
            Else
                m_oACWorkflowData.NextModule = Nothing
            End If
        End Set
    End Property

    Public ReadOnly Property BatchType() As Integer Implements IACWorkflowData.BatchType
        Get
            Return m_oACWorkflowData.BatchType
        End Get
    End Property

    ''' <summary>
    ''' ErrorCode and ErrorText keep no local copy; both reads and writes go straight to the SDK
    ''' object.
    ''' </summary>
    Public Property ErrorCode() As Integer Implements IACWorkflowData.ErrorCode
        Get
            Return m_oACWorkflowData.ErrorCode
        End Get
        Set(ByVal Value As Integer)
            m_oACWorkflowData.ErrorCode = Value
        End Set
    End Property

    Public Property ErrorText() As String Implements IACWorkflowData.ErrorText
        Get
            Return m_oACWorkflowData.ErrorText
        End Get
        Set(ByVal Value As String)
            m_oACWorkflowData.ErrorText = Value
        End Set
    End Property

    ''' <summary>
    ''' This gets the information from the batch's Custom Storage location. 
    ''' </summary>
    ''' <returns>The string stored in the custom storage or a zero length string if no string value is associated with the strvalueName parameter.  </returns>
    ''' <remarks>Custom storage is used for workflow and capture sequences to save and retrieve information in a batch.</remarks>
    Public Property BatchCustomStorageString(ByVal strName As String) As String
        Get
            ' The name passes to the SDK unchanged, and the getter lets any SDK exception reach
            ' the caller.
            Return m_oACWorkflowData.BatchCustomStorageString(strName)
        End Get
        Set(ByVal Value As String)
            ' Any exception from the SDK setter is caught and discarded, so the caller gets no
            ' error when a write fails.
            Try
                m_oACWorkflowData.BatchCustomStorageString(strName) = Value
            Catch
            End Try

        End Set
    End Property

    Public ReadOnly Property AvailableRemoteSites() As IACWorkflowSites Implements IACWorkflowData.AvailableRemoteSites
        Get
            Dim oACAvailableRemoteSites As IACWorkflowSites
            oACAvailableRemoteSites = ModuleFactory.CreateACWorkflowSites(m_oACWorkflowData.AvailableRemoteSites)
            Return oACAvailableRemoteSites
        End Get
    End Property

    Public Property NextSite() As IACWorkflowSite Implements IACWorkflowData.NextSite
        Get
            Dim oACNextSite As IACWorkflowSite
            Dim oSDKSite As Galtarix.Capture.SDK.Workflow.IACWorkflowSite
            oSDKSite = m_oACWorkflowData.NextSite
            oACNextSite = ModuleFactory.CreateACWorkflowSite(oSDKSite)
            Return oACNextSite
        End Get
        Set(ByVal Value As IACWorkflowSite)
            ' Nothing clears the next site; any other value must be an ACWorkflowSite, because its
            ' UnderlyingObject is what gets stored on the SDK object.
            If Not Value Is Nothing Then
                m_oACWorkflowData.NextSite = CType(Value, ACWorkflowSite).UnderlyingObject
            Else
                m_oACWorkflowData.NextSite = Nothing
            End If
        End Set
    End Property

    Public ReadOnly Property Recalled() As Boolean Implements IACWorkflowData.Recalled
        Get
            Return m_oACWorkflowData.Recalled
        End Get
    End Property

    Public ReadOnly Property ServicePackVersion() As Short Implements IACWorkflowData.ServicePackVersion
        Get
            Return m_oACWorkflowData.ServicePackVersion
        End Get
    End Property

    ''' <summary>
    ''' These four write-only properties pass each string straight to the SDK property of the same
    ''' name without checking or changing it.
    ''' </summary>
    Public WriteOnly Property GrantUserAccessToBatch() As String Implements IACWorkflowData.GrantUserAccessToBatch
        Set(ByVal Value As String)
            m_oACWorkflowData.GrantUserAccessToBatch = Value
        End Set
    End Property

    Public WriteOnly Property GrantUserAccessToBatch2() As String Implements IACWorkflowData.GrantUserAccessToBatch2
        Set(ByVal Value As String)
            m_oACWorkflowData.GrantUserAccessToBatch2 = Value
        End Set
    End Property


    Public WriteOnly Property GrantGroupAccessToBatch() As String Implements IACWorkflowData.GrantGroupAccessToBatch
        Set(ByVal Value As String)
            m_oACWorkflowData.GrantGroupAccessToBatch = Value
        End Set
    End Property


    Public WriteOnly Property GrantGroupAccessToBatch2() As String Implements IACWorkflowData.GrantGroupAccessToBatch2
        Set(ByVal Value As String)
            m_oACWorkflowData.GrantGroupAccessToBatch2 = Value
        End Set
    End Property


    Public Sub UseAlternateCentralSite(ByVal oSite As IACWorkflowSite) Implements IACWorkflowData.UseAlternateCentralSite
        ' oSite must be a non-Nothing ACWorkflowSite; any other implementation of IACWorkflowSite
        ' throws InvalidCastException in the CType.
        m_oACWorkflowData.UseAlternateCentralSite(CType(oSite, ACWorkflowSite).UnderlyingObject)
    End Sub

    Public Sub SendSnmpNotification(ByVal strMessage As String) Implements IACWorkflowData.SendSnmpNotification
        m_oACWorkflowData.SendSnmpNotification(strMessage)
    End Sub

    ''' <summary>
    ''' Disposes object
    ''' </summary>
    Public Sub Dispose() Implements IACWorkflowData.Dispose
        ' m_bDisposed makes a second call a no-op. The empty Using block calls Dispose on the SDK
        ' object, and skips that call when the field is Nothing.
        If Not m_bDisposed Then
            Using m_oACWorkflowData
            End Using
        End If
        m_bDisposed = True
    End Sub

#End Region

#Region "Member Variables"
    ''' <summary>
    ''' The .Net object
    ''' </summary>
    Private m_oACWorkflowData As Galtarix.Capture.SDK.Workflow.IACWorkflowData

    ''' <summary>
    ''' Indicates if the object has been disposed
    ''' </summary>
    Private m_bDisposed As Boolean = False
#End Region
End Class

''' <summary>
''' ACDataElement Object
''' </summary>
<ComVisible(False), _
 ClassInterface(ClassInterfaceType.None), _
 ProgId("43C7AE9C-9AF1-11DF-9D0F-002170F70073")> _
Public Class ACDataElementAdapter
    Inherits Galtarix.Capture.DBLiteOptCom.ACDataElement
#Region "Constructors"

    ''' <summary>
    ''' Hands the SDK data element to the DBLiteOptCom ACDataElement base constructor.
    ''' ComVisible(False) keeps this subclass from being a COM type of its own; callers see it only
    ''' through IACDataElement.
    ''' </summary>
    Public Sub New(ByRef oDataElem As Galtarix.Capture.SDK.Data.IACDataElement)
        MyBase.New(oDataElem)
    End Sub

#End Region

End Class
