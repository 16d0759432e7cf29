' Builds a SharePoint tree of subsites, libraries, folders and columns, loaded through an
' IConnector and filled in only when needed, and keeps a SharePointLocation in step with the
' chosen node. Assigning Connector clears the tree and adds a single root site node. The
' AddChildNodes overloads load a container's children the first time it is selected or passed
' through by FindChildNode, filtered by ContainerTypes, FieldTypes, the hidden and read-only
' flags, and ItemLimit. Selecting a node rebuilds the location by walking up to the root.
' Assigning Selected walks down from the root and sets SelectedNode, which raises AfterSelect and
' replaces the stored location, so Connector must be assigned first.
Option Explicit On
Imports System
Imports System.IO
Imports System.Collections.Generic
Imports System.Data
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Uri
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports Galtarix.SharePoint.ConnectorInterface
Imports Microsoft.VisualBasic

'''<summary>
''' SharePoint TreeView UserControl
''' </summary>
Public Class SharePointTreeView

    ''' <summary>
    ''' Source of every site, library, folder and column query; Selected dereferences it, so it must
    ''' be set before a location is assigned.
    ''' </summary>
    Private _connector As IConnector

    ''' <summary>
    ''' Replaced wholesale by SharePointTreeAfterSelect on each selection; the Selected setter never
    ''' stores its argument directly.
    ''' </summary>
    Private _selected As New SharePointLocation
    ''' <summary>
    ''' Bit mask of container kinds that may appear as child nodes; AddChildNodes skips any kind
    ''' whose bit is absent.
    ''' </summary>
    Private _containerTypes As IBackendContainer.TypeEnum = IBackendContainer.TypeEnum.Site Or _
                                                            IBackendContainer.TypeEnum.Library Or _
                                                            IBackendContainer.TypeEnum.Folder


    ''' <summary>
    ''' Column types to show. While the list is empty, no column nodes are ever added, because the
    ''' field overload of AddChildNodes returns at once.
    ''' </summary>
    Private ReadOnly _fieldTypes As New List(Of IBackendField.TypeEnum)
    ''' <summary>
    ''' Handed to every new node and passed as the row limit of folder queries.
    ''' </summary>
    Public Property ItemLimit As Integer = Integer.MaxValue
    ''' <summary>
    ''' Libraries are kept only when their base type bits all lie inside this mask, unless it is
    ''' All.
    ''' </summary>
    Public Property LibraryBaseTypes As BackendLibrary.LibraryBaseType = BackendLibrary.LibraryBaseType.DocumentLibrary
    Public Property IncludeHidden As Boolean
    Public Property IncludeReadOnly As Boolean

    Public Property ContainerTypes() As IBackendContainer.TypeEnum
        Get
            Return _containerTypes
        End Get
        Set(value As IBackendContainer.TypeEnum)
            ' Validation order matters: Site is checked first, then the Library dependency, then
            ' unknown bits. For example, Site Or Folder fails with LibraryMissing, and Site Or
            ' Library is accepted.
            Dim isSite As Boolean = ((value And IBackendContainer.TypeEnum.Site) = IBackendContainer.TypeEnum.Site)
            If Not isSite Then
                Throw New ArgumentException(My.Resources.SiteContainer)
            End If

            Dim isLibrary As Boolean = ((value And IBackendContainer.TypeEnum.Library) = IBackendContainer.TypeEnum.Library)
            Dim hasLibraryChild As Boolean = ((value And IBackendContainer.TypeEnum.Folder) = IBackendContainer.TypeEnum.Folder)
            Dim hasFieldChild As Boolean = ((value And IBackendContainer.TypeEnum.FieldCollection) = IBackendContainer.TypeEnum.FieldCollection)

            If hasLibraryChild OrElse hasFieldChild Then
                If Not isLibrary Then
                    Throw New ArgumentException(My.Resources.LibraryMissing)
                End If

            End If

            ' Any bit outside Site, Library and Folder is rejected, so a value carrying
            ' FieldCollection with Library still throws here.
            If (value And Not (IBackendContainer.TypeEnum.Site Or _
                               IBackendContainer.TypeEnum.Library Or _
                               IBackendContainer.TypeEnum.Folder)) = 0 Then

                _containerTypes = value
            Else
                Throw New ArgumentException(My.Resources.UnsupportedNodeType)
            End If


        End Set
    End Property

    ''' <summary>
    ''' Returns the live list rather than a copy, so callers enable column nodes by adding types to
    ''' it.
    ''' </summary>
    Public ReadOnly Property FieldTypes As List(Of IBackendField.TypeEnum)
        Get
            Return _fieldTypes
        End Get
    End Property

    Public Property Selected() As SharePointLocation
        Get
            Return _selected
        End Get
        Set(value As SharePointLocation)
            ' A null location is ignored silently rather than clearing the selection.
            If value Is Nothing OrElse value.Equals(Nothing) Then
                Return
            End If
            If value.TargetUrl Is Nothing Then
                Throw New ArgumentException(My.Resources.TargetURLRequire)
            End If


            ' Descent starts at the root site node, whose path must equal the connector's site
            ' URL. Each FindChildNode call also loads the children of the node it returns, so the
            ' next level can be searched.
            Dim n = FindChildNode(Nodes, IBackendContainer.TypeEnum.Site, Function(c) c.Path = _connector.SiteURL)
            Dim ParentNode = n
            If value.TargetUrl IsNot Nothing Then
                ' A trailing slash is added and the root path's length is cut off, so TargetUrl
                ' must begin with the root site's path. For example, with root R and target R/b/c,
                ' the text after the root is "/b/c/", which gives the segments b and c.
                Dim RelativeUrl = value.TargetUrl.ToString + "/"
                Dim RelativeUrlWithoutRoot As String = (RelativeUrl.Substring(n.Container.Path.ToString().Length))
                Dim pathSegments As String() = RelativeUrlWithoutRoot.Split("/".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                ' Each pass joins the first idx+1 segments and looks among the current node's
                ' children for the subsite at root plus that path, first "b" and then "b/c",
                ' moving one subsite level deeper each time.
                For idx As Integer = 0 To pathSegments.Length - 1
                    Dim RelativeUri As String = _
                        String.Join("/", pathSegments.Take(idx + 1).ToArray)

                    Dim combinedUri As Uri = n.Container.Path.AppendFolder(RelativeUri)

                    ParentNode = FindChildNode(ParentNode.Nodes, IBackendContainer.TypeEnum.Site, _
                                               Function(c) c.Path = combinedUri)
                Next
            End If

            Dim LibraryNode As ContainerTreeNode = Nothing
            ' The library is matched by Id when one is given, otherwise by display name ignoring
            ' case. With neither, the site node itself stands in as the library, so folder and
            ' column lookups run against the site's children.
            If String.IsNullOrEmpty(value.LibraryId) Then
                If String.IsNullOrEmpty(value.LibraryDisplayName) Then
                    LibraryNode = ParentNode
                Else
                    LibraryNode = FindChildNode( _
                        ParentNode.Nodes, IBackendContainer.TypeEnum.Library, _
                        Function(c) String.Compare(c.Name, value.LibraryDisplayName, StringComparison.OrdinalIgnoreCase) = 0)
                End If
            Else
                LibraryNode = FindChildNode( _
                    ParentNode.Nodes, IBackendContainer.TypeEnum.Library, _
                    Function(c) String.Compare(c.Id, value.LibraryId, StringComparison.OrdinalIgnoreCase) = 0)
            End If
            Dim folderNode As ContainerTreeNode = Nothing

            ' Each folder name is matched ignoring case under the previous level. LibraryNode then
            ' points to the deepest folder, and a missing name throws NodeNotFound.
            If Not String.IsNullOrEmpty(value.FolderNames) Then
                Dim folders = value.FolderNames.Split(New Char() {value.FolderSeparator}, StringSplitOptions.RemoveEmptyEntries)

                For i = 0 To folders.Count - 1
                    Dim folderName As String = folders(i)
                    folderNode = FindChildNode(LibraryNode.Nodes, IBackendContainer.TypeEnum.Folder, _
                                               Function(c) String.Compare(c.Name, folderName, StringComparison.OrdinalIgnoreCase) = 0)
                    LibraryNode = folderNode
                Next
            End If

            Dim field As FieldTreeNode = Nothing


            ' A column id is looked up among the children of the deepest container reached so far.
            If Not String.IsNullOrEmpty(value.ColumnId) Then
                If LibraryNode IsNot Nothing Then
                    field = FindChildNode(LibraryNode.Nodes, FieldTypes, _
                                          Function(c) c.Id = value.ColumnId)
                Else
                    field = FindChildNode(ParentNode.Nodes, FieldTypes, _
                                          Function(c) c.Id = value.ColumnId)
                End If
            End If


            ' A folder wins over a column when both are given. Setting SelectedNode raises
            ' AfterSelect, which is what actually updates Selected.
            If folderNode IsNot Nothing Then
                SelectedNode = folderNode
            ElseIf field IsNot Nothing Then
                SelectedNode = field
            ElseIf LibraryNode IsNot Nothing Then
                SelectedNode = LibraryNode
            End If
        End Set

    End Property

    Public Property Connector() As IConnector
        Get
            Return _connector
        End Get

        Set(value As IConnector)
            ' The tree is cleared even when the new connector is null, which leaves the control
            ' empty.
            _connector = value

            Nodes.Clear()
            If _connector Is Nothing Then
                Return
            End If
            Dim site = _connector.GetSite(_connector.SiteURL)
            ' The root is added unloaded; its children arrive on its first selection.
            Dim root As New ContainerTreeNode(site, ItemLimit)
            Nodes.Add(root)
        End Set
    End Property

    Public Sub New()

        InitializeComponent()

        ' Images are added in a fixed order, so each one's position in the list (0 to 10) matches
        ' the number in its resource name. Anything that picks images by index depends on this
        ' order.
        SharePointImageList.Images.Add(My.Resources._0RootSiteColor)
        SharePointImageList.Images.Add(My.Resources._1RootSiteGray)
        SharePointImageList.Images.Add(My.Resources._2SubSiteColor)
        SharePointImageList.Images.Add(My.Resources._3SubSiteGray)
        SharePointImageList.Images.Add(My.Resources._4LibraryColor)
        SharePointImageList.Images.Add(My.Resources._5LibraryGray)
        SharePointImageList.Images.Add(My.Resources._6FolderColor)
        SharePointImageList.Images.Add(My.Resources._7FolderGray)
        SharePointImageList.Images.Add(My.Resources._8DocSetColor)
        SharePointImageList.Images.Add(My.Resources._9DocSetGray)
        SharePointImageList.Images.Add(My.Resources._10Column)

    End Sub

#Region "FindChildNode"

    ''' <summary>
    ''' Returns the first direct child of the given container type that satisfies isMatch. It throws
    ''' ArgumentException instead of returning Nothing, and it loads the found node's children
    ''' before returning so callers can keep descending.
    ''' </summary>
    Friend Function FindChildNode(nodeCollection As TreeNodeCollection, containerType As IBackendContainer.TypeEnum, _
                                                   isMatch As Func(Of IBackendContainer, Boolean)) _
                                                   As ContainerTreeNode

        Dim node = (From n In nodeCollection.OfType(Of ContainerTreeNode)() _
                    Where n.Container.ContainerType = containerType AndAlso isMatch(n.Container) _
                    Select n).FirstOrDefault

        If node Is Nothing Then
            Throw New ArgumentException(My.Resources.NodeNotFound)
        Else
            AddChildNodes(node)
            Return node
        End If

    End Function

    ''' <summary>
    ''' The column counterpart of the lookup: it matches on field type membership and the predicate,
    ''' throws when nothing matches, and loads nothing, since column nodes have no children.
    ''' </summary>
    Friend Function FindChildNode(nodeCollection As TreeNodeCollection, _
                                         typesToMatch As List(Of IBackendField.TypeEnum), _
                                         isMatch As Func(Of IBackendField, Boolean)) _
                                         As FieldTreeNode

        Dim list As New List(Of FieldTreeNode)
        For Each n As TreeNode In nodeCollection
            If TypeOf n Is FieldTreeNode Then
                list.Add(DirectCast(n, FieldTreeNode))
            End If
        Next

        Dim node = (From n In list
                    Where typesToMatch.Contains(n.Field.Type) AndAlso isMatch(n.Field) _
                    Select n).FirstOrDefault

        If node Is Nothing Then
            Throw New ArgumentException(My.Resources.NodeNotFound)
        Else
            Return node
        End If

    End Function

#End Region

#Region "AddChildNodes"

    ''' <summary>
    ''' Loads children only while QueryState is Unknown, so each node queries the connector once. If
    ''' every overload below returns before querying, the state stays Unknown and loading is retried
    ''' on the next call.
    ''' </summary>
    Private Sub AddChildNodes(parentNode As ContainerTreeNode)
        If parentNode Is Nothing Then
            Return
        End If
        If parentNode.QueryState <> ContainerTreeNode.QueryStateEnum.Unknown Then
            Return
        End If
        parentNode.Nodes.Clear()

        ' Sites get subsites, libraries and site columns; libraries get folders and library
        ' columns; folders get only subfolders. Any other container type gets no children but is
        ' still expanded.
        Select Case parentNode.Container.ContainerType
            Case IBackendContainer.TypeEnum.Site
                AddChildNodes(parentNode, IBackendContainer.TypeEnum.Site)
                AddChildNodes(parentNode, IBackendContainer.TypeEnum.Library)
                AddChildNodes(parentNode, FieldTypes)

            Case IBackendContainer.TypeEnum.Library
                AddChildNodes(parentNode, IBackendContainer.TypeEnum.Folder)
                AddChildNodes(parentNode, FieldTypes)

            Case IBackendContainer.TypeEnum.Folder
                AddChildNodes(parentNode, IBackendContainer.TypeEnum.Folder)

        End Select

        parentNode.Expand()

    End Sub

    Private Sub AddChildNodes(parentNode As ContainerTreeNode, childType As IBackendContainer.TypeEnum)
        ' Stops once the parent has as many children as it is allowed to display.
        If parentNode.MaxChildrenDisplayed Then Return

        'need to compare against the selection mask
        If childType <> (ContainerTypes And childType) Then Return

        Dim list As List(Of IBackendContainer) = Nothing
        Select Case childType
            Case IBackendContainer.TypeEnum.Site
                list = _connector.GetSiteCollection(parentNode.SiteUrl)
            Case IBackendContainer.TypeEnum.Library
                list = _connector.GetLibraryCollection(parentNode.SiteUrl). _
                    Where(Function(l)
                              ' Drops a library whose base type has any bit outside
                              ' LibraryBaseTypes, unless that mask is All.
                              If LibraryBaseTypes <> BackendLibrary.LibraryBaseType.All AndAlso (DirectCast(l, BackendLibrary).BaseType And LibraryBaseTypes) <> DirectCast(l, BackendLibrary).BaseType Then
                                  Return False
                              End If

                              ' Drops hidden libraries only when IncludeHidden is False; visible
                              ' libraries are always kept.
                              If l.Hidden <> IncludeHidden AndAlso l.Hidden Then
                                  Return False
                              End If
                              Return True
                          End Function). _
                    Select(Function(l) CType(l, IBackendContainer)).ToList

            Case IBackendContainer.TypeEnum.Folder
                list = _connector.GetFolderCollection(parentNode.SiteUrl, _
                    parentNode.Library.Name, parentNode.ContainerFolderPath, ItemLimit.ToString())

        End Select
        ' Marked complete as soon as a query has run, even if it returned Nothing or fewer items
        ' than expected.
        parentNode.QueryState = ContainerTreeNode.QueryStateEnum.QueryCompleted

        If list IsNot Nothing Then
            For Each container As IBackendContainer In list
                ' Rechecked for each item, so adding stops partway through the list once the
                ' display limit is reached.
                If parentNode.MaxChildrenDisplayed Then Return

                Dim child As New ContainerTreeNode(container, ItemLimit)
                'we've seen this before. Don't do it again.
                If parentNode.ID <> child.ID Then
                    parentNode.Nodes.Add(child)
                End If
            Next
        End If

    End Sub

    Private Sub AddChildNodes(parentNode As ContainerTreeNode, typesToAdd As List(Of IBackendField.TypeEnum))
        ' Returns before any connector call when no column types are requested.
        If typesToAdd.Count = 0 Or parentNode.MaxChildrenDisplayed Then Return

        Dim list As List(Of IBackendField) = Nothing
        ' Site nodes list site columns; every other container lists the columns of its library by
        ' name.
        If parentNode.Container.ContainerType = IBackendContainer.TypeEnum.Site Then
            list = _connector.GetSiteColumnCollection(parentNode.SiteUrl)
        Else
            list = _connector.GetLibraryColumnCollection(parentNode.SiteUrl, _
                parentNode.Library.Name)
        End If
        parentNode.QueryState = ContainerTreeNode.QueryStateEnum.QueryCompleted

        If list IsNot Nothing Then
            For Each field In list
                If parentNode.MaxChildrenDisplayed Then Return

                Dim child As New FieldTreeNode(field, ItemLimit)

                'we've seen this before. Don't do it again.
                If parentNode.ID <> child.Id Then
                    If typesToAdd.Contains(child.Field.Type) Then
                        ' Hidden and read-only columns are skipped unless the matching Include
                        ' flag is set.
                        If field.IsHidden And Not IncludeHidden Then
                            Continue For
                        End If
                        If field.IsReadOnly And Not IncludeReadOnly Then
                            Continue For
                        End If
                        parentNode.Nodes.Add(child)
                    End If
                End If
            Next
        End If


    End Sub

#End Region
    ''' <summary>
    ''' Rebuilds the location from the chosen node up to the root. A container node first has its
    ''' children loaded. A column node contributes its id and display name, and the walk then starts
    ''' at its parent container.
    ''' </summary>
    Private Sub SharePointTreeAfterSelect(sender As Object, e As TreeViewEventArgs) Handles MyBase.AfterSelect
        Dim location As New SharePointLocation
        Dim node As ContainerTreeNode

        If TypeOf e.Node Is ContainerTreeNode Then
            node = DirectCast(e.Node, ContainerTreeNode)
            AddChildNodes(node)
        Else
            Dim fieldNode As FieldTreeNode = DirectCast(e.Node, FieldTreeNode)

            location.ColumnId = fieldNode.Field.Id
            location.ColumnDisplayName = fieldNode.Field.DisplayName

            node = DirectCast(fieldNode.Parent, ContainerTreeNode)
        End If
        ' Copies the separator from the previous location so that joined folder names use the same
        ' character that the Selected setter later splits on.
        location.FolderSeparator = Selected.FolderSeparator
        While node IsNot Nothing
            Select Case node.Container.ContainerType
                Case IBackendContainer.TypeEnum.Site
                    ' Walking upward, the nearest site is met first, so TargetUrl is the innermost
                    ' site and outer sites are ignored.
                    If location.TargetUrl Is Nothing Then
                        location.TargetUrl = node.Container.Path
                    End If

                Case IBackendContainer.TypeEnum.Library
                    location.LibraryDisplayName = node.Container.Name
                    location.LibraryId = node.Container.Id

                Case IBackendContainer.TypeEnum.Folder
                    ' Folders are met from deepest to outermost, so each name is prepended. For
                    ' example, for folder B inside folder A, the walk gives "B" and then "A" +
                    ' separator + "B".
                    If location.FolderNames.Length > 0 Then
                        location.FolderNames = _
                            location.FolderSeparator + location.FolderNames
                    End If
                    location.FolderNames = node.Container.Name + location.FolderNames

            End Select

            ' The root's Parent is Nothing, which ends the loop.
            node = DirectCast(node.Parent, ContainerTreeNode)

        End While

        _selected = location
    End Sub

End Class
