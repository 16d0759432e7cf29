' Represents one validation plugin association at runtime and is the data object handed to the
' plugin on each call. InitDB copies the association's name, event mask, process-only field name
' and custom storage string, and creates the plugin from its runtime ProgID. Caller,
' IndexFieldName, SupportsUI and ErrorMessage read through the owning document class to its
' controller. That controller is set only while a dispatch runs, so reading them at other times
' throws. IndexFields reaches the document class's fields directly and works at any time.
Imports Galtarix.AbsDB
Imports System.Runtime.InteropServices
Imports System.ComponentModel

<ComVisible(True)> <Guid("31357FCE-39DA-441C-8B6B-B3546D0412FA")> <ClassInterface(ClassInterfaceType.None)> <ProgId("ValPMgr.ValPluginRuntimeData")> Public Class ValPluginRuntimeData
  Implements IValPluginData
  Implements IValPluginRuntimeData

  Private m_oDocumentClass As ValPluginDocumentClass
  Private m_oPlugin As IValPluginRuntime
  Private m_strName As String = String.Empty
  ''' <summary>
  ''' Bit mask of the events this association handles; the document class ORs these together and
  ''' tests single events against them.
  ''' </summary>
  Private m_lRuntimeEventsCaught As Integer
  ''' <summary>
  ''' Empty means the association is not limited to one index field.
  ''' </summary>
  Private m_strProcessOnlyIndexFieldName As String = String.Empty
  Private m_strCustomStorageString As String = String.Empty

  Friend Sub InitDB(ByVal oDocumentClass As ValPluginDocumentClass, _
                    ByVal oAbsValidationPluginAssoc As AbsValidationPlugInAssoc)

    m_oPlugin = Nothing
    m_oDocumentClass = oDocumentClass
    m_strName = oAbsValidationPluginAssoc.Name
    m_lRuntimeEventsCaught = oAbsValidationPluginAssoc.RuntimeEventsCaught
    m_strProcessOnlyIndexFieldName = oAbsValidationPluginAssoc.ProcessOnlyIndexFieldName
    m_strCustomStorageString = oAbsValidationPluginAssoc.CustomStorageString
    ' Create plugin instance here.
    Dim strRuntimeProgID As String = oAbsValidationPluginAssoc.ValidationPlugIn.RuntimeProgID
    Dim oPlugin As IValPluginRuntime
    ' Each association gets its own instance, even when several share a ProgID. InitDB throws if
    ' the ProgID cannot be created or the object does not implement IValPluginRuntime.
    oPlugin = DirectCast(CreateObject(strRuntimeProgID), IValPluginRuntime)
    m_oPlugin = oPlugin
    ' Only the first instance for each ProgID is registered in the shared collection; later
    ' instances are held only by their association.
    If Not g_oPluginColl.ContainsKey(strRuntimeProgID) Then
      g_oPluginColl.Add(strRuntimeProgID, oPlugin)
    End If

  End Sub

  Public ReadOnly Property Name() As String Implements IValPluginRuntimeData.Name
    Get
      Name = m_strName
    End Get
  End Property

  Public ReadOnly Property RuntimeEventsCaught() As Integer _
      Implements IValPluginRuntimeData.RuntimeEventsCaught
    Get
      RuntimeEventsCaught = m_lRuntimeEventsCaught
    End Get
  End Property

  Public ReadOnly Property ProcessOnlyIndexFieldName() As String _
      Implements IValPluginRuntimeData.ProcessOnlyIndexFieldName
    Get
      ProcessOnlyIndexFieldName = m_strProcessOnlyIndexFieldName
    End Get
  End Property

  Public ReadOnly Property CustomStorageString() As String Implements IValPluginData.CustomStorageString
    Get
      CustomStorageString = m_strCustomStorageString
    End Get
  End Property

  Public ReadOnly Property Caller() As DorvolinValPluginRuntimeCaller _
      Implements IValPluginRuntimeData.Caller
    Get
      Caller = m_oDocumentClass.Controller.Caller
    End Get
  End Property

  Public ReadOnly Property IndexFieldName() As String Implements IValPluginRuntimeData.IndexFieldName
    Get
      IndexFieldName = m_oDocumentClass.Controller.IndexField
    End Get
  End Property

  Public ReadOnly Property IndexFields() As IIndexFields _
      Implements IValPluginRuntimeData.IndexFields
    Get
      IndexFields = m_oDocumentClass.IndexFields
    End Get
  End Property

  Public ReadOnly Property SupportsUI() As Boolean Implements IValPluginRuntimeData.SupportsUI
    Get
      SupportsUI = m_oDocumentClass.Controller.SupportsUI
    End Get
  End Property

  Public Property ErrorMessage() As String Implements IValPluginRuntimeData.ErrorMessage
    Get
      ErrorMessage = m_oDocumentClass.Controller.ErrorMessage
    End Get
    Set(ByVal RHS As String)
      ' Writes through to the controller's ErrorMessage, so the last plugin to set it during a
      ' cycle wins.
      m_oDocumentClass.Controller.ErrorMessage = RHS
    End Set
  End Property

  Friend Property Plugin() As IValPluginRuntime
    Get
      Plugin = m_oPlugin
    End Get
    Set(ByVal RHS As IValPluginRuntime)
      m_oPlugin = RHS
    End Set
  End Property

  Public Sub LogError(ByVal Err1 As Integer, _
                      ByVal Err2 As Integer, _
                      ByVal Err3 As Integer, _
                      ByVal ErrorMessage As String, _
                      ByVal CodeModule As String, _
                      ByVal LineNumber As Integer) _
                      Implements IValPluginRuntimeData.LogError, IValPluginData.LogError

    ' Creates a new logger for each call. The fixed leading code, the zero and the two trailing
    ' empty strings are passed as they stand, around the plugin's three error numbers, message,
    ' module and line.
    Dim oLogin As New CAbsLogin
    oLogin.LogError(24, _
                    CodeModule, _
                    LineNumber, 0, Err1, Err2, Err3, _
                    ErrorMessage, String.Empty, String.Empty)

  End Sub

End Class
