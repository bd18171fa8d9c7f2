' Client proxy that calls four SOAP RPC operations on a remote SMS service, each taking a user
' name, a password and an objsms record and returning one string. Every operation has a blocking
' form that returns the first element of the reply array. It also has an asynchronous form that
' passes a shared callback to the base protocol. That callback wraps the outcome in a typed
' event-args object and raises a matching Completed event. The endpoint comes from application
' settings at construction. A flag tracks whether default credentials were chosen by the caller,
' so later URL changes know whether they may switch those credentials off.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace modWebServices.wsZentanixSMS
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ZentanixWsdlBinding", [Namespace]:="http://proveedor-sms.example/wsdl")>  _
    Public Class ZentanixWsdl
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One completion callback per operation, created on the first asynchronous call and reused
        ''' afterwards; Nothing until then.
        ''' </summary>
        Private EnviarSMSOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EnviarSMSSigecOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EnviarSMSSigecAnteriorOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarSMSEnvOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has set UseDefaultCredentials, or when the starting URL is not
        ''' local. While false, the Url setter may turn default credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigning through the shadowed Url property runs its credential check before the
            ' base URL is stored.
            Me.Url = My.MySettings.Default.modWebServices_wsZentanixSMS_ZentanixWsdl
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' The shadowed setter marks the choice as explicit, so the next line must follow
                ' it to record that this default came from the constructor and not from the
                ' caller.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Hides the base Url so that moving from a local endpoint to a remote one can undo the
        ''' constructor's automatic credentials.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Example: the constructor starts at a localhost URL on port 8080 and turns
                ' default credentials on without marking them explicit. Setting a remote URL then
                ' turns them off. If the caller had set UseDefaultCredentials themselves, the flag
                ' is true and their choice is kept.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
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
                ' Any caller assignment, even to the current value, stops later Url changes from
                ' overriding credentials.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event EnviarSMSCompleted As EnviarSMSCompletedEventHandler
        
        '''<remarks/>
        Public Event EnviarSMSSigecCompleted As EnviarSMSSigecCompletedEventHandler
        
        '''<remarks/>
        Public Event EnviarSMSSigecAnteriorCompleted As EnviarSMSSigecAnteriorCompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultarSMSEnvCompleted As ConsultarSMSEnvCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#EnviarSMS", RequestNamespace:="http://proveedor-sms.example/wsdl", ResponseNamespace:="http://proveedor-sms.example/wsdl")>  _
        Public Function EnviarSMS(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Arguments go in the order of the method's parameters. The single "return" element of
            ' the reply arrives as element 0 and is cast to String.
            Dim results() As Object = Me.Invoke("EnviarSMS", New Object() {usuario, password, objsms})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub EnviarSMSAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms)
            ' Passes Nothing as the state object, so the completion event cannot tell this call
            ' apart from other calls started with Nothing.
            Me.EnviarSMSAsync(usuario, password, objsms, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub EnviarSMSAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms, ByVal userState As Object)
            ' The delegate is built only once, so repeated calls hand the base class the same
            ' callback instance.
            If (Me.EnviarSMSOperationCompleted Is Nothing) Then
                Me.EnviarSMSOperationCompleted = AddressOf Me.OnEnviarSMSOperationCompleted
            End If
            ' Returns at once. The base protocol runs the request and later calls the callback
            ' with an InvokeCompletedEventArgs holding results, error, cancellation and the
            ' caller's state.
            Me.InvokeAsync("EnviarSMS", New Object() {usuario, password, objsms}, Me.EnviarSMSOperationCompleted, userState)
        End Sub
        
        Private Sub OnEnviarSMSOperationCompleted(ByVal arg As Object)
            ' Checks the event's hidden backing field so that no event-args object is built when
            ' nobody handles EnviarSMSCompleted.
            If (Not (Me.EnviarSMSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results are passed on unread; errors surface only when the handler reads Result.
                RaiseEvent EnviarSMSCompleted(Me, New EnviarSMSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#EnviarSMSSigec", RequestNamespace:="http://proveedor-sms.example/wsdl", ResponseNamespace:="http://proveedor-sms.example/wsdl")>  _
        Public Function EnviarSMSSigec(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Same request shape as EnviarSMS, sent as the EnviarSMSSigec operation; element 0 of
            ' the reply is the returned string.
            Dim results() As Object = Me.Invoke("EnviarSMSSigec", New Object() {usuario, password, objsms})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub EnviarSMSSigecAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms)
            Me.EnviarSMSSigecAsync(usuario, password, objsms, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub EnviarSMSSigecAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms, ByVal userState As Object)
            If (Me.EnviarSMSSigecOperationCompleted Is Nothing) Then
                Me.EnviarSMSSigecOperationCompleted = AddressOf Me.OnEnviarSMSSigecOperationCompleted
            End If
            ' Follows the EnviarSMSAsync pattern with its own callback field and event.
            Me.InvokeAsync("EnviarSMSSigec", New Object() {usuario, password, objsms}, Me.EnviarSMSSigecOperationCompleted, userState)
        End Sub
        
        Private Sub OnEnviarSMSSigecOperationCompleted(ByVal arg As Object)
            If (Not (Me.EnviarSMSSigecCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EnviarSMSSigecCompleted(Me, New EnviarSMSSigecCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#EnviarTEST", RequestNamespace:="http://proveedor-sms.example/wsdl", ResponseNamespace:="http://proveedor-sms.example/wsdl")>  _
        Public Function EnviarSMSSigecAnterior(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The operation name passed to Invoke selects the method; the attribute above supplies
            ' the SOAP action and namespaces sent with it.
            Dim results() As Object = Me.Invoke("EnviarSMSSigecAnterior", New Object() {usuario, password, objsms})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub EnviarSMSSigecAnteriorAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms)
            Me.EnviarSMSSigecAnteriorAsync(usuario, password, objsms, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub EnviarSMSSigecAnteriorAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms, ByVal userState As Object)
            If (Me.EnviarSMSSigecAnteriorOperationCompleted Is Nothing) Then
                Me.EnviarSMSSigecAnteriorOperationCompleted = AddressOf Me.OnEnviarSMSSigecAnteriorOperationCompleted
            End If
            ' Completion goes through OnEnviarSMSSigecAnteriorOperationCompleted and raises
            ' EnviarSMSSigecAnteriorCompleted.
            Me.InvokeAsync("EnviarSMSSigecAnterior", New Object() {usuario, password, objsms}, Me.EnviarSMSSigecAnteriorOperationCompleted, userState)
        End Sub
        
        Private Sub OnEnviarSMSSigecAnteriorOperationCompleted(ByVal arg As Object)
            ' Raises nothing when no handler is attached; the reply is then discarded.
            If (Not (Me.EnviarSMSSigecAnteriorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EnviarSMSSigecAnteriorCompleted(Me, New EnviarSMSSigecAnteriorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#ConsultarSMSEnv", RequestNamespace:="http://proveedor-sms.example/wsdl", ResponseNamespace:="http://proveedor-sms.example/wsdl")>  _
        Public Function ConsultarSMSEnv(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Uses the same user, password and objsms arguments as the send operations; the reply
            ' string is returned as sent by the service.
            Dim results() As Object = Me.Invoke("ConsultarSMSEnv", New Object() {usuario, password, objsms})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultarSMSEnvAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms)
            Me.ConsultarSMSEnvAsync(usuario, password, objsms, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultarSMSEnvAsync(ByVal usuario As String, ByVal password As String, ByVal objsms As objsms, ByVal userState As Object)
            If (Me.ConsultarSMSEnvOperationCompleted Is Nothing) Then
                Me.ConsultarSMSEnvOperationCompleted = AddressOf Me.OnConsultarSMSEnvOperationCompleted
            End If
            ' Results arrive through ConsultarSMSEnvCompleted, with userState handed back
            ' unchanged.
            Me.InvokeAsync("ConsultarSMSEnv", New Object() {usuario, password, objsms}, Me.ConsultarSMSEnvOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultarSMSEnvOperationCompleted(ByVal arg As Object)
            ' Handlers run on whatever context the base protocol posts the callback to, not
            ' necessarily the thread that started the call.
            If (Not (Me.ConsultarSMSEnvCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarSMSEnvCompleted(Me, New ConsultarSMSEnvCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending asynchronous call started with the same userState. Its Completed
            ' event then reports Cancelled, and reading Result throws.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw UriFormatException,
            ' which escapes from the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<comentarios/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://proveedor-sms.example/wsdl")>  _
    Public Class objsms
        
        ''' <summary>
        ''' Backing fields for the objsms record, serialized as SOAP elements named after the public
        ''' properties.
        ''' </summary>
        Private mensajeField As String
        
        Private numeroField As String
        
        ''' <summary>
        ''' Held as String but declared to the serializer as SOAP integer elements, together with
        ''' cod_cli. Both should therefore hold whole-number text.
        ''' </summary>
        Private puertoField As String
        
        Private cod_cliField As String
        
        Private flagField As String
        
        '''<comentarios/>
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
            End Set
        End Property
        
        '''<comentarios/>
        Public Property numero() As String
            Get
                Return Me.numeroField
            End Get
            Set
                Me.numeroField = value
            End Set
        End Property
        
        '''<comentarios/>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="integer")>  _
        Public Property puerto() As String
            Get
                Return Me.puertoField
            End Get
            Set
                Me.puertoField = value
            End Set
        End Property
        
        '''<comentarios/>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="integer")>  _
        Public Property cod_cli() As String
            Get
                Return Me.cod_cliField
            End Get
            Set
                Me.cod_cliField = value
            End Set
        End Property
        
        '''<comentarios/>
        Public Property flag() As String
            Get
                Return Me.flagField
            End Get
            Set
                Me.flagField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EnviarSMSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array from the base protocol; element 0 holds the returned string when the
        ''' call succeeded.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array is kept as given, without copying.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so handlers should check Error and
                ' Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EnviarSMSSigecCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same layout as EnviarSMSCompletedEventArgs, for the EnviarSMSSigec operation.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Guards access exactly as in EnviarSMSCompletedEventArgs; results(0) is read only
                ' after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EnviarSMSSigecAnteriorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array for EnviarSMSSigecAnterior, kept without copying.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' A failed or cancelled call throws here, not when the event is raised.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConsultarSMSEnvCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array for ConsultarSMSEnv; element 0 is the service's answer string.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws for failed or cancelled calls; otherwise casts element 0 to String.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
