' Holds one document class's index fields and its validation plugin associations, and dispatches
' runtime events and script calls to those plugins. InitDB builds the fields and one
' ValPluginRuntimeData per association, OR-ing their event masks into one union. During each
' dispatch the calling controller is kept in m_oController and cleared in Finally. The data
' objects can therefore reach the caller, current field, UI flag and error message only while a
' plugin call runs.
Imports Galtarix.AbsDB
Imports System.Collections.Generic
Friend Class ValPluginDocumentClass

  Private m_strName As String
  ''' <summary>
  ''' Union of every association's event bits, used by CatchesRuntimeEvent as a quick reject.
  ''' </summary>
  Private m_lRuntimeEventsCaught As Integer
  Private m_oController As ValPluginRuntimeController
  Private m_oIndexFields As IndexFields
  Private m_oDataCollection As List(Of ValPluginRuntimeData)

  Public Sub New()
    m_oDataCollection = New List(Of ValPluginRuntimeData)
  End Sub

  Friend Sub InitDB( _
      ByVal oController As ValPluginRuntimeController, _
      ByRef oAbsDocumentClass As AbsDocumentDef)

    m_oController = Nothing
    m_strName = oAbsDocumentClass.Name
    m_oIndexFields = New IndexFields
    m_oIndexFields.InitDB(oAbsDocumentClass)
    Dim oValidationPluginAssocColl As AbsValidationPlugInAssocColl
    oValidationPluginAssocColl = DirectCast(oAbsDocumentClass.GetValidationPlugInAssocColl( _
      2, CType(1, AbsCollType)), _
      AbsValidationPlugInAssocColl)
    m_lRuntimeEventsCaught = 0
    For Each oValidationPluginAssoc As AbsValidationPlugInAssoc In oValidationPluginAssocColl
      Dim oData As ValPluginRuntimeData
      oData = New ValPluginRuntimeData
      oData.InitDB(Me, oValidationPluginAssoc)
      m_oDataCollection.Add(oData)
      ' Example: associations catching 1 and 4 give 1 Or 4 = 5.
      m_lRuntimeEventsCaught = m_lRuntimeEventsCaught Or oData.RuntimeEventsCaught
    Next
  End Sub

  Public ReadOnly Property Name() As String
    Get
      Name = m_strName
    End Get
  End Property

  Public ReadOnly Property Controller() As ValPluginRuntimeController
    Get
      Controller = m_oController
    End Get
  End Property

  Public ReadOnly Property IndexFields() As IndexFields
    Get
      IndexFields = m_oIndexFields
    End Get
  End Property

  Public ReadOnly Property HasPlugins() As Boolean
    Get
      HasPlugins = (m_oDataCollection.Count > 0)
    End Get
  End Property

  Public Function RuntimeEvent( _
      ByVal oController As ValPluginRuntimeController, _
      ByVal nEventType As DorvolinValPluginRuntimeEvent) As DorvolinValPluginRuntimeResult

    Try
      ' Cleared first so that IndexesChanged afterwards reflects only what this event's plugins
      ' set.
      m_oIndexFields.Changed = False
      For Each oData As ValPluginRuntimeData In m_oDataCollection
        Dim oPlugin As IValPluginRuntime
        oPlugin = oData.Plugin
        m_oController = oController
        ' Plugins run in association order, and the first non-success result is returned at once
        ' without calling the rest. With no associations the loop is skipped and the result is
        ' success.
        RuntimeEvent = oPlugin.RuntimeEvent(nEventType, oData)
        If RuntimeEvent <> DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess Then
          Return RuntimeEvent
        End If
      Next
      RuntimeEvent = DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess
    Finally
      m_oController = Nothing
    End Try

  End Function

  Public Function RuntimeScriptEvent( _
      ByVal oController As ValPluginRuntimeController, _
      ByVal strName As String, _
      ByVal strParam As String) As String

    Try
      m_oIndexFields.Changed = False
      For Each oData As ValPluginRuntimeData In m_oDataCollection
        ' The first association whose name matches, ignoring case, handles the call; "Check"
        ' matches "CHECK".
        If oData.Name.Equals(strName, StringComparison.OrdinalIgnoreCase) Then
          Dim oPlugin As IValPluginRuntime
          oPlugin = oData.Plugin
          m_oController = oController
          Return oPlugin.RuntimeScriptEvent(oData, strParam)
        End If
      Next
      ' Reached when no association has that name; the Finally still clears the controller.
      Throw New ApplicationException( _
        String.Format(My.Resources.ScriptNotFoundError, strName))
    Finally
      m_oController = Nothing
    End Try

  End Function

  Public Function CatchesRuntimeEvent( _
      ByVal oController As ValPluginRuntimeController, _
      ByVal nEventType As DorvolinValPluginRuntimeEvent) As Boolean

    Dim lRuntimeEventType As Integer = CInt(nEventType)

    ' Example: with a union of 5, an event value of 2 gives 2 And 5 = 0, so no association is
    ' scanned.
    If ((lRuntimeEventType And m_lRuntimeEventsCaught) = 0) Then
      Return False
    End If
    For Each oData As ValPluginRuntimeData In m_oDataCollection
      Dim strProcessOnlyIndexFieldName As String
      strProcessOnlyIndexFieldName = oData.ProcessOnlyIndexFieldName
      ' An association qualifies when it catches the event and either has no process-only field or
      ' names the controller's current index field.
      If ((lRuntimeEventType And oData.RuntimeEventsCaught) <> 0) AndAlso _
          (String.IsNullOrEmpty(strProcessOnlyIndexFieldName) Or _
          (strProcessOnlyIndexFieldName = oController.IndexField)) Then
        Return True
      End If
    Next
    Return False

  End Function

  'Intentionally no Dispose()

End Class
