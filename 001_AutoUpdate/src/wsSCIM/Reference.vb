' Calls a remote SOAP web service over HTTP through six operations: versao, UltimoScript,
' BuscaAtualizacao, UltimoSinc, SincronizaTabelas and RecuperaUsuarioArroba. Each operation has a
' blocking method that returns the first result element, cast to its type. Each also has a pair of
' Async overloads that start the call in the background and later raise a matching Completed
' event, whose typed EventArgs rethrows any error when Result is read. The shadowed Url and
' UseDefaultCredentials properties share one flag. It lets default credentials that were switched
' on for a localhost endpoint be switched off again when the URL moves elsewhere, unless the
' caller chose the credentials.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsSCIM

    ''' <summary>
    ''' Client proxy whose endpoint starts as the AutoUpdate_wsSCIM_Service1 setting and can be
    ''' changed through Url before any call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Completion callbacks, one per operation, are created on the first Async call of that
        ''' operation and reused afterwards, so later calls allocate no new delegate.
        ''' </summary>
        Private versaoOperationCompleted As System.Threading.SendOrPostCallback

        Private UltimoScriptOperationCompleted As System.Threading.SendOrPostCallback

        Private BuscaAtualizacaoOperationCompleted As System.Threading.SendOrPostCallback

        Private UltimoSincOperationCompleted As System.Threading.SendOrPostCallback

        Private SincronizaTabelasOperationCompleted As System.Threading.SendOrPostCallback

        Private RecuperaUsuarioArrobaOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' False only while default credentials are on because the constructor saw a localhost URL,
        ''' not because a caller asked. It becomes true on any direct assignment to
        ''' UseDefaultCredentials, and it is what lets the Url setter undo the automatic choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' Picks the starting URL and decides whether default credentials are turned on
        ''' automatically.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Goes through the shadowed Url setter below, not straight to the base property.
            Me.Url = My.MySettings.Default.AutoUpdate_wsSCIM_Service1
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' The shadowed setter also sets the flag to true, so the next line must come after
                ' it to mark this choice as automatic.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local starting URL counts as an explicit credentials choice, so later Url
                ' changes never alter UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Turns credentials off only when all three hold: the current URL is local,
                ' credentials were set automatically, and the new URL is not local. Moving from
                ' localhost:8080 to localhost:9090 keeps them on, and so does moving from a remote
                ' host to another remote host.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, so the flag stays false and the choice is
                    ' still marked as automatic.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property

        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Any assignment here, including False, stops the Url setter from changing
                ' credentials later.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' Raised only from the matching On...OperationCompleted callback, and only when at least
        ''' one handler is attached.
        ''' </summary>
        Public Event versaoCompleted As versaoCompletedEventHandler

        Public Event UltimoScriptCompleted As UltimoScriptCompletedEventHandler

        Public Event BuscaAtualizacaoCompleted As BuscaAtualizacaoCompletedEventHandler

        Public Event UltimoSincCompleted As UltimoSincCompletedEventHandler

        Public Event SincronizaTabelasCompleted As SincronizaTabelasCompletedEventHandler

        Public Event RecuperaUsuarioArrobaCompleted As RecuperaUsuarioArrobaCompletedEventHandler

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/versao", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function versao() As String
            ' New Object(-1) {} is a zero-length argument array, since versao takes no parameters.
            ' The response's single return value is element 0, and a Nothing return comes back as
            ' Nothing.
            Dim results() As Object = Me.Invoke("versao", New Object(-1) {})
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' Starts the call with Nothing as userState. That leaves CancelAsync and handlers no
        ''' object of their own to tell concurrent versao calls apart.
        ''' </summary>
        Public Overloads Sub versaoAsync()
            Me.versaoAsync(Nothing)
        End Sub

        Public Overloads Sub versaoAsync(ByVal userState As Object)
            ' Lazy creation of the shared callback; it is checked on every call but assigned only
            ' once per instance.
            If (Me.versaoOperationCompleted Is Nothing) Then
                Me.versaoOperationCompleted = AddressOf Me.OnversaoOperationCompleted
            End If
            ' Returns at once. The base class later invokes the callback with an
            ' InvokeCompletedEventArgs that holds results, error, cancelled flag and userState.
            Me.InvokeAsync("versao", New Object(-1) {}, Me.versaoOperationCompleted, userState)
        End Sub

        Private Sub OnversaoOperationCompleted(ByVal arg As Object)
            ' versaoCompletedEvent is the backing field Visual Basic creates for the event. With
            ' no subscriber, the outcome and any error of the call are dropped.
            If (Not (Me.versaoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Errors and cancellation are not thrown here; they travel inside the EventArgs
                ' and only surface when a handler reads Result.
                RaiseEvent versaoCompleted(Me, New versaoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UltimoScript", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UltimoScript() As String
            Dim results() As Object = Me.Invoke("UltimoScript", New Object(-1) {})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub UltimoScriptAsync()
            Me.UltimoScriptAsync(Nothing)
        End Sub

        Public Overloads Sub UltimoScriptAsync(ByVal userState As Object)
            ' Same lazy callback setup as versao, with its own field so each operation raises only
            ' its own event.
            If (Me.UltimoScriptOperationCompleted Is Nothing) Then
                Me.UltimoScriptOperationCompleted = AddressOf Me.OnUltimoScriptOperationCompleted
            End If
            Me.InvokeAsync("UltimoScript", New Object(-1) {}, Me.UltimoScriptOperationCompleted, userState)
        End Sub

        Private Sub OnUltimoScriptOperationCompleted(ByVal arg As Object)
            ' Skips building the EventArgs when no handler listens to UltimoScriptCompleted.
            If (Not (Me.UltimoScriptCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UltimoScriptCompleted(Me, New UltimoScriptCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The return value is marked as base64Binary, so the XML text content is decoded by the
        ''' serializer into the returned Byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/BuscaAtualizacao", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BuscaAtualizacao(ByVal NroScript As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' NroScript is sent as the single wrapped request parameter, exactly as given.
            Dim results() As Object = Me.Invoke("BuscaAtualizacao", New Object() {NroScript})
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub BuscaAtualizacaoAsync(ByVal NroScript As String)
            Me.BuscaAtualizacaoAsync(NroScript, Nothing)
        End Sub

        ''' <summary>
        ''' The userState passed here is what CancelAsync must receive to cancel this call, and it
        ''' comes back in the EventArgs.
        ''' </summary>
        Public Overloads Sub BuscaAtualizacaoAsync(ByVal NroScript As String, ByVal userState As Object)
            If (Me.BuscaAtualizacaoOperationCompleted Is Nothing) Then
                Me.BuscaAtualizacaoOperationCompleted = AddressOf Me.OnBuscaAtualizacaoOperationCompleted
            End If
            Me.InvokeAsync("BuscaAtualizacao", New Object() {NroScript}, Me.BuscaAtualizacaoOperationCompleted, userState)
        End Sub

        Private Sub OnBuscaAtualizacaoOperationCompleted(ByVal arg As Object)
            ' A failed or cancelled BuscaAtualizacao with no subscriber produces no visible
            ' effect.
            If (Not (Me.BuscaAtualizacaoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BuscaAtualizacaoCompleted(Me, New BuscaAtualizacaoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UltimoSinc", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UltimoSinc(ByVal vData As String) As String
            ' vData is sent unchanged as a string; any formatting it needs is up to the caller.
            Dim results() As Object = Me.Invoke("UltimoSinc", New Object() {vData})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub UltimoSincAsync(ByVal vData As String)
            Me.UltimoSincAsync(vData, Nothing)
        End Sub

        Public Overloads Sub UltimoSincAsync(ByVal vData As String, ByVal userState As Object)
            ' Callback shared by every UltimoSinc call on this instance; calls are told apart only
            ' by userState.
            If (Me.UltimoSincOperationCompleted Is Nothing) Then
                Me.UltimoSincOperationCompleted = AddressOf Me.OnUltimoSincOperationCompleted
            End If
            Me.InvokeAsync("UltimoSinc", New Object() {vData}, Me.UltimoSincOperationCompleted, userState)
        End Sub

        Private Sub OnUltimoSincOperationCompleted(ByVal arg As Object)
            If (Not (Me.UltimoSincCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UltimoSincCompleted(Me, New UltimoSincCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Like BuscaAtualizacao, the Byte array result is decoded from base64 text in the
        ''' response.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SincronizaTabelas", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SincronizaTabelas(ByVal UltimaData As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' UltimaData is passed through as a string, so the service decides how to read its
            ' format.
            Dim results() As Object = Me.Invoke("SincronizaTabelas", New Object() {UltimaData})
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub SincronizaTabelasAsync(ByVal UltimaData As String)
            Me.SincronizaTabelasAsync(UltimaData, Nothing)
        End Sub

        Public Overloads Sub SincronizaTabelasAsync(ByVal UltimaData As String, ByVal userState As Object)
            ' Created once and reused by every SincronizaTabelas call made through this instance.
            If (Me.SincronizaTabelasOperationCompleted Is Nothing) Then
                Me.SincronizaTabelasOperationCompleted = AddressOf Me.OnSincronizaTabelasOperationCompleted
            End If
            Me.InvokeAsync("SincronizaTabelas", New Object() {UltimaData}, Me.SincronizaTabelasOperationCompleted, userState)
        End Sub

        Private Sub OnSincronizaTabelasOperationCompleted(ByVal arg As Object)
            If (Not (Me.SincronizaTabelasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SincronizaTabelasCompleted(Me, New SincronizaTabelasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RecuperaUsuarioArroba", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecuperaUsuarioArroba(ByVal LoginCriptografado As String) As String
            Dim results() As Object = Me.Invoke("RecuperaUsuarioArroba", New Object() {LoginCriptografado})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub RecuperaUsuarioArrobaAsync(ByVal LoginCriptografado As String)
            Me.RecuperaUsuarioArrobaAsync(LoginCriptografado, Nothing)
        End Sub

        Public Overloads Sub RecuperaUsuarioArrobaAsync(ByVal LoginCriptografado As String, ByVal userState As Object)
            ' Same one-time callback creation as the other operations.
            If (Me.RecuperaUsuarioArrobaOperationCompleted Is Nothing) Then
                Me.RecuperaUsuarioArrobaOperationCompleted = AddressOf Me.OnRecuperaUsuarioArrobaOperationCompleted
            End If
            Me.InvokeAsync("RecuperaUsuarioArroba", New Object() {LoginCriptografado}, Me.RecuperaUsuarioArrobaOperationCompleted, userState)
        End Sub

        Private Sub OnRecuperaUsuarioArrobaOperationCompleted(ByVal arg As Object)
            ' Only builds the EventArgs when RecuperaUsuarioArrobaCompleted has a handler.
            If (Not (Me.RecuperaUsuarioArrobaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RecuperaUsuarioArrobaCompleted(Me, New RecuperaUsuarioArrobaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Forwards to the base class, which cancels the pending call started with this same
        ''' userState object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Returns true only for an absolute URL whose host name is localhost, in any letter case,
        ''' and whose port is 1024 or higher. This test drives the credential choices in the
        ''' constructor and in the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or an empty string counts as not local, which also covers the base Url
            ' before it has ever been set.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' System.Uri throws UriFormatException for a relative or malformed string, so a bad
            ' URL setting fails here during construction or in the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    ''' <summary>
    ''' Result carrier for versao. The same pattern repeats for each operation below, differing only
    ''' in the Result type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class versaoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' The raw results array from the base InvokeCompletedEventArgs; Result reads only element
        ''' 0, and only after the error check passes.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly, namely the proxy's completion callbacks, creates
        ''' these objects.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws a TargetInvocationException wrapping Error when the call failed, or an
                ' InvalidOperationException when it was cancelled, before the array is touched.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UltimoScriptCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the UltimoScript response array exactly as the base class delivered it.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Reading Result is the point where a failed or cancelled UltimoScript call raises
                ' its exception.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class BuscaAtualizacaoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Element 0 holds the Byte array already decoded from base64 by the serializer.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Byte()
            Get
                ' Handlers must read Result or check Error themselves, or a failed
                ' BuscaAtualizacao goes unnoticed.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UltimoSincCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Stores the UltimoSinc results for reading on the event handler's side.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Applies the same error and cancellation rule as the other Result properties.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SincronizaTabelasCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Element 0 holds the decoded Byte array returned by SincronizaTabelas.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Byte()
            Get
                ' Any failure of the call surfaces here rather than in the completion callback.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RecuperaUsuarioArrobaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the RecuperaUsuarioArroba response, whose single element is a string.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' The same error and cancellation check runs before the string is cast and
                ' returned.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handler signature for BuscaAtualizacaoCompleted; sender is the Service1 instance that ran
    ''' the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub BuscaAtualizacaoCompletedEventHandler(ByVal sender As Object, ByVal e As BuscaAtualizacaoCompletedEventArgs)

    ''' <summary>
    ''' Handler signature for RecuperaUsuarioArrobaCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub RecuperaUsuarioArrobaCompletedEventHandler(ByVal sender As Object, ByVal e As RecuperaUsuarioArrobaCompletedEventArgs)

    ''' <summary>
    ''' Handler signature for SincronizaTabelasCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub SincronizaTabelasCompletedEventHandler(ByVal sender As Object, ByVal e As SincronizaTabelasCompletedEventArgs)

    ''' <summary>
    ''' Handler signature for UltimoScriptCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub UltimoScriptCompletedEventHandler(ByVal sender As Object, ByVal e As UltimoScriptCompletedEventArgs)

    ''' <summary>
    ''' Handler signature for UltimoSincCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub UltimoSincCompletedEventHandler(ByVal sender As Object, ByVal e As UltimoSincCompletedEventArgs)

    ''' <summary>
    ''' Handler signature for versaoCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub versaoCompletedEventHandler(ByVal sender As Object, ByVal e As versaoCompletedEventArgs)
End Namespace
