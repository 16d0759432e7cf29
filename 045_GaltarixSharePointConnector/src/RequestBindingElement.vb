Imports System.Net
Imports System.ServiceModel
Imports System.ServiceModel.Channels

''' <summary>
''' The binding element over the HTTP transport of the connector's web services. Its channel sends the cookies
''' of a claims sign-in with each request, and answers as the .NET client does where Mono's differs: a refused
''' request (401) raises a MessageSecurityException (Mono: WebException), and a SOAP fault a FaultException that
''' keeps the fault when the operation declares no fault contract (SharePoint's services declare none; Mono's
''' client reads the detail, SharePoint's errorstring and errorcode, as ExceptionDetail and throws a
''' SerializationException).
''' </summary>
Friend Class RequestBindingElement
    Inherits BindingElement

    ''' <summary>
    ''' The binding element, its factory and every channel share this collection by reference.
    ''' Cookies added to it later are also sent on later requests, and Nothing turns the cookie
    ''' header off.
    ''' </summary>
    Private ReadOnly _cookies As CookieCollection

    Public Sub New(ByVal cookies As CookieCollection)
        _cookies = cookies
    End Sub

    ''' <summary>
    ''' The clone gets the same collection, not a copy, so all clones send the same sign-in cookies.
    ''' </summary>
    Public Overrides Function Clone() As BindingElement
        Return New RequestBindingElement(_cookies)
    End Function

    ''' <summary>
    ''' This element adds no properties of its own. Queries pass down the stack, so the HTTP
    ''' transport below answers them.
    ''' </summary>
    Public Overrides Function GetProperty(Of T As Class)(ByVal context As BindingContext) As T
        Return context.GetInnerProperty(Of T)()
    End Function

    ''' <summary>
    ''' Only the request-reply shape is supported. For any other channel type this returns False, so
    ''' a binding built for that shape fails rather than skipping the cookie and fault handling.
    ''' </summary>
    Public Overrides Function CanBuildChannelFactory(Of TChannel)(ByVal context As BindingContext) As Boolean
        Return GetType(TChannel) Is GetType(IRequestChannel) AndAlso context.CanBuildInnerChannelFactory(Of TChannel)()
    End Function

    Public Overrides Function BuildChannelFactory(Of TChannel)(ByVal context As BindingContext) As IChannelFactory(Of TChannel)
        ' The cast holds because CanBuildChannelFactory accepts only IRequestChannel as TChannel.
        ' The inner factory comes from the next element down, normally the HTTP transport.
        Return CType(New RequestChannelFactory(context.BuildInnerChannelFactory(Of IRequestChannel)(), _cookies), IChannelFactory(Of TChannel))
    End Function

    ''' <summary>
    ''' Wraps the transport's factory and hands each new channel the shared cookies. Open is
    ''' forwarded so the inner factory is ready before OnCreateChannel asks it for channels.
    ''' </summary>
    Private Class RequestChannelFactory
        Inherits ChannelFactoryBase(Of IRequestChannel)

        Private ReadOnly _inner As IChannelFactory(Of IRequestChannel)
        Private ReadOnly _cookies As CookieCollection

        Public Sub New(ByVal inner As IChannelFactory(Of IRequestChannel), ByVal cookies As CookieCollection)
            _inner = inner
            _cookies = cookies
        End Sub

        ''' <summary>
        ''' The inner channel targets the same address and via. The wrapper is registered with this
        ''' factory as its manager, so its default timeouts come from here.
        ''' </summary>
        Protected Overrides Function OnCreateChannel(ByVal address As EndpointAddress, ByVal via As Uri) As IRequestChannel
            Return New RequestChannel(Me, _inner.CreateChannel(address, via), _cookies)
        End Function

        ''' <summary>
        ''' The inner factory must be open before channels can be created from it, so opening is
        ''' forwarded in both the sync and async forms.
        ''' </summary>
        Protected Overrides Sub OnOpen(ByVal timeout As TimeSpan)
            _inner.Open(timeout)
        End Sub

        Protected Overrides Function OnBeginOpen(ByVal timeout As TimeSpan, ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
            Return _inner.BeginOpen(timeout, callback, state)
        End Function

        Protected Overrides Sub OnEndOpen(ByVal result As IAsyncResult)
            _inner.EndOpen(result)
        End Sub

        Public Overrides Function GetProperty(Of T As Class)() As T
            Return _inner.GetProperty(Of T)()
        End Function
    End Class

    ''' <summary>
    ''' A request channel that adds the Cookie header, turns a 401 into MessageSecurityException and
    ''' a fault reply into FaultException. Its state changes (open, close, abort) are passed
    ''' straight to the inner channel.
    ''' </summary>
    Private Class RequestChannel
        Inherits ChannelBase
        Implements IRequestChannel

        Private ReadOnly _inner As IRequestChannel
        Private ReadOnly _cookies As CookieCollection

        Public Sub New(ByVal manager As ChannelManagerBase, ByVal inner As IRequestChannel, ByVal cookies As CookieCollection)
            MyBase.New(manager)
            _inner = inner
            _cookies = cookies
        End Sub

        Public ReadOnly Property RemoteAddress As EndpointAddress Implements IRequestChannel.RemoteAddress
            Get
                Return _inner.RemoteAddress
            End Get
        End Property

        Public ReadOnly Property Via As Uri Implements IRequestChannel.Via
            Get
                Return _inner.Via
            End Get
        End Property

        Public Function Request(ByVal message As Message) As Message Implements IRequestChannel.Request
            ' DefaultSendTimeout comes from the manager passed to the constructor, i.e. the
            ' binding's send timeout.
            Return Request(message, DefaultSendTimeout)
        End Function

        Public Function Request(ByVal message As Message, ByVal timeout As TimeSpan) As Message Implements IRequestChannel.Request
            ' The cookie header is rebuilt on every request, so changes to the shared collection
            ' take effect on the next call.
            If _cookies IsNot Nothing Then
                ' The container applies cookie domain and path rules. GetCookieHeader returns only
                ' the cookies that match Via, joined as "a=1; b=2", and an empty string when none
                ' match.
                Dim container As New CookieContainer()
                container.Add(_cookies)
                Dim http As New HttpRequestMessageProperty()
                http.Headers(HttpRequestHeader.Cookie) = container.GetCookieHeader(Via)
                ' The HTTP transport reads this property from the message and copies its headers
                ' into the outgoing request.
                message.Properties(HttpRequestMessageProperty.Name) = http
            End If
            Dim reply As Message
            ' Only a WebException carrying an HttpWebResponse with status 401 is translated,
            ' keeping the original as the inner exception. Other WebExceptions, e.g. a 500 or a
            ' timeout, pass through unchanged.
            Try
                reply = _inner.Request(message, timeout)
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse AndAlso CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.Unauthorized
                Throw New System.ServiceModel.Security.MessageSecurityException(ex.Message, ex)
            End Try
            ' CreateFault reads the whole fault body (buffer limit Integer.MaxValue) into a
            ' MessageFault. The FaultException then holds the code, reason and detail even though
            ' no typed fault contract is declared, along with the reply's action.
            If reply IsNot Nothing AndAlso reply.IsFault Then
                Throw New FaultException(MessageFault.CreateFault(reply, Integer.MaxValue), reply.Headers.Action)
            End If
            Return reply
        End Function

        Public Function BeginRequest(ByVal message As Message, ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult Implements IRequestChannel.BeginRequest
            Return BeginRequest(message, DefaultSendTimeout, callback, state)
        End Function

        Public Function BeginRequest(ByVal message As Message, ByVal timeout As TimeSpan, ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult Implements IRequestChannel.BeginRequest
            ' The synchronous Request runs on a pool thread. Passing state as the task's state
            ' makes it the IAsyncResult.AsyncState, and the task itself is returned as the
            ' IAsyncResult.
            Dim task As Threading.Tasks.Task(Of Message) = Threading.Tasks.Task.Factory.StartNew(Function(s) Request(message, timeout), state)
            ' The continuation runs after the task completes or fails and gives the task to the
            ' callback, so the callback's EndRequest sees the same result or exception.
            If callback IsNot Nothing Then task.ContinueWith(Sub(t) callback(t))
            Return task
        End Function

        Public Function EndRequest(ByVal result As IAsyncResult) As Message Implements IRequestChannel.EndRequest
            ' GetResult rethrows the original exception, such as MessageSecurityException or
            ' FaultException, instead of an AggregateException. The cast succeeds only for results
            ' returned by BeginRequest.
            Return CType(result, Threading.Tasks.Task(Of Message)).GetAwaiter().GetResult()
        End Function

        Public Overrides Function GetProperty(Of T As Class)() As T
            Return _inner.GetProperty(Of T)()
        End Function

        ''' <summary>
        ''' Aborting the wrapper aborts the inner channel, so no transport request is left open.
        ''' </summary>
        Protected Overrides Sub OnAbort()
            _inner.Abort()
        End Sub

        ''' <summary>
        ''' Opening and closing, sync and async, are forwarded so the inner channel follows this
        ''' channel's state.
        ''' </summary>
        Protected Overrides Sub OnOpen(ByVal timeout As TimeSpan)
            _inner.Open(timeout)
        End Sub

        Protected Overrides Function OnBeginOpen(ByVal timeout As TimeSpan, ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
            Return _inner.BeginOpen(timeout, callback, state)
        End Function

        Protected Overrides Sub OnEndOpen(ByVal result As IAsyncResult)
            _inner.EndOpen(result)
        End Sub

        Protected Overrides Sub OnClose(ByVal timeout As TimeSpan)
            _inner.Close(timeout)
        End Sub

        Protected Overrides Function OnBeginClose(ByVal timeout As TimeSpan, ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
            Return _inner.BeginClose(timeout, callback, state)
        End Function

        Protected Overrides Sub OnEndClose(ByVal result As IAsyncResult)
            _inner.EndClose(result)
        End Sub
    End Class

End Class
