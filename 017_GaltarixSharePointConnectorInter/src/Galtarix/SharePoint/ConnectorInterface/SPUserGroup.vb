' Carries a user or group's numeric id and its login name.
Namespace Galtarix.SharePoint.ConnectorInterface
    Public Class SPUserGroup
        Property Id As Int32

        Property LoginName As String
    End Class
End Namespace
