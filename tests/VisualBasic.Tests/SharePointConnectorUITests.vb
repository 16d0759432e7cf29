Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports Galtarix.SharePoint.Connector
Imports Galtarix.SharePoint.Connector.UI
Imports Galtarix.SharePoint.ConnectorInterface
Imports SharePointServer
Imports Xunit

' Part 023: the tree dialog over a connector to the SharePoint server stand-in, and the multi-value box.
Public Class SharePointConnectorUITests
    Implements IDisposable

    Friend ReadOnly Model As SiteModel = SiteModel.Load(IO.Path.Combine(TestSite.RepoRoot, "stubs", "SharePointServer", "SharePointSiteModel.xml"))
    Friend ReadOnly Server As Server
    Private ReadOnly _connector As New Connector()
    Private ReadOnly _form As New SharePointTreeForm()

    Public Sub New()
        NoFormsContext()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Server = New Server(Model, port)
        _connector.Connect(Nothing, Nothing, New Uri(Server.Url & "/"), Nothing, True, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Mono: a synchronous web-service call on a thread with the Windows Forms synchronization context
    ''' can wait for a reply posted to that same (blocked) thread. The host keeps the context off.
    ''' </summary>
    Friend Shared Sub NoFormsContext()
        WindowsFormsSynchronizationContext.AutoInstall = False
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Dispose()
        Server.Dispose()
    End Sub

    ''' <summary>The tree on the shown dialog, every container node clicked (so loaded).</summary>
    Private Function Tree(Optional setUp As Action(Of SharePointTreeView) = Nothing) As SharePointTreeView
        Dim view = _form.sharePointTreeView
        If setUp IsNot Nothing Then setUp(view)
        view.Connector = _connector
        _form.Show()
        Expand(view, view.Nodes(0))
        Return view
    End Function

    Private Shared Sub Expand(view As TreeView, node As TreeNode)
        view.SelectedNode = node
        For Each container In node.Nodes.Cast(Of TreeNode)().OfType(Of ContainerTreeNode)().ToList()
            Expand(view, container)
        Next
    End Sub

    Private Shared Function Children(node As TreeNode) As String()
        Return node.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
    End Function

    Private Shared Function Child(node As TreeNode, text As String) As TreeNode
        Return node.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = text)
    End Function

    ' 023a: sites, document libraries, folders (no document sets) and the chosen column types; a click gives the
    ' location, and Selected walks back to a location through the tree.
    <Fact>
    Public Sub TreeDialogBrowsesTheSiteAndSelectsLocations()
        Dim view = Tree(Sub(v) v.FieldTypes.AddRange({IBackendField.TypeEnum.SingleChoice, IBackendField.TypeEnum.Lookup}))
        Dim root = view.Nodes(0)
        Assert.Equal({"Human Resources", "Documents", "Department", "Customer"}, Children(root))
        Dim documents = Child(root, "Documents")
        Assert.Equal({"Invoices", "Department", "Customer"}, Children(documents))
        Assert.Equal({"2024"}, Children(Child(documents, "Invoices")))

        view.SelectedNode = Child(documents, "Customer")
        Assert.Equal("{b66a4260-7465-5dd8-a92f-19b8f38f4a61}", view.Selected.ColumnId)
        Assert.Equal("Documents", view.Selected.LibraryDisplayName)
        Assert.Equal(New Uri(Server.Url & "/"), view.Selected.TargetUrl)

        view.Selected = New SharePointLocation With {.TargetUrl = New Uri(Server.Url & "/"), .LibraryDisplayName = "documents", .FolderNames = "Invoices//2024/"}
        Assert.Equal("2024", view.SelectedNode.Text)
        Assert.Equal("Invoices/2024", view.Selected.FolderNames)
        Assert.Throws(Of ArgumentException)(Sub() view.Selected = New SharePointLocation With {.TargetUrl = New Uri(Server.Url & "/"), .LibraryDisplayName = "Nowhere"})
    End Sub

    ' The filters: the container mask (the site bit is required), library base types, hidden lists and columns,
    ' read-only columns and the item limit.
    <Fact>
    Public Sub FiltersDecideWhichNodesAppear()
        Dim view = Tree(Sub(v)
                            v.ContainerTypes = IBackendContainer.TypeEnum.Site Or IBackendContainer.TypeEnum.Library
                            v.LibraryBaseTypes = BackendLibrary.LibraryBaseType.All
                            v.IncludeHidden = True
                            v.FieldTypes.Add(IBackendField.TypeEnum.Note)
                        End Sub)
        Dim root = view.Nodes(0)
        Assert.Equal({"Human Resources", "Documents", "Customers", "TaxonomyHiddenList", "User Information List", "Colour_0", "Enterprise Keywords_0"}, Children(root))
        Assert.Equal({"Colour_0", "Enterprise Keywords_0"}, Children(Child(root, "Documents")))
        Assert.Throws(Of ArgumentException)(Sub() view.ContainerTypes = IBackendContainer.TypeEnum.Library)
        Assert.Throws(Of ArgumentException)(Sub() view.ContainerTypes = IBackendContainer.TypeEnum.Site Or IBackendContainer.TypeEnum.Folder)
        Assert.Equal(IBackendContainer.TypeEnum.Site Or IBackendContainer.TypeEnum.Library, view.ContainerTypes)

        _form.Hide()
        view.ItemLimit = 1
        view.IncludeHidden = False
        view.Connector = _connector
        Expand(view, view.Nodes(0))
        Assert.Equal({"Human Resources"}, Children(view.Nodes(0)))
    End Sub

    ''' <summary>A multi-value box that takes typed text as the user's keys would.</summary>
    Private Class TypingBox
        Inherits MultiValueTextBox
        Public Sub Type(text As String)
            SelectionStart = TextLength
            SelectedText = text
            OnKeyUp(New KeyEventArgs(Keys.None))
        End Sub
        Public ReadOnly Property Suggested As String()
            Get
                Dim list = CType(GetType(MultiValueTextBox).GetProperty("_listBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Me), ListBox)
                Return list.Items.Cast(Of Object)().Select(Function(i) i.ToString()).ToArray()
            End Get
        End Property
    End Class

    ' 023b: the text splits into items at the separators; the value at the cursor asks for suggestions (items
    ' already present left out); typed items wait for validation; invalid items are coloured.
    <Fact>
    Public Sub MultiValueBoxSplitsSuggestsAndColoursInvalidItems()
        Dim choices = {"Sales", "Finance", "Legal", "Field"}
        Using form As New Form()
            Dim box As New TypingBox With {.Width = 300, .InvalidColor = Drawing.Color.Red}
            form.Controls.Add(box)
            AddHandler box.Suggestions, Sub(e) e.Suggestions = choices.Where(Function(c) c.StartsWith(e.Prefix, StringComparison.OrdinalIgnoreCase)).
                Select(Function(c) New MultiValueTextBox.Item With {.Value = c, .AssociatedObject = c}).ToList()
            form.Show()
            box.Type("Field; Nowhere; fi")
            Assert.Equal({"Field", "Nowhere", "fi"}, box.Items.Select(Function(i) i.Value))
            Assert.Equal({"Finance", "Field"}, box.Suggested)
            Assert.All(box.Items, Sub(i) Assert.Equal(MultiValueTextBox.ItemStatus.Typed, i.Status))

            For Each item In box.Items
                item.Status = If(choices.Contains(item.Value), MultiValueTextBox.ItemStatus.Valid, MultiValueTextBox.ItemStatus.NotFound)
            Next
            box.UpdateText()
            Assert.Equal("Field; Nowhere; fi", box.Text)
            box.Select(7, 7)
            Assert.Equal(Drawing.Color.Red.ToArgb(), box.SelectionColor.ToArgb())
            box.Select(0, 5)
            Assert.NotEqual(Drawing.Color.Red.ToArgb(), box.SelectionColor.ToArgb())
        End Using
    End Sub

End Class
