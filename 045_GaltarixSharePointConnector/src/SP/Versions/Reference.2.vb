' Generated service contract types of the SharePoint Versions web service (request and response messages).
Option Strict On
Option Explicit On

Namespace SP.Versions

    ''' <summary>
    ''' Unwrapped message contract: the SOAP body holds the Body member itself, as the GetVersions
    ''' element, with no outer element named after this class.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetVersionsRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetVersions", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetVersionsRequestBody

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Builds the request from a filled body in one step; the parameterless constructor leaves
        ''' Body as Nothing.
        ''' </summary>
        Public Sub New(ByVal Body As GetVersionsRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class RestoreVersionResponseBody
        ''' <summary>
        ''' With EmitDefaultValue False, a Nothing result is left out of the serialized body instead
        ''' of being written as a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public RestoreVersionResult As System.Xml.Linq.XElement
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class DeleteVersionResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public DeleteVersionResult As System.Xml.Linq.XElement
    End Class

End Namespace
