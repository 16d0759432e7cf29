Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Galtarix.Capture.SDK.Workflow

''' <summary>
''' ACWorkflowState object
''' </summary>
<ComVisible(True), _
 ClassInterface(ClassInterfaceType.None), _
 Guid("43C7AE9A-9AF1-11DF-9D0F-002170F70073")> _
Public Class ACWorkflowState
    Implements IACWorkflowState

#Region "Public Methods"

#Region "Constructors"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
        Dim sName As String
        Dim tType As Type
        ' Same name mapping as the other wrappers: "ACWFLibCom" is replaced with "ACWFLib" to
        ' reach the SDK class.
        sName = Me.GetType().AssemblyQualifiedName.Replace("ACWFLibCom", "ACWFLib") ' replace the Com assembly name with the regular assembly name
        tType = Type.GetType(sName)
        ' Nothing and a boxed Integer 0 select the public two-argument constructor. Its second
        ' parameter must accept an Integer, or CreateInstance throws MissingMethodException.
        m_oACWorkflowState = CType(Activator.CreateInstance(tType, New Object() {Nothing, 0}), Galtarix.Capture.SDK.Workflow.IACWorkflowState)
    End Sub

    ''' <param name="oACWorkflowState">The object</param>
    ''' <summary>
    ''' Internal constructor
    ''' </summary>
    Protected Friend Sub New(ByRef oACWorkflowState As Galtarix.Capture.SDK.Workflow.IACWorkflowState)
        ' Wraps an existing SDK state. This class has no Dispose, so the wrapped object's
        ' lifetime stays with whoever supplied it.
        m_oACWorkflowState = oACWorkflowState
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' The underlying workflow object
    ''' </summary>
    ''' <value>The underlying workflow object</value>
    ''' <returns>The underlying object</returns>
    ''' <remarks>This property is for internal use only.</remarks>
    Friend ReadOnly Property UnderlyingObject() As Galtarix.Capture.SDK.Workflow.IACWorkflowState
        Get
            Return m_oACWorkflowState
        End Get
    End Property

#Region "Public Properties"
    Public Overloads ReadOnly Property Name() As String Implements IACWorkflowState.Name
        Get
            Return m_oACWorkflowState.Name
        End Get
    End Property

    Public Overloads ReadOnly Property StateID() As Integer Implements IACWorkflowState.StateID
        Get
            Return m_oACWorkflowState.StateID
        End Get
    End Property
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' The .Net object
    ''' </summary>
    Private m_oACWorkflowState As Galtarix.Capture.SDK.Workflow.IACWorkflowState
#End Region

End Class
