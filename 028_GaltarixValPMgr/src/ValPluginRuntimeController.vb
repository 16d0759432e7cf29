' COM-facing entry point for running validation plugins. PrepareDocumentClass builds a
' ValPluginDocumentClass once per class name, caches it and makes it current. RuntimeEvent,
' RuntimeScriptEvent and CatchesRuntimeEvent then go to the current class, passing Me so plugins
' can read the caller, current index field, UI support and error message set here. Index values
' and confidences are read and written through the current class's IndexFields, and IndexesChanged
' reports whether the last dispatch touched any of them. Dispose fully releases the session held
' in Session.
Imports Galtarix.AbsDB
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
<ProgId("ValPMgr.ValPluginRuntimeController")> _
<Guid("7B0E350A-F4C7-431A-8AF1-5B61C6AEF1EB")> _
Public Class ValPluginRuntimeController
  Implements IValPluginRuntimeController, IDisposable

  ''' <summary>
  ''' Cache keyed by document class name. Entries stay for the controller's lifetime, so index
  ''' values set for a class are still there when that class is prepared again.
  ''' </summary>
  Private m_oDocumentClasses As New Dictionary(Of String, ValPluginDocumentClass)
  Private m_oDocumentClass As ValPluginDocumentClass
  Private m_oAbsOpsSession As AbsOpsSession
  ''' <summary>
  ''' Reset to empty whenever the current document class changes.
  ''' </summary>
  Private m_strIndexField As String = String.Empty
  Private m_nCaller As DorvolinValPluginRuntimeCaller = _
      DorvolinValPluginRuntimeCaller.DorvolinValPlugRuntimeCallerUnknown
  Private m_bSupportsUI As Boolean
  ''' <summary>
  ''' Written by plugins through ValPluginRuntimeData.ErrorMessage and cleared at each
  ''' CatchesRuntimeEvent.
  ''' </summary>
  Private m_strErrorMessage As String = String.Empty

  Public Property Session() As AbsOpsSession Implements IValPluginRuntimeController.Session
    Get
      Session = m_oAbsOpsSession
    End Get
    Set(ByVal RHS As AbsOpsSession)
      m_oAbsOpsSession = RHS
    End Set
  End Property

  Public Property DocumentClass() As String Implements IValPluginRuntimeController.DocumentClass
    Get
      If m_oDocumentClass Is Nothing Then
        DocumentClass = String.Empty
      Else
        DocumentClass = m_oDocumentClass.Name
      End If
    End Get
    Set(ByVal RHS As String)
      ' Accepts only names that are already prepared; an unknown name throws KeyNotFoundException
      ' and leaves the current class as it was.
      m_oDocumentClass = m_oDocumentClasses(RHS)
      ' Keeps an index field name from the previous class from carrying over to the new one.
      m_strIndexField = String.Empty
    End Set
  End Property

  Public Property IndexFieldValue(ByVal strIndexFieldName As String) As String
    Get
      ' Throws NullReferenceException before PrepareDocumentClass and KeyNotFoundException for an
      ' unknown field name.
      IndexFieldValue = m_oDocumentClass.IndexFields.Item(strIndexFieldName).Value
    End Get
    Set(ByVal Value As String)
      ' Setting the value also raises IndexFields.Changed, which IndexesChanged reports.
      m_oDocumentClass.IndexFields.Item(strIndexFieldName).Value = Value
    End Set
  End Property

  Public Property IndexFieldConfidence(ByVal strIndexFieldName As String) As Integer _
      Implements IValPluginRuntimeController.IndexFieldConfidence
    Get
      IndexFieldConfidence = m_oDocumentClass.IndexFields.Item(strIndexFieldName).Confidence
    End Get
    Set(ByVal Value As Integer)
      m_oDocumentClass.IndexFields.Item(strIndexFieldName).Confidence = Value
    End Set
  End Property

  Public Property IndexField() As String Implements IValPluginRuntimeController.IndexField
    Get
      IndexField = m_strIndexField
    End Get
    Set(ByVal RHS As String)
      m_strIndexField = RHS
    End Set
  End Property

  Public Property Caller() As DorvolinValPluginRuntimeCaller Implements IValPluginRuntimeController.Caller
    Get
      Caller = m_nCaller
    End Get
    Set(ByVal RHS As DorvolinValPluginRuntimeCaller)
      m_nCaller = RHS
    End Set
  End Property

  Public ReadOnly Property IndexesChanged() As Boolean _
      Implements IValPluginRuntimeController.IndexesChanged
    Get
      ' Returns False instead of an error before any class is prepared.
      If m_oDocumentClass Is Nothing Then
        IndexesChanged = False
      Else
        IndexesChanged = m_oDocumentClass.IndexFields.Changed
      End If
    End Get
  End Property

  Public Property SupportsUI() As Boolean Implements IValPluginRuntimeController.SupportsUI
    Get
      SupportsUI = m_bSupportsUI
    End Get
    Set(ByVal RHS As Boolean)
      m_bSupportsUI = RHS
    End Set
  End Property

  Public ReadOnly Property HasPlugins() As Boolean _
      Implements IValPluginRuntimeController.HasPlugins
    Get
      If m_oDocumentClass Is Nothing Then
        HasPlugins = False
      Else
        HasPlugins = m_oDocumentClass.HasPlugins
      End If
    End Get
  End Property

  Public Property ErrorMessage() As String Implements IValPluginRuntimeController.ErrorMessage
    Get
      ErrorMessage = m_strErrorMessage
    End Get
    Set(ByVal RHS As String)
      m_strErrorMessage = RHS
    End Set
  End Property

  Public Sub PrepareDocumentClass( _
      ByVal oAbsDocumentClass As AbsDocumentDef) _
      Implements IValPluginRuntimeController.PrepareDocumentClass
    Dim oDocumentClass As ValPluginDocumentClass = Nothing
    ' A class already cached under that name is reused as it is, without rereading the definition.
    If Not m_oDocumentClasses.TryGetValue(oAbsDocumentClass.Name, _
                                          oDocumentClass) Then
      oDocumentClass = New ValPluginDocumentClass
      oDocumentClass.InitDB(Me, oAbsDocumentClass)
      m_oDocumentClasses.Add(oDocumentClass.Name, oDocumentClass)
    End If
    ' Goes through the DocumentClass setter, which also clears IndexField.
    DocumentClass = oDocumentClass.Name
  End Sub

  Public Function RuntimeEvent( _
      ByVal nEventType As DorvolinValPluginRuntimeEvent) As DorvolinValPluginRuntimeResult _
      Implements IValPluginRuntimeController.RuntimeEvent
    Select Case True
      ' With no class prepared, events succeed without calling any plugin.
      Case (m_oDocumentClass Is Nothing)
        RuntimeEvent = DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess
      ' UnloadBatch goes to the current class the same way as every other event.
      Case (nEventType = DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventUnloadBatch)
        RuntimeEvent = m_oDocumentClass.RuntimeEvent(Me, nEventType)
      Case Else
        RuntimeEvent = m_oDocumentClass.RuntimeEvent(Me, nEventType)
    End Select
  End Function

  Public Function RuntimeScriptEvent(ByVal strName As String, _
                                     ByVal strParam As String) As String _
      Implements IValPluginRuntimeController.RuntimeScriptEvent
    If m_oDocumentClass IsNot Nothing Then
      RuntimeScriptEvent = m_oDocumentClass.RuntimeScriptEvent(Me, _
                                                               strName, _
                                                               strParam)
    Else
      ' A script call without a prepared class is an error, while RuntimeEvent in that case
      ' reports success.
      Throw New InvalidOperationException( _
        "Call PrepareDocumentClass before calling RuntimeScriptEvent")
    End If
  End Function

  Public Function CatchesRuntimeEvent( _
      ByVal nEventType As DorvolinValPluginRuntimeEvent) As Boolean _
      Implements IValPluginRuntimeController.CatchesRuntimeEvent
    ' Cleared before each check, so ErrorMessage holds only what plugins set after this call.
    m_strErrorMessage = String.Empty
    If m_oDocumentClass Is Nothing Then
      CatchesRuntimeEvent = False
    Else
      CatchesRuntimeEvent = m_oDocumentClass.CatchesRuntimeEvent(Me, nEventType)
    End If
  End Function

#Region " IDisposable Support "
  Private disposedValue As Boolean = False        ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        ' Runs only when called through Dispose(), and only if the session is a COM object.
        If m_oAbsOpsSession IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(m_oAbsOpsSession) Then
          ' Drops every reference count of the wrapper, so a caller still holding the same session
          ' object can no longer use it.
          System.Runtime.InteropServices.Marshal.FinalReleaseComObject(m_oAbsOpsSession)
          m_oAbsOpsSession = Nothing
        End If
      End If
    End If
    ' Set even when disposing is False, so a later Dispose() does nothing.
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "
  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#End Region

End Class
