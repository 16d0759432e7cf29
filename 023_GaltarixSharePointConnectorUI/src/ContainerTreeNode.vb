Imports System.Windows.Forms
Imports Galtarix.SharePoint.ConnectorInterface

''' <summary>
''' Tree node of a SharePoint container (site, library, folder). Its children are queried once,
''' when the node is first selected; at most ItemLimit of them are shown.
''' </summary>
Public Class ContainerTreeNode
    Inherits TreeNode

    Public Enum QueryStateEnum
        Unknown
        QueryCompleted
    End Enum

    Private ReadOnly _container As IBackendContainer
    Private ReadOnly _itemLimit As Integer

    Public Property QueryState As QueryStateEnum = QueryStateEnum.Unknown

    Public Sub New(ByVal container As IBackendContainer, ByVal itemLimit As Integer)
        MyBase.New(container.Name)
        _container = container
        _itemLimit = itemLimit
        ' Image order of SharePointTreeView: root site, sub-site, library, folder, document set,
        ' each in colour and then in grey (grey: the container holds no documents).
        Dim index As Integer
        Select Case container.ContainerType
            Case IBackendContainer.TypeEnum.Site
                index = If(container.Path.AbsolutePath = "/", 0, 2)
            Case IBackendContainer.TypeEnum.Library
                index = 4
            Case IBackendContainer.TypeEnum.Folder
                index = 6
            Case Else
                index = 8
        End Select
        If Not container.CanContainDocuments AndAlso container.ContainerType <> IBackendContainer.TypeEnum.Site Then
            index += 1
        End If
        ImageIndex = index
        SelectedImageIndex = index
    End Sub

    Public ReadOnly Property Container As IBackendContainer
        Get
            Return _container
        End Get
    End Property

    Public ReadOnly Property ID As String
        Get
            Return _container.Id
        End Get
    End Property

    ''' <summary>
    ''' True once the node shows ItemLimit children.
    ''' </summary>
    Public ReadOnly Property MaxChildrenDisplayed As Boolean
        Get
            Return Nodes.Count >= _itemLimit
        End Get
    End Property

    ''' <summary>
    ''' Path of the nearest site: this node's own for a site, else its ancestors'.
    ''' </summary>
    Public ReadOnly Property SiteUrl As Uri
        Get
            Dim node As ContainerTreeNode = Me
            While node.Container.ContainerType <> IBackendContainer.TypeEnum.Site
                node = DirectCast(node.Parent, ContainerTreeNode)
            End While
            Return node.Container.Path
        End Get
    End Property

    ''' <summary>
    ''' The library this node is or lies in; Nothing for a site.
    ''' </summary>
    Public ReadOnly Property Library As IBackendContainer
        Get
            Dim node As ContainerTreeNode = Me
            While node IsNot Nothing AndAlso node.Container.ContainerType <> IBackendContainer.TypeEnum.Library
                node = TryCast(node.Parent, ContainerTreeNode)
            End While
            Return If(node Is Nothing, Nothing, node.Container)
        End Get
    End Property

    ''' <summary>
    ''' Folder path relative to the site (e.g. "Shared Documents/Invoices"), as the folder query
    ''' takes it; Nothing for a library, whose root folder is queried then.
    ''' </summary>
    Public ReadOnly Property ContainerFolderPath As String
        Get
            If _container.ContainerType = IBackendContainer.TypeEnum.Library Then
                Return Nothing
            End If
            Return Uri.UnescapeDataString(SiteUrl.MakeRelativeUri(_container.Path).ToString()).Trim("/"c)
        End Get
    End Property

End Class
