Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Galtarix.Capture.SDK.Workflow


''' <summary>
''' ACWorkflowSite object
''' </summary>
<ClassInterface(ClassInterfaceType.None), _
 ComVisible(True), _
 Guid("43C7AE98-9AF1-11DF-9D0F-002170F70073")> _
Public Class ACWorkflowSite
    Implements IACWorkflowSite

#Region "Constructor"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
        Dim sName As String
        Dim tType As Type
        ' Same name mapping as the other wrappers: "ACWFLibCom" is replaced with "ACWFLib" to
        ' reach the SDK class.
        sName = Me.GetType().AssemblyQualifiedName.Replace("ACWFLibCom", "ACWFLib") ' replace the Com assembly name with the regular assembly name
        ' Activator.CreateInstance with arguments considers only public constructors. The two
        ' Nothing values match any two reference-typed parameters, and more than one such
        ' match would throw AmbiguousMatchException.
        tType = Type.GetType(sName)
        ' Need to pass in 2 NULL paramters or the hidden internal constructor gets called instead!

        m_oACWorkflowSite = CType(Activator.CreateInstance(tType, New Object() {Nothing, Nothing}), Galtarix.Capture.SDK.Workflow.IACWorkflowSite)
    End Sub

    ''' <param name="oACWorkflowSite">The object</param>
    ''' <summary>
    ''' Internal constructor
    ''' </summary>
    Protected Friend Sub New(ByRef oACWorkflowSite As Galtarix.Capture.SDK.Workflow.IACWorkflowSite)
        ' Wraps an existing SDK site. This class has no Dispose, so the wrapped object's
        ' lifetime stays with whoever supplied it.
        m_oACWorkflowSite = oACWorkflowSite
    End Sub
#End Region

    ''' <summary>
    ''' The underlying workflow object
    ''' </summary>
    ''' <value>The underlying workflow object</value>
    ''' <returns>The underlying object</returns>
    ''' <remarks>This property is for internal use only.</remarks>
    Friend ReadOnly Property UnderlyingObject() As Galtarix.Capture.SDK.Workflow.IACWorkflowSite
        Get
            Return m_oACWorkflowSite
        End Get
    End Property

    ''' <summary>
    ''' The site GUID
    ''' </summary>
    ''' <value>The site GUID</value>
    ''' <returns>The site GUID</returns>
    Public ReadOnly Property SiteGUID() As String Implements IACWorkflowSite.SiteGUID
        Get
            Return m_oACWorkflowSite.SiteGUID
        End Get
    End Property

    ''' <summary>
    ''' The name
    ''' </summary>
    ''' <value>The name</value>
    ''' <returns>The name</returns>
    Public ReadOnly Property Name() As String Implements IACWorkflowSite.Name
        Get
            Return m_oACWorkflowSite.Name
        End Get
    End Property

#Region "Member Variables"
    ''' <summary>
    ''' The .Net object
    ''' </summary>
    Private m_oACWorkflowSite As Galtarix.Capture.SDK.Workflow.IACWorkflowSite
#End Region

End Class
