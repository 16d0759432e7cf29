Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Galtarix.Capture.SDK.Workflow

''' <summary>
''' COM-visible collection of modules. Every item handed out is a wrapper around the matching
''' SDK module.
''' </summary>
<ClassInterface(ClassInterfaceType.None), _
 ComVisible(True), _
 Guid("43C7AE97-9AF1-11DF-9D0F-002170F70073")> _
Public Class ACWorkflowModules
    Implements IACWorkflowModules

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
        tType = Type.GetType(sName)
        m_oACWorkflowModules = CType(Activator.CreateInstance(tType), Galtarix.Capture.SDK.Workflow.IACWorkflowModules)
    End Sub

    ''' <param name="oACWorkflowModule">The object</param>
    ''' <summary>
    ''' Internal constructor
    ''' </summary>
    Protected Friend Sub New(ByRef oACWorkflowModule As Galtarix.Capture.SDK.Workflow.IACWorkflowModules)
        ' Wraps an existing SDK collection. Dispose in this class never disposes it, so its
        ' owner keeps responsibility for it.
        m_oACWorkflowModules = oACWorkflowModule
    End Sub
#End Region

    ''' <summary>
    ''' The underlying workflow object
    ''' </summary>
    ''' <value>The underlying workflow object</value>
    ''' <returns>The underlying object</returns>
    ''' <remarks>This property is for internal use only.</remarks>
    Friend ReadOnly Property UnderlyingObject() As Galtarix.Capture.SDK.Workflow.IACWorkflowModules
        Get
            Return m_oACWorkflowModules
        End Get
    End Property



    ''' <param name="vntIndexKey">The index key</param>
    ''' <summary>
    ''' Item Accessor
    ''' </summary>
    ''' <value>The context class</value>
    ''' <returns>The context class</returns>
    Public ReadOnly Property Item(ByVal vntIndexKey As Object) As IACWorkflowModule
        Get
            Dim oACWorkflowModule As IACWorkflowModule
            ' Each read builds a new wrapper, so two reads of the same key return different
            ' COM objects.
            oACWorkflowModule = ModuleFactory.CreateACWorkflowModule(m_oACWorkflowModules.Item(vntIndexKey))
            Return oACWorkflowModule
        End Get
    End Property

    ''' <summary>
    ''' Retrieve an enumerator
    ''' </summary>
    ''' <returns>the enumerator</returns>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IACWorkflowModules.GetEnumerator
        Dim oACWorkflowModule As IACWorkflowModule
        Dim oSDKModule As Galtarix.Capture.SDK.Workflow.IACWorkflowModule
        ' Each call replaces the cached list with a fresh snapshot. The returned enumerator
        ' does not see later changes to the underlying collection.
        m_oComCollection = New ArrayList
        For Each oSDKModule In m_oACWorkflowModules
            oACWorkflowModule = ModuleFactory.CreateACWorkflowModule(oSDKModule)
            m_oComCollection.Add(oACWorkflowModule)
        Next
        Return m_oComCollection.GetEnumerator
    End Function

    ''' <summary>
    ''' Disposes object
    ''' </summary>
    Public Sub Dispose() Implements IACWorkflowModules.Dispose
        ' Releases only the cached snapshot, once; the wrapped SDK collection is left
        ' untouched.
        If Not m_bDisposed Then
            If Not m_oComCollection Is Nothing Then
                m_oComCollection.Clear()
            End If
            m_oComCollection = Nothing
        End If
        m_bDisposed = True
    End Sub

#Region "Member Variables"
    ''' <summary>
    ''' The .Net object
    ''' </summary>
    Private m_oACWorkflowModules As Galtarix.Capture.SDK.Workflow.IACWorkflowModules

    ''' <summary>
    ''' Array list of items
    ''' </summary>
    Private m_oComCollection As ArrayList

    ''' <summary>
    ''' Indicates if the object has been disposed
    ''' </summary>
    Private m_bDisposed As Boolean = False
#End Region

End Class
