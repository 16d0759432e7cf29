Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Galtarix.IKdoLib
Imports Galtarix.SharePoint.ConnectorInterface.Validation
Imports Microsoft.Win32
Imports SharePointServer
Imports Xunit

' Part 046, loaded as the administration module loads it (the registered plug-in assembly), against the
' SharePoint server stand-in.
Public Class SharePointValidationTests
    Implements IDisposable

    ''' <summary>
    ''' A new model per test keeps changes such as the added Marketing choice out of other tests.
    ''' </summary>
    Private ReadOnly _model As SiteModel = SiteModel.Load(IO.Path.Combine(TestSite.RepoRoot, "stubs", "SharePointServer", "SharePointSiteModel.xml"))
    Private ReadOnly _server As Server
    ''' <summary>
    ''' The per-test site folder holds the Config\ACConfig.xml that the substitution test edits.
    ''' </summary>
    Private ReadOnly _site As String = TestSite.Create()
    Private ReadOnly _factory As IFieldFactory
    Private ReadOnly _url As String

    Public Sub New()
        SharePointConnectorUITests.NoFormsContext()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        _server = New Server(_model, port)
        _url = _server.Url & "/"
        ' The plug-in is located through the registry value as the administration module does it.
        ' The key must exist; otherwise key is Nothing and GetValue throws.
        Using key = Registry.LocalMachine.OpenSubKey("Software\Galtarix Image Products\Validation Plugins\SharePoint")
            Dim plugIn = Assembly.LoadFrom(CStr(key.GetValue("Assembly")))
            ' The first type in the assembly assignable to IFieldFactory is created with its
            ' parameterless constructor; First throws if there is none.
            _factory = CType(Activator.CreateInstance(plugIn.GetTypes().First(Function(t) GetType(IFieldFactory).IsAssignableFrom(t))), IFieldFactory)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Dispose()
    End Sub

    Private Shared Function Member(field As IExternalField, name As String) As String
        ' Finds the member by local name alone, ignoring namespaces, and takes the first element
        ' of that name anywhere in the field's XML.
        Return XElement.Parse(field.ToXml()).Descendants().First(Function(e) e.Name.LocalName = name).Value
    End Function

    ''' <summary>Runs act on the shown form whose class name contains typeName, from the modal loop.</summary>
    Private Shared Sub WhenShown(typeName As String, act As Action(Of Form))
        ' This is the Windows Forms timer, so Tick runs on the UI thread inside the message loop
        ' that a blocking ShowDialog keeps pumping; that is how act reaches a modal dialog.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name.Contains(typeName))
                                   If form Is Nothing Then Return
                                   ' The timer is stopped before act runs, so act runs once, and a
                                   ' WhenShown registered inside act starts its own timer.
                                   timer.Stop()
                                   act(form)
                               End Sub
        timer.Start()
    End Sub

    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        ' Searches all nested controls; indexing the empty result throws if no control has that
        ' name.
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    ' 046a: URL, login, the column picked in the tree, OK.
    <Fact>
    Public Sub CreateDialogGivesTheColumnPickedInTheTree()
        ' Scheduled before ShowCreateDialog, because that call blocks until the dialog closes.
        WhenShown("SelectColumn", Sub(dialog)
                                      Find(Of TextBox)(dialog, "txtUrl").Text = _url
                                      Find(Of Button)(dialog, "btnLogin").PerformClick()
                                      Dim tree = Find(Of TreeView)(dialog, "spTreeView")
                                      ' Selecting each node in turn loads its children, so the
                                      ' "Documents" and "Region" nodes exist when they are looked
                                      ' up.
                                      tree.SelectedNode = tree.Nodes(0)
                                      tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Documents")
                                      tree.SelectedNode = tree.SelectedNode.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Region")
                                      Find(Of Button)(dialog, "btnOk").PerformClick()
                                  End Sub)
        Dim field = _factory.ShowCreateDialog()
        Assert.Equal("Region", field.Name)
        Assert.True(field.MultiValue)
        Assert.Equal(_url, field.TargetUrl)
        Assert.Equal("Documents", Member(field, "LibraryDisplayName"))
    End Sub

    ' 046b: the column named by its display name; what its type allows; a missing column fails.
    <Fact>
    Public Sub CreateFindsTheColumnSilently()
        Dim department = _factory.Create(_url, "Documents", "Department")
        ' These are the values expected for the Department choice column: single value, drop-down,
        ' no fill-in, Width 25000 and SqlType 12.
        Assert.Equal({False, True, False}, {department.MultiValue, CBool(department.SupportsDropdown), department.AllowsFillIn})
        Assert.Equal({25000, 12}, {CInt(department.Width), CInt(department.SqlType)})
        Dim keywords = _factory.Create(_url, "Documents", "Enterprise Keywords")
        Assert.Equal({True, False, True}, {keywords.MultiValue, CBool(keywords.SupportsDropdown), keywords.AllowsFillIn})
        Dim colour = _factory.Create(_url, "Documents", "Colour")
        Assert.Equal({False, False, False}, {colour.MultiValue, CBool(colour.SupportsDropdown), colour.AllowsFillIn})
        ' The failure is checked by its exact message text, not by its exception type.
        Assert.Equal("The column could not be found.", Assert.ThrowsAny(Of Exception)(Function() _factory.Create(_url, "Documents", "Nowhere")).Message)
    End Sub

    ' 046c: the field's XML gives the same field back.
    <Fact>
    Public Sub FieldXmlRoundTrips()
        Dim xml = _factory.Create(_url, "Documents", "Department").ToXml()
        Dim field = _factory.FromXml(xml)
        ' Serializing the rebuilt field gives the identical string. The DropdownLimit of 10 and
        ' MaxSuggestions of 250 shown are what Create set.
        Assert.Equal(xml, field.ToXml())
        Assert.Equal({"Department", _url, "10", "250"}, {field.Name, field.TargetUrl, Member(field, "DropdownLimit"), Member(field, "MaxSuggestions")})
    End Sub

    ' 046d: the fields' URLs are offered by name and substituted by URL; a URL that is none fails the result
    ' but leaves the field as it was.
    <Fact>
    Public Sub SubstitutionRewritesTargetUrls()
        Dim fields As New Dictionary(Of Integer, IExternalField) From {
            {1, _factory.Create(_url, "Documents", "Department")}, {2, _factory.Create(_url & "hr/", "Personnel", "Title")}}
        ' The values are keyed by field name and hold each field's TargetUrl.
        Dim values = _factory.SubstitutableValues(fields)
        Assert.Equal(_url, values("Department"))
        Assert.Equal(_url & "hr/", values("Title"))
        ' The table maps old URLs to new ones; "not a url" cannot be parsed as a URL.
        Dim table As New Hashtable From {{_url, "http://sp.example/sites/capture/"}, {_url & "hr/", "not a url"}}
        ' The result is False because of the second entry, yet the valid first replacement is
        ' still applied, and field 2 keeps its URL.
        Assert.False(_factory.DoSubstitution(table, fields))
        Assert.Equal("http://sp.example/sites/capture/", fields(1).TargetUrl)
        Assert.Equal(_url & "hr/", fields(2).TargetUrl)
    End Sub

    ' 046d through 008: the batch class's SharePoint field is substituted by the site's rule and stored again.
    <Fact>
    Public Sub AdminDataSubstitutionRunsThroughThePlugIn()
        Dim config = IO.Path.Combine(_site, "Config", "ACConfig.xml")
        Dim doc = XDocument.Load(config)
        ' The rule is anchored with "^" on the escaped site URL and replaces it with the hr
        ' sub-site URL; UseRegex "1" makes it a regular expression.
        doc.Root.Element("AdminDataSubstitution").Add(New XElement("Replace", New XAttribute("Old", "^" & Text.RegularExpressions.Regex.Escape(_url)), New XAttribute("New", _url & "hr/"), New XAttribute("UseRegex", "1")))
        doc.Save(config)
        Dim plugIn As String
        Using key = Registry.LocalMachine.OpenSubKey("Software\Galtarix Image Products\Validation Plugins\SharePoint")
            plugIn = CStr(key.GetValue("Assembly"))
        End Using
        Dim db As IKdoDatabase = New KdoDatabaseClass()
        db.Open()
        ' Each row is the SQL, then "|", then the @id value. Splitting at the first "|" keeps the
        ' whole field XML or assembly path as the value. Together the rows tie field 10 to batch
        ' class 1 and store its XML and plug-in path under the names the substitution reads.
        For Each row In {"INSERT INTO FieldDef (FieldDefID, Name) VALUES (10, @id)|Department", "INSERT INTO UserFldDef (FieldDefID, BatchDefID) VALUES (10, @id)|1",
                         "INSERT INTO FieldDefCustomStringStorage VALUES (10, 'Galtarix.ExternalField.Data', @id)|" & _factory.Create(_url, "Documents", "Department").ToXml(),
                         "INSERT INTO FieldDefCustomStringStorage VALUES (10, 'Galtarix.ExternalField.Assembly', @id)|" & plugIn}
            Dim command As KdoCommand = db.GetNewCommand(row.Substring(0, row.IndexOf("|"c)), CommandType.kdoCmdSQLText)
            command.AddParameter("id", row.Substring(row.IndexOf("|"c) + 1), 0)
            command.Execute(False)
        Next
        ' As the administration module runs it: the field of class 1 is substituted once, not again with class 2.
        Call New Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions().DoSubstitutionsEx(db, {1, 2}, 2, False)
        Dim read As KdoCommand = db.GetNewCommand("SELECT Value FROM FieldDefCustomStringStorage WHERE Name = 'Galtarix.ExternalField.Data'", CommandType.kdoCmdSQLText)
        ' FieldValueString(0) is the first column of the first row read back.
        Dim stored = _factory.FromXml(read.OpenRecordset().FieldValueString(0))
        db.Close()
        Assert.Equal(_url & "hr/", stored.TargetUrl)
    End Sub

    ' 046e: OK stores the limits (a field without drop-down keeps 0), Cancel gives False, Update re-reads the
    ' column from the site.
    <Fact>
    Public Sub PropertiesDialogSetsLimitsAndUpdatesTheColumn()
        Dim department = _factory.Create(_url, "Documents", "Department")
        ' Held under the model's lock while editing, since the server reads the model on its own
        ' threads. Marketing is added after Department was created, so only Update can bring it
        ' in.
        SyncLock _model.Lock
            _model.RootWeb.Element(SiteModel.Sp + "Fields").Elements().First(Function(f) CStr(f.Attribute("Name")) = "Department").
                Element(SiteModel.Sp + "CHOICES").Add(New XElement(SiteModel.Sp + "CHOICE", "Marketing"))
        End SyncLock
        WhenShown("FieldProperties", Sub(dialog)
                                         ' Update shows a message box. This nested WhenShown
                                         ' closes it, and it can start only after the outer timer
                                         ' has stopped.
                                         WhenShown("MessageBox", Sub(message) message.Close())
                                         Find(Of Button)(dialog, "btnUpdate").PerformClick()
                                         Find(Of NumericUpDown)(dialog, "maxDropdown").Value = 20
                                         Find(Of NumericUpDown)(dialog, "maxSuggestions").Value = 100
                                         Find(Of Button)(dialog, "btnOk").PerformClick()
                                     End Sub)
        ' ShowProperties blocks in the dialog until the scheduled action clicks OK, then returns
        ' True.
        Assert.True(department.ShowProperties())
        Assert.Equal({"20", "100"}, {Member(department, "DropdownLimit"), Member(department, "MaxSuggestions")})
        ' Marketing among the field's stored strings shows that Update re-read the choices from
        ' the site.
        Assert.Contains("Marketing", XElement.Parse(department.ToXml()).Descendants().Where(Function(e) e.Name.LocalName = "string").Select(Function(e) e.Value))

        Dim region = _factory.Create(_url, "Documents", "Region")
        Dim dropdownEnabled As Boolean = True
        WhenShown("FieldProperties", Sub(dialog)
                                         ' Region is multi-value, so the drop-down limit control
                                         ' is disabled, and OK stores 0.
                                         dropdownEnabled = Find(Of NumericUpDown)(dialog, "maxDropdown").Enabled
                                         Find(Of Button)(dialog, "btnOk").PerformClick()
                                     End Sub)
        Assert.True(region.ShowProperties())
        Assert.False(dropdownEnabled)
        Assert.Equal("0", Member(region, "DropdownLimit"))
        WhenShown("FieldProperties", Sub(dialog) Find(Of Button)(dialog, "btnCancel").PerformClick())
        ' Cancel makes ShowProperties return False.
        Assert.False(region.ShowProperties())
    End Sub

End Class
