Imports System.Data.Odbc
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Galtarix.AbsDB
Imports Galtarix.ValPMgr
Imports SharePointServer
Imports Xunit

' Parts 028 (validation plug-in manager) and 016 (database lookup plug-in) as the administration and
' validation hosts call them, against ODBC data source DbvLookup (SQLite ODBC driver) made from
' site/Lookup/Customers.sql. The plug-in association is "CustomerLookup" of "Customer Form" (db/028_*.sql).
Public Class DbValPluginTests
    Implements IDisposable

    ''' <summary>
    ''' The document class whose CustomerLookup association every test reads and changes.
    ''' </summary>
    Private Const Doc As String = "Customer Form"
    ''' <summary>
    ''' The admin session is opened only after the lookup database exists. _assoc is its
    ''' association, which tests change directly before each controller reads it.
    ''' </summary>
    Private ReadOnly _session As AbsAdminSessionClass
    Private ReadOnly _assoc As AbsValidationPlugInAssoc
    ''' <summary>
    ''' Keeps every timer WhenShown creates so Dispose releases them all, including any whose form
    ''' never appeared.
    ''' </summary>
    Private ReadOnly _timers As New List(Of Timer)

    Public Sub New()
        Dim site As String = TestSite.Create()
        Dim ini As String = Path.Combine(site, "odbc.ini")
        ' A per-test odbc.ini defines DSN DbvLookup as a SQLite3 database inside the site. ODBCINI
        ' points the driver manager at it before the first connection opens.
        File.WriteAllText(ini, "[DbvLookup]" & vbLf & "Driver=SQLite3" & vbLf & "Database=" & Path.Combine(site, "Lookup", "Lookup.db") & vbLf)
        Environment.SetEnvironmentVariable("ODBCINI", ini)
        Using c As New OdbcConnection("DSN=DbvLookup")
            c.Open()
            ' Lines starting with -- are dropped before splitting on ";". Blank pieces, such as
            ' the one after the last semicolon, are skipped, so each remaining statement runs on
            ' its own.
            Dim sql As String = String.Join(vbLf, File.ReadAllLines(Path.Combine(site, "Lookup", "Customers.sql")).Where(Function(l) Not l.StartsWith("--")))
            For Each statement As String In sql.Split(";"c).Where(Function(s) s.Trim().Length > 0)
                Using command As New OdbcCommand(statement, c)
                    command.ExecuteNonQuery()
                End Using
            Next
        End Using
        _session = New AbsAdminSessionClass()
        _assoc = _session.GetValidationPlugInAssoc(Doc, "CustomerLookup")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each timer As Timer In _timers
            timer.Dispose()
        Next
    End Sub

    ''' <summary>Runs act on the form of that class once its modal loop shows it, as the user would.</summary>
    Private Sub WhenShown(typeName As String, act As Action(Of Form))
        ' A Windows Forms timer ticks on the UI message loop, so it also fires inside a dialog's
        ' modal loop. It must be started before the call that shows the form, because that call
        ' returns only after the form closes.
        Dim timer As New Timer With {.Interval = 50}
        _timers.Add(timer)
        AddHandler timer.Tick, Sub()
                                   ' Matches by type name and visibility. A form not yet visible
                                   ' is passed over, and the next tick retries 50 ms later.
                                   Dim form As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = typeName AndAlso f.Visible)
                                   If form Is Nothing Then Return
                                   ' Stopped before act runs, so act runs only once even if it
                                   ' opens another modal dialog that keeps this tick from
                                   ' returning.
                                   timer.Stop()
                                   act(form)
                               End Sub
        timer.Start()
    End Sub

    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        ' Searches all nested controls and takes the first match. A name that matches nothing
        ' throws IndexOutOfRangeException on the empty result.
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Stored settings as the dialog writes them; columns as "name=index field".</summary>
    Private Shared Function Settings(dsn As String, table As String, match As String, input As String, trigger As Integer, multiple As Integer, ParamArray columns() As String) As String
        ' Trigger and MultipleMatch vary per test, while NoMatch is always 1. AutoFill is true and
        ' NeverOverwrite is false, so a matched row replaces existing field values.
        Dim x As XElement = <DbValidation DatabaseType="2" Connection=<%= dsn %> Workgroup="" UserName="" Password="" ConnectRemotely="false"
                                InputIndexField=<%= input %> AutoFill="true" Trigger=<%= trigger %> NoMatch="1" MultipleMatch=<%= multiple %>
                                NeverOverwrite="false" ApplyToVerification="false" FatalErrorToQC="false" WorkstationCacheEnabled="false"
                                WorkstationCacheResults="100" WorkstationCacheTimeout="60" WorkstationCacheUserDefinedTimeout="-1" ServiceCacheEnabled="false"
                                ServiceCacheResults="100" ServiceCacheTimeout="60" ServiceCacheUserDefinedTimeout="-1" Table=<%= table %> Owner="" MatchColumn=<%= match %>/>
        For Each column As String In columns
            ' "CustNo=" gives an empty IndexField, so that column fills no field. IsNumeric is
            ' true only for names starting with CustNo, marking that match column numeric.
            x.Add(<Column Name=<%= column.Split("="c)(0) %> InternalName="" IndexField=<%= column.Split("="c)(1) %> DisplayOnly="false"
                      IsNumeric=<%= column.StartsWith("CustNo") %> IsDate="false"/>)
        Next
        Return x.ToString()
    End Function

    Private Function SetupController() As ValPluginSetupController
        ' Created through CreateObject by its registered name, as the hosts do, and bound to the
        ' test's admin session and association.
        Dim controller = CType(CreateObject("ValPMgr.ValPluginSetupController"), ValPluginSetupController)
        controller.Session = _session
        controller.Association = _assoc
        Return controller
    End Function

    ''' <summary>The validation host's controller with the document class prepared, the fields set and the plug-ins loaded.</summary>
    Private Function Prepare(ParamArray values() As String) As ValPluginRuntimeController
        Dim controller = CType(CreateObject("ValPMgr.ValPluginRuntimeController"), ValPluginRuntimeController)
        Dim ops As New AbsOpsSessionClass()
        controller.Session = ops
        ' The document class is prepared before any index field value is set and before the load
        ' event fires.
        controller.PrepareDocumentClass(ops.GetDocumentDef(Doc))
        controller.Caller = DorvolinValPluginRuntimeCaller.DorvolinValPlugRuntimeCallerValidation
        controller.SupportsUI = True
        For Each value As String In values
            ' Each "field=text" value is split at "="; for example "CustomerNo=1001" sets
            ' CustomerNo to 1001.
            controller.IndexFieldValue(value.Split("="c)(0)) = value.Split("="c)(1)
        Next
        ' Fires the load event only after checking that the plug-ins ask for it.
        Assert.True(controller.CatchesRuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventLoadValidation))
        controller.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventLoadValidation)
        Return controller
    End Function

    Private Shared Sub Unload(controller As ValPluginRuntimeController)
        controller.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventUnloadValidation)
    End Sub

    Private Shared Function Leave(controller As ValPluginRuntimeController, field As String) As DorvolinValPluginRuntimeResult
        ' The current index field tells PostField which field is being left; the lookup runs only
        ' when that field is the configured input field.
        controller.IndexField = field
        Return controller.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField)
    End Function

    <Fact>
    Public Sub PropertiesDialogStoresAScriptDrivenLookupThatTheScriptCallRuns()
        WhenShown("DbvProp", Sub(form)
                                 ' Index 1 is the database type whose browse button opens the ODBC
                                 ' picker handled below.
                                 Find(Of ComboBox)(form, "cboDatabaseTypes").SelectedIndex = 1
                                 ' Registered before the browse click, because PerformClick blocks
                                 ' in the picker's modal loop until the DialogResult set here
                                 ' closes it.
                                 WhenShown("ODBC", Sub(picker)
                                                       Find(Of ListBox)(picker, "lstDataSources").SelectedItem = "DbvLookup"
                                                       picker.DialogResult = DialogResult.OK
                                                   End Sub)
                                 Find(Of Button)(form, "cmdConnectionBrowse").PerformClick()
                                 Find(Of TabControl)(form, "tabDatabase").SelectedIndex = 1
                                 ' Choosing the input field, table and match column fills the
                                 ' column grid, where City's index field cell is then set to City.
                                 Find(Of ComboBox)(form, "cboIndexFields").Text = "CustomerNo"
                                 Find(Of ComboBox)(form, "cboTables").SelectedItem = "Customers"
                                 Find(Of ComboBox)(form, "cboColumns").SelectedItem = "CustNo"
                                 Dim grid = Find(Of DataGridView)(form, "databaseColumnDataGridView")
                                 grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = "City").Cells(1).Value = "City"
                                 Find(Of RadioButton)(form, "optScriptDriven").Checked = True
                                 Find(Of Button)(form, "cmdOK").PerformClick()
                             End Sub)
        ' An empty result means the dialog stored its settings with no warnings.
        Assert.Empty(SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupShowProperties))

        Dim stored = New AbsAdminSessionClass().GetValidationPlugInAssoc(Doc, "CustomerLookup")
        Dim xml As XElement = XElement.Parse(stored.CustomStorageString)
        ' The script-driven choice stores Trigger 0, unlike the 3 the other tests pass.
        Assert.Equal({"DbvLookup", "Customers", "CustNo", "0"}, {xml.@Connection, xml.@Table, xml.@MatchColumn, xml.@Trigger})
        Assert.Equal("true", xml.<Column>.First(Function(c) c.@Name = "CustNo").@IsNumeric)
        ' IsNumeric and IsDate come from the column types in the database, since the dialog steps
        ' above set neither.
        Assert.Equal("true", xml.<Column>.First(Function(c) c.@Name = "Since").@IsDate)
        ' Script-driven: the host loads the plug-in (and nothing else) so the script finds its settings.
        Assert.Equal(33, stored.RuntimeEventsCaught)
        ' Opened again, the dialog shows the stored lookup.
        Dim shown As String = Nothing
        WhenShown("DbvProp", Sub(form)
                                 shown = Find(Of ComboBox)(form, "cboTables").Text & "." & Find(Of ComboBox)(form, "cboColumns").Text
                                 Find(Of Button)(form, "cmdCancel").PerformClick()
                             End Sub)
        SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupShowProperties)
        Assert.Equal("Customers.CustNo", shown)

        Dim host As ValPluginRuntimeController = Prepare("CustomerNo=1001")
        ' With a script-driven lookup, leaving a field starts nothing; only the script event runs
        ' the lookup.
        Assert.False(host.CatchesRuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField))
        ' The lower-case name still reaches the CustomerLookup plug-in. The result is XML rows,
        ' and the first three Column values belong to customer 1001.
        Dim rows As XElement = XElement.Parse(host.RuntimeScriptEvent("customerlookup", ""))
        Assert.Equal({"1001", "Acme Tools", "Berlin"}, rows...<Column>.Take(3).Select(Function(c) c.Value))
        ' The script's parameter sets settings in place of the stored ones.
        host.IndexFieldValue("CustomerNo") = "Bolt Supplies"
        ' With MatchColumn overridden to Name, the CustomerNo value "Bolt Supplies" is matched
        ' against names and finds customer 1002.
        rows = XElement.Parse(host.RuntimeScriptEvent("CustomerLookup", "<DbValidation MatchColumn=""Name""/>"))
        Assert.Equal("1002", rows...<Column>.First().Value)
        Unload(host)
    End Sub

    <Fact>
    Public Sub PublishReportsAnUnreachableDatabaseAndAMissingColumnOrTable()
        ' Never set up: nothing to check.
        _assoc.CustomStorageString = ""
        ' Empty settings give no warnings on either publish or apply.
        Assert.Empty(SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupPublish))
        Assert.Empty(SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupOnApply))

        _assoc.CustomStorageString = Settings("Nowhere", "Customers", "CustNo", "CustomerNo", 3, 1, "CustNo=", "City=City")
        ' With an unreachable DSN, publish gives two warnings with the connection failure first,
        ' while OnApply stays silent.
        Dim warnings = SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupPublish)
        Assert.Equal(2, warnings.Count)
        Assert.Equal("Unable to connect to the validation database.", warnings(0))
        Assert.Empty(SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupOnApply))

        _assoc.CustomStorageString = Settings("DbvLookup", "Customers", "CustNo", "CustomerNo", 3, 1, "CustNo=", "Region=City")
        ' The database answers, so publish is quiet; OnApply then finds that column Region is
        ' absent from Customers.
        Assert.Empty(SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupPublish))
        Assert.Equal({"A column used by this database validation is missing from the database table."},
                     SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupOnApply))

        _assoc.CustomStorageString = Settings("DbvLookup", "Vendors", "VendNo", "CustomerNo", 3, 1, "VendNo=", "Town=City")
        ' A table that does not exist at all yields the same column message.
        Assert.Empty(SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupPublish))
        Assert.Equal({"A column used by this database validation is missing from the database table."},
                     SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupOnApply))

        _assoc.CustomStorageString = Settings("DbvLookup", "Customers", "CustNo", "CustomerNo", 3, 1, "CustNo=", "City=Town")
        ' The database side is sound here, but index field Town is not in the document class.
        Assert.Equal({"An index field used by this database validation is missing from the document class."},
                     SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupOnApply))
    End Sub

    <Fact>
    Public Sub LeavingTheFieldFillsTheMappedFieldsOrStaysWhenNothingMatches()
        _assoc.CustomStorageString = Settings("DbvLookup", "Customers", "CustNo", "CustomerNo", 3, 1, "CustNo=", "Name=CustomerName", "City=City")
        ' With this value the plug-in catches PostField but not PreField, as the asserts below
        ' show.
        _assoc.RuntimeEventsCaught = 41
        Dim host As ValPluginRuntimeController = Prepare("CustomerNo=1002", "City=Rome")
        Assert.True(host.CatchesRuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField))
        Assert.False(host.CatchesRuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPreField))
        ' 1002 matches, so CustomerName and City are filled and City's "Rome" is overwritten.
        Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess, Leave(host, "CustomerNo"))
        Assert.True(host.IndexesChanged)
        Assert.Equal({"Bolt Supplies", "Paris"}, {host.IndexFieldValue("CustomerName"), host.IndexFieldValue("City")})
        ' Leaving another field looks nothing up.
        host.IndexFieldValue("CustomerNo") = "9999"
        ' City is not the input field, so nothing is looked up, and the result is success even
        ' though 9999 matches no row.
        Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess, Leave(host, "City"))
        ' Because NoMatch is 1, a miss is a failure whose message names the match column, and the
        ' fields filled earlier stay as they were.
        Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeFailure, Leave(host, "CustomerNo"))
        Assert.Equal("No record matches the value of ""CustNo"".", host.ErrorMessage)
        Assert.Equal("Paris", host.IndexFieldValue("City"))
        ' A value that is no number for the numeric match column: the error box, then the field stays.
        Dim errorShown As Boolean
        ' Cancelling the error box closes it, and leaving the field still fails.
        WhenShown("DbvError", Sub(form)
                                  errorShown = True
                                  form.DialogResult = DialogResult.Cancel
                              End Sub)
        host.IndexFieldValue("CustomerNo") = "abc"
        Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeFailure, Leave(host, "CustomerNo"))
        Assert.True(errorShown)
        ' A script event naming no loaded plug-in throws.
        Assert.Throws(Of ApplicationException)(Function() host.RuntimeScriptEvent("Other", ""))
        Unload(host)
        ' A number is written in the workstation's regional format, whatever the language of its interface.
        _assoc.CustomStorageString = Settings("DbvLookup", "Customers", "CustNo", "CustomerNo", 3, 1, "CustNo=", "Balance=City")
        ' Both cultures are saved here and restored in Finally, so later tests on this thread are
        ' unaffected even if an assert fails.
        Dim cultures = {Threading.Thread.CurrentThread.CurrentCulture, Threading.Thread.CurrentThread.CurrentUICulture}
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
        Try
            host = Prepare("CustomerNo=1001")
            Leave(host, "CustomerNo")
            ' Balance is written with the de-DE decimal comma despite the en-US interface.
            Assert.Equal("1234,5", host.IndexFieldValue("City"))
            Unload(host)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultures(0)
            Threading.Thread.CurrentThread.CurrentUICulture = cultures(1)
        End Try
        ' A plug-in limited to one index field catches events only while that field is current.
        _assoc.ProcessOnlyIndexFieldName = "City"
        ' A fresh controller with only the document class prepared. Whether PostField is caught
        ' follows the current IndexField.
        host = CType(CreateObject("ValPMgr.ValPluginRuntimeController"), ValPluginRuntimeController)
        host.PrepareDocumentClass(New AbsOpsSessionClass().GetDocumentDef(Doc))
        host.IndexField = "CustomerNo"
        Assert.False(host.CatchesRuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField))
        host.IndexField = "City"
        Assert.True(host.CatchesRuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField))
    End Sub

    <Fact>
    Public Sub SeveralMatchingRowsStayContinueOrLetTheOperatorChoose()
        ' The same lookup is run with MultipleMatch 1, 2 and 3, and the name Smith matches more
        ' than one contact.
        For Each multiple As Integer In {1, 2, 3}
            _assoc.CustomStorageString = Settings("DbvLookup", "Contacts", "Name", "CustomerName", 3, multiple, "Name=", "Phone=City", "CustNo=CustomerNo")
            _assoc.RuntimeEventsCaught = 41
            Dim host As ValPluginRuntimeController = Prepare("CustomerName=Smith", "City=none")
            ' The dialog appears only when MultipleMatch lets the operator choose; the handler
            ' picks the second row.
            WhenShown("DbvMulti", Sub(form)
                                      Dim grid = form.Controls.OfType(Of DataGridView)().First()
                                      grid.CurrentCell = grid.Rows(1).Cells(0)
                                      form.DialogResult = DialogResult.OK
                                  End Sub)
            Dim result = Leave(host, "CustomerName")
            Select Case multiple
                Case 1
                    ' MultipleMatch 1 makes several matches a failure naming the match column.
                    Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeFailure, result)
                    Assert.Equal("More than one record matches the value of ""Name"".", host.ErrorMessage)
                Case 2
                    Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess, result)
                    ' MultipleMatch 2 succeeds but fills nothing, so City keeps "none".
                    Assert.Equal("none", host.IndexFieldValue("City"))
                Case 3
                    Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess, result)
                    ' MultipleMatch 3 fills from the chosen row: Phone into City and CustNo into
                    ' CustomerNo.
                    Assert.Equal({"555-0199", "1002"}, {host.IndexFieldValue("City"), host.IndexFieldValue("CustomerNo")})
            End Select
            Unload(host)
        Next
    End Sub
    <Fact>
    Public Sub SharePointListLookupFillsTheFieldsThroughTheServer()
        Dim model As SiteModel = SiteModel.Load(Path.Combine(TestSite.RepoRoot, "stubs", "SharePointServer", "SharePointSiteModel.xml"))
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        ' Binding to port 0 lets the system pick a free port. The probe is stopped so the server
        ' can bind that port.
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Using server As New Server(model, port)
            Dim stored As XElement = XElement.Parse(Settings(server.Url & "/", "Customers", "Title", "CustomerName", 3, 1, "Title=City"))
            ' Type 3, with the server URL as the connection, sends the lookup through the server.
            ' The column's InternalName Title names the list field to read.
            stored.@DatabaseType = "3"
            stored.<Column>.First().@InternalName = "Title"
            _assoc.CustomStorageString = stored.ToString()
            _assoc.RuntimeEventsCaught = 41
            ' OnApply gives no warnings when the list and the mapped fields exist.
            Assert.Empty(SetupController().SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPluginSetupOnApply))

            Dim host As ValPluginRuntimeController = Prepare("CustomerName=Globex")
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeSuccess, Leave(host, "CustomerName"))
            ' Globex matches one item, whose Title is copied into City.
            Assert.Equal("Globex", host.IndexFieldValue("City"))
            host.IndexFieldValue("CustomerName") = "Umbrella"
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeFailure, Leave(host, "CustomerName"))
            ' Umbrella matches more than one item, and MultipleMatch 1 makes that a failure.
            Assert.Equal("More than one record matches the value of ""Title"".", host.ErrorMessage)
            Unload(host)
        End Using
    End Sub
End Class
