Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Galtarix.Capture.SDK.Workflow

''' <summary>
''' ACWorkflowSites object
''' </summary>
<ComVisible(True), _
 ClassInterface(ClassInterfaceType.None), _
 Guid("43C7AE99-9AF1-11DF-9D0F-002170F70073")> _
Public Class ACWorkflowSites
    Implements IACWorkflowSites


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
        m_oACWorkflowSites = CType(Activator.CreateInstance(tType), Galtarix.Capture.SDK.Workflow.IACWorkflowSites)
        ' Only this constructor sets the flag, so Dispose disposes the SDK collection only
        ' when this object created it.
        m_bDisposeACWorkflowSites = True
    End Sub

    ''' <param name="oACWorkflowSites">The object</param>
    ''' <summary>
    ''' Internal constructor
    ''' </summary>
    Protected Friend Sub New(ByRef oACWorkflowSites As Galtarix.Capture.SDK.Workflow.IACWorkflowSites)
        ' The dispose flag stays False here, so a collection passed in is never disposed by
        ' this wrapper.
        m_oACWorkflowSites = oACWorkflowSites
    End Sub
#End Region

    ''' <summary>
    ''' The underlying workflow object
    ''' </summary>
    ''' <value>The underlying workflow object</value>
    ''' <returns>The underlying object</returns>
    ''' <remarks>This property is for internal use only.</remarks>
    Friend ReadOnly Property UnderlyingObject() As Galtarix.Capture.SDK.Workflow.IACWorkflowSites
        Get
            Return m_oACWorkflowSites
        End Get
    End Property


    ''' <param name="vntIndexKey">The index key</param>
    ''' <summary>
    ''' Item Accessor
    ''' </summary>
    ''' <value>The workflow site</value>
    ''' <returns>The workflow site</returns>
    Public ReadOnly Property Item(ByVal vntIndexKey As Object) As IACWorkflowSite
        Get
            Dim oACWorkflowSite As IACWorkflowSite
            ' Each read builds a new wrapper, so two reads of the same key return different
            ' COM objects.
            oACWorkflowSite = ModuleFactory.CreateACWorkflowSite(m_oACWorkflowSites.Item(vntIndexKey))
            Return oACWorkflowSite
        End Get
    End Property


    ''' <summary>
    ''' Retrieves the central site
    ''' </summary>
    ''' <returns>The central site</returns>
    Public ReadOnly Property CentralSite() As IACWorkflowSite Implements IACWorkflowSites.CentralSite
        Get
            Dim oACWorkflowSite As IACWorkflowSite
            ' The central, creation, current and rescan sites are each wrapped anew on every
            ' read.
            oACWorkflowSite = ModuleFactory.CreateACWorkflowSite(m_oACWorkflowSites.CentralSite)
            Return oACWorkflowSite
        End Get
    End Property

    ''' <summary>
    ''' This will get the site that was used when the batch was originally created.
    ''' </summary>
    ''' <returns>The class identifying a remote site in the KCM.</returns>
    Public ReadOnly Property BatchCreationSite() As IACWorkflowSite Implements IACWorkflowSites.BatchCreationSite
        Get
            Dim oACWorkflowSite As IACWorkflowSite
            oACWorkflowSite = ModuleFactory.CreateACWorkflowSite(m_oACWorkflowSites.BatchCreationSite)
            Return oACWorkflowSite
        End Get
    End Property

    ''' <summary>
    ''' This property returns the site that the batch is current on in the process.
    ''' </summary>
    ''' <returns>The class in the KCM identifying a remote site.</returns>
    Public ReadOnly Property CurrentSite() As IACWorkflowSite Implements IACWorkflowSites.CurrentSite
        Get
            Dim oACWorkflowSite As IACWorkflowSite
            oACWorkflowSite = ModuleFactory.CreateACWorkflowSite(m_oACWorkflowSites.CurrentSite)
            Return oACWorkflowSite
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the rescan site.
    ''' </summary>
    ''' <returns>The rescan site</returns>
    Public ReadOnly Property RescanSite() As IACWorkflowSite Implements IACWorkflowSites.RescanSite
        Get
            Dim oACWorkflowSite As IACWorkflowSite
            oACWorkflowSite = ModuleFactory.CreateACWorkflowSite(m_oACWorkflowSites.RescanSite)
            Return oACWorkflowSite
        End Get
    End Property

    ''' <summary>
    ''' Retrieves an enumerator
    ''' </summary>
    ''' <returns>The enumerator</returns>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IACWorkflowSites.GetEnumerator
        Dim oACWorkflowSite As IACWorkflowSite
        Dim oSDKSite As Galtarix.Capture.SDK.Workflow.IACWorkflowSite
        ' Each call replaces the cached list with a fresh snapshot. The returned enumerator
        ' does not see later changes to the underlying collection.
        m_oComVisibleCollection = New ArrayList
        For Each oSDKSite In m_oACWorkflowSites
            ' Nothing entries are skipped, so enumeration can yield fewer items than the
            ' underlying collection holds.
            If Not oSDKSite Is Nothing Then
                oACWorkflowSite = ModuleFactory.CreateACWorkflowSite(oSDKSite)
                m_oComVisibleCollection.Add(oACWorkflowSite)
            End If
        Next
        Return m_oComVisibleCollection.GetEnumerator
    End Function

    ''' <summary>
    ''' Disposes object
    ''' </summary>
    Public Sub Dispose() Implements IACWorkflowSites.Dispose
        If Not m_bDisposed Then
            If Not m_oComVisibleCollection Is Nothing Then
                m_oComVisibleCollection.Clear()
            End If
            m_oComVisibleCollection = Nothing
            ' Disposes the wrapped collection only when the default constructor created it; a
            ' wrapped caller-owned collection is left alone.
            If m_bDisposeACWorkflowSites Then
                Using m_oACWorkflowSites
                End Using
            End If
            m_bDisposed = True
        End If
    End Sub

#Region "Member Variables"
    ''' <summary>
    ''' The .Net object
    ''' </summary>
    Private m_oACWorkflowSites As Galtarix.Capture.SDK.Workflow.IACWorkflowSites

    ''' <summary>
    ''' Array list of items
    ''' </summary>
    Private m_oComVisibleCollection As ArrayList

    ''' <summary>
    ''' Whether to also dispose the ACWorkflowSites
    ''' </summary>
    Private m_bDisposeACWorkflowSites As Boolean = False

    ''' <summary>
    ''' Indicates whether the object has been disposed
    ''' </summary>
    Private m_bDisposed As Boolean = False
#End Region

End Class
