Imports System.Windows.Forms
Imports Galtarix.SharePoint.ConnectorInterface

''' <summary>
''' Tree node of a SharePoint column, below the site or library that holds it.
''' </summary>
Public Class FieldTreeNode
    Inherits TreeNode

    Private ReadOnly _field As IBackendField

    Public Sub New(ByVal field As IBackendField, ByVal itemLimit As Integer)
        MyBase.New(field.DisplayName)
        _field = field
        ' Last image of SharePointTreeView: the column.
        ImageIndex = 10
        SelectedImageIndex = 10
    End Sub

    Public ReadOnly Property Field As IBackendField
        Get
            Return _field
        End Get
    End Property

    Public ReadOnly Property Id As String
        Get
            Return _field.Id
        End Get
    End Property

End Class
