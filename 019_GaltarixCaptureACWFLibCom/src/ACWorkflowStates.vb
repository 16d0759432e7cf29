' Wraps an SDK workflow-state collection as a COM-visible object. A COM client creates it through
' the parameterless constructor, which builds and owns its own SDK collection. Code in this
' assembly instead wraps an existing collection through the second constructor, as
' CreateACWorkflowStates does, and does not own it. Item and GetEnumerator hand out each SDK state
' wrapped by CreateACWorkflowState. Dispose releases the enumeration list and, only when the
' collection is owned, the SDK collection.
Imports System.Collections
Imports System.Runtime.InteropServices

<Guid("43C7AE9B-9AF1-11DF-9D0F-002170F70073"), _
    ClassInterface(ClassInterfaceType.None), _
    ComVisible(True)> _
    Public Class ACWorkflowStates : Implements IACWorkflowStates

#Region "Member Data"
    Private m_oACWorkflowStates As SDK.Workflow.IACWorkflowStates
    ''' <summary>
    ''' Holds the wrappers from the latest GetEnumerator call; each call replaces it, and Dispose
    ''' clears it.
    ''' </summary>
    Private m_oComVisibleCollection As ArrayList
    Private m_bDisposed As Boolean = False
    ''' <summary>
    ''' True only after the parameterless constructor, so Dispose never disposes a collection
    ''' supplied by the caller.
    ''' </summary>
    Private m_bDisposeACWorkflowStates As Boolean = False
#End Region

#Region "Constructors"
    Public Sub New()
            Dim componentType As Type
            Dim typeName As String
            ' Every "ACWFLibCom" in the assembly-qualified name becomes "ACWFLib". For example,
            ' Galtarix.Capture.ACWFLibCom.ACWorkflowStates becomes
            ' Galtarix.Capture.ACWFLib.ACWorkflowStates. If that type does not load, GetType
            ' returns Nothing and CreateInstance throws.
            typeName = Me.GetType().AssemblyQualifiedName.Replace("ACWFLibCom", "ACWFLib")
            componentType = Type.GetType(typeName)
            m_oACWorkflowStates = Activator.CreateInstance(componentType)
            m_bDisposeACWorkflowStates = True
        End Sub

    ''' <summary>
    ''' Leaves the ownership flag False, so the caller stays responsible for disposing the SDK
    ''' collection; the ByRef argument is never reassigned.
    ''' </summary>
    Protected Friend Sub New(ByRef oACWorkflowStates As SDK.Workflow.IACWorkflowStates)
            m_oACWorkflowStates = oACWorkflowStates
        End Sub
#End Region

#Region "Internal Properties"
    Friend ReadOnly Property UnderlyingObject() As SDK.Workflow.IACWorkflowStates
            Get
                Return m_oACWorkflowStates
            End Get
        End Property
#End Region

#Region "Public Interface IACWorkflowStates"
#Region "Public Properties"
    Public ReadOnly Property Item(ByVal vntIndexKey As Object) As IACWorkflowState
        Get
            ' A Nothing from the SDK collection comes back as Nothing, because
            ' CreateACWorkflowState returns Nothing for Nothing input.
            Return CreateACWorkflowState(m_oACWorkflowStates.Item(vntIndexKey))
        End Get
    End Property
#End Region

#Region "Public Methods"
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IACWorkflowStates.GetEnumerator
        Dim oACWorkflowState As IACWorkflowState
        Dim oSDKState As SDK.Workflow.IACWorkflowState

        ' Builds a fresh snapshot on every call, so the enumerator reflects the SDK collection at
        ' this moment and skips Nothing entries rather than yielding them.
        m_oComVisibleCollection = New ArrayList
        For Each oSDKState In m_oACWorkflowStates
            If oSDKState IsNot Nothing Then
                oACWorkflowState = CreateACWorkflowState(oSDKState)
                m_oComVisibleCollection.Add(oACWorkflowState)
            End If
        Next
        Return m_oComVisibleCollection.GetEnumerator
    End Function
#End Region

#End Region

#Region "Dispose"
    Public Sub Dispose() Implements IACWorkflowStates.Dispose
        If Not m_bDisposed Then
            If m_oComVisibleCollection IsNot Nothing Then
                m_oComVisibleCollection.Clear()
            End If
            m_oComVisibleCollection = Nothing
            ' Using disposes the SDK collection, when this wrapper created it, unless it is Nothing.
            ' Later calls do nothing.
            If m_bDisposeACWorkflowStates Then
                Using m_oACWorkflowStates
                End Using
            End If
        End If
            m_bDisposed = True
    End Sub
#End Region

End Class
