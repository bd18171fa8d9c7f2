' Client proxies for two remote SOAP services called over HTTP: one with a single operation that
' sends a password and returns text, and one with four operations that each send a user name, a
' password and an objsms record and return text. Each operation has a blocking form, which calls
' Invoke and takes element 0 of the returned array, and an asynchronous form, which calls
' InvokeAsync with a lazily created callback that wraps the outcome in a per-operation event-args
' class and raises the matching event. Both proxies read their endpoint from application settings
' when built. The shadowed Url and UseDefaultCredentials properties share a private flag, so
' default credentials that the constructor switched on for a local high-port address are switched
' off when the address later moves to another host. Asynchronous callers read the answer through
' Result, which rethrows a failure or a cancellation before returning the text.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace modWebServices.wsZentanixServices

    ''' <summary>
    ''' Proxy with one remote operation; every call, blocking or not, goes to the address held in
    ''' Url at the moment of the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="zentanixSrvBinding", [Namespace]:="localhost")>  _
    Public Class zentanixSrv
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Delegate made on the first asynchronous call and reused by every later one, so each call
        ''' does not allocate a new callback.
        ''' </summary>
        Private getDateTimeOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' False only while the credentials setting is the one the constructor chose for a local
        ''' address; any explicit assignment, or a non-local starting address, makes it true for
        ''' good.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' Assigning Me.Url rather than MyBase.Url sends the settings value through the shadowing
        ''' setter below.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.My.MySettings.Default.modWebServices_wsZentanixServices_zentanixSrv
            ' The order of the next two steps matters: the property setter on the first marks the
            ' choice as explicit, and the second line undoes that so a later move to a remote host
            ' can still switch the credentials off.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' With a non-local starting address, later Url changes never alter the
                ' credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        ''' <summary>
        ''' Shadows rather than Overrides, so this logic runs only when the object is used through a
        ''' variable of this class; a variable typed as the base protocol class reaches the base
        ''' property directly.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Example: built for localhost on port 8080, the credentials are on and the flag
                ' is false; setting a remote host meets all three tests and turns them off, while
                ' a move to localhost on port 9000 meets only two and leaves them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays false; going back to a
                    ' local address later does not turn the credentials on again.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Stored only after the test, because the test must see the old address in
                ' MyBase.Url.
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Any assignment, even of the current value, marks the choice as explicit, after which Url
        ''' changes leave it alone.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The base value changes first, then the flag, so a read between the two never
                ' shows the flag set for an unchanged value.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' Raised only by the completion handler below; with no handler attached, an asynchronous
        ''' result is dropped.
        ''' </summary>
        Public Event getDateTimeCompleted As getDateTimeCompletedEventHandler

        ''' <summary>
        ''' RPC-style SOAP binding: the action string becomes the request's SOAP action, both
        ''' message elements use the namespace localhost, and the reply value is read from an
        ''' element named return.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://servicios.zentanix.com.ar/ws/zentanix_time.php/getDateTime", RequestNamespace:="localhost", ResponseNamespace:="localhost")>  _
        Public Function getDateTime(ByVal password As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Invoke finds this method by name, uses its attribute to build the request, blocks
            ' until the reply arrives and raises a SOAP fault or transport error as an exception;
            ' on success the array holds the single return value.
            Dim results() As Object = Me.Invoke("getDateTime", New Object() {password})
            ' A reply carrying no value gives Nothing here rather than an error.
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' Passes Nothing as the user state, so the call cannot be singled out later through
        ''' CancelAsync.
        ''' </summary>
        Public Overloads Sub getDateTimeAsync(ByVal password As String)
            Me.getDateTimeAsync(password, Nothing)
        End Sub

        ''' <summary>
        ''' userState is handed back unchanged in the event args and is the key that CancelAsync
        ''' uses to find this call.
        ''' </summary>
        Public Overloads Sub getDateTimeAsync(ByVal password As String, ByVal userState As Object)
            If (Me.getDateTimeOperationCompleted Is Nothing) Then
                Me.getDateTimeOperationCompleted = AddressOf Me.OngetDateTimeOperationCompleted
            End If
            ' The argument array must follow the parameter order of getDateTime, because the
            ' request is built from that method's signature and attribute.
            Me.InvokeAsync("getDateTime", New Object() {password}, Me.getDateTimeOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs when the base class posts the finished call through the callback; the argument is
        ''' always the base class's InvokeCompletedEventArgs.
        ''' </summary>
        Private Sub OngetDateTimeOperationCompleted(ByVal arg As Object)
            ' getDateTimeCompletedEvent is the hidden delegate field Visual Basic creates for the
            ' event; Nothing means no handler is attached.
            If (Not (Me.getDateTimeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results array is passed unread, so a failed or cancelled call does not fail
                ' here; the check waits until a handler reads Result.
                RaiseEvent getDateTimeCompleted(Me, New getDateTimeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Passes through to the base class; a pending call made with the same userState ends with
        ''' its completion event reporting Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' True only when the host text equals localhost, ignoring case, and the port is at least
        ''' 1024; a loopback IP address written as digits does not match, because only the host name
        ''' text is compared.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws for text that is not an absolute URI, so such a value in
            ' settings makes construction, or a later Url assignment, fail.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' An address with no explicit port gets its scheme's default, 80 for http, so
            ' localhost written without a port gives false.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    ''' <summary>
    ''' Completion data for the asynchronous getDateTime call; it keeps the raw reply until Result
    ''' is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getDateTimeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly, here the completion handler, can build one.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed, wrapping the error in a TargetInvocationException, or
                ' if it was cancelled, throwing InvalidOperationException, so results(0) is read
                ' only after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handler type for the completion event; sender is the proxy that made the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub getDateTimeCompletedEventHandler(ByVal sender As Object, ByVal e As getDateTimeCompletedEventArgs)

End Namespace

Namespace modWebServices.wsZentanixSMS

    ''' <summary>
    ''' Proxy with four remote operations that share one argument shape (user name, password,
    ''' objsms) and one reply type, text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ZentanixWsdlBinding", [Namespace]:="http://zentanix.com.ar/wsdl")>  _
    Public Class ZentanixWsdl
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' One completion callback field per operation, each made on that operation's first
        ''' asynchronous call.
        ''' </summary>
        Private EnviarSMSOperationCompleted As System.Threading.SendOrPostCallback

        Private EnviarSMSSigecOperationCompleted As System.Threading.SendOrPostCallback

        Private EnviarSMSSigecAnteriorOperationCompleted As System.Threading.SendOrPostCallback

        Private ConsultarSMSEnvOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Same role as in the other proxy: false only while the constructor's own choice of
        ''' credentials for a local address stands.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' Reads its own settings entry, so the two proxies can point at different hosts.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.My.MySettings.Default.modWebServices_wsZentanixSMS_ZentanixWsdl
            ' As in the other proxy, the flag must be cleared after the property setter has marked
            ' it.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Same rule as in zentanixSrv: credentials turned on only by the constructor for a
                ' localhost URL are turned off when the address moves elsewhere.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Base property written directly so the flag stays false.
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
                ' Marks the choice as explicit even when the value does not change.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' Four events, one per operation; each is raised only by its own completion handler.
        ''' </summary>
        Public Event EnviarSMSCompleted As EnviarSMSCompletedEventHandler

        Public Event EnviarSMSSigecCompleted As EnviarSMSSigecCompletedEventHandler

        Public Event EnviarSMSSigecAnteriorCompleted As EnviarSMSSigecAnteriorCompletedEventHandler

        Public Event ConsultarSMSEnvCompleted As ConsultarSMSEnvCompletedEventHandler

        ''' <summary>
        ''' Request and reply elements use the binding namespace; the three arguments go out in the
        ''' order declared here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#EnviarSMS", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function EnviarSMS(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The objsms argument goes out as a SOAP-encoded structure built from its public
            ' properties.
            Dim results() As Object = Me.Invoke("EnviarSMS", New Object() {usuario, password, objsms})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub EnviarSMSAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms)
            Me.EnviarSMSAsync(usuario, password, objsms, Nothing)
        End Sub

        ''' <summary>
        ''' The same callback field serves every EnviarSMS call; calls running at the same time are
        ''' told apart only by userState.
        ''' </summary>
        Public Overloads Sub EnviarSMSAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms, ByVal userState As Object)
            If (Me.EnviarSMSOperationCompleted Is Nothing) Then
                Me.EnviarSMSOperationCompleted = AddressOf Me.OnEnviarSMSOperationCompleted
            End If
            ' Argument order must match the EnviarSMS signature for the request to be built
            ' correctly.
            Me.InvokeAsync("EnviarSMS", New Object() {usuario, password, objsms}, Me.EnviarSMSOperationCompleted, userState)
        End Sub

        Private Sub OnEnviarSMSOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the finished call's result and any error are discarded.
            If (Not (Me.EnviarSMSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EnviarSMSCompleted(Me, New EnviarSMSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same argument shape as EnviarSMS, but a different SOAP action, so the service can treat
        ''' the two requests differently.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#EnviarSMSSigec", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function EnviarSMSSigec(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Blocks until the reply arrives; faults come back as exceptions.
            Dim results() As Object = Me.Invoke("EnviarSMSSigec", New Object() {usuario, password, objsms})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub EnviarSMSSigecAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms)
            Me.EnviarSMSSigecAsync(usuario, password, objsms, Nothing)
        End Sub

        ''' <summary>
        ''' Handles completion through its own callback field and event, separate from EnviarSMS.
        ''' </summary>
        Public Overloads Sub EnviarSMSSigecAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms, ByVal userState As Object)
            If (Me.EnviarSMSSigecOperationCompleted Is Nothing) Then
                Me.EnviarSMSSigecOperationCompleted = AddressOf Me.OnEnviarSMSSigecOperationCompleted
            End If
            Me.InvokeAsync("EnviarSMSSigec", New Object() {usuario, password, objsms}, Me.EnviarSMSSigecOperationCompleted, userState)
        End Sub

        Private Sub OnEnviarSMSSigecOperationCompleted(ByVal arg As Object)
            ' Reads the hidden delegate field Visual Basic creates for EnviarSMSSigecCompleted.
            If (Not (Me.EnviarSMSSigecCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EnviarSMSSigecCompleted(Me, New EnviarSMSSigecCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The SOAP action sent comes from this attribute, not from the method's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#EnviarTEST", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function EnviarSMSSigecAnterior(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The name passed to Invoke selects this method and its attribute on the class; it
            ' must stay the method's own name.
            Dim results() As Object = Me.Invoke("EnviarSMSSigecAnterior", New Object() {usuario, password, objsms})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub EnviarSMSSigecAnteriorAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms)
            Me.EnviarSMSSigecAnteriorAsync(usuario, password, objsms, Nothing)
        End Sub

        ''' <summary>
        ''' Completes through its own callback field and event, like the other operations.
        ''' </summary>
        Public Overloads Sub EnviarSMSSigecAnteriorAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms, ByVal userState As Object)
            If (Me.EnviarSMSSigecAnteriorOperationCompleted Is Nothing) Then
                Me.EnviarSMSSigecAnteriorOperationCompleted = AddressOf Me.OnEnviarSMSSigecAnteriorOperationCompleted
            End If
            Me.InvokeAsync("EnviarSMSSigecAnterior", New Object() {usuario, password, objsms}, Me.EnviarSMSSigecAnteriorOperationCompleted, userState)
        End Sub

        Private Sub OnEnviarSMSSigecAnteriorOperationCompleted(ByVal arg As Object)
            ' Nothing here means no handler is attached, and the result is dropped.
            If (Not (Me.EnviarSMSSigecAnteriorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EnviarSMSSigecAnteriorCompleted(Me, New EnviarSMSSigecAnteriorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same shape as the sending operations; the answer is again a single text value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#ConsultarSMSEnv", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function ConsultarSMSEnv(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' A reply with no value gives Nothing.
            Dim results() As Object = Me.Invoke("ConsultarSMSEnv", New Object() {usuario, password, objsms})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub ConsultarSMSEnvAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms)
            Me.ConsultarSMSEnvAsync(usuario, password, objsms, Nothing)
        End Sub

        ''' <summary>
        ''' userState comes back in ConsultarSMSEnvCompletedEventArgs and can be passed to
        ''' CancelAsync.
        ''' </summary>
        Public Overloads Sub ConsultarSMSEnvAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms, ByVal userState As Object)
            If (Me.ConsultarSMSEnvOperationCompleted Is Nothing) Then
                Me.ConsultarSMSEnvOperationCompleted = AddressOf Me.OnConsultarSMSEnvOperationCompleted
            End If
            Me.InvokeAsync("ConsultarSMSEnv", New Object() {usuario, password, objsms}, Me.ConsultarSMSEnvOperationCompleted, userState)
        End Sub

        Private Sub OnConsultarSMSEnvOperationCompleted(ByVal arg As Object)
            ' Without a handler, the finished call's result and any error are dropped.
            If (Not (Me.ConsultarSMSEnvCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarSMSEnvCompleted(Me, New ConsultarSMSEnvCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Cancels only the pending call whose userState matches; its completion reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Same test as in the other proxy: localhost by name, ignoring case, on port 1024 or
        ''' above.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Throws for text that is not an absolute URI.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    ''' <summary>
    ''' This is the message record passed to every operation of ZentanixWsdl. Every field is a
    ''' String, so the client checks no value's content before sending.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://zentanix.com.ar/wsdl")>  _
    Public Class objsms

        ''' <summary>
        ''' Each backing field below starts as Nothing until its property is set.
        ''' </summary>
        Private mensajeField As String

        Private numeroField As String

        Private puertoField As String

        Private cod_cliField As String

        Private flagField As String

        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
            End Set
        End Property

        Public Property numero() As String
            Get
                Return Me.numeroField
            End Get
            Set
                Me.numeroField = value
            End Set
        End Property

        ''' <summary>
        ''' Although held as text, this value goes out typed as an XML Schema integer; the string is
        ''' written as the element text, so 42 goes as 42.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="integer")>  _
        Public Property puerto() As String
            Get
                Return Me.puertoField
            End Get
            Set
                Me.puertoField = value
            End Set
        End Property

        ''' <summary>
        ''' Typed as an XML Schema integer in the message like puerto, while held as text here.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="integer")>  _
        Public Property cod_cli() As String
            Get
                Return Me.cod_cliField
            End Get
            Set
                Me.cod_cliField = value
            End Set
        End Property

        Public Property flag() As String
            Get
                Return Me.flagField
            End Get
            Set
                Me.flagField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Completion data for EnviarSMS; Result follows the same failure and cancellation rules as the
    ''' other event-args classes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EnviarSMSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws for a failed or cancelled call before any element of results is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for EnviarSMSSigec, built only by its completion handler.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EnviarSMSSigecCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for EnviarSMSSigecAnterior.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EnviarSMSSigecAnteriorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for ConsultarSMSEnv; the reply text is reachable only through Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConsultarSMSEnvCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Failure or cancellation is raised here, when a handler reads the value, not when
                ' the event fires.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Each delegate below pairs one completion event with its own event-args type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub EnviarSMSCompletedEventHandler(ByVal sender As Object, ByVal e As EnviarSMSCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub EnviarSMSSigecCompletedEventHandler(ByVal sender As Object, ByVal e As EnviarSMSSigecCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub EnviarSMSSigecAnteriorCompletedEventHandler(ByVal sender As Object, ByVal e As EnviarSMSSigecAnteriorCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarSMSEnvCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarSMSEnvCompletedEventArgs)

End Namespace
