Imports Galtarix.SharePoint.ConnectorInterface

''' <summary>
''' Rules of what can be written to SharePoint on upload.
''' </summary>
Public Class Upload
    ''' <summary>
    ''' Fields the server computes or fills itself (and unknown types) cannot be written.
    ''' </summary>
    Public Shared Function IsTypeSupportedForUpload(ByVal type As IBackendField.TypeEnum) As Boolean
        Select Case type
            Case IBackendField.TypeEnum.Unknown, IBackendField.TypeEnum.Computed, IBackendField.TypeEnum.File,
                 IBackendField.TypeEnum.Counter, IBackendField.TypeEnum.Other, IBackendField.TypeEnum.ObsoleteChoice,
                 IBackendField.TypeEnum.BusinessData
                Return False
            Case Else
                Return True
        End Select
    End Function
End Class
