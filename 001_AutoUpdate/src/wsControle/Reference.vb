Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace wsControle

    ''' <summary>
    ''' SOAP client for the control service. Each operation takes no argument and returns text, as a
    ''' blocking call, a pair of Async overloads and a Completed event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Completion callback for TimeLineG. It is built on the first TimeLineGAsync call and
        ''' reused by every later one. InvokeAsync calls it back through the synchronization context
        ''' captured when the call was made.
        ''' </summary>
        Private TimeLineGOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Same lazily built callback, for TimeLineModulosG.
        ''' </summary>
        Private TimeLineModulosGOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Same lazily built callback, for TimeLineSistemasG.
        ''' </summary>
        Private TimeLineSistemasGOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Same lazily built callback, for testaconexaoG.
        ''' </summary>
        Private testaconexaoGOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' The endpoint is read once, here, from application settings. To reach another server,
        ''' change that setting or assign Url after construction.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.AutoUpdate_wsControle_Service1
        End Sub

        ''' <summary>
        ''' Raised only for calls started with TimeLineGAsync. The blocking TimeLineG reports
        ''' through its return value or an exception instead.
        ''' </summary>
        Public Event TimeLineGCompleted As TimeLineGCompletedEventHandler

        Public Event TimeLineModulosGCompleted As TimeLineModulosGCompletedEventHandler

        Public Event TimeLineSistemasGCompleted As TimeLineSistemasGCompletedEventHandler

        ''' <summary>
        ''' As with the other events, handlers receive the error inside the event arguments rather
        ''' than as a thrown exception.
        ''' </summary>
        Public Event testaconexaoGCompleted As testaconexaoGCompletedEventHandler

        ''' <summary>
        ''' The SOAP action and both namespaces must match what the service publishes, or the server
        ''' will not find the operation. In wrapped literal style the request body is one element
        ''' named after the operation, empty here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TimeLineG", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TimeLineG() As String
            ' The empty array means no parameters are sent. Invoke blocks until the reply arrives
            ' and throws on a SOAP fault or a transport failure, so the next line runs only after
            ' a successful reply.
            Dim results() As Object = Me.Invoke("TimeLineG", New Object(-1) {})
            ' The operation's single return value is in slot 0. A nil reply casts to Nothing, so
            ' callers should test for Nothing as well as for an empty string.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub TimeLineGAsync()
            ' Passing Nothing as state means a handler cannot tell overlapping TimeLineG calls
            ' apart by e.UserState.
            Me.TimeLineGAsync(Nothing)
        End Sub

        ''' <summary>
        ''' Whatever is passed as userState comes back unchanged as e.UserState, which lets one
        ''' handler match each reply to its request.
        ''' </summary>
        Public Overloads Sub TimeLineGAsync(ByVal userState As Object)
            ' Creating the delegate only once keeps repeated calls from allocating a new callback
            ' each time.
            If (Me.TimeLineGOperationCompleted Is Nothing) Then
                Me.TimeLineGOperationCompleted = AddressOf Me.OnTimeLineGOperationCompleted
            End If
            ' Returns immediately. The outcome, including any failure, arrives later through
            ' OnTimeLineGOperationCompleted.
            Me.InvokeAsync("TimeLineG", New Object(-1) {}, Me.TimeLineGOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' arg is the InvokeCompletedEventArgs the base class builds from the raw results, the
        ''' error, the cancel flag and the caller's state.
        ''' </summary>
        Private Sub OnTimeLineGOperationCompleted(ByVal arg As Object)
            ' TimeLineGCompletedEvent is the hidden backing field of the event. With no subscriber
            ' the reply is silently dropped, and so is any error it carried.
            If (Not (Me.TimeLineGCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The untyped array is wrapped so handlers can read a String through e.Result
                ' instead of indexing objects.
                RaiseEvent TimeLineGCompleted(Me, New TimeLineGCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same binding rules as TimeLineG: action and namespaces must match the service, and no
        ''' parameters are sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TimeLineModulosG", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TimeLineModulosG() As String
            ' Blocks until the reply arrives and throws on a fault or a network failure.
            Dim results() As Object = Me.Invoke("TimeLineModulosG", New Object(-1) {})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub TimeLineModulosGAsync()
            Me.TimeLineModulosGAsync(Nothing)
        End Sub

        ''' <summary>
        ''' State and callback handling are the same as in TimeLineGAsync.
        ''' </summary>
        Public Overloads Sub TimeLineModulosGAsync(ByVal userState As Object)
            If (Me.TimeLineModulosGOperationCompleted Is Nothing) Then
                Me.TimeLineModulosGOperationCompleted = AddressOf Me.OnTimeLineModulosGOperationCompleted
            End If
            Me.InvokeAsync("TimeLineModulosG", New Object(-1) {}, Me.TimeLineModulosGOperationCompleted, userState)
        End Sub

        Private Sub OnTimeLineModulosGOperationCompleted(ByVal arg As Object)
            ' Without a subscriber the completion, error included, is discarded.
            If (Not (Me.TimeLineModulosGCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TimeLineModulosGCompleted(Me, New TimeLineModulosGCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same binding rules, for the TimeLineSistemasG operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TimeLineSistemasG", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TimeLineSistemasG() As String
            ' Blocks until the reply arrives and throws on a fault or a network failure.
            Dim results() As Object = Me.Invoke("TimeLineSistemasG", New Object(-1) {})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub TimeLineSistemasGAsync()
            Me.TimeLineSistemasGAsync(Nothing)
        End Sub

        ''' <summary>
        ''' State and callback handling are the same as in TimeLineGAsync.
        ''' </summary>
        Public Overloads Sub TimeLineSistemasGAsync(ByVal userState As Object)
            If (Me.TimeLineSistemasGOperationCompleted Is Nothing) Then
                Me.TimeLineSistemasGOperationCompleted = AddressOf Me.OnTimeLineSistemasGOperationCompleted
            End If
            Me.InvokeAsync("TimeLineSistemasG", New Object(-1) {}, Me.TimeLineSistemasGOperationCompleted, userState)
        End Sub

        Private Sub OnTimeLineSistemasGOperationCompleted(ByVal arg As Object)
            ' Without a subscriber the completion, error included, is discarded.
            If (Not (Me.TimeLineSistemasGCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TimeLineSistemasGCompleted(Me, New TimeLineSistemasGCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same binding rules, for testaconexaoG.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/testaconexaoG", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function testaconexaoG() As String
            ' Because Invoke throws when the service cannot be reached, a caller using this as a
            ' reachability check must catch the exception rather than inspect the returned text.
            Dim results() As Object = Me.Invoke("testaconexaoG", New Object(-1) {})
            ' A nil reply yields Nothing.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub testaconexaoGAsync()
            Me.testaconexaoGAsync(Nothing)
        End Sub

        ''' <summary>
        ''' Used as a non-blocking reachability probe: a failure shows up as e.Error in
        ''' testaconexaoGCompleted instead of an exception on the calling thread.
        ''' </summary>
        Public Overloads Sub testaconexaoGAsync(ByVal userState As Object)
            If (Me.testaconexaoGOperationCompleted Is Nothing) Then
                Me.testaconexaoGOperationCompleted = AddressOf Me.OntestaconexaoGOperationCompleted
            End If
            Me.InvokeAsync("testaconexaoG", New Object(-1) {}, Me.testaconexaoGOperationCompleted, userState)
        End Sub

        Private Sub OntestaconexaoGOperationCompleted(ByVal arg As Object)
            ' Without a subscriber the outcome of the probe is lost.
            If (Not (Me.testaconexaoGCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent testaconexaoGCompleted(Me, New testaconexaoGCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Completion data for the asynchronous TimeLine call. The reply sits in the first slot of
    ''' results, and the base class carries the error, the cancel flag and the caller's userState.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TimeLineGCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Raw reply array as handed over by the client. Only index 0 is read.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly, namely the client's completion method, creates
        ''' these arguments.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array is kept exactly as passed in; Result reads only its first element.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so results(0) is only read after a
                ' successful reply.
                Me.RaiseExceptionIfNecessary
                ' A Nothing reply from the service comes back as Nothing, not as an empty string.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same shape as TimeLineGCompletedEventArgs, for the TimeLineModulos call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TimeLineModulosGCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Raw reply array. Result reads index 0.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws the stored exception if the call failed, or an InvalidOperationException
                ' if it was cancelled, before the array is touched.
                Me.RaiseExceptionIfNecessary
                ' Nothing when the service replied with nil.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same shape as TimeLineGCompletedEventArgs, for the TimeLineSistemas call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TimeLineSistemasGCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Raw reply array. Result reads index 0.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Guards the read exactly as in the other argument classes: failure or
                ' cancellation throws here.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same shape, for testaconexao. Check Error before reading Result when only success matters,
    ''' since Result throws on any failure or cancellation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class testaconexaoGCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Raw reply array. Result reads index 0.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' A failed connection test surfaces here as an exception, so read Error first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handler signature for subscribers; e.Result is only usable when e.Error is Nothing and
    ''' e.Cancelled is False.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub TimeLineGCompletedEventHandler(ByVal sender As Object, ByVal e As TimeLineGCompletedEventArgs)

    ''' <summary>
    ''' Handlers run through the synchronization context captured when TimeLineModulosGAsync was
    ''' called, which is the UI thread when the call started there.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub TimeLineModulosGCompletedEventHandler(ByVal sender As Object, ByVal e As TimeLineModulosGCompletedEventArgs)

    ''' <summary>
    ''' Handlers run through the synchronization context captured when TimeLineSistemasGAsync was
    ''' called.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub TimeLineSistemasGCompletedEventHandler(ByVal sender As Object, ByVal e As TimeLineSistemasGCompletedEventArgs)

    ''' <summary>
    ''' Handlers run through the synchronization context captured when testaconexaoGAsync was
    ''' called. Read e.Error before e.Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub testaconexaoGCompletedEventHandler(ByVal sender As Object, ByVal e As testaconexaoGCompletedEventArgs)
End Namespace
