' Builds SharePoint-backed external fields and restores them from XML written by
' SpExternalField.ToXml. Create connects to a site, either interactively through
' SpUtils.InteractiveLogin or with the stored credentials. It then finds the column by display
' name in a library and records the site and column in a SharePointLocation. SubstitutableValues
' and DoSubstitution let a caller read and rewrite each field's TargetUrl.
Imports System.Runtime.Serialization
Imports System.IO
Imports System.Xml
Imports Galtarix.SharePoint.Connector
Imports Galtarix.SharePoint.ConnectorInterface.Validation
Imports Galtarix.SharePoint.ConnectorInterface
Imports System.Windows.Forms

<System.Runtime.InteropServices.ComVisible(True)> _
Public Class SpExtFieldFactory
    Implements IFieldFactory

    ''' <summary>
    ''' Credentials and mode flags read by Create. An empty Username with Silent False switches
    ''' Create to the interactive login.
    ''' </summary>
    Public Property Username() As String
    Public Property Password() As String
    Public Property Domain() As String
    Public Property IsOffice365() As Boolean = False
    Public Property Silent As Boolean = False

    Public Function ShowCreateDialog() As IExternalField Implements IFieldFactory.ShowCreateDialog

        Dim dlg = New SelectColumn
        dlg.StartPosition = FormStartPosition.CenterParent

        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return dlg.Field
        Else
            Return Nothing
        End If
    End Function

    Function FromXml(ByVal xml As String) As IExternalField Implements IFieldFactory.FromXml
        Return CType(New DataContractSerializer(GetType(SpExternalField)).ReadObject(New XmlTextReader(New StringReader(xml))), SpExternalField)
    End Function

    Function Create(ByVal siteUrl As String, ByVal library As String, ByVal columnName As String) As Galtarix.SharePoint.ConnectorInterface.Validation.IExternalField Implements IFieldFactory.Create
        Dim spConnector = New Connector.Connector
        ' With no username and Silent False the user is prompted. Otherwise the stored credentials
        ' are used, the fifth argument is True exactly when no username is set, and IsOffice365
        ' passes "Claim" as the mode.
        If String.IsNullOrEmpty(Username) And Not Silent Then
            SpUtils.InteractiveLogin(spConnector, New System.Uri(siteUrl))
        Else
            spConnector.Connect(Username, Password, New System.Uri(siteUrl), Domain, String.IsNullOrEmpty(Username), If(IsOffice365, "Claim", Nothing), Nothing, False)
        End If
        Dim siteURI = New System.Uri(siteUrl)
        Dim libURI = New System.Uri(siteURI, library)
        ' Matches on display name rather than internal name, and takes the first field if several
        ' share that name.
        Dim backendField = spConnector.GetLibrary(libURI).Fields.FirstOrDefault(Function(f) f.DisplayName = columnName)
        If backendField Is Nothing Then Throw New Exception(My.Resources.ColumnNotFound)
        Dim sharePointExternalField = New SpExternalField()
        sharePointExternalField.BackendField = CType(backendField, Connector.BackendField)
        sharePointExternalField.Location = New Connector.SharePointLocation()
        sharePointExternalField.Location.TargetUrl = New Uri(siteUrl)
        sharePointExternalField.Location.ColumnDisplayName = columnName
        sharePointExternalField.Location.ColumnId = backendField.Id
        Return sharePointExternalField
    End Function

    Function SubstitutableValues(ByRef oFieldCol As Generic.Dictionary(Of Integer, IExternalField)) As Hashtable Implements IFieldFactory.SubstitutableValues
        Dim oDataCol As Hashtable = New Hashtable
        Dim oPair As KeyValuePair(Of Integer, IExternalField)

        ' Keyed by field name, so when two fields share a name only the later one's URL is kept.
        For Each oPair In oFieldCol
            'the key here is a user facing value (not an ID or uri or anything)
            oDataCol(oPair.Value.Name) = oPair.Value.TargetUrl
        Next

        Return oDataCol
    End Function

    Function DoSubstitution(ByRef oDataCol As Hashtable, ByRef oFieldCol As Generic.Dictionary(Of Integer, IExternalField)) As Boolean Implements IFieldFactory.DoSubstitution
        DoSubstitution = True

        For Each oPair As KeyValuePair(Of Integer, Galtarix.SharePoint.ConnectorInterface.Validation.IExternalField) In oFieldCol
            ' The lookup key is the field's current TargetUrl. A missing key yields Nothing, and
            ' that field is left unchanged.
            Dim sName As String = CStr(oDataCol.Item(oPair.Value.TargetUrl))

            If sName IsNot Nothing Then
                Try
                    ' substitution target Url must be changed to the new one,
                    '   no matter whether the new one is different from the current or not
                    oPair.Value.TargetUrl = sName
                Catch ex As Exception
                    ' A URL that the TargetUrl setter cannot parse makes the whole call return
                    ' False, but the remaining fields are still processed.
                    DoSubstitution = False
                End Try
            End If
        Next
    End Function
End Class
