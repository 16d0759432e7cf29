Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Galtarix.Capture.SDK.Workflow

''' <summary>
''' ACWorkflowCentralSites object
''' </summary>
<ClassInterface(ClassInterfaceType.None), _
 ComVisible(True), _
 Guid("43C7AE93-9AF1-11DF-9D0F-002170F70073")> _
Public Class ACWorkflowCentralSites
    Implements IACWorkflowCentralSites

#Region "Constructor"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
        ' The ACWFLib type name comes from this class's assembly-qualified name by replacing
        ' every "ACWFLibCom". For example, "Galtarix.Capture.ACWFLibCom.ACWorkflowCentralSites"
        ' becomes "Galtarix.Capture.ACWFLib.ACWorkflowCentralSites". Renaming this namespace or
        ' assembly breaks the lookup.
        Dim sName As String
        Dim tType As Type
        sName = Me.GetType().AssemblyQualifiedName.Replace("ACWFLibCom", "ACWFLib") ' replace the Com assembly name with the regular assembly name
        ' Type.GetType returns Nothing when the name does not resolve, and
        ' Activator.CreateInstance then throws ArgumentNullException, so construction fails
        ' rather than leaving the field empty.
        tType = Type.GetType(sName)
        ' The created object must implement the SDK IACWorkflowCentralSites interface, or
        ' CType throws InvalidCastException.
        m_oCWorkflowCentralSites = CType(Activator.CreateInstance(tType), Galtarix.Capture.SDK.Workflow.IACWorkflowCentralSites)
    End Sub

    ''' <param name="oACWorkflowCentralSites">The object</param>
    ''' <summary>
    ''' Internal constructor
    ''' </summary>
    Protected Friend Sub New(ByRef oACWorkflowCentralSites As Galtarix.Capture.SDK.Workflow.IACWorkflowCentralSites)
        ' Wraps an existing SDK collection without creating one. Dispose still disposes the
        ' wrapped object, so the caller hands over its lifetime.
        m_oCWorkflowCentralSites = oACWorkflowCentralSites
    End Sub
#End Region

    ''' <summary>
    ''' The underlying workflow object
    ''' </summary>
    ''' <value>The underlying workflow object</value>
    ''' <returns>The underlying object</returns>
    ''' <remarks>This property is for internal use only.</remarks>
    Friend ReadOnly Property UnderlyingObject() As Galtarix.Capture.SDK.Workflow.IACWorkflowCentralSites
        Get
            Return m_oCWorkflowCentralSites
        End Get
    End Property

    ''' <summary>
    ''' The number of items in the collection
    ''' </summary>
    ''' <value>The number of items</value>
    ''' <returns>The number of items</returns>
    Public ReadOnly Property Count() As Integer Implements IACWorkflowCentralSites.Count
        Get
            Return m_oCWorkflowCentralSites.Count
        End Get
    End Property

    ''' <param name="vntIndexKey">The key index.</param>
    ''' <summary>
    ''' Item accessor
    ''' </summary>
    ''' <value>The workflow central site</value>
    ''' <returns>The workflow central site</returns>
    Public ReadOnly Property Item(ByVal vntIndexKey As Object) As IACWorkflowSite
        Get
            Dim oACWorkflowCentralSite As IACWorkflowSite
            ' Each read builds a new wrapper, so two reads of the same key return different
            ' COM objects.
            oACWorkflowCentralSite = ModuleFactory.CreateACWorkflowSite(m_oCWorkflowCentralSites.Item(vntIndexKey))
            Return oACWorkflowCentralSite
        End Get
    End Property

    ''' <summary>
    ''' Retrieve an enumerator
    ''' </summary>
    ''' <returns>The enumerator</returns>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IACWorkflowCentralSites.GetEnumerator
        Dim oACWorkflowCentralSite As IACWorkflowSite
        Dim oCWorkflowCentralSite As Galtarix.Capture.SDK.Workflow.IACWorkflowSite
        ' Each call replaces the cached list with a fresh snapshot. The returned enumerator
        ' does not see later changes to the underlying collection.
        m_oComCollection = New ArrayList
        For Each oCWorkflowCentralSite In m_oCWorkflowCentralSites
            oACWorkflowCentralSite = ModuleFactory.CreateACWorkflowSite(oCWorkflowCentralSite)
            m_oComCollection.Add(oACWorkflowCentralSite)
        Next
        Return m_oComCollection.GetEnumerator
    End Function

    ''' <summary>
    ''' Disposes object
    ''' </summary>
    Public Sub Dispose() Implements IACWorkflowCentralSites.Dispose
        ' Only the first call does any cleanup; later calls do nothing.
        If Not m_bDisposed Then
            If Not m_oComCollection Is Nothing Then
                m_oComCollection.Clear()
            End If
            m_oComCollection = Nothing
            ' An empty Using block just calls Dispose on the wrapped collection at End Using,
            ' and skips it if the field is Nothing.
            Using m_oCWorkflowCentralSites
            End Using
        End If
        m_bDisposed = True
    End Sub

#Region "Member Variables"
    ''' <summary>
    ''' The .Net object
    ''' </summary>
    Private m_oCWorkflowCentralSites As Galtarix.Capture.SDK.Workflow.IACWorkflowCentralSites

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
