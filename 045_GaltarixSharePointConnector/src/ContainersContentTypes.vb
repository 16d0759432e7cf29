Imports Microsoft.SharePoint.Client

Partial Friend Class Containers

    ''' <summary>
    ''' Loads a content type of the list by its id (name, id and schema).
    ''' </summary>
    Private Function GetContentTypeById(ByVal clientContext As ClientContext, ByVal list As List, ByVal contentTypeId As String) As ContentType
        Dim contentType As ContentType = list.ContentTypes.GetById(contentTypeId)
        clientContext.Load(contentType, Function(c) c.Name, Function(c) c.Id, Function(c) c.SchemaXml)
        clientContext.ExecuteQuery()
        Return contentType
    End Function

End Class
