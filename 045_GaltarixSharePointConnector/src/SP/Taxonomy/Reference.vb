' Generated service contract types of the SharePoint Taxonomy web service (request and response messages).
Option Strict On
Option Explicit On

Namespace SP.Taxonomy

    ''' <summary>
    ''' Request message for GetTermSets. It uses the taxonomy soap namespace, which differs from the
    ''' SiteData namespace, so these messages are not interchangeable with the SiteData ones.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetTermSetsRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTermSets", [Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/", Order:=0)> _
        Public Body As GetTermSetsRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetTermSetsRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The Order values fix the sequence of elements written: sharedServiceIds, termSetIds, lcid,
    ''' clientTimeStamps, then clientVersions. That sequence follows these numbers, not the order in
    ''' which the fields are declared.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/")> _
    Public Class GetTermSetsRequestBody
        ''' <summary>
        ''' String members marked EmitDefaultValue False are skipped when Nothing, so any of them
        ''' can be left unset and its element simply does not appear.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public sharedServiceIds As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public termSetIds As String
        ''' <summary>
        ''' IsRequired puts lcid into every request. Left unset, it is written as 0, since an
        ''' Integer has no Nothing state to omit.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True, Order:=2)> _
        Public lcid As Integer
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)> _
        Public clientTimeStamps As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)> _
        Public clientVersions As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetTermSetsResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTermSetsResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/", Order:=0)> _
        Public Body As GetTermSetsResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetTermSetsResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/")> _
    Public Class GetTermSetsResponseBody
        ''' <summary>
        ''' The result arrives as a plain string, not as parsed XML like GetWebResult in the
        ''' SiteData contract, so any structure inside it has to be parsed by the caller.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public GetTermSetsResult As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetTermsByLabelRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTermsByLabel", [Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/", Order:=0)> _
        Public Body As GetTermsByLabelRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetTermsByLabelRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/")> _
    Public Class GetTermsByLabelRequestBody
        ''' <summary>
        ''' A label of Nothing is omitted from the message; a value such as "Red" is written as a
        ''' label element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public label As String
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True, Order:=1)> _
        Public lcid As Integer
        ''' <summary>
        ''' IsRequired forces matchOption into every request, even when it is left at its default
        ''' value.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True, Order:=2)> _
        Public matchOption As StringMatchOption
        ''' <summary>
        ''' Always written; it is sent as 0 when the caller does not set it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True, Order:=3)> _
        Public resultCollectionSize As Integer
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)> _
        Public termIds As String
        ''' <summary>
        ''' A required Boolean, so leaving it unset still sends False explicitly.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True, Order:=5)> _
        Public addIfNotFound As Boolean
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetTermsByLabelResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTermsByLabelResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/", Order:=0)> _
        Public Body As GetTermsByLabelResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetTermsByLabelResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/")> _
    Public Class GetTermsByLabelResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public GetTermsByLabelResult As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddTermsRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddTerms", [Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/", Order:=0)> _
        Public Body As AddTermsRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddTermsRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/")> _
    Public Class AddTermsRequestBody
        ''' <summary>
        ''' Both Guid members are required, so both ids are written on every call, including when
        ''' they are left at their default value.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True, Order:=0)> _
        Public sharedServiceId As System.Guid
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True, Order:=1)> _
        Public termSetId As System.Guid
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True, Order:=2)> _
        Public lcid As Integer
        ''' <summary>
        ''' The only optional member of this body: newTerms is dropped from the message when it is
        ''' Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)> _
        Public newTerms As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddTermsResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddTermsResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/", Order:=0)> _
        Public Body As AddTermsResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddTermsResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/")> _
    Public Class AddTermsResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public AddTermsResult As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetKeywordTermsByGuidsRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetKeywordTermsByGuids", [Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/", Order:=0)> _
        Public Body As GetKeywordTermsByGuidsRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetKeywordTermsByGuidsRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' termIds is omitted when Nothing, while lcid is always written.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/")> _
    Public Class GetKeywordTermsByGuidsRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public termIds As String
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True, Order:=1)> _
        Public lcid As Integer
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetKeywordTermsByGuidsResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetKeywordTermsByGuidsResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/", Order:=0)> _
        Public Body As GetKeywordTermsByGuidsResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetKeywordTermsByGuidsResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/")> _
    Public Class GetKeywordTermsByGuidsResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public GetKeywordTermsByGuidsResult As String
    End Class

    ''' <summary>Client of the TaxonomywebserviceSoap contract; the connector sets binding and address in code.</summary>
    Public Class TaxonomywebserviceSoapClient
        Inherits System.ServiceModel.ClientBase(Of TaxonomywebserviceSoap)
        Implements TaxonomywebserviceSoap

        ''' <summary>
        ''' Takes the binding and address directly, so no endpoint is read from configuration.
        ''' ClientBase creates the channel from these values and opens it on first use unless it is
        ''' opened earlier.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Implements the contract's GetTermSets under a different name, which leaves the plain
        ''' name free for the wrapper below. It hands the message to ClientBase's channel, which
        ''' sends it and waits for the reply; a SOAP fault or a transport error surfaces as an
        ''' exception.
        ''' </summary>
        Public Function SP_TaxonomywebserviceSoap_GetTermSets(ByVal request As GetTermSetsRequest) As GetTermSetsResponse Implements TaxonomywebserviceSoap.GetTermSets
            Return MyBase.Channel.GetTermSets(request)
        End Function

        ''' <summary>
        ''' Builds the request from the five arguments, sends it through the contract, and returns
        ''' only the result string. For example, sharedServiceIds Nothing with termSetIds "x" writes
        ''' no sharedServiceIds element, but does write termSetIds and lcid.
        ''' </summary>
        Public Function GetTermSets(ByVal sharedServiceIds As String, ByVal termSetIds As String, ByVal lcid As Integer, ByVal clientTimeStamps As String, ByVal clientVersions As String) As String
            Dim inValue As New GetTermSetsRequest()
            inValue.Body = New GetTermSetsRequestBody()
            inValue.Body.sharedServiceIds = sharedServiceIds
            inValue.Body.termSetIds = termSetIds
            inValue.Body.lcid = lcid
            inValue.Body.clientTimeStamps = clientTimeStamps
            inValue.Body.clientVersions = clientVersions
            ' Casting Me to the contract interface routes the call to
            ' SP_TaxonomywebserviceSoap_GetTermSets. On Me, the name GetTermSets resolves to this
            ' five-argument wrapper, which does not accept a single request argument.
            Dim retVal As GetTermSetsResponse = CType(Me, TaxonomywebserviceSoap).GetTermSets(inValue)
            ' Read without a null check: a Body of Nothing raises NullReferenceException here,
            ' while a Body without the result element returns Nothing.
            Return retVal.Body.GetTermSetsResult
        End Function

        ''' <summary>
        ''' The same channel pass-through as for GetTermSets, for the GetTermsByLabel operation.
        ''' </summary>
        Public Function SP_TaxonomywebserviceSoap_GetTermsByLabel(ByVal request As GetTermsByLabelRequest) As GetTermsByLabelResponse Implements TaxonomywebserviceSoap.GetTermsByLabel
            Return MyBase.Channel.GetTermsByLabel(request)
        End Function

        ''' <summary>
        ''' Copies all six arguments into a new body. matchOption, resultCollectionSize and
        ''' addIfNotFound are sent even at their defaults because their members are required, while
        ''' label and termIds drop out when they are Nothing.
        ''' </summary>
        Public Function GetTermsByLabel(ByVal label As String, ByVal lcid As Integer, ByVal matchOption As StringMatchOption, ByVal resultCollectionSize As Integer, ByVal termIds As String, ByVal addIfNotFound As Boolean) As String
            Dim inValue As New GetTermsByLabelRequest()
            inValue.Body = New GetTermsByLabelRequestBody()
            inValue.Body.label = label
            inValue.Body.lcid = lcid
            inValue.Body.matchOption = matchOption
            inValue.Body.resultCollectionSize = resultCollectionSize
            inValue.Body.termIds = termIds
            inValue.Body.addIfNotFound = addIfNotFound
            ' The interface cast reaches SP_TaxonomywebserviceSoap_GetTermsByLabel, for the same
            ' reason as in GetTermSets.
            Dim retVal As GetTermsByLabelResponse = CType(Me, TaxonomywebserviceSoap).GetTermsByLabel(inValue)
            Return retVal.Body.GetTermsByLabelResult
        End Function

        ''' <summary>
        ''' Channel pass-through for AddTerms, which implements the contract member.
        ''' </summary>
        Public Function SP_TaxonomywebserviceSoap_AddTerms(ByVal request As AddTermsRequest) As AddTermsResponse Implements TaxonomywebserviceSoap.AddTerms
            Return MyBase.Channel.AddTerms(request)
        End Function

        ''' <summary>
        ''' Sends both ids and lcid on every call and includes newTerms only when it is not Nothing.
        ''' It returns the AddTermsResult string, which is read the same way as the other results,
        ''' with no null check on Body.
        ''' </summary>
        Public Function AddTerms(ByVal sharedServiceId As System.Guid, ByVal termSetId As System.Guid, ByVal lcid As Integer, ByVal newTerms As String) As String
            Dim inValue As New AddTermsRequest()
            inValue.Body = New AddTermsRequestBody()
            inValue.Body.sharedServiceId = sharedServiceId
            inValue.Body.termSetId = termSetId
            inValue.Body.lcid = lcid
            inValue.Body.newTerms = newTerms
            Dim retVal As AddTermsResponse = CType(Me, TaxonomywebserviceSoap).AddTerms(inValue)
            Return retVal.Body.AddTermsResult
        End Function

        ''' <summary>
        ''' Channel pass-through for GetKeywordTermsByGuids, which implements the contract member.
        ''' </summary>
        Public Function SP_TaxonomywebserviceSoap_GetKeywordTermsByGuids(ByVal request As GetKeywordTermsByGuidsRequest) As GetKeywordTermsByGuidsResponse Implements TaxonomywebserviceSoap.GetKeywordTermsByGuids
            Return MyBase.Channel.GetKeywordTermsByGuids(request)
        End Function

        ''' <summary>
        ''' Wraps termIds and lcid in a new request and returns only the result string of the reply.
        ''' </summary>
        Public Function GetKeywordTermsByGuids(ByVal termIds As String, ByVal lcid As Integer) As String
            Dim inValue As New GetKeywordTermsByGuidsRequest()
            inValue.Body = New GetKeywordTermsByGuidsRequestBody()
            inValue.Body.termIds = termIds
            inValue.Body.lcid = lcid
            Dim retVal As GetKeywordTermsByGuidsResponse = CType(Me, TaxonomywebserviceSoap).GetKeywordTermsByGuids(inValue)
            ' Raises NullReferenceException if the reply's Body is Nothing, and returns Nothing
            ' when the result element is absent.
            Return retVal.Body.GetKeywordTermsByGuidsResult
        End Function

    End Class

End Namespace
