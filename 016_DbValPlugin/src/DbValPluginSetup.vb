' Handles setup-time events from the host. It shows the properties dialog, and on publish and
' apply it loads the stored validation in publish mode and reports problems through ReturnMessage.
' Publish reports only connection failures. Apply reports missing tables or columns, then checks
' that the input index field and every mapped field not marked display-only exist, stopping at the
' first missing one.
Option Strict On
Option Explicit On

Imports Galtarix.RENLETEC
Imports Galtarix.ValPMgr
Imports System.Windows.Forms
Imports Galtarix.RENLETEC.Error
Imports System.Runtime.InteropServices
Imports System.Data.Common
Imports System.Data.Odbc

<ClassInterface(ClassInterfaceType.None),
 Guid("AB235C41-9F8A-4324-B5BD-8464FBC6F5B1"),
 ComVisible(True),
 ProgId("DbValPlugin.DbValPluginSetup")>
Public Class DbValPluginSetup
  Implements IValPluginSetup

  ''' <summary>
  ''' Events other than the three listed are ignored.
  ''' </summary>
  Public Sub SetupEvent(ByVal nEventType As DorvolinValPluginSetupEvent, ByVal oSetupData As ValPluginSetupData) Implements IValPluginSetup.SetupEvent
    Select Case nEventType
      Case DorvolinValPluginSetupEvent.DorvolinValPluginSetupShowProperties
        Me.ShowPropertiesDialog(oSetupData)
      Case DorvolinValPluginSetupEvent.DorvolinValPluginSetupPublish
        Me.PublishWarnings(oSetupData)
      Case DorvolinValPluginSetupEvent.DorvolinValPluginSetupOnApply
        Me.PublishErrors(oSetupData)
    End Select
  End Sub

  ''' <summary>
  ''' Only DorvolinException is shown in a message box. Any other exception reaches the caller.
  ''' </summary>
  Private Sub ShowPropertiesDialog(ByRef oSetupData As ValPluginSetupData)
    Try
      Using frm As New DbvProp
        frm.FormShow(oSetupData)
      End Using
    Catch e As DorvolinException
      MessageBox.Show(e.Message,
                      My.Resources.Resources.strDatabaseValidation,
                      MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Try
  End Sub ' ShowPropertiesDialog

  ''' <summary>
  ''' A connection failure is reported as two messages. A missing column or table is ignored here
  ''' because OnApply reports it.
  ''' </summary>
  Private Sub PublishWarnings(ByRef oSetupData As ValPluginSetupData)
    ' Each check loads a fresh validation, disposed by Using, so no state carries over between
    ' setup events.
    Using oValidation As New DbValidation
      oValidation.Mode = ObroViaValMode.ObroViaValModePublish

      Try
        oValidation.Load(oSetupData, True, True)
      Catch e As DbException
        oSetupData.ReturnMessage(My.Resources.Resources.strUnableToConnect)
        oSetupData.ReturnMessage(e.Message)
      Catch e As ColumnNotFoundException
      Catch e As TableNotInDatabaseException
      End Try
    End Using ' oValidation
  End Sub ' PublishWarnings

  Private Sub PublishErrors(ByRef oSetupData As ValPluginSetupData)
    Using oValidation As New DbValidation
      oValidation.Mode = ObroViaValMode.ObroViaValModePublish

      Try
        oValidation.Load(oSetupData, True, True)
      Catch e As DbException
        ' A connection failure returns here without a message; PublishWarnings reports it instead.
        Return
      Catch e As ColumnNotFoundException
        oSetupData.ReturnMessage(My.Resources.Resources.strMissingColumn)
        Return
      Catch e As TableNotInDatabaseException
        ' A missing table reports the same missing-column message.
        oSetupData.ReturnMessage(My.Resources.Resources.strMissingColumn)
        Return
      End Try

      If Me.CheckIndexField(oSetupData, oValidation.InputIndexField) Then
        For Each oMapEntry As DbValColumn In oValidation.LookupTable.Columns.Values
          If Not oMapEntry.DisplayOnly AndAlso
             Not Me.CheckIndexField(oSetupData, oMapEntry.IndexField) Then
            Exit For
          End If
        Next ' oMapEntry
      End If
    End Using ' oValidation
  End Sub

  ''' <summary>
  ''' An empty name counts as present. Otherwise any error raised while reading the definition jumps
  ''' to NoIdxFld, which reports the missing-index-field message and returns False.
  ''' </summary>
  Private Function CheckIndexField(ByVal oSetupData As IValPluginSetupData, _
                           ByVal strIndexField As String) As Boolean

    Dim oIndexFieldDefinition As IIndexFieldDefinition
    Dim strMessage As String

    On Error GoTo NoIdxFld

    If strIndexField <> vbNullString Then
      oIndexFieldDefinition = oSetupData.IndexFieldDefinitions(strIndexField)
    End If

    Return True

NoIdxFld:
    strMessage = My.Resources.Resources.strMissingIndexField
    oSetupData.ReturnMessage(strMessage)
    Return False
  End Function
End Class
