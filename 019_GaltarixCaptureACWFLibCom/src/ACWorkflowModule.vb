' Wraps one SDK workflow module for COM callers, exposing its name, ID, default site, queue ID and
' process ID as read-only values. It either creates its own SDK module by reflection or wraps one
' handed in by other wrappers in this library. UnderlyingObject gives the SDK module back, as
' ACWorkflowData's NextModule setter requires.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports Galtarix.Capture.SDK.Workflow

''' <summary>
''' ACWorkflowModule Object
''' </summary>
<ComVisible(True), _
 ClassInterface(ClassInterfaceType.None), _
 Guid("43C7AE96-9AF1-11DF-9D0F-002170F70073")> _
Public Class ACWorkflowModule
    Implements IACWorkflowModule

#Region "Public Methods"

#Region "Constructors"
    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    Public Sub New()
        Dim sName As String
        Dim tType As Type
        ' The SDK type name comes from this class's own qualified name with ACWFLibCom rewritten;
        ' a name that doesn't resolve makes CreateInstance throw ArgumentNullException.
        sName = Me.GetType().AssemblyQualifiedName.Replace("ACWFLibCom", "ACWFLib") ' replace the Com assembly name with the regular assembly name
        tType = Type.GetType(sName)
        m_oACWorkflowModule = CType(Activator.CreateInstance(tType), Galtarix.Capture.SDK.Workflow.IACWorkflowModule)
    End Sub

    ''' <param name="oACWorkflowModule">The object</param>
    ''' <summary>
    ''' Internal constructor
    ''' </summary>
    Protected Friend Sub New(ByRef oACWorkflowModule As Galtarix.Capture.SDK.Workflow.IACWorkflowModule)
        ' Holds the caller's SDK module reference directly, so this wrapper and the caller share
        ' one object.
        m_oACWorkflowModule = oACWorkflowModule
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' The underlying workflow object
    ''' </summary>
    ''' <value>The underlying workflow object</value>
    ''' <returns>The underlying object</returns>
    ''' <remarks>This property is for internal use only.</remarks>
    Friend ReadOnly Property UnderlyingObject() As Galtarix.Capture.SDK.Workflow.IACWorkflowModule
        Get
            Return m_oACWorkflowModule
        End Get
    End Property

#Region "Public Properties"

    Public Overloads ReadOnly Property Name() As String Implements IACWorkflowModule.Name
        Get
            Return m_oACWorkflowModule.Name
        End Get
    End Property

    Public Overloads ReadOnly Property ID() As String Implements IACWorkflowModule.ID
        Get
            ' CStr makes the ID a string, whatever type the SDK declares for it.
            Return CStr(m_oACWorkflowModule.ID)
        End Get
    End Property

    Public Overloads ReadOnly Property DefaultSite() As IACWorkflowSite Implements IACWorkflowModule.DefaultSite
        Get
            Dim oACDefSite As IACWorkflowSite
            ' The default site is read from the SDK on each call and wrapped by ModuleFactory.
            oACDefSite = ModuleFactory.CreateACWorkflowSite(m_oACWorkflowModule.DefaultSite)
            Return oACDefSite
        End Get
    End Property

    Public Overloads ReadOnly Property QueueID() As Integer Implements IACWorkflowModule.QueueID
        Get
            ' CInt narrows the SDK value to Integer; a value outside the Integer range throws
            ' OverflowException.
            Return CInt(m_oACWorkflowModule.QueueID)
        End Get
    End Property

    Public Overloads ReadOnly Property ProcessID() As Integer Implements IACWorkflowModule.ProcessID
        Get
            Return m_oACWorkflowModule.ProcessID

        End Get
    End Property

#End Region

#Region "Member Variables"
    ''' <summary>
    ''' The .Net object
    ''' </summary>
    Private m_oACWorkflowModule As Galtarix.Capture.SDK.Workflow.IACWorkflowModule
#End Region

End Class
