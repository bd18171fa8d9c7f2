' Client for a remote SOAP SMS service that sends a message tagged with a caller-supplied internal
' id and fetches received messages as an array of clsRespuesta records. Each operation has a
' blocking form that goes through Invoke and an event-based form that goes through InvokeAsync.
' The event-based form uses a callback created on first use and raises a Completed event whose
' args class exposes Result. The client records whether UseDefaultCredentials was set by a caller,
' so that moving Url from a localhost endpoint to another host can undo credentials that were only
' enabled automatically.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace modWebServices.SMSMasivosWSIdInterno
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SMSMasivosAPIidinternoSoap", [Namespace]:="http://servicio.smsmasivos.com.ar/ws/")>  _
    Public Class SMSMasivosAPIidinterno
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Callback handed to InvokeAsync, created on the first asynchronous send and reused by
        ''' every later one, so each completion is routed through
        ''' OnEnviarSMSIdInternoOperationCompleted.
        ''' </summary>
        Private EnviarSMSIdInternoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RecibirSMSIdInternoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor turned default credentials on by itself for a localhost
        ''' endpoint; the Url setter reads it to decide whether it may turn them off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assignment goes through the shadowing Url setter below, not straight to the base
            ' property.
            Me.Url = My.MySettings.Default.modWebServices_SMSMasivosWSIdInterno_SMSMasivosAPIidinterno
            ' A host of localhost on port 1024 or above counts as local, so default credentials
            ' are switched on but marked as not chosen by the caller.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Any other endpoint keeps the base credential setting and marks it explicit, so
                ' later Url changes never touch credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are reset only when moving from a local endpoint to a non-local one
                ' with the flag still false; for example, localhost:8080 to a remote host resets
                ' them, while remote to remote or localhost to localhost leaves them as they are.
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
                MyBase.UseDefaultCredentials = value
                ' Any explicit assignment, even False, stops the Url setter from changing
                ' credentials afterwards.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event EnviarSMSIdInternoCompleted As EnviarSMSIdInternoCompletedEventHandler
        
        Public Event RecibirSMSIdInternoCompleted As RecibirSMSIdInternoCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicio.smsmasivos.com.ar/ws/EnviarSMSIdInterno", RequestNamespace:="http://servicio.smsmasivos.com.ar/ws/", ResponseNamespace:="http://servicio.smsmasivos.com.ar/ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EnviarSMSIdInterno(ByVal usuario As String, ByVal clave As String, ByVal numero As Long, ByVal texto As String, ByVal idinterno As String, ByVal test As Boolean) As String
            ' Argument order must match the operation's parameter order, because Invoke serializes
            ' the array positionally into the request and returns the response parts with the
            ' return value in element 0. A SOAP fault comes back as an exception from Invoke, not
            ' as a return value.
            Dim results() As Object = Me.Invoke("EnviarSMSIdInterno", New Object() {usuario, clave, numero, texto, idinterno, test})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub EnviarSMSIdInternoAsync(ByVal usuario As String, ByVal clave As String, ByVal numero As Long, ByVal texto As String, ByVal idinterno As String, ByVal test As Boolean)
            Me.EnviarSMSIdInternoAsync(usuario, clave, numero, texto, idinterno, test, Nothing)
        End Sub
        
        Public Overloads Sub EnviarSMSIdInternoAsync(ByVal usuario As String, ByVal clave As String, ByVal numero As Long, ByVal texto As String, ByVal idinterno As String, ByVal test As Boolean, ByVal userState As Object)
            ' Lazy creation means the delegate is allocated once per client instance, not once per
            ' call.
            If (Me.EnviarSMSIdInternoOperationCompleted Is Nothing) Then
                Me.EnviarSMSIdInternoOperationCompleted = AddressOf Me.OnEnviarSMSIdInternoOperationCompleted
            End If
            ' userState travels with the call, is handed back in the completion event and is the
            ' key CancelAsync uses to find this call.
            Me.InvokeAsync("EnviarSMSIdInterno", New Object() {usuario, clave, numero, texto, idinterno, test}, Me.EnviarSMSIdInternoOperationCompleted, userState)
        End Sub
        
        Private Sub OnEnviarSMSIdInternoOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the completion is dropped silently; when one is attached,
            ' the error and cancel flags are passed on with the results, so handlers must check
            ' them before reading Result.
            If (Not (Me.EnviarSMSIdInternoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EnviarSMSIdInternoCompleted(Me, New EnviarSMSIdInternoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicio.smsmasivos.com.ar/ws/RecibirSMSIdInterno", RequestNamespace:="http://servicio.smsmasivos.com.ar/ws/", ResponseNamespace:="http://servicio.smsmasivos.com.ar/ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecibirSMSIdInterno(ByVal usuario As String, ByVal clave As String, ByVal origen As String, ByVal idinterno As String, ByVal solonoleidos As Boolean, ByVal marcarcomoleidos As Boolean) As clsRespuesta()
            ' The response element is deserialized into clsRespuesta objects, one per returned
            ' message.
            Dim results() As Object = Me.Invoke("RecibirSMSIdInterno", New Object() {usuario, clave, origen, idinterno, solonoleidos, marcarcomoleidos})
            Return CType(results(0),clsRespuesta())
        End Function
        
        Public Overloads Sub RecibirSMSIdInternoAsync(ByVal usuario As String, ByVal clave As String, ByVal origen As String, ByVal idinterno As String, ByVal solonoleidos As Boolean, ByVal marcarcomoleidos As Boolean)
            Me.RecibirSMSIdInternoAsync(usuario, clave, origen, idinterno, solonoleidos, marcarcomoleidos, Nothing)
        End Sub
        
        Public Overloads Sub RecibirSMSIdInternoAsync(ByVal usuario As String, ByVal clave As String, ByVal origen As String, ByVal idinterno As String, ByVal solonoleidos As Boolean, ByVal marcarcomoleidos As Boolean, ByVal userState As Object)
            ' Same lazy, reused callback pattern as the send operation, kept in its own field so
            ' the two operations raise their own events.
            If (Me.RecibirSMSIdInternoOperationCompleted Is Nothing) Then
                Me.RecibirSMSIdInternoOperationCompleted = AddressOf Me.OnRecibirSMSIdInternoOperationCompleted
            End If
            ' Parameters are sent positionally in the same order as the blocking
            ' RecibirSMSIdInterno call.
            Me.InvokeAsync("RecibirSMSIdInterno", New Object() {usuario, clave, origen, idinterno, solonoleidos, marcarcomoleidos}, Me.RecibirSMSIdInternoOperationCompleted, userState)
        End Sub
        
        Private Sub OnRecibirSMSIdInternoOperationCompleted(ByVal arg As Object)
            ' Mirrors the send completion: no handler means the result is discarded.
            If (Not (Me.RecibirSMSIdInternoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RecibirSMSIdInternoCompleted(Me, New RecibirSMSIdInternoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending asynchronous call started with the same userState; its handler then
        ''' sees Cancelled set.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Nothing or String.Empty yields False before any parsing; every other string is parsed as
        ''' an absolute URI, so a malformed address throws from the Uri constructor.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' One received message as returned by RecibirSMSIdInterno; XmlSerializer fills each property
    ''' from the response element of the same name in the service namespace, so renaming a property
    ''' breaks deserialization.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://servicio.smsmasivos.com.ar/ws/")>  _
    Public Class clsRespuesta
        
        Private numeroField As Long
        
        Private textoField As String
        
        ''' <summary>
        ''' An element missing from the response leaves this field at its default Date value.
        ''' </summary>
        Private fechaField As Date
        
        ''' <summary>
        ''' Numeric message id, kept apart from idinterno, which is the caller's own string tag.
        ''' </summary>
        Private idsmsField As Long
        
        Private idinternoField As String
        
        Public Property numero() As Long
            Get
                Return Me.numeroField
            End Get
            Set
                Me.numeroField = value
            End Set
        End Property
        
        Public Property texto() As String
            Get
                Return Me.textoField
            End Get
            Set
                Me.textoField = value
            End Set
        End Property
        
        Public Property fecha() As Date
            Get
                Return Me.fechaField
            End Get
            Set
                Me.fechaField = value
            End Set
        End Property
        
        Public Property idsms() As Long
            Get
                Return Me.idsmsField
            End Get
            Set
                Me.idsmsField = value
            End Set
        End Property
        
        Public Property idinterno() As String
            Get
                Return Me.idinternoField
            End Get
            Set
                Me.idinternoField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for an asynchronous send; the raw results array is kept private and only
    ''' read through Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EnviarSMSIdInternoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array can be empty or Nothing when the call failed or was cancelled; Result
            ' never indexes it then, because RaiseExceptionIfNecessary throws first.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed, wrapping the original error, or if it was cancelled,
                ' so reading Result inside a handler needs the same error handling as the blocking
                ' call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for an asynchronous receive, built the same way as the send version but
    ''' typed to the clsRespuesta array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RecibirSMSIdInternoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As clsRespuesta()
            Get
                ' Guards the cast below exactly as in the send args, throwing for failed or
                ' cancelled calls.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),clsRespuesta())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for EnviarSMSIdInternoCompleted; sender is the client instance that raised
    ''' the event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub EnviarSMSIdInternoCompletedEventHandler(ByVal sender As Object, ByVal e As EnviarSMSIdInternoCompletedEventArgs)

    ''' <summary>
    ''' Handler signature for RecibirSMSIdInternoCompleted, paired with its typed event args class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub RecibirSMSIdInternoCompletedEventHandler(ByVal sender As Object, ByVal e As RecibirSMSIdInternoCompletedEventArgs)

End Namespace
