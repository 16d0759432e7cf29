' Receives validation events from the host through COM, loads a DbValidation configuration on the
' load event, and on document or field pre- and post-process events looks up the current input
' index field value through the shared g_oLookup manager. The XML reply is parsed into a DataTable
' whose columns are all strings. The row count then decides the path: no-match handling for none,
' filling the mapped index fields for one, and multiple-match handling for more. Every event call
' overwrites m_oRuntimeData and m_lEventType, and the helper methods then read them, so the
' helpers depend on running inside an event. Unload clears the lookup connection cache and
' disposes the validation.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports Galtarix.RENLETEC
Imports Galtarix.RENLETEC.Error
Imports Galtarix.DBLookup
Imports Galtarix.ValPMgr
Imports Galtarix.RENLETEC.Xml

''' <summary>
''' It is the class which will be called by the runtime to do the lookup to
''' fill values for more indexfields.  It implements the runtime plugin interface IValPluginRuntime
''' SDK interface.
''' </summary>
'''
''' <remarks></remarks>
<ProgId("DbValPlugin.DbValPluginRuntime"),
    ComVisible(True),
    ClassInterface(ClassInterfaceType.None),
    Guid("75663bdc-4656-426e-9171-cc968cff8123")>
Public Class DbValPluginRuntime
  Implements IValPluginRuntime
  Implements IDisposable
  ''' <summary>
  ''' Host data for the event being handled. It is replaced at the start of every RuntimeEvent and
  ''' RuntimeScriptEvent call.
  ''' </summary>
  Dim m_oRuntimeData As ValPluginRuntimeData
  ''' <summary>
  ''' Configuration filled in by LoadValidation. Later events read its trigger, input field, column
  ''' mappings and match behaviours from it. It is disposed on unload.
  ''' </summary>
  Dim m_oValidation As New DbValidation
  ''' <summary>
  ''' Event currently being processed. ValidationApplies chooses which trigger check to make from
  ''' this value.
  ''' </summary>
  Dim m_lEventType As DorvolinValPluginRuntimeEvent
  Private m_strMatchColumn As String

  ''' <summary>
  ''' Dispatches on the event type inside a loop, so a failed event can run again when the user
  ''' picks Retry in the error dialog. All four pre- and post-process events go through
  ''' DoDatabaseValidation, while the edit event and unknown events succeed at once.
  ''' </summary>
  Private Function rtimePlugin_RuntimeEvent(ByVal nEventType As DorvolinValPluginRuntimeEvent, ByVal oRuntimeData As ValPluginRuntimeData) As DorvolinValPluginRuntimeResult Implements IValPluginRuntime.RuntimeEvent
    Dim runtimeResult As DorvolinValPluginRuntimeResult

    m_oRuntimeData = oRuntimeData
    m_lEventType = nEventType

    ' The loop repeats only through Continue Do in the catch block. A normal pass returns from
    ' inside Try.
    Do
      Try
        runtimeResult = Nothing

        Select Case nEventType
          Case DorvolinValPluginRuntimeEvent.DorvolinValPluginEventLoadValidation
            runtimeResult = LoadValidation()
          Case DorvolinValPluginRuntimeEvent.DorvolinValPluginEventUnloadValidation
            runtimeResult = UnloadValidation()
          Case DorvolinValPluginRuntimeEvent.DorvolinValPluginEventDataPreProcess
            runtimeResult = DoDatabaseValidation()
          Case DorvolinValPluginRuntimeEvent.DorvolinValPluginEventFieldPreProcess
            runtimeResult = DoDatabaseValidation()
          Case DorvolinValPluginRuntimeEvent.DorvolinValPluginEventFieldPostProcess
            runtimeResult = DoDatabaseValidation()
          Case DorvolinValPluginRuntimeEvent.DorvolinValPluginEventDataPostProcess
            runtimeResult = DoDatabaseValidation()
          Case DorvolinValPluginRuntimeEvent.DorvolinValPluginEventEdit
            runtimeResult = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess
          Case Else
            runtimeResult = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess
        End Select

        Return runtimeResult
      Catch ex As Exception
        ' The user sees the exception text by default. When that text names the OLE DB provider
        ' checked for here, it is replaced by a resource message with its product tokens filled
        ' in.
        Dim strMessage As String = ex.Message
        If ex.Message.Contains("Microsoft.ACE.OLEDB.12.0") Then
          strMessage = My.Resources.Resources.strAccess2010Missing
          strMessage = Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens(strMessage)
        End If

        ' The error dialog appears for every exception before any result is decided. Retry reruns
        ' the whole event with the same runtime data.
        Dim oError As New DbvError(m_oRuntimeData.Name, strMessage, True)

        If oError.ShowDialog() = DialogResult.Retry Then
          Continue Do
        End If

        ' Format errors, overflows and ODBC errors carrying one of the listed codes are handled as
        ' data problems. They are rethrown when FatalErrorToQC is set. With Continue they succeed
        ' without a further message, and with any other no-match setting they fail.
        If TypeOf ex Is FormatException OrElse
          TypeOf ex Is OverflowException OrElse
          (TypeOf ex Is System.Data.Odbc.OdbcException AndAlso
           ((ex.Message.Contains("CLI0111E")) OrElse
           (ex.Message.Contains("CLI0112E")) OrElse
           (ex.Message.Contains("CLI0113E")) OrElse
           (ex.Message.Contains("CLI0114E")) OrElse
           (ex.Message.Contains("SQL0420N")))) Then

          If m_oValidation Is Nothing OrElse
             m_oValidation.FatalErrorToQC Then
            Throw
          ElseIf m_oValidation.NoMatchBehavior =
              ObroViaValNoMatch.ObroViaValNoMatchContinue Then
            Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess
          Else
            Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeFailure
          End If
        End If

        ' Any other exception is rethrown when FatalErrorToQC is set or the no-match setting is
        ' RemainOnField. With Continue a lookup-failure box is shown and the event still succeeds;
        ' otherwise it fails. For example, an OverflowException under Continue returns Success
        ' quietly, while an InvalidOperationException under the same setting shows the box first.
        If m_oValidation Is Nothing OrElse
           m_oValidation.FatalErrorToQC OrElse
           m_oValidation.NoMatchBehavior =
           ObroViaValNoMatch.ObroViaValNoMatchRemainOnField Then
          Throw
        ElseIf m_oValidation.NoMatchBehavior =
            ObroViaValNoMatch.ObroViaValNoMatchContinue Then
          MessageBox.Show(My.Resources.Resources.strLookupFailure,
                          My.Resources.Resources.strDatabaseValidation,
                          MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess
        Else
          Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeFailure
        End If
      End Try
      Exit Do
    Loop
  End Function

  ''' <summary>
  ''' Runs a lookup on demand for a script. It uses the input index field's current value, or an
  ''' empty string when no input field is set, and a runtime parameter built by UpdateRuntimeParam
  ''' from the stored settings and strParam. Because strReturnXML goes ByRef through
  ''' XMLStringToDataTable, the XML returned already has its dates and numbers rewritten as
  ''' current-culture text.
  ''' </summary>
  Private Function RuntimeScriptEvent(ByVal oRuntimeData As Galtarix.ValPMgr.ValPluginRuntimeData, ByVal strParam As String) As String Implements IValPluginRuntime.RuntimeScriptEvent

    Dim strReturnXML As String = String.Empty
    Dim dtLookupTbl As DataTable
    Dim strRuntimeParam As String
    Dim strInpTXTValue As String

    m_oRuntimeData = oRuntimeData
    ' Recorded like the other events. If ValidationApplies ran with this value, it would raise its
    ' invalid-trigger error.
    m_lEventType = DorvolinValPluginRuntimeEvent.DorvolinValPluginEventRuntimeScript

    If String.IsNullOrEmpty(m_oValidation.InputIndexField) Then
      strInpTXTValue = ""
    Else
      strInpTXTValue = m_oRuntimeData.IndexFields(m_oValidation.InputIndexField).Value
    End If

    ' The lookup manager is shared across the module and created on first use. Init(False) runs
    ' before every lookup.
    If g_oLookup Is Nothing Then g_oLookup = New Galtarix.DBLookup.DBLookupMgr()
    g_oLookup.Init(False)

    strRuntimeParam = m_oValidation.UpdateRuntimeParam(m_oRuntimeData.CustomStorageString, strParam)

    strReturnXML = g_oLookup.Lookup(strRuntimeParam, strInpTXTValue)

    dtLookupTbl = New DataTable()
    ' An empty reply leaves both the table and the returned XML empty.
    If Len(strReturnXML) > 0 Then
      dtLookupTbl = XMLStringToDataTable(strReturnXML)
    End If
    Return strReturnXML
  End Function

  ''' <summary>
  ''' The result is Failure by default. It becomes Success when the validation does not apply to
  ''' this caller and event, or when DoDatabaseLookup returns True.
  ''' </summary>
  Public Function DoDatabaseValidation() _
     As DorvolinValPluginRuntimeResult

    Dim lngDbLookupError As Integer
    Dim strSilentMessage As String = String.Empty

    'This is the default return value
    Dim runtimeResult As DorvolinValPluginRuntimeResult
    runtimeResult = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeFailure

    If Me.ValidationApplies Then

      If Me.DoDatabaseLookup(lngDbLookupError) Then
        runtimeResult = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess
      End If

    Else
      runtimeResult = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess
    End If

    DoDatabaseValidation = runtimeResult
  End Function

  ''' <summary>
  ''' Sets runtime mode and the name before Load reads the host data. Any exception thrown by Load
  ''' reaches the catch block in RuntimeEvent, where the user can retry.
  ''' </summary>
  Public Function LoadValidation() As DorvolinValPluginRuntimeResult
    m_oValidation.Mode = ObroViaValMode.ObroViaValModeRuntime
    m_oValidation.Name = m_oRuntimeData.Name

    m_oValidation.Load(m_oRuntimeData, False, False)

    ' Must start successfully.
    Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess
  End Function

  ''' <summary>
  ''' Sends the ClearConnectionCache command through the ordinary Lookup call, then disposes this
  ''' object's validation. g_oLookup itself stays allocated for any later instance.
  ''' </summary>
  Public Function UnloadValidation() As DorvolinValPluginRuntimeResult

    If g_oLookup IsNot Nothing Then
      g_oLookup.Lookup("ClearConnectionCache", "")
    End If

    Me.Dispose()

    Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess

  End Function

  ''' <summary>
  ''' Returns False for a verification caller unless ApplyToVerification is set. Document events
  ''' need only the matching document trigger, but field events also need the current index field to
  ''' be the input field. For example, FieldPostProcess on field "X", with trigger FieldPostProcess
  ''' and input field "Y", returns False. Any other event raises the invalid-trigger error.
  ''' </summary>
  Function ValidationApplies() As Boolean
    Dim booMatchInputIndexField As Boolean

    If Not m_oValidation.ApplyToVerification And
        m_oRuntimeData.Caller = DorvolinValPluginRuntimeCaller.DorvolinValPluginCallerVerification Then
      Return False
    End If

    booMatchInputIndexField = m_oRuntimeData.IndexFieldName = m_oValidation.InputIndexField

    Select Case m_lEventType
      Case DorvolinValPluginRuntimeEvent.DorvolinValPluginEventDataPreProcess
        Return m_oValidation.Trigger = ObroViaValTrigger.ObroViaValDocumentPreProcess

      Case DorvolinValPluginRuntimeEvent.DorvolinValPluginEventDataPostProcess
        Return m_oValidation.Trigger = ObroViaValTrigger.ObroViaValDocumentPostProcess

      Case DorvolinValPluginRuntimeEvent.DorvolinValPluginEventFieldPreProcess
        Return m_oValidation.Trigger = ObroViaValTrigger.ObroViaValFieldPreProcess And booMatchInputIndexField

      Case DorvolinValPluginRuntimeEvent.DorvolinValPluginEventFieldPostProcess
        Return m_oValidation.Trigger = ObroViaValTrigger.ObroViaValFieldPostProcess And booMatchInputIndexField

      Case Else
        Err.Raise(ObroViaValResource.ObroViaValErrInvalidTrigger)
    End Select
  End Function ' Function ValidationApplies() As Boolean

  ''' <summary>
  ''' Looks up the input field's value, using the stored custom storage string as the query
  ''' settings, and parses the XML reply. Zero rows go to HandleNoMatch and more than one to
  ''' HandleMultipleMatch. Exactly one row fills the mapped index fields and returns True. The input
  ''' field must exist in IndexFields.
  ''' </summary>
  Function DoDatabaseLookup(ByRef lngCustomError As Integer) As Boolean
    Dim strInpTXTValue As String
    Dim dtLookupTbl As DataTable
    Dim strXMLString As String

    'Get input text (Index field value)
    strInpTXTValue = m_oRuntimeData.IndexFields(m_oValidation.InputIndexField).Value

    If g_oLookup Is Nothing Then g_oLookup = New Galtarix.DBLookup.DBLookupMgr()

    g_oLookup.Init(False)

    strXMLString = g_oLookup.Lookup(m_oRuntimeData.CustomStorageString, strInpTXTValue)

    dtLookupTbl = New DataTable()
    If Len(strXMLString) > 0 Then
      dtLookupTbl = XMLStringToDataTable(strXMLString)
    End If

    If dtLookupTbl.Rows.Count = 0 Then
      Return HandleNoMatch()
    ElseIf dtLookupTbl.Rows.Count > 1 Then
      Return HandleMultipleMatch(dtLookupTbl)
    Else
      FillIndexFields(dtLookupTbl.Rows(0))
      Return True
    End If

  End Function

  ''' <summary>
  ''' RemainOnField sets the host error message, formatted with the match column, and returns False
  ''' so the event fails. Continue returns True and leaves the fields unchanged. Any other setting,
  ''' None included, throws.
  ''' </summary>
  Private Function HandleNoMatch() As Boolean
    Select Case m_oValidation.NoMatchBehavior
      Case ObroViaValNoMatch.ObroViaValNoMatchRemainOnField
        m_oRuntimeData.ErrorMessage = _
           String.Format(My.Resources.Resources.strNoMatch, m_oValidation.LookupTable.MatchColumn)

        Return False
      Case ObroViaValNoMatch.ObroViaValNoMatchContinue
        Return True

      Case Else
        Throw (New InvalidNoMatchBehaviorException())
    End Select
  End Function ' Private Function HandleNoMatch() As Boolean

  ''' <summary>
  ''' Choose shows the rows in a picker and fills the fields from the chosen row, returning False if
  ''' the user cancels. RemainOnField sets an error message and fails. Continue succeeds without
  ''' filling anything, and any other setting throws.
  ''' </summary>
  Private Function HandleMultipleMatch(ByVal dataTable As DataTable) As Boolean

    Dim objSilentMsg As String
    Dim frmMulti As DbvMulti


    Select Case m_oValidation.MultipleMatchBehavior
      Case ObroViaValMultipleMatch.ObroViaValMultipleMatchChoose
        frmMulti = New DbvMulti()

        ' Column names are passed in the order of the Columns dictionary's values.
        Dim columnNames() As String = m_oValidation.LookupTable.Columns.Values.Select(Function(c) c.Name).ToArray

        If (frmMulti.ShowForm(m_oValidation.Name, dataTable, columnNames) = DialogResult.OK) Then
          Me.FillIndexFields(frmMulti.SelectedRow)
          Return True
        Else
          objSilentMsg = My.Resources.Resources.strUserCancel
          Return False
        End If

      Case ObroViaValMultipleMatch.ObroViaValMultipleMatchRemainOnField
        m_oRuntimeData.ErrorMessage = _
           String.Format(My.Resources.Resources.strMultipleMatch, m_oValidation.LookupTable.MatchColumn)

        Return False
      Case ObroViaValMultipleMatch.ObroViaValMultipleMatchContinue
        Return True
        ' We got past all the traps in Load Validation; so we should never get here.
      Case Else
        Throw (New InvalidMultipleMatchBehaviorException())
    End Select

  End Function

  ''' <summary>
  ''' Copies each mapped column of the row into its index field and sets confidence to 100. A
  ''' missing index field or column is rethrown as the plugin's own exception, with the original
  ''' kept as the inner exception. The column is found by InternalName when that is set, otherwise
  ''' by Name.
  ''' </summary>
  Public Sub FillIndexFields(ByVal dataRow As DataRow)

    'Update Index fields with values retrieved from the database
    For Each oMapEntry As DbValColumn In m_oValidation.LookupTable.Columns.Values
      Dim strColumnName As String
      Dim oIndexFieldProperty As IIndexField
      Dim strColumnText As String

      If oMapEntry.IsMapped = False Then
        Continue For
      End If

      Try

        oIndexFieldProperty = m_oRuntimeData.IndexFields(oMapEntry.IndexField)

      Catch ex As Exception
        Throw (New IndexFieldNotFoundException(Nothing, oMapEntry.IndexField, ex))
      End Try

      strColumnText = String.Empty

      Try

        If String.IsNullOrEmpty(oMapEntry.InternalName) Then
          strColumnName = oMapEntry.Name
        Else
          strColumnName = oMapEntry.InternalName
        End If

        Dim columnValue As Object = dataRow(strColumnName)
        If Not IsDBNull(columnValue) Then
          ' The CType to String suits tables built by XMLStringToDataTable, which hold only string
          ' columns. DBNull leaves the text empty.
          strColumnText = CType(columnValue, String)
        End If
      Catch ex As ArgumentException
        Throw (New ColumnNotFoundException(Nothing, oMapEntry.Name, ex))
      End Try

      ' With NeverOverwrite set, only empty fields are written. Otherwise every mapped field is
      ' overwritten, even with an empty string. Or evaluates both sides, so the field's Value is
      ' read in either case.
      If Not m_oValidation.NeverOverwrite _
         Or String.IsNullOrEmpty(oIndexFieldProperty.Value) Then
        oIndexFieldProperty.Value = strColumnText
        oIndexFieldProperty.Confidence = 100
      End If
    Next oMapEntry
  End Sub

  ''' <summary>
  ''' Builds a table whose columns come from the first Row's Columns element, all typed String, then
  ''' adds one row for each Rows/Row and sets cells by each Column's Name attribute. Dates and
  ''' Double, Single or Decimal values are rewritten as current-culture text, both in the cell and
  ''' in the XML. strXML is then replaced with the rewritten XML.
  ''' </summary>
  Private Function XMLStringToDataTable(ByRef strXML As String) As DataTable
    Dim objDataTable As New DataTable
    Dim objXMLDoc As New DataElement
    Dim objDataColumns, objRows As List(Of DataElement)
    Dim objColume, objColumsRow, obRow As DataElement
    Dim strColName, strDBDataType As String
    Dim dtTemp As DateTime
    Dim objdrow As DataRow
    Dim dblNumber As Double

    objXMLDoc.SetXmlString(strXML)

    Dim strPath = "Rows"
    Dim objRowsData As DataElement = objXMLDoc.FindSingleChildElementByName(strPath)

    strPath = "Row/Columns"
    ' Column names come only from the first row. A later row holding a Column name not defined
    ' there throws when its cell is set.
    objColumsRow = objRowsData.FindSingleChildElementByName(strPath)
    objDataColumns = objColumsRow.FindAllChildElementsByName("Column")
    For Each objColume In objDataColumns
      strColName = objColume.GetStringAttribute("Name", String.Empty)
      objDataTable.Columns.Add(strColName, GetType(String))
    Next

    objRows = objXMLDoc.FindAllChildElementsByName("Rows/Row")

    For Each obRow In objRows
      objDataColumns = obRow.FindAllChildElementsByName("Columns/Column")
      objdrow = objDataTable.NewRow()
      For Each objColume In objDataColumns
        strColName = objColume.GetStringAttribute("Name", String.Empty)
        strDBDataType = objColume.GetStringAttribute("DBDataType", String.Empty)

        If Len(objColume.ElementText) > 0 Then
          If strDBDataType = "System.DateTime" Then
            ' CDate parses with the current culture, and CStr writes the date back in
            ' current-culture form.
            dtTemp = CDate(objColume.ElementText)
            Dim strDateString = CStr(dtTemp)
            objdrow.Item(strColName) = strDateString
            objColume.ElementText = strDateString
          ElseIf strDBDataType = "System.Double" Or
              strDBDataType = "System.Single" Or
              strDBDataType = "System.Decimal" Then

            dblNumber = 0

            ' The invariant parse comes first, so "1234.5" reads as a decimal even where a comma
            ' is the decimal separator; under a German culture it becomes "1234,5". The
            ' current-culture parse is the fallback, and text that fails both is kept unchanged.
            If Double.TryParse(objColume.ElementText, System.Globalization.NumberStyles.Number,
                               System.Globalization.CultureInfo.InvariantCulture.NumberFormat,
                               dblNumber) Then

              objdrow.Item(strColName) = dblNumber.ToString(
                System.Globalization.CultureInfo.CurrentCulture.NumberFormat)
              objColume.ElementText = dblNumber.ToString(
                System.Globalization.CultureInfo.CurrentCulture.NumberFormat)

            ElseIf Double.TryParse(objColume.ElementText, dblNumber) Then
              objdrow.Item(strColName) = dblNumber.ToString(
                System.Globalization.CultureInfo.CurrentCulture.NumberFormat)
              objColume.ElementText = dblNumber.ToString(
                System.Globalization.CultureInfo.CurrentCulture.NumberFormat)

            Else
              objdrow.Item(strColName) = objColume.ElementText
            End If
          Else
            objdrow.Item(strColName) = objColume.ElementText

          End If
        Else
            ' Empty elements stay empty strings whatever their data type.
            objdrow.Item(strColName) = objColume.ElementText
        End If

      Next
      objDataTable.Rows.Add(objdrow)
    Next
    strXML = objXMLDoc.GetXmlString

    Return objDataTable
  End Function

  '-------------------
  ' IDisposable
  '-------------------
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Disposes only the validation. The shared lookup manager is left as it is.
    m_oValidation.Dispose()
  End Sub

End Class
